Option Explicit On
Imports Surveys
Imports DxVBLibA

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
                    GetHighSideRight(dn, de, dv, p.Inc, p.Azm, m.ud, m.lr)
                Else
                    m.ud = dn : m.lr = de
                End If
                recs.Add(New DistRec With {.Info = m, .FromName = CurXSurveys(CStr(RefCurve)).Curvename, .ToName = CurXSurveys(CStr(id)).Curvename, .Typedist = Kind})
                Exit For
            Next
        Next
        If Kind = "Normal" Then NormalDistRecs = recs.ToArray Else TVDDistRecs = recs.ToArray
    End Sub

    ''' <summary>
    ''' The least distance from a point (north, east, TVD less Subsea) to a curve: the offset to it
    ''' high side (ud) and right (lr) of a hole at Inc/Azm (north and east at 0/0), ToVector on the
    ''' same datum, the ellipsoid radii on the line of station RefSt (R1) and of the curve's nearest
    ''' station (R2, that station in Near), and their separation factor (SP, 1000000 with no error).
    ''' </summary>
    Private Function Measure(ByVal PN As Double, ByVal PE As Double, ByVal PV As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal RefSt As Survey,
                             ByVal off As XSurv, ByRef R1 As Double, ByRef R2 As Double, Optional ByRef Near As Survey = Nothing) As mindist
        Dim m As mindist = NearestOnStations(off.XSurvey, PN, PE, PV + off.Subsea)
        m.ToVector.y -= CSng(off.Subsea)
        Dim dn As Double = -m.UD_NorthRef, de As Double = -m.LR_NorthRef, dv As Double = m.ToVector.y - PV
        GetHighSideRight(dn, de, dv, Inc, Azm, m.ud, m.lr)
        m.UD_NorthRef = dn : m.LR_NorthRef = de : m.FromInc = Inc : m.FromAzm = Azm
        m.From = New D3DVECTOR With {.x = CSng(PE), .y = CSng(PV), .z = CSng(PN)}
        m.ToCurve = off.Well_ID : m.intColor = off.LineColor
        Near = off.XSurvey.OrderBy(Function(x) Math.Abs(x.MD - m.MDTo)).First
        Dim d As Double = Math.Max(m.distance, 0.000001)
        R1 = EllipsoidRadius(RefSt, dn / d, de / d, dv / d) : R2 = EllipsoidRadius(Near, dn / d, de / d, dv / d)
        m.SP = If(R1 + R2 = 0, 1000000, m.distance / (R1 + R2))
        Return m
    End Function
End Module
