' Fills a per-well working database file with table data read through
' ReadTableDataFromTablesTrack, and switches the screen to another well when one is picked.
' LoadDataFromTablesTrack copies the template at DefaultRTPath over WorkingRTFile and points the
' connection string at it. It then reads every table group into one Dataset_Target and passes each
' table, with its key column and an id list, to PerformImportToSql. GetDataFromRemoteTable does
' the same for just the group that holds one named table. The well list's selection handler stops
' the timers, resets job and screen state, names the new well's file, and either seeds that file
' or loads its critical data before restarting timers and threads. GetTablesTime compares the
' stored table-time string with the last one seen and lists the segments to use.
Imports System.Data.SqlClient

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Well picker whose SelectedValue is the well uid and whose Text is the well name; the handler
    ''' below builds the working file name and the WellListTable lookup from that value.
    ''' </summary>
    Friend WithEvents cmbWellList As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Refreshes one table group in the existing working file. The lower-cased name picks the
    ''' Select Case group that contains it, every table of that group is read again, and each table
    ''' goes to PerformImportToSql with its key column and an "IN (" ... ")" id list. A name that
    ''' matches no case does nothing. Nothing runs until WorkingRTFile exists, so
    ''' LoadDataFromTablesTrack or the well handler's seeding copy must have created it first.
    ''' </summary>
    Public Sub GetDataFromRemoteTable(ByVal tablename As String)
        ' Lowering the name lets callers pass any casing, since every Case label is lower-case.
        tablename = tablename.ToLower()
        Dim errDesc As String = ""
        Dim time_log As DateTime = Now
        Try
            If IO.File.Exists(WorkingRTFile) = False Then Exit Sub

            Dim Dataset1 As New Dataset_Target
            ' With constraints off, the group's tables can be filled one at a time without
            ' constraint exceptions on partly loaded data.
            Dataset1.EnforceConstraints = False

            Dim wfids As String
            Dim pids As String
            Dim pgids As String
            Dim psids As String
            Dim wids As String
            Dim tids As String
            Dim jids As String

            Select Case tablename
                Case "winfield"
                    ReadTableDataFromTablesTrack("winfield", Dataset1, False)
                    wfids = GetStrIDs(Dataset1.WinField)
                    PerformImportToSql(Dataset1.WinField, WorkingRTFile, "WinField", "Field_ID", "IN (", wfids, ")", "")
                ' A change to either table refreshes both, and both are keyed by the project ids
                ' taken from tblProjects.
                Case "tblprojects", "winsurv3dsettings"
                    ReadTableDataFromTablesTrack("tblprojects", Dataset1, False)
                    ReadTableDataFromTablesTrack("winsurv3dsettings", Dataset1, False)
                    pids = GetStrIDs(Dataset1.tblProjects)
                    PerformImportToSql(Dataset1.tblProjects, WorkingRTFile, "tblProjects", "ProjectID", "IN (", pids, ")", "")
                    PerformImportToSql(Dataset1.WinSURV3DSettings, WorkingRTFile, "WinSURV3DSettings", "ProjectID", "IN (", pids, ")", "")
                Case "struct", "tblprojectitems", "tblstructformation"
                    ReadTableDataFromTablesTrack("struct", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblprojectitems", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblstructformation", Dataset1, False)
                    ' tblStructFormation is filtered by the Struct ids in pgids, not by a list of
                    ' its own FormIDs, and it names Struct_ID as the final argument.
                    pgids = GetStrIDs(Dataset1.Struct)
                    psids = GetStrIDs(Dataset1.tblprojectitems)
                    PerformImportToSql(Dataset1.Struct, WorkingRTFile, "Struct", "Struct_ID", "IN (", pgids, ")", "")
                    PerformImportToSql(Dataset1.tblprojectitems, WorkingRTFile, "tblprojectitems", "ItemID", "IN (", psids, ")", "")
                    PerformImportToSql(Dataset1.tblStructFormation, WorkingRTFile, "tblStructFormation", "FormID", "IN (", pgids, ")", "Struct_ID")
                Case "slots"
                    ReadTableDataFromTablesTrack("slots", Dataset1, False)
                    wids = GetStrIDs(Dataset1.Slots)
                    PerformImportToSql(Dataset1.Slots, WorkingRTFile, "Slots", "Slot_ID", "IN (", wids, ")", "")

                ' All five well tables share the survinfo id list tids; the child tables name
                ' Well_ID or Struct_ID as the final argument.
                Case "survinfo", "surveys", "tblwellpathformation", "tblwellpathcasing", "annotationforcurves"
                    ReadTableDataFromTablesTrack("survinfo", Dataset1, False)
                    tids = GetStrIDs(Dataset1.survinfo)
                    ReadTableDataFromTablesTrack("surveys", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblwellpathformation", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblwellpathcasing", Dataset1, False)
                    ReadTableDataFromTablesTrack("annotationforcurves", Dataset1, False)
                    PerformImportToSql(Dataset1.survinfo, WorkingRTFile, "survinfo", "Well_ID", "IN (", tids, ")", "")
                    PerformImportToSql(Dataset1.SURVEYS, WorkingRTFile, "SURVEYS", "MD_ID", "IN (", tids, ")", "Well_ID")
                    PerformImportToSql(Dataset1.tblWellPathCasing, WorkingRTFile, "tblWellPathCasing", "CasingID", "IN (", tids, ")", "Well_ID")
                    PerformImportToSql(Dataset1.tblWellpathFormation, WorkingRTFile, "tblWellpathFormation", "FormID", "IN (", tids, ")", "Struct_ID")
                    PerformImportToSql(Dataset1.AnnotationForCurves, WorkingRTFile, "AnnotationForCurves", "WellID", "IN (", tids, ")", "")
                Case "targets", "targpoly"
                    ReadTableDataFromTablesTrack("targets", Dataset1, False)
                    ReadTableDataFromTablesTrack("targpoly", Dataset1, False)
                    jids = GetStrIDs(Dataset1.TARGETS)
                    ' Both target imports are skipped when GetStrIDs found no target ids, so an
                    ' empty list never reaches PerformImportToSql for this group.
                    If jids <> "" Then
                        PerformImportToSql(Dataset1.TARGETS, WorkingRTFile, "TARGETS", "TARG_ID", "IN (", jids, ")", "")
                        PerformImportToSql(Dataset1.TARGPOLY, WorkingRTFile, "TARGPOLY", "POLY ID", "IN (", jids, ")", "TARG ID")
                    End If
                Case "tbljob", "tblbhainfo", "tblbhaitems", "tbljobunits", "tbljobdate", "tbljobdateitems", "tblbhahydinputs", "tbljobcasing"
                    ReadTableDataFromTablesTrack("tbljob", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblbhainfo", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblbhaitems", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblJobUnits", Dataset1, False)
                    ReadTableDataFromTablesTrack("tbljobdate", Dataset1, False)
                    ReadTableDataFromTablesTrack("tbljobdateitems", Dataset1, False)
                    ReadTableDataFromTablesTrack("tblbhaHydInputs", Dataset1, False)
                    ReadTableDataFromTablesTrack("tbljobcasing", Dataset1, False)
                    ' survinfo is read here only to supply the JobNo values; this group does not
                    ' import it.
                    ReadTableDataFromTablesTrack("survinfo", Dataset1, False)
                    Dim StrWellIDs As String = ""
                    If Dataset1.survinfo.Rows.Count > 0 Then
                        For i As Integer = 0 To Dataset1.survinfo.Rows.Count - 1
                            Dim sRow As DataRow = Dataset1.survinfo.Rows(i)
                            ' Null or blank JobNo values are skipped, and each kept value is
                            ' wrapped in single quotes with embedded quotes doubled. For example,
                            ' A1 and O'B give 'A1','O''B', once the trailing comma is trimmed.
                            If Not Convert.IsDBNull(sRow("JobNo")) AndAlso sRow("JobNo").ToString.Trim <> "" Then
                                StrWellIDs &= "'" & sRow("JobNo").ToString.Replace("'", "''") & "',"
                            End If
                        Next
                    End If
                    ' With no usable JobNo the list stays empty and is passed on as it is.
                    If StrWellIDs.Length > 0 Then StrWellIDs = StrWellIDs.TrimEnd(","c)

                    ' Every job table is filtered by the quoted JobNo list from survinfo rather
                    ' than by ids taken from its own rows.
                    PerformImportToSql(Dataset1.tblJOB, WorkingRTFile, "tblJOB", "Job ID", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.tblBHAINFO, WorkingRTFile, "tblBHAINFO", "job no id", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.tblBHAitems, WorkingRTFile, "tblBHAitems", "Job no ID", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.tblJOBUNITS, WorkingRTFile, "tblJobUnits", "Job ID", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.tbljobdate, WorkingRTFile, "tbljobdate", "Job ID", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.tbljobdateitems, WorkingRTFile, "tbljobdateitems", "Job ID", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.TBLBHAHYDINPUTS, WorkingRTFile, "tblbhahydinputs", "Job ID", "IN (", StrWellIDs, ")", "")
                    PerformImportToSql(Dataset1.tbljobcasing, WorkingRTFile, "tbljobcasing", "Job ID", "IN (", StrWellIDs, ")", "")
            End Select

        Catch ex As Exception
            ' Failures are logged and shown only in debug mode; the caller receives no result.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDataFromRemoteTable")
            End If
        Finally
            ' Elapsed time is logged whether the refresh succeeded or failed.
            GetTimeSpan(time_log, "GetDataFromRemoteTable")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the working file from the template and fills it with every table group. It returns
    ''' True only when the copy, the required reads and all imports complete. False means the copied
    ''' file is missing, a required read failed, or an exception occurred.
    ''' </summary>
    Function LoadDataFromTablesTrack() As Boolean
        Dim errDesc As String = ""
        Dim time_log As DateTime = Now
        Dim isTimeLog As Boolean = False
        Try
            ' A name still ending in .hawkeye, as the Catch below leaves it, gets .mdf appended,
            ' so W1.hawkeye becomes W1.hawkeye.mdf.
            If WorkingRTFile.EndsWith(".hawkeye") Then
                WorkingRTFile &= ".mdf"
            End If
            ' Overwrite is True, so any existing working file is replaced and each load starts
            ' from the template's contents.
            IO.File.Copy(DefaultRTPath, WorkingRTFile, True)

            If (IO.File.Exists(WorkingRTFile) = False) Then
                Return False
            End If

            ' The file path is appended directly to strSQLLocalDB, so from here on the shared
            ' connection string targets this working file.
            ConnectString = strSQLLocalDB & WorkingRTFile
            SetConnectString(ConnectString)

            Dim Dataset1 As New Dataset_Target
            Dataset1.EnforceConstraints = False
            ' These sixteen reads are required. The first one that returns False ends the load
            ' with False, and the file is left as the fresh template copy because nothing has been
            ' imported yet.
            If Not ReadTableDataFromTablesTrack("winfield", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblprojects", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("struct", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("slots", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("survinfo", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("surveys", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblprojectitems", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("targets", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("winsurv3dsettings", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("targpoly", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblwellpathformation", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblwellpathcasing", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tbljob", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblbhainfo", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblbhaitems", Dataset1, False) Then Return False
            If Not ReadTableDataFromTablesTrack("tblstructformation", Dataset1, False) Then Return False

            ' These seven reads are optional: their results are ignored and the load continues
            ' whatever they return.
            ReadTableDataFromTablesTrack("tbkCasing", Dataset1, False)
            ReadTableDataFromTablesTrack("tblJobUnits", Dataset1, False)
            ReadTableDataFromTablesTrack("tbljobdate", Dataset1, False)
            ReadTableDataFromTablesTrack("tbljobdateitems", Dataset1, False)
            ReadTableDataFromTablesTrack("tblbhaHydInputs", Dataset1, False)
            ReadTableDataFromTablesTrack("tbljobcasing", Dataset1, False)
            ReadTableDataFromTablesTrack("annotationforcurves", Dataset1, False)

            If isTimeLog Then GetTimeSpan(time_log, "Read Data From TablesTrack")


            ' Each id list comes from GetStrIDs over one table and is reused by the tables
            ' filtered on it; for example, tids from survinfo filters SURVEYS, the casing,
            ' formation and annotation rows.
            Dim wfids As String = GetStrIDs(Dataset1.WinField)
            Dim pids As String = GetStrIDs(Dataset1.tblProjects)
            Dim pgids As String = GetStrIDs(Dataset1.Struct)
            Dim psids As String = GetStrIDs(Dataset1.tblprojectitems)
            Dim wids As String = GetStrIDs(Dataset1.Slots)
            Dim tids As String = GetStrIDs(Dataset1.survinfo)
            Dim jids As String = GetStrIDs(Dataset1.TARGETS)

            ' The JobNo list is built the same way as in GetDataFromRemoteTable: quoted, with
            ' quotes doubled, comma-joined, and null or blank values skipped.
            Dim StrWellIDs As String = ""
            If Dataset1.survinfo.Rows.Count > 0 Then
                For i As Integer = 0 To Dataset1.survinfo.Rows.Count - 1
                    Dim sRow As DataRow = Dataset1.survinfo.Rows(i)
                    If Not Convert.IsDBNull(sRow("JobNo")) AndAlso sRow("JobNo").ToString.Trim <> "" Then
                        StrWellIDs &= "'" & sRow("JobNo").ToString.Replace("'", "''") & "',"
                    End If
                Next
            End If
            If StrWellIDs.Length > 0 Then StrWellIDs = StrWellIDs.TrimEnd(","c)

            ' Imports run in this fixed order: field, projects, structures and items, slots, then
            ' wells and their curves, structure formations, targets, settings and the job tables.
            PerformImportToSql(Dataset1.WinField, WorkingRTFile, "WinField", "Field_ID", "IN (", wfids, ")", "")
            PerformImportToSql(Dataset1.tblProjects, WorkingRTFile, "tblProjects", "ProjectID", "IN (", pids, ")", "")
            PerformImportToSql(Dataset1.Struct, WorkingRTFile, "Struct", "Struct_ID", "IN (", pgids, ")", "")
            PerformImportToSql(Dataset1.tblprojectitems, WorkingRTFile, "tblprojectitems", "ItemID", "IN (", psids, ")", "")
            PerformImportToSql(Dataset1.Slots, WorkingRTFile, "Slots", "Slot_ID", "IN (", wids, ")", "")
            PerformImportToSql(Dataset1.survinfo, WorkingRTFile, "survinfo", "Well_ID", "IN (", tids, ")", "")
            PerformImportToSql(Dataset1.SURVEYS, WorkingRTFile, "SURVEYS", "MD_ID", "IN (", tids, ")", "Well_ID")
            PerformImportToSql(Dataset1.tblWellPathCasing, WorkingRTFile, "tblWellPathCasing", "CasingID", "IN (", tids, ")", "Well_ID")
            PerformImportToSql(Dataset1.tblWellpathFormation, WorkingRTFile, "tblWellpathFormation", "FormID", "IN (", tids, ")", "Struct_ID")
            PerformImportToSql(Dataset1.AnnotationForCurves, WorkingRTFile, "AnnotationForCurves", "WellID", "IN (", tids, ")", "")
            PerformImportToSql(Dataset1.tblStructFormation, WorkingRTFile, "tblStructFormation", "FormID", "IN (", pgids, ")", "Struct_ID")
            ' As in GetDataFromRemoteTable, targets and polygons are imported only when at least
            ' one target id exists.
            If jids <> "" Then
                PerformImportToSql(Dataset1.TARGETS, WorkingRTFile, "TARGETS", "TARG_ID", "IN (", jids, ")", "")
                PerformImportToSql(Dataset1.TARGPOLY, WorkingRTFile, "TARGPOLY", "POLY ID", "IN (", jids, ")", "TARG ID")
            End If
            PerformImportToSql(Dataset1.AnnotationForCurves, WorkingRTFile, "AnnotationForCurves", "WellID", "IN (", tids, ")", "")
            PerformImportToSql(Dataset1.WinSURV3DSettings, WorkingRTFile, "WinSURV3DSettings", "ProjectID", "IN (", pids, ")", "")
            PerformImportToSql(Dataset1.tblJOB, WorkingRTFile, "tblJOB", "Job ID", "IN (", StrWellIDs, ")", "")
            PerformImportToSql(Dataset1.tblBHAINFO, WorkingRTFile, "tblBHAINFO", "job no id", "IN (", StrWellIDs, ")", "")
            PerformImportToSql(Dataset1.tblBHAitems, WorkingRTFile, "tblBHAitems", "Job no ID", "IN (", StrWellIDs, ")", "")

            PerformImportToSql(Dataset1.tblJOBUNITS, WorkingRTFile, "tblJobUnits", "Job ID", "IN (", StrWellIDs, ")", "")
            PerformImportToSql(Dataset1.tbljobdate, WorkingRTFile, "tbljobdate", "Job ID", "IN (", StrWellIDs, ")", "")
            PerformImportToSql(Dataset1.tbljobdateitems, WorkingRTFile, "tbljobdateitems", "Job ID", "IN (", StrWellIDs, ")", "")
            PerformImportToSql(Dataset1.TBLBHAHYDINPUTS, WorkingRTFile, "tblbhahydinputs", "Job ID", "IN (", StrWellIDs, ")", "")
            PerformImportToSql(Dataset1.tbljobcasing, WorkingRTFile, "tbljobcasing", "Job ID", "IN (", StrWellIDs, ")", "")

            If isTimeLog Then GetTimeSpan(time_log, "Update Data To Working File")
            Return True
        Catch ex As Exception
            ' On any exception the path is reset to the well's .hawkeye name and the template is
            ' copied there. The next call therefore appends .mdf at the top and starts again from
            ' a fresh copy.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "LoadDataFromTablesTrack")
            End If
            WorkingRTFile = My.Application.Info.DirectoryPath & "\" & LT_Viewer.curJob.welluid & ".hawkeye"
            IO.File.Copy(DefaultRTPath, WorkingRTFile, True)
            Return False
        Finally
            If isTimeLog Then GetTimeSpan(time_log, "UpdateProjectFromCDATA")
        End Try
    End Function
    ''' <summary>
    ''' Switches the screen to the well chosen in cmbWellList. It returns early while the form is
    ''' loading, while another well is loading, or when the chosen well is already current.
    ''' Otherwise it stops the timers, resets job, curve, readout and set-point state, and names
    ''' this well's .hawkeye.mdf file. A missing file is seeded and filled; an existing file has
    ''' only its critical data loaded. Finally it redraws and restarts the timers and threads.
    ''' </summary>
    Private Sub cmbWellList_SelectedIndexChanged(sender As Object, e As EventArgs)
        If blnForm3DLoading Then Exit Sub

        ' LoadingRTWell stays set for the whole switch and is cleared in Finally, so a selection
        ' change raised during the load is ignored.
        If LoadingRTWell Then Exit Sub

        ' Choosing the well that is already current leaves all state untouched.
        If LT_Viewer.curJob.welluid = cmbWellList.SelectedValue Then
            Exit Sub
        End If


        Dim time_log As DateTime = Now
        Try
            ' The timers are stopped before anything is reset and are restarted only at the end of
            ' the Try, once the new well's data is in place.
            LT_Viewer.StopTimer1Thread()
            LT_Viewer.StopTimersForMessages()
            LoadingRTWell = True
            LT_Viewer.curJob.Initialize()
            objWells = Nothing
            DoneToLoadVirtualPts = True : HadTieInForVirtualSurveys = False : QuickSurveyCalculator.HistoryVirtSurveys.Clear()   ' no virtual curve is loaded before this well's curves are read
            LT_Viewer.curJob.welluid = cmbWellList.SelectedValue
            LT_Viewer.curJob.wellname = cmbWellList.Text
            LT_Viewer.curJob.wellname = LT_Viewer.curJob.wellname.Trim
            SetRTTitle()

            LT_Viewer.curJob.pdtCustomerName = RT_CustomerName
            LT_Viewer.curJob.pdtCustomerID = RT_CustomerID

            LT_Viewer.frm3D.OpenfrmProgress("Please wait while loading data for the job """ & LT_Viewer.curJob.wellname & """", True)

            ' The open well's view is kept in its own file before the next well's file is named.
            UpdateSettingsForProjectNode(False)
            ' A uid of W1 gives W1.hawkeye.mdf in the application folder, the same name
            ' LoadDataFromTablesTrack forms from W1.hawkeye.
            WorkingRTFile = My.Application.Info.DirectoryPath & "\" & LT_Viewer.curJob.welluid & ".hawkeye.mdf"
            HawkEyeFilePath = WorkingRTFile
            Dim welluid As String = cmbWellList.SelectedValue
            Dim drWell As DataRow
            ' Rows.Find searches WellListTable by its primary key; when no row matches, frmURL,
            ' frmUsername and frmPassword keep the previous well's values.
            drWell = LT_Viewer.WellListTable.Rows.Find(welluid)
            If Not drWell Is Nothing Then
                frmURL = drWell("url")
                frmUsername = drWell("username")
                frmPassword = drWell("password")
            End If
            UpdateWITSMLPanelWhenNoLogData()
            ' Nothing read of the well left stays shown (readouts, activity, dial, set points and their colours, the driller's set points and the DD's copy of the one sent): as at a start, this well's first row fills them.
            ' The activity lists first: emptied, they write their inputs (UpdateCurInputControls, UpdateNextInputControls), which are emptied after.
            For Each c As Control In LayoutReadings.Controls.Cast(Of Control).Concat({txtActivity2, txtTimeSpanActivity}).Concat(LayoutDDSetPoints.Controls.OfType(Of ComboBox)).Concat(LayoutDDSetPoints.Controls.OfType(Of TextBox)).Concat(TableLayoutPanel18.Controls.OfType(Of TextBox)).Concat(TableLayoutPanel24.Controls.Cast(Of Control).Where(Function(x) x.Name <> "" AndAlso Not TypeOf x Is ButtonBase)).Concat({txtDDComment})
                c.Text = "" : If TypeOf c Is TextBox Then c.BackColor = Color.Empty           ' the To next and To survey boxes' colours; a list keeps its own
            Next
            pic2DGauges.Image = Nothing
            InTargetTF = 0                                                  ' the dial's set-point needle, which a start shows at 0 until this well's set point is read
            curNAVMotorYield = 0                                            ' the motor yield, which a start reads from this well's NAVMotorYield row, else the motor's (CheckAndGetMotorYield)
            ' The driller's timer reads this well's newest set points from nothing, as at a start, and the DD's copy of the one sent is none.
            CurDrillerSP = New SP : Driller_NextSP = New SP : DrillerMaxCurSPTime = Nothing : DrillerMaxNextSPTime = Nothing : LastTimeDrillerConfirmed = Nothing
            ChangeButtonProperties(txtDrillerACK, "", Color.Empty)
            For Each b As Button In {btnAcceptCurSP, btnAcceptNextSP, btnDDApply, btnDrillerConfirm}     ' the accept, apply and confirm buttons as a start shows them, until this well's set points are read
                ChangeButtonProperties(b, Caption(b.Name), Color.Empty)
            Next

            LT_Viewer.GetServer()
            LT_Viewer.CheckRTFolder()
            ' A missing file is seeded from the template and filled by GetDataForWorkingJob, whose
            ' result is not used. An existing file is reused, and only LoadCriticalDataForJob runs
            ' on it.
            If Not IO.File.Exists(WorkingRTFile) Then
                IO.File.Copy(DefaultRTPath, WorkingRTFile, True)
                If LT_Viewer.GetDataForWorkingJob(LT_Viewer.curJob.welluid) Then
                End If
            Else
                Dim errDesc As String = ""
                LT_Viewer.LoadCriticalDataForJob(LT_Viewer.curJob.welluid, errDesc, False)
            End If

            ProcessInputFormat(2, True, "", False)
            ChangeCurCurve("SURVEY", True, False, True)      ' the look-at point on this well's work curve, as the start's SetWorkView puts it, in the view its file keeps

            LT_Viewer.frm3D.OpenfrmProgress("Please wait while loading data for the job """ & LT_Viewer.curJob.wellname & """", True)

            DoneToLoadVirtualPts = False   ' NAV's virtual curve starts at this well's last survey
            GetTimeLog()

            ' Restarting follows the data load, so the trajectory check, timers and worker threads
            ' start against the new well.
            LT_Viewer.CheckTrajChanged()
            LT_Viewer.StartTimer1Thread()
            LT_Viewer.StartTimersForMessages()
            RunThreadTraj()
            CreateThreadForTimeLog()
            CreateThreadForSecondTimeLog()
        Catch ex As Exception
            LogException(ex, "", "")
            LT_Viewer.frm3D.SetInvisiblefrmProgress()
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        Finally
            ' Finally always hides the progress form, clears the re-entry flag and sets
            ' NeedToUpdateSettings, whether the switch succeeded or failed.
            LT_Viewer.frm3D.SetInvisiblefrmProgress()
            LoadingRTWell = False
            NeedToUpdateSettings = True
        End Try
    End Sub

    ''' <summary>
    ''' Reads the table-time string stored for the current project. When it differs from
    ''' LT_Viewer.strTablesTime, it builds a '|'-terminated list holding the first
    ''' backtick-separated field of each segment. Each segment comes from the new string or the old
    ''' one, depending on the rules below. The new string then becomes strTablesTime. The result is
    ''' empty when no row exists, the value is null, the value is unchanged, or an error occurs.
    ''' </summary>
    Function GetTablesTime() As String
        Dim WaitMoreThanOneSeconds = ""
        ' Uses RTConnect rather than the working file's connection string; Finally closes it on
        ' every path.
        Dim ConTemp As New SqlClient.SqlConnection(RTConnect)
        Try
            OpenSQL_Connection(ConTemp)
            Dim strSQL As String = "SELECT winsurv3dsettings FROM tablestrack WHERE ID = @ID"
            Dim ComTemp As New SqlCommand(strSQL, ConTemp)
            ' The project id goes in as a parameter, converted to a string.
            ComTemp.Parameters.AddWithValue("@ID", CStr(LT_Viewer.curJob.pdtID))

            Dim oReader As SqlDataReader
            oReader = ComTemp.ExecuteReader
            Dim New_TablesTime As String
            ' Only the first row is read. With no row, strTablesTime is left as it was and the
            ' empty string is returned.
            If oReader.HasRows Then
                oReader.Read()
                ' A null value returns at once, and Finally still closes the connection.
                If Convert.IsDBNull(oReader("Field3")) OrElse oReader("Field3") Is Nothing Then
                    Return ""
                Else
                    New_TablesTime = oReader("Field3")
                End If
                CloseSQL_Connection(ConTemp)

                ' An unchanged value returns the empty string, because the list is built only
                ' inside this block.
                If New_TablesTime <> LT_Viewer.strTablesTime Then
                    Dim strOldTimeArr() As String = LT_Viewer.strTablesTime.Split("|"c)
                    Dim strNewTimeArr() As String = New_TablesTime.Split("|"c)
                    If strNewTimeArr.GetUpperBound(0) < 0 Then Return ""
                    Dim dblOldCount As Double
                    ' The first old segment is parsed as a count. Old segments whose index is
                    ' above that count are kept even when the new string differs there; only
                    ' indexes past the old string's end come from the new side.
                    Dim blnOldCountOk As Boolean = Double.TryParse(strOldTimeArr(0), dblOldCount)
                    For i As Integer = 0 To strNewTimeArr.GetUpperBound(0)
                        ' A new segment is used when the count is unreadable, the old string is
                        ' shorter, or the index is within the count and the segments differ. For
                        ' example, old 2|a`1|b`2 and new 2|a`1|b`3 give a count of 2. Index 0 has
                        ' no backtick and adds nothing, index 1 matches and adds a from the old
                        ' side, and index 2 differs and adds b from the new side, giving a|b|.
                        If Not blnOldCountOk OrElse i > strOldTimeArr.GetUpperBound(0) OrElse (i <= dblOldCount AndAlso strOldTimeArr(i) <> strNewTimeArr(i)) Then
                            Dim strArrTimeDiff() As String = strNewTimeArr(i).Split("`"c)
                            ' A segment without a backtick adds nothing to the list.
                            If strArrTimeDiff.GetUpperBound(0) >= 1 Then
                                WaitMoreThanOneSeconds &= strArrTimeDiff(0) & "|"
                            End If
                        Else
                            Dim strArrTimeDiff() As String = strOldTimeArr(i).Split("`"c)
                            If strArrTimeDiff.GetUpperBound(0) >= 1 Then
                                WaitMoreThanOneSeconds &= strArrTimeDiff(0) & "|"
                            End If
                        End If
                    Next
                End If
                ' The new value becomes the baseline for the next call, even when nothing was
                ' listed.
                LT_Viewer.strTablesTime = New_TablesTime
            End If
            Return WaitMoreThanOneSeconds
        Catch ex As Exception
            ' Errors are logged and return the empty string, the same result as an unchanged
            ' value.
            LogException(ex, "", "")
            CloseSQL_Connection(ConTemp)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetTablesTime")
            End If
            Return ""
        Finally
            CloseSQL_Connection(ConTemp)
        End Try
    End Function
End Class
