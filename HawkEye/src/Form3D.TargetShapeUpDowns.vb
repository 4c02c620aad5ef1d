' Code-behind handlers of the 3D form: they close projection panels, edit the survey and
' well-planning grids, switch the Quija solve mode, set which target-dimension controls can be
' edited for a shape, and turn local target offsets into grid coordinates. Closing the target-edit
' panel can write the target and polygon tables to the RT database and log the change. Most
' methods share form state: IndTarget selects an entry of XTARGETS, which the shown loops index
' from 1, and CurTarget and CurProject supply the shape, north reference, convergence and origin.
' Mouse-wheel handlers only restart timers and set flags, and the timer ticks read those flags.
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The clicked close icon's Tag names the group box to hide. Each tag is tested in turn, so a
    ''' tag that matches nothing changes nothing. Tag is read late-bound, so any sender with a Tag
    ''' property works.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs)
        Dim strTag = sender.TAG
        If strTag = "BITGROUP" Then BittoSensorGroup.Visible = False
        If strTag = "ALIGNEDGROUP" Then ALIGNEDPROJECTIONGROUP.Visible = False
        If strTag = "BOTGROUP" Then BOTPROJECTIONGROUP.Visible = False
        If strTag = "TLGROUP" Then TLGroup.Visible = False
        If strTag = "TVDGROUP" Then TVDPROJECTIONGROUP.Visible = False
        If strTag = "MDGROUP" Then MDPROJECTIONGROUP.Visible = False
        If strTag = "QUIJAGROUP" Then QUIJAPROJECTIONGROUP.Visible = False
        ' Closing the target-edit panel always hides it. It saves only when RT changes are not
        ' being processed, the viewer is not in Field mode, the panel was not opened from the
        ' target list, and the panel's Tag holds True.
        If strTag = "ADJUSTTARGETGROUP" Then
            EDITTARGETGROUP.Visible = False
            If Not LT_Viewer.ProcessingRTChanges Then
                If intViewer = TypeUsage.Field OrElse IsFromTargetList Then Exit Sub
                ' EDITTARGETGROUP.Tag is used as a flag here. Any value other than True leaves the
                ' save out.
                If EDITTARGETGROUP.Tag <> True Then Exit Sub
                ' Only the upper bound of IndTarget is checked before the target row is read.
                If IndTarget <= XTARGETS.Count Then
                    Dim dt_Target As Dataset_Target.TARGETSRow = XTARGETS.Item(IndTarget).TargetInfo
                    If dt_Target Is Nothing Then Exit Sub
                    ' The id and name are captured before the save so the log entry can be written
                    ' after the connection is disposed.
                    Dim nm As String, targ_id As Integer = dt_Target.TARG_ID
                    nm = dt_Target.NAME
                    ' Both tables go through one connection, which the Using block disposes.
                    ' Targets are saved before their polygons.
                    Using rtCon As New SqlConnection(RTConnect)
                        LT_Viewer.SaveDataTableToTablesTrack(rtCon, "targets", False)
                        LT_Viewer.SaveDataTableToTablesTrack(rtCon, "targpoly", False)
                    End Using
                    RT_LogChange("targets", Now, targ_id, nm, 1, "")
                    dt_Target = Nothing
                End If
            End If
        End If
        If strTag = "SLANTGROUP" Then SlantProjectionGroup.Visible = False
        If strTag = "HORIZONTALGROUP" Then HORIZONTALPROJECTIONGROUP.Visible = False
        If strTag = "RKBGROUP" Then RKBGROUP.Visible = False

    End Sub

    Private Sub btnShowTargetList_Click(sender As Object, e As EventArgs)
        ShowTargetsList(CurProject.CurSlotReference, "", 0, False)
    End Sub

    ''' <summary>
    ''' Delete and Insert keys on the survey grid. Nothing happens when no row is selected or when
    ''' indexCurveTypeInDataGrid is 3. Permission checks apply only outside Field viewer mode.
    ''' </summary>
    Private Sub GridWellData_KeyDown(sender As Object, e As KeyEventArgs) Handles GridWellData.KeyDown
        Try

            If GridWellData.SelectedRows.Count = 0 Then Exit Sub
            If indexCurveTypeInDataGrid = 3 Then Exit Sub
            Select Case e.KeyCode
                Case Keys.Delete
                    If intViewer <> TypeUsage.Field AndAlso User.DeleteSurvey = False Then
                        MessageBox.Show("You don't have permission to delete survey.", "Delete Survey", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    ' The fourth argument picks the action: 1 deletes and 2 inserts. The grid's
                    ' Tag is passed as the well's key, converted to Long.
                    GridDataChange(GridWellData, 1, CType(GridWellData.Tag, Long), 1, -1, 0, 0)
                    Exit Select
                Case Keys.Insert
                    If intViewer <> TypeUsage.Field AndAlso User.AddSurvey = False Then
                        MessageBox.Show("You don't have permission to insert survey.", "Insert Survey", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    ' An insert needs exactly one selected row, the row after the insertion point.
                    If GridWellData.SelectedRows.Count > 1 Then
                        MsgBox("Please select one row only, after the point of insertion", MsgBoxStyle.Information, "Inserting Data Row")
                    Else
                        GridDataChange(GridWellData, 1, CType(GridWellData.Tag, Long), 2, -1, 0, 0)
                    End If

            End Select

        Catch ex As Exception
            ' Errors are logged and swallowed so a bad key press does not crash the form.
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Delete removes the whole plan block that holds IndRowInGridPlanning. A block starts at a row
    ''' whose IndexRow is 1 and runs up to the row before the next such row, or to the end of the
    ''' table.
    ''' </summary>
    Private Sub GridControl1_KeyDown(sender As Object, e As KeyEventArgs)
        Try
            If GridControl1.SelectedRows.Count = 0 Then Exit Sub
            Dim ARMGUID As String = ""
            If e.KeyCode = Keys.Delete Then
                If IndRowInGridPlanning = -1 Then Exit Sub
                Dim maxIndRowInGridPlanning As Integer = DataSet_Target.tblWellPlanning.Rows.Count - 1
                If IndRowInGridPlanning > maxIndRowInGridPlanning Then Exit Sub
                If IndRowInGridPlanning < 0 Then Exit Sub
                Dim StartRow As Integer, EndRow As Integer
                Dim nextRow As Integer = 1
                ' The current row starts a block, so the following rows are counted until the next
                ' IndexRow of 1. For IndexRow values 1,2,3,1,2 and a current row of 0: k=1 and k=2
                ' raise nextRow to 3, k=3 stops the loop, and EndRow is 0+2=2.
                If CInt(DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning).Item("IndexRow")) = 1 Then
                    StartRow = IndRowInGridPlanning
                    If IndRowInGridPlanning = maxIndRowInGridPlanning Then
                        EndRow = IndRowInGridPlanning
                    Else
                        For k As Integer = IndRowInGridPlanning + 1 To maxIndRowInGridPlanning
                            If DataSet_Target.tblWellPlanning.Rows(k).Item("IndexRow") = 1 Then Exit For
                            nextRow += 1
                        Next
                        EndRow = StartRow + (nextRow - 1)
                    End If
                Else
                    nextRow = 1
                    ' nextRow grows before the test, so the header row is counted too. With the
                    ' same values and a current row of 4: k=3 sets nextRow to 2 and stops, so
                    ' StartRow is 4-1=3. The forward loop then finds no rows, and EndRow stays 4.
                    For k As Integer = IndRowInGridPlanning - 1 To 0 Step -1
                        nextRow += 1
                        If DataSet_Target.tblWellPlanning.Rows(k).Item("IndexRow") = 1 Then Exit For
                    Next
                    ' nextRow stays 1 only when the current row is 0, because the backward loop
                    ' then never runs. If no header is found going back, StartRow ends at 0.
                    If nextRow = 1 Then
                        StartRow = IndRowInGridPlanning
                    Else
                        StartRow = IndRowInGridPlanning - (nextRow - 1)
                    End If
                    nextRow = 1
                    For k As Integer = IndRowInGridPlanning + 1 To maxIndRowInGridPlanning
                        If DataSet_Target.tblWellPlanning.Rows(k).Item("IndexRow") = 1 Then Exit For
                        nextRow += 1
                    Next
                    EndRow = IndRowInGridPlanning + (nextRow - 1)
                End If

                ' Rows are deleted from the end back to the start. Removing a newly added row then
                ' cannot shift the indices of rows still to be deleted.
                For indexRow As Integer = EndRow To StartRow Step -1
                    DataSet_Target.tblWellPlanning.Rows(indexRow).Delete()
                Next

                ' Pending binding edits are committed before the adapter sends the deletions to
                ' the database. Only after that are the plans rebuilt for the current proposal
                ' curve.
                TblWellPlanningBindingSource.EndEdit()
                Me.TblWellPlanningTableAdapter.Update(Me.DataSet_Target.tblWellPlanning)

                BuildXPlans(indexProposalCurve)

            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Radio buttons raise CheckedChanged when they are unchecked as well, so only the newly
    ''' checked one goes on. Events during form load or while projection controls are loading are
    ''' ignored. If ProcessPlanCurveChanged returns True, it has handled the change.
    ''' </summary>
    Private Sub radDlsTfoMd2_CheckedChanged(sender As Object, e As EventArgs)
        If blnForm3DLoading = True Then Exit Sub
        If sender.checked = False Then Exit Sub
        If blnLoadingProjectionControls Then Exit Sub
        If ProcessPlanCurveChanged(sender) Then Exit Sub
        ' The radio's Tag selects the solve mode. Projection type 4 is then recalculated.
        SetQuijaOption2(sender.tag)
        CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
    End Sub

    ''' <summary>
    ''' Every box is made editable first, and then each mode marks its three inputs white and the
    ''' rest read-only in LightSteelBlue. radDlsTfoMd sets QuijaTypeFlag 1 and solveflag 4 with MD,
    ''' DLS and TFO as inputs. radDlsIncAzm sets 2 and 6 with DLS, INC and AZM. radIncAzmTVD sets 3
    ''' and 10 with INC, AZM and TVD. NS and EW are read-only in all three modes. An unknown tag
    ''' leaves every box editable and the flags unchanged.
    ''' </summary>
    Private Sub SetQuijaOption2(indexOption As String)
        Dim colorDisabled As Color
        colorDisabled = Color.LightSteelBlue
        tbtQ1MD2.ReadOnly = False
        tbtQ1DLS2.ReadOnly = False
        tbtQ1TFO2.ReadOnly = False
        tbtQ1INC2.ReadOnly = False
        tbtQ1AZM2.ReadOnly = False
        tbtQ1TVD2.ReadOnly = False
        tbtQ1NS2.ReadOnly = False
        tbtQ1EW2.ReadOnly = False
        Select Case indexOption
            Case "radDlsTfoMd"
                ClassProjection.QuijaTypeFlag = 1
                solveflag = 4
                tbtQ1MD2.Enabled = True
                tbtQ1DLS2.Enabled = True
                tbtQ1TFO2.Enabled = True
                tbtQ1INC2.ReadOnly = True
                tbtQ1AZM2.ReadOnly = True
                tbtQ1TVD2.ReadOnly = True
                tbtQ1NS2.ReadOnly = True
                tbtQ1EW2.ReadOnly = True
                tbtQ1MD2.BackColor = Color.White
                tbtQ1DLS2.BackColor = Color.White
                tbtQ1TFO2.BackColor = Color.White
                tbtQ1INC2.BackColor = colorDisabled
                tbtQ1AZM2.BackColor = colorDisabled
                tbtQ1TVD2.BackColor = colorDisabled
                tbtQ1NS2.BackColor = colorDisabled
                tbtQ1EW2.BackColor = colorDisabled
            Case "radDlsIncAzm"
                ClassProjection.QuijaTypeFlag = 2
                solveflag = 6
                tbtQ1MD2.ReadOnly = True
                tbtQ1DLS2.Enabled = True
                tbtQ1TFO2.ReadOnly = True
                tbtQ1INC2.Enabled = True
                tbtQ1AZM2.Enabled = True
                tbtQ1TVD2.ReadOnly = True
                tbtQ1NS2.ReadOnly = True
                tbtQ1EW2.ReadOnly = True
                tbtQ1MD2.BackColor = colorDisabled
                tbtQ1DLS2.BackColor = Color.White
                tbtQ1TFO2.BackColor = colorDisabled
                tbtQ1INC2.BackColor = Color.White
                tbtQ1AZM2.BackColor = Color.White
                tbtQ1TVD2.BackColor = colorDisabled
                tbtQ1NS2.BackColor = colorDisabled
                tbtQ1EW2.BackColor = colorDisabled
            Case "radIncAzmTVD"
                ClassProjection.QuijaTypeFlag = 3
                solveflag = 10
                tbtQ1MD2.ReadOnly = True
                tbtQ1DLS2.ReadOnly = True
                tbtQ1TFO2.ReadOnly = True
                tbtQ1INC2.Enabled = True
                tbtQ1INC2.ReadOnly = False
                tbtQ1AZM2.Enabled = True
                tbtQ1AZM2.ReadOnly = False
                tbtQ1TVD2.Enabled = True
                tbtQ1TVD2.ReadOnly = False
                tbtQ1NS2.ReadOnly = True
                tbtQ1EW2.ReadOnly = True
                tbtQ1MD2.BackColor = colorDisabled
                tbtQ1DLS2.BackColor = colorDisabled
                tbtQ1TFO2.BackColor = colorDisabled
                tbtQ1INC2.BackColor = Color.White
                tbtQ1AZM2.BackColor = Color.White
                tbtQ1TVD2.BackColor = Color.White
                tbtQ1NS2.BackColor = colorDisabled
                tbtQ1EW2.BackColor = colorDisabled
        End Select
    End Sub

    ''' <summary>
    ''' Three passes run in order, and each later pass overrides the ones before it. The first sets
    ''' control states by shape, the second by whether the target is a line, and the third applies
    ''' the LITH rules. Changing the order changes which control states win.
    ''' </summary>
    Private Sub ResetUpDownButtons(strShape As String)
        lblSlot.Enabled = True
        cmbSlotTargets.Enabled = True
        btnShowHardEditor.Visible = False
        ' Diameter and Side A are put back beside their own labels first. CIRCLE then swaps their
        ' positions, so choosing another shape afterwards restores the normal layout.
        DiameterUpDown.Top = lblDiameter.Top - 1
        SideAUpDown.Top = lblSideA.Top - 1
        Select Case strShape
            Case "CUBE"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = True
            Case "SQUARE"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = False
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = False
            Case "RECTANGLE"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = False
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = True
            Case "CIRCLE"
                DiameterUpDown.Top = lblSideA.Top - 1
                SideAUpDown.Top = lblDiameter.Top - 1
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = False
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = False
            Case "CYLINDER"
                DiameterUpDown.Enabled = True
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = False
                SideBUpDown.Enabled = False
            Case "ELLIPSE"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = True
            Case "ELLIPSOID"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = True
            Case "POLYGON"
                ' Polygons use a fixed diameter of 100, which is written to both the control and
                ' CurTarget.
                DiameterUpDown.Value = 100
                CurTarget.Diameter = 100
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = False
                SideBUpDown.Enabled = False
                btnShowHardEditor.Visible = True
            Case "POINT", "OTHER"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = False
                SideAUpDown.Enabled = False
                SideBUpDown.Enabled = False
            Case "HARD LINE", "LEASE LINE"
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = False
                SideBUpDown.Enabled = False
                lblSlot.Enabled = False
                cmbSlotTargets.Enabled = False
                btnShowHardEditor.Visible = True
            ' Any shape not listed, LITH included, gets all dimensions except rotation and loses
            ' slot selection. LITH is then overridden in the last pass.
            Case Else
                DiameterUpDown.Enabled = True
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = True
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = True
                lblSlot.Enabled = False
                cmbSlotTargets.Enabled = False
        End Select

        ' Each assignment stores the result of the comparison, so these controls are enabled only
        ' when the target is not a line.
        ComboBox1.Enabled = blnIsLine = False
        DirDiPUpDown.Enabled = blnIsLine = False
        DipUpDown.Enabled = blnIsLine = False
        ' Rotation is enabled only for lines, whatever the shape case set. For lines its label
        ' reads "Thickness:" and the thickness label reads "Height:".
        RotationUpDown.Enabled = blnIsLine
        XoffUpDown.Enabled = blnIsLine = False
        YoffUpDown.Enabled = blnIsLine = False
        ToolStrip2.Visible = blnIsLine = False

        NSUpdown.Enabled = blnIsLine = False
        EWUpDown.Enabled = blnIsLine = False
        Cl_DirUpdown.Enabled = blnIsLine = False
        ClosureUpdown.Enabled = blnIsLine = False

        If blnIsLine Then
            lblRotation.Text = "Thickness:"
            lblThickness.Text = "Height:"
        Else
            lblRotation.Text = "Rotation:"
            lblThickness.Text = "Thickness:"
        End If

        Select Case strShape
            Case "LITH"
                tbtTargetName.ReadOnly = True
                DiameterUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ThicknessUpDown.Enabled = False
                SideAUpDown.Enabled = True
                SideBUpDown.Enabled = True
                ComboBox1.Enabled = False
                DirOffUpDown.Enabled = False
                RotationUpDown.Enabled = False
                ' A PLANE lithology can also be renamed and offset in X and Y. Other lithologies
                ' keep only TVD, dip direction and dip editable.
                If CurTarget.TargetType = "PLANE" Then
                    tbtTargetName.ReadOnly = False
                    TVDUpDown.Enabled = True
                    DirDiPUpDown.Enabled = True
                    DipUpDown.Enabled = True
                    XoffUpDown.Enabled = True
                    YoffUpDown.Enabled = True
                Else
                    TVDUpDown.Enabled = True
                    DirDiPUpDown.Enabled = True
                    DipUpDown.Enabled = True
                    XoffUpDown.Enabled = False
                    YoffUpDown.Enabled = False
                End If
                ToolStrip2.Enabled = False
                NSUpdown.Enabled = False
                EWUpDown.Enabled = False
                Cl_DirUpdown.Enabled = False
                ClosureUpdown.Enabled = False
                pnlTargetColor.Visible = True
                TextureLabel.Visible = False
            Case Else
                ' The target toolstrip stays disabled when the form was opened from the target
                ' list.
                If IsFromTargetList = False Then
                    ToolStrip2.Enabled = True
                Else
                    ToolStrip2.Enabled = False
                End If
                TVDUpDown.Enabled = True
                DirOffUpDown.Enabled = True
                tbtTargetName.ReadOnly = False
                pnlTargetColor.Visible = True
                TextureLabel.Visible = True
        End Select
    End Sub

    Private Sub UpDownControls_GotFocus(sender As Object, e As EventArgs)
        Dim ctrl As NumericUpDown
        ctrl = sender
        ' The selection starts at 0, so typing replaces the shown value. Its length is the value's
        ' text length plus 3.
        ctrl.Select(0, ctrl.Value.ToString.Length + 3)
    End Sub

    Private Sub TVDUpDown_MouseClick(sender As Object, e As MouseEventArgs)
        ' The control's name is kept in Hoverover for other handlers to read.
        Hoverover = sender.name
    End Sub

    ''' <summary>
    ''' Stopping and restarting Timer1 on each wheel notch resets the 150 ms interval, so the tick
    ''' comes only after the wheel has been still that long. curObjectUsingTimer1 and the flag tell
    ''' the tick handler what to update.
    ''' </summary>
    Private Sub RotationUpDown_MouseWheel(sender As Object, e As MouseEventArgs)
        curObjectUsingTimer1 = "XTargets"
        With Timer1
            .Enabled = True
            .Stop()
            .Interval = 150
            .Start()
        End With
        blnRotationUpdownMouseWheelActive = True

    End Sub

    ''' <summary>
    ''' Space limits are recalculated for every target not marked deleted, or for IndTarget alone.
    ''' The center space is recalculated after the limits because it depends on them. Slant (type 5)
    ''' and aligned (type 6) projections are rebuilt only when their auto-calc boxes are checked.
    ''' </summary>
    Private Sub ProcessTVD_NS_EW_ValueChanged(Optional blnProcessForAllTargets As Boolean = False)
        Dim i As Integer
        If blnProcessForAllTargets Then
            Dim intCount = XTARGETS.Count
            For i = 1 To intCount
                If XTARGETS.Item(i).IsDeleted Then Continue For
                GetSpaceLimitForTarget(i)
            Next
        Else
            GetSpaceLimitForTarget(IndTarget)
        End If
        GetCenterSpace(Floorscale)
        If chkSlantAutoCalc2.Checked Then
            CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)
        End If
        If chkAlignedAutoCalc2.Checked Then
            CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Both branches restart Timer6 at 200 ms in the same way. Only the flag differs, and it tells
    ''' the tick handler whether a lithology or an ordinary target was wheeled.
    ''' </summary>
    Private Sub UpDownButtons_MouseWheel(sender As Object, e As EventArgs)
        If CurTarget.Shape = "LITH" Then
            With Timer6
                .Enabled = True
                .Stop()
                .Interval = 200
                .Start()
            End With

            blnMouseWheelingForLITH = True
        Else
            With Timer6
                .Enabled = True
                .Stop()
                .Interval = 200
                .Start()
            End With
            blnMouseWheelingForTargets = True
        End If
    End Sub

    ''' <summary>
    ''' Only the current target changes, and only when it is an undeleted LITH whose TVD, dip and
    ''' direction equal the cur values to 2 decimals. When NorthRef is -1 the stored direction is
    ''' used as it is. Otherwise convergence is subtracted for the comparison and added back when
    ''' storing. For example, stored 95 with convergence 2 compares as 93, and a new value of 100 is
    ''' stored as 102.
    ''' </summary>
    Public Sub Search3DFormation(NewName As String, NewTVD As Double, NewDip As Double, NewDir As Double, curTVD As Double, curDip As Double, curDir As Double, Optional strNewPattern As String = "")
        Dim DT_Target As Dataset_Target.TARGETSRow = XTARGETS.Item(IndTarget).TargetInfo, curDirection As Double
        If CurProject.NorthRef = -1 Then
            curDirection = DT_Target.RKB_DIRECTION
        Else
            curDirection = DT_Target.RKB_DIRECTION - CurProject.Convergence
        End If
        If DT_Target.SHAPE = "LITH" Then
            If XTARGETS.Item(IndTarget).IsDeleted = False Then
                ' Rounding lets small floating-point noise still match; for example, 1234.567 and
                ' 1234.5701 both round to 1234.57.
                If Round(DT_Target.TVD, 2) = Round(curTVD, 2) AndAlso Round(DT_Target.RKB_DIP, 2) = Round(curDip, 2) AndAlso Round(curDirection, 2) = Round(curDir, 2) Then

                    DT_Target.TVD = NewTVD
                    DT_Target.RKB_DIP = NewDip
                    If CurProject.NorthRef = -1 Then
                        DT_Target.RKB_DIRECTION = NewDir
                    Else
                        DT_Target.RKB_DIRECTION = NewDir + CurProject.Convergence
                    End If
                    ' The mesh is moved to the new position with Side_B passed before Side_A. The
                    ' checkbox caption shows NewDir in the displayed reference, not the stored
                    ' direction.
                    XTARGETS.Item(IndTarget).SetTargetPosition(XTARGETS.Item(IndTarget).TargetMesh, DT_Target.Side_B, DT_Target.Side_A, 0)
                    chkBoxTargets(IndTarget).Text = DT_Target.NAME + " (" + CStr(DT_Target.TVD) + " _ " + CStr(DT_Target.RKB_DIP) + " _ " + CStr(NewDir) + ")"
                End If
            End If
        End If
        DT_Target = Nothing
    End Sub

    ''' <summary>
    ''' When radTarLocal is not checked, the local EW/NS offsets are rotated to grid north with a
    ''' zero tie-in. The project origin is added and the result rounded to 2 decimals. It is written
    ''' to both the target row and CurTarget before GetTargetEastingNorthing is called.
    ''' </summary>
    Private Sub GetValuesForTargetHorizontal()
        Try
            Dim OutEasting As Double, outNorthing As Double
            If radTarLocal.Checked = False Then
                ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, CurTarget.LocalEW, CurTarget.LocalNS, CurProject.Convergence, 0, 0, OutEasting, outNorthing)
                XTARGETS.Item(IndTarget).TargetInfo.Easting = Round(OutEasting + CurProject.OriginEasting, 2)
                XTARGETS.Item(IndTarget).TargetInfo.Northing = Round(outNorthing + CurProject.OriginNorthing, 2)
                CurTarget.Easting = XTARGETS.Item(IndTarget).TargetInfo.Easting
                CurTarget.Northing = XTARGETS.Item(IndTarget).TargetInfo.Northing
                GetTargetEastingNorthing(XTARGETS.Item(IndTarget).TargetInfo.Easting, XTARGETS.Item(IndTarget).TargetInfo.Northing)
            Else
                Dim strMsg As String = ""
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            ' Errors are always logged. The stack trace is shown only in debug mode.
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetValuesForTargetHorizontal")
        End Try
    End Sub

    ''' <summary>
    ''' Does the same conversion as GetValuesForTargetHorizontal but returns the result through the
    ''' ByRef arguments and changes no target. For example, a converted easting of 10.004 with an
    ''' origin of 500000 gives 500010.00.
    ''' </summary>
    Public Sub GetGridCoordinatesForTarget(LocalTargetEW As Double, LocalTargetNS As Double, ByRef OutEasting As Double, ByRef OutNorthing As Double)
        Dim OutEasting_LocalTargeToGridNorthing, OutNorthing_LocalTargeToGridNorthing As Double
        ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, LocalTargetEW, LocalTargetNS, CurProject.Convergence, 0, 0, OutEasting_LocalTargeToGridNorthing, OutNorthing_LocalTargeToGridNorthing)
        OutEasting = Round(OutEasting_LocalTargeToGridNorthing + CurProject.OriginEasting, 2)
        OutNorthing = Round(OutNorthing_LocalTargeToGridNorthing + CurProject.OriginNorthing, 2)
    End Sub

End Class
