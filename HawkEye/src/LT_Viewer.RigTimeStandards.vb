Option Explicit On
Imports Microsoft.VisualBasic

Imports HawkEye.CH3D


Imports System
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary


Module LT_Viewer

    ''' <summary>
    ''' Filled by BuildTS with one slot per comma-separated field of a data row, holding each
    ''' curve's nullValue or an empty string, at the column index k passed to MapLogCurveInfos.
    ''' </summary>
    Public arrTimeNull() As String
    Public arrTimeUnit() As String
    Public arrTimeIndex() As Integer
    ''' <summary>
    ''' Counterparts of the three arrays above for the second time log, resized and filled by
    ''' BuildSS and paired with SS.
    ''' </summary>
    Public arrTimeNull2() As String
    Public arrTimeUnit2() As String
    Public arrTimeIndex2() As Integer

    Public frm3D As Form3D



    Public curJob As JobInformation


    ''' <summary>
    ''' Time log state that BuildTS resets with Initialize; HookLoad is read as a column index into
    ''' arrTimeUnit.
    ''' </summary>
    Public TS As TimeLogData

    Public SS As TimeLogData



#Region "Rig Time Standards"

    ''' <summary>
    ''' Returns the first field, the text before the first comma, of the data row that CheckValidRow
    ''' picks from one stored log. It returns an empty string when no row is stored, the text is
    ''' empty, no row qualifies or anything throws.
    ''' </summary>
    Public Function GetMaxValidDateFromTblLogDetail(ByVal WbUID As String, ByVal LogUID As String, ByVal startStr As String) As String
        Dim strRes As String = ""
        Dim strXML As String = ""
        Dim RTConnection As New SqlConnection(RTConnect)

        Try

            Dim newSQL As String = ""
            ' With GZip compression only strXML is read; otherwise FastSerializedData is also
            ' fetched and tried first.
            If UseGZipToCompress Then
                newSQL = "SELECT strXML FROM tblLogDetail WHERE ID = @ID" &
                    " AND wbUID = @wbUID" &
                    " AND LogUID = @LogUID" &
                    " AND startStr = @startStr "
            Else
                newSQL = "SELECT strXML, FastSerializedData FROM tblLogDetail WHERE ID = @ID" &
                    " AND wbUID = @wbUID" &
                    " AND LogUID = @LogUID" &
                    " AND startStr = @startStr "
            End If

            OpenSQL_Connection(RTConnection)

            Dim cmd As New SqlCommand(newSQL, RTConnection)
            ' Each Nothing argument is swapped for an empty string so every parameter carries a
            ' value; startStr must match the stored text exactly.
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            cmd.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            cmd.Parameters.AddWithValue("@LogUID", If(LogUID, ""))
            cmd.Parameters.AddWithValue("@startStr", If(startStr, ""))
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader()

            If reader.HasRows Then
                reader.Read()

                If Not UseGZipToCompress Then
                    If Not IsDBNull(reader("FastSerializedData")) Then
                        Dim data As Byte() = CType(reader("FastSerializedData"), Byte())
                        Dim fsXml As String = ""
                        ' The fast-serialized bytes are used only when they decode and give
                        ' non-blank text; otherwise the code falls back to the strXML column
                        ' below.
                        Dim bRes As Boolean = ReadFastSerializer(data, fsXml, True)
                        If bRes Then
                            If fsXml.Trim <> "" Then
                                strXML = fsXml
                            End If
                        End If

                    End If
                End If

                If strXML = "" Then
                    strXML = If(IsDBNull(reader("strXML")), "", reader("strXML"))
                End If

            End If

            ' The connection is closed as soon as the text is read; the Finally block closes it
            ' again on every exit path, including exceptions.
            CloseSQL_Connection(RTConnection)

            If strXML = "" Then
                Return ""
            End If

            Dim log4 As WITSML_1_3_1_1.obj_logs
            ' Text that already holds an XML declaration or a log element is used as is; anything
            ' else is treated as compressed and inflated first.
            If strXML.Contains("<?xml") OrElse strXML.Contains("<log") Then 'Keep the old functionality
            Else
                strXML = DeCompressData(strXML, False)
            End If

            log4 = DeserializeObject(strXML, GetType(WITSML_1_3_1_1.obj_logs))
            If log4 IsNot Nothing AndAlso log4.log IsNot Nothing AndAlso log4.log.Count > 0 AndAlso log4.log(0).logData IsNot Nothing AndAlso log4.log(0).logData.Count > 0 Then

                ' A non-positive HoleDepth or BitDepth is taken to mean TS has not been mapped, so
                ' the curve map and null arrays are built from this log before CheckValidRow reads
                ' them.
                If TS.HoleDepth <= 0 OrElse TS.BitDepth <= 0 Then
                    Call BuildTS(log4)
                End If

                Dim iIndexToUpdate As Integer = -1

                iIndexToUpdate = CheckValidRow(log4, TS, arrTimeNull)

                ' A negative result means no row qualified, so the empty string is returned.
                If iIndexToUpdate >= 0 Then
                    Dim str() As String = log4.log(0).logData(iIndexToUpdate).Split(CChar(","))
                    strRes = str(0)
                End If

            End If

            Return strRes

        Catch ex As Exception
            LogException(ex, "", "")
            Return strRes
        Finally

            CloseSQL_Connection(RTConnection)

        End Try
    End Function

    ''' <summary>
    ''' Fetches one day's time log the same way and writes its XML, inflated if needed, to a file
    ''' named after the date inside a folder for the log; nothing is written when no text is found.
    ''' </summary>
    Public Sub GetTIMELogFromTblLogDetail(ByVal WbUID As String, ByVal LogUID As String, ByVal TestDate As DateTime)
        Dim strXML As String = ""
        Dim RTConnection As New SqlConnection(RTConnect)
        ' The key keeps up to three fraction digits, and FFF drops trailing zeros, so it must
        ' match the stored startStr text character for character.
        Dim startStr As String = Format(TestDate, "yyyy-MM-dd""T""HH:mm:ss.FFF")

        Try

            Dim newSQL As String = ""
            If UseGZipToCompress Then
                newSQL = "SELECT strXML FROM tblLogDetail WHERE ID = @ID" &
                    " AND wbUID = @wbUID" &
                    " AND LogUID = @LogUID" &
                    " AND startStr = @startStr "
            Else
                newSQL = "SELECT strXML, FastSerializedData FROM tblLogDetail WHERE ID = @ID" &
                    " AND wbUID = @wbUID" &
                    " AND LogUID = @LogUID" &
                    " AND startStr = @startStr "
            End If

            OpenSQL_Connection(RTConnection)

            Dim cmd As New SqlCommand(newSQL, RTConnection)
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            cmd.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            cmd.Parameters.AddWithValue("@LogUID", If(LogUID, ""))
            cmd.Parameters.AddWithValue("@startStr", If(startStr, ""))
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader()

            If reader.HasRows Then
                reader.Read()

                If Not UseGZipToCompress Then
                    If Not IsDBNull(reader("FastSerializedData")) Then
                        Dim data As Byte() = CType(reader("FastSerializedData"), Byte())
                        Dim fsXml As String = ""
                        Dim bRes As Boolean = ReadFastSerializer(data, fsXml, True)
                        If bRes Then
                            If fsXml.Trim <> "" Then
                                strXML = fsXml
                            End If
                        End If

                    End If
                End If

                If strXML = "" Then
                    strXML = If(IsDBNull(reader("strXML")), "", reader("strXML"))
                End If

            End If

            CloseSQL_Connection(RTConnection)

            If strXML = "" Then
                Exit Sub
            End If

            Dim STmp As String = ""
            If strXML.Contains("<?xml") OrElse strXML.Contains("<log") Then  'Keep the old functionality
                STmp = strXML
            Else
                STmp = DeCompressData(strXML, False)
            End If

            ' CheckValidFileName turns the log UID into the folder name; the file name pads month
            ' and day to two digits, so month 3 becomes 03 in YYYY_MM_DD.xml.
            Dim funit = CheckValidFileName(LogUID)
            Dim folderpath As String = FolderRTJob & "\" & funit
            Dim fname As String = folderpath & "\" & TestDate.Year & "_" & Format(TestDate.Month, "00") & "_" & Format(TestDate.Day, "00") & ".xml"

            Call WriteResultToFile(fname, STmp)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetTIMELogFromTblLogDetail")
        Finally
            CloseSQL_Connection(RTConnection)
        End Try


    End Sub

#End Region


    ''' <summary>
    ''' Builds RTF text from arrLogComments for comments whose time, in row 4 of the array, falls
    ''' from 60 seconds before to just under 120 seconds after SecondsFromMidnight.
    ''' </summary>
    Public Function GetLogComments(ByVal SecondsFromMidnight As Double) As String
        Dim strComments As String = ""
        Try
            ' An array with no columns, or an unset first cell, means no comments are loaded.
            If arrLogComments.GetUpperBound(1) < 0 Then
                Return strComments
            ElseIf arrLogComments(0, 0) Is Nothing Then
                Return strComments
            End If
            ' Columns are walked from last to first and stop at the first one more than 60 seconds
            ' earlier, which relies on row 4 ascending by column. For 3600, a comment at 3650 is
            ' kept, one at 3720 is skipped, and one at 3500 ends the loop.
            For i As Integer = arrLogComments.GetUpperBound(1) To 0 Step -1
                If arrLogComments(4, i) < SecondsFromMidnight + 120 AndAlso arrLogComments(4, i) >= SecondsFromMidnight - 60 Then
                    ' Each match is prepended body first, then header, so the header sits above
                    ' its body and matches end up in ascending column order: field 5 bold in
                    ' colour 1, field 3 bold in colour 2 with a colon, then field 2 plain and a
                    ' blank line.
                    strComments = "\cf0\b0 " & arrLogComments(2, i) & "\par\par" &
                                   strComments
                    strComments = "\cf1\b " & arrLogComments(5, i) & "\cf0\b0  \cf2\b " & arrLogComments(3, i) & ":\par" &
                                   strComments
                End If
                If arrLogComments(4, i) < SecondsFromMidnight - 60 Then
                    Exit For
                End If
            Next
            Return strComments
        Catch ex As Exception
            LogException(ex, "", "")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Maps the curves of the first log to data columns for TS and fills arrTimeNull and
    ''' arrTimeUnit; it exits without changes when the log has no curve info or no data.
    ''' </summary>
    Public Sub BuildTS(ByVal log4 As WITSML_1_3_1_1.obj_logs)

        If log4.log(0).logCurveInfo Is Nothing OrElse log4.log(0).logCurveInfo.Count <= 0 Then
            Exit Sub
        End If
        If log4.log(0).logData Is Nothing OrElse log4.log(0).logData.Count <= 0 Then
            Exit Sub
        End If

        Try
            Dim bNeedToSkiUnusedData As Boolean = False
            Dim str() As String = log4.log(0).logData(0).Split(","c)
            ' itemp is the last field index of the first data row. Fewer fields than curves means
            ' a curve may be listed twice, and a curve whose mnemonic equals the one just before
            ' it is then skipped. With curves A, A, B and two fields, A maps to 0 and B to 1.
            Dim itemp As Integer = str.GetUpperBound(0)
            If itemp < log4.log(0).logCurveInfo.Count - 1 Then
                ''Be aware of duplicated data in the Log4 parts
                bNeedToSkiUnusedData = True
            End If
            ' TS is reset and the arrays resized to one slot per field before mapping, so no
            ' mapping from an earlier log survives.
            TS.Initialize()
            ReDim arrTimeNull(itemp)
            ReDim arrTimeUnit(itemp)
            ReDim arrTimeIndex(itemp)
            Dim k As Integer = -1
            For iLogC As Integer = 0 To log4.log(0).logCurveInfo.Count - 1 'check this for every Log4 part
                Dim cs As WITSML_1_3_1_1.cs_logCurveInfo = log4.log(0).logCurveInfo(iLogC)
                If bNeedToSkiUnusedData = True Then
                    If iLogC > 0 AndAlso cs.mnemonic = log4.log(0).logCurveInfo(iLogC - 1).mnemonic Then
                        ''Be aware of duplicated data in the Log4 parts
                        Continue For
                    End If
                End If
                ' k counts only kept curves and is that curve's column in each comma-separated
                ' data row.
                k += 1
                If cs.nullValue Is Nothing Then
                    arrTimeNull(k) = ""
                Else
                    arrTimeNull(k) = cs.nullValue
                End If
                If cs.unit IsNot Nothing Then
                    arrTimeUnit(k) = cs.unit
                End If
                Try
                    ' A failure for one curve is logged, and the loop goes on with the next.
                    frm3D.MapLogCurveInfos(cs.uid, cs.mnemonic.ToUpper, k, curJob.arrTime, "Time")
                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in MapLogCurveInfos in the routine ""CheckToBuildTS""")

                End Try
                cs = Nothing
            Next
            ' HookLoadUnit is taken from the hook load column's unit when TS.HookLoad holds a
            ' column above 0 and that unit is not empty.
            If TS.HookLoad > 0 AndAlso Not String.IsNullOrEmpty(arrTimeUnit(TS.HookLoad)) Then HookLoadUnit = arrTimeUnit(TS.HookLoad)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in the routine ""BuildTS""")
        End Try

    End Sub


    ''' <summary>
    ''' Does for SS, arrTimeNull2, arrTimeUnit2 and curJob.arrTime2 what BuildTS does for TS, with
    ''' the same duplicate-mnemonic skip, but sets no hook load unit.
    ''' </summary>
    Public Sub BuildSS(ByVal log4 As WITSML_1_3_1_1.obj_logs)

        If log4.log(0).logCurveInfo Is Nothing OrElse log4.log(0).logCurveInfo.Count <= 0 Then
            Exit Sub
        End If
        If log4.log(0).logData Is Nothing OrElse log4.log(0).logData.Count <= 0 Then
            Exit Sub
        End If

        Try
            Dim bNeedToSkiUnusedData As Boolean = False
            Dim str() As String = log4.log(0).logData(0).Split(","c)
            Dim itemp As Integer = str.GetUpperBound(0)
            If itemp < log4.log(0).logCurveInfo.Count - 1 Then
                ''Be aware of duplicated data in the Log4 parts
                bNeedToSkiUnusedData = True
            End If
            SS.Initialize()
            ReDim arrTimeNull2(itemp)
            ReDim arrTimeUnit2(itemp)
            ReDim arrTimeIndex2(itemp)

            Dim k As Integer = -1
            For iLogC As Integer = 0 To log4.log(0).logCurveInfo.Count - 1 'check this for every Log4 part
                Dim sTmp As String = ""
                Dim cs As WITSML_1_3_1_1.cs_logCurveInfo = log4.log(0).logCurveInfo(iLogC)
                If bNeedToSkiUnusedData = True Then
                    If iLogC > 0 AndAlso cs.mnemonic = log4.log(0).logCurveInfo(iLogC - 1).mnemonic Then
                        Continue For
                    End If
                End If
                k += 1
                If cs.nullValue Is Nothing Then
                    arrTimeNull2(k) = ""
                Else
                    arrTimeNull2(k) = cs.nullValue
                End If
                If cs.unit IsNot Nothing Then
                    arrTimeUnit2(k) = cs.unit
                End If
                Try
                    frm3D.MapLogCurveInfos(cs.uid, cs.mnemonic.ToUpper, k, curJob.arrTime2, "Time2")
                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in MapLogCurveInfos in the routine ""BuildSS""")
                End Try
                cs = Nothing
                sTmp = ""
            Next

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "BuildSS")

        End Try

    End Sub

    ''' <summary>
    ''' Calls ReadXMLFileToGetActiveDrilling for each day from the date in arr(1) back to the date
    ''' in arr(0); arr(2) and arr(3) must cast to strings and arr(4), when present, to a Boolean, or
    ''' the outer Catch logs the failure.
    ''' </summary>
    Public Sub GetDrillingDaysData(ByVal arr As Object())

        Dim dtmS2 As DateTime = Now
        Try

            ' Cleared at the start of every call, even when the dates turn out unset.
            NeedUpdateNoLogDates = False

            Dim dtmTo As DateTime = CType(arr(0), DateTime)
            Dim dtmFrom As DateTime = CType(arr(1), DateTime)

            Dim drilling As String = CType(arr(2), String)
            Dim nodrilling As String = CType(arr(3), String)
            Dim bStrongCheckToDeleteData As Boolean = False
            If arr.GetUpperBound(0) >= 4 Then
                bStrongCheckToDeleteData = CType(arr(4), Boolean)
            End If

            Dim dtmTmp As DateTime = dtmFrom
            ' Year 1, the default DateTime, or year 1000 marks an unset start date and ends the
            ' call.
            If dtmTmp.Year = 1 OrElse dtmTmp.Year = 1000 Then
                Exit Sub
            End If

            Dim strFrom As String = dtmTmp.ToLongDateString
            Dim strDateToLoop As String = dtmFrom.ToLongDateString

            If dtmTmp.Year = 1000 Then
                Exit Sub
            End If

            ' The body runs before the test, so the start day is read even when it is earlier than
            ' arr(0). The test compares full date-times: from midnight on day 10 to noon on day 8,
            ' days 10 and 9 are read and day 8 is not. A failure on one day is logged and the walk
            ' goes on.
            Do
                Try
                    Call ReadXMLFileToGetActiveDrilling(dtmTmp)

                Catch ex As Exception
                    LogException(ex, "", "")
                End Try

                dtmTmp = dtmTmp.AddDays(-1)

            Loop While dtmTmp >= dtmTo

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetDrillingDaysData")
        End Try

    End Sub

End Module
