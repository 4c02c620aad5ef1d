Option Explicit On
Imports Surveys

Partial Public Class Form3D
    ''' <summary>
    ''' Curve and hold from station StartIndex of InputCurve to target TargetIndex (targetTVD, targetNS,
    ''' targetEW) at DLS Build. Mode 1 returns the smallest DLS that reaches the target (the curve
    ''' alone), mode 7 the hold inclination; mode 0 puts the stations in OutCurve and returns Build.
    ''' A target that the curve cannot reach gives -1.
    ''' </summary>
    Public Function xPROJECTDLS(ByVal Build As Double, ByVal OutCurve As XSurv, ByVal StartIndex As Integer, ByVal InputCurve As XSurv,
                                ByVal TargetIndex As Integer, ByVal Mode As Integer, ByVal Interval As Double, ByVal Opt1 As Double, ByVal Opt2 As Double) As Double
        Dim s As Survey = InputCurve.XSurvey(StartIndex)
        If Mode = 1 Then Return GetRMinFromCoordinates(s.TVD, s.NS, s.EW, s.Inc, s.Azm, targetTVD(TargetIndex), targetNS(TargetIndex), targetEW(TargetIndex))
        Dim n, e, d As Double
        GetUnitVector(s.Inc, s.Azm, n, e, d)
        Dim theta, L As Double, T() As Double = Nothing
        Dim R As Double = Whatunit() / (Build * Math.PI / 180)
        If Not CurveHold({s.NS, s.EW, s.TVD}, {n, e, d}, {targetNS(TargetIndex), targetEW(TargetIndex), targetTVD(TargetIndex)}, R, theta, T, L) Then Return -1
        Dim inc As Double, azm As Double = s.Azm
        DirAngles(T, inc, azm)
        If Mode = 7 Then Return inc
        OutCurve.XSurvey.Clear()
        OutCurve.XSurvey.Add(s.Clone)
        OutCurve.AddRow(s.MD + R * theta, inc, azm, 0, "", "")
        If L > 0.001 Then OutCurve.AddRow(s.MD + R * theta + L, inc, azm, 0, "", "")
        Xsurveycalculation(1, OutCurve, OutCurve.XSurvey.Count - 1, False, True)
        Return Build
    End Function

    ''' <summary>
    ''' The aligned projection (6): from its tie to target 1, moved by the up/down and left/right
    ''' offsets, arriving along the aligned inclination and azimuth at the aligned DLS.
    ''' </summary>
    Public Function AlignedProjection(ByVal blnNoWarning As Boolean) As Boolean
        If curXProjections Is Nothing OrElse Not curXProjections.IsContain(CStr(6)) Then Return False
        Dim tvd, ns, ew As Double
        With ClassProjection
            GetOffsetCoordinates(.Tar1TVD, .Tar1NS, .Tar1EW, .AlignIncProj, .AlignAZMProj, .AlignTargetUpDown, .AlignTargetLeftRight, tvd, ns, ew)
            If AlignedProjection_DD(curXProjections(6), .AlignDLS1Proj, .AlignDLS2Proj, tvd, ns, ew, .AlignIncProj, .AlignAZMProj,
                                   .AlignExtensionBefore, .AlignExtensionAfter) Then Return True
        End With
        If Not blnNoWarning Then MessageBox.Show("No aligned solution reaches the target with these DLS values.", "Aligned Projection", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    ''' <summary>
    ''' The kick-off of the slant projection (5): held vertical from its tie, built at the slant DLS to
    ''' KOPSlantInc towards target 1, then held to it. Sets KOPMD (-9999.999999 when none fits).
    ''' </summary>
    Public Sub CalculateKOP()
        KOPMD = -9999.999999
        If curXProjections Is Nothing OrElse Not curXProjections.IsContain(CStr(5)) OrElse ClassProjection.SlantDLSProj <= 0 Then Exit Sub
        Dim C As XSurv = curXProjections(5), s As Survey = C.XSurvey(0)
        Dim dN As Double = ClassProjection.Tar1NS - s.NS, dE As Double = ClassProjection.Tar1EW - s.EW
        Dim H As Double = Math.Sqrt(dN * dN + dE * dE), a As Double = KOPSlantInc * Math.PI / 180
        Dim R As Double = Whatunit() / (ClassProjection.SlantDLSProj * Math.PI / 180)
        If a <= 0 OrElse H < R * (1 - Math.Cos(a)) Then Exit Sub
        Dim L As Double = (H - R * (1 - Math.Cos(a))) / Math.Sin(a)
        Dim kopTVD As Double = ClassProjection.Tar1TVD - R * Math.Sin(a) - L * Math.Cos(a)
        If kopTVD < s.TVD Then Exit Sub
        KOPMD = s.MD + kopTVD - s.TVD
        Dim azm As Double = Math.Atan2(dE, dN) * 180 / Math.PI
        NormalizeAzm(azm)
        Do While C.XSurvey.Count > 1
            C.XSurvey.RemoveAt(C.XSurvey.Count - 1)
        Loop
        s.Inc = 0
        If KOPMD > s.MD Then C.AddRow(KOPMD, 0, azm, 0, "", "")
        C.AddRow(KOPMD + R * a, KOPSlantInc, azm, 0, "", "")
        C.AddRow(KOPMD + R * a + L, KOPSlantInc, azm, 0, "", "")
        Xsurveycalculation(0, C, C.XSurvey.Count - 1, False, True)
    End Sub
End Class

Partial Public Class QuickSurveyCalculator
    ''' <summary>The critical points of the plan (its straight and curved sections), which the slide planning walks; the live loop takes its set points from them (HasNewSetPoint).</summary>
    Public Shared Sub GetCriticalPtsFromPlan()
        If Not CurXSurveys.IsContain(CStr(indexProposalCurve)) Then Exit Sub
        Proximity.GetCriticalPoints(CurXSurveys(CStr(indexProposalCurve)), LT_Viewer.frm3D.CritPtsDrillCurve)
        HasNewSetPoint = True
    End Sub
End Class
