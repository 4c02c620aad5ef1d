' Handles the ribbon's file menu for the 3D form: opening files and keeping the recent-files list,
' starting the database dialogs, making backups and save-as copies, exporting the current curve to
' text formats, and saving the project to SQL Server. Opening a file sets HawkEyeFilePath, stores
' it as the DoubleClickedFilePath setting, runs ProcessInputFormat and then moves the path to the
' newest place in OpenedHawkeyeFiles. Each recent menu item's Tag holds its 1-based position in
' that collection, so every change to the collection must keep the Tags in step. The RT save
' writes local tables first and then copies them table by table over RTConnect.
Option Strict Off
Imports System.Drawing.Imaging
Imports System.IO.Ports
Imports System.IO
Imports System.Math
Imports System.Data.SqlClient
Imports ShineitProject
Imports Xceed.Grid
Imports Xceed
Imports System.Deployment.Application
Imports TeeChart.Styles
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Security.Permissions
Imports System.Threading.Thread

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ''' <summary>
    ''' Nothing until CreateSlot_Sort_Table runs; it then holds a string SlotNodeID column and a
    ''' double Distance column.
    ''' </summary>
    Public Slot_Sort_Table As DataTable
#End Region


#Region "File Handling"
    ''' <summary>
    ''' Shared Click handler for every recent-file menu item; the item's Text is the path and its
    ''' Tag is its index in OpenedHawkeyeFiles.
    ''' </summary>
    Private Sub rbFileItem_Click(sender As System.Object, e As System.EventArgs)
        Dim item As ToolStripMenuItem
        item = sender
        ' A vanished file is dropped from both the collection and the menu instead of being
        ' opened.
        If Not System.IO.File.Exists(item.Text) Then
            MessageBox.Show("The selected file does not exist. Please select another one.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
            OpenedHawkeyeFiles.Remove(CInt(item.Tag))
            rbRecentFiles.DropDownItems.Remove(item)
            ' Tags above the removed position shift down by one so they still match collection
            ' indexes. For example, with Tags 1 to 4 and Tag 2 removed, Tag 3 becomes 2 and Tag 4
            ' becomes 3.
            For Each other As ToolStripItem In rbRecentFiles.DropDownItems
                If CInt(other.Tag) > CInt(item.Tag) Then other.Tag = CInt(other.Tag) - 1
            Next
            Return
        End If

        HawkEyeFilePath = item.Text
        SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)
        ' The path and setting must be in place before this call, because the load reads
        ' HawkEyeFilePath.
        ProcessInputFormat(2, True, "", True)

        ' The entry is removed from its old position so that AddRecentFile appends it again as the
        ' newest entry rather than listing it twice.
        OpenedHawkeyeFiles.Remove(CInt(item.Tag))

        AddRecentFile(HawkEyeFilePath)

    End Sub


    ''' <summary>
    ''' Public entry point for opening a file by path; it is the same load sequence as the menu
    ''' handler but checks the path first.
    ''' </summary>
    Public Sub OpenHawkEyeFile(ByVal FilePath As String)
        Try
            If Not System.IO.File.Exists(FilePath) Then
                MessageBox.Show("The selected HawkEye file does not exist.", "Open HawkEye File", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            HawkEyeFilePath = FilePath
            SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)
            ProcessInputFormat(2, True, "", True)
            If OpenedHawkeyeFiles.Count > 0 Then
                ' Walks backwards because removing from a 1-based Collection shifts later indexes
                ' down; going from Count to 1 means no entry is skipped. Every copy of the path is
                ' removed, not just the first.
                For i = OpenedHawkeyeFiles.Count To 1 Step -1
                    If OpenedHawkeyeFiles(i).ToString = FilePath Then
                        OpenedHawkeyeFiles.Remove(i)
                    End If
                Next
            End If

            AddRecentFile(FilePath)
        Catch ex As Exception
            ' Failures are logged; the details are shown to the user only in DebugMode.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "OpenHawkEyeFile")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Appends HawkEyeFilePath as the newest entry and rebuilds the whole recent-files drop-down
    ''' from the collection.
    ''' </summary>
    Private Sub AddRecentFile(ByVal FilePath As String)
        ' Caps the list at six entries. With six stored, the oldest (index 1) is removed, leaving
        ' five, and the add brings it back to six; with five stored, nothing is removed and the
        ' add makes six.
        If OpenedHawkeyeFiles.Count > 5 Then
            OpenedHawkeyeFiles.Remove(1)
        End If
        OpenedHawkeyeFiles.Add(HawkEyeFilePath)
        If OpenedHawkeyeFiles.Count > 0 Then
            rbRecentFiles.DropDownItems.Clear()
            ' Items are added from the highest index down, so the newest file appears at the top
            ' of the menu. Each Tag is set to its index for rbFileItem_Click.
            For i = OpenedHawkeyeFiles.Count To 1 Step -1
                Dim tm As New ToolStripMenuItem(OpenedHawkeyeFiles(i).ToString)
                AddHandler tm.Click, AddressOf rbFileItem_Click
                tm.Tag = i
                rbRecentFiles.DropDownItems.Add(tm)
            Next
        End If
    End Sub

    Private Sub NewDatabase_Click(sender As System.Object, e As System.EventArgs) Handles NewDatabase.Click
        ShowOpenFileDialog(1)
    End Sub

    ''' <summary>
    ''' One handler serves three menu items; each item's Tag (1, 2 or 3) chooses the dialog mode
    ''' passed to ShowOpenFileDialog (0, 7 or 6). Tag is late-bound here under Option Strict Off.
    ''' </summary>
    Private Sub OpenDB_Click(sender As System.Object, e As System.EventArgs) Handles OpenHawkDB.Click, OpenWinserveDB.Click, OpenCompassDB.Click
        Select Case sender.tag
            Case 1
                ShowOpenFileDialog(0)
            Case 2
                ShowOpenFileDialog(7)
            Case 3
                ShowOpenFileDialog(6)
        End Select
    End Sub

    ''' <summary>
    ''' Backs up the current file to a copy in the same folder whose name carries a timestamp.
    ''' </summary>
    Private Sub rbBackupDB_Click(sender As System.Object, e As System.EventArgs) Handles rbBackupDB.Click
        Dim TStamp As String
        ' Month, day, four-digit year, an underscore, then 24-hour hour and minute.
        TStamp = Format(Now, "MMddyyyy_HHmm")
        Dim strBack, strOrigName As String
        Dim TempString As String
        ' The search runs on a lowercased copy so any casing of the extension matches. The cut
        ' itself uses the original path, which keeps the name's casing.
        TempString = HawkEyeFilePath.ToLower
        Dim strInt = TempString.IndexOf(".hawkeye.mdf")

        ' Requires the current path to contain ".hawkeye.mdf". For a path ending
        ' "Well.HawkEye.mdf", this keeps everything up to "Well", and the backup name becomes
        ' "Well_<stamp>.HawkEye.mdf".
        strOrigName = HawkEyeFilePath.Substring(0, strInt)
        strBack = strOrigName & "_" & TStamp & ".HawkEye.mdf"
        ExportProjectToNewFile(strBack, True, "Successfully back up current database file to ", False)
    End Sub

    ''' <summary>
    ''' Exports the open project to a new file chosen by the user. An empty dialog result means the
    ''' user cancelled.
    ''' </summary>
    Private Sub rbSaveAsNewFile_Click(sender As System.Object, e As System.EventArgs) Handles rbSaveAsNewFile.Click
        Dim strFileName As String
        strFileName = SaveDialog("HawkEye.mdf", "Form3DSettings", "DoubleClickedFilePath", "", True, False, "", "Save Current HawkEye File As New File")
        If strFileName = "" Then Exit Sub
        RenderTV(0, False)
        Dim strNewFile As String = strFileName
        ' The new name must differ from the open file and must not already exist; either case
        ' stops the save with an error message.
        If strNewFile = HawkEyeFilePath Then
            MessageBox.Show("The new file has the same name of the current one." & vbNewLine & "Please select a different name.", strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If File.Exists(strNewFile) Then
            MessageBox.Show("This file already existed, please select a different name.", strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' General settings are saved before the export runs.
        SaveGeneralSettings(True)
        ExportProjectToNewFile(strNewFile, True, "Successfully saved current data file to ", False)
    End Sub

    Private Sub MergeHawkeyeDatabases_Click(sender As System.Object, e As System.EventArgs) Handles MergeHawkeyeDatabases.Click
        ShowOpenFileDialog(2)
    End Sub

    Private Sub SaveCurrentProject_Click(sender As System.Object, e As System.EventArgs) Handles SaveCurrentProject.Click
        ShowOpenFileDialog(3)
    End Sub

    Private Sub SendToServer_Click(sender As System.Object, e As System.EventArgs) Handles SendToServer.Click
        Try
            ' Merge2Databases gets the Azure connection first and the local ConnectString second.
            ' The success message appears only if no exception was thrown.
            RenderTV(0, True)
            Merge2Databases(AzureConnect, ConnectString, True)
            MessageBox.Show("Successfully sent data to Azure SQL Server.")
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
            End If
        End Try
    End Sub

    Private Sub ExportoWinserve_Click(sender As System.Object, e As System.EventArgs) Handles ExportoWinserve.Click
        ShowOpenFileDialog(4)
    End Sub

    ''' <summary>
    ''' One handler serves five menu items and branches on the sender's Name. Each export writes a
    ''' fixed relative file name, which resolves against the current working directory, and then
    ''' reads that file back into the viewer.
    ''' </summary>
    Private Sub ExportCurrentCurve_Click(sender As System.Object, e As System.EventArgs) Handles LAS.Click, DIMMS.Click, MMS.Click, SAYWINSERVE.Click, ImportTextFiles.Click
        Dim Response As String = ""
        Dim FormName As New frmTextViewer
        Dim exLAS As New clsLASGenerator

        Try
            With FormName
                ' All optional viewer controls start hidden; each case shows only the controls it
                ' needs.
                .btnSave.Visible = False
                .btnOpen.Visible = False
                .btnImport.Visible = False
                .CSVPANEL.Visible = False
                Select Case sender.name.ToString
                    Case "LAS"
                        exLAS.WriteLASFile("lasfile.las", CurXSurveys(indexCurrentCurve), Response)
                        .btnSave.Visible = True
                        .Text = "LAS Viewer"
                        .Ext = "LAS"
                        .LASDATA.Text = exLAS.ReadAllText("lasfile.las")
                    Case "MMS"
                        exLAS.ExportMMS(CurXSurveys(indexCurrentCurve), "SURVEYS.MMS")
                        .btnSave.Visible = True
                        .Text = "MMS Viewer"
                        .Ext = "MMS"
                        .LASDATA.Text = exLAS.ReadAllText("SURVEYS.MMS")
                    Case "DIMMS"
                        exLAS.ExportDImms(CurXSurveys(indexCurrentCurve), "DIMMS.TXT")
                        .btnSave.Visible = True
                        .Text = "DIMMS Viewer"
                        .Ext = "TXT"
                        .LASDATA.Text = exLAS.ReadAllText("DIMMS.TXT")
                    Case "SAYWINSERVE"
                        ' If ExportSAY returns False, the handler leaves without showing the
                        ' viewer.
                        If exLAS.ExportSAY(0, CurXSurveys(indexCurrentCurve), "SURVEYS.SAY") = False Then Exit Sub
                        .btnSave.Visible = True
                        .Text = "SAY Viewer"
                        .Ext = "SAY"
                        .LASDATA.Text = exLAS.ReadAllText("SURVEYS.SAY")
                    ' For import, the viewer is given the generator and the current curve, and its
                    ' Import button starts disabled.
                    Case "ImportTextFiles"
                        .btnOpen.Visible = True
                        .btnImport.Visible = True
                        .btnImport.Enabled = False
                        .CSVPANEL.Visible = True
                        .Text = "CSV Importer"
                        .strCaller = "CSV_Importer"
                        .Ext = "CSV"
                        .Importer = exLAS
                        .SurvCurve = CurXSurveys(indexCurrentCurve)
                End Select
                .ShowDialog(Me)
            End With
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            FormName = Nothing
            exLAS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Exports the current curve to CSV using the columns listed in the ReportTemplate.fmt
    ''' template, then shows the result.
    ''' </summary>
    Private Sub ExportCurrenttoCSV_Click(sender As System.Object, e As System.EventArgs) Handles ExportCurrentToCSV.Click

        Dim exLAS As New clsLASGenerator
        Dim strOut As String
        strOut = SaveDialog("CSV", "EXPORTS", "CSV", "", True, True, "", "")
        If strOut = "" Then Exit Sub
        Dim strTemplate As String
        strTemplate = ApplicationPath & "\Default Templates\ReportTemplate.fmt"
        ' The template is created from default.fmt the first time, so later edits to
        ' ReportTemplate.fmt are kept.
        If File.Exists(strTemplate) = False Then
            File.Copy(ApplicationPath & "\Default Templates\default.fmt", strTemplate, True)
        End If

        Dim reader As StreamReader = Nothing

        Try

            If strTemplate = "" Then Exit Sub
            ' Header arrays have 50 slots (0 to 49) and are filled by GetHeaderArray from the
            ' current curve.
            Dim CurDisplayHeader(49) As MylistItems
            Dim CurSelectedList(49) As MylistItems
            Dim CurSelectedArray(49) As String

            GetHeaderArray(CurXSurveys(indexCurrentCurve), CurDisplayHeader, CurSelectedList, CurSelectedArray)
            Dim icount As Integer = -1
            Dim IndexSelectedHeader(200) As Integer
            'Read the file
            Dim strLine As String
            With My.Computer.FileSystem
                If .FileExists(strTemplate) Then
                    reader = .OpenTextFileReader(strTemplate)
                Else
                    Exit Sub
                End If
            End With
            ' The first tilde-terminated block is read; a result of "-999" aborts the export.
            strLine = ReadToTild(reader)
            If strLine = "-999" Then reader.Close() : Exit Sub
            Dim SkipFirstLine As String
            With reader
                If reader.EndOfStream = True Then reader.Close() : Exit Sub
                ' A second tilde-terminated block is read and discarded. Each remaining line names
                ' one header and is mapped to an index in CurDisplayHeader.
                SkipFirstLine = ReadToTild(reader)
                Do While .EndOfStream = False
                    ' icount starts at -1, so it equals the last filled slot. IndexSelectedHeader
                    ' holds up to 201 header lines.
                    icount += 1
                    IndexSelectedHeader(icount) = GetHeaderIndex(.ReadLine, CurDisplayHeader)
                Loop
                reader.Close()
                reader = Nothing
            End With
            ' Trims the array to the lines actually read. For example, three header lines give
            ' icount 2 and an array of 3; no lines gives an empty array.
            ReDim Preserve IndexSelectedHeader(icount)
            exLAS.ExportColumns(CurXSurveys(indexCurrentCurve), strOut, IndexSelectedHeader, CurSelectedArray, True)
            Dim newFm As New frmTextViewer
            With My.Computer.FileSystem
                If .FileExists(strOut) Then
                    reader = .OpenTextFileReader(strOut)
                Else
                    Exit Sub
                End If
            End With
            With newFm
                ' Shows the written CSV with Import, Open and Save hidden.
                .LASDATA.Text = reader.ReadToEnd()
                .btnImport.Visible = False
                .btnOpen.Visible = False
                .btnSave.Visible = False
                .ShowDialog()
            End With

            reader.Close()
            reader = Nothing
            newFm = Nothing
            exLAS = Nothing
        Catch ex As Exception
            LogException(ex, "", "")
            MsgBox(ex.Message)
        Finally
            ' Closes the reader if an exception left it open.
            If Not reader Is Nothing Then
                reader.Close()
                reader = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a .SAY file and hands its path to DropAndDragSAYFile. Cancelling returns
    ''' an empty string, which ends the handler.
    ''' </summary>
    Private Sub ImportSAYFile_Click(sender As System.Object, e As System.EventArgs) Handles ImportSAYfile.Click
        Dim strFileName As String
        strFileName = OpenDialog(False, False, "", "", "WinSERVE .SAY File (*.say)|*.say", 0, "Import .SAY File", True, "Form3DSettings", "SVYFolder")
        If strFileName = "" Then Exit Sub
        DropAndDragSAYFile(strFileName)
    End Sub

    Private Sub SaveandExit_Click(sender As System.Object, e As System.EventArgs) Handles Saveandexit.Click
        ' ShowExitMessage is cleared before Close, so any code that reads it during closing sees
        ' False.
        ShowExitMessage = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores a backtick-separated colour string as the ThemeColorArr setting. Nothing or fewer
    ''' than seven fields saves nothing. For example, "a`b`c`d`e`f`g" splits into seven parts with
    ''' an upper bound of 6, so it is saved.
    ''' </summary>
    Public Sub SaveThemeColors(InputObject As Object)
        If InputObject Is Nothing Then Exit Sub
        Try
            Dim strColor As String = InputObject.ToString
            Dim strArray() As String = strColor.Split("`"c)
            If strArray.GetUpperBound(0) < 6 Then Exit Sub
            SaveSetting(strAppName, "Form3DSettings", "ThemeColorArr", strColor)
        Catch ex As Exception
            LogException(ex, "", "")
        End Try

    End Sub

#End Region
    Private Sub rbSightEditor_Click(sender As System.Object, e As System.EventArgs) Handles rbSightEditor.Click
        ' Passes True when the current curve is not the work curve.
        TrueVision3D_Stuffs.ShowTheSightMaker(IIf(indexCurrentCurve = indexWorkCurve, False, True))
    End Sub

    Private Sub Timer16_Tick(sender As System.Object, e As System.EventArgs)
        countInterval += 1
    End Sub

#Region "Automatically save the database on the server if it is RT"
    ''' <summary>
    ''' Writes the whole project to the server. It does nothing in Field usage, when no project is
    ''' open, or when SavingDataToSQLServer is already True.
    ''' </summary>
    Public Sub SaveEverthingToSQLServerForRT()
        If intViewer = TypeUsage.Field Then Exit Sub
        Try
            If CurProject Is Nothing Then Exit Sub
            If SavingDataToSQLServer = True Then Exit Sub
            SavingDataToSQLServer = True
            TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
            Update_Lithology_Data()

            ' A pending-deletion string longer than one character is processed and then cleared,
            ' before the target update.
            If strDeleteTargets.Length > 1 Then
                DeleteMarkedTargets()
                strDeleteTargets = ""
            End If
            If DataSet_Target.TARGETS.Rows.Count > 0 Then
                For i = 0 To DataSet_Target.TARGETS.Rows.Count - 1
                    With DataSet_Target.TARGETS.Rows(i)
                        ' Deleted rows are skipped because reading their current values throws;
                        ' detached rows are skipped as well.
                        If .RowState = DataRowState.Deleted OrElse .RowState = DataRowState.Detached Then Continue For
                        ' Null or empty Field2 values are replaced by a single space before the
                        ' adapter update.
                        If Convert.IsDBNull(.Item("Field2")) = True OrElse .Item("Field2") = "" Then
                            .Item("Field2") = " "
                        End If
                    End With
                Next
            End If
            TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
            TARGETSTableAdapter1.Update(DataSet_Target.TARGETS)

            ProcessStringNodes(strStructureNodes)
            ProcessStringNodes(strSlotNodes)
            ProcessStringNodes(strCurveNodes)
            HawkeyeOpenedFieldAndProject = FieldOpen & "|" & ProjectOpen
            ' Stores "FieldID|Project_ID" of the current project. The next lines write it into
            ' Field1 of the first tblDatabaseVersion row when one exists.
            HawkeyeOpenedFieldAndProject = CurProject.FieldID & "|" & CurProject.Project_ID
            WinSURV3DOpenNode = HawkeyeOpenedFieldAndProject
            TblDatabaseVersionTableAdapter.Connection.ConnectionString = ConnectString
            TblDatabaseVersionTableAdapter.ClearBeforeFill = True
            TblDatabaseVersionTableAdapter.Fill(DataSet_Target.tblDatabaseVersion)
            If DataSet_Target.tblDatabaseVersion.Rows.Count > 0 Then
                DataSet_Target.tblDatabaseVersion.Rows(0).Item("Field1") = WinSURV3DOpenNode
                TblDatabaseVersionTableAdapter.Update(DataSet_Target.tblDatabaseVersion)
            End If

            UpdateTblProjects()
            UpdateWinSURV3DSettings()
            SaveSettingForEachCurve()
            UpdateAnnotationForCurves()
            If SlotTable IsNot Nothing Then SlotsTableAdapter.Update(SlotTable)
            LT_Viewer.SaveWellToServerWithCDATA()
            ' Local writes finish before this point. From here on, the tables are copied in a
            ' fixed sequence over the RTConnect connection.
            RT_UpdateTimes(Now().ToUniversalTime, RT_CheckTimes)
            ' TestBreak is False, so the GetInterval timing calls and the closing message box do
            ' not run.
            Dim TestBreak As Boolean = False
            Dim strStartTime As DateTime = Now()
            Dim TestMessage As String = ""
            Using Connect As New SqlConnection(RTConnect)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "winfield", True)
                If TestBreak = True Then GetInterval("winfield", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblprojects", True)
                If TestBreak = True Then GetInterval("tblprojects", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "struct", True)
                If TestBreak = True Then GetInterval("struct", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblstructformation", True)
                If TestBreak = True Then GetInterval("tblstructformation", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "slots", True)
                If TestBreak = True Then GetInterval("slots", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "survinfo", True)
                If TestBreak = True Then GetInterval("survinfo", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "surveys", True)
                If TestBreak = True Then GetInterval("surveys", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblprojectitems", True)
                If TestBreak = True Then GetInterval("tblprojectitems", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "annotationforcurves", True)
                If TestBreak = True Then GetInterval("annotationforcurves", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblprojectitems", True)
                If TestBreak = True Then GetInterval("tblprojectitems", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "targets", True)
                If TestBreak = True Then GetInterval("targets", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "winsurv3dsettings", True)
                If TestBreak = True Then GetInterval("winsurv3dsettings", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "targpoly", True)
                If TestBreak = True Then GetInterval("targpoly", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblwellpathformation", True)
                If TestBreak = True Then GetInterval("tblwellpathformation", strStartTime, TestMessage)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblwellpathcasing", True)
                If TestBreak = True Then GetInterval("tblwellpathcasing", strStartTime, TestMessage)
            End Using
            ' Job tables are saved last, using a separate connection.
            SaveJobDataToSQLServer()
            If TestBreak = True Then MessageBox.Show(TestMessage)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "mnuSaveData")
            End If
        Finally
            ' Resetting the flag in Finally means a failed save does not leave it set.
            SavingDataToSQLServer = False
        End Try

    End Sub

    ''' <summary>
    ''' Copies the job tables in sequence over one RTConnect connection. The progress form advances
    ''' from 20 to 90 percent, 10 after each table.
    ''' </summary>
    Public Sub SaveJobDataToSQLServer()
        Dim strOut As String
        Try
            Using Connect As New SqlConnection(RTConnect)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tbljob", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 20)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblbhainfo", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 30)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblbhaitems", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 40)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tbljobunits", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 50)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tbljobdate", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 60)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tbljobdateitems", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 70)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tblbhahydinputs", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 80)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "tbljobcasing", True)
                UpdateContentfrmProgress("Please wait while saving data to the server ...", 90)
            End Using

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "SaveJobDataToSQLServer")
            End If
        Finally
            strOut = ""
        End Try
    End Sub

    ''' <summary>
    ''' In Field usage, only per-curve settings are saved. blnAutoSaving is True during that save
    ''' and is reset in Finally even if it fails.
    ''' </summary>
    Private Sub mnuSaveData_Click(sender As System.Object, e As System.EventArgs) Handles mnuSaveData.Click

        If intViewer = TypeUsage.Field Then
            blnAutoSaving = True
            Try
                SaveSettingForEachCurve()
            Catch ex As Exception
                LogException(ex, "", "")
            Finally
                blnAutoSaving = False
            End Try
            Exit Sub
        End If

        ' The job's targets and the current curve's casings go to its WITSML store, then everything to its SQL Server.
        If LT_Viewer.ConnectedToWITSML AndAlso CurXSurveys.IsContain(indexCurrentCurve) Then SaveToServer()
        SaveEverthingToSQLServerForRT()
    End Sub
#End Region

    Private Sub ComboBox3_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        ' The sender's text is converted with CSng; text that cannot be converted throws here,
        ' because there is no handler. The value is saved under FrmMakeCircle/MagtoHS.
        MagnetictoHighSide = CSng(sender.text)
        SaveSetting(strAppName, "FrmMakeCircle", "MagtoHS", Format(MagnetictoHighSide))
    End Sub

    Public Sub CreateSlot_Sort_Table()
        Try
            ' Each call replaces any earlier table with a new, empty one.
            Slot_Sort_Table = New DataTable("Slot_Sort_Table")
            Slot_Sort_Table.Columns.Add("SlotNodeID", Type.GetType("System.String"))
            Slot_Sort_Table.Columns.Add("Distance", Type.GetType("System.Double"))
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

End Class
