' Turns a well's daily WITSML time-log XML files into drilling summaries for the NAVJobReport and
' NAV daily tables. ReadXMLFileToGetActiveDrilling reads the file for the input date, or the next
' day's file if that one is absent, and then the next day's file as well. In each file it scans
' rows whose local date is the input date for stretches where the bit is on bottom. Each stretch
' that is broken by a gap of more than 60 minutes goes to InsertRecordToNAVJobDaily. When any row
' of that date was seen, the Finally block sends one day-level row with start depth, end depth and
' a drilling flag to InsertRecordToNAVJobReport. Column positions come from the shared TS indices,
' which are saved on entry and restored on exit, and job details come from curJob.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Deployment.Application
Imports System.Security.Cryptography
Imports HawkeyeCommandline.CommandlineArg
Imports System.Data.SqlClient

Partial Module LT_Viewer

    ''' <summary>
    ''' Keeps one row per ID and drilling date by deleting any row with the same ID and DateDrilled
    ''' and then inserting the new one on the same open connection, so a repeat call for that day
    ''' replaces the row. Null strings become empty strings, and rig name, well UID, AFE and middle
    ''' company name come from curJob rather than from the arguments.
    ''' </summary>
    Sub InsertRecordToNAVJobReport(PDTID As String, DateDrilled As DateTime, ClientName As String, JobName As String,
                                    DateTimeCreated As DateTime, FromDepth As Double, ToDepth As Double, HasDrilling As Integer)
        ' Does nothing outside NAV viewer mode, so callers can invoke it unconditionally.
        If intViewer <> TypeUsage.NAV Then Exit Sub
        Dim intN As Integer = 0
        Try
            Using cnPrecheck As New SqlClient.SqlConnection(RTConnect)
                cnPrecheck.Open()
                Dim strDel = "Delete From NAVJobReport Where ID = @ID AND DateDrilled = @DateDrilled "
                Using cmdPreDel As New SqlClient.SqlCommand(strDel, cnPrecheck)
                    cmdPreDel.Parameters.AddWithValue("@ID", If(PDTID, ""))
                    ' The date is sent as a CStr string, the same form the insert below uses,
                    ' which keeps the delete key in the same form as the stored value.
                    cmdPreDel.Parameters.AddWithValue("@DateDrilled", CStr(DateDrilled))
                    intN = cmdPreDel.ExecuteNonQuery
                End Using

                ' HasTimeLog is written as a literal 1 for every row; only HasDrilling varies
                ' between calls.
                Dim StrQr As String = "Insert Into NAVJobReport([ID], [DateDrilled], [ClientName], [JobName], [DateTimeCreated], [FromDepth], [ToDepth], [DeltaDepth], [RigName], WellUID, AFE, MiddleCompanyName, HasTimeLog, HasDrilling)" &
                    " VALUES (@ID, @DateDrilled, @ClientName, @JobName, @DateTimeCreated, @FromDepth, @ToDepth, @DeltaDepth, @RigName, @WellUID, @AFE, @MiddleCompanyName, " & 1 & ", @HasDrilling)"

                Using cmdNav As New SqlClient.SqlCommand(StrQr, cnPrecheck)
                    cmdNav.Parameters.AddWithValue("@ID", If(PDTID, ""))
                    cmdNav.Parameters.AddWithValue("@DateDrilled", CStr(DateDrilled))
                    cmdNav.Parameters.AddWithValue("@ClientName", If(ClientName, ""))
                    cmdNav.Parameters.AddWithValue("@JobName", If(JobName, ""))
                    cmdNav.Parameters.AddWithValue("@DateTimeCreated", CStr(DateTimeCreated))
                    cmdNav.Parameters.AddWithValue("@FromDepth", FromDepth)
                    cmdNav.Parameters.AddWithValue("@ToDepth", ToDepth)
                    ' Rounded to two decimals through a formatted string: ToDepth 1234.567 and
                    ' FromDepth 1000 give 234.567, which is formatted as 234.57 and converted back
                    ' to a Double.
                    cmdNav.Parameters.AddWithValue("@DeltaDepth", CDbl(Format(ToDepth - FromDepth, "0.00")))
                    cmdNav.Parameters.AddWithValue("@RigName", If(curJob.RigName, ""))
                    cmdNav.Parameters.AddWithValue("@WellUID", If(curJob.welluid, ""))
                    cmdNav.Parameters.AddWithValue("@AFE", If(curJob.AFE, ""))
                    cmdNav.Parameters.AddWithValue("@MiddleCompanyName", If(curJob.MiddleCompanyName, ""))
                    cmdNav.Parameters.AddWithValue("@HasDrilling", HasDrilling)
                    intN = 0
                    intN = cmdNav.ExecuteNonQuery

                End Using

            End Using
        Catch ex As Exception
            ' Database failures are logged and swallowed, so the caller never sees them; the
            ' message box appears only in debug mode.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "InsertRecordToNAVJobReport")

        End Try

    End Sub
    ''' <summary>
    ''' InputDate is compared with each row's local date using =, so it must carry no time of day;
    ''' with a time component no row matches and nothing is recorded.
    ''' </summary>
    Public Sub ReadXMLFileToGetActiveDrilling(ByVal InputDate As DateTime)
        'this subroutine use to insert record to table NAVJobReport
        '1. Find the PDTID as static value
        '   Probably the PDTID need to lookup Tree here to double check - I skip this step at version 3.4.8
        '2. With the input date, the subroutine will read from the start of the date to the end to find The first time when depth change
        '    a. Depth is changed that means the rig is drilling
        '    b. With the first time that depth is changed, will Insert or update record to table NAVJobReport
        ' 4.0.16.67, serve GOM client, they need to keep the formation details when the rig in Dock
        Dim intDateTime As Integer = TS.DateTime
        ' Captures the current TS column indices so that the Finally block can put them back
        ' however the method exits.
        Dim intHoleDepth As Integer = TS.HoleDepth
        Dim intBitdepth As Integer = TS.BitDepth
        Dim intGTFID As Integer = TS.GTF  '4.0.16.67 Grav Hi-Side
        Dim intMTFID As Integer = TS.MTF   '4.0.16.67 Mag Hi-Side
        Dim intWOBID As Integer = TS.WOB  '4.0.16.67 Held to be the same as original history code
        Dim intDiffPressID As Integer = TS.DiffPressure  '4.0.16.67 Held to be the same as original history code
        Dim intRPMID As Integer = TS.RPM  '4.0.16.67 Revolutions
        Dim intTorqueID As Integer = TS.Torque  '4.0.16.67 Bit Torque
        Dim intROPID As Integer = TS.ROP  '4.0.16.67 rate of penetration
        Dim intGammaID As Integer = TS.Gamma  '4.0.16.67 Total Gamma

        Dim boolIsNewDay As Boolean = False
        Dim strFilePath As String = ""

        ' -9999.95 marks a depth that has not been set yet; it is only ever assigned from this
        ' literal, so the exact = and <> comparisons against it match.
        Dim dblCurrentHoleDepth As Double = -9999.95
        Dim dblCurrentBitDepth As Double = -9999.95
        Dim dblToDepth As Double = -9999.95

        Dim dateDataTime As DateTime
        Dim dateToDate As DateTime = DefaultDate
        Dim dateFromDate As DateTime = DefaultDate
        Dim dateFromDateFalse As DateTime = DefaultDate

        ' dateFromDate/dblFromDepth hold the start of the current on-bottom segment,
        ' dateToDate/dblToDepth hold its latest on-bottom row, the False pair holds the end of the
        ' last closed segment, and dblFromDepthTrue holds the day's starting depth.
        Dim dblFromDepth As Double = -9999.95
        Dim dblFromDepthFalse As Double = -9999.95
        Dim dblFromDepthTrue As Double = -9999.95
        Dim dblToDepthTrue As Double = -9999.95
        Dim boolHasDrilling As Boolean = False '3.7.8.32
        Dim boolHasDrillingTrue As Boolean = False  '3.7.8.32

        Try
            ReleaseMemory()
            Dim dateStartTime As DateTime = Now
            Dim strFolder As String = CheckValidFileName(curJob.TimeLogUID)
            Dim strWellFolder As String = FolderRTJob & "\" & strFolder
            ' Daily files sit under the job folder named from the sanitized TimeLogUID, as
            ' year_MM_dd.xml with zero-padded month and day.
            strFilePath = strWellFolder & "\" & InputDate.Year & "_" & Format(InputDate.Month, "00") & "_" & Format(InputDate.Day, "00") & ".xml"
            Dim ser As New XmlSerializer(GetType(WITSML_1_3_1_1.obj_logs))
            Dim logs As WITSML_1_3_1_1.obj_logs = Nothing
            If Not File.Exists(strFilePath) Then

                'Cause that new well has next day early than current day, will make the program stop
                'the program Status
                boolIsNewDay = True     'this code should find the next day file in case that the well has next data with next day.
                ' With no file for InputDate, the next day's file is read instead, and
                ' boolIsNewDay stops the second pass from reading it again; its rows still count
                ' only where their local date equals InputDate.
                strFilePath = strWellFolder & "\" & InputDate.AddDays(1).Year & "_" & Format(InputDate.AddDays(1).Month, "00") & "_" & Format(InputDate.AddDays(1).Day, "00") & ".xml"
                ' Returning here still runs Finally, which restores TS but writes nothing because
                ' no row or depth has been found.
                If Not File.Exists(strFilePath) Then Exit Sub
            End If
            Using sr As New StreamReader(strFilePath)
                Try
                    ' A file that fails to deserialize is logged and treated as empty, which ends
                    ' the method at the check that follows.
                    logs = ser.Deserialize(sr)
                Catch ex As Exception
                    LogException(ex, "FilePath: " & strFilePath)
                    logs = Nothing
                End Try
            End Using
            'for troug can have logs = Nothing and dataRowCount = 0, only for real time
            If TS.DateTime = -1 OrElse logs Is Nothing OrElse logs.log.Count = 0 OrElse logs.log(0).dataRowCount = 0 Then Exit Sub
            If logs.log IsNot Nothing AndAlso logs.log.Count > 0 Then
                Dim wellLog = logs.log(0)
                ' Only the first log in the file is used; each logData entry is one
                ' comma-separated row, indexed by the TS column numbers.
                Dim LogDatas() As String = wellLog.logData.ToArray
                Dim lastRow As Integer = wellLog.logData.Count - 1
                ' With fewer than two rows, this file is not scanned and control goes straight to
                ' the next day's file.
                If lastRow < 1 Then GoTo NextStep
                Dim lastData() As String = LogDatas(lastRow).Split(",")

                'mark this one to mark TS.Datetime = -1 for NISKU raw data 3.8.63
                Dim ADate As DateTime = DefaultDate
                ' The last row's timestamp alone can mark the day as having data; the bounds check
                ' guards against a last row shorter than the DateTime index.
                If TS.DateTime <= lastData.GetUpperBound(0) Then
                    ADate = GetUtcTime(lastData(TS.DateTime)).ToLocalTime
                    If ADate.Date = InputDate Then boolHasDrilling = True
                End If

                Dim dblHoleDepths As Double = -9999.95
                Dim dblLastDepth As Double = -9999.95
                ' The last row's hole depth is the reference for the early exit below: if the
                ' first row on InputDate already has this depth, the hole did not deepen across
                ' the file.
                If TS.HoleDepth >= 0 AndAlso IsNumeric(lastData(TS.HoleDepth)) AndAlso IsNumeric(lastData(TS.HoleDepth)) Then dblLastDepth = lastData(TS.HoleDepth)

                For i As Integer = 0 To lastRow
                    Dim RowData() As String = LogDatas(i).Split(",")
                    dateDataTime = GetUtcTime(RowData(TS.DateTime)).ToLocalTime
                    ' Any row dated InputDate, even one without depths, sets boolHasDrilling,
                    ' which later decides whether a NAVJobReport row is written at all.
                    If dateDataTime.Date = InputDate Then boolHasDrilling = True

                    If TS.HoleDepth >= 0 AndAlso TS.BitDepth >= 0 AndAlso IsNumeric(RowData(TS.HoleDepth)) AndAlso IsNumeric(RowData(TS.BitDepth)) Then
                        dblCurrentHoleDepth = RowData(TS.HoleDepth)
                        dblCurrentBitDepth = RowData(TS.BitDepth)
                        ' Only rows on InputDate with a non-negative hole depth take part;
                        ' IsNumeric guards the implicit string-to-Double conversions above.
                        If dateDataTime.Date = InputDate AndAlso dblCurrentHoleDepth >= 0 Then
                            If dblHoleDepths = -9999.95 Then
                                dblHoleDepths = RowData(TS.HoleDepth)
                                If dblLastDepth <> -9999.95 Then
                                    ' For example, a last row at 2500.00 and a first InputDate row
                                    ' at 2500.005 differ by 0.005, so the day's start depth
                                    ' becomes 2500.005 and the loop ends without opening any
                                    ' segment.
                                    If Math.Abs(dblLastDepth - dblHoleDepths) < 0.01 Then
                                        If dblFromDepthTrue = -9999.95 Then
                                            dblFromDepthTrue = dblHoleDepths
                                        End If
                                        Exit For
                                    End If
                                End If
                            End If
                            ' On bottom means bit depth within 0.1 of hole depth. The next-day
                            ' pass uses the same tolerance.
                            If dblCurrentBitDepth >= 0 AndAlso Math.Abs(dblCurrentHoleDepth - dblCurrentBitDepth) < 0.1 Then
                                ' The first on-bottom row opens a segment and also fixes the day's
                                ' starting depth, overwriting any off-bottom depth recorded before
                                ' it.
                                If dblFromDepth = -9999.95 Then
                                    dateFromDate = dateDataTime
                                    dblFromDepth = dblCurrentHoleDepth
                                    dblFromDepthTrue = dblFromDepth
                                Else
                                    ' E.g. on bottom at 08:00 at 1000, at 08:30 at 1010, then at
                                    ' 10:00 at 1010.5: the 90-minute gap writes a daily record for
                                    ' 08:00–08:30, 0.5 hours and 10 depth units, and a new segment
                                    ' starts at 10:00 and 1010.5.
                                    If (dateDataTime - dateToDate).TotalMinutes > 60 Then
                                        dateFromDateFalse = dateToDate
                                        dblFromDepthFalse = dblToDepth
                                        ' The hours and depth arguments fall back to 0 when the
                                        ' segment's end is not after its start.
                                        InsertRecordToNAVJobDaily(curJob.pdtID, InputDate, curJob.ClientName, curJob.WellName, Now.ToUniversalTime, dateFromDate, dateFromDateFalse, dblFromDepth, dblFromDepthFalse, IIf(dateFromDateFalse > dateFromDate, (dateFromDateFalse - dateFromDate).TotalHours, 0), IIf(dblFromDepthFalse > dblFromDepth, dblFromDepthFalse - dblFromDepth, 0))
                                        dateFromDate = dateDataTime
                                        dblFromDepth = dblCurrentHoleDepth
                                    End If
                                End If
                                ' Every on-bottom row moves the segment end forward, so the
                                ' 60-minute gap is measured from the latest on-bottom row.
                                dateToDate = dateDataTime
                                dblToDepth = dblCurrentHoleDepth
                            Else
                                ' Off-bottom rows set the day's starting depth only if nothing has
                                ' set it yet.
                                If dblFromDepthTrue = -9999.95 Then dblFromDepthTrue = dblCurrentHoleDepth
                            End If
                        End If
                    End If
                Next
            End If

