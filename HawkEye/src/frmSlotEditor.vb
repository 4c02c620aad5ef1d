''' <summary>
''' Edits a slot: the new slot that Form3D.PrepareDataForNewSlot has just stored (blnAddNewSlot), or
''' the slot of the selected tree node. curSlotElevation holds the slot's elevation (dbl1) before the edit, so
''' Form3D sees a changed elevation; it then reads which curves to add to a new slot.
''' </summary>
Public Class frmSlotEditor
    Public blnAddNewSlot As Boolean = False
    Public ForceTurnOffNewCurves As Boolean = False
    Public curSlotElevation As Double
    Private ds As New Dataset_Target
    Private ta As New Dataset_TargetTableAdapters.SlotsTableAdapter

    Private Sub frmSlotEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim SlotID As Integer
        If blnAddNewSlot Then
            SlotID = ta.GetMaxID.GetValueOrDefault(-1)
        Else
            SlotID = CInt(selectedNode.Tag.ToString.Split("`"c)(1))
        End If
        ta.FillBySlot_ID(ds.Slots, SlotID)
        If ds.Slots.Rows.Count = 0 Then Exit Sub
        With ds.Slots.Rows(0)
            txtName.Text = .Item("Slot_Name").ToString
            txtEasting.Text = .Item("Easting").ToString
            txtNorthing.Text = .Item("Northing").ToString
            ' The slot's elevation is dbl1; a new slot (dbl1 -9999.9999) starts at the elevation it was made with.
            curSlotElevation = If(IsDBNull(.Item("dbl1")) OrElse .Item("dbl1") <= -9999, If(IsDBNull(.Item("ELEVATION")), 0, .Item("ELEVATION")), .Item("dbl1"))
            txtElevation.Text = curSlotElevation.ToString
        End With
        If ForceTurnOffNewCurves Then
            chkAddWorkCurve.Checked = False : chkAddProposalCurve.Checked = False
            chkAddWorkCurve.Enabled = False : chkAddProposalCurve.Enabled = False
        End If
        chkAddWorkCurve.Visible = blnAddNewSlot : txtSurveyCurveName.Visible = blnAddNewSlot
        chkAddProposalCurve.Visible = blnAddNewSlot : txtPropCurveName.Visible = blnAddNewSlot
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If ds.Slots.Rows.Count = 0 Then Exit Sub
        If Not (IsNumeric(txtEasting.Text) AndAlso IsNumeric(txtNorthing.Text) AndAlso IsNumeric(txtElevation.Text)) OrElse txtName.Text.Trim = "" Then
            MessageBox.Show("Please input a name and numeric coordinates.", Me.Text)
            Exit Sub
        End If
        With ds.Slots.Rows(0)
            .Item("Slot_Name") = txtName.Text.Trim
            .Item("Easting") = CDbl(txtEasting.Text)
            .Item("Northing") = CDbl(txtNorthing.Text)
            .Item("ELEVATION") = CDbl(txtElevation.Text)
            .Item("dbl1") = CDbl(txtElevation.Text)
            .Item("bln1") = True
            ' The slot's offsets from the project origin, where the plan view labels it (as the load reckons them).
            Dim East, North As Double
            NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting, CurProject.OriginNorthing, .Item("Easting"), .Item("Northing"), CurProject.Convergence, 0.0#, 0.0#, East, North)
            .Item("East_Offset") = East : .Item("North_Offset") = North
        End With
        ta.Update(ds.Slots)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
