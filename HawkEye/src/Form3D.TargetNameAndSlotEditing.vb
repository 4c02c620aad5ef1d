' Applies edits made in the Edit Target panel to the selected target. Each handler writes either
' to the 3D scene's target (XTARGETS(IndTarget)) or to the target list's row (TargetListRow),
' depending on IsFromTargetList. Numeric edits update CurTarget and the row, then recompute the
' grid easting and northing from the local offsets about the project's current slot. Name, shape
' and slot edits rebuild meshes, labels, tree nodes and combo lists, and queue the target's uid
' for the server. Handlers return early while blnFillingEditTargetGroup is set, and
' EDITTARGETGROUP.Tag = True marks the panel as edited.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Procedure to process updown from Target List
    ''' </summary>
    ''' <param name="sender"></param>
    Public Sub ProcessTargUpdownForTargetList(ByVal sender As NumericUpDown)

        If blnWorkingWithSideBofTargetPlane = True Then Exit Sub 'Cancel updating targets as UpDown values and Databaes values are being assigned programmatically
        If blnFillingEditTargetGroup = True Then Exit Sub
        ' Read-only updowns only display values, so their changes are ignored.
        If sender.ReadOnly = True Then Exit Sub
        ' Keeps the control being edited in form-level state.
        curUpdownControl = sender
        Dim ConvergenceVS As Single = 0.05

        Try
            ' The reference point is the current slot's easting and northing. If no slot row
            ' matches, FindBySLOT_ID gives Nothing, the Item call throws, and the Catch below
            ' leaves the target unchanged.
            EASTREFERENCE = CType(DataSet_Target.Slots.FindBySLOT_ID(CurProject.CurSlotReference).Item("Easting"), Double)
            NORTHREFERENCE = CType(DataSet_Target.Slots.FindBySLOT_ID(CurProject.CurSlotReference).Item("Northing"), Double)


            Dim Eastings As Double
            Dim Northings As Double
            Dim NSRKB As Double

            ' Dispatches on the upper-cased control name, so the case of the designer name does
            ' not matter. Each branch writes the value both to CurTarget and to the list row.
            Select Case sender.Name.ToString.ToUpper
                Case "TVDUPDOWN"
                    ' NSRKB ends as the subsea depth, while RKB_TVD holds the depth below the
                    ' reference. With subsea checked, 1000 and RefTVDToMSL 25 give RKB_TVD 1025
                    ' and TVD 1000. Otherwise the value is RKB, and the MSL offset is subtracted:
                    ' RefTVDToMSL when the datum type is MSL_Below, else StructAndSlotToMSL.
                    If radTarSubsea.Checked = True Then
                        NSRKB = sender.Value
                        TargetListRow.RKB_TVD = sender.Value + CurProject.RefTVDToMSL
                    Else
                        TargetListRow.RKB_TVD = sender.Value
                        If CurProject.RefTVDType = CommonHawkeyeClasses.FlowControlReferenceDatumType.MSL_Below Then
                            NSRKB = sender.Value - CurProject.RefTVDToMSL
                        Else
                            NSRKB = sender.Value - StructAndSlotToMSL
                        End If
                    End If
                    CurTarget.TVD = NSRKB
                    TargetListRow.TVD = NSRKB
                    ' The control's Tag holds the subsea depth, not the value it shows.
                    sender.Tag = NSRKB
                Case "NSUPDOWN"
                    Dim error_msg As String = ""

                    ' An invalid value exits before anything is written, so the easting and
                    ' northing below are not recomputed. The message is not shown here.
                    If Not ValidUpdownControl(sender, error_msg) Then
                        Exit Sub
                    End If

                    CurTarget.LocalNS = sender.Value
                    If Not (TargetListRow Is Nothing) Then
                        TargetListRow.NS = CType(sender.Value, Double)
                    End If

                    ' CalcVS derives closure distance and direction from the local EW/NS offsets.
                    ' The two polar updowns are then set to match.
                    DataModule.CalcVS(CurTarget.LocalEW, CurTarget.LocalNS, CurTarget.Closure, CurTarget.ClDir)
                    Cl_DirUpdown.Value = CType(CurTarget.ClDir, Decimal)
                    ClosureUpdown.Value = CType(CurTarget.Closure, Decimal)
                Case "EWUPDOWN"
                    Dim error_msg As String = ""

                    If Not ValidUpdownControl(sender, error_msg) Then
                        Exit Sub
                    End If

                    CurTarget.LocalEW = sender.Value
                    If Not (TargetListRow Is Nothing) Then
                        TargetListRow.EW = CType(sender.Value, Double)
                    End If

                    DataModule.CalcVS(CurTarget.LocalEW, CurTarget.LocalNS, CurTarget.Closure, CurTarget.ClDir)
                    Cl_DirUpdown.Value = CType(CurTarget.ClDir, Decimal)
                    ClosureUpdown.Value = CType(CurTarget.Closure, Decimal)

                Case "CL_DIRUPDOWN"
                    CurTarget.ClDir = sender.Value
                    ' This is the reverse of the NS/EW case: GetXYCoordinates turns closure
                    ' direction and distance back into local EW and NS. The cartesian updowns and
                    ' the row follow, and the direction itself is kept in Field12.
                    DataModule.GetXYCoordinates(CurTarget.ClDir, CurTarget.Closure, 1, 0, 0, CurTarget.LocalEW, CurTarget.LocalNS)
                    NSUpdown.Value = CType(CurTarget.LocalNS, Decimal)
                    EWUpDown.Value = CType(CurTarget.LocalEW, Decimal)
                    TargetListRow.NS = CurTarget.LocalNS
                    TargetListRow.EW = CurTarget.LocalEW
                    TargetListRow.Field12 = sender.Value
                Case "CLOSUREUPDOWN"
                    CurTarget.Closure = sender.Value
                    ' Same conversion as the direction case. Here the closure distance is kept in
                    ' Field13.
                    DataModule.GetXYCoordinates(CurTarget.ClDir, CurTarget.Closure, 1, 0, 0, CurTarget.LocalEW, CurTarget.LocalNS)
                    NSUpdown.Value = CType(CurTarget.LocalNS, Decimal)
                    EWUpDown.Value = CType(CurTarget.LocalEW, Decimal)
                    TargetListRow.NS = CurTarget.LocalNS
                    TargetListRow.EW = CurTarget.LocalEW
                    TargetListRow.Field13 = sender.Value
                Case "DIAMETERUPDOWN"
                    ' Reads DiameterUpDown directly. This is the same control as sender, because
                    ' dispatch is by name.
                    CurTarget.Diameter = CType(DiameterUpDown.Value, Single)
                    TargetListRow.Circle_Diameter = sender.Value
                Case "ROTATIONUPDOWN"
                    ' The rotation value is stored in WallThickness and in the row's Field5.
                    CurTarget.WallThickness = sender.Value
                    TargetListRow.Field5 = sender.Value
                Case "THICKNESSUPDOWN"
                    CurTarget.Thickness = CType(ThicknessUpDown.Value, Double)
                    TargetListRow.Thickness = sender.Value
                Case "SIDEAUPDOWN"
                    ' Side lengths have a floor of 1 when LENUNIT is True and 0.3 otherwise. For
                    ' example, 0.1 with LENUNIT False becomes 0.3. Setting Value raises
                    ' ValueChanged again with the corrected value.
                    If SideAUpDown.Value < IIf(LENUNIT = True, 1, 0.3) Then
                        SideAUpDown.Value = IIf(LENUNIT = True, 1, 0.3)
                    End If
                    CurTarget.Side_A = CType(SideAUpDown.Value, Double)
                    TargetListRow.Side_A = sender.Value
                Case "SIDEBUPDOWN"
                    If SideBUpDown.Value < IIf(LENUNIT = True, 1, 0.3) Then
                        SideBUpDown.Value = IIf(LENUNIT = True, 1, 0.3)
                    End If
                    CurTarget.Side_B = CType(SideBUpDown.Value, Double)
                    TargetListRow.Side_B = sender.Value
                Case "DIRDIPUPDOWN"
                    ' A direction of 360 is stored as 0, so both ends of the circle give one
                    ' value.
                    If sender.Value = 360 Then sender.Value = 0
                    CurTarget.RKB_Direction = CType(DirDiPUpDown.Value, Single)
                    TargetListRow.RKB_DIRECTION = sender.Value
                    sender.Tag = sender.Value
                Case "DIPUPDOWN"
                    CurTarget.RKB_Dip = CType(sender.Value, Single)
                    TargetListRow.RKB_DIP = sender.Value
                    sender.Tag = sender.Value
                Case "DIROFFUPDOWN"
                    CurTarget.TVD_Offset = CType(DirOffUpDown.Value, Single)
                    TargetListRow.TVD_Offset = sender.Value
                Case "XOFFUPDOWN"
                    CurTarget.XOffset = CType(XoffUpDown.Value, Double)
                    TargetListRow.Xoffset = sender.Value
                Case "YOFFUPDOWN"
                    CurTarget.YOffset = CType(YoffUpDown.Value, Double)
                    TargetListRow.Yoffset = sender.Value
                Case "OPACITYUPDOWN"
                    ' Opacity is held between 5 and 100 before it becomes the integer
                    ' Translucency. For example, 2 is stored as 5 and 120 as 100.
                    If OpacityUpDown.Value < 5 Then OpacityUpDown.Value = 5
                    If OpacityUpDown.Value > 100 Then OpacityUpDown.Value = 100
                    CurTarget.Translucency = CInt(OpacityUpDown.Value)
                    TargetListRow.Translucency = sender.Value
            End Select

            Dim XYcoord As Integer
            ' Runs after every branch, so even a depth or opacity edit rewrites the easting and
            ' northing. InpNorthRefXY places the row's local EW/NS about the slot reference, using
            ' the project's north reference and the grid convergence.
            XYcoord = InpNorthRefXY(CurProject.NorthRef, TargetListRow.EW, TargetListRow.NS, EASTREFERENCE, NORTHREFERENCE, Eastings, Geo.Convergence, Northings)

            CurTarget.Easting = Eastings
            CurTarget.Northing = Northings

            GetTargetEastingNorthing(Eastings, Northings)

            ' The row gets the coordinates as text with two decimals, so 451234.567 becomes
            ' "451234.57".
            TargetListRow.Easting = Format(Eastings, "0.00")
            TargetListRow.Northing = Format(Northings, "0.00")
            ' Commits the pending row edit. TarAdjustForTarList tells the list side that it has
            ' changes to apply.
            TargetListRow.EndEdit()
            TarAdjustForTarList = True

            EDITTARGETGROUP.Tag = True

        Catch ex As Exception
            ' Failures are only logged. The message box appears only in DebugMode.
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Procedure to handle updown value changes; value,tag,and datarows to be updated.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UpDownButtons_ValueChanged(sender As Object, e As EventArgs)

        ' Every updown change goes through ProcessTargetUpdownControls, not the list routine
        ' above.
        ProcessTargetUpdownControls(CType(sender, NumericUpDown))

    End Sub

    Private Sub EDITTARGETGROUP_MouseEnter(sender As Object, e As EventArgs) Handles EDITTARGETGROUP.MouseEnter
        Hoverover = ""

    End Sub

    Private Sub EDITTARGETGROUP_MouseLeave(sender As Object, e As EventArgs) Handles EDITTARGETGROUP.MouseLeave
        ' When the pointer leaves the panel, focus moves to Picture0 and away from the panel's
        ' controls.
        Picture0.Select()

    End Sub

    Private Sub EDITTARGETGROUP_VisibleChanged(sender As Object, e As EventArgs) Handles EDITTARGETGROUP.VisibleChanged
        ' Hidden, the panel gives up the focus as on Windows (Mono leaves it in the name box), so the name is validated
        ' while IndTarget is still its target. Mono validates every box when the window closes: a hidden panel's name
        ' box is left out then, or it would write its name into the target of another file.
        If Not EDITTARGETGROUP.Visible AndAlso EDITTARGETGROUP.ContainsFocus Then Picture0.Select()
        tbtTargetName.CausesValidation = EDITTARGETGROUP.Visible
    End Sub

    ''' <summary>
    ''' Procedure to fill combobox with possible targets shapes
    ''' </summary>
    ''' <param name="strShape"></param>
    ''' <remarks></remarks>
    Private Sub FillTargetShapes(ByVal strShape As String)
        ' Clearing first keeps repeated calls from adding items twice. Hard and lease lines may
        ' only switch between each other, LITH stays LITH, and every other shape chooses from the
        ' general list. The slot list is then refilled.
        ComboBox1.Items.Clear()
        Dim strArray() As String
        Select Case strShape
            Case "HARD LINE", "LEASE LINE"
                strArray = New String() {"HARD LINE", "LEASE LINE"}
                ComboBox1.Items.AddRange(strArray)
            Case "LITH"
                ComboBox1.Items.Add("LITH")
            Case Else
                strArray = New String() {"CYLINDER", "CUBE", "POLYGON", "CIRCLE", "ELLIPSE", "SQUARE", "RECTANGLE", "ELLIPSOID", "POINT", "OTHER"}
                ComboBox1.Items.AddRange(strArray)
        End Select
        FillcmbSlotTargets()
    End Sub
    ''' <summary>
    ''' Procedure to fill combo box with the slots of current structure
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FillcmbSlotTargets()
        Dim newrow As DataRow

        Try
            ' While this flag is set, cmbSlotTargets_TextChanged returns without writing when
            ' DataSource is assigned. Finally clears the flag even after an error.
            blnFillingEditTargetGroup = True
            TargetSlots = New Dataset_Target.SlotsDataTable
            TargetSlots.Rows.Clear()
            SlotsTableAdapter.Connection.ConnectionString = ConnectString
            ' Loads only the slots of the target's structure into a fresh table.
            SlotsTableAdapter.FillByStruct_ID(TargetSlots, CType(CurTarget.Struct_Id, Integer))
            ' A SLOT_ID 0 row named "Not Assigned" goes in at index 0, so it heads the list. Slot
            ' 0 is the value that cmbSlotTargets_TextChanged treats as unassigned. Its STRUCT_ID
            ' comes from CurProject.LastStructure.
            newrow = TargetSlots.NewRow
            newrow("SLOT_ID") = 0
            newrow("Slot_Name") = "Not Assigned"
            newrow("STRUCT_ID") = CurProject.LastStructure
            TargetSlots.Rows.InsertAt(newrow, 0)
            cmbSlotTargets.DataSource = TargetSlots
            cmbSlotTargets.DisplayMember = "Slot_Name"
            cmbSlotTargets.ValueMember = "SLOT_ID"
        Catch ex As Exception
            LogException(ex)
        Finally
            blnFillingEditTargetGroup = False
        End Try
    End Sub

    ''' <summary>
    ''' Function to validate the content of textbox where the length of the text will be checked.
    ''' </summary>
    ''' <param name="sender">Textbox to be validated</param>
    ''' <param name="errorMessage">Error message</param>
    ''' <returns></returns>
    Private Function ValidTextBox(ByVal sender As TextBox, ByRef errorMessage As String) As Boolean

        ' An empty name fails with a message. A name longer than 50 characters is cut to its first
        ' 50 and accepted, so a 60-character name keeps characters 1 to 50.
        If sender.Text.Length = 0 Then
            errorMessage = "Enter target name."
            Return False
        End If

        If sender.Text.Length > 50 Then sender.Text = sender.Text.Substring(0, 50)

        Return True
    End Function
    ''' <summary>
    ''' Procedure to adjust target names from the target list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tbtTargetName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only list edits are flagged here. The name itself is written in tbtTargetName_Validated.
        If IsFromTargetList = False Then Exit Sub

        TarAdjustForTarList = True
        tbtTargetNameChanged = True
    End Sub

    Public Sub UpdateTargetFromRemoteDB(ByVal TargetID As Integer, ByVal blnChangeName As Boolean)
        Try
            ' XTARGETS is looked up by the target ID as a string, and its Index becomes IndTarget
            ' for the routines that follow. The mesh is rebuilt from TargetInfo and PointsTable,
            ' and colour is reapplied. The render loop and plots are told to refresh, and the
            ' label is redone only when blnChangeName is True.
            IndTarget = CInt(XTARGETS(CStr(TargetID)).Index)
            XTARGETS(IndTarget).BuildTargetMesh(XTARGETS(IndTarget).TargetMesh, XTARGETS(IndTarget).TargetInfo, XTARGETS(IndTarget).PointsTable)
            UpdateColorAndTexture()
            indexTargetNeedProcessed = IndTarget
            LoopTime = 0
            QP_QuickPlotComponents.UpdatePlotsFromOutsideEvents()
            If blnChangeName = True Then UpdateNameForTarget()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub UpdateNameForTarget()
        Try
            Dim strDepthText As String = ""
            ' Subsea 0 shows the subsea TVD. Any other value shows TVD plus RefTVDToMSL, so TVD
            ' 1000 with 25 gives 1025.00. The tree item reads "NAME (depth)".
            If XTARGETS(IndTarget).TargetInfo.Subsea = 0 Then
                strDepthText = strSubseaDepth & Format(XTARGETS(IndTarget).TargetInfo.TVD, "0.00")
            Else
                strDepthText = strRKBTVD & Format(XTARGETS(IndTarget).TargetInfo.TVD + CurProject.RefTVDToMSL, "0.00")
            End If

            CType(chkBoxTargets(IndTarget), Xceed.SmartUI.SmartItem).Text = XTARGETS(IndTarget).TargetInfo.NAME & " (" & strDepthText & ")"

            ' The text mesh is recreated with the new name. Hard and lease lines get no visible
            ' label.
            XTARGETS(IndTarget).TarTextMesh = XTARGETS(IndTarget).CreateTarTextMesh()
            Select Case XTARGETS(IndTarget).TargetInfo.SHAPE
                Case "HARD LINE", "LEASE LINE"
                    XTARGETS(IndTarget).TarTextMesh.Enable(False)
            End Select
            ' The next pass of the render loop shows the label and redraws the target's name on the charts (LoopTime 0).
            ActivateRenderTV()

            ' The clone table is updated only when it exists and holds a row with this TARG_ID.
            If Not CloneTargetsTable Is Nothing Then
                If Not (CloneTargetsTable.Rows.Find(XTARGETS(IndTarget).TargetInfo.TARG_ID) Is Nothing) Then
                    CloneTargetsTable.Rows.Find(XTARGETS(IndTarget).TargetInfo.TARG_ID).Item("Name") = XTARGETS(IndTarget).TargetInfo.NAME
                End If
            End If

            'UPDATE TARGET NAME IS SURVEY QC
            ' The first and second target lists are bound to the targets' names, so they are bound again.
            FillTargetsComboboxes()

            SetTargetList()

            GridControl1.Columns("TargetID").CellViewerManager = New Xceed.Grid.Viewers.ComboBoxViewer(TargetPlanDataset, "TARGETS", "TARG_ID", "%NAME%")
            UpdateTargetToServer(XTARGETS(IndTarget).TargetInfo.Field3)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to update target name from edit target group panel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tbtTargetName_Validated(sender As Object, e As EventArgs)
        ' Clears any error from a previous Validating failure before anything else.
        ErrorProvider1.SetError(CType(sender, Control), "")
        If blnFillingEditTargetGroup = True Then Exit Sub 'Cancel updating as decisions of updowns are being handled programmatically
        ' Panel edits write to the scene target and save the TARGETS table through the adapter.
        ' List edits only change TargetListRow and keep the old name in PreviousTargetName. In
        ' both paths an empty box is stored as a single space.
        If IsFromTargetList = False Then
            If tbtTargetName.Text = "" Then
                XTARGETS(IndTarget).TargetInfo.NAME = " "
            Else
                XTARGETS(IndTarget).TargetInfo.NAME = tbtTargetName.Text
            End If
            CurTarget.Name = XTARGETS(IndTarget).TargetInfo.NAME
            TARGETSTableAdapter1.Update(Me.DataSet_Target.TARGETS)
            ' The render loop redoes this target on its next pass, starting from LoopTime 0.
            indexTargetNeedProcessed = IndTarget
            LoopTime = 0
            UpdateNameForTarget()
        Else
            PreviousTargetName = TargetListRow.NAME
            If tbtTargetName.Text = "" Then
                TargetListRow.NAME = " "
            Else
                TargetListRow.NAME = tbtTargetName.Text
            End If
            CurTarget.Name = TargetListRow.NAME
            UpdateTargetToServer(TargetListRow.Field3)
        End If
        EDITTARGETGROUP.Tag = True
        QP_QuickPlotComponents.UpdatePlotsFromOutsideEvents()
    End Sub

    Public Sub UpdateTargetToServer(ByVal TargetUid As Object)
        ' Field viewers never queue server updates, and a DBNull uid is skipped.
        If intViewer = TypeUsage.Field Then Exit Sub
        If Not Convert.IsDBNull(TargetUid) Then
            Dim strTargetUid As String = TargetUid.ToString()

            ' The uid goes into strUpdatedTargetUids wrapped in backquotes.
            SearchAndAdd(LT_Viewer.strUpdatedTargetUids, "`" & strTargetUid & "`", True)
        End If
    End Sub

    ''' <summary>
    ''' Procedure to validate target name from edit target group control
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tbtTargetName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim error_msg As String = ""

        ' Cancelling keeps focus in the box and selects its text. The ErrorProvider shows the
        ' reason.
        If Not ValidTextBox(CType(sender, TextBox), error_msg) Then
            ' Cancel the event and select the text to be corrected by the user            
            e.Cancel = True
            sender.Select(0, sender.Text.Length)
            ' Set the ErrorProvider error with the text to display.           
            ErrorProvider1.SetError(CType(sender, Control), error_msg)
        End If
    End Sub
    ''' <summary>
    ''' Procedure to monitor shape combobox click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ComboBox1_Click(sender As Object, e As EventArgs)
        ' Clicks count as list changes only in list mode.
        If IsFromTargetList = False Then Exit Sub


        TarAdjustForTarList = True
    End Sub
    ''' <summary>
    ''' Procedure to proess target shape change from either the target group control or target list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ComboBox1_TextChanged(sender As Object, e As EventArgs)
        If blnFillingEditTargetGroup = True Then Exit Sub 'Cancel updating as decisions of updowns are being handled programmatically
        ' In panel mode, a shape change rebuilds the target mesh and colour. It then reshapes the
        ' updowns for the new shape, refills the panel, queues the uid and asks the render loop
        ' and plots to refresh.
        If IsFromTargetList = False Then
            XTARGETS(IndTarget).TargetInfo.SHAPE = ComboBox1.Text
            CurTarget.Shape = XTARGETS(IndTarget).TargetInfo.SHAPE
            XTARGETS(IndTarget).BuildTargetMesh(XTARGETS(IndTarget).TargetMesh, XTARGETS(IndTarget).TargetInfo, XTARGETS(IndTarget).PointsTable)
            UpdateColorAndTexture()
            ResetUpDownButtons(ComboBox1.Text)
            FillTargetGroup()
            EDITTARGETGROUP.Tag = True
            UpdateTargetToServer(XTARGETS(IndTarget).TargetInfo.Field3)
            indexTargetNeedProcessed = IndTarget
            LoopTime = 0
            QP_QuickPlotComponents.UpdatePlotsFromOutsideEvents()
        Else
            TargetListRow.SHAPE = ComboBox1.Text
            CurTarget.Shape = TargetListRow.SHAPE
            ' In list mode, choosing POLYGON applies the list's pending changes at once. The
            ' grid's current cell is saved by row and column index first and restored afterwards.
            ' Nothing is applied when frmTargetsList is Nothing.
            If ComboBox1.Text = "POLYGON" Then
                If IsFromTargetList = True And Not (frmTargetsList Is Nothing) Then
                    Dim old_cell As DataGridViewCell = frmTargetsList.gridAuthor.CurrentCell
                    Dim intcol As Integer = old_cell.ColumnIndex
                    Dim introw As Integer = old_cell.RowIndex
                    frmTargetsList.ApplyChangesForTargets()
                    ApplyChangesForTargetsFromTargetList()
                    frmTargetsList.gridAuthor.CurrentCell = frmTargetsList.gridAuthor.Rows(introw).Cells(intcol)
                    frmTargetsList.gridAuthor.CurrentCell.Selected = True
                End If
            Else
                TargetListRow.SHAPE = ComboBox1.Text
                CurTarget.Shape = TargetListRow.SHAPE
                ' Other shapes only reset the updowns and refill the panel.
                ResetUpDownButtons(ComboBox1.Text)
                FillTargetGroup()
                EDITTARGETGROUP.Tag = True
            End If

            UpdateTargetToServer(TargetListRow.Field3)
        End If
    End Sub
    ''' <summary>
    ''' Procedure to monitor slot combobox click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmbSlotTargets_Click(sender As Object, e As EventArgs)
        ' Clicks count as list changes only in list mode.
        If IsFromTargetList = False Then Exit Sub


        TarAdjustForTarList = True
    End Sub

    ''' <summary>
    ''' Procedure to process slot assignment change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' 20201009-Change in the slot is synch with the paint nodes and the target as there is no drag and drop option.
    ''' </remarks>
    Private Sub cmbSlotTargets_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If blnFillingEditTargetGroup = True Then Exit Sub 'Cancel updating as decisions of updowns are being handled programmatically


        If IsFromTargetList = False Then
            ' SelectedValue is the SLOT_ID, where 0 means "Not Assigned".
            XTARGETS(IndTarget).TargetInfo.SLOT_Assigned = CInt(cmbSlotTargets.SelectedValue)
            CurTarget.Slot_Assigned = XTARGETS(IndTarget).TargetInfo.SLOT_Assigned
            Dim lngStructId As Integer = CurTarget.Struct_Id
            Dim lngSlotId As Integer = CurTarget.Slot_Assigned
            ' The chkBoxTargets and XTARGETS arrays are indexed by IndTarget, not by TARG_ID.
            Dim lngTargetId As Integer = IndTarget
            Dim strStructNodeName As String = "STR" & lngStructId
            Dim sitStructNode As Xceed.SmartUI.Controls.TreeView.Node = CType(currentFillNode.Items(strStructNodeName), Xceed.SmartUI.Controls.TreeView.Node)

            ' The target's tree item is removed from its old parent before being placed again.
            ' Because SLOT_Assigned was just set to lngSlotId, the branch below depends only on
            ' whether the slot is nonzero.
            chkBoxTargets(lngTargetId).ParentItem.Items.Remove(chkBoxTargets(lngTargetId))

            If XTARGETS(lngTargetId).TargetInfo.SLOT_Assigned = lngSlotId AndAlso lngSlotId <> 0 Then
                ' An assigned target goes under its slot node "SLO<id>" with a "TAL`" tag. An
                ' unassigned one goes under the structure node "STR<id>" with a "TAR`" tag.
                chkBoxTargets(lngTargetId).Tag = "TAL`" & lngTargetId

                Dim sitSlotNode As Xceed.SmartUI.Controls.TreeView.Node = CType(sitStructNode.Items("SLO" & lngSlotId), Xceed.SmartUI.Controls.TreeView.Node)

                SortTargetNodes(sitSlotNode, lngTargetId, lngTargetId, lngSlotId)
            Else
                chkBoxTargets(lngTargetId).Tag = "TAR`" & lngTargetId
                SortTargetNodes(sitStructNode, lngTargetId, lngTargetId, lngStructId)
            End If
        Else
            ' In list mode only the row and CurTarget change, and the tree is left as it is.
            TargetListRow.SLOT_Assigned = CInt(cmbSlotTargets.SelectedValue)
            CurTarget.Slot_Assigned = TargetListRow.SLOT_Assigned
        End If

        EDITTARGETGROUP.Tag = True
    End Sub

End Class
