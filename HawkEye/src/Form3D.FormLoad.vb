' Runs the main form's startup in three stages. The first checks the runtime, installs
' prerequisites, prepares the local ISCWSA database and its connection, then branches on
' intViewer: Field processes license and security options, while RT and NAV show LT_FirstForm
' modally. The second stage builds charts, the 3D view, grids, timers and background threads for
' that mode, and ends the process with End when a graphics device or font error occurs. The third
' stage finishes mode-specific tabs and interfaces, and its Finally resumes layout, sizes the
' ribbon and sets Form3DLoaded. SetRTTitle then builds the RT and NAV caption from
' LT_Viewer.curJob.
Option Strict Off

Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports System.Data.SqlClient

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "----Form3D_Load event---"
    ''' <summary>
    ''' Layout stays suspended and the wait cursor shown from here until the last Finally block, so
    ''' every control change in between lands in one layout pass. The first stage has no handler of
    ''' its own. The later two Try blocks differ: the first reports errors to the user or ends the
    ''' process, and the second only logs them (showing them only in DebugMode).
    ''' </summary>
    Private Sub Form3D_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.SuspendLayout()
        Try
            ' The assembly resolve handler is hooked only when the library file exists; otherwise
            ' the button that calls it is hidden. An error in this check is caught and loading
            ' goes on.
            Dim win2Path As String = LocalPath("C:\ElleNex\WinSurv3\WinSurvWPF.dll")
            If (System.IO.File.Exists(win2Path) = False) Then
                Me.btnCallWinSurv3.Visible = False
            Else
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, New ResolveEventHandler(AddressOf MyResolveEventHandler)

            End If
        Catch ex As Exception

        End Try

        ' dtNow marks the start for the total time reported at the end. dtUnitLoad and
        ' tLastVariable collect the per-step timings that GetInterval records, which happen only
        ' when blnDebugVariable is True.
        Dim dtNow As Date = Now, dtStartLoad As Date = Now, dtUnitLoad As Date = Now
        Dim blnDebugVariable As Boolean = False, blnDisplayTimeElapsed As Boolean = False
        Dim tLastVariable As String = ""

        LT_Viewer.GetOverTime("Start Loading main form")
        ' Outside a debugger, MaxDepthOfVC and MaxLengthVC are set to 999999 and 500. Under a
        ' debugger both keep whatever values they already held.
        If Debugger.IsAttached Then
            DebugMode = True
        Else
            DebugMode = False
            MaxDepthOfVC = 999999
            MaxLengthVC = 500
        End If


        ' The ribbon starts at its maximum height; SetHeightForc1Ribbon sets it again once loading
        ' is done.
        Me.c1Ribbon1.Height = Me.intMaxSizeOfc1Ribbon1

        ' The form stays hidden while it loads, and the splash screen carries the progress text
        ' instead.
        Me.Visible = False
        Me.lblMainStatus.Text = ""

        System.Windows.Forms.Application.DoEvents()
        ' forceEnd is cleared first and set only when the framework check fails. It is True while
        ' Close runs, and Exit Sub skips the rest of the load.
        forceEnd = False
        If DetectDotNetFramework() = False Then
            forceEnd = True
            Me.Close()
            Exit Sub
        End If
        strOS_Bit = GetOSArchitecture()
        SetCultureInfo()

        Me.KeyPreview = True
        Me.AutoScroll = False

        Dim tInstallShieldThread As Thread = Nothing

        ' DriveName is the root of the Program Files folder, for example C:\ when that folder is
        ' on drive C. The database checks below receive it.
        DriveName = System.IO.Path.GetPathRoot(My.Computer.FileSystem.SpecialDirectories.ProgramFiles)
        LoadCriticalThings()
        RepaintKeyContainers()
        ReleaseMemory()
        Dim blnNeedForMaintenance As Boolean = False
        ' The splash screen is created only once and then reused; each ChangeSplashScreenText call
        ' below updates its status label.
        If frmSplashScreen Is Nothing Then
            frmSplashScreen = New SplashScreen2()
        End If

        If frmSplashScreen IsNot Nothing Then
            frmSplashScreen.lblForm3DStatus.Text = "Loading program ..."

            frmSplashScreen.Refresh()
            frmSplashScreen.Show()
        End If
        ' Field installs check the installer prerequisites and then install the hardware key
        ' driver. RT and NAV use their own prerequisite test instead. Either path can run the
        ' installer.
        If intViewer = HawkEye.TypeUsage.Field Then
            ChangeSplashScreenText("Check prerequisites ...")

            If NeedToUseInstallShield() Then
                CallInstallShield()
                frmSplashScreen.lblForm3DStatus.Text = "Finish installing Setup For HawkEye ..."
            End If

            InstallHaspDriver()
        Else
            ChangeSplashScreenText("Check prerequisites ...")
            If NeedToInstallForRT() Then
                CallInstallShield()
                frmSplashScreen.lblForm3DStatus.Text = "Finish installing Setup For HawkEye ..."

            End If
        End If
        ' This test repeats after any installer run. If files are still missing, End stops the
        ' process at once, without closing the form normally or running any later step.
        If NeedToUseInstallShield() Then
            MessageBox.Show("Failed to copy supported folders and files to this computer. HawkEye could not run.")
            End
        End If

        If frmSplashScreen IsNot Nothing Then
            frmSplashScreen.Show()
        End If
        ChangeSplashScreenText("Check SQL Server LocalDB  ...")
        ' LocalDB is checked before any .mdf file below is detached, attached or opened.
        CheckSqlLocalDB()

        CheckUTM_HawkEye()
        TestConnectionToUTM_HawkEye(DriveName)
        ''MAGNETICS
        Try

            ' Both magnetic model files are checked in the application folder. A failure is logged
            ' and loading continues without them.
            CheckAndCopyForMagneticsFile(ApplicationPath & "\", "IGRF2015.MIF")
            CheckAndCopyForMagneticsFile(ApplicationPath & "\", "WMM2015.MIF")
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
        ''End Magnetics

        If blnDebugVariable Then GetInterval("NeedToInstallForField", dtUnitLoad, tLastVariable)
        Dim isISCWSAOK = False


        ' ISCWSAIsOK defaults to True, so the database is replaced only when the stored
        ' setting is False. The file is then detached, deleted and copied back from
        ' InstallFiles. Detaching comes first because LocalDB locks an attached file. If the
        ' InstallFiles copy is missing, ISCWSA.mdf is left as it is.
        isISCWSAOK = GetSetting(strAppName, "Form3DSettings", "ISCWSAIsOK", True)
        If Not isISCWSAOK Then
            Try

                Dim iscwsaFullPath As String = ApplicationPath & "\ISCWSA.mdf"

                Dim iscwsaInstallFullPath As String = ApplicationPath & "\InstallFiles\ISCWSA.mdf"
                ' Nothing is replaced unless both the current file and the InstallFiles copy
                ' exist, so an absent ISCWSA.mdf is not recreated here.
                If System.IO.File.Exists(iscwsaFullPath) AndAlso IO.File.Exists(iscwsaInstallFullPath) Then

                    DetachDatabase(iscwsaFullPath)

                    File.Delete(iscwsaFullPath)

                    If IO.File.Exists(iscwsaInstallFullPath) Then
                        IO.File.Copy(iscwsaInstallFullPath, iscwsaFullPath, True)

                    End If
                End If
            Catch ex As Exception
                ' An error in detach, delete or copy is only logged. If the delete worked but the
                ' copy failed, ISCWSA.mdf is missing, and the connection step below is skipped.
                LogException(ex, "", "")
            End Try
        End If
        ' The database's log file is handled first. CheckAndUpdate_ISCWSA_mdb then returns whether
        ' maintenance is needed, and GetSurveyToolsList receives that flag later.
        Delete_LogLdf(ApplicationPath & "\ISCWSA.mdf")
        blnNeedForMaintenance = CheckAndUpdate_ISCWSA_mdb(DriveName)
        If System.IO.File.Exists(ApplicationPath & "\ISCWSA.mdf") Then
            ' The connection string is strSQLLocalDB followed by the ISCWSAFilePath setting and a
            ' semicolon. When ISCWSA.mdf is absent, conToIPM and GoodISCWSAConnect keep their
            ' earlier values.
            conToIPM = New SqlConnection(strSQLLocalDB & My.Settings.ISCWSAFilePath & ";")
            If Not CheckISCWSAConnection(conToIPM) Then
                GoodISCWSAConnect = False
            Else
                GoodISCWSAConnect = True
            End If
        End If

        If blnDebugVariable Then GetInterval("CheckAndUpdate_ISCWSA_mdb", dtUnitLoad, tLastVariable)

        CheckSvectorForTblVector()


        If blnDebugVariable Then GetInterval("CheckAndInstallTrueVision", dtUnitLoad, tLastVariable)

        CheckGoogleAPIAndUSShapeFiles()

        ' LT_Viewer.frm3D is set before later steps that reach this form through it, such as the
        ' Finally block that hides Picture0 through LT_Viewer.frm3D.
        LT_Viewer.frm3D = Me
        ' Network reachability is tested against two public hosts.
        IsOnline("www.google.com", "www.microsoft.com", False)
        If blnDebugVariable Then GetInterval("IsOnline", dtUnitLoad, tLastVariable)

        CreateSlot_Sort_Table()
        If blnDebugVariable Then GetInterval("CreateSlot_Sort_Table", dtUnitLoad, tLastVariable)
        If intViewer = TypeUsage.Field Then
            ' Field branch: license key, security and option checks, then interface setup. No
            ' modal dialog appears, unlike the RT and NAV branch.
            ProcessLicenseKey()
            If blnDebugVariable Then GetInterval("ProcessLicenseKey", dtUnitLoad, tLastVariable)
            LT_Viewer.CheckSecurity()
            If blnDebugVariable Then GetInterval("CheckSecurity", dtUnitLoad, tLastVariable)
            ' SaveC2VContentToServer runs on a background STA thread with en-US culture. Its
            ' number and date formatting therefore does not follow the user's locale, and it
            ' cannot keep the process alive at exit. Loading does not wait for it.
            tInstallShieldThread = New System.Threading.Thread(AddressOf SaveC2VContentToServer)
            tInstallShieldThread.CurrentCulture = New CultureInfo("en-US", True)
            tInstallShieldThread.SetApartmentState(ApartmentState.STA)
            tInstallShieldThread.IsBackground = True
            tInstallShieldThread.Start()

            Dim blnWellPlanning As Boolean = False
            ' CheckSecurity with option 3 sets blnWellPlanning by reference. When True, the form
            ' runs as TypeHawkeye.Field and hides the well-planning groups, structure manager,
            ' plot buttons, command line and scratch pad. When False, it runs as Wellplanning and
            ' shows the well-planning groups.
            LT_Viewer.CheckSecurity(3, blnWellPlanning)
            If blnDebugVariable Then GetInterval("CheckSecurity For Well Planning", dtUnitLoad, tLastVariable)
            If blnWellPlanning Then
                ThisHawkeye = TypeHawkeye.Field
                Me.grpWellPlanningMode.Visible = False
                Me.grpWellPlanning.Visible = False
                Me.mnuStructureManager.Visible = False
                btnPlot1.Visible = False
                btnPlot2.Visible = False
                CommandLine.Visible = False
                ScratchPad.Visible = False

            Else
                ThisHawkeye = TypeHawkeye.Wellplanning
                Me.grpWellPlanningMode.Visible = True
                Me.grpWellPlanning.Visible = True
                Me.grpWellPlan.Visible = True
            End If

            Dim WithoutTorque As Boolean = False
            ' Option 1 reports that torque and drag is absent, so HaveTD is its negation. It sets
            ' the visibility of the four TD menu entries and the TorqueandDrag control together.
            LT_Viewer.CheckSecurity(1, WithoutTorque)
            HaveTD = Not WithoutTorque
            mnuWorkSepTD.Visible = HaveTD
            mnuWorkTreeShowTD.Visible = HaveTD
            mnuPropSepTD.Visible = HaveTD
            mnuProTreeShowTDrag.Visible = HaveTD
            TorqueandDrag.Visible = HaveTD

            SpecialKey = IsSpecialKey(False)
            SendToServer.Visible = True

            ChangeSplashScreenText("Set up interfaces ...")

            EnableBGGMandHDGM()

        Else

            ' RT and NAV branch. Only NAV offers the demo checkbox on LT_FirstForm.
            Me.mnuStructureManager.Visible = False


            If intViewer = TypeUsage.NAV Then
                LT_FirstForm.chkRunDemo.Visible = True
            Else
                LT_FirstForm.chkRunDemo.Visible = False
            End If

            If blnDebugVariable Then GetInterval("Before LT_FirstForm", dtUnitLoad, tLastVariable)
            ' ShowDialog blocks until the user closes LT_FirstForm, so dtStartLoad is reset
            ' afterwards and measures only the load that follows.
            LT_FirstForm.ShowDialog()
            dtStartLoad = Now
            If blnDebugVariable Then GetInterval("After LT_FirstForm", dtUnitLoad, tLastVariable)

            If LT_Viewer.ConnectedToWITSML Then
            End If
            LT_Viewer.GetViewerSettings()
            If blnDebugVariable Then GetInterval("After GetViewerSettings", dtUnitLoad, tLastVariable)
            ' If SetUserProperties throws, CheckGTempbacks is skipped. The error is logged and
            ' loading continues.
            Try
                GeneralModule.User.SetUserProperties()
                CheckGTempbacks()
            Catch ex As Exception
                LogException(ex, "", "")
            End Try
            If blnDebugVariable Then GetInterval("After CheckGTempbacks", dtUnitLoad, tLastVariable)
        End If
        Try
            ' Errors from here to the Catch are shown with the splash's last status. Graphics
            ' device and font style errors end the process instead.
            GridTemplateFile = ApplicationPath & "\Grid Template\GridDefault.grd"

            Me.lblFieldResult.Text = ""

            ' The three picture boxes get a fixed 1024 by 1024 size, independent of the form's
            ' size.
            Dim TmpSize As New Size(1024, 1024)
            picLithology.Size = TmpSize
            picTargetPlane.Size = TmpSize
            picPlot.Size = TmpSize

            'Start setting up 3d view
            FormStartFlag = True

            flagEndProgram = True

            If blnDebugVariable Then GetInterval("BEFORE SearchWinsurv2DatabaseFile", dtUnitLoad, tLastVariable)
            ' Winsurv2FilePath is the path handed to the database file search.
            SearchWinsurv2DatabaseFile(Winsurv2FilePath)

            If blnDebugVariable Then GetInterval("SearchWinsurv2DatabaseFile", dtUnitLoad, tLastVariable)
            ' blnNeedForMaintenance comes from the ISCWSA database check above.
            GetSurveyToolsList(blnNeedForMaintenance)
            If blnDebugVariable Then GetInterval("SurveyToolsList", dtUnitLoad, tLastVariable)
            GetSavedSettings()
            If blnDebugVariable Then GetInterval("GetSavedSettings", dtUnitLoad, tLastVariable)

            If intViewer = TypeUsage.Field Then
                ' Recent files and projects are loaded only in Field mode.
                GetRecentFilesAndProjects()
                If blnDebugVariable Then GetInterval("GetRecentFilesAndProjects", dtUnitLoad, tLastVariable)
            End If
            Me.mnuToggleLithilogy.Checked = blnShowlithology
            Me.mnuShowLithology.Checked = blnShowlithology
            SetSomeControls()
            If blnDebugVariable Then GetInterval("SetSomeControls", dtUnitLoad, tLastVariable)
            CaseView = 7
            ' Case view 7 is the starting view; CaseView is set before SetCaseView7 runs.
            SetCaseView7("")
            If blnDebugVariable Then GetInterval("SetCaseView7", dtUnitLoad, tLastVariable)

            ' Grid scale is 5 percent of the grid distance. For example, a grid distance of 100
            ' gives a scale of 5.
            sngGridScale = sngGridDistance * 0.05

            ' Working chart files and their defaults live in separate folders, so the defaults
            ' stay apart from the working copies.
            VSPTenFileLocation = ApplicationPath & "\TenFiles\TChartVSP.ten"
            TopViewTenFileLocation = ApplicationPath & "\TenFiles\TChartTopView.ten"

            VSPDefaultTenFileLocation = ApplicationPath & "\TenFiles\Default\TChartVSP.ten"
            TopViewDefaultTenFileLocation = ApplicationPath & "\TenFiles\Default\TChartTopView.ten"

            ChangeSplashScreenText("Initialize charts ...")
            InitChart2D()
            If blnDebugVariable Then GetInterval("InitChart2D", dtUnitLoad, tLastVariable)
            ChangeSplashScreenText("Get general settings ...")
            GetGeneralSettings()

            If blnDebugVariable Then GetInterval("GetGeneralSettings", dtUnitLoad, tLastVariable)

            ChangeSplashScreenText("Redraw Sights ...")

            ChangeSplashScreenText("Setting 3D view ...")
            ' The 3D engine is configured on Picture0 first, and the scene objects are created
            ' after it.
            TrueVision3D_Stuffs.TVEngineSettings(Me, Picture0)
            CreateSceneObjects()
            If blnDebugVariable Then GetInterval("TVEngineSettings", dtUnitLoad, tLastVariable)

            ChangeSplashScreenText("Create Cursors ...")
            CreateCustomCursors()
            If blnDebugVariable Then GetInterval("CustomCursors", dtUnitLoad, tLastVariable)

            ' Loading starts with a new, empty well collection and an empty list of current
            ' surveys.
            colWells = New Wells

            CurXSurveys.Clear()
            ReleaseMemory()
            'Add one empty well to Well Data Grid for importing data from an Excel file
            'or by pasting from the clipboard
            Dim wlCol As New XSurv
            ' The placeholder row holds four zeros and three empty strings. The grid's rows are
            ' cleared before binding, so this is the only row shown.
            wlCol.AddRow(0, 0, 0, 0, "", "", "")
            GridWellData.DataRows.Clear()
            GridWellData.DataSource = wlCol.XSurvey
            ChangeSplashScreenText("Loading grids settings ...")
            FormatGrid(True, "")
            If blnDebugVariable Then GetInterval("FormatGrid", dtUnitLoad, tLastVariable)
            ' currentFillNode starts as a detached placeholder node labelled Temp.
            currentFillNode = New Xceed.SmartUI.Controls.TreeView.Node("Temp")


            If intViewer <> TypeUsage.Field Then
                If blnDebugVariable Then GetInterval("Before LaunchRT", dtUnitLoad, tLastVariable)
                ' In RT and NAV, a failed LaunchRT shows a message and then ends the process with
                ' End.
                If Not LT_Viewer.LaunchRT() Then
                    MessageBox.Show("Failed to access the specified server.")
                    End
                End If
                If blnDebugVariable Then GetInterval("After LaunchRT", dtUnitLoad, tLastVariable)

                ' RTViewer always labels the live source WITSML with a green or red indicator. NAV
                ' uses the other label when ReadOPCData is True and leaves picWITSML's image
                ' unchanged; otherwise it shows WITSML like RTViewer.
                If intViewer = TypeUsage.RTViewer Then
                    lblLiveDataServer.Text = "WITSML:"
                    If LT_Viewer.ConnectedToWITSML Then
                        Me.picWITSML.Image = My.Resources.GreenCircle
                    Else
                        Me.picWITSML.Image = My.Resources.RedCircle
                    End If
                Else

                    If ReadOPCData = True Then

                        Me.lblLiveDataServer.Text = "xnBox:"
                    Else
                        lblLiveDataServer.Text = "WITSML:"
                        If LT_Viewer.ConnectedToWITSML Then
                            Me.picWITSML.Image = My.Resources.GreenCircle
                        Else
                            Me.picWITSML.Image = My.Resources.RedCircle
                        End If
                    End If
                End If

                ' The label is right-aligned 2 pixels left of the indicator. For example, an
                ' indicator at Left 500 and a label 60 wide give a label Left of 438.
                Me.lblLiveDataServer.Left = Me.picWITSML.Left - Me.lblLiveDataServer.Width - 2


                If LT_Viewer.ConnectedToSQL Then
                    Me.picSQL.Image = My.Resources.GreenCircle
                Else
                    Me.picSQL.Image = My.Resources.RedCircle
                End If

            End If

            If blnDebugVariable Then GetInterval("Before ChangeSplashScreenText", dtUnitLoad, tLastVariable)
            ChangeSplashScreenText("Connecting database and loading objects ...")
            If blnDebugVariable Then GetInterval("Before ProcessInputFormatChanged", dtUnitLoad, tLastVariable)
            ' Per the splash text, this call connects the database and loads the objects, with the
            ' first argument True.
            ProcessInputFormatChanged(True, "")

            If blnDebugVariable Then GetInterval("After ProcessInputFormatChanged", dtUnitLoad, tLastVariable)

            LeftTab.SelectedIndex = 1
            intEllipseMode = 1
            ' The left tab is set to index 1, and ellipse mode 1 is passed to the ISCWSA status
            ' button.
            ProcessISCWSAStatusButton(intEllipseMode)

            If blnDebugVariable Then GetInterval("ProcessISCWSAStatusButton", dtUnitLoad, tLastVariable)

            ProcessProximitySettings()
            SetupSomeControlsForMainForm()


            ' FormStartFlag, set True before the 3D setup, is cleared here once grids, data and
            ' proximity settings are loaded, and DoLoopForm3D is turned on at the same point.
            DoLoopForm3D = True
            FormStartFlag = False
            If blnDebugVariable Then GetInterval("Before Set Bit Projection and adjust interfaces", dtUnitLoad, tLastVariable)
            SetupBitProjection()
            If blnDebugVariable Then GetInterval("AFTER Set Bit Projection and adjust interfaces", dtUnitLoad, tLastVariable)


            ' Field hides the RT tab, groups, well list, messages and gauges, turns off time log
            ' and trajectory updates, and starts Timer12. The other modes run the RT critical
            ' setup instead.
            If intViewer = TypeUsage.Field Then
                Me.rbRTTab.Visible = False
                Me.grpRT.Visible = False
                Me.pnlListOfWells.Visible = False

                Me.pnlSortSlots.Visible = True
                Me.RightTab.TabPages.Remove(Me.tabMessages)
                Me.pnlMessage.Visible = False
                Me.RightTab.TabPages.Remove(tabGauges)

                blnUpdateTimeLog = False
                blnUpdateTrajectory = False
                Timer12.Enabled = True
                Timer12.Start()
            Else
                RunCriticalSetupForHawkEyeRT()
            End If


            If blnDebugVariable Then GetInterval("After RunCriticalSetupForHawkEyeRT", dtUnitLoad, tLastVariable)

            ' If the background save thread has already finished, its reference is released. A
            ' thread that is still running is left to complete on its own.
            If tInstallShieldThread IsNot Nothing Then
                If Not tInstallShieldThread.IsAlive Then tInstallShieldThread = Nothing
            End If


            If frmSplashScreen IsNot Nothing Then frmSplashScreen.Hide()
            rbShowLithologies.Checked = blnShowlithology
            rbShowCasings.Checked = blnCasingOn

            ' RICHINFO is sized 250 wide by 150 high before it joins the form's controls.
            Me.RICHINFO.Height = 150
            Me.RICHINFO.Width = 250

            Me.Controls.Add(RICHINFO)


            ' strSortSlot defaults to Name when nothing is stored. In Field, any stored value
            ' other than Name selects distance sorting. RT and NAV always sort by distance.
            strSortSlot = GetSetting(strAppName, "Form3DSettings", "strSortSlot", "Name")
            If intViewer = TypeUsage.Field Then
                If strSortSlot = "Name" Then
                    radName.Checked = True
                Else
                    radDistance.Checked = True
                End If
            Else
                radDistance.Checked = True
            End If

            chkShowRTSliding.Checked = ShowTFPointers
            chkShowSlides3d.Checked = ShowTFPointers
            ' blnForm3DLoading is cleared before the target frame controls load and FirstRun runs.
            blnForm3DLoading = False
            LoadTargetFrameControls()
            If blnDebugVariable Then GetInterval("Before FirstRun", dtUnitLoad, tLastVariable)
            FirstRun()
            If blnDebugVariable Then GetInterval("After FirstRun", dtUnitLoad, tLastVariable)
            SortAllSlotsOnTreeView()

            InitTexturing()
            LT_Viewer.GetOverTime("Before InitTexturing")

            ' fuzzyValueOnBottom is 0.328 when LENUNIT is True and 0.1 otherwise.
            fuzzyValueOnBottom = IIf(LENUNIT, 0.328, 0.1)


            If intViewer = TypeUsage.Field Then
                If blnAutoSave = True Then
                    ' The interval converts minutes to milliseconds. For example, AutoSaveMinutes
                    ' of 5 gives 300000.
                    Timer17.Interval = AutoSaveMinutes * 60000
                    Timer17.Enabled = True
                    Timer17.Start()
                End If

            Else
                ' The message thread starts only when connected to SQL. The trajectory, both time
                ' log and the slide threads start either way.
                If ConnectedToSQL Then CreateThreadForMessages()
                ReleaseMemory()
                RunThreadTraj()
                CreateThreadForTimeLog()
                CreateThreadForSecondTimeLog()
                CreateThreadForRTSlide()
                cmbSpeed.Text = txtSpeed

                chkKeepLookAtToEnd.Checked = blnLookAtTheEnd
                ' The date picker and playback option start disabled in RT and NAV.
                Me.DateTimePicker1.Enabled = False
                Me.rbPlayback.Enabled = False
                If intViewer = TypeUsage.NAV Then
                    ' The DD and driller timers start only when their update flags are set and
                    ' they are not already running, so a timer is never started twice here.
                    If UpdateDDInterface AndAlso Not TimerDD.Enabled Then
                        TimerDD.Enabled = True
                        TimerDD.Start()
                    End If
                    If UpdateDrillerInterface AndAlso Not TimerDriller.Enabled Then
                        TimerDriller.Enabled = True
                        TimerDriller.Start()
                    End If
                    ' This is to update the RT surface correctly
                    chkBitAutoCalc2.Checked = True
                    ' The option ends unchecked. The change handler runs once for each assignment
                    ' that actually changes the value.
                    chkBitAutoCalc2.Checked = False
                End If
            End If
            If blnDebugVariable Then GetInterval("Before ReleaseMemory", dtUnitLoad, tLastVariable)
            ReleaseMemory()
            If blnDebugVariable Then GetInterval("AFTER ReleaseMemory", dtUnitLoad, tLastVariable)
        Catch ex As Exception
            LogException(ex, "", "")
            ' A graphics device creation failure is recognised by its message text, compared in
            ' upper case. After a warning, End stops the process.
            If ex.Message.ToString.ToUpper.Contains("THE DEVICE HAS NOT BEEN CREATED") Then
                Dim strMessage As String = "The graphic card was not installed correctly, please check your hardware."
                MessageBox.Show(strMessage, "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If
            Dim tsplastmessage As String = ""
            ' The splash's status label still holds the last step reached, so the error message
            ' shows where loading stopped.
            If frmSplashScreen IsNot Nothing Then tsplastmessage = frmSplashScreen.lblForm3DStatus.Text & vbCrLf & vbCrLf

            If ex.Message.Contains("does not support style") Then
                ' Solving the error "This font does not support Italic or Underline".
                strAxisTitleFontName = "Arial"
                ' Arial is saved as the axis title font before the process ends, so the next start
                ' reads that setting in place of the failing font.
                SaveSetting(strAppName, "Chart2D", "strAxisTitleFontName", strAxisTitleFontName)
                End
            Else
                MessageBox.Show(tsplastmessage & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.Source & vbCrLf & ex.StackTrace, "Error in Form3D_Load")
            End If

        Finally
            If frmSplashScreen IsNot Nothing Then If frmSplashScreen.Visible Then frmSplashScreen.Hide()
            ' In RT and NAV with SurfaceMode set, the log viewer is shown and Picture0 is hidden.
            ' Picture0 is hidden again after ShowLogViewer.
            If intViewer <> TypeUsage.Field AndAlso SurfaceMode = True Then
                LT_Viewer.frm3D.Picture0.Visible = False

                ShowLogViewer()
                LT_Viewer.frm3D.Picture0.Visible = False

            End If

        End Try

        ' This stage's errors are logged and shown only in DebugMode; loading then goes on to the
        ' Finally block.
        Try
            If intViewer = TypeUsage.Field Then
                ' Field runs its maintenance and casing checks, then removes the RT and NAV tabs
                ' from both tab controls before setting up the Field interfaces.
                CheckMaintenance_Field(False)
                CheckDataFortbkCasing()
                Me.LeftTab.TabPages.Remove(Me.TabSetPoints)
                Me.LeftTab.TabPages.Remove(Me.TabParameters)
                Me.LeftTab.TabPages.Remove(Me.tabDrillerSP)
                Me.RightTab.TabPages.Remove(Me.TabMY)
                Me.RightTab.TabPages.Remove(Me.tabTF)
                Me.RightTab.TabPages.Remove(Me.tabTFEfficiency)

                SetupInterfacesForHawkEyeField()
            Else
                SetRTTitle()


                SetWorkView()
                If blnDebugVariable Then GetInterval("AFTER SetWorkView", dtUnitLoad, tLastVariable)
                CallShineItDll()
                If blnDebugVariable Then GetInterval("AFTER CallShineItDll", dtUnitLoad, tLastVariable)
                ' sngRadius is 30 when LENUNIT is True and 20 otherwise.
                sngRadius = IIf(LENUNIT, 30, 20)

                UpdateAlertsOnPnlSetPts()

                If blnDebugVariable Then GetInterval("AFTER UpdateAlertsOnPnlSetPts", dtUnitLoad, tLastVariable)
                SetupInterfacesForHawkEyeRT()

                If blnDebugVariable Then GetInterval("AFTER SetupInterfacesForHawkEyeRT", dtUnitLoad, tLastVariable)
                If intViewer = TypeUsage.NAV Then
                    Try
                        'Hide the Check for updates tab
                        Me.CheckforUpdates.Visible = False
                        ' Hydraulics parameters are updated only when BHAHydraulics exists. The
                        ' surveys analysis table reloads either way.
                        If LT_LogModule.BHAHydraulics IsNot Nothing Then
                            'Load BHA and calculate parameters
                            LT_LogModule.UpdateParameterDictionary(False)
                            LT_LogModule.Hydraulics.GetBHADataFromHawkEye(False, 0, 0)
                            UpdateNavCalcValues()
                            If blnDebugVariable Then GetInterval("AFTER UpdateNavCalcValues", dtUnitLoad, tLastVariable)
                        End If
                        ReloadTableNAVSurveysAnalysis()
                        Me.radWorkCurve.Checked = True

                        OnOffCommentsBoxes(True)

                        'Support for DoubleClick and Click on rowselector for GridMy
                        ' to select the current well higlighted in the 3d view and conversely
                        Dim tGridMyRowSelector = Me.gridMY.DataRowTemplate.RowSelector
                        AddHandler tGridMyRowSelector.DoubleClick, AddressOf GridMY_RowSelector_DoubleClick
                        AddHandler tGridMyRowSelector.Click, AddressOf GridMY_RowSelector_Click


                    Catch exTNavsurveysAnalysis As Exception
                        LogException(exTNavsurveysAnalysis, "", "")
                        If DebugMode Then MessageBox.Show(exTNavsurveysAnalysis.Message & vbCrLf & exTNavsurveysAnalysis.StackTrace)

                    End Try
                End If
                ' OPC collection has its own handler, so its failure does not skip the target
                ' frames, ribbon and sight steps that follow.
                Try

                    If ReadOPCData = True Then
                        ThreadToCollectOPCServerData()
                    End If
                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ThreadToCollectOPCServerData")
                End Try

            End If


            If intViewer = TypeUsage.NAV Then
                If frmmodDD.DDEnvelope IsNot Nothing AndAlso frmmodDD.DDEnvelope.DDBoundaryWindow IsNot Nothing Then
                    ' The frame's width is the boundary window's Left plus Right, and its height
                    ' is Above plus Below. For example, 25 and 25 give 50, and 10 and 10 give 20,
                    ' which matches the 50 by 20 default used when no envelope or window exists.
                    CreateTargetFrames(frmmodDD.DDEnvelope.DDBoundaryWindow.Left + frmmodDD.DDEnvelope.DDBoundaryWindow.Right, frmmodDD.DDEnvelope.DDBoundaryWindow.Above + frmmodDD.DDEnvelope.DDBoundaryWindow.Below)
                Else
                    CreateTargetFrames(50, 20)
                End If
                NAV_Module.CreateThread_CollectKPIData()

            End If

            ' Ribbon tab 1 is selected and recorded in LastSelectedIndex.
            Me.c1Ribbon1.SelectedIndex = 1
            LastSelectedIndex = 1
            ResizeCylinders()
            If blnDebugVariable Then GetInterval("AFTER ResizeCylinders", dtUnitLoad, tLastVariable)
            LoadNAVManager()
            If intViewer <> TypeUsage.Field Then
                ' In RT and NAV, the message period combo starts at index 2.
                cmbMessageSince.SelectedIndex = 2

            End If
            ' Double buffering is applied recursively to the form and to two containers that are
            ' walked separately.
            RecursiveDoubleBuffer(Me)
            RecursiveDoubleBuffer(Me.pic2DGauges)
            RecursiveDoubleBuffer(Me.LayoutDDSetPoints)

            ' The well grid stretches from its top to the bottom of Panel2. For example, a panel
            ' 600 high and a grid Top of 40 give a height of 560.
            GridWellData.Height = SurveysContainer.Panel2.Height - GridWellData.Top

            CheckAndDrawSightImages()
            If blnDebugVariable Then GetInterval("RedrawSights", dtUnitLoad, tLastVariable)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Form3D_Load")

        Finally

            ' This Finally always runs, so layout resumes, the cursor is restored and Form3DLoaded
            ' becomes True even when a step above failed.
            Me.ResumeLayout()
            ' The ribbon at its full height, laid out at the form's width with the mode's controls added to Home.
            SetHeightForc1Ribbon(1)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Form3DLoaded = True
            If blnDebugVariable Then GetInterval("AFTER Finally", dtUnitLoad, tLastVariable)
            If blnDisplayTimeElapsed Then GetTimeSpan(dtNow, "Total Time")
            If blnDebugVariable Then MessageBox.Show(tLastVariable)

            ' Field shows the curve menu. RT and NAV put the slide panel where the curve menu was.
            ' NAV also overlaps the 3D panel 30 pixels onto the slide panel's right edge; for
            ' example, a slide panel at Left 10 and 200 wide gives 180.
            If intViewer = TypeUsage.Field Then
                pnlCurveMenu.Visible = True
                pnlBot3DForNAV.Visible = False
            ElseIf intViewer = TypeUsage.RTViewer Then
                pnlCurveMenu.Visible = False
                pnlShowSlideTFO.Left = pnlCurveMenu.Left
                pnlShowSlideTFO.Visible = True
                pnlBot3DForNAV.Visible = False
            ElseIf intViewer = TypeUsage.NAV Then
                pnlCurveMenu.Visible = False
                pnlShowSlideTFO.Left = pnlCurveMenu.Left
                pnlShowSlideTFO.Visible = True
                pnlBot3DForNAV.BringToFront()
                pnlBot3DForNAV.Left = pnlShowSlideTFO.Left + pnlShowSlideTFO.Width - 30
                pnlBot3DForNAV.Visible = True

            End If

        End Try

    End Sub

    ''' <summary>The RT and NAV window title, naming the loaded well (curJob.wellname); the well switch names its well again.</summary>
    Public Sub SetRTTitle()
        ' NAV starts the caption with the well name, and RT starts with the product and version,
        ' putting the well name after the customer. Both end with the user ID and role, and the
        ' version comes from the assembly information.
        If intViewer = TypeUsage.NAV Then
            Me.Text = LT_Viewer.curJob.wellname & " | HawkEye™ NAV - Version " & My.Application.Info.Version.ToString & " | " & RT_CustomerName & " | " & UserID & " : " & RT_UserRole
        Else
            Me.Text = "HawkEye™ RT - Version " & My.Application.Info.Version.ToString & " | " & RT_CustomerName & " | " & LT_Viewer.curJob.wellname & " | " & UserID & " : " & RT_UserRole
        End If
    End Sub

#End Region

End Class
