' Handles the slot-node context menu of the project tree and a few curve actions on the 3D form.
' The slot actions are editing a slot and carrying its coordinate shift to structure rows, targets
' and the project origin, selecting one of its curves, adding or pasting curves, and deleting the
' slot with its curves and targets. Most slot routines read the selected tree node's Tag, a
' backtick-separated string whose field 1 is the slot ID and whose field 3 is read as a Boolean.
' They work on the Slots and Struct tables of DataSet_Target through their table adapters, and on
' the 1-based CurXSurveys and XTARGETS collections. The file also dispatches paste and append to a
' curve, regenerates comments on the proposal curve, and finds a work-curve station index from a
' measured depth.
Imports HawkEye.XTargets
Imports System.IO.Directory
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.TreeView
Imports System.IO.Ports
Imports Steema.TeeChart
Imports System.Transactions
Imports Xceed.UI
Imports Xceed.UI.ScrollTip
Imports Xceed.SmartUI.Controls.Navigator
Imports Xceed.SmartUI.Controls.Ribbon
Imports NAVManger
Imports Surveys
Imports GemBox.Spreadsheet
Imports HawkEye.DataTable_Distances2D
Imports HawkEye.ClassOffSetWells
Imports HawkEye.WSE.Core
Imports HawkEye.WSE.Common
Imports HawkEye.WSE.IntCalculator
Imports HawkEye.WSE.IntegrationMethods
Imports HawkEye.WSE
Imports System.Data.OleDb
Imports Steema.TeeChart.Styles
Imports Steema.TeeChart.Drawing
Imports Steema.TeeChart.Tools
Imports System.Drawing.Color
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Deployment.Application
Imports Gnostice.Documents
Imports Gnostice.Documents.Writers
Imports Gnostice.Documents.HTMLTextExtractor
Imports Gnostice.Documents.HTMLConverter
Imports Gnostice.Documents.HTMLRenderer
Imports Gnostice.Documents.Framework
Imports CoolSoft.NumericUpDownEx.VB
Imports HawkEye.ConvHull
Imports System.Security.Cryptography
Imports Xceed.Editors
Imports System.Web.Services.Description
Imports HawkEye.Prediction
Imports HawkEye.WSEInterface
Imports SteemaTeeChart = Steema.TeeChart
Imports TeeChart
Imports TeeChart.Styles

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    '#######################################################################################
    Public Sub ProcessEditSlotData()

        ' Field 2 of the tag is later rewritten with the slot's GEOMAGNETICS value, and fields 1
        ' and 3 are carried over unchanged.
        Dim strNodeInfo() As String = CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Tag.ToString.Split("`")
        Dim ID As Integer = strNodeInfo(1)
        Dim strBecomeReferenceSlot As String = strNodeInfo(2)

        Dim oRow As DataRow = DataSet_Target.Slots.FindBySLOT_ID(ID)

        ' The slot row may not be loaded yet, so the project's slots are reloaded once and the
        ' lookup is retried; if the row is still missing, nothing is edited.
        If oRow Is Nothing Then
            SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
            oRow = DataSet_Target.Slots.FindBySLOT_ID(ID)
            If oRow Is Nothing Then
                Exit Sub
            End If
        End If

        ' The old grid values are cut to two decimals here so that the later change test compares
        ' rounded values; a move from 100.001 to 100.004 counts as no change.
        Dim oldEasting As Double = Format(oRow.Item("Easting"), "0.00")
        Dim oldNorthing As Double = Format(oRow.Item("Northing"), "0.00")

        Dim sfrmEditSlot As New frmSlotEditor
        sfrmEditSlot.blnAddNewSlot = False
        If sfrmEditSlot.ShowDialog = DialogResult.OK Then

            ' The table is refilled after OK and the row is fetched again, so the code below reads
            ' the values as they are after the editor closed.
            SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)

            Dim chg As Boolean

            oRow = DataSet_Target.Slots.FindBySLOT_ID(ID)
            With oRow

                CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Text = .Item("Slot_Name") 'New slot name from frmSlot Editor

                ' The rebuilt tag keeps the "SLO" prefix and the original ID and field 3, so later
                ' menu actions on this node parse it the same way.
                CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Tag = "SLO`" & strNodeInfo(1) & "`" & .Item("GEOMAGNETICS") & "`" & strNodeInfo(3)

            End With

            'update Slot reference for all related curves
            If CBool(strNodeInfo(3)) Then
                ' Every Struct row loaded in the data set, not only the slot's own structure, is
                ' pointed at this slot's position and ID, and the project origin then moves to the
                ' slot's Easting and Northing.
                For i As Integer = 0 To DataSet_Target.Struct.Rows.Count - 1
                    With DataSet_Target.Struct.Rows(i)
                        .Item("EASTING") = oRow.Item("Easting")
                        .Item("NORTHING") = oRow.Item("Northing")
                        .Item("Reference") = oRow.Item("Slot_Id") & "," & oRow.Item("Slot_Name")
                        .Item("Slot_Reference") = oRow.Item("Slot_Id")

                    End With
                Next
                StructTableAdapter.Update(DataSet_Target.Struct)
                CurProject.OriginEasting = oRow.Item("Easting")
                CurProject.OriginNorthing = oRow.Item("Northing")
            End If


            chg = False

            ' A changed elevation only marks the tree for refilling and calls
            ' ApplyElevationToAllSlots; it does not reach the save and listener block, which runs
            ' only when the grid coordinates change.
            If sfrmEditSlot.curSlotElevation <> oRow.Item("dbl1") Then
                chg = True
                ApplyElevationToAllSlots(ID, oRow)
            End If

            If oldEasting <> Format(oRow.Item("Easting"), "0.00") Or oldNorthing <> Format(oRow.Item("Northing"), "0.00") Then
                chg = True
                If CBool(strNodeInfo(3)) Then

                    ' The shift is the new raw value minus the rounded old value; for example, an
                    ' old Easting of 500.00 edited to 510.25 moves each assigned target by 10.25.
                    Dim diffEasting As Double = oRow.Item("Easting") - oldEasting
                    Dim diffNorthing As Double = oRow.Item("Northing") - oldNorthing

                    'adjust the target grid coordinates that assigned to this slot
                    For ind As Integer = 1 To XTARGETS.Count
                        With XTARGETS(ind).TargetInfo
                            ' Targets tied to this slot follow it directly; structure-level
                            ' targets are moved only after the user confirms below.
                            If .SLOT_Assigned = ID Then
                                .Easting += diffEasting
                                .Northing += diffNorthing
                            End If
                        End With
                    Next

                    Dim dr As DialogResult = MessageBox.Show("Do you want to apply the same offsets (Easting and Northing values) of this slot for the structure and its targets?", "Offset Structure And Target(s) Grid Coordinates", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If dr = DialogResult.Yes Then

                        diffEasting = oRow.Item("Easting") - oldEasting
                        diffNorthing = oRow.Item("Northing") - oldNorthing
                        ' Only targets of the slot's own structure that have no slot
                        ' (SLOT_Assigned = 0) move with the structure; slot-assigned targets were
                        ' already shifted above and are not shifted twice.
                        Dim oRowStruct As DataRow = DataSet_Target.Struct.FindByStruct_ID(oRow.Item("Struct_ID"))
                        With oRowStruct
                            .Item("Struct_Easting") += diffEasting
                            .Item("Struct_Northing") += diffNorthing
                        End With
                        ' Only this single structure row is saved, while the structure offsets are
                        ' applied to the targets in memory.
                        StructTableAdapter.Update(oRowStruct)

                        'adjust the target grid coordinates that assigned to this structure and will not be assigned to any slot
                        For ind As Integer = 1 To XTARGETS.Count
                            With XTARGETS(ind).TargetInfo
                                If .Struct_ID = oRow.Item("Struct_ID") AndAlso .SLOT_Assigned = 0 Then
                                    .Easting += diffEasting
                                    .Northing += diffNorthing
                                End If
                            End With
                        Next
                    End If

                Else
                    Dim diffEasting As Double = oRow.Item("Easting") - oldEasting
                    Dim diffNorthing As Double = oRow.Item("Northing") - oldNorthing
                    For ind As Integer = 1 To XTARGETS.Count
                        With XTARGETS(ind).TargetInfo
                            ' Here the structure is never offset and only targets assigned to this
                            ' slot move; with an ID of 0 the first test stops any target from
                            ' moving.
                            If .SLOT_Assigned <> 0 AndAlso .SLOT_Assigned = ID Then
                                .Easting += diffEasting
                                .Northing += diffNorthing
                            End If
                        End With
                    Next
                End If

                ' Send this slot updated information to the listener
                oRow.Item("TypeSlot") = 999
                ' The real-time track save and change log run only for the RTViewer and NAV
                ' usages; any failure is logged and the local save below still runs.
                Try
                    If intViewer = TypeUsage.RTViewer OrElse intViewer = TypeUsage.NAV Then
                        Using conn As New SqlConnection(RTConnect)
                            LT_Viewer.SaveDataTableToTablesTrack(conn, "slots", False)
                        End Using
                        RT_LogChange("slots", Now(), oRow.Item("Slot_ID"), oRow.Item("Slot_Name"), LogType.Update, "")
                    End If
                Catch ex As Exception
                    LogException(ex, "", "")
                End Try

                ' save changes in real time
                SlotsTableAdapter.Update(DataSet_Target.Slots)

                ' The table is reloaded after the save so that DataSet_Target.Slots again holds
                ' the project's slots with the values as stored.
                SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
            End If

            If chg Then
                ' The project node is refilled only when the elevation or the grid coordinates
                ' changed; the slots are re-sorted after every accepted edit.
                JustFillProjectNode(OpenedProjectNode)
            End If
            SortAllSlotsOnTreeView()
        End If

    End Sub

    '#######################################################################################
    Public Sub ProcessSetAsRefSlot()

        ' The slot itself is not written here; the effect comes from selecting one of its curves
        ' through the work-curve or proposal-curve routine.
        Dim strNodeInfo() As String = CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Tag.ToString.Split("`")
        Dim intSlotId As Integer = strNodeInfo(1)
        Dim blnBecomeRefSlot As Boolean = CBool(strNodeInfo(3))
        ' Nothing is done when the slot is already the project's reference slot.
        If intSlotId = CurProject.CurSlotReference Then
            Exit Sub
        End If
        Dim Slot_TH_node As Xceed.SmartUI.Controls.TreeView.Node = GetCurSlotNode()

        Dim ids As String = ""
        Dim idProp As String = ""
        ' GetCurvesIDsInSlot fills ids and idProp by reference; a previous work curve is
        ' preferred, and a proposal curve is tried only when no work curve is found (-1).
        GetCurvesIDsInSlot(intSlotId, ids, idProp)
        Dim indexWorkToSelect As Integer = SearchPreviousWorkCurve(ids, intSlotId, GeneralModule.selectedNode)
        If indexWorkToSelect <> -1 Then
            ProcessSetWorkCurve(indexWorkToSelect)
            Exit Sub
        End If
        Dim indexPropToSelect As Integer = SearchPreviousProposalCurve(idProp, intSlotId, GeneralModule.selectedNode)
        If indexPropToSelect <> -1 Then
            ProcessSetProposalCurve(indexPropToSelect)
            Exit Sub
        End If
        MessageBox.Show("This slot does not have any curve")
        Exit Sub

    End Sub
    ''' <summary>
    ''' The action is chosen from the sender's Name through a late-bound call, so a menu item's Name
    ''' must match one of these cases exactly.
    ''' </summary>
    Private Sub ItemContextMenuForSlotNode_Click(sender As Object, e As System.EventArgs)
        Try
            Dim objSender As String = sender.name.ToString

            Select Case objSender
                Case "mnuEditSlotData"
                    ProcessEditSlotData()
                Case "mnuSlotTargetsList"
                    Dim strNodeInfo() As String = (CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Tag.ToString).Split("`")
                    Dim ID As Integer = strNodeInfo(1)
                    ShowTargetsList(ID, "", 0, False)
                Case "mnuSetReferenceSlot"
                    ProcessSetAsRefSlot()
                Case "mnuAddNewWell"
                    ' This is the same call the real-time case makes below, except that its last
                    ' argument is False.
                    AddNewOrEditCurrentCurve(True, 0, 0, 0, -9999.9999999, 0, 0, False, False)

                Case "mnuRetrieveRealTimeCurve"
                    Dim dr As DialogResult = MessageBox.Show("Are you sure you want to add a new survey curve which retrieves real time data from the WITSML server?", "Retrieve Real Time Curve", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If dr = DialogResult.No Then
                        Exit Sub
                    End If
                    ' This is the last curve's Well_ID before adding (-1 for a job with no curve yet). If
                    ' it is the same afterwards, no curve was added and nothing more is done.
                    Dim curCurveId As Integer = If(CurXSurveys.Count = 0, -1, CurXSurveys(CurXSurveys.Count).Well_ID)
                    AddNewOrEditCurrentCurve(True, 0, 0, 0, -9999.9999999, 0, 0, False, True)

                    ' The last curve's ID is passed to ProcessSetWorkCurve as the curve index, and
                    ' indexWorkCurve is then compared with that ID.
                    If CurXSurveys.Count > 0 AndAlso CType(CurXSurveys(CurXSurveys.Count).Well_ID, Double) <> curCurveId Then
                        Dim newCurveId As Integer = CType(CurXSurveys(CurXSurveys.Count).Well_ID, Integer)
                        ProcessSetWorkCurve(newCurveId)
                        If intViewer <> TypeUsage.Field Then
                            ' The WITSML wellbore and trajectory uids are copied, and kept in the
                            ' curve's survinfo row, only when the new curve actually became the
                            ' work curve and the current job has both uids.
                            If indexWorkCurve = newCurveId AndAlso LT_Viewer.curJob.wbuid <> "" AndAlso LT_Viewer.curJob.trajuid <> "" Then
                                CurXSurveys(indexWorkCurve).WellboreUid = LT_Viewer.curJob.wbuid
                                CurXSurveys(indexWorkCurve).TrajUid = LT_Viewer.curJob.trajuid
                                LT_Viewer.SaveCurveTrajectoryUids(newCurveId, LT_Viewer.curJob.wbuid, LT_Viewer.curJob.trajuid)
                            End If
                        End If
                    End If

                Case "mnuDeleteThisSlot"
                    DeleteThisSlot()
                Case "mnuPasteCopiedCurve"
                    PasteCopiedCurve()
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            ' Any failure in a menu action is logged and then shown to the user with its message
            ' and stack trace.
            MessageBox.Show("Error in " & sender.name.ToString & vbCrLf & ex.Message + vbCrLf + ex.StackTrace, "Error in mnuNode_Click")
        End Try

    End Sub

    Private Sub PasteCopiedCurve()
        ' This check sits outside the Try, so with no copied curve the Finally block does not run
        ' and the paste buttons are not re-enabled.
        If CopiedCurveID <= 0 Then Exit Sub
        Try
            ' Filling by WellID to initialize the current behaviors of this curves' information
            SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            SurvinfoTableAdapter.ClearBeforeFill = True
            ' Only the tie-in values of the first survinfo row for the copied curve are used to
            ' prefill the new-curve dialog.
            SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, CopiedCurveID)

            If DataSet_Target.survinfo.Rows.Count = 0 Then
                Exit Sub
            End If
            ' ProcessingPasteCurve is raised while the dialog is open; the Finally block lowers it
            ' again and re-enables the paste buttons, also after the early exit when no survinfo
            ' row exists.
            ProcessingPasteCurve = True
            Dim afrmAddWellPath As New AddNewWellPath
            afrmAddWellPath.blnAddNewCurve = True
            afrmAddWellPath.TieInNS = DataSet_Target.survinfo.Rows(0).Item("TIE_IN_NS")
            afrmAddWellPath.TieInEW = DataSet_Target.survinfo.Rows(0).Item("TIE_IN_EW")
            afrmAddWellPath.TieInTVD = DataSet_Target.survinfo.Rows(0).Item("TIE_IN_TVD")
            ' This is the same first-MD value that the add-well menu passes to
            ' AddNewOrEditCurrentCurve.
            afrmAddWellPath.FirstMD = -9999.9999999
            afrmAddWellPath.FirstInc = 0
            afrmAddWellPath.FirstAzm = 0

            afrmAddWellPath.ShowDialog()
            ProcessingPasteCurve = False

        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            ProcessingPasteCurve = False
            EnablerbPasteAndAppendToCurve()
        End Try
    End Sub
    Public Sub DeleteThisSlot()
        Try

            ' The slot ID comes from strNodeInformation, while the children hidden and the node
            ' removed below come from GeneralModule.selectedNode, so both must describe the same
            ' slot.
            Dim infos() As String = strNodeInformation.Split("`")
            Dim IDSlot As Long = infos(1)
            If IDSlot = CurProject.CurSlotReference Then
                MessageBox.Show("You can not delete current referenced slot.", "Can Not Delete Referenced Slot", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Delete any curve that is assigned to this slot and confirm this
            Dim strCurves As String = ""
            Dim countCurves As Integer = 0
            ' Curves already marked deleted are skipped, so the count shown to the user covers
            ' only live curves of the slot.
            For ind As Integer = 1 To CurXSurveys.Count
                If CurXSurveys(ind).SlotID = IDSlot And (Not CurXSurveys(ind).IsDeleted) Then
                    strCurves = CStr(CurXSurveys(ind).SurveyID) & "|"
                    countCurves += 1
                End If
            Next

            ' With one curve and 3 targets the prompt reads "has one curve and 3 targets" and
            ' "delete its curve and targets"; when both counts are 0 the slot is deleted without
            ' asking.
            Dim curvesCaption As String = CStr(IIf(countCurves = 0, "", IIf(countCurves = 1, "one curve", CStr(countCurves) & " curves")))
            Dim curvesNaming As String = CStr(IIf(countCurves = 0, "", IIf(countCurves = 1, "curve", "curves")))

            Dim countTargets As Integer = 0

            ' Delete any target that is assigned to this slot and confirm this

            If (XTARGETS.Count > 0) Then

                For ind As Integer = 1 To XTARGETS.Count
                    If XTARGETS(ind) IsNot Nothing AndAlso (XTARGETS(ind).TargetInfo.SLOT_Assigned = IDSlot) AndAlso (Not XTARGETS(ind).IsDeleted) Then
                        countTargets += 1
                    End If
                Next
            End If

            Dim targetsCaption As String = CStr(IIf(countTargets = 0, "", IIf(countTargets = 1, "one target", CStr(countTargets) & " targets")))
            Dim targetsNaming As String = CStr(IIf(countTargets = 0, "", IIf(countTargets = 1, "target", "targets")))

            If curvesCaption <> "" AndAlso targetsCaption <> "" Then
                targetsCaption = " and " & targetsCaption
            End If
            If curvesNaming <> "" AndAlso targetsNaming <> "" Then
                targetsNaming = " and " & targetsNaming
            End If

            If targetsCaption <> "" OrElse curvesCaption <> "" Then
                ' The default button is No, so pressing Enter keeps the slot.
                Dim dr As DialogResult = MessageBox.Show("The selected slot has " & curvesCaption & targetsCaption & "." & vbNewLine & "If you delete this slot, Hawkeye will delete its " & curvesNaming & targetsNaming & ". Do you want to delete this slot?", "Delete Selected Slot", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If dr = DialogResult.No Then
                    Exit Sub
                End If
            End If

            Try
                If (XTARGETS.Count > 0) Then

                    For ind As Integer = 1 To XTARGETS.Count
                        If XTARGETS(ind) IsNot Nothing AndAlso (XTARGETS(ind).TargetInfo.SLOT_Assigned = IDSlot) AndAlso (Not XTARGETS(ind).IsDeleted) Then

                            ' DeleteSelectedTarget works on the index held in IndTarget, so that
                            ' index is set before each call; a failure stops the target loop but
                            ' the slot deletion goes on.
                            IndTarget = XTARGETS(ind).Index
                            DeleteSelectedTarget(True)
                        End If
                    Next
                End If
            Catch ex As Exception
                LogException(ex, "", "")
            End Try

            ' The slot's curves leave the file, whether or not its node was ever opened; the children
            ' tagged "CUR" are unticked and hidden, keyed by field 1 of the child's tag.
            For ind As Integer = 1 To CurXSurveys.Count
                If CurXSurveys(ind).SlotID = IDSlot AndAlso Not CurXSurveys(ind).IsDeleted Then CurXSurveys(ind).IsDeleted = True : DeleteCurveFromDB(CInt(CurXSurveys(ind).Well_ID), False)
            Next
            For i As Integer = 0 To CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Items.Count - 1
                Dim subNd As Object = CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Items.Item(i)
                Dim strNodeInfo() As String = subNd.Tag.ToString.Split("`")
                Dim strCaption = strNodeInfo(0).ToUpper
                Select Case strCaption
                    Case "CUR"
                        subNd.Checked = False
                        CurXSurveys(strNodeInfo(1)).IsDeleted = True
                        subNd.Visible = False
                End Select
            Next

            If (SlotTable.Rows.Count > 0) Then

                ' Every top-view slot annotation is removed from the chart; ResetSlotAnnotations
                ' below rebuilds them from the reloaded slots.
                For i = SlotTable.Rows.Count - 1 To 0 Step -1
                    If SlotAnnoTopView(i) IsNot Nothing Then
                        TChartTopView.Chart.Tools.Remove(SlotAnnoTopView(i))
                        SlotAnnoTopView(i) = Nothing
                    End If
                Next
            End If

            SlotsTableAdapter.Connection.ConnectionString = ConnectString
            ' Only the deleted slot is loaded, and the code then takes it to be row 0 before
            ' marking that row for deletion.
            SlotsTableAdapter.FillBySlot_ID(DataSet_Target.Slots, IDSlot)
            ' apply the deletion here to the Dataset
            DataSet_Target.Slots.Rows(0).Delete()
            ' update the underlying table
            SlotsTableAdapter.Update(DataSet_Target.Slots)
            ' The project's slots are reloaded after the delete, and the tree node is hidden
            ' rather than removed.
            SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
            ResetSlotAnnotations()
            CType(GeneralModule.selectedNode, Xceed.SmartUI.SmartItem).Visible = False

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' The mnu names act on the curve under the context menu (CurContextCurve), and the two ribbon
    ''' buttons act on indexCurrentCurve.
    ''' </summary>
    Private Sub ItemCurves_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbPasteToThisCurve.Click, rbAppendtoThisCurve.Click
        Dim objSender As String = sender.name.ToString

        Select Case objSender
            Case "mnuWorkPaste", "mnuPropPaste"
                PasteDataFromCopiedCurve(CurContextCurve)
            Case "rbPasteToThisCurve"
                PasteDataFromCopiedCurve(indexCurrentCurve)
            Case "mnuWorkAppend", "mnuPropAppend"
                AppendDataFromCopiedCurve(CurContextCurve)
            Case "rbAppendtoThisCurve"
                AppendDataFromCopiedCurve(indexCurrentCurve)
            Case "mnuEmptyPaste"
                ' For an empty curve, its checkbox's parent item becomes the selected node before
                ' a whole copied curve is pasted.
                selectedNode = CurXSurveys(indexCurrentCurve).CheckBoxCurve.ParentItem
                PasteCopiedCurve()
        End Select
    End Sub

    Public Sub ProcessAutoComments()
        ' The method only acts when a proposal curve is set and is still held in CurXSurveys.
        If indexProposalCurve = -1 Then Exit Sub
        If CurXSurveys.IsContain(indexProposalCurve) = False Then Exit Sub

        With CurXSurveys(indexProposalCurve)
            ' The old comments are cleared before AutoComment regenerates them from the curve's
            ' RKB, TVD-to-subsea reference and curve type, and the survey is then re-read.
            .IsModified = True
            ClearComment(indexProposalCurve, .XSurvey)
            AutoComment(.XSurvey, True, .Rkb, .RefTVDtosubsea, .IndexCurveType, False, 1)
            ReadAndUpdateSurvey(indexProposalCurve, -1)
        End With

        ' The project input is read again for the proposal curve after its comments are rebuilt.
        GetInputFromWinsurv3D_UsingXSurv(CInt(CurProject.Project_ID), indexProposalCurve, False, True, False, True, False)

    End Sub
    ''' <summary>
    ''' The method returns the index of the station just before the first station whose MD is at
    ''' least HV. With MDs 0, 100, 200 and 300, an HV of 150 gives 1 and an HV of 0 gives -1. An HV
    ''' of 500 runs past the end and is clamped to 3, giving 2. An empty survey gives -2, and any
    ''' error gives -1.
    ''' </summary>
    Public Function GetSurveyMD(ByVal HV As Double) As Integer
        Try
            Dim nSurveys As Integer = 0
            Dim iSurveys As Integer = CurXSurveys(indexWorkCurve).XSurvey.Count - 1

            For nSurveys = 0 To iSurveys
                If CurXSurveys(indexWorkCurve).XSurvey(nSurveys).MD >= HV Then Exit For
            Next

            If nSurveys > iSurveys Then nSurveys = iSurveys
            Return nSurveys - 1
        Catch ex As Exception
            LogException(ex, "", "")
            Return -1
        End Try
    End Function


End Class 'end of partial class
