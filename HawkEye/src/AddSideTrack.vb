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
            ' The tie-in is taken from the slot (where the parent's tie-in station stands less its own tie-in) and kept on true north, as the file keeps it.
            Dim tieEW, tieNS As Double
            ConvertLocalTieInToTrueNorth(CurProject.NorthRef, parent.XSurvey(0).EW - parent.TieEW, parent.XSurvey(0).NS - parent.TieNS, st.EW, st.NS, CurProject.Convergence, 0, 0, tieEW, tieNS)
            Dim id As Integer = LT_Viewer.frm3D.AddNewWellPath(tieNS, tieEW, st.TVD, parent.SlotID, CurProject.GeoMagnetics, "PROPOSAL", False, txtName.Text.Trim,
                                           -Color.Red.ToArgb, parent.Jobno, True, md, st.Inc, st.Azm, " ", parent.VSP, -9999.9999, 0, 0, CInt(parent.SurveyID), True, True)
            If id <> -1 Then LT_Viewer.frm3D.GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, id, True, True, False, True, False)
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
