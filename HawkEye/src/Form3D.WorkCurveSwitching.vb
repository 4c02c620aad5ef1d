' Switches the form's current work curve, and with it the reference slot, proposal and projection
' state, and handles the related context-menu commands for projections, annotations and proposals.
' ProcessSetWorkCurve drives the switch: it finds the slot of the chosen curve, collects that
' slot's survey and proposal IDs with GetCurvesIDsInSlot, picks curves through
' SearchPreviousWorkCurve and SearchPreviousProposalCurve, and finds tree nodes through
' GetCurSlotNode and CheckSlotNodeForCurve. Curves are looked up in CurXSurveys by their ID as a
' string key, and the shared indexes indexWorkCurve and indexProposalCurve hold -1 when no curve
' is set. Annotation commands read an index, a well ID and an MD from the '|'-separated Tag of the
' menu's parent and pass them to ProcessDeleteAnno, which hides the annotation and blanks its data
' row.
Imports TVGlobals
Imports SharedEllipse
Imports TrueVision3D
Imports HawkEye.TrueVision3D_Stuffs.TVGlobalsForForm3D
Imports Microsoft.VisualBasic.Compatibility
Imports CircularListCollection
Imports Xceed.SmartUI.Controls.TreeView
Imports Xceed.SmartUI.Controls.TeeChart
Imports System.Data

