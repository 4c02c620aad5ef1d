Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        With My.Application.Info
            Me.Text = "About " & .Title
            lblInfo.Text = .ProductName & vbCrLf & "Version " & .Version.ToString & vbCrLf & .Copyright & vbCrLf & .CompanyName & vbCrLf & vbCrLf & .Description
        End With
    End Sub

End Class
