''' <summary>
''' Stand-in for the vendor's update-information query: code 8 asks the update server for the version
''' entry of company inputCompanyName and leaves it in outString. That server is not to be had here, so
''' the answer is always "Nothing" (no entry), and the update check ends without an update.
''' </summary>
Public Class Form123
    Public intCode As Integer

    Private Sub Form123_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If intCode = 8 Then outString = "Nothing"
        Me.Close()
    End Sub

End Class
