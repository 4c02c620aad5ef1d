' Fetches and unpacks zipped shape-file folders, settles which HawkEye data file the form opens at
' start-up, and copies table rows or column definitions between databases. Downloads go through a
' shared archive component: the zip is opened, every entry path is checked against the target
' folder, and only then is it extracted. GetGeneralSettings reads stored settings and picks a data
' file, falling back to a dated default copy through CheckDefaultHawkEyeFile. The copy helpers
' each build one SQL statement that moves rows from source to target in a single command, and
' CheckWinSurv2_SQLLocalDB first adds source columns the target lacks.
Imports System.IO
Imports ComponentAce.Compression.Libs.zlib
Imports ComponentAce.Compression.Archiver
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports System.Management
Imports System.Drawing.Printing
Imports System.Math
Imports Xceed.Editors
Imports pb = HawkEye.PipeBlock
Imports Xceed.Grid


Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ProcessInputFormat writes to this node's Text without a null check, so it must be set before
    ''' that call.
    ''' </summary>
    Public currentFillNode As Xceed.SmartUI.Controls.TreeView.Node
    ''' <summary>
    ''' GetGeneralSettings declares a local with the same name, so that method never reads or writes
    ''' this field.
    ''' </summary>
    Private strFilePath As String

    ''' <summary>
    ''' DownloadZipFile and ArchiveEntriesStayInside share this component, so the entry check only
    ''' works while DownloadZipFile has the archive open.
    ''' </summary>
    Friend WithEvents ZipForge1 As ComponentAce.Compression.ZipForge.ZipForge
    ''' <summary>
    ''' Holds the text of maxDistProximity, filled in by GetGeneralSettings.
    ''' </summary>
    Friend WithEvents txtMaxDist As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Does nothing when DriveName &amp; FolderName already exists. The zip is saved under
    ''' DriveName &amp; "HawkeyeTemp" and unpacked into strDest, and the shown code leaves the
    ''' downloaded zip there. The progress form appears only when isFromStartForm is False, but the
    ''' splash-screen label is updated in both cases.
    ''' </summary>
    Private Sub DownloadZipFile(DriveName As String, FolderName As String, strDest As String, FileName As String, SubFolderOnServer As String, Optional isFromStartForm As Boolean = True)
        If Not System.IO.Directory.Exists(DriveName & FolderName) Then
            ' The progress form is opened here and hidden at the end only on this same condition,
            ' so the two calls stay paired.
            If isFromStartForm = False Then OpenfrmProgress("Please wait while downloading file """ & FileName & """", True)
            frmSplashScreen.lblForm3DStatus.Text = "It may take a few minutes to download " & FileName & " file, please wait ..."
            frmSplashScreen.Refresh()
            ' The temp folder has to exist before the download can write the zip into it.
            If Not System.IO.Directory.Exists(DriveName & "HawkeyeTemp") Then
                System.IO.Directory.CreateDirectory(DriveName & "HawkeyeTemp")
            End If
            Call GiveMsg.DownloadFile("HawkEye_Download\" & SubFolderOnServer, DriveName & "HawkeyeTemp\", FileName)
            Dim zipPath As String = DriveName & "HawkeyeTemp\" & FileName
            ' If the download produced no file, extraction is skipped without any message.
            If System.IO.File.Exists(zipPath) Then
                ZipForge1.FileName = zipPath
                ZipForge1.OpenArchive(FileMode.Open)
                ' Entries already present under strDest are replaced instead of raising a prompt
                ' or an error.
                ZipForge1.Options.Overwrite = OverwriteMode.Always
                ZipForge1.BaseDir = strDest
                ' Every entry is checked before anything is written. If one entry would land
                ' outside strDest, nothing is extracted at all, but the archive is still closed
                ' below.
                If ArchiveEntriesStayInside(strDest) Then
                    ZipForge1.ExtractFiles("*.*")
                End If
                ZipForge1.CloseArchive()
            End If
            If isFromStartForm = False Then SetInvisiblefrmProgress()
        End If
    End Sub

    ''' <summary>
    ''' Walks every entry of the archive ZipForge1 currently has open and resolves each stored path
    ''' against baseDir. It returns False as soon as one entry resolves outside baseDir. An empty
    ''' archive returns True because FindFirst finds nothing.
    ''' </summary>
    Private Function ArchiveEntriesStayInside(baseDir As String) As Boolean
        Try
            ' Normalising to exactly one trailing separator keeps the prefix test exact. For
            ' example, "C:\dest" becomes "C:\dest\", so an entry resolving to "C:\destination\x"
            ' does not count as inside it.
            Dim fullBase As String = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim item As New ArchiveItem()
            If ZipForge1.FindFirst("*.*", item) Then
                Do
                    ' If stands in "" for a missing stored path or name, so Path.Combine gets no
                    ' Nothing argument.
                    Dim entryPath As String = Path.Combine(If(item.StoredPath, ""), If(item.FileName, ""))
                    ' GetFullPath collapses ".." parts. With base "C:\H\S\", an entry stored as
                    ' "..\x.shp" resolves to "C:\H\x.shp", fails the prefix test, and the method
                    ' returns False.
                    Dim fullEntry As String = Path.GetFullPath(Path.Combine(fullBase, entryPath))
                    If Not fullEntry.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase) Then
                        Return False
                    End If
                Loop While ZipForge1.FindNext(item)
            End If
            Return True
        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks each named folder under &lt;drive&gt;\HawkEye\USShapeFiles and downloads the matching
    ''' "&lt;folder&gt;.zip" for each missing one. It uses the root of the drive holding Program
    ''' Files.
    ''' </summary>
    Private Sub CheckAndDownloadShapeFiles()
        ' Despite its name, this flag becomes True once any folder was missing and downloaded. The
        ' information message appears only when no folder was missing.
        Dim blnAllExist As Boolean = False
        Dim start_path = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
        ' need to get drive name in case user installs HawkEye on the other drive
        Dim DriveRootPath As String = IO.Path.GetPathRoot(start_path)
        Dim arrFolders As String() = New String() {"co99_d00", "st99_d00", "AZ", "AR", "CA", "CO", "FL", "ID", "KS", "LA", "MI", "MO", "MT", "MS", "NE", "NV", "NM", "ND", "OR", "OK", "SD", "TX", "UT", "WY"}
        For Each strFolder As String In arrFolders
            If Not System.IO.Directory.Exists(DriveRootPath & "HawkEye\USShapeFiles\" & strFolder) Then
                ' Here DownloadZipFile tests DriveRootPath & "USShapeFiles\<folder>" for
                ' existence, a different path from the one checked above, and extracts into
                ' <drive>\HawkEye\USShapeFiles.
                Call DownloadZipFile(DriveRootPath, "USShapeFiles\" & strFolder, DriveRootPath & "HawkEye\USShapeFiles", strFolder & ".zip", "USShapeFiles\", False)
                blnAllExist = True
            End If
        Next
        If blnAllExist = False Then
            MessageBox.Show("All U.S. Shape Files already exist in this computer.", "U.S. Shape Files", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Sets indexMode to 0 when the item is checked and to 3 when unchecked. sender.checked is
    ''' resolved late-bound at run time.
    ''' </summary>
    Private Sub CheckedListBoxItem17_Click(sender As Object, e As Xceed.SmartUI.SmartItemClickEventArgs)

        If sender.checked Then
            indexMode = 0
        Else
            indexMode = 3
        End If

    End Sub

    ''' <summary>
    ''' Uses one default data file per calendar day in ApplicationPath\Data, named HawkEye_ plus
    ''' month_day_year. Today's file is copied from RootFilePath only if it doesn't exist yet.
    ''' Either way HawkEyeFilePath points to it afterwards, and strOut is shown ahead of the notice.
    ''' </summary>
    Private Sub CheckDefaultHawkEyeFile(strOut As String)
        Dim pathAppData As String = ApplicationPath & "\Data"
        ' The Data folder has to exist before File.Copy can write into it.
        If Not Directory.Exists(pathAppData) Then
            System.IO.Directory.CreateDirectory(pathAppData)
        End If
        Dim strDefault As String = pathAppData & "\HawkEye_" & Format(Today, "MM_dd_yyyy") & ".HawkEye.mdf"
        If File.Exists(strDefault) Then
            MessageBox.Show(strOut & vbCrLf & "HawkEye will open previous HawkEye data file in """ & strDefault & """.", "Create Default HawkEye File")
        Else
            File.Copy(RootFilePath, strDefault, True)
            MessageBox.Show(strOut & vbCrLf & "HawkEye will create a new HawkEye file in """ & strDefault & """.", "Create Default HawkEye File")
        End If
        HawkEyeFilePath = strDefault


    End Sub

    ''' <summary>
    ''' GetSetting reads the values from the per-user VB settings store. Each value falls back to
    ''' the default given here when it was never saved.
    ''' </summary>
    Private Sub GetGeneralSettings()
        'Update settings for survey nodes in SmartTreeView
        Try
            ' If nothing is stored, the site error default is 3.
            DefaultSiteError = GetSetting(strAppName, "Form3DSettings", "DefaultSiteError", 3)
            DefaultSurveyTool = GetSetting(strAppName, "Form3DSettings", "DefaultSurveyTool", DefaultSurveyTool)
            CheckDefaultTool("COMPASS, MWD")
            blnMovableTVDForHardLine = CBool(GetSetting(strAppName, "Form3DSettings", "blnMovableTVDForHardLine", CStr(True)))
            rbFixedTVD.Checked = Not blnMovableTVDForHardLine
            blnShow3DObjectForHardLine = CBool(GetSetting(strAppName, "Form3DSettings", "blnShow3DObjectForHardLine", CStr(False)))
            rbShow3DObject.Checked = blnShow3DObjectForHardLine
            blnShow3DLinesForHardLine = CBool(GetSetting(strAppName, "Form3DSettings", "blnShow3DLinesForHardLine", CStr(True)))
            rbShow3DLines.Checked = blnShow3DLinesForHardLine
            blnShowFPS = CBool(GetSetting(strAppName, "Form3DSettings", "blnShowFPS", CStr(False)))
            SvyOpenedNodes = GetSetting(strAppName, "Form3DSettings", "SvyOpenedNodes", "~|~")
            strWinServeList = GetSetting(strAppName, "Form3DSettings", "strWinServeList", "")
            ' If nothing is stored, the proximity distance is 2000, and the same value is shown in
            ' txtMaxDist.
            maxDistProximity = GetSetting(strAppName, "Form3DSettings", "maxDistProximity", 2000)
            txtMaxDist.Text = maxDistProximity
            Dim strOut As String
            Dim blnFileIsValid As Boolean
            ' In Field use, the file is the last double-clicked path. Otherwise DefaultRTPath is
            ' copied over WorkingRTFile on every start, so the working file begins fresh each
            ' time.
            If intViewer = TypeUsage.Field Then
                Dim strFilePath As String = GetSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", DriveName & "HawkEye\Data\Test.hawkeye")
                HawkEyeFilePath = strFilePath
                If strFilePath.ToLower.EndsWith(".hawkeye") OrElse strFilePath.ToLower.EndsWith(".hawkeye.mdf") Then
                    HawkEyeFilePath = strFilePath
                ElseIf strFilePath.ToLower.EndsWith(".svy") Then
                End If
            Else
                File.Copy(DefaultRTPath, WorkingRTFile, True)
                HawkEyeFilePath = WorkingRTFile
            End If
            WinSURV3DOpenNode = GetSetting(strAppName, "Form3DSettings", "WinSURV3DOpenNode", "~|~")
            Compass2000Path = GetSetting(strAppName, "Form3DSettings", "Compass2000Path", "C:\CFW.DB")
            strOut = ""
            blnFileIsValid = False
            ' The file is valid only if it exists and ends in ".hawkeye" or ".hawkeye.mdf",
            ' compared case-insensitively. Otherwise strOut holds the reason shown to the user.
            If My.Computer.FileSystem.FileExists(HawkEyeFilePath) Then
                If HawkEyeFilePath.ToLower.EndsWith(".hawkeye") Or HawkEyeFilePath.ToLower.EndsWith(".hawkeye.mdf") Then
                    blnFileIsValid = True
                Else
                    strOut = "The file """ & HawkEyeFilePath & """ is not a valid HawkEye data file."
                End If
            Else
                strOut = "The file """ & HawkEyeFilePath & """ does not exist."
            End If
            If blnFileIsValid = False Then
                ' Falls back first to the item at position Count in OpenedHawkeyeFiles, and only
                ' if it is a non-empty path to an existing file. Otherwise it falls back to
                ' today's default file.
                If OpenedHawkeyeFiles.Count > 0 Then
                    Dim strPreviousFilePath As Object = OpenedHawkeyeFiles.Item(OpenedHawkeyeFiles.Count)
                    If strPreviousFilePath IsNot Nothing AndAlso strPreviousFilePath <> "" AndAlso My.Computer.FileSystem.FileExists(CStr(strPreviousFilePath)) Then
                        MessageBox.Show(strOut & vbCrLf & "HawkEye will open previous HawkEye data file in """ & strPreviousFilePath.ToString & """.", "Create Default HawkEye File")
                        HawkEyeFilePath = CStr(strPreviousFilePath)
                    Else
                        CheckDefaultHawkEyeFile(strOut)
                    End If
                Else
                    CheckDefaultHawkEyeFile(strOut)
                End If
                ' Saving the chosen path as DoubleClickedFilePath makes the next start open it
                ' directly instead of repeating the fallback.
                SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)
            End If
            ' Leftover log files beside the chosen data file are removed before it is used.
            Delete_HawkEye_Logldf(HawkEyeFilePath)
            ' Keeps a plain copy and a bold copy of the tree's font, plus its fore colour as ARGB,
            ' for use elsewhere in the form.
            NormalTreeviewFont = CType(SmartTreeView1.Font.Clone(), Font)
            BoldTreeviewFont = New System.Drawing.Font(SmartTreeView1.Font, FontStyle.Bold)
            intCurPropCurveForeColor = SmartTreeView1.ForeColor.ToArgb
        Catch ex As Exception
            ' Any error in this sequence stops the remaining steps. The details appear on screen
            ' only in DebugMode.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error for getting general settings.")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every file in the data file's folder whose lower-cased name ends with
    ''' "hawkeye_log.ldf". Each delete has its own Try, so a locked file is logged and the loop goes
    ''' on to the next one.
    ''' </summary>
    Public Sub Delete_HawkEye_Logldf(strFilePath As String)
        Try
            Dim fi As New FileInfo(strFilePath)
            Dim FolderPath As String = fi.DirectoryName
            If Directory.Exists(FolderPath) Then
                Dim di As New DirectoryInfo(FolderPath)
                Dim fiArr As FileInfo() = di.GetFiles()
                For Each onefile As FileInfo In fiArr
                    Dim strFileName As String = onefile.Name.ToLower
                    If strFileName.EndsWith("hawkeye_log.ldf") Then
                        Try
                            onefile.Delete()
                        Catch ex As Exception
                            LogException(ex)
                            If DebugMode Then MessageBox.Show("File Name:" & strFileName & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Delete_HawkEye_Logldf")
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When blnSaveCurrentSettings is True, the current project node's settings are saved and the
    ''' three curve indexes are reset to -1 before the switch. The connection string is then rebuilt
    ''' from strAccess97 plus HawkEyeFilePath, so HawkEyeFilePath must already name the file to
    ''' open.
    ''' </summary>
    Public Sub ProcessInputFormat(tagvalue As String, Optional blnGetFieldIDProjectIDFormDB As Boolean = True, Optional strOpenedFieldIDProjectID As String = "", Optional blnSaveCurrentSettings As Boolean = True)
        Try
            If blnSaveCurrentSettings Then
                UpdateSettingsForProjectNode(False)
                indexWorkCurve = -1
                indexProposalCurve = -1
                indexCurrentCurve = -1
            End If
            currentFillNode.Text = "Temp"
            ConnectString = strAccess97 & HawkEyeFilePath
            SetConnectString(ConnectString)
            ProcessInputFormatChanged(blnGetFieldIDProjectIDFormDB, strOpenedFieldIDProjectID)
        Catch ex As Exception
            LogException(ex)
            ' Any failure while switching, including a missing currentFillNode, ends up here with
            ' the same database-error message.
            MessageBox.Show("Selected database has error. Program will open temporary database.", "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Copies all rows in one statement that runs on the source connection and names the target
    ''' database in an IN clause, so no rows pass through this code. SELECT * with no column list
    ''' means the target table needs the same column count and compatible order.
    ''' </summary>
    Public Sub InsertWholeTable(SourceDBConnectString As String, TargetDBConnectString As String, TableName As String)
        Dim strSQL As String = ""
        Dim readerCmd As SqlCommand = Nothing
        Dim sourceConnection = New SqlClient.SqlConnection(SourceDBConnectString)
        Try
            sourceConnection.Open()
            strSQL = "INSERT INTO " & TableName & " IN """ & TargetDBConnectString & """ SELECT * FROM " & TableName
            readerCmd = New SqlCommand(strSQL, sourceConnection)
            Dim result As Integer
            result = readerCmd.ExecuteNonQuery()
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Error when copying data for table """ & TableName & """" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in InsertWholeTable")
        Finally
            If readerCmd IsNot Nothing Then readerCmd.Dispose()
            ' The connection is closed in Finally, so it is released on both success and error.
            sourceConnection.Close()
            sourceConnection = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Works like InsertWholeTable but joins IDKey, strCondition and strValue into the WHERE
    ''' clause. For example "FieldID", "=", "5" gives "WHERE FieldID = 5", so a text value must
    ''' carry its own quotes in strValue.
    ''' </summary>
    Public Sub InsertWholeTableWithCondition(SourceDBConnectString As String, TargetDBConnectString As String, TableName As String, IDKey As String, strCondition As String, strValue As String)
        Dim strSQL As String = ""
        Dim readerCmd As SqlCommand = Nothing
        Dim sourceConnection = New SqlClient.SqlConnection(SourceDBConnectString)
        Try
            sourceConnection.Open()
            strSQL = "INSERT INTO " & TableName & " IN """ & TargetDBConnectString & """ SELECT * FROM " & TableName & " WHERE " & IDKey & " " & strCondition & " " & strValue
            readerCmd = New SqlCommand(strSQL, sourceConnection)
            Dim result As Integer
            result = readerCmd.ExecuteNonQuery()
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Error when copying data for table """ & TableName & """" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in InsertWholeTableWithCondition")
        Finally
            If readerCmd IsNot Nothing Then readerCmd.Dispose()
            sourceConnection.Close()
            sourceConnection = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds to the target table any trailing columns the source table has beyond the target's
    ''' column count. Columns are matched only by position and count, not by name. conAccess97 must
    ''' already be open, because it is used here without being opened.
    ''' </summary>
    Public Sub CheckWinSurv2_SQLLocalDB(ByRef conAccess97 As Odbc.OdbcConnection, SourceDBConnectString As String, TargetDBConnectString As String, TableName As String, SourceIsAccess97 As Boolean)
        Dim dt As DataTable = Nothing
        If SourceIsAccess97 Then
            Try
                ' "where 1=0" together with SchemaOnly returns the column layout without reading
                ' any rows.
                Dim cmd = New Odbc.OdbcCommand("select * from " & Trim(TableName) & " where 1=0", conAccess97)
                cmd.CommandType = CommandType.Text
                Dim dr As Odbc.OdbcDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                dt = dr.GetSchemaTable()
                dr.Close()
            Catch ex As Exception
                LogException(ex)
                ' If the source schema can't be read, the method returns before touching the
                ' target.
                Exit Sub
            Finally
            End Try
        Else
            Dim conWinSurv = New SqlClient.SqlConnection(SourceDBConnectString)
            Try
                OpenSQL_Connection(conWinSurv)
                Dim cmd = New SqlCommand("select * from " & Trim(TableName) & " where 1=0", conWinSurv)
                cmd.CommandType = CommandType.Text
                Dim dr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                dt = dr.GetSchemaTable()
                dr.Close()
                CloseSQL_Connection(conWinSurv)
            Catch ex As Exception
                LogException(ex)
                CloseSQL_Connection(conWinSurv)
                Exit Sub
            Finally
                CloseSQL_Connection(conWinSurv)
            End Try
        End If

        ' Only the target gets the strSQLLocalDB prefix, so TargetDBConnectString is expected to
        ' be the rest of a connection string, such as a file path.
        Dim conHawkeye = New SqlClient.SqlConnection(strSQLLocalDB & TargetDBConnectString)
        Try
            Dim cmdHawkeye = New SqlCommand("select * from " & Trim(TableName) & " where 1=0", conHawkeye)
            cmdHawkeye.CommandType = CommandType.Text
            OpenSQL_Connection(conHawkeye)
            Dim drHawkeye As SqlDataReader = cmdHawkeye.ExecuteReader(CommandBehavior.SchemaOnly)
            Dim dtHawkeye As DataTable = drHawkeye.GetSchemaTable()
            drHawkeye.Close()
            CloseSQL_Connection(conHawkeye)
            ' Each schema row is one column. For example, with 12 source columns and 10 target
            ' columns, m runs over 10 and 11 and adds the source's last two columns.
            If dt.Rows.Count > dtHawkeye.Rows.Count Then
                Dim strSQLColum As String = ""
                Dim cmdColumn As SqlCommand = Nothing
                Dim Result As Integer
                OpenSQL_Connection(conHawkeye)
                For m As Integer = dtHawkeye.Rows.Count To dt.Rows.Count - 1
                    Dim strDataType = dt.Rows(m)("DataType")
                    Dim strDataSize = dt.Rows(m)("ColumnSize")
                    ' The new column gets NULL or NOT NULL according to the source column's
                    ' AllowDBNull.
                    Dim strNULL As String = IIf(dt.Rows(m)("AllowDBNull") = True, "NULL", "NOT NULL")
                    Dim strHawkeyeType As String = ""
                    Dim strHawkeyeSize As String = ""
                    Select Case strDataType.ToString
                        Case "System.String"
                            strHawkeyeType = "varchar"
                            ' ColumnSize above 2000 becomes varchar(max). For example, 4000
                            ' becomes "(max)" and 50 becomes "(50)".
                            strHawkeyeSize = "(" & IIf(strDataSize > 2000, "max", strDataSize) & ")"
                        Case "System.Int16"
                            strHawkeyeType = "smallint"
                        Case "System.Int32"
                            strHawkeyeType = "smallint"
                        Case "System.Int64"
                            strHawkeyeType = "int"
                        Case "System.Double"
                            strHawkeyeType = "float"
                        Case "System.Single"
                            strHawkeyeType = "real"
                        Case "System.Boolean"
                            strHawkeyeType = "bit"
                        Case "System.DateTime"
                            strHawkeyeType = "datetime"
                        ' Any source type not listed becomes varchar(255).
                        Case Else
                            strHawkeyeType = "varchar"
                            strHawkeyeSize = "(255)"
                    End Select
                    ' Item 0 of a schema-table row is the column name, and brackets allow names
                    ' containing spaces.
                    strSQLColum = "ALTER TABLE [" & TableName & "] ADD [" & dt.Rows(m)(0) & "] [" & strHawkeyeType & "]" & strHawkeyeSize & " " & strNULL
                    cmdColumn = New SqlCommand(strSQLColum, conHawkeye)
                    Result = cmdColumn.ExecuteNonQuery()
                Next
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Table """ & TableName & """" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in CheckWinSurv2_SQLLocalDB")
        Finally
            CloseSQL_Connection(conHawkeye)
        End Try
    End Sub

    ''' <summary>
    ''' Copies only rows whose IDKey is in IDString, such as "3,7,9" from GetStrIDs. The target is
    ''' reached through OPENDATASOURCE with the SQLNCLI provider, so the source server must allow
    ''' that ad hoc access.
    ''' </summary>
    Public Sub InsertWholeTableWithIDs(SourceDBConnectString As String, TargetDBConnectString As String, TableName As String, IDKey As String, IDString As String, Optional blnHawkeyeSettings As Boolean = False)
        Dim strSQL As String = ""
        Dim readerCmd As SqlCommand = Nothing
        Dim sourceConnection = New SqlClient.SqlConnection(SourceDBConnectString)
        Try
            sourceConnection.Open()
            ' This wraps the whole IDString in one pair of double quotes, so it suits a single
            ' value rather than a list.
            If blnHawkeyeSettings Then
                IDString = """" & IDString & """"
            End If
            strSQL = "INSERT INTO OPENDATASOURCE('SQLNCLI','" & strSQLLocalDB & TargetDBConnectString & "')..." & TableName & " SELECT * FROM " & TableName & " WHERE " & IDKey & " IN (" & IDString & ")"
            readerCmd = New SqlCommand(strSQL, sourceConnection)
            Dim result As Integer
            result = readerCmd.ExecuteNonQuery()
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Error when copying data for table """ & TableName & """" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in InsertWholeTableWithIDs")
        Finally
            If readerCmd IsNot Nothing Then readerCmd.Dispose()
            sourceConnection.Close()
            sourceConnection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the highest Version in tblDatabaseVersion of CheckedFilePath is at least
    ''' that of RootFilePath. For example, 12 against 12 gives True and 11 against 12 gives False. A
    ''' missing file is created empty and gives False.
    ''' </summary>
    Private Function CheckVersion(CheckedFilePath As String) As Boolean
        Dim strRTFilePath As String = strSQLLocalDB & RootFilePath & ";"
        Dim strCheckedFilePath As String = strSQLLocalDB & CheckedFilePath & ";"
        If Not File.Exists(CheckedFilePath) Then
            ' Dispose releases the handle File.Create returns, so the new empty file isn't left
            ' locked.
            File.Create(CheckedFilePath).Dispose()
            Return False
        Else
            Dim strSQL As String = ""
            Dim readerCmd As SqlCommand = Nothing
            Dim conRTVersion = New SqlClient.SqlConnection(strRTFilePath)
            Dim conCheckFileVersion = New SqlClient.SqlConnection(strCheckedFilePath)
            Try
                Dim intRTVersion As Integer
                Dim intCheckFileVersion As Integer
                Try
                    OpenSQL_Connection(conRTVersion)
                    strSQL = "SELECT MAX(Version) as MaxVersion FROM tblDatabaseVersion"
                    readerCmd = New SqlCommand(strSQL, conRTVersion)
                    ' An empty version table makes MAX return NULL, which CType can't turn into an
                    ' Integer. That error is caught below and the method returns False.
                    intRTVersion = CType(readerCmd.ExecuteScalar(), Integer)
                Catch ex As Exception
                    LogException(ex)
                    Return False
                Finally
                    CloseSQL_Connection(conRTVersion)
                End Try
                ' The root database is detached after its version is read. A failed detach only
                ' shows a message in DebugMode and doesn't stop the check.
                Try
                    DetachDatabase(RootFilePath)
                Catch ex As Exception
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                End Try
                conCheckFileVersion.ConnectionString = strCheckedFilePath
                strSQL = "SELECT MAX(Version) as MaxVersion FROM tblDatabaseVersion"
                Try
                    OpenSQL_Connection(conCheckFileVersion)
                    readerCmd = New SqlCommand(strSQL, conCheckFileVersion)
                    intCheckFileVersion = CType(readerCmd.ExecuteScalar(), Integer)
                Catch ex As Exception
                    LogException(ex)
                    ' Returning from inside the inner Try still runs both Finally blocks, so both
                    ' connections get closed.
                    Return False
                Finally
                    CloseSQL_Connection(conCheckFileVersion)
                End Try

                If intCheckFileVersion >= intRTVersion Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                LogException(ex)
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CheckVersion")
                Return False
            Finally
                CloseSQL_Connection(conRTVersion)
                CloseSQL_Connection(conCheckFileVersion)
                readerCmd = Nothing
                conRTVersion = Nothing
                conCheckFileVersion = Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Joins the first column of each row with commas and drops the trailing comma. Rows 3, 7, 9
    ''' give "3,7,9", and an empty table gives "". The result feeds an IN (...) list such as the one
    ''' in InsertWholeTableWithIDs.
    ''' </summary>
    Public Function GetStrIDs(ByVal inputTable As DataTable) As String
        Dim strIDs As String = ""
        If inputTable.Rows.Count > 0 Then
            For r As Integer = 0 To inputTable.Rows.Count - 1
                strIDs = strIDs & inputTable.Rows(r)(0) & ","
            Next
            strIDs = strIDs.TrimEnd(",")
        Else
            strIDs = ""
        End If
        Return strIDs
    End Function


End Class
