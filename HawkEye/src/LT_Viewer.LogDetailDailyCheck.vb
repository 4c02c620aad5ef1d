' Walks one wellbore/log pair backward a day at a time, from EndDate down to StartDate, and checks
' each day's row in tblLogDetail. For each day it keeps the stored log text, regenerates it
' through GetAndSaveTimeLog, or inserts a new row when none exists. It then writes the row back
' either as compressed text in strXML or as FastSerializedData bytes, chosen by UseGZipToCompress.
' For days that end up with data, it mirrors the XML to a per-log file beside a saved-date file
' and removes the day from the shared strNoLogDates. After the loop it pushes that list to
' tblLogMaster. A separate routine replaces NAVJobDaily rows for a drilled interval.
Imports System.Data.SqlClient
Imports System.IO
Imports HawkeyeCommandline
Imports CommonHawkeyeClasses.HawkeyeClasses
Imports NAVManger.NAVClass
Imports Geo_Hawk.geo_Constants
Imports CommonHawkeyeClasses
Imports NAVManger

Partial Module LT_Viewer

    ''' <summary>
    ''' A Nothing value is bound as an empty string, so no parameter is left without a value.
    ''' AddWithValue infers the type from a .NET String, so every value goes to SQL as text; dates
    ''' and numbers must be formatted by the caller.
    ''' </summary>
    Private Sub AddSqlTextParameter(cmd As SqlCommand, name As String, value As String)
        cmd.Parameters.AddWithValue(name, If(value, ""))
    End Sub

    ''' <summary>
    ''' Binds the four columns that identify one tblLogDetail row. ID comes from curJob.pdtID rather
    ''' than from an argument, so curJob must be set before any call.
    ''' </summary>
    Private Sub AddLogDetailKeys(cmd As SqlCommand, wbUID As String, LogUID As String, StartStr As String)
        AddSqlTextParameter(cmd, "@ID", curJob.pdtID)
        AddSqlTextParameter(cmd, "@wbUID", wbUID)
        AddSqlTextParameter(cmd, "@LogUID", LogUID)
        AddSqlTextParameter(cmd, "@startStr", StartStr)
    End Sub

    ''' <summary>
    ''' arr carries StartDate, EndDate, wbUID, LogUID and an optional BeingMonitored flag at index
    ''' 4. Days run newest first, so a StartDate three days before EndDate processes four days.
    ''' Because the Do loop tests at its end, EndDate is processed once even when StartDate is later
    ''' than it.
    ''' </summary>
    Public Sub CheckAllTblLogDetail(arr As Object())
        Dim timeStart As DateTime = Now
        Try
            ' Shared flag, set inside the loop whenever a day is removed from strNoLogDates and
            ' read after the loop to decide whether tblLogMaster needs writing.
            NeedUpdateNoLogDates = False
            Dim StartDate As DateTime = arr(0)
            Dim EndDate As DateTime = arr(1)
            Dim wbUID As String = arr(2)
            Dim LogUID As String = arr(3)
            Dim BeingMonitored As Boolean = False
            ' Index 4 is read only when the array has at least five elements; otherwise the log
            ' counts as not monitored.
            If arr.GetUpperBound(0) >= 4 Then BeingMonitored = arr(4)
            Dim dt As DateTime = EndDate
            ' Year 1 is the value of an unset DateTime, so a missing EndDate ends the run before
            ' any database work.
            If dt.Year = 1 Then
                Exit Sub
            End If
            If dt.Year = 1000 Then
                Exit Sub
            End If
            Dim FirstDateStr As String = dt.ToLongDateString
            Dim LastDateStr As String = EndDate.ToLongDateString
            If dt.Year = 1000 Then
                Exit Sub
            End If
            Dim LastActivity As String = ""
            ' One connection object serves every day; each command closes and reopens it through
            ' CloseSQL_Connection and OpenSQL_Connection.
            Dim cnn As New SqlConnection(RTConnect)
            ' Declared outside the loop: once any day's FastSerializedData decodes to non-blank
            ' text this becomes False and stays False for the remaining days, which turns off the
            ' strXML-to-binary conversion in the no-save branch for them.
            Dim UsingJSON As Boolean = True
            Do
                ' Each day's row is keyed by its midnight start, e.g. a dt of the 5th of a month
                ' gives StartStr "yyyy-05-05T00:00:00" with the year filled in.
                Dim dateTxt As String = Format(dt, "yyyy-MM-dd")
                Dim StartStr As String = dateTxt & "T00:00:00"
                Dim BigEndValue As String = ""
                Dim SmallEndValue As String = ""
                Dim EndStr As String = ""
                Dim HasNoData As Boolean = False
                Dim NeedSaveData As Boolean = False
                ' CType(False, String) yields "False"; endStr stores the words "True" or "False"
                ' as text, and this is the default before a row is read.
                Dim EndStrForUpdate As String = CType(False, String)
                Dim rtBigModified As DateTime = Nothing
                Dim NeedSaveBigModified As Boolean = False
                Dim blnBigModifiedNull As Boolean = False
                Dim NeedSaveFastSerializer As Boolean = False
                Dim NeedSaveMaxEndOnNextDate As Boolean = False
                Dim strFastSerilizedXml As String = ""
                Dim LineOfFsActionString As String = ""
                Dim rowsEffected As Integer = -1
                Dim NeedCheckFiltered As Boolean = False
                Dim NeedCheckFiltered2 As Boolean = False
                Dim strReadMaxEndOnNextDate As String = ""
                Dim time1 As DateTime = Now
                Try
                    Dim SQL_Query As String = ""
                    ' The GZip query omits FastSerializedData, so the later read of that column is
                    ' guarded by the same flag.
                    If UseGZipToCompress Then
                        SQL_Query = "SELECT strXML, endStr, BigModified FROM tblLogDetail WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                    Else
                        SQL_Query = "SELECT strXML, endStr, BigModified, FastSerializedData FROM tblLogDetail WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                    End If

                    OpenSQL_Connection(cnn)
                    Dim cmd As New SqlCommand(SQL_Query, cnn)
                    AddLogDetailKeys(cmd, wbUID, LogUID, StartStr)
                    ' If the connection still cannot be opened, the whole Sub exits: remaining
                    ' days are skipped and tblLogMaster is not updated. The Finally still closes
                    ' the connection.
                    If cnn.State = ConnectionState.Closed Then OpenSQL_Connection(cnn)
                    If cnn.State <> ConnectionState.Open Then Exit Sub
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        If reader.HasRows Then
                            HasNoData = False
                            ' Only the first row matching the key is used.
                            reader.Read()
                            ' strReadMaxEndOnNextDate carries the day's log text through the rest
                            ' of the iteration. It starts as strXML and may be replaced by decoded
                            ' FastSerializedData or by freshly generated text.
                            strReadMaxEndOnNextDate = CType(IIf(IsDBNull(reader("strXML")), "", reader("strXML")), String)
                            EndStr = CType(IIf(IsDBNull(reader("endStr")), "", reader("endStr")), String)

                            If UseGZipToCompress = False Then
                                If Not IsDBNull(reader("FastSerializedData")) Then
                                    Dim ArrByte As Byte() = CType(reader("FastSerializedData"), Byte())
                                    Dim strXML_Temp As String = ""


                                    ' ReadFastSerializer fills strXML_Temp; decoded binary wins
                                    ' over strXML only when it succeeds and is not blank.
                                    If ReadFastSerializer(ArrByte, strXML_Temp, True) = True Then
                                        If strXML_Temp.Trim() <> "" Then
                                            UsingJSON = False
                                            strReadMaxEndOnNextDate = strXML_Temp

                                        End If
                                    End If
                                End If
                            End If

                            ' A null BigModified is replaced by the current UTC time and flagged,
                            ' so the step after the write-back stores it and the row and
                            ' saved-date file agree.
                            If IsDBNull(reader("BigModified")) Then
                                rtBigModified = Now.ToUniversalTime
                                rtBigModified = New DateTime(rtBigModified.Ticks, DateTimeKind.Utc)
                                blnBigModifiedNull = True
                            Else
                                rtBigModified = reader("BigModified")
                                blnBigModifiedNull = False
                            End If

                            ' EndStrForUpdate starts as the stored endStr, or "False" when that
                            ' column is empty.
                            If EndStr = "" Then
                                EndStrForUpdate = CType(False, String)

                            Else
                                EndStrForUpdate = EndStr

                            End If

                            ' Today's row (by UTC date) is always treated as unfinished.
                            ' Yesterday's keeps "True" only if it was stored as "True", and any
                            ' other stored value is normalised to "False".
                            Dim TodayUtc As DateTime = Now.ToUniversalTime.Date
                            If dt.Date = Now.ToUniversalTime.Date Then
                                EndStr = "False"
                                EndStrForUpdate = CType(False, String)

                            ElseIf dt.Date = Now.AddDays(-1).ToUniversalTime.Date Then
                                If EndStr = "True" Then

                                    EndStr = "True"
                                    EndStrForUpdate = CType(True, String)

                                Else
                                    EndStr = "False"
                                    EndStrForUpdate = CType(False, String)
                                End If
                            End If

                            ' A monitored log discards the cached text, which forces the
                            ' empty-text branch below to regenerate the day.
                            If BeingMonitored Then strReadMaxEndOnNextDate = ""
                            CloseSQL_Connection(cnn)


                            ' Empty text means the day is regenerated. A non-empty result marks
                            ' the row for rewriting; an empty result sets NeedSaveData, which
                            ' skips the file mirroring and the strNoLogDates cleanup for this day.
                            If strReadMaxEndOnNextDate = "" Then
                                Dim arrProperty As Object() = {wbUID, LogUID, "GetLog_StartAndEndTime", dt, dt}
                                strReadMaxEndOnNextDate = GetAndSaveTimeLog(arrProperty, EndStrForUpdate, True, BigEndValue)
                                If strReadMaxEndOnNextDate <> "" Then
                                    NeedSaveData = False
                                    NeedSaveMaxEndOnNextDate = True
                                Else
                                    NeedSaveData = True
                                End If
                            Else
                                ' A stored "True" marks a finished day whose text is kept without
                                ' regenerating.
                                If EndStr = "True" Then
                                    NeedSaveData = False
                                    If CBool(EndStrForUpdate) Then
                                        NeedSaveMaxEndOnNextDate = False
                                    Else
                                        NeedSaveMaxEndOnNextDate = True
                                    End If
                                ElseIf EndStrForUpdate = True Then
                                    NeedSaveData = False
                                    If EndStr <> EndStrForUpdate Then
                                        NeedSaveMaxEndOnNextDate = True
                                    Else
                                        NeedSaveMaxEndOnNextDate = False
                                    End If
                                Else
                                    ' dt equals EndDate only on the first, newest day of the run.
                                    ' The shared NeedSaveMaxRow decides whether that day is
                                    ' regenerated or simply marked finished and re-saved with its
                                    ' existing text.
                                    If dt = EndDate Then
                                        Dim strNew As String = ""
                                        Dim EndDateTimeStr As String = dt.ToLongDateString
                                        Dim MaxEndTimeStr As String = EndDate.ToLongDateString

                                        If NeedSaveMaxRow Then
                                            Dim arrProperty As Object() = {wbUID, LogUID, "GetLog_StartAndEndTime", EndDate, EndDate}
                                            strReadMaxEndOnNextDate = GetAndSaveTimeLog(arrProperty, EndStrForUpdate, True, BigEndValue)
                                            If strReadMaxEndOnNextDate <> "" Then
                                                NeedSaveData = False
                                                NeedSaveMaxEndOnNextDate = True
                                            Else
                                                NeedSaveData = True

                                            End If


                                        Else
                                            NeedSaveData = False
                                            If EndStr = "True" Then
                                                NeedSaveMaxEndOnNextDate = False
                                            Else
                                                EndStrForUpdate = "True"
                                                NeedSaveMaxEndOnNextDate = True
                                            End If
                                        End If
                                    Else
                                        ' Older unfinished days are regenerated and, if that
                                        ' yields text, marked finished with "True".
                                        Dim arrProperty As Object() = {wbUID, LogUID, "GetLog_StartAndEndTime", dt, dt}
                                        strReadMaxEndOnNextDate = GetAndSaveTimeLog(arrProperty, EndStrForUpdate, True, BigEndValue)
                                        If strReadMaxEndOnNextDate <> "" Then
                                            NeedSaveData = False
                                            NeedSaveMaxEndOnNextDate = True
                                            EndStrForUpdate = "True"
                                        Else
                                            NeedSaveData = True
                                        End If
                                    End If
                                End If


                            End If
                        Else
                            ' No row for this day yet: generate the log; non-empty text is
                            ' inserted in the HasNoData branch below.
                            HasNoData = True

                            CloseSQL_Connection(cnn)
                            Dim arrProperty As Object() = {wbUID, LogUID, "GetLog_StartAndEndTime", dt, dt}
                            strReadMaxEndOnNextDate = GetAndSaveTimeLog(arrProperty, EndStrForUpdate, True, BigEndValue)
                            If strReadMaxEndOnNextDate <> "" Then
                                NeedSaveData = False
                                NeedSaveMaxEndOnNextDate = True
                            Else
                                NeedSaveData = True
                            End If
                        End If

                        ' Existing row: rewrite it when flagged; otherwise possibly backfill
                        ' FastSerializedData from strXML.
                        If HasNoData = False Then
                            If NeedSaveMaxEndOnNextDate Then
                                Dim timenext As DateTime = Now
                                If UseGZipToCompress Then
                                    ' GZip mode stores the text compressed by frm3D.CompressData
                                    ' and passed through InsertDelimeter in the strXML column.
                                    Dim tempCompressNew As String = frm3D.CompressData(strReadMaxEndOnNextDate)
                                    tempCompressNew = InsertDelimeter(tempCompressNew)
                                    ' The return value is unused; the call matters for its side
                                    ' effect of caching today's last data row in
                                    ' curLastRowOfTimeLog.
                                    If CheckAndGetLastRowOfTimeLog(StartStr, strReadMaxEndOnNextDate) <> "" Then

                                    End If

                                    ' Refreshing BigModified to now makes it differ from the
                                    ' saved-date file, so the XML file mirror below is rewritten.
                                    rtBigModified = Now.ToUniversalTime()
                                    rtBigModified = New DateTime(rtBigModified.Ticks, DateTimeKind.Utc)

                                    LastActivity = "Update"


                                    Dim sSQL As String = "UPDATE tblLogDetail SET strXML = @strXML, endStr = @endStr, BigEndValue = @BigEndValue, SmallEndValue = @SmallEndValue, BigModified = @BigModified WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                                    ' Close then open gives each command a freshly opened
                                    ' connection whatever state earlier steps left it in.
                                    CloseSQL_Connection(cnn)
                                    OpenSQL_Connection(cnn)
                                    Dim cmd6 As New SqlCommand(sSQL, cnn)
                                    AddSqlTextParameter(cmd6, "@strXML", tempCompressNew)
                                    AddSqlTextParameter(cmd6, "@endStr", EndStrForUpdate)
                                    AddSqlTextParameter(cmd6, "@BigEndValue", BigEndValue)
                                    AddSqlTextParameter(cmd6, "@SmallEndValue", SmallEndValue)
                                    ' This write keeps milliseconds, while inserts and the null
                                    ' fill store whole seconds; the file comparison later formats
                                    ' both sides to seconds.
                                    AddSqlTextParameter(cmd6, "@BigModified", Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss.fff"))
                                    AddLogDetailKeys(cmd6, wbUID, LogUID, StartStr)

                                    rowsEffected = cmd6.ExecuteNonQuery()


                                Else
                                    ' The text is normalised to plain XML: XML passes through and
                                    ' text with the prefix below is decompressed. Any other prefix
                                    ' leaves strJsonXml empty, which is still serialized and
                                    ' written.
                                    Dim strJsonXml As String = ""
                                    If strReadMaxEndOnNextDate.StartsWith("<?xml") OrElse strReadMaxEndOnNextDate.StartsWith("<log") Then
                                        strJsonXml = strReadMaxEndOnNextDate
                                    ElseIf strReadMaxEndOnNextDate.StartsWith("H4sIAAAAAAA") Then 'GZip Compress Bytes
                                        strJsonXml = DeCompressData(strReadMaxEndOnNextDate, False)
                                    End If

                                    Dim ArDataDetail As Byte() = WriteFastSerializer(strJsonXml, "", "", "", True, False)
                                    ' This path updates only FastSerializedData; the existing
                                    ' strXML column is left as it was.
                                    Dim sSQL As String = "UPDATE tblLogDetail SET FastSerializedData = @ArrByte,  endStr = @endStr, BigEndValue = @BigEndValue, SmallEndValue = @SmallEndValue, BigModified = @BigModified WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                                    CloseSQL_Connection(cnn)
                                    OpenSQL_Connection(cnn)

                                    Using cmd6 As New SqlCommand(sSQL, cnn)
                                        cmd6.Parameters.Add(New SqlClient.SqlParameter("@ArrByte", ArDataDetail))
                                        AddSqlTextParameter(cmd6, "@endStr", EndStrForUpdate)
                                        AddSqlTextParameter(cmd6, "@BigEndValue", BigEndValue)
                                        AddSqlTextParameter(cmd6, "@SmallEndValue", SmallEndValue)
                                        AddSqlTextParameter(cmd6, "@BigModified", Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss.fff"))
                                        AddLogDetailKeys(cmd6, wbUID, LogUID, StartStr)
                                        cmd6.ExecuteNonQuery()
                                    End Using


                                End If
                            Else
                                ' The row needs no rewrite, but in binary mode with text coming
                                ' from strXML, the text is copied into FastSerializedData so later
                                ' reads take the binary path. This happens only when it normalises
                                ' to XML.
                                If (Not UseGZipToCompress) AndAlso UsingJSON Then
                                    Dim strJsonXml As String = ""
                                    If strReadMaxEndOnNextDate.StartsWith("<?xml") OrElse strReadMaxEndOnNextDate.StartsWith("<log") Then
                                        strJsonXml = strReadMaxEndOnNextDate
                                    ElseIf strReadMaxEndOnNextDate.StartsWith("H4sIAAAAAAA") Then 'GZip Compress Bytes
                                        strJsonXml = DeCompressData(strReadMaxEndOnNextDate, False)
                                    End If

                                    If strJsonXml.StartsWith("<?xml") OrElse strJsonXml.StartsWith("<log") Then

                                        Dim ArDataDetail As Byte() = WriteFastSerializer(strJsonXml, "", "", "", True, False)
                                        Dim sSQL As String = "UPDATE tblLogDetail SET FastSerializedData = @ArrByte WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "

                                        CloseSQL_Connection(cnn)
                                        OpenSQL_Connection(cnn)

                                        Using cmd6 As New SqlCommand(sSQL, cnn)
                                            cmd6.Parameters.Add(New SqlClient.SqlParameter("@ArrByte", ArDataDetail))
                                            AddLogDetailKeys(cmd6, wbUID, LogUID, StartStr)
                                            rowsEffected = cmd6.ExecuteNonQuery()
                                        End Using


                                    End If

                                End If

                            End If

                        Else
                            ' New-day branch: a row is inserted only when generation produced
                            ' text.
                            If NeedSaveMaxEndOnNextDate Then
                                rtBigModified = Now.ToUniversalTime()
                                rtBigModified = New DateTime(rtBigModified.Ticks, DateTimeKind.Utc)
                                If UseGZipToCompress Then
                                    Dim tempCompressNew As String = frm3D.CompressData(strReadMaxEndOnNextDate)
                                    tempCompressNew = InsertDelimeter(tempCompressNew)

                                    LastActivity = "Insert"


                                    Dim newRecordSQL_SQL As String = "INSERT INTO tblLogDetail (ID, wbUID, LogUID, startStr, endStr, strXML, BigEndValue, BigModified) VALUES (@ID, @wbUID, @LogUID, @startStr, @endStr, @strXML, @BigEndValue, @BigModified)"
                                    CloseSQL_Connection(cnn)
                                    OpenSQL_Connection(cnn)
                                    Dim cmd4 As New SqlCommand(newRecordSQL_SQL, cnn)
                                    AddSqlTextParameter(cmd4, "@ID", curJob.pdtID)
                                    AddSqlTextParameter(cmd4, "@wbUID", wbUID & " ")
                                    AddSqlTextParameter(cmd4, "@LogUID", LogUID)
                                    AddSqlTextParameter(cmd4, "@startStr", StartStr)
                                    AddSqlTextParameter(cmd4, "@endStr", EndStrForUpdate)
                                    AddSqlTextParameter(cmd4, "@strXML", tempCompressNew)
                                    AddSqlTextParameter(cmd4, "@BigEndValue", BigEndValue)
                                    AddSqlTextParameter(cmd4, "@BigModified", Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss"))
                                    rowsEffected = cmd4.ExecuteNonQuery()
                                Else
                                    LastActivity = "Insert"

                                    ' In binary mode the row is inserted without strXML, then
                                    ' FastSerializedData is filled by a second UPDATE on the same
                                    ' key. These are separate statements, so a failure between
                                    ' them leaves a row with no log data.
                                    Dim newRecordSQL_SQL As String = "INSERT INTO tblLogDetail (ID, wbUID, LogUID, startStr, endStr, BigEndValue, BigModified) VALUES (@ID, @wbUID, @LogUID, @startStr, @endStr, @BigEndValue, @BigModified)"
                                    CloseSQL_Connection(cnn)
                                    OpenSQL_Connection(cnn)
                                    Dim cmd4 As New SqlCommand(newRecordSQL_SQL, cnn)
                                    AddSqlTextParameter(cmd4, "@ID", curJob.pdtID)
                                    AddSqlTextParameter(cmd4, "@wbUID", wbUID & " ")
                                    AddSqlTextParameter(cmd4, "@LogUID", LogUID)
                                    AddSqlTextParameter(cmd4, "@startStr", StartStr)
                                    AddSqlTextParameter(cmd4, "@endStr", EndStrForUpdate)
                                    AddSqlTextParameter(cmd4, "@BigEndValue", BigEndValue)
                                    AddSqlTextParameter(cmd4, "@BigModified", Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss"))
                                    rowsEffected = cmd4.ExecuteNonQuery()

                                    Dim strJsonXml As String = ""
                                    If strReadMaxEndOnNextDate.StartsWith("<?xml") OrElse strReadMaxEndOnNextDate.StartsWith("<log") Then
                                        strJsonXml = strReadMaxEndOnNextDate
                                    ElseIf strReadMaxEndOnNextDate.StartsWith("H4sIAAAAAAA") Then 'GZip Compress Bytes
                                        strJsonXml = DeCompressData(strReadMaxEndOnNextDate, False)
                                    End If

                                    Dim ArDataDetail As Byte() = WriteFastSerializer(strJsonXml, "", "", "", True, False)

                                    ' LastActivity names the step shown in the debug error box if
                                    ' the following write fails.
                                    LastActivity = "Update"
                                    Dim sSQL As String = "UPDATE tblLogDetail SET FastSerializedData = @ArrByte WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "

                                    Using cmd6 As New SqlCommand(sSQL, cnn)
                                        cmd6.Parameters.Add(New SqlClient.SqlParameter("@ArrByte", ArDataDetail))
                                        AddLogDetailKeys(cmd6, wbUID, LogUID, StartStr)
                                        cmd6.ExecuteNonQuery()
                                    End Using
                                End If

                            End If

                        End If

                        ' Generation returned nothing, so the day gets no file mirror and stays in
                        ' strNoLogDates.
                        If NeedSaveData Then
                            Dim strAction As String = ""
                        Else
                            ' Stores the substitute BigModified chosen when the column was null.
                            If blnBigModifiedNull Then
                                LastActivity = "Update tblLogDetail with BigModified"

                                Dim sSQL As String = "UPDATE tblLogDetail SET BigModified = @BigModified WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                                CloseSQL_Connection(cnn)
                                OpenSQL_Connection(cnn)
                                Dim cmd6 As New SqlCommand(sSQL, cnn)
                                AddSqlTextParameter(cmd6, "@BigModified", Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss"))
                                AddLogDetailKeys(cmd6, wbUID, LogUID, StartStr)
                                rowsEffected = cmd6.ExecuteNonQuery()
                                Dim test As String = ""
                            End If


                            ' The day has data, so it is dropped from the pipe-delimited list:
                            ' with "|A|B|" and dateTxt A, the result is "|B|".
                            If CheckstrNoLogDates(dateTxt) Then
                                strNoLogDates = strNoLogDates.Replace("|" & dateTxt & "|", "|")
                                NeedUpdateNoLogDates = True
                            End If

                            ' Mirror files sit under FolderRTJob in a folder named from the
                            ' sanitised LogUID: YYYY_MM_DD.xml holds the log and
                            ' YYYY_MM_DD_SavedDate.txt holds the BigModified it came from.
                            Dim strLogName As String = CheckValidFileName(LogUID)
                            Dim folder As String = FolderRTJob & "\" & strLogName
                            Dim strFileName As String = folder & "\" & dt.Year & "_" & Format(dt.Month, "00") & "_" & Format(dt.Day, "00") & ".xml"
                            Dim strFileLastModifiedName As String = folder & "\" & dt.Year & "_" & Format(dt.Month, "00") & "_" & Format(dt.Day, "00") & "_" & "SavedDate.txt"

                            Dim NeedReCreateXmlFile As Boolean = False
                            Dim modDate As DateTime = Now.ToUniversalTime
                            modDate = New DateTime(modDate.Ticks, DateTimeKind.Utc)
                            ' A missing saved-date file forces the XML to be rewritten; the date
                            ' is written at once.
                            If Not File.Exists(strFileLastModifiedName) Then
                                modDate = rtBigModified
                                NeedReCreateXmlFile = True
                                WriteResultToFile(strFileLastModifiedName, Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss"))
                            Else
                                Dim strLastModified As String = ReadFile(strFileLastModifiedName)
                                If IsDate(strLastModified) Then
                                    modDate = CType(strLastModified, DateTime)
                                End If

                            End If
                            ' When the XML exists and its saved date equals BigModified to the
                            ' second, the day is current. Exit Try skips the rewrite but still
                            ' runs the NAV step and moves on to the next day.
                            If File.Exists(strFileName) AndAlso NeedReCreateXmlFile = False Then
                                If Format(modDate, "yyyy-MM-ddTHH:mm:ss") = Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss") Then
                                    Exit Try
                                End If
                            End If
                            Dim strFileLastRowName As String = folder & "\" & dt.Year & "_" & Format(dt.Month, "00") & "_" & Format(dt.Day, "00") & ".txt"


                            ' Text without an XML prefix is assumed compressed and decompressed
                            ' before writing.
                            If strReadMaxEndOnNextDate <> "" Then
                                Dim strXML1 As String = ""
                                If strReadMaxEndOnNextDate.StartsWith("<?xml") OrElse strReadMaxEndOnNextDate.StartsWith("<log") Then
                                    strXML1 = strReadMaxEndOnNextDate
                                Else
                                    strXML1 = DeCompressData(strReadMaxEndOnNextDate, False)
                                End If

                                WriteResultToFile(strFileName, strXML1)
                                WriteResultToFile(strFileLastModifiedName, Format(rtBigModified, "yyyy-MM-ddTHH:mm:ss"))
                                ' In NAV mode the rewritten day is also fed into the KPI data.
                                If intViewer = TypeUsage.NAV Then

                                    FeedDataForKPI(dt, False)

                                End If
                            End If
                        End If
                    End Using

                    Exit Try

                Catch ex As Exception
                    ' Per-day errors are logged and the loop continues with the previous day; the
                    ' message box appears only in debug mode.
                    LogException(ex, "", "")
                    CloseSQL_Connection(cnn)
                    If GeneralModule.DebugMode Then MessageBox.Show("Activity = " & LastActivity & vbNewLine & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error at Loop In CheckAllTblLogDetail")
                Finally
                    CloseSQL_Connection(cnn)
                End Try


                ' Runs for every day in NAV mode, even after a skip or error above, in its own Try
                ' so its failure doesn't stop the loop.
                Try
                    If intViewer = TypeUsage.NAV Then
                        ReadXMLFileToGetActiveDrilling(dt)


                    End If

                Catch ex As Exception
                    LogException(ex, "", "")

                End Try

                ' dt keeps EndDate's time of day and the test compares full DateTimes. With
                ' EndDate at 10:00 and StartDate at 12:00, the start day's 10:00 is earlier than
                ' StartDate, so that day is not processed.
                dt = dt.AddDays(-1)
            Loop Until dt < StartDate

            ' tblLogMaster is written only when some day was removed, both keys are non-blank and
            ' the list is not reduced to "|".
            If NeedUpdateNoLogDates AndAlso wbUID.Trim <> "" AndAlso LogUID.Trim <> "" AndAlso strNoLogDates <> "|" Then
                Dim rowsEffected As Integer = -1
                Try

                    Dim sSQL As String = "UPDATE tblLogMaster SET NoLogDates = @NoLogDates WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID"
                    CloseSQL_Connection(cnn)
                    OpenSQL_Connection(cnn)
                    Dim cmdFS As New SqlCommand(sSQL, cnn)
                    AddSqlTextParameter(cmdFS, "@NoLogDates", strNoLogDates)
                    AddSqlTextParameter(cmdFS, "@ID", curJob.pdtID)
                    AddSqlTextParameter(cmdFS, "@wbUID", wbUID)
                    AddSqlTextParameter(cmdFS, "@LogUID", LogUID)
                    rowsEffected = cmdFS.ExecuteNonQuery()
                    Dim strTable As String = ""

                Catch ex As Exception
                    LogException(ex, "", "")
                    CloseSQL_Connection(cnn)
                    If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error when updating tblLogMaster in CheckAllTblLogDetail")
                Finally
                    CloseSQL_Connection(cnn)

                End Try

            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckAllTblLogDetail")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Works only for today's UTC StartStr and returns "" otherwise. For
    ''' "...&lt;data&gt;a&lt;/data&gt;&lt;data&gt;b&lt;/data&gt;&lt;/log&gt;" it returns
    ''' "&lt;data&gt;b&lt;/data&gt;" and also stores that in the shared curLastRowOfTimeLog.
    ''' </summary>
    Public Function CheckAndGetLastRowOfTimeLog(StartStr As String, strXML As String) As String
        Dim LastRowOfTimeLog As String = ""
        Try

            Dim strDateToday As String = Format(Now.ToUniversalTime.Date, "yyyy-MM-dd") & "T00:00:00"
            If StartStr <> strDateToday Then
                Return ""
            End If
            Dim gettime As DateTime = Now


            Dim startIndex As Integer = strXML.LastIndexOf("<data>")
            Dim endIndex As Integer = strXML.LastIndexOf("</data>")


            ' LastIndexOf gives -1 when a tag is missing; positions under 10 are treated as not
            ' found as well.
            If startIndex < 10 OrElse endIndex < 10 Then Return ""


            ' The substring ends before the last closing tag, which is then appended. A closing
            ' tag that comes before the last opening tag makes Substring throw, and the Catch
            ' returns "".
            curLastRowOfTimeLog = strXML.Substring(startIndex, endIndex - startIndex) & "</data>"
            Return curLastRowOfTimeLog

        Catch ex As Exception
            LogException(ex, "", "")
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckAndGetLastRowOfTimeLog")

            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Acts only in NAV mode. It deletes the job's rows for DateDrilled from FromTime onward, then
    ''' inserts one row on the same connection without a transaction. Dates and depths go through
    ''' CStr, so they take the current culture's format, and the deltas are rounded to two decimals;
    ''' rig, well, AFE and company come from curJob.
    ''' </summary>
    Public Sub InsertRecordToNAVJobDaily(PDTID As String, DateDrilled As DateTime, ClientName As String, JobName As String, DateTimeCreated As DateTime,
                                         FromTime As DateTime, ToTime As DateTime,
                                         FromDepth As Double, ToDepth As Double, DeltaTime As Double, DeltaDepth As Double)
        If intViewer <> TypeUsage.NAV Then Exit Sub
        Dim res0 As Integer = 0
        Try
            Using cnn = New SqlConnection(RTConnect)
                cnn.Open()

                ' Deleting first means calling again for the same interval replaces the row
                ' instead of duplicating it. Rows on that date starting later than FromTime are
                ' also removed.
                Dim sSQL As String = "Delete From NAVJobDaily Where ID = @ID AND DateDrilled = @DateDrilled AND FromTime >= @FromTime"

                Using cmdNAV As New SqlCommand(sSQL, cnn)
                    AddSqlTextParameter(cmdNAV, "@ID", PDTID)
                    AddSqlTextParameter(cmdNAV, "@DateDrilled", CStr(DateDrilled))
                    AddSqlTextParameter(cmdNAV, "@FromTime", CStr(FromTime))
                    res0 = cmdNAV.ExecuteNonQuery()
                End Using


                Dim SQL1 As String = "Insert Into NavJobDaily([ID], [DateDrilled], [ClientName], [JobName], [DateTimeCreated], [FromTime], [ToTime], " &
                    "[FromDepth], [ToDepth], [DeltaTime], [DeltaDepth], [RigName], WellUID, AFE, MiddleCompanyName) VALUES " &
                    "(@ID, @DateDrilled, @ClientName, @JobName, @DateTimeCreated, @FromTime, " &
                    "@ToTime, @FromDepth, @ToDepth, @DeltaTime, @DeltaDepth, " &
                    "@RigName, @WellUID, @AFE, @MiddleCompanyName)"


                Using cmd As New SqlCommand(SQL1, cnn)
                    AddSqlTextParameter(cmd, "@ID", PDTID)
                    AddSqlTextParameter(cmd, "@DateDrilled", CStr(DateDrilled))
                    AddSqlTextParameter(cmd, "@ClientName", ClientName)
                    AddSqlTextParameter(cmd, "@JobName", JobName)
                    AddSqlTextParameter(cmd, "@DateTimeCreated", CStr(DateTimeCreated))
                    AddSqlTextParameter(cmd, "@FromTime", CStr(FromTime))
                    AddSqlTextParameter(cmd, "@ToTime", CStr(ToTime))
                    AddSqlTextParameter(cmd, "@FromDepth", CStr(FromDepth))
                    AddSqlTextParameter(cmd, "@ToDepth", CStr(ToDepth))
                    AddSqlTextParameter(cmd, "@DeltaTime", Format(DeltaTime, "0.00"))
                    AddSqlTextParameter(cmd, "@DeltaDepth", Format(DeltaDepth, "0.00"))
                    AddSqlTextParameter(cmd, "@RigName", curJob.RigName)
                    AddSqlTextParameter(cmd, "@WellUID", curJob.welluid)
                    AddSqlTextParameter(cmd, "@AFE", curJob.AFE)
                    AddSqlTextParameter(cmd, "@MiddleCompanyName", curJob.MiddleCompanyName)
                    res0 = 0
                    res0 = cmd.ExecuteNonQuery()
                End Using

            End Using


        Catch ex As Exception
            ' Errors are logged and shown only in debug mode; the caller gets no indication that
            ' the insert failed.
            LogException(ex, "", "")
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "InsertRecordToNAVJobDaily")

        End Try


    End Sub


End Module
