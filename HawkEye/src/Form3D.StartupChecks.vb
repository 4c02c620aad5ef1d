Option Strict Off

Imports System.IO
Imports System.Data.SqlClient
Imports Aladdin.HASP

''' <summary>The start of the main form: splash, prerequisites, LocalDB files, licence key, online check, settings kept at exit.</summary>
Partial Public Class Form3D
    Public frmSplashScreen As SplashScreen2
    Public conToIPM As SqlConnection
    Public HaveTD, SpecialKey, SurfaceMode As Boolean
    Public AutoSaveMinutes As Integer = 5
    Public SplitContainer1Dis, SplitContainer2Dis, SixthContainerDis, SixthContainerTabSurvey, ProximityContainerDis As Integer
    Public strOS_Bit As String = ""
    Public Compass2000Path As String = "", SvyOpenedNodes As String = "~|~", strWinServeList As String = ""
    Public DefaultSiteError As Double = 3
    Public GridTemplateFile As String = ""
    Public RootFilePath As String = "", DefaultGridPath As String = "", DefaultGridPlanPath As String = ""
    ''' <summary>Prefix of the connection string of a project file; the file path is appended.</summary>
    Public strAccess97 As String = strSQLLocalDB

    ''' <summary>The paths the load relies on before anything else runs.</summary>
    Private Sub LoadCriticalThings()
        RootFilePath = Path.Combine(ApplicationPath, "Database", "Standard.hawkeye.mdf")
        DefaultGridPath = Path.Combine(ApplicationPath, "Default Templates", "GridDefault.grd")
        DefaultGridPlanPath = Path.Combine(ApplicationPath, "Grid Template", "GridPlanDefault.grd")
        strAccess97 = strSQLLocalDB
    End Sub

    Public Sub ChangeSplashScreenText(ByVal Text As String)
        If frmSplashScreen Is Nothing OrElse frmSplashScreen.IsDisposed Then Exit Sub
        frmSplashScreen.lblForm3DStatus.Text = Text
        frmSplashScreen.Refresh()
    End Sub

    ''' <summary>The folders that the setup copies beside the program: True while one is missing.</summary>
    Private Function NeedToUseInstallShield() As Boolean
        Return Not {"Database", "Grid Template", "TenFiles"}.All(Function(d) Directory.Exists(Path.Combine(ApplicationPath, d)))
    End Function

    Private Function NeedToInstallForRT() As Boolean
        Return NeedToUseInstallShield() OrElse Not File.Exists(DefaultRTPath)
    End Function

    ''' <summary>Runs the setup found on the HawkEye DVD or in InstallFiles, and waits for it.</summary>
    Private Sub CallInstallShield()
        Dim setupPath As String = "", extraPath As String = ""
        If Not HaveHawkEyeDVD(setupPath, extraPath) Then setupPath = Path.Combine(ApplicationPath, "InstallFiles", "setup.exe")
        If Not File.Exists(setupPath) Then Exit Sub
        Try
            ChangeSplashScreenText("Installing Setup For HawkEye ...")
            Process.Start(setupPath).WaitForExit()
        Catch ex As Exception
            LogException(ex, "CallInstallShield", setupPath)
        End Try
    End Sub

    ''' <summary>Installs the dongle's Windows driver when the one installed is older than the required version.</summary>
    Private Sub InstallHaspDriver()
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
        Dim required As String = GetSetting(strAppName, "Licence", "HaspVersion", "7.1")
        curHaspVersion = GetSetting(strAppName, "Licence", "HaspVersionInstalled", "")
        If curHaspVersion <> "" AndAlso Val(curHaspVersion) >= Val(required) Then Exit Sub
        ChangeSplashScreenText("Check HASP driver ...")
        If UACisOn() Then InstallHASP_API(DriveName, required) Else InstallHASP_CommandLine(DriveName, required)
        SaveSetting(strAppName, "Licence", "HaspVersionInstalled", required)
    End Sub

    ''' <summary>Checks that SQL Server LocalDB answers; without it the project files can't be opened.</summary>
    Private Sub CheckSqlLocalDB()
        Using con As New SqlConnection(strSQLLocalDB.Replace("AttachDbFilename=", "Initial Catalog=master;"))
            If OpenSQL_Connection(con) Then Exit Sub
        End Using
        If frmSplashScreen IsNot Nothing Then frmSplashScreen.Hide()
        MessageBox.Show("SQL Server LocalDB is not available on this computer. HawkEye project files can not be opened until it is installed.",
                        strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Copies UTM_HawkEye.mdf from InstallFiles when it is missing, then adds its newer rows. Called again by the adding
    ''' when the file can't be opened (it deletes the file first), it only copies the file anew.
    ''' </summary>
    Private Sub CheckUTM_HawkEye()
        Static adding As Boolean
        Try
            Dim utm As String = My.Settings.UTM_HAWKEYEFilePath
            Dim install As String = Path.Combine(ApplicationPath, "InstallFiles", Path.GetFileName(utm))
            If Not File.Exists(utm) AndAlso File.Exists(install) Then Directory.CreateDirectory(Path.GetDirectoryName(utm)) : File.Copy(install, utm)
            If File.Exists(utm) AndAlso Not adding Then
                adding = True
                Try
                    CheckAndAddRows_UTMHawkEye(DriveName)
                Finally
                    adding = False
                End Try
            End If
        Catch ex As Exception
            LogException(ex, "CheckUTM_HawkEye", "")
        End Try
    End Sub

    ''' <summary>Deletes the LocalDB log file of an .mdf file (name_log.ldf), so a copied file attaches cleanly.</summary>
    Private Sub Delete_LogLdf(ByVal MdfFilePath As String)
        Try
            File.Delete(Path.Combine(Path.GetDirectoryName(MdfFilePath), Path.GetFileNameWithoutExtension(MdfFilePath) & "_log.ldf"))
        Catch ex As Exception
            LogException(ex, "Delete_LogLdf", MdfFilePath)
        End Try
    End Sub

    ''' <summary>
    ''' Puts ISCWSA.mdf where the settings look for it: copied from InstallFiles when absent or older.
    ''' True when the file was replaced, so the survey tools must be read again.
    ''' </summary>
    Private Function CheckAndUpdate_ISCWSA_mdb(ByVal DriveName As String) As Boolean
        Try
            Dim target As String = My.Settings.ISCWSAFilePath
            Dim install As String = Path.Combine(ApplicationPath, "InstallFiles", "ISCWSA.mdf")
            If Not File.Exists(install) Then Return False
            If File.Exists(target) AndAlso File.GetLastWriteTime(target) >= File.GetLastWriteTime(install) Then Return False
            If File.Exists(target) Then DetachDatabase(target)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(install, target, True)
            Delete_LogLdf(target)
            SaveSetting(strAppName, "Form3DSettings", "ISCWSAIsOK", "True")
            Return True
        Catch ex As Exception
            LogException(ex, "CheckAndUpdate_ISCWSA_mdb", DriveName)
            Return False
        End Try
    End Function

    ''' <summary>True when the ISCWSA database opens and holds its tool table.</summary>
    Private Function CheckISCWSAConnection(ByVal con As SqlConnection) As Boolean
        Try
            If Not OpenSQL_Connection(con) Then
                SaveSetting(strAppName, "Form3DSettings", "ISCWSAIsOK", "False")
                Return False
            End If
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES", con)
                Return CInt(cmd.ExecuteScalar) > 0
            End Using
        Catch ex As Exception
            LogException(ex, "CheckISCWSAConnection", "")
            Return False
        Finally
            CloseSQL_Connection(con)
        End Try
    End Function

    ''' <summary>
    ''' HaveInternet is True when one of the hosts answers a ping; ShowMessage tells the user when none does. The hosts the
    ''' callers name are fixed addresses: the setting Download/Hosts (comma-separated; empty, none) stands in their place when it is set.
    ''' </summary>
    Public Function IsOnline(ByVal Host1 As String, ByVal Host2 As String, ByVal ShowMessage As Boolean) As Boolean
        HaveInternet = False
        For Each h As String In GetSetting(strAppName, "Download", "Hosts", Host1 & "," & Host2).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            Try
                If New System.Net.NetworkInformation.Ping().Send(h, 1500).Status = System.Net.NetworkInformation.IPStatus.Success Then HaveInternet = True : Exit For
            Catch ex As Exception
                LogException(ex, "IsOnline", h)
            End Try
        Next
        If Not HaveInternet AndAlso ShowMessage Then MessageBox.Show("No Internet connection right now.", strProgramName)
        Return HaveInternet
    End Function

    ''' <summary>Reads the dongle's key ID into KeyID; with no dongle KeyID stays 0 and the licensed features stay locked.</summary>
    Private Sub ProcessLicenseKey()
        KeyID = 0
        Try
            Dim key As New Hasp(HaspFeature.FromFeature(0))
            If key.Login(GetSetting(strAppName, "Licence", "VendorCode", "")) <> HaspStatus.StatusOk Then Exit Sub
            Dim info As String = ""
            If key.GetSessionInfo("<haspformat root=""hasp_info""><hasp><attribute name=""id""/></hasp></haspformat>", info) = HaspStatus.StatusOk Then
                Dim m = System.Text.RegularExpressions.Regex.Match(info, "id=""(\d+)""")
                If m.Success Then KeyID = CInt(m.Groups(1).Value)
            End If
            key.Logout()
        Catch ex As Exception
            LogException(ex, "ProcessLicenseKey", "")
        End Try
    End Sub

    ''' <summary>Keeps the dongle's update information (C2V) in the C2V folder and sends it to the licence server of the settings.</summary>
    Private Sub SaveC2VContentToServer()
        Try
            Dim key As New Hasp(HaspFeature.FromFeature(0))
            If key.Login(GetSetting(strAppName, "Licence", "VendorCode", "")) <> HaspStatus.StatusOk Then Exit Sub
            Dim c2v As String = ""
            Dim status = key.GetSessionInfo("<haspformat format=""updateinfo""/>", c2v)
            key.Logout()
            If status <> HaspStatus.StatusOk OrElse c2v = "" Then Exit Sub
            WriteTextToAFile(Path.Combine(ApplicationPath, "C2V", KeyID & ".c2v"), c2v)
            Dim url As String = GetSetting(strAppName, "Licence", "C2VServer", "")
            If url <> "" AndAlso HaveInternet Then
                Using wc As New Net.WebClient
                    wc.UploadString(url, c2v)
                End Using
            End If
        Catch ex As Exception
            LogException(ex, "SaveC2VContentToServer", "")
        End Try
    End Sub

    ''' <summary>Removes the temporary copies of the working RT file (name.*.bak) older than a day.</summary>
    Private Sub CheckGTempbacks()
        If WorkingRTFile = "" OrElse Not Directory.Exists(Path.GetDirectoryName(WorkingRTFile)) Then Exit Sub
        For Each f As String In Directory.GetFiles(Path.GetDirectoryName(WorkingRTFile), Path.GetFileName(WorkingRTFile) & ".*.bak")
            If File.GetLastWriteTime(f) < Now.AddDays(-1) Then File.Delete(f)
        Next
    End Sub

    ''' <summary>The WinSurv2 database (.mdb): the saved one, else the first found in the WinSurv2 folder; "" when none.</summary>
    Private Sub SearchWinsurv2DatabaseFile(ByRef FilePath As String)
        If FilePath = "" Then FilePath = GetSetting(strAppName, "Form3DSettings", "Winsurv2FilePath", "")
        If FilePath <> "" AndAlso File.Exists(FilePath) Then Exit Sub
        FilePath = ""
        Dim folder As String = Path.Combine(DriveName, "WinSurv2")
        If Directory.Exists(folder) Then FilePath = Directory.GetFiles(folder, "*.mdb").FirstOrDefault
        If FilePath Is Nothing Then FilePath = ""
        SaveSetting(strAppName, "Form3DSettings", "Winsurv2FilePath", FilePath)
    End Sub

    ''' <summary>Keeps what GetSavedSettings and GetGeneralSettings read; blnAll also stores the open project's settings in its file.</summary>
    Public Sub SaveGeneralSettings(ByVal blnAll As Boolean)
        Try
            SaveSetting(strAppName, "Form3DSettings", "intEllipseMode", CStr(intEllipseMode))
            SaveSetting(strAppName, "Form3DSettings", "strSortSlot", strSortSlot)
            SaveSetting(strAppName, "Form3DSettings", "blnCasingOn", CStr(blnCasingOn))
            SaveSetting(strAppName, "Form3DSettings", "blnCalculateProximity", CStr(blnCalculateProximity))
            SaveSetting(strAppName, "Form3DSettings", "maxDistProximity", CStr(maxDistProximity))
            SaveSetting(strAppName, "Form3DSettings", "DefaultSurveyTool", DefaultSurveyTool)
            SaveSetting(strAppName, "Form3DSettings", "AutosaveMinutes", CStr(AutoSaveMinutes))
            SaveSetting(strAppName, "3DSpace", "blnAutoSave", CStr(blnAutoSave))
            SaveSetting(strAppName, "Lithology", "Lithology_Flag", CStr(blnShowlithology))
            SaveSetting(strAppName, "FrmMakeCircle", "MagtoHS", CStr(MagnetictoHighSide))
            SaveSetting(strAppName, "Magnetics", "strMagFile", strMagFile)
            SaveSetting(strAppName, "Form3DSettings", "Winsurv2FilePath", Winsurv2FilePath)
            If intViewer = TypeUsage.Field AndAlso HawkEyeFilePath <> "" Then SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)
            If intViewer = TypeUsage.Field AndAlso CurProject IsNot Nothing Then SaveSetting(strAppName, "Form3DSettings", "WinSURV3DOpenNode", CurProject.FieldID & "|" & CurProject.Project_ID)
            SaveSetting(strAppName, "Form3DSettings", "strRecentFiles", String.Join("|", OpenedHawkeyeFiles.Cast(Of Object).Select(Function(o) CStr(o))))
            SaveSetting(strAppName, "Form3DSettings", "strRecentProjects", String.Join("|", OpenedProjects.Cast(Of Object).Select(Function(o) CStr(o))))
            If WindowState = FormWindowState.Normal Then SaveSetting(strAppName, "Form3DSettings", "SplitContainer1Dis", CStr(SplitContainer1.SplitterDistance))
            If blnAll AndAlso CurProject IsNot Nothing Then UpdateSettingsForProjectNode(False)
        Catch ex As Exception
            LogException(ex, "SaveGeneralSettings", "")
        End Try
    End Sub

    ''' <summary>Shows the error model chosen: checks the menu item whose Tag is Mode and redraws the current curve's ellipsoids.</summary>
    Public Sub ProcessISCWSAStatusButton(ByVal Mode As Integer)
        intEllipseMode = Mode
        For Each item As ToolStripMenuItem In {None, Ellipsoid, EllipsoidWireCyl, WireCylinder, EllipSolidCyl, EllipSolidWireCyl, AllSolidCylinders}
            item.Checked = (CStr(item.Tag) = CStr(Mode))
        Next
        SaveSetting(strAppName, "Form3DSettings", "intEllipseMode", CStr(Mode))
        If Form3DLoaded AndAlso CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then
            With CurXSurveys(CStr(indexCurrentCurve))
                ToggleISCWSACylinders(blnShowEllipses, Mode, .IndexCurve, .XSurvey.Count - 2)
            End With
        End If
    End Sub

    ''' <summary>The yearly maintenance of HawkEye Field: newer version, HDGM file, geodetic data. blnAsked reports what was found.</summary>
    Private Sub CheckMaintenance_Field(ByVal blnAsked As Boolean)
        Try
            If Not blnAsked AndAlso GetSetting(strAppName, "Form3DSettings", "LastMaintenance", "") = Today.ToString("yyyyMMdd") Then Exit Sub
            If Not HaveInternet Then IsOnline("www.google.com", "www.microsoft.com", blnAsked)
            If Not HaveInternet Then Exit Sub
            CheckVersionUpdate_Field(Not blnAsked)
            CheckHDGMDataFile()
            CheckDataForGeodetics()
            SaveSetting(strAppName, "Form3DSettings", "LastMaintenance", Today.ToString("yyyyMMdd"))
        Catch ex As Exception
            LogException(ex, "CheckMaintenance_Field", "")
        End Try
    End Sub

    ''' <summary>
    ''' The real-time log viewer (RT/NAV surface mode, RT Log), made on first use and again when the time log's columns
    ''' were mapped after it was made (a job's first load); else it shows its day as the log now holds it.
    ''' </summary>
    Private Sub ShowLogViewer()
        If LoggerScreen Is Nothing OrElse LoggerScreen.IsDisposed OrElse LoggerScreen.TimeIndex IsNot LT_Viewer.arrTimeIndex Then
            InitLoggerScreen(GetSetting(strAppName, "CompanySettings", "Lastname", ""))
        ElseIf HawkeyeLog IsNot Nothing Then
            HawkeyeLog.RefreshTimeLog()
        End If
        If LoggerScreen Is Nothing Then Exit Sub
        LoggerScreen.Show()
        LoggerScreen.BringToFront()
    End Sub

    Public Sub SetLogViewerTopMost(ByVal blnTopMost As Boolean)
        If LoggerScreen IsNot Nothing AndAlso Not LoggerScreen.IsDisposed AndAlso LoggerScreen.Visible Then LoggerScreen.TopMost = blnTopMost
    End Sub

    ''' <summary>Draws a control and all its children double-buffered, so the main form repaints without flicker.</summary>
    Private Sub RecursiveDoubleBuffer(ByVal Ctrl As Control)
        GetType(Control).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Ctrl, True, Nothing)
        For Each c As Control In Ctrl.Controls
            RecursiveDoubleBuffer(c)
        Next
    End Sub

    Private Sub KillProcess(ByVal Name As String)
        For Each p As Process In Process.GetProcessesByName(Name)
            Try
                p.Kill()
            Catch ex As Exception
                LogException(ex, "KillProcess", Name)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The main loop's timer stops and the splash goes as the main window closes; its FormClosed then ends the program
    ''' (Application.Exit here would raise this FormClosing again).
    ''' </summary>
    Private Sub Main_Quit()
        Timer12.Stop()
        If frmSplashScreen IsNot Nothing AndAlso Not frmSplashScreen.IsDisposed Then frmSplashScreen.Close()
    End Sub
End Class
