Option Strict Off
Imports Surveys

Namespace Global.Surveys
    ''' <summary>A position covariance (1 north, 2 east, 3 vertical, or a frame turned from these).</summary>
    Public Class Covariance3x3
        Public Covar11, Covar22, Covar33, Covar12, Covar13, Covar23 As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal c As Covariance3x3)
            Covar11 = c.Covar11 : Covar22 = c.Covar22 : Covar33 = c.Covar33
            Covar12 = c.Covar12 : Covar13 = c.Covar13 : Covar23 = c.Covar23
        End Sub

        ''' <summary>The covariance of the sum of two independent positions.</summary>
        Public Function AddCovariance(ByVal c As Covariance3x3) As Covariance3x3
            Dim r As New Covariance3x3(Me)
            If c Is Nothing Then Return r
            r.Covar11 += c.Covar11 : r.Covar22 += c.Covar22 : r.Covar33 += c.Covar33
            r.Covar12 += c.Covar12 : r.Covar13 += c.Covar13 : r.Covar23 += c.Covar23
            Return r
        End Function

        ''' <summary>Turns the NEV covariance into the frame of a hole along (Azm, Inc), in radians: 1 high side, 2 right, 3 along the hole.</summary>
        Public Sub RotateToOrientation(ByVal Azm As Double, ByVal Inc As Double)
            Dim R(,) As Double = {{Math.Cos(Inc) * Math.Cos(Azm), Math.Cos(Inc) * Math.Sin(Azm), -Math.Sin(Inc)},
                                  {-Math.Sin(Azm), Math.Cos(Azm), 0},
                                  {Math.Sin(Inc) * Math.Cos(Azm), Math.Sin(Inc) * Math.Sin(Azm), Math.Cos(Inc)}}
            Dim C(,) As Double = {{Covar11, Covar12, Covar13}, {Covar12, Covar22, Covar23}, {Covar13, Covar23, Covar33}}
            Dim O(2, 2) As Double
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    For k As Integer = 0 To 2
                        For l As Integer = 0 To 2
                            O(i, j) += R(i, k) * C(k, l) * R(j, l)
                        Next
                    Next
                Next
            Next
            Covar11 = O(0, 0) : Covar22 = O(1, 1) : Covar33 = O(2, 2) : Covar12 = O(0, 1) : Covar13 = O(0, 2) : Covar23 = O(1, 2)
        End Sub
    End Class
End Namespace

Partial Public Module DataModule
    ''' <summary>The covariance at MD, linear in MD between station Index and the next; Nothing without stations.</summary>
    Public Function GetInterpolatedCovariance(ByVal XSurvey As SurveyCollection, ByVal Index As Integer, ByVal MD As Double) As Covariance3x3
        If XSurvey Is Nothing OrElse XSurvey.Count = 0 Then Return Nothing
        Index = Math.Max(0, Math.Min(Index, XSurvey.Count - 1))
        Dim a As Survey = XSurvey(Index), b As Survey = XSurvey(Math.Min(Index + 1, XSurvey.Count - 1))
        Dim f As Double = If(b.MD > a.MD, Math.Max(0, Math.Min(1, (MD - a.MD) / (b.MD - a.MD))), 0)
        Dim c As New Covariance3x3
        c.Covar11 = a.Covar11 + f * (b.Covar11 - a.Covar11) : c.Covar22 = a.Covar22 + f * (b.Covar22 - a.Covar22)
        c.Covar33 = a.Covar33 + f * (b.Covar33 - a.Covar33) : c.Covar12 = a.Covar12 + f * (b.Covar12 - a.Covar12)
        c.Covar13 = a.Covar13 + f * (b.Covar13 - a.Covar13) : c.Covar23 = a.Covar23 + f * (b.Covar23 - a.Covar23)
        Return c
    End Function
End Module

