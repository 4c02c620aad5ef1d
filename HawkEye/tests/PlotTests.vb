Imports System.Drawing
Imports System.Windows.Forms
Imports Surveys

Public Class PlotTests
    Private Shared Function IsRed(ByVal c As Color) As Boolean
        Return c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80
    End Function

    Friend Shared Function Snap(ByVal pic As PictureBox) As Bitmap
        Dim bmp As New Bitmap(pic.Width, pic.Height)
        pic.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Return bmp
    End Function

    ''' <summary>The quick plot opens on the main form's curves (no project settings: factory settings) and paints the red well NE of the plan origin; the section's Auto fits the section to it.</summary>
    <Fact>
    Public Sub QuickPlotDrawsTheCurveInPlan()
        GeneralModule.LENUNIT = True
        intViewer = TypeUsage.Field
        Using f As New Form3D
            LT_Viewer.frm3D = f
            TVEngineSettings(f, f.Picture0)
            CurXSurveys.Clear() : CurProject = New clsProject
            Dim c As New XSurv With {.Curvename = "Work", .LineColor = -Color.Red.ToArgb, .Well_ID = 1}
            c.AddRow(0, 0, 0, 0, "") : c.AddRow(500, 0, 0, 0, "") : c.AddRow(700, 20, 45, 0, "")
            Xsurveycalculation(0, c, 2, False, False)
            CurXSurveys.Add(c, "1")
            ' Its casings 20 (0-300) and 13 3/8 (100-450) as CreateXCasings lays them out: each its shoe's piece, shoe, top and top's piece.
            Dim xc As New XSurv With {.Well_ID = 1, .CasingSizes = "20|13 3/8"}
            For Each md As Integer In {270, 300, 0, 30, 415, 450, 100, 135}
                xc.AddRow(md, 0, 0, 0, "") : xc.XSurvey(xc.XSurvey.Count - 1).TVD = md
            Next
            curXCasings.Clear() : curXCasings.Add(xc, "1")
            indexWorkCurve = 1 : indexCurrentCurve = 1 : indexProposalCurve = -1
            Using qp As New QP_frmPlot
                qp.Show()
                Using xy As Bitmap = Snap(qp.XYPLOTPic)
                    Dim s As Survey = c.XSurvey(2), k As Single = MyGraphs.HScaler
                    Dim x As Integer = CInt(xy.Width / 2 + s.EW / 2 * k), y As Integer = CInt(xy.Height / 2 - s.NS / 2 * k)
                    Assert.True(s.EW > 20 AndAlso Math.Abs(s.EW - s.NS) < 0.001)
                    Assert.Contains(True, From dx In Enumerable.Range(-2, 5) From dy In Enumerable.Range(-2, 5) Select IsRed(xy.GetPixel(x + dx, y + dy)))
                    Assert.False(IsRed(xy.GetPixel(CInt(xy.Width / 2 - s.EW / 2 * k), y)))
                End Using
                ' Each curve's name label stays with its curve: labelled with both ticked (a project without plot settings: MasterReset; labels that
                ' follow their anchors), then Work unticked (as a deleted well is), the one label at the second well's end names it. Then Work ticked
                ' again, the second well off the plot, labels anchored as before.
                Dim c2 As New XSurv With {.Curvename = "Second", .LineColor = -Color.Blue.ToArgb, .Well_ID = 2}
                c2.AddRow(0, 0, 0, 0, "") : c2.AddRow(400, 0, 0, 0, "") : c2.AddRow(600, 20, 225, 0, "")
                Xsurveycalculation(0, c2, 2, False, False)
                CurXSurveys.Add(c2, "2") : qp.MasterReset() : MyGraphs.DefComAnchor = TypeAnchor.Graphical
                qp.UpdateXYPlot() : Snap(qp.XYPLOTPic).Dispose()
                c.plotflag = False : qp.UpdateXYPlot()
                Using xy As Bitmap = Snap(qp.XYPLOTPic)
                    Dim e2 As Survey = c2.XSurvey(2), k As Single = MyGraphs.HScaler
                    Dim p As New Point(CInt(xy.Width / 2 + e2.EW * k) + 12, CInt(xy.Height / 2 - e2.NS * k) - 4)
                    Dim labels() As ClsLabels = CType(GetType(QP_frmPlot).GetField("CurvesXY", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(qp), ClsLabels())
                    Assert.Equal({"Second"}, labels.Where(Function(l) l IsNot Nothing AndAlso l.LabelRegion IsNot Nothing AndAlso l.LabelRegion.IsVisible(p)).Select(Function(l) l.Text))
                End Using
                c.plotflag = True : c2.plotflag = False : MyGraphs.DefComAnchor = TypeAnchor.Logical : qp.UpdateXYPlot()
                Dim closer As New Timer With {.Interval = 300}
                AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal AndAlso o IsNot qp).ToList.ForEach(Sub(o) o.Close())
                ' A non-number in Max TVD is refused as in the other boxes (its message closed) when the box is left: cleared.
                closer.Start() : qp.ActiveControl = qp.MaxTVD : qp.MaxTVD.Text = "abc" : qp.ActiveControl = qp.TXTVSP : closer.Stop()
                Assert.Equal("", qp.MaxTVD.Text)
                ' Auto (its question closed) fits the section to the well: the axis at the next 1000 below it, the well drawn above the axis from its surface station (in its casing) in the picture.
                ' With Casing ticked each casing has its shoe mark (black, left of and above the shoe) at its own shoe, while its well is ticked.
                qp.chkCasing.Checked = True
                closer.Start() : qp.btnVertAuto.PerformClick() : closer.Stop()
                Assert.Equal(1000.0, MyGraphs.MaxTVD)
                Using vs As Bitmap = Snap(qp.VertsecPic)
                    Dim y As Integer = CInt(vs.Height * MyGraphs.VertOffPt.Y + (c.XSurvey(1).TVD - MyGraphs.MaxTVD) * MyGraphs.Vscaler)
                    Dim x0 As Integer = CInt(vs.Width * MyGraphs.VertOffPt.X)
                    Assert.Contains(True, From dx In Enumerable.Range(-2, 5) Select IsRed(vs.GetPixel(x0 + dx, y)))
                    Dim y0 As Integer = CInt(vs.Height * MyGraphs.VertOffPt.Y - MyGraphs.MaxTVD * MyGraphs.Vscaler)
                    Assert.InRange(y0, 0, vs.Height - 3)
                    Assert.Equal(Color.DimGray.ToArgb, vs.GetPixel(x0, y0 + 2).ToArgb)
                    For Each shoe In {300, 450}
                        Dim ys As Integer = CInt(vs.Height * MyGraphs.VertOffPt.Y + (shoe - MyGraphs.MaxTVD) * MyGraphs.Vscaler)
                        Assert.True(vs.GetPixel(x0 - 5, ys - 2).GetBrightness < 0.2, "shoe mark at " & shoe)
                    Next
                End Using
                ' The well unticked (as a deleted well is) takes its casings off the section with it.
                c.plotflag = False : f.ShowCurveOnCharts(c)
                Using vs As Bitmap = Snap(qp.VertsecPic)
                    Dim ys As Integer = CInt(vs.Height * MyGraphs.VertOffPt.Y + (300 - MyGraphs.MaxTVD) * MyGraphs.Vscaler)
                    Assert.False(vs.GetPixel(CInt(vs.Width * MyGraphs.VertOffPt.X) - 5, ys - 2).GetBrightness < 0.2)
                End Using
                ' The plan's north axis on its left edge: the east axis is labelled across the plan, each value under its own line.
                MyGraphs.XYOFFPT = New PointF(0, 0.5) : qp.UpdateXYPlot() : Snap(qp.XYPLOTPic).Dispose()
                Dim east = CType(GetType(QP_frmPlot).GetField("hEWAxisRIGHT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(qp), ClsLabels()).
                    Where(Function(l) l IsNot Nothing AndAlso l.LabelRegion IsNot Nothing).Select(Function(l) (V:=CDbl(l.Text), X:=l.Location.X + l.width / 2)).ToList
                Dim last = east.OrderBy(Function(l) l.V).Last
                Assert.True(last.X > qp.XYPLOTPic.Width * 0.75, last.X & " of " & qp.XYPLOTPic.Width)
                Assert.All(east, Sub(l) Assert.InRange(l.X - l.V * last.X / last.V, -3, 3))
                ' The header at its least height (10 px) is drawn: its font is fitted to the rows without going below zero.
                CurProject.GeoMagnetics = "0|UTM|UTM|14|METERS" : qp.HeaderPic.Height = 10
                Using bmp As New Bitmap(qp.HeaderPic.Width, 10), g As Graphics = Graphics.FromImage(bmp)
                    qp.DrawHeader(g, QP_frmPlot.Outputto.Screen, New Rectangle(0, 0, bmp.Width, 10), 0, 0)
                End Using
                qp.Close()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The logger screen of a job opens on its time log of the day (the day file in the job folder, columns mapped by BuildTS):
    ''' at 06:30 the depth (1030 on 1000-1120) is drawn blue at a quarter of the linear track, the WOB (32.5 on 10-40) red at three quarters;
    ''' the cursor line is drawn where the mouse moves, also after a drag out past the log's left edge.
    ''' </summary>
    <Fact>
    Public Sub LogViewerDrawsTheTimeLogOfTheDay()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath, "logtrack" & Guid.NewGuid.ToString("N")), log As WITSML_1_3_1_1.obj_logs = Nothing
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "TL1"))
        ' The viewer opens on the day it is made: today's file and, should midnight pass before it is made, tomorrow's.
        For Each day As Date In {Today, Today.AddDays(1)}
            Dim rows As New List(Of String)
            For t As Integer = 0 To 120
                rows.Add(Format(day.AddHours(6).AddMinutes(t), "yyyy-MM-ddTHH:mm:ss") & "Z," & (1000 + t) & "," & Str(40 - t / 4).Trim)
            Next
            log = New WITSML_1_3_1_1.obj_logs With {.log = {New WITSML_1_3_1_1.obj_log With {.logData = rows.ToArray,
                .logCurveInfo = {"TIME", "DEPTH", "WOB"}.Select(Function(m) New WITSML_1_3_1_1.cs_logCurveInfo With {.mnemonic = m, .uid = m}).ToArray}}}
            IO.File.WriteAllText(IO.Path.Combine(dir, "TL1", Format(day, "yyyy_MM_dd") & ".xml"), SerializeObject(log, log.GetType))
        Next
        Using f As New Form3D
            LT_Viewer.frm3D = f : LT_Viewer.FolderRTJob = dir
            LT_Viewer.curJob.timeloguid = "TL1" : LT_Viewer.curJob.arrTime = {"TIME", "DEPTH", "BITDEPTH", "FLOW", "WOB"}
            BuildTS(log)
            InitLoggerScreen("")
            Using LoggerScreen
                LoggerScreen.Show()
                HawkeyeLog.CurrentLogViewPB.Refresh()
                Dim bmp As Bitmap = HawkeyeLog.MyBMP, y As Integer = CInt(6.5 * HawkeyeLog.PixelsperInch * 3600 / HawkeyeLog.SecondsperInch)
                Assert.Equal({"DEPTH", "WOB"}, HawkeyeLog.CurrentLogDefinition.TracksCollection(1).LogTrackSettings.Select(Function(s) s.Mnemonic))
                Assert.Contains(True, From dx In Enumerable.Range(-2, 5) From dy In Enumerable.Range(-2, 5) Let c = bmp.GetPixel(155 + dx, y + dy) Select c.B > 200 AndAlso c.R < 80)
                Assert.Contains(True, From dx In Enumerable.Range(-2, 5) From dy In Enumerable.Range(-2, 5) Select IsRed(bmp.GetPixel(305 + dx, y + dy)))
                ' The cursor line follows the mouse again after a drag out past the log's left edge.
                Dim move = GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                move.Invoke(HawkeyeLog.CurrentLogViewPB, {New MouseEventArgs(MouseButtons.Left, 0, -5, y, 0)})
                Overlay.PT2 = Point.Empty
                move.Invoke(HawkeyeLog.CurrentLogViewPB, {New MouseEventArgs(MouseButtons.None, 0, 155, y, 0)})
                Assert.Equal(New Point(CurrentLogWidth, 3), Overlay.PT2)
            End Using
        End Using
        LT_Viewer.curJob = New LT_Viewer.JobInformation : IO.Directory.Delete(dir, True)
    End Sub
End Class
