' Checks the Surveys library's wellpath geometry against values worked out by hand. Most
' expectations use a reference curve that is vertical to 1000 ft and then builds at 3°/100 ft
' toward east to 30° at 2000 ft, so every result comes from one circular arc. The tests set the
' shared GeneralModule.LENUNIT (and Sigma2D) before calculating, because those globals carry over
' between tests.
Imports Surveys

Public Class SurveyCalculationTests
    ''' <summary>
    ''' Radius of the arc that turns 30° (π/6) over 1000 ft. At 2000 ft this gives TVD 1000 + R·sin
    ''' 30° and EW R·(1 − cos 30°), about 1954.93 and 255.90.
    ''' </summary>
    Private Const R As Double = 1000 / (Math.PI / 6)

    ''' <summary>Vertical to 1000 ft, then 3°/100 ft east to 30° at 2000 ft.</summary>
    Private Shared Function BuildCurve() As XSurv
        GeneralModule.LENUNIT = True
        ' VSP 90 puts the vertical section due east, so VS and closure must equal EW.
        Dim c As New XSurv With {.VSP = 90, .NORTHREFERENCE = -1}
        c.AddRow(0, 0, 0, 0, "MWD")
        c.AddRow(1000, 0, 0, 0, "MWD")
        c.AddRow(2000, 30, 90, 0, "MWD")
        Xsurveycalculation(0, c, 2)
        Return c
    End Function

    <Fact>
    Public Sub BuildSectionByMinimumCurvature()
        Dim s As Survey = BuildCurve().XSurvey(2)
        Assert.Equal(1000 + R * 0.5, s.TVD, 6)
        Assert.Equal(R * (1 - Math.Cos(Math.PI / 6)), s.EW, 6)
        Assert.Equal(0, s.NS, 6)
        Assert.Equal(3, s.DLS, 9)
        Assert.Equal(3, s.Build, 9)
        Assert.Equal(s.EW, s.VS, 9)
        Assert.Equal(s.EW, s.Closure, 9)
        Assert.Equal(90, s.ClDir, 9)
        Assert.Equal(1000, s.CourseLength)
    End Sub

    <Fact>
    Public Sub ZeroLengthCourse()
        GeneralModule.LENUNIT = False
        Dim c As New XSurv
        c.AddRow(100, 10, 45, 0, "MWD")
        c.AddRow(100, 20, 45, 0, "MWD")
        Xsurveycalculation(0, c, 1)
        ' Two stations at the same MD form a zero course, which is expected to give DLS 0 and to
        ' add no depth.
        Assert.Equal(0, c.XSurvey(1).DLS)
        Assert.Equal(0, c.XSurvey(1).TVD)
    End Sub

    <Fact>
    Public Sub PointAtMDInterpolatesOnTheArc()
        Dim c As XSurv = BuildCurve()
        Dim st As InfoStation = Nothing
        Dim idx As Integer = 0
        ' MD 1500 is halfway round the arc, so the inclination is 15° and the segment index is
        ' that of the 1000 ft station.
        CalculateCurrentNED(True, 1500, idx, st, c.XSurvey, c, True)
        Assert.Equal(1, idx)
        Assert.Equal(15, st.Inc, 9)
        Assert.Equal(90, st.Azm, 9)
        Assert.Equal(1000 + R * Math.Sin(Math.PI / 12), st.TVD, 6)
        Assert.Equal(R * (1 - Math.Cos(Math.PI / 12)), st.EW, 6)
        ' past the last station the hole goes straight on
        CalculateCurrentNED(True, 2100, idx, st, c.XSurvey, c, True)
        ' Beyond 2000 ft the hole holds 30° toward east: 100 ft adds 100·cos 30° ≈ 86.60 of TVD
        ' and 50 of EW.
        Assert.Equal(c.XSurvey(2).TVD + 100 * Math.Cos(Math.PI / 6), st.TVD, 6)
        Assert.Equal(c.XSurvey(2).EW + 50, st.EW, 6)
    End Sub

    <Fact>
    Public Sub OffsetPointAndArcThroughIt()
        GeneralModule.LENUNIT = True
        Dim tvd, ns, ew As Double
        ' 10 up and 5 right of a horizontal hole heading north
        GetOffsetCoordinates(1000, 0, 0, 90, 0, 10, 5, tvd, ns, ew)
        ' On a hole that is horizontal and heading north, "up" lowers the TVD and "right" is east.
        Assert.Equal(990, tvd, 9) : Assert.Equal(0, ns, 9) : Assert.Equal(5, ew, 9)
        ' a quarter circle of radius R from vertical: DLS 100 * 180 / (pi R)
        Dim dls As Double = GetRMinFromCoordinates(0, 0, 0, 0, 0, R, R, 0)
        ' A 90° turn over the arc πR/2 gives 90 / (πR/2) · 100 degrees per 100 ft, and
        ' MDFromDLSSev turns that back into πR/2.
        Assert.Equal(100 * 180 / (Math.PI * R), dls, 9)
        Assert.Equal(Math.PI / 2 * R, MDFromDLSSev(0, 0, 90, 0, dls), 6)
    End Sub

    <Fact>
    Public Sub CriticalPointsGiveTheKickOff()
        GeneralModule.LENUNIT = True
        Dim c As New XSurv
        For md As Integer = 0 To 3000 Step 100
            ' Holds 0° to 1000 ft, builds at 0.03°/ft until 30° at 2000 ft, then holds. That gives
            ' the four critical points: the start, the kick-off, the end of the build and TD.
            c.AddRow(md, If(md <= 1000, 0, Math.Min(30, (md - 1000) * 0.03)), 90, 0, "")
        Next
        Xsurveycalculation(0, c, c.XSurvey.Count - 1)
        Dim cp As XSurv = Nothing
        Proximity.GetCriticalPoints(c, cp)
        Assert.Equal({0.0, 1000, 2000, 3000}, cp.XSurvey.Select(Function(s) s.MD).ToArray())
        Assert.Equal(3, cp.XSurvey(2).DLS, 6)
    End Sub

    <Fact>
    Public Sub LeastDistanceAndSeparation()
        Dim p1 As New Proximity.line With {.x1 = 0, .y1 = 0, .z1 = 0, .x2 = 10, .y2 = 0, .z2 = 0}
        Dim p2 As New Proximity.line With {.x1 = 5, .y1 = -5, .z1 = 3, .x2 = 5, .y2 = 5, .z2 = 3}
        Dim a, b As Double
        ' The segments cross 3 apart at x = 5, which is halfway along each, so both fractions are
        ' 0.5.
        Assert.Equal(3, Proximity.getShortestDistance(p1, p2, a, b), 9)
        Assert.Equal(0.5, a, 9) : Assert.Equal(0.5, b, 9)
        Dim vertical As New SurveyCollection From {New Survey(0, 0, 0), New Survey(1000, 0, 0) With {.TVD = 1000}}
        ' The point is at horizontal offsets 30 and 40 from the vertical hole, giving the 3-4-5
        ' distance of 50 at MD 500.
        Dim m = Proximity.NearestOnStations(vertical, 30, 40, 500)
        Assert.Equal(50, m.distance, 9)
        Assert.Equal(500, m.MDTo, 9)
        GeneralModule.Sigma2D = 2
        Dim s1 As New Survey(0, 0, 0) With {.Covar22 = 25}
        Dim s2 As New Survey(0, 0, 0) With {.EW = 100, .Covar22 = 25}
        ' The wells are 100 apart with a variance of 25 (sigma 5) each, and 100 / (2 · (5 + 5))
        ' gives 5.
        Assert.Equal(5, Proximity.SeparationFactor(s1, s2), 9)
        ' With a factor of 5, the check passes against 6 and fails against 4.
        Assert.True(Proximity.ScanAndCheckSP(New SurveyCollection From {s1}, New SurveyCollection From {s2}, 0, 1, 6))
        Assert.False(Proximity.ScanAndCheckSP(New SurveyCollection From {s1}, New SurveyCollection From {s2}, 0, 1, 4))
    End Sub

    <Fact>
    Public Sub EllipsoidAxesFromCovariance()
        Dim l1, l2, l3, e12, e13, e23 As Double
        Dim pos, maj, mn As DxVBLibA.D3DVECTOR
        Proximity.GetEigenValuesAndVectors(5, 5, 1, 4, 0, 0, l1, l2, l3, pos, maj, mn, e12, e13, e23)
        ' The 5, 4 / 4, 5 block has eigenvalues 9 and 1, and the third axis is 1.
        Assert.Equal(9, l1, 9) : Assert.Equal(1, l2, 9) : Assert.Equal(1, l3, 9)
        Dim rot, tilt As Double
        Proximity.GetEllipsoidIncAzm(pos, rot, tilt)
        ' The major axis lies horizontal along the 45° diagonal. Mod 180 accepts either direction
        ' of it.
        Assert.Equal(45, rot Mod 180, 4)
        Assert.Equal(90, tilt, 4)
    End Sub

    <Fact>
    Public Sub SlideEndsWhereTheToolfacePoints()
        GeneralModule.LENUNIT = True
        Dim inc, azm, dl As Double
        ' 90° right toolface at 90° inclination turns the hole right
        QuickSurveyCalculator.QuickQuija(90, 3, 100, 90, 0, inc, azm, dl)
        ' A right toolface at 90° inclination spends the whole 3° dogleg on azimuth.
        Assert.Equal(90, inc, 9) : Assert.Equal(3, azm, 9) : Assert.Equal(3, dl, 9)
        Dim tvd, ew, ns, yield As Double
        QuickSurveyCalculator.FastSurvey(0, 30, 90, 90, 0, 1000, 1000, 0, 0, tvd, ew, ns, yield)
        Assert.Equal(1000 + R * 0.5, tvd, 6)
        Assert.Equal(3, yield, 9)
    End Sub
End Class
