Option Explicit On
Imports Surveys

Partial Public Module Proximity
    ''' <summary>The angle in degrees between the hole directions at two points.</summary>
    Public Function GetAngleFrom2Vectors(ByVal a As InfoStation, ByVal b As InfoStation) As Double
        Dim n1, e1, d1, n2, e2, d2 As Double
        GetUnitVector(a.Inc, a.Azm, n1, e1, d1)
        GetUnitVector(b.Inc, b.Azm, n2, e2, d2)
        Return Math.Acos(Math.Max(-1, Math.Min(1, n1 * n2 + e1 * e2 + d1 * d2))) / DTR
    End Function

    ''' <summary>The angle between the two curves of a least distance, at its two ends (0 when a curve is not loaded).</summary>
    Public Function GetAngleFrom2Vectors(ByVal m As mindist) As Double
        If Not CurXSurveys.IsContain(CStr(m.Fromcurve)) OrElse Not CurXSurveys.IsContain(CStr(m.ToCurve)) Then Return 0
        Dim a As New InfoStation, b As New InfoStation
        CalculateCurrentNED(True, m.MDFrom, 0, a, CurXSurveys(CStr(m.Fromcurve)).XSurvey, Nothing, True)
        CalculateCurrentNED(True, m.MDTo, 0, b, CurXSurveys(CStr(m.ToCurve)).XSurvey, Nothing, True)
        Return GetAngleFrom2Vectors(a, b)
    End Function

    ''' <summary>
    ''' Where the curves CurveStart to CurveEnd cross the plane through station CurStation of RefCurve,
    ''' square to the hole ("Normal") or level ("TVD"), within MaxScale: NormalDistRecs or TVDDistRecs,
    ''' with the offsets high side (ud) and right (lr), or north and east on the level plane.
    ''' </summary>
    Public Sub ShowIntersect(ByVal StartStation As Integer, ByVal RefCurve As Integer, ByVal CurStation As Integer, ByVal CurveStart As Integer,
                             ByVal CurveEnd As Integer, ByVal MaxScale As Double, ByVal Kind As String)
        If Not CurXSurveys.IsContain(CStr(RefCurve)) Then Exit Sub
        Dim refSv As SurveyCollection = CurXSurveys(CStr(RefCurve)).XSurvey
        If CurStation < Math.Max(0, StartStation) OrElse CurStation > refSv.Count - 1 Then Exit Sub
        Dim p As Survey = refSv(CurStation), recs As New List(Of DistRec)
        Dim t() As Double = {0, 0, 1}
        If Kind = "Normal" Then GetUnitVector(p.Inc, p.Azm, t(0), t(1), t(2))
        For id As Integer = CurveStart To CurveEnd
            If id = RefCurve OrElse Not CurXSurveys.IsContain(CStr(id)) Then Continue For
            Dim sv As SurveyCollection = CurXSurveys(CStr(id)).XSurvey
            For k As Integer = 1 To sv.Count - 1
                Dim a As Survey = sv(k - 1), b As Survey = sv(k)
                Dim fa As Double = Dot({a.NS - p.NS, a.EW - p.EW, a.TVD - p.TVD}, t), fb As Double = Dot({b.NS - p.NS, b.EW - p.EW, b.TVD - p.TVD}, t)
                If fa * fb > 0 OrElse fa = fb Then Continue For
                Dim f As Double = fa / (fa - fb)
                Dim dn As Double = a.NS + f * (b.NS - a.NS) - p.NS, de As Double = a.EW + f * (b.EW - a.EW) - p.EW, dv As Double = a.TVD + f * (b.TVD - a.TVD) - p.TVD
                Dim m As New mindist With {.distance = Math.Sqrt(dn * dn + de * de + dv * dv), .MDFrom = p.MD, .MDTo = a.MD + f * (b.MD - a.MD),
                                           .Fromcurve = RefCurve, .ToCurve = id, .TypeDist = Kind, .UD_NorthRef = dn, .LR_NorthRef = de, .FromInc = p.Inc, .FromAzm = p.Azm}
                If m.distance > MaxScale Then Continue For
                If Kind = "Normal" Then
                    Dim i As Double = p.Inc * DTR, az As Double = p.Azm * DTR
                    m.ud = dn * Math.Cos(i) * Math.Cos(az) + de * Math.Cos(i) * Math.Sin(az) - dv * Math.Sin(i)
                    m.lr = -dn * Math.Sin(az) + de * Math.Cos(az)
                Else
                    m.ud = dn : m.lr = de
                End If
                recs.Add(New DistRec With {.Info = m, .FromName = CurXSurveys(CStr(RefCurve)).Curvename, .ToName = CurXSurveys(CStr(id)).Curvename, .Typedist = Kind})
                Exit For
            Next
        Next
        If Kind = "Normal" Then NormalDistRecs = recs.ToArray Else TVDDistRecs = recs.ToArray
    End Sub
End Module
