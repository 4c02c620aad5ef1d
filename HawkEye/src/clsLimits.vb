Option Strict Off

''' <summary>
''' The NAV plans and their limits. The active plan (TargetCurve) runs from a start station to the target:
''' the proposal offset up/down and left/right, or the saved backbone target. It holds PreHold, curves at DLS1
''' towards the target, holds (BackboneTangent: the Tangent given, else the hold that reaches the target) and,
''' aligned, curves at DLS2 onto the target direction. The drill curve (DrillCurve) runs from a station of the
''' virtual or work curve straight to the bit and then at the motor yield onto the active plan (where that yield can't
''' end on it, at most half a turn toward its end, onto it or to where it comes nearest); a bit outside the
''' DD boundary window around the active plan is reported in BackboneandDrillCurveMessage.
''' </summary>
Public Module clsLimits
    Public Class BackboneProjection
        ''' <summary>End the active plan on the target's direction (a second curve) rather than only at its point.</summary>
        Public TargetLineAlign As Boolean = CBool(GetSetting(strAppName, "NAV", "TargetLineAlign", "True"))
    End Class
    Public BackboneProj As New BackboneProjection
    ''' <summary>The hold between the two curves of the last active plan.</summary>
    Public BackboneTangent As Double
    Private Const NoValue As Double = -9999.95

    Private Function V(ByVal Inc As Double, ByVal Azm As Double) As Double()
        Dim r() As Double = {0, 0, 0}
        GetUnitVector(Inc, Azm, r(0), r(1), r(2))
        Return r
    End Function
    Private Function Dot(ByVal a() As Double, ByVal b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function
    Private Function Comb(ByVal a() As Double, ByVal f As Double, ByVal b() As Double, Optional ByVal g As Double = 0, Optional ByVal c() As Double = Nothing) As Double()
        If c Is Nothing Then c = {0, 0, 0}
        Return {a(0) + f * b(0) + g * c(0), a(1) + f * b(1) + g * c(1), a(2) + f * b(2) + g * c(2)}
    End Function
    Private Sub IncAzm(ByVal u() As Double, ByRef Inc As Double, ByRef Azm As Double)
        Inc = Math.Acos(Math.Max(-1, Math.Min(1, u(2)))) * 180 / Math.PI
        Azm = (Math.Atan2(u(1), u(0)) * 180 / Math.PI + 360) Mod 360
    End Sub
    ''' <summary>Unit vectors of the high side and of the right of a hole direction (north, east, down).</summary>
    Private Sub Frame(ByVal Inc As Double, ByVal Azm As Double, ByRef High() As Double, ByRef Right() As Double)
        Dim i As Double = Inc * Math.PI / 180, a As Double = Azm * Math.PI / 180
        High = {Math.Cos(i) * Math.Cos(a), Math.Cos(i) * Math.Sin(a), -Math.Sin(i)}
        Right = {-Math.Sin(a), Math.Cos(a), 0}
    End Sub
    Private Function Radius(ByVal DLS As Double) As Double
        Return 180 / Math.PI * Whatunit() / DLS
    End Function

    ''' <summary>
    ''' A curve of radius R from P along T, then a hold to Q. Returns the dogleg (radians) of the curve, the plane N it
    ''' turns to, the direction U and length Hold of the hold, and whether Q is Reached within half a turn. Unreached, a Q
    ''' inside the turning circle is held straight for, and with Nearest the curve turns toward Q, at most half a turn,
    ''' to where it comes nearest Q, with no hold.
    ''' </summary>
    Private Function BuildHold(ByVal P() As Double, ByVal T() As Double, ByVal Q() As Double, ByVal R As Double, ByRef U() As Double, ByRef Hold As Double,
                               ByRef N() As Double, ByRef Reached As Boolean, Optional ByVal Nearest As Boolean = False) As Double
        Dim d() As Double = Comb(Q, -1, P)
        Dim a As Double = Dot(d, T)
        Dim w() As Double = Comb(d, -a, T)
        Dim pp As Double = Math.Sqrt(Dot(w, w))
        Dim K As Double = Math.Sqrt(a * a + (R - pp) ^ 2)
        Reached = pp < 0.000001 AndAlso a >= 0
        If pp < 0.000001 OrElse (K <= R AndAlso Not Nearest) Then
            U = T : Hold = Math.Max(a, 0) : Return 0
        End If
        N = Comb({0, 0, 0}, 1 / pp, w)
        Dim b As Double
        If K > R Then
            b = (Math.Asin(R / K) - Math.Atan2(R - pp, a) + 4 * Math.PI) Mod (2 * Math.PI)
            Reached = b <= Math.PI
        End If
        If Nearest AndAlso Not Reached Then
            b = Math.Atan2(a, R - pp)
            b = If(b < -Math.PI / 2, Math.PI, Math.Max(b, 0))
        End If
        U = Comb({0, 0, 0}, Math.Cos(b), T, Math.Sin(b), N)
        Dim E() As Double = Comb(Comb(P, R * Math.Sin(b), T), R * (1 - Math.Cos(b)), N)
        Hold = If(Reached, Dot(Comb(Q, -1, E), U), 0)
        Return b
    End Function

    ''' <summary>The first station of Curve at or below MD (the last one past its end).</summary>
    Private Function StationAt(ByVal Curve As XSurv, ByVal MD As Double) As Survey
        For Each s As Survey In Curve.XSurvey
            If s.MD >= MD Then Return s
        Next
        Return Curve.XSurvey(Curve.XSurvey.Count - 1)
    End Function

    ''' <summary>
    ''' Stations (MD, Inc, Azm) from a start at P along T: a curve of radius R1 and a hold onto Q (Tangent long where
    ''' one is given), then with Align a curve of radius R2 that ends at Q on direction TQ. Where R1 and R2 can't end
    ''' there, the curve only turns toward Q and holds onto it, or ends where it comes nearest Q.
    ''' </summary>
    Private Function PlanToPoint(ByVal MD As Double, ByVal P() As Double, ByVal T() As Double, ByVal Q() As Double, ByVal TQ() As Double,
                                 ByVal R1 As Double, ByVal R2 As Double, ByVal Align As Boolean, ByVal Tangent As Double, ByRef Hold As Double) As List(Of Double())
        Dim Aim() As Double = Q, U() As Double = T, N() As Double = T, b1 As Double, g As Double, L2 As Double, Reached As Boolean, Moved() As Double = {0, 0, 0}
        ' With Align the aim point moves back from Q by the second curve, which depends on the hold's
        ' direction: repeated, half a step at a time, until the aim settles.
        For k As Integer = 1 To If(Align, 60, 1)
            b1 = BuildHold(P, T, Aim, R1, U, Hold, N, Reached)
            If Not Align Then Exit For
            g = Math.Acos(Math.Max(-1, Math.Min(1, Dot(U, TQ))))
            L2 = R2 * g
            Dim rf As Double = If(g < 0.0000001, 1, 2 / g * Math.Tan(g / 2))
            Dim NewAim() As Double = Comb(Q, -L2 / 2 * rf, U, -L2 / 2 * rf, TQ)
            Moved = Comb(NewAim, -1, Aim)
            Aim = Comb(Aim, 0.5, Moved)
            If Dot(Moved, Moved) < 0.0001 Then Exit For
        Next
        ' The aligned curves end Moved away from Q: where the aim is not reached, or they end a foot or more off Q,
        ' the curve only turns toward Q.
        If Not Reached OrElse Dot(Moved, Moved) >= 1 Then
            b1 = BuildHold(P, T, Q, R1, U, Hold, N, Reached, True) : L2 = 0
        End If
        If Tangent > 0 Then Hold = Tangent
        Dim Out As New List(Of Double())
        Dim i, a As Double
        If b1 > Math.PI / 2 Then
            IncAzm(Comb({0, 0, 0}, Math.Cos(b1 / 2), T, Math.Sin(b1 / 2), N), i, a) : Out.Add({MD + R1 * b1 / 2, i, a})
        End If
        IncAzm(U, i, a)
        MD += R1 * b1 : Out.Add({MD, i, a})
        MD += Hold : Out.Add({MD, i, a})
        If Align AndAlso L2 > 0 Then
            IncAzm(TQ, i, a)
            MD += L2 : Out.Add({MD, i, a})
        End If
        Return Out
    End Function

    ''' <summary>A curve tied at the start station with the given stations, computed, on the proposal's references.</summary>
    Private Function NewCurve(ByVal Name As String, ByVal LineColor As Color, ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double,
                              ByVal TVD As Double, ByVal NS As Double, ByVal EW As Double, ByVal Stations As List(Of Double())) As XSurv
        Dim Ref As XSurv = CurXSurveys(If(indexProposalCurve <> -1 AndAlso CurXSurveys.IsContain(indexProposalCurve), indexProposalCurve, indexWorkCurve))
        Dim C As XSurv = Nothing
        InitiliazeXCurve(C, Ref.Easting, Ref.Northing, Ref.ReferenceEasting, Ref.ReferenceNorthing, Ref.NORTHREFERENCE, Ref.TieTVD, -LineColor.ToArgb,
                         Ref.Rkb, Ref.RKBTVD, MD, Inc, Azm, NS, EW, TVD, Ref.RefTVDtosubsea, Name, Ref.Subsea)
        For Each s As Double() In Stations
            If s(0) > C.XSurvey(C.XSurvey.Count - 1).MD + 0.001 Then C.AddRow(s(0), s(1), s(2), 0, "")
        Next
        Xsurveycalculation(1, C, C.XSurvey.Count - 1)
        Return C
    End Function

    ''' <summary>Shoots the active plan (TargetCurve) from the start station given; see the module's summary.</summary>
    Public Sub ShootActivePlan(ByVal Align As Boolean, ByVal DLS1 As Double, ByVal DLS2 As Double, ByVal PreHold As Double, ByVal Tangent As Double,
                               ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal TVD As Double, ByVal NS As Double, ByVal EW As Double,
                               ByVal UD As Double, ByVal LR As Double, ByVal UseBackboneTarget As Boolean, ByVal MDonPlan As Double)
        Try
            If indexProposalCurve = -1 OrElse Not CurXSurveys.IsContain(indexProposalCurve) OrElse DLS1 <= 0 Then Exit Sub
            Dim Plan As XSurv = CurXSurveys(indexProposalCurve)
            If Plan.XSurvey.Count < 2 Then Exit Sub
            Dim Q() As Double, TI, TA As Double
            If UseBackboneTarget AndAlso frm3D.curBackbone.TargetTVD <> NoValue Then
                Q = {frm3D.curBackbone.TargetNS, frm3D.curBackbone.TargetEW, frm3D.curBackbone.TargetTVD}
                TI = frm3D.curBackbone.TargetInc : TA = frm3D.curBackbone.TargetAzm
            Else
                Dim s As Survey = StationAt(Plan, If(MDonPlan <> NoValue, MDonPlan, Plan.XSurvey(Plan.XSurvey.Count - 1).MD))
                Dim H(), R() As Double
                Frame(s.Inc, s.Azm, H, R)
                Q = Comb(Comb({s.NS, s.EW, s.TVD}, UD, H), LR, R)
                TI = s.Inc : TA = s.Azm
            End If
            Dim T() As Double = V(Inc, Azm)
            Dim P() As Double = Comb({NS, EW, TVD}, PreHold, T)
            Dim Stations As New List(Of Double())
            If PreHold > 0 Then Stations.Add({MD + PreHold, Inc, Azm})
            Stations.AddRange(PlanToPoint(MD + PreHold, P, T, Q, V(TI, TA), Radius(DLS1), Radius(If(DLS2 > 0, DLS2, DLS1)), Align, Tangent, BackboneTangent))
            TargetCurve = NewCurve("Active Plan", Color.Magenta, MD, Inc, Azm, TVD, NS, EW, Stations)
            Dim Last As Survey = TargetCurve.XSurvey(TargetCurve.XSurvey.Count - 1)
            IncAtLastPointOnActivePlan = Last.Inc
            AzmAtLastPointOnActivePlan = Last.Azm
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex, "ShootActivePlan", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shoots the drill curve from the virtual survey at MD (the work curve's last survey when there is
    ''' none): straight to the bit, then at the motor yield onto the active plan, or toward its end where that yield
    ''' can't end on it (see PlanToPoint). Unless Reshoot, the curve is
    ''' kept while the start has not moved; from the real-time loop (Live) it is also kept while off bottom.
    ''' </summary>
    Public Sub CheckAndShootNewProj_NAV(ByVal OnBottom As Boolean, ByVal MD As Double, ByVal Reshoot As Boolean, ByVal Live As Boolean)
        If Live AndAlso Not OnBottom AndAlso DrillCurve IsNot Nothing Then Exit Sub
        Dim s As clsQuickSurvey = QuickSurveyCalculator.VirtualSurveys.LastOrDefault(Function(x) x.MD <= MD + 0.01)
        If s IsNot Nothing Then
            ShootDrillCurve(s.MD, s.INC, s.AZM, s.TVD, s.NS, s.EW, Reshoot)
        ElseIf indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
            ShootNewBackBoneCurve_NAV(MD, BackboneandDrillCurveMessage)
        End If
    End Sub

    ''' <summary>Shoots the drill curve from the work curve's station at MD; Message gets the window check.</summary>
    Public Sub ShootNewBackBoneCurve_NAV(ByVal MD As Double, ByRef Message As String)
        If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) OrElse CurXSurveys(indexWorkCurve).XSurvey.Count = 0 Then Exit Sub
        Dim s As Survey = StationAt(CurXSurveys(indexWorkCurve), MD)
        ShootDrillCurve(s.MD, s.Inc, s.Azm, s.TVD, s.NS, s.EW, True)
        Message = BackboneandDrillCurveMessage
    End Sub

    Private Sub ShootDrillCurve(ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal TVD As Double, ByVal NS As Double, ByVal EW As Double,
                                ByVal Reshoot As Boolean)
        Try
            If Not Reshoot AndAlso DrillCurve IsNot Nothing AndAlso DrillCurve.XSurvey.Count > 1 AndAlso Math.Abs(DrillCurve.XSurvey(0).MD - MD) < 0.01 Then Exit Sub
            Dim T() As Double = V(Inc, Azm)
            Dim Bit As Double = Math.Max(curNavHoleDepth - MD, 0)
            Dim P() As Double = Comb({NS, EW, TVD}, Bit, T)
            Dim Stations As New List(Of Double())
            If Bit > 0 Then Stations.Add({MD + Bit, Inc, Azm})
            BackboneandDrillCurveMessage = ""
            If TargetCurve IsNot Nothing AndAlso TargetCurve.XSurvey.Count > 1 AndAlso curNAVMotorYield > 0 Then
                Dim Last As Survey = TargetCurve.XSurvey(TargetCurve.XSurvey.Count - 1)
                Dim Hold As Double
                Stations.AddRange(PlanToPoint(MD + Bit, P, T, {Last.NS, Last.EW, Last.TVD}, V(Last.Inc, Last.Azm), Radius(curNAVMotorYield), Radius(curNAVMotorYield), True, 0, Hold))
                BackboneandDrillCurveMessage = WindowCheck(P, MD + Bit)
            End If
            DrillCurve = NewCurve("Drill Curve", Color.Orange, MD, Inc, Azm, TVD, NS, EW, Stations)
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex, "ShootDrillCurve", "")
        End Try
    End Sub

    ''' <summary>Where the bit P lies off the active plan at MD, when outside the DD boundary window (when one is set); else "".</summary>
    Private Function WindowCheck(ByVal P() As Double, ByVal MD As Double) As String
        Dim s As Survey = StationAt(TargetCurve, MD)
        Dim H(), R() As Double
        Frame(s.Inc, s.Azm, H, R)
        Dim d() As Double = Comb(P, -1, {s.NS, s.EW, s.TVD})
        Dim Up As Double = Dot(d, H), Rt As Double = Dot(d, R)
        With frmmodDD.DDEnvelope.DDBoundaryWindow
            If .Above + .Below + .Left + .Right = 0 Then Return ""
            If Up <= .Above AndAlso -Up <= .Below AndAlso -Rt <= .Left AndAlso Rt <= .Right Then Return ""
        End With
        Return "Bit at MD " & Format(MD, "0.0") & " is " & Format(Math.Abs(Up), "0.0") & If(Up >= 0, " above", " below") & " and " &
               Format(Math.Abs(Rt), "0.0") & If(Rt >= 0, " right", " left") & " of the active plan: outside the boundary window."
    End Function
End Module
