''' <summary>Moves the quick plot's side panel (QP_frmPlot.Panel1) by 10 pixels a click.</summary>
Public Class MovePanel

    Private Sub Arrow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUp.Click, btnLeft.Click, btnRight.Click, btnDown.Click
        Dim dx As Integer = IIf(sender Is btnLeft, -10, IIf(sender Is btnRight, 10, 0))
        Dim dy As Integer = IIf(sender Is btnUp, -10, IIf(sender Is btnDown, 10, 0))
        With My.Forms.QP_frmPlot.Panel1
            .Location = New Point(.Left + dx, .Top + dy)
        End With
    End Sub

End Class
