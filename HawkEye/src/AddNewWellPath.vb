''' <summary>
''' Names a curve and chooses its slot and type. With blnAddNewCurve the curve is created through
''' Form3D.AddNewWellPath, tied in at TieInNS, TieInEW, TieInTVD, with a first station when FirstMD is
''' given, and loaded with its tree node; NewCurveID holds it (-1 when none was made); otherwise the curve in the grid
''' (CurContextCurve) takes the name and slot.
''' </summary>
Public Class AddNewWellPath
    Public blnAddNewCurve As Boolean = True
    Public SearchSlotNode As Boolean = True
    Public InputSlotID As Integer = -1
    Public TieInNS As Double
    Public TieInEW As Double
    Public TieInTVD As Double
    Public FirstMD As Double = -9999.9999999
    Public FirstInc As Double
    Public FirstAzm As Double
    Public NewCurveID As Integer = -1
    Private ds As New Dataset_Target

    Private Sub AddNewWellPath_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call New Dataset_TargetTableAdapters.SlotsTableAdapter().FillByProjectID(ds.Slots, CurProject.Project_ID)
        cmbSlot.DisplayMember = "Slot_Name"
        cmbSlot.ValueMember = "Slot_ID"
        cmbSlot.DataSource = ds.Slots
        ' Without a given slot, the slot whose menu was used (the selected slot node), else the reference slot.
        If InputSlotID = -1 AndAlso selectedNode IsNot Nothing AndAlso CStr(selectedNode.Tag).StartsWith("SLO") Then InputSlotID = CInt(CStr(selectedNode.Tag).Split("`"c)(1))
        cmbSlot.SelectedValue = If(InputSlotID = -1, CInt(CurProject.CurSlotReference), InputSlotID)
        If blnAddNewCurve Then
            txtName.Text = "Curve" & CStr(CurXSurveys.Count + 1)
        ElseIf CurXSurveys.IsContain(CStr(CurContextCurve)) Then
            txtName.Text = CurXSurveys(CStr(CurContextCurve)).Curvename
            radProposal.Checked = CurXSurveys(CStr(CurContextCurve)).SurveyType.ToUpper <> "SURVEY"
            radSurvey.Enabled = False : radProposal.Enabled = False
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If cmbSlot.SelectedIndex < 0 OrElse txtName.Text.Trim = "" Then Exit Sub
        Dim SlotID As Integer = CInt(cmbSlot.SelectedValue)
        If blnAddNewCurve Then
            Dim blnFirst As Boolean = FirstMD > -9999.0
            NewCurveID = LT_Viewer.frm3D.AddNewWellPath(TieInNS, TieInEW, TieInTVD, SlotID, CurProject.GeoMagnetics, IIf(radSurvey.Checked, "SURVEY", "PROPOSAL"), False,
                                                        txtName.Text.Trim, IIf(radSurvey.Checked, -Color.Blue.ToArgb, -Color.Red.ToArgb), " ", blnFirst,
                                                        IIf(blnFirst, FirstMD, -9999.9999), FirstInc, FirstAzm, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
            If NewCurveID > 0 Then LT_Viewer.frm3D.GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, NewCurveID, True, True, False, True, False)
        ElseIf CurXSurveys.IsContain(CStr(CurContextCurve)) Then
            With CurXSurveys(CStr(CurContextCurve))
                .Curvename = txtName.Text.Trim
                .SlotID = SlotID
                .IsModified = True
                If .CheckBoxCurve IsNot Nothing Then .CheckBoxCurve.Text = .Curvename
                If .IndexCurve >= 0 Then LT_Viewer.frm3D.ShowCurveOnCharts(CurXSurveys(CStr(CurContextCurve)))
            End With
            If CStr(LT_Viewer.frm3D.GridWellData.Tag) = CStr(CurContextCurve) Then LT_Viewer.frm3D.FillGrids(CurContextCurve)
        End If
        If SearchSlotNode Then LT_Viewer.frm3D.SearchSlotNode(CurProject.LastStructure, SlotID)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