NextStep:        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'reopen file for next day and read to first time depth is changed

            If boolIsNewDay Then
                'the holeDepth maybe does not exist at the begin section
                'but we still need to invoke Insert in query below!
            Else
                ' The segment state carries over from the first pass, so a segment can continue
                ' across the two files, and only rows whose local date is still InputDate are
                ' used.
                Dim InputDate2 As DateTime = InputDate.AddDays(1)
                strFilePath = strWellFolder & "\" & InputDate2.Year & "_" & Format(InputDate2.Month, "00") & "_" & Format(InputDate2.Day, "00") & ".xml"
                If Not File.Exists(strFilePath) Then GoTo Exiting
                Dim logsFalse As WITSML_1_3_1_1.obj_logs = Nothing
                Using srFalse As New StreamReader(strFilePath)
                    Try
                        logsFalse = ser.Deserialize(srFalse)
                    Catch ex As Exception
                        LogException(ex, "FilePath: " & strFilePath)
                        logsFalse = Nothing
                    End Try
                End Using
                'for troug can have logs = Nothing and dataRowCoun, only for real time
                If logsFalse Is Nothing OrElse logsFalse.log.Count = 0 OrElse logsFalse.log(0).dataRowCount = 0 Then GoTo Exiting
                ' Mirrors the first pass, except that a missing or unreadable file, or one with
                ' fewer than two rows, jumps to Exiting.
                If logsFalse.log IsNot Nothing AndAlso logsFalse.log.Count > 0 Then
                    Dim wellLog = logsFalse.log(0)
                    Dim LogDatas() As String = wellLog.logData.ToArray
                    Dim lastRow As Integer = wellLog.logData.Count - 1
                    If lastRow < 1 Then GoTo Exiting
                    Dim lastData() As String = LogDatas(lastRow).Split(",")
                    Dim ADate As DateTime = DefaultDate
                    If TS.DateTime <= lastData.GetUpperBound(0) Then
                        ADate = GetUtcTime(lastData(TS.DateTime)).ToLocalTime
                        ' The comparison is with InputDate, so a next-day file whose last row
                        ' already falls on the following day does not set the flag.
                        If ADate.Date = InputDate Then boolHasDrilling = True
                    End If

                    Dim dblHoleDepthsFalse As Double = -9999.95
                    Dim dblLastDepth As Double = -9999.95
                    If TS.HoleDepth >= 0 AndAlso IsNumeric(lastData(TS.HoleDepth)) AndAlso IsNumeric(lastData(TS.HoleDepth)) Then dblLastDepth = lastData(TS.HoleDepth)

                    For i As Integer = 0 To lastRow
                        Dim RowData() As String = LogDatas(i).Split(",")
                        Dim itemLength As Integer = RowData.GetUpperBound(0)
                        dateDataTime = GetUtcTime(RowData(TS.DateTime)).ToLocalTime
                        If dateDataTime.Date = InputDate Then boolHasDrilling = True

                        If TS.HoleDepth >= 0 AndAlso TS.BitDepth >= 0 AndAlso IsNumeric(RowData(TS.HoleDepth)) AndAlso IsNumeric(RowData(TS.BitDepth)) Then
                            dblCurrentHoleDepth = RowData(TS.HoleDepth)
                            dblCurrentBitDepth = RowData(TS.BitDepth)
                            If dateDataTime.Date = InputDate AndAlso dblCurrentHoleDepth >= 0 Then
                                If dblHoleDepthsFalse = -9999.95 Then
                                    dblHoleDepthsFalse = RowData(TS.HoleDepth)
                                    If dblLastDepth <> -9999.95 Then
                                        ' Here dblFromDepthTrue may already hold a value from the
                                        ' first pass; that value is kept and only the loop ends.
                                        If Math.Abs(dblLastDepth - dblHoleDepthsFalse) < 0.01 Then
                                            If dblFromDepthTrue = -9999.95 Then
                                                dblFromDepthTrue = dblHoleDepthsFalse
                                            End If
                                            Exit For
                                        End If
                                    End If
                                End If
                                ' This pass uses the same 0.1 tolerance for bit on bottom.
                                If dblCurrentBitDepth >= 0 AndAlso Math.Abs(dblCurrentHoleDepth - dblCurrentBitDepth) < 0.1 Then
                                    If dblFromDepth = -9999.95 Then
                                        dateFromDate = dateDataTime
                                        dblFromDepth = dblCurrentHoleDepth
                                        ' As in the first pass, the day's starting depth is reset
                                        ' here only when no segment has been opened yet in either
                                        ' file.
                                        dblFromDepthTrue = dblFromDepth
                                    Else
                                        '3.7.8.27, should be X-Min for different criteria with standRecord
                                        If (dateDataTime - dateToDate).TotalMinutes > 60 Then
                                            'create standRecord
                                            dateFromDateFalse = dateToDate
                                            dblFromDepthFalse = dblToDepth
                                            InsertRecordToNAVJobDaily(curJob.pdtID, InputDate, curJob.ClientName, curJob.WellName, Now.ToUniversalTime, dateFromDate, dateFromDateFalse, dblFromDepth, dblFromDepthFalse, IIf(dateFromDateFalse > dateFromDate, (dateFromDateFalse - dateFromDate).TotalHours, 0), IIf(dblFromDepthFalse > dblFromDepth, dblFromDepthFalse - dblFromDepth, 0))
                                            dateFromDate = dateDataTime
                                            dblFromDepth = dblCurrentHoleDepth
                                        End If
                                    End If
                                    dateToDate = dateDataTime
                                    dblToDepth = dblCurrentHoleDepth
                                Else
                                    If dblFromDepthTrue = -9999.95 Then dblFromDepthTrue = dblCurrentHoleDepth
                                End If
                            End If
                        End If
                    Next
                End If

            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Exiting:
            ' Leaving here still runs Finally, where the open segment and the day summary are
            ' written.
            Exit Sub

        Catch ex As Exception
            ' Exceptions from the scan are logged here, and Finally still writes records from
            ' whatever rows were processed before the failure.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadXMLFileToGetActiveDrilling on file" & strFilePath)

        Finally
            ' The TS indices are restored before any record is written, so this also happens when
            ' the scan throws.
            TS.DateTime = intDateTime
            TS.HoleDepth = intHoleDepth
            TS.BitDepth = intBitdepth
            TS.GTF = intGTFID   '4.0.16.67 Grav Hi-Side
            TS.MTF = intMTFID    '4.0.16.67 Mag Hi-Side
            TS.WOB = intWOBID   '4.0.16.67 Held to be the same as original history code
            TS.DiffPressure = intDiffPressID   '4.0.16.67 Held to be the same as original history code
            TS.RPM = intRPMID    '4.0.16.67 Revolutions
            TS.Torque = intTorqueID    '4.0.16.67 Bit Torque
            TS.ROP = intROPID    '4.0.16.67 rate of penetration
            TS.Gamma = intGammaID    '4.0.16.67 Total Gamma
            ' The segment still open at the end is written only if it gained depth; one whose end
            ' equals its start is dropped. Its end also becomes dblFromDepthFalse, the day's end
            ' depth used below.
            If dblFromDepth >= 0 AndAlso dblToDepth > dblFromDepth Then
                dateFromDateFalse = dateToDate
                dblFromDepthFalse = dblToDepth
                InsertRecordToNAVJobDaily(curJob.pdtID, InputDate, curJob.ClientName, curJob.WellName, Now.ToUniversalTime, dateFromDate, dateFromDateFalse, dblFromDepth, dblFromDepthFalse, IIf(dateFromDateFalse > dateFromDate, (dateFromDateFalse - dateFromDate).TotalHours, 0), IIf(dblFromDepthFalse > dblFromDepth, dblFromDepthFalse - dblFromDepth, 0))
            End If

            '3.7.8.32, add logic to fix jira: INC0012228 / case 138547
            If boolHasDrilling Then
                ' The day's end depth is the end of the last written segment. Example: start 1000
                ' with a last segment ending at 1050 gives 1000 to 1050 and HasDrilling 1.
                dblToDepthTrue = dblFromDepthFalse
                If dblToDepthTrue <> -9999.95 AndAlso dblFromDepthTrue <> -9999.95 AndAlso dblToDepthTrue > dblFromDepthTrue Then boolHasDrillingTrue = True
                ' Without a deeper end, the end depth is set equal to the start, so the report row
                ' records, say, 1000 to 1000, a DeltaDepth of 0 and HasDrilling 0.
                If Not boolHasDrillingTrue Then
                    If dblFromDepthTrue <> -9999.95 Then
                        dblToDepthTrue = dblFromDepthTrue
                    End If
                End If
                ' If neither depth was ever found, both -9999.95 markers are passed through to the
                ' report row; InsertRecordToNAVJobReport writes nothing outside NAV mode.
                InsertRecordToNAVJobReport(curJob.pdtID, InputDate, curJob.ClientName, curJob.WellName, Now.ToUniversalTime, dblFromDepthTrue,
                                                            dblToDepthTrue, IIf(boolHasDrillingTrue, 1, 0))

            End If

        End Try
    End Sub

End Module
