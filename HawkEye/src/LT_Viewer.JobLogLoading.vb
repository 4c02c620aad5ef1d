' Loads the well log data a job needs into the viewer's shared state: a primary time log, a second
' time log, an LWD depth log and a surface depth log, each found by the uids in curJob. For each
' log the master record is read first with GetDataFromTblLogMaster and its curve info is decoded
' into the matching info collection. The log body then comes from the WITSML server when
' ConnectedToWITSML is set, or else from day files on disk or from XML kept in that record.
' ProcessWhenWorkOfflineWithWITSMLServer repeats only the primary time log part of that path.
' FillDataFortblAllLogCurveInfos goes on to write changed ranges back to the master table, then
' sets up the 3D form, the displays and the logger screen in a fixed order once all four logs are
' loaded.
Partial Module LT_Viewer


    ''' <summary>
    ''' Loads the primary time log without the server. It reads the job's master record and sets
    ''' curMinDate and curMaxDate from the stored job range. It then searches day files backward
    ''' from curMaxDate for the latest day that holds rows, falling back to the XML kept in the
    ''' record. Finally it builds the curve info table and TS from whatever log it ends up with.
    ''' </summary>
    Public Sub ProcessWhenWorkOfflineWithWITSMLServer()
        Dim welldatum As String = ""
        Dim TimeLogHeader As String = ""
        Dim bStop As Boolean = False
        Dim strZip As String = ""
        Dim logTime As WITSML_1_3_1_1.obj_logs = Nothing
        Try

            Dim dTime As Date

            ' The fourth and fifth outputs here are the compressed curve info and the stored log
            ' XML; JobStartDate and JobEndDate receive the stored job range.
            GetDataFromTblLogMaster(curJob.wbuid, curJob.timeloguid, bStop, strZip, welldatum, "Time", 0, JobStartDate, JobEndDate, "")

            If curJob.wbuid <> "" AndAlso curJob.timeloguid <> "" Then

                ' The current date bounds are replaced only when both ends are stored; otherwise
                ' the earlier values of curMinDate and curMaxDate stay and drive the search below.
                If JobStartDate <> "" And JobEndDate <> "" Then
                    curMinDate = GetUtcTime(JobStartDate)
                    curMaxDate = GetUtcTime(JobEndDate)
                End If

                ' Curve info is decoded into CurveInfos before the log is built, so
                ' BuildTblAllLogCurveInfos sees this job's curves; strTimeLogList is then rebuilt
                ' from curJob.arrTime.
                If strZip <> "" Then
                    GetCurveInfo(strZip, "Time")
                    DecodeCurveInfos(strZip, CurveInfos)
                    strTimeLogList = BuildLogCurveInfo(curJob.arrTime)
                End If

                dTime = curMaxDate

                ' Year 1 is the default value of a Date, meaning no end date was ever set; with
                ' it, or with year 1000, there is no day to start the backward search from, so
                ' nothing is loaded.
                If dTime.Year = 1 OrElse dTime.Year = 1000 Then Exit Sub

                Dim logFromFile As WITSML_1_3_1_1.obj_logs
                Dim count1 As Integer = 0
                ' Walks back one day at a time, reading each day's file by dTime.Date. It stops at
                ' the first day whose first log entry has rows, after 31 attempts, or once dTime
                ' falls below curMinDate. Example: with curMaxDate at 10 March 14:00 and
                ' curMinDate at 8 March 09:00, it reads 10, 9 and 8 March, then stops because 7
                ' March 14:00 is earlier. With curMinDate at 8 March 15:00 instead, 8 March is
                ' never read, because the time of day is kept.
                Do
                    count1 += 1
                    logFromFile = GetTimeLogFromFile(dTime.Date, curJob.timeloguid)
                    If logFromFile IsNot Nothing AndAlso logFromFile.log IsNot Nothing AndAlso logFromFile.log.Count <> 0 AndAlso logFromFile.log(0).logData IsNot Nothing Then
                        If logFromFile.log(0).logData.Count = 0 Then
                            dTime = dTime.AddDays(-1)
                        Else
                            Exit Do
                        End If
                    Else
                        dTime = dTime.AddDays(-1)
                    End If

                    ' count1 is raised before this test, so at most 31 day files are read even
                    ' when curMinDate lies further back.
                    If count1 > 30 Then Exit Do
                Loop While dTime >= curMinDate

                ' The same emptiness test as in the loop decides whether the file result is used.
                ' When no day had rows, the record's log XML is used if it holds an XML
                ' declaration; otherwise logTime stays Nothing.
                If logFromFile Is Nothing OrElse logFromFile.log Is Nothing OrElse logFromFile.log.Count = 0 OrElse logFromFile.log(0).logData Is Nothing OrElse logFromFile.log(0).logData.Count = 0 Then
                    If welldatum <> "" AndAlso welldatum.Contains("<?xml version") Then
                        logTime = DeserializeObject(welldatum, GetType(WITSML_1_3_1_1.obj_logs))
                    End If
                Else
                    logTime = logFromFile
                End If

                ' True marks this as the primary time log, so rows go into arrTimeValues; the
                ' second time log is built with False into arrTime2Values.
                BuildTblAllLogCurveInfos(logTime, TimeLogHeader, arrTimeValues, True)

                ' TS is rebuilt from the log only when either of its depths is not yet positive,
                ' so values already set are kept.
                If TS.HoleDepth <= 0 OrElse TS.BitDepth <= 0 Then BuildTS(logTime)

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "RequeryCriticalDataForTimeLog")
        End Try
    End Sub

    ''' <summary>
    ''' Loads all four logs of curJob in separate guarded sections. Each section logs its own errors
    ''' and lets the next one run. The dependent screens are then refreshed in order. Timing
    ''' messages are gathered only when checkTimingAll or checkTotalTime is switched on.
    ''' </summary>
    Public Sub FillDataFortblAllLogCurveInfos()
        ' Start times read by the timing helpers: t1 for each step and t2 for the whole call.
        Dim t1 As Date = Now, t2 As Date = Now
        Dim checkTimingAll As Boolean = False
        Dim checkTotalTime As Boolean = False
        Dim mess1 As String = ""

        Try

            Dim logTime As WITSML_1_3_1_1.obj_logs = Nothing
            ' Cleared here and passed to GetDateRange near the end, which may set it.
            NeedSaveMaxRow = False

            Dim bDone As Boolean = False
            Dim bNeedDelete As Boolean = False
            Dim bStop As Boolean = False
            Dim strZip As String = ""
            Dim strTime As String = ""
            Dim strDepth As String = ""

            Dim strLogIndHeader As String = ""
            Dim strWelldatum As String = ""
            Dim strIndex As String = ""

            Try

                ' Here the stored log XML goes into strTime. The job range is applied only while
                ' DONEtOQueryCriticalDataForTimeLog is False.
                GetDataFromTblLogMaster(curJob.wbuid, curJob.timeloguid, bStop, strZip, strTime, "Time", 0, JobStartDate, JobEndDate, "")
                If checkTimingAll Then GetInterval("GetDataFromTblLogMaster", t1, mess1)
                If strZip <> "" Then
                    GetCurveInfo(strZip, "Time")
                    DecodeCurveInfos(strZip, CurveInfos)
                    strTimeLogList = BuildLogCurveInfo(curJob.arrTime)
                    ' With no stored XML, only bDone is set, and no curve table or TS is built in
                    ' this section.
                    If strTime <> "" AndAlso strTime.Contains("<?xml version") Then
                        logTime = DeserializeObject(strTime, GetType(WITSML_1_3_1_1.obj_logs))
                        If logTime IsNot Nothing AndAlso logTime.log IsNot Nothing AndAlso logTime.log.Count > 0 Then
                            BuildTblAllLogCurveInfos(logTime, strDepth, arrTimeValues, True)
                            ' In this path TS is rebuilt only when both depths are non-positive.
                            If TS.HoleDepth <= 0 And TS.BitDepth <= 0 Then BuildTS(logTime)
                        End If
                    Else
                        bDone = True
                    End If

                    If Not DONEtOQueryCriticalDataForTimeLog Then
                        If JobStartDate <> "" AndAlso JobEndDate <> "" Then
                            curMinDate = GetUtcTime(JobStartDate)
                            curMaxDate = GetUtcTime(JobEndDate)
                        End If
                    End If
                End If
                If checkTimingAll Then GetInterval("GetCurveInfo and decode it for Time Log 1", t1, mess1)

            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Get Time Log Settings in FillDataFortblAllLogCurveInfos")
            End Try

            '====================================================================================================================================
            'get data from Time2Log
            '====================================================================================================================================

            Try
                Dim logTime2 As WITSML_1_3_1_1.obj_logs = Nothing
                Dim tmp3 As String = ""
                Dim tmp4 As String = ""
                ' Reset to -1 so that the offline branch below rebuilds SS from the loaded second
                ' time log with BuildSS, unless something in between gives it a non-negative
                ' value.
                SS.DateTime = -1
                If curJob.wbuid <> "" AndAlso curJob.timelog2uid <> "" Then
                    Dim strWelldatum2 As String = ""
                    Dim strLogHeader As String = ""

                    ' For this log the compressed curve info arrives in strWelldatum2 and the
                    ' stored log XML in strLogHeader, with the range in JobStartDate2 and
                    ' JobEndDate2.
                    GetDataFromTblLogMaster(curJob.wbuid, curJob.timelog2uid, bStop, strWelldatum2, strLogHeader, "Time", 0, JobStartDate2, JobEndDate2, "")

                    If checkTimingAll Then GetInterval("GetDataFromTblLogMaster For Time Log 2", t1, mess1)
                    If strWelldatum2 <> "" Then
                        GetCurveInfo(strWelldatum2, "Time2")
                        DecodeCurveInfos(strWelldatum2, CurveInfos2)
                        strTimeLogList2 = BuildLogCurveInfo(curJob.arrTime2)
                    End If

                    If checkTimingAll Then
                        GetInterval("GetCurveInfo and decode For Time Log 2", t1, mess1)
                    End If

                    If ConnectedToWITSML Then

                        Dim bGetNewData As Boolean = False
                        Dim getNewerData As Boolean = False

                        ' Receives the second log's date bounds, row counts and SS. bGetNewData
                        ' may be set here and later decides, together with getNewerData, whether
                        ' the master record is rewritten.
                        GetDateRange2(bGetNewData, curMinDate2, curMaxDate2, JobStartDate2, JobEndDate2, curMaxRow2, JobMaxRow2, SS, arrTimeNull2, curJob.timelog2uid)
                        If checkTimingAll Then GetInterval("GetDateRange2", t1, mess1)

                        Dim minTime2Log As String = ""
                        Dim maxTime2Log As String = ""
                        ' Fills minTime2Log and maxTime2Log with the time range the store reports
                        ' for the second time log.
                        GetMinMaxForLog(curJob.welluid, curJob.wbuid, curJob.timelog2uid, minTime2Log, maxTime2Log, "", "", "")
                        If checkTimingAll Then GetInterval("GetMinMaxForLog for time log 2", t1, mess1)

                        strLogHeader = ""

                        logTime2 = Nothing
                        If strLogHeader <> "" Then
                            If strLogHeader.Contains("<?xml version") Then
                                logTime2 = DeserializeObject(strLogHeader, GetType(WITSML_1_3_1_1.obj_logs))
                            End If
                        End If
                        If logTime2 IsNot Nothing AndAlso logTime2.log IsNot Nothing AndAlso logTime2.log.Count > 0 Then

                            '==== Here is the part we want to get the newer data, if the min date of data on the server is newer than the max date on the Tbl_LogCurveInfo table
                        Else

                            ' Reaching this branch marks the data as newly fetched, so the master
                            ' record is saved at the end.
                            getNewerData = True
                            ' A value starting with "0001" is a year-1 date and is treated the
                            ' same as having no end time.
                            If maxTime2Log.StartsWith("0001") Then maxTime2Log = ""

                            ' With no end time, a five-minute window ending now is queried, with
                            ' both ends in UTC and zero fractions of a second dropped. Example:
                            ' now at 12:00:00 UTC gives a start of T11:55:00Z and an end of
                            ' T12:00:00Z.
                            If maxTime2Log = "" Then
                                Dim t As Date
                                t = Now
                                t = t.AddMinutes(-5)
                                minTime2Log = Format(t.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")

                                t = Now
                                maxTime2Log = Format(t.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            Else
                                ' Otherwise the window is the five minutes before the store's last
                                ' time. Example: an end of 08:30:00 gives a start of 08:25:00,
                                ' while the end stays as reported.
                                minTime2Log = Format(GetUtcTime(maxTime2Log).AddMinutes(-5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            End If

                            logTime2 = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timelog2uid, minTime2Log, "GetLog_StartAndEndTime_Full", maxTime2Log)

                            If checkTimingAll Then GetInterval("Get ListLog2", t1, mess1)
                        End If

                        '====================End

                        If logTime2 Is Nothing OrElse logTime2.log Is Nothing OrElse logTime2.log.Count < 1 Then
                            ' The retry uses curMaxDate2 from GetDateRange2 only if a bound is
                            ' still empty, asking for the span from five to one minute before it;
                            ' otherwise it repeats the five-minute window before maxTime2Log.
                            If minTime2Log = "" OrElse maxTime2Log = "" Then
                                minTime2Log = Format(curMaxDate2.AddMinutes(-5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                maxTime2Log = Format(curMaxDate2.AddMinutes(-1), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            Else
                                minTime2Log = Format(GetUtcTime(maxTime2Log).AddMinutes(-5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            End If

                            logTime2 = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timelog2uid, minTime2Log, "GetLog_StartAndEndTime_Full", maxTime2Log)

                            If checkTimingAll Then GetInterval("Get ListLog2", t1, mess1)
                        Else
                            Dim tmp5 As String = ""
                        End If

                        ' False marks the second time log, so rows go into arrTime2Values; tmp3 is
                        ' then handed to UpdateAzureTblLogMaster as the log data to store.
                        BuildTblAllLogCurveInfos(logTime2, tmp3, arrTime2Values, False)
                        If checkTimingAll Then GetInterval("BuildTblAllLogCurveInfos for Time Log 2", t1, mess1)

                        If getNewerData OrElse bGetNewData Then
                            ' The record is rewritten only when data was fetched in this call or
                            ' GetDateRange2 asked for it; the stored curve info in strWelldatum2
                            ' is passed back unchanged.
                            UpdateAzureTblLogMaster(curJob.wbuid, curJob.timelog2uid, bStop, strWelldatum2, True, False, tmp3, "Time", 0, JobStartDate2, JobEndDate2)
                            If checkTimingAll Then GetInterval("UpdateAzureTblLogMaster", t1, mess1)
                        End If

                    Else

                        ' Offline, the second time log uses the same backward day-file search as
                        ' ProcessWhenWorkOfflineWithWITSMLServer. It is bounded by curMinDate2 and
                        ' curMaxDate2, capped at 31 files, and falls back to the stored XML in
                        ' strLogHeader.
                        If curJob.wbuid <> "" AndAlso curJob.timelog2uid <> "" Then
                            If JobStartDate2 <> "" And JobEndDate2 <> "" Then
                                curMinDate2 = GetUtcTime(JobStartDate2)
                                curMaxDate2 = GetUtcTime(JobEndDate2)
                            End If

                            Dim dTime As Date = curMaxDate2

                            '=======================================================================================================
                            ' Get data from the latest folder first
                            '=======================================================================================================

                            Dim logFromFile As WITSML_1_3_1_1.obj_logs
                            Dim count1 As Integer = 0
                            Do
                                count1 += 1
                                logFromFile = GetTimeLogFromFile(dTime.Date, curJob.timelog2uid)
                                If logFromFile IsNot Nothing AndAlso logFromFile.log IsNot Nothing AndAlso logFromFile.log.Count <> 0 AndAlso logFromFile.log(0).logData IsNot Nothing Then
                                    If logFromFile.log(0).logData.Count = 0 Then
                                        dTime = dTime.AddDays(-1)
                                    Else
                                        Exit Do
                                    End If
                                Else
                                    dTime = dTime.AddDays(-1)
                                End If

                                If count1 > 30 Then Exit Do
                            Loop While dTime >= curMinDate2
                            If checkTimingAll Then GetInterval("GetTimeLogFromFile For Time Log 2", t1, mess1)

                            If logFromFile Is Nothing OrElse logFromFile.log Is Nothing OrElse logFromFile.log.Count = 0 OrElse logFromFile.log(0).logData Is Nothing OrElse logFromFile.log(0).logData.Count = 0 Then
                                If strLogHeader <> "" AndAlso strLogHeader.Contains("<?xml version") Then
                                    logTime2 = DeserializeObject(strLogHeader, GetType(WITSML_1_3_1_1.obj_logs))
                                End If
                            Else
                                logTime2 = logFromFile
                            End If

                            BuildTblAllLogCurveInfos(logTime2, tmp3, arrTime2Values, False)
                            ' SS is built from the log only while it still holds the -1 set at the
                            ' start of this section.
                            If SS.DateTime < 0 Then
                                BuildSS(logTime2)
                            End If

                            If checkTimingAll Then GetInterval("BuildSS", t1, mess1)

                        End If
                    End If

                End If

            Catch ex As Exception
                LogException(ex, "", "")

            End Try

            '====================================================================================================================================
            'get data from DepthLog
            '====================================================================================================================================
            Try
                ' Loads the LWD depth log. A copy stored in the master record is used when
                ' present; otherwise the whole log is fetched and saved back. Either way the rows
                ' end up in CurDepthLog and arrLWDData.
                If curJob.wbuid <> "" AndAlso curJob.depthloguid <> "" Then
                    Dim logtmp2 As String = ""
                    bStop = False
                    strTime = ""
                    Dim tmp3 As String = ""
                    ' Both start at -99999.99999 and are passed to GetMinMaxForLog for the store's
                    ' index range; they are compared with the stored job range further down.
                    Dim startDepthLWD As Double = -99999.99999
                    Dim stopDepthLWD As Double = -99999.99999

                    GetMinMaxForLog(curJob.welluid, curJob.wbuid, curJob.depthloguid, startDepthLWD, stopDepthLWD, "", "", "")

                    ' The String is set from the Integer 0, so it holds "0".
                    Dim strMaxRow As String = 0
                    Dim tDepth As Date = Now

                    ' The stored curve info arrives in logtmp2 and the stored log body, if any, in
                    ' tmp3; JobStartInd and JobEndInd receive the saved index range.
                    GetDataFromTblLogMaster(curJob.wbuid, curJob.depthloguid, bStop, logtmp2, strTime, "Depth", strMaxRow, JobStartInd, JobEndInd, tmp3)

                    If logtmp2 <> "" Then
                        GetCurveInfo(logtmp2, "Depth")
                        DecodeCurveInfos(logtmp2, DepthInfos)
                        strDepthLogList = BuildLogCurveInfo(curJob.arrDepth)
                    End If

                    HaveCompressDepthLog = False
                    ' Allocates 1,000,001 slots up front; after copying, ReDim Preserve trims the
                    ' array to the rows actually read.
                    ReDim arrLWDData(1000000)

                    If tmp3 <> "" Then
                        Dim tmpDeCompressString As String = ""
                        ' Text that already looks like XML is used as it is; anything else is
                        ' treated as compressed and expanded with DeCompressData.
                        If tmp3.Contains("<?xml") OrElse tmp3.Contains("<log") Then
                            tmpDeCompressString = tmp3
                        Else
                            tmpDeCompressString = DeCompressData(tmp3, False)
                        End If

                        Try
                            Try
                                ' A copy of the expanded log is written to LWD.xml in a folder
                                ' named after the depth log uid inside FolderRTJob. A failed write
                                ' is only logged, and loading goes on.
                                Dim folderDepLog As String = FolderRTJob & "\" & curJob.depthloguid
                                If Not IO.Directory.Exists(folderDepLog) Then
                                    IO.Directory.CreateDirectory(folderDepLog)
                                End If
                                WriteResultToFile(folderDepLog & "\" & "LWD.xml", tmpDeCompressString)
                            Catch ex As Exception
                                LogException(ex, "", "")
                            End Try

                        Finally

                        End Try

                        CurDepthLog = DeserializeObject(tmpDeCompressString, GetType(WITSML_1_3_1_1.obj_logs))
                        ' Rows are taken only from the first log entry and only when it has at
                        ' least one. Otherwise the depth data is reset to empty, with maxLWDDepth
                        ' at -99999.
                        If CurDepthLog IsNot Nothing AndAlso CurDepthLog.log.Count > 0 AndAlso CurDepthLog.log(0) IsNot Nothing AndAlso CurDepthLog.log(0).logData IsNot Nothing AndAlso CurDepthLog.log(0).logData.Count > 0 Then
                            HaveCompressDepthLog = True
                            Dim i As Integer = -1

                            Dim cnt As Integer = CurDepthLog.log(0).logData.Count
                            ' maxLWDDepth follows the log's end index when one is given and
                            ' otherwise keeps its earlier value.
                            If CurDepthLog.log(0).endIndex IsNot Nothing Then maxLWDDepth = CurDepthLog.log(0).endIndex.Value
                            ' i moves with j, so after the loop it equals cnt - 1. Example: 250
                            ' rows fill indices 0 to 249, and the array is trimmed to 250
                            ' elements.
                            For j As Integer = 0 To cnt - 1
                                i += 1
                                arrLWDData(i) = CurDepthLog.log(0).logData(j)
                            Next
                            ReDim Preserve arrLWDData(i)
                        Else
                            maxLWDDepth = -99999
                            CurDepthLog = Nothing
                            ReDim arrLWDData(1000000)
                        End If
                    Else
                        ' Without a stored copy, an empty depth curve list means there is nothing
                        ' to fetch, so the data is cleared. Otherwise GetWholeLWDLog loads
                        ' CurDepthLog between curMinDepth and curMaxDepth.
                        If strDepthLogList = "" Then
                            maxLWDDepth = -99999
                            CurDepthLog = Nothing
                            ReDim arrLWDData(1000000)
                        Else
                            GetWholeLWDLog(curJob.wbuid, curJob.depthloguid, "GetLog_StartAndEndIndex", curMinDepth, curMaxDepth)
                            If CurDepthLog IsNot Nothing AndAlso CurDepthLog.log.Count > 0 AndAlso CurDepthLog.log(0) IsNot Nothing AndAlso CurDepthLog.log(0).logData IsNot Nothing AndAlso CurDepthLog.log(0).logData.Count > 0 Then
                                'try get these data on server
                                Try
                                    Dim startDepth As String = ""
                                    Dim endDepth As String = ""
                                    If CurDepthLog.log(0).startIndex IsNot Nothing Then startDepth = CurDepthLog.log(0).startIndex.Value.ToString
                                    If CurDepthLog.log(0).endIndex IsNot Nothing Then endDepth = CurDepthLog.log(0).endIndex.Value.ToString
                                    ' Saves the fetched log with its start and end indexes as
                                    ' text. A failed save is logged, and the rows are still copied
                                    ' below.
                                    UpdateTblLogMaster_LWD(curJob.wbuid, curJob.depthloguid, True, "", CurDepthLog, startDepth, endDepth)

                                Catch ex As Exception
                                    LogException(ex, "", "")
                                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateTblLogMaster_LWD in FillDataFortblAllLogCurveInfos")
                                End Try

                                'End get these data on server

                                HaveCompressDepthLog = True
                                Dim i As Integer = -1
                                Dim cnt As Integer = CurDepthLog.log(0).logData.Count
                                If CurDepthLog.log(0).endIndex IsNot Nothing Then maxLWDDepth = CurDepthLog.log(0).endIndex.Value
                                For j As Integer = 0 To cnt - 1
                                    i += 1
                                    arrLWDData(i) = CurDepthLog.log(0).logData(j)
                                Next
                                ReDim Preserve arrLWDData(i)
                            Else
                                maxLWDDepth = -99999
                                CurDepthLog = Nothing
                                ReDim arrLWDData(1000000)
                            End If
                        End If
                    End If

                    If checkTimingAll Then GetInterval("Get Depth Log", t1, mess1)

                    ' When no log body was loaded, only the index range is synced. The master
                    ' record is rewritten when the stored range is missing, not numeric, or
                    ' differs from the store's. Example: stored 100 and 2500 against a store range
                    ' of 100 to 2600 writes 100 and 2600.
                    If Not HaveCompressDepthLog Then
                        If JobStartInd <> "" AndAlso JobEndInd <> "" AndAlso IsNumeric(JobStartInd) AndAlso IsNumeric(JobEndInd) Then
                            If startDepthLWD = CDbl(JobStartInd) AndAlso stopDepthLWD = CDbl(JobEndInd) Then
                                'do nothing
                            Else
                                ' The Double values are turned into text by the assignment before
                                ' they are saved.
                                JobStartInd = startDepthLWD
                                JobEndInd = stopDepthLWD
                                UpdateAzureTblLogMaster(curJob.wbuid, curJob.depthloguid, bStop, logtmp2, False, False, "", "Depth", strMaxRow, JobStartInd, JobEndInd)
                            End If

                        Else
                            JobStartInd = startDepthLWD
                            JobEndInd = stopDepthLWD
                            UpdateAzureTblLogMaster(curJob.wbuid, curJob.depthloguid, bStop, logtmp2, False, False, "", "Depth", strMaxRow, JobStartInd, JobEndInd)
                        End If
                    End If

                    If checkTimingAll Then GetInterval("HaveCompressDepthLog", t1, mess1)
                End If
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to get and save data for Depth Log in FillDataFortblAllLogCurveInfos")
            End Try

            '====================================================================================================================================
            'get data from surface DepthLog
            '====================================================================================================================================
            Try
                ' The surface depth log has its curve info decoded into SurfDepthInfos and its
                ' index range synced the same way as the LWD depth log; no rows are loaded in this
                ' section.
                If curJob.wbuid <> "" AndAlso curJob.surfdepthloguid <> "" Then
                    Dim logtmp3 As String = ""
                    bStop = False
                    strTime = ""
                    Dim startSurfDepth As Double = -99999.99999
                    Dim stopSurfDepth As Double = -99999.99999

                    GetMinMaxForLog(curJob.welluid, curJob.wbuid, curJob.surfdepthloguid, startSurfDepth, stopSurfDepth, "", "", "")

                    GetDataFromTblLogMaster(curJob.wbuid, curJob.surfdepthloguid, bStop, logtmp3, strTime, "Depth", 0, SurfDepthStartInd, SurfDepthEndInd, "")

                    If logtmp3 <> "" Then
                        GetCurveInfo(logtmp3, "SurfaceDepth")
                        DecodeCurveInfos(logtmp3, SurfDepthInfos)
                    End If

                    ' Example: stored "0" and "1200" against store values 0 and 1200 leave the
                    ' record alone; any difference, or a blank or non-numeric value, writes the
                    ' store's range.
                    If SurfDepthStartInd <> "" AndAlso SurfDepthEndInd <> "" AndAlso IsNumeric(SurfDepthStartInd) AndAlso IsNumeric(SurfDepthEndInd) Then
                        If startSurfDepth = CDbl(SurfDepthStartInd) AndAlso stopSurfDepth = CDbl(SurfDepthEndInd) Then
                            'do nothing
                        Else
                            SurfDepthStartInd = startSurfDepth
                            SurfDepthEndInd = stopSurfDepth
                            UpdateAzureTblLogMaster(curJob.wbuid, curJob.surfdepthloguid, bStop, logtmp3, False, False, "", "SurfaceDepth", 0, SurfDepthStartInd, SurfDepthEndInd)
                        End If
                    Else
                        SurfDepthStartInd = startSurfDepth
                        SurfDepthEndInd = stopSurfDepth
                        UpdateAzureTblLogMaster(curJob.wbuid, curJob.surfdepthloguid, bStop, logtmp3, False, False, "", "SurfaceDepth", 0, SurfDepthStartInd, SurfDepthEndInd)
                    End If
                End If

                If checkTimingAll Then GetInterval("Get Surface Depth Log", t1, mess1)
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to get and save data for Depth Log in FillDataFortblAllLogCurveInfos")
            End Try

            If bDone AndAlso ConnectedToWITSML Then

            End If

            ' Runs after all four logs are loaded, because it reads the shared fields filled in
            ' above, and after the store's range, so that its windows end at the log's last row.
            If ConnectedToWITSML Then GetDateRange(NeedSaveMaxRow)
            frm3D.GetTimeLog()
            If checkTimingAll Then GetInterval("GetTimeLog", t1, mess1)

            CheckTrajChanged()
            If checkTimingAll Then GetInterval("CheckTrajChanged", t1, mess1)

            DS.Initialize()

            ' When QueryLWDLog is set, the depth range is refreshed from the store into
            ' curMinDepth and curMaxDepth. Unless resettingLWDDepth is set, the whole log is
            ' fetched when no stored copy was loaded above, and GetLWDLog is used when one was.
            If QueryLWDLog Then
                If curJob.wbuid <> "" AndAlso curJob.depthloguid <> "" Then

                    GetMinMaxForLog(curJob.welluid, curJob.wbuid, curJob.depthloguid, curMinDepth, curMaxDepth, "", "", "")
                    If Not resettingLWDDepth Then
                        If Not HaveCompressDepthLog Then
                            GetWholeLWDLog(curJob.wbuid, curJob.depthloguid, "GetLog_StartAndEndIndex", curMinDepth, curMaxDepth)
                        Else
                            GetLWDLog(curJob.wbuid, curJob.depthloguid, "GetLog_StartAndEndIndex", curMinDepth, curMaxDepth)
                        End If
                    End If
                End If
            End If


            If checkTimingAll Then GetInterval("GetLWDLog", t1, mess1)


            SD.Initialize()

            ' frm3D's surface depth step runs only when QuerySFDepthLog is set.
            If QuerySFDepthLog Then frm3D.GetSurfDepthLog()

            If checkTimingAll Then GetInterval("GetSurfDepthLog", t1, mess1)

            ReleaseMemory()
            If checkTimingAll Then GetInterval("ReleaseMemory", t1, mess1)

            ' The saved CompanySettings Lastname value is handed to InitLoggerScreen, or a fixed
            ' default when none is stored.
            Dim comp As String = GetSetting(strAppName, "CompanySettings", "Lastname", "Valnelin")

            ' The log files of an earlier job go with their templates and scales; the viewer makes them again for this job.
            WF.Clear()
            InitLoggerScreen(comp)

            If checkTimingAll Then GetInterval("InitLoggerScreen", t1, mess1)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "FillDataFortblAllLogCurveInfos")
        Finally
            If checkTimingAll Then GetInterval("FillDataFortblAllLogCurveInfos", t1, mess1)
            If checkTotalTime Then GetTimeSpan(t2, "Total Time for FillDataFortblAllLogCurveInfos")
            If checkTimingAll Then MessageBox.Show(mess1)
        End Try
    End Sub

End Module
