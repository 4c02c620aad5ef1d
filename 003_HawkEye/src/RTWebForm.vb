''' <summary>
''' Stand-in for the real-time sign-in web page: code 3 checks the user's name and password and code 4
''' lists the user's jobs, each leaving the answer in outString. That service is not to be had here, so
''' the answer is always empty: the sign-in is refused.
''' </summary>
Public Class RTWebForm
    Inherits Form
    Public intCode As Integer
    Public WebBrowser1 As New WebBrowser With {.Dock = DockStyle.Fill}
    Public Timer1 As New Timer

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If intCode = 3 OrElse intCode = 4 Then outString = ""
        Close()
    End Sub
End Class
