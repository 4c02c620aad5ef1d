Imports Surveys

' Form3D: the projections' own paths (Quija, slant, horizontal, multi-nudge) and their tie-ins.
Partial Public Class Form3D

    ''' <summary>Inclination and azimuth after Length along DLS (per 100 units) at tool face TFO.</summary>
    Private Sub StepDLSTFO(ByVal Inc As Double, ByVal Azm As Double, ByVal DLS As Double, ByVal TFO As Double, ByVal Length As Double,
                           ByRef Inc2 As Double, ByRef Azm2 As Double)
        Dim d2r As Double = Math.PI / 180, b As Double = DLS * Length / Whatunit() * d2r
        Dim i1 As Double = Inc * d2r, t As Double = TFO * d2r
        Inc2 = Math.Acos(Math.Max(-1, Math.Min(1, Math.Cos(i1) * Math.Cos(b) - Math.Sin(i1) * Math.Sin(b) * Math.Cos(t)))) / d2r
        Azm2 = Azm + Math.Atan2(Math.Tan(b) * Math.Sin(t), Math.Sin(i1) + Math.Tan(b) * Math.Cos(i1) * Math.Cos(t)) / d2r
        NormalizeAzm(Azm2)
    End Sub

    ''' <summary>
    ''' Appends to Curve from its last station: QuijaType 1 and 4 a DLS/TFO arc of CourseLength;
    ''' 2 an arc at DLS to Inc/Azm; 3 that arc then a hold to HoldTVD. A HoldMD above the end adds a
    ''' hold to it. Arcs are split in StationStep lengths when it is above 0. TitPoint gets the last
    ''' station, Position its index, TitPoint1 the station that ends the arc.
    ''' </summary>
    Public Sub QuijaBoard(ByVal Curve As XSurv, ByVal QuijaType As Integer, ByVal DLS As Double, ByVal TFO As Double, ByVal Inc As Double,
                          ByVal Azm As Double, ByVal CourseLength As Double, ByRef TitPoint As XSurv, ByRef Position As Integer,
                          ByRef TitPoint1 As XSurv, ByVal HoldTVD As Double, ByVal HoldMD As Double, ByVal StationStep As Double)
        If Curve.XSurvey.Count = 0 Then Exit Sub
        Dim last As Survey = Curve.XSurvey(Curve.XSurvey.Count - 1)
        Dim md As Double = last.MD, i1 As Double = last.Inc, a1 As Double = last.Azm, i2, a2 As Double
        If QuijaType = 1 OrElse QuijaType = 4 Then
            If CourseLength <= 0 Then Exit Sub
            Dim n As Integer = If(StationStep > 0, Math.Max(1, CInt(Math.Ceiling(CourseLength / StationStep))), 1)
            For k = 1 To n
                StepDLSTFO(last.Inc, last.Azm, DLS, TFO, CourseLength * k / n, i2, a2)
                Curve.AddRow(md + CourseLength * k / n, i2, a2, 0, "", "")
            Next
        ElseIf DLS > 0 Then
            Curve.AddRow(md + MDFromDLSSev(i1, a1, Inc, Azm, DLS), Inc, Azm, 0, "", "")
        End If
        Xsurveycalculation(0, Curve, Curve.XSurvey.Count - 1, False, True)
        last = Curve.XSurvey(Curve.XSurvey.Count - 1)
        TitPoint1 = New XSurv : TitPoint1.XSurvey.Add(last.Clone)
        If QuijaType = 3 AndAlso HoldTVD > last.TVD AndAlso last.Inc < 89.99 Then
            Curve.AddRow(last.MD + (HoldTVD - last.TVD) / Math.Cos(last.Inc * Math.PI / 180), last.Inc, last.Azm, 0, "", "")
        End If
        last = Curve.XSurvey(Curve.XSurvey.Count - 1)
        If HoldMD > last.MD Then Curve.AddRow(HoldMD, last.Inc, last.Azm, 0, "", "")
        Xsurveycalculation(0, Curve, Curve.XSurvey.Count - 1, False, True)
        Position = Curve.XSurvey.Count - 1
        TitPoint = New XSurv : TitPoint.XSurvey.Add(Curve.XSurvey(Position).Clone)
    End Sub

    ''' <summary>Projection 4 from its tie-in, by the Quija settings (QuijaTypeFlag 0: DLS/TFO for Q1MD, 1: to Q2INC/Q2AZM, 2: and hold to Q3TVD).</summary>
    Public Sub QuijaProjection()
        If Not curXProjections.IsContain(4) Then Exit Sub
        Dim tit, tit1 As New XSurv, pos As Integer
        With ClassProjection
            Select Case .QuijaTypeFlag
                Case 0 : QuijaBoard(curXProjections(4), 1, .Q1DLS, .Q1TFO, 0, 0, .Q1MD, tit, pos, tit1, 0, 0, 0)
                Case 1 : QuijaBoard(curXProjections(4), 2, .Q2DLS, 0, .Q2INC, .Q2AZM, 0, tit, pos, tit1, 0, 0, 0)
                Case Else : QuijaBoard(curXProjections(4), 3, .Q3DLS, 0, .Q2INC, .Q2AZM, 0, tit, pos, tit1, .Q3TVD, 0, 0)
            End Select
        End With
    End Sub

    ''' <summary>End TVD and distance along Azm of a build at DLS to Inc/Azm, then a hold to TVD.</summary>
    Private Function SlantReach(ByVal Tie As Survey, ByVal DLS As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal TVD As Double) As Double
        Dim L As Double = MDFromDLSSev(Tie.Inc, Tie.Azm, Inc, Azm, DLS), dN, dE, dV As Double
        MinCurve(Tie.Inc, Tie.Azm, Inc, Azm, L, dN, dE, dV)
        Dim a As Double = Azm * Math.PI / 180, h As Double = dN * Math.Cos(a) + dE * Math.Sin(a)
        If TVD > Tie.TVD + dV AndAlso Inc < 89.99 Then h += (TVD - Tie.TVD - dV) * Math.Tan(Inc * Math.PI / 180)
        Return h
    End Function

    ''' <summary>
    ''' Projection 5: build at SlantDLSProj to SlantAngleProj towards target 1, then hold to its TVD.
    ''' SlantSolveMode 1 solves the angle for the DLS, 0 the DLS for the angle.
    ''' </summary>
    Public Function SlantProjection(ByVal blnNoWarning As Boolean) As Boolean
        If Not curXProjections.IsContain(5) Then Return False
        Dim C As XSurv = curXProjections(5), tie As Survey = C.XSurvey(0)
        With ClassProjection
            Dim dN As Double = .Tar1NS - tie.NS, dE As Double = .Tar1EW - tie.EW, H As Double = Math.Sqrt(dN * dN + dE * dE)
            Dim azm As Double = Math.Atan2(dE, dN) * 180 / Math.PI
            NormalizeAzm(azm)
            Dim lo As Double = If(.SlantSolveMode = 1, 0.1, 0.05), hi As Double = If(.SlantSolveMode = 1, 89.9, 50), x As Double
            Dim f = Function(v As Double) If(.SlantSolveMode = 1, SlantReach(tie, .SlantDLSProj, v, azm, .Tar1TVD), SlantReach(tie, v, .SlantAngleProj, azm, .Tar1TVD)) - H
            ' The reach at the target TVD grows with the angle and with the DLS.
            If f(lo) > 0 OrElse f(hi) < 0 Then
                If Not blnNoWarning Then MessageBox.Show("No slant solution reaches the target.", "Slant Projection", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            For k = 1 To 60
                x = (lo + hi) / 2
                If f(x) < 0 Then lo = x Else hi = x
            Next
            If .SlantSolveMode = 1 Then .SlantAngleProj = x Else .SlantDLSProj = x
            Dim tit, tit1 As New XSurv, pos As Integer
            QuijaBoard(C, 3, .SlantDLSProj, 0, .SlantAngleProj, azm, 0, tit, pos, tit1, .Tar1TVD, 0, 0)
            tbtSlantDLS2.Text = Format(.SlantDLSProj, "0.00")
            tbtSlantAngle2.Text = Format(.SlantAngleProj, "0.00")
        End With
        Return True
    End Function

    ''' <summary>
    ''' Projection 8: lands at HorzRKBTVDProj (below the curve's RefTVDtosubsea) along the plane's dip
    ''' (HorzMaxDipProj from horizontal, towards HorzMaxDipDir) at the bit DLS, then runs HorExtension.
    ''' </summary>
    Public Sub HorizontalProjection()
        If Not curXProjections.IsContain(8) Then Exit Sub
        Dim C As XSurv = curXProjections(8), tie As Survey = C.XSurvey(C.XSurvey.Count - 1)
        Dim tit, tit1 As New XSurv, pos As Integer, dN, dE, dV As Double
        With ClassProjection
            Dim tvd As Double = .HorzRKBTVDProj + C.RefTVDtosubsea, inc As Double = 90 - .HorzMaxDipProj
            Dim dls As Double = If(.BitDLSProj > 0, .BitDLSProj, 3)
            Dim L As Double = MDFromDLSSev(tie.Inc, tie.Azm, inc, .HorzMaxDipDir, dls)
            MinCurve(tie.Inc, tie.Azm, inc, .HorzMaxDipDir, L, dN, dE, dV)
            ' A hold first when the build alone lands above the target TVD.
            If tie.TVD + dV < tvd AndAlso tie.Inc < 89.99 Then C.AddRow(tie.MD + (tvd - tie.TVD - dV) / Math.Cos(tie.Inc * Math.PI / 180), tie.Inc, tie.Azm, 0, "", "")
            Xsurveycalculation(0, C, C.XSurvey.Count - 1, False, True)
            QuijaBoard(C, 2, dls, 0, inc, .HorzMaxDipDir, 0, tit, pos, tit1, 0, C.XSurvey(C.XSurvey.Count - 1).MD + L + .HorExtension, 0)
        End With
    End Sub

    ''' <summary>Projection 10: the work curve's current multi-nudge, "length,DLS,TFO" sections split by ";".</summary>
    Public Sub MultiNudgeProjection()
        If Not curXProjections.IsContain(10) OrElse indexWorkCurve = -1 Then Exit Sub
        Dim nudges As String = CurXSurveys(indexWorkCurve).MultiNudge
        If String.IsNullOrEmpty(nudges) Then Exit Sub
        Dim tit, tit1 As New XSurv, pos As Integer, sections() As String = nudges.Split(";"c)
        For Each section In sections
            Dim v() As String = section.Split(","c)
            If v.Length >= 3 Then QuijaBoard(curXProjections(10), 1, CDbl(v(1)), CDbl(v(2)), 0, 0, CDbl(v(0)), tit, pos, tit1, 0, 0, 0)
        Next
        Dim n As Integer = curXProjections(10).XSurvey.Count
        ReDim arrMultiNudgeColor(n - 1, 1)
        For k = 0 To n - 1
            arrMultiNudgeColor(k, 0) = If(k Mod 2 = 0, Color.DarkRed, Color.Orange).ToArgb
            arrMultiNudgeColor(k, 1) = MaterialForMTF
        Next
    End Sub

    Public Sub TurnOffMultiNudge()
        LT_Viewer.TurnOnMultiNudge = False
        If curXProjections.IsContain(10) Then curXProjections(10).plotflag = False
        CleanProjection(10)
        If frmCompoundProjection.Visible Then frmCompoundProjection.Hide()
    End Sub

    ''' <summary>
    ''' Sets the tie-in stations of projection Index: the last station of curve IndexCurve, or the
    ''' start given. The bit (1), MD (2), TVD (3) and extension (9) projections get their next
    ''' station straight ahead; the others are solved from the tie-in.
    ''' </summary>
    Public Sub GetDataTableForXProjections(ByVal IndexCurve As Integer, ByVal Index As Integer, ByRef Stations As SurveyCollection,
                                           Optional ByVal StartMD As Double = -1000, Optional ByVal StartInc As Double = 0, Optional ByVal StartAzm As Double = 0)
        Dim tie As Survey
        If StartMD = -1000 Then
            tie = CurXSurveys(CStr(IndexCurve)).XSurvey(CurXSurveys(CStr(IndexCurve)).XSurvey.Count - 1).Clone
        Else
            tie = New Survey(StartMD, StartInc, StartAzm)
        End If
        tie.Type = "TIE"
        Stations.Clear()
        Stations.Add(tie)
        Dim ahead As Double
        With ClassProjection
            Select Case Index
                Case 1, 9 : ahead = .BittoSensorProj
                Case 2 : ahead = .StraightAddedProj
                Case 3 : If tie.Inc < 89.99 Then ahead = .TVDADDEDProj / Math.Cos(tie.Inc * Math.PI / 180)
                Case Else : Exit Sub
            End Select
        End With
        Stations.Add(New Survey(tie.MD + Math.Max(ahead, 0.01), tie.Inc, tie.Azm))
    End Sub

    ''' <summary>The tie-in: the work curve's last survey, or the point at APMDonPlan on the active plan (the proposal when there is none). MD -9999.95 means none.</summary>
    Public Sub GetTieInForActivePlan(ByVal blnFromLastSurvey As Boolean, ByRef MD As Double, ByRef Inc As Double, ByRef Azm As Double,
                                     ByRef TVD As Double, ByRef NS As Double, ByRef EW As Double)
        MD = -9999.95
        Dim curve As XSurv = Nothing
        If blnFromLastSurvey Then
            If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) Then curve = CurXSurveys(indexWorkCurve)
        ElseIf TargetCurve IsNot Nothing AndAlso TargetCurve.XSurvey.Count > 0 Then
            curve = TargetCurve
        ElseIf indexProposalCurve <> -1 AndAlso CurXSurveys.IsContain(indexProposalCurve) Then
            curve = CurXSurveys(indexProposalCurve)
        End If
        If curve Is Nothing OrElse curve.XSurvey.Count = 0 Then Exit Sub
        Dim s As Survey = curve.XSurvey(curve.XSurvey.Count - 1)
        If Not blnFromLastSurvey AndAlso APMDonPlan > curve.XSurvey(0).MD AndAlso APMDonPlan < s.MD Then
            Dim tmp As New XSurv
            xLookforMD(0, curve, APMDonPlan, tmp)
            If tmp.XSurvey.Count > 0 Then s = tmp.XSurvey(tmp.XSurvey.Count - 1)
        End If
        MD = s.MD : Inc = s.Inc : Azm = s.Azm : TVD = s.TVD : NS = s.NS : EW = s.EW
    End Sub

    ''' <summary>Slant projection with find-KOP: the KOP for KOPSlantInc, shown in the slant group.</summary>
    Public Function ProcessSlantKOP() As Boolean
        If ClassProjection.Target_1 < 0 Then
            MessageBox.Show("Please select the first target.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        CalculateKOP()
        LoadKOPFunction()
        Return KOPMD <> -9999.999999
    End Function

    ''' <summary>Shows the KOP found by CalculateKOP, or that none fits.</summary>
    Public Sub LoadKOPFunction()
        If KOPMD = -9999.999999 Then
            lblMainStatus.Text = "No KOP fits the slant angle and DLS."
        Else
            tbtSlantAngle2.Text = Format(KOPSlantInc, "0.00")
            tbtSlantDLS2.Text = Format(ClassProjection.SlantDLSProj, "0.00")
            lblMainStatus.Text = "KOP at MD " & Format(KOPMD, "0.00")
        End If
        RenderTV(0, True)
    End Sub

    ''' <summary>Find-KOP from a plan row: projection Index (5 slant, 6 aligned) with the row's DLS and inclination.</summary>
    Public Sub ProcessFindKOP(ByVal DLS As Double, ByVal Inc As Double, ByVal Index As Integer)
        If Index = 5 Then
            ClassProjection.SlantDLSProj = DLS
            KOPSlantInc = Inc
            CreateXProjections(5, True, -1000, 0, 0, 0, 0, 0, True, True)
        Else
            KOPAlignedInc = Inc
            ClassProjection.AlignDLS1Proj = DLS
            CreateXProjections(6, True, -1000, 0, 0, 0, 0, 0, True, True)
        End If
    End Sub

    Public Sub ChangetbtAlignedInc(ByVal blnEnabled As Boolean)
        tbtAlignedInc2.Enabled = blnEnabled
        tbtAlignAzm2.Enabled = blnEnabled
    End Sub

    Public Sub ProcessChkAlignToTarget2(ByVal sender As Object)
        Dim checked As Boolean = CType(sender, CheckBox).Checked
        ClassProjection.AligntoTarget2Flag = If(checked, 1, 0)
        If checked AndAlso ClassProjection.Target_2 < 0 Then
            MessageBox.Show("Please select the second target.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If Not checked Then
            ClassProjection.AlignExtensionNextTargetFlag = 0
            chkAlignExtensionNextTarget2.Checked = False
        End If
        chkAlignExtensionNextTarget2.Enabled = checked
        ChangetbtAlignedInc(checked AndAlso ClassProjection.AlignAutoFlag <> 0)
    End Sub
End Class
