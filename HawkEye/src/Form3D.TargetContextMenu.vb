' Handles the target context menu on the 3D form and a few view helpers. One click handler
' branches on the sender's name and acts on the target at the shared IndTarget position: it lists,
' hides, clones, adds hard or lease lines, marks first or second target, or deletes. Deleting only
' flags the entry in XTARGETS and hides its checkbox and meshes. It then picks a new first target,
' refreshes combos, lists and plots, and outside field viewer mode saves the target tables and
' logs the change. Marking a first target follows the same order every time: un-highlight the old
' first target in field mode, call SetAsTarget1, then store its TARG_ID in XTARGETS.FirstIndex.
Imports System.Math
Imports Xceed.Grid
Imports Xceed.Grid.Editors
Imports TrueVision3D
Imports TrueVision3D_Stuffs
Imports System.Windows.Media.Media3D

Imports HawkEye_3D_Draw_Lib.HawkEye_3D_Draw
Imports Microsoft.VisualBasic
Imports System.IO
Imports Capture
Imports System.Data
Imports System.Runtime.InteropServices
Imports AxTVControl9
Imports Xceed.Editors.UI
Imports Xceed.SmartUI
Imports HawkEye.NAV_Module
Imports Xceed.Grid.Views
Imports OuelletConvexHull
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Current target's info; the clone branch reads its TargetType after cloning a LITH plane
    ''' target to decide whether plane textures are refreshed.
    ''' </summary>
    Public CurTarget As TargetInfor

    ''' <summary>
    ''' The Tag of this menu selects the slot for the targets list: 0 means derive it from the
    ''' target under IndTarget, any other value is used as the slot directly.
    ''' </summary>
    Friend WithEvents ContextMenuForTargets As System.Windows.Forms.ContextMenuStrip
    Private WithEvents mnuTarGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTarFirst As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTarSecond As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTarDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAdjustTarget As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTargetHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTarClone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSetasHorzTarget As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditHardLeaseLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddHardLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddLeaseLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit3DTargFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTargetsList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProjAddHardLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProjAddLeaseLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStructAddHardLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStructAddLeaseLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOnOffCrossHair As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents c1Ribbon1 As System.Windows.Forms.TabControl

    ''' <summary>
    ''' Branches on the sender's Name, so a menu item or button reaches a branch only if its Name
    ''' equals one of the Case strings; other names do nothing. The log viewer is taken off top-most
    ''' for the duration and restored in Finally, even on early Exit Sub or an exception, which is
    ''' logged and not rethrown.
    ''' </summary>
    Private Sub mnuTarget_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SetLogViewerTopMost(False)
            Dim strTemp As String

            ' Late-bound access to Name; a sender without that property raises an exception that
            ' the Catch logs.
            strTemp = sender.name.ToString

            Select Case strTemp
                Case "mnuTargetsList"
                    Dim result As Integer
                    ' Example: a target with SLOT_Assigned 3 on the last structure lists slot 3;
                    ' on another structure, or with SLOT_Assigned 0, the project's
                    ' CurSlotReference is used instead.
                    If ContextMenuForTargets.Tag = 0 Then
                        ' IndTarget must lie in 1..XTARGETS.Count and point at a target not
                        ' flagged deleted, otherwise no list is shown.
                        If IndTarget > XTARGETS.Count Then Exit Sub
                        If IndTarget <= 0 Then Exit Sub
                        If XTARGETS(IndTarget).IsDeleted Then Exit Sub
                        result = XTARGETS(IndTarget).TargetInfo.SLOT_Assigned
                        If XTARGETS(IndTarget).TargetInfo.Struct_ID <> CurProject.LastStructure Then result = CurProject.CurSlotReference
                        If result = 0 Then result = CurProject.CurSlotReference
                    Else
                        result = CInt(ContextMenuForTargets.Tag)
                    End If
                    ShowTargetsList(result, "", 0, False)
                Case "mnuEdit3DTargFont"
                    c1Ribbon1.SelectedTab = rb3DScreenTab
                Case "mnuSetasHorzTarget"
                    ProcessSetHorizontalTargetFromPlane(IndTarget, -9999.9999)
                Case "mnuTargetHide"
                    ' Only flips the target's checkbox; nothing else is changed here.
                    chkBoxTargets(IndTarget).Checked = Not chkBoxTargets(IndTarget).Checked
                Case "mnuOnOffCrossHair"
                    Dim cr As TVMesh
                    ' The crosshair mesh is found by name, e.g. IndTarget 4 gives "Handle4"; if no
                    ' mesh comes back, reading IsMeshEnabled raises an exception that the Catch
                    ' logs.
                    cr = GetMesh("Handle" & IndTarget)
                    If (cr.IsMeshEnabled) Then
                        cr.Enable(False)
                    Else
                        cr.Enable(True)
                    End If

                Case "mnuAdjustTarget"
                    ProcessAdjustTarget()
                Case "mnuEditHardLeaseLine"
                    EditHard_LeaseLine_Polygon()
                Case "mnuAddHardLine", "btnAddHardLine", "mnuProjAddHardLine", "mnuStructAddHardLine"
                    ' AddNewHardOrLeaseLine returns the new target's ID, or 0 to abort. The ID is
                    ' turned into a string key to find the entry's Index, which becomes IndTarget
                    ' before its info is loaded, the scene redrawn and the editor opened.
                    Dim ReturnValue As Integer = AddNewHardOrLeaseLine("HARD LINE", "Default Target", "", -1, True, "", 0.0, "", False, 0, "softblue.bmp", 70, 0)
                    If ReturnValue = 0 Then Exit Sub
                    IndTarget = XTARGETS(CStr(ReturnValue)).Index
                    GetCurrentTargetInfo(XTARGETS(IndTarget).TargetInfo, False)
                    ActivateRenderTV()
                    RenderTV(0, True)
                    ShowHardLineEditor()

                Case "mnuAddLeaseLine", "btnAddLeaseLine", "mnuProjAddLeaseLine", "mnuStructAddLeaseLine"
                    ' Same sequence as the hard line branch; only the shape string passed differs.
                    Dim ReturnValue As Integer = AddNewHardOrLeaseLine("LEASE LINE", "Default Target", "", -1, True, "", 0.0, "", False, 0, "softblue.bmp", 70, 0)
                    If ReturnValue = 0 Then Exit Sub
                    IndTarget = XTARGETS(CStr(ReturnValue)).Index
                    GetCurrentTargetInfo(XTARGETS(IndTarget).TargetInfo, False)
                    ActivateRenderTV()
                    RenderTV(0, True)
                    ShowHardLineEditor()

                Case "mnuTarClone"
                    ' Three cases: non-LITH targets clone with True, LITH plane targets clone with
                    ' False and may refresh plane textures, and other LITH targets re-add the
                    ' matching 3D formation instead.
                    If XTARGETS(IndTarget).TargetInfo.SHAPE <> "LITH" Then
                        CloneNormalTarget(True)
                    ElseIf XTARGETS(IndTarget).TargetInfo.TARGETTYPE = "PLANE" Then  'this is plane target
                        CloneNormalTarget(False)

                        If CurTarget.TargetType = "PLANE" Then
                            Lithology_Data.UpdateTextureForPlaneTargets()
                        End If
                    Else
                        ' TVD and formation Top are both rounded to 2 decimals before comparing,
                        ' e.g. TVD 1523.456 and Top 1523.4649 both give 1523.46 and match; only
                        ' the first matching row is used.
                        Dim sngTVD As Double = Math.Round(XTARGETS(IndTarget).TargetInfo.TVD, 2)
                        With Lithology_Data.DataSet.tblWellpathFormation
                            If .Rows.Count > 0 Then
                                For iLayerIn3D As Integer = 0 To .Rows.Count - 1
                                    With .Rows(iLayerIn3D)
                                        If Math.Round(.Item("Top"), 2) = sngTVD Then
                                            ProcessAdd3DFormation(iLayerIn3D, True)
                                            Exit For
                                        End If
                                    End With
                                Next
                            End If
                        End With
                    End If

                Case "mnuTarGo"
                    GoToTarget()

                Case "mnuTarFirst"
                    ' The new first target is made visible before it is marked.
                    If chkBoxTargets(IndTarget).Checked = False Then chkBoxTargets(IndTarget).Checked = True
                    If blnFieldMode Then
                        ' In field mode the old first target's checkbox is reset to the normal
                        ' font, with an icon chosen by its shape; FirstIndex 0 means there is no
                        ' old first target. Here the stored TARG_ID is looked up as a string key,
                        ' and its Index gives the checkbox position.
                        If XTARGETS.FirstIndex <> 0 AndAlso XTARGETS.IsContain(XTARGETS.FirstIndex) AndAlso XTARGETS.Item(CStr(XTARGETS.FirstIndex)) IsNot Nothing Then
                            With chkBoxTargets(XTARGETS.Item(CStr(XTARGETS.FirstIndex)).Index)
                                If XTARGETS.Item(CStr(XTARGETS.FirstIndex)).TargetInfo.SHAPE = "LITH" Then
                                    .Font = NormalTreeviewFont
                                    .ImageIndex = 2
                                Else
                                    .Font = NormalTreeviewFont
                                    .ImageIndex = Projcurv2
                                End If
                            End With
                        End If
                    End If
                    ' The target is marked and FirstIndex is stored before ChangeTarget1Or2 is
                    ' told that slot 1 now holds this TARG_ID.
                    XTARGETS(IndTarget).SetAsTarget1(True)
                    XTARGETS.FirstIndex = XTARGETS(IndTarget).TargetInfo.TARG_ID
                    ChangeTarget1Or2(1, XTARGETS(IndTarget).TargetInfo.TARG_ID)
                Case "mnuTarSecond"
                    ' Mirror of the first-target branch using SecondIndex, SetAsTarget2 and slot
                    ' 2.
                    If chkBoxTargets(IndTarget).Checked = False Then chkBoxTargets(IndTarget).Checked = True
                    If blnFieldMode Then
                        If XTARGETS.SecondIndex <> 0 AndAlso XTARGETS.IsContain(XTARGETS.SecondIndex) AndAlso XTARGETS.Item(CStr(XTARGETS.SecondIndex)) IsNot Nothing Then
                            With chkBoxTargets(XTARGETS.Item(CStr(XTARGETS.SecondIndex)).Index)
                                If XTARGETS.Item(CStr(XTARGETS.SecondIndex)).TargetInfo.SHAPE = "LITH" Then
                                    .Font = NormalTreeviewFont
                                    .ImageIndex = 2
                                Else
                                    .Font = NormalTreeviewFont
                                    .ImageIndex = Projcurv2
                                End If
                            End With
                        End If
                    End If
                    XTARGETS(IndTarget).SetAsTarget2(True)
                    XTARGETS.SecondIndex = XTARGETS(IndTarget).TargetInfo.TARG_ID
                    ChangeTarget1Or2(2, XTARGETS(IndTarget).TargetInfo.TARG_ID)
                Case "mnuTarDelete"
                    ' The deletion action is recorded locally; the server copy is removed only
                    ' outside field viewer mode and when saving is not manual, and always through
                    ' the first well in colWells.
                    If MessageBox.Show("Do you really want to delete this target?", "Delete Target", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        DeleteSelectedTarget(True)
                        If Not intViewer = TypeUsage.Field AndAlso Not LT_Viewer.SaveManuallyOnServer Then
                            colWells(1).DeleteTargetFromServer(False)
                        End If
                    End If

            End Select
        Catch ex As Exception
            LogException(ex, "", "")
        Finally : SetLogViewerTopMost(True)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the mnuTarFirst branch, but without notifying ChangeTarget1Or2.
    ''' </summary>
    Public Sub SetFirstTarget()
        If chkBoxTargets(IndTarget).Checked = False Then chkBoxTargets(IndTarget).Checked = True
        If blnFieldMode Then
            If XTARGETS.FirstIndex <> 0 AndAlso XTARGETS.IsContain(XTARGETS.FirstIndex) AndAlso XTARGETS.Item(CStr(XTARGETS.FirstIndex)) IsNot Nothing Then
                With chkBoxTargets(XTARGETS.Item(CStr(XTARGETS.FirstIndex)).Index)
                    If XTARGETS.Item(CStr(XTARGETS.FirstIndex)).TargetInfo.SHAPE = "LITH" Then
                        .Font = NormalTreeviewFont
                        .ImageIndex = 2
                    Else
                        .Font = NormalTreeviewFont
                        .ImageIndex = Projcurv2
                    End If
                End With
            End If
        End If
        XTARGETS(IndTarget).SetAsTarget1(True)
        XTARGETS.FirstIndex = XTARGETS(IndTarget).TargetInfo.TARG_ID
    End Sub

    ''' <summary>
    ''' Soft delete: the entry stays in XTARGETS with IsDeleted set, so the positions of other
    ''' targets do not shift. If IndTarget is past Count, only a mesh named "Target" plus the index
    ''' is destroyed. With blnSetAction False, or in field viewer mode, no Delete action and no UID
    ''' record are stored.
    ''' </summary>
    Public Sub DeleteSelectedTarget(Optional ByVal blnSetAction As Boolean = True)
        Try
            ' Guard on the checkbox array bound, which is checked separately from the XTARGETS
            ' count.
            If IndTarget <= chkBoxTargets.GetUpperBound(0) Then
                chkBoxTargets(IndTarget).Checked = False
                chkBoxTargets(IndTarget).Visible = False
            End If
            If IndTarget <= XTARGETS.Count Then
                XTARGETS(IndTarget).IsDeleted = True
                ' Clearing FirstIndex lets ResetTarget1 below choose a replacement, because it
                ' returns early while FirstIndex is non-zero.
                If XTARGETS.FirstIndex = XTARGETS(IndTarget).TargetInfo.TARG_ID Then XTARGETS.FirstIndex = 0
                If blnSetAction AndAlso Not intViewer = TypeUsage.Field Then
                    XTARGETS(IndTarget).Action = UpsertAction.Delete
                    ' Non-blank UIDs are wrapped in backticks, e.g. "`abc`", and passed to
                    ' SearchAndAdd with a backtick separator to build strDeletedTargetUids.
                    If XTARGETS(IndTarget).TargetUid.Trim <> "" Then SearchAndAdd(strDeletedTargetUids, "`" & XTARGETS(IndTarget).TargetUid & "`", True, "`"c)
                End If
                If XTARGETS(IndTarget).TargetMesh IsNot Nothing Then
                    XTARGETS(IndTarget).TargetMesh.Enable(False)
                End If
                If XTARGETS(IndTarget).TarTextMesh IsNot Nothing Then
                    XTARGETS(IndTarget).TarTextMesh.Enable(False)
                End If
            Else
                Dim Target As TVMesh
                Target = GetMesh("Target" & IndTarget)
                If Target IsNot Nothing Then
                    Target.Destroy()
                    Target = Nothing
                End If

            End If


            ' Builds a comma-terminated list of deleted positions, e.g. "3,7,", which also appears
            ' in the debug message.
            strDeleteTargets = strDeleteTargets & IndTarget & ","
            ' For LITH targets whose row is neither detached nor deleted, the sight image named
            ' FieldID_ProjectID_TARG_ID.bmp under SightImages is removed if it exists.
            If IndTarget <= XTARGETS.Count AndAlso XTARGETS(IndTarget).TargetInfo.RowState <> DataRowState.Detached AndAlso XTARGETS(IndTarget).TargetInfo.RowState <> DataRowState.Deleted Then
                If XTARGETS(IndTarget).TargetInfo.SHAPE = "LITH" Then
                    Dim filename As String
                    filename = ApplicationPath & "\" & "SightImages\" & CurProject.FieldID & "_" & CurProject.Project_ID & "_" & XTARGETS(IndTarget).TargetInfo.TARG_ID & ".bmp"
                    If File.Exists(filename) Then File.Delete(filename)
                End If
            End If
            ' The refreshes run whether or not the target was found in XTARGETS.
            ResetTarget1(0, True)
            FillTargetsComboboxes()
            SetTargetList()
            If EDITTARGETGROUP.Visible = True Then EDITTARGETGROUP.Visible = False

            UpdatePlotsFromOutsideEvents()
            ' Skipped in field viewer mode and while real-time changes are being processed.
            If Not intViewer = TypeUsage.Field AndAlso Not LT_Viewer.ProcessingRTChanges Then
                If IndTarget <= XTARGETS.Count AndAlso XTARGETS(IndTarget).TargetInfo IsNot Nothing Then

                    With XTARGETS(IndTarget).TargetInfo
                        ' ID and name are copied before RefreshTargetsData, so the logged change
                        ' uses the deleted target's values. Both tables are then saved over one
                        ' connection.
                        Dim TARG_ID As Integer = .TARG_ID, sName As String = .NAME
                        RefreshTargetsData()
                        Using cn As New SqlClient.SqlConnection(RTConnect)
                            SaveDataTableToTablesTrack(cn, "targets", False)
                            SaveDataTableToTablesTrack(cn, "targpoly", False)

                        End Using
                        RT_LogChange("targets", Now, TARG_ID, sName, UpsertAction.Delete, "")
                    End With

                End If


            End If


        Catch ex As Exception
            LogException(ex, "", "")
            ' In debug mode the accumulated deletion list is shown with the error and stack trace.
            If DebugMode Then MessageBox.Show(strDeleteTargets & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in DeleteSelectedTarget")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the editor first, then places it at the left edge with its bottom 5 pixels above the
    ''' form's bottom edge.
    ''' </summary>
    Public Sub ShowHardLineEditor()
        LeaseLineEditor.Show()
        LeaseLineEditor.Top = Me.Bottom - LeaseLineEditor.Height - 5
        LeaseLineEditor.Left = 0

    End Sub

    ''' <summary>
    ''' With blnSearchIndex it acts only when no first target is set. It picks the first non-deleted
    ''' target on the last structure that is not a hard or lease line, overwriting IndexTarget. If
    ''' none is found the passed value is kept, and 0 exits.
    ''' </summary>
    Public Sub ResetTarget1(ByVal IndexTarget As Integer, ByVal blnSearchIndex As Boolean)
        If XTARGETS Is Nothing Then Exit Sub
        If XTARGETS.Count = 0 Then Exit Sub

        If blnSearchIndex Then
            If XTARGETS.FirstIndex <> 0 Then Exit Sub
            For iTarg As Integer = 1 To XTARGETS.Count
                Dim strITems As String
                ' Shape is upper-cased here, so the hard and lease line test ignores letter case.
                strITems = XTARGETS(iTarg).TargetInfo.SHAPE.ToString.ToUpper
                If Not XTARGETS(iTarg).IsDeleted Then

                    If strITems = "HARD LINE" OrElse strITems = "LEASE LINE" Then Continue For

                    If XTARGETS(iTarg).TargetInfo.Struct_ID = CurProject.LastStructure Then
                        IndexTarget = iTarg
                        Exit For
                    End If
                End If
            Next
        End If

        If IndexTarget = 0 Then Exit Sub
        ' Exits quietly when no checkbox exists at that position.
        If chkBoxTargets(IndexTarget) Is Nothing Then Exit Sub
        If chkBoxTargets(IndexTarget).Checked = False Then chkBoxTargets(IndexTarget).Checked = True

        If blnFieldMode Then
            ' In field mode the old first target's icon is set to Projcurv2 whatever its shape.
            If XTARGETS.FirstIndex <> 0 AndAlso XTARGETS(CStr(XTARGETS.FirstIndex)) IsNot Nothing Then
                With chkBoxTargets(XTARGETS.Item(CStr(XTARGETS.FirstIndex)).Index)
                    .Font = NormalTreeviewFont
                    .ImageIndex = Projcurv2
                End With
            End If
        End If
        XTARGETS(IndexTarget).SetAsTarget1(True)
        XTARGETS.FirstIndex = XTARGETS(IndexTarget).TargetInfo.TARG_ID
    End Sub

    ''' <summary>
    ''' -1 means no work curve is loaded. PlaneEnable(0) takes the result of Toggle applied to
    ''' Plane(0)'s enabled state, and ShowSight mirrors it as 1 or 0.
    ''' </summary>
    Private Sub ToggleWorkSetIcon()
        If indexWorkCurve <> -1 Then
            PlaneEnable(0) = Toggle(Plane(0).IsMeshEnabled)
            CurXSurveys(CStr(indexWorkCurve)).ShowSight = IIf(PlaneEnable(0) = True, 1, 0)
        End If
    End Sub
    ''' <summary>
    ''' Same as the work version, for the proposal curve using Plane(1) and PlaneEnable(1).
    ''' </summary>
    Private Sub TogglePropSetIcon()
        If indexProposalCurve <> -1 Then
            PlaneEnable(1) = Toggle(Plane(1).IsMeshEnabled)
            CurXSurveys(CStr(indexProposalCurve)).ShowSight = IIf(PlaneEnable(1) = True, 1, 0)
        End If
    End Sub
    ''' <summary>
    ''' Overload that sets an explicit value instead of toggling the current mesh state.
    ''' </summary>
    Private Sub ToggleWorkSetIcon(ByVal blnValue As Boolean)
        If indexWorkCurve <> -1 Then
            PlaneEnable(0) = blnValue
            CurXSurveys(CStr(indexWorkCurve)).ShowSight = IIf(PlaneEnable(0) = True, 1, 0)
        End If
    End Sub
    Private Sub TogglePropSetIcon(ByVal blnValue As Boolean)
        If indexProposalCurve <> -1 Then
            PlaneEnable(1) = blnValue
            CurXSurveys(CStr(indexProposalCurve)).ShowSight = IIf(PlaneEnable(1) = True, 1, 0)
        End If
    End Sub

    ''' <summary>
    ''' The high-side deltas are set even when no work curve exists, because the exit comes after
    ''' them.
    ''' </summary>
    Private Sub SetWorkView()
        sngHSIncDelta = -5
        sngHSAzmDelta = 90
        If indexWorkCurve = -1 Then Exit Sub
        indexMode = 0
        ChangeCurCurve("SURVEY", True, True, True)
    End Sub

    ''' <summary>
    ''' Keeps the proposal curve if it is current, otherwise switches to the survey curve, then
    ''' redraws.
    ''' </summary>
    Private Sub SetHighSideView()
        ClearTargetLookat()
        sngHSIncDelta = -5
        sngHSAzmDelta = 90
        indexMode = 0

        If indexCurrentCurve = indexProposalCurve Then
            ChangeCurCurve("PROPOSAL", False, False, False)
        Else
            ChangeCurCurve("SURVEY", False, False, False)
        End If

        RenderTV(0, True)

    End Sub

    ''' <summary>
    ''' Returns the next style value without storing it: 0 through 3 step up by one, and 4 wraps to
    ''' 0, e.g. a flag of 4 gives 5, which becomes 0.
    ''' </summary>
    Public Function UpdateTVDSTYLEFLAG() As Integer
        UpdateTVDSTYLEFLAG = TVDStyleFlag + 1
        If UpdateTVDSTYLEFLAG > 4 Then UpdateTVDSTYLEFLAG = 0
    End Function

End Class
