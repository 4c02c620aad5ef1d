Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

''' <summary>HawkEye NAV's steering tools on a job brought up on the stand-ins (RTJobFixture): set points, motor yield, active plan, control, BHA.</summary>
Public Class NavToolTests

    ''' <summary>The rows the query returns, each its columns joined by "|".</summary>
    Private Shared Function Rows(ByVal Sql As String) As String()
        Dim found As New List(Of String)
        Using con As New SqlConnection(RTConnect), cmd As New SqlCommand(Sql, con)
            con.Open()
            Using r = cmd.ExecuteReader
                While r.Read
                    found.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture))))
                End While
            End Using
        End Using
        Return found.ToArray
    End Function

    ''' <summary>Signs the fixture's user in with the role given (UserRightsEnum) and loads the job.</summary>
    Private Shared Sub SignInAs(ByVal j As RTJobFixture, ByVal Role As Integer)
        Dim page As String = Path.Combine(j.Folder, "signin.json")
        File.WriteAllText(page, File.ReadAllText(page).Replace("""role"":3", """role"":" & Role))
        Assert.Equal("", j.SignIn("dd1", "secret"))
        Assert.True(j.Load())
        j.Form.SetupInterfacesForHawkEyeRT()
    End Sub

    ''' <summary>The job's plan in the store: vertical to 1000 ft (at 45°), built to 40° at Azimuth by EndOfBuild ft, then held to 6000 ft.</summary>
    Friend Shared Sub SavePlan(ByVal j As RTJobFixture, ByVal EndOfBuild As String, Optional ByVal Azimuth As Integer = 45)
        Dim plan = XElement.Parse("<trajectory uidWell=""W-RT1"" uidWellbore=""B-RT1"" uid=""T-PLAN""><nameWell>Rtload 1H</nameWell><name>Plan 1</name>" &
            String.Concat({"0|0|0", "1000|0|45", EndOfBuild & "|40|" & Azimuth, "6000|40|" & Azimuth}.Select(Function(s, i) "<trajectoryStation uid=""P" & i & """><md uom=""ft"">" & s.Split("|"c)(0) &
            "</md><incl uom=""dega"">" & s.Split("|"c)(1) & "</incl><azi uom=""dega"">" & s.Split("|"c)(2) & "</azi></trajectoryStation>")) &
            "<commonData><itemState>plan</itemState></commonData></trajectory>")
        For Each e In plan.DescendantsAndSelf
            e.Name = XNamespace.Get("http://www.witsml.org/schemas/131") + e.Name.LocalName
        Next
        plan.Save(Path.Combine(j.Folder, "witsml", "trajectory", "W-RT1", "B-RT1", "T-PLAN.xml"))
    End Sub

    ''' <summary>
    ''' The job loaded by a DD with a plan in the store (vertical to 1000 ft, built to 40° at Azimuth by 3000 ft, then held to
    ''' 6000 ft), and the virtual curve tied on at the last survey (2000 ft) and drilled on to 2060 ft; returns the form.
    ''' </summary>
    Private Shared Function DrillOnThePlan(ByVal j As RTJobFixture, Optional ByVal Azimuth As Integer = 45) As Form3D
        SavePlan(j, "3000", Azimuth)
        SignInAs(j, UserRightsEnum.DD)
        curNAVMotorYield = 10 : DoneToLoadVirtualPts = True : HadTieInForVirtualSurveys = False
        QuickSurveyCalculator.HistoryVirtSurveys.Clear()
        ResetVirtualSurveys(False)
        j.Form.LoadNewPointForVirtualSurveys(True, 2030, 0, 0, 0, 0, "2024-05-01T10:10:00", True)
        j.Form.LoadNewPointForVirtualSurveys(True, 2060, 0, 120, 5, 50, "2024-05-01T10:40:00", True)
        HadTieInForVirtualSurveys = False
        ResetVirtualSurveys(False)
        Return j.Form
    End Function

    ''' <summary>
    ''' Job 66: the DD accepts the current set point, the driller's poll shows it, the driller confirms, and the DD's
    ''' poll shows the acknowledgement; the server keeps the set point with both accounts. The driller sees it on his page.
    ''' </summary>
    <Fact>
    Public Sub SetPointAcceptedByTheDDIsConfirmedByTheDriller()
        Using j As New RTJobFixture(TypeUsage.NAV)
            SignInAs(j, UserRightsEnum.DD_Driller)
            Dim f As Form3D = j.Form
            f.cmbActInput.SelectedItem = "Slide" : f.txtEndMDInput.Text = "2100" : f.txtTargetTFInput.Text = "45" : f.txtWOBInput.Text = "20"
            f.txtDiffPressInput.Text = "300" : f.txtRPMInput.Text = "0" : f.txtSPM1Input.Text = "90" : f.txtMYInput.Text = "12"
            f.rtbDDComment.Text = "hold 45R"
            RTJobFixture.ClickPlaced(f.btnAcceptCurSP)
            Assert.Equal("Waiting To Acknowledge", f.txtDrillerACK.Text)

            f.CheckNewSetPointsForDriller(1)
            Assert.Equal({"Slide", "2100", "45", "hold 45R", "Confirm"}, {f.DCurActivity.Text, f.DCurEndMD.Text, f.DCurTargetTF.Text, f.txtDDComment.Text, f.btnDrillerConfirm.Text})
            Assert.True({f.DCurActivity, f.DCurEndMD, f.txtDDComment, f.btnDrillerConfirm}.All(Function(c) f.tabDrillerSP.Contains(c)) AndAlso f.TabSetPoints.Contains(f.txtDrillerACK), "the driller's set point on his page, the acknowledgement on the DD's")
            RTJobFixture.ClickPlaced(f.btnDrillerConfirm)
            f.CheckConfirmationFromDriller(1)
            Assert.Equal("Acknowledged", f.txtDrillerACK.Text)
            Assert.Equal({"1|1|dd1|dd1"}, Rows("SELECT SmallInt1, Acknowledge, DDAcct, DrillerAcct FROM NavSetPts"))
            f.txtSPM1Input.Text = "" : f.txtSPM2Input.Text = "80"   ' a new set point on pump 2 alone
            RTJobFixture.ClickPlaced(f.btnAcceptCurSP)
            Assert.Equal({"0", "80"}, {f.txtSPM1Driller.Text, f.txtSPM2Driller.Text})
        End Using
    End Sub

    ''' <summary>
    ''' Job 66, the drilling parameters: the DD sets rotate and slide WOB, string RPM and pump 1's strokes where the NAV
    ''' start places the editor and accepts them; the server keeps them, and a slide picked in the Activity list takes its
    ''' set point's WOB and strokes from them.
    ''' </summary>
    <Fact>
    Public Sub DrillingParametersAcceptedByTheDDGiveTheSetPoints()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                SignInAs(j, UserRightsEnum.DD)
                Dim f As Form3D = j.Form
                f.Rotate_WOB.Text = "25" : f.Rotate_StringRPM.Text = "60" : f.Slide_WOB.Text = "18"
                f.chkStroke1.Checked = True : f.Rotate_Stroke1.Text = "90" : f.Slide_Stroke1.Text = "85"
                RTJobFixture.ClickPlaced(f.btnAccept)
                Assert.Contains("|Rotate WOB`25.00|Rotate Differential Pressure`0.00|Rotate String RPM`60.00|Rotate Stroke 1`90|Rotate Stroke 2`0|Rotate Stroke 3`0|Slide WOB`18.00|", Rows("SELECT Parameters FROM NavDDSetPoints").Single)
                blnForm3DLoading = False
                f.cmbActInput.SelectedItem = "Slide"
                Assert.Equal({"18", "85"}, {f.txtWOBInput.Text, f.txtSPM1Input.Text})
            Finally
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 67: the DD approves a motor yield of 14°/100 ft; the server keeps it for the work curve, and at the next
    ''' start (no yield known yet) the virtual curve ties on at the last survey with that yield.
    ''' </summary>
    <Fact>
    Public Sub ApprovedMotorYieldIsTakenAtTheVirtualCurvesTieIn()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                SignInAs(j, UserRightsEnum.DD)
                j.Form.txtMYInput.Text = "14"
                RTJobFixture.ClickPlaced(j.Form.btnDDApply)
                Assert.Equal("Approved", j.Form.btnDDApply.Text)
                Assert.Equal({"1_L-TIME|14|dd1"}, Rows("SELECT ObjID, MotorYield, DDAcct FROM NAVMotorYield"))

                curNAVMotorYield = 0
                QuickSurveyCalculator.HistoryVirtSurveys.Clear()
                DoneToLoadVirtualPts = True
                RTJobFixture.ClickPlaced(j.Form.btnReloadVC)
                RTJobFixture.ClickPlaced(j.Form.btnRefreshVC)
                Assert.Equal(14, curNAVMotorYield)
                Assert.Equal({2000.0, 10, 50}, {VirtualCurve.XSurvey(0).MD, VirtualCurve.XSurvey(0).Inc, VirtualCurve.XSurvey(0).Azm})
                RTJobFixture.ClickPlaced(j.Form.radVirtualCurve)
                Assert.Equal(3, CInt(j.Form.GridWellData.Tag))
            Finally
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 68: with a plan in the store (40° at 45° from 3000 ft) and the virtual curve drilled on 60 ft from the last
    ''' survey, Create shoots the active plan onto the plan, pressed again it shoots the same plan, Send keeps it on the
    ''' server, a shot at another DLS is undone back to the plan sent, and the drill curve shot onto it, also at the next
    ''' start before a time-log row, starts on the virtual curve, ends on its target and is saved with the NAV curves; at a
    ''' yield too small to end there, it turns toward the target to where it comes nearest it.
    ''' </summary>
    <Fact>
    Public Sub ActivePlanShotSentAndUndone()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                Dim f As Form3D = DrillOnThePlan(j)
                f.txtActivePlanDLS.Text = "6"
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Assert.Equal({"40.0", "45.0"}, {f.targ1INC.Text, f.Targ1AZM.Text})
                Dim tangent As String = f.txtNavTangent.Text
                Dim target() As Double = {f.curBackbone.TargetTVD, f.curBackbone.TargetNS, f.curBackbone.TargetEW}
                Dim EndsOnTarget = Sub(c As Surveys.XSurv)
                                       Dim e As Surveys.Survey = c.XSurvey(c.XSurvey.Count - 1)
                                       Assert.True({e.TVD, e.NS, e.EW}.Zip(target, Function(a, b) Math.Abs(a - b)).Max < 0.1, c.Curvename & " ends at TVD " & e.TVD & ", not on the target at " & target(0))
                                   End Sub
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Assert.Equal(tangent, f.txtNavTangent.Text)
                EndsOnTarget(TargetCurve)
                RTJobFixture.ClickPlaced(f.btnAPSave)
                Assert.Equal({indexWorkCurve & "_L-TIME|dd1"}, Rows("SELECT objid, DDAcct FROM NavBackbone"))
                f.txtActivePlanDLS.Text = "9"
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Assert.NotEqual(tangent, f.txtNavTangent.Text)
                RTJobFixture.ClickPlaced(f.btnAPUndo)
                Assert.Equal({"6", tangent}, {f.txtActivePlanDLS.Text, f.txtNavTangent.Text})
                EndsOnTarget(TargetCurve)
                ' The next start, before a time-log row: the history holds the load's points (MD, TFO, DLS and mode only) and
                ' the virtual curve is rebuilt on them; the drill curve starts on its survey at 2030 ft.
                QuickSurveyCalculator.HistoryVirtSurveys = QuickSurveyCalculator.HistoryVirtSurveys.Select(Function(q) New clsQuickSurvey With {.MD = q.MD, .TFO = q.TFO, .DLS = q.DLS, .SurveyMode = q.SurveyMode}).ToList
                RTJobFixture.ClickPlaced(f.btnRefreshVC)
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Dim v As Surveys.Survey = VirtualCurve.XSurvey(1), d As Surveys.Survey = DrillCurve.XSurvey(0)
                Assert.Equal({2030.0, v.Inc, v.Azm, Math.Round(v.TVD, 1)}, {d.MD, d.Inc, d.Azm, Math.Round(d.TVD, 1)})
                f.ShootDrillCurve()
                EndsOnTarget(DrillCurve)
                RTJobFixture.ClickPlaced(f.bntSaveVCBCDDCurves)
                Assert.DoesNotContain(j.Shown, Function(m) m.StartsWith("Total time"))
                Assert.Equal(DrillCurve.XSurvey.Cast(Of Surveys.Survey).Select(Function(s) s.MD), ReadNAVDrillCurve().XSurvey.Cast(Of Surveys.Survey).Select(Function(s) s.MD))
                ' With no yield approved, the yield in force is the motor's least, 0.5°/100 ft, which can't end on the target: Create's
                ' drill curve turns toward it, within half a turn, to where it comes nearest it (square to the curve, nearer than its start).
                curNAVMotorYield = 0 : frmmodDD.DDEnvelope.DDMotor.Motor_Yield = 0
                CheckAndGetMotorYield()
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Dim start As Surveys.Survey = DrillCurve.XSurvey(0), last As Surveys.Survey = DrillCurve.XSurvey(DrillCurve.XSurvey.Count - 1), u(2) As Double
                GetUnitVector(last.Inc, last.Azm, u(0), u(1), u(2))
                Dim off() As Double = {target(1) - last.NS, target(2) - last.EW, target(0) - last.TVD}
                Assert.InRange(off(0) * u(0) + off(1) * u(1) + off(2) * u(2), -1, 1)
                Assert.True(off.Sum(Function(x) x * x) < (target(1) - start.NS) ^ 2 + (target(2) - start.EW) ^ 2 + (target(0) - start.TVD) ^ 2)
            Finally
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 42: the static target frame at the active plan's end, unticked where the NAV start places its box, leaves the
    ''' scene, and the next start finds it off.
    ''' </summary>
    <Fact>
    Public Sub StaticTargetFrameTurnedOffStaysOff()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                SignInAs(j, UserRightsEnum.DD)
                j.Form.LoadTargetFrameControls()
                j.Form.CreateTargetFrames(50, 20)
                blnForm3DLoading = False
                RTJobFixture.ClickPlaced(j.Form.chkStaticFrame)
                Assert.False(OuterTarWindow_End.IsMeshEnabled)
                blnForm3DLoading = True
                j.Form.LoadTargetFrameControls()
                Assert.False(j.Form.chkStaticFrame.Checked)
            Finally
                SaveSetting(strAppName, "Form3DSettings", "blnStaticFrame", "True")
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 66, the set points the plan gives: with the virtual curve drilled on to 2060 ft, the next tick of the live loop
    ''' offers the DD the plan's section the bit is in as the current set point (a slide from 1000 to 3000 ft at the
    ''' section's tool face at its start, 30° as it turns from 45° to 75°) and the hold after it as the next one (rotating
    ''' from 3000 to 6000 ft), both to accept.
    ''' </summary>
    <Fact>
    Public Sub LiveLoopOffersThePlansSectionAtTheBitAsSetPoints()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                Dim f As Form3D = DrillOnThePlan(j, 75)
                blnForm3DLoading = False
                f.ChangeCurCurve("SURVEY", True) : f.RenderTV(0, True)  ' the look-at point on the last survey (10°), where the start puts it
                NavLiveTests.Tick(f.Timer12)
                Assert.Equal({"Slide", "1000.00", "3000.00", "30.0", "Rotate", "3000.00", "6000.00", "Accept"},
                             {f.cmbActCur.Text, f.txtStartMDCur.Text, f.txtEndMDCur.Text, f.txtTargetTFCur.Text, f.cmbActNextNAV.Text, f.txtStartMDNextNAV.Text, f.txtEndMDNextNAV.Text, f.btnAcceptCurSP.Text})
            Finally
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 66 for a DD&amp;Driller: the polls of both roles (TimerDD, TimerDriller) on the job's server leave the window
    ''' thread at least half of its time: twenty ticks of each take less than ten of their intervals.
    ''' </summary>
    <Fact>
    Public Sub PollsOfTheDDAndTheDrillerLeaveTheWindowThreadTime()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                SignInAs(j, UserRightsEnum.DD_Driller)
                blnForm3DLoading = False
                Dim watch = Diagnostics.Stopwatch.StartNew
                For i As Integer = 1 To 20
                    NavLiveTests.Tick(j.Form.TimerDD)
                    NavLiveTests.Tick(j.Form.TimerDriller)
                Next
                Assert.InRange(watch.ElapsedMilliseconds, 0, 10 * j.Form.TimerDriller.Interval)
            Finally
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 71: the KPI sheets that NAV's start collects: from the day's time log (as the time-log thread keeps it, its
    ''' channels those of the job's configuration) the day's KPI sheet and the whole job's, with the channel names, the
    ''' units, the local log time and the time between rows. The progress form it shows is made on the window's thread.
    ''' </summary>
    <Fact>
    Public Sub KpiSheetsOfTheJobsDays()
        Using j As New RTJobFixture(TypeUsage.NAV)
            SignInAs(j, UserRightsEnum.DD)
            Dim day As String = Path.Combine(LT_Viewer.FolderRTJob, "L-TIME", "2024_05_01.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(day))
            File.WriteAllText(day, "<logs xmlns=""http://www.witsml.org/schemas/131"" version=""1.3.1.1"">" &
                XElement.Load(Path.Combine(j.Folder, "witsml", "log", "W-RT1", "B-RT1", "L-TIME.xml")).ToString & "</logs>")
            LT_Viewer.GetCurveInfo("`TIME|`DEPT|`BDEP|`|`WOB", "Time")
            LT_Viewer.BuildTS(LT_Viewer.GetTimeLogFromFile(New Date(2024, 5, 1), "L-TIME"))
            LT_Viewer.curMinDate = New Date(2024, 5, 1, 10, 0, 0, DateTimeKind.Utc) : LT_Viewer.curMaxDate = LT_Viewer.curMinDate
            Dim kpi As String = Path.Combine(ApplicationPath, "KPIData", "Rtload 1H")
            Try
                ' The start's window is up (its shown controls made, as its right pane) and goes on with its messages while
                ' the thread works; the thread's progress form is made and shown on the window's thread.
                j.Form.Handle.ToString() : j.Form.RightTab.Handle.ToString()
                CreateThread_CollectKPIData()
                Dim madeOnTheThread As Boolean = False
                Do While ThreadGenerateKPIData.IsAlive
                    Application.DoEvents()
                    madeOnTheThread = madeOnTheThread OrElse Application.OpenForms.OfType(Of ProgressInfo).Any(Function(p) p.InvokeRequired)
                Loop
                Assert.False(madeOnTheThread, "A progress form made on the KPI thread")
                Dim lines() As String = File.ReadAllLines(Path.Combine(kpi, "2024_05_01.csv"))
                Assert.StartsWith("Log Time,Hole Depth,Bit Depth,WOB,Delta,Survey_Inc,", lines(0))
                Assert.StartsWith("s,ft,ft,klbf,s,deg,", lines(1))
                Assert.Equal({Format(New Date(2024, 5, 1, 10, 0, 5, DateTimeKind.Utc).ToLocalTime, "MM/dd/yy hh:mm:ss tt"), "1991", "1986", "12.6", "5"}, lines(4).Split(","c).Take(5))
                Assert.Equal(lines, File.ReadAllLines(Path.Combine(kpi, "AllDays.csv")))
            Finally
                LT_Viewer.TS = New LT_Viewer.TimeLogData : LT_Viewer.arrTimeIndex = Nothing
                LT_Viewer.curMinDate = Nothing : LT_Viewer.curMaxDate = Nothing
                Directory.Delete(Path.Combine(ApplicationPath, "KPIData"), True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 69: the DD takes control (a NAVActiveDD row, the steering buttons enabled); when another DD takes it
    ''' later, the active-DD poll hands the buttons over.
    ''' </summary>
    <Fact>
    Public Sub ControlPassesToTheDDWhoTookItLast()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                SignInAs(j, UserRightsEnum.DD)
                RTJobFixture.ClickPlaced(j.Form.btnTakeControl)
                Assert.Equal("You Have Control", j.Form.btnTakeControl.Text)
                Assert.Equal({"dd1"}, Rows("SELECT DDAccount FROM NAVActiveDD"))

                Threading.Thread.Sleep(20)
                UserID = "dd2"
                DDTakeControl()
                UserID = "dd1"
                ReadActiveDD()
                Assert.Equal({"Take Control", "User ""dd2"" has control."}, {j.Form.btnTakeControl.Text, j.Form.rtbAlertsForDD.Text})
                Assert.False(j.Form.btnAPSave.Enabled)
            Finally
                LastDDAcct = ""
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 70: the BHA of the work curve's last station (BHA 2 of its job: a bit and a motor, 500 gpm from 1500 ft)
    ''' shown by Get BHA, and the hydraulics window's annular velocity around the motor in the 8.5 in hole.
    ''' </summary>
    <Fact>
    Public Sub BhaOfTheLastStationAndItsHydraulics()
        Using j As New RTJobFixture(TypeUsage.NAV)
            SignInAs(j, UserRightsEnum.DD)
            Dim c As Surveys.XSurv = CurXSurveys(CStr(indexWorkCurve))
            c.XSurvey(c.XSurvey.Count - 1).BHAno = "2"
            Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("INSERT INTO tblBHAitems ([Job no ID], [BHA #], [Item No], [Serial Number], Description, ID, OD, Length) " &
                    "VALUES (@j, 2, 1, 'B-1', 'Bit', 0, 8.5, 1), (@j, 2, 2, 'M-7', 'Motor', 5, 6.75, 30); INSERT INTO TBLBHAHYDINPUTS ([Job ID], [BHA #], Depth, Flowrate) VALUES (@j, 2, 1500, 500)", con)
                cmd.Parameters.AddWithValue("@j", If(c.Jobno, ""))
                con.Open()
                cmd.ExecuteNonQuery()
            End Using

            RTJobFixture.ClickPlaced(j.Form.rbGetBHA)
            Assert.Contains(j.Shown, Function(m) m.Contains("BHA No = 2") AndAlso m.Contains("M-7" & vbTab & "Motor") AndAlso m.Contains("1500" & vbTab & "500"))
            ' The 3-D page at the start's window size: the tab control sizes its pages once it has its window, as when the form is shown.
            j.Form.LeftTab.SelectedTab = j.Form.TabPage3D
            j.Form.LeftTab.Handle.ToString() : j.Form.LeftTab.PerformLayout()
            Dim shown As New Rectangle(Point.Empty, j.Form.btnHydraulics.Size), ctl As Control = j.Form.btnHydraulics
            Do Until ctl Is j.Form.TabPage3D
                shown.Offset(ctl.Location) : ctl = ctl.Parent
            Loop
            Assert.True(j.Form.TabPage3D.ClientRectangle.Contains(shown), "Hydraulics at " & shown.ToString & " lies outside the 3-D view's page")
            RTJobFixture.ClickPlaced(j.Form.btnHydraulics)
            Dim w As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Text = "BHA Hydraulics - flow 500 gpm")
            Dim grid As DataGridView = w.Controls.OfType(Of DataGridView).Single
            Assert.Equal({"2", "1969.00", "6.75", "8.5", "459.2"}, grid.Rows(1).Cells.Cast(Of DataGridViewCell).Select(Function(x) CStr(x.Value)))
            w.Close()
        End Using
    End Sub

    ''' <summary>Job 70: a job row and a BHA row added in BHA Input and typed into its grids are saved under the signed-in job, the work curve's.</summary>
    <Fact>
    Public Sub BhaInputSavesTheRowsUnderTheJob()
        Using j As New RTJobFixture(TypeUsage.NAV)
            SignInAs(j, UserRightsEnum.DD)
            RTJobFixture.Click(j.Form.BHAInput)
            Dim f As BHAInput = Application.OpenForms.OfType(Of BHAInput).Single
            For Each g In {f.gridJob, f.gridBHA}
                f.TabControl1.SelectedTab = CType(g.Parent, TabPage)
                f.btnAdd.PerformClick()
                g.CurrentCell = g.Rows(0).Cells(If(g Is f.gridJob, "Company", "BHA #"))
                g.BeginEdit(True)
                g.EditingControl.Text = If(g Is f.gridJob, "Acme", "1")
                g.EndEdit()
            Next
            f.btnOK.PerformClick()
            Assert.True(f.IsDisposed)
            Dim saved As New List(Of String)
            Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("SELECT [Job ID], Company FROM tblJOB; SELECT [job no id], [BHA #] FROM tblBHAINFO", con)
                con.Open()
                Using r = cmd.ExecuteReader
                    Do
                        While r.Read : saved.Add(r(0) & " " & r(1)) : End While
                    Loop While r.NextResult
                End Using
            End Using
            Assert.Equal("W-RT1", CurXSurveys(CStr(indexWorkCurve)).Jobno)
            Assert.Equal({"W-RT1 Acme", "W-RT1 1"}, saved)
        End Using
    End Sub

    ''' <summary>Job 68: a tangent typed into the active plan, its box then entered and left again unchanged, is the hold that Create shoots.</summary>
    <Fact>
    Public Sub ActivePlanKeepsTheTypedTangent()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Try
                Dim f As Form3D = DrillOnThePlan(j)
                f.txtActivePlanDLS.Text = "6"
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Dim Visit = Sub(Text As String)
                                For Each m In {"OnGotFocus", "OnLostFocus"}
                                    GetType(Control).GetMethod(m, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.txtNavTangent, {EventArgs.Empty})
                                    If m = "OnGotFocus" Then f.txtNavTangent.Text = Text
                                Next
                            End Sub
                Visit("500")
                Visit("500")
                RTJobFixture.ClickPlaced(f.btnAPCreate)
                Assert.Equal("500", f.txtNavTangent.Text)
            Finally
                NavLiveTests.Reset()
            End Try
        End Using
    End Sub

    ''' <summary>Job 67: the motor-yield grid sorted by its end survey, Delete on the row selected deletes that analysis row.</summary>
    <Fact>
    Public Sub SortedMotorYieldGridDeletesTheSelectedRow()
        Using f As New Form3D
            Dim t As DataTable = f.RTDataSet.Tables("NavSurveysAnalysis")
            t.Rows.Add("a", "1", 2000, 2050) : t.Rows.Add("a", "1", 2050, 2100)
            Dim v = f.gridMY.Controls.OfType(Of DataGridView).First
            v.Sort(v.Columns("EndSurvey"), System.ComponentModel.ListSortDirection.Descending)
            v.ClearSelection() : v.Rows(0).Selected = True
            RTJobFixture.Click(f.btnDeleteRow)
            Assert.Equal(2050.0, CDbl(t.Rows.Cast(Of DataRow).Single()("EndSurvey")))
        End Using
    End Sub
End Class
