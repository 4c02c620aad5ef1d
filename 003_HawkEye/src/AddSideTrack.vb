Imports Surveys

''' <summary>
''' Adds a proposal side-track to the current curve: a new curve through Form3D.AddNewWellPath, tied in
''' at the point of the current curve at the kick-off MD (currentMD unless changed) and starting with
''' that point's inclination and azimuth.
''' </summary>
Public Class AddSideTrack

    Private Sub AddSideTrack_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then Exit Sub
        lblParent.Text = "From " & CurXSurveys(CStr(indexCurrentCurve)).Curvename
        txtName.Text = "Side-track " & CStr(CurXSurveys.Count + 1)
        txtMD.Text = Format(currentMD, "0.00")
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not CurXSurveys.IsContain(CStr(indexCurrentCurve)) OrElse Not IsNumeric(txtMD.Text) OrElse txtName.Text.Trim = "" Then Exit Sub
        Try
            Dim parent As XSurv = CurXSurveys(CStr(indexCurrentCurve))
            Dim md As Double = CDbl(txtMD.Text)
            Dim index As Integer = 0
            Dim st As New InfoStation
            CalculateCurrentNED(True, md, index, st, parent.XSurvey, Nothing, False)
            LT_Viewer.frm3D.AddNewWellPath(st.NS, st.EW, st.TVD, parent.SlotID, CurProject.GeoMagnetics, "PROPOSAL", False, txtName.Text.Trim,
                                           -Color.Red.ToArgb, parent.Jobno, True, md, st.Inc, st.Azm, " ", parent.VSP, -9999.9999, 0, 0, CInt(parent.SurveyID), True, True)
            blnAddSideTrackForCurve = False
            Me.Close()
        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show(ex.Message, Me.Text)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        blnAddSideTrackForCurve = False
        Me.Close()
    End Sub

End Class
