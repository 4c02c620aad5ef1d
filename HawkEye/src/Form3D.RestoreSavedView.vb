' Restores a saved 3D view from the first row of the WinSURV3DSettings table. It chooses a work
' (SURVEY) curve and a plan (PROPOSAL) curve, rebuilds the lists of opened structures, slots and
' curves, expands the matching tree nodes, and then sets up the projection, camera, sight planes
' and toolbar images. Saved curve ids are kept only if they still exist in CurXSurveys and lie on
' CurProject.LastDrillingSite. Otherwise curves are searched on that site first, then across the
' whole collection, and a default camera string is written for each curve found. Comma-separated
' id lists are merged by wrapping them in commas, so an id is added only once, and ResetTarget1
' runs last unless an early Exit Sub or an exception stops the restore; System.Math supplies Abs
' for the angle range check.
Imports System.Math
Imports Surveys
Imports Xceed.SmartUI.Controls.TreeView

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Declaration section"
#Region "SEARCH METHOD NEW"
    ''' <summary>
    ''' nodeToFill must already hold the structure nodes as its Items. Each node's Tag is split on
    ''' backticks, and its second field is the id compared with the opened-structure and opened-slot
    ''' lists. The method reads and writes many form fields (curve indices, the Open arrays, the
    ''' camera values), so callers see those fields changed after it returns.
    ''' </summary>
    Public Sub SearchProjectRecord(ByVal nodeToFill As Node)
        Dim _datetimeStartGetIndex As Date = Now
        Try
            ' This one-element "~" array is the marker for "nothing saved". Code further down
            ' checks element 0 of each Open array against "~".
            Dim strEmpty() As String = {"~"}
            With DataSet_Target.WinSURV3DSettings
                ' Only row 0 is used, so the table needs at least one row. An empty table throws
                ' here, and the Catch below reports the exception.
                Dim rowSettings As DataRow = .Rows(0)
                ' The gate reads CurProject.OpenedStructures, but the lists below are read from
                ' the settings row's own columns. Those two values can differ, and the row's value
                ' decides what happens in step 2.
                If Not CurProject.OpenedStructures = "~" Then
                    'Has target Structure
                    Dim nodeStructure As Node
                    With rowSettings
                        blnNoPreviousRecord = False
                        ' Both indices are reset first, so a value left over from an earlier call
                        ' cannot survive if a read below fails.
                        indexWorkCurve = -1 : indexProposalCurve = -1
                        indexWorkCurve = .Item("IndexWorkCurve")
                        indexProposalCurve = .Item("IndexProposalCurve")
                        ' Curve ids are looked up as string keys. A saved id whose curve no longer
                        ' exists in the collection is turned back into -1.
                        If Not indexWorkCurve = -1 AndAlso Not CurXSurveys.IsContain(CStr(indexWorkCurve)) Then indexWorkCurve = -1
                        If Not indexProposalCurve = -1 AndAlso Not CurXSurveys.IsContain(CStr(indexProposalCurve)) Then indexProposalCurve = -1
                        ' If either saved curve lies on a slot other than the last drilling site,
                        ' both curves are dropped. Work and plan therefore always come from the
                        ' same site, or they are searched again below.
                        If (Not indexWorkCurve = -1 AndAlso Not CurXSurveys.Item(CStr(indexWorkCurve)).SlotID = CurProject.LastDrillingSite) Or _
                            (Not indexProposalCurve = -1 AndAlso Not CurXSurveys.Item(CStr(indexProposalCurve)).SlotID = CurProject.LastDrillingSite) Then
                            indexWorkCurve = -1 : indexProposalCurve = -1
                        End If

                        '1. FIND THE CURVE
                        If Not .Item("OpenedStructures") = "~" Then
                            Dim strTemp As String = .Item("OpenedStructures")
                            ' Each saved list is split on commas, so "3,5" gives {"3","5"}. A "~"
                            ' column gets the shared marker array instead.
                            StructureOpenArray = .Item("OpenedStructures").Split(",")
                        Else
                            StructureOpenArray = strEmpty
                        End If

                        If Not (.Item("OpenedSlots") = "~") Then
                            SlotOpenArray = .Item("OpenedSlots").Split(",")
                        Else
                            SlotOpenArray = strEmpty
                        End If

                        If Not (.Item("OpenedCurves") = "~") Then
                            CurveOpenArray = .Item("OpenedCurves").Split(",")
                        Else
                            CurveOpenArray = strEmpty
                        End If

                        'Save to new array for default camera
                        strCameraLookat = .Item("CameraSetup").split("|")

                        ' This fallback runs only when neither saved curve survived the checks. It
                        ' first searches the last drilling site, then the whole collection.
                        If indexWorkCurve = -1 And indexProposalCurve = -1 Then
                            'If program not finds work or proposal in opened Curves then find any SURVEY  & PROPOSAL CURVE
                            Dim blnCountWork As Boolean, blnCountProposal As Boolean, i As Integer
                            Dim intCurrSlot As Integer, j As Integer
                            ' Because both indices are -1 on this path, both flags always start
                            ' False here.
                            blnCountWork = IIf(indexWorkCurve = -1, False, True)
                            blnCountProposal = IIf(indexProposalCurve = -1, False, True)

                            ' This loop reads the collection by position, from 1 to Count.
                            ' Elsewhere the collection is read by curve id as a string key.
                            For i = 1 To CurXSurveys.Count
                                With CurXSurveys.Item(i)
                                    If .SlotID = CurProject.LastDrillingSite Then
                                        If .SurveyType = "SURVEY" AndAlso blnCountWork = False Then
                                            indexWorkCurve = .SurveyID
                                            ' The id chosen is also stored back into CurProject,
                                            ' so later saves record it.
                                            CurProject.LastWorkCurve = indexWorkCurve
                                            blnCountWork = True
                                        End If
                                        If .SurveyType = "PROPOSAL" AndAlso blnCountProposal = False Then
                                            indexProposalCurve = .SurveyID
                                            CurProject.LastPropCurve = indexProposalCurve
                                            ' The camera string has 12 "|" fields. Fields 6 to 11
                                            ' are read back below as horizontal angle, vertical
                                            ' angle, radius, MD, station index and curve id. This
                                            ' sets angles 0.85 and -1.32, radius 200, and follows
                                            ' the work curve found before it, else the plan curve.
                                            Dim strSetup As String = 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0.85 & "|" & -1.32 & "|" & 200 & "|" & 0 & "|" & 0 & "|" & If(blnCountWork, indexWorkCurve, indexProposalCurve)
                                            CurProject.CameraSetup = strSetup
                                            strCameraLookat = strSetup.Split("|")
                                            blnCountProposal = True
                                        End If
                                        ' The first pass stops only once both a SURVEY and a
                                        ' PROPOSAL have been found on the site. For example, if
                                        ' the site holds only a plan curve, the loop runs to the
                                        ' end with the work index still -1.
                                        If blnCountWork And blnCountProposal Then Exit For
                                    End If
                                End With
                            Next
                            intCurrSlot = 0
                            ' The second pass runs only if the site had no curves at all. It takes
                            ' the first curve of either type anywhere and remembers that curve's
                            ' slot in intCurrSlot.
                            If blnCountWork = False AndAlso blnCountProposal = False Then
                                For j = 1 To CurXSurveys.Count
                                    With CurXSurveys.Item(j)
                                        If .SurveyType = "SURVEY" AndAlso blnCountWork = False Then
                                            indexWorkCurve = .SurveyID
                                            CurProject.LastWorkCurve = indexWorkCurve
                                            intCurrSlot = .SlotID
                                            ' This default string has the same layout as the one
                                            ' above, but it follows the work curve just found.
                                            Dim strSetup As String = 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0.85 & "|" & -1.32 & "|" & 200 & "|" & 0 & "|" & 0 & "|" & indexWorkCurve
                                            CurProject.CameraSetup = strSetup
                                            strCameraLookat = strSetup.Split("|")
                                            blnCountWork = True
                                        End If
                                        If .SurveyType = "PROPOSAL" AndAlso blnCountProposal = False Then
                                            indexProposalCurve = .SurveyID
                                            CurProject.LastPropCurve = indexProposalCurve
                                            intCurrSlot = .SlotID
                                            Dim strSetup As String = 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0 & "|" & 0.85 & "|" & -1.32 & "|" & 200 & "|" & 0 & "|" & 0 & "|" & indexProposalCurve
                                            CurProject.CameraSetup = strSetup
                                            strCameraLookat = strSetup.Split("|")
                                            blnCountProposal = True
                                        End If
                                        ' OrElse ends the second pass at the first match, so only
                                        ' one curve is chosen here. If the first match is a
                                        ' PROPOSAL, the work index stays -1.
                                        If blnCountWork OrElse blnCountProposal Then Exit For
                                    End With
                                Next
                                If intCurrSlot > 0 Then SlotOpenArray = {intCurrSlot}
                            End If
                            ' A curve that was not found keeps -1 in this list. For example, a
                            ' work curve 12 with no plan curve gives "12,-1".
                            CurProject.OpenedCurves = indexWorkCurve & "," & _
                             indexProposalCurve
                            ' CurveOpenArray is split from the new OpenedCurves, so the saved
                            ' OpenedCurves column is not used on this path.
                            CurveOpenArray = CurProject.OpenedCurves.Split(",")
                            Dim tmpSlot As String = ""
                            If Not (.Item("OpenedSlots") = "~") Then
                                tmpSlot = .Item("OpenedSlots")
                                tmpSlot = tmpSlot.TrimEnd(",")
                                tmpSlot = tmpSlot.TrimStart(",")

                                ' Wrapping the list in commas makes the Contains test match whole
                                ' ids only. With ",15," a search for ",5," fails, so 5 is still
                                ' appended. Worked case: saved ",3,5," with site 7 trims to "3,5",
                                ' wraps to ",3,5,", gains "7," and splits to {"3","5","7"}.
                                tmpSlot = "," & tmpSlot & ","
                                If Not tmpSlot.Contains("," & CurProject.LastDrillingSite & ",") Then
                                    tmpSlot = tmpSlot & CurProject.LastDrillingSite & ","
                                End If
                                ' The slot of a curve found by the second pass is also opened, so
                                ' its tree node gets expanded in step 3.
                                If intCurrSlot > 0 AndAlso Not tmpSlot.Contains("," & intCurrSlot & ",") Then
                                    tmpSlot = tmpSlot & intCurrSlot & ","
                                End If
                                tmpSlot = tmpSlot.TrimEnd(",")
                                tmpSlot = tmpSlot.TrimStart(",")
                                SlotOpenArray = tmpSlot.Split(",")
                            Else
                                ' The trailing comma leaves an empty last element. For example,
                                ' "7," splits to {"7",""}.
                                tmpSlot = CurProject.LastDrillingSite & ","
                                If intCurrSlot > 0 AndAlso Not intCurrSlot = CurProject.LastDrillingSite Then tmpSlot = tmpSlot & intCurrSlot & ","
                                SlotOpenArray = tmpSlot.Split(",")
                            End If
                        Else
                            ' This branch runs when at least one saved curve is still valid.
                            Dim tmp_WorkCurveID As Integer = -1

                            ' When no curve list was saved, the list is built from the valid
                            ' indices alone. tmp_WorkCurveID ends as the plan curve's STRUCTID if
                            ' a plan curve exists, otherwise as the work curve's STRUCTID.
                            If CurProject.OpenedCurves = "~" Then
                                Dim tmpCurve1 As String = ""
                                If Not indexWorkCurve = -1 Then
                                    tmpCurve1 = indexWorkCurve & ","
                                    tmp_WorkCurveID = CurXSurveys.Item(CStr(indexWorkCurve)).STRUCTID
                                End If

                                If Not indexProposalCurve = -1 Then
                                    tmpCurve1 = tmpCurve1 & indexProposalCurve & ","
                                    tmp_WorkCurveID = CurXSurveys.Item(CStr(indexProposalCurve)).STRUCTID
                                End If
                                tmpCurve1 = tmpCurve1.TrimEnd(",")
                                tmpCurve1 = tmpCurve1.TrimStart(",")

                                CurProject.OpenedCurves = tmpCurve1

                                If Not tmp_WorkCurveID = -1 Then
                                    ' The structure id is stored comma-wrapped, as ",id,", in
                                    ' CurProject. It is also written into the settings row's
                                    ' OpenTargets column.
                                    CurProject.TurnOnStructures = "," & tmp_WorkCurveID & ","
                                    .Item("OpenTargets") = CurProject.TurnOnStructures
                                End If

                            Else

                                Dim tmpCurve As String = CurProject.OpenedCurves
                                tmpCurve = tmpCurve.TrimEnd(",")
                                tmpCurve = tmpCurve.TrimStart(",")

                                ' This is the same comma-wrapping merge used for slots. The work
                                ' and plan ids are appended to the saved curve list only if they
                                ' are missing, and the outer commas are trimmed off again.
                                tmpCurve = "," & tmpCurve & ","
                                If Not (indexWorkCurve = -1) Then
                                    If Not tmpCurve.Contains("," & indexWorkCurve & ",") Then tmpCurve = tmpCurve & indexWorkCurve & ","
                                End If
                                If Not (indexProposalCurve = -1) Then
                                    If Not tmpCurve.Contains("," & indexProposalCurve & ",") Then tmpCurve = tmpCurve & indexProposalCurve & ","
                                End If

                                tmpCurve = tmpCurve.TrimEnd(",")
                                tmpCurve = tmpCurve.TrimStart(",")

                                CurProject.OpenedCurves = tmpCurve

                            End If

                            CurveOpenArray = CurProject.OpenedCurves.Split(",")

                            '-------------------------------
                            Dim tmpSlot As String = ""
                            ' The saved slots get the last drilling site added once. With no saved
                            ' slots, the site alone is used.
                            If Not (.Item("OpenedSlots") = "~") Then
                                tmpSlot = .Item("OpenedSlots")
                                tmpSlot = tmpSlot.TrimEnd(",")
                                tmpSlot = tmpSlot.TrimStart(",")

                                tmpSlot = "," & tmpSlot & ","
                                If Not tmpSlot.Contains("," & CurProject.LastDrillingSite & ",") Then
                                    tmpSlot = tmpSlot & CurProject.LastDrillingSite & ","
                                End If
                                tmpSlot = tmpSlot.TrimEnd(",")
                                tmpSlot = tmpSlot.TrimStart(",")

                                SlotOpenArray = tmpSlot.Split(",")
                            Else
                                tmpSlot = CurProject.LastDrillingSite & ","
                                SlotOpenArray = tmpSlot.Split(",")
                            End If

                            Dim tmpStructure = ""
                            ' The saved structures get CurProject.LastStructure added once, so
                            ' that structure's node is expanded in step 2.
                            If Not (.Item("OpenedStructures") = "~") Then
                                tmpStructure = .Item("OpenedStructures")
                                tmpStructure = tmpStructure.TrimEnd(",")
                                tmpStructure = tmpStructure.TrimStart(",")

                                tmpStructure = "," & tmpStructure & ","
                                If Not tmpStructure.Contains("," & CurProject.LastStructure & ",") Then
                                    tmpStructure = tmpStructure & CurProject.LastStructure & ","
                                End If
                                tmpStructure = tmpStructure.TrimEnd(",")
                                tmpStructure = tmpStructure.TrimStart(",")
                                StructureOpenArray = tmpStructure.Split(",")
                            Else
                                tmpStructure = CurProject.LastStructure & ","
                                StructureOpenArray = tmpStructure.Split(",")
                            End If

                        End If
                    End With

                    '2. FIND THE STRUCTURE 
                    For Each nodeStructure In nodeToFill.Items
                        ' A "~" list sends control to CreateDefaultXSurveys, and Exit Sub returns
                        ' at once. That skips everything below, including ResetTarget1 and the
                        ' later camera and projection setup.
                        If Not (StructureOpenArray(0) = "~") Then
                            For j = 0 To StructureOpenArray.Length - 1
                                ' The Tag must have at least two backtick fields;
                                ' structureTagFields(1) is the id compared with each entry of the
                                ' list.
                                Dim structureTagFields() As String = (nodeStructure.Tag.ToString.Split("`"c))
                                If (structureTagFields(1) = StructureOpenArray(j)) Then
                                    'find
                                    FillNode_WinSURV3D(nodeStructure, "")
                                    nodeStructure.Expanded = True

                                    '3. FIND THE SLOT
                                    Dim nodeSlot As Node
                                    For k = 0 To nodeStructure.Items.Count - 1
                                        ' Only children whose Tag starts with "SLO" count as slot
                                        ' nodes. Substring(0, 3) needs a Tag of at least three
                                        ' characters.
                                        If nodeStructure.Items(k).Tag.ToString.Substring(0, 3) = "SLO" Then
                                            nodeSlot = nodeStructure.Items(k)
                                            If Not (SlotOpenArray(0) = "~") Then
                                                For kk = 0 To SlotOpenArray.Length - 1
                                                    Dim slotTagFields() As String = (nodeSlot.Tag.ToString.Split("`"c))
                                                    If (slotTagFields(1) = SlotOpenArray(kk)) Then
                                                        'find
                                                        FillNode_WinSURV3D(nodeSlot, "")
                                                        nodeSlot.Expanded = True
                                                        ' This leaves the slot-id loop after the first
                                                        ' match. The k loop goes on to test the next child
                                                        ' node.
                                                        Exit For
                                                    End If
                                                Next
                                            Else
                                                If nodeStructure.Items.Count > 0 Then
                                                    nodeSlot = nodeStructure.Items(0)
                                                    FillNode_WinSURV3D(nodeSlot, "")
                                                    nodeSlot.Expanded = True
                                                Else
                                                    CreateDefaultXSurveys()
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Once a structure has matched and been expanded, the
                                    ' remaining ids are skipped. The For Each then moves on to the
                                    ' next structure node, so several structures can end up
                                    ' expanded.
                                    Exit For
                                End If
                            Next
                        ElseIf StructureOpenArray(0) = "~" Then
                            CreateDefaultXSurveys()
                            Exit Sub
                        End If
                    Next

                    _datetimeStartGetIndex = Now

                    'Find SURVEY and PROPOSAL curve
                    '1. WORK  CURVE
                    Dim blnHasWorkCurve As Boolean
                    blnHasWorkCurve = False

                    Dim cntCore As Double
                    cntCore = CurProject.RefTVDToMSL

                    If Not indexWorkCurve = -1 AndAlso CurXSurveys.IsContain(CStr(indexWorkCurve)) Then
                        blnHasWorkCurve = True
                        ' PlaneEnable(0) holds the work curve's sight-plane state, true when
                        ' ShowSight is 1. It is copied to rbWorkSight further down.
                        PlaneEnable(0) = IIf(CurXSurveys.Item(CStr(indexWorkCurve)).ShowSight = 1, True, False)
                        ' The projection is built from the work curve's projection string.
                        InitializeClsProjection(CurXSurveys.Item(CStr(indexWorkCurve)).ProjectionString)
                        Call ResetProjectionInputControls(-999.9999999, -999.9999999)
                    Else
                        indexWorkCurve = -1
                    End If

                    _datetimeStartGetIndex = Now
                    '2. PROPOSAL CURVE

                    If Not indexProposalCurve = -1 AndAlso CurXSurveys.IsContain(CStr(indexProposalCurve)) Then
                        If Not blnHasWorkCurve = True Then blnHasWorkCurve = True
                        PlaneEnable(1) = IIf(CurXSurveys.Item(CStr(indexProposalCurve)).ShowSight = 1, True, False)
                        ' A plan curve builds the projection only if no work curve already did, so
                        ' the work curve's projection wins when both exist.
                        If ClassProjection Is Nothing Then
                            InitializeClsProjection(CurXSurveys.Item(CStr(indexProposalCurve)).ProjectionString)
                        End If
                        Call ResetProjectionInputControls(-999.9999999, -999.9999999)
                    Else
                        indexProposalCurve = -1
                    End If

                    Dim StrCam As String() = Nothing
                    Dim blnHasCameraSetup As Boolean = False
                    Dim intSurveyID As Integer = 0

                    If indexWorkCurve = -1 And indexProposalCurve = -1 Then
                        curIndexCurveType = 0
                    Else
                        ' Field 11 of the camera string names the curve the camera follows. If
                        ' that curve is gone, the camera goes to the last station of the work
                        ' curve (else the plan curve) with default angles, and the saved camera
                        ' fields are not used.
                        If Not CurXSurveys.IsContain(strCameraLookat(11)) Then
                            blnHasCameraSetup = False

                            If CurXSurveys.Count >= 1 Then
                                ' The work curve is preferred here, and the plan curve is used
                                ' only when the work index is -1. Both are string keys into the
                                ' collection.
                                Dim xsFirst As XSurv = CurXSurveys.Item(CStr(If(indexWorkCurve = -1, indexProposalCurve, indexWorkCurve)))
                                Dim stationCount As Integer = xsFirst.XSurvey.Count
                                If stationCount > 0 Then
                                    ' The camera starts at the last station, index Count-1. Its MD
                                    ' becomes currentMD.
                                    Dim xsurvTemp As Survey = xsFirst.XSurvey.Item(stationCount - 1)
                                    currentMD = xsurvTemp.MD
                                    indexCurrentStation = stationCount - 1
                                    sngRadius = 200
                                    sngAngle = 0.85
                                    sngVerAngle = -1.32
                                    indexCurrentCurve = xsFirst.SurveyID
                                    intSurveyID = indexCurrentCurve
                                    xsurvTemp = Nothing
                                Else
                                    CreateDefaultXSurveys()
                                    ' After the defaults are created, curve key "1" is used for
                                    ' the survey-type lookup below.
                                    intSurveyID = 1
                                End If
                            Else
                                CreateDefaultXSurveys()
                                intSurveyID = 1
                            End If
                        Else
                            blnHasCameraSetup = True
                            intSurveyID = strCameraLookat(11)
                        End If
                        ' The type of the curve the camera follows decides the tool mode. For
                        ' SURVEY, every ClassProjection auto flag is cleared and curIndexCurveType
                        ' becomes 1; for PROPOSAL, curIndexCurveType becomes 2. Any other type
                        ' leaves curIndexCurveType unchanged.
                        Select Case CurXSurveys.Item(CStr(intSurveyID)).SurveyType.ToLower
                            Case "survey"
                                ClassProjection.BitProjAutoFlag = 0
                                ClassProjection.StraightAutoFlag = 0
                                ClassProjection.TVDAutoFlag = 0
                                ClassProjection.QuijaAutoFlag = 0
                                ClassProjection.SlantAutoFlag = 0
                                ClassProjection.BOTAutoFlag = 0
                                ClassProjection.AlignAutoFlag = 0
                                ClassProjection.HorzAutoFlag = 0

                                curIndexCurveType = 1
                                EnableProjectionTools("SURVEY")
                            Case "proposal"
                                curIndexCurveType = 2
                                EnableProjectionTools("PROPOSAL")
                        End Select
                    End If

                    If blnHasWorkCurve = False Then
                        cntCore = 0
                        blnHasWorkCurve = True
                    End If

                    If blnHasCameraSetup Then
                        If (curIndexCurveType < 11) Then
                            ' Fields 6 to 11 of the camera string are converted to numbers when
                            ' they are assigned to these fields.
                            sngAngle = strCameraLookat(6)
                            sngVerAngle = strCameraLookat(7)
                            ' An angle larger than 2π in magnitude is multiplied by DTR. A saved
                            ' 0.85 stays as it is, while 48.7 is converted.
                            If Abs(sngAngle) > 6.283185307179586 Then sngAngle = sngAngle * DTR
                            If Abs(sngVerAngle) > 6.283185307179586 Then sngVerAngle = sngVerAngle * DTR
                            ' The vertical angle is forced to zero or below, so a saved 1.32
                            ' becomes -1.32.
                            If sngVerAngle > 0 Then sngVerAngle = -sngVerAngle
                            sngRadius = strCameraLookat(8)
                            currentMD = strCameraLookat(9)
                            indexCurrentStation = strCameraLookat(10)
                            indexCurrentCurve = strCameraLookat(11)
                            ' The grids are filled only for a restored camera. Without one,
                            ' ProcessSetWorkCurve or ProcessSetProposalCurve below is chosen by
                            ' whether the current curve is the work curve or the plan curve.
                            FillGrids(indexCurrentCurve)
                        Else
                            currentMD = StrCam(1)
                            indexCurrentStation = StrCam(2)
                            sngRadius = StrCam(3)
                            sngAngle = StrCam(4)
                            sngVerAngle = StrCam(5)
                            indexCurrentCurve = strCameraLookat(11)
                        End If
                    Else
                        If indexCurrentCurve = indexWorkCurve Then
                            ProcessSetWorkCurve(indexCurrentCurve)
                        ElseIf indexCurrentCurve = indexProposalCurve Then
                            ProcessSetProposalCurve(indexCurrentCurve)
                        End If
                    End If
                    ProcessShowRig(blnShowRig)

                    ' The toolbar images show W when the current curve is the work curve, and P
                    ' otherwise. With no current curve, W is shown if a work curve exists.
                    If Not indexCurrentCurve = -1 Then
                        If indexCurrentCurve = indexWorkCurve Then

                            rbSwitchCurve.BackgroundImage = My.Resources._48x48ModeW
                            btnWorkPlanBottom.BackgroundImage = My.Resources._32x32_Work
                        Else
                            rbSwitchCurve.BackgroundImage = My.Resources._48x48ModeP
                            btnWorkPlanBottom.BackgroundImage = My.Resources._32x32_Proposal
                        End If
                    Else
                        If Not indexWorkCurve = -1 Then
                            rbSwitchCurve.BackgroundImage = My.Resources._48x48ModeW
                            btnWorkPlanBottom.BackgroundImage = My.Resources._32x32_Work
                        Else
                            rbSwitchCurve.BackgroundImage = My.Resources._48x48ModeP
                            btnWorkPlanBottom.BackgroundImage = My.Resources._32x32_Proposal
                        End If
                    End If

                    ' The sight radio buttons mirror PlaneEnable, which was set from each curve's
                    ' ShowSight above. A curve that was not loaded leaves its entry unchanged.
                    rbWorkSight.Checked = PlaneEnable(0)
                    rbProposalSight.Checked = PlaneEnable(1)
                    rbHighSIdeToggle.Checked = False

                    ' Projections are created only once a curve has built ClassProjection.
                    If Not ClassProjection Is Nothing Then
                        _datetimeStartGetIndex = Now
                        CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
                    End If

                    ' The result of Search_SSES_Curves is kept in ID_SSES.
                    ID_SSES = Search_SSES_Curves()

                Else
                    'No target Structure
                    ProcessWhenNoPreviousRecord(nodeToFill)

                End If

            End With
            _datetimeStartGetIndex = Now
            ' This runs after both the restore path and the no-record path. It is skipped by an
            ' early Exit Sub or by an exception.
            ResetTarget1(0, True)

        Catch ex As Exception
            ' Any exception ends the restore where it happened. The message and stack trace are
            ' shown, and the fields set so far stay as they are.
            MessageBox.Show(ex.Message & ex.StackTrace, "Error in SearchProjectRecord")
        End Try
    End Sub
#End Region
#End Region
End Class
