' Installs and copies the support files the Form3D form depends on, and adds a few database,
' system and compression helpers. Install-disc routines scan every drive for a CD or removable
' disk carrying the expected setup files, then either report the setup paths or hand a zip to
' CopyAndUnzipFolder, which stages it under HawkeyeTemp and extracts it. The driver installers
' share one folder scheme under DriveName\HawkEye\InstallFiles, download the installer only when
' it is absent, and keep the splash screen label updated as they go. The remaining helpers run
' small SQL reads and inserts, check the OS and UAC, gzip text or files into Base64, and dump the
' project tables to XML.
Imports TrueVision3D
Imports System.Data.SqlClient
Imports System.Management
Imports System.IO

Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Returns the largest ID1 in tbkCasing, or 0 on any failure. On an empty table MAX still
    ''' yields one row holding NULL, so HasRows is True; assigning that NULL to the Integer then
    ''' throws, and the Catch turns it into 0.
    ''' </summary>
    Private Function GetMaxID1() As Integer
        Dim cn As SqlConnection
        Dim X As Integer
        Dim dreader As SqlDataReader = Nothing

        Try
            Dim strSQL As String = "Select Max(ID1) as MaxID from tbkCasing"
            cn = New SqlConnection(ConnectString)
            Dim cmdJobID As SqlCommand = New SqlCommand(strSQL, cn)
            OpenSQL_Connection(cn)
            dreader = cmdJobID.ExecuteReader
            If dreader.HasRows = False Then
                dreader.Close()
                Return 0
            End If
            ' The aggregate query returns exactly one row, so a single Read positions the reader
            ' on the answer.
            dreader.Read()
            X = dreader.Item("MaxID")
            Return X
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetMaxID1")
            End If
            Return 0
        Finally
            ' The reader is closed before the connection so that no open reader is left on a
            ' connection being handed back.
            If dreader IsNot Nothing Then
                dreader.Close()
            End If
            CloseSQL_Connection(cn)
        End Try

    End Function

    ''' <summary>
    ''' Inserts a row only when strSelect finds none, giving an insert-if-missing in two round
    ''' trips. It returns True both when the row already existed and when the insert ran, and False
    ''' only when an exception was caught. The cmdJobID and dreader arguments are replaced inside,
    ''' so callers get nothing back through them.
    ''' </summary>
    Private Function CheckAndAddNewRow(ByVal cmdJobID As SqlCommand,
                                       ByVal conUTM_HawkEye As SqlConnection,
                                       ByVal dreader As SqlDataReader,
                                       ByVal strSelect As String, ByVal strInsert As String) As Boolean
        Dim res As Integer
        Try
            cmdJobID = New System.Data.SqlClient.SqlCommand(strSelect, conUTM_HawkEye)
            OpenSQL_Connection(conUTM_HawkEye)
            dreader = cmdJobID.ExecuteReader
            If dreader.HasRows = False Then
                ' The reader must be closed before the insert runs, because a connection cannot
                ' execute another command while a reader is still open on it.
                dreader.Close()
                OpenSQL_Connection(conUTM_HawkEye)
                cmdJobID = New System.Data.SqlClient.SqlCommand(strInsert, conUTM_HawkEye)
                ' The affected-row count is stored but not checked, so an insert that changes zero
                ' rows still reports True.
                res = cmdJobID.ExecuteNonQuery
                Return True
            Else
                Return True
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckAndAddNewRow")
            End If
            Return False
        Finally
            If dreader IsNot Nothing Then dreader.Close()
            ' The connection is closed on every path, including the early Return True ones.
            CloseSQL_Connection(conUTM_HawkEye)

        End Try
    End Function
    ''' <summary>
    ''' Downloads the HASP command-line installer into a version-specific folder if it is missing,
    ''' then runs it through InstallHASPforWindows8. With DriveName "C:\", the folder is
    ''' "C:\HawkEye\InstallFiles\HASP" followed by RequiredHaspVersion, with no trailing backslash,
    ''' which is why every file name below is joined with a leading "\".
    ''' </summary>
    Private Sub InstallHASP_CommandLine(ByVal DriveName As String, ByVal RequiredHaspVersion As String)
        '' REQUIREDHASPVERSION is the minimum hasp version for this current Hawkeye program to run correctlyP
        Dim strSetupPath As String = DriveName & "HawkEye\InstallFiles\HASP" & RequiredHaspVersion
        Try
            If Not Directory.Exists((strSetupPath)) Then
                Directory.CreateDirectory(strSetupPath)
            End If

            Dim blnResult As Boolean = False
            ' The download happens only when the installer is absent, so an installer already in
            ' the folder is reused.
            If Not File.Exists(strSetupPath & "\haspdinst.exe") Then
                frmSplashScreen.lblForm3DStatus.Text = "Downloading HASP program, please wait ..."
                frmSplashScreen.Refresh()
                frmSplashScreen.Show()
                GiveMsg.DownloadFile("HawkEye_Download\HASP" & RequiredHaspVersion & "\", strSetupPath & "\", "haspdinst.exe")
            End If

            ' This is checked again after the download because the download may have failed
            ' silently; the install runs only if the file now exists.
            If File.Exists(strSetupPath & "\haspdinst.exe") Then
                frmSplashScreen.lblForm3DStatus.Text = "Installing a HASP version " & RequiredHaspVersion & ", it may take 10 minutes to install this driver, please wait ..."
                frmSplashScreen.Refresh()
                frmSplashScreen.Show()
                Dim strMessage As String = ""
                If curHaspVersion <> "" Then
                    ' hasp had a different version, we need to determine if hasp version meets the minum version
                    ' to run this current version of Hawkeye
                    strMessage = "Current HASP version is " & curHaspVersion & ", now installing HASP version " & RequiredHaspVersion & ", please wait ..."
                Else
                    strMessage = "Installing HASP version " & RequiredHaspVersion & ", please wait ..."
                End If
                ' This replaces the "may take 10 minutes" text set just above with a message that
                ' names the current version when curHaspVersion is known.
                frmSplashScreen.lblForm3DStatus.Text = strMessage
                frmSplashScreen.Refresh()
                ' InstallHASPforWindows8 receives the folder, not the exe path, and builds both
                ' the batch file and the exe path from it.
                InstallHASPforWindows8(strSetupPath)
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Path = " & strSetupPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "InstallHASP_CommandLine")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Install Hasp using a GUI user interface
    ''' </summary>
    Private Sub InstallHASP_API(ByVal DriveName As String, ByVal RequiredHaspVersion As String)
        '' REQUIREDHASPVERSION is the minimum hasp version for this current Hawkeye program to run correctlyP
        Dim strSetupPath As String = DriveName & "HawkEye\InstallFiles\HASP" & RequiredHaspVersion & "\"
        ' Unlike the command-line variant, strSetupPath already ends in "\", so the file name is
        ' appended directly.
        Dim strFileName As String = "HASPUserSetup.exe"
        Dim strFullPath As String = strSetupPath & strFileName
        Try
            If Not Directory.Exists(strSetupPath) Then
                Directory.CreateDirectory(strSetupPath)
            End If

            Dim blnResult As Boolean = False
            If Not File.Exists(strSetupPath & strFileName) Then
                frmSplashScreen.lblForm3DStatus.Text = "Downloading HASP program, please wait ..."
                frmSplashScreen.Refresh()
                frmSplashScreen.Show()
                ' The download destination is the folder with its trailing backslash, matching how
                ' strFullPath is built.
                GiveMsg.DownloadFile("HawkEye_Download\HASP" & RequiredHaspVersion & "\", strSetupPath, strFileName)
            End If

            If File.Exists(strFullPath) Then
                frmSplashScreen.lblForm3DStatus.Text = "Installing a HASP version " & RequiredHaspVersion & ", it may take 10 minutes to install this driver, please wait ..."
                frmSplashScreen.Refresh()
                frmSplashScreen.Show()
                Dim strMessage As String = ""
                If curHaspVersion <> "" Then
                    ' hasp had a different version, we need to determine if hasp version meets the minum version
                    ' to run this current version of Hawkeye
                    strMessage = "Current HASP version is " & curHaspVersion & ", now installing HASP version " & RequiredHaspVersion & ", please wait ..."
                Else
                    strMessage = "Installing HASP version " & RequiredHaspVersion & ", please wait ..."
                End If
                frmSplashScreen.lblForm3DStatus.Text = strMessage
                frmSplashScreen.Refresh()
                Try
                    ' Process.Start launches the interactive setup and returns at once without
                    ' waiting, so the method ends while the installer is still running. A launch
                    ' failure is reported here so it does not fall through to the outer handler.
                    Process.Start(strFullPath)
                Catch ex As Exception
                    LogException(ex)
                    MessageBox.Show("Path = " & strFullPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in Process.Start")
                End Try
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Path = " & strFullPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "InstallHASP_API")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Writes a two-line batch file next to haspdinst.exe and runs it hidden. Shell waits up to 10
    ''' * 60 * 1000 = 600000 ms, which is ten minutes, so the caller blocks for at most that long.
    ''' </summary>
    Private Sub InstallHASPforWindows8(ByVal FolderPath As String)
        ' This bat was obtained from a email from Gemalto support
        ' They suggested to use this bat for Win8 and beyond
        Dim strPath As String = FolderPath & "\InstallHASP.bat"
        Try
            ' Passing False as the append flag overwrites any InstallHASP.bat left by an earlier
            ' run instead of adding duplicate lines.
            Using sw As New StreamWriter(strPath, False)
                sw.WriteLine("CD " & FolderPath)
                sw.WriteLine(FolderPath & "\haspdinst.exe -install -kp -cm ")
                sw.Close()
            End Using

            ' The batch file is run only if writing it succeeded; a write exception skips straight
            ' to the Catch.
            If File.Exists(strPath) Then
                Shell(strPath, AppWinStyle.Hide, True, 10 * 60 * 1000)
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Finds the first drive holding a HawkEye install disc and reports its setup paths through the
    ''' ByRef arguments. It returns True only when a setup.exe is found. HawkEyeExtraPath is set
    ''' only if the extra setup also exists, so otherwise the caller's value is left unchanged.
    ''' </summary>
    Private Function HaveHawkEyeDVD(ByRef HawkEyeSetupPath As String, ByRef HawkEyeExtraPath As String) As Boolean
        Try
            Dim blnFound As Boolean = False
            For Each D As System.IO.DriveInfo In My.Computer.FileSystem.Drives
                Dim SetupFile As String = ""
                Dim ExtraFile As String = ""
                Dim blnIsNewPackage As Boolean = False
                Select Case D.DriveType
                    ' Removable disks keep the setups under a HawkEye folder, e.g.
                    ' "F:\HawkEye\HawkEyeSetup\setup.exe", while optical discs keep them at the
                    ' root, e.g. "E:\HawkEyeSetup\setup.exe".
                    Case System.IO.DriveType.Removable
                        SetupFile = D.RootDirectory.Name & "HawkEye\HawkEyeSetup\setup.exe"
                        ExtraFile = D.RootDirectory.Name & "HawkEye\HawkEyeExtra\setup.exe"
                        If File.Exists(SetupFile) Then
                            blnFound = True
                        End If

                    Case System.IO.DriveType.CDRom
                        SetupFile = D.RootDirectory.Name & "HawkEyeSetup\setup.exe"
                        ExtraFile = D.RootDirectory.Name & "HawkEyeExtra\setup.exe"
                        If File.Exists(SetupFile) Then
                            blnFound = True
                        End If
                End Select
                ' blnFound is declared outside the loop, so once it is set, Exit For stops the
                ' scan at the first matching drive; drives of other types never set it.
                If blnFound Then
                    HawkEyeSetupPath = SetupFile
                    If File.Exists(ExtraFile) Then
                        HawkEyeExtraPath = ExtraFile
                    End If
                    Exit For
                End If
            Next
            Return blnFound

        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Extracts HawkEye.zip from an install CD into the root of DriveName, unless
    ''' DriveName\HAWKEYE\XFiles already exists. The CD is recognised by a Hawkeye.application file
    ''' at its root, and only the first such CD is used.
    ''' </summary>
    Private Sub CheckAndCopyFilesForHawkEyeZip(ByVal DriveName As String)
        Try
            If Directory.Exists(DriveName & "HAWKEYE") Then
                If Directory.Exists(DriveName & "HAWKEYE\XFiles") Then Return
            End If

            ' We have to find out where the CD drive is, it may not be D or E
            ' We can not have fixed drive letter for the CD drive
            For Each D As System.IO.DriveInfo In My.Computer.FileSystem.Drives
                Select Case D.DriveType
                    Case System.IO.DriveType.CDRom
                        If File.Exists(D.RootDirectory.Name & "Hawkeye.application") Then
                            ' The destination is DriveName itself, so the paths stored inside the
                            ' zip decide where the files end up. IsFromMenu is False here, so only
                            ' the splash label shows progress.
                            CopyAndUnzipFolder(D.RootDirectory.Name, DriveName, "HawkEye.zip", "HawkEye", False, DriveName)
                            Exit For
                        End If
                End Select
            Next
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CheckAndCopyFiles")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Offers to copy the "Training Videos" folder from an optical disc into
    ''' DriveName\HawkEye\Training Videos. ShowSplashScreen True means the call comes during startup
    ''' and progress goes to the splash label. False means the call comes from the menu, so progress
    ''' goes to the progress form and the user is told if no disc was found. The DriveName used here
    ''' is the form's member.
    ''' </summary>
    Private Sub DownloadTutorialVideos(ByVal ShowSplashScreen As Boolean)
        Try
            '' first check whether Hawkeye has been setup or not
            If Not Directory.Exists(DriveName & "HAWKEYE") Then Return

            Dim blnFoundTutorialVideos As Boolean = False
            For Each D As System.IO.DriveInfo In My.Computer.FileSystem.Drives
                Select Case D.DriveType
                    Case System.IO.DriveType.CDRom
                        ' Only the first optical disc that has the folder is offered; Exit For
                        ' after the copy stops the scan.
                        If Directory.Exists(D.RootDirectory.Name & "Training Videos") Then
                            blnFoundTutorialVideos = True
                            Dim strMsg As String = "Do you want to download HawkEye tutorial videos to your hard drive now?"
                            If ShowSplashScreen Then
                                strMsg &= vbCrLf & "You may download from a disc at a later time, please see ""Help"" tab to download."
                            End If
                            Dim answer As DialogResult = MessageBox.Show(strMsg, "Download Tutorial Videos", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If answer = DialogResult.Yes Then
                                If ShowSplashScreen Then
                                    frmSplashScreen.lblForm3DStatus.Text = "Downloading HawkEye tutorial videos from DVD to the computer, please wait ..."
                                    frmSplashScreen.Refresh()
                                Else
                                    OpenfrmProgress("Downloading HawkEye tutorial videos from DVD to the computer, please wait ...", True)
                                End If
                                Dim strToDir As String = DriveName & "HawkEye\Training Videos"
                                ' The True argument overwrites existing files, so running this
                                ' again refreshes the local copy.
                                My.Computer.FileSystem.CopyDirectory(D.RootDirectory.Name & "Training Videos", strToDir, True)
                            Else
                                ' Answering No returns at once, which also skips the "insert a
                                ' DVD" message below; the Finally block still runs.
                                Return
                            End If
                            Exit For
                        End If
                End Select
            Next
            ' The missing-disc prompt appears only for menu calls, because a startup call should
            ' not nag when no disc is present.
            If ShowSplashScreen = False And blnFoundTutorialVideos = False Then
                MessageBox.Show("Please insert a HawkEye DVD which has tutorial videos.", "Download Tutorial Videos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            ' The progress form is hidden on every exit, even on the splash-screen path where it
            ' was never opened.
            SetInvisiblefrmProgress()
        End Try
    End Sub
    Private Sub DownloadVideos_Click(sender As Object, e As EventArgs)
        DownloadTutorialVideos(False)
    End Sub
    ''' <summary>
    ''' Same pattern as CheckAndCopyFilesForHawkEyeZip, but for USShapeFiles.zip. It is skipped when
    ''' the WY subfolder already exists, and it extracts into DriveName &amp; "HawkEye/". These
    ''' paths use forward slashes, which the file APIs accept as separators.
    ''' </summary>
    Private Sub CheckAndCopyFilesForUSShapeFiles(ByVal DriveName As String)
        Dim strFrom As String = ""
        Try
            If Directory.Exists(DriveName & "HawkEye/USShapeFiles") Then
                If Directory.Exists(DriveName & "HawkEye/USShapeFiles/WY") Then Return
            End If

            ' We have to find out where the CD drive is, it may not be D or E
            ' We can not have fixed drive letter for the CD drive
            For Each D As System.IO.DriveInfo In My.Computer.FileSystem.Drives
                Select Case D.DriveType
                    Case System.IO.DriveType.CDRom
                        If File.Exists(D.RootDirectory.Name & "Hawkeye.application") Then
                            CopyAndUnzipFolder(D.RootDirectory.Name, DriveName, "USShapeFiles.zip", "ShapeFiles", False, DriveName & "HawkEye/")
                            Exit For
                        End If
                End Select
            Next
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CheckAndCopyFiles")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Copies ZipFile from the root of SourceDisk into Drivename\HawkeyeTemp and extracts it into
    ''' DestinationFolder with the form's ZipForge1 component. FolderName only appears in the status
    ''' text. There is no Try here, so copy or extract errors propagate to the caller, and when
    ''' IsFromMenu is True the progress form then stays visible.
    ''' </summary>
    Public Sub CopyAndUnzipFolder(ByVal SourceDisk As String, ByVal Drivename As String, ByVal ZipFile As String, ByVal FolderName As String, ByVal IsFromMenu As Boolean, ByVal DestinationFolder As String)
        If IsFromMenu Then OpenfrmProgress("Please wait while HawkEye is installing files ...", True)
        frmSplashScreen.lblForm3DStatus.Text = "It takes a few minutes to copy " & """" & FolderName & """" & " folder to local machine, please wait ..."
        frmSplashScreen.Refresh()
        If Not Directory.Exists(Drivename & "HawkeyeTemp") Then
            Directory.CreateDirectory(Drivename & "HawkeyeTemp")
        End If
        ' Example: Drivename "C:\" and ZipFile "HawkEye.zip" give the staging file
        ' "C:\HawkeyeTemp\HawkEye.zip".
        Dim DestinationFile As String = Drivename & "HawkeyeTemp\" & ZipFile
        ' Overwrite is True so a staged zip from an earlier run does not block the copy.
        File.Copy(SourceDisk & ZipFile, DestinationFile, True)
        ' Files copied from a disc usually carry the read-only attribute; resetting it to Normal
        ' lets the next run overwrite the staged copy.
        File.SetAttributes(DestinationFile, FileAttributes.Normal)

        frmSplashScreen.lblForm3DStatus.Text = "Unzipping files, please wait ..."
        frmSplashScreen.Refresh()
        Me.ZipForge1.FileName = DestinationFile
        Me.ZipForge1.OpenArchive(IO.FileMode.Open)
        ' The overwrite mode is set after OpenArchive but before ExtractFiles, so every extracted
        ' file replaces any existing one.
        Me.ZipForge1.Options.Overwrite = ComponentAce.Compression.Archiver.OverwriteMode.Always
        Me.ZipForge1.BaseDir = DestinationFolder '' this line tells where to unzip
        Me.ZipForge1.ExtractFiles("*.*")
        ' The archive is closed before the progress form is hidden, so the staged zip is released
        ' even if the caller deletes HawkeyeTemp next.
        Me.ZipForge1.CloseArchive()
        If IsFromMenu Then SetInvisiblefrmProgress()
    End Sub
    ''' <summary>
    ''' Returns True unless the OS name contains "VISTA" or "WINDOWS 7" and EnableLUA reads 1. In
    ''' that case it tells the user to turn UAC off and End stops the whole application, so the
    ''' method never returns False.
    ''' </summary>
    Public Function UACisOn() As Boolean
        Dim Uac = Nothing
        Dim curOS As String = My.Computer.Info.OSFullName.ToUpper
        If curOS.Contains("VISTA") OrElse curOS.Contains("WINDOWS 7") Then
            Uac = Nothing
            ' The third argument, 1, is used when the EnableLUA value is absent, so a missing
            ' value counts as UAC on.
            Uac = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Policies\System", "EnableLUA", 1)
            If Uac = 1 Then '1 = enabled, 0 = disabled.
                Dim strMsg = "User Account Control (UAC) feature is currently on in this machine." & vbCrLf
                strMsg &= "In order to install HawkEye successfully, you need to turn off this feature, " &
                    "restart your computer and then install HawkEye."
                Dim answer As DialogResult = MessageBox.Show(strMsg, "Install HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End 'terminate program
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' If FilePath &amp; strFileName is missing, downloads the .pdf-named twin of the file into
    ''' DriveName\HawkEye\ and renames it to strFileName. Example: "Field.MIF" is fetched as
    ''' "Field.pdf" and renamed back to "Field.MIF". The rename looks in FilePath, so FilePath must
    ''' be that same download folder.
    ''' </summary>
    Private Sub CheckAndCopyForMagneticsFile(ByVal FilePath As String, ByVal strFileName As String)
        Dim strFullPath As String = FilePath & strFileName
        ' Replace is case-sensitive, so a name ending in ".mif" stays unchanged and is downloaded
        ' under its own name.
        Dim strPdfFileName As String = strFileName.Replace(".MIF", ".pdf")
        Try

            If Not File.Exists(strFullPath) Then
                Dim blnResult As Boolean = GiveMsg.DownloadFile("HawkEye_Download\", DriveName & "HawkEye\", strPdfFileName)
                ' The rename runs only when DownloadFile reports success, so a failed download
                ' leaves no partial rename.
                If blnResult Then
                    FileIO.FileSystem.RenameFile(FilePath & strPdfFileName, strFileName)
                End If
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Fail to copy the file " & """" & strFullPath & """" & "." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "CheckAndCopyForMagneticsFile")
        End Try
    End Sub
    ''' <summary>
    ''' Moves FilePath &amp; strFileName into FilePath &amp; "HawkEyeTemp", creating that folder
    ''' first. FilePath must end with a separator because the folder name is appended directly.
    ''' File.Move throws if a file of that name is already in HawkEyeTemp, which shows the error
    ''' box. NewName is not used.
    ''' </summary>
    Private Sub CheckAndMove(ByVal FilePath As String, ByVal strFileName As String, ByVal NewName As String)
        Dim strNewPath As String = FilePath & "HawkEyeTemp"
        Dim strFullPath As String = FilePath & strFileName
        Dim strNewFullPath As String = strNewPath & "\" & strFileName
        Try
            If Not Directory.Exists(strNewPath) Then
                Directory.CreateDirectory(strNewPath)
            End If
            If File.Exists(strFullPath) Then
                File.Move(strFullPath, strNewFullPath)
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Failed to move the file " & """" & strFileName & """" & " into " & """" & strNewFullPath & """" & "." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "CheckAndMove")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the OSArchitecture property of Win32_OperatingSystem through WMI. It returns "32-bit"
    ''' when no instance exposes that property, and an empty string if the query throws.
    ''' </summary>
    Public Function GetOSArchitecture() As String
        Dim mc As ManagementClass = Nothing
        Dim result As String = "32-bit"
        Try
            mc = New ManagementClass("Win32_OperatingSystem")
            Dim moc As ManagementObjectCollection = mc.GetInstances()
            For Each oManagementObject As ManagementObject In moc
                For Each oPd As PropertyData In oManagementObject.Properties
                    If oPd.Name = "OSArchitecture" Then ' Perhaps this too "Caption":Microsoft Windows 7 Professional
                        result = oPd.Value.ToString
                        ' This Exit For leaves only the property loop, so with more than one
                        ' instance the last one that has the property wins.
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            LogException(ex)
            result = String.Empty
        Finally
            ' The ManagementClass is disposed on both the success and the error path.
            If mc IsNot Nothing Then mc.Dispose()
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Opens proximity data for the clicked grid row. Column 2 holds the plane type, which picks
    ''' the first ProximityMesh index: True Minimum 0, Normal Plane 1, TVD Plane 2. Column 7
    ''' supplies the second index.
    ''' </summary>
    Private Sub gridProximity_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        ' A RowIndex of -1 is the header row, which has no data to look up.
        If e.RowIndex = -1 Then Return
        Dim curMesh As TVMesh = Nothing
        Select Case gridProximity.Rows(e.RowIndex).Cells(2).Value
            Case "True Minimum"
                curMesh = ProximityMesh(0, gridProximity.Rows(e.RowIndex).Cells(7).Value)
            Case "Normal Plane"
                curMesh = ProximityMesh(1, gridProximity.Rows(e.RowIndex).Cells(7).Value)
            Case "TVD Plane"
                curMesh = ProximityMesh(2, gridProximity.Rows(e.RowIndex).Cells(7).Value)
        End Select

        ' Any other text in column 2 leaves curMesh as Nothing, so the click does nothing.
        If curMesh Is Nothing Then Return

        ' These flags and LastCurMD are set before LoadProximityData runs, so the load sees the
        ' reset state; the mesh's Tag is what identifies the data to load.
        blnProHandle = False
        InfoTrackOn = True
        LastCurMD = 9000000.0
        LoadProximityData(curMesh.Tag, True)
    End Sub
    Public Sub UpdateInStoreWell()
        ' need to know the project name and well name
        Dim ps As WMLS = New WMLS(LT_Viewer.CurrentServer.URL, LT_Viewer.CurrentServer.Username, LT_Viewer.CurrentServer.Password)
        Dim strWellResponse As String = ""
        Dim sr As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader("c:\UpdateInStore_Well_Message.xml")
        strWellResponse = sr.ReadToEnd()
        sr.Close()
        ' The reader is closed before the network call so the file is not held open while the
        ' request runs.
        sr = Nothing
        Dim errString As String = ""
        Dim res As Short = ps.WMLS_UpdateInStore("well", strWellResponse, "", "", errString)
        If res = 1 Then
            '' success
        End If

    End Sub

    ''' <summary>
    ''' Gzips XML text and returns it as Base64. Text that shows none of the XML markers (&lt;?xml,
    ''' &lt;log, &lt;Dataset, &lt;DataSet, &lt;data) is treated as already compressed and returned
    ''' unchanged. Because Base64 output never contains "&lt;", compressing a result a second time
    ''' is a no-op. After a caught exception the function returns Nothing.
    ''' </summary>
    Public Function CompressData(ByVal strXML As String) As String
        Try
            If strXML.StartsWith("<?xml") OrElse strXML.StartsWith("<log") _
                OrElse strXML.StartsWith("<Dataset") OrElse strXML.StartsWith("<DataSet") _
                OrElse strXML.Contains("<?xml") OrElse strXML.Contains("<DataSet") _
                OrElse strXML.Contains("<Dataset") OrElse strXML.Contains("<log") _
                OrElse strXML.Contains("<data") Then
                '' keep reading
                Dim strTemp As String = ""
            Else
                '' already compressed
                Return strXML
            End If

            Using msi As MemoryStream = New MemoryStream

                Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(strXML)

                ' The True argument leaves msi open when the gzip stream is closed. Closing gs
                ' writes the final gzip block, so msi.ToArray must run after it, and leaving msi
                ' open keeps it usable for that read.
                Using gs As System.IO.Compression.GZipStream = New System.IO.Compression.GZipStream(msi, System.IO.Compression.CompressionMode.Compress, True)
                    gs.Write(data, 0, data.Length)
                    gs.Close()
                    gs.Dispose()
                End Using
                Dim newst As String = Convert.ToBase64String(msi.ToArray)
                Return newst
            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CompressData")
            End If
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Reads a whole file, gzips it, and returns the result as Base64. It returns "" if a single
    ''' Read returns fewer bytes than the file length, and Nothing after a caught exception. An
    ''' empty file gives a zero-length array, so the byte count matches and an empty gzip stream is
    ''' encoded.
    ''' </summary>
    Public Shared Function GZipCompress(ByVal filename As String) As String
        Dim output As String = ""
        Try
            Using sourcefileStream As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The array covers 0 through Length - 1, exactly the file size; CInt throws for
                ' files over Integer.MaxValue bytes, which lands in the Catch.
                Dim sourcedata(0 To CInt(sourcefileStream.Length - 1)) As Byte
                Dim numBytesRead As Integer = sourcefileStream.Read(sourcedata, 0, sourcedata.Length)
                If CBool(numBytesRead <> sourcedata.Length) Then
                    sourcefileStream.Close()
                    Return ""
                Else
                    sourcefileStream.Close()
                    Using ms As New MemoryStream
                        Using GZstream As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, True)
                            GZstream.Write(sourcedata, 0, sourcedata.Length)
                            ' The stream is closed before ToArray because closing flushes the last
                            ' compressed block into ms; leaveOpen True keeps ms readable
                            ' afterwards.
                            GZstream.Close()
                            output = Convert.ToBase64String(ms.ToArray)
                            Return output
                        End Using
                    End Using
                End If
            End Using
        Catch ex As System.Exception
            Dim errormessage As String = "Error: The file being read contains invalid data."
            MessageBox.Show(errormessage & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        Finally

        End Try
    End Function
    Public Function GetInstantMessage() As String
        Return txtMessage.Text
    End Function
    ''' <summary>
    ''' Fills a typed Dataset_Target from 19 table adapters and returns the whole set as one XML
    ''' string. Returns Nothing after a caught exception.
    ''' </summary>
    Public Function GetCDATA() As String
        Dim strXMLDoc, strFrom As String
        Dim strXMLdata As String = ""
        Dim TemStartTime As DateTime = DateAndTime.Now

        Try
            '' save data back from dataSet to SQL server
            Dim ConnectStr As String = ConnectString
            Dim ds3 As DataSet = New Dataset_Target
            ' Constraints are turned off so the tables can be filled one by one in any order
            ' without relationship checks rejecting rows whose parents are not loaded yet.
            ds3.EnforceConstraints = False
            ' The adapters are filled after SetConnectString, and the Finally sets it back to
            ' ConnectString whether or not the fill succeeds.
            SetConnectString(ConnectStr)
            Me.WinFieldTableAdapter.Fill(ds3.Tables("WinField"))
            Me.TblProjectsTableAdapter.Fill(ds3.Tables("TblProjects"))
            Me.StructTableAdapter.Fill(ds3.Tables("Struct"))
            Me.SlotsTableAdapter.Fill(ds3.Tables("Slots"))
            Me.SurvinfoTableAdapter.Fill(ds3.Tables("Survinfo"))
            Me.SURVEYSTableAdapter.Fill(ds3.Tables("SURVEYS"))
            Me.AnnotationForCurvesTableAdapter.Fill(ds3.Tables("AnnotationForCurves"))
            Me.TblprojectitemsTableAdapter.Fill(ds3.Tables("Tblprojectitems"))
            Me.WinSURV3DSettingsTableAdapter1.Fill(ds3.Tables("WinSURV3DSettings"))
            Me.TARGETSTableAdapter1.Fill(ds3.Tables("Targets"))
            Me.TblWellpathFormationTableAdapter.Fill(ds3.Tables("TblWellpathFormation"))
            Me.TblWellPathCasingTableAdapter.Fill(ds3.Tables("TblWellPathCasing"))
            Me.TARGPOLYTableAdapter.Fill(ds3.Tables("TARGPOLY"))
            Me.TblJOBTableAdapter.Fill(ds3.Tables("TblJOB"))
            Me.TblBHAINFOTableAdapter.Fill(ds3.Tables("TblBHAINFO"))
            Me.TblBHAitemsTableAdapter.Fill(ds3.Tables("TblBHAitems"))
            Me.TblJOBUNITSTableAdapter.Fill(ds3.Tables("TblJOBUNITS"))
            Me.TBLBHAHYDINPUTSTableAdapter.Fill(ds3.Tables("TBLBHAHYDINPUTS"))
            Me.TbljobcasingTableAdapter.Fill(ds3.Tables("tbljobcasing"))
            Dim writer As IO.TextWriter = New IO.StringWriter()
            ' WriteXml writes the data only, with no schema, into the StringWriter.
            ds3.WriteXml(writer)
            writer.Close()
            ' StringWriter keeps its text after Close, so ToString still returns the full XML.
            strXMLdata = writer.ToString
            Return strXMLdata
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        Finally
            SetConnectString(ConnectString)
        End Try
    End Function
End Class
