' Handles the context-menu commands for survey and proposal curves in the 3D view, the copy/paste
' enabling that follows a copy, and the switch to a new current proposal curve.
' ItemContextMenuForWork3D_Click dispatches on the clicked item's Name. It finds the target curve
' either from CurContextCurve when the menu came from the tree, or from the CollisionCurve hit
' array, where element 0 is the curve kind, element 9 the curve index and element 2 the station.
' It writes the shared curve, station and MD fields before calling the helpers that act on them.
' The copy handler stores CopiedCurveID, which drives EnablerbPasteAndAppendToCurve and
' OnOffPasteForSlotAndNewCurve. ProcessSetProposalCurve re-targets the reference slot and picks a
' work curve in that slot, with blnChangeRefSlot raised for the whole switch.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Items from the two menus share a case, so the numbered "1" and "2" items run the same
    ''' action. The log viewer is lowered for the duration and raised again in Finally, which also
    ''' runs when a case leaves through Exit Sub or Return.
    ''' </summary>
    Private Sub ItemContextMenuForWork3D_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        Try
            SetLogViewerTopMost(False)
            Select Case mnuItem.Name
                Case "mnu2Hide", "mnu1Hide", "mnu1HideTL"
                    ' The item's caption sets the direction: "Turn Off This Curve" unchecks the
                    ' curve's check box and any other caption checks it. sender is an Object, so
                    ' Text and Tag are read late-bound.
                    If sender.text = "Turn Off This Curve" Then
                        CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Checked = False
                    Else
                        CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Checked = True
                    End If
                    ActivateRenderTV()
                Case "OnOffTargetLines"
                    ' Tag works as a toggle: 0 checks every visible target-line node and 1
                    ' unchecks them. Nodes that are not visible keep their state.
                    If CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items.Count > 0 Then
                        For i = 0 To CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items.Count - 1
                            Dim cbn As Xceed.SmartUI.Controls.OptionList.CheckBoxNode = CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items.Item(i)
                            If Not cbn Is Nothing Then
                                If cbn.Visible Then
                                    cbn.Checked = IIf(sender.tag = 0, True, False)
                                End If
                            End If
                        Next
                    End If
                    ' The tag, caption and icon flip after each use, so the next click does the
                    ' opposite. For example, tag 0 checks the nodes and then becomes 1, and the
                    ' caption becomes "Hide All Target Lines".
                    If sender.tag = 0 Then
                        sender.tag = 1
                        sender.text = "Hide All Target Lines"
                        sender.image = My.Resources.TurnAllCurvesOff
                    Else
                        sender.tag = 0
                        sender.text = "Show All Target Lines"
                        sender.image = My.Resources.TurnAllCurvesOn
                    End If
                    RenderTV(0, True)
                Case "DeleteAllTargetLines"
                    DeleteTargetLines(True)
                Case "mnu2CreateTargetPlane", "mnu1CreateTargetPlane"
                    CreateTargetPlane()
                Case "mnuCreateTarPlaneTL"
                    ' A True result from SearchTargetPlaneTL creates a new plane, and its returned
                    ' index replaces XTargetIndex. Otherwise XTargetIndex keeps the value it has
                    ' after the search.
                    Dim XTargetIndex As Integer = 0
                    Dim Searched As Boolean = SearchTargetPlaneTL(CurContextCurve, XTargetIndex)
                    If Searched = True Then
                        XTargetIndex = CreateTargetPlane(False, False, True, CurContextCurve, 0)
                    End If
                    If Not XTARGETS(XTargetIndex) Is Nothing _
                        AndAlso Not chkBoxTargets(CInt(XTARGETS(XTargetIndex).Index)) Is Nothing Then
                        ' The menu's own caption decides whether the plane's check box is shown or
                        ' hidden.
                        If mnuCreateTarPlaneTL.Text = "Show Target Plane" Then
                            chkBoxTargets(CInt(XTARGETS(XTargetIndex).Index)).Checked = True
                        Else
                            chkBoxTargets(CInt(XTARGETS(XTargetIndex).Index)).Checked = False
                        End If
                    End If
                Case "mnu2SetColor", "mnu1SetColor"
                    ' The new color, the forced proximity refresh and the render happen only on
                    ' OK. blnTVDMenuIsClicked is cleared whatever the dialog returns.
                    If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ChangeSurveyColor(CurContextCurve, ColorDialog1.Color.ToArgb)
                        blnForceUpdateProximity = True
                        Picture0.Focus()
                        ActivateRenderTV()
                    End If
                    blnTVDMenuIsClicked = False
                Case "mnuLeastDistancesFromThisPoint"
                    ' A kind of 1 makes the hit curve the work curve and 2 makes it the proposal
                    ' curve. Any other value exits before station or MD are touched.
                    Select Case CollisionCurve(0)
                        Case 1
                            curIndexCurveType = 1
                            indexWorkCurve = CollisionCurve(9)
                            indexCurrentCurve = indexWorkCurve
                        Case 2
                            curIndexCurveType = 2
                            indexProposalCurve = CollisionCurve(9)
                            indexCurrentCurve = indexProposalCurve
                        Case Else
                            Exit Sub
                    End Select
                    ' This case only records the hit station and its MD in the shared fields and
                    ' opens nothing.
                    indexCurrentStation = CollisionCurve(2)
                    currentMD = GetMDFromCollidedMesh()
                Case "mnu2AddSideTrack", "mnu1AddSideTrack"
                    ' A tree-originated menu takes the curve kind from the context curve's
                    ' SurveyType and the station and MD from its LookAt values. A 3D click takes
                    ' them from the collision hit.
                    If blnCurveFromTree Then
                        With CurXSurveys(CStr(CurContextCurve))
                            Select Case .SurveyType.ToUpper
                                Case "SURVEY"
                                    curIndexCurveType = 1
                                    indexWorkCurve = CurContextCurve
                                    indexCurrentCurve = indexWorkCurve
                                Case "PROPOSAL"
                                    curIndexCurveType = 2
                                    indexProposalCurve = CurContextCurve
                                    indexCurrentCurve = indexProposalCurve
                                Case Else
                                    '*** not clear context curve type
                                    SmartTreeView1.ContextMenuStrip = Nothing
                                    Exit Sub
                            End Select
                            currentMD = .LookAtMD
                            indexCurrentStation = .LookAtStation
                        End With
                    Else
                        Select Case CollisionCurve(0)
                            Case 1
                                curIndexCurveType = 1
                                indexWorkCurve = CollisionCurve(9)
                                indexCurrentCurve = indexWorkCurve
                            Case 2
                                curIndexCurveType = 2
                                indexProposalCurve = CollisionCurve(9)
                                indexCurrentCurve = indexProposalCurve
                            Case Else
                                Exit Sub
                        End Select
                        ' When the menu came from the TVD view, the station and MD set there are
                        ' kept. Only a 3D click reads them from the hit.
                        If blnTVDMenuIsClicked = False Then
                            indexCurrentStation = CollisionCurve(2)
                            currentMD = GetMDFromCollidedMesh()
                        End If

                    End If

                    '*** set z on the slot
                    Call SearchSlotNode(CurXSurveys(CStr(indexCurrentCurve)).STRUCTID, CurXSurveys(CStr(indexCurrentCurve)).SlotID)
                    ' NED values are computed at the current MD and station on the curve's survey
                    ' before the side-track form opens.
                    Dim curInfoStation = New InfoStation
                    CalculateCurrentNED(True, (currentMD), CInt(indexCurrentStation), curInfoStation, CurXSurveys(CStr(indexCurrentCurve)).XSurvey)
                    blnAddSideTrackForCurve = True
                    ' An already open side-track form is closed and replaced, so the new instance
                    ' starts from the state just set.
                    If frmAddSideTrack IsNot Nothing Then
                        frmAddSideTrack.Close()
                        frmAddSideTrack = Nothing
                    End If
                    blnAddSideTrackForCurve = True
                    frmAddSideTrack = New AddSideTrack
                    frmAddSideTrack.Show()
                    ' Both source flags are reset so the next menu opening chooses its source
                    ' afresh.
                    blnTVDMenuIsClicked = False
                    blnCurveFromTree = False
                Case "mnu2CutFromHere", "mnu1CutFromHere"
                    ' Button2 is No and is the default, so pressing Enter cancels the cut.
                    Dim res = MessageBox.Show("Are you sure you want to cut all surveys which are below the selected point?", "Cut The Selected Curve", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If res = Windows.Forms.DialogResult.No Then
                        Return
                    End If
                    Select Case CollisionCurve(0)
                        Case 1
                            curIndexCurveType = 1
                            indexWorkCurve = CollisionCurve(9)
                            indexCurrentCurve = indexWorkCurve
                        Case 2
                            curIndexCurveType = 2
                            indexProposalCurve = CollisionCurve(9)
                            indexCurrentCurve = indexProposalCurve
                        Case Else
                            Exit Sub
                    End Select
                    If blnTVDMenuIsClicked = False Then
                        indexCurrentStation = CollisionCurve(2)
                        currentMD = GetMDFromCollidedMesh()
                    End If

                    ' The cut point is the NED station at the current MD, and it is passed to
                    ' CutFromHere with the curve index.
                    Dim curInfoStation = New InfoStation
                    CalculateCurrentNED(True, currentMD, indexCurrentStation, curInfoStation, CurXSurveys(CStr(indexCurrentCurve)).XSurvey)
                    CutFromHere(indexCurrentCurve, curInfoStation)
                    blnTVDMenuIsClicked = False
                Case "mnuWorkTreeShowTD", "mnuProTreeShowTDrag"
                    ' The context curve is stored in WellIDTDrag before CallTDrag runs.
                    WellIDTDrag = CurContextCurve
                    CallTDrag()
                Case "mnu2AddAnno", "mnu1AddAnno"
                    ShowAnnotationTextEditor(mnuItem)
                    blnTVDMenuIsClicked = False
                Case "mnuWorkInsertSurvey", "mnuPropInsertSurvey"
                    ShowInsertInterpolateSurvey(mnuItem)
                Case "mnu2TurnOnComments", "mnu1TurnOnComments"
                    TurnOnOffComment(mnuItem)
                    blnTVDMenuIsClicked = False
                Case Else

            End Select
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in " & mnuItem.Name.ToString)
            End If
        Finally
            SetLogViewerTopMost(True)
        End Try
    End Sub


    Private Sub mnuPro3DCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCopyThisCurve.Click
        Try
            ' Tree items copy the context curve and the ribbon button copies the current curve.
            ' Any other sender keeps the previous CopiedCurveID, which is still validated below.
            Select Case sender.name.ToString
                Case "mnuProTreeCopy", "mnuWorkTreeCopy"
                    CopiedCurveID = CurContextCurve
                Case "rbCopyThisCurve"
                    CopiedCurveID = indexCurrentCurve
                Case Else
                    ' do nothing
            End Select
            ' An ID of zero or less, or one not in CurXSurveys, resets the ID to 0 and disables
            ' paste and append, so 0 means nothing is copied.
            If CopiedCurveID <= 0 OrElse CurXSurveys.IsContain(CopiedCurveID) = False Then
                CopiedCurveID = 0
                rbPasteToThisCurve.Enabled = False
                rbAppendtoThisCurve.Enabled = False
                Exit Sub
            End If
            ' The survey type is kept with the ID for later paste decisions.
            CopiedCurveType = CurXSurveys(CStr(CopiedCurveID)).SurveyType
            EnablerbPasteAndAppendToCurve()
            OnOffPasteForSlotAndNewCurve()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Paste and append onto the current curve are enabled only for a valid copied ID that differs
    ''' from indexCurrentCurve. For example, with curve 5 copied, they are disabled while curve 5 is
    ''' current and enabled once curve 7 is current.
    ''' </summary>
    Public Sub EnablerbPasteAndAppendToCurve()
        '***  Set am paste to context curve
        If CopiedCurveID = indexCurrentCurve Then
            rbPasteToThisCurve.Enabled = False
            rbAppendtoThisCurve.Enabled = False
            Exit Sub
        End If

        If CopiedCurveID > 0 AndAlso CurXSurveys.IsContain(CopiedCurveID) Then
            rbPasteToThisCurve.Enabled = True
            rbAppendtoThisCurve.Enabled = True
        Else
            rbPasteToThisCurve.Enabled = False
            rbAppendtoThisCurve.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' These items paste as a new curve or slot, so they depend only on a valid copied ID and not
    ''' on the current curve.
    ''' </summary>
    Public Sub OnOffPasteForSlotAndNewCurve()
        '****menu add curve and slot
        Dim EnableAdd As Boolean = False
        If CopiedCurveID > 0 AndAlso CurXSurveys.IsContain(CopiedCurveID) Then
            EnableAdd = True
        End If
        mnuPasteCopiedCurve.Visible = EnableAdd
        mnuEmptyPaste.Visible = EnableAdd
    End Sub


    Public Sub ProcessSetProposalCurve(ByVal CurContextCurve As Integer)
        ' blnChangeRefSlot stays True for the whole switch and is cleared in Finally, even after
        ' an exception.
        blnChangeRefSlot = True
        Try
            Dim CurNodeSlot = GetCurSlotNode()
            Dim CurSlotID As Integer = CurXSurveys(CStr(CurContextCurve)).SlotID
            Dim curve_ids_by_slotID As String = "", work_ids_by_slotID As String = ""
            GetCurvesIDsInSlot(CurSlotID, curve_ids_by_slotID, work_ids_by_slotID)
            ' TurnOnStructures is handled as a comma-delimited string. The curve's structure is
            ' appended when it is not found, so that structure is turned on.
            Dim curStructID = "," & CurXSurveys(CStr(CurContextCurve)).STRUCTID & ","
            If CurProject.TurnOnStructures.Contains("," & curStructID & ",") = False Then
                CurProject.TurnOnStructures += curStructID & ","
            End If
            '**** Cut from prev. proposal
            SetAsCurrentProposalCurve(CurContextCurve, work_ids_by_slotID)
            ' Projections are turned off and the look-at projection index is reset before the
            ' reference slot changes.
            TurnOffProjections()
            IndexOfLookAtProjection = 0
            '*********
            SetReferenceSlot(CurSlotID, CurNodeSlot, CheckSlotNodeForCurve(indexProposalCurve))
            FillFromCurveForGCurve()
            UpdateCoordinatesForComments()
            Set3DTextVisibilityForComments(False)
            ' The plan curve is cleaned and the planning interface set only outside field mode.
            If blnFieldMode = False Then
                CleanPlanCurve()
                SetInterfaceForWellPlanningMode()
            End If
            '**** Set Work Curve 
            If indexWorkCurve = -1 OrElse CurXSurveys(indexWorkCurve).SlotID <> CurSlotID Then

                InitializeClsProjection(CurXSurveys(indexProposalCurve).ProjectionString)
                If (indexWorkCurve = -1) OrElse (CurXSurveys.IsContain(CStr(indexWorkCurve)) = True AndAlso CurXSurveys(indexWorkCurve).SlotID <> CurSlotID) Then

                    Dim PrevCurve As Integer = SearchPreviousWorkCurve(curve_ids_by_slotID, CurSlotID, CheckSlotNodeForCurve(CurContextCurve))
                    ' -1 means no earlier work curve exists in the slot. The old work curve's
                    ' check box loses its highlight font and color, and indexWorkCurve becomes -1.
                    If PrevCurve = -1 Then
                        If indexWorkCurve <> -1 AndAlso CurXSurveys(indexWorkCurve).CheckBoxCurve IsNot Nothing Then
                            CurXSurveys(indexWorkCurve).CheckBoxCurve.ResetFont()
                            CurXSurveys(indexWorkCurve).CheckBoxCurve.ResetForeColor()
                        End If
                        indexWorkCurve = -1
                    Else
                        SetAsCurrentWorkCurve(PrevCurve, curve_ids_by_slotID)
                        '*** set panel (renewENV, J, Tangent, and so on)
                        ChangeCurCurve("PROPOSAL", False,,)
                    End If

                End If
                ' This runs in both branches, so after SetAsCurrentWorkCurve,
                ' ChangeCurCurve("PROPOSAL") is called twice.
                ChangeCurCurve("PROPOSAL", False,,)
                EnableProjectionTools("PROPOSAL")
                ' The 3-D lithology and the Formation readout follow the new work curve, else the proposal, as at the open.
                LoadLithologyOfWorkOrProposalCurve()
            End If
        Catch ex As Exception
            LogException(ex)

        Finally
            ' A stored VSP of "0.0000001" counts as unset and takes the control's value; otherwise
            ' the control shows the stored VSP. Focus moves to the VSP control and then back to
            ' the 3D picture.
            If indexProposalCurve <> -1 AndAlso CurXSurveys.IsContain(CStr(indexProposalCurve)) Then
                updVSPAngle.Focus()
                If CurXSurveys(indexProposalCurve).VSP = "0.0000001" Then
                    CurXSurveys(indexProposalCurve).VSP = updVSPAngle.Value
                Else
                    updVSPAngle.Value = CurXSurveys(indexProposalCurve).VSP
                End If
                Picture0.Focus()
            End If

            blnChangeRefSlot = False
        End Try
    End Sub
End Class
