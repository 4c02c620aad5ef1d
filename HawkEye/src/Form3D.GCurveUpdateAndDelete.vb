' Handles editing and deletion of target lines (G curves), each hanging off a parent well curve
' that is trimmed or extended to end where the line starts, plus the live-time viewer's speed and
' date controls. Deleting or moving a line updates the in-memory surveys in CurXSurveys, the
' survinfo table and the 3D view, then rebuilds the line's target plane and PBHL cylinder through
' CreateTargetPlaneForTL. The list box rbGCurve and the arrays arrGCurve and arrGCurveID are read
' by shared index, so the selected list position also picks the curve ID. GetMaxMDFromRootCurve
' supplies the upper MD bound that both delete and update use.
Imports Surveys

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its range is set to the log time window by CheckMinMaxCurrentTime.
    ''' </summary>
    Private WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker

    ''' <summary>
    ''' Marks a line deleted, hands its children to its own parent, removes it from the database and
    ''' refits the parent's end to the surviving geometry.
    ''' </summary>
    Public Sub DeleteTargetLine(DeleteCurveID As Integer)
        Try
            Dim ParentWellID As Object
            Dim WellID As Object = Nothing
            'mark delete checkbox
            If DeleteCurveID = GeneralModule.indexProposalCurve Then
                ' When the deleted line is the current proposal, the proposal moves to the second
                ' G curve ID if more than one line exists, otherwise back to the line's root plan,
                ' and its checkbox is restyled as the current proposal.
                If arrGCurve.Count > 1 Then
                    GeneralModule.indexProposalCurve = arrGCurveID(1)
                Else
                    GeneralModule.indexProposalCurve = CurXSurveys(CStr(DeleteCurveID)).RootPlanID
                End If
                ChangeCurCurve("PROPOSAL", False, True, True)
                CurProject.LastPropCurve = GeneralModule.indexProposalCurve
                If CurXSurveys(indexProposalCurve).CheckBoxCurve IsNot Nothing Then
                    Dim oldFont As New Font(CurXSurveys(indexProposalCurve).CheckBoxCurve.Font, FontStyle.Bold)
                    CurXSurveys(indexProposalCurve).CheckBoxCurve.ForeColor = Color.FromArgb(intCurPropCurveForeColor)
                    CurXSurveys(indexProposalCurve).CheckBoxCurve.Font = oldFont
                End If
            End If
            ' A curve already marked deleted stops here, before any reparenting, checkbox change
            ' or database delete.
            If CurXSurveys(CStr(DeleteCurveID)).IsDeleted Then Exit Sub
            ParentWellID = CStr(CurXSurveys(CStr(DeleteCurveID)).ParentWellID)
            ' Reparent every live child of the deleted curve to the deleted curve's own
            ' parent, in the file too, also where the tree's menu deletes a line of another
            ' plan than the proposal's. If several match, WellID keeps only the last one.
            For iG As Integer = 1 To CurXSurveys.Count
                If Not CurXSurveys(iG).IsDeleted AndAlso CurXSurveys(iG).ParentWellID = DeleteCurveID Then
                    WellID = CStr(CurXSurveys(iG).Well_ID)
                    CurXSurveys(WellID).ParentWellID = ParentWellID
                    CurXSurveys(WellID).IsModified = True
                    ExecuteProjectSql("UPDATE survinfo SET parent_well_id = @p WHERE Well_ID = @f", CInt(WellID), CInt(ParentWellID))
                End If
            Next

            ' The flag is set only after the child loop, so the loop's IsDeleted test still sees
            ' the deleted curve as live.
            CurXSurveys(CStr(DeleteCurveID)).IsDeleted = True
            If CurXSurveys(CStr(DeleteCurveID)).CheckBoxCurve IsNot Nothing Then
                With CurXSurveys(CStr(DeleteCurveID)).CheckBoxCurve
                    .Checked = False
                    .Visible = False
                End With

            End If

            DeleteCurveFromDB(DeleteCurveID, True)
            ' The G list is refilled before the count test below, so the test sees the list
            ' without the deleted line.
            FillFromCurveForGCurve()
            If rbGCurve.Items.Count > 0 Then
                Dim maxMDAT0 As Double
                ' WellID stays Nothing when no child was reparented: the parent's end then comes
                ' from the root curve's last MD, otherwise from the reparented child's first
                ' station.
                If WellID Is Nothing Then
                    rbGCurve.SelectedIndex = 0
                    Dim RootWellID As Object = CurXSurveys(CStr(arrGCurve(0).WellID)).ParentWellID
                    maxMDAT0 = Me.GetMaxMDFromRootCurve()
                Else
                    maxMDAT0 = CurXSurveys(WellID).XSurvey.Item(0).MD
                End If
                ' dblDefault means no G curve or no usable root parent, so nothing is refitted.
                If maxMDAT0 = dblDefault Then Exit Sub

                ' The parent's last station is moved to that MD and the path, ellipses and view
                ' are rebuilt; e.g. a child starting at MD 1500 makes the parent end at 1500.
                If maxMDAT0 <> -99999.99999 AndAlso ParentWellID IsNot Nothing AndAlso CurXSurveys.IsContain(ParentWellID) AndAlso Not CurXSurveys(ParentWellID).IsDeleted Then
                    CurXSurveys(ParentWellID).XSurvey.Item(CurXSurveys(ParentWellID).XSurvey.Count - 1).MD = maxMDAT0
                    Call Xsurveycalculation(0, CurXSurveys(ParentWellID), CurXSurveys(ParentWellID).XSurvey.Count - 1, False, True)
                    Call CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, ParentWellID, False, False, False, 0, True)
                    CurXSurveys(ParentWellID).Ellipse_Flag = 0
                    Call ShouldRefreshEllipses(CurXSurveys(ParentWellID).IndexCurve)
                    RenderTV(TypeCallRenderTV.DeleteCurve, True)

                    CurXSurveys(ParentWellID).IsModified = True
                End If
                ' Only when no child took over is the parent given the line's target plane and
                ' PBHL target.
                If WellID Is Nothing Then
                    If ParentWellID IsNot Nothing Then
                        CreateTargetPlaneForTL(ParentWellID)
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Delete Target Line")
        End Try
    End Sub
    Private Sub mnuDeleteTL_Click(sender As System.Object, e As System.EventArgs)
        Try
            ' When the context curve is the last G curve ID, the context becomes its root plan and
            ' DeleteTargetLines handles it; any other line is deleted alone.
            If CurContextCurve = arrGCurveID(arrGCurveID.GetUpperBound(0)) Then
                CurContextCurve = CurXSurveys(CStr(CurContextCurve)).RootPlanID
                DeleteTargetLines(True)
            Else
                DeleteTargetLine(CurContextCurve)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "mnuDeleteTL_Click")
        End Try
    End Sub

    Private Sub rbGDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbGDelete.Click
        Try
            ' Nothing is selected at index -1; the selected index doubles as the index into
            ' arrGCurveID.
            If rbGCurve.SelectedIndex = -1 Then Exit Sub
            Dim CurveID As Integer = arrGCurveID(rbGCurve.SelectedIndex)
            If rbGCurve.SelectedIndex = arrGCurveID.GetUpperBound(0) Then
                CurContextCurve = CurXSurveys(CStr(CurveID)).RootPlanID
                DeleteTargetLines(True)
            Else
                DeleteTargetLine(CurveID)
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "rbGDelete_Click")
        End Try

    End Sub


    ''' <summary>
    ''' Returns the last station MD of the first G curve's parent, which is where that parent ends;
    ''' dblDefault when there are no G curves or that parent is missing or deleted.
    ''' </summary>
    Public Function GetMaxMDFromRootCurve() As Double
        ''get max MD from Root Curve
        If arrGCurve.Count = 0 Then
            Return dblDefault
        End If
        Dim ParentWellID As Object = CStr(CurXSurveys(CStr(arrGCurve(0).WellID)).ParentWellID)
        If ParentWellID IsNot Nothing AndAlso CurXSurveys.IsContain(ParentWellID) AndAlso Not CurXSurveys(ParentWellID).IsDeleted Then
            Return CurXSurveys(ParentWellID).XSurvey.Item(CurXSurveys(ParentWellID).XSurvey.Count - 1).MD
        Else
            Return dblDefault
        End If
    End Function
    Private Sub rbGUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbGUpdate.Click
        Try
            ' Retypes a line's start MD, dip and direction, re-ties it to its parent at the new
            ' start and saves the tie-in.
            CheckValidDataForGCurve()
            If rbGCurve.SelectedIndex = -1 Then Exit Sub
            Dim CurveID As String = CStr(arrGCurveID(rbGCurve.SelectedIndex))
            If CurXSurveys(CurveID).IsDeleted Then Exit Sub

            If CurXSurveys.IsContain(CurveID) Then
                Dim ParentWellID As Object = CStr(CurXSurveys(CurveID).ParentWellID)
                Dim ParentMDAT0 As Double = 0
                ' The lower bound is the parent's first station MD; without a live parent the
                ' update stops.
                If ParentWellID IsNot Nothing AndAlso CurXSurveys.IsContain(ParentWellID) AndAlso Not CurXSurveys(ParentWellID).IsDeleted Then
                    ParentMDAT0 = CurXSurveys(ParentWellID).XSurvey.Item(0).MD
                Else
                    Exit Sub
                End If
                Dim rootWellID As Object = CurXSurveys(CStr(arrGCurve(0).WellID)).ParentWellID
                Dim maxMDFromRoot As Double = Me.GetMaxMDFromRootCurve()
                If maxMDFromRoot = dblDefault Then Exit Sub

                Dim oldStartMD As Double = CurXSurveys(CurveID).XSurvey.Item(0).MD
                Dim newStartMD As Double = CDbl(rbGStartMD.Text)
                ' The new start must lie strictly between the bounds; e.g. with parent start 1000
                ' and root end 3000, 2500 passes while 1000 and 3000 are rejected.
                If newStartMD <= ParentMDAT0 Then
                    MessageBox.Show("Start MD should be greate than " & Format(ParentMDAT0, "0.00"))
                    Exit Sub
                End If
                If newStartMD >= maxMDFromRoot Then
                    MessageBox.Show("Start MD should be less than " & Format(maxMDFromRoot, "0.00"))
                    Exit Sub
                End If

                ' Moving the start deeper extends the parent's last station out to the new start
                ' and recalculates it.
                If newStartMD > oldStartMD Then
                    If ParentWellID IsNot Nothing AndAlso CurXSurveys.IsContain(ParentWellID) AndAlso Not CurXSurveys(ParentWellID).IsDeleted Then
                        CurXSurveys(ParentWellID).XSurvey.Item(CurXSurveys(ParentWellID).XSurvey.Count - 1).MD = newStartMD
                        Call Xsurveycalculation(0, CurXSurveys(ParentWellID), CurXSurveys(ParentWellID).XSurvey.Count - 1, False, True)
                        Call CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, ParentWellID, False, False, False, 0, True)
                        CurXSurveys(ParentWellID).Ellipse_Flag = 0
                        Call ShouldRefreshEllipses(CurXSurveys(ParentWellID).IndexCurve)
                        RenderTV(TypeCallRenderTV.DeleteCurve, True)
                        CurXSurveys(ParentWellID).IsModified = True
                    End If
                End If
                ' Moving the start shallower finds the parent's position at the new MD and cuts
                ' the parent there.
                If newStartMD < oldStartMD Then
                    Dim NewInfoStation As New InfoStation
                    Dim currentSID As Integer = 0
                    CalculateCurrentNED(True, newStartMD, currentSID, NewInfoStation, CurXSurveys(ParentWellID).XSurvey, CurXSurveys(ParentWellID), True)
                    Call CutFromHere(ParentWellID, NewInfoStation)

                End If
                ' GStartPoint is recalculated at newStartMD on the parent and becomes the line's
                ' tie-in, taken from the slot as G Create takes it, with TVD shifted by the up/down box.
                Dim startSID As Integer = 0
                Call ResetInfoStation(GStartPoint)
                Call CalculateCurrentNED(True, newStartMD, startSID, GStartPoint, CurXSurveys(ParentWellID).XSurvey, CurXSurveys(ParentWellID), True)

                ' The first and last stations take the same dip and direction, so the line stays
                ' straight; the last station runs out to the root curve's end MD.
                Dim currentSurvey As Survey = CurXSurveys(CurveID).XSurvey.Item(0)
                currentSurvey.MD = newStartMD
                currentSurvey.Inc = CDbl(Me.rbGDip.Text)
                currentSurvey.Azm = CDbl(Me.rbGDirection.Text)

                If CurXSurveys(CurveID).XSurvey.Count > 0 Then
                    Dim lastSurvey As Survey = CurXSurveys(CurveID).XSurvey.Item(CurXSurveys(CurveID).XSurvey.Count - 1)
                    lastSurvey.MD = maxMDFromRoot
                    lastSurvey.Inc = CDbl(Me.rbGDip.Text)
                    lastSurvey.Azm = CDbl(Me.rbGDirection.Text)
                End If
                CurXSurveys(CurveID).IsModified = True


                ' The tie-in removes the parent's own offset between its tie and first station;
                ' e.g. GStartPoint.NS 120, parent first NS 20 and TieNS 5 give TieNS 120 - 15 =
                ' 105.
                With CurXSurveys(ParentWellID)
                    CurXSurveys(CurveID).TieNS = GStartPoint.NS - (.XSurvey(0).NS - .TieNS)
                    CurXSurveys(CurveID).TieEW = GStartPoint.EW - (.XSurvey(0).EW - .TieEW)
                End With
                CurXSurveys(CurveID).TieTVD = GStartPoint.TVD + CDbl(Me.rbGUpDown.Text)

                Dim NewNorth As Double = 0
                Dim NewEast As Double = 0

                ' The saved row holds the tie-in converted to true north, while the in-memory tie
                ' stays local.
                SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
                SurvinfoTableAdapter.ClearBeforeFill = True
                SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, CurveID)
                If DataSet_Target.survinfo.Rows.Count > 0 Then
                    With DataSet_Target.survinfo.Rows(0)
                        ConvertLocalTieInToTrueNorth(CurProject.NorthRef, 0, 0, CurXSurveys(CurveID).TieEW, CurXSurveys(CurveID).TieNS, CurProject.Convergence, 0, 0, NewEast, NewNorth)
                        .Item("TIE_IN_NS") = NewNorth
                        .Item("TIE_IN_EW") = NewEast
                        .Item("TIE_IN_TVD") = GStartPoint.TVD + CDbl(Me.rbGUpDown.Text)
                        SurvinfoTableAdapter.Update(DataSet_Target.survinfo)
                    End With
                End If
                ' The survey is reread and reloaded from the saved data before the target plane is
                ' rebuilt for it.
                Call ReadAndUpdateSurvey(CurveID, -1)
                Call GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, CurveID, False, True, True, True, False)
                CreateTargetPlaneForTL(CurveID)
                ' Renders once at currentMD minus 10 and again at the restored value, so the view
                ' is drawn at a different position before returning; skipped at 10 or less.
                If currentMD > 10 Then
                    currentMD -= 10
                    RenderTV(TypeCallRenderTV.DeleteCurve, True)
                    currentMD += 10
                    RenderTV(TypeCallRenderTV.DeleteCurve, True)
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            ' Runs whether the update finished, exited early or failed.
            RenderTV(TypeCallRenderTV.DeleteCurve, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds or updates the target plane, then the PBHL cylinder, for a line; the two steps are in
    ''' separate Try blocks so a failure in the first does not skip the second.
    ''' </summary>
    Public Sub CreateTargetPlaneForTL(WellID As Integer)
        Dim dblTieNS As Double
        Dim dblTieEW As Double

        Try
            Dim IndexBT As Integer = 0
            ' When the search returns True a new plane is created; otherwise IndTarget is pointed
            ' at the found entry and CreateTargetPlane is called with its last argument True.
            Dim blnSearchTargetPlane As Boolean = SearchTargetPlaneTL(WellID, IndexBT)
            If blnSearchTargetPlane Then
                IndexBT = CreateTargetPlane(False, False, True, WellID, 0, "", False, 0, 0, 0, -9999.9999, -9999.9999, 1000, 0, False)
            Else
                IndTarget = XTARGETS(IndexBT).Index
                IndexBT = CreateTargetPlane(False, False, True, WellID, 0, "", False, 0, 0, 0, -9999.9999, -9999.9999, 1000, 0, True)

            End If
            If XTARGETS.Item(IndexBT) IsNot Nothing Then
                If Not chkBoxTargets(XTARGETS.Item(IndexBT).Index) Is Nothing Then
                    chkBoxTargets(XTARGETS.Item(IndexBT).Index).Checked = True
                End If
                ' The plane is drawn on the charts now: the end cylinder made next takes the one target the next frame draws.
                indexTargetNeedProcessed = XTARGETS.Item(IndexBT).Index
                DrawAllTargetsOnCharts()
            End If
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
        Try
            Dim indexpbhl As Integer = 0
            Dim blnSearchPBHL As Boolean = SearchPBHLForTL(WellID, indexpbhl)
            Dim sidePBHL As Integer = 0
            ' The PBHL target belongs to the line's root plan; a missing, deleted or rootless
            ' curve gets no cylinder.
            If WellID <> -1 AndAlso CurXSurveys.IsContain(WellID) AndAlso Not CurXSurveys(CStr(WellID)).IsDeleted Then
                sidePBHL = CurXSurveys(CStr(WellID)).RootPlanID
            Else
                sidePBHL = 0
            End If
            If sidePBHL = 0 Then Exit Sub
            ' At least two stations are needed because the cylinder length is the last station
            ' step.
            If CurXSurveys(CStr(WellID)).XSurvey.Count > 1 Then

                Dim targetSurvey As Survey = CurXSurveys(CStr(WellID)).XSurvey.Item(CurXSurveys(CStr(WellID)).XSurvey.Count - 1)
                ' The radius is the proposal sight's size, 50 until the sight editor saves another.
                Dim radius As Double = CDbl(GetSetting(strAppName, "FrmMakeCircle", "optSizePro", "50"))
                ' E.g. last MD 3000 and previous 2970 give a 30 long cylinder with Dis -15, half
                ' its length back from the end.
                Dim StepD As Double = targetSurvey.MD - CurXSurveys(CStr(WellID)).XSurvey.Item(CurXSurveys(CStr(WellID)).XSurvey.Count - 2).MD
                Dim strAzm As Double
                ' A NorthRef of -1 keeps the azimuth as stored; any other value adds the project
                ' convergence.
                If CurProject.NorthRef = -1 Then
                    strAzm = targetSurvey.Azm
                Else
                    strAzm = targetSurvey.Azm + CurProject.Convergence
                End If
                ' The dip is measured from straight down: inclination 90 gives 90 and inclination
                ' 0 gives 180.
                Dim strDip As Double = 180 - targetSurvey.Inc
                Dim Dis As Double = -StepD / 2
                Dim WT_TVD As Double = targetSurvey.TVD - CurXSurveys(CStr(WellID)).RefTVDtosubsea
                ' The position is the last station turned to grid north and shifted by the project
                ' origin, with TVD taken relative to the curve's subsea reference.
                ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0#, 0#, targetSurvey.EW, targetSurvey.NS, CurProject.Convergence, 0, 0, dblTieEW, dblTieNS)
                Dim WT_EW As Double = dblTieEW + CurProject.OriginEasting
                Dim WT_NS As Double = dblTieNS + CurProject.OriginNorthing
                targetSurvey = Nothing
                ' A True search result creates a new cylinder; otherwise the found target is
                ' loaded as current and modified in place.
                If blnSearchPBHL Then
                    indexpbhl = CreateNewTargetForProposal("PBHL Target", "CYLINDER", "", -1, -1, StepD, 60, radius, 0, strDip, strAzm, WT_EW, WT_NS, WT_TVD, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, sidePBHL, Dis)
                Else
                    IndTarget = XTARGETS(indexpbhl).Index
                    GetCurrentTargetInfo(XTARGETS(IndTarget).TargetInfo, False)
                    indexpbhl = ModifyNormalTarget(sidePBHL, WT_EW, WT_NS, WT_TVD, strAzm, strDip, Dis, StepD, 0, 0)
                End If
                ' A valid target is checked, made first and queued for processing, with LoopTime
                ' reset to 0.
                If indexpbhl > 0 AndAlso XTARGETS.IsContain(indexpbhl) AndAlso Not chkBoxTargets(XTARGETS.Item(CStr(indexpbhl)).Index) Is Nothing Then
                    chkBoxTargets(XTARGETS.Item(CStr(indexpbhl)).Index).Checked = True
                    IndTarget = XTARGETS.Item(CStr(indexpbhl)).Index
                    Call SetFirstTarget()
                    indexTargetNeedProcessed = IndTarget
                    LoopTime = 0
                End If
            End If


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Create PBHL Target for Target Line")
        End Try
    End Sub


    Private Sub cmbSpeed_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSpeed.SelectedIndexChanged
        ' Changes are ignored while the form loads or when the text does not start with a number.
        If blnForm3DLoading Then Exit Sub
        Dim speed As String = cmbSpeed.Text
        Dim splStr() As String = speed.Split(New Char() {" "c})
        If Not IsNumeric(splStr(0)) Then
            Exit Sub
        End If
        LT_Viewer.txtSpeed = speed
        ' The number before the first space is scaled to seconds by the unit word, e.g. "2 min"
        ' gives 120 and "1 day" gives 86400; text with no known unit leaves selectedSpeed
        ' unchanged, though txtSpeed was already set.
        Dim num As Integer = CInt(splStr(0))
        If speed.Contains("sec") Then
            selectedSpeed = num
        ElseIf speed.Contains("min") Then
            selectedSpeed = 60 * num
        ElseIf speed.Contains("hour") Then
            selectedSpeed = 60 * 60 * num
        ElseIf speed.Contains("day") Then
            selectedSpeed = 60 * 60 * 24 * num
        End If
        LT_Viewer.speedInterval = selectedSpeed
    End Sub
    Public Sub CheckMinMaxCurrentTime()
        Try
            ' The flag stays true for the whole update and is cleared in Finally, even when an
            ' exception is thrown.
            blnUpdatingCurrentTime = True
            ' The picker range is widened first so the new bounds below can be set in either order
            ' without MinDate exceeding MaxDate.
            DateTimePicker1.MaxDate = New DateTime(3000, 12, 31)
            DateTimePicker1.MinDate = New DateTime(1953, 1, 2)
            ' While the current time still has the default's year and month, it is reset to two
            ' days before the log's end, or to the log's start when the window is shorter; e.g. a
            ' one-day window gives the start.
            If LT_Viewer.currentTime.Year = LT_Viewer.DefaultTime.Year AndAlso LT_Viewer.currentTime.Month = LT_Viewer.DefaultTime.Month Then
                LT_Viewer.maxTimeLog = LT_Viewer.curMaxDate.ToLocalTime
                LT_Viewer.minTimeLog = LT_Viewer.curMinDate.ToLocalTime
                Dim oldTime As DateTime = LT_Viewer.maxTimeLog.AddDays(-2)
                If oldTime > LT_Viewer.minTimeLog Then
                    LT_Viewer.currentTime = oldTime
                Else
                    LT_Viewer.currentTime = LT_Viewer.minTimeLog
                End If
            End If
            DateTimePicker1.MaxDate = LT_Viewer.maxTimeLog
            DateTimePicker1.MinDate = LT_Viewer.minTimeLog
            ' The current time is clamped into the log window before it is shown, since the picker
            ' rejects values outside its range.
            If LT_Viewer.currentTime > LT_Viewer.maxTimeLog Then LT_Viewer.currentTime = LT_Viewer.maxTimeLog
            If LT_Viewer.currentTime < LT_Viewer.minTimeLog Then LT_Viewer.currentTime = LT_Viewer.minTimeLog
            DateTimePicker1.Value = LT_Viewer.currentTime
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckMinMaxCurrentTime")
        Finally
            blnUpdatingCurrentTime = False
        End Try
    End Sub
End Class
