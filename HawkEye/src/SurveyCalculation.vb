Option Explicit On
Imports Surveys

''' <summary>
''' Survey arithmetic: minimum curvature over a course, the point at an MD, offsets from the hole,
''' and the arc (DLS) between two points.
''' </summary>
Partial Module GeneralModule

    Private Const RadPerDeg As Double = Math.PI / 180


    ''' <summary>
    ''' Minimum curvature over a course CL from (I1, A1) to (I2, A2), in degrees. Gives the changes
    ''' in north, east and TVD, and returns the dogleg in radians.
    ''' </summary>
    Public Function MinCurve(ByVal I1 As Double, ByVal A1 As Double, ByVal I2 As Double, ByVal A2 As Double, ByVal CL As Double,
                             ByRef dN As Double, ByRef dE As Double, ByRef dV As Double) As Double
        Dim i1r As Double = I1 * RadPerDeg, i2r As Double = I2 * RadPerDeg
        Dim a1r As Double = A1 * RadPerDeg, a2r As Double = A2 * RadPerDeg
        Dim c As Double = Math.Cos(i2r - i1r) - Math.Sin(i1r) * Math.Sin(i2r) * (1 - Math.Cos(a2r - a1r))
        Dim dogleg As Double = Math.Acos(Math.Max(-1, Math.Min(1, c)))
        Dim rf As Double = If(dogleg < 0.0000001, 1, 2 / dogleg * Math.Tan(dogleg / 2))
        dN = CL / 2 * (Math.Sin(i1r) * Math.Cos(a1r) + Math.Sin(i2r) * Math.Cos(a2r)) * rf
        dE = CL / 2 * (Math.Sin(i1r) * Math.Sin(a1r) + Math.Sin(i2r) * Math.Sin(a2r)) * rf
        dV = CL / 2 * (Math.Cos(i1r) + Math.Cos(i2r)) * rf
        Return dogleg
    End Function

    ''' <summary>Unit vector along the hole (north, east, down).</summary>
    Public Sub GetUnitVector(ByVal Inc As Double, ByVal Azm As Double, ByRef N As Double, ByRef E As Double, ByRef D As Double)
        N = Math.Sin(Inc * RadPerDeg) * Math.Cos(Azm * RadPerDeg)
        E = Math.Sin(Inc * RadPerDeg) * Math.Sin(Azm * RadPerDeg)
        D = Math.Cos(Inc * RadPerDeg)
    End Sub

    Private Function Azm360(ByVal Azm As Double) As Double
        NormalizeAzm(Azm)
        Return Azm
    End Function

    ''' <summary>
    ''' The point at MD on the stations, by minimum curvature between the stations either side
    ''' (straight on past the last one). Index comes back as the station at or above MD; the
    ''' search starts there unless blnFromStart. With blnFindAzm the inclination and azimuth are
    ''' those at MD, else those of that station.
    ''' </summary>
    Public Sub CalculateCurrentNED(ByVal blnFindAzm As Boolean, ByVal MD As Double, ByRef Index As Integer, ByRef Station As InfoStation,
                                   ByVal XSurvey As SurveyCollection, Optional ByVal Curve As XSurv = Nothing, Optional ByVal blnFromStart As Boolean = False)
        If Station Is Nothing Then Station = New InfoStation
        Station.Surv = Curve
        If XSurvey Is Nothing OrElse XSurvey.Count = 0 Then Exit Sub
        If blnFromStart OrElse Index < 0 OrElse Index > XSurvey.Count - 1 OrElse XSurvey(Index).MD > MD Then Index = 0
        Do While Index < XSurvey.Count - 1 AndAlso XSurvey(Index + 1).MD <= MD
            Index += 1
        Loop
        Dim p As Survey = XSurvey(Index)
        Dim inc As Double = p.Inc, azm As Double = p.Azm
        If MD > p.MD AndAlso Index < XSurvey.Count - 1 Then
            Dim s As Survey = XSurvey(Index + 1)
            Dim dN, dE, dV As Double
            Dim dogleg As Double = MinCurve(p.Inc, p.Azm, s.Inc, s.Azm, s.MD - p.MD, dN, dE, dV)
            Dim f As Double = (MD - p.MD) / (s.MD - p.MD)
            If dogleg < 0.0000001 Then
                inc = p.Inc + f * (s.Inc - p.Inc)
                azm = p.Azm
            Else
                ' the direction at MD turns in the plane of the arc
                Dim n1, e1, d1, n2, e2, d2 As Double
                GetUnitVector(p.Inc, p.Azm, n1, e1, d1)
                GetUnitVector(s.Inc, s.Azm, n2, e2, d2)
                Dim a As Double = Math.Sin((1 - f) * dogleg) / Math.Sin(dogleg), b As Double = Math.Sin(f * dogleg) / Math.Sin(dogleg)
                Dim n As Double = a * n1 + b * n2, e As Double = a * e1 + b * e2, d As Double = a * d1 + b * d2
                inc = Math.Acos(Math.Max(-1, Math.Min(1, d))) / RadPerDeg
                azm = If(Math.Abs(n) + Math.Abs(e) < 0.000000001, p.Azm, Azm360(Math.Atan2(e, n) / RadPerDeg))
            End If
        End If
        Dim sn, se, sd As Double
        MinCurve(p.Inc, p.Azm, inc, azm, MD - p.MD, sn, se, sd)
        With Station
            .MD = MD
            .NS = p.NS + sn : .EW = p.EW + se : .TVD = p.TVD + sd
            .Inc = If(blnFindAzm, inc, p.Inc)
            .Azm = If(blnFindAzm, azm, p.Azm)
            Dim q As Survey = XSurvey(Math.Min(Index + 1, XSurvey.Count - 1))
            .DLS = q.DLS : .TFO = q.TF
            .Subsea = .TVD - If(Curve Is Nothing, 0, Curve.Subsea)
        End With
    End Sub

    ''' <summary>A tie offset kept on true north, in the frame of the north reference NorthRef.</summary>
    Public Sub GetLocalTieInFromTrueNorth(ByVal NorthRef As Integer, ByVal RefX As Double, ByVal RefY As Double, ByVal X As Double,
                                          ByVal Y As Double, ByVal Convergence As Double, ByVal OffsetX As Double, ByVal OffsetY As Double,
                                          ByRef OutX As Double, ByRef OutY As Double)
        ' on grid north every azimuth loses the convergence; on true north nothing turns
        NorthRefXY(True, If(NorthRef = -1, 0, -1), RefX, RefY, X, Y, -Convergence, OffsetX, OffsetY, OutX, OutY)
    End Sub

    ''' <summary>
    ''' The point UD above (high side) and LR right of the hole at a station: its TVD, NS and EW.
    ''' </summary>
    Public Sub GetOffsetCoordinates(ByVal TVD As Double, ByVal NS As Double, ByVal EW As Double, ByVal Inc As Double, ByVal Azm As Double,
                                    ByVal UD As Double, ByVal LR As Double, ByRef OutTVD As Double, ByRef OutNS As Double, ByRef OutEW As Double)
        Dim i As Double = Inc * RadPerDeg, a As Double = Azm * RadPerDeg
        OutTVD = TVD - UD * Math.Sin(i)
        OutNS = NS + UD * Math.Cos(i) * Math.Cos(a) - LR * Math.Sin(a)
        OutEW = EW + UD * Math.Cos(i) * Math.Sin(a) + LR * Math.Cos(a)
    End Sub

    ''' <summary>
    ''' The offset (DN north, DE east, DV down) seen from a hole at Inc/Azm: UD above it (high side)
    ''' and LR right of it; the inverse of GetOffsetCoordinates.
    ''' </summary>
    Public Sub GetHighSideRight(ByVal DN As Double, ByVal DE As Double, ByVal DV As Double, ByVal Inc As Double, ByVal Azm As Double,
                                ByRef UD As Double, ByRef LR As Double)
        Dim i As Double = Inc * RadPerDeg, a As Double = Azm * RadPerDeg
        UD = DN * Math.Cos(i) * Math.Cos(a) + DE * Math.Cos(i) * Math.Sin(a) - DV * Math.Sin(i)
        LR = -DN * Math.Sin(a) + DE * Math.Cos(a)
    End Sub

    ''' <summary>DLS of the arc that leaves point 1 along (Inc, Azm) and passes through point 2.</summary>
    Public Function GetRMinFromCoordinates(ByVal TVD1 As Double, ByVal NS1 As Double, ByVal EW1 As Double, ByVal Inc As Double, ByVal Azm As Double,
                                           ByVal TVD2 As Double, ByVal NS2 As Double, ByVal EW2 As Double) As Double
        Dim tn, te, td As Double
        GetUnitVector(Inc, Azm, tn, te, td)
        Dim dn As Double = NS2 - NS1, de As Double = EW2 - EW1, dd As Double = TVD2 - TVD1
        Dim along As Double = dn * tn + de * te + dd * td
        Dim len2 As Double = dn * dn + de * de + dd * dd
        Dim across As Double = Math.Sqrt(Math.Max(0, len2 - along * along))
        If across < 0.000000001 Then Return 0
        Return 2 * across / len2 / RadPerDeg * Whatunit()
    End Function

    ''' <summary>The MD an arc from (I1, A1) to (I2, A2) takes at the given DLS.</summary>
    Public Function MDFromDLSSev(ByVal I1 As Double, ByVal A1 As Double, ByVal I2 As Double, ByVal A2 As Double, ByVal DLS As Double) As Double
        Dim dN, dE, dV As Double
        Return MinCurve(I1, A1, I2, A2, 1, dN, dE, dV) / RadPerDeg / DLS * Whatunit()
    End Function

End Module