''' <summary>
''' The ISCWSA error model (Williamson, SPE 67616) of a magnetic MWD survey: each error source,
''' random or systematic, moves MD, inclination and azimuth of every station; the moves are carried
''' to the positions and summed into each station's covariance (Covar11..Covar33, NEV).
''' </summary>
Partial Module GeneralModule
    ' source: name, magnitude (SI units, degrees for angles), R random / S systematic
    Private ReadOnly ErrorSources() As String = Split("DRFR 0.35 R|DSFS 0.00056 S|SAG 0.2 S|XYM1 0.1 S|XYM2 0.1 S|DEC 0.36 S|DBH 5000 S|MBZ 70 S|AMIL 220 S|ABZ 0.004 S", "|")

    ''' <summary>The two eigenvalues of the 2x2 covariance (c11 c12; c12 c22): Lambda1 the larger.</summary>
    Public Sub CalcLamdaFromCov(ByVal c11 As Double, ByVal c22 As Double, ByVal c12 As Double, ByRef Lambda1 As Double, ByRef Lambda2 As Double)
        Dim m As Double = (c11 + c22) / 2, r As Double = Math.Sqrt(((c11 - c22) / 2) ^ 2 + c12 * c12)
        Lambda1 = m + r
        Lambda2 = m - r
    End Sub

    Public Sub CalculateErrorModel(ByVal Curve As XSurv)
        CalculateErrorModel(Curve.XSurvey, Curve.Latitude, Curve.Magnetic_Declination, Curve.MDip, Curve.BField, Curve.SurveyType)
    End Sub

    ''' <summary>
    ''' Fills the covariances of the stations from station 1 on: the tie's own plus those of the error sources. Latitude gives
    ''' the gravity; Declination, Dip (degrees) and BTotal (nT) the magnetic field. Stations of no type
    ''' take ToolType.
    ''' </summary>
    Public Sub CalculateErrorModel(ByVal Stations As SurveyCollection, ByVal Latitude As Double, ByVal Declination As Double, ByVal Dip As Double,
                                   ByVal BTotal As Double, ByVal ToolType As String)
        Dim n As Integer = Stations.Count
        If n < 2 Then Exit Sub
        Dim f As Double = If(LENUNIT, 1 / 0.3048, 1.0), rad As Double = Math.PI / 180
        Dim sl As Double = Math.Sin(Latitude * rad)
        Dim G As Double = 9.780327 * (1 + 0.0053024 * sl * sl - 0.0000058 * Math.Sin(2 * Latitude * rad) ^ 2)
        Dim dipR As Double = Dip * rad, BH As Double = BTotal * Math.Cos(dipR)
        For Each s As Survey In Stations
            If s.Type = "" Then s.Type = ToolType
        Next
        Dim Sys(ErrorSources.Length - 1, 2) As Double
        Dim Rnd(2, 2) As Double
        For K As Integer = 1 To n - 1
            Dim C(2, 2) As Double
            For t As Integer = 0 To ErrorSources.Length - 1
                Dim p() As String = ErrorSources(t).Split(" "c)
                Dim w() As Double = ErrorWeights(p(0), Stations(K - 1), G, BH, dipR, Declination)
                If w Is Nothing Then Continue For
                Dim sigma As Double = Val(p(1)) * If(p(0) = "DRFR", f, 1)
                ' the station above, now between two legs; then station K at the end of its leg
                Dim eIn() As Double = StationErrorEffect(Stations, K - 1, w, sigma, False)
                Dim wK() As Double = ErrorWeights(p(0), Stations(K), G, BH, dipR, Declination)
                Dim eEnd() As Double = StationErrorEffect(Stations, K, wK, sigma, True)
                For i As Integer = 0 To 2
                    For j As Integer = 0 To 2
                        If p(2) = "R" Then
                            Rnd(i, j) += eIn(i) * eIn(j)
                            C(i, j) += eEnd(i) * eEnd(j)
                        Else
                            C(i, j) += (Sys(t, i) + eIn(i) + eEnd(i)) * (Sys(t, j) + eIn(j) + eEnd(j))
                        End If
                    Next
                Next
                For i As Integer = 0 To 2
                    Sys(t, i) += eIn(i)
                Next
            Next
            Dim t0 As Survey = Stations(0)
            With Stations(K)
                .Covar11 = t0.Covar11 + C(0, 0) + Rnd(0, 0) : .Covar22 = t0.Covar22 + C(1, 1) + Rnd(1, 1) : .Covar33 = t0.Covar33 + C(2, 2) + Rnd(2, 2)
                .Covar12 = t0.Covar12 + C(0, 1) + Rnd(0, 1) : .Covar13 = t0.Covar13 + C(0, 2) + Rnd(0, 2) : .Covar23 = t0.Covar23 + C(1, 2) + Rnd(1, 2)
            End With
        Next
    End Sub

    ''' <summary>Weights (dMD, dInc, dAzm) of an error source at a station, angles in radians per unit source; Nothing where it does not apply.</summary>
    Private Function ErrorWeights(ByVal Source As String, ByVal s As Survey, ByVal G As Double, ByVal BH As Double, ByVal Dip As Double,
                                  ByVal Declination As Double) As Double()
        Dim rad As Double = Math.PI / 180, I As Double = s.Inc * rad, Am As Double = (s.Azm - Declination) * rad
        Dim magnetic As Boolean = BH > 0 AndAlso Not s.Type.ToUpper.Contains("GYRO")
        Select Case Source
            Case "DRFR" : Return {1, 0, 0}
            Case "DSFS" : Return {s.MD, 0, 0}
            Case "SAG" : Return {0, Math.Sin(I) * rad, 0}
            Case "XYM1" : Return {0, Math.Abs(Math.Sin(I)) * rad, 0}
            Case "XYM2" : Return {0, 0, -rad}
            Case "DEC" : Return {0, 0, rad}
            Case "DBH" : Return If(magnetic, {0, 0, rad / BH}, Nothing)
            Case "MBZ", "AMIL" : Return If(magnetic, {0, 0, -Math.Sin(I) * Math.Sin(Am) / BH}, Nothing)
            Case Else : Return {0, -Math.Sin(I) / G, If(magnetic, Math.Tan(Dip) * Math.Cos(I) * Math.Sin(I) * Math.Sin(Am) / G, 0)}
        End Select
    End Function

    ''' <summary>
    ''' The move of the positions below station k when its MD, Inc and Azm are off by sigma*w: through
    ''' the leg into k and, unless blnLast, the leg out of it (balanced tangential). The tie (k 0) carries its own covariance.
    ''' </summary>
    Private Function StationErrorEffect(ByVal S As SurveyCollection, ByVal k As Integer, ByVal w() As Double, ByVal sigma As Double, ByVal blnLast As Boolean) As Double()
        Dim e(2) As Double
        If w Is Nothing OrElse k = 0 Then Return e
        Dim t = Function(j As Integer) As Double()
                    Dim n, ea, d As Double
                    GetUnitVector(S(j).Inc, S(j).Azm, n, ea, d)
                    Return {n, ea, d}
                End Function
        Dim rad As Double = Math.PI / 180, ic As Double = S(k).Inc * rad, A As Double = S(k).Azm * rad
        Dim dI() As Double = {Math.Cos(ic) * Math.Cos(A), Math.Cos(ic) * Math.Sin(A), -Math.Sin(ic)}
        Dim dA() As Double = {-Math.Sin(ic) * Math.Sin(A), Math.Sin(ic) * Math.Cos(A), 0}
        Dim tk() As Double = t(k), L As Double = 0
        Dim tp() As Double = If(k > 0, t(k - 1), tk)
        If k > 0 Then L = S(k).MD - S(k - 1).MD
        Dim tn() As Double = tk
        If Not blnLast AndAlso k < S.Count - 1 Then tn = t(k + 1) : L += S(k + 1).MD - S(k).MD
        For i As Integer = 0 To 2
            Dim dD As Double = If(k > 0, (tp(i) + tk(i)) / 2, 0) - If(blnLast, 0, (tk(i) + tn(i)) / 2)
            e(i) = sigma * (w(0) * dD + (w(1) * dI(i) + w(2) * dA(i)) * L / 2)
        Next
        Return e
    End Function
End Module