Imports Xceed.SmartUI
Imports Xceed

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public VSP As Double

    ''' <summary>
    ''' Auto-calc checkboxes, one per projection kind; SaveProjectionAsNewProposal unchecks the one
    ''' matching curTurnOnProjection, and SetChkProjectionsEnable enables or disables them together.
    ''' </summary>
    Friend WithEvents chkHorizontalAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuijaAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkBOTAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMDAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTVDAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSlantAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlignedAutoCalc2 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Menu items whose Name values are matched as literal strings in mnuTar_Click and
    ''' mnuCurve_Click, so renaming one breaks its dispatch.
    ''' </summary>
    Friend WithEvents tolProjSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAnnoOnOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteAnnotation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAnnoEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tolProjShowSurveyReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProjMakeTargetPlane As System.Windows.Forms.ToolStripMenuItem

    Public Sub ProcessSetWorkCurve(ByVal CurContextCurve As Integer)
        ' The flag stays True for the whole switch and is cleared in the Finally block, so it is
        ' reset even after an exception or the early Exit Sub inside the Try.
        blnChangeRefSlot = True

        Dim StartTime As DateTime
        StartTime = Now

        Try
            Dim CurSlotNode As Node
            ' The slot node of the outgoing work or proposal curve is captured before anything
            ' changes and is later handed to SearchPreviousWorkCurve and SetReferenceSlot.
            CurSlotNode = GetCurSlotNode()
            Dim intRefSlotID As Integer

            ' -1 means there is no context curve, and the project's last drilling site is used
            ' instead, with its previous work curve. Without a project or with LastDrillingSite <= 0,
            ' nothing changes.
            If CurContextCurve = -1 Then

                If Not CurProject Is Nothing AndAlso CurProject.LastDrillingSite > 0 Then
                    intRefSlotID = CurProject.LastDrillingSite
                Else
                    Exit Sub
                End If

            Else
                ' The context curve's own SlotID becomes the reference slot, so picking any curve
                ' moves the view to that curve's slot.
                intRefSlotID = CurXSurveys.Item(CStr(CurContextCurve)).SlotID
            End If

            Dim strWorkFoundIDs As String = ""
            Dim strProposalFoundIDs As String = ""

            GetCurvesIDsInSlot(intRefSlotID, strWorkFoundIDs, strProposalFoundIDs)
            ' Returns the slot's work curve flagged IsCurrent, or the first one listed; an empty
            ' slot gives -1, whose lookup on the next lines throws and is logged by the Catch.
            If CurContextCurve = -1 Then CurContextCurve = SearchPreviousWorkCurve(strWorkFoundIDs, intRefSlotID, CurSlotNode)

            Dim RefStructID As String
            ' The work curve's structure ID is wrapped in commas before being tested against and
            ' appended to the project's TurnOnStructures list.
            RefStructID = "," & CurXSurveys(CStr(CurContextCurve)).STRUCTID & ","

            If Not CurProject.TurnOnStructures.Contains("," & RefStructID & ",") Then
                CurProject.TurnOnStructures &= RefStructID & ","
            End If

            ' From here on the switch reads indexWorkCurve rather than CurContextCurve;
            ' projections are turned off and the looked-at projection index is reset to 0 before
            ' the slot and the projection string are applied.
            SetAsCurrentWorkCurve(CurContextCurve, strWorkFoundIDs)
            TurnOffProjections()
            IndexOfLookAtProjection = 0
            SetReferenceSlot(intRefSlotID, CurSlotNode, CheckSlotNodeForCurve(indexWorkCurve))
            InitializeClsProjection(CurXSurveys(CStr(indexWorkCurve)).ProjectionString)

            UpdateCoordinatesForComments()
            Set3DTextVisibilityForComments(False)

            ' A proposal already in the new slot is kept.
            ' Otherwise the slot's IsCurrent proposal, or the first one found, replaces it. With
            ' none, the old proposal's highlighting is reset and the index becomes -1. The G-curve
            ' lists are then refilled for the new proposal, or emptied.
            If indexProposalCurve = -1 OrElse (CurXSurveys.IsContain(CStr(indexProposalCurve)) AndAlso CurXSurveys(CStr(indexProposalCurve)).SlotID <> intRefSlotID) Then
                ' A proposal index that is no longer in CurXSurveys fails both tests above and is
                ' left as it is.
                Dim intNewcurPropCurve As Integer

                ' The slot node passed here is found from the new context curve, not from the
                ' outgoing one captured at the start.
                intNewcurPropCurve = SearchPreviousProposalCurve(strProposalFoundIDs, intRefSlotID, CheckSlotNodeForCurve(CurContextCurve))

                If intNewcurPropCurve = -1 Then
                    If indexProposalCurve <> -1 Then
                        CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.ResetFont()
                        CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.ResetForeColor()
                    End If

                    indexProposalCurve = -1
                Else
                    SetAsCurrentProposalCurve(intNewcurPropCurve, strProposalFoundIDs)
                End If
                FillFromCurveForGCurve()
            End If
            ' The 3-D lithology and the Formation readout follow the new work curve, as at the open.
            LoadLithologyOfWorkOrProposalCurve()

            ' In field mode the active curve type is forced back to SURVEY and the projection
            ' tools are enabled for it.
            If blnFieldMode Then
                ChangeCurCurve("SURVEY", False, True, True)
                EnableProjectionTools("SURVEY")
            End If


        Catch ex As Exception
            ' Every failure in the switch is logged, and its details are shown only in DebugMode.
            LogException(ex, "", "")

            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
            End If
        Finally
            ' Syncs the VSP angle control with the current curve, giving the proposal precedence
            ' over the work curve: a curve VSP of exactly 0.0000001 takes the control's value, and
            ' any other VSP is written into the control.
            Dim blnItemEntered As Boolean = False
            If indexProposalCurve <> -1 AndAlso CurXSurveys.IsContain(CStr(indexProposalCurve)) Then
                blnItemEntered = True
                updVSPAngle.Focus()
                If CurXSurveys(CStr(indexProposalCurve)).VSP = CDbl("0.0000001") Then
                    CurXSurveys(CStr(indexProposalCurve)).VSP = CDbl(updVSPAngle.Value)
                Else
                    updVSPAngle.Value = CurXSurveys(CStr(indexProposalCurve)).VSP
                End If
            End If


            ' This branch runs only when the proposal branch did not, and only here is focus moved
            ' on to Picture0.
            If Not blnItemEntered AndAlso indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(CStr(indexWorkCurve)) Then
                blnItemEntered = True

                updVSPAngle.Focus()

                If CurXSurveys(CStr(indexWorkCurve)).VSP = CDbl("0.0000001") Then
                    CurXSurveys(CStr(indexWorkCurve)).VSP = CDbl(updVSPAngle.Value)

                Else
                    updVSPAngle.Value = CurXSurveys(CStr(indexWorkCurve)).VSP

                End If
                Picture0.Focus()
            End If

            blnChangeRefSlot = False
        End Try

    End Sub

    Private Sub ItemContextMenuProposalCurve_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Hands the right-clicked curve ID to ProcessSetProposalCurve; any error is logged and
            ' only shown in DebugMode.
            ProcessSetProposalCurve(CurContextCurve)

        Catch ex As Exception
            LogException(ex, "", "")

            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in mnuNode_Click")
            End If
        End Try

    End Sub

    Private Sub mnuTar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tolSetAsNewProposal.Click
        ' Dispatch is by the sender's Name string, resolved late-bound, so one handler serves
        ' every menu item whose name is listed here.
        Select Case sender.name.ToString
            Case "mnuProjMakeTargetPlane"
                CreateTargetPlane(True, False, True, -1, -1, "", False, 0, 0, 0, -9999.9999, -9999.9999, 1000, 0, False)

            Case "tolProjSet"

                ' The projection curve type is the projection index plus 10; indexes 11 to 13 are
                ' also remembered in latest_BOT_SSES.
                IndexOfLookAtProjection = curContextMenuProjection
                curIndexCurveType = IndexOfLookAtProjection + 10

                If IndexOfLookAtProjection >= 11 AndAlso IndexOfLookAtProjection <= 13 Then
                    latest_BOT_SSES = IndexOfLookAtProjection
                End If

                Dim intLastIndex As Integer
                intLastIndex = curXProjections(CStr(IndexOfLookAtProjection)).XSurvey.Count
                ' Clamps the station index to the projection's second-to-last station; for
                ' example, with 50 stations and indexCurrentStation 49, currentMD becomes the MD
                ' of item 49 and the index becomes 48.
                If indexCurrentStation > intLastIndex - 2 Then
                    currentMD = curXProjections(CStr(IndexOfLookAtProjection)).XSurvey.Item(intLastIndex - 1).MD
                    indexCurrentStation = intLastIndex - 2
                End If

            Case "tolSetAsNewProposal"
                SaveProjectionAsNewProposal()

            Case "tolProjShowSurveyReport"
                ' The canvas context menu is detached and the scene is re-rendered before the
                ' report for the right-clicked projection is opened.
                Picture0.ContextMenuStrip = Nothing

                RenderTV(0, False)

                ActivateReportForSSES(curContextMenuProjection)

        End Select

    End Sub

    Public Sub SaveProjectionAsNewProposal()

        ' Uses the right-clicked projection as the source; projection 7 additionally makes the
        ' work curve the current curve before the new curve is added.
        IndexOfLookAtProjection = curContextMenuProjection
        curIndexCurveType = IndexOfLookAtProjection + 10

        If IndexOfLookAtProjection = 7 Then
            indexCurrentCurve = indexWorkCurve
        End If

        ' After the new proposal is added, ParentWellID is reset to 0 and the auto-calc switch for
        ' curTurnOnProjection is cleared, so the source projection stops showing in the display
        ' list.
        AddNewOrEditCurrentCurve(True, 0, 0, 0, -9999.9999999, 0, 0, True, False)
        ParentWellID = 0

        'Remove the original Job curve of this projection from the display list
        Select Case curTurnOnProjection
            Case 2
                chkMDAutoCalc2.Checked = False
            Case 3
                chkTVDAutoCalc2.Checked = False
            Case 4
                chkQuijaAutoCalc2.Checked = False
            Case 5
                ' Slant has no checkbox cleared here; its auto flag on ClassProjection is zeroed
                ' directly.
                ClassProjection.SlantAutoFlag = 0
            Case 6
                chkAlignedAutoCalc2.Checked = False
            Case 7
                chkBOTAutoCalc2.Checked = False
            Case 8
                chkHorizontalAutoCalc2.Checked = False
        End Select

        'create the new Job curve with the other parameters of the projection
        CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)

    End Sub

    Private Sub mnuCurve_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuSelected As ToolStripMenuItem
        mnuSelected = CType(sender, ToolStripMenuItem)

        Try
            Select Case mnuSelected.Name.ToString
                Case "mnuAnnoEdit"
                    Dim strDesc As String()
                    Dim strData As String

                    Dim intAnnoCount As Integer
                    Dim strTemp As String


                    ' The parent strip's Tag holds '|'-separated fields, of which field 0 is the
                    ' annotation index; the editor receives the last field of that annotation
                    ' text's own Tag.
                    strData = mnuSelected.GetCurrentParent.Tag.ToString
                    strDesc = strData.Split("|")

                    intAnnoCount = CInt(strDesc(0))

                    strDesc = AnnotationText(intAnnoCount).Tag.Split("|")

                    strTemp = strDesc(strDesc.GetUpperBound(0))

                    ShowAnnotationTextEditor(mnuSelected, intAnnoCount, strTemp)

                Case "mnuAnnoOnOff"
                    Dim strDesc As String()
                    Dim strData As String

                    Dim intAnnoCount As Integer
                    Dim dtrTemp As DataRow

                    strData = mnuSelected.GetCurrentParent.Tag.ToString
                    strDesc = strData.Split("|")

                    intAnnoCount = CInt(strDesc(0))

                    ' Toggles the item between its checked state and its Show Text or Hide Text
                    ' label, then enables or hides the annotation text to match.
                    If mnuSelected.Checked Then
                        mnuSelected.Checked = False
                        mnuSelected.Text = "Show Text"
                    Else
                        mnuSelected.Checked = True
                        mnuSelected.Text = "Hide Text"
                    End If

                    AnnotationText(intAnnoCount).Enable(mnuSelected.Checked)

                    dtrTemp = DataSet_Target.AnnotationForCurves.Rows(intAnnoCount)
                    strDesc = dtrTemp.Item("GeneralData").split("|")

                    ' GeneralData is rewritten only when it has at least four fields, with field 3
                    ' replaced by the new visibility; shorter data is left untouched.
                    If strDesc.GetUpperBound(0) > 2 Then
                        strDesc(3) = CStr(mnuSelected.Checked)
                        dtrTemp.Item("GeneralData") = ""
                        For i As Integer = 0 To strDesc.GetUpperBound(0)
                            dtrTemp.Item("GeneralData") &= strDesc(i) & "|"
                        Next
                    End If

                Case "mnuDeleteAnnotation"
                    Dim strDesc As String()
                    Dim strData As String

                    Dim intAnnoCount As Integer

                    strData = mnuSelected.GetCurrentParent.Tag.ToString
                    strDesc = strData.Split("|")

                    intAnnoCount = CInt(strDesc(0))

                    ' Fields 0, 1 and 2 of the parent Tag are the annotation index, the well ID
                    ' and the MD, in that order.
                    ProcessDeleteAnno(CInt(strDesc(0)), CInt(strDesc(1)), CDbl(strDesc(2)))
            End Select


            ' The tree's context menu is detached after every command, including a failed one,
            ' since the Catch follows this line.
            SmartTreeView1.ContextMenuStrip = Nothing
        Catch ex As Exception
            LogException(ex, "", "")

            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in mnuCurve_Click")
            End If
        End Try

    End Sub

    Public Sub ProcessDeleteAnno(index As Integer, WellID As Integer, MD As Double)
        Try
            Dim intLastAnno As Integer

            ' The annotation text's Tag lists mesh names separated by '|' with its text as the
            ' last field, so every field except the last names a mesh to destroy.
            If Not AnnotationText(index) Is Nothing Then
                AnnotationText(index).Enable(False)
                Dim strTVList As String() = AnnotationText(index).Tag.Split("|")
                If strTVList.GetUpperBound(0) >= 1 Then
                    For i As Integer = 0 To strTVList.GetUpperBound(0) - 1
                        Dim tvTemp As TVMesh = TrueVision3D_Stuffs.TVGlobalsForForm3D.GetMesh(strTVList(i))
                        If Not tvTemp Is Nothing Then
                            tvTemp.Destroy()
                            tvTemp = Nothing
                        End If
                    Next
                End If
            End If

            If Not AnnotationMark(index) Is Nothing Then
                AnnotationMark(index).Enable(False)
            End If

            intLastAnno = DataSet_Target.AnnotationForCurves.Rows.Count - 1

            ' Rows are checked against the table size first, so an index past the last row skips
            ' both the comment clean-up and the row update.
            If index <= intLastAnno Then
                ' For rows with RealAnnotation 0, the station of well WellID whose MD lies within
                ' 0.0001 of MD has its comment cleared, only the first match, and the curve is
                ' flagged modified even if no station matched.
                If DataSet_Target.AnnotationForCurves.Rows.Item(index).Item("RealAnnotation") = 0 Then
                    For i As Integer = 0 To CurXSurveys(CStr(WellID)).XSurvey.Count - 1

                        With CurXSurveys(CStr(WellID)).XSurvey.Item(i)
                            If Math.Abs(.MD - MD) < 0.0001 Then
                                .Comment = ""
                                Exit For
                            End If
                        End With

                    Next

                    CurXSurveys(CStr(WellID)).IsModified = True
                End If
            End If


            If index <= intLastAnno Then
                ' The row is blanked and marked with a "Delete" column error rather than removed,
                ' which keeps the positions of later rows, and so their annotation indexes,
                ' unchanged.
                DataSet_Target.AnnotationForCurves.Rows(index).Item("Content") = ""
                DataSet_Target.AnnotationForCurves.Rows(index).SetColumnError(0, "Delete")
            End If
        Catch ex As Exception
            LogException(ex, "", "")

            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ProcessDeleteAnno")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the tree node of the slot holding the curve, or Nothing when the curve is unknown or
    ''' its structure or slot node cannot be found.
    ''' </summary>
    Private Function CheckSlotNodeForCurve(WellID As Integer) As Node
        Dim intLookFor As Integer

        If CurXSurveys.IsContain(CStr(WellID)) Then
            ' With no checkbox yet, the structure node "STR" & STRUCTID is expanded, and the curve's
            ' slot node "SLO" & SlotID is expanded and returned.
            If CurXSurveys(CStr(WellID)).CheckBoxCurve Is Nothing Then
                intLookFor = CurXSurveys(CStr(WellID)).STRUCTID
                For i As Integer = 0 To OpenedProjectNode.Items.Count - 1
                    If OpenedProjectNode.Items(i).Key = "STR" & intLookFor Then
                        Dim tmpNode As Node = CType(OpenedProjectNode.Items(i), Node)
                        If Not tmpNode.Expanded Then
                            tmpNode.Expanded = True
                        End If
                        For t As Integer = 0 To tmpNode.Items.Count - 1
                            Dim tmpCNode As Node = CType(tmpNode.Items(t), Node)
                            If tmpCNode.Key = "SLO" & CurXSurveys(CStr(WellID)).SlotID Then
                                tmpCNode.Expanded = True
                                Return tmpCNode
                            End If
                        Next
                        Exit For
                    End If
                Next
            Else
                ' A curve with RootPlanID above 0 sits one level deeper in the tree, so its slot
                ' node is the grandparent of its checkbox rather than the parent.
                If CurXSurveys(CStr(WellID)).RootPlanID > 0 Then
                    Return CType(CurXSurveys(CStr(WellID)).CheckBoxCurve.ParentItem.ParentItem, Node)
                Else
                    Return CType(CurXSurveys(CStr(WellID)).CheckBoxCurve.ParentItem, Node)
                End If
            End If
        Else
            Return Nothing
        End If

        Return Nothing

    End Function

    Public Function GetCurSlotNode() As Node
        Dim CurSlotNode As Node
        CurSlotNode = Nothing

        ' The work curve's slot is tried first; the proposal's slot is used only when that gives
        ' Nothing, and Nothing is returned when there is no usable proposal either.
        If indexWorkCurve <> -1 Then
            CurSlotNode = CheckSlotNodeForCurve(indexWorkCurve)
        End If

        If CurSlotNode Is Nothing Then
            If indexProposalCurve <> -1 AndAlso CurXSurveys.IsContain(CStr(indexProposalCurve)) Then
                If CurXSurveys(CStr(indexProposalCurve)).RootPlanID > 0 Then
                    CurSlotNode = CType(CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.ParentItem.ParentItem, Node)
                Else
                    CurSlotNode = CType(CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.ParentItem, Node)
                End If
            Else
                Return Nothing
            End If

            ' Only on the proposal fallback are the slot and structure nodes reset to default
            ' styling and field 3 of the slot's backtick-separated Tag set to "False", which needs
            ' at least four fields.
            If Not CurSlotNode Is Nothing Then
                CurSlotNode.ResetFont()
                CurSlotNode.ResetForeColor()
                CurSlotNode.ParentItem.ResetFont()
                CurSlotNode.ParentItem.ResetForeColor()
                Dim strTmpTag As String
                strTmpTag = CurSlotNode.Tag.ToString
                Dim strTag As String()
                strTag = strTmpTag.Split("`")

                strTag(3) = "False"

                CurSlotNode.Tag = ""
                ' Rebuilds the Tag by rejoining the fields with backticks, without a trailing
                ' separator.
                For i As Integer = 0 To strTag.GetUpperBound(0) - 1
                    CurSlotNode.Tag &= strTag(i) & "`"
                Next
                CurSlotNode.Tag &= strTag(strTag.GetUpperBound(0))
            End If
        End If

        Return CurSlotNode

    End Function

    ''' <summary>
    ''' Appends matching IDs to the ByRef strings, so callers pass empty strings; each non-deleted
    ''' SURVEY or PROPOSAL in the slot adds its ID and a comma, for example "12,15,".
    ''' </summary>
    Public Sub GetCurvesIDsInSlot(ByVal RefSlotID As Long, ByRef strWorkFoundIDs As String, ByRef strProposalFoundIDs As String)
        Dim CurCount As Integer

        CurCount = CurXSurveys.Count
        For iLoop As Integer = 1 To CurCount
            If CurXSurveys.Item(iLoop).SlotID = RefSlotID AndAlso CurXSurveys.Item(iLoop).SurveyType = "SURVEY" AndAlso Not CurXSurveys(iLoop).IsDeleted Then
                strWorkFoundIDs &= CurXSurveys.Item(iLoop).SurveyID & ","
            End If
            If CurXSurveys.Item(iLoop).SlotID = RefSlotID AndAlso CurXSurveys.Item(iLoop).SurveyType = "PROPOSAL" AndAlso Not CurXSurveys(iLoop).IsDeleted Then
                strProposalFoundIDs &= CurXSurveys.Item(iLoop).SurveyID & ","
            End If
        Next

    End Sub

    ''' <summary>
    ''' Picks the first listed proposal flagged IsCurrent, else the first listed; for "12,15," with
    ''' 15 current it returns 15, with none current 12, and an empty list returns -1.
    ''' </summary>
    Public Function SearchPreviousProposalCurve(ByVal strProposalFoundIDs As String, ByVal RefSlotID As Long,
                                                NewSlotNode As Node) As Long
        Dim newxCurve As Long

        newxCurve = -1

        If strProposalFoundIDs.Length > 0 Then
            strProposalFoundIDs = strProposalFoundIDs.TrimEnd(",")
            Dim arrTmp As String()
            arrTmp = strProposalFoundIDs.Split(",")
            For i As Integer = 0 To arrTmp.GetUpperBound(0)
                If CurXSurveys(arrTmp(i)).IsCurrent Then
                    newxCurve = CLng(arrTmp(i))
                    Exit For
                End If
            Next
            If newxCurve = -1 Then
                newxCurve = CLng(arrTmp(0))
            End If
        Else
            newxCurve = -1
        End If

        Return newxCurve

    End Function

    Public Function SearchPreviousWorkCurve(ByVal strWorkFoundIDs As String, ByVal RefSlotID As Long, NewSlotNode As Node) As Integer
        Dim newxCurve As Long

        Dim CurCount As Integer

        newxCurve = -1


        ' Rescans the collection and appends to its own copy of the list, so when the caller
        ' passes a filled list each ID appears twice, which leaves the choice unchanged because
        ' the order repeats.
        CurCount = CurXSurveys.Count
        For iLoop As Integer = 1 To CurCount
            If CurXSurveys.Item(iLoop).SlotID = RefSlotID AndAlso CurXSurveys.Item(iLoop).SurveyType = "SURVEY" AndAlso Not CurXSurveys(iLoop).IsDeleted Then
                strWorkFoundIDs &= CurXSurveys.Item(iLoop).SurveyID & ","
            End If
        Next

        If strWorkFoundIDs.Length > 0 Then
            strWorkFoundIDs = strWorkFoundIDs.TrimEnd(",")
            Dim arrTmp As String()
            arrTmp = strWorkFoundIDs.Split(",")
            For i As Integer = 0 To arrTmp.GetUpperBound(0)
                ' The selection rule is the same as for proposals: the first IsCurrent curve,
                ' otherwise the first listed, otherwise -1.
                If CurXSurveys(arrTmp(i)).IsCurrent Then
                    newxCurve = CLng(arrTmp(i))
                    Exit For
                End If
            Next
            If newxCurve = -1 Then
                newxCurve = CLng(arrTmp(0))
            End If
        Else
            newxCurve = -1
        End If

        Return CInt(newxCurve)

    End Function

    Private Sub SetChkProjectionsEnable(ByVal blnEnable As Boolean)
        ' Every auto-calc projection checkbox is switched together, so none can be left in the
        ' other state.
        chkBitAutoCalc2.Enabled = blnEnable
        chkMDAutoCalc2.Enabled = blnEnable
        chkTVDAutoCalc2.Enabled = blnEnable
        chkQuijaAutoCalc2.Enabled = blnEnable
        chkSlantAutoCalc2.Enabled = blnEnable
        chkAlignedAutoCalc2.Enabled = blnEnable
        chkHorizontalAutoCalc2.Enabled = blnEnable
        chkBOTAutoCalc2.Enabled = blnEnable

    End Sub

End Class
