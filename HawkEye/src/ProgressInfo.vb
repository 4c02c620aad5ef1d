Public Class ProgressInfo

    ' The OK button is shown once the work has finished; it only closes the message.
    Private Sub btnOKProgress_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOKProgress.Click
        Me.TopMost = False
        Me.Hide()
    End Sub

    ' Disposed by the thread whose work it shows, the form is closed on the thread that made it.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso InvokeRequired Then
            Invoke(New Action(Of Boolean)(AddressOf Dispose), disposing)
        Else
            MyBase.Dispose(disposing)
        End If
    End Sub

End Class
