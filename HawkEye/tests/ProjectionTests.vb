' Checks survey and projection routines against geometry worked out by hand: an aligned projection
' to a target, the survey error model's covariance on a vertical and a built hole, slide and
' rotate navigation steps, and the normal-plane distance between two wells. Each test sets the
' shared GeneralModule.LENUNIT flag first. Results are read afterwards from shared state that the
' routines leave behind (xScratchcurve, QuickSurveyCalculator's LastVS_ fields and history,
' Proximity.NormalDistRecs), so every call must come before its reads. Arc expectations use the
' radius 100 / (dls in radians).
Imports Surveys

Public Class ProjectionTests
    ''' <summary>
    ''' Radius of a 3°/100 ft arc: 100 / 0.05236 ≈ 1909.9 ft. A build through θ from vertical gains
    ''' R·sinθ in depth and R·(1−cosθ) sideways.
    ''' </summary>
    Private Shared ReadOnly R As Double = 100 / (3 * Math.PI / 180)

    ''' <summary>Vertical tie at 1000 ft; the target is 500 ft along 30° east after a 3°/100 ft build to it.</summary>
    <Fact>
    Public Sub AlignedProjectionToTargetAlongItsDirection()
        GeneralModule.LENUNIT = True
        Dim tie As New XSurv
        tie.AddRow(1000, 0, 90, 0, "")
        tie.XSurvey(0).TVD = 1000
        Dim kop As modSPE84246.SurvPoint, tar As modSPE84246.SurvPoint
        kop.MD = 1000 : kop.INC = 0 : kop.AZM = 90 : kop.PVector.z = -1000
        ' For the 30° build, TVD is 1000 + 954.9 + 433.0 ≈ 2387.9 and EW is 255.9 + 250 ≈ 505.9.
        Dim tvd As Double = 1000 + R * 0.5 + 500 * Math.Cos(Math.PI / 6), ew As Double = R * (1 - Math.Cos(Math.PI / 6)) + 500 * 0.5
        tar.INC = 30 : tar.AZM = 90 : tar.PVector.x = ew : tar.PVector.z = -tvd
        Dim kopMD, sol As Double, tol As Double = 0.001, dls1 As Double = 3, dls2 As Double = 3
        Assert.True(modSPE84246.NewAligned_BOT(tie, False, kop, tar, kopMD, tol, dls1, dls2, sol))
        Dim last As Survey = xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1)
        ' The 1000 ft tie, plus the 30° arc at 3°/100 ft (1000 ft), plus the 500 ft hold gives MD
        ' 2500.
        Assert.Equal(2500, last.MD, 1)
        Assert.Equal(tvd, last.TVD, 1)
        Assert.Equal(ew, last.EW, 1)
        ' dls2 is passed by reference, and with the target already along its direction the test
        ' expects it to come back as 0.
        Assert.Equal(0, dls2)
    End Sub

    <Fact>
    Public Sub AlignedProjectionRaisesDLSWhenNoHoldFits()
        GeneralModule.LENUNIT = True
        Dim tie As New XSurv
        tie.AddRow(0, 0, 0, 0, "")
        Dim kop As modSPE84246.SurvPoint, tar As modSPE84246.SurvPoint
        ' Going from vertical at the origin to horizontal 100 ft north and 100 ft down is a
        ' quarter circle of radius 100 ft, about 57.3°/100 ft. That is far sharper than the 1910
        ' ft radius of 3°/100 ft, so dls1 must come back raised.
        tar.INC = 90 : tar.AZM = 0 : tar.PVector.y = 100 : tar.PVector.z = -100
        Dim kopMD, sol As Double, tol As Double = 0.001, dls1 As Double = 3, dls2 As Double = 3
        Assert.True(modSPE84246.NewAligned_BOT(tie, False, kop, tar, kopMD, tol, dls1, dls2, sol))
        Assert.True(dls1 > 3)
        Assert.Equal(100, xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1).TVD, 1)
    End Sub

    ''' <summary>On a vertical hole only the depth terms act: the reference (random) and the scale (systematic).</summary>
    <Fact>
    Public Sub ErrorModelOfVerticalHole()
        GeneralModule.LENUNIT = True
        Dim c As New XSurv With {.Latitude = 28, .Magnetic_Declination = 2, .MDip = 58, .BField = 48000}
        For md As Integer = 0 To 3000 Step 1000
            c.AddRow(md, 0, 0, 0, "MWD")
        Next
        Xsurveycalculation(0, c, 3)
        CalculateErrorModel(c)
        Dim s As Survey = c.XSurvey(3)
        ' 0.35 m is 1.148 ft (÷0.3048), which squares to 1.319. The scale term 0.00056·3000 = 1.68
        ' ft squares to 2.822, for about 4.14 ft² in all.
        Assert.Equal((0.35 / 0.3048) ^ 2 + (0.00056 * 3000) ^ 2, s.Covar33, 6)
        Assert.Equal(0, s.Covar11, 9)
        Assert.Equal(0, s.Covar22, 9)
    End Sub

    ''' <summary>A hole built to horizontal east: azimuth errors move it north, so the ellipse lies across the hole.</summary>
    <Fact>
    Public Sub ErrorModelOfBuildSectionLiesAcrossTheHole()
        GeneralModule.LENUNIT = True
        Dim c As New XSurv With {.Latitude = 28, .Magnetic_Declination = 2, .MDip = 58, .BField = 48000}
        c.AddRow(0, 0, 90, 0, "MWD")
        c.AddRow(1000, 0, 90, 0, "MWD")
        c.AddRow(4000, 90, 90, 0, "MWD")
        c.AddRow(6000, 90, 90, 0, "MWD")
        Xsurveycalculation(0, c, 3)
        CalculateErrorModel(c)
        Dim s As Survey = c.XSurvey(3)
        ' Copied so that the rotation below leaves the station's own terms unchanged for
        ' comparison.
        Dim cov As New Covariance3x3 With {.Covar11 = s.Covar11, .Covar22 = s.Covar22, .Covar33 = s.Covar33, .Covar12 = s.Covar12, .Covar13 = s.Covar13, .Covar23 = s.Covar23}
        Dim l1, l2 As Double
        CalcLamdaFromCov(s.Covar11, s.Covar22, s.Covar12, l1, l2)
        Assert.True(s.Covar11 > s.Covar22)
        ' The two eigenvalues of a symmetric 2×2 matrix always sum to its trace, whatever the
        ' off-diagonal term.
        Assert.Equal(s.Covar11 + s.Covar22, l1 + l2, 6)
        ' Turned to 90° and 90°, the test expects the station's first horizontal variance to
        ' appear as component 22 and its second as 33.
        cov.RotateToOrientation(Math.PI / 2, Math.PI / 2)
        Assert.Equal(s.Covar11, cov.Covar22, 6)
        Assert.Equal(s.Covar22, cov.Covar33, 6)
    End Sub

    ''' <summary>A slide of 100 ft at 10°/100 ft with the toolface high side builds 10°; rotating then holds.</summary>
    <Fact>
    Public Sub NavigationSlideThenRotate()
        GeneralModule.LENUNIT = True
        QuickSurveyCalculator.LastVS_MD = 1000 : QuickSurveyCalculator.LastVS_Inc = 30 : QuickSurveyCalculator.LastVS_Azm = 0
        QuickSurveyCalculator.LastVS_TVD = 900 : QuickSurveyCalculator.LastVS_NS = 0 : QuickSurveyCalculator.LastVS_EW = 0
        Dim slid, dl, tfo As Double, n As Integer, c As String = ""
        QuickSurveyCalculator.QuijaProjectionForRandom_NAV(100, 1, 0, 10, clsQuickSurvey.SurveyStyle.Trajectory, clsQuickSurvey.Survgenmode.Slide, False, slid, dl, tfo, n, c, True, True, Now)
        ' r = 100 / 0.17453 ≈ 573.0 ft, so building from 30° to 40° moves north r·(0.8660−0.7660)
        ' ≈ 57.3 ft.
        Dim r As Double = 100 / (10 * Math.PI / 180)
        Assert.Equal(40, QuickSurveyCalculator.LastVS_Inc, 9)
        Assert.Equal(r * (Math.Cos(Math.PI / 6) - Math.Cos(40 * Math.PI / 180)), QuickSurveyCalculator.LastVS_NS, 6)
        Assert.Equal(10, QuickSurveyCalculator.LastVS_Dls, 6)
        ' The last station carries over in the shared LastVS_ fields, so this step starts where
        ' the slide ended and the history ends at MD 1200.
        QuickSurveyCalculator.QuijaProjectionForRandom_NAV(100, 1, 0, 10, clsQuickSurvey.SurveyStyle.Trajectory, clsQuickSurvey.Survgenmode.Rotate, False, slid, dl, tfo, n, c, True, True, Now)
        Assert.Equal(40, QuickSurveyCalculator.LastVS_Inc, 9)
        Assert.Equal(1200, QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).MD, 9)
    End Sub

    ''' <summary>An offset well 30 ft north and 40 ft east crosses the plane square to a vertical hole 50 ft away.</summary>
    <Fact>
    Public Sub NormalPlaneProximity()
        GeneralModule.LENUNIT = True
        CurXSurveys.Clear()
        For Each k As Integer In {1, 2}
            Dim c As New XSurv With {.Curvename = "W" & k}
            c.AddRow(0, 0, 0, 0, "") : c.AddRow(2000, 0, 0, 0, "")
            ' Set on the top station before Xsurveycalculation so that the computed positions
            ' carry the 30/40 offset down the hole.
            If k = 2 Then c.XSurvey(0).NS = 30 : c.XSurvey(0).EW = 40
            Xsurveycalculation(0, c, 1, False, False)
            CurXSurveys.Add(c, CStr(k))
        Next
        Proximity.ShowIntersect(0, 1, 1, 1, 2, 100, "Normal")
        ' Cleared before the asserts so that a failing one does not leave W1 and W2 in the shared
        ' collection for later tests.
        CurXSurveys.Clear()
        Dim m As Proximity.mindist = Proximity.NormalDistRecs.Single.Info
        ' sqrt(30² + 40²) = 50, split into the 30 ft and 40 ft offsets.
        Assert.Equal(50, m.distance, 9)
        Assert.Equal(30, m.ud, 9)
        Assert.Equal(40, m.lr, 9)
        Assert.Equal(2000, m.MDTo, 9)
    End Sub
End Class
