' Builds the right-click menus for the 3D form's tree view. ItemMouseDown splits the clicked
' item's Tag on backticks into a lowercase key and an index. The key selects and prepares one of
' the form's ContextMenuStrips, which is then assigned to SmartTreeView1. The Reset methods read
' the shared CurContextCurve, so it must be set before they run, as the "cur" branch does. The
' proposal and work-curve resets compute visibility flags, pass them to an RT routine that
' reapplies them against User permissions, and finish with ProcessClipboardData.
Imports System.Deployment.Application
Imports System.Data
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.OptionList
Imports Xceed.SmartUI.Controls.TreeView
Imports Xceed.Editors
Imports Xceed.Editors.Utils
Imports System.Web.Services

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


#Region "SmartTreeView Handlers"
    ''' <summary>
    ''' Only the right button does anything. The menu strip is reassigned on each right press, so
    ''' the menu that opens belongs to the node just clicked. For example, Tag "tar`3" gives key
    ''' "tar" and ix 3.
    ''' </summary>
    Private Sub SmartTreeView1_ItemMouseDown(ByVal sender As Object,
                                     ByVal e As Xceed.SmartUI.SmartItemMouseEventArgs) Handles SmartTreeView1.ItemMouseDown
        If e.Button = MouseButtons.Right Then
            ' The flag is set before the Tag is parsed, so it stays set even when the method exits
            ' early below.
            blnTreeViewItemMouseDown = True
            'set a flag to handle situation like not selected node on node checked
            Dim tags = CType(e.Item.Tag.split("`"), String())
            ' With fewer than two fields nothing is assigned, so the tree keeps whatever
            ' ContextMenuStrip it had from the previous click.
            If tags.Length < 2 Then
                Exit Sub
            End If
            Dim key = tags(0).ToLower()
            Dim ix = CInt(tags(1))
            ' The whole first field must equal one of these codes after lowercasing. Any other
            ' value reaches Case Else and clears the menu.
            Select Case key
                Case "roo"
                    SmartTreeView1.ContextMenuStrip = ContextMenuForRoot
                Case "fie"
                    selectedNode = CType(e.Item, Node)
                    SmartTreeView1.ContextMenuStrip = ContextMenuForField
                Case "svy"
                    SmartTreeView1.ContextMenuStrip = Nothing
                Case "fil"
                    SmartTreeView1.ContextMenuStrip = Nothing
                Case "all"
                    SmartTreeView1.ContextMenuStrip = Nothing
                Case "tal", "tar"
                    ' If any of these checks fails, ContextMenuStrip is not touched and the
                    ' previous menu stays attached.
                    If ix <= XTARGETS.Count Then
                        If Not XTARGETS(ix).TargetInfo Is Nothing Then

                            If XTARGETS(ix).TargetInfo.RowState <> DataRowState.Detached _
                            AndAlso XTARGETS(ix).TargetInfo.RowState <> DataRowState.Deleted Then
                                ' The target ID and its index are stored before
                                ' SetContextMenuForTargets runs, so that state is already in place
                                ' when it is called.
                                curContextMenuTarget = XTARGETS(ix).TargetInfo.TARG_ID
                                IndTarget = ix
                                SetContextMenuForTargets()

                                ' A Tag of 0 marks the single-target case. The "ata" and "sts"
                                ' branches put an index or a slot reference in the same Tag.
                                ContextMenuForTargets.Tag = 0
                                SmartTreeView1.ContextMenuStrip = ContextMenuForTargets
                            End If
                        End If
                    End If

                ' Every item on the shared targets menu is hidden first. Only the list item and
                ' the hard/lease line items are then shown again.
                Case "ata", "sts"
                    Dim I As Integer = 0
                    For I = 0 To ContextMenuForTargets.Items.Count - 1
                        ContextMenuForTargets.Items.Item(I).Visible = False
                    Next
                    mnuTargetsList.Visible = True

                    If intViewer = TypeUsage.Field Then 'make sure this is for field mode only
                        mnuAddHardLine.Visible = True
                        mnuAddLeaseLine.Visible = True
                    Else            'postprocessor mode
                        ' Outside field mode, both line items depend on the user's
                        ' AddHardLeaseLine right.
                        mnuAddHardLine.Visible = User.AddHardLeaseLine
                        mnuAddLeaseLine.Visible = User.AddHardLeaseLine
                    End If

                    ' For "sts" the menu carries the project's current slot reference. For "ata"
                    ' it carries the index taken from the Tag.
                    If key = "sts" Then
                        ContextMenuForTargets.Tag = CurProject.CurSlotReference
                    Else
                        ContextMenuForTargets.Tag = ix
                    End If
                    SmartTreeView1.ContextMenuStrip = ContextMenuForTargets

                Case "cur"
                    selectedNode = Nothing
                    ' The VSP value is formatted to two decimals, for example 45.1 becomes
                    ' "45.10". The curve is looked up by the string form of ix.
                    curVSPAngle = Format(CurXSurveys(CStr(ix)).VSP, "0.00")
                    ' CurContextCurve is the curve that the Reset methods and later menu handlers
                    ' act on.
                    CurContextCurve = ix
                    curCheckBoxCurve = CType(e.Item, Xceed.SmartUI.Controls.OptionList.CheckBoxNode)
                    blnCurveFromTree = True
                    ' The survey type is compared in upper case. Only SURVEY, PROPOSAL and GCURVE (a
                    ' target line, made by G Create) curves get a menu, and each refreshes the grids for this curve.
                    Select Case CurXSurveys(CStr(ix)).SurveyType.ToUpper
                        Case "SURVEY"
                            'set popup menu for Survey curve
                            ResetPopupMenuForWorkCurve(True)

                            ContextMenuForWorkCurve.Tag = ix
                            SmartTreeView1.ContextMenuStrip = ContextMenuForWorkCurve
                            ' The grids are filled for this curve after its menu has been
                            ' prepared.
                            FillGrids(ix)
                        Case "PROPOSAL", "GCURVE"
                            OriginalOrTargetLine(SmartTreeView1, True)
                            FillGrids(ix)
                        Case Else
                            SmartTreeView1.ContextMenuStrip = Nothing
                    End Select

                Case "pro"
                    selectedNode = CType(e.Item, Node)
                    ' In field mode every project item is made visible first. When the node's
                    ' first child has empty text, all items except the one tagged "Delete This
                    ' Project" are hidden again. Outside field mode, item visibility is left as it
                    ' was.
                    If intViewer = TypeUsage.Field Then
                        For I = 0 To ContextMenuForProject.Items.Count - 1
                            ContextMenuForProject.Items.Item(I).Visible = True
                        Next
                        If e.Item.Items(0).Text = "" Then
                            For I = 0 To ContextMenuForProject.Items.Count - 1
                                If ContextMenuForProject.Items.Item(I).Tag = "Delete This Project" Then
                                    ContextMenuForProject.Items.Item(I).Visible = True
                                Else
                                    ContextMenuForProject.Items.Item(I).Visible = False
                                End If
                            Next
                        End If
                    End If
                    ' With exactly one structure the toggle is hidden. Otherwise its text offers
                    ' the opposite of the current ToggleAllStructs state.
                    If CurProject.NumOfStructs = 1 Then
                        mnuToggleAllStruct.Visible = False
                    Else
                        mnuToggleAllStruct.Visible = True
                        If CurProject.ToggleAllStructs = True Then
                            mnuToggleAllStruct.Text = "Show Only Current Structure"
                        Else
                            mnuToggleAllStruct.Text = "Show All Structures"
                        End If
                    End If
                    SmartTreeView1.ContextMenuStrip = ContextMenuForProject

                Case "slo"
                    selectedNode = CType(e.Item, Node)
                    strNodeInformation = (e.Item.Tag).ToString()

                    ' The fourth Tag field is converted with CBool, so it must read True/False or
                    ' be numeric.
                    Dim arrStr() As String = ((CType(selectedNode, Xceed.SmartUI.SmartItem)).Tag()).ToString.Split("`")
                    mnuSetReferenceSlot.Checked = CBool(arrStr(3))

                    ' With fewer than two fields the Tag becomes Boolean False. Its ToString ends
                    ' in "False", so the item below reads "Show All Curves".
                    If arrStr.GetUpperBound(0) < 1 Then
                        OnOffAllCurvesInSlot.Tag = False
                    Else
                        Dim intSlotID = CInt(arrStr(1))
                        ' The slot starts as "id|True", meaning all curves are shown. The loop
                        ' downgrades it to "id|False" at the first curve in this slot that belongs
                        ' to a turned-on structure and either has no checkbox or is not plotted.
                        ' For example, in slot 7 one unplotted curve gives "7|False".
                        OnOffAllCurvesInSlot.Tag = CStr(intSlotID) & "|" & CStr(True)
                        Dim cntCurve = CurXSurveys.Count
                        For crv = 1 To cntCurve
                            ' Structure IDs are wrapped in commas before the Contains test. This
                            ' way ID 1 does not match inside ",12,".
                            Dim defltTmp As String = "," & CStr(CurXSurveys(crv).STRUCTID) & ","
                            Dim xx = CurXSurveys(crv)
                            If CurProject.TurnOnStructures.Contains(defltTmp) Then
                                If CurXSurveys(crv).SlotID = intSlotID Then
                                    If xx.CheckBoxCurve IsNot Nothing AndAlso CurXSurveys(crv).plotflag Then
                                        Continue For
                                    Else
                                        OnOffAllCurvesInSlot.Tag = CStr(intSlotID) & "|" & CStr(False)
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' The label and icon offer the opposite of the state found, judged only by the
                    ' Tag's suffix.
                    If OnOffAllCurvesInSlot.Tag.ToString.EndsWith("False") Then
                        OnOffAllCurvesInSlot.Text = "Show All Curves"
                        OnOffAllCurvesInSlot.Image = My.Resources.TurnAllCurvesOn
                    Else
                        OnOffAllCurvesInSlot.Text = "Hide All Curves"
                        OnOffAllCurvesInSlot.Image = My.Resources.TurnAllCurvesOff
                    End If
                    ' Within this method, this Tag is recomputed only in the structure branch.
                    ' Here the label follows whatever value was stored last.
                    If mnuOnOffAllTargets.Tag.ToString.EndsWith("False") Then
                        mnuOnOffAllTargets.Text = "Show All Targets"
                        mnuOnOffAllTargets.Image = My.Resources.TurnAllTargetsOn
                    Else
                        mnuOnOffAllTargets.Text = "Hide All Targets"
                        mnuOnOffAllTargets.Image = My.Resources.TurnAllTargetsOff
                    End If
                    ' Paste and new-curve items for the slot are adjusted before the menu is
                    ' attached.
                    OnOffPasteForSlotAndNewCurve()

                    SmartTreeView1.ContextMenuStrip = ContextMenuSlotNode

                Case "str"
                    selectedNode = CType(e.Item, Node)
                    strNodeInformation = (e.Item.Tag).ToString
                    Dim arrStr() As String = strNodeInformation.Split("`")
                    If arrStr.GetUpperBound(0) < 1 Then
                        mnuOnOffAllCurves.Tag = False
                    Else
                        Dim intStructID = CInt(arrStr(1))
                        ' The same downgrade scan as for slots is used, but curves are matched by
                        ' structure ID instead of slot ID.
                        mnuOnOffAllCurves.Tag = CStr(intStructID) & "|" & CStr(True)

                        Dim cntCurve = CurXSurveys.Count
                        For crv = 1 To cntCurve
                            Dim defltTmp As String = "," & CStr(CurXSurveys(crv).STRUCTID) & ","
                            Dim xx = CurXSurveys(crv)
                            If CurProject.TurnOnStructures.Contains(defltTmp) Then
                                If CurXSurveys(crv).STRUCTID = intStructID Then
                                    If xx.CheckBoxCurve IsNot Nothing AndAlso CurXSurveys(crv).plotflag Then
                                        Continue For
                                    Else
                                        mnuOnOffAllCurves.Tag = CStr(intStructID) & "|" & CStr(False)
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        Dim cntTarget = XTARGETS.Count
                        ' Targets start as all shown. Deleted or detached rows and targets flagged
                        ' IsDeleted are skipped. The first remaining target in this turned-on
                        ' structure that is not Visible switches the Tag to "id|False".
                        mnuOnOffAllTargets.Tag = CStr(intStructID) & "|" & CStr(True)
                        For N = 1 To cntTarget
                            If XTARGETS(N).TargetInfo.RowState = DataRowState.Deleted _
                            OrElse XTARGETS(N).TargetInfo.RowState = DataRowState.Detached Then Continue For
                            Dim defltTmp As String = "," & CStr(XTARGETS(N).TargetInfo.Struct_ID) & ","
                            If CurProject.TurnOnStructures.Contains(defltTmp) Then
                                If XTARGETS(N).TargetInfo.Struct_ID = intStructID Then
                                    If XTARGETS(N).IsDeleted = False Then
                                        If XTARGETS(N).TargetInfo.Visible Then
                                            Continue For
                                        Else
                                            mnuOnOffAllTargets.Tag = CStr(intStructID) & "|" & CStr(False)
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    If mnuOnOffAllCurves.Tag.ToString.EndsWith("False") Then
                        mnuOnOffAllCurves.Text = "Show All Curves"
                        mnuOnOffAllCurves.Image = My.Resources.TurnAllCurvesOn
                    Else
                        mnuOnOffAllCurves.Text = "Hide All Curves"
                        mnuOnOffAllCurves.Image = My.Resources.TurnAllCurvesOff
                    End If
                    If mnuOnOffAllTargets.Tag.ToString.EndsWith("False") Then
                        mnuOnOffAllTargets.Text = "Show All Targets"
                        mnuOnOffAllTargets.Image = My.Resources.TurnAllTargetsOn
                    Else
                        mnuOnOffAllTargets.Text = "Hide All Targets"
                        mnuOnOffAllTargets.Image = My.Resources.TurnAllTargetsOff
                    End If

                    SmartTreeView1.ContextMenuStrip = ContextMenuForStruct
                Case Else
                    SmartTreeView1.ContextMenuStrip = Nothing
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows the set-target-line item only for a curve that is not the proposal curve, lies in the
    ''' reference slot and equals arrGCurveID(0). The current curve cannot be turned off. Delete
    ''' appears only when the menu comes from the tree. The target-plane item follows the same slot
    ''' and GCurve test, and its text comes from the plane search and the target checkbox state.
    ''' </summary>
    Sub ResetPopupMenuForTL(ByVal IsTree As Boolean)
        Try
            If CurContextCurve = indexProposalCurve Then
                mnuProposalSetTL.Visible = False
            Else
                If CurXSurveys(CStr(CurContextCurve)).SlotID = CurProject.CurSlotReference Then
                    If CurContextCurve = arrGCurveID(0) Then
                        mnuProposalSetTL.Visible = True
                    Else
                        mnuProposalSetTL.Visible = False
                    End If
                Else
                    mnuProposalSetTL.Visible = False
                End If
            End If
            If CurContextCurve = indexCurrentCurve Then
                mnu1HideTL.Visible = False
            Else
                mnu1HideTL.Visible = True
                If CurXSurveys(CStr(CurContextCurve)).plotflag Then
                    mnu1HideTL.Text = "Turn Off This Curve"
                Else
                    mnu1HideTL.Text = "Turn On This Curve"
                End If
            End If
            mnuDeleteTL.Visible = IsTree
            If CurXSurveys(CStr(CurContextCurve)).SlotID = CurProject.CurSlotReference Then
                If CurContextCurve = arrGCurveID(0) Then
                    mnuCreateTarPlaneTL.Visible = True
                    Dim TargID As Integer = 0
                    ' If the search returns True the text is "Show Target Plane". Otherwise the
                    ' text follows the checkbox of the target keyed by TargID, and stays unchanged
                    ' when that target or checkbox is absent.
                    Dim findTargetPlane = SearchTargetPlaneTL(CurContextCurve, TargID)
                    If findTargetPlane Then
                        mnuCreateTarPlaneTL.Text = "Show Target Plane"
                    Else
                        If Not XTARGETS(CStr(TargID)) Is Nothing AndAlso chkBoxTargets(XTARGETS(CStr(TargID)).Index) IsNot Nothing Then
                            If chkBoxTargets(XTARGETS(CStr(TargID)).Index).Checked Then
                                mnuCreateTarPlaneTL.Text = "Hide Target Plane"
                            Else
                                mnuCreateTarPlaneTL.Text = "Show Target Plane"
                            End If
                        End If
                    End If
                Else
                    mnuCreateTarPlaneTL.Visible = False
                End If
            Else
                mnuCreateTarPlaneTL.Visible = False
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Cut, annotate and target-plane items appear only when IsTree is False, that is when the menu
    ''' is not opened from the tree. Paste/Append need a positive CopiedCurveID that is still in
    ''' CurXSurveys and differs from the context curve. For example, copied 5 and context 5 hides
    ''' them, while copied 5 and context 8 shows them.
    ''' </summary>
    Sub ResetPopupMenuForPropCurve(ByVal IsTree As Boolean)

        mnu1CutFromHere.Visible = Not IsTree
        mnu1AddAnno.Visible = Not IsTree
        mnu1CreateTargetPlane.Visible = Not IsTree
        Dim blnPasteOrAppend As Boolean
        If CurContextCurve = CopiedCurveID Then
            blnPasteOrAppend = False
        Else
            If CopiedCurveID > 0 AndAlso CurXSurveys.IsContain(CopiedCurveID) Then
                blnPasteOrAppend = True
            Else
                blnPasteOrAppend = False
            End If
        End If

        mnuPropPaste.Visible = blnPasteOrAppend
        mnuPropAppend.Visible = blnPasteOrAppend
        Dim blnSaveProj As Boolean = False
        If blnFieldMode AndAlso curTurnOnProjection > 0 Then
            ' The plural text is used only when the auto flag is 1 and more than one projection is
            ' on. For example, curTurnOnProjection 2 gives "Save Projections As New Proposal".
            mnuPropSaveProjection.Text = IIf(ClassProjection.BitProjAutoFlag = 1 AndAlso _
                                             curTurnOnProjection > 1, _
                                            "Save Projections As New Proposal", _
                                            "Save Projection As New Proposal")
            blnSaveProj = True
        End If
        mnuPropSaveProjection.Visible = blnSaveProj

        Dim blnTurnOnComments As Boolean
        ' The 3D comments toggle exists only for curves in the reference slot. A TurnOnComments
        ' value of 1 is treated as on, so the item offers to turn comments off.
        If CurXSurveys(CStr(CurContextCurve)).SlotID = CurProject.CurSlotReference Then
            blnTurnOnComments = True
            If CurXSurveys(CStr(CurContextCurve)).TurnOnComments = 1 Then
                mnu1TurnOnComments.Text = "Turn Off 3D Comments"
            Else
                mnu1TurnOnComments.Text = "Turn On 3D Comments"
            End If
        Else
            blnTurnOnComments = False
        End If
        mnu1TurnOnComments.Visible = blnTurnOnComments

        Dim blnDelTargetLines As Boolean = False
        ' The target-line items are shown only from the tree, and only when at least one child
        ' checkbox node under the curve's tree node is visible.
        If IsTree AndAlso CType(CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve, Xceed.SmartUI.SmartItem).Items.Count _
        > 0 Then
            For N = 0 To (CType(CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve, Xceed.SmartUI.SmartItem).Items.Count - 1)
                Dim chkBox = CType(CType(CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve, Xceed.SmartUI.SmartItem).Items(N),  _
                                   CheckBoxNode)
                If chkBox.Visible Then
                    blnDelTargetLines = True
                    Exit For
                End If
            Next

        End If
        DeleteAllTargetLines.Visible = blnDelTargetLines
        OnOffTargetLines.Visible = blnDelTargetLines

        Dim blnSetProposal As Boolean
        Dim blnAddSideTrack As Boolean
        ' The proposal curve cannot be set as proposal again. Side tracks are offered only from
        ' it.
        If CurContextCurve = indexProposalCurve Then
            blnSetProposal = False
            blnAddSideTrack = True
        Else
            blnSetProposal = True
            blnAddSideTrack = False
        End If
        mnuProposalSet.Visible = blnSetProposal
        mnu1AddSideTrack.Visible = blnAddSideTrack

        Dim blnDelete As Boolean
        Dim blnHide As Boolean
        ' The current curve can be neither deleted nor hidden. Other curves can be deleted only
        ' from the tree.
        If CurContextCurve = indexCurrentCurve Then
            blnDelete = False
            blnHide = False
        Else
            blnDelete = IsTree
            blnHide = True
            If CurXSurveys(CStr(CurContextCurve)).plotflag Then
                mnu1Hide.Text = "Turn Off This Curve"
            Else
                mnu1Hide.Text = "Turn On This Curve"
            End If

        End If

        mnuDeleteProposalCurve.Visible = blnDelete
        mnu1Hide.Visible = blnHide

        ' The computed flags are handed on. In field mode the visibilities set above remain, and
        ' otherwise they are rebuilt with permissions. Clipboard-dependent items are processed
        ' last.
        RTMenuForProposalCurve(IsTree, blnPasteOrAppend, blnSaveProj, blnTurnOnComments, _
                               blnDelTargetLines, blnSetProposal, blnAddSideTrack, blnDelete,
                               blnHide)
        ProcessClipboardData(ContextMenuForProposalCurve)
    End Sub
    ''' <summary>
    ''' Outside field mode, every item is hidden and then each is reshown only where its flag and
    ''' the matching User right are both true. The edit and survey report items are always shown,
    ''' and the TA and drag items are always hidden. In field mode the method exits at once.
    ''' </summary>
    Sub RTMenuForProposalCurve(ByVal IsTree As Boolean, ByVal blnPasteOrAppend As Boolean, _
                               ByVal blnSaveProj As Boolean, ByVal blnTurnOnComments As Boolean, _
                               ByVal blnTargetLines As Boolean, ByVal blnProposalSet As Boolean, _
                               ByVal blnAddSideTrack As Boolean, _
                               ByVal blnDeleteProposal As Boolean, ByVal blnHide As Boolean)
        If intViewer = TypeUsage.Field Then Exit Sub

        For N = 0 To (ContextMenuForProposalCurve.Items.Count - 1)
            ContextMenuForProposalCurve.Items.Item(N).Visible = False
        Next

        mnuProposalSet.Visible = blnProposalSet And User.SetProposal
        mnuEditPropCurve.Visible = True
        mnu1Hide.Visible = blnHide
        mnuPropSaveProjection.Visible = blnSaveProj And User.AddCurve
        mnuAddProposalSurvey.Visible = User.ModifySurvey
        mnuPropInsertSurvey.Visible = User.ModifySurvey
        mnuPropTreeSurveyReport.Visible = True
        mnu1AddSideTrack.visible = blnAddSideTrack And User.AddSideTrackFromPlan
        mnuMainExporterProp.visible = user.ExportFiles
        mnuImportFile_Prop.visible = user.ImportFiles
        mnu1TurnOnComments.Visible = blnTurnOnComments
        mnuClearComments.Visible = User.PlanClearComments
        mnu1AddAnno.Visible = Not IsTree And User.AddAnno
        mnuPropTreeAutoComments.Visible = User.PlanAutoComments
        mnu1CreateTargetPlane.Visible = Not IsTree And User.CreateTargetPlan
        mnuPropSepTP.visible = Not IsTree And User.CreateTargetPlan
        mnuPropTA.visible = False
        OnOffTargetLines.Visible = blnTargetLines And User.TargetLines
        DeleteAllTargetLines.Visible = blnTargetLines And User.TargetLines
        mnuProTreeShowTDrag.visible = False
        mnuPropSepTD.Visible = False
        mnuProTreeCopy.Visible = User.ModifySurvey
        mnuPropPaste.Visible = blnPasteOrAppend And User.ModifySurvey
        mnuPropAppend.Visible = blnPasteOrAppend And User.ModifySurvey
        mnu1CutFromHere.Visible = Not IsTree And User.CutFromHere
        mnuDeleteProposalCurve.Visible = blnDeleteProposal And User.DeleteCurve
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the proposal reset, for survey curves. The slide-sheet item
    ''' appears only for the work curve and only when winsurv2FilePath is non-empty. A curve with
    ''' RootPlanID above 0 cannot be deleted.
    ''' </summary>
    Sub ResetPopupMenuForWorkCurve(ByVal IsTree As Boolean)
        mnu2CutFromHere.Visible = Not IsTree
        mnu2AddAnno.Visible = Not IsTree
        mnu2CreateTargetPlane.Visible = Not IsTree
        Dim blnPasteOrAppend As Boolean
        If CurContextCurve = CopiedCurveID Then
            blnPasteOrAppend = False
        Else
            If CopiedCurveID > 0 AndAlso CurXSurveys.IsContain(CopiedCurveID) Then
                blnPasteOrAppend = True
            Else
                blnPasteOrAppend = False
            End If
        End If
        mnuWorkPaste.Visible = blnPasteOrAppend
        mnuWorkAppend.Visible = blnPasteOrAppend

        Dim blnSaveProj As Boolean = False
        If blnFieldMode AndAlso curTurnOnProjection > 0 Then
            mnuWorkSaveProjection.Text = IIf(ClassProjection.BitProjAutoFlag = 1 AndAlso _
                                             curTurnOnProjection > 1,
                                   "Save Projections As New Proposal", _
                                            "Save Projection As New Proposal")
            blnSaveProj = True
        End If
        mnuWorkSaveProjection.Visible = blnSaveProj

        Dim blnTurnOnComments As Boolean
        If CurXSurveys(CStr(CurContextCurve)).SlotID = CurProject.CurSlotReference Then
            blnTurnOnComments = True
            If CurXSurveys(CStr(CurContextCurve)).TurnOnComments = 1 Then
                mnu2TurnOnComments.Text = "Turn Off 3D Comments"
            Else
                mnu2TurnOnComments.Text = "Turn On 3D Comments"
            End If
        Else
            blnTurnOnComments = False
        End If
        mnu2TurnOnComments.Visible = blnTurnOnComments

        Dim blnAddSideTrack As Boolean
        Dim blnSetWorkCurve As Boolean
        If CurContextCurve = indexWorkCurve Then
            blnAddSideTrack = True
            blnSetWorkCurve = False

            ' Outside the work curve the slide-sheet item is always hidden.
            If winsurv2FilePath <> "" Then
                mnuSendToSlideSheet.Visible = True
            Else
                mnuSendToSlideSheet.Visible = False
            End If
        Else
            blnAddSideTrack = False
            blnSetWorkCurve = True
            mnuSendToSlideSheet.Visible = False
        End If
        mnu2AddSideTrack.Visible = blnAddSideTrack

        mnuWorkSet.Visible = blnSetWorkCurve
        Dim blnDelete As Boolean
        Dim blnHide As Boolean
        If CurContextCurve = indexCurrentCurve Then
            blnDelete = False
            blnHide = False
        Else
            blnHide = True
            ' Deletion is blocked whenever RootPlanID is positive, even from the tree.
            If CurXSurveys(CStr(CurContextCurve)).RootPlanID > 0 Then
                blnDelete = False
            Else
                blnDelete = IsTree
            End If
            If CurXSurveys(CStr(CurContextCurve)).plotflag Then
                mnu2Hide.Text = "Turn Off This Curve"
            Else
                mnu2Hide.Text = "Turn On This Curve"
            End If
        End If
        mnu2Hide.Visible = blnHide
        mnuDeleteWorkCurve.Visible = blnDelete
        ' The flags are passed on for permission filtering, after which the clipboard-dependent
        ' items on the work-curve menu are processed.
        RTMenuForWorkCurve(IsTree, blnPasteOrAppend, blnSaveProj, blnTurnOnComments, blnSetWorkCurve,
                           blnAddSideTrack, blnDelete, blnHide)
        ProcessClipboardData(ContextMenuForWorkCurve)
    End Sub

#End Region 'SmartTreeView Handlers

End Class
