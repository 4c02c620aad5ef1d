' This code drives the well-planning grid of the 3D form. Choosing a projection type in the
' add-projection combo shows that type's input group, seeds it from the last planning row and
' resets that type's ClassProjection fields. Rows of tblWellPlanning form blocks, each starting at
' a row whose IndexRow is 1, and IndRowInGridPlanning (the current grid row) is shared by the
' combo, Delete-key and target handlers to find a block. Target changes are written into the
' block's serialized ProjectionData and saved at once. Deleting a block saves and then rebuilds
' the plans, while CleancurXPlans and ClearXPlans disable meshes and drop chart series.
Imports Surveys
Imports GemBox.Spreadsheet
Imports System.String

Imports System.Windows.Forms.DataVisualization.Charting
Imports Steema.TeeChart
Imports Steema.TeeChart.Styles
Imports System.Math
Imports System.Collections.ObjectModel
Imports System.Data.OleDb

Partial Public Class Form3D
    Inherits Form

    Private Sub cmbAddProjection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Exits while the form loads, or when SelectedValue still reports a DataRowView rather
        ' than the bound value. These two exits come before the Try, so the Finally block does not
        ' clear blncmbAddProjWasClicked for them.
        If blnForm3DLoading Then Exit Sub
        If cmbAddProjection.SelectedValue Is Nothing OrElse cmbAddProjection.SelectedValue.ToString = "System.Data.DataRowView" Then Exit Sub
        ' No grid row is current while a new projection is being set up.
        IndRowInGridPlanning = -1
        Try

            ' Only codes 2, 3, 4, 5, 6 and 8 pick a group below; any other value of 1 or more
            ' passes through with colorP left at 0.
            Dim intSelectedValue As Integer = CInt(cmbAddProjection.SelectedValue)
            If intSelectedValue < 1 Then
                Exit Sub
            End If
            Dim colorP As Integer
            ' Both stay at -999.9999999 unless case 2 or 3 reads the last row, and they are passed
            ' as-is to ResetProjectionInputControls.
            Dim lastMD As Double = -999.9999999
            Dim lastTVD As Double = -999.9999999
            Select Case intSelectedValue
                Case 2 'SelectedIndex = Projection_MD
                    PopupGroup(rbMDProjection, MDPROJECTIONGROUP)
                    colorP = ClassProjection.StraightColor
                    ' Reads the last row of the grid. On an empty table the index is -1, and the
                    ' exception goes to the Catch below.
                    lastMD = CDbl(DataSet_Target.tblWellPlanning.Rows(DataSet_Target.tblWellPlanning.Rows.Count - 1).Item("MD"))

                Case 3 'SelectedIndex = Projection_TVD
                    PopupGroup(TVD, TVDPROJECTIONGROUP)
                    colorP = ClassProjection.TVDColor
                    lastTVD = CDbl(DataSet_Target.tblWellPlanning.Rows(DataSet_Target.tblWellPlanning.Rows.Count - 1).Item("TVD"))

                Case 4 'SelectedIndex = Projection_DLSAtMD
                    PopupGroup(Nudge, QUIJAPROJECTIONGROUP)
                    colorP = ClassProjection.QuijaColor


                Case 5 'SelectedIndex = Projection_Slant
                    PopupGroup(Slant, SlantProjectionGroup)
                    ClassProjection.SlantAutoFlag = 0
                    colorP = ClassProjection.SlantColor

                Case 6 'SelectedIndex = Projection_Aligned
                    PopupGroup(Aligned, ALIGNEDPROJECTIONGROUP)
                    ClassProjection.AlignAutoFlag = 0
                    colorP = ClassProjection.AlignedColor

                Case 8 'SelectedIndex = Projection_Horizontal
                    PopupGroup(Horizontal, HORIZONTALPROJECTIONGROUP)
                    colorP = ClassProjection.HorzColor

            End Select
            ' Target and aligned-extension settings are reset only for a real click. A
            ' programmatic selection keeps the values already held in ClassProjection.
            If blncmbAddProjWasClicked Then

                Select Case intSelectedValue
                    Case 5
                        ' -1 is the "Need To Select" id that SetTargetList puts at the top of the
                        ' target list.
                        ClassProjection.Target_1 = -1

                    Case 6
                        ClassProjection.Target_1 = -1
                        ClassProjection.Target_2 = -1
                        ' Both aligned dogleg values restart at 10.0.
                        ClassProjection.AlignDLS1Proj = 10.0#
                        ClassProjection.AlignDLS2Proj = 10.0#

                        chkAligntoTarget2.Checked = False
                        ClassProjection.AligntoTarget2Flag = 0

                        ClassProjection.AlignExtensionBefore = 0.0
                        tbtAlignExtensionBefore2.Text = 0
                        ClassProjection.AlignExtensionAfter = 0.0
                        tbtAlignExtensionAfter2.Text = 0
                        chkAlignExtensionNextTarget2.Checked = False
                        ClassProjection.AlignExtensionNextTargetFlag = 0
                        ChangetbtAlignedInc(False)

                End Select

            End If

            ' Applies to every projection type. The aligned-inclination control is turned off
            ' whenever target 2 is unchecked or aligned auto mode is 0.
            If Not chkAligntoTarget2.Checked Or ClassProjection.AlignAutoFlag = 0 Then ChangetbtAlignedInc(False)
            'set inputs for ClassProjection

            'set the 2 bottom inputs text:LABLinputs and DLSMDinputs, NSinputs
            ResetProjectionInputControls(lastMD, lastTVD)
            ' The auto-calc box is checked and the group shown only after
            ' ResetProjectionInputControls has run.
            Select Case intSelectedValue
                Case 2
                    chkMDAutoCalc2.Checked = True
                    MDPROJECTIONGROUP.Visible = True
                Case 3
                    chkTVDAutoCalc2.Checked = True
                    TVDPROJECTIONGROUP.Visible = True
                Case 4
                    chkQuijaAutoCalc2.Checked = True
                    QUIJAPROJECTIONGROUP.Visible = True
                Case 5
                    chkSlantAutoCalc2.Checked = True
                    SlantProjectionGroup.Visible = True
                Case 6
                    chkAlignedAutoCalc2.Checked = True
                    ALIGNEDPROJECTIONGROUP.Visible = True
                    ' After a click reset, Target_1 is -1, so the user is told to choose the first
                    ' target.
                    If ClassProjection.Target_1 = -1 Then
                        MessageBox.Show("Please select the first target.", "Select The First Target", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Case 8
                    chkHorizontalAutoCalc2.Checked = True

                    HORIZONTALPROJECTIONGROUP.Visible = True

            End Select
            Picture0.Focus()
        Catch ex As Exception
            LogException(ex)
        Finally
            ' Runs even after the Exit Sub inside the Try, so each click resets settings at most
            ' once.
            blncmbAddProjWasClicked = False
        End Try

    End Sub

    ''' <summary>
    ''' Loads the project's targets, puts the two pseudo rows first and drops deleted and
    ''' boundary-type targets. It then stores a copy of the result as the "TARGETS" table of
    ''' TargetPlanDataset. Because both pseudo rows are inserted at position 0, the final order is
    ''' -1 "Need To Select", then -2 "N/A", then the real targets.
    ''' </summary>
    Private Sub SetTargetList()
        Dim i As Integer = -1
        Try
            TARGETSTableAdapter1.FillByProjectID(TargetList, CurProject.Project_ID)

            TargetList.TableName = "TARGETS"
            Dim toRow = TargetList.NewRow
            toRow("Targ_ID") = -2
            toRow("Name") = "N/A"
            TargetList.Rows.InsertAt(toRow, 0)

            toRow = TargetList.NewRow
            toRow("Targ_ID") = -1
            toRow("Name") = "Need To Select"
            TargetList.Rows.InsertAt(toRow, 0)

            ' With no entries in XTARGETS, no rows are filtered out. The collection is
            ' indexed from 1.
            If XTARGETS.Count >= 1 Then
                ' Rows.Contains and Rows.Find look rows up by the table's primary key, so
                ' TargetList must have one.
                For i = XTARGETS.Count To 1 Step -1
                    ' A deleted target is removed by TargID first. If TargetInfo.TARG_ID is the
                    ' same id, the Contains check below is then false and nothing is removed
                    ' twice.
                    If XTARGETS(i).IsDeleted And (TargetList.Rows.Contains(XTARGETS(i).TargID)) Then
                        TargetList.Rows.Remove(TargetList.Rows.Find(XTARGETS(i).TargID))
                    End If
                    If TargetList.Rows.Contains(XTARGETS(i).TargetInfo.TARG_ID) Then
                        If XTARGETS(i).IsDeleted Then
                            TargetList.Rows.Remove(TargetList.Rows.Find(XTARGETS(i).TargetInfo.TARG_ID))
                        Else
                            Select Case XTARGETS(i).TargetInfo.SHAPE.ToString
                                ' Targets with these shapes are kept out of the list, so they
                                ' cannot be chosen as projection targets.
                                Case "HARD LINE", "LEASE LINE", "LITH"
                                    TargetList.Rows.Remove(TargetList.Rows.Find(XTARGETS(i).TargetInfo.TARG_ID))
                                Case Else

                            End Select

                        End If
                    End If
                Next

            End If

            ' Any earlier TARGETS table is dropped first, because a DataSet cannot hold two tables
            ' with the same name.
            If TargetPlanDataset.Tables.Contains("TARGETS") Then
                TargetPlanDataset.Tables.Remove("TARGETS")
            End If

            ' Adding a copy lets TargetList be refilled on the next call without changing the
            ' table held by TargetPlanDataset.
            Dim T = TargetList.Copy
            TargetPlanDataset.Tables.Add(T)

        Catch ex As Exception
            LogException(ex)
            ' i is still -1 if the failure happened before the loop began.
            If DebugMode Then MessageBox.Show("i in XTargets:" & i & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    'Create Combobox
    Private Function CreateComboBoxColumn() As DataGridViewComboBoxColumn '
        '' Create the column object. 
        Dim CBColumn As New DataGridViewComboBoxColumn

        ' Only layout is set here; no data source, value member or display member is assigned in
        ' this function.
        With CBColumn
            '' Set the properties.
            .Name = "TargetID"
            .DropDownWidth = 160 'set the width of the drop down
            .Width = 90
            .MaxDropDownItems = 5
            .FlatStyle = FlatStyle.Flat
        End With

        Return CBColumn
    End Function


    ''' <summary>
    ''' Accepts digits, control keys and one '.', but not a '.' as the first character of an empty
    ''' box. For example, "" + '.' is blocked, "12" + '.' gives "12." and "1.2" + '.' is blocked.
    ''' '-' is always blocked. The check looks at the whole text rather than the caret, so typing
    ''' '.' in front of "5" gives ".5".
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If CType(sender, TextBox).Text = String.Empty And e.KeyChar = CChar(".") Then
            e.Handled = True
        ElseIf (CType(sender, TextBox).Text.Contains(".") And e.KeyChar = CChar(".")) Then
            e.Handled = True
        ElseIf ((Char.IsDigit(e.KeyChar)) Or (Char.IsControl(e.KeyChar)) Or (e.KeyChar = CChar("."))) Then

        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Handles a target chosen in the grid combo. It finds the first row of the current projection
    ''' block. For example, rows 3, 4 and 5 with IndexRow values 1, 2 and 3, with row 5 current,
    ''' walk up to row 4 and then row 3, so ind = 3. If no such row is found, ind stays -1 and the
    ''' row lookup throws into the Catch.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim cb = CType(sender, ComboBox)
            If cb.SelectedValue Is Nothing OrElse cb.SelectedValue.ToString = "System.Data.DataRowView" Then Exit Sub
            ' Relies on an implicit conversion of SelectedValue to Integer.
            Dim targetID As Integer = cb.SelectedValue
            Dim indexRow As Integer
            indexRow = CInt(DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning)("IndexRow"))
            Dim ind As Integer = -1

            If indexRow = 1 Then
                ind = IndRowInGridPlanning
            Else
                For i = (IndRowInGridPlanning - 1) To 0 Step -1
                    If DataSet_Target.tblWellPlanning.Rows(i).Item("IndexRow") = 1 Then
                        ind = i
                        Exit For
                    End If
                Next
            End If
            'Change The target to selectiontarget
            If blnFindKOP Then

                Select Case DataSet_Target.tblWellPlanning.Rows(ind).Item("ProjectionType")
                    Case "Slant"
                        With DataSet_Target.tblWellPlanning.Rows(ind)
                            ClassProjection.Target_1 = targetID
                            ProcessFindKOP(CDbl(.Item("DLS")), CDbl(.Item("Inc")), 5)

                        End With

                End Select

                Exit Sub
            End If

            ' Parses the block's stored ProjectionData. After the edit,
            ' GetProjectionSettingsForRow serializes it back into the same row.
            Dim projdata = New clsProjection(CStr(DataSet_Target.tblWellPlanning.Rows(ind).Item("ProjectionData")), "@")
            Select Case DataSet_Target.tblWellPlanning.Rows(ind).Item("ProjectionType")
                Case "Slant"
                    ' Choosing the target already stored does nothing, and focus and the database
                    ' are left untouched.
                    If projdata.Target_1 = targetID Then
                        Exit Sub
                    End If
                    ' Solve mode 1 is the DLS mode, so focus goes to the DLS box; any other mode
                    ' focuses the angle box.
                    If projdata.SlantSolveMode = 1 Then
                        tbtSlantDLS2.Focus()
                    Else
                        tbtSlantAngle2.Focus()
                    End If
                    With projdata
                        .Target_1 = targetID
                        ' XTARGETS is keyed by the target id as text. The target's TVD, NS and EW
                        ' are copied so the saved data carries its coordinates.
                        .Tar1TVD = XTARGETS(CStr(.Target_1)).TargetInfo.TVD
                        .Tar1NS = XTARGETS(CStr(.Target_1)).TargetInfo.NS
                        .Tar1EW = XTARGETS(CStr(.Target_1)).TargetInfo.EW

                    End With
                Case "Aligned"
                    If projdata.Target_1 = targetID Then
                        Exit Sub
                    End If
                    tbtAlignedDLS12.Focus()
                    ' Counts rows from the current row downward, up to and including the next row
                    ' with IndexRow 1. If the current row starts the block, the count stops at 1
                    ' and Target_2 is set. If the current row is followed directly by a new block,
                    ' the count reaches 2 and Target_1 is set. Higher counts change nothing.
                    Dim numAprojIsAligned = 0
                    For i = IndRowInGridPlanning To DataSet_Target.tblWellPlanning.Rows.Count - 1
                        numAprojIsAligned += 1
                        If DataSet_Target.tblWellPlanning.Rows(i).Item("IndexRow") = 1 Then
                            Exit For
                        End If
                    Next

                    If numAprojIsAligned = 2 Then
                        With projdata
                            .Target_1 = targetID
                            .Tar1TVD = XTARGETS(CStr(.Target_1)).TargetInfo.TVD
                            .Tar1NS = XTARGETS(CStr(.Target_1)).TargetInfo.NS
                            .Tar1EW = XTARGETS(CStr(.Target_1)).TargetInfo.EW

                        End With
                    ElseIf numAprojIsAligned = 1 Then
                        With projdata
                            .Target_2 = targetID
                            .Tar2TVD = XTARGETS(CStr(.Target_2)).TargetInfo.TVD
                            .Tar2NS = XTARGETS(CStr(.Target_2)).TargetInfo.NS
                            .Tar2EW = XTARGETS(CStr(.Target_2)).TargetInfo.EW

                        End With
                    End If

            End Select
            ' The change is saved to the database at once, not just kept in the dataset.
            DataSet_Target.tblWellPlanning.Rows(ind).Item("ProjectionData") = GetProjectionSettingsForRow(projdata)
            TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
            ' Moves focus from the grid combo to the picture.
            Picture0.[Select]()
            Picture0.Focus()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in TargetList")
        End Try

    End Sub


    ''' <summary>
    ''' Hides all seven projection input groups; LoadCurrentProjection uses it for the "Tie in" row.
    ''' </summary>
    Private Sub DisableAllProjectionGroups()
        Try

            MDPROJECTIONGROUP.Visible = False
            TVDPROJECTIONGROUP.Visible = False
            QUIJAPROJECTIONGROUP.Visible = False
            SlantProjectionGroup.Visible = False
            HORIZONTALPROJECTIONGROUP.Visible = False
            BOTPROJECTIONGROUP.Visible = False
            ALIGNEDPROJECTIONGROUP.Visible = False

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the input group for the stored projection type, opening it only if it is hidden. It
    ''' sets IndProjForCell to the same code the add-projection combo uses. For MD and TVD it reads
    ''' the previous row, so IndRowInGridPlanning must be at least 1. There is no Try here, so any
    ''' exception reaches the caller.
    ''' </summary>
    Private Sub LoadCurrentProjection(ByVal strProjection As String)

        If strProjection Is Nothing OrElse strProjection = "" Then Exit Sub 'get from projectionData
        Dim intervalCollection As Boolean = False
        Dim dtInterval As DateTime = Now
        Dim strInterval As String = ""
        Dim Mylastmd As Double = -999.9999999
        Dim Mylasttvd As Double = -999.9999999

        Select Case strProjection
            Case "Tie in" 'SelectedIndex = Projection_TieIn
                DisableAllProjectionGroups()
            Case "MD" 'SelectedIndex = Projection_MD
                If MDPROJECTIONGROUP.Visible = False Then
                    PopupGroup(rbMDProjection, MDPROJECTIONGROUP)
                End If
                IndProjForCell = 2
                Mylastmd = CDbl(DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning - 1)("MD"))


            Case "TVD" 'SelectedIndex = Projection_TVD
                If TVDPROJECTIONGROUP.Visible = False Then
                    PopupGroup(TVD, TVDPROJECTIONGROUP)
                End If

                IndProjForCell = 3
                Mylasttvd = CDbl(DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning - 1)("TVD"))

            Case "Quija" 'SelectedIndex = Projection_DLSAtMD
                If QUIJAPROJECTIONGROUP.Visible = False Then
                    PopupGroup(Nudge, QUIJAPROJECTIONGROUP)
                End If
                IndProjForCell = 4

            Case "Slant" 'SelectedIndex = Projection_Slant
                If SlantProjectionGroup.Visible = False Then
                    PopupGroup(Slant, SlantProjectionGroup)
                End If
                IndProjForCell = 5


            Case "Aligned" 'SelectedIndex = Projection_Aligned
                If ALIGNEDPROJECTIONGROUP.Visible = False Then
                    PopupGroup(Aligned, ALIGNEDPROJECTIONGROUP)
                End If
                IndProjForCell = 6

            Case "Horizontal"
                If HORIZONTALPROJECTIONGROUP.Visible = False Then
                    PopupGroup(Horizontal, HORIZONTALPROJECTIONGROUP)
                End If
                IndProjForCell = 8
        End Select

        If intervalCollection Then
            GetInterval("PopupGroup", dtInterval, strInterval)
        End If

        ' Runs for every type, including "Tie in" and unmatched strings. MD and TVD are
        ' -999.9999999 unless the previous row was read.
        ResetProjectionInputControls(Mylastmd, Mylasttvd)

        If intervalCollection Then
            GetInterval("ResetProjectionInputControls", dtInterval, strInterval)
        End If

        If intervalCollection Then
            MessageBox.Show(strInterval)
        End If
    End Sub
    ''' <summary>
    ''' On Delete, removes the whole projection block around the current row, then saves and
    ''' rebuilds the plans. IndRowInGridPlanning must point at an existing row; when it is -1 the
    ''' first lookup throws, and there is no Try here.
    ''' </summary>
    Private Sub gridPlanning_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        'delete the current row, all the projections point with same indexrow, and adjust indexrow for the rest
        If e.KeyCode = Keys.Delete Then
            Dim lastRow As Integer = DataSet_Target.tblWellPlanning.Rows.Count - 1
            'for saving delete rows indexfrom,to
            Dim indexFrom As Integer
            Dim indexTo As Integer
            Dim ind = 1
            ' Example with IndexRow values 1, 1, 2, 3, 1, 2 for rows 0 to 5 and row 2 current. The
            ' upward walk stops at row 1, so indexFrom = 2 - 1 = 1. The downward walk passes row 3
            ' and stops at row 4, so indexTo = 2 + 1 = 3, and rows 3, 2 and 1 are deleted.
            Dim indexrow = CInt(DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning)("IndexRow"))

            'check if the current row is P0
            If indexrow = 1 Then
                indexFrom = IndRowInGridPlanning
                If IndRowInGridPlanning = lastRow Then
                    'If indexrow is the last one then delete only 1 projection
                    indexTo = IndRowInGridPlanning
                Else
                    For i = IndRowInGridPlanning + 1 To lastRow
                        If DataSet_Target.tblWellPlanning.Rows(i).Item("IndexRow") = 1 Then
                            Exit For
                        End If
                        ind += 1
                    Next
                    ' For a block start at row 1 in the example above, the walk passes rows 2 and
                    ' 3 (ind = 3), so indexTo = 1 + 2 = 3.
                    indexTo = indexFrom + (ind - 1)
                End If


            Else
                'If the current row is a number of other row (not p0) 
                'find the indexrow of P0
                ind = 1
                For i = IndRowInGridPlanning - 1 To 0 Step -1
                    ind += 1
                    If DataSet_Target.tblWellPlanning.Rows(i).Item("IndexRow") = 1 Then
                        Exit For
                    End If

                Next
                If ind = 1 Then
                    indexFrom = IndRowInGridPlanning
                Else

                    indexFrom = IndRowInGridPlanning - (ind - 1)
                End If


                ind = 1
                For i = IndRowInGridPlanning + 1 To lastRow
                    If DataSet_Target.tblWellPlanning.Rows(i).Item("IndexRow") = 1 Then
                        Exit For
                    End If
                    ind += 1
                Next
                indexTo = IndRowInGridPlanning + (ind - 1)
            End If

            ' Deleting from the highest index down keeps lower indices valid, even where Delete
            ' removes a row outright, as it does for rows that were never saved.
            For i As Integer = indexTo To indexFrom Step -1
                DataSet_Target.tblWellPlanning.Rows(i).Delete()
            Next
            TblWellPlanningBindingSource.EndEdit()
            TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
            ' The plans are rebuilt from the saved table after the deletion.
            BuildXPlans(indexProposalCurve)
        End If
    End Sub
    ''' <summary>
    ''' Disables, but does not remove, the meshes of curve countCurve from startStationIndex up to
    ''' slot 4000. A negative start is clamped to 0. Empty slots are counted across the whole scan,
    ''' not only in a row, and the scan stops at the sixth empty slot. Nothing happens when the plan
    ''' has no XSurvey.
    ''' </summary>
    Public Sub ClearXPlans(ByVal countCurve As Integer, Optional ByVal startStationIndex As Integer = 0)

        Dim i As Integer
        Dim Count As Integer
        Dim j As Integer = 0

        If startStationIndex < 0 Then startStationIndex = 0
        If Not curXPlans(CStr(countCurve)).XSurvey Is Nothing Then

            Count = curXPlans(CStr(countCurve)).XSurvey.Count

            With curXPlans(CStr(countCurve))
                For i = startStationIndex To 4000

                    If PlansMesh(i, countCurve) Is Nothing = False Then

                        PlansMesh(i, countCurve).Enable(False)
                    Else
                        j = j + 1
                    End If
                    If j > 5 Then Exit For
                Next
            End With
        End If

    End Sub
    ''' <summary>
    ''' Tears down all drawn plans. It disables meshes for each plan with more than one survey
    ''' station, removes each plan's VSP and top-view series, clears curXPlans, resets every
    ''' projection's plotflag and clears PlansCurve. Meshes and series are handled first because
    ''' they are found through curXPlans keys "1" to Count, which are gone after Clear.
    ''' </summary>
    Private Sub CleancurXPlans()
        Dim intervalCollection As Boolean = False
        Dim dtInterval As DateTime = Now
        Dim strInterval As String = ""

        Try

            If curXPlans Is Nothing = True Then
                Exit Sub
            End If

            Dim count, j As Integer
            'clean curXPlans Collection ClearXPlans
            If Not curXPlans Is Nothing Then
                If curXPlans.Count > 0 Then
                    count = curXPlans.Count
                    For j = 1 To count

                        If curXPlans(CStr(j)) Is Nothing = False Then
                            If curXPlans(CStr(j)).XSurvey.Count > 1 Then
                                'if there are projections put them in background color
                                ClearXPlans(j)
                            End If

                        End If
                    Next
                End If
            End If


            If intervalCollection Then
                GetInterval("Destroy Meshes", dtInterval, strInterval)
            End If
            'remove from all the charts, the series
            count = curXPlans.Count

            ' The same index removes a series from both charts. The top-view series is removed
            ' only when a VSP series exists at that index.
            For i As Integer = count To 1 Step -1
                If PlansVSP Is Nothing = False Then
                    If PlansVSP(i) Is Nothing = False Then
                        TChartVSP.Chart.Series.Remove(PlansVSP(i))
                        TChartTopView.Chart.Series.Remove(PlansTopView(i))
                    End If
                End If
            Next
            If intervalCollection Then
                GetInterval("Remove series in TCharts", dtInterval, strInterval)
            End If
            curXPlans.Clear() 'remove all the projections 
            If intervalCollection Then
                GetInterval("curXPlans.Clear", dtInterval, strInterval)
            End If
            'reset all the xprojections plotflags
            For i = 1 To curXProjections.Count
                ' Projections are keyed by position as text, and IsContain skips keys that are
                ' absent.
                If curXProjections.IsContain(CStr(i)) Then
                    If curXProjections(CStr(i)) Is Nothing = False Then
                        If curXProjections(CStr(i)).plotflag Then
                            curXProjections(CStr(i)).plotflag = False
                        End If
                    End If
                End If
            Next
            If intervalCollection Then
                GetInterval("curXProjections.plotflag = False", dtInterval, strInterval)
            End If
            PlansCurve.Clear()
            If intervalCollection Then
                GetInterval("PlansCurve.Clear", dtInterval, strInterval)
            End If
            If intervalCollection Then
                MessageBox.Show(strInterval)
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CleancurXPlans")
        End Try
    End Sub
    ''' <summary>
    ''' Runs only for data sent from the 2D well view. It fills ClassProjection from the
    ''' pipe-delimited arrSWell entry for indexRow and stores the result in that grid row. The guard
    ''' needs indexRow below the upper bound; for example, a bound of 5 accepts indexRow up to 4.
    ''' </summary>
    Private Sub ProcessForSwell(ByVal ProjectionType As String, ByVal indexRow As Integer, ByVal DLS As Double)
        If Not blnSendFrom2DSWell Then Exit Sub


        If arrSWell.GetUpperBound(0) > indexRow AndAlso arrSWell(indexRow) IsNot Nothing Then 'all good
            Dim splitData() As String = arrSWell(indexRow).Split("|"c)
            Select Case ProjectionType.ToUpper
                Case "MD"
                    ' For MD, indexRow must be at least 1. For example, field 0 of "1500" against
                    ' a previous "1200" gives StraightAddedProj = 300.
                    Dim splitDataPrevious() As String = arrSWell(indexRow - 1).Split("|"c)
                    ClassProjection.StraightAddedProj = CDbl(splitData(0)) - CDbl(splitDataPrevious(0))

                Case "QUIJA"
                    ClassProjection.QuijaTypeFlag = 2
                    ' Field 7 feeds all three Quija DLS values, while fields 1 and 2 become Q2INC
                    ' and Q2AZM.
                    ClassProjection.Q1DLS = CDbl(splitData(7))
                    ClassProjection.Q2DLS = CDbl(splitData(7))
                    ClassProjection.Q3DLS = CDbl(splitData(7))

                    ClassProjection.Q2INC = CDbl(splitData(1))
                    ClassProjection.Q2AZM = CDbl(splitData(2))

                    SetQuijaOption2("radDlsIncAzm")


                Case "SLANT"
                    ClassProjection.SlantSolveMode = 1 'DLS
                    ClassProjection.SlantDLSProj = CDbl(splitData(7))
                    ' The first target comes from FirstTargetSWell rather than from the grid
                    ' combo.
                    ClassProjection.Target_1 = FirstTargetSWell
            End Select

            ' The stored string is produced before the auto flags below are set to 1.
            Dim projectionData As String = GetProjectionSettings()
            DataSet_Target.tblWellPlanning.Rows(indexRow)("ProjectionData") = projectionData
            Select Case ProjectionType.ToUpper
                Case "MD"
                    ClassProjection.StraightAutoFlag = 1
                Case "QUIJA"
                    ClassProjection.QuijaAutoFlag = 1
                Case "SLANT"
                    ClassProjection.SlantAutoFlag = 1

            End Select

        End If

    End Sub

End Class
