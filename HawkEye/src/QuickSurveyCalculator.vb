Option Explicit On

''' <summary>Navigation survey arithmetic on single courses: positions and yields between two stations, and the end of a slide.</summary>
Public Class QuickSurveyCalculator
    Private Const DTR As Double = Math.PI / 180
    ''' <summary>The virtual (computed) surveys of the current run, and the whole history of them.</summary>
    Public Shared VirtualSurveys As New List(Of clsQuickSurvey)
    Public Shared HistoryVirtSurveys As New List(Of clsQuickSurvey)
    ''' <summary>Virtual surveys by MD rounded to 2 decimals.</summary>
    Public Shared DictofSurveys As New Dictionary(Of Double, clsQuickSurvey)
    ''' <summary>Real surveys as text: row 0 number, 1 MD, 2 Inc, 3 Azm; indArrSurvey is the last column filled.</summary>
    Public Shared ArrSurvey(3, 9999) As String
    Public Shared indArrSurvey As Integer = -1
    ''' <summary>The last virtual survey.</summary>
    Public Shared LastVS_MD, LastVS_Inc, LastVS_Azm, LastVS_TVD, LastVS_NS, LastVS_EW, LastVS_Dls As Double
    ''' <summary>The toolface of the last slide.</summary>
    Public Shared dblTFO As Double

    ''' <summary>An angle in [0, 360).</summary>
    Public Shared Function NormalizeAzmSim(ByVal Angle As Double) As Double
        NormalizeAzm(Angle)
        Return Angle
    End Function

    ''' <summary>
    ''' Minimum curvature over a course CL from (Inc1, Azm1) turning by DeltaAzm to Inc2: the end
    ''' position from (TVD1, EW1, NS1), and the yield (dogleg severity) of the course.
    ''' </summary>
    Public Shared Sub FastSurvey(ByVal Inc1 As Double, ByVal Inc2 As Double, ByVal Azm1 As Double, ByVal Azm2 As Double, ByVal DeltaAzm As Double,
                                ByVal CL As Double, ByVal TVD1 As Double, ByVal EW1 As Double, ByVal NS1 As Double,
                                ByRef TVD2 As Double, ByRef EW2 As Double, ByRef NS2 As Double, ByRef Yield As Double)
        Dim dN, dE, dV As Double
        Dim dogleg As Double = MinCurve(Inc1, Azm1, Inc2, Azm1 + DeltaAzm, CL, dN, dE, dV)
        TVD2 = TVD1 + dV : EW2 = EW1 + dE : NS2 = NS1 + dN
        Yield = If(CL > 0, dogleg / DTR * Whatunit() / CL, 0)
    End Sub

    ''' <summary>The inclination and azimuth after sliding Length at the yield with toolface TF from (Inc1, Azm1), and the dogleg in degrees.</summary>
    Public Shared Sub QuickQuija(ByVal TF As Double, ByVal Yield As Double, ByVal Length As Double, ByVal Inc1 As Double, ByVal Azm1 As Double,
                                 ByRef Inc2 As Double, ByRef Azm2 As Double, ByRef Dogleg As Double)
        Dogleg = Yield * Length / Whatunit()
        Dim b As Double = Dogleg * DTR, i As Double = Inc1 * DTR, a As Double = Azm1 * DTR, t As Double = TF * DTR
        ' the new direction turns from the old one towards the toolface (high side, right)
        Dim n As Double = Math.Cos(b) * Math.Sin(i) * Math.Cos(a) + Math.Sin(b) * (Math.Cos(t) * Math.Cos(i) * Math.Cos(a) - Math.Sin(t) * Math.Sin(a))
        Dim e As Double = Math.Cos(b) * Math.Sin(i) * Math.Sin(a) + Math.Sin(b) * (Math.Cos(t) * Math.Cos(i) * Math.Sin(a) + Math.Sin(t) * Math.Cos(a))
        Dim d As Double = Math.Cos(b) * Math.Cos(i) - Math.Sin(b) * Math.Cos(t) * Math.Sin(i)
        Inc2 = Math.Acos(Math.Max(-1, Math.Min(1, d))) / DTR
        Azm2 = If(Math.Abs(n) + Math.Abs(e) < 0.000000001, Azm1, Math.Atan2(e, n) / DTR)
        NormalizeAzm(Azm2)
    End Sub
End Class
