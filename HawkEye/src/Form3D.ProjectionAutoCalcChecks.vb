Imports System.IO
Imports Surveys

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents picHor As PictureBox
    Friend WithEvents tbtHorStrikeDir2 As TextBox
    Friend WithEvents tbtHorStrikeInc2 As TextBox
    Friend WithEvents picQuija As PictureBox
    Friend WithEvents radHorStrikeInc2 As RadioButton
    Friend WithEvents picMD As PictureBox
    Friend WithEvents picTVD As PictureBox
    Friend WithEvents picBOT As PictureBox
    Friend WithEvents tbtBitTFO2 As TextBox
    Friend WithEvents picBit As PictureBox
    Friend WithEvents tbtBitDLS2 As TextBox
    Friend WithEvents radSlantDLS2 As RadioButton
    Friend WithEvents tbtSlantAngle2 As TextBox
    Friend WithEvents radSlantHoldAngle2 As RadioButton
    Friend WithEvents tbtSlantDLS2 As TextBox
    Friend WithEvents picSlant As PictureBox
    Friend WithEvents chkAlignExtensionNextTarget2 As CheckBox
    Friend WithEvents radLonger2 As RadioButton
    Friend WithEvents chkHoldIncOnturn2 As CheckBox
    Friend WithEvents radShorter2 As RadioButton
    Friend WithEvents picAligned As PictureBox
    Friend WithEvents tbtAlignExtensionAfter2 As TextBox
    Friend WithEvents chkBOTToWayPoint2 As CheckBox
    Friend WithEvents PictureBox11 As PictureBox
    Public WithEvents PictureBox10 As PictureBox
    Friend WithEvents chkAlignSameDLS As CheckBox
    Friend WithEvents chkTLToWayPoint As CheckBox
    Friend WithEvents chkTLAutoCalc As CheckBox

    ''' <summary>
    ''' Process all changes of the drop down list items
    ''' </summary>
    ''' <param name="sender">The object send when the changes occur</param>
    ''' <param name="e">The arguments of changes</param>
    ''' <remarks></remarks>
    Private Sub chkProjections_CheckedChanged(sender As Object, e As EventArgs)
        'declare the local variables
        Dim strProjetionType As String
        'set the colors for th te formating of the cell color property
        Dim Col As Color = Color.LightSteelBlue
        'if the flag to load the projection control is set then don't execute the method
        If blnLoadingProjectionControls Then Exit Sub

        'initialize the local variable for type of the projection control
        strProjetionType = sender.tag.ToString

        'check for the current projection control
        Select Case strProjetionType
            'case for the BIT control
            Case "chkBitAutoCalc"
                'check fore the current curve
                If indexCurrentCurve = indexWorkCurve _
                    OrElse indexCurrentCurve = indexProposalCurve Then
                    'initiallize the Bit flag 
                    ClassProjection.BitQuijaFlag = 1
                    'set the enabled properties of the bit controls
                    tbtBitDLS2.Enabled = CBool(ClassProjection.BitQuijaFlag)
                    ' BitQuijaFlag was set to 1 just above, so both bit inputs are always enabled
                    ' here.
                    tbtBitTFO2.Enabled = CBool(ClassProjection.BitQuijaFlag)
                    'set the bit projection flag
                    ClassProjection.BitProjAutoFlag = CShort(IIf(chkBitAutoCalc2.Checked = True, 1, 0))
                Else                '<<< if worked curve is showing

                    'initialize the controls for the bit projection disabled
                    chkBitAutoCalc2.Checked = False
                    ' Bit projection is only allowed on the work or proposal curve; on any other
                    ' curve it is switched off. The projection below is still rebuilt with the
                    ' flag at 0.
                    ClassProjection.BitProjAutoFlag = 0
                End If

                'refresh the object
                sender.refresh()

                'create current projection according 
                CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)

            'case for the Straight projection
            Case "chkMDAutoCalc"

                'check for the multiple projection condition
                CheckMultipleProjections(sender)
                'initialize auto flag according to the control state
                ClassProjection.StraightAutoFlag = CShort(IIf(chkMDAutoCalc2.Checked = True, 1, 0))

                'refresh the object
                sender.refresh()

                'create current projection according 
                CreateXProjections(2, False, -1000, 0, 0, 0, 0, 0, False, True)
                'case for alignment projection
            Case "chkTVDAutoCalc"

                'check for the multiple projection condition
                CheckMultipleProjections(sender)

                'initialize auto flag according to the control state
                ClassProjection.TVDAutoFlag = CShort(IIf(chkTVDAutoCalc2.Checked = True, 1, 0))


                'refresh the object
                sender.refresh()

                'create current projection according 
                CreateXProjections(3, False, -1000, 0, 0, 0, 0, 0, False, True)

                'case for Quija projection
            Case "chkQuijaAutoCalc"

                'check for the multiple projection condition
                CheckMultipleProjections(sender)


                'initialize auto flag according to the control state
                ClassProjection.QuijaAutoFlag = CShort(IIf(chkQuijaAutoCalc2.Checked = True, 1, 0))


                'refresh the object
                sender.refresh()

                'create current projection according 
                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
                'case for the Slant projection
            Case "chkSlantAutoCalc"

                ' Always true inside this case, so the multiple-projection check always runs for
                ' slant.
                If sender.tag.ToString = "chkSlantAutoCalc" Then
                    'check for the multiple projection condition
                    CheckMultipleProjections(sender)
                End If

                ' Does nothing while blnResetingControl is set.
                Call ProcessSlantProjection(sender)

            'case for holding on turn  
            Case "chkHoldIncOnTurn"

                'check for the slant control state
                If radSlantDLS2.Checked AndAlso Not chkHoldIncOnturn2.Checked Then Exit Sub
                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                'set the slant controls
                Call ProcessSlantProjection(sender)

                'case for radio button selection
            Case "radSlantDLS", "radShorter"

                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                'set the slant controls
                Call ProcessSlantProjection(sender)

            'case for aligned option selection
            Case "chkAlignedAutoCalc"
                'check for multiple projection
                CheckMultipleProjections(sender)

                'create the condition if target 1 exist
                If ClassProjection.Target_1 <> -1 Then

                    'set the auto calc flag according to the control
                    ClassProjection.AlignAutoFlag = CShort(IIf(chkAlignedAutoCalc2.Checked = True, 1, 0))

                    'refresh the sender object
                    sender.refresh()

                    'create the current aligned projection
                    CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                    'create the condition if target 1 does not exist
                Else
                    'initialize the aligned projection auto calculation option according to the condition
                    chkAlignedAutoCalc2.Checked = False
                    'set the current control field state to unchecked state according to the condition
                    ClassProjection.AlignAutoFlag = 0
                End If

                'case for same DLS for the align to target condition
            Case "chkAlignSameDLS"

                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                'set the same DLS flag
                ClassProjection.AlignSameDLS = IIf(chkAlignSameDLS.Checked = True, 1, 0)

                'refresh the object
                sender.refresh()
                'create the current aligned projection
                CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)

            'case for aligned to target option selection
            Case "chkAlignTarget"

                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                'call the function for the align to target
                Call ProcessChkAlignToTarget2(sender)
                'create the current aligned projection
                CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                'case for aligned to next target extension
            Case "chkAlignExtensionNextTarget"

                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                'align to target extension flag
                ClassProjection.AlignExtensionNextTargetFlag = CShort(IIf(chkAlignExtensionNextTarget2.Checked, 1, 0))
                'refresh the object property
                sender.refresh()

                'check for the align extension flag and targets
                If ClassProjection.AlignExtensionNextTargetFlag = 1 AndAlso ClassProjection.Target_1 <> -1 _
                    AndAlso ClassProjection.Target_2 <> -1 Then


                    'intialize the variable with the applicable values
                    Dim Distance2Tar As Double = 0
                    'intialize the value of two targets in Distance2tar map
                    With ClassProjection
                        Distance2Tar = Math.Sqrt((CDbl(Math.Abs(CDbl(.Tar1NS) - CDbl(.Tar2NS))) ^ 2) + (CDbl(Math.Abs(CDbl(.Tar1EW) - CDbl(.Tar2EW))) ^ 2) + (CDbl(Math.Abs(CDbl(.Tar1TVD) - CDbl(.Tar2TVD))) ^ 2))
                    End With

                    'intialize the value of extension after distance from Distance2tar static map
                    tbtAlignExtensionAfter2.Text = CStr(Format(Distance2Tar, "0.00"))
                    'intialize target extension value
                    ClassProjection.AlignExtensionAfter = Distance2Tar

                End If
                'create current align projections
                CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                'case for BOT control selection
            Case "chkBOTAutoCalc"

                'check for the multiple projection condition
                CheckMultipleProjections(sender)
                'set the auto calculation flag according to the selected condition
                ClassProjection.BOTAutoFlag = CShort(IIf(chkBOTAutoCalc2.Checked = True, 1, 0))
                'refersh the current sender object
                sender.refresh()
                'set the latest bot data to 0
                If ClassProjection.BOTAutoFlag = 0 Then latest_BOT_SSES = 0
                'create the current BOT projection
                CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
                'set the activation for the BOT and SSES query
                ActivateBOT_SSES()
            'case for checking the BOT to waypoint option selection
            Case "chkBOTToWayPoint"

                'set the BOT show visisible property
                If Not chkBOTToWayPoint2.Checked Then
                    ' With waypoint mode off, the SSES projection is shown only when SSES curves
                    ' exist. With it on, the SSES projection is always hidden.
                    ShowSSESProj(HaveSSESCurves)
                Else
                    ShowSSESProj(False)
                End If
                'set the popup
                ShowPopup(BOTPROJECTIONGROUP, BOTPROJECTIONGROUP)
                'set the BOT to way point flag according to the control state
                ClassProjection.BOTToWayPoint = CShort(IIf(chkBOTToWayPoint2.Checked = True, 1, 0))
                'refresh the current sender object
                sender.refresh()
                'create the current BOT projection
                CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
                'set the activation fot the current BOT and SSES point selection
                ActivateBOT_SSES()

            'case for the Extend min control
            Case "chkBOTExtendMin"

                'set the flag to the extend BOT projection
                ClassProjection.BOTExtensionFlag = 0
                'refresh the current sender object
                sender.refresh()

            'case for the TL control selection

            Case "chkTLAutoCalc"
                'check for the multiple projection condition
                CheckMultipleProjections(sender)
                'set the TL flag according to the control state
                ClassProjection.TLAutoFlag = CShort(IIf(chkTLAutoCalc.Checked = True, 1, 0))
                'set the parent variable for the targets
                TLParent = -1

                'index of the last survey of the work curve
                Dim LastIndex As Integer = CurXSurveys(indexWorkCurve).XSurvey.Count - 1
                ' The TL case differs from the others, which pass -1000 as the third argument.
                ' Here the last survey of the work curve is the explicit start point, passed as
                ' MD, Inc, Azm, TVD, NS, EW in that order.
                Dim StartProjCalc As Date
                Dim varMD, varInc, varAzm, varNS, varEW, varTVD As Double

                'take the values of the last survey
                With CurXSurveys(indexWorkCurve)
                    ' The work curve must hold at least one survey, or LastIndex is -1.
                    varMD = .XSurvey(LastIndex).MD
                    varInc = .XSurvey(LastIndex).Inc
                    varAzm = .XSurvey(LastIndex).Azm
                    varNS = .XSurvey(LastIndex).NS
                    varEW = .XSurvey(LastIndex).EW
                    varTVD = .XSurvey(LastIndex).TVD
                    'end with
                End With

                'refresh the current sender object
                sender.refresh()
                'get the current time
                StartProjCalc = Now
                'create the current TL projection
                CreateXProjections(14, False, CDbl(varMD), CDbl(varInc),
                                   CDbl(varAzm), CDbl(varTVD), CDbl(varNS), CDbl(varEW), False, True)

                'create the condition if TL flag exist
                If ClassProjection.TLAutoFlag = 1 Then
                    'create the target points for the case of target curve
                    CreateTargetPointsFromTargetCurve(1, 12.0, 12.0, True, False)
                End If
            'case for the TL to waypoint condition
            Case "chkTLToWayPoint"

                'set the popup
                ShowPopup(TLGroup, TLGroup)
                'set the TL to waypoint flag according to the control state
                ClassProjection.TLToWayPoint = CShort(IIf(chkTLToWayPoint.Checked = True, 1, 0))
                'set the parent variable to 0
                TLParent = 0
                'refresh the current sender object
                sender.refresh()
                'create the current TL projection
                CreateXProjections(14, False, -1000, 0, 0, 0, 0, 0, False, True)


                'case for the look to control
            Case "chkHorizontalAutoCalc"

                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                'if auto calc checkbox clicked
                CheckMultipleProjections(sender)
                'set the look to auto calculation flag according to the control
                ClassProjection.HorzAutoFlag = CShort(IIf(chkHorizontalAutoCalc2.Checked = True, 1, 0))

                'refresh the current sender object
                sender.refresh()
                'create the current look to projection
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
                'case for the check for the strike direction
            Case "radHorStrikeInc"

                'check for the plan change
                If ProcessPlanCurveChanged(sender) Then Exit Sub
                ' Exactly one of HorStrikeIncFlag and HorStrikeAzmFlag is 1. The matching textbox
                ' becomes editable and white, and the other becomes read-only and shaded.
                If radHorStrikeInc2.Checked Then
                    'if the incliation radiobutton is checked
                    'ntilize the value of the horzincflag in the subroutine into a table
                    ClassProjection.HorStrikeIncFlag = 1
                    'intilize the value of the horzazmflag in the subroutine into a table
                    ClassProjection.HorStrikeAzmFlag = 0
                    'mark the direction textbox as readonly
                    tbtHorStrikeDir2.ReadOnly = True
                    ' Col is LightSteelBlue and marks a read-only input.
                    tbtHorStrikeDir2.BackColor = Col
                    'mark the increment textbox as write
                    tbtHorStrikeInc2.ReadOnly = False
                    ' White marks the editable input.
                    tbtHorStrikeInc2.BackColor = Color.White
                Else
                    'otherwise if the direction radiobutton is checked
                    'initilize the value of the horzazmflag in the subroutine into a table
                    ClassProjection.HorStrikeAzmFlag = 1
                    'initilize the value of the horzincflag in the subroutine into a table
                    ClassProjection.HorStrikeIncFlag = 0
                    'mark the increment textbox as readonly
                    tbtHorStrikeInc2.ReadOnly = True
                    ' Same shading rule as the inclination branch, with the two boxes swapped.
                    tbtHorStrikeInc2.BackColor = Col
                    'mark the direction textbox as write capable
                    tbtHorStrikeDir2.ReadOnly = False
                    ' The direction box becomes the editable input.
                    tbtHorStrikeDir2.BackColor = Color.White
                End If

                'refresh the current sender object

                sender.refresh()
                'create the current look to projection if autocalc flag is checked
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
        End Select

    End Sub


    ''' <summary>
    ''' Calculate the Slant trajectory
    '''     This function calculate based on the properties and settings defined in the slant projection box.
    ''' </summary>
    ''' <param name="sender">The object sent here to execute the method</param>
    Private Sub CalculateSlant(ByRef sender As Object)

        ' Taken from the checkbox on every call, so the auto flag always matches the control
        ' before the projection is rebuilt.
        ClassProjection.SlantAutoFlag = CShort(IIf(chkSlantAutoCalc2.Checked = True, 1, 0)) 'Auto mode

        If radSlantDLS2.Checked = True Then                                                     'Mode 2 - DLS
            chkHoldIncOnturn2.Checked = False
            tbtSlantDLS2.BackColor = Color.White
            tbtSlantDLS2.ForeColor = Color.Black
        End If

        ' Read after DLS mode may have cleared the checkbox above, so the stored value reflects
        ' that change.
        ClassProjection.SlantChkHoldInc = CBool(chkHoldIncOnturn2.Checked)                       'Status of the chek

        ' Hold Inc cannot be edited in DLS mode. Shorter and Longer can be chosen only while Hold
        ' Inc is checked.
        chkHoldIncOnturn2.Enabled = CBool(Not radSlantDLS2.Checked)                             'Mode 2 should unable the HOLD INC section
        ' Shorter and Longer only matter when holding inclination on the turn.
        radShorter2.Enabled = CBool(chkHoldIncOnturn2.Checked)
        radLonger2.Enabled = CBool(chkHoldIncOnturn2.Checked)
        ' Read even when the radio buttons are disabled, so the last choice carries over.
        ClassProjection.SlantShorterPath = CBool(radShorter2.Checked)                           'Get the shorter path for going to the target

        ' 1 means hold-angle mode and 0 means any other mode. The two lines below depend on this
        ' value.
        ClassProjection.SlantSolveMode = CShort(IIf(radSlantHoldAngle2.Checked = True, 1, 0))   'The mode that SLant going to calculate the trajectory

        ' In hold-angle mode the angle box is read-only and the DLS box is editable; in the other
        ' mode it is the reverse.
        tbtSlantAngle2.ReadOnly = CBool(IIf(ClassProjection.SlantSolveMode = 1, True, False)) 'Form Resource goes ReadOnly Depend on the mode
        tbtSlantDLS2.ReadOnly = CBool(IIf(ClassProjection.SlantSolveMode = 1, False, True))

        ' The control is refreshed first so the projection is built after the new state is shown.
        sender.refresh()            'refres the control
        'create x projections (5 means slant)
        CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)

    End Sub

    'Utility function used to process change on slant protection
    Private Sub ProcessSlantProjection(sender As Object)

        'Exit Sub if we are resetting chkSlantAutoCalc2
        If blnResetingControl Then Exit Sub

        ' A Target_1 of -1 means no first target is set, and the slant cannot be solved without
        ' one.
        If ClassProjection.Target_1 <> -1 Then              'Will calculate the trajectory only when the first target has been selected

            CalculateSlant(sender)                          'Start Calculation of the Slant

        Else

            If chkSlantAutoCalc2.Checked Then               'No assigned target yet

                ' Only in interactive mode, with no planning-grid row selected, is the user asked
                ' to pick a target. Otherwise the best existing target is chosen automatically, or
                ' a new one is created.
                If Not blnFieldMode AndAlso IndRowInGridPlanning = -1 Then          'Not field mode
                    MessageBox.Show("Please select the first target.", "Select the first target", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Applying changes while the resetting flag is set.
                    blnResetingControl = True
                    ' The checkbox and the auto flag stay on, but no slant is calculated until a
                    ' first target is set.
                    chkSlantAutoCalc2.Checked = True
                    ClassProjection.SlantAutoFlag = 1
                    blnResetingControl = False
                Else

                    ' Search better first target. The closet and below the last survey.

                    ProcessUnassignedFirstTarget()                                 'Calculate the best target based on empty current value

                    ' Runs again now that ProcessUnassignedFirstTarget may have set Target1.
                    CalculateSlant(sender)                          'Calculate the Slant pojection. Running a second time because
                    '    at first time, no target was assigned.
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Search better first target. The closet and below the last survey.
    ''' </summary>
    ''' <remarks></remarks>
    Sub ProcessUnassignedFirstTarget()
        'characters for the best target used
        Dim BestTarget As Integer = 0
        ' Upper bound on a target TVD for the first search, lowered each time a shallower
        ' candidate is found.
        Dim BestDiffTVD As Double = 1000000
        ' Reference depth for the search. The current curve must hold at least one survey.
        Dim LastTVD As Double = CurXSurveys(indexCurrentCurve).XSurvey(CurXSurveys(indexCurrentCurve).XSurvey.Count - 1).TVD

        'declare the characters for target shape and general target
        Dim TargetShape As String           'character to store the corrent target shape
        ' Counts only targets that are not deleted and are not hard lines or lease lines. When the
        ' count is zero, a default cylinder target is created further down.
        Dim CountGeneralTargets As Integer = 0      'chacter to count total general targets

        'search through the targets
        For i As Integer = 1 To XTARGETS.Count
            'set the value of  original target shapes
            TargetShape = XTARGETS.Item(CInt(i)).TargetInfo.SHAPE.ToString.ToUpper

            'check for the applicable condition to intialize the target
            If XTARGETS.Item(CInt(i)).IsDeleted = False Then
                'skip the hard lines and lease lines
                If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then Continue For

                CountGeneralTargets = CountGeneralTargets + 1   'increment the target count

                ' Keeps the shallowest target whose TVD is at or below the last survey's TVD;
                ' BestDiffTVD holds that target's TVD, not a difference. Because of <=, a later
                ' target with the same TVD replaces an earlier one. Targets deeper than 1000000
                ' are never picked.
                If XTARGETS.Item(CInt(i)).TargetInfo.TVD >= LastTVD AndAlso XTARGETS.Item(CInt(i)).TargetInfo.TVD <= BestDiffTVD Then
                    BestDiffTVD = XTARGETS.Item(CInt(i)).TargetInfo.TVD
                    ' The target ID is stored rather than the loop index; it is used later as a
                    ' string key and as FirstIndex.
                    BestTarget = XTARGETS.Item(CInt(i)).TargetInfo.TARG_ID
                End If
            End If
        Next i

        ' If there are general targets but none passes either search, BestTarget stays 0 and no
        ' target is created.
        If CountGeneralTargets > 0 Then
            If BestTarget = 0 Then
                ' search for the closet target above the last survey
                For i As Integer = 1 To XTARGETS.Count
                    'set the value of  original target shapes
                    TargetShape = XTARGETS.Item(CInt(i)).TargetInfo.SHAPE.ToString.ToUpper

                    'check for the applicable condition to intialize the target
                    If XTARGETS.Item(CInt(i)).IsDeleted = False Then
                        'skip the hard lines and lease lines
                        If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then Continue For

                        ' Fallback when no target lies at or below the last survey: takes the
                        ' first target in collection order whose TVD is more than 2000 above
                        ' LastTVD, not necessarily the nearest. With LastTVD 8500, a target at
                        ' 6600 qualifies and one at 6400 does not.
                        If XTARGETS.Item(CInt(i)).TargetInfo.TVD > LastTVD - 2000 Then
                            BestTarget = XTARGETS.Item(CInt(i)).TargetInfo.TARG_ID
                            Exit For
                        End If
                    End If

                Next i
            End If
        End If

        'initialize the process
        If CountGeneralTargets = 0 Then

            ' save newly created target
            Dim Shap As String = "DEFAULT|" & CStr(CurProject.LastStructure) & "|" & CStr(CurProject.LastDrillingSite) & "|" & CurProject.Project_ID & "|" & "QuickTarget"
            'create the target for the case of new one
            Call CreateNewTargetForProposal("Target 1", "CYLINDER",
                       Shap, -1, -1, -1, -1, -1, 0, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp",
                       0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
            'the newly created target is the last one
            IndTarget = XTARGETS.Count
            GetCenterSpace(Floorscale)

            ' set as Target1 newly created
            XTARGETS(IndTarget).SetAsTarget1(True)
            ' FirstIndex stores the target ID, matching the branch below that stores BestTarget.
            XTARGETS.FirstIndex = XTARGETS.Item(IndTarget).TargetInfo.TARG_ID

            'first load all targets in the list box
            Call ShowTargetsList(CurProject.CurSlotReference, "", 0, False)

        Else
            ' A BestTarget of 0 means no candidate was found, so Target1 is left unassigned. The
            ' lookup here uses the target ID as a string key, not a position in the collection.
            If indexCurrentCurve <> -1 AndAlso BestTarget > 0 Then

                ' set as Target1
                XTARGETS.Item(CStr(BestTarget)).SetAsTarget1(True)
                'set as the First index for the query
                XTARGETS.FirstIndex = CInt(BestTarget)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Toggle the visibility of the projection visibitity
    ''' </summary>
    ''' <param name="OnorOFF">determine the condition for the target visibility</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub ToggleProjCloseButtons(OnorOFF As Boolean)
        '<<< Toggle the visibility of the projection visibitity.
        'initialize the list of the control groups
        Dim Target() As PictureBox = {picBit, picMD, picTVD, picHor, picQuija,
                                  picAligned, picSlant, picBOT, PictureBox10, PictureBox11}

        'loop through the list indices
        For j As Integer = 0 To Target.GetUpperBound(0)
            'set the visibility of the each control groups
            Target(j).Visible = OnorOFF
        Next j
    End Sub

End Class
