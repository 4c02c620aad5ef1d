Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection

''' <summary>
''' HawkEye NAV's steering tools fed by the live loop, on a job brought up as the NAV start brings it up (RTJobFixture):
''' the rig's time log grows in the store while the loop runs, a survey arrives, and the virtual curve, the motor-yield
''' analysis, the slides, the set points and the slide report card follow from them.
''' </summary>
Public Class NavLiveTests

    Private Shared ReadOnly Witsml As XNamespace = "http://www.witsml.org/schemas/131"
    ''' <summary>The rig's channels: mnemonic, unit and the place the job's mapping gives it (README: 0 time, 1 hole depth, ...).</summary>
    Private Shared ReadOnly Channels() As String = {"TIME|s|0", "DEPT|ft|1", "BDEP|ft|2", "FLOW|gpm|3", "WOB|klbf|4", "SPP|psi|5", "RPM|rpm|7", "ROP|ft/h|8", "TQ|kft.lbf|9", "GTF|dega|12", "DIFP|psi|79"}
    ''' <summary>The channels above as the server maps them (strCurveInfos: each at its place).</summary>
    Private Shared ReadOnly Mapping As String = String.Join("|", Enumerable.Range(0, 80).Select(Function(i) "`" & Channels.Where(Function(c) c.EndsWith("|" & i)).Select(Function(c) c.Split("|"c)(0)).FirstOrDefault))
    ''' <summary>The times of the rows, 2 s apart and ending a second ago (or from just after midnight, so all fall on today).</summary>
    Private ReadOnly Times As New List(Of Date)

    Public Sub New()
        Dim first As Date = Date.Now.AddSeconds(-241)
        If first.Date < Date.Today Then first = Date.Today.AddSeconds(1)
        Dim gap As Double = Math.Min(2, (Date.Now.AddSeconds(-1) - first).TotalSeconds / 120)
        For i As Integer = 0 To 119
            Times.Add(first.AddSeconds(gap * i).ToUniversalTime)
        Next
    End Sub

    ''' <summary>
    ''' The rig's feed into the store's time log L-TIME, its channels replaced by the rig's on the first call: row n drills
    ''' 0.5 ft from 2000 ft, rotating (120 RPM, the toolface turning) or sliding (no RPM, GTF 90).
    ''' </summary>
    Private Sub Feed(ByVal j As RTJobFixture, ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal Slide As Boolean)
        Dim file As String = Path.Combine(j.Folder, "witsml", "log", "W-RT1", "B-RT1", "L-TIME.xml")
        Dim log = XElement.Load(file)
        If FromRow = 0 Then
            log.Elements(Witsml + "logCurveInfo").Remove()
            log.Element(Witsml + "logData").RemoveNodes()
            log.Element(Witsml + "logData").AddBeforeSelf(Channels.Select(Function(c, i) New XElement(Witsml + "logCurveInfo", New XAttribute("uid", c.Split("|"c)(0)),
                New XElement(Witsml + "mnemonic", c.Split("|"c)(0)), New XElement(Witsml + "unit", c.Split("|"c)(1)), New XElement(Witsml + "columnIndex", i + 1))))
        End If
        For n As Integer = FromRow To ToRow
            Dim md As String = Str(2000 + n / 2).Trim
            log.Element(Witsml + "logData").Add(New XElement(Witsml + "data", String.Join(",", Format(Times(n), "yyyy-MM-ddTHH:mm:ss.fffZ"), md, md, "500", "20", "2500",
                If(Slide, "0", "120"), "60", If(Slide, "2", "8"), If(Slide, "90", CStr(n * 37 Mod 360)), "300")))
        Next
        log.Save(file)
    End Sub

    ''' <summary>
    ''' The job as dd1 loads it at the program's second start (the first start chose the job's working trajectory), or
    ''' at its first, its channels mapped on its server, with the start's threads: the trajectory check, the days of the
    ''' time log, the gauges.
    ''' </summary>
    Private Shared Sub LoadJob(ByVal j As RTJobFixture, Optional ByVal SecondStart As Boolean = True)
        j.SignIn("dd1", "secret")
        RTJobFixture.MapChannels("W-RT1", Mapping)
        Assert.True(j.Load())
        j.Form.ThreadObjWells.Join()
        If SecondStart Then
            j.Restart()
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            j.Form.ThreadObjWells.Join()
        End If
        Start(j)
    End Sub

    ''' <summary>The threads Form3D_Load starts for a NAV job (with the analysis the trajectory check starts, and the slides of the analysed courses), waited for.</summary>
    Private Shared Sub Start(ByVal j As RTJobFixture)
        LT_Viewer.CountSkip = 0 : LT_Viewer.CountBadResult = 0
        j.Form.RunThreadTraj()
        j.Form.ThreadTraj.Join()
        If j.Form.ThreadSurveyAnalysis IsNot Nothing Then j.Form.ThreadSurveyAnalysis.Join()
        j.Form.CreateThreadForTimeLog()
        If j.Form.ThreadTime IsNot Nothing Then j.Form.ThreadTime.Join()
        j.Form.CreateThreadForRTSlide()
        j.Form.ThreadRTSlide.Join()
        j.Form.CallShineItDll()
    End Sub

    ''' <summary>
    ''' A second of the job's thread timer when the time log is read (at the end of its minute, also the trajectory), then
    ''' a tick of the form's timer.
    ''' </summary>
    Private Shared Sub Tick(ByVal j As RTJobFixture, Optional ByVal EndOfMinute As Boolean = False)
        LT_Viewer.intTimer1Thread = If(EndOfMinute, 59, 4)
        LT_Viewer.OnTimer1ThreadEvent(Nothing, Nothing)
        Tick(j.Form.Timer12)
    End Sub

    ''' <summary>Rows on to 2129.5 ft, past the 100-ft mark below the last survey (2000 ft): the 120 rows' times shared among 260.</summary>
    Private Sub RowsPastTheNextMark()
        Dim t = Times.ToArray
        Times.Clear()
        Times.AddRange(Enumerable.Range(0, 260).Select(Function(n) t(0).AddTicks((t(119) - t(0)).Ticks * n \ 259)))
    End Sub

    ''' <summary>A tick of a timer of the form, as the running program gets it.</summary>
    Friend Shared Sub Tick(ByVal Timer As Windows.Forms.Timer)
        GetType(Windows.Forms.Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Timer, {EventArgs.Empty})
    End Sub

    ''' <summary>Drills rows FromRow to ToRow, a tick of the loop a row, as they come in.</summary>
    Private Sub Drill(ByVal j As RTJobFixture, ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal Slide As Boolean)
        For n As Integer = FromRow To ToRow
            Feed(j, n, n, Slide)
            Tick(j)
        Next
    End Sub

    ''' <summary>The MWD's survey at MD posted to the work trajectory in the store.</summary>
    Private Shared Sub PostSurvey(ByVal j As RTJobFixture, ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double)
        Dim file As String = Path.Combine(j.Folder, "witsml", "trajectory", "W-RT1", "B-RT1", "T-RT1.xml")
        Dim t = XElement.Load(file)
        t.Elements(Witsml + "trajectoryStation").Last.AddAfterSelf(New XElement(Witsml + "trajectoryStation", New XAttribute("uid", "S" & MD),
            New XElement(Witsml + "md", New XAttribute("uom", "ft"), MD), New XElement(Witsml + "incl", New XAttribute("uom", "dega"), Inc), New XElement(Witsml + "azi", New XAttribute("uom", "dega"), Azm)))
        t.Save(file)
    End Sub

    ''' <summary>The state the loop leaves in the program's modules, as before the job was loaded.</summary>
    Friend Shared Sub Reset()
        blnForm3DLoading = True
        DoneToLoadVirtualPts = False : HadTieInForVirtualSurveys = False : GetTieInFromOPCTest = False : LoadedVirtualCurve = False : VirtualCurve = Nothing
        QuickSurveyCalculator.HistoryVirtSurveys.Clear()
        curNAVMotorYield = 0 : curNavHoleDepth = -9999.95 : LT_Viewer.BitInfo = Nothing
    End Sub

    ''' <summary>
    ''' Job 67, the job opened before its time log's first rows: the time log grows while the loop runs (rotating from
    ''' 2000 ft to 2030, then a slide, which the dial shows, and rotation); the virtual curve, tied on at the last survey,
    ''' follows the hole depth, and the slide is found on it (the NAV slides of the loop). A survey posted at 2050 ft is analysed by the loop: the motor-yield grid shows the course 2000-2050 with
    ''' its slide and a motor yield, from the data points the loop kept on the server.
    ''' A yield another DD approves then reaches this DD's input at the DD's next poll, and stays the current yield
    ''' after a course drilled without a slide (whose estimate is rejected). A restart's load analyses the stored course
    ''' again and keeps its PreviousMY and motor yield.
    ''' </summary>
    <Fact>
    Public Sub LiveLoopBuildsTheVirtualCurveAndTheMotorYieldAnalysis()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                Feed(j, 0, -1, False)
                LoadJob(j)
                blnForm3DLoading = False
                Tick(j)
                Drill(j, 0, 59, False)
                Drill(j, 60, 89, True)
                Assert.Equal(1, intDrillMode)
                Drill(j, 90, 100, False)
                Assert.Equal(2050.0, VirtualCurve.XSurvey.Cast(Of Surveys.Survey).Last.MD, 1)
                Dim slides = CurXSurveys(indexWorkCurve).SlideStuff(-9999.95)
                Assert.Equal({2030.0, 2044.5}, {slides.First.MD, slides.Last.MD})
                Assert.All(slides, Sub(s) Assert.Equal(90.0, s.TF))
                Dim tags = CurXSurveys(indexWorkCurve).SlideTag(-9999.95), allTags = tags.ToList
                tags.RemoveRange(1, tags.Count - 1)                     ' the virtual curve's first slide alone, over three ticks: one mesh
                For k = 1 To 3 : LT_Viewer.blnUpdateTimeLog = True : Tick(j.Form.Timer12) : Next
                Assert.Single(CurXSurveys(indexWorkCurve).Slide3D(-9999.95))
                Dim grown = tags(0).Split("`"c) : grown(2) = Format(CDbl(grown(2)) + 1, "0.00") : tags(0) = String.Join("`", grown)
                LT_Viewer.blnUpdateTimeLog = True : Tick(j.Form.Timer12)  ' the slide grown: its mesh replaces the stored one
                Assert.Equal(grown(2), CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Single.Tag.Split("|"c)(2))
                Dim work = indexWorkCurve : indexWorkCurve = "-1"        ' no work curve: the tick still goes on to release a finished thread
                j.Form.ThreadRTSlide = New Threading.Thread(Sub() Return) : j.Form.ThreadRTSlide.Start() : j.Form.ThreadRTSlide.Join()
                LT_Viewer.blnUpdateTimeLog = True : Tick(j.Form.Timer12) : indexWorkCurve = work
                Assert.Null(j.Form.ThreadRTSlide)
                tags.Clear() : tags.AddRange(allTags) : CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Clear()

                PostSurvey(j, 2050, 11.5, 51)
                Tick(j, True)
                NAV_Module.ThreadDoSurveysAnalysis.Join()
                Tick(j)
                Dim row = j.Form.gridMY.DataRows.Cast(Of Xceed.Grid.DataRow).Single
                Assert.Equal({2000.0, 2050.0}, {CDbl(row.Cells("StartSurvey").Value), CDbl(row.Cells("EndSurvey").Value)})
                Assert.Equal("R29.5 S15.0 R5.5", row.Cells("DrillProfile").Value)
                Assert.True(CDbl(row.Cells("MotorYield").Value) > 0)

                Tick(j.Form.TimerDD)
                UserID = "dd2"
                SaveDataToTableNAVMotorYield(7, curNavHoleDepth, -9999.95, curRS_Yield, IsRSS, curRSTF_VC, curRS_NoOfLastSurveys)
                UserID = "dd1"
                Tick(j.Form.TimerDD)
                Assert.Equal({"7", "7"}, {j.Form.txtMYInput.Text, CStr(curNAVMotorYield)})

                Dim kept = {row.Cells("PreviousMY").Value, row.Cells("MotorYield").Value}
                Drill(j, 101, 119, False)
                PostSurvey(j, 2059, 11.6, 51)
                Tick(j, True)
                NAV_Module.ThreadDoSurveysAnalysis.Join()
                Tick(j)
                Assert.Equal({"7", "7.0"}, {CStr(curNAVMotorYield), j.Form.txtMYCur.Text})
                Reset()
                j.Restart()
                j.SignIn("dd1", "secret")
                Assert.True(j.Load())
                j.Form.ThreadObjWells.Join()
                Start(j)
                blnForm3DLoading = False
                Tick(j.Form.Timer12)
                Assert.Equal(kept, {j.Form.gridMY.DataRows(0).Cells("PreviousMY").Value, j.Form.gridMY.DataRows(0).Cells("MotorYield").Value})
            Finally
                Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 67 at the job's first start, the hole past the next 100-ft mark below the last survey: the working trajectory
    ''' is chosen with the wellbore, so the trajectory check ties the virtual curve on at the last survey, with a point for
    ''' each row from there to the hole depth, and the bit's marker, placed at the bit depth as the loop places it, stands
    ''' on it. Before the tie-in the markers are not moved, and placing them, or the empty motor-yield grid, logs no
    ''' exception. The read that ties it on comes from the thread timer while the window is still being made, and places the gauges;
    ''' the KPI thread started then shows its progress on the window's thread.
    ''' </summary>
    <Fact>
    Public Sub FirstStartPlacesTheBitOnTheVirtualCurve()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Dim log As String = Path.Combine(ApplicationPath, "HawkEye_Exceptions.log")
            Dim logged As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
            Try
                Reset()
                RowsPastTheNextMark()
                Feed(j, 0, 259, False)
                LoadJob(j, False)
                blnForm3DLoading = False
                Dim before = Bitmesh.GetPosition
                j.Form.Locate3DBHAItems(2029.5, CurXSurveys(indexWorkCurve))
                Assert.Equal({before.X, before.Y, before.Z}, {Bitmesh.GetPosition.X, Bitmesh.GetPosition.Y, Bitmesh.GetPosition.Z})
                Dim madeOnTheThread As Boolean = False
                ' The thread timer's read from its own thread while the window's handle is being made, where Form3D_Load runs
                ' (the right pane made before it, as Mono makes the window's shown controls, and the gauges' picture made on the
                ' window's thread already): the gauges are placed on the window's thread.
                AddHandler j.Form.HandleCreated, Sub()
                                                     Assert.NotEqual(IntPtr.Zero, j.Form.RightTab.Handle)
                                                     Assert.NotEqual(IntPtr.Zero, j.Form.pic2DGauges.Handle)
                                                     LT_Viewer.intTimer1Thread = 4
                                                     Dim read = Threading.Tasks.Task.Run(Sub() LT_Viewer.OnTimer1ThreadEvent(Nothing, Nothing))
                                                     Do Until read.IsCompleted
                                                         Windows.Forms.Application.DoEvents()
                                                     Loop
                                                     ' The KPI thread that Form3D_Load starts then: its progress form is made and shown on the window's thread.
                                                     CreateThread_CollectKPIData()
                                                     Do While ThreadGenerateKPIData.IsAlive
                                                         Windows.Forms.Application.DoEvents()
                                                         madeOnTheThread = madeOnTheThread OrElse Windows.Forms.Application.OpenForms.OfType(Of ProgressInfo).Any(Function(f) f.InvokeRequired)
                                                     Loop
                                                 End Sub
                Assert.NotEqual(IntPtr.Zero, j.Form.Handle)
                Assert.False(madeOnTheThread, "A progress form made on the KPI thread")
                Tick(j.Form.Timer12)
                Dim side As Integer = Math.Min(j.Form.pic2DGauges.Parent.Width, j.Form.pic2DGauges.Parent.Height)
                Assert.Equal({side, side}, {j.Form.pic2DGauges.Width, j.Form.pic2DGauges.Height})
                Assert.Equal(Enumerable.Range(0, 260).Select(Function(n) 2000 + n / 2), VirtualCurve.XSurvey.Cast(Of Surveys.Survey).Select(Function(s) s.MD))
                Dim v As Surveys.Survey = VirtualCurve.XSurvey.Cast(Of Surveys.Survey).Last
                j.Form.Locate3DBHAItems(2129.5, CurXSurveys(indexWorkCurve))
                Dim p = Bitmesh.GetPosition
                Assert.Equal(v.NS / 20, p.X, 3)
                Assert.Equal((CurXSurveys(indexWorkCurve).RefTVDtosubsea - v.TVD) / 20, p.Y, 3)
                Assert.Equal(-v.EW / 20, p.Z, 3)
                Dim added As String = If(File.Exists(log), File.ReadAllText(log).Substring(logged), "")
                Assert.DoesNotContain("LocateMarker", added)
                Assert.DoesNotContain("out of range", added)
                Assert.DoesNotContain("target of an invocation", added)
            Finally
                Reset()
                If Directory.Exists(Path.Combine(ApplicationPath, "KPIData")) Then Directory.Delete(Path.Combine(ApplicationPath, "KPIData"), True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 67 with a time log begun the day before, later in the day than now: the loop's points start at the log's
    ''' first row and its first drilled depth reaches the server, as the day walk reads the first day too. Its 30 rows
    ''' all fall on that day: the day's fetch keeps no page of fewer than 10 rows.
    ''' </summary>
    <Fact>
    Public Sub PointsOfTheTimeLogsFirstDayBegunLaterInTheDay()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                Dim late As Date = Date.Today.AddDays(-1).Add(Date.Now.TimeOfDay).AddMinutes(5)
                If late.AddSeconds(29).Date = Date.Today Then late = Date.Today.AddSeconds(-60)
                For n As Integer = 0 To 29
                    Times(n) = late.AddSeconds(n).ToUniversalTime
                Next
                Feed(j, 0, 59, False)
                LoadJob(j, False)
                blnForm3DLoading = False
                Tick(j)
                Using con As New SqlConnection(RTConnect), cmd As New SqlCommand("SELECT MinDrilledDepth FROM tblLogMaster WHERE LogUID = 'L-TIME'", con)
                    con.Open()
                    Assert.Equal(2000.0, CDbl(cmd.ExecuteScalar))
                End Using
                Assert.Equal(2000.0, LT_Viewer.GetDataPointsFromDB(indexWorkCurve & "_L-TIME", 2000, DepthInterval_NavDataPoints)(0).MD)
            Finally
                Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 71: the slide report card. The job is loaded with the time log of a course drilled rotating from 2000 ft, sliding
    ''' at GTF 90 from 2030 ft and rotating from 2045 ft, and the survey at 2050 ft; on the loop's hole depth the DD loads
    ''' the new survey data and recalculates the course, which rewrites the day's KPI sheet with its drill modes. Show
    ''' Slide Report on the slide's pointer writes the slide's rows to SelectedSlide.csv and draws its toolface card.
    ''' </summary>
    <Fact>
    Public Sub SlideReportCardOfTheSlideDrilled()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Dim kpi As String = Path.Combine(ApplicationPath, "KPIData", "Rtload 1H")
            Try
                Feed(j, 0, 59, False) : Feed(j, 60, 89, True) : Feed(j, 90, 100, False)
                PostSurvey(j, 2050, 11.5, 51)
                LoadJob(j)
                blnForm3DLoading = False
                Tick(j)
                RTJobFixture.Click(j.Form.btnLoadNewSurveyData)
                NAV_Module.ThreadDoSurveysAnalysis.Join()
                Tick(j)
                j.Form.gridMY.CurrentCell = j.Form.gridMY.DataRows(0).Cells("StartSurvey")
                RTJobFixture.Click(j.Form.btnReCalculateMY)
                NAV_Module.ThreadRecalculateSurveysAnalysis.Join()

                ' A right click on the slide's pointer in the 3-D view (its tag's twelfth field the slide's time).
                Dim pointer = j.Form.BuildSlideMesh(2030, 15, 90, "0|0|0|0|0|0|0|" & Times(60).ToString)
                GetType(Form3D).GetField("tmpMouseB2", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(j.Form, 1S)
                j.Form.ProcessCollidedMesh(pointer, New DxVBLibA.D3DVECTOR)
                Assert.Same(j.Form.ContextMenu3DProperties, j.Form.Picture0.ContextMenuStrip)
                Assert.Equal("Show Slide Report", j.Form.mnuShowRigMesh.Text)
                GetType(Windows.Forms.ToolStripItem).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(j.Form.mnuShowRigMesh, {EventArgs.Empty})
                Assert.Empty(j.Shown)
                Dim rows = File.ReadAllLines(Path.Combine(kpi, "SelectedSlide.csv")).Skip(3).Select(Function(l) l.Split(","c))
                Assert.Contains("Slide", rows.Select(Function(r) r(16)))
                Assert.All(rows, Sub(r) Assert.InRange(CDbl(r(1)), 2030, 2045))
                Assert.Contains(" to 2044.5 Ft</text>", File.ReadAllText(Path.Combine(kpi, "selectedSLide.svg")))
            Finally
                Reset()
                Directory.Delete(Path.Combine(ApplicationPath, "KPIData"), True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 66, the next set point in the live loop: the DD (who is also the driller here) approves a slide to 2030 ft and
    ''' the rotation after it to 2100 ft; the driller's poll shows both, and when the time log's hole depth reaches 2030 ft
    ''' the loop hands the driller the next set point as the current one.
    ''' </summary>
    <Fact>
    Public Sub NextSetPointBecomesTheDrillersCurrentAtItsDepth()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                Dim page As String = Path.Combine(j.Folder, "signin.json")
                File.WriteAllText(page, File.ReadAllText(page).Replace("""role"":3", """role"":" & UserRightsEnum.DD_Driller))
                Feed(j, 0, 50, False)
                LoadJob(j)
                blnForm3DLoading = False
                Dim f As Form3D = j.Form
                f.cmbActInput.Text = "Slide" : f.txtEndMDInput.Text = "2030" : f.txtTargetTFInput.Text = "45" : f.txtWOBInput.Text = "20"
                f.txtDiffPressInput.Text = "300" : f.txtRPMInput.Text = "0" : f.txtSPM1Input.Text = "90" : f.txtMYInput.Text = "12"
                RTJobFixture.Click(f.btnAcceptCurSP)
                f.cmbActNextInput.Text = "Rotate" : f.txtStartMDNextInput.Text = "2030" : f.txtEndMDNextInput.Text = "2100"
                f.txtWOBNextInput.Text = "25" : f.txtDiffPressNextInput.Text = "350" : f.txtRPMNextInput.Text = "120"
                RTJobFixture.Click(f.btnAcceptNextSP)
                Tick(f.TimerDriller)
                Assert.Equal({"Slide", "2030", "2030", "2100"}, {f.DCurActivity.Text, f.DCurEndMD.Text, f.DNextStartMD.Text, f.DNextEndMD.Text})

                Drill(j, 51, 61, True)
                Assert.Equal({"Rotate", "2100", ""}, {f.DCurActivity.Text, f.DCurEndMD.Text, f.DNextEndMD.Text})
                ' A slide approved as the next set point: its activity picked again shows its own target tool face.
                f.cmbActNextInput.Text = "Slide" : f.txtStartMDNextInput.Text = "2100" : f.txtEndMDNextInput.Text = "2150" : f.txtTargetTFNextInput.Text = "90"
                RTJobFixture.Click(f.btnAcceptNextSP)
                f.cmbActNextInput.Text = "Rotate" : f.cmbActNextInput.Text = "Slide"
                Assert.Equal("90.0", f.txtTargetTFNextInput.Text)
            Finally
                Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 55b in NAV: a well chosen in the Project tab's list (W-RT2, its last survey at 2300 ft) has its own virtual
    ''' curve, tied on at its last survey and run to its hole depth, not the previous well's (drilled from 2000 ft); the set
    ''' point of its plan's build (1000-4000 ft, tool face 0° at 45°) shows the tool face 0.0 that a start on it shows, its
    ''' look-at point being its last survey (10°, not near vertical) by the timer's next tick; until that tick no set point is shown, and the dial's set-point needle left by the DD's target tool face on the first well stands at 0, as at a start on it.
    ''' The set point the DD accepted on the first well leaves the driller's page and the DD's copy of it, and the driller's
    ''' next poll shows the second well's own, older one; its accept button and coloured To next box are as a start shows them.
    ''' Chosen again, the first well, drilled on past its next 100-ft mark while the second was shown, has its own curve
    ''' again, from its last survey to its hole depth with a point a row.
    ''' </summary>
    <Fact>
    Public Sub WellChosenInTheListHasItsOwnVirtualCurve()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                NavToolTests.SavePlan(j, "4000")
                For Each f In Directory.GetFiles(Path.Combine(j.Folder, "witsml"), "*.xml", SearchOption.AllDirectories).Where(Function(x) x.Contains("W-RT1"))
                    Directory.CreateDirectory(Path.GetDirectoryName(f.Replace("W-RT1", "W-RT2")))
                    File.WriteAllText(f.Replace("W-RT1", "W-RT2"), File.ReadAllText(f).Replace("W-RT1", "W-RT2").Replace("Rtload 1H", "Rtload 2H").Replace(">2000<", ">2300<"))
                Next
                Dim signIn As String = Path.Combine(j.Folder, "signin.json"), json As String = File.ReadAllText(signIn)
                File.WriteAllText(signIn, json.Replace("}]}]", "}," & json.Split({"""jobs"":["}, StringSplitOptions.None)(1).Replace("]}]", "").Replace("W-RT1", "W-RT2").Replace("Rtload 1H", "Rtload 2H") & "]}]").Replace("""role"":3", """role"":" & UserRightsEnum.DD_Driller))
                RowsPastTheNextMark()
                Feed(j, 0, -1, False)
                LoadJob(j)
                blnForm3DLoading = False
                Tick(j)
                Drill(j, 0, 29, False)
                j.Form.txtTargetTFInput.Text = "38.2"                                 ' the DD's target tool face, on the dial's set-point needle at the next row on bottom
                Drill(j, 30, 30, False)
                Assert.Equal(38.2, j.Form.InTargetTF)
                Dim log = XElement.Load(Path.Combine(j.Folder, "witsml", "log", "W-RT1", "B-RT1", "L-TIME.xml"))     ' the second well's rows, 300 ft deeper, its last a second ago (in the live window however long the steps above took)
                Dim late As TimeSpan = Date.UtcNow.AddSeconds(-1) - Times(30)
                For Each d In log.Descendants(Witsml + "data")
                    Dim v = d.Value.Split(","c) : v(1) = CStr(CDbl(v(1)) + 300) : v(2) = v(1)
                    v(0) = Format(Date.Parse(v(0), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal).Add(late), "yyyy-MM-ddTHH:mm:ss.fffZ") : d.Value = String.Join(",", v)
                Next
                log.@uidWell = "W-RT2"
                log.Save(Path.Combine(j.Folder, "witsml", "log", "W-RT2", "B-RT1", "L-TIME.xml"))
                RTJobFixture.MapChannels("W-RT2", Mapping)                            ' its channels mapped as the first well's
                Using con As New SqlConnection(RTConnect), cmd As New SqlCommand("INSERT INTO NavSetPts (ID, TimeStamp, SmallInt1, SetPointData) SELECT ID, @TS, 1, @Data FROM UniqueJob WHERE Job = 'W-RT2'", con)
                    cmd.Parameters.AddWithValue("@TS", Date.UtcNow.Date.AddSeconds(1))       ' its set point, accepted before the first well's
                    cmd.Parameters.AddWithValue("@Data", "Start`3000|Hole`3000|End`3500|Activity`Slide|TF`120|OffTF`0|MY`12|WOB`20|DP`300|RPM`0|S1`90|S2`0|Bias`0|Eff`0")
                    con.Open() : cmd.ExecuteNonQuery()
                End Using
                j.Form.cmbActInput.Text = "Slide" : j.Form.txtEndMDInput.Text = "2300" : j.Form.txtTargetTFInput.Text = "45" : j.Form.txtWOBInput.Text = "18"
                j.Form.txtDiffPressInput.Text = "300" : j.Form.txtRPMInput.Text = "0" : j.Form.txtSPM1Input.Text = "90" : j.Form.txtMYInput.Text = "12"
                RTJobFixture.Click(j.Form.btnAcceptCurSP)
                Tick(j.Form.TimerDriller)
                Assert.Equal({"45", "45"}, {j.Form.txtTargetTFDriller.Text, j.Form.DCurTargetTF.Text})
                blnForm3DLoading = True                                               ' as Form3D_Load runs the setup
                j.Form.RunCriticalSetupForHawkEyeRT()
                LT_Viewer.TestThread.Join()
                blnForm3DLoading = False
                j.Form.cmbWellList.SelectedValue = "W-RT2"
                LT_Viewer.StopTimer1Thread() : LT_Viewer.StopTimersForMessages()
                j.Form.ThreadTraj.Join() : If j.Form.ThreadTime IsNot Nothing Then j.Form.ThreadTime.Join()
                Assert.Equal("", String.Concat(j.Form.LayoutDDSetPoints.Controls.OfType(Of Windows.Forms.TextBox).Select(Function(c) c.Text)))   ' no set point shown before the tick's, as at a start on it
                Assert.Equal(0.0, j.Form.InTargetTF)                                  ' nor on the dial's needle
                Assert.Equal({"Accept Cur SP", j.Form.txtHoleDepthDD.BackColor.Name}, {j.Form.btnAcceptCurSP.Text, j.Form.txtDistToNextDD.BackColor.Name})
                Assert.Equal("", String.Concat({j.Form.txtActDriller, j.Form.txtTargetTFDriller, j.Form.txtDrillerACK, j.Form.DCurActivity, j.Form.DCurTargetTF, j.Form.TimeReceivedFromDD}.Select(Function(c) c.Text)))
                Tick(j.Form.TimerDriller)
                Assert.Equal({"3500", "120", ""}, {j.Form.DCurEndMD.Text, j.Form.DCurTargetTF.Text, j.Form.txtTargetTFDriller.Text})
                Tick(j) : Tick(j, True) : Tick(j)
                Assert.Equal({2300.0, 2315.0}, {VirtualCurve.XSurvey.Cast(Of Surveys.Survey).First.MD, VirtualCurve.XSurvey.Cast(Of Surveys.Survey).Last.MD})
                Assert.Equal({"0.0", "0.5"}, {j.Form.txtTargetTFCur.Text, j.Form.txtMYCur.Text})     ' and the motor yield a start on it shows (it has no NAVMotorYield row), not the 12 accepted on the first well
                Feed(j, 31, 259, False)
                j.Form.cmbWellList.SelectedValue = "W-RT1"
                LT_Viewer.StopTimer1Thread() : LT_Viewer.StopTimersForMessages()
                j.Form.ThreadTraj.Join() : If j.Form.ThreadTime IsNot Nothing Then j.Form.ThreadTime.Join()
                Tick(j) : Tick(j, True) : Tick(j)
                Assert.Equal(Enumerable.Range(0, 260).Select(Function(n) 2000 + n / 2), VirtualCurve.XSurvey.Cast(Of Surveys.Survey).Select(Function(s) s.MD))
            Finally
                Reset()
                j.Form.cmbWellList.DataSource = Nothing                               ' the jobs' table outlives this form, as it does not in the program
                objWells = Nothing                                                    ' the second well's store list, as no start holds it
                File.Delete(WorkingRTFile) : File.Delete(WorkingRTFile.Replace("W-RT1", "W-RT2"))        ' both wells' files, the first chosen again
                If Directory.Exists(LT_Viewer.FolderRTJob) Then Directory.Delete(LT_Viewer.FolderRTJob, True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The collector's save of the virtual curve's points where the server holds no row for the interval of the last
    ''' point: that row gets the points of its interval only, not the whole curve.
    ''' </summary>
    <Fact>
    Public Sub CollectorSavesOnlyTheLastPointsInterval()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                j.SignIn("dd1", "secret")
                Assert.True(j.Load())
                QuickSurveyCalculator.HistoryVirtSurveys = {5950.0, 5990.0, 6010.0, 6030.0}.Select(Function(md) New clsQuickSurvey With {.MD = md}).ToList
                ReadOPCData = True : LT_Viewer.IamCollecter = True
                LT_Viewer.OnTimerOPCServerThread(Nothing, Nothing)
                Assert.Equal({6010.0, 6030.0}, LT_Viewer.GetDataPointsFromDB(indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, 6030, DepthInterval_NavDataPoints).Select(Function(q) q.MD))
            Finally
                ReadOPCData = False : LT_Viewer.IamCollecter = False
                Reset()
            End Try
        End Using
    End Sub

End Class
