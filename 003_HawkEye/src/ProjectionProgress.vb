Public Class ProjectionProgress

    ' The OK button is shown once the work has finished; it only closes the message.
    Private Sub btnOKProgress_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOKProgress.Click
        Me.TopMost = False
        Me.Hide()
    End Sub

End Class
