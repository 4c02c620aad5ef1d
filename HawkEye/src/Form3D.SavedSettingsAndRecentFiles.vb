' Loads the form's saved state at start-up and runs its environment checks. GetSavedSettings and
' GetRecentFilesAndProjects read values stored under strAppName through GetSetting. They fill form
' fields and controls, then build the Recent Files and Recent Projects menus.
' CheckAndGetUpdateTips, the API and shape-file check and CheckHDGMDataFile fetch absent data
' files into folders under DriveName and report progress on the splash screen. CheckHDGMDataFile
' hands the name it builds to CheckAndDownloadHDGMFile. DetectDotNetFramework and DetectWindowsXP
' read version strings, and the first offers the framework install when the version is too old.
Imports System.IO
Imports System.Globalization
Imports System.Threading

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper limit on surveys; GetSavedSettings also uses it as the fallback for
    ''' dblProximityMinDist, and through that for Proximity.MaxScale.
    ''' </summary>
    Public Const maxsurveys As Integer = 500
    ''' <summary>
    ''' Number of half-unit steps in ComboBox3: GetSavedSettings adds i * 0.5 for i from 0 to 24,
    ''' giving 25 entries from 0.0 to 12.0.
    ''' </summary>
    Public Const MULTDLSCURVe As Integer = 24
    Friend WithEvents SixthContainer As SplitContainer
    Friend WithEvents CtrlCOMMANDLINE1 As Global.HawkEyeCommandline.CtrlCOMMANDLINE

    Friend WithEvents cmbMovingStep As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    'Form3D 11/22/2016

    'End Form3D 11/22/2016

    Public Sub CheckAndGetUpdateTips()
        '4.0.56
        Dim flagShow As Boolean = GetSetting(strAppName, "Form3DSettings", "ShowUpdateTip", CStr(True))
        'End 4.0.56
        Try
            ' Set only when the first tip image is absent; after a successful download it also
            ' ticks chkShowUpdateTip.
            Dim flagDownload As Boolean = False
            ' A missing TL1.png overrides a saved choice not to show tips, so the images are
            ' downloaded even when that setting is False.
            If Not File.Exists(DriveName + "HawkEye\Images\Startup\TL1.png") Then
                flagShow = True
                flagDownload = True
            End If
            If flagShow Then '4.0.56
                Dim DestinationFile As String = DriveName + "HawkEye\Images\Startup\"
                Dim SourceFile As String = Nothing
                SourceFile = "HawkEye_Download\Startup\"
                ' The splash screen serves as the progress label and is shown only if it exists
                ' and is hidden.
                If frmSplashScreen IsNot Nothing AndAlso Not frmSplashScreen.Visible Then
                    frmSplashScreen.Show()
                    frmSplashScreen.lblForm3DStatus.Text = "Downloading start-up tips, please wait ..."
                    frmSplashScreen.Refresh()
                End If
                ' CheckAndTaiFile is given the server folder, the local folder and one name for
                ' each of the six tip images, TL1 to TL6.
                CheckAndTaiFile(SourceFile, DestinationFile, "TL1.png")
                CheckAndTaiFile(SourceFile, DestinationFile, "TL2.png")
                CheckAndTaiFile(SourceFile, DestinationFile, "TL3.png")
                CheckAndTaiFile(SourceFile, DestinationFile, "TL4.png")
                CheckAndTaiFile(SourceFile, DestinationFile, "TL5.png")
                CheckAndTaiFile(SourceFile, DestinationFile, "TL6.png")
                ' TL1.png is checked again as the sign that the download worked; without it the
                ' tips form is not opened.
                If File.Exists(DriveName + "HawkEye\Images\Startup\TL1.png") Then
                    If flagDownload Then
                        chkShowUpdateTip.Checked = True
                    End If
                    Start_up_Tips.Show()
                End If
            End If
        Catch ex As Exception
            ' Any failure, in a download or in opening the form, is logged and start-up goes on.
            LogException(ex)
        End Try
    End Sub
    Private Sub GetSavedSettings()
        Try
            ' Each GetSetting returns the stored text or the given default when none exists, and
            ' Visual Basic converts it to the field's type, so MovingStep is 20 on a first run.
            MovingStep = GetSetting(strAppName, "SettingsFor3DSpace", "MovingStep", 20)
            cmbMovingStep.Text = MovingStep
            Dim MyFont As New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Point, CType(1, Byte))
            ComboBox3.Font = MyFont
            ComboBox3.Items.Clear()
            ' The list is filled with 0.0, 0.5 ... 12.0 before its text is set, so the saved
            ' MagtoHS value (default 3, shown as 3.0) matches an entry.
            For i = 0 To MULTDLSCURVe
                ComboBox3.Items.Add(Format(i * 0.5, "0.0"))
            Next i
            MyFont = Nothing
            MagnetictoHighSide = GetSetting(strAppName, "FrmMakeCircle", "MagtoHS", 3)
            ComboBox3.Text = Format(MagnetictoHighSide, "0.0")
            blnShowlithology = GetSetting(strAppName, "Lithology", "Lithology_Flag", False)
            blnShowEuclidian = GetSetting(strAppName, "Lithology", "ShowEuclidian", True) '4.1.3.C
            blnDynamicLithology = GetSetting(strAppName, "Lithology", "Dynamiclithology", False)
            blnShowLithText = GetSetting(strAppName, "Lithology", "ShowlithText", True)
            blnLithBuildup = GetSetting(strAppName, "Lithology", "LithBuildUp", True)
            sngDynaOffset = GetSetting(strAppName, "Lithology", "Dynamic Offset", 10)
            ' Val reads only the leading number of the stored text, so a damaged entry gives 0
            ' instead of throwing.
            sngLithStretch = Val(GetSetting(strAppName, "Lithology", "StretchFactor", 50))
            blnShowSplitLithology = GetSetting(strAppName, "Lithology", "SplitLithology", False)
            blnSubseaLith = GetSetting(strAppName, "Lithology", "blnSubseaLith", True) '4.4.C
            strMagFile = GetSetting(strAppName, "Magnetics", "strMagFile", My.Settings.MagneticFile)
            DefaultClientLogo = GetSetting(strAppName, "Graphics", "DefaultClientLogo", ApplicationPath & "\LOGOS\Alroro72.gif")
            DefaultCompanyLogo = GetSetting(strAppName, "Graphics", "DefaultCompanyLogo", ApplicationPath & "\LOGOS\Alroro72.gif")
            '4.0.57
            SplitContainer2Dis = GetSetting(strAppName, "Form3DSettings", "SplitContainer2Dis", 275)
            SplitContainer1Dis = GetSetting(strAppName, "Form3DSettings", "SplitContainer1Dis", 397)
            SixthContainerDis = GetSetting(strAppName, "Form3DSettings", "SixthContainerDis", 585)
            ' The default is the splitter's own minimum panel size, converted to text for the
            ' registry call.
            SixthContainerTabSurvey = GetSetting(strAppName, "Form3DSettings", "SixthContainerTabSurvey", CStr(SixthContainer.Panel1MinSize))
            ProximityContainerDis = GetSetting(strAppName, "Form3DSettings", "ProximityContainerDis", 220)
            'End 4.0.57
            blnUseEasyEditor = GetSetting(strAppName, "Form3DSettings", "blnUseEasyEditor", "True")
            blnCreateBHA = GetSetting(strAppName, "Form3DSettings", "blnCreateBHA", "True")
            blnCasingOn = GetSetting(strAppName, "Form3DSettings", "blnCasingOn", "True")
            intEllipseMode = GetSetting(strAppName, "Form3DSettings", "intEllipseMode", 1)
            ' Read before MaxScale because its value is MaxScale's default; with nothing saved
            ' both become 500.
            dblProximityMinDist = GetSetting(strAppName, "Form3DSettings", "dblProximityMinDist", maxsurveys)
            blnCalculateProximity = GetSetting(strAppName, "Form3DSettings", "blnCalculateProximity", False)
            blnTrueProximity = GetSetting(strAppName, "Form3DSettings", "blnTrueProximity", False)
            blnNormalproximity = GetSetting(strAppName, "Form3DSettings", "blnNormalproximity", False)
            blnTVDproximity = GetSetting(strAppName, "Form3DSettings", "blnTVDproximity", False)
            Proximity.MaxScale = GetSetting(strAppName, "Form3DSettings", "MaxScale", dblProximityMinDist)
            strAnnotationFontName = GetSetting(strAppName, "Form3DSettings", "strAnnotationFontName", "Arial")
            sngAnnotationFontSize = GetSetting(strAppName, "Form3DSettings", "sngAnnotationFontSize", 10)
            intAnnotationFontColor = GetSetting(strAppName, "Form3DSettings", "lngAnnotationFontColor", Color.Blue.ToArgb)
            ' These two are read under the fixed name "HAWKEYE", not strAppName.
            PicLithTrans = GetSetting("HAWKEYE", "PLOT SETTINGS", "PicLithTrans", 0.3)
            '4.0.U
            LithologyTranslucency = GetSetting("HAWKEYE", "PLOT SETTINGS", "LithologyTranslucency", 0.2)
            '4.0.V
            LimitRange = GetSetting(strAppName, "Chart2D", "LimitRange", "15.0")
            ' The saved value survives only when intViewer is the field viewer and ThisHawkeye is
            ' not the field build; in every other case the command line is disabled.
            EnableCommand = GetSetting(strAppName, "Form3DSettings", "EnableCommand", False)
            '4.0.X
            If intViewer = TypeUsage.Field Then
                If ThisHawkeye = TypeHawkeye.Field Then
                    EnableCommand = False
                End If
            Else
                EnableCommand = False
            End If
            'End 4.0.X
            JustForCurSlot_Targets = GetSetting(strAppName, "3DSpace", "JustForCurSlot_Targets", True)
            JustThisCurve = GetSetting(strAppName, "3DSpace", "JustThisCurve", True)


            ' The command line's Tag carries the result as the text "EnableCommand" or
            ' "DisableCommand".
            If EnableCommand Then
                CommandLine.Tag = "EnableCommand"
            Else
                CommandLine.Tag = "DisableCommand"
            End If
            strScratchPad = GetSetting(strAppName, "Form3DSettings", "strScratchPad", DriveName & "HAWKEYE\Scratch Pad\ScrathPad1.xlsx")
            '4.0.AA
            SwitchSubsea = GetSetting(strAppName, "SurveyReport", "SwitchSubsea", False)
            ' intSubsea is a sign multiplier: -1 when SwitchSubsea is on, otherwise 1.
            intSubsea = IIf(SwitchSubsea, -1, 1)
            ShowLDEllipses = GetSetting(strAppName, "3DSpace", "ShowLDEllipses", False)
            '4.0.B3
            ShowEllipsoidCompCurve = GetSetting(strAppName, "3DSpace", "ShowEllipsoidCompCurve", False)
            'End 4.0.B3
            ShowPedalCurves = GetSetting(strAppName, "3DSpace", "ShowPedalCurves", False)
            'End 4.0.AA
            '4.0.C1
            ShowSightPlane = GetSetting(strAppName, "3DSpace", "ShowSightPlane", False)
            'End 4.0.C1
            '4.2.20
            Show3DAxes = GetSetting(strAppName, "3DSpace", "Show3DAxes", False)
            IntervalLength_M = GetSetting(strAppName, "Form3DSettings", "IntervalLength_M", 10)
            IntervalLength_Ft = GetSetting(strAppName, "Form3DSettings", "IntervalLength_Ft", 30)
            blnAutoSave = GetSetting(strAppName, "3DSpace", "blnAutoSave", False)
            AutoSaveMinutes = GetSetting(strAppName, "Form3DSettings", "AutosaveMinutes", 5)
            '4.2.23
            Latency = GetSetting("PDT", "Remote Control", "Latency", 3)

        Catch ex As Exception
            ' A failure stops reading at that setting: fields read before it keep their loaded
            ' values, later ones keep what they held, and the message box appears only in debug
            ' mode.
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetSavedSettings")
            End If
        Finally

        End Try
    End Sub
    Private Sub GetRecentFilesAndProjects()
        '--------------------------------------------------------------------------------
        '4.0.56
        'Looking up for recent reported files
        strRecentFiles = GetSetting(strAppName, "Form3DSettings", "strRecentFiles", "")
        If strRecentFiles = "" Then
            'Do nothing
        Else
            ' TrimEnd removes every trailing pipe, so "a.pdt|b.pdt||" splits into exactly two
            ' names with no empty last entry.
            If strRecentFiles.EndsWith("|") Then strRecentFiles = strRecentFiles.TrimEnd(("|"))
            Dim strArrFiles() As String = strRecentFiles.Split("|")
            For i = 0 To strArrFiles.GetUpperBound(0)
                ' Only files that still exist reach OpenedHawkeyeFiles and the menu.
                If File.Exists(strArrFiles(i)) Then
                    OpenedHawkeyeFiles.Add(strArrFiles(i))
                Else
                    'Do nothing
                End If
            Next i
            If OpenedHawkeyeFiles.Count > 0 Then
                rbRecentFiles.DropDownItems.Clear()
                ' Walks from the last stored item to the first, so the entry added last heads the
                ' menu; each item's Tag keeps its index in OpenedHawkeyeFiles.
                For i = OpenedHawkeyeFiles.Count To 1 Step -1
                    Dim ReportedItem As New ToolStripMenuItem(OpenedHawkeyeFiles.Item(i).ToString)
                    AddHandler ReportedItem.Click, AddressOf rbFileItem_Click
                    ReportedItem.Tag = i
                    Me.rbRecentFiles.DropDownItems.Add(ReportedItem)
                Next i
            End If
        End If

        strRecentProjects = GetSetting(strAppName, "Form3DSettings", "strRecentProjects", "")
        If strRecentProjects = "" Then
            'Do nothing
        Else
            If strRecentProjects.EndsWith("|") Then strRecentProjects = strRecentProjects.TrimEnd(("|"))
            Dim strArrFiles() As String = strRecentProjects.Split("|")
            ' Unlike files, project entries are added without an existence check.
            For i = 0 To strArrFiles.GetUpperBound(0)
                OpenedProjects.Add(strArrFiles(i))
            Next i
            If OpenedProjects.Count > 0 Then
                rbRecentProjects.DropDownItems.Clear()
                For i = OpenedProjects.Count To 1 Step -1
                    ' A project entry holds fields separated by backticks; only the first one
                    ' becomes the menu text.
                    Dim strItem() As String = OpenedProjects.Item(i).ToString.Split("`")
                    Dim ReportedItem As New ToolStripMenuItem(strItem(0))
                    AddHandler ReportedItem.Click, AddressOf rbProjectItem_Click
                    ReportedItem.Tag = i
                    Me.rbRecentProjects.DropDownItems.Add(ReportedItem)
                Next i
            End If
        End If
        'End 4.0.56
    End Sub
    Private Sub SetSomeControls()
        InitializeSixthContainer()
    End Sub
    Public Sub CheckGoogleAPIAndUSShapeFiles()
        '4.2.24
        Dim DestinationApi As String = DriveName & "HawkEye\GoogleAPI"
        ' A folder left at the drive root is moved under HawkEye so its contents are kept;
        ' otherwise an empty folder is created.
        If Not Directory.Exists(DestinationApi) Then
            If Directory.Exists(DriveName & "GoogleAPI") Then
                Directory.Move(DriveName & "GoogleAPI", DestinationApi)
            Else
                If Not Directory.Exists(DriveName & "HawkEye\GoogleAPI") Then
                    Directory.CreateDirectory(DriveName & "HawkEye\GoogleAPI")
                End If
            End If
        End If
        DestinationApi = DriveName & "HawkEye\GoogleAPI\"
        ' Each of the three files is fetched only when absent, with the splash label naming what
        ' is being downloaded.
        If Not File.Exists(DestinationApi & "HTMLFile.html") Then
            frmSplashScreen.lblForm3DStatus.Text = "Downloading HTMLFile.html, please wait ..."
            frmSplashScreen.Refresh()
            GiveMsg.DownloadFile("HawkEye_Download\GoogleAPI\", DestinationApi, "HTMLFile.html")
        End If
        If Not File.Exists(DestinationApi & "GEAPI.html") Then
            frmSplashScreen.lblForm3DStatus.Text = "Downloading GEAPI.html, please wait ..."
            frmSplashScreen.Refresh()
            GiveMsg.DownloadFile("HawkEye_Download\GoogleAPI\", DestinationApi, "GEAPI.html")
        End If
        If Not File.Exists(DestinationApi & "SupportedFile.pdt") Then
            frmSplashScreen.lblForm3DStatus.Text = "Downloading a supported file, please wait ..."
            frmSplashScreen.Refresh()
            GiveMsg.DownloadFile("HawkEye_Download\GoogleAPI\", DestinationApi, "SupportedFile.pdt")
        End If

        Dim DestinationUS As String = DriveName & "HawkEye\USShapeFiles"
        ' Same relocation as above; the check after it creates the folder when neither location
        ' existed.
        If Not Directory.Exists(DestinationUS) Then
            If Directory.Exists(DriveName & "USShapeFiles") Then
                Directory.Move(DriveName & "USShapeFiles", DestinationUS)
            End If
        End If
        If Not Directory.Exists(DriveName & "HawkEye\USShapeFiles") Then
            Directory.CreateDirectory(DriveName & "HawkEye\USShapeFiles")
        End If
        If Not File.Exists(DriveName & "HawkEye\USShapeFiles\Meridians.csv") Then
            frmSplashScreen.lblForm3DStatus.Text = "Downloading a supported file, please wait ..."
            frmSplashScreen.Refresh()
            GiveMsg.DownloadFile("HawkEye_Download\USShapeFiles\", DriveName & "HawkEye\USShapeFiles\", "Meridians.csv")
        End If
    End Sub
    Private Sub SetCultureInfo()
        ' Sets en-US for the current thread only, so string-to-number reads on this thread such as
        ' CDbl("5.1") use the period as the decimal separator.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", True)
    End Sub
    Private Sub Form3D_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Enter moves focus to the next control by sending Tab, except while the command line has
        ' focus.
        If e.KeyCode.ToString = "Return" Then
            If Not CtrlCOMMANDLINE1.IsFocusing Then
                SendKeys.Send("{Tab}")
            End If
        End If
        If e.KeyCode.ToString = "Escape" Then
            ' Escape first returns to view 7; a second Escape while in view 7 closes the form.
            If CaseView = 7 Then
                Me.Close()
            Else
                CaseView = 7
                SetCaseView7("")
            End If
        End If
    End Sub
    Public Function DetectWindowsXP() As Boolean
        ' Keeps the first three characters: "5.1.2600" gives 5.1, which counts as XP or older,
        ' while "10.0.19041" gives "10.", read as 10.
        Dim VersionNumber As String = Environment.OSVersion.Version.ToString.Substring(0, 3)
        If CDbl(VersionNumber) <= 5.1 Then
            ' On such systems a BGGM or HDGM magnetic file choice is replaced by the IGRF2010 file
            ' before True is returned.
            If strMagFile.ToLower.Contains("bggm") Or strMagFile.ToLower.Contains("hdgm") Then
                strMagFile = DriveName & "HAWKEYE\IGRF2010.mif"
            End If
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub InstallNetFramework4_5()
        Dim msgInstall As DialogResult = MessageBox.Show("In order to run HawkEye, your computer needs to be installed .NET framework 4.5. Do you want to install it now?", _
                                        "Install .NET Framework 4.5", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        If msgInstall = DialogResult.Yes Then
            Process.Start("http://www.microsoft.com/en-us/download/details.aspx?id=40773")
            MessageBox.Show("Please download and install .NET framework 4.5 from the pop up Web browser, then restart your computer after finishing installing .NET framework 4.5.", _
                            "Download .NET Framework 4.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Public Function DetectDotNetFramework() As Boolean
        Dim DotNetFrameworkVersion As Object = Nothing
        ' GetValue yields Nothing when the v4 Full key or its Version value is absent, and that
        ' case is handled like a version that is too old.
        DotNetFrameworkVersion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Version", Nothing)
        If DotNetFrameworkVersion Is Nothing Then
            InstallNetFramework4_5()
            Return False
        End If
        Dim myDotNetFrameworkVersion As Double
        ' Reads the first three characters: "4.8.04084" gives 4.8 and passes, while "4.0.30319"
        ' gives 4.0, prompts the install and returns False.
        myDotNetFrameworkVersion = CDbl(DotNetFrameworkVersion.ToString.Substring(0, 3))
        If myDotNetFrameworkVersion >= 4.5 Then
            Return True
        Else
            InstallNetFramework4_5()
            Return False
        End If

    End Function
    Public Sub CheckHDGMDataFile()
        Try
            If strHDGM Is Nothing Then Exit Sub
            If strHDGM.Trim = "" Then Exit Sub
            Dim HDGMFileName As String = ""
            ' strHDGM is a backtick-separated list scanned from its last entry back; only the
            ' first entry found that contains "H" is used.
            Dim strMagFiles() As String = strHDGM.Split("`")
            If strMagFiles.GetUpperBound(0) < 0 Then Exit Sub
            For i = strMagFiles.GetUpperBound(0) To 0 Step -1
                If strMagFiles(i) Is Nothing Then Continue For
                If strMagFiles(i).Contains("H") Then
                    ' The file name is built from the rest of that entry, so an entry "H19" gives
                    ' "mag2019.pdf".
                    HDGMFileName = "mag20" & strMagFiles(i).Substring(1) & ".pdf"
                    CheckAndDownloadHDGMFile(HDGMFileName)
                    Exit Sub
                End If
            Next i
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckHDGMDataFile")
            End If
        End Try

    End Sub
    Public Function CheckAndDownloadHDGMFile(ByVal FileName As String) As Boolean
        ' The working copy is an .exe beside the program; if it already exists nothing is
        ' downloaded.
        Dim exePath As String = Application.StartupPath & "\" & FileName.Replace(".pdf", ".exe")
        If File.Exists(exePath) Then Return True
        Dim pdfFile As String = ApplicationPath & "\XFiles\" & FileName
        Try
            If Not File.Exists(pdfFile) Then
                ChangeSplashScreenText("Downloading HDGM data file ...")
                ' The .pdf is fetched into XFiles only when absent, and a failed download returns
                ' False.
                Dim res As Boolean = GiveMsg.DownloadFile("HawkEye_Download\", ApplicationPath & "\XFiles\", FileName)
                If Not res Then
                    Return False
                End If
            End If
            If File.Exists(pdfFile) Then
                ' Overwrites any file at exePath; if the .pdf is still absent the function ends
                ' without a Return and so yields False.
                File.Copy(pdfFile, exePath, True)
                Return True
            End If
        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function
    Protected Overrides Sub OnScroll(ByVal se As System.Windows.Forms.ScrollEventArgs)
        ' Scroll events reach the base form only while MouseHoverFlag is set; otherwise they are
        ' dropped.
        If Not MouseHoverFlag Then Exit Sub
        MyBase.OnScroll(se)
    End Sub
    Public Function GetIntergerFromTextbox(ByRef Control As TextBox) As Integer
        ' Non-numeric text and values outside Integer range both give 0; CInt rounds halves to
        ' even, so "2.5" gives 2 and "3.5" gives 4.
        If IsNumeric(Control.Text) Then
            Try
                Return CInt(Control.Text)
            Catch ex As OverflowException
                Return 0
            End Try
        Else
            Return 0
        End If
    End Function
End Class
