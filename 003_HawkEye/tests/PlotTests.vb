Imports System.Drawing
Imports System.Windows.Forms
Imports Surveys

Public Class PlotTests
    Private Shared Function IsRed(ByVal c As Color) As Boolean
        Return c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80
    End Function

    Private Shared Function Snap(ByVal pic As PictureBox) As Bitmap
        Dim bmp As New Bitmap(pic.Width, pic.Height)
        pic.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Return bmp
    End Function

    ''' <summary>The quick plot opens on the main form's curves (no project settings: factory settings) and paints the red well NE of the plan origin.</summary>
    <Fact>
    Public Sub QuickPlotDrawsTheCurveInPlan()
        GeneralModule.LENUNIT = True
        intViewer = TypeUsage.Field
        Using f As New Form3D
            LT_Viewer.frm3D = f
            TVEngineSettings(f, f.Picture0)
            CurXSurveys.Clear()
            Dim c As New XSurv With {.Curvename = "Work", .LineColor = -Color.Red.ToArgb}
            c.AddRow(0, 0, 0, 0, "") : c.AddRow(500, 0, 0, 0, "") : c.AddRow(700, 20, 45, 0, "")
            Xsurveycalculation(0, c, 2, False, False)
            CurXSurveys.Add(c, "1")
            indexWorkCurve = 1 : indexCurrentCurve = 1
            Using qp As New QP_frmPlot
                qp.Show()
                Using xy As Bitmap = Snap(qp.XYPLOTPic)
                    Dim s As Survey = c.XSurvey(2), k As Single = MyGraphs.HScaler
                    Dim x As Integer = CInt(xy.Width / 2 + s.EW / 2 * k), y As Integer = CInt(xy.Height / 2 - s.NS / 2 * k)
                    Assert.True(s.EW > 20 AndAlso Math.Abs(s.EW - s.NS) < 0.001)
                    Assert.Contains(True, From dx In Enumerable.Range(-2, 5) From dy In Enumerable.Range(-2, 5) Select IsRed(xy.GetPixel(x + dx, y + dy)))
                    Assert.False(IsRed(xy.GetPixel(CInt(xy.Width / 2 - s.EW / 2 * k), y)))
                End Using
                qp.Close()
            End Using
        End Using
    End Sub
End Class
