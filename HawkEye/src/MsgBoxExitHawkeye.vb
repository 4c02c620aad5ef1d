Public Class MsgBoxExitHawkeye

    ' Form3D shows this dialog while the setting is still "0"; a Yes with the box checked stores "1".
    Private Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        If chkDontShow.Checked Then SaveSetting(strAppName, "DIALOGS", "HAWKEYE EXIT", "1")
    End Sub

End Class
