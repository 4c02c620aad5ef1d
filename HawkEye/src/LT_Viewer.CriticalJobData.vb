' Loads the working job's critical data and then rebuilds the project dataset for the working
' well. The job record is read first. The wellbore, trajectory and log-list tables are then
' filled, either from cached serialized WITSML strings or from fresh server queries. The job's
' wellbore, trajectory and time log are settled, and any changed choices are written back to the
' record. GetDataForWorkingJob is the entry point: it runs LoadCriticalDataForJob with a forced
' query, then loads the dataset from a local file, from tracking tables or from the decompressed
' message string, and falls back to WITSML objects when needed. Shared state is curJob plus the
' module tables LogListTable, tblWellbore and tblTrajectory. LogListTable must be filled by
' FillDataForLogListTable before GetDataForCmbLogList can bind a combo box to a filtered copy of
' it. Each method logs and swallows its own exceptions, showing a message box only in DebugMode,
' so callers get partially filled tables rather than errors.
Imports System.IO
Imports System.Data.SqlClient
Imports Surveys

Partial Module LT_Viewer

    ''' <summary>
    ''' Binds a combo box to a filtered copy of LogListTable: True keeps time-indexed logs and False
    ''' keeps depth-indexed ones. tblLogList is ByRef, so a table created here reaches the caller.
    ''' It is cleared on each call, so repeated calls do not pile up rows.
    ''' </summary>
    Public Sub GetDataForCmbLogList(ByRef cmbLogs As ComboBox, ByRef tblLogList As DataTable, ByVal blnValue As Boolean)
        Try
            Dim cDT As String
            If blnValue = True Then
                cDT = "LogType = 'datetime'"
            Else
                cDT = "LogType = 'measureddepth' OR LogType = 'verticaldepth'"
            End If

            If tblLogList Is Nothing Then
                tblLogList = CreateLogListTable()
            End If
            tblLogList.Rows.Clear()

            ' Select returns an empty array, not Nothing, when no row matches, so the upper-bound
            ' test below simply skips the copy.
            Dim arrData() As DataRow = LogListTable.Select(cDT)
            If Not (arrData.GetUpperBound(0) < 0) Then
                Dim r, c As Integer
                For r = 0 To arrData.GetUpperBound(0)
                    ' Rows are copied through ItemArray because a DataRow can belong to only one
                    ' table; adding the LogListTable row itself would throw.
                    tblLogList.Rows.Add(arrData(r).ItemArray)
                Next
            End If

            ' The placeholder row's value is wbuid followed by "|", the same "wellbore|log" form
            ' as real UIDs but with an empty log part. It shows strNotSet and is inserted at index
            ' 0 so it is the combo box's first item.
            Dim drNew As DataRow = tblLogList.NewRow()
            With drNew
                .Item(0) = curJob.wbuid & "|"
                .Item(1) = strNotSet
            End With

            tblLogList.Rows.InsertAt(drNew, 0)

            'Fill the table of log
            cmbLogs.DataSource = tblLogList
            ' The bound column names LogName and UIDs are the same names FillDataForLogListTable
            ' writes into LogListTable.
            cmbLogs.DisplayMember = "LogName"
            cmbLogs.ValueMember = "UIDs"
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetDataForCmbLogList")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the job's wellbore: the first wellbore, in server order, whose log-list query returns
    ''' at least one log. As a side effect, FillDataForLogListTable appends that wellbore's logs to
    ''' LogListTable.
    ''' </summary>
    Public Sub GetLogListForCurJob(Welluid As String, ByRef NeedUpdateJobData As Boolean)
        ' wbuid keeps its previous value if no wellbore returns a log list.
        Dim prevWbuid As String = curJob.wbuid
        ' Blanking wbuid lets the Finally block tell whether the loop chose a wellbore. An
        ' exception partway through the loop also leads to the restore.
        curJob.wbuid = ""

        Dim ListLog2 As WITSML_1_3_1_1.obj_logs

        Try
            Dim prWellbores As WITSML_1_3_1_1.obj_wellbores = GetDataFromServer(Welluid, "", "", "", "GetWellbore_List", "")

            If prWellbores IsNot Nothing Then
                If prWellbores.wellbore IsNot Nothing Then
                    If prWellbores.wellbore.Count >= 1 Then
                        For i As Integer = 0 To prWellbores.wellbore.Count - 1
                            Dim wbuid As String = prWellbores.wellbore(i).uid

                            ListLog2 = GetDataFromServer(Welluid, wbuid, "", "", "GetLog_List", "")
                            ' True means the list held logs, even if none had a kept index type.
                            ' The loop stops at the first such wellbore, so logs of later
                            ' wellbores are never added.
                            If FillDataForLogListTable(ListLog2, NeedUpdateJobData) = True Then
                                curJob.wbuid = wbuid
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetLogListForCurJob")
        Finally
            If curJob.wbuid = "" Then curJob.wbuid = prevWbuid
        End Try
    End Sub

    ''' <summary>
    ''' Appends one LogListTable row per log whose index type is measureddepth or datetime; all
    ''' other types are dropped. Rows are appended, never replaced, so callers clear the table
    ''' first. Returns True for a non-empty list. Returns False for Nothing or an empty list, and
    ''' also when an exception occurs, because that is the function's default value.
    ''' </summary>
    Public Function FillDataForLogListTable(ListLog As WITSML_1_3_1_1.obj_logs, ByRef NeedUpdateJobData As Boolean) As Boolean
        Try
            If ListLog Is Nothing Then Return False
            If ListLog.log Is Nothing Then Return False
            If ListLog.log.Count < 1 Then Return False

            For i As Integer = 0 To ListLog.log.Count - 1
                Dim drNew = LogListTable.NewRow
                ' For example, uidWellbore "wb1" and uid "log7" give "wb1|log7".
                drNew("UIDs") = ListLog.log(i).uidWellbore & "|" & ListLog.log(i).uid
                drNew("LogName") = ListLog.log(i).name
                drNew("LogType") = ListLog.log(i).indexType.ToString
                If drNew("LogType") Is Nothing Then Continue For

                Select Case CStr(drNew("LogType"))
                    Case "measureddepth", "datetime"
                        LogListTable.Rows.Add(drNew)

                        Select Case drNew("LogType")
                            Case "datetime"
                                ' Only the first datetime log seen while curJob.timeloguid is
                                ' empty becomes the time log; later logs and later calls leave it
                                ' alone. NeedUpdateJobData tells the caller to save that choice.
                                If curJob.timeloguid = "" Then
                                    curJob.timeloguid = ListLog.log(i).uid
                                    NeedUpdateJobData = True
                                End If
                        End Select
                End Select
            Next

            Return True
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "FillDataForLogListTable")
        End Try
    End Function

    ''' <summary>
    ''' Removes the text from the start of strFirst up to strLast, then inserts strLogList just
    ''' before strLast: strFirst itself is removed and strLast is kept. Example: Input
    ''' "&lt;q&gt;&lt;a/&gt;&lt;b/&gt;&lt;/q&gt;", strFirst "&lt;a/&gt;", strLast "&lt;/q&gt;" gives
    ''' idxFirst 3 and idxLast 11. Eight characters are removed, leaving "&lt;q&gt;&lt;/q&gt;", and
    ''' the list goes in before "&lt;/q&gt;".
    ''' </summary>
    Public Function ModifyQuery(Input As String, strFirst As String, strLast As String, strLogList As String) As String
        ' An empty list leaves the query unchanged instead of deleting the marked section.
        If strLogList = "" Then Return Input

        Dim strNew As String = ""
        Try
            Dim idxFirst As Integer = Input.IndexOf(strFirst)
            Dim idxLast As Integer = Input.IndexOf(strLast)
            ' If either marker is missing, or strLast comes before strFirst, Remove gets a
            ' negative argument and throws. The Catch then returns Input unchanged.
            strNew = Input.Remove(idxFirst, idxLast - idxFirst)
            strNew = strNew.Insert(strNew.IndexOf(strLast), strLogList)
            Return strNew
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error at ModifyQuery")
            Return Input
        End Try
    End Function

    ''' <summary>
    ''' Builds one block per non-empty mnemonic by substituting "&lt;mnemonic&gt;X&lt;/mnemonic&gt;"
    ''' for strNeedReplace in the template strLogCurveInfo, then concatenates the blocks. Example:
    ''' {"GR", "", "ROP"} gives two template copies, for GR and ROP. Nothing or an empty array gives
    ''' "".
    ''' </summary>
    Public Function BuildLogCurveInfo(arrInfo() As String) As String
        Dim strTmp As String = ""
        If arrInfo Is Nothing OrElse arrInfo.GetUpperBound(0) < 0 Then Return ""

        For i As Integer = 0 To arrInfo.GetUpperBound(0)
            ' In VB, comparing to "" is also True for Nothing, so Nothing entries are skipped as
            ' well.
            If arrInfo(i) = "" Then Continue For

            Dim strNew = "<mnemonic>" & arrInfo(i) & "</mnemonic>"
            Dim strV As String = strLogCurveInfo.Replace(strNeedReplace, strNew)
            strTmp &= strV
        Next
        ' Only the carriage returns at the very end are trimmed; the blocks between keep theirs.
        strTmp = strTmp.TrimEnd(vbCr)

        Return strTmp
    End Function

    ''' <summary>
    ''' Rebuilds tblTrajectory from the cached JobData.MessageStr or from a fresh server list. It
    ''' adds one or two fixed rows, then one row per trajectory.
    ''' </summary>
    Public Sub FilltblTrajectory(Welluid As String, Wellboreuid As String, ByRef strTrajList As String, ForceQuery As Boolean)
        Try
            ' The table is ensured and cleared first, so every exit below leaves no rows from an
            ' earlier job.
            If tblTrajectory Is Nothing Then tblTrajectory = CreateTblTrajectory()
            If tblTrajectory IsNot Nothing Then tblTrajectory.Rows.Clear()
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CreateTblTrajectory in FilltblTrajectory")
        End Try

        Dim strTrajectories As String = ""
        Dim colnumber As Integer = -1

        Dim SqlConnectionRT = New SqlConnection(RTConnect)
        Try
            Dim sSQL1 = "SELECT MessageStr FROM JobData WHERE ID = @ID"
            OpenSQL_Connection(SqlConnectionRT)
            Dim myCommand1 As New SqlCommand(sSQL1, SqlConnectionRT)
            ' Appending "" turns a Nothing pdtID into "", so the parameter is never null.
            myCommand1.Parameters.AddWithValue("@ID", curJob.pdtID & "")
            Dim myReader1 = myCommand1.ExecuteReader()
            ' With no JobData row, Exit Sub still runs the Finally that closes the connection. The
            ' table is left empty, without even the fixed rows.
            If myReader1.HasRows Then
                myReader1.Read()
                If IsDBNull(myReader1.Item("MessageStr")) = False Then
                    strTrajectories = CType(myReader1.Item("MessageStr"), String)
                Else
                    ' A null message behaves like a forced query; ForceQuery is ByVal, so only
                    ' this call is affected.
                    ForceQuery = True
                End If
            Else    'No MD1 COnverted yet
                Exit Sub
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex)
            GeneralModule.CloseSQL_Connection(SqlConnectionRT)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to Select Row in FilltblTrajectory")
            Exit Sub
        Finally
            GeneralModule.CloseSQL_Connection(SqlConnectionRT)
        End Try

        Try
            Dim getLocalTime As DateTime = Now()

            Dim wbTrajectory As WITSML_1_3_1_1.obj_trajectorys = Nothing
            ' A forced query discards the cache only while connected. Offline, the cached string
            ' is used, and if that string is empty the server is still asked.
            If ForceQuery AndAlso ConnectedToWITSML = True Then strTrajectories = ""

            If strTrajectories = "" Then
                ' The server result is serialized and stored back in MessageStr, so a later call
                ' without forcing can deserialize it instead of querying again. A failed store is
                ' only logged, and the server list still fills the table.
                wbTrajectory = GetDataFromServer(Welluid, Wellboreuid, "", "", "GetTrajectory_List", "")
                Try
                    strTrajectories = Program.SerializeObject(wbTrajectory, GetType(WITSML_1_3_1_1.obj_trajectorys))
                    Dim strValue As String = InsertDelimeter(strTrajectories) 'We need to replace the delimetere back since MS Access cant accept these values. 
                    Dim sSQL = "UPDATE JobData SET MessageStr = @MessageStr WHERE ID = @ID"
                    OpenSQL_Connection(SqlConnectionRT)
                    Dim myCommand As New SqlCommand(sSQL, SqlConnectionRT)
                    myCommand.Parameters.AddWithValue("@MessageStr", strValue & "")
                    myCommand.Parameters.AddWithValue("@ID", curJob.pdtID & "")
                    colnumber = myCommand.ExecuteNonQuery()
                Catch ex As Exception
                    GeneralModule.LogException(ex)
                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to Update Current Row in UpdateAzureJobData")
                Finally
                    GeneralModule.CloseSQL_Connection(SqlConnectionRT)
                End Try
            Else
                wbTrajectory = Program.DeserializeObject(strTrajectories, GetType(WITSML_1_3_1_1.obj_trajectorys))
            End If

            ' Fixed rows come first: "- Manual Input -" with id 0 always, and "- Surcon Server -"
            ' with id -1 only for the NAV viewer. LoadCriticalDataForJob matches curJob.trajuid
            ' against column 0, so these ids can be selected like real trajectory uids.
            Dim dRow = tblTrajectory.NewRow()
            dRow(0) = 0
            dRow(1) = "- Manual Input -"
            tblTrajectory.Rows.Add(dRow)

            If intViewer = TypeUsage.NAV Then
                Dim drTraj = tblTrajectory.NewRow()
                drTraj(0) = -1
                drTraj(1) = "- Surcon Server -"
                tblTrajectory.Rows.Add(drTraj)
            End If

            If wbTrajectory IsNot Nothing AndAlso wbTrajectory.trajectory IsNot Nothing Then
                ' An empty server list exits here, leaving only the fixed rows.
                If wbTrajectory.trajectory.Count <= 0 Then
                    Exit Sub
                Else 'We have trajectories
                    For i As Integer = 0 To wbTrajectory.trajectory.Count - 1
                        Dim dr = tblTrajectory.NewRow()
                        dr(0) = wbTrajectory.trajectory(i).uid
                        dr(1) = wbTrajectory.trajectory(i).name
                        tblTrajectory.Rows.Add(dr)
                    Next
                End If
            End If

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "FilltblTrajectory")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the working trajectory: the sole trajectory if there is one, otherwise the first
    ''' whose commonData.itemState is active, otherwise the first in the list. Returns "" when there
    ''' is no list or it is empty. On an exception it returns Nothing, which VB string comparisons
    ''' treat as equal to "".
    ''' </summary>
    Public Function GetWorkingTrajectory(Welluid As String, Wellboreuid As String) As String
        Dim strResult As String = ""
        Try
            Dim obj_trajectorys As WITSML_1_3_1_1.obj_trajectorys = GetDataFromServer(Welluid, Wellboreuid, "", "", "GetTrajectory_List", "")

            If obj_trajectorys Is Nothing Then Return ""
            If obj_trajectorys.trajectory Is Nothing Then Return ""

            Dim Ctr As Integer = obj_trajectorys.trajectory.Count
            Dim WorktrajName As String = ""

            Dim WorktrajType As String = "SURVEY" 'We no longer work with Plan, the selected type usually = "survey"
            Dim lastMD As Double = 0

            If Ctr = 1 Then
                Return obj_trajectorys.trajectory(0).uid
            ElseIf Ctr > 1 Then
                ' Trajectories without commonData, or in any state other than active, are passed
                ' over.
                For intN As Integer = 0 To Ctr - 1
                    With obj_trajectorys.trajectory(intN)
                        If .commonData IsNot Nothing Then
                            Select Case .commonData.itemState
                                Case WITSML_1_3_1_1.ItemState.active
                                    WorktrajName = .uid
                                    Exit For
                                Case WITSML_1_3_1_1.ItemState.closed
                            End Select
                        End If
                    End With
                Next
                If WorktrajName = "" Then WorktrajName = obj_trajectorys.trajectory(0).uid
            End If

            Return WorktrajName
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetWorkingTrajectory")
        End Try
    End Function

    ''' <summary>
    ''' Fills tblWellbore with uid and name rows from the serialized list strWbLIst. When that list
    ''' is empty, or a query is forced while connected, it asks the server instead. Unlike
    ''' FilltblTrajectory, it does not store a fresh list back.
    ''' </summary>
    Public Sub FillDataFortblWellbore(Welluid As String, strWbLIst As String, ForceQuery As Boolean)
        Try
            If tblWellbore Is Nothing Then tblWellbore = CreateTblWellbore()
            If tblWellbore IsNot Nothing Then tblWellbore.Rows.Clear()
            If tblWellbore Is Nothing Then Exit Sub

            If ForceQuery AndAlso ConnectedToWITSML = True Then strWbLIst = "" ''Need to query WITSML

            Dim prWellbores As WITSML_1_3_1_1.obj_wellbores = Nothing
            If strWbLIst = "" Then
                prWellbores = GetDataFromServer(Welluid, "", "", "", "GetWellbore_List", "")
            Else
                prWellbores = Program.DeserializeObject(strWbLIst, GetType(WITSML_1_3_1_1.obj_wellbores))
            End If

            ' Each early exit leaves the table cleared but empty.
            If prWellbores Is Nothing Then Exit Sub
            If prWellbores.wellbore Is Nothing Then Exit Sub
            If prWellbores.wellbore.Count < 1 Then Exit Sub

            For i As Integer = 0 To prWellbores.wellbore.Count - 1
                Dim drNew = tblWellbore.NewRow
                drNew(0) = prWellbores.wellbore(i).uid
                drNew(1) = prWellbores.wellbore(i).name
                tblWellbore.Rows.Add(drNew)
            Next

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "FillDataFortblWellbore")
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters. The job record supplies wbuid, trajuid and the cached lists. The
    ''' wellbore and trajectory tables must be filled before curJob.trajuid is checked against them.
    ''' Trajectory or time-log choices made here are saved once, through UpdateAzureJobData, near
    ''' the end.
    ''' </summary>
    Public Sub LoadCriticalDataForJob(WellUid As String, ByRef strCDATA As String, ForceQuery As Boolean)
        ' NeedTimeSpan and ShowTimeSpan are fixed at False, so every GetInterval call and the
        ' final message box are skipped. Setting them True collects per-step timings in
        ' strTimeSpan.
        Dim getLocalTime As DateTime = Now()
        Dim getLocalTime2 As DateTime = Now()
        Dim NeedTimeSpan As Boolean = False
        Dim ShowTimeSpan As Boolean = False
        Dim strTimeSpan As String = ""

        Try

            Dim strWbLIst As String = ""

            ' LogListTable is cleared first because FillDataForLogListTable only appends. Without
            ' this, rows from an earlier job would survive and defeat the empty-table check
            ' further down.
            If LogListTable Is Nothing Then LogListTable = CreateLogListTable()
            LogListTable.Rows.Clear()
            If NeedTimeSpan Then GetInterval("CreateLogListTable", getLocalTime, strTimeSpan)

            'Get PdtUID for current well file, this in term will avoid multiple callings to WITSML Server
            GetPdtUid()
            If NeedTimeSpan Then GetInterval("GetPdtUid", getLocalTime, strTimeSpan)

            '1. Load data from SQLServer or MS Access for current job (updated from the most recent bit tracking data)
            Dim strExtra As String = ""
            ' The curJob fields passed here, together with strCDATA and strWbLIst, are what the
            ' later steps read. strWbLIst feeds FillDataFortblWellbore, and strCDATA goes back to
            ' GetDataForWorkingJob.
            GetAzureJobData(curJob.wbuid, curJob.trajuid, strCDATA, _
                            curJob.timeloguid, curJob.depthloguid, strWbLIst, _
                            curJob.TimeOffset, curJob.timelog2uid, strExtra)

            DeltaHours = curJob.TimeOffset
            If NeedTimeSpan Then GetInterval("GetAzureJobData", getLocalTime, strTimeSpan)

            '2. Fill data for tblWellbore
            FillDataFortblWellbore(curJob.welluid, strWbLIst, ForceQuery)
            If NeedTimeSpan Then GetInterval("FillDataFortblWellbore", getLocalTime, strTimeSpan)

            Dim NeedUpdateJobData As Boolean = False

            ' Without a wellbore, the trajectory and stored log-list steps are skipped;
            ' GetLogListForCurJob below may still find a wellbore.
            If curJob.wbuid = "" Then
            Else
                '3. Update local tblTrajectory
                Dim strTrajList As String = ""
                UpdateAzureTblTrajectory(curJob.wbuid, curJob.trajuid, strTrajList, False)
                If NeedTimeSpan Then GetInterval("UpdateAzureTblTrajectory", getLocalTime, strTimeSpan)

                '4. Fill data for frm3D.tblTrajectory
                Dim strMd1Type As String = ""
                FilltblTrajectory(curJob.welluid, curJob.wbuid, strMd1Type, ForceQuery)
                If NeedTimeSpan Then GetInterval("FilltblTrajectory", getLocalTime, strTimeSpan)

                Dim strLogList As String = ""
                GetDataFromTblLogList(curJob.wbuid, strLogList)
                If NeedTimeSpan Then GetInterval("UpdateAzureTblLogList", getLocalTime, strTimeSpan)

                If strLogList <> "" Then
                    ' Only XML text is deserialized; any other stored content leaves LogListTable
                    ' empty, so the fallback below may query the server.
                    If strLogList.Contains("<?xml version") Then
                        Dim tmpList As WITSML_1_3_1_1.obj_logs = Program.DeserializeObject(strLogList, GetType(WITSML_1_3_1_1.obj_logs))
                        FillDataForLogListTable(tmpList, NeedUpdateJobData)
                        If NeedTimeSpan Then GetInterval("FillDataForLogListTable", getLocalTime, strTimeSpan)
                    End If
                End If

                Dim tmpWBName As String = ""
                Dim HoleCode As String = "Actual"
                Dim SurveyName As String = ""

                Try
                    ' Names used when creating a trajectory: the wellbore name from tblWellbore,
                    ' and the survey name from the tblTrajectory row of curJob.trajuid, defaulting
                    ' to "Actual". If a Select throws, both names stay "".
                    Dim arrrow As DataRow() = tblWellbore.Select("wbuid = '" & curJob.wbuid & "'")
                    If arrrow IsNot Nothing AndAlso arrrow.Count > 0 Then
                        tmpWBName = arrrow(0).Item(1)
                    Else
                        tmpWBName = ""
                    End If

                    Dim arrrow2 As DataRow() = tblTrajectory.Select("trajuid = '" & curJob.trajuid & "'")
                    If arrrow2 IsNot Nothing AndAlso arrrow2.Count > 0 Then
                        SurveyName = arrrow2(0).Item(1)
                    Else
                        SurveyName = "Actual"
                    End If
                Catch ex As Exception
                    LogException(ex)
                End Try

                If NeedTimeSpan Then GetInterval("Get curTrajectoryName", getLocalTime, strTimeSpan)

                ' With no trajectory set, the working one is taken from the server. If none
                ' exists, a new trajectory is added and the table is refilled with a forced query
                ' so the new entry appears.
                If curJob.trajuid = "" Then
                    curJob.trajuid = GetWorkingTrajectory(curJob.welluid, curJob.wbuid)
                    If curJob.trajuid <> "" Then
                        NeedUpdateJobData = True
                    Else
                        Dim bolAdded As Boolean = AddTrajectoryToServer(curJob.welluid, curJob.wellname, curJob.wbuid, _
                                                                        tmpWBName, HoleCode, SurveyName, "", "", "")
                        If bolAdded = True Then 'Need to add new trajectory to WITSML server
                            NeedUpdateJobData = True
                            Dim strTraj As String = "" 'We need to add refresh trajectory list in server
                            FilltblTrajectory(curJob.welluid, curJob.wbuid, strTraj, True)
                        End If
                    End If
                Else
                    ' needAdd becomes True when curJob.trajuid is found in column 0, including the
                    ' fixed ids 0 and -1. The Surcon row, id -1, also loads its data.
                    Dim needAdd As Boolean = False
                    If tblTrajectory IsNot Nothing _
                    AndAlso tblTrajectory.Rows.Count > 0 Then
                        For i As Int32 = 0 To tblTrajectory.Rows.Count - 1
                            If tblTrajectory.Rows(i).Item(0) = curJob.trajuid Then
                                needAdd = True
                                If curJob.trajuid = "-1" Then ReadTblTrajecotryToGetSurconData(curJob.wbuid, curJob.trajuid)
                                Exit For
                            End If
                        Next
                    End If

                    ' A trajuid absent from the table is cleared and a new trajectory is added. If
                    ' the add fails, trajuid stays "".
                    If needAdd = False Then 'We need to add this trajectory to the list
                        curJob.trajuid = "" 'Need to add a new trajectory
                        Dim bolAdded As Boolean = AddTrajectoryToServer(curJob.welluid, curJob.wellname, curJob.wbuid, _
                                                                        tmpWBName, HoleCode, SurveyName, "", "", "")
                        If bolAdded = True Then 'Need to add new trajectory to WITSML server
                            NeedUpdateJobData = True
                            Dim strTraj As String = "" 'We need to add refresh trajectory list in server
                            FilltblTrajectory(curJob.welluid, curJob.wbuid, strTraj, True)
                        End If
                    End If
                End If
            End If

            If NeedTimeSpan Then GetInterval("FilltblTrajectory", getLocalTime, strTimeSpan)

            ' The server log-list fallback runs only when neither the stored list nor an earlier
            ' step produced rows and no time log has been chosen.
            If LogListTable.Rows.Count = 0 Then
                If curJob.timeloguid = "" Then
                    GetLogListForCurJob(WellUid, NeedUpdateJobData)
                    ' A new job's wellbore is only known now, after step 3: its working trajectory is chosen here.
                    If curJob.wbuid <> "" AndAlso curJob.trajuid = "" Then curJob.trajuid = GetWorkingTrajectory(curJob.welluid, curJob.wbuid)
                    If NeedTimeSpan Then GetInterval("GetLogListForCurJob", getLocalTime, strTimeSpan)
                End If
            End If

            ' Changed choices are written back only while connected; offline they stay in curJob
            ' and are not saved.
            If NeedUpdateJobData = True Then
                If ConnectedToWITSML = True Then
                    UpdateAzureJobData(curJob.wbuid, curJob.trajuid, "", "", curJob.timeloguid, curJob.depthloguid, True, False)
                End If
            End If
            If NeedTimeSpan Then GetInterval("UpdateAzureJobData", getLocalTime, strTimeSpan)

            'Create two datasets and fill data for tblAllLogCurveInfo
            FillDataFortblAllLogCurveInfos()
            If NeedTimeSpan Then GetInterval("FillDataFortblAllLogCurveInfos", getLocalTime, strTimeSpan)

            'chkDisplayGas_CheckedChanged in Module of ReadLogData
            strTimeLogList = BuildLogCurveInfo(curJob.arrTime)
            ' Each Have flag is set only when its array held at least one non-empty mnemonic.
            If strTimeLogList <> "" Then HaveTimeLog = True
            If NeedTimeSpan Then GetInterval("BuildLogCurveInfo For Time Log 1", getLocalTime, strTimeSpan)

            strTimeLogList2 = BuildLogCurveInfo(curJob.arrTime2)
            If strTimeLogList2 <> "" Then HaveTimeLog2 = True
            If NeedTimeSpan Then GetInterval("BuildLogCurveInfo For Time Log 2", getLocalTime, strTimeSpan)

            'chkDisplayLWD_CheckedChanged in Module of ReadLogData
            strDepthLogList = BuildLogCurveInfo(curJob.arrDepth)
            If strDepthLogList <> "" Then HaveDepthLog = True
            If NeedTimeSpan Then GetInterval("BuildLogCurveInfo For LWD Depth Log", getLocalTime, strTimeSpan)

            'chkSurfDepth_CheckedChanged
            strSurfDepthLogList = BuildLogCurveInfo(curJob.arrSurfDepth)
            If strSurfDepthLogList <> "" Then HaveSurfDepthLog = True
            If NeedTimeSpan Then GetInterval("BuildLogCurveInfo For Surface Depth Log", getLocalTime, strTimeSpan)
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "LoadCriticalDataForJob")
        Finally
            If NeedTimeSpan Then GetInterval("LoadCriticalDataForJob", getLocalTime, strTimeSpan)

            If ShowTimeSpan Then GetTimeSpan(getLocalTime2, "Total Time for GetDataForWorkingJob")
            If NeedTimeSpan Then MessageBox.Show(strTimeSpan)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the project dataset for the working well is loaded. Returns False when
    ''' LoadCompressCData is off, the working file is missing after the copy, the message is
    ''' unreadable while offline, ProcessNoWellData returns False, UpdateProjectFromCDATA fails, or
    ''' an exception occurs.
    ''' </summary>
    Public Function GetDataForWorkingJob(WellUid As String) As Boolean
        ' The Finally hides the progress form on every exit, including the Returns inside the Try.
        frm3D.OpenfrmProgress("Please wait while loading data from server ...", True)

        Dim strCDATA As String = ""
        ' ColWells is cleared so that only the working well is added back on success.
        ColWells.Clear()

        Dim getLocalTime As DateTime = Now()
        Dim getLocalTime2 As DateTime = Now()
        Dim NeedTimeSpan As Boolean = False
        Dim ShowTimeSpan As Boolean = False
        Dim strTimeSpan As String = ""

        Try
            ' A fresh server query is always forced, so cached wellbore and trajectory lists are
            ' refreshed while connected.
            Dim ForceQuery As Boolean = True
            LoadCriticalDataForJob(WellUid, strCDATA, ForceQuery)
            If NeedTimeSpan Then GetInterval("LoadCriticalDataForJob, get strCDATA from SQL SERVER", getLocalTime, strTimeSpan)

            '5. Decompress the universal DataSet_Target
            If LoadCompressCData Then
                ' Local-server route: the local file overwrites the working file, the database is
                ' checked and converted, and WinField and tblProjects are filled from it; strCDATA
                ' is not used.
                If UseLocalServer_RT Then
                    File.Copy(LocalServerPath, WorkingRTFile, True)

                    If Not File.Exists(WorkingRTFile) Then Return False

                    CheckAndConvertDB()

                    frm3D.WinFieldTableAdapter.Fill(frm3D.DataSet_Target.WinField)
                    frm3D.TblProjectsTableAdapter.Fill(frm3D.DataSet_Target.tblProjects)
                    AddWorkingWellToColWells()

                    Return True
                End If

                ' Without GZip compression the tracking tables are tried first; if that fails,
                ' control falls through to the message-string route.
                If UseGZipToCompress = False Then
                    If frm3D.LoadDataFromTablesTrack() Then
                        AddWorkingWellToColWells()
                        Return True
                    End If
                End If

                ' A new job has no message saved yet: it is read from the WITSML objects, as an
                ' unreadable message is; a well the store lacks is first initialized there when the
                ' user agrees.
                If strCDATA = "" AndAlso ConnectedToWITSML Then
                    Dim known As WITSML_1_3_1_1.obj_wells = GetDataFromServer(WellUid, "", "", "", "wells", "")
                    ' When the server returns no such well, ProcessNoWellData is asked first; a
                    ' False result aborts with False.
                    If (known Is Nothing OrElse known.well Is Nothing) AndAlso Not ProcessNoWellData() Then Return False
                    Return ReadWITSMLObjects(objWells, WellUid)
                End If
                If strCDATA <> "" Then
                    Dim origFormat As String = strCDATA
                    Dim strTmp As String = ""
                    ' The CDATA markers are stripped before decompression.
                    strTmp = strCDATA.Replace("<![CDATA[", "")
                    strTmp = strTmp.Replace("]]>", "")
                    origFormat = DeCompressData(strTmp, False)

                    If NeedTimeSpan Then GetInterval("After DeCompressData for strCDATA", getLocalTime, strTimeSpan)

                    ' The text is cut at the first "</Dataset" and "</Dataset_Target>" is
                    ' re-appended, so anything after the closing tag is dropped. Example:
                    ' "<Dataset_Target>…</Dataset_Target>zz" ends cleanly after the cut. If no
                    ' such tag is found, the WITSML objects are read instead while connected.
                    Dim lenStr As Integer = origFormat.IndexOf("</Dataset")
                    If lenStr = -1 Then ''The message can't be read. Can be due to connection or faulty database
                        If ConnectedToWITSML Then Return ReadWITSMLObjects(objWells, WellUid)
                        Return False
                    End If
                    origFormat = origFormat.Remove(lenStr)
                    origFormat &= "</Dataset_Target>"

                    If origFormat <> "" Then If origFormat.EndsWith(">") = False Then origFormat &= ">"

                    ' If UpdateProjectFromCDATA returns False, execution leaves the If blocks and
                    ' the function returns its default, False.
                    If frm3D.UpdateProjectFromCDATA(origFormat, False) = True Then
                        If NeedTimeSpan Then GetInterval("After UpdateProjectFromCDATA", getLocalTime, strTimeSpan)

                        AddWorkingWellToColWells()

                        If NeedTimeSpan Then GetInterval("After AddWorkingWellToColWells", getLocalTime, strTimeSpan)

                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in GetWellInfo")
            Return False
        Finally
            frm3D.SetInvisiblefrmProgress()

            If NeedTimeSpan Then GetInterval("End of GetDataForWorkingJob", getLocalTime, strTimeSpan)
            If ShowTimeSpan Then GetTimeSpan(getLocalTime2, "Total Time for GetDataForWorkingJob")
            If NeedTimeSpan Then MessageBox.Show(strTimeSpan)
        End Try
    End Function

End Module
