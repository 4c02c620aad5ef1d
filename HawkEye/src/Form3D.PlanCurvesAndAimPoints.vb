Imports Surveys

' Form3D: plan curves from tblWellPlanning, curve editing and the NAV aim-point projections.
Partial Public Class Form3D

    ''' <summary>Rebuilds plan curve IndexCurve from the rows of tblWellPlanning, in table order (IndexRow counts the rows within a section).</summary>
    Public Sub BuildXPlans(ByVal IndexCurve As Integer)
        If IndexCurve = -1 OrElse Not CurXSurveys.IsContain(IndexCurve) Then Exit Sub
        Dim key As String = CStr(IndexCurve), known As Boolean = curXPlans.IsContain(key)
        If known Then ClearXPlans(IndexCurve)
        Dim plan As XSurv = If(known, curXPlans(key), New XSurv)
        CurXSurveys(CStr(IndexCurve)).CopyProperties(plan, False)
        plan.XSurvey = New SurveyCollection
        For Each row As DataRow In DataSet_Target.tblWellPlanning.Select()
            plan.AddRow(CDbl(row("MD")), CDbl(row("Inc")), CDbl(row("Azm")), 0, CStr(row("ProjectionType")), "", "")
        Next
        If plan.XSurvey.Count = 0 Then Exit Sub
        Dim first As DataRow = DataSet_Target.tblWellPlanning.Select()(0)
        plan.TieTVD = CDbl(first("TVD")) : plan.TieNS = CDbl(first("NS")) : plan.TieEW = CDbl(first("EW"))
        Xsurveycalculation(0, plan, plan.XSurvey.Count - 1, False, True)
        If Not known Then curXPlans.Add(plan, key)
        ActivateRenderTV()
    End Sub

    ''' <summary>Recalculates the plan rows from their MD, Inc and Azm, saves them and rebuilds the plan curve.</summary>
    Public Sub ModifyPlanning()
        If indexProposalCurve = -1 OrElse DataSet_Target.tblWellPlanning.Rows.Count = 0 Then Exit Sub
        BuildXPlans(indexProposalCurve)
        If Not curXPlans.IsContain(CStr(indexProposalCurve)) Then Exit Sub
        Dim plan As XSurv = curXPlans(CStr(indexProposalCurve)), rows() As DataRow = DataSet_Target.tblWellPlanning.Select()
        For i = 0 To rows.Length - 1
            With plan.XSurvey(i)
                rows(i)("TVD") = .TVD : rows(i)("NS") = .NS : rows(i)("EW") = .EW : rows(i)("DLS") = .DLS
                rows(i)("Easting") = .Easting : rows(i)("Northing") = .Northing
                rows(i)("DeltaMD") = If(i = 0, 0, .MD - plan.XSurvey(i - 1).MD)
            End With
        Next
        TblWellPlanningBindingSource.EndEdit()
        TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
        FillProposalCurveFromProjection(indexProposalCurve, 0, False, True, False, True)
    End Sub

    ''' <summary>Hides the plan curves and empties the plan rows.</summary>
    Public Sub CleanPlanCurve()
        CleancurXPlans()
        curXPlans.Clear()
        DataSet_Target.tblWellPlanning.Clear()
    End Sub

    Public Sub SetInterfaceForWellPlanningMode()
        Dim blnFieldOnly As Boolean = False
        LT_Viewer.CheckSecurity(3, blnFieldOnly)
        grpWellPlanningMode.Visible = Not blnFieldOnly
        grpWellPlanning.Visible = Not blnFieldOnly AndAlso indexProposalCurve <> -1
        EnableWellPlanningControls(indexProposalCurve = -1)
        If indexProposalCurve <> -1 Then LoadWellPlanning(indexProposalCurve)
    End Sub

    ''' <summary>
    ''' Curve IndexCurve takes the stations of projection IndexProj from its tie-in (of the plan
    ''' when 0: the whole curve); blnAppendOnly keeps the curve's stations and adds only deeper ones.
    ''' blnSaveToTable writes the curve to the survey table.
    ''' </summary>
    Public Sub FillProposalCurveFromProjection(ByVal IndexCurve As Integer, ByVal IndexProj As Integer, ByVal blnAppendOnly As Boolean,
                                              ByVal blnRender As Boolean, ByVal blnKeepProjection As Boolean, ByVal blnSaveToTable As Boolean)
        Dim source As XSurv = Nothing
        If IndexProj = 0 Then
            If curXPlans.IsContain(CStr(IndexCurve)) Then source = curXPlans(CStr(IndexCurve))
        ElseIf curXProjections.IsContain(IndexProj) Then
            source = curXProjections(IndexProj)
        End If
        If source Is Nothing OrElse source.XSurvey.Count < 2 OrElse Not CurXSurveys.IsContain(IndexCurve) Then Exit Sub
        Dim curve As XSurv = CurXSurveys(CStr(IndexCurve)), tieMD As Double = source.XSurvey(0).MD
        If Not blnAppendOnly Then curve.XSurvey.RemoveAll(Function(x) IndexProj = 0 OrElse x.MD > tieMD + 0.001)
        Dim lastMD As Double = If(curve.XSurvey.Count = 0, Double.MinValue, curve.XSurvey(curve.XSurvey.Count - 1).MD)
        For Each s As Survey In source.XSurvey
            If s.MD > lastMD + 0.001 Then curve.AddRow(s.MD, s.Inc, s.Azm, 0, If(IndexProj = 0, s.Type, "PROJ"), "", "")
        Next
        Xsurveycalculation(0, curve, curve.XSurvey.Count - 1, True, True)
        curve.IsModified = True
        If blnSaveToTable Then SaveSurveysForCurve(IndexCurve)
        If Not blnKeepProjection AndAlso IndexProj <> 0 Then CleanProjection(IndexProj)
        If blnRender Then ActivateRenderTV()
    End Sub

    ''' <summary>As FillProposalCurveFromProjection, without the survey table (the caller saves).</summary>
    Public Sub FillCurveFromProjDontUseSurvey(ByVal IndexCurve As Integer, ByVal IndexProj As Integer, ByVal blnAppendOnly As Boolean,
                                             ByVal blnRender As Boolean, ByVal blnKeepProjection As Boolean)
        FillProposalCurveFromProjection(IndexCurve, IndexProj, blnAppendOnly, blnRender, blnKeepProjection, False)
    End Sub

    ''' <summary>Curve IndexCurve takes the interpolated stations of the survey report.</summary>
    Public Sub FillProposalCurveFromInterpolate(ByVal IndexCurve As Integer, ByVal Stations As SurveyCollection, ByVal Comment As String)
        If Stations Is Nothing OrElse Stations.Count = 0 OrElse Not CurXSurveys.IsContain(CStr(IndexCurve)) Then Exit Sub
        With CurXSurveys(CStr(IndexCurve))
            .XSurvey.Clear()
            For Each s As Survey In Stations
                .AddRow(s.MD, s.Inc, s.Azm, 0, s.Type, If(Comment = "", s.Comment, Comment), "")
            Next
            Xsurveycalculation(0, CurXSurveys(CStr(IndexCurve)), .XSurvey.Count - 1, True, True)
            .IsModified = True
        End With
        SaveSurveysForCurve(IndexCurve)
    End Sub

    ''' <summary>The vertical section of every station of Curve along its VSP.</summary>
    Public Sub CalculateVS(ByVal Curve As XSurv)
        Dim a As Double = Curve.VSP * Math.PI / 180
        For Each s As Survey In Curve.XSurvey
            s.VS = s.NS * Math.Cos(a) + s.EW * Math.Sin(a) + Curve.VsRef
        Next
    End Sub

    ''' <summary>
    ''' The point of Curve at TVD: Scratch gets the stations up to it (its last station), FirstEquivIndex
    ''' the station before it. The search starts at LowIndex.
    ''' </summary>
    Public Sub xLookForTVD(ByVal LowIndex As Integer, ByRef FirstEquivIndex As Integer, ByVal Curve As XSurv, ByVal TVD As Double, ByVal Scratch As XSurv)
        Dim S As SurveyCollection = Curve.XSurvey
        If S.Count = 0 Then Exit Sub
        Dim i As Integer = Math.Max(0, LowIndex)
        Do While i < S.Count - 1 AndAlso Not (Math.Min(S(i).TVD, S(i + 1).TVD) <= TVD AndAlso TVD <= Math.Max(S(i).TVD, S(i + 1).TVD))
            i += 1
        Loop
        FirstEquivIndex = i
        Dim lo As Double = S(i).MD, hi As Double = If(i < S.Count - 1, S(i + 1).MD, S(i).MD), idx As Integer = i
        For k = 1 To 40
            Dim md As Double = (lo + hi) / 2
            xLookforMD(idx, Curve, md, Scratch)
            If (Scratch.XSurvey(Scratch.XSurvey.Count - 1).TVD < TVD) = (S(i).TVD <= TVD) Then lo = md Else hi = md
        Next
        xLookforMD(idx, Curve, (lo + hi) / 2, Scratch)
    End Sub

    ''' <summary>
    ''' Reads pasted rows "MD Inc Azm [TVD NS EW]" (tab, comma or space separated) into NewCurve, at
    ''' most MaxRows. A first row with TVD, NS and EW is the tie-in; with SkipText, rows that are not
    ''' numbers (headers) are passed over.
    ''' </summary>
    Public Sub SearchTieInAndFillData(ByVal Rows() As String, ByVal NewCurve As XSurv, ByRef blnTieInInList As Boolean,
                                      ByVal SkipText As Boolean, ByVal MaxRows As Integer)
        blnTieInInList = False
        For Each line In Rows
            If NewCurve.XSurvey.Count >= MaxRows Then Exit For
            Dim v() As String = line.Trim(Chr(10), " "c).Split({vbTab, ",", " "}, StringSplitOptions.RemoveEmptyEntries)
            If v.Length < 3 Then Continue For
            If Not (IsNumeric(v(0)) AndAlso IsNumeric(v(1)) AndAlso IsNumeric(v(2))) Then
                If SkipText Then Continue For Else Exit For
            End If
            If NewCurve.XSurvey.Count = 0 AndAlso v.Length >= 6 AndAlso IsNumeric(v(3)) AndAlso IsNumeric(v(4)) AndAlso IsNumeric(v(5)) Then
                NewCurve.TieTVD = CDbl(v(3)) : NewCurve.TieNS = CDbl(v(4)) : NewCurve.TieEW = CDbl(v(5))
                blnTieInInList = True
            End If
            NewCurve.AddRow(CDbl(v(0)), CDbl(v(1)), CDbl(v(2)), 0, "", "", "")
        Next
    End Sub

    ''' <summary>
    ''' The curves when none is remembered as open: the project's first survey and first proposal curve become the work
    ''' and plan curves; with no curve in the project, curve 1 at the project origin holding one vertical station.
    ''' </summary>
    Public Sub CreateDefaultXSurveys()
        If CurXSurveys.Count > 0 Then
            indexWorkCurve = -1 : indexProposalCurve = -1
            For i As Integer = 1 To CurXSurveys.Count
                If indexWorkCurve = -1 AndAlso CurXSurveys(i).SurveyType = "SURVEY" Then indexWorkCurve = CurXSurveys(i).SurveyID
                If indexProposalCurve = -1 AndAlso CurXSurveys(i).SurveyType = "PROPOSAL" Then indexProposalCurve = CurXSurveys(i).SurveyID
            Next
            indexCurrentCurve = If(indexWorkCurve <> -1, indexWorkCurve, indexProposalCurve)
            Exit Sub
        End If
        Dim curve As New XSurv
        InitiliazeXCurve(curve, CurProject.OriginEasting, CurProject.OriginNorthing, CurProject.OriginEasting, CurProject.OriginNorthing,
                         CurProject.NorthRef, 0, -Color.Blue.ToArgb, 0, 0, 0, 0, 0, 0, 0, 0, CurProject.RefTVDToMSL, "Default", 0)
        curve.SurveyID = "1" : curve.Well_ID = 1 : curve.SurveyType = "SURVEY"
        CurXSurveys.Clear()
        CurXSurveys.Add(curve, "1")
        indexCurrentCurve = 1
        indexWorkCurve = 1
        indexProposalCurve = -1
    End Sub

    ''' <summary>
    ''' A project with no saved view: its last structure opens as a saved view of it would, with the curves of its
    ''' slot; without a structure, the default curve, current and plan curves reset.
    ''' </summary>
    Public Sub ProcessWhenNoPreviousRecord(ByVal nodeToFill As Object)
        If CurProject.LastStructure > 0 AndAlso DataSet_Target.WinSURV3DSettings.Rows.Count > 0 Then
            CurProject.OpenedStructures = CStr(CurProject.LastStructure)
            DataSet_Target.WinSURV3DSettings.Rows(0)("OpenedStructures") = CurProject.OpenedStructures
            SearchProjectRecord(nodeToFill)
            Exit Sub
        End If
        CreateDefaultXSurveys()
        CleanPlanCurve()
        IndexOfLookAtProjection = 0
        If nodeToFill IsNot Nothing Then nodeToFill.Expanded = True
        ChangeCurCurve("SURVEY", True, True, True)
    End Sub

    ''' <summary>
    ''' The well path dialog: a new curve (tie-in TieNS/TieEW/TieTVD, first station FirstMD, -9999.9999999
    ''' for none) or the context curve. FromProjection fills the new curve from the look-at projection.
    ''' </summary>
    Public Sub AddNewOrEditCurrentCurve(ByVal blnAddNew As Boolean, ByVal TieNS As Double, ByVal TieEW As Double, ByVal TieTVD As Double,
                                        ByVal FirstMD As Double, ByVal FirstInc As Double, ByVal FirstAzm As Double,
                                        ByVal FromProjection As Boolean, ByVal blnRealTime As Boolean)
        NewSurveyListForm = New AddNewWellPath
        With NewSurveyListForm
            .blnAddNewCurve = blnAddNew
            .TieInNS = TieNS : .TieInEW = TieEW : .TieInTVD = TieTVD
            .FirstMD = FirstMD : .FirstInc = FirstInc : .FirstAzm = FirstAzm
            If blnRealTime Then .Text = "Retrieve Real Time Curve"
            If Not blnAddNew AndAlso CurXSurveys.IsContain(CStr(CurContextCurve)) Then
                .SearchSlotNode = False
                .InputSlotID = CurXSurveys(CStr(CurContextCurve)).SlotID
                .NewCurveID = CurContextCurve
            ElseIf FromProjection AndAlso curXProjections.IsContain(IndexOfLookAtProjection) Then
                With curXProjections(IndexOfLookAtProjection)
                    ' The file keeps tie-ins on true north.
                    ConvertLocalTieInToTrueNorth(CurProject.NorthRef, 0, 0, .TieEW, .TieNS, CurProject.Convergence, 0, 0, NewSurveyListForm.TieInEW, NewSurveyListForm.TieInNS)
                    NewSurveyListForm.TieInTVD = .TieTVD
                    NewSurveyListForm.FirstMD = .XSurvey(0).MD : NewSurveyListForm.FirstInc = .XSurvey(0).Inc : NewSurveyListForm.FirstAzm = .XSurvey(0).Azm
                End With
            End If
            If .ShowDialog() <> DialogResult.OK OrElse .NewCurveID = -1 Then Exit Sub
            If blnAddNew AndAlso FromProjection Then FillProposalCurveFromProjection(.NewCurveID, IndexOfLookAtProjection, True, True, False, True)
        End With
        ActivateRenderTV()
    End Sub

    ''' <summary>Inserts a station interpolated at the current MD into the work or proposal curve.</summary>
    Public Sub ShowInsertInterpolateSurvey(ByVal mnuItem As Object)
        Dim id As Integer = If(CStr(mnuItem.Name) = "mnuWorkInsertSurvey", indexWorkCurve, indexProposalCurve)
        If id = -1 OrElse Not CurXSurveys.IsContain(CStr(id)) Then Exit Sub
        Dim curve As XSurv = CurXSurveys(CStr(id)), md As Double = currentMD
        Dim answer As String = InputBox("MD of the new station:", "Insert Survey", Format(md, "0.00"))
        If answer = "" OrElse Not IsNumeric(answer) Then Exit Sub
        md = CDbl(answer)
        Dim low As Integer = 0, leg As New XSurv
        xLookforMD(low, curve, md, leg)
        If leg.XSurvey.Count < 2 OrElse md <= curve.XSurvey(0).MD OrElse md >= curve.XSurvey(curve.XSurvey.Count - 1).MD Then Exit Sub
        curve.InsertRow(low + 1, md, leg.XSurvey(1).Inc, leg.XSurvey(1).Azm, 0, "", "Interpolated")
        Xsurveycalculation(0, curve, curve.XSurvey.Count - 1, True, True)
        SaveSurveysForCurve(id)
        GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, id, False, True, False, True, False)
    End Sub

    ''' <summary>Distance along the hole from station Station of curve Curve to the picked point P (survey units).</summary>
    Public Function GetInfoForPoint(ByVal P As DxVBLibA.D3DVECTOR, ByVal Curve As Integer, ByVal Station As Integer) As Double
        Dim n, e, d As Double
        GetUnitVector(Surv_inc(Station, Curve), Surv_azm(Station, Curve), n, e, d)
        Dim along As Double = (P.z - Surv_AN(Station, Curve)) * n + (P.x - Surv_AE(Station, Curve)) * e + (-P.y - Surv_AD(Station, Curve)) * d
        Return Math.Max(0, Math.Min(along, Surv_md(Station + 1, Curve) - Surv_md(Station, Curve)))
    End Function

    ''' <summary>With a side track being added the look-at point stays on the curve it leaves (work or proposal).</summary>
    Public Sub ProcessLookAtPointWithAddSideTrack(ByRef WorkCurveTotStations As Long, ByRef ProposalCurveTotStations As Long)
        Dim id As Integer = If(curIndexCurveType = 2, indexProposalCurve, If(curIndexCurveType = 1, indexWorkCurve, indexCurrentCurve))
        If id = -1 OrElse Not CurXSurveys.IsContain(CStr(id)) Then Exit Sub
        With CurXSurveys(CStr(id)).XSurvey
            If .Count < 2 Then Exit Sub
            If curIndexCurveType = 2 Then ProposalCurveTotStations = .Count Else WorkCurveTotStations = .Count
            If currentMD >= .Item(.Count - 1).MD Then
                currentMD = .Item(.Count - 1).MD - 0.00001
                indexCurrentStation = .Count - 2
            ElseIf currentMD < .Item(0).MD Then
                currentMD = .Item(0).MD
                indexCurrentStation = 0
            End If
        End With
    End Sub

    ''' <summary>NAV: the aligned projection from the active plan's tie-in to the aim point V (scene units), arriving on Inc/Azm.</summary>
    Public Sub ShootAP_AlignedProjection(ByVal V As DxVBLibA.D3DVECTOR, ByVal Inc As Double, ByVal Azm As Double)
        With ClassProjection
            .Tar1TVD = -V.y / 0.05 + CurProject.RefTVDToMSL
            .Tar1NS = V.x / 0.05
            .Tar1EW = -V.z / 0.05
            .AlignIncProj = Inc
            .AlignAZMProj = Azm
        End With
        CreateXProjections(6, True, -1000, 0, 0, 0, 0, 0, False, True)
    End Sub

    ''' <summary>NAV: the horizontal projection landing at TVD on dip Inc towards Azm, strike Strike.</summary>
    Public Sub ShootAP_NBRProjection(ByVal TVD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal Strike As Double)
        With ClassProjection
            .HorzRKBTVDProj = TVD
            .HorzMaxDipProj = Inc
            .HorzMaxDipDir = Azm
            .HorzStrikeDir = Strike
        End With
        CreateXProjections(8, True, -1000, 0, 0, 0, 0, 0, False, True)
        If curXProjections.IsContain(8) AndAlso curXProjections(8).XSurvey.Count > 0 Then APMDonPlan = curXProjections(8).XSurvey(curXProjections(8).XSurvey.Count - 1).MD
    End Sub

    ''' <summary>
    ''' The NAV custom projection into CustomProjCurve: tie-in (TieInFlag 1 last work survey, else the
    ''' side-track MD), an optional nudge (type 1 DLS/TFO over NudgeDMD, 2 to NudgeINC/NudgeAzm),
    ''' a pre-hold, then at the backbone's DLS1/DLS2 a curve and hold to target 1 (its offsets, or
    ''' arriving on its inclination and azimuth), a post-hold and the extension. Returns the end's easting, northing and a message.
    ''' </summary>
    Public Function BuildCustomProjection(ByVal TieInFlag As Integer, ByVal SideTrackMD As Double, ByVal UseNudge As Boolean, ByVal NudgeType As Integer,
            ByVal NudgeDLS As Double, ByVal NudgeDMD As Double, ByVal NudgeTFO As Double, ByVal NudgeINC As Double, ByVal NudgeAzm As Double,
            ByVal PreHold As Double, ByVal DLS1_DLS2 As Boolean, ByVal Tangent As Double, ByVal PostHold As Double, ByVal Target1 As Integer,
            ByVal Targ1_UpDown As Double, ByVal Targ1_LeftRight As Double, ByVal Targ1DefinedAs As Boolean, ByVal Targ1Inc As Double,
            ByVal Targ1Azm As Double, ByVal TargAlignTo1 As Boolean, ByVal Target2 As Integer, ByVal Targ2_UpDown As Double,
            ByVal Targ2_LeftRight As Double, ByVal TotalExtension As Double, ByRef EndEasting As Double, ByRef EndNorthing As Double,
            ByRef Message As String) As Boolean
        If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) Then Message = "No work curve." : Return False
        Dim work As XSurv = CurXSurveys(indexWorkCurve), C As New XSurv, tit, tit1 As New XSurv, pos As Integer
        work.CopyProperties(C, False)
        If TieInFlag = 1 OrElse SideTrackMD <= 0 Then
            C.XSurvey.Add(work.XSurvey(work.XSurvey.Count - 1).Clone)
        Else
            Dim leg As New XSurv
            xLookforMD(0, work, SideTrackMD, leg)
            C.XSurvey.Add(leg.XSurvey(leg.XSurvey.Count - 1).Clone)
        End If
        If UseNudge Then QuijaBoard(C, If(NudgeType = 1, 1, 2), NudgeDLS, NudgeTFO, NudgeINC, NudgeAzm, NudgeDMD, tit, pos, tit1, 0, 0, 0)
        Dim last As Survey = C.XSurvey(C.XSurvey.Count - 1)
        If PreHold > 0 Then C.AddRow(last.MD + PreHold, last.Inc, last.Azm, 0, "", "") : Xsurveycalculation(0, C, C.XSurvey.Count - 1, False, True)
        Dim tvd, ns, ew As Double
        If Target1 = -1 Then
            If indexProposalCurve = -1 Then Message = "No target." : Return False
            With CurXSurveys(indexProposalCurve).XSurvey
                Dim t As Survey = .Item(.Count - 1)
                tvd = t.TVD : ns = t.NS : ew = t.EW
                If Not Targ1DefinedAs Then Targ1Inc = t.Inc : Targ1Azm = t.Azm
            End With
        ElseIf XTARGETS.IsContain(CStr(Target1)) Then
            With XTARGETS(CStr(Target1)).TargetInfo
                tvd = .TVD : ns = .NS : ew = .EW
            End With
        Else
            Message = "No target." : Return False
        End If
        GetOffsetCoordinates(tvd, ns, ew, Targ1Inc, Targ1Azm, Targ1_UpDown, Targ1_LeftRight, tvd, ns, ew)
        Dim tie As New XSurv : C.CopyProperties(tie, True)
        tie.XSurvey = New SurveyCollection From {C.XSurvey(C.XSurvey.Count - 1).Clone}
        Dim dls1 As Double = cntrlNAVManager.BackboneProperties.DLS1, dls2 As Double = If(DLS1_DLS2, dls1, cntrlNAVManager.BackboneProperties.DLS2)
        If TargAlignTo1 Then
            If Not AlignedProjection_DD(tie, dls1, dls2, tvd, ns, ew, Targ1Inc, Targ1Azm, Tangent, PostHold) Then Message = "No aligned solution." : Return False
        Else
            targetTVD(0) = tvd : targetNS(0) = ns : targetEW(0) = ew
            If xPROJECTDLS(dls1, tie, 0, tie, 0, 0, 20, 0, 0) = -1 Then Message = "The target can not be reached." : Return False
            TotalExtension += PostHold
        End If
        For i = 1 To tie.XSurvey.Count - 1
            C.AddRow(tie.XSurvey(i).MD, tie.XSurvey(i).Inc, tie.XSurvey(i).Azm, 0, "", "")
        Next
        last = C.XSurvey(C.XSurvey.Count - 1)
        If TotalExtension > 0 Then C.AddRow(last.MD + TotalExtension, last.Inc, last.Azm, 0, "", "")
        Xsurveycalculation(0, C, C.XSurvey.Count - 1, False, True)
        C.Curvename = "Custom Projection"
        CustomProjCurve = C
        last = C.XSurvey(C.XSurvey.Count - 1)
        EndEasting = last.Easting : EndNorthing = last.Northing
        Message = "MD " & Format(last.MD, "0.00") & " Inc " & Format(last.Inc, "0.00") & " Azm " & Format(last.Azm, "0.00")
        Return True
    End Function

    ''' <summary>The active plan (backbone) as ShootNewBackbone last set it, as a new NavBackbone row, read back by the NAV viewers.</summary>
    Public Sub SaveBackboneToDB()
        Dim now_ As Date = Now
        With curBackbone
            .ObjID = indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid
            .ProposalID = indexProposalCurve : .AppliedTime = now_ : .AppliedUser = UserID
        End With
        Dim conn As New SqlClient.SqlConnection(RTConnect)
        Try
            OpenSQL_Connection(conn)
            Using cmd As New SqlClient.SqlCommand("INSERT INTO NavBackbone (ID, objid, [TimeStamp], Properties, DDAcct) VALUES (@ID, @objid, @TimeStamp, @Properties, @DDAcct)", conn)
                cmd.Parameters.AddWithValue("@ID", "" & LT_Viewer.curJob.pdtID)
                cmd.Parameters.AddWithValue("@objid", curBackbone.ObjID)
                cmd.Parameters.AddWithValue("@TimeStamp", now_)
                cmd.Parameters.AddWithValue("@Properties", Newtonsoft.Json.JsonConvert.SerializeObject(curBackbone))
                cmd.Parameters.AddWithValue("@DDAcct", UserID)
                cmd.ExecuteNonQuery()
            End Using
            ' The viewer's own save is not loaded back as new data.
            LastBackboneTime = now_
        Finally
            CloseSQL_Connection(conn)
        End Try
    End Sub

    ''' <summary>The NAV curves to the database: virtual (VC), backbone (BC) and drill (DD) curve.</summary>
    Public Sub SaveSpecialNAVCurves()
        Dim h = QuickSurveyCalculator.HistoryVirtSurveys
        If h IsNot Nothing AndAlso h.Count > 0 Then
            UpdateNAVVirtualCurve_FastSerializedData(WriteFastSerializer(h, LT_Viewer.curJob.wellname, "Vcurve", "", True, False), True, h(h.Count - 1).MD)
        End If
        SaveBackboneToDB()
        SaveDataToNavDrillCurve()
    End Sub

    ''' <summary>Writes the virtual survey history as GetVirtSurveysFromFile reads it: "MD,TFO,DLS,mode" lines.</summary>
    Public Sub WriteHistoryVirSurveys()
        Dim h = QuickSurveyCalculator.HistoryVirtSurveys
        If h Is Nothing Then Exit Sub
        IO.Directory.CreateDirectory(LocalPath("C:\HawkEye\Data\"))
        Using w As New IO.StreamWriter(LocalPath("C:\HawkEye\Data\HistoryVirSurveys.csv"))
            For Each v In h
                Dim mode As String = If(v.SurveyMode = clsQuickSurvey.Survgenmode.Rotate, "Rotary", v.SurveyMode.ToString)
                w.Write(String.Join(",", {CStr(v.MD), CStr(v.TFO), CStr(v.DLS), mode}) & vbCrLf)
            Next
        End Using
    End Sub

    ''' <summary>Turns every curve of structure StructID on or off (SlotID 0) or those of one slot.</summary>
    Public Sub ProcessOnOffAllCurvesInSlot(ByVal blnVisible As Boolean, ByVal SlotID As Integer, ByVal StructID As Integer)
        For crv = 1 To CurXSurveys.Count
            With CurXSurveys(crv)
                If .IsDeleted OrElse .STRUCTID <> StructID OrElse (SlotID <> 0 AndAlso .SlotID <> SlotID) Then Continue For
                .plotflag = blnVisible
                If .CheckBoxCurve IsNot Nothing Then .CheckBoxCurve.Checked = blnVisible
            End With
        Next
    End Sub

    Public Sub OnOffAllCurves(ByVal blnVisible As Boolean, ByVal StructID As Integer)
        ProcessOnOffAllCurvesInSlot(blnVisible, 0, StructID)
    End Sub

    Sub RTMenuForWorkCurve(ByVal IsTree As Boolean, ByVal blnPasteOrAppend As Boolean, ByVal blnSaveProj As Boolean,
                           ByVal blnTurnOnComments As Boolean, ByVal blnSetWorkCurve As Boolean, ByVal blnAddSideTrack As Boolean,
                           ByVal blnDelete As Boolean, ByVal blnHide As Boolean)
        If intViewer = TypeUsage.Field Then Exit Sub
        mnuWorkSet.Visible = blnSetWorkCurve
        mnu2Hide.Visible = blnHide
        mnuWorkSaveProjection.Visible = blnSaveProj And User.AddCurve
        mnuAddWorkSurvey.Visible = User.ModifySurvey
        mnu2TurnOnComments.Visible = blnTurnOnComments
        mnu2AddAnno.Visible = Not IsTree And User.AddAnno
        mnu2AddSideTrack.Visible = blnAddSideTrack And User.AddSideTrackFromWork
        mnuWorkClearComments.Visible = User.WorkClearComments
        mnuWorkPaste.Visible = blnPasteOrAppend And User.ModifySurvey
        mnuWorkAppend.Visible = blnPasteOrAppend And User.ModifySurvey
        mnuDeleteWorkCurve.Visible = blnDelete And User.DeleteCurve
    End Sub
End Class
