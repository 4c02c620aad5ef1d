''' <summary>Adds one station to the curve in the survey grid (CurContextCurve), where its MD belongs.</summary>
Public Class AddSurvey

    Private Sub AddSurvey_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        cmbType.Text = DefaultSurveyTool
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not (IsNumeric(txtMD.Text) AndAlso IsNumeric(txtInc.Text) AndAlso IsNumeric(txtAzm.Text)) Then
            MessageBox.Show("Please input numeric MD, inclination and azimuth.", Me.Text)
            Exit Sub
        End If
        If Not CurXSurveys.IsContain(CStr(CurContextCurve)) Then Exit Sub
        CurXSurveys(CStr(CurContextCurve)).InsertRowWithoutIndex(CDbl(txtMD.Text), CDbl(txtInc.Text), CDbl(txtAzm.Text), 0, cmbType.Text)
        ' On the curve in view, the new station becomes the current one.
        If CurContextCurve = indexCurrentCurve Then currentMD = CDbl(txtMD.Text)
        LT_Viewer.frm3D.ReloadSpecificCurve(CurContextCurve, 0, -1, "MD", True, True)
        LT_Viewer.frm3D.FillGrids(CurContextCurve)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
