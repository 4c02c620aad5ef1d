' Stores quick-survey points as JSON in the NavDataPoints table, one row per depth interval keyed
' by job ID and a curve/time-log key, and reads them back. The OPC timer handler reads the row for
' the latest history point, appends newer history points and saves the result again. Other
' routines create, start and stop System.Timers timers on short-lived threads, retry the WS2
' connection and poll messages. They also refresh trajectory XML in TblTrajectory and on disk, and
' start NAV survey analysis. All of this works through module-level state such as curJob,
' indexWorkCurve, CurXSurveys and several flags.
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Surveys.Survey

Partial Module LT_Viewer

    ''' <summary>
    ''' Writes the points for one depth interval as a single JSON row, inserting or updating it,
    ''' then writes the same points to a CSV file. The interval comes from InputDepth and
    ''' DepthInterval_NavDataPoints, not from the points, so callers pass the depth of the last
    ''' point. A null or empty list returns before any connection is opened.
    ''' </summary>
    Public Sub SaveClsQuickSurveyToDB(InputList As List(Of clsQuickSurvey), InputDepth As Double, Optional FilterPts As Boolean = False)

        If InputList Is Nothing OrElse InputList.Count = 0 Then
            Exit Sub
        End If

        ' Works on a new list so the filtering below never removes items from the caller's list,
        ' such as HistoryVirtSurveys.
        Dim ClsList As New List(Of clsQuickSurvey)
        ClsList.AddRange(InputList)

        Dim strSQL As String = ""
        Dim strSQLcheck As String = ""
        Dim sqlComm As SqlClient.SqlCommand = Nothing
        Dim sqlConn As New SqlClient.SqlConnection(RTConnect)

        '-------------------------------------------------
        Dim bTesting As Boolean = False
        ' The GetTimeSpan timing calls run only when bTesting is set to True; TestTime is their
        ' starting point.
        Dim TestTime As DateTime = Now
        '-------------------------------------------------
        Dim iList As Integer
        ' iList and iCount are declared outside the Try so the Catch can report how many points
        ' there were and which one was being written; both stay 0 if the failure comes before the
        ' CSV loop.
        Dim iCount As Integer

        Try

            ' Snaps the depth down to the start of its interval. CLng rounds to the nearest whole
            ' number first, so with an interval of 100, 1234.7 gives 1235 \ 100 * 100 = 1200, but
            ' 1299.6 rounds to 1300 and lands in the 1300 interval. A zero interval raises
            ' DivideByZeroException, which the Catch logs.
            Dim ObjStartDepth_Valid As Double = (CLng(InputDepth) \ DepthInterval_NavDataPoints) * DepthInterval_NavDataPoints
            ' The end is 0.01 below the next start, e.g. 1299.99. It is matched exactly against
            ' StartDepth and EndDepth in the SQL, so GetDataPointsFromDB must compute the same
            ' pair to find this row.
            Dim ObjEndDepth_Valid As Double = ObjStartDepth_Valid + DepthInterval_NavDataPoints - 0.01

            ' Clear all survey points not in the depth interval being worked on
            If FilterPts = True Then
                ' Walking from the end lets RemoveAt run without shifting the indexes not yet
                ' visited.
                For iiFromBotUp As Integer = ClsList.Count - 1 To 0 Step -1
                    ' A point at 1299.995 lies past the 1299.99 end and is dropped as well.
                    If ClsList(iiFromBotUp).MD > ObjEndDepth_Valid OrElse ClsList(iiFromBotUp).MD < ObjStartDepth_Valid Then
                        ClsList.RemoveAt(iiFromBotUp)

                    End If
                Next
            End If


            ' Get StartDepth & EndDepth 
            Dim iLastRow As Integer = ClsList.Count - 1

            Dim LastMD As Double = 0.0
            Dim dbl1 As Double
            dbl1 = ObjStartDepth_Valid
            ' Dbl1 records the MD of the last remaining point, or the interval start when
            ' filtering left nothing; an empty list is still serialized as "[]" and saved.
            If iLastRow >= 0 Then
                LastMD = ClsList(0).MD
                dbl1 = ClsList(iLastRow).MD
            End If

            ' NAV Sb Serialize Survey List
            Dim strObj As String = Newtonsoft.Json.JsonConvert.SerializeObject(ClsList)

            If bTesting = True Then GetTimeSpan(TestTime, "SerializeObject")

            ' NAV Sb OpenConnection
            sqlConn.Open()
            If bTesting = True Then GetTimeSpan(TestTime, "Open Connection")

            ' This is the same key OnTimerOPCServerThread passes to GetDataPointsFromDB, so the
            ' timer reads back the row written here.
            Dim objID As String = indexWorkCurve & "_" & curJob.timeloguid

            ' NAV Sb Search If Existed
            strSQLcheck = "SELECT COUNT(StartDepth) AS NumRec" & " FROM NavDataPoints" & " WHERE ID = @ID" & " AND objID = @objID" & " AND StartDepth = " & ObjStartDepth_Valid & " AND EndDepth = " & ObjEndDepth_Valid & " "
            sqlComm = New SqlClient.SqlCommand(strSQLcheck, sqlConn)
            sqlComm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            sqlComm.Parameters.AddWithValue("@objID", objID)
            ' Any count above zero takes the UPDATE branch, which rewrites every row matching the
            ' key and depths.
            Dim NumList As Integer = CInt(sqlComm.ExecuteScalar)
            If bTesting = True Then GetTimeSpan(TestTime, "Select Count")

            ' NAV Sb If Not Existed Then Insert New Record Else Update Existing Record 
            If NumList = 0 Then
                ' New rows get DateTimeCreated and updates get DateTimeModified, both set to the
                ' current UTC time as text with milliseconds; the JSON goes through the
                ' @DataPoints parameter.
                strSQL = "INSERT INTO NavDataPoints (ID, objID, StartDepth, EndDepth, DataPoints, DateTimeCreated, Dbl1) VALUES " & "(@ID, @objID, " & ObjStartDepth_Valid & "," & ObjEndDepth_Valid & ", @DataPoints,'" & Format(DateAndTime.Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") & "', " & dbl1 & ")"
            Else
                strSQL = "UPDATE NavDataPoints SET DataPoints = @DataPoints, DateTimeModified = '" & Format(DateAndTime.Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") & "', Dbl1 = " & dbl1 & " WHERE ID = @ID" & " AND objID = @objID" & " AND StartDepth = " & ObjStartDepth_Valid & " AND EndDepth = " & ObjEndDepth_Valid & " "
            End If

            ' NAV Sb Save Result
            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            sqlComm.Parameters.AddWithValue("@objID", objID)
            sqlComm.Parameters.AddWithValue("@DataPoints", strObj)
            ' DataPoints is replaced as a whole, so the list passed in must already hold every
            ' point wanted for the interval; points stored before but absent from the list are
            ' gone after this.
            sqlComm.ExecuteNonQuery()

            ' Output To File
            If ClsList IsNot Nothing AndAlso ClsList.Count > 0 Then

                ' NAV Sb Output Data To File On Harddisk 
                iCount = ClsList.Count

                ' Files go under this fixed folder and are passed with the well name to
                ' QuickSurveyCalculator.OutputToFile.
                Dim strOutputLocation As String = "C:\HawkEye\NAV\"
                Dim strWellName As String = curJob.wellname
                ' CInt rounds the end depth, so the 1200 interval writes 1200_1300.csv.
                Dim strOutputFilename As String = CInt(ObjStartDepth_Valid) & "_" & CInt(ObjEndDepth_Valid) & ".csv"
                Dim strOutputHeader As String = ""
                ' The column order here must match the field order written for each point in the
                ' loop below.
                Dim strOutputColumns As String = "MD,TFO,DLS,Drill Mode,WOB,Diff Press,RPM,Torque,Flow Rate,Time Stamp,Run No, Use This Pt, ROP,Hookload,SPP"
                Dim strOutputLines As String = ""

                For iList = 0 To iCount - 1
                    Dim obj As clsQuickSurvey = ClsList(iList)
                    ' Each point becomes one line; Run No comes from curJob rather than from the
                    ' point, and Use This Pt is always written as True.
                    strOutputLines = strOutputLines & obj.MD & "," & obj.TFO & "," & obj.DLS & "," & obj.SurveyMode.ToString & "," & obj.WOB & "," _
                        & obj.DiffPress & "," & obj.RPM & "," & obj.Torque & "," & obj.FlowRate & "," & obj.TimeStamp & "," & curJob.RunNo & "," & "True" _
                        & "," & obj.ROP & "," & obj.Hookload & "," & obj.Pressure & vbNewLine
                    obj = Nothing
                Next

                ' Export data points to file
                QuickSurveyCalculator.OutputToFile(strOutputLocation, strWellName, strOutputFilename, strOutputHeader, strOutputColumns, strOutputLines)

            End If

        Catch ex As Exception
            ' Errors are logged and, in debug mode, shown with the point index; nothing is
            ' rethrown, so callers cannot tell that a save failed.
            LogException(ex)
            If DebugMode = True Then
                MessageBox.Show("Total Data Points = " & iCount.ToString & " ; index of point having issue = " & iList.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "SaveClsQuickSurveyToDB")
            End If

        Finally
            ' The Finally block closes the connection whether or not the save succeeded.
            If sqlComm IsNot Nothing Then sqlComm.Dispose()
            sqlConn.Close()
            sqlConn = Nothing
            If bTesting = True Then GetTimeSpan(TestTime, "SaveClsQuickSurveyToDB")

        End Try

    End Sub
    ''' <summary>
    ''' Loads and deserializes the stored points for the interval containing InputDepth. It returns
    ''' Nothing when no row matches, the column is null or empty, or an error occurs, since an
    ''' exception leaves the function without reaching a Return. Callers must pass the interval size
    ''' used when saving, because the depths are matched exactly.
    ''' </summary>
    Public Function GetDataPointsFromDB(ObjID As String, InputDepth As Double, DepthInterval As Integer) As List(Of clsQuickSurvey)


        Dim strSQL As String = ""
        Dim sqlComm As SqlClient.SqlCommand = Nothing
        Dim sqlConn As New SqlClient.SqlConnection(RTConnect)

        '-------------------------------------------------
        Dim bTesting As Boolean = False
        Dim TestTime As DateTime = Now
        '-------------------------------------------------
        Dim oList As List(Of clsQuickSurvey) = Nothing

        Try

            ' NAV Sb Read Serialized Data
            Dim strObj As String = ""
            '------------------------------------------------------------------------
            If bTesting = True Then GetTimeSpan(TestTime, "SerializeObject")
            '------------------------------------------------------------------------


            ' NAV Sb OpenConnection
            sqlConn.Open()
            '------------------------------------------------------------------------
            If bTesting = True Then GetTimeSpan(TestTime, "Open Connection")
            '------------------------------------------------------------------------


            Dim ObjStartDepth_Valid As Double = (CLng(InputDepth) \ DepthInterval) * DepthInterval
            ' Uses the same arithmetic as SaveClsQuickSurveyToDB, e.g. depth 1234.7 with interval
            ' 100 gives 1200 to 1299.99.
            Dim ObjEndDepth_Valid As Double = ObjStartDepth_Valid + DepthInterval - 0.01

            ' NAV Sb Search If Existed
            strSQL = "SELECT DataPoints" & " FROM NavDataPoints" & " WHERE ID = @ID" & " AND objID = @objID" & " AND StartDepth = " & ObjStartDepth_Valid & " AND EndDepth = " & ObjEndDepth_Valid & " "
            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            sqlComm.Parameters.AddWithValue("@objID", If(ObjID, ""))

            Dim sqlReader As SqlClient.SqlDataReader = sqlComm.ExecuteReader()
            ' Only the first matching row is read.
            If sqlReader.HasRows Then
                ' Process the Row
                sqlReader.Read()

                If IsDBNull(sqlReader("DataPoints")) = True Then
                    Return Nothing
                End If

                ' An empty DataPoints string skips deserialization below, so oList stays Nothing.
                strObj = sqlReader("DataPoints")
            Else
                Return Nothing
            End If
            '------------------------------------------------------------------------
            If bTesting = True Then GetTimeSpan(TestTime, "Select DataPoints")
            '------------------------------------------------------------------------

            If strObj <> "" Then
                oList = JsonConvert.DeserializeObject(Of List(Of clsQuickSurvey))(strObj)
            End If

            Return oList

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "SaveClsQuickSurveyToDB")
            End If

        Finally
            If sqlComm IsNot Nothing Then sqlComm.Dispose()
            sqlConn.Close()
            sqlConn = Nothing
            '------------------------------------------------------------------------
            If bTesting = True Then GetTimeSpan(TestTime, "GetataPointsFromDB")
            '------------------------------------------------------------------------
        End Try

    End Function
    ''' <summary>
    ''' Runs only when OPC data reading is on and this instance is the collector. It reloads the
    ''' stored row for the interval of the newest history point, merges the newer history points
    ''' into it and saves the result. Because the save replaces the whole row, merging with what is
    ''' stored keeps points already in the database.
    ''' </summary>
    Public Sub OnTimerOPCServerThread(source As Object, e As System.Timers.ElapsedEventArgs)

        Try

            If ReadOPCData = False Then
                Exit Sub
            End If

            If IamCollecter = False Then
                Exit Sub
            End If
            '' Always get latest survey here for the lastes info
            '' check length and then insert all points again in case 
            '' two computers processing at same time. Just need replace points
            '' so simply get points from DB and resave it again 

            If QuickSurveyCalculator.HistoryVirtSurveys.Count > 0 Then
                Dim SurveysToSave As List(Of clsQuickSurvey)
                ' The interval is chosen from the MD of the last history point, using the same
                ' interval size the save uses.
                Dim tempVirtSurveys As List(Of clsQuickSurvey) = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).MD, DepthInterval_NavDataPoints)

                Dim basepoint As Double = -9999.95
                If tempVirtSurveys IsNot Nothing AndAlso tempVirtSurveys.Count > 0 Then

                    ' Get last MD in tempsurvey of DB
                    basepoint = tempVirtSurveys(tempVirtSurveys.Count - 1).MD
                    ' Find all survey points from value based on base point
                    For i As Integer = 0 To QuickSurveyCalculator.HistoryVirtSurveys.Count - 1
                        ' History points are appended after the stored ones only if they are
                        ' deeper than the last stored MD. For example, a stored list ending at
                        ' 1250.3 and history points at 1249, 1251 and 1260 gives the stored list
                        ' plus 1251 and 1260.
                        If QuickSurveyCalculator.HistoryVirtSurveys(i).MD > basepoint Then
                            Dim cars As clsQuickSurvey = QuickSurveyCalculator.HistoryVirtSurveys(i)
                            tempVirtSurveys.Add(cars)
                        End If
                    Next
                    ' The merged list is saved without filtering. When a point was appended, its
                    ' last item is the last history point, so the save resolves to the same
                    ' interval that was read.
                    SurveysToSave = tempVirtSurveys
                Else
                    ' FilterPts is set True at the save below, so when the database holds
                    ' nothing for this interval, only the history points inside the interval
                    ' of its last point are stored.
                    SurveysToSave = QuickSurveyCalculator.HistoryVirtSurveys
                End If

                ' Save records to Table[NavDataPoints] in Database
                If SurveysToSave IsNot Nothing AndAlso SurveysToSave.Count > 0 Then
                    Dim iCount As Integer = SurveysToSave.Count
                    ' The third argument is True only when the history list itself is passed, by
                    ' reference comparison, which turns on interval filtering; the save filters
                    ' its own list, so the history is left unchanged.
                    SaveClsQuickSurveyToDB(SurveysToSave, SurveysToSave(iCount - 1).MD, SurveysToSave Is QuickSurveyCalculator.HistoryVirtSurveys)
                End If

            End If


        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "OnTimerOPCServerThread")

        Finally

        End Try

    End Sub
    ''' <summary>
    ''' The thread only builds and starts the timer and then ends; Elapsed events run on thread-pool
    ''' threads, not on this thread or the UI thread.
    ''' </summary>
    Public Sub RunThread()
        TestThread = New Thread(AddressOf ProcessingTimeLog)
        TestThread.Start()
    End Sub
    Public Sub ProcessingTimeLog()
        ' Ticks every 1000 ms into OnTimer1ThreadEvent.
        Timer1Thread = New System.Timers.Timer(1000)
        AddHandler Timer1Thread.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf OnTimer1ThreadEvent)
        StartTimer1Thread()
    End Sub
    Public Sub StopTimer1Thread()
        If Timer1Thread IsNot Nothing Then
            Timer1Thread.Stop()
            Timer1Thread.Enabled = False
        End If
    End Sub

    Public Sub StartTimer1Thread()
        If Timer1Thread IsNot Nothing Then
            Timer1Thread.Enabled = True
            ' intTimer1Thread is reset to 50 every time the timer is started.
            intTimer1Thread = 50
            Timer1Thread.Start()
        End If
    End Sub
    Public Sub StopTimerWS2Thread()
        If TimerWS2 IsNot Nothing Then
            TimerWS2.Stop()
            TimerWS2.Enabled = False
        End If
    End Sub

    Public Sub StartTimerWS2Thread()
        If TimerWS2 IsNot Nothing Then
            TimerWS2.Enabled = True
            TimerWS2.Start()
        End If
    End Sub

    ''' <summary>
    ''' On each tick, tries to open WS2Connection while it is not open, and stops TimerWS2 once it
    ''' is, so the retries end after the first success. A failed Open is logged and the timer is
    ''' left running, so the next tick tries again. Ticks are ignored while data is initializing.
    ''' </summary>
    Public Sub OnTimerws2ThreadEvent(source As Object, e As System.Timers.ElapsedEventArgs)

        If IsInitializingData = True Then Exit Sub
        Try

            If WS2Connection IsNot Nothing AndAlso WS2Connection.State <> ConnectionState.Open Then
                ' LoopTimer14 is incremented before Open, so failed attempts are counted too.
                LoopTimer14 = LoopTimer14 + 1
                WS2Connection.Open()
            End If

            ' Stop Timer if Opened
            If WS2Connection IsNot Nothing AndAlso WS2Connection.State = ConnectionState.Open Then
                StopTimerWS2Thread()
            End If

        Catch ex As Exception
            LogException(ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern as RunThread: the thread creates and starts the message timers,
    ''' then ends.
    ''' </summary>
    Public Sub CreateThreadForMessages()
        ThreadMessages = New Thread(AddressOf InitializeTimersForMessages)
        ThreadMessages.Start()
    End Sub
    ''' <summary>
    ''' The chat, remarks and bit-rotation timers are always created. The 24-hour time-log timer is
    ''' created only for RTViewer and the active-DD timer only for NAV. Timer_TimeLogCsvAllDays is
    ''' not created here, so start and stop act on it only if it is already set.
    ''' </summary>
    Public Sub InitializeTimersForMessages()

        ' Initialize
        Timer_Chat = New System.Timers.Timer(1000) '1 seconds
        AddHandler Timer_Chat.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf Timer_Chat_Elapsed)

        Timer_Remarks = New System.Timers.Timer(9333) '10 seconds
        AddHandler Timer_Remarks.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf Timer_Remarks_Elapsed)

        Timer_RotateBit = New System.Timers.Timer(100) '0.1 seconds
        AddHandler Timer_RotateBit.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf Timer_RotateBit_Elapsed)

        If intViewer = TypeUsage.RTViewer Then
            Timer_TimeLog24hours = New System.Timers.Timer(60000) '60 seconds
            AddHandler Timer_TimeLog24hours.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf Timer_TimeLog24hours_Elapsed)
        End If

        If intViewer = TypeUsage.NAV Then
            Timer_GetActiveDD = New System.Timers.Timer(1000) '1 seconds
            AddHandler Timer_GetActiveDD.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf Timer_GetActiveDD_Elapsed)

        End If

        ' Start Timers
        StartTimersForMessages()


    End Sub
    ''' <summary>
    ''' Each timer is checked for Nothing because which timers exist depends on the viewer type.
    ''' </summary>
    Public Sub StopTimersForMessages()
        Try
            If Timer_Chat IsNot Nothing Then
                Timer_Chat.Stop()
                Timer_Chat.Enabled = False
            End If

            If Timer_Remarks IsNot Nothing Then
                Timer_Remarks.Stop()
                Timer_Remarks.Enabled = False
            End If

            If Timer_RotateBit IsNot Nothing Then
                Timer_RotateBit.Stop()
                Timer_RotateBit.Enabled = False
            End If

            If Timer_TimeLog24hours IsNot Nothing Then
                Timer_TimeLog24hours.Stop()
                Timer_TimeLog24hours.Enabled = False
            End If

            If Timer_TimeLogCsvAllDays IsNot Nothing Then
                Timer_TimeLogCsvAllDays.Stop()
                Timer_TimeLogCsvAllDays.Enabled = False
            End If

            If Timer_GetActiveDD IsNot Nothing Then
                Timer_GetActiveDD.Stop()
                Timer_GetActiveDD.Enabled = False
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "StopTimersForMessages")
        End Try
    End Sub
    Public Sub StartTimersForMessages()
        Try
            If Timer_Chat IsNot Nothing Then
                Timer_Chat.Enabled = True
                Timer_Chat.Start()
            End If

            If Timer_Remarks IsNot Nothing Then
                Timer_Remarks.Enabled = True
                Timer_Remarks.Start()
            End If

            If Timer_RotateBit IsNot Nothing Then
                Timer_RotateBit.Enabled = True
                Timer_RotateBit.Start()
            End If

            If Timer_TimeLog24hours IsNot Nothing Then
                Timer_TimeLog24hours.Enabled = True
                Timer_TimeLog24hours.Start()
            End If

            If Timer_TimeLogCsvAllDays IsNot Nothing Then
                Timer_TimeLogCsvAllDays.Enabled = True
                Timer_TimeLogCsvAllDays.Start()
            End If

            ' The active-DD timer is started only in NAV mode, even if the field already holds a
            ' timer.
            If intViewer = TypeUsage.NAV Then
                If Timer_GetActiveDD IsNot Nothing Then
                    Timer_GetActiveDD.Enabled = True
                    Timer_GetActiveDD.Start()
                End If
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "StartTimersForMessages")
        End Try
    End Sub

    ''' <summary>
    ''' Syncs one trajectory in stages. It reads the stored WITSML XML from TblTrajectory, fetches
    ''' the same trajectory from the server and saves the server copy when needed. It then writes
    ''' the XML to a file and, in NAV mode without OPC reading, starts survey analysis for any new
    ''' depth. Each stage has its own Try, so a failure in one still lets the next run. Nothing
    ''' happens if FolderRTJob does not exist.
    ''' </summary>
    Public Sub CheckTrajectory(ByVal trajUID As String)

        If IO.Directory.Exists(FolderRTJob) = False Then
            Exit Sub
        End If

        Dim strXML As String = ""
        Dim isExistedTraj As Boolean = False
        Dim hasXML As Boolean = False
        Dim isNewData As Boolean = False
        Dim canSaveToXML As Boolean = False

        If IO.Directory.Exists(FolderRTJob & "\Trajectorys") = False Then
            IO.Directory.CreateDirectory(FolderRTJob & "\Trajectorys")
        End If
        Dim FullPathXMLFile As String = FolderRTJob & "\Trajectorys\" & trajUID & ".xml"

        Dim result As Integer = -1
        Dim oldStationCount As Integer = 0
        ' These sentinels sit below any real depth, so a trajectory with no stored stations treats
        ' any server depth as deeper.
        Dim oldMaxMD As Double = -99999.99999
        Dim newStationCount As Integer = 0
        Dim newMaxMD As Double = -99999.99999

        Dim sqlConn As New SqlClient.SqlConnection(RTConnect)
        Try
            ' Check localDB
            Dim strSQL As String = "SELECT * " & _
                                   "FROM TblTrajectory " & _
                                   "WHERE ID = @ID " & _
                                   "AND wbUID = @wbUID " & _
                                   "AND trajUID = @trajUID"
            OpenSQL_Connection(sqlConn)
            Dim sqlCmd As New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            sqlCmd.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
            sqlCmd.Parameters.AddWithValue("@trajUID", If(trajUID, ""))
            Dim reader As SqlClient.SqlDataReader = sqlCmd.ExecuteReader
            If reader.HasRows Then
                reader.Read()
                isExistedTraj = True

                If IsDBNull(reader("strXML")) Then
                    hasXML = False
                Else
                    hasXML = True

                    strXML = reader("strXML")
                    Dim objTrajectory As WITSML_1_3_1_1.obj_trajectorys = Nothing
                    ' Only text containing an XML declaration is parsed; otherwise the old count
                    ' stays 0 and the old depth stays at the sentinel, so the server copy counts
                    ' as new.
                    If strXML <> "" AndAlso strXML.Contains("<?xml version") Then
                        objTrajectory = Program.DeserializeObject(strXML, GetType(WITSML_1_3_1_1.obj_trajectorys))
                    End If

                    If objTrajectory IsNot Nothing AndAlso objTrajectory.trajectory IsNot Nothing AndAlso objTrajectory.trajectory.Count > 0 Then
                        If objTrajectory.trajectory(0).trajectoryStation IsNot Nothing AndAlso objTrajectory.trajectory(0).trajectoryStation.Count > 0 Then

                            oldStationCount = objTrajectory.trajectory(0).trajectoryStation.Count

                            ' The last station is taken as the deepest one.
                            oldMaxMD = objTrajectory.trajectory(0).trajectoryStation(oldStationCount - 1).md.Value
                        End If
                    End If

                End If
            Else
                isExistedTraj = False
                hasXML = False
            End If
            ' The connection is closed before the server call and reopened only if a save is
            ' needed.
            CloseSQL_Connection(sqlConn)

            ' Get trajectorys from Server
            Dim trajOnServer As WITSML_1_3_1_1.obj_trajectorys = GetDataFromServer(curJob.welluid, curJob.wbuid, trajUID, "", "one_trajectory", "")

            If trajOnServer IsNot Nothing AndAlso trajOnServer.trajectory IsNot Nothing AndAlso trajOnServer.trajectory.Count > 0 Then
                If trajOnServer.trajectory(0).trajectoryStation IsNot Nothing AndAlso trajOnServer.trajectory(0).trajectoryStation.Count > 0 Then

                    canSaveToXML = True

                    newStationCount = trajOnServer.trajectory(0).trajectoryStation.Count
                    newMaxMD = trajOnServer.trajectory(0).trajectoryStation(newStationCount - 1).md.Value

                    ' The count and the depth must both grow. Stored 40 stations ending at 2500.0
                    ' against 42 on the server ending at 2560.0 counts as new; 42 stations ending
                    ' at 2500.0 does not.
                    If newStationCount > oldStationCount AndAlso newMaxMD > oldMaxMD Then
                        isNewData = True
                    End If
                End If
            End If

            ' Saves when the server returned stations and either no XML was stored or the server
            ' copy is new; an existing row is updated and a missing one is inserted.
            If canSaveToXML = True AndAlso (hasXML = False OrElse isNewData = True) Then
                ' Save or Update
                strXML = Program.SerializeObject(trajOnServer, GetType(WITSML_1_3_1_1.obj_trajectorys))

                OpenSQL_Connection(sqlConn)

                If isExistedTraj = True Then
                    ' Update XML to TblTrajectory
                    Dim strSQL_Update As String = "UPDATE TblTrajectory " & _
                                                  "SET strXML = @strXML " & _
                                                  "WHERE ID = @ID " & _
                                                  "AND wbUID = @wbUID " & _
                                                  "AND trajUID = @trajUID"
                    Dim sqlCmd_Update As New SqlClient.SqlCommand(strSQL_Update, sqlConn)
                    sqlCmd_Update.Parameters.AddWithValue("@strXML", If(strXML, ""))
                    sqlCmd_Update.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    sqlCmd_Update.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
                    sqlCmd_Update.Parameters.AddWithValue("@trajUID", If(trajUID, ""))
                    result = sqlCmd_Update.ExecuteNonQuery
                Else
                    ' Insert XML to TblTrajectory
                    Dim strSQL_Insert As String = "INSERT INTO TblTrajectory (ID, wbUID, trajUID, strXML) Values (@ID, @wbUID, @trajUID, @strXML)"
                    Dim sqlCmd_Insert As New SqlClient.SqlCommand(strSQL_Insert, sqlConn)
                    sqlCmd_Insert.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    sqlCmd_Insert.Parameters.AddWithValue("@wbUID", curJob.wbuid & " ")
                    sqlCmd_Insert.Parameters.AddWithValue("@trajUID", If(trajUID, ""))
                    sqlCmd_Insert.Parameters.AddWithValue("@strXML", If(strXML, ""))
                    result = sqlCmd_Insert.ExecuteNonQuery
                End If
            End If

        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(sqlConn)

            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ChecksTrajectory")
        Finally
            CloseSQL_Connection(sqlConn)
        End Try

        Try
            ' Write XML to file
            If strXML <> "" Then
                ' Overwrites the file with strXML, which holds either the newly serialized server
                ' copy or the stored XML unchanged; if both are absent, strXML stays empty and no
                ' file is written.
                Using writer As New IO.StreamWriter(FullPathXMLFile, False)
                    writer.Write(strXML)
                    writer.Close()
                End Using
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show("Failed to write trajectorys into file." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "CheckTrajectory")
        End Try

        Try
            ' GetTieInFromOPCTest is set before the checks below, so it stays set even when the
            ' method leaves early.
            If intViewer = TypeUsage.NAV AndAlso ReadOPCData = False Then
                GetTieInFromOPCTest = True

                'Run if connect to server
                If indexWorkCurve = -1 OrElse CurXSurveys(indexWorkCurve).XSurvey.Count < 2 Then
                    ' Leaves the whole method, not just this Try, when there is no working curve
                    ' or it has fewer than two points.
                    Exit Sub
                End If

                ' Get the last MD of the working curve
                Dim maxTrajMD As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD

                Dim MaxEndSurveyNav As Double = -9999.95
                If frm3D.RTDataSet.NavSurveysAnalysis.Rows.Count > 0 Then
                    ' Finds the deepest EndSurvey across all analysis rows; a null EndSurvey makes
                    ' CDbl throw, and the Catch logs it.
                    For irownav As Integer = frm3D.RTDataSet.NavSurveysAnalysis.Rows.Count - 1 To 0 Step -1
                        MaxEndSurveyNav = Math.Max(CDbl(frm3D.RTDataSet.NavSurveysAnalysis.Rows(irownav)("EndSurvey")), MaxEndSurveyNav)
                    Next

                End If

                ' If the sentinel is still there, no analysis rows exist, so analysis starts from
                ' the first point of the working curve.
                If MaxEndSurveyNav = -9999.95 Then
                    MaxEndSurveyNav = CurXSurveys(indexWorkCurve).XSurvey(0).MD
                End If

                ' For example, analysis reaching 2400 and a working curve ending at 2460 starts
                ' analysis from 2400 to 2460; a curve ending at or above 2400 does nothing.
                Dim maxSurveys_N As Double = MaxEndSurveyNav
                ' Process here if have new Trajectorys data
                If maxTrajMD <= maxSurveys_N Then
                    Exit Sub
                End If

                frm3D.CreateThreadToGetSurveysAnalyis(maxSurveys_N, maxTrajMD)
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show("GetTieInFromOPCTest = True" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "CheckTrajectory")
        End Try

    End Sub

    ''' <summary>
    ''' Triggers NAV survey analysis once. The range starts at the value from
    ''' GetMaxStartSurveyinNAVSurveysAnalysis, or at the working curve's first MD when that value is
    ''' DBNull, and ends at the curve's last MD. GetSurveysAnalysisForOPCData records that the
    ''' trigger has run, and ProcessingOPCData turns away calls while one is in progress. An error
    ''' clears the first flag so that a later call retries.
    ''' </summary>
    Public Sub ProcessSurveysAnalysisForOPCData()
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If
        If GetSurveysAnalysisForOPCData = True Then
            Exit Sub
        End If
        If ProcessingOPCData = True Then
            Exit Sub
        End If

        Try
            ProcessingOPCData = True
            'Run if connect to server
            If indexWorkCurve <> -1 AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count >= 2 Then

                Dim objNavSurveysAnalysis9999 As Object = NAV_Module.GetMaxStartSurveyinNAVSurveysAnalysis()

                Dim MinStartSurvey As Double = 0.0
                If IsDBNull(objNavSurveysAnalysis9999) = False Then
                    MinStartSurvey = objNavSurveysAnalysis9999

                Else
                    ' No record in Nav surveysAnalysis so get from first point of CurXSurvey
                    MinStartSurvey = CurXSurveys(indexWorkCurve).XSurvey(0).MD
                End If

                Dim MaxEndSurvey As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD

                ' Skips when the two depths are within 0.01 of each other; the done flag is still
                ' set, so this does not run again.
                If (Math.Abs(MinStartSurvey - MaxEndSurvey) > 0.01) Then
                    frm3D.CreateThreadToGetSurveysAnalyis(MinStartSurvey, MaxEndSurvey)
                End If
            End If

            ' Set even when no analysis was started, for example when the working curve has fewer
            ' than two points.
            GetSurveysAnalysisForOPCData = True


        Catch ex As Exception
            LogException(ex)
            GetSurveysAnalysisForOPCData = False

        Finally
            ProcessingOPCData = False
        End Try


    End Sub
    ''' <summary>
    ''' Skipped while data is initializing; otherwise it fetches messages through frm3D on each
    ''' tick.
    ''' </summary>
    Public Sub Timer_Chat_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If IsInitializingData = True Then Exit Sub
        Try

            ' Only chat messages are fetched here; the first run gets all messages
            If FirstTimeRunGetMessages = True Then
                ' The flag is cleared before the call, so if GetAllMessages fails, later ticks
                ' fetch chat messages only rather than retrying the full load.
                FirstTimeRunGetMessages = False
                frm3D.GetAllMessages()
            Else
                frm3D.GetMessages(" AND MSType = 'Chat' ")
            End If


        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Timer_Chat_Elapsed")
        Finally

        End Try

    End Sub

End Module
