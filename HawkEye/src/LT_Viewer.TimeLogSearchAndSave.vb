' Reads a job's chat messages from a SQL Server table into a shared array, fetches wellbore
' message comments and time logs through GetDataFromServer, and pages time log data day by day
' into per-day XML files. Playback setup resets shared depth and index state, calls
' SearchTimeLog_New to set maxTimeLog, then loads the newest surveys of the first trajectory.
' GetValidRow and GetValidRow_New scan comma-separated log rows for the last one at or before
' currentTime. They share FoundIndTimeLog and ChangeFileTimeLog, so a later call resumes where the
' last one stopped unless a rescan was flagged. SumTFO accumulates depth-weighted unit vectors in
' AvgVect and DMD, and ResetTFO clears them before a new series.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Math
Imports System.Globalization
Imports System.Threading
Imports WITSML_1_3_1_1


Partial Module LT_Viewer

    ''' <summary>
    ''' Starting page limit per day in GetAndSaveTimeLog. While MaxLoop still equals it, the limit
    ''' has not yet been re-estimated from page sizes.
    ''' </summary>
    Public Const MaxLoopNum As Integer = 500

    ''' <summary>
    ''' Fills arrLogComments with the job's Chat messages for the 24 hours from InputDate, oldest
    ''' first. Row layout (second index = row): 0 local time text, 1 type, 2 content, 3 sender, 4
    ''' seconds since local midnight, 5 short time text.
    ''' </summary>
    Public Sub GetMessagesForLogViewer(ByVal InputDate As Date)
        Dim cnRTOpen As New System.Data.SqlClient.SqlConnection(RTConnect)
        Dim strSQL As String

        ' The query window is sent in UTC, and each read MSTime is turned back to local time with
        ' ToLocalTime below.
        Dim getFromDate As Date = InputDate.ToUniversalTime
        Dim getToDate As Date = InputDate.AddDays(1).ToUniversalTime

        Try
            ' Clears earlier contents and makes room for rows 0 to 1000. A 1002nd row raises an
            ' exception that goes to Catch, so the trimming ReDim below is skipped and the array
            ' keeps its full size.
            ReDim arrLogComments(5, 1000)
            OpenSQL_Connection(cnRTOpen)

            ' Style 126 parses the ISO 8601 text built by the format strings below. The upper
            ' bound is exclusive, so a message exactly at the next day's start belongs to the next
            ' day.
            strSQL = "SELECT * FROM tblMessage WHERE ID = @ID AND MSType = 'Chat' AND MSTime >= CONVERT(DATETIME, @FromDate, 126) AND MSTime <  CONVERT(DATETIME, @ToDate, 126) ORDER BY MSTime ASC"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cnRTOpen)
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            cmd.Parameters.AddWithValue("@FromDate", Format(getFromDate, "yyyy-MM-dd""T""HH:mm:ss.FFF"))
            cmd.Parameters.AddWithValue("@ToDate", Format(getToDate, "yyyy-MM-dd""T""HH:mm:ss.FFF"))
            Dim dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader
            ' Index of the last filled row; it stays -1 when the reader returns nothing.
            Dim i As Integer = -1

            If dataReader.HasRows = True Then
                Do While dataReader.Read()
                    i += 1
                    If IsDBNull(dataReader("MSTime")) Then
                        arrLogComments(0, i) = ""
                        arrLogComments(4, i) = ""
                        arrLogComments(2, i) = ""
                    Else
                        Dim dtTemp As Date = CDate(dataReader("MSTime")).ToLocalTime
                        arrLogComments(0, i) = Format(dtTemp, "yyyy-MM-dd HH:mm:ss")
                        ' Seconds since local midnight, e.g. 14:05:09 gives 14*3600 + 5*60 + 9 =
                        ' 50709.
                        arrLogComments(4, i) = dtTemp.Hour * 3600 + dtTemp.Minute * 60 + dtTemp.Second
                        arrLogComments(5, i) = dtTemp.ToShortTimeString
                    End If
                    If IsDBNull(dataReader("MSType")) Then
                        arrLogComments(1, i) = ""
                    Else
                        arrLogComments(1, i) = dataReader("MSType")
                    End If
                    If IsDBNull(dataReader("Content")) Then
                        arrLogComments(2, i) = ""
                    Else
                        arrLogComments(2, i) = dataReader("Content")
                    End If
                    If IsDBNull(dataReader("Sender")) Then
                        arrLogComments(3, i) = ""
                    Else
                        arrLogComments(3, i) = dataReader("Sender")
                    End If

                Loop
            End If
            ' ReDim Preserve can resize only the last dimension, which is why rows sit in the
            ' second index. With no rows, the array keeps 1001 empty columns.
            If i >= 0 Then
                ReDim Preserve arrLogComments(5, i)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(cnRTOpen)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetMessagesForLogViewer")
        Finally
            CloseSQL_Connection(cnRTOpen)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Content of the first tblMessage row for the current job and sets HaveMessageData
    ''' by whether any row exists. The query has no ORDER BY, so the server decides which row comes
    ''' first. The function has no As clause, so it returns Object. It yields "" for no rows, a null
    ''' Content or an error.
    ''' </summary>
    Public Function GetMessagesFromDB()
        Dim str As String

        Dim str1 As String
        Dim dstart As Date = Now
        Dim i As Integer = -1

        str1 = ""

        Dim cnRTOpen As New System.Data.SqlClient.SqlConnection(RTConnect)

        Dim strSQL As String
        Try

            OpenSQL_Connection(cnRTOpen)
            strSQL = "SELECT * FROM tblMessage WHERE ID = @ID"

            Dim cmd As New SqlClient.SqlCommand(strSQL, cnRTOpen)
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            Dim dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader
            If dataReader.HasRows = True Then
                dataReader.Read()
                HaveMessageData = True
                If IsDBNull(dataReader("Content")) Then
                    str1 = ""
                Else
                    str1 = dataReader("Content")
                End If
            Else
                HaveMessageData = False
                ' A Return inside Try still runs Finally, so the connection is closed on every
                ' path.
                Return ""
            End If

            Return str1
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(cnRTOpen)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetMessagesFromDB")
            Return ""
        Finally
            CloseSQL_Connection(cnRTOpen)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the message wellbore from the server and returns its commonData comments with CDATA
    ''' markers removed, e.g. "&lt;![CDATA[hi]]&gt;" becomes "hi". It returns "" when any level of
    ''' the response is missing.
    ''' </summary>
    Public Function CheckMessages_Wellbore() As String
        Dim str As String = ""
        Dim obj5 As obj_wellbores
        Dim obj4 As obj_wellbore
        obj5 = GetDataFromServer(curJob.welluid, WellboreUid_Message, "", "", "wellboreMessages", "")
        If Not obj5 Is Nothing AndAlso Not obj5.wellbore Is Nothing AndAlso obj5.wellbore.Count > 0 AndAlso obj5.wellbore(0).commonData IsNot Nothing Then
            If obj5.wellbore(0).commonData.comments IsNot Nothing Then
                Dim str1 As String = obj5.wellbore(0).commonData.comments
                Dim str3 As String
                If str1 <> "" Then
                    str3 = str1
                    Dim d1 As Date = Now
                    str = str1.Replace("<![CDATA[", "")
                    str = str.Replace("]]>", "")
                    Dim a As String = "TEst"
                End If
            End If
        End If

        Return str
    End Function

    ''' <summary>
    ''' Outside playback mode this runs only against the local server, with currentTime starting at
    ''' startDateTimeForLocalServer; otherwise it returns with nothing changed. Finally resets
    ''' IsInitializingData even when a step fails.
    ''' </summary>
    Public Sub InitializePlaybackMode()
        Dim i As Integer
        Dim obj As obj_trajectorys
        If Not IsPlaybackMode Then
            If UseLocalServer_RT Then
                WellDemoTime = startDateTimeForLocalServer
                currentTime = WellDemoTime
            Else
                Exit Sub
            End If
        End If
        IsInitializingData = True
        blnUpdateTimeLog = False
        blnUpdateTrajectory = False

        Try
            ReDim arrTraj(5, 100)


            PreviousHoleDepth = -9999.95
            PreviousBitDepth = -9999.95

            ' With this flag set, the next GetValidRow call scans from row 0 and clears
            ' FoundIndTimeLog.
            ChangeFileTimeLog = True
            TimeLogIndexFile = 0
            PreviousStationInd = 0
            StationIndex = 0
            EndSearchLog = False

            SearchTimeLog_New()
            ' Uses the first CurXSurveys entry (index 1) and its first trajectory. A failure here
            ' or in the two calls below is logged by Catch and not rethrown.
            obj = GetDataFromServer(curJob.welluid, CurXSurveys(1).WellboreUid, CurXSurveys(1).TrajUid, "", "one_trajectory", "")
            SearchLastDepth(1, obj)
            LoadNewestSurveysForTraj(1, obj.trajectory(0), True)
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            IsInitializingData = False
        End Try

    End Sub

    ''' <summary>
    ''' Returns the index of the last row at or before currentTime. When log4 is Nothing, only the
    ''' rescan flag is set; that path has no Return, so the result is 0.
    ''' </summary>
    Public Function GetValidRow_New(ByVal log4 As obj_logs) As Integer
        Dim i As Integer
        Dim logDate As DateTime

        If log4 Is Nothing Then
            ChangeFileTimeLog = True
        Else
            ' With no row later than currentTime (the query's window ends there) the last row is the one.
            Dim myVR As Integer = log4.log(0).logData.Count - 1
            Dim IACurrentTime As DateTime
            Dim MyCultureInfo As CultureInfo
            MyCultureInfo = New CultureInfo("en-US")

            Dim startRow As Integer = 0
            ' Unless a rescan is flagged, the scan resumes at the row found last time. This relies
            ' on currentTime not moving back between calls on the same data. After a flagged
            ' rescan, the search starts at row 0 and the flag is cleared.
            If Not ChangeFileTimeLog Then
                If FoundIndTimeLog >= 0 Then
                    startRow = FoundIndTimeLog
                Else
                    startRow = 0
                End If
            Else
                startRow = 0
                FoundIndTimeLog = -1
                ChangeFileTimeLog = False
            End If
            For i = startRow To log4.log(0).logData.Count - 1
                Dim data4 As String = log4.log(0).logData(i)
                Dim arr4() As String = log4.log(0).logData(i).Split(",")
                ' The first column is parsed with en-US rules, so numeric dates are read month
                ' first whatever the thread culture.
                logDate = Convert.ToDateTime(arr4(0), MyCultureInfo)
                If logDate > currentTime Then
                    ' Returns the last row at or before currentTime. For rows at 10:00, 10:01 and
                    ' 10:02 with currentTime 10:01:30, the result is 1. It is -1 when the first
                    ' row is already later, and that sets a rescan.
                    myVR = i - 1
                    FoundIndTimeLog = myVR
                    Exit For
                End If
                data4 = ""
            Next
            If myVR < 0 Then
                ChangeFileTimeLog = True
            End If
            Return myVR
        End If
    End Function

    ''' <summary>
    ''' Same scan as GetValidRow_New, but the default result is -1. A log whose rows are all at or
    ''' before currentTime, or missing data, moves TimeLogIndexFile on and flags a rescan. For
    ''' example, rows at 10:00 and 10:01 with currentTime 10:05 give -1.
    ''' </summary>
    Public Function GetValidRow(ByVal log4 As obj_logs) As Integer
        Dim i As Integer
        Dim logDate As DateTime

        If log4 Is Nothing OrElse log4.log Is Nothing OrElse log4.log.Count = 0 OrElse log4.log(0).logData Is Nothing Then
            ' TimeLogIndexFile stops at maxIndexFile, and at that cap the rescan flag is left
            ' unchanged. This path has no Return, so the result is 0.
            If TimeLogIndexFile < maxIndexFile Then
                TimeLogIndexFile += 1
                ChangeFileTimeLog = True
            End If
        Else
            Dim myVR As Integer = -1
            Dim IACurrentTime As DateTime
            Dim MyCultureInfo As CultureInfo
            MyCultureInfo = New CultureInfo("en-US")

            Dim startRow As Integer = 0
            If Not ChangeFileTimeLog Then
                If FoundIndTimeLog >= 0 Then
                    startRow = FoundIndTimeLog
                Else
                    startRow = 0
                End If
            Else
                startRow = 0
                FoundIndTimeLog = -1
                ChangeFileTimeLog = False
            End If
            For i = startRow To log4.log(0).logData.Count - 1
                Dim data4 As String = log4.log(0).logData(i)
                Dim arr4() As String = log4.log(0).logData(i).Split(",")
                logDate = Convert.ToDateTime(arr4(0), MyCultureInfo)
                If logDate > currentTime Then
                    myVR = i - 1
                    FoundIndTimeLog = myVR
                    Exit For
                End If
                data4 = ""
            Next
            If myVR < 0 Then
                TimeLogIndexFile = TimeLogIndexFile + 1
                ChangeFileTimeLog = True
            End If

            Return myVR
        End If
    End Function

    ''' <summary>
    ''' Requests the time log header without data, starting at currentTime, and sets maxTimeLog to
    ''' the log's end index in local time. maxTimeLog is unchanged when nothing comes back.
    ''' </summary>
    Public Sub SearchTimeLog_New()
        Dim i1 As Integer = 0, i4 As Integer
        Dim strTime As String
        ' The literal Z marks UTC, but currentTime is formatted as it stands, with no conversion.
        strTime = Format(currentTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
        Dim log4 As obj_logs = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, strTime, "GetLog_StartTime_NoLogData", "")
        If Not log4 Is Nothing Then
            If Not log4.log Is Nothing AndAlso log4.log.Count > 0 Then
                maxTimeLog = log4.log(0).endDateTimeIndex.ToLocalTime
            End If
        End If



    End Sub

    ''' <summary>
    ''' Sets maxTimeLog from the last row returned, then repeats the request through GetValidRow
    ''' until a row at or before currentTime is found. It stops after at most maxIndexFile + 1
    ''' requests; for example, maxIndexFile 3 allows 4.
    ''' </summary>
    Public Sub SearchTimeLog()
        Dim i1 As Integer = 0, i4 As Integer
        Dim strTime As String
        strTime = Format(currentTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")

        ' TimeLogIndexFile is held at maxIndexFile for the first request and reset to 0 before the
        ' search loop.
        TimeLogIndexFile = maxIndexFile
        Dim log4 As obj_logs = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, strTime, "GetLog_StartTime", "")
        If Not log4 Is Nothing AndAlso Not log4.log Is Nothing AndAlso log4.log.Count > 0 AndAlso Not log4.log(0).logData Is Nothing AndAlso log4.log(0).logData.Count > 0 Then
            Dim arr4() As String = log4.log(0).logData(log4.log(0).logData.Count - 1).Split(",")
            maxTimeLog = Convert.ToDateTime(arr4(0), MyCultureInfo)
        End If
        TimeLogIndexFile = 0
        Do
            i1 += 1
            log4 = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, strTime, "GetLog_StartTime", "")
            GetValidRow(log4)

            If i1 > maxIndexFile Then
                Exit Do
            End If
        Loop While FoundIndTimeLog < 0

        i4 = FoundIndTimeLog

    End Sub

    ''' <summary>
    ''' Clears the module-level DMD and AvgVect. SumTFO's ByRef AvgVect parameter shadows the module
    ''' vector, so callers pass the vector in.
    ''' </summary>
    Public Sub ResetTFO()
        DMD = 0
        AvgVect.x = 0 : AvgVect.y = 0 : AvgVect.z = 0
    End Sub


    ''' <summary>
    ''' Turns tfo degrees into a unit vector (sine as x, cosine as y), adds it to AvgVect scaled by
    ''' MD, and returns the sum's angle in degrees. For example, 90 with MD 1 and then 0 with MD 1
    ''' give AvgVect (1,1), so the result is 45. tfoS.z is never set, so it stays 0 and the sum's z
    ''' is unchanged.
    ''' </summary>
    Public Function SumTFO(ByVal tfo As Double, ByVal MD As Single, ByRef AvgVect As DxVBLibA.D3DVECTOR) As Double
        Dim tfoC, tfoS As DxVBLibA.D3DVECTOR

        ' Maps negative angles into 0 to 360; sine and cosine give the same values either way.
        If tfo < 0 Then tfo += 360
        tfoS.x = Math.Sin(tfo * (PI / 180))
        tfoS.y = Math.Cos(tfo * (PI / 180))
        VectorAddAndScale(AvgVect, 1, AvgVect, MD, tfoS)
        DMD += MD
        ' Atan2(x, y) measures from the y axis, matching the input convention. The result lies in
        ' -180 to 180, so 270 returns -90.
        Return Atan2(AvgVect.x, AvgVect.y) / (PI / 180)

    End Function

    ''' <summary>
    ''' DEST = S1*V1 + S2*V2 component-wise. V1 and V2 are ByVal copies, so DEST may be the same
    ''' variable as V1, as in SumTFO.
    ''' </summary>
    Public Sub VectorAddAndScale(ByRef DEST As DxVBLibA.D3DVECTOR, ByVal S1 As Single, ByVal V1 As DxVBLibA.D3DVECTOR, ByVal S2 As Single, ByVal V2 As DxVBLibA.D3DVECTOR)

        DEST.x = S1 * V1.x + S2 * V2.x
        DEST.y = S1 * V1.y + S2 * V2.y
        DEST.z = S1 * V1.z + S2 * V2.z

    End Sub


    ''' <summary>
    ''' Runs CheckAllTblLogDetail on a new STA thread with an array of start date, end date,
    ''' wellbore uid, log uid and True. While an earlier reload thread is alive, the call returns at
    ''' once, so overlapping requests are dropped, not queued.
    ''' </summary>
    Public Sub ReloadLogDataForDates(ByVal StartDate As Date, ByVal EndDate As Date, ByVal loguid As String)
        Try
            If Not ThreadForceReload Is Nothing AndAlso ThreadForceReload.IsAlive Then Exit Sub
            ThreadForceReload = Nothing
            Dim arrObj(4) As Object
            arrObj(0) = StartDate
            arrObj(1) = EndDate
            arrObj(2) = curJob.wbuid
            arrObj(3) = loguid
            arrObj(4) = True
            ThreadForceReload = New Thread(AddressOf CheckAllTblLogDetail)
            ' en-US culture fixes month-first date text on that thread whatever the user settings.
            ThreadForceReload.CurrentCulture = New CultureInfo("en-US", True)
            ThreadForceReload.SetApartmentState(ApartmentState.STA)
            ThreadForceReload.Start(arrObj)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReloadLogDataForDates")
        End Try
    End Sub

    ''' <summary>
    ''' strInput holds wellbore uid, log uid, request type, start date and end date. For each day in
    ''' the range it pages the log from the server, joins the rows into the first page's object and
    ''' serializes it. It can also write a day file and show the result in frmGetTimeLog. It returns
    ''' the serialized XML of the last day that had data, and EndValue holds the last index time
    ''' read.
    ''' </summary>
    Public Function GetAndSaveTimeLog(ByVal strInput() As Object, ByRef HasFullData As Boolean, ByVal WriteDataToFile As Boolean, ByRef EndValue As String) As String
        HasFullData = False

        ' A start date in year 1000 means no range: it returns "" with HasFullData False.
        If CDate(strInput(3)).Year = 1000 Then
            Return ""
        End If
        Dim TimeLog As String = ""
        Dim wbuid As String = CStr(strInput(0))
        Dim loguid As String = CStr(strInput(1))
        Dim cTypes As String = CStr(strInput(2))
        Dim startDate As Date = CDate(strInput(3))
        Dim endDate As Date = CDate(strInput(4))

        Dim LoopTime As Integer = 0
        Dim count As Integer = 0
        Dim index As Integer = -1
        Dim str As String = ""
        Dim counttime As DateTime = Now
        Dim DoWDebug As Boolean = True
        Dim LogDepthIndex As Integer = -1
        ' Holds up to 500001 rows per day. More rows raise an exception, which Catch turns into
        ' "".
        Dim arrResult(500000) As String

        Try
            Dim calendarTime As DateTime
            Dim log1, log4 As obj_logs
            Dim logDate As DateTime
            Dim startLog4 As Integer = 0
            Dim calDate As DateTime = Nothing

            Dim subFolderTG As String = CheckValidFileName(loguid)
            Dim foldertg As String = FolderRTJob & "\" & subFolderTG

            Dim DeltaLocalTime2 As Double = 0
            If loguid = curJob.timelog2uid Then
                DeltaLocalTime2 = DeltaHours2
            Else
                DeltaLocalTime2 = DeltaHours
            End If
            Try
                'Create new folder, if not exist 
                If Not IO.Directory.Exists(foldertg) Then
                    IO.Directory.CreateDirectory(foldertg)
                End If
                If Not IO.Directory.Exists(foldertg) Then
                    MessageBox.Show("Folder does not exist.")
                End If
            Catch ex As Exception
                MessageBox.Show("Folder does not exist.")
            End Try
            Dim LogData1 As String
            Dim tmpLogData() As String
            Dim intTest As Integer
            Dim LogList As String = ""
            Do
                startLog4 += 1
                LoopTime = 0
                count = 0
                index = -1
                ReDim arrResult(500000)
                calDate = Nothing
                log1 = Nothing
                log4 = Nothing
                ' The day loop starts at midnight of startDate, and each pass moves logDate one
                ' day on at the bottom.
                If startLog4 = 1 Then logDate = New Date(startDate.Year, startDate.Month, startDate.Day)

                ' Midnight is taken as UTC and shifted back by the hour offset. With
                ' DeltaLocalTime2 = 7, the window starts at 17:00Z on the day before logDate.
                Dim fromTime As Date = New Date(logDate.Year, logDate.Month, logDate.Day, 0, 0, 0, 0, DateTimeKind.Utc).AddHours(-DeltaLocalTime2)
                Dim strTime As String = Format(fromTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                Dim endTime As String = ""
                Dim todayUtc As Date = Now.ToUniversalTime.Date
                ' For today's UTC date, the window ends at the current time instead of 23:59:59,
                ' shifted the same way.
                If logDate = todayUtc Then
                    endTime = Format(Now.AddHours(-DeltaLocalTime2).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                Else
                    Dim toTime As Date = New Date(logDate.Year, logDate.Month, logDate.Day, 23, 59, 59, 0, DateTimeKind.Utc).AddHours(-DeltaLocalTime2)
                    endTime = Format(toTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End If

                Dim maxvalue As Double

                ' Each day starts with the default page limit. arrMaxLoop records the sizes of
                ' pages 1 to 5.
                MaxLoop = MaxLoopNum
                ReDim arrMaxLoop(5)

                Do

                    LoopTime += 1

                    calendarTime = Now
                    log4 = GetDataFromServer(curJob.welluid, wbuid, loguid, strTime, cTypes, endTime)

                    Dim validRows As Integer = 0
                    If Not log4 Is Nothing AndAlso Not log4.log Is Nothing AndAlso log4.log.Count > 0 AndAlso Not log4.log(0).logData Is Nothing Then
                        count += 1
                        If LogDepthIndex = -1 AndAlso Not log4.log(0).indexCurve Is Nothing Then
                            ' columnIndex counts from 1, so subtracting 1 gives the split
                            ' position. It is found once per call and reused for later days.
                            LogDepthIndex = log4.log(0).indexCurve.columnIndex - 1
                        End If
                        Dim intLogData As Integer = log4.log(0).logData.Count
                        validRows = intLogData

                        If DoWDebug Then GetInterval("maxlogdata = " & validRows & vbTab & "count = " & count & vbTab & strTime & vbTab & endTime, calendarTime, str)

                        ' A first page of fewer than 10 rows is not appended, so such a day is not
                        ' saved. Every later page is appended, a short one being the day's last rows;
                        ' a page of fewer than 10 rows ends the day's paging below.
                        If validRows >= 10 OrElse (validRows > 0 AndAlso count > 1) Then
                            Dim obj As Object
                            For rowIndex As Integer = 0 To validRows - 1
                                index = index + 1
                                arrResult(index) = log4.log(0).logData(rowIndex)
                            Next

                            obj = log4.log(0).logData(validRows - 1)

                            If Not obj Is Nothing AndAlso obj <> "" Then
                                Dim tmpLastLine As String = obj.ToString
                                Dim arr() As String = tmpLastLine.Split(",")
                                If LogDepthIndex = -1 Then LogDepthIndex = 0
                                If Not arr Is Nothing AndAlso arr.GetUpperBound(0) >= 0 Then
                                    If IsDate(arr(LogDepthIndex)) Then
                                        calDate = GetUtcTime(arr(LogDepthIndex))
                                        ' The next page starts 3 seconds after the page's last
                                        ' row, e.g. a last row at 10:00:00Z gives 10:00:03Z. If
                                        ' that row's index is not a date, strTime stays put and
                                        ' MaxLoop bounds the repeats.
                                        strTime = Format(calDate.AddSeconds(3), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                        EndValue = Format(calDate, "yyyy-MM-dd""T""HH:mm:ss")
                                    End If
                                End If
                            End If


                        End If
                        ' The first page is kept as the template for the day's output; its logData
                        ' is replaced by the joined rows later.
                        If count = 1 Then
                            log1 = log4

                        End If
                        If validRows < 10 Then

                            Exit Do
                        ElseIf validRows > 0 AndAlso count <= arrMaxLoop.GetUpperBound(0) Then
                            If MaxLoop = MaxLoopNum Then arrMaxLoop(count) = validRows
                        End If
                        ' After five recorded pages, the limit becomes seconds per day over the
                        ' largest page plus 20. For example, 1000 rows gives 86400/1000 + 20 =
                        ' 106.4 before it is stored in MaxLoop.
                        If MaxLoop = MaxLoopNum AndAlso count > arrMaxLoop.GetUpperBound(0) Then
                            Dim maxAvgLog As Double = 0
                            For l As Integer = 1 To arrMaxLoop.GetUpperBound(0)
                                maxAvgLog = Math.Max(arrMaxLoop(l), maxAvgLog)
                            Next
                            If maxAvgLog > 0 Then
                                MaxLoop = 24 * 3600 / maxAvgLog + 20
                            End If
                        End If

                    End If
                    ' LoopTime counts every request, empty ones included, so a day never issues
                    ' more than MaxLoop + 1 requests.
                    If LoopTime > MaxLoop Then
                        Exit Do
                    End If
                    ' A null or empty response leaves validRows at 0, which also ends the day's
                    ' paging.
                    If validRows < 10 Then

                        Exit Do
                    End If


                Loop While Not (log4 Is Nothing OrElse log4.log Is Nothing)

                ReleaseMemory()

                ' A day with no appended rows writes nothing and leaves TimeLog as it was.
                If count >= 1 AndAlso index >= 0 AndAlso Not log1 Is Nothing Then
                    ReDim Preserve arrResult(index)
                    ' Completeness is judged from the day's last row only.
                    HasFullData = IsFullData(arrResult(index))
                    log1.log(0).logData = arrResult

                    TimeLog = Program.SerializeObject(log1, GetType(obj_logs))

                    ' calDate is the last row's UTC time shifted forward by the offset, which
                    ' gives the local day that names the file, written as Year_MM_DD.xml.
                    Dim logDateWrite As Date = calDate.AddHours(DeltaLocalTime2)
                    If WriteDataToFile AndAlso TimeLog <> "" Then
                        WriteResultToFile(foldertg & "\" & logDateWrite.Year & "_" & Format(logDateWrite.Month, "00") & "_" & Format(logDateWrite.Day, "00") & ".xml", TimeLog)
                        ' frmGetTimeLog is the one of frm3D's thread (My.Forms keeps a form for each thread), read
                        ' and filled there: a form made on this thread would lock Mono's X connection with frm3D's.
                        Dim DayLog As String = TimeLog
                        ' DayLog holds this day's text for the deferred call. LogList keeps
                        ' growing across days, so the list shows every saved day.
                        Dim ShowDay As MethodInvoker = Sub()
                                                           If frmGetTimeLog.Visible Then
                                                               LogList &= logDateWrite.Month & "-" & logDateWrite.Day & "-" & logDateWrite.Year & vbCrLf
                                                               frmGetTimeLog.txtLogList.Text = LogList
                                                               frmGetTimeLog.txtLogContent.Text = DayLog
                                                               Application.DoEvents()
                                                           End If
                                                       End Sub
                        ' BeginInvoke queues the update on frm3D's thread without waiting; on that
                        ' thread it runs directly.
                        If frm3D.InvokeRequired Then frm3D.BeginInvoke(ShowDay) Else ShowDay()
                    End If

                    If DoWDebug And str <> "" Then WriteResultToFile(foldertg & "\Debug" & logDateWrite.Month & "_" & logDateWrite.Day & ".txt", str)

                End If

                logDate = logDate.AddDays(1)
                ' At most 61 days are processed per call, whatever the end date.
                If startLog4 > 60 Then Exit Do
            Loop While logDate <= endDate
            Return TimeLog
        Catch ex As Exception
            Dim str1 As String = "Start Date: " & startDate.ToShortDateString & vbTab & vbTab & "End Date: " & endDate.ToShortDateString & vbCrLf & "LoopTime = " & LoopTime & "  ; count = " & count & "  ; index = " & index
            If DebugMode Then MessageBox.Show(str1 & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)

            Return ""
        Finally
            ' Runs on success and on failure, dropping the large row buffer.
            arrResult = Nothing


        End Try
    End Function

    ''' <summary>
    ''' Puts the index column of the first and last rows with a nonblank index into StartDepth and
    ''' RealLastDepth. For example, indexes "", "100.5", "101", "" give 100.5 and 101. Both are left
    ''' unchanged on empty input or when every index is blank; a single row is converted directly.
    ''' </summary>
    Public Sub SearchMinMaxDepth(ByVal InputLog As obj_logs, ByRef StartDepth As Double, ByRef RealLastDepth As Double)

        If InputLog Is Nothing OrElse InputLog.log Is Nothing OrElse InputLog.log.Count = 0 OrElse InputLog.log(0).logData Is Nothing OrElse InputLog.log(0).logData.Count = 0 Then
            Exit Sub
        End If
        Dim logDepthIndex As Integer = 0, arr() As String


        If Not InputLog.log(0).indexCurve Is Nothing Then
            logDepthIndex = InputLog.log(0).indexCurve.columnIndex - 1
        End If
        ' A missing indexCurve, or a columnIndex of 0, falls back to the first column.
        If logDepthIndex < 0 Then logDepthIndex = 0
        Dim TotalLength As Integer = InputLog.log(0).logData.Count
        Dim TmpDouble As Double

        If TotalLength = 1 Then
            arr = InputLog.log(0).logData(0).Split(",")
            StartDepth = CDbl(arr(logDepthIndex))
            RealLastDepth = StartDepth
        ElseIf TotalLength > 1 Then

            'Search RealLastDepth first...
            For i As Integer = TotalLength - 1 To 0 Step -1
                Dim l1 = InputLog.log(0).logData(i)
                arr = InputLog.log(0).logData(i).Split(",")
                If arr(logDepthIndex) <> "" Then
                    RealLastDepth = CDbl(arr(logDepthIndex))
                    Exit For
                End If
                l1 = Nothing
            Next

            For m As Integer = 0 To TotalLength - 1
                Dim l = InputLog.log(0).logData(m)
                arr = InputLog.log(0).logData(m).Split(",")
                If arr(logDepthIndex) <> "" Then
                    StartDepth = CDbl(arr(logDepthIndex))
                    Exit For
                End If
                l = Nothing
            Next
        End If

    End Sub
End Module
