Option Strict Off
Imports Surveys

''' <summary>
''' Projection solutions by the minimum curvature method (Sawaryn and Thorogood, SPE 84246): a curve
''' and hold to a point, a curve, hold and curve to a point and direction. Positions are x east,
''' y north, z up.
''' </summary>
Public Module modSPE84246
    Public Structure SurvVector
        Public x, y, z As Double
    End Structure

    Public Structure SurvPoint
        Public PVector As SurvVector
        Public MD, INC, AZM As Double
    End Structure

    ''' <summary>Start and end of the hold of the last curve-hold-curve solution.</summary>
    Public StartVt, EndVt As SurvVector
    Private Const D2R As Double = Math.PI / 180

    ''' <summary>The changes in TVD, EW and NS along a straight line; returns its horizontal length.</summary>
    Public Function LineDeltas(ByVal Length As Double, ByVal Inc As Double, ByVal Azm As Double, ByRef dTVD As Double, ByRef dEW As Double, ByRef dNS As Double) As Double
        Dim n, e, d As Double
        GetUnitVector(Inc, Azm, n, e, d)
        dTVD = Length * d : dEW = Length * e : dNS = Length * n
        Return Length * Math.Sqrt(n * n + e * e)
    End Function

    Private Function Dir(ByVal Inc As Double, ByVal Azm As Double) As Double()
        Dim n, e, d As Double
        GetUnitVector(Inc, Azm, n, e, d)
        Return {n, e, d}
    End Function

    Private Function Dot(ByVal a() As Double, ByVal b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function

    ''' <summary>Inclination and azimuth of a (north, east, down) direction.</summary>
    Public Sub DirAngles(ByVal t() As Double, ByRef Inc As Double, ByRef Azm As Double)
        Dim l As Double = Math.Sqrt(Dot(t, t))
        Inc = Math.Acos(Math.Max(-1, Math.Min(1, t(2) / l))) / D2R
        Azm = If(Math.Abs(t(0)) + Math.Abs(t(1)) < 0.000000001, Azm, Math.Atan2(t(1), t(0)) / D2R)
        NormalizeAzm(Azm)
    End Sub

    ''' <summary>
    ''' Curve and hold from (N, E, D) along t1 at radius R to the point P: gives the dogleg Theta
    ''' (radians) of the curve, the hold direction T and its length L. False when P lies inside the turn.
    ''' </summary>
    Public Function CurveHold(ByVal P1() As Double, ByVal t1() As Double, ByVal P() As Double, ByVal R As Double,
                              ByRef Theta As Double, ByRef T() As Double, ByRef L As Double) As Boolean
        Dim dv() As Double = {P(0) - P1(0), P(1) - P1(1), P(2) - P1(2)}
        Dim a As Double = Dot(dv, t1)
        Dim nv() As Double = {dv(0) - a * t1(0), dv(1) - a * t1(1), dv(2) - a * t1(2)}
        Dim h As Double = Math.Sqrt(Dot(nv, nv))
        If h < 0.000001 Then
            Theta = 0 : T = t1 : L = a
            Return a >= 0
        End If
        For i As Integer = 0 To 2 : nv(i) /= h : Next
        Dim rho As Double = Math.Sqrt(a * a + (h - R) ^ 2)
        If rho < R Then Return False
        Theta = Math.Atan2(h - R, a) + Math.Asin(R / rho)
        If Theta < 0 Then Theta += 2 * Math.PI
        T = {Math.Cos(Theta) * t1(0) + Math.Sin(Theta) * nv(0), Math.Cos(Theta) * t1(1) + Math.Sin(Theta) * nv(1), Math.Cos(Theta) * t1(2) + Math.Sin(Theta) * nv(2)}
        L = (a - R * Math.Sin(Theta)) * Math.Cos(Theta) + (h - R * (1 - Math.Cos(Theta))) * Math.Sin(Theta)
        Return L >= -0.000001
    End Function

    ''' <summary>
    ''' Curve, hold and curve from KOP to Target, arriving along the target's inclination and azimuth,
    ''' at DLS1 and DLS2; where no hold fits, both are raised by 5% at a time (up to 100 times) and
    ''' the ones used come back. The stations go into xScratchcurve, tied to InputCurve's first station.
    ''' SolutionType is 1 for curve-hold-curve, 0 when none was found; Bottom is the closure tolerance.
    ''' </summary>
    Public Function NewAligned_BOT(ByVal InputCurve As XSurv, ByVal blnKeepScratch As Boolean, ByVal KOP As SurvPoint, ByVal Target As SurvPoint,
                                   ByRef KOPMD As Double, ByRef Bottom As Double, ByRef DLS1 As Double, ByRef DLS2 As Double,
                                   ByRef SolutionType As Double) As Boolean
        Dim p1() As Double = {KOP.PVector.y, KOP.PVector.x, -KOP.PVector.z}, p2() As Double = {Target.PVector.y, Target.PVector.x, -Target.PVector.z}
        Dim t1() As Double = Dir(KOP.INC, KOP.AZM), t2() As Double = Dir(Target.INC, Target.AZM)
        SolutionType = 0
        KOPMD = KOP.MD
        For tries As Integer = 0 To 100
            Dim R1 As Double = Whatunit() / (DLS1 * D2R), R2 As Double = Whatunit() / (DLS2 * D2R)
            Dim t() As Double = {p2(0) - p1(0), p2(1) - p1(1), p2(2) - p1(2)}
            Dim A(2), B(2), d1, d2, L As Double
            For it As Integer = 0 To 500
                Dim l0 As Double = Math.Sqrt(Dot(t, t))
                If l0 < 0.000000001 Then Exit For
                For i As Integer = 0 To 2 : t(i) /= l0 : Next
                d1 = Math.Acos(Math.Max(-1, Math.Min(1, Dot(t1, t)))) : d2 = Math.Acos(Math.Max(-1, Math.Min(1, Dot(t, t2))))
                Dim f1 As Double = If(d1 < 0.0000001, 0.5, Math.Tan(d1 / 2) / d1), f2 As Double = If(d2 < 0.0000001, 0.5, Math.Tan(d2 / 2) / d2)
                Dim tn(2) As Double
                For i As Integer = 0 To 2
                    A(i) = p1(i) + R1 * d1 * f1 * (t1(i) + t(i))
                    B(i) = p2(i) - R2 * d2 * f2 * (t(i) + t2(i))
                    tn(i) = B(i) - A(i)
                Next
                L = Dot(tn, t)
                Dim moved As Double = 0
                Dim ln As Double = Math.Sqrt(Dot(tn, tn))
                If ln < 0.000000001 Then Exit For
                For i As Integer = 0 To 2 : moved += Math.Abs(tn(i) / ln - t(i)) : Next
                t = tn
                If moved < Bottom * 0.000001 Then Exit For
            Next
            If L >= 0 AndAlso Math.Sqrt(Dot(t, t)) > 0 Then
                Dim inc, azm As Double
                azm = KOP.AZM
                DirAngles(t, inc, azm)
                xScratchcurve = New XSurv
                InputCurve.CopyProperties(xScratchcurve, False)
                xScratchcurve.XSurvey.Add(InputCurve.XSurvey(0).Clone)
                xScratchcurve.AddRow(KOP.MD + R1 * d1, inc, azm, 0, "", "")
                If L > 0.001 Then xScratchcurve.AddRow(KOP.MD + R1 * d1 + L, inc, azm, 0, "", "")
                xScratchcurve.AddRow(KOP.MD + R1 * d1 + L + R2 * d2, Target.INC, Target.AZM, 0, "", "")
                Xsurveycalculation(1, xScratchcurve, xScratchcurve.XSurvey.Count - 1, False, True)
                StartVt.x = A(1) : StartVt.y = A(0) : StartVt.z = -A(2)
                EndVt.x = B(1) : EndVt.y = B(0) : EndVt.z = -B(2)
                If d1 < 0.0000001 Then DLS1 = 0
                If d2 < 0.0000001 Then DLS2 = 0
                SolutionType = 1
                Return True
            End If
            DLS1 *= 1.05 : DLS2 *= 1.05
        Next
        Return False
    End Function
End Module
