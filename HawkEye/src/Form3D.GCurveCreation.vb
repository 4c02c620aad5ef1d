' Partial form logic that creates, fills in and deletes target lines, which are branch curves that
' leave a parent well path at a chosen measured depth. Choosing a "from curve" fills the start MD,
' up/down, dip and direction boxes, either from the parent's stations or from an existing child
' found by SearchGCurve. rbGStartMD_LostFocus keeps the start MD at or above the parent's first MD
' plus 0.1 and refreshes dip and direction. rbGCreate_Click confirms a distant start MD and then
' calls Create_G_Curve. Create_G_Curve may first copy an original proposal curve, then builds the
' line from the shared GStartPoint station and makes it the proposal curve. DeleteTargetLines
' removes a curve's children and their targets.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the entry boxes for the selected "from curve" and sets the button states through
    ''' OnOffGButtons. Index 0 is the empty choice. Index 1 is the parent curve itself. Higher
    ''' indexes are matched to an existing child through SearchGCurve.
    ''' </summary>
    Private Sub rbGFromCurve_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbGFromCurve.SelectedIndexChanged
        Try
            Dim intToCurve As Integer
            Dim StartMD As Double
            Dim Updown As Double
            Dim Inc As Double
            Dim Azm As Double
            rbGCurve.Enabled = True
            Dim ParentWellID As Integer = 0

            ' A list holding one entry or none has nothing to branch from, so the boxes stay as
            ' they are and the create buttons are turned off.
            If rbGFromCurve.Items.Count <= 1 Then
                OnOffGButtons(False, False, True, False, True, False)
                Exit Sub
            End If

            ' The first entry is the empty choice, so every box is cleared and start MD editing is
            ' disabled.
            If rbGFromCurve.SelectedIndex <= 0 Then
                rbGStartMD.Enabled = False
                rbGCurve.Text = ""
                rbGStartMD.Text = ""
                rbGUpDown.Text = ""
                rbGDip.Text = ""
                rbGDirection.Text = ""
                OnOffGButtons(False, False, True, False, True, False)
                Exit Sub
            End If
            rbGStartMD.Enabled = True

            ' arrGFromCurveID runs parallel to the list items and maps the selected position to a
            ' curve ID.
            ParentWellID = arrGFromCurveID(rbGFromCurve.SelectedIndex)
            ' Index 1 starts a new line from the parent, so no existing target line name is kept.
            If rbGFromCurve.SelectedIndex = 1 Then
                rbGCurve.Text = ""
                If CurXSurveys(CStr(ParentWellID)).XSurvey.Count > 0 Then
                    ' On the proposal curve the start MD is chosen from live depths and then
                    ' interpolated. Other parents simply offer their first station.
                    If ParentWellID = indexProposalCurve Then   'if the FromCurve is proposal curve
                        Dim InfoSurv As New InfoStation
                        Dim CalSurvs As Integer = 0
                        Dim topIndex As Integer = 0
                        Dim FirstMD As Double = CurXSurveys(CStr(ParentWellID)).XSurvey(0).MD
                        Dim LastMD As Double = CurXSurveys(CStr(ParentWellID)).XSurvey(CurXSurveys(CStr(ParentWellID)).XSurvey.Count - 1).MD
                        ' When a work curve with surveys exists, its last MD wins if it lies past
                        ' the proposal's first MD.
                        If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso Not CurXSurveys(CStr(indexWorkCurve)).IsDeleted AndAlso CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count > 0 Then    'if we have a work curve
                            Dim workMD As Double = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).MD
                            If workMD > FirstMD Then
                                StartMD = workMD
                            Else
                                ' If the proposal is also the current curve, currentMD is used.
                                ' Otherwise the proposal's LookAtMD is used. In both cases a depth
                                ' at or before the first station becomes FirstMD + 0.1.
                                If indexProposalCurve = indexCurrentCurve Then  'neu chinh la cai current
                                    If currentMD <= FirstMD Then
                                        StartMD = FirstMD + 0.1
                                    Else
                                        StartMD = currentMD
                                    End If
                                    ' A depth sitting on the last station is pulled back 10 units.
                                    ' With LastMD 3000 and currentMD 2999.995, StartMD becomes
                                    ' 2990.
                                    If Math.Abs(currentMD - LastMD) < 0.01 Then StartMD = LastMD - 10
                                Else
                                    Dim propMD As Double = CurXSurveys(CStr(ParentWellID)).LookAtMD
                                    If propMD <= FirstMD Then
                                        StartMD = FirstMD + 0.1
                                    Else
                                        StartMD = propMD
                                    End If
                                    If Math.Abs(propMD - LastMD) < 0.01 Then StartMD = LastMD - 10
                                End If
                            End If
                        Else
                            Dim propMD As Double = CurXSurveys(CStr(ParentWellID)).LookAtMD
                            If propMD <= FirstMD Then
                                StartMD = FirstMD + 0.1
                            Else
                                StartMD = propMD
                            End If
                            If Math.Abs(propMD - LastMD) < 0.01 Then StartMD = LastMD - 10
                        End If
                        Dim blnIgnoreCheckedDirection As Boolean = True
                        With CurXSurveys(CStr(ParentWellID))
                            ' CalculateCurrentNED fills InfoSurv with the interpolated station at
                            ' StartMD. The boxes show that station's MD, inclination and azimuth,
                            ' and the up/down offset starts at zero.
                            CalculateCurrentNED(blnIgnoreCheckedDirection, StartMD, topIndex, InfoSurv, .XSurvey, CurXSurveys(CStr(ParentWellID)), True)
                        End With

                        rbGStartMD.Text = Format(InfoSurv.MD, "0.00")
                        rbGUpDown.Text = "0.00"
                        rbGDip.Text = Format(InfoSurv.Inc, "0.00")
                        rbGDirection.Text = Format(InfoSurv.Azm, "0.00")
                    Else   'no!! this one for any TL that had already created, or it is the original proposal curve
                        With CurXSurveys(CStr(ParentWellID)).XSurvey.Item(0)
                            rbGStartMD.Text = Format(.MD, "0.00")
                            rbGUpDown.Text = "0.00"
                            rbGDip.Text = Format(.Inc, "0.00")
                            rbGDirection.Text = Format(.Azm, "0.00")
                        End With
                    End If
                Else
                    rbGStartMD.Text = ""
                    rbGUpDown.Text = ""
                    rbGDip.Text = ""
                    rbGDirection.Text = ""
                    MessageBox.Show("The ""From Curve"" does not have any survey.")
                End If
                ' The target line selector is locked while branching from the parent.
                ' Create_G_Curve's Finally unlocks it again.
                rbGCurve.Enabled = False
                OnOffGButtons(True, True, True, False, False, False)
            ElseIf SearchGCurve(arrGFromCurveID(rbGFromCurve.SelectedIndex), intToCurve, StartMD, Updown, Inc, Azm) Then   'If the FromCurve is G curve
                rbGStartMD.Text = Format(StartMD, "0.00")
                rbGUpDown.Text = Format(Updown, "0.00")
                rbGDip.Text = Format(Inc, "0.00")
                rbGDirection.Text = Format(Azm, "0.00")
                ' arrGCurveID runs parallel to the rbGCurve items, so the position of the matching
                ' ID selects the child in that list.
                For ii As Integer = 0 To arrGCurveID.GetUpperBound(0)
                    If arrGCurveID(ii) = intToCurve Then
                        rbGCurve.SelectedIndex = ii
                        Exit For
                    End If
                Next
                ' Only the second list entry turns on the fourth button flag.
                If rbGFromCurve.SelectedIndex = 2 Then
                    OnOffGButtons(False, False, True, True, True, True)
                Else
                    OnOffGButtons(False, False, True, False, True, True)
                End If
            Else
                OnOffGButtons(False, False, True, False, True, False)
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' The last matching entry in arrGCurve wins, because the scan runs from the end. The result is
    ''' True only when a child matches. Otherwise the ByRef outputs keep their incoming values.
    ''' </summary>
    Function SearchGCurve(ByVal FromCurveID As Integer, ByRef ToCurveID As Integer, ByRef StartMD As Double, ByRef Updown As Double, ByRef Inc As Double, ByRef Azm As Double) As Boolean
        Try
            If arrGCurve.Count > 0 Then
                For ii As Integer = arrGCurve.Count - 1 To 0 Step -1
                    ' IDs that are not loaded in CurXSurveys are skipped instead of raising.
                    If CurXSurveys.IsContain(CStr(arrGCurve(ii).WellID)) Then
                        If CurXSurveys.Item(CStr(arrGCurve(ii).WellID)).ParentWellID = FromCurveID Then
                            ToCurveID = arrGCurve(ii).WellID
                            ' A matching child with no surveys still makes the result True, but
                            ' only ToCurveID is set.
                            If CurXSurveys.Item(CStr(ToCurveID)).XSurvey.Count > 0 Then
                                With CurXSurveys.Item(CStr(ToCurveID)).XSurvey.Item(0)
                                    StartMD = .MD
                                    ' The offset is measured from the parent's first station when
                                    ' the parent has no root plan, and from its last station
                                    ' otherwise. A child at TVD 1520 against a parent station at
                                    ' TVD 1500 gives Updown = 20.
                                    If CurXSurveys.Item(CStr(FromCurveID)).RootPlanID = 0 Then
                                        Updown = .TVD - CurXSurveys.Item(CStr(FromCurveID)).XSurvey.Item(0).TVD
                                    Else
                                        Updown = .TVD - CurXSurveys.Item(CStr(FromCurveID)).XSurvey.Item(CurXSurveys.Item(CStr(FromCurveID)).XSurvey.Count - 1).TVD
                                    End If

                                    Inc = .Inc
                                    Azm = .Azm
                                End With
                            End If
                            SearchGCurve = True
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            SearchGCurve = False
        End Try
    End Function

    ''' <summary>
    ''' Validates the typed start MD when the box loses focus. For a new line it also refreshes dip
    ''' and direction at that depth.
    ''' </summary>
    Private Sub rbGStartMD_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbGStartMD.LostFocus
        Try
            If rbGFromCurve.SelectedIndex < 0 Then Exit Sub
            Dim ss As Integer = rbGFromCurve.SelectedIndex

            ' The selected position must have an entry in arrGFromCurveID.
            If ss > arrGFromCurveID.GetUpperBound(0) Then Exit Sub

            Dim ParentWellID As Integer = arrGFromCurveID(rbGFromCurve.SelectedIndex)
            If Not CurXSurveys.IsContain(ParentWellID) OrElse CurXSurveys.Item(CStr(ParentWellID)).IsDeleted Then Exit Sub
            ' The lowest start MD allowed is 0.1 past the parent's first station. Reading Item(0)
            ' needs the parent to have a survey; otherwise the call raises and the Catch logs it.
            Dim StartMD As Double = CurXSurveys.Item(CStr(ParentWellID)).XSurvey.Item(0).MD + 0.1
            If rbGStartMD.Text.Trim = "" Then
                rbGStartMD.Text = Format(StartMD, "0.00")
            End If
            If Not IsNumeric(rbGStartMD.Text) Then
                rbGStartMD.Text = Format(StartMD, "0.00")
            End If
            ' A start MD below the minimum is raised to it. With a first MD of 1000, typing 900
            ' gives 1000.1.
            If CDbl(rbGStartMD.Text) < StartMD Then
                rbGStartMD.Text = StartMD
            End If
            StartMD = CDbl(rbGStartMD.Text)

            Dim blnGetContInfo As Boolean = False
            ' Only a new line, with no target line name chosen, takes its dip and direction from
            ' the parent. An existing child keeps its own values.
            If rbGCurve.Text.Trim = "" Then
                Dim CalSurvs As Integer
                blnGetContInfo = True
                ' GStartPoint is form-level state. Create_G_Curve resets and refills it as well.
                ResetInfoStation(GStartPoint)
                Dim blnIgnoreCheckedDirection As Boolean = True
                With CurXSurveys(CStr(ParentWellID))
                    CalculateCurrentNED(blnIgnoreCheckedDirection, StartMD, CalSurvs, GStartPoint, .XSurvey, CurXSurveys(CStr(ParentWellID)), True)
                End With
                rbGDip.Text = Format(GStartPoint.Inc, "0.00")
                rbGDirection.Text = Format(GStartPoint.Azm, "0.00")
            End If


        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs CheckValidDataForGCurve before reading the boxes, since the start MD text is converted
    ''' with CDbl.
    ''' </summary>
    Private Sub rbGCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbGCreate.Click
        If Not CheckValidDataForGCurve() Then Exit Sub
        Dim StartMD As Double = CDbl(rbGStartMD.Text)
        ' The depth check needs a live work curve with at least two surveys.
        If indexWorkCurve <> -1 AndAlso Not CurXSurveys.Item(CStr(indexWorkCurve)).IsDeleted AndAlso CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey.Count > 1 Then
            Dim workCurveLastMD As Double = CurXSurveys(CStr(indexWorkCurve)).XSurvey.Item(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).MD
            If StartMD < workCurveLastMD Then
                ' Only a start MD more than 200 units before the work curve's last MD asks for
                ' confirmation. Last MD 5000 and start 4700 differ by 300, so the dialog appears.
                ' It defaults to No.
                If Math.Abs(workCurveLastMD - StartMD) > 200 Then
                    Dim Result As DialogResult = MessageBox.Show("The last survey MD is " & Format(workCurveLastMD, "") & IIf(LENUNIT, " ft. ", " m. ") & "Are you sure you want to set the start MD = " & Format(StartMD, "0.00") & IIf(LENUNIT, " ft", " m") & " for the new target line? If NOT, please adjust the start MD value.", "Set Start MD For Target Line", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If Result = Windows.Forms.DialogResult.No Then Exit Sub
                End If
            End If
        End If
        ' The up/down, dip and direction texts are converted to Double implicitly when they are
        ' passed.
        Create_G_Curve(rbGCurve.Text.Trim, arrGFromCurveID(rbGFromCurve.SelectedIndex), StartMD, rbGUpDown.Text, rbGDip.Text, rbGDirection.Text)
    End Sub

    ''' <summary>
    ''' Builds a target line that branches from FromCurveID at FromMD, shifted vertically by updown.
    ''' The new line then becomes the proposal curve.
    ''' </summary>
    Sub Create_G_Curve(ByVal CurveName As String, ByVal FromCurveID As Integer, ByVal FromMD As Double, ByVal updown As Double, ByVal dip As Double, ByVal dir As Double)
        Dim blnProposalCurveWasCopied As Boolean = False
        Dim ToCurveID As Integer = -1
        ' A proposal with no root plan is an original plan. It is first copied as "0 Original",
        ' and the new line branches from that copy.
        If FromCurveID = indexProposalCurve AndAlso CurXSurveys(CStr(indexProposalCurve)).RootPlanID = 0 Then
            'Create a copy of the proposal curve if we haven't done that yet
            ParentWellID = indexProposalCurve
            CopiedCurveID = indexProposalCurve
            ProcessingPasteCurve = True
            Try
                With CurXSurveys(CStr(FromCurveID))
                    ToCurveID = AddNewWellPath(.TieNS, .TieEW, .TieTVD, CurProject.CurSlotReference, CurProject.GeoMagnetics, "GCurve", False, PrefixGCurve & "0 Original", 0 - FEvenColor.ToArgb, .Jobno, False, -9999.9999, 0, 0, " ", .VSP, -9999.9999, 0, 0, FromCurveID, True, True)
                    ' A positive ID means the copy was added. The copy is then loaded, shown in
                    ' the tree and given the source's job number and BHA list.
                    If ToCurveID > 0 Then
                        blnProposalCurveWasCopied = True
                        GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, ToCurveID, True, True, False, True, False)
                        SmartTreeView1.Refresh()
                        CurXSurveys(CStr(ToCurveID)).Jobno = .Jobno
                        CurXSurveys(CStr(ToCurveID)).ListBHANo = GetListBHANo(.Jobno)
                        CurXSurveys(CStr(ToCurveID)).Labelflag = -1
                    End If
                End With
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Create_G_Curve")
            Finally
                ProcessingPasteCurve = False
                ParentWellID = 0
            End Try
        End If

        ' Once the copy exists, it replaces the proposal as the branch source for everything
        ' below.
        If blnProposalCurveWasCopied AndAlso ToCurveID > 0 Then FromCurveID = ToCurveID
        ParentWellID = FromCurveID
        Try
            ResetInfoStation(GStartPoint)
            Dim blnIgnoreCheckedDirection As Boolean = True
            Dim topIndex As Integer
            With CurXSurveys(CStr(FromCurveID))
                ' Fills GStartPoint with the interpolated station at FromMD on the branch source.
                ' This station supplies both the tie-in and the start TVD.
                CalculateCurrentNED(blnIgnoreCheckedDirection, FromMD, topIndex, GStartPoint, .XSurvey, CurXSurveys(CStr(FromCurveID)), True)
            End With
            Dim ToCur As String
            Dim CurveColor As Integer
            Dim NextIndex As Integer
            Dim blnIsContain As Boolean
            Dim TargetLineID As Integer
            ' The line made right after the copy is always number 1. Otherwise the number
            ' continues from the last arrGCurve entry, and colours alternate on even and odd
            ' numbers.
            If blnProposalCurveWasCopied AndAlso ToCurveID > 0 Then
                ToCur = PrefixGCurve & "1 Target Line"
                CurveColor = 0 - FOddColor.ToArgb
            Else
                ' This reads the last arrGCurve entry, so the list must hold at least one line
                ' here. With a last index of 3, NextIndex is 4, which gives the even colour and
                ' the name "4 Target Line".
                NextIndex = arrGCurve(arrGCurve.Count - 1).Index + 1
                ' Colours are stored as negated ARGB values, the same convention the copy uses.
                If NextIndex Mod 2 = 0 Then
                    CurveColor = 0 - FEvenColor.ToArgb
                Else
                    CurveColor = 0 - FOddColor.ToArgb
                End If
                ToCur = PrefixGCurve & CStr(NextIndex) & " Target Line"
            End If
            Dim Jobno As String = CurXSurveys(CStr(FromCurveID)).Jobno
            ' The source's last MD is passed along with dip and direction. It is replaced by the
            ' last MD of the first line's parent when that parent is loaded and has surveys.
            Dim MD As Double = CurXSurveys(CStr(FromCurveID)).XSurvey(CurXSurveys(CStr(FromCurveID)).XSurvey.Count - 1).MD
            If arrGCurve.Count > 0 Then
                blnIsContain = CurXSurveys.IsContain(CurXSurveys(CStr(arrGCurve(0).WellID)).ParentWellID)
            Else
                blnIsContain = False
            End If
            If blnIsContain Then
                Dim TempParentWellID As Integer = CurXSurveys(CStr(arrGCurve(0).WellID)).ParentWellID
                If CurXSurveys(CStr(TempParentWellID)).XSurvey.Count > 0 Then
                    MD = CurXSurveys(CStr(TempParentWellID)).XSurvey(CurXSurveys(CStr(TempParentWellID)).XSurvey.Count - 1).MD
                End If
            End If

            ' The vertical offset is added to the TVD of the start station, so a non-zero offset
            ' moves the line up or down from the branch point. The start station is in the project's frame; the tie-in is
            ' taken from the slot (where the curve's tie-in station stands less its own tie-in) and kept on true north, as the file keeps it.
            Dim TieEW, TieNS As Double
            With CurXSurveys(CStr(FromCurveID))
                ConvertLocalTieInToTrueNorth(CurProject.NorthRef, .XSurvey(0).EW - .TieEW, .XSurvey(0).NS - .TieNS, GStartPoint.EW, GStartPoint.NS, CurProject.Convergence, 0, 0, TieEW, TieNS)
            End With
            ' The start TVD is the station's TVD plus the up/down offset. The line is created on
            ' the root plan of the source.
            TargetLineID = LT_Viewer.frm3D.AddNewWellPath(TieNS, TieEW, GStartPoint.TVD + updown, CurProject.CurSlotReference, CurProject.GeoMagnetics, "GCurve", False, ToCur, CurveColor, Jobno, True, FromMD, dip, dir, " ", CurXSurveys(CStr(FromCurveID)).VSP, MD, dip, dir, CurXSurveys(CStr(FromCurveID)).RootPlanID, True, True)
            If TargetLineID > 0 Then
                ' The new line is loaded into CurXSurveys only if AddNewWellPath has not already
                ' added it.
                If Not CurXSurveys.IsContain(CStr(TargetLineID)) Then
                    GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, TargetLineID, True, True, False, True, False)
                End If
                SmartTreeView1.Refresh()
                CurXSurveys(CStr(TargetLineID)).Jobno = Jobno
                CurXSurveys(CStr(TargetLineID)).ListBHANo = GetListBHANo(Jobno)
                CurXSurveys(CStr(TargetLineID)).Labelflag = -1
                Dim InfoStat As New InfoStation
                Dim CalSurvs As Integer = 0
                Dim blnIgnoreDirection As Boolean = True
                With CurXSurveys(CStr(FromCurveID))
                    ' The station at FromMD is computed again into a separate InfoStation.
                    ' CutFromHere receives it, so GStartPoint itself is not passed there.
                    CalculateCurrentNED(blnIgnoreDirection, FromMD, CalSurvs, InfoStat, .XSurvey, CurXSurveys(CStr(FromCurveID)), True)
                End With
                ' The source is cut at the branch station, and only then is the new line made the
                ' proposal curve.
                CutFromHere(FromCurveID, InfoStat)
                LT_Viewer.frm3D.ProcessSetProposalCurve(TargetLineID)
            End If
            ' Runs with whatever TargetLineID came back, even a value that is not positive.
            CreateTargetPlaneForTL(TargetLineID)
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            ' Clears the shared ParentWellID and unlocks the selector that index 1 of the
            ' from-curve list locked.
            ParentWellID = 0
            rbGCurve.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every child line listed under CurContextCurve, together with the targets tied to
    ''' that curve. The confirmation dialog appears only when blnShowMessage is True.
    ''' </summary>
    Sub DeleteTargetLines(ByVal blnShowMessage As Boolean)
        Try
            ' The child IDs are read from the ToolTipText of the context curve's CheckBoxCurve
            ' items. Without those items there is nothing to delete.
            If CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve Is Nothing Then Exit Sub
            Dim iCount As Integer = CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items.Count
            If iCount = 0 Then
                Exit Sub
            End If

            If blnShowMessage Then
                Dim Result As DialogResult = MessageBox.Show("Are you sure you want to delete ALL target lines which come from this proposal curve?", "Delete All Target Lines", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If Result = Windows.Forms.DialogResult.No Then Exit Sub
            End If
            Try
                ' XTARGETS is walked from 1 to Count. This inner Try lets the curves still be
                ' deleted if deleting a target fails.
                Dim iXCount As Integer = XTARGETS.Count
                Dim ii As Integer
                For ii = 1 To iXCount
                    If XTARGETS(ii) IsNot Nothing AndAlso Not XTARGETS.Item(ii).IsDeleted Then
                        ' Appending "" turns a missing Field10 into an empty string, which Val
                        ' reads as 0. Only targets whose Field10 equals the context curve ID are
                        ' deleted.
                        If Val(XTARGETS.Item(ii).TargetInfo("Field10") & "") = CurContextCurve Then
                            ' DeleteSelectedTarget works on the target chosen through IndTarget,
                            ' so IndTarget is set before each call.
                            IndTarget = XTARGETS.Item(ii).Index
                            DeleteSelectedTarget(True)
                        End If
                    End If
                Next
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "DeleteTargetLines")
            End Try

            ' The first pass moves the proposal pointer back to the child's root plan while that
            ' child's data is still intact. It also restyles the root plan's checkbox in bold with
            ' the current proposal colour.
            For ii As Integer = iCount - 1 To 0 Step -1
                Dim TargetID As Integer = CInt(CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items(ii).ToolTipText)
                If TargetID = indexProposalCurve Then
                    indexProposalCurve = CurXSurveys(CStr(TargetID)).RootPlanID
                    ChangeCurCurve("PROPOSAL", False, True, True)
                    CurProject.LastPropCurve = indexProposalCurve
                    If CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve IsNot Nothing Then
                        Dim boldFont As New Font(CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.Font, FontStyle.Bold)
                        CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.ForeColor = Color.FromArgb(intCurPropCurveForeColor)
                        CurXSurveys(CStr(indexProposalCurve)).CheckBoxCurve.Font = boldFont
                    End If
                End If
            Next
            ' The second pass marks each child deleted, hides and unchecks its checkbox and
            ' removes it from the database.
            For ii As Integer = iCount - 1 To 0 Step -1
                Dim ToCurveID As Integer = CInt(CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items(ii).ToolTipText)
                CurXSurveys(CStr(ToCurveID)).IsDeleted = True
                If CurXSurveys(CStr(ToCurveID)).CheckBoxCurve IsNot Nothing Then
                    With CurXSurveys(CStr(ToCurveID)).CheckBoxCurve
                        .Checked = False
                        .Visible = False
                    End With
                End If
                DeleteCurveFromDB(ToCurveID, False)
            Next

            ' The from-curve list and the tree are rebuilt so that the deleted lines drop out of
            ' the choices.
            FillFromCurveForGCurve()

            RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Delete All Target Lines")
        End Try
    End Sub

End Class
