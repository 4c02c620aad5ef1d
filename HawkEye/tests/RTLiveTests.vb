Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Surveys

''' <summary>
''' The real-time viewer's live jobs on a job loaded as the RT start loads it (RTJobFixture): the update loop,
''' playback, the log viewer and its data list, messages and remarks, the gauges.
''' </summary>
Public Class RTLiveTests

    Private Shared ReadOnly Witsml As XNamespace = "http://www.witsml.org/schemas/131"

    ''' <summary>Signs in as dd1 and loads the job, whose time log's channels TIME, DEPT, BDEP, WOB and GTF the server maps (tblLogMaster); the start's read of the log's range is waited for.</summary>
    Private Shared Sub LoadJob(ByVal j As RTJobFixture)
        j.SignIn("dd1", "secret")
        RTJobFixture.MapChannels("W-RT1", "`TIME|`DEPT|`BDEP|`|`WOB|`|`|`|`|`|`|`|`GTF")
        Assert.True(j.Load())
        j.Form.ThreadObjWells.Join()
        ' The reads the live loop skips after a read without rows start at none, as at the program's start.
        LT_Viewer.CountSkip = 0 : LT_Viewer.CountBadResult = 0
    End Sub

    ''' <summary>
    ''' The rig's feed into the store's time log L-TIME (its GTF curve added, empty in the rows it held): each row
    ''' "time,hole depth,bit depth,WOB,GTF", a time of "-20" being 20 seconds before now. Replace drops the rows it held.
    ''' </summary>
    Private Shared Sub Feed(ByVal j As RTJobFixture, ByVal Replace As Boolean, ParamArray Rows() As String)
        Dim file As String = Path.Combine(j.Folder, "witsml", "log", "W-RT1", "B-RT1", "L-TIME.xml")
        Dim log = XElement.Load(file)
        If Not log.Elements(Witsml + "logCurveInfo").Any(Function(c) c.@uid = "GTF") Then
            log.Elements(Witsml + "logCurveInfo").Last.AddAfterSelf(New XElement(Witsml + "logCurveInfo", New XAttribute("uid", "GTF"),
                New XElement(Witsml + "mnemonic", "GTF"), New XElement(Witsml + "unit", "dega"), New XElement(Witsml + "columnIndex", 5)))
            For Each d In log.Element(Witsml + "logData").Elements
                d.Value &= ","
            Next
        End If
        If Replace Then log.Element(Witsml + "logData").RemoveNodes()
        For Each r As String In Rows
            Dim v = r.Split(","c)
            If v(0).StartsWith("-") Then v(0) = Format(Date.UtcNow.AddSeconds(CDbl(v(0))), "yyyy-MM-ddTHH:mm:ss.000Z")
            log.Element(Witsml + "logData").Add(New XElement(Witsml + "data", String.Join(",", v)))
        Next
        log.Save(file)
    End Sub

    ''' <summary>A second of the job's thread timer (LT_Viewer.RunThread) at the end of its minute, when the trajectory and the time log are read.</summary>
    Private Shared Sub ThreadTick()
        LT_Viewer.intTimer1Thread = 59
        LT_Viewer.OnTimer1ThreadEvent(Nothing, Nothing)
    End Sub

    ''' <summary>A tick of the form's timer (Timer12), as the running program gets it.</summary>
    Private Shared Sub Tick(ByVal j As RTJobFixture)
        GetType(Windows.Forms.Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(j.Form.Timer12, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Job 56: while the viewer runs, the time log grows in the store, then the trajectory gets a station; each read of
    ''' the thread timer and tick of the form's timer show the newest row's hole depth, then add the station to the work
    ''' curve and to the survey grid that shows it on a window, where the user was typing a station into the insertion row,
    ''' every row keeping the tool the load gave. After a progress form shown over the window has closed (NAV's survey
    ''' analysis shows one after each reload), a press on the new station's Inc and the keys 3, Enter edit it into the curve.
    ''' </summary>
    <Fact>
    Public Sub LiveLoopShowsWhatArrivesInTheStore()
        Using j As New RTJobFixture, host As New Windows.Forms.Form With {.Size = New Size(900, 400)}
            LoadJob(j)
            Feed(j, False, "-20,2150,2150,20.5,80", "-10,2151,2151,21,90")
            ThreadTick()
            Tick(j)
            Assert.Equal("2151.00", j.Form.txtHoleDepth2.Text)
            Dim traj As String = Path.Combine(j.Folder, "witsml", "trajectory", "W-RT1", "B-RT1", "T-RT1.xml")
            Dim t = XElement.Load(traj)
            t.Elements(Witsml + "trajectoryStation").Last.AddAfterSelf(New XElement(Witsml + "trajectoryStation", New XAttribute("uid", "S3"),
                New XElement(Witsml + "md", New XAttribute("uom", "ft"), 2100), New XElement(Witsml + "incl", New XAttribute("uom", "dega"), 12), New XElement(Witsml + "azi", New XAttribute("uom", "dega"), 52)))
            t.Save(traj)
            host.Controls.Add(j.Form.GridWellData)
            host.Show() : Windows.Forms.Application.DoEvents()
            Dim ins As Windows.Forms.DataGridView = j.Form.GridWellData.Controls.OfType(Of Windows.Forms.DataGridView).First(Function(g) g.DataSource Is Nothing)
            CurveJobTests.Press(ins, Windows.Forms.MouseButtons.Left, ins.Columns("MD").Index, 0)
            Key(host, Windows.Forms.Keys.D2)
            ThreadTick()
            Tick(j)
            Dim s As Survey = CurXSurveys(indexWorkCurve).XSurvey.Cast(Of Survey).Last
            Assert.Equal({2100.0, 12, 52}, {s.MD, s.Inc, s.Azm})
            Dim v As Windows.Forms.DataGridView = j.Form.GridWellData.Controls.OfType(Of Windows.Forms.DataGridView).First(Function(g) g.DataSource Is CurXSurveys(indexWorkCurve).XSurvey)
            Assert.Equal(2100.0, CDbl(v.Rows(v.Rows.Count - 1).Cells("MD").Value))
            Assert.All(v.Rows.Cast(Of Windows.Forms.DataGridViewRow), Sub(r) Assert.Equal(DefaultSurveyTool, r.Cells("Type").Value))
            Using p As New ProgressInfo
                SetupFormProgress(p, Windows.Forms.FormStartPosition.Manual, 0, 0, "HawkEye NAV is analysing survey data.")
            End Using
            CurveJobTests.Press(v, Windows.Forms.MouseButtons.Left, v.Columns("Inc").Index, v.Rows.Count - 1)
            Key(host, Windows.Forms.Keys.D3)
            Key(host, Windows.Forms.Keys.Enter)
            Assert.Equal(3.0, s.Inc)
        End Using
    End Sub

    ''' <summary>
    ''' Job 55 after a pause in the rows: a job loaded while its log had no rows, then loaded again 10 minutes after its
    ''' last row, and again 7 minutes after the next one (each past the live window), shows that last row at the load,
    ''' and the start's time-log thread then adds it to the day's log that the log viewer reads (ten rows at each time, as
    ''' the day's log takes pages of ten rows or more).
    ''' </summary>
    <Fact>
    Public Sub ReloadAfterAPauseShowsTheLastRow()
        Using j As New RTJobFixture
            Feed(j, True)
            LoadJob(j)
            For Each r In {"-600,2151,2151,21,90", "-420,2152,2152,21,90"}
                Feed(j, False, Enumerable.Repeat(r, 10).ToArray)
                j.Restart()
                j.SignIn("dd1", "secret")
                Assert.True(j.Load())
                j.Form.ThreadObjWells.Join()
                Tick(j)
                Assert.Equal(r.Split(","c)(1) & ".00", j.Form.txtHoleDepth2.Text)
                j.Form.CreateThreadForTimeLog()
                j.Form.ThreadTime.Join()
                Assert.Contains(Directory.GetFiles(Path.Combine(LT_Viewer.FolderRTJob, "L-TIME"), "*.xml"), Function(f) File.ReadAllText(f).Contains("," & r.Split(","c)(1) & ","))
            Next
        End Using
    End Sub

    ''' <summary>The user types a key (a digit or Enter) on the window: its key-down and character go to the control that holds the focus, if one does.</summary>
    Private Shared Sub Key(ByVal Window As Windows.Forms.Form, ByVal k As Windows.Forms.Keys)
        For Each m As Integer In {&H100, &H102}
            Windows.Forms.Application.DoEvents()
            Dim focused As Windows.Forms.Control = GridTests.Focused(Window)
            If Not focused.ContainsFocus Then Return
            Dim msg As Windows.Forms.Message = Windows.Forms.Message.Create(focused.Handle, m, New IntPtr(k), IntPtr.Zero)
            If m = &H100 AndAlso focused.PreProcessMessage(msg) Then Return
            GetType(Windows.Forms.Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(focused, {msg})
        Next
    End Sub

    ''' <summary>
    ''' Job 59: the stored log replayed. Playback starts at the log's first row; Play at one minute a tick moves to the
    ''' row of 10:01, Pause holds it, a step back returns to 10:00, the date picker goes to 10:02, and Real Time ends it.
    ''' The settings and playback controls show on the Home ribbon where the RT start puts them.
    ''' </summary>
    <Fact>
    Public Sub PlaybackReplaysTheStoredLog()
        Using j As New RTJobFixture
            Feed(j, False, "2024-05-01T10:01:00.000Z,1995,1995,15,30", "2024-05-01T10:02:00.000Z,2000,1998,16,40", "2024-05-01T10:03:00.000Z,2004,2004,16,50")
            LoadJob(j)
            j.Form.SetupInterfacesForHawkEyeRT()
            RTJobFixture.AssertShownOnRibbon(j.Form, j.Form.radPlayback, j.Form.PBPlay, j.Form.cmbSpeed)
            LT_Viewer.currentTime = LT_Viewer.DefaultTime
            blnForm3DLoading = False
            Try
                Dim shown = Function() As String
                                Tick(j)
                                Return j.Form.txtHoleDepth2.Text
                            End Function
                j.Form.radPlayback.Checked = True
                Assert.True(IsPlaybackMode AndAlso j.Form.rbPlayback.Enabled)
                Assert.Equal("1990.00", shown())
                j.Form.cmbSpeed.Text = "1 min"
                RTJobFixture.Click(j.Form.PBPlay)
                ThreadTick()
                Assert.Equal("1995.00", shown())
                RTJobFixture.Click(j.Form.PBPause)
                ThreadTick()
                Assert.Equal("1995.00", shown())
                RTJobFixture.Click(j.Form.PBMoveBackward)
                Assert.Equal("1990.00", shown())
                CType(j.Form.rbPlayback.Controls("DateTimePicker1"), Windows.Forms.DateTimePicker).Value = New Date(2024, 5, 1, 10, 2, 30, DateTimeKind.Utc).ToLocalTime
                Assert.Equal("2000.00", shown())
                j.Form.radRealTime.Checked = True
                Assert.False(IsPlaybackMode OrElse j.Form.rbPlayback.Enabled)
            Finally
                IsPlaybackMode = False
                blnForm3DLoading = True
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 60: the job's time log of today, fetched day by day by the start's time-log thread, opens in the log viewer
    ''' that RT Log shows: its first template's track holds the log's channels with the rows' values, on scales that
    ''' hold them (at this first load the viewer is made before the rows, older than the live window, map the log's
    ''' columns), and the viewer lists a readout for each mapped channel (the log's DEPT as the hole depth). RT Log shows
    ''' on the Home ribbon where the RT start puts it, clear of the ribbon's minimize button. A row that reaches the store
    ''' while it is open is appended by the live loop and stays when RT Log is clicked again. The job loaded again by a new
    ''' start, whose time-log thread rewrites the day after the load made the viewer, shows its rows on scales that hold them, not the earlier load's.
    ''' </summary>
    <Fact>
    Public Sub RTLogShowsTheJobsLogInTheLogViewer()
        Using j As New RTJobFixture
            Feed(j, True, TodaysRows)
            LoadJob(j)
            j.Form.SetupInterfacesForHawkEyeRT()
            j.Form.CreateThreadForTimeLog()
            j.Form.ThreadTime.Join()
            RTJobFixture.AssertShownOnRibbon(j.Form, j.Form.rbRTLog)
            RTJobFixture.ClickPlaced(j.Form.rbRTLog)
            Using LoggerScreen
                Assert.True(LoggerScreen.Visible)
                Dim track = HawkeyeLog.CurrentLogDefinition.TracksCollection(1).LogTrackSettings
                Assert.Equal({"DEPT", "BDEP", "WOB", "GTF"}, track.Select(Function(s) s.Mnemonic))
                Assert.Equal(Enumerable.Range(0, 12).Select(Function(i) 2150 + i / 2), HawkeyeLog.CurrentDataFile.CurveData(track(0).RTLogCurveInfo).LASCurveData.Select(Function(p) CDbl(p.Value)))
                Assert.Equal({"2150|2156", "2150|2156", "20|21", "80|91"}, track.Select(Function(s) s.Leftval & "|" & s.RightVal))
                Assert.Contains("1|Hole Depth", LoggerScreen.pnlChannels.Controls.Cast(Of Windows.Forms.Control).Select(Function(c) CStr(c.Tag)))
                Feed(j, False, "-1,2156,2156,21,92")
                ThreadTick()
                RTJobFixture.ClickPlaced(j.Form.rbRTLog)
                Assert.Equal({2155.5, 2156}, HawkeyeLog.CurrentDataFile.CurveData(track(0).RTLogCurveInfo).LASCurveData.Skip(11).Select(Function(p) CDbl(p.Value)))
            End Using
            Feed(j, False, "-1,2156.5,2156.5,40,93")
            j.Restart()
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            j.Form.ThreadObjWells.Join()
            j.Form.CreateThreadForTimeLog()
            j.Form.ThreadTime.Join()
            RTJobFixture.ClickPlaced(j.Form.rbRTLog)
            Using LoggerScreen
                Dim wob = HawkeyeLog.CurrentLogDefinition.TracksCollection(1).LogTrackSettings.Single(Function(s) s.Mnemonic = "WOB")
                Assert.Equal("20|40", wob.Leftval & "|" & wob.RightVal)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Job 60 on a job whose time log has no rows yet: RT Log shows today's empty day, and a row that reaches the store is
    ''' appended to it by the live loop, as it is on a new day of a running job; the header shows the scale its track takes from it,
    ''' and the open viewer's readouts, made before the row mapped the log's columns, show it.
    ''' </summary>
    <Fact>
    Public Sub RTLogAppendsTheFirstRowOfTheDay()
        Using j As New RTJobFixture
            Feed(j, True)
            LoadJob(j)
            j.Form.SetupInterfacesForHawkEyeRT()
            RTJobFixture.ClickPlaced(j.Form.rbRTLog)
            Using LoggerScreen
                Windows.Forms.Application.DoEvents()
                Feed(j, False, "-1,2156,2156,21,92")
                ' The first read maps the log's columns; the next minute's fills the day with the row.
                ThreadTick()
                ThreadTick()
                Windows.Forms.Application.DoEvents()
                Assert.Equal({2156.0}, HawkeyeLog.CurrentDataFile.CurveData(1).LASCurveData.Select(Function(p) CDbl(p.Value)))
                Dim dept As cntrl_HeaderItem = HawkeyeLog.SC.Panel1.Controls.OfType(Of cntrl_HeaderItem).First(Function(h) h.lblmnem.Text = "DEPT")
                Assert.Equal("2156|2157", dept.lblLeft.Text & "|" & dept.lblRT.Text)
                Tick(j)
                Assert.Equal("2156.0", LoggerScreen.pnlChannels.Controls.OfType(Of LT_cntrl_ParmDisplay).First(Function(c) CStr(c.Tag) = "1|Hole Depth").txtParmValue.Text)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Job 60 on the job's own template (tblLogViewerTemplates, as its web portal keeps it): the bit depth track labels its first
    ''' row, its curve (blue) keeping to its samples and not running to the label; the WOB curve, past its scale's right end,
    ''' still gets its ticks (red, left of its track); the log track's grid lines are light at each inch, heavy at each tenth.
    ''' </summary>
    <Fact>
    Public Sub RTLogDrawsTheJobsTemplate()
        Using j As New RTJobFixture
            Feed(j, True, TodaysRows)
            LoadJob(j)
            j.Form.CreateThreadForTimeLog()
            j.Form.ThreadTime.Join()
            Using con As New SqlConnection(RTConnect), cmd As New SqlCommand("INSERT INTO tblLogViewerTemplates (ID, TemplateID, strJson) VALUES (@ID, 'Time0', @Json)", con)
                cmd.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                cmd.Parameters.AddWithValue("@Json", "{""TypeLog"":0,""TracksCollection"":[{""TrackType"":9,""LogTrackSettings"":[{""Mnemonic"":""BDEP"",""RTLogCurveInfo"":2,""CurveColor"":""Blue""}]}," &
                    "{""TrackType"":0,""LogTrackSettings"":[{""Mnemonic"":""WOB"",""Leftval"":""0"",""RightVal"":""10"",""RTLogCurveInfo"":3,""CurveColor"":""Red"",""MakeTics"":1}]},{""TrackType"":1}]}")
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
            RTJobFixture.ClickPlaced(j.Form.rbRTLog)
            Using LoggerScreen
                HawkeyeLog.CurrentLogViewPB.Refresh()
                Assert.Equal(LT_LogTrack.LT_EnumTrackType.RTBitDepth, HawkeyeLog.CurrentLogDefinition.TracksCollection(0).TrackType)
                Dim bmp As Bitmap = HawkeyeLog.MyBMP
                Dim y As Integer = CInt(HawkeyeLog.CurrentDataFile.CurveData(2).LASCurveData(0).aqTime.TimeOfDay.TotalSeconds * HawkeyeLog.PixelsperInch / HawkeyeLog.SecondsperInch)
                Assert.DoesNotContain(True, From x In Enumerable.Range(70, 16) From dy In Enumerable.Range(-10, 11) Let c = bmp.GetPixel(x, Math.Max(0, y + dy)) Select c.B > 200 AndAlso c.R < 80)
                Assert.Contains(True, From dy In Enumerable.Range(-1, 3) Let c = bmp.GetPixel(95, Math.Max(0, y + dy)) Select c.R > 200 AndAlso c.G < 80)
                Dim Heavy = Function(Inches As Integer) From x In Enumerable.Range(203, 95) From dy In Enumerable.Range(-2, 5)
                                                        Let c = bmp.GetPixel(x, CInt(Inches * HawkeyeLog.PixelsperInch) + dy) Select c.R < 60 AndAlso c.G < 60 AndAlso c.B < 60
                Assert.DoesNotContain(True, Heavy(1))
                Assert.Contains(True, Heavy(10))
            End Using
        End Using
    End Sub

    ''' <summary>Twelve rows of today five seconds apart (from half an hour before now, or from just after midnight): hole and bit depth 2150 to 2155.5, WOB 20, GTF 80 to 91.</summary>
    Private Shared Function TodaysRows() As String()
        Dim t As Date = Date.Now.AddMinutes(-30)
        If t.Date < Date.Today Then t = Date.Today.AddSeconds(1)
        Return Enumerable.Range(0, 12).Select(Function(i) Format(t.AddSeconds(5 * i).ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.000Z") & "," & Str(2150 + i / 2).Trim & "," & Str(2150 + i / 2).Trim & ",20," & (80 + i)).ToArray
    End Function

    ''' <summary>
    ''' Job 61: from the log viewer's Data List, today's rows of the job's time log sent to CSV land in the job's CSV
    ''' folder, one line a row with its depth.
    ''' </summary>
    <Fact>
    Public Sub DataListSendsTheDaysLogToCSV()
        Using j As New RTJobFixture
            Feed(j, True, TodaysRows)
            LoadJob(j)
            j.Form.CreateThreadForTimeLog()
            j.Form.ThreadTime.Join()
            RTJobFixture.Click(j.Form.rbRTLog)
            Using LoggerScreen
                HawkeyeLog.toolDataList.PerformClick()
                Using d As frmTimeListDialog = HawkEye.My.MyProject.Forms.frmTimeListDialog
                    Assert.True(d.radToday.Checked)
                    d.btnSendToCSV.PerformClick()
                End Using
            End Using
            Dim files = Directory.GetFiles(Path.Combine(LT_Viewer.FolderRTJob, "CSV"), "*.csv")
            Dim lines = File.ReadAllLines(Assert.Single(files))
            Assert.Contains("DEPT", lines(0))
            Assert.Equal(12, lines.Skip(1).Count(Function(l) l.Contains(",215")))
        End Using
    End Sub

    ''' <summary>
    ''' Job 62: a remark the rig posts to the store (a WITSML message) and a chat the user sends with Enter both reach
    ''' the job's server (tblMessage) and, at the timers' next reads, the messages pane.
    ''' </summary>
    <Fact>
    Public Sub MessagesAndRemarksReachThePane()
        Using j As New RTJobFixture
            LoadJob(j)
            Dim file As String = Path.Combine(j.Folder, "witsml", "message", "W-RT1", "B-RT1", "M-1.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Call New XElement(Witsml + "message", New XAttribute("uidWell", "W-RT1"), New XAttribute("uidWellbore", "B-RT1"), New XAttribute("uid", "M-1"),
                New XElement(Witsml + "name", "Remark"), New XElement(Witsml + "dTim", Format(Date.UtcNow.AddMinutes(-1), "yyyy-MM-ddTHH:mm:ss.000Z")),
                New XElement(Witsml + "messageText", "Sliding 30L")).Save(file)
            blnForm3DLoading = False
            Try
                j.Form.cmbMessageSince.SelectedIndex = 2
                LT_Viewer.Timer_Remarks_Elapsed(Nothing, Nothing)
                j.Form.txtMessage.Text = "Pumps off at 2150"
                GetType(Windows.Forms.Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(j.Form.txtMessage, {New Windows.Forms.KeyPressEventArgs(ChrW(13))})
                Assert.Equal("", j.Form.txtMessage.Text)
                LT_Viewer.Timer_Chat_Elapsed(Nothing, Nothing)
                Tick(j)
                Assert.Contains("Pumps off at 2150", j.Form.txtMessagesList.Text)
                Assert.Contains("Sliding 30L", j.Form.txtMessagesList.Text)
            Finally
                blnForm3DLoading = True
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 65: with the gauges started as the start starts them, the time log's newest toolface (GTF 90) turns the
    ''' gauge's current-toolface needle to the right. On the Gauges tab the readouts show whole beside the dial, a square
    ''' centred in the room left to it, also after the window is resized.
    ''' </summary>
    <Fact>
    Public Sub GaugeShowsTheLogsToolface()
        Using j As New RTJobFixture, host As New Windows.Forms.Form With {.Size = New Size(700, 600)}
            Feed(j, False, "-10,2151,2151,21,90")
            LoadJob(j)
            j.Form.SetupInterfacesForHawkEyeRT()
            j.Form.CallShineItDll()
            j.Form.RightTab.Dock = Windows.Forms.DockStyle.Fill
            host.Controls.Add(j.Form.RightTab)
            host.Show()
            j.Form.RightTab.SelectedTab = j.Form.tabGauges
            ThreadTick()
            Using g As New Bitmap(j.Form.pic2DGauges.Image)
                Dim r As Integer = g.Width \ 2
                Dim green = Function(c As Color) c.G > 150 AndAlso c.R < 100 AndAlso c.B < 100
                Assert.True(green(g.GetPixel(r + r * 6 \ 10, r)))
                Assert.False(green(g.GetPixel(r, r - r * 6 \ 10)))
            End Using
            Dim onTab = Function(c As Windows.Forms.Control) j.Form.tabGauges.RectangleToClient(c.RectangleToScreen(c.ClientRectangle))
            Dim whole = Function(c As Windows.Forms.Control) As Boolean
                            Dim r As Rectangle = c.RectangleToScreen(c.ClientRectangle), p As Windows.Forms.Control = c.Parent
                            Do Until p Is j.Form.RightTab
                                If Not p.ClientRectangle.Contains(p.RectangleToClient(r)) Then Return False
                                p = p.Parent
                            Loop
                            Return True
                        End Function
            For Each size As Size In {New Size(700, 600), New Size(900, 450)}
                host.Size = size
                Windows.Forms.Application.DoEvents()
                ThreadTick()
                Dim dial As Rectangle = onTab(j.Form.pic2DGauges), room As Rectangle = onTab(j.Form.pic2DGauges.Parent)
                For Each c As Windows.Forms.Control In {j.Form.txtHoleDepth2, j.Form.txtBitDepth2, j.Form.txtPipePress2, j.Form.txtWOB2, j.Form.txtRPM2, j.Form.txtROP2, j.Form.txtTorque2,
                        j.Form.txtHookLoad2, j.Form.txtGamma2, j.Form.lblHoleDepthUnit, j.Form.lblPipePressUnit, j.Form.lblWOBUnit, j.Form.lblRPMUnit, j.Form.lblROPUnit, j.Form.lblGammaUnit}
                    Assert.True(whole(c) AndAlso Not onTab(c).IntersectsWith(room), c.Name & " at " & onTab(c).ToString & ", the dial in " & room.ToString)
                Next
                Dim side As Integer = Math.Min(room.Width, room.Height)
                Assert.Equal({side, side}, {dial.Width, dial.Height})
                Assert.InRange(2 * dial.Left + side - 2 * room.Left - room.Width, -1, 1)
                Assert.InRange(2 * dial.Top + side - 2 * room.Top - room.Height, -1, 1)
                Assert.True(j.Form.tabGauges.ClientRectangle.Contains(room) AndAlso side > 200)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Edits another machine logged on the server, more than the 1001 the read first makes room for: the loop's read
    ''' of the changes takes them all.
    ''' </summary>
    <Fact>
    Public Sub ChangesOfAnotherMachineAreReadAllAtOnce()
        Using j As New RTJobFixture
            Try
                LoadJob(j)
                Using con As New SqlConnection(RTConnect), cmd As New SqlCommand("INSERT INTO ChangesLog (ID, TableChange, TimeChange, ObjectID, MachineChange, CodeChange) VALUES (@ID, 'targets', @Time, @N, 'OTHER', 1)", con)
                    con.Open()
                    cmd.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID) : cmd.Parameters.AddWithValue("@Time", Date.UtcNow) : cmd.Parameters.AddWithValue("@N", "")
                    For n As Integer = 0 To 1001
                        cmd.Parameters("@N").Value = CStr(n)
                        cmd.ExecuteNonQuery()
                    Next
                End Using
                Assert.NotEqual(DefaultDate, LT_Viewer.RT_ReadChanges(Date.UtcNow.AddDays(-2), Date.UtcNow))
                Assert.Equal(1001, LT_Viewer.arrRTChanges.GetUpperBound(1))
            Finally
                LT_Viewer.HaveRTChanges = False
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 56 with a proposal curve that has no stations yet: the form's tick still shows the newest row's hole depth.
    ''' </summary>
    <Fact>
    Public Sub LiveLoopGoesOnWithAProposalWithoutStations()
        Using j As New RTJobFixture
            LoadJob(j)
            Feed(j, False, "-10,2151,2151,21,90")
            CurXSurveys.Add(New XSurv, "99") : indexProposalCurve = "99"
            Try
                ThreadTick()
                Tick(j)
                Assert.Equal("2151.00", j.Form.txtHoleDepth2.Text)
            Finally
                indexProposalCurve = "-1"
            End Try
        End Using
    End Sub

    ''' <summary>InitializeTimeLogData sets every channel index of the time log (TS) to the value it is given.</summary>
    <Fact>
    Public Sub InitializeTimeLogDataSetsEveryChannelOfTheTimeLog()
        Try
            LT_Viewer.InitializeTimeLogData(-1)
            Assert.All(GetType(LT_Viewer.TimeLogData).GetFields(), Sub(f) Assert.Equal(-1, f.GetValue(LT_Viewer.TS)))
        Finally
            LT_Viewer.TS = New LT_Viewer.TimeLogData : LT_Viewer.TimeLogData.indDateTime = 0
        End Try
    End Sub

    ''' <summary>A day's log file is stored in the tblLogDetail row of the job it is given, not of the job loaded.</summary>
    <Fact>
    Public Sub LogFileIsStoredForTheJobItIsGiven()
        Using j As New RTJobFixture
            LoadJob(j)
            Dim file As String = Path.Combine(j.Folder, "day.xml")
            IO.File.WriteAllText(file, "<logs/>")
            Using con As New SqlConnection(RTConnect), cmd As New SqlCommand("INSERT INTO tblLogDetail (ID, wbUID, LogUID, startStr) VALUES ('OTHER', 'B-RT1', 'L-TIME', '2024-05-01')", con)
                con.Open() : cmd.ExecuteNonQuery()
                LT_Viewer.UpdateTblLogDetailFromLocalFile("OTHER", "B-RT1", "L-TIME", "2024-05-01", "True", file)
                cmd.CommandText = "SELECT endStr FROM tblLogDetail WHERE ID = 'OTHER'"
                Assert.Equal("True", cmd.ExecuteScalar)
            End Using
        End Using
    End Sub

    ''' <summary>The search of the time log for the row at the current time, when the store holds no row from then on, finds none.</summary>
    <Fact>
    Public Sub TimeLogSearchWithoutRowsFindsNone()
        Dim saved As Date = LT_Viewer.currentTime
        Using j As New RTJobFixture
            LoadJob(j)
            LT_Viewer.currentTime = Now
            LT_Viewer.SearchTimeLog()
            Assert.Equal(-1, LT_Viewer.FoundIndTimeLog)
        End Using
        LT_Viewer.currentTime = saved
    End Sub

    ''' <summary>
    ''' Job 56 on a time log whose server maps a block height but no hole depth channel, and a differential pressure but no
    ''' pipe pressure channel: the form's tick still shows the newest row's block height and tool face.
    ''' </summary>
    <Fact>
    Public Sub LiveLoopShowsTheReadoutsWithoutHoleDepthOrPipePressure()
        Using j As New RTJobFixture
            j.SignIn("dd1", "secret")
            Dim infos = Enumerable.Repeat("`", 80).ToArray
            infos(0) = "`TIME" : infos(2) = "`BDEP" : infos(12) = "`GTF" : infos(15) = "`DEPT" : infos(79) = "`WOB"
            RTJobFixture.MapChannels("W-RT1", String.Join("|", infos))
            Assert.True(j.Load())
            j.Form.ThreadObjWells.Join()
            LT_Viewer.CountSkip = 0 : LT_Viewer.CountBadResult = 0
            Feed(j, False, "-10,2151,2150,21,90")
            ThreadTick()
            Tick(j)
            Assert.Equal({"2151.0", "90.0"}, {j.Form.txtBlockHeight.Text, j.Form.txtToolFace2.Text})
        End Using
    End Sub

End Class
