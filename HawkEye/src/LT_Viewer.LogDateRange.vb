' Finds the time range and row count of the current job's WITSML time logs, and builds the table
' of curve metadata the viewer reads. QueryCriticalDataForTimeLog drives the flow. It reads cached
' master values and calls GetDateRange, which refreshes the module-level curMinDate, curMaxDate,
' curMaxRow and the Job* strings. It then fetches a recent slice of log data and passes it to
' BuildTblAllLogCurveInfos, which rebuilds tblAllLogCurveInfos one curve at a time through
' AddNewRowToTblAllLogCurveInfos. GetDateRange2 runs the same range search for any log uid through
' ByRef arguments, and both searches use CheckValidRow to find the last usable row.
' UpdateTimeCorrectionToDB separately writes a time offset for the current job to JobData.
Imports System.Data.SqlClient
Imports WITSML_1_3_1_1

Partial Module LT_Viewer

    Public Function UpdateTimeCorrectionToDB(ByVal newValue As Double) As Integer
        Dim affectedRows As Integer = -1
        Dim cnconn As New SqlClient.SqlConnection(RTConnect)
        Try
            Dim str As String = "UPDATE JobData SET TimeOffset = @TimeOffset WHERE ID = @ID"
            ' The connection is opened through the shared helper, and the Finally block closes it
            ' on both the success and the failure path.
            OpenSQL_Connection(cnconn)
            Dim cmd1 As New SqlClient.SqlCommand(str, cnconn)
            cmd1.Parameters.AddWithValue("@TimeOffset", newValue)
            cmd1.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            affectedRows = cmd1.ExecuteNonQuery()

            Return affectedRows

        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(cnconn)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateTimeCorrectionToDB")
        Finally
            CloseSQL_Connection(cnconn)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Builds an empty schema of eleven string columns plus an Int32 "ind" column that holds the
    ''' curve's position in logCurveInfo. Because uid is the primary key, adding a second row with
    ''' the same uid throws. AddNewRowToTblAllLogCurveInfos catches and logs that error, so only the
    ''' first curve with a given uid is kept.
    ''' </summary>
    Public Function CreatetblAllLogCurveInfos() As DataTable
        Dim tblLogCurve As New DataTable("LogCurveInfos")
        Dim col(0) As DataColumn
        Dim DCS(11) As DataColumn

        DCS(0) = New DataColumn("uid", Type.GetType("System.String"))
        DCS(1) = New DataColumn("mnemonic", Type.GetType("System.String"))
        DCS(2) = New DataColumn("description", Type.GetType("System.String"))
        DCS(3) = New DataColumn("unit", Type.GetType("System.String"))
        DCS(4) = New DataColumn("nullvalue", Type.GetType("System.String"))
        DCS(5) = New DataColumn("typelogdata", Type.GetType("System.String"))
        DCS(6) = New DataColumn("datavalue", Type.GetType("System.String"))
        DCS(7) = New DataColumn("columnindex", Type.GetType("System.String"))
        DCS(8) = New DataColumn("scalefactor", Type.GetType("System.String"))
        DCS(9) = New DataColumn("displayunit", Type.GetType("System.String"))
        DCS(10) = New DataColumn("displayvalue", Type.GetType("System.String"))
        DCS(11) = New DataColumn("ind", Type.GetType("System.Int32"))

        tblLogCurve.Columns.AddRange(DCS)

        col(0) = tblLogCurve.Columns("uid")

        tblLogCurve.PrimaryKey = col

        Return tblLogCurve
    End Function

    ''' <summary>
    ''' Converts the curve at indRow of the first log into a table row. Rows are skipped when both
    ''' identifiers are missing, and duplicate uids also fail, so the table can hold fewer rows than
    ''' there are curves. The "ind" column, not the row position, links a row back to its curve.
    ''' </summary>
    Public Sub AddNewRowToTblAllLogCurveInfos(ByVal ListLog As obj_logs, ByVal indRow As Integer)
        Try
            Dim RWS As DataRow = LT_Viewer.tblAllLogCurveInfos.NewRow()
            Dim logCurveInfo As cs_logCurveInfo = ListLog.log(0).logCurveInfo(indRow)

            ' uid and mnemonic stand in for each other. For example, uid Nothing with mnemonic
            ' "ROP" gives both columns "ROP". If both are Nothing, the sub returns before anything
            ' is added.
            If logCurveInfo.uid Is Nothing Then
                If logCurveInfo.mnemonic IsNot Nothing Then
                    RWS("uid") = logCurveInfo.mnemonic
                Else
                    Return
                End If
            Else
                RWS("uid") = logCurveInfo.uid
            End If

            If logCurveInfo.mnemonic Is Nothing Then
                If logCurveInfo.uid IsNot Nothing Then
                    RWS("mnemonic") = logCurveInfo.uid
                Else
                    Return
                End If
            Else
                RWS("mnemonic") = logCurveInfo.mnemonic
            End If

            RWS("description") = logCurveInfo.curveDescription
            RWS("unit") = logCurveInfo.unit
            RWS("nullvalue") = logCurveInfo.nullValue
            RWS("typelogdata") = logCurveInfo.typeLogData
            RWS("columnindex") = logCurveInfo.columnIndex
            ' Scale factor starts at 1 and the display unit copies the raw unit, so the displayed
            ' values initially match the source values.
            RWS("scalefactor") = 1
            RWS("displayunit") = logCurveInfo.unit

            RWS("ind") = indRow

            logCurveInfo = Nothing
            ' This Add is where a duplicate uid raises the exception handled below.
            LT_Viewer.tblAllLogCurveInfos.Rows.Add(RWS)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "AddNewRowToTblAllLogCurveInfos")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as any keyword is a case-sensitive substring of either the mnemonic or
    ''' the description, and False for an empty arr. For example, {"DEPTH"} matches "BITDEPTH" but
    ''' not "Depth". Both strings must be non-Nothing because Contains is called on them.
    ''' </summary>
    Public Function CheckSomeKeyWords(ByVal arr As String(), ByVal mnemonic As String, ByVal curvedescription As String) As Boolean
        Dim isGood As Boolean = False

        For i = 0 To arr.GetUpperBound(0)
            If mnemonic.Contains(arr(i)) = True Then Return True
            If curvedescription.Contains(arr(i)) = True Then Return True
        Next

        Return isGood

    End Function

    ''' <summary>
    ''' Walks the first log's rows from last to first and returns the index of the latest row whose
    ''' time field is non-empty and differs from that column's null value. When both depth indices
    ''' are &gt;= 0, the hole depth and bit depth fields must pass the same test. Returns -1 when
    ''' the time index is -1, when no row qualifies, or when an exception occurs, such as a row with
    ''' fewer fields than an index needs.
    ''' </summary>
    Public Function CheckValidRow(ByVal log4 As obj_logs, ByVal LS As TimeLogData, ByVal arrNull As String()) As Integer
        Dim curRowNum As Integer = -1
        If LS.DateTime = -1 Then Return -1

        Dim needCheckFullCol As Boolean = False
        ' Example: rows "10:00,5,6" and "10:01,,6" with depth indices 1 and 2. The last row fails
        ' on hole depth, so 0 is returned.
        If LS.HoleDepth >= 0 AndAlso LS.BitDepth >= 0 Then
            needCheckFullCol = True
        End If

        Try
            'Tim xem cac dong cuoi cung co day du du lieu hay khong?
            Dim rowCount As Integer = log4.log(0).logData.Count - 1
            For j = rowCount To 0 Step -1
                Dim aData As String = log4.log(0).logData(j)
                ' Fields are comma-separated, and arrNull is indexed by the same column positions,
                ' so it needs an entry for every index tested.
                Dim arrData As String() = log4.log(0).logData(j).Split(New Char() {","c})
                If needCheckFullCol Then
                    If arrData(LS.DateTime) <> "" AndAlso arrData(LS.DateTime) <> arrNull(LS.DateTime) _
                        AndAlso arrData(LS.HoleDepth) <> "" AndAlso arrData(LS.HoleDepth) <> arrNull(LS.HoleDepth) _
                        AndAlso arrData(LS.BitDepth) <> "" AndAlso arrData(LS.BitDepth) <> arrNull(LS.BitDepth) Then
                        curRowNum = j
                        Exit For
                    End If
                Else
                    If arrData(LS.DateTime) <> "" AndAlso arrData(LS.DateTime) <> arrNull(LS.DateTime) Then
                        curRowNum = j
                        Exit For
                    End If
                End If
                aData = Nothing
            Next
            Return curRowNum

        Catch ex As Exception
            LogException(ex, "", "")
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the time log's range and row count. OutValue is set to True when the cached
    ''' JobStartDate, JobEndDate or JobMaxRow is empty or out of date. It is never set to False
    ''' here, so the caller must clear it beforehand.
    ''' </summary>
    Public Sub GetDateRange(ByRef OutValue As Boolean)
        If ConnectedToWITSML = False Then Return

        Try
            Dim needUpdate As Boolean = False
            Dim endTime As DateTime = Nothing

            ' Resetting to DefaultDate lets later comparisons tell "not found" apart from a real
            ' date.
            curMinDate = DefaultDate
            curMaxDate = DefaultDate
            curMaxRow = 0
            ' This first request fetches only the log header, which supplies the start and end
            ' indexes and the row count.
            Dim log4 As obj_logs = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, CurJob.timeloguid, "", "GetLog_StartEndRows", ""), obj_logs)

            If Not log4 Is Nothing AndAlso Not log4.log Is Nothing AndAlso log4.log.Count > 0 Then
                ' For this one job ID and well uid pair, the start is fixed to a hard-coded local
                ' date converted to UTC, instead of the header's start index.
                If curJob.pdtID = "829f8e4d-957f-44d2-a144-427572e47d6e" AndAlso curJob.welluid = "ARCO0001" Then
                    curMinDate = New Date(2015, 7, 26, 0, 0, 0).ToUniversalTime
                Else
                    If log4.log(0).startDateTimeIndex <> DateTime.MinValue Then
                        curMinDate = log4.log(0).startDateTimeIndex.ToUniversalTime
                    End If
                End If

                If log4.log(0).endDateTimeIndex <> DateTime.MinValue Then
                    endTime = log4.log(0).endDateTimeIndex.ToUniversalTime
                    Dim strEndTime As String = endTime.ToLongTimeString

                    ' An end index more than 1.5 hours ahead of the current time is clamped to
                    ' now, which keeps the search windows below inside real data.
                    If endTime > Now.AddHours(1.5).ToUniversalTime Then
                        endTime = Now.ToUniversalTime
                    End If

                    ' The first search window is the last half hour before endTime. For example,
                    ' an end of 10:00Z gives 09:30Z to 10:00Z.
                    Dim startOfSearchtime As String = Format(endTime.AddHours(-0.5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    Dim endOfSearchtime As String = Format(endTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    Dim log42 As obj_logs = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, CurJob.timeloguid, startOfSearchtime, "GetLog_StartAndEndTime", endOfSearchtime), obj_logs)

                    If log42 Is Nothing OrElse log42.log Is Nothing OrElse log42.log.Count = 0 OrElse log42.log(0).logData Is Nothing OrElse log42.log(0).logData.Count = 0 Then
                        ' When the window holds no rows, the header's end time is used as the
                        ' maximum without any row check.
                        curMaxDate = endTime
                    Else

                        ' Column indices are rebuilt from this slice when either depth index is
                        ' not positive, before CheckValidRow reads them.
                        If TS.HoleDepth <= 0 OrElse TS.BitDepth <= 0 Then BuildTS(log42)
                        Dim validRowNum As Integer = -1
                        validRowNum = CheckValidRow(log42, TS, arrTimeNull)

                        If validRowNum = -1 Then 'Cac dong cuoi cung dang bi sai
                            ' When no row in the last half hour is complete, the earlier window
                            ' from 1.3 h to 0.5 h before the end is tried. For a 10:00Z end that
                            ' is 08:42Z to 09:30Z. If this also fails, curMaxDate stays at
                            ' DefaultDate.
                            startOfSearchtime = Format(endTime.AddHours(-1.3), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            endOfSearchtime = Format(endTime.AddHours(-0.5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            log42 = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, CurJob.timeloguid, startOfSearchtime, "GetLog_StartAndEndTime", endOfSearchtime), obj_logs)

                            If log42 Is Nothing OrElse log42.log Is Nothing OrElse log42.log.Count = 0 OrElse log42.log(0).logData Is Nothing OrElse log42.log(0).logData.Count = 0 Then
                            Else
                                validRowNum = -1
                                validRowNum = CheckValidRow(log42, TS, arrTimeNull)

                                If validRowNum >= 0 Then
                                    Dim curData As String() = log42.log(0).logData(validRowNum).Split(New Char() {","c})
                                    ' The time is read from field 0 of the chosen row, whatever
                                    ' time index CheckValidRow tested.
                                    curMaxDate = GetUtcTime(curData(0))
                                End If
                            End If
                        Else
                            If validRowNum >= 0 Then
                                Dim curData As String() = log42.log(0).logData(validRowNum).Split(New Char() {","c})
                                curMaxDate = GetUtcTime(curData(0))
                            End If
                        End If

                    End If

                    Dim strCurMaxDate As String = ""
                    If curMaxDate <> DefaultDate Then
                        strCurMaxDate = Format(curMaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    End If

                    ' The fallback steps back one day at a time, starting from endTime's own date
                    ' at midnight, and asks GetMaxValidDateFromTblLogDetail for each day. It stops
                    ' at the first non-empty answer or once cur passes curMinDate's date. The loop
                    ' runs at least once.
                    If strCurMaxDate = "" AndAlso curMinDate <> DefaultDate Then 'Khong tim thay curMaxDate
                        Dim cur As Date = endTime.AddDays(1).Date
                        Dim maxDateQueried As String = ""
                        Do
                            cur = cur.AddDays(-1)
                            Dim str As String = Format(cur, "yyyy-MM-dd")
                            Dim queryDate As String = str & "T00:00:00"
                            maxDateQueried = GetMaxValidDateFromTblLogDetail(curJob.wbuid, curJob.timeloguid, queryDate)

                            If maxDateQueried <> "" Then
                                curMaxDate = GetUtcTime(maxDateQueried)
                                strCurMaxDate = Format(curMaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                Exit Do
                            End If
                        Loop While cur >= curMinDate.Date

                    End If

                    ' A changed end date flags an update only when a cached JobEndDate already
                    ' exists. An empty one is handled by the check further down.
                    If JobEndDate <> "" AndAlso strCurMaxDate <> "" AndAlso strCurMaxDate <> JobEndDate Then
                        needUpdate = True
                    End If
                End If

                ' A header row count of 0 leaves curMaxRow at 0.
                If log4.log(0).dataRowCount <> 0 Then
                    curMaxRow = log4.log(0).dataRowCount
                End If
            End If

            ' An update is also flagged when the server row count has grown beyond the cached
            ' JobMaxRow. A smaller or equal count does not trigger one.
            If JobMaxRow = 0 And curMaxRow = 0 Then
            ElseIf JobMaxRow < curMaxRow Then
                needUpdate = True
            End If

            If JobStartDate = "" OrElse JobEndDate = "" OrElse needUpdate = True Then
                OutValue = True

                If curMinDate <> DefaultDate Then
                    JobStartDate = Format(curMinDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End If

                If curMaxDate <> DefaultDate Then
                    JobEndDate = Format(curMaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End If

                ' With no maximum found, endTime is used. endTime is still the default DateTime
                ' when the header had no end index, so JobEndDate is then formatted from that
                ' value.
                If curMaxDate = DefaultDate Then
                    curMaxDate = endTime
                    JobEndDate = Format(curMaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End If

                JobMaxRow = curMaxRow
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If ShowException Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetDateRange")
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same search as GetDateRange, but works on any log uid and returns results through
    ''' ByRef arguments instead of module fields. Unlike GetDateRange, it has no future-end clamp
    ''' and no fixed start override. The first window covers only the last 0.1 h, or 6 minutes, and
    ''' the retry covers 2 h to 0.5 h before the end. When no maximum is found, LogEndTime keeps its
    ''' previous value.
    ''' </summary>
    Public Sub GetDateRange2(ByRef OutValue As Boolean, ByRef MinDate As DateTime, ByRef MaxDate As DateTime, ByRef LogStartTime As String, ByRef LogEndTime As String, ByRef MaxRow As Integer,
                             ByRef DBMaxRow As Integer, ByRef LS As TimeLogData, ByRef arrNull As String(), ByVal loguid As String)
        If ConnectedToWITSML = False Then Return

        Try
            Dim needUpdate As Boolean = False

            MinDate = DefaultDate
            MaxDate = DefaultDate
            MaxRow = 0

            Dim log4 As obj_logs = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, loguid, "", "GetLog_StartEndRows", ""), obj_logs)

            If Not log4 Is Nothing AndAlso Not log4.log Is Nothing AndAlso log4.log.Count > 0 Then

                If log4.log(0).startDateTimeIndex <> DateTime.MinValue Then
                    MinDate = log4.log(0).startDateTimeIndex.ToUniversalTime
                End If

                If log4.log(0).endDateTimeIndex <> DateTime.MinValue Then
                    Dim endTime As DateTime = log4.log(0).endDateTimeIndex.ToUniversalTime

                    Dim startOfSearchtime As String = Format(endTime.AddHours(-0.1), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    Dim endOfSearchtime As String = Format(endTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    Dim log42 As obj_logs = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, loguid, startOfSearchtime, "GetLog_StartAndEndTime", endOfSearchtime), obj_logs)
                    If log42 Is Nothing OrElse log42.log Is Nothing OrElse log42.log.Count = 0 OrElse log42.log(0).logData Is Nothing OrElse log42.log(0).logData.Count = 0 Then
                        MaxDate = endTime
                    Else
                        ' Only the two known time-log uids rebuild their index sets here. For any
                        ' other uid, the caller must supply LS and arrNull already prepared.
                        If loguid = CurJob.timeloguid Then
                            If TS.HoleDepth <= 0 OrElse TS.BitDepth <= 0 Then BuildTS(log42)
                        ElseIf loguid = CurJob.timelog2uid Then
                            If SS.DateTime = -1 Then BuildSS(log42)
                        End If

                        Dim validRowNum As Integer = -1
                        ' Uses the caller's LS and arrNull rather than the module-level time-log
                        ' ones.
                        validRowNum = CheckValidRow(log42, LS, arrNull)

                        If validRowNum = -1 Then 'Cac dong cuoi cung dang bi sai
                            ' For example, a 10:00Z end gives a retry window of 08:00Z to 09:30Z.
                            startOfSearchtime = Format(endTime.AddHours(-2), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            endOfSearchtime = Format(endTime.AddHours(-0.5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            log42 = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, loguid, startOfSearchtime, "GetLog_StartAndEndTime", endOfSearchtime), obj_logs)

                            If log42 Is Nothing OrElse log42.log Is Nothing OrElse log42.log.Count = 0 OrElse log42.log(0).logData Is Nothing OrElse log42.log(0).logData.Count = 0 Then
                            Else
                                validRowNum = -1
                                validRowNum = CheckValidRow(log42, LS, arrNull)

                                If validRowNum >= 0 Then
                                    Dim curData As String() = log42.log(0).logData(validRowNum).Split(New Char() {","c})
                                    MaxDate = GetUtcTime(curData(0))
                                End If
                            End If
                        Else
                            If validRowNum >= 0 Then
                                Dim curData As String() = log42.log(0).logData(validRowNum).Split(New Char() {","c})
                                MaxDate = GetUtcTime(curData(0))
                            End If
                        End If

                    End If
                    Dim strCurMaxDate As String = ""
                    If MaxDate <> DefaultDate Then
                        strCurMaxDate = Format(MaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    End If

                    If strCurMaxDate = "" AndAlso MinDate <> DefaultDate Then 'Khong tim thay curMaxDate
                        ' Same day-by-day backward search as in GetDateRange, but scoped to
                        ' loguid.
                        Dim cur As Date = endTime.AddDays(1).Date
                        Dim maxDateQueried As String = ""
                        Do
                            cur = cur.AddDays(-1)
                            Dim str As String = Format(cur, "yyyy-MM-dd")
                            Dim queryDate As String = str & "T00:00:00"
                            maxDateQueried = GetMaxValidDateFromTblLogDetail(curJob.wbuid, loguid, queryDate)

                            If maxDateQueried <> "" Then
                                MaxDate = GetUtcTime(maxDateQueried)
                                strCurMaxDate = Format(MaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                Exit Do
                            End If
                        Loop While cur >= MinDate.Date
                    End If

                    If LogEndTime <> "" AndAlso strCurMaxDate <> "" AndAlso strCurMaxDate <> LogEndTime Then
                        needUpdate = True
                    End If
                End If

                If log4.log(0).dataRowCount <> 0 Then
                    MaxRow = log4.log(0).dataRowCount
                End If
            End If

            If DBMaxRow = 0 And MaxRow = 0 Then
            ElseIf DBMaxRow < MaxRow Then
                needUpdate = True
            End If

            ' The write-back leaves each string unchanged when its date was not found, and
            ' DBMaxRow takes the server count.
            If LogStartTime = "" OrElse LogEndTime = "" OrElse needUpdate = True Then
                OutValue = True

                If MinDate <> DefaultDate Then
                    LogStartTime = Format(MinDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End If

                If MaxDate <> DefaultDate Then
                    LogEndTime = Format(MaxDate, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End If

                DBMaxRow = MaxRow
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If ShowException Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetDateRange2")
        End Try

    End Sub

    ''' <summary>
    ''' Always serializes the whole ListLog into inputXML, even when no rows are added. When
    ''' AddNewRowTotbl is True, it recreates tblAllLogCurveInfos with one attempted row per curve.
    ''' It then copies the first log's raw row strings into TimeValues. For empty input, TimeValues
    ''' becomes Nothing and inputXML is left unchanged.
    ''' </summary>
    Public Sub BuildTblAllLogCurveInfos(ByVal ListLog As obj_logs, ByRef inputXML As String, ByRef TimeValues As String(), ByVal AddNewRowTotbl As Boolean)
        If ListLog Is Nothing OrElse ListLog.log Is Nothing OrElse ListLog.log.Count < 1 Then
            TimeValues = Nothing
            Return
        End If

        inputXML = Program.SerializeObject(ListLog, GetType(obj_logs))

        If AddNewRowTotbl Then
            ' A new table replaces the module field, so earlier rows are discarded rather than
            ' merged.
            tblAllLogCurveInfos = CreatetblAllLogCurveInfos()

            Dim strResult As String = ""
            Dim countNumOfChannel As Integer = 0

            Dim NumCols As Integer = ListLog.log(0).logCurveInfo.Count
            For count = 0 To NumCols - 1
                countNumOfChannel += 1
                AddNewRowToTblAllLogCurveInfos(ListLog, count)

            Next
        End If

        ' TimeValues gets one entry per data row, kept as the unsplit comma-separated string. It
        ' is Nothing when there are no rows.
        If Not ListLog.log(0) Is Nothing AndAlso Not ListLog.log(0).logData Is Nothing AndAlso ListLog.log(0).logData.Count > 0 Then
            Dim intLastRecordIndex As Integer = ListLog.log(0).logData.Count - 1
            ReDim TimeValues(intLastRecordIndex)
            For i = 0 To intLastRecordIndex
                TimeValues(i) = ListLog.log(0).logData(i)
            Next

            ReDim Preserve TimeValues(intLastRecordIndex)
        Else
            TimeValues = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the time-log range and curve table for the current job. It returns immediately in
    ''' Field usage or while OPC data is being read.
    ''' </summary>
    Public Sub QueryCriticalDataForTimeLog()
        If intViewer = TypeUsage.Field Then Return
        If ReadOPCData = True Then Return

        Dim dtstart As DateTime = Now
        Dim dtend As DateTime = Now
        Dim doCountlntTimeSpan As Boolean = False
        Dim doShowMessage As Boolean = False
        Dim tstext As String = ""
        Dim logListString As String = ""
        Dim tblLogMasterIsEmpty As Boolean = False
        Dim startDateTime As String = ""

        Dim ListLog As obj_logs = Nothing
        NeedSaveMaxRow = False

        Try
            ' The completion flag is False while the work runs. The Finally block sets it back to
            ' True even after an exception, so code that polls it is never left waiting.
            DONEtOQueryCriticalDataForTimeLog = False

            ' Cached master data is read before GetDateRange, which compares against JobStartDate,
            ' JobEndDate and JobMaxRow.
            GetDataFromTblLogMaster(curJob.wbuid, curJob.timeloguid, tblLogMasterIsEmpty, startDateTime, logListString, "Time", "0", JobStartDate, JobEndDate, "")

            If ConnectedToWITSML Then
                ' NeedSaveMaxRow was cleared above, so it ends up True only if GetDateRange finds
                ' the cache missing or out of date.
                GetDateRange(NeedSaveMaxRow)

                If doCountlntTimeSpan Then GetInterval("GetDateRange", dtstart, tstext)

                Dim minValue As String = ""
                Dim maxValue As String = ""
                GetMinMaxForLog(CurJob.welluid, CurJob.wbuid, CurJob.timeloguid, minValue, maxValue, "", "", "")

                If doCountlntTimeSpan Then GetInterval("GetMinMaxForLog", dtstart, tstext)

                Dim doClearCacheTime As Boolean = False
                logListString = ""
                ListLog = Nothing
                If logListString <> "" AndAlso logListString.Contains("<?xml version") Then ListLog = CType(Program.DeserializeObject(logListString, GetType(obj_logs)), obj_logs)

                If Not ListLog Is Nothing AndAlso Not ListLog.log Is Nothing AndAlso ListLog.log.Count > 0 Then
                Else
                    ' Having no cached log forces the master record to be rewritten once the fresh
                    ' slice is built.
                    doClearCacheTime = True
                    ' A max value starting with "0001" is the text of an unset DateTime, year 1,
                    ' and is treated as no value.
                    If maxValue.StartsWith("0001") Then maxValue = ""

                    If maxValue = "" Then
                        ' Without a known maximum, the last five minutes up to now are fetched.
                        ' With one, the five minutes before it are fetched, for example 09:55Z to
                        ' 10:00Z for a 10:00Z maximum.
                        minValue = Format(Now.AddMinutes(-5).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        maxValue = Format(Now.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    Else
                        minValue = Format(GetUtcTime(maxValue).AddMinutes(-5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    End If

                    ListLog = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, CurJob.timeloguid, minValue, "GetLog_StartAndEndTime_Full", maxValue), obj_logs)
                    If doCountlntTimeSpan Then GetInterval("Get ListLog", dtstart, tstext)
                End If

                If Not ListLog Is Nothing AndAlso Not ListLog.log Is Nothing AndAlso ListLog.log.Count >= 1 Then
                Else
                    ' When the first fetch returns nothing, a second five-minute window is tried.
                    ' It ends at the same maximum, or, when a bound is empty, runs from 5 to 1
                    ' minutes before the curMaxDate found by GetDateRange.
                    If minValue = "" OrElse maxValue = "" Then
                        minValue = Format(curMaxDate.AddMinutes(-5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        maxValue = Format(curMaxDate.AddMinutes(-1), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    Else
                        minValue = Format(GetUtcTime(maxValue).AddMinutes(-5), "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                    End If
                    ListLog = CType(GetDataFromServer(CurJob.welluid, CurJob.wbuid, CurJob.timeloguid, minValue, "GetLog_StartAndEndTime_Full", maxValue), obj_logs)
                    If doCountlntTimeSpan Then GetInterval("Get ListLog", dtstart, tstext)
                End If

                ' logListString receives the serialized XML of the fetched slice. That XML is what
                ' gets saved to the master record below.
                BuildTblAllLogCurveInfos(ListLog, logListString, arrTimeValues, True)
                If doCountlntTimeSpan Then GetInterval("BuildTblAllLogCurveInfos", dtstart, tstext)
                ' The master record is rewritten only when the cache had no log or GetDateRange
                ' flagged stale range or row values.
                If doClearCacheTime OrElse NeedSaveMaxRow Then
                    UpdateAzureTblLogMaster(curJob.wbuid, curJob.timeloguid, tblLogMasterIsEmpty, startDateTime, True, False, logListString, "Time", "0", JobStartDate, JobEndDate)
                    If doCountlntTimeSpan Then GetInterval("UpdateAzureTblLogMaster", dtstart, tstext)
                End If
            Else
                ' Without a WITSML connection, the offline handler runs instead of any server
                ' query.
                ProcessWhenWorkOfflineWithWITSMLServer()
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "RequeryCriticalDataForTimeLog")
        Finally
            DONEtOQueryCriticalDataForTimeLog = True
            If doCountlntTimeSpan Then GetInterval("FillDataFortblAllLogCurveInfos", dtstart, tstext)
            If doShowMessage Then GetTimeSpan(dtend, "Total Time for FillDataFortblAllLogCurveInfos")
            If doCountlntTimeSpan Then MessageBox.Show(tstext)
        End Try
    End Sub

End Module
