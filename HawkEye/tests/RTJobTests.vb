Imports System.Data.SqlClient
Imports System.IO
Imports Surveys

''' <summary>The real-time and NAV viewers' jobs on the stand-ins (RTJobFixture): sign-in, loading a job from the WITSML store and the SQL Server, the SurCon feed, edits pushed back.</summary>
Public Class RTJobTests

    ''' <summary>The rows the query returns, each its columns joined by "|".</summary>
    Private Shared Function Rows(ByVal Connect As String, ByVal Sql As String) As String()
        Dim found As New List(Of String)
        Using con As New SqlConnection(Connect), cmd As New SqlCommand(Sql, con)
            con.Open()
            Using r = cmd.ExecuteReader
                While r.Read
                    found.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture))))
                End While
            End Using
        End Using
        Return found.ToArray
    End Function

    Private Shared Function Texts(ByVal Items As Xceed.SmartUI.SmartItemCollection) As IEnumerable(Of String)
        Return Items.Cast(Of Xceed.SmartUI.SmartItem).SelectMany(Function(n) {n.Text}.Concat(Texts(n.Items)))
    End Function

    ''' <summary>
    ''' Job 54: the preset ways reach the SQL Server: user-dd at the address the user types, user "local" at the
    ''' LocalDB setting's server and the RTLocal file in the drive's HawkEye folder; a wrong password is refused.
    ''' </summary>
    <Fact>
    Public Sub PresetSignInsReachTheServer()
        Dim drive As String = DriveName
        Using j As New RTJobFixture
            Try
                LT_Viewer.ConnectedToSQL = False
                Assert.Equal("", j.SignIn("user-dd", "any", j.SqlAddress))
                Assert.True(LT_Viewer.ConnectedToSQL)
                Dim b As New SqlConnectionStringBuilder(RTConnect)
                Assert.Equal({j.SqlAddress, "HawkEyeRTNav", "sa"}, {b.DataSource, b.InitialCatalog, b.UserID})
                Assert.Equal({"PRIRIREX-Test1", "DD"}, {LT_Viewer.curJob.welluid, RT_UserRole})

                DriveName = j.Folder & Path.DirectorySeparatorChar
                Dim file As String = Path.Combine(j.Folder, "HawkEye", "Data", "RTLocal.hawkeye.mdf")
                Directory.CreateDirectory(Path.GetDirectoryName(file))
                SqlServer.Server.Make(file, Path.Combine(ApplicationPath, "Database", "HawkEyeSchema.sql"), "realtime")
                LT_Viewer.ConnectedToSQL = False
                Assert.Equal("", j.SignIn("local", "local"))
                Assert.True(LT_Viewer.ConnectedToSQL)
                b = New SqlConnectionStringBuilder(RTConnect)
                Assert.Equal({j.SqlAddress, "hawkeye", file}, {b.DataSource, b.UserID, SqlServer.Server.LocalPath(b.AttachDBFilename)})
                Assert.Equal({"bafbb90d-e03b-4378-8100-8a40ebe85156", "1"}, {LT_Viewer.curJob.welluid, CStr(RT_CustomerID)})

                Assert.Equal("Invalid username or password.", j.SignIn("local", "wrong"))
            Finally
                DriveName = drive
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 55: a job signed in on the web page is loaded as the RT viewer's start loads it: the working file made from
    ''' the template holds the store's well, its trajectory's stations, target, formation and casing, the tree shows
    ''' them, and the server keeps the job's UniqueJob and JobData rows with its wellbore and time log. The RT setup
    ''' gives the Project tab's well list the user's jobs at the one loaded; choosing the user's second job (well
    ''' W-RT2 of the store) loads it into its own working file, its readouts on its time log's last row, and choosing the first again opens its file as it was.
    ''' The title names the well chosen; back on the first while its time log has no rows, no readout of the second stays shown until its rows come.
    ''' </summary>
    <Fact>
    Public Sub JobLoadsFromTheStoreAndTheServer()
        Using j As New RTJobFixture
            For Each f In Directory.GetFiles(Path.Combine(j.Folder, "witsml"), "*.xml", SearchOption.AllDirectories).Where(Function(x) x.Contains("W-RT1"))
                Directory.CreateDirectory(Path.GetDirectoryName(f.Replace("W-RT1", "W-RT2")))
                File.WriteAllText(f.Replace("W-RT1", "W-RT2"), File.ReadAllText(f).Replace("W-RT1", "W-RT2").Replace("Rtload 1H", "Rtload 2H").Replace(">2.5<", ">3.5<").Replace(">MWD<", ">MWD 2<").Replace(",1991,", ",2991,"))
            Next
            Dim signIn As String = Path.Combine(j.Folder, "signin.json"), json As String = File.ReadAllText(signIn)
            File.WriteAllText(signIn, json.Replace("}]}]", "}," & json.Split({"""jobs"":["}, StringSplitOptions.None)(1).Replace("]}]", "").Replace("W-RT1", "W-RT2").Replace("Rtload 1H", "Rtload 2H") & "]}]"))
            Assert.Equal("", j.SignIn("dd1", "secret"))
            Assert.True(LT_Viewer.ConnectedToWITSML AndAlso LT_Viewer.ConnectedToSQL)
            Assert.True(j.Load())
            Assert.Equal({"W-RT1.hawkeye.mdf", "WITSML", "WITSML", "Rtload 1H", "Rtload 1H", "MWD", "Landing (5000.00)"}, Texts(j.Form.SmartTreeView1.Items))
            Dim c As XSurv = CurXSurveys(1)
            Assert.Equal({"MWD", "B-RT1", "T-RT1"}, {c.Curvename, c.WellboreUid, c.TrajUid})
            Assert.Equal({0, 0, 0, 1000, 2.5, 45, 2000, 10, 50}, c.XSurvey.Cast(Of Survey).SelectMany(Function(s) {s.MD, s.Inc, s.Azm}))
            Assert.Equal({"Austin Chalk|4500|4700"}, Rows(ConnectString, "SELECT Name, [Top], Bottom FROM tblWellpathFormation WHERE Struct_ID = 1"))
            Assert.Equal({"0|1500|9.625"}, Rows(ConnectString, "SELECT [Top Depth], [Set Depth], OD FROM tblWellPathCasing WHERE Well_ID = 1"))
            Assert.Equal({"W-RT1"}, Rows(RTConnect, "SELECT Job FROM UniqueJob WHERE Company = '7'"))
            Assert.Equal({"B-RT1|L-TIME"}, Rows(RTConnect, "SELECT workingWbUID, WorkingTimeLog FROM JobData"))
            Rows(RTConnect, "UPDATE tblLogMaster SET strCurveInfos = '`TIME|`DEPT|`BDEP'")           ' both jobs' time log channels mapped, the second's hole depth on BDEP
            RTJobFixture.MapChannels("W-RT2", "`TIME|`BDEP|`DEPT")
            blnForm3DLoading = True                                               ' as Form3D_Load runs the setup
            j.Form.RunCriticalSetupForHawkEyeRT()
            LT_Viewer.TestThread.Join()
            Dim working As String = WorkingRTFile
            blnForm3DLoading = False                                              ' as the form's Load leaves it
            Try
                Assert.Equal({"W-RT1|Rtload 1H", "W-RT2|Rtload 2H"}, j.Form.cmbWellList.Items.Cast(Of Data.DataRowView).Select(Function(r) r("welluid") & "|" & r("wellname")))
                Assert.Equal("W-RT1", j.Form.cmbWellList.SelectedValue)
                For Each well As String In {"W-RT2", "W-RT1"}
                    Dim before As String = ConnectString, radius As Single = If(well = "W-RT1", 321, 123)
                    sngRadius = radius
                    Dim log As String = Path.Combine(j.Folder, "witsml", "log", well, "B-RT1", "L-TIME.xml"), logRows As String = File.ReadAllText(log)
                    If well = "W-RT1" Then File.WriteAllText(log, Text.RegularExpressions.Regex.Replace(logRows, "<data>.*?</data>", ""))      ' back on W-RT1 before its time log's next rows
                    j.Form.cmbWellList.SelectedValue = well
                    LT_Viewer.StopTimer1Thread() : LT_Viewer.StopTimersForMessages()
                    j.Form.ThreadTraj.Join() : If j.Form.ThreadTime IsNot Nothing Then j.Form.ThreadTime.Join()
                    Dim name As String = If(well = "W-RT1", "Rtload 1H", "Rtload 2H"), inc As String = If(well = "W-RT1", "2.5", "3.5")
                    Assert.Equal({well & ".hawkeye.mdf", "WITSML", "WITSML", name, name, If(well = "W-RT1", "MWD", "MWD 2"), "Landing (5000.00)"},
                                 Texts(j.Form.SmartTreeView1.Items).Where(Function(t) Not t.StartsWith("Shade - ")))     ' the copy the RT poll draws of the store's trajectory
                    Assert.Equal({"0|0|0", "1000|" & inc & "|45", "2000|10|50"}, Rows(ConnectString, "SELECT MD, Inc, AZIMUTH FROM SURVEYS WHERE Well_ID = 1 ORDER BY MD"))
                    Assert.Equal({"Landing|5000"}, Rows(ConnectString, "SELECT Name, TVD FROM TARGETS"))
                    Assert.Equal(CStr(radius), Rows(before, "SELECT CameraSetup FROM WinSURV3DSettings").Single.Split("|"c)(8))   ' the view left is kept in its own well's file
                    Assert.Equal({"Austin Chalk|4500|4700"}, Rows(ConnectString, "SELECT Name, [Top], Bottom FROM tblWellpathFormation WHERE Struct_ID = 1"))
                    Assert.Equal({"0|1500|9.625"}, Rows(ConnectString, "SELECT [Top Depth], [Set Depth], OD FROM tblWellPathCasing WHERE Well_ID = 1"))
                    NavLiveTests.Tick(j.Form.Timer12)
                    Assert.Contains(" | " & name & " | ", j.Form.Text)                                          ' the title names the well shown
                    If well = "W-RT1" Then                                                ' nothing read of W-RT2 is shown until W-RT1's rows come
                        Assert.Equal("", j.Form.txtHoleDepth2.Text)
                        File.WriteAllText(log, logRows.Replace("2024-05-01T10:00:0", Format(Date.UtcNow.AddSeconds(-30), "yyyy-MM-ddTHH:mm:0")))
                        j.Form.GetTimeLog() : NavLiveTests.Tick(j.Form.Timer12)                ' the loop's next read of the time log
                    End If
                    Assert.Equal(If(well = "W-RT1", "1991.00", "1986.00"), j.Form.txtHoleDepth2.Text)             ' its last row, as old as the other well's, on its own channels
                Next
                Assert.Equal(123, sngRadius)                                           ' W-RT1's view as it was left
            Finally
                blnForm3DLoading = True
                j.Form.cmbWellList.DataSource = Nothing                               ' the jobs' table outlives this form, as it does not in the program
                File.Delete(working.Replace("W-RT1", "W-RT2"))
                If Directory.Exists(LT_Viewer.FolderRTJob.Replace("W-RT1", "W-RT2")) Then Directory.Delete(LT_Viewer.FolderRTJob.Replace("W-RT1", "W-RT2"), True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 63: the loaded job's target moved (its Easting typed in the Target List, its depth) and Save Data reach the
    ''' job's store (under the target's uid) and its server (the job's tables and its message), the scene's targets
    ''' still on the refilled table; Tar Delete, saving on the server at once, takes the target out of the store; the job then loads from the server's message with the store out of reach.
    ''' </summary>
    <Fact>
    Public Sub SavedEditsReachTheStoreAndTheServer()
        Using j As New RTJobFixture
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            Using t As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler t.Tick, Sub() Windows.Forms.Application.OpenForms.OfType(Of frmTargetsList).ToList.ForEach(
                    Sub(d)
                        t.Stop()
                        d.gridAuthor.CurrentCell = d.gridAuthor.Rows(0).Cells("Easting")
                        d.gridAuthor.BeginEdit(True)
                        d.gridAuthor.EditingControl.Text = "420"
                        d.btnOK.PerformClick()
                        d.Close()
                    End Sub)
                t.Start()
                RTJobFixture.ClickPlaced(j.Form.rbTargetList_2)
            End Using
            j.Form.XTARGETS(1).TargetInfo.TVD = 5100
            Rows(ConnectString, "UPDATE tblWellPathCasing SET Size = ''")    ' a casing of no size: the store's casing is sent again
            RTJobFixture.Click(j.Form.mnuSaveData)
            Assert.True(File.Exists(Path.Combine(j.Folder, "witsml", "wbGeometry", "W-RT1", "B-RT1", "Casing.xml")))
            Assert.Equal(420.0, j.Form.XTARGETS(1).TargetInfo.Easting)
            Dim stored = XElement.Load(Path.Combine(j.Folder, "witsml", "target", "W-RT1", "B-RT1", "TG-1.xml"))
            Assert.Equal({"420", "5100"}, {"dispEwCenter", "tvd"}.Select(Function(n) stored.Elements.First(Function(e) e.Name.LocalName = n).Value))
            Dim saved As String = Rows(RTConnect, "SELECT BigStr FROM JobData").Single
            Assert.StartsWith("<![CDATA[", saved)
            Assert.Single(Rows(RTConnect, "SELECT ID FROM TablesTrack WHERE targets IS NOT NULL AND survinfo IS NOT NULL"))
            LT_Viewer.SaveManuallyOnServer = False : IndTarget = 1 : j.Answer = "Yes"      ' Tar Delete of its menu, saved to the store at once
            j.Form.mnuTarDelete.PerformClick()
            Assert.False(File.Exists(Path.Combine(j.Folder, "witsml", "target", "W-RT1", "B-RT1", "TG-1.xml")))

            j.Store.Close()
            j.Restart()
            j.SignIn("dd1", "secret")
            Assert.False(LT_Viewer.ConnectedToWITSML)
            Assert.True(j.Load())
            Assert.Equal({"W-RT1.hawkeye.mdf", "WITSML", "WITSML", "Rtload 1H", "Rtload 1H", "MWD", "Landing (5100.00)"}, Texts(j.Form.SmartTreeView1.Items))
            Assert.Equal(3, CurXSurveys(1).XSurvey.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Job 57 in HawkEye NAV: the job's working trajectory is its SurCon server, whose settings the server keeps
    ''' (WriteToSurconServerSettings); the job loaded again reads them, the DD retrieves the real-time curve on the
    ''' job's slot, and the new curve takes the SurCon stand-in's stations, none while the password is wrong; till its
    ''' first, the loop's readouts go on, with no survey (-9999.95), and it logs no error.
    ''' </summary>
    <Fact>
    Public Sub NavJobTakesItsSurconServerFromTheServer()
        Dim data As String = Path.GetTempFileName()
        File.WriteAllText(data, "[{""wellboreId"":""WB-7"",""surveys"":[{""md"":0,""inc"":0,""azi"":0},{""md"":1000,""inc"":2.5,""azi"":45},{""md"":2100,""inc"":12,""azi"":52}]}]")
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim surcon = SurConServer.SurConServer.Start(port, data, "dd", "secret")
        Try
            Using j As New RTJobFixture(TypeUsage.NAV)
                j.SignIn("dd1", "secret")
                Assert.True(j.Load())
                Rows(RTConnect, "UPDATE tblLogMaster SET strCurveInfos = '`TIME|`DEPT|`BDEP'")
                LT_Viewer.WriteToSurconServerSettings("WB-7", "{""Url"":""http://127.0.0.1:" & port & "/wellbores"",""UN"":""dd"",""PD"":""secret"",""wellboreId"":""WB-7""}")
                LT_Viewer.UpdateAzureJobData(LT_Viewer.curJob.wbuid, "-1", "", "", LT_Viewer.curJob.timeloguid, "", False, False)
                NAVSurconWellbore = New NAV_SurconWellbore
                j.Restart()
                j.SignIn("dd1", "secret")
                Assert.True(j.Load())
                Assert.Equal({"-1", "WB-7", "dd"}, {LT_Viewer.curJob.trajuid, LT_Viewer.curJob.wellboreIdOnSurcon, NAVSurconWellbore.UN})

                RetrieveRealTimeCurve(j)
                Dim curve As XSurv = CurXSurveys(indexWorkCurve)
                Assert.Equal({"-1", "0"}, {curve.TrajUid, CStr(curve.XSurvey.Count)})

                NAVSurconWellbore.PD = "wrong"
                LT_Viewer.blnUpdateTrajectory = False
                LT_Viewer.CheckTrajChanged()
                Assert.False(LT_Viewer.blnUpdateTrajectory)
                Dim log As String = Path.Combine(ApplicationPath, "HawkEye_Exceptions.log")
                Dim logged As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
                j.Form.CreateThreadForTimeLog()
                j.Form.ThreadTime.Join()
                NavLiveTests.Tick(j.Form.Timer12)
                Assert.Equal({"-9999.95", "-9999.95"}, {j.Form.txtInc2.Text, j.Form.txtAzm2.Text})
                Assert.DoesNotContain("out of range", If(File.Exists(log), File.ReadAllText(log).Substring(logged), ""))
                NAVSurconWellbore.PD = "secret"
                LT_Viewer.CheckTrajChanged()
                j.Form.UpdateTrajectory()
                Assert.Equal({0, 0, 0, 1000, 2.5, 45, 2100, 12, 52}, curve.XSurvey.Cast(Of Survey).SelectMany(Function(s) {s.MD, s.Inc, s.Azm}))

                RTJobFixture.Click(j.Form.mnuSaveData)
                j.Restart()
                j.SignIn("dd1", "secret")
                Assert.True(j.Load())
                File.WriteAllText(data, File.ReadAllText(data).Replace("]}]", ",{""md"":2200,""inc"":13,""azi"":53}]}]"))
                LT_Viewer.CheckTrajChanged()
                j.Form.UpdateTrajectory()
                Assert.Equal({"-1", "2200"}, {CurXSurveys(indexWorkCurve).TrajUid, CStr(CurXSurveys(indexWorkCurve).XSurvey.Cast(Of Survey).Last.MD)})
            End Using
        Finally
            NAVSurconWellbore = New NAV_SurconWellbore
            surcon.Close()
            File.Delete(data)
        End Try
    End Sub

    ''' <summary>The slot's menu as a right click on the job's slot opens it: Retrieve Real Time Curve, answered Yes, its new curve's dialog confirmed.</summary>
    Private Shared Sub RetrieveRealTimeCurve(ByVal j As RTJobFixture)
        Dim slot = All(j.Form.SmartTreeView1.Items).First(Function(n) Convert.ToString(n.Tag).StartsWith("SLO"))
        GetType(Form3D).GetMethod("SmartTreeView1_ItemMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(j.Form,
            {j.Form.SmartTreeView1, New Xceed.SmartUI.SmartItemMouseEventArgs(slot, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 1, 0, 0, 0))})
        Dim retrieve = j.Form.SmartTreeView1.ContextMenuStrip.Items("mnuRetrieveRealTimeCurve")
        Assert.True(retrieve.Available)
        j.Answer = "Yes"
        Using ok As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler ok.Tick, Sub() Windows.Forms.Application.OpenForms.OfType(Of AddNewWellPath).ToList.ForEach(Sub(d) d.btnOK.PerformClick())
            ok.Start()
            retrieve.PerformClick()
        End Using
    End Sub

    ''' <summary>
    ''' Job 6 in HawkEye RT on a job that follows the store's trajectory: Retrieve Real Time Curve on the job's slot adds a
    ''' work curve on that trajectory; the live loop's next read (the thread timer's minute, then the form's timer) fills it
    ''' with the trajectory's stations, and the read after takes a station the store gets, numbered on, with no exception logged.
    ''' </summary>
    <Fact>
    Public Sub RetrievedCurveTakesTheStoresTrajectory()
        Using j As New RTJobFixture
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            RetrieveRealTimeCurve(j)
            Dim curve As XSurv = CurXSurveys(indexWorkCurve)
            Assert.Equal({"B-RT1", "T-RT1", "0"}, {curve.WellboreUid, curve.TrajUid, CStr(curve.XSurvey.Count)})
            Dim log As String = Path.Combine(ApplicationPath, "HawkEye_Exceptions.log")
            Dim logged As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
            Dim read = Sub()
                           LT_Viewer.intTimer1Thread = 59
                           LT_Viewer.OnTimer1ThreadEvent(Nothing, Nothing)
                           NavLiveTests.Tick(j.Form.Timer12)
                       End Sub
            read()
            Assert.Equal({0, 0, 0, 1000, 2.5, 45, 2000, 10, 50}, curve.XSurvey.Cast(Of Survey).SelectMany(Function(s) {s.MD, s.Inc, s.Azm}))
            Dim traj As String = Path.Combine(j.Folder, "witsml", "trajectory", "W-RT1", "B-RT1", "T-RT1.xml")
            File.WriteAllText(traj, File.ReadAllText(traj).Replace("<commonData>", "<trajectoryStation uid=""S3""><md uom=""ft"">2100</md><incl uom=""dega"">12</incl><azi uom=""dega"">52</azi></trajectoryStation><commonData>"))
            read()
            Assert.Equal({2000, 2100}, curve.XSurvey.Cast(Of Survey).Skip(2).Select(Function(s) s.MD))
            Assert.Equal({1, 2, 3, 4}, curve.XSurvey.Cast(Of Survey).Select(Function(s) s.Count))
            Assert.DoesNotContain("out of range", If(File.Exists(log), File.ReadAllText(log).Substring(logged), ""))
        End Using
    End Sub

    Private Shared Iterator Function All(ByVal Items As Xceed.SmartUI.SmartItemCollection) As IEnumerable(Of Xceed.SmartUI.SmartItem)
        For Each n As Xceed.SmartUI.SmartItem In Items
            Yield n
            For Each d In All(n.Items)
                Yield d
            Next
        Next
    End Function

    ''' <summary>
    ''' Job 64 at a job's first load: the store lacks the job's well, the user agrees to initialize it, and the store
    ''' gets the well and its default wellbore, which the working file's tree then shows.
    ''' </summary>
    <Fact>
    Public Sub JobMissingFromTheStoreIsInitializedThere()
        Using j As New RTJobFixture
            Directory.Delete(Path.Combine(j.Folder, "witsml"), True)
            j.SignIn("dd1", "secret")
            j.Answer = "Yes"
            Assert.True(j.Load())
            Assert.Contains(j.Shown, Function(m) m.StartsWith("No Well Data"))
            Assert.True(File.Exists(Path.Combine(j.Folder, "witsml", "wellbore", "W-RT1", LT_Viewer.DefaultWellboreUid & ".xml")))
            Assert.Equal({"W-RT1.hawkeye.mdf", "WITSML", "WITSML", "Rtload 1H", "Rtload 1H"}, Texts(j.Form.SmartTreeView1.Items))
        End Using
    End Sub

    ''' <summary>
    ''' Job 55 after job 56: a survey that arrived at the MWD curve in a session after the plan was loaded (its SURVEYS
    ''' row numbered after the plan's) was saved with the job; the job opens again from the server's saved project, with it.
    ''' </summary>
    <Fact>
    Public Sub JobWhoseSessionSavedANewSurveyOpensAgainWithIt()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Dim w As XNamespace = "http://www.witsml.org/schemas/131"
            Dim plan = XElement.Parse(RTJobFixture.StoreFiles("trajectory/W-RT1/B-RT1/T-RT1").Replace("T-RT1", "T-PLAN").Replace("actual", "plan"))
            For Each e In plan.DescendantsAndSelf
                e.Name = w + e.Name.LocalName
            Next
            plan.Save(Path.Combine(j.Folder, "witsml", "trajectory", "W-RT1", "B-RT1", "T-PLAN.xml"))
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            Dim t As DataTable = New Dataset_Target().Tables("SURVEYS")
            Dim r As DataRow = t.NewRow
            r("Well_ID") = 1 : r("MD") = 2100 : r("Inc") = 12 : r("AZIMUTH") = 52 : r("Type") = DefaultSurveyTool : r("Comment") = " " : r("Date") = Now
            t.Rows.Add(r)
            j.Form.SURVEYSTableAdapter.Update(t)
            RTJobFixture.Click(j.Form.mnuSaveData)

            j.Store.Close()
            j.Restart()
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            Assert.Equal({0, 1000, 2000, 2100}, CurXSurveys(1).XSurvey.Cast(Of Survey).Select(Function(s) s.MD))
        End Using
    End Sub

    ''' <summary>
    ''' Job 55 at a NAV reopen: the start's time-log thread rewrites the day's log file while the loop's reader holds it open;
    ''' the file stays whole, with the day's rows. The time-log viewer open on the window lists the day the thread wrote.
    ''' </summary>
    <Fact>
    Public Sub ReopenRewritesTheDaysTimeLogWhileItIsRead()
        Using j As New RTJobFixture(TypeUsage.NAV)
            Dim first As Date = Date.Now.AddSeconds(-61)
            If first.Date < Date.Today Then first = Date.Today.AddSeconds(1)
            Dim gap As Double = (Date.Now - first).TotalSeconds / 12
            Dim log As String = Path.Combine(j.Folder, "witsml", "log", "W-RT1", "B-RT1", "L-TIME.xml")
            File.WriteAllText(log, Text.RegularExpressions.Regex.Replace(File.ReadAllText(log), "<data>.*</data>", String.Concat(Enumerable.Range(0, 12).Select(
                Function(n) "<data>" & Format(first.AddSeconds(gap * n).ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fffZ") & "," & (1990 + n) & ",1985,12.5</data>")), Text.RegularExpressions.RegexOptions.Singleline))
            j.SignIn("dd1", "secret")
            RTJobFixture.MapChannels("W-RT1", "`TIME|`DEPT|`BDEP|`|`WOB")
            Assert.True(j.Load())
            ' The window is up with the time-log viewer open (the "." key), and goes on with its messages while the thread
            ' works: the thread lists the day it writes in that viewer.
            Dim viewer As frmGetTimeLog = HawkEye.My.MyProject.Forms.frmGetTimeLog
            j.Form.Handle.ToString()
            viewer.Show()
            j.Form.CreateThreadForTimeLog()
            Do While j.Form.ThreadTime.IsAlive
                Windows.Forms.Application.DoEvents()
            Loop
            Windows.Forms.Application.DoEvents()
            Assert.Equal(first.Month & "-" & first.Day & "-" & first.Year & vbCrLf, viewer.txtLogList.Text)
            viewer.Close()
            j.Restart()
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            Using reader As New StreamReader(Path.Combine(LT_Viewer.FolderRTJob, "L-TIME", Format(first.ToUniversalTime, "yyyy_MM_dd") & ".xml"))
                j.Form.CreateThreadForTimeLog()
                j.Form.ThreadTime.Join()
            End Using
            Assert.Equal(12, LT_Viewer.GetTimeLogFromFile(first.ToUniversalTime.Date, "L-TIME").log(0).logData.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Tree Paste in HawkEye RT: a lease line sheet pasted on the job's field becomes a target of the job's file, and its change
    ''' reaches the job's server once the paste is done (a ChangesLog row of code 0 for its target under "targets").
    ''' </summary>
    <Fact>
    Public Sub PastedLeaseLineReachesTheServer()
        Using j As New RTJobFixture
            j.SignIn("dd1", "secret")
            Assert.True(j.Load())
            Windows.Forms.Clipboard.SetText(String.Join(vbCrLf, "[LEASELINES]" & vbTab & "[Leases]", "Name" & vbTab & "Lease A", "Close" & vbTab & "True",
                                                        "Inner" & vbTab & "False", "Offset" & vbTab & "0", "Flag" & vbTab & "0", "Sheet" & vbTab & "Leases", "Single" & vbTab & "True"))
            j.Answer = "Yes"
            j.Form.mnuTreePaste.PerformClick()
            Dim lease As XTarget = j.Form.XTARGETS(j.Form.XTARGETS.Count)
            Assert.Equal("Lease A", lease.TargetInfo.NAME)
            Assert.Single(Rows(RTConnect, "SELECT ObjectID FROM ChangesLog WHERE TableChange = 'targets' AND CodeChange = 0"), CStr(lease.TargetInfo.TARG_ID))   ' the paste's own, beside the new target's (1)
        End Using
    End Sub
End Class
