Option Explicit On
Imports Surveys
Imports DxVBLibA

''' <summary>
''' Anti-collision: least distances between curves and to points and targets, TVD and normal plane
''' distances, error ellipsoids from the station covariances, separation factors and critical
''' points. Points in D3DVECTOR are x east, y TVD, z north.
''' </summary>
Public Module Proximity
    Private Const DTR As Double = Math.PI / 180

    Public Structure line
        Public x1, y1, z1, x2, y2, z2 As Double
    End Structure

    ''' <summary>A least distance: the offset from the point on the curve measured (MDFrom) to the other (MDTo), high side (ud) and right (lr).</summary>
    Public Class mindist
        Public distance, ud, lr, MDFrom, MDTo, Angle, SP, FromInc, FromAzm As Double
        Public UD_NorthRef, LR_NorthRef, Rot_NorthRef, MajorAxis, MinorAxis, RotMaj As Double
        Public Fromcurve, ToCurve, intColor As Integer
        Public TypeDist As String = ""
        Public From, ToVector As D3DVECTOR
    End Class

    Public Structure NormalDist
        Public distance, ud, lr, ToMD As Double
    End Structure

    Public Structure DistRec
        Public Info As mindist
        Public FromName, ToName, Typedist As String
    End Structure

    Public TrueDistRecs() As DistRec
    Public NormalDistRecs() As DistRec
    Public TVDDistRecs() As DistRec
    Public TrueDistTargets() As DistRec
    Public QuickProximity(,,) As Double
    Public CrossingProximity(,,) As Double
    Public MaxScale As Double = 100
    Public RefSurvey, CompSurvey As SurveyCollection
    Public RefEDMInd, CompEMDInd As Integer

    ''' <summary>Shortest distance between two segments; sA and sB give the closest points as fractions along them.</summary>
    Public Function getShortestDistance(ByVal p1 As line, ByVal p2 As line, ByRef sA As Double, ByRef sB As Double) As Double
        Dim u() As Double = {p1.x2 - p1.x1, p1.y2 - p1.y1, p1.z2 - p1.z1}
        Dim v() As Double = {p2.x2 - p2.x1, p2.y2 - p2.y1, p2.z2 - p2.z1}
        Dim w() As Double = {p1.x1 - p2.x1, p1.y1 - p2.y1, p1.z1 - p2.z1}
        Dim a As Double = Dot(u, u), b As Double = Dot(u, v), c As Double = Dot(v, v), d As Double = Dot(u, w), e As Double = Dot(v, w)
        Dim den As Double = a * c - b * b
        sA = If(den < 0.000000000001, 0, Clamp((b * e - c * d) / den))
        sB = If(c < 0.000000000001, 0, (b * sA + e) / c)
        If sB < 0 OrElse sB > 1 Then
            sB = Clamp(sB)
            sA = If(a < 0.000000000001, 0, Clamp((b * sB - d) / a))
        End If
        Dim dx() As Double = {w(0) + sA * u(0) - sB * v(0), w(1) + sA * u(1) - sB * v(1), w(2) + sA * u(2) - sB * v(2)}
        Return Math.Sqrt(Dot(dx, dx))
    End Function

    Private Function Dot(ByVal a() As Double, ByVal b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function

    Private Function Clamp(ByVal x As Double) As Double
        Return Math.Max(0, Math.Min(1, x))
    End Function

    ''' <summary>
    ''' The nearest point of a curve's stations (north, east, TVD) to a point: MD, distance and
    ''' the offset of the point from it, high side (ud up) and right (lr), with their sign turned,
    ''' and the point on the curve (ToVector, x east, y TVD, z north).
    ''' </summary>
    Public Function NearestOnStations(ByVal sv As SurveyCollection, ByVal NS As Double, ByVal EW As Double, ByVal TVD As Double) As mindist
        Dim best As New mindist With {.distance = Double.MaxValue}
        For k As Integer = 0 To sv.Count - 1
            Dim a As Survey = sv(k), b As Survey = sv(Math.Min(k + 1, sv.Count - 1))
            Dim sA, sB As Double
            Dim d As Double = getShortestDistance(New line With {.x1 = NS, .y1 = TVD, .z1 = EW, .x2 = NS, .y2 = TVD, .z2 = EW},
                                                  New line With {.x1 = a.NS, .y1 = a.TVD, .z1 = a.EW, .x2 = b.NS, .y2 = b.TVD, .z2 = b.EW}, sA, sB)
            If d < best.distance Then
                best.distance = d
                best.MDTo = a.MD + sB * (b.MD - a.MD)
                Dim inc As Double = (a.Inc + sB * (b.Inc - a.Inc)) * DTR, azm As Double = a.Azm * DTR
                Dim dn As Double = NS - (a.NS + sB * (b.NS - a.NS)), de As Double = EW - (a.EW + sB * (b.EW - a.EW))
                Dim dv As Double = TVD - (a.TVD + sB * (b.TVD - a.TVD))
                best.ud = -(dn * Math.Cos(inc) * Math.Cos(azm) + de * Math.Cos(inc) * Math.Sin(azm) - dv * Math.Sin(inc))
                best.lr = -(-dn * Math.Sin(azm) + de * Math.Cos(azm))
                best.UD_NorthRef = dn : best.LR_NorthRef = de
                best.ToVector = New D3DVECTOR With {.x = CSng(EW - de), .y = CSng(TVD - dv), .z = CSng(NS - dn)}
            End If
        Next
        Return best
    End Function

    ''' <summary>The least distance from a point (x east, y TVD, z north) to a loaded curve.</summary>
    Public Function PointoCurve(ByVal CurveIndex As Integer, ByVal Point As D3DVECTOR) As mindist
        Dim m As mindist = NearestOnStations(CurXSurveys(CStr(CurveIndex)).XSurvey, Point.z, Point.x, Point.y)
        m.ToCurve = CurveIndex
        Return m
    End Function

    ''' <summary>
    ''' Where a well's curve first reaches the TVD of a point: the horizontal distance and offsets
    ''' (curve less point, north in ud, east in lr) and the MD there; IncAtTVD gets the inclination,
    ''' or stays as it was when the curve never reaches that TVD.
    ''' </summary>
    Public Sub GetTVDIntersectFromPoint(ByVal WellID As Integer, ByRef Dist As NormalDist, ByVal EW As Double, ByVal NS As Double, ByVal TVD As Double,
                                        ByRef IncAtTVD As Double)
        Dim sv As SurveyCollection = CurXSurveys(CStr(WellID)).XSurvey
        For k As Integer = 1 To sv.Count - 1
            Dim a As Survey = sv(k - 1), b As Survey = sv(k)
            If (a.TVD - TVD) * (b.TVD - TVD) > 0 OrElse a.TVD = b.TVD Then Continue For
            Dim f As Double = (TVD - a.TVD) / (b.TVD - a.TVD)
            Dist.ud = a.NS + f * (b.NS - a.NS) - NS
            Dist.lr = a.EW + f * (b.EW - a.EW) - EW
            Dist.distance = Math.Sqrt(Dist.ud ^ 2 + Dist.lr ^ 2)
            Dist.ToMD = a.MD + f * (b.MD - a.MD)
            IncAtTVD = a.Inc + f * (b.Inc - a.Inc)
            Exit Sub
        Next
    End Sub

    ''' <summary>The least distance from a target (x east, y TVD, z north) to a curve, kept in TrueDistTargets(TargetIndex).</summary>
    Public Sub TargetToCurve(ByVal SurveyID As String, ByVal Point As D3DVECTOR, ByVal TargetIndex As Integer, ByRef Distance As Double,
                             ByRef North As Double, ByRef East As Double)
        Dim curve As XSurv = CurXSurveys(CStr(SurveyID))
        Dim m As mindist = NearestOnStations(curve.XSurvey, Point.z, Point.x, Point.y)
        m.TypeDist = "True"
        Distance = m.distance : North = m.UD_NorthRef : East = m.LR_NorthRef
        If TrueDistTargets Is Nothing OrElse TrueDistTargets.Length <= TargetIndex Then ReDim Preserve TrueDistTargets(TargetIndex)
        TrueDistTargets(TargetIndex).Info = m
        TrueDistTargets(TargetIndex).Typedist = "True"
        TrueDistTargets(TargetIndex).ToName = curve.Curvename
    End Sub

    ''' <summary>
    ''' Eigenvalues (largest first) and unit eigenvectors of a covariance matrix, by Jacobi
    ''' rotations: pos along the largest, Major and Minor along the others; Ecc are the ratios
    ''' of the axes (sqrt of the eigenvalue ratios).
    ''' </summary>
    Public Sub GetEigenValuesAndVectors(ByVal c11 As Double, ByVal c22 As Double, ByVal c33 As Double, ByVal c12 As Double, ByVal c13 As Double,
                                        ByVal c23 As Double, ByRef l1 As Double, ByRef l2 As Double, ByRef l3 As Double, ByRef pos As D3DVECTOR,
                                        ByRef Major As D3DVECTOR, ByRef Minor As D3DVECTOR, ByRef Ecc12 As Double, ByRef Ecc13 As Double,
                                        ByRef Ecc23 As Double, Optional ByVal Calculate3DLines As Boolean = True)
        Dim a(,) As Double = {{c11, c12, c13}, {c12, c22, c23}, {c13, c23, c33}}
        Dim v(,) As Double = {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
        For sweep As Integer = 1 To 50
            Dim off As Double = Math.Abs(a(0, 1)) + Math.Abs(a(0, 2)) + Math.Abs(a(1, 2))
            If off < 0.000000000001 Then Exit For
            For p As Integer = 0 To 1
                For q As Integer = p + 1 To 2
                    If Math.Abs(a(p, q)) < 1.0E-300 Then Continue For
                    Dim th As Double = (a(q, q) - a(p, p)) / (2 * a(p, q))
                    Dim t As Double = Math.Sign(If(th = 0, 1, th)) / (Math.Abs(th) + Math.Sqrt(th * th + 1))
                    Dim c As Double = 1 / Math.Sqrt(t * t + 1), s As Double = t * c
                    For k As Integer = 0 To 2
                        Dim akp As Double = a(k, p), akq As Double = a(k, q)
                        a(k, p) = c * akp - s * akq : a(k, q) = s * akp + c * akq
                    Next
                    For k As Integer = 0 To 2
                        Dim apk As Double = a(p, k), aqk As Double = a(q, k)
                        a(p, k) = c * apk - s * aqk : a(q, k) = s * apk + c * aqk
                        Dim vkp As Double = v(k, p), vkq As Double = v(k, q)
                        v(k, p) = c * vkp - s * vkq : v(k, q) = s * vkp + c * vkq
                    Next
                Next
            Next
        Next
        Dim order() As Integer = {0, 1, 2}
        Array.Sort(New Double() {-a(0, 0), -a(1, 1), -a(2, 2)}, order)
        l1 = a(order(0), order(0)) : l2 = a(order(1), order(1)) : l3 = a(order(2), order(2))
        Dim vec = Function(j As Integer) New D3DVECTOR With {.x = CSng(v(0, j)), .y = CSng(v(1, j)), .z = CSng(v(2, j))}
        pos = vec(order(0)) : Major = vec(order(1)) : Minor = vec(order(2))
        Ecc12 = If(l1 > 0, Math.Sqrt(Math.Max(0, l2) / l1), 0)
        Ecc13 = If(l1 > 0, Math.Sqrt(Math.Max(0, l3) / l1), 0)
        Ecc23 = If(l2 > 0, Math.Sqrt(Math.Max(0, l3) / l2), 0)
    End Sub

    ''' <summary>Direction of an axis (x north, y east, z down): its azimuth (Rotation) and its angle from vertical (Tilt), in degrees.</summary>
    Public Sub GetEllipsoidIncAzm(ByVal Axis As D3DVECTOR, ByRef Rotation As Double, ByRef Tilt As Double)
        Dim h As Double = Math.Sqrt(CDbl(Axis.x) ^ 2 + CDbl(Axis.y) ^ 2)
        Rotation = If(h = 0, 0, Math.Atan2(Axis.y, Axis.x) / DTR)
        If Rotation < 0 Then Rotation += 360
        Tilt = Math.Atan2(h, Axis.z) / DTR
    End Sub

    ''' <summary>Radius of a station's error ellipsoid (Sigma2D standard deviations) along a unit direction (north, east, down).</summary>
    Public Function EllipsoidRadius(ByVal s As Survey, ByVal n As Double, ByVal e As Double, ByVal d As Double) As Double
        Dim q As Double = s.Covar11 * n * n + s.Covar22 * e * e + s.Covar33 * d * d + 2 * (s.Covar12 * n * e + s.Covar13 * n * d + s.Covar23 * e * d)
        Return Sigma2D * Math.Sqrt(Math.Max(0, q))
    End Function

    ''' <summary>
    ''' Separation factor of two stations: centre distance over the sum of the ellipsoid radii on
    ''' the line between them (Double.MaxValue when neither has an error).
    ''' </summary>
    Public Function SeparationFactor(ByVal a As Survey, ByVal b As Survey) As Double
        Dim dn As Double = b.NS - a.NS, de As Double = b.EW - a.EW, dv As Double = b.TVD - a.TVD
        Dim d As Double = Math.Sqrt(dn * dn + de * de + dv * dv)
        If d = 0 Then Return 0
        Dim r As Double = EllipsoidRadius(a, dn / d, de / d, dv / d) + EllipsoidRadius(b, dn / d, de / d, dv / d)
        Return If(r = 0, Double.MaxValue, d / r)
    End Function

    ''' <summary>True when a station of the reference comes to its nearest offset station with a separation factor below MaxSP.</summary>
    Public Function ScanAndCheckSP(ByVal Ref As SurveyCollection, ByVal Comp As SurveyCollection, ByVal RefIndex As Integer, ByVal CompIndex As Integer,
                                   ByVal MaxSP As Double) As Boolean
        RefSurvey = Ref : CompSurvey = Comp : RefEDMInd = RefIndex : CompEMDInd = CompIndex
        For Each a As Survey In Ref
            Dim near As Survey = Nothing, best As Double = Double.MaxValue
            For Each b As Survey In Comp
                Dim d As Double = (b.NS - a.NS) ^ 2 + (b.EW - a.EW) ^ 2 + (b.SubSea - a.SubSea) ^ 2
                If d < best Then best = d : near = b
            Next
            If near IsNot Nothing AndAlso SeparationFactor(a, near) < MaxSP Then Return True
        Next
        Return False
    End Function

    ''' <summary>Up/down and left/right of each station of the work curve from the plan, kept in the stations (Upordown, LeftorRight).</summary>
    Public Sub CalculateUDLRForGrid(ByVal WorkCurve As Integer, ByVal PlanCurve As Integer)
        If Not CurXSurveys.IsContain(WorkCurve) OrElse Not CurXSurveys.IsContain(PlanCurve) Then Exit Sub
        Dim plan As SurveyCollection = CurXSurveys(CStr(PlanCurve)).XSurvey
        For Each s As Survey In CurXSurveys(CStr(WorkCurve)).XSurvey
            Dim m As mindist = NearestOnStations(plan, s.NS, s.EW, s.TVD)
            s.Upordown = -m.ud
            s.LeftorRight = -m.lr
        Next
    End Sub

    ''' <summary>
    ''' The critical points of a curve: its first and last station and each station where the
    ''' dogleg severity or the toolface of the course changes, so every course between two of them
    ''' is one straight or circular section.
    ''' </summary>
    Public Sub GetCriticalPoints(ByVal InCurve As XSurv, ByRef CPCurve As XSurv)
        Dim sv As SurveyCollection = InCurve.XSurvey
        InCurve.CopyProperties(CPCurve, False)
        For i As Integer = 0 To sv.Count - 1
            Dim keep As Boolean = i = 0 OrElse i = sv.Count - 1
            If Not keep Then
                keep = Math.Abs(sv(i).DLS - sv(i + 1).DLS) > 0.01
                If Not keep AndAlso sv(i).DLS > 0.01 Then
                    Dim n1() As Double = Bend(sv(i - 1), sv(i)), n2() As Double = Bend(sv(i), sv(i + 1))
                    keep = Math.Abs(n1(0) - n2(0)) + Math.Abs(n1(1) - n2(1)) + Math.Abs(n1(2) - n2(2)) > 0.01
                End If
            End If
            If keep Then CPCurve.XSurvey.Add(sv(i).Clone)
        Next
        If CPCurve.XSurvey.Count > 1 Then Xsurveycalculation(1, CPCurve, CPCurve.XSurvey.Count - 1, True)
    End Sub

    ''' <summary>Unit normal of the plane a course turns in (zero for a straight one).</summary>
    Private Function Bend(ByVal a As Survey, ByVal b As Survey) As Double()
        Dim t1(2), t2(2) As Double
        GetUnitVector(a.Inc, a.Azm, t1(0), t1(1), t1(2))
        GetUnitVector(b.Inc, b.Azm, t2(0), t2(1), t2(2))
        Dim n() As Double = {t1(1) * t2(2) - t1(2) * t2(1), t1(2) * t2(0) - t1(0) * t2(2), t1(0) * t2(1) - t1(1) * t2(0)}
        Dim l As Double = Math.Sqrt(Dot(n, n))
        Return If(l < 0.0000001, New Double() {0, 0, 0}, {n(0) / l, n(1) / l, n(2) / l})
    End Function
End Module
