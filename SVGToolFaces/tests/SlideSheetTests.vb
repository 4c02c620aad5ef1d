Imports System.IO
Imports System.Xml

' The slide sheet: a drilling-log CSV parsed into rotate and slide intervals, and one slide drawn as SVG.
Public Class SlideSheetTests

    Private Const Header As String = "LOG TIME,HOLE DEPTH,DRILL MODE,ISGTF,SLIDE TF,TORQUE,RPM,WOB,PIPE PRESSURE,DIFF PRESSURE,ROP,DELTA," &
        "SURVEY_MD,SURVEY_INC,SURVEY_AZM,SURVEY_DLS,SURVEY_TF,MOTOR YIELD,FLOWRATE,PT DEPTH,PT INC,PT AZM,PT NS,PT EW,PT TVD,PT DLS,GAMMA,BIT DEPTH"

    ' Rotate 1000-1010, slide 1012-1022 (gravity TF 20/40/20/40/30), rotate 1024-1034,
    ' slide 1036-1046 (magnetic TF 90), rotate 1048-1050; 2 ft a row, one minute a row.
    Private Shared Function SlideLog() As String()
        Dim lines As New List(Of String) From {Header, String.Join(",", Enumerable.Repeat("u", 28)), String.Join(",", Enumerable.Repeat("ref", 28))}
        Dim blocks = {("ROTATE", 6, "0", New Double() {}), ("SLIDE", 6, "1", New Double() {0, 20, 40, 20, 40, 30}),
                      ("ROTATE", 6, "0", New Double() {}), ("SLIDE", 6, "0", New Double() {90, 90, 90, 90, 90, 90}),
                      ("ROTATE", 2, "0", New Double() {})}
        Dim depth = 1000.0, t = New DateTime(2026, 3, 1, 8, 0, 0), inc = 10.0
        For Each b In blocks
            For r = 0 To b.Item2 - 1
                Dim tf = If(b.Item1 = "SLIDE", b.Item4(r).ToString(), "")
                Dim wob = If(b.Item1 = "SLIDE", "15", "20")
                lines.Add(String.Join(",", {t.ToString("yyyy-MM-dd HH:mm:ss"), depth.ToString(), b.Item1, b.Item3, tf, "5", "60", wob, "2500", "300", "40", "60",
                                            (depth - 50).ToString(), inc.ToString(), "45", "1.5", "20", "8", "500", depth.ToString(), inc.ToString(), "45", "10", "10", depth.ToString(), "1.5", "80", depth.ToString()}))
                depth += 2 : t = t.AddMinutes(1)
            Next
            inc += 1
        Next
        Return lines.ToArray()
    End Function

    <Fact>
    Public Sub ParseGivesTheRotateAndSlideIntervals()
        Dim svg As New SVGToolFaces()
        Dim slides = svg.ParseTfEDRdATA(SlideLog())

        Assert.Equal({clsSlideData.Survgenmode.Rotate, clsSlideData.Survgenmode.Slide, clsSlideData.Survgenmode.Rotate,
                      clsSlideData.Survgenmode.Slide, clsSlideData.Survgenmode.Rotate}, slides.Select(Function(s) s.SurveyMode).ToArray())
        Assert.Equal({1000.0, 1012, 1024, 1036, 1048}, slides.Select(Function(s) s.MDStart).ToArray())
        Assert.Equal({1010.0, 1022, 1034, 1046, 1050}, slides.Select(Function(s) s.MDEnd).ToArray())

        Dim first = slides(1)
        Assert.Equal(clsSlideData.TFType.GravityTF, first.TypeTF)
        ' the first row of a slide drills nothing, so its toolface is not kept
        Assert.Equal({1014.0F, 1016, 1018, 1020, 1022}, first.TFS.Keys.ToArray())
        Assert.Equal(30.0, first.AVGTFO, 6)
        ' depth-weighted mean cosine to the average toolface: three steps 10° off, one on it
        Assert.Equal(100 * (3 * Math.Cos(10 * Math.PI / 180) + 1) / 4, first.TFBE, 6)
        Assert.Equal(15.0, first.WOB, 4)
        Assert.Equal(20.0, slides(0).WOB, 4)
        ' the log's FLOWRATE column is the flow rate of rotate and slide intervals alike
        Assert.Equal({500.0F, 500.0F}, {slides(0).FlowRate, first.FlowRate})

        Assert.Equal(clsSlideData.TFType.MagneticTF, slides(3).TypeTF)
        Assert.Equal(90.0, slides(3).AVGTFO, 6)
    End Sub

    <Fact>
    Public Sub ParseWithoutADrillModeColumnGivesNothing()
        Dim log = SlideLog()
        log(0) = log(0).Replace("DRILL MODE", "MODE")
        Dim svg As New SVGToolFaces()
        Assert.Null(svg.ParseTfEDRdATA(log))
        Assert.Null(svg.SLideSurvs)
        ' the next log parsed by the same instance still gives its intervals
        Assert.Equal(5, svg.ParseTfEDRdATA(SlideLog()).Count)
    End Sub

    <Fact>
    Public Sub DrawTFSVGFileWritesTheSlideAsWellFormedSvg()
        Dim svg As New SVGToolFaces()
        Dim slide = svg.ParseTfEDRdATA(SlideLog())(1)
        Dim file = Path.Combine(Path.GetTempPath(), "slide-" & Guid.NewGuid().ToString("N") & ".svg")
        Try
            svg.DrawTFSVGFile(slide, file, 2.5F, 11.0F)
            Dim doc As New XmlDocument()
            Using reader = XmlReader.Create(file, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore})
                doc.Load(reader)
            End Using
            Assert.Equal("svg", doc.DocumentElement.LocalName)
            Dim text = doc.DocumentElement.InnerText
            Assert.Contains("1012 to 1022 Ft", text)
            Assert.Contains("Avg TF:30.0", text)
            Assert.Contains("GRAV TF", text)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
