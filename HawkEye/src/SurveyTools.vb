''' <summary>The survey tool error models (ISCWSA TOOLDESCRIPTION) that the program has loaded.</summary>
Public Class SurveyTools

    Private Sub SurveyTools_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gridTools.ReadOnly = True
        gridTools.DataSource = LT_Viewer.frm3D.ISCWSADataSet.TOOLDESCRIPTION
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click, btnCancel.Click
        Me.Close()
    End Sub

End Class
