' Tests the survey types: report-column access on Survey and its array round trip,
' SurveyCollection copy and merge by MD, XSurvs lookup by key or position, XSurv station
' insertion, and clsProjection settings written to a separated string and read back.
Imports Surveys

Public Class SurveysTests
    <Fact>
    Public Sub ReportColumnsAndArrayRoundTrip()
        Dim s As New Survey(1234.5, 12.3, 45.6, "kick", "MWD", 10, 20, 1200) With {.BHAno = 3, .Count = 7, .CourseLength = 95}
        Assert.Equal(1234.5, s.GetProperty(0))
        Assert.Equal(1200.0, s.GetProperty(3))
        Assert.Equal(10.0, s.GetProperty(4))
        Assert.Equal(20.0, s.GetProperty(5))
        Assert.Equal("MWD", s.GetProperty(14))
        ' Columns 39, 42 and 76 read the With-block's Count, BHAno and CourseLength; column 60,
        ' never set, reads Nothing.
        Assert.Equal(7, s.GetProperty(39))
        Assert.Equal(3, s.GetProperty(42))
        Assert.Equal(95.0, s.GetProperty(76))
        Assert.Null(s.GetProperty(60))
        Dim copy As New Survey(s.ToArray())
        Assert.Equal(s.RawData, copy.RawData)
    End Sub

    <Fact>
    Public Sub CopyAndMergeKeepMDOrder()
        Dim a As New SurveyCollection From {New Survey(0, 0, 0), New Survey(100, 5, 10)}
        Dim b As New SurveyCollection From {New Survey(50, 1, 1), New Survey(150, 6, 10), New Survey(200, 7, 10)}
        Dim c As SurveyCollection = Nothing
        a.Copy(c)
        c(0).Inc = 99
        ' Copy into a Nothing target makes separate stations, so editing c leaves a unchanged.
        Assert.Equal(0, a(0).Inc)
        a.Merge(b)
        ' b's station at 50, above a's last MD of 100, is not merged; 150 and 200 follow in MD
        ' order.
        Assert.Equal({0.0, 100, 150, 200}, a.Select(Function(x) x.MD).ToArray())
    End Sub

    <Fact>
    Public Sub CurvesByKeyOrPosition()
        Dim curves As New XSurvs
        curves.Add(New XSurv With {.Curvename = "A"}, "17")
        curves.Add(New XSurv With {.Curvename = "B"}, "4")
        Assert.Equal("B", curves("4").Curvename)
        Assert.Equal("A", curves(1).Curvename)
        ' An integer given to IsContain matches the key "4", not a position: with two curves
        ' added, 2 is still absent.
        Assert.True(curves.IsContain(4))
        Assert.False(curves.IsContain(2))
        Assert.Throws(Of ArgumentException)(Sub() curves.Add(New XSurv, "4"))
    End Sub

    <Fact>
    Public Sub StationsInsertedInMDOrder()
        Dim c As New XSurv
        c.AddRow(0, 0, 0, 0, "MWD")
        c.AddRow(200, 10, 30, 0, "MWD")
        c.InsertRowWithoutIndex(100, 5, 30, 1, "INC-ONLY")
        Assert.Equal({0.0, 100, 200}, c.XSurvey.Select(Function(x) x.MD).ToArray())
        ' The insert at MD 100 renumbers Count to follow MD order.
        Assert.Equal({1, 2, 3}, c.XSurvey.Select(Function(x) x.Count).ToArray())
        c.CheckIncOnlyTool()
        ' Only the INC-ONLY station's azimuth is cleared; the MWD station keeps 30.
        Assert.Equal(0, c.XSurvey(1).Azm)
        Assert.Equal(30, c.XSurvey(2).Azm)
    End Sub

    <Fact>
    Public Sub ProjectionSettingsRoundTrip()
        Dim p As New clsProjection With {.Target_1 = 12, .AlignDLS1Proj = 3.5, .SlantShorterPath = True, .SlantColor = -65536}
        Dim back As New clsProjection(p.ToString("@"), "@")
        Assert.Equal(12, back.Target_1)
        ' Target_2, never set, reads back as -1, as Target_1 does from an empty string.
        Assert.Equal(-1, back.Target_2)
        Assert.Equal(3.5, back.AlignDLS1Proj)
        Assert.True(back.SlantShorterPath)
        Assert.Equal(-65536, back.SlantColor)
        Assert.Equal(-1, New clsProjection("", "@").Target_1)
    End Sub
End Class
