' Moves depth-indexed WITSML logs between the data server, the local job folder and the
' tblLogDetail table, and derives sliding-segment rows from them. GetAndSaveDepthLog pages a log
' from the server in fixed index windows and can write each page to disk. SaveDepthLogToSQLServer
' writes one chunk both as an XML file and as a row keyed by job, wellbore, log and end depth.
' GetLWDLog keeps the shared arrLWDData and CurDepthLog current by re-fetching a short tail
' window, through ReturnDepthLog and CheckSpecialLog, which send some well and log pairs to the
' second server's credentials. GetSlidingData appends tab-separated sliding rows to a text file,
' keyed by the last bit depth already stored there.
Imports System.Data.SqlClient
Imports HawkEye.GeneralModule
Imports WITSML_1_3_1_1
Imports System.IO

Partial Module LT_Viewer

    'Contains string


    Sub SaveDepthLogToSQLServer(ByVal InputLog As obj_logs, ByVal loguid As String, ByVal EndDepth As Double)
        ' Exits before anything is written when there are no log entries, so no empty file or row
        ' is ever created.
        If InputLog Is Nothing OrElse InputLog.log Is Nothing OrElse
            InputLog.log.Count = 0 Then Exit Sub

        Dim SerializedData As String = ""
        Dim ShowDebug As Boolean = False
        Dim t1 As DateTime = Now

        ' countCheck is a module-level counter that rises once per call in the Finally block;
        ' after a few calls it is clamped to 10 and the debug timing stays off.
        If countCheck > 2 Then
            countCheck = 10
            ShowDebug = False
        End If

        Try
            'Warning!!! This function using sometime to run cause the program running slow.
            InputLog.log(0).uidWell = curJob.welluid
            InputLog.log(0).uidWellbore = curJob.wbuid

            SerializedData = Program.SerializeObject(InputLog, GetType(obj_logs))
            If SerializedData.Trim = "" Then Exit Sub
            If ShowDebug = True Then
                GetTimeSpan(t1, "SerializeObject")
                t1 = Now
            End If

            'If runs as Hawkeye-WS2007 and deploys to Hawkeye-WS16 then need to change Folder path.
            'Saves files to the disc
            Dim EndValue As String = EndDepth.ToString.Replace(".", "_")

            ' The file is named by end depth with dots turned into underscores, e.g. EndDepth
            ' 1234.5 gives FolderRTJob\<loguid>\1234_5.xml; a later save with the same end depth
            ' overwrites it.
            Dim outputfile As String = FolderRTJob & "\" & loguid & "\" & EndValue & ".xml"
            WriteResultToFile(outputfile, SerializedData)
            If ShowDebug = True Then
                GetTimeSpan(t1, "WriteResultToFile")
                t1 = Now
            End If

            ' -99999 is a sentinel: if SearchMinMaxDepth leaves either value unchanged, the
            ' database step is skipped and only the file is written.
            Dim sStartDepth As Double = -99999
            Dim sStopDepth As Double = -99999
            SearchMinMaxDepth(InputLog, sStartDepth, sStopDepth)
            If ShowDebug = True Then
                GetTimeSpan(t1, "Get StartDepth")
                t1 = Now
            End If

            If sStartDepth <> -99999 AndAlso sStopDepth <> -99999 Then
                Dim SlbCon As New SqlClient.SqlConnection(RTConnect)
                Try

                    ' The row key is job ID, wellbore uid, log uid and end depth as a string; this
                    ' lookup decides between UPDATE and INSERT below.
                    Dim strSQL As String = "SELECT startStr FROM tblLogDetail WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND endStr = @endStr "

                    OpenSQL_Connection(SlbCon)
                    Dim da As New SqlCommand(strSQL, SlbCon)
                    da.Parameters.AddWithValue("@ID", curJob.pdtID & "")
                    da.Parameters.AddWithValue("@wbUID", curJob.wbuid & "")
                    da.Parameters.AddWithValue("@LogUID", loguid & "")
                    da.Parameters.AddWithValue("@endStr", CStr(EndDepth))
                    If SlbCon.State = ConnectionState.Closed Then OpenSQL_Connection(SlbCon)
                    ' If the connection still cannot be opened the sub returns silently, leaving
                    ' the file written but no database row.
                    If SlbCon.State <> ConnectionState.Open Then Exit Sub
                    Dim rs As SqlDataReader
                    Dim ValueExist As Boolean = False
                    rs = da.ExecuteReader
                    Dim oldstartStr As String = ""

                    If rs.HasRows Then 'update
                        ValueExist = True
                        rs.Read()
                        oldstartStr = CStr(IIf(IsDBNull(rs("startStr")), "", rs("startStr")))

                    Else
                    End If
                    rs.Close()
                    ' The reader's connection is closed here and reopened for the write command,
                    ' so the reader never stays open during the UPDATE or INSERT.
                    CloseSQL_Connection(SlbCon)
                    If ShowDebug = True Then
                        GetTimeSpan(t1, "dbReader")
                        t1 = Now
                    End If

                    ' UseGZipToCompress selects the storage form: a compressed, delimited string
                    ' in strXML, or a byte array in FastSerializedData. The other column is not
                    ' touched by either statement.
                    If UseGZipToCompress = True Then
                        Dim stringCompressed As String = frm3D.CompressData(SerializedData)
                        stringCompressed = InsertDelimeter(stringCompressed)
                        Dim OutStr As String = ""
                        If ValueExist = True Then
                            OutStr = "UPDATE tblLogDetail SET strXML = @strXML, startStr = @startStr, BigEndValue = @BigEndValue WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND endStr = @endStr "
                        Else
                            ' The inserted wbUID gets a trailing space; the equality lookup above
                            ' still matches it because SQL Server ignores trailing spaces when
                            ' comparing strings with =.
                            OutStr = "INSERT INTO tblLogDetail (ID, wbUID, LogUID, startStr, endStr, strXML, BigEndValue) " & "VALUES (@ID, @wbUID + ' ', @LogUID, @startStr, @endStr, @strXML, @BigEndValue)"

                        End If

                        OpenSQL_Connection(SlbCon)
                        Dim cmd2 As New SqlCommand(OutStr, SlbCon)
                        cmd2.Parameters.AddWithValue("@ID", curJob.pdtID & "")
                        cmd2.Parameters.AddWithValue("@wbUID", curJob.wbuid & "")
                        cmd2.Parameters.AddWithValue("@LogUID", loguid & "")
                        cmd2.Parameters.AddWithValue("@startStr", CStr(sStartDepth))
                        cmd2.Parameters.AddWithValue("@endStr", CStr(EndDepth))
                        cmd2.Parameters.AddWithValue("@strXML", stringCompressed & "")
                        ' BigEndValue stores the largest depth found in the data, while endStr
                        ' stores the EndDepth argument that keys the row and names the file.
                        cmd2.Parameters.AddWithValue("@BigEndValue", CStr(sStopDepth))
                        cmd2.ExecuteNonQuery()
                    Else
                        Dim arrByte() As Byte = OutPutModule.WriteFastSerializer(SerializedData, "", "", "", True, False)
                        Dim OutStr As String = ""
                        If ValueExist = True Then
                            OutStr = "UPDATE tblLogDetail SET FastSerializedData = @ArrByte, startStr = @startStr, BigEndValue = @BigEndValue WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND endStr = @endStr "
                        Else
                            OutStr = "INSERT INTO tblLogDetail (ID, wbUID, LogUID, startStr, endStr, FastSerializedData, BigEndValue) " & "VALUES (@ID, @wbUID + ' ', @LogUID, @startStr, @endStr, @ArrByte, @BigEndValue)"

                        End If

                        OpenSQL_Connection(SlbCon)
                        Using _cmd As New SqlCommand(OutStr, SlbCon)
                            _cmd.Parameters.Add(New SqlParameter("@ArrByte", arrByte))
                            _cmd.Parameters.AddWithValue("@ID", curJob.pdtID & "")
                            _cmd.Parameters.AddWithValue("@wbUID", curJob.wbuid & "")
                            _cmd.Parameters.AddWithValue("@LogUID", loguid & "")
                            _cmd.Parameters.AddWithValue("@startStr", CStr(sStartDepth))
                            _cmd.Parameters.AddWithValue("@endStr", CStr(EndDepth))
                            _cmd.Parameters.AddWithValue("@BigEndValue", CStr(sStopDepth))
                            _cmd.ExecuteNonQuery()
                        End Using
                    End If
                    If ShowDebug = True Then
                        GetTimeSpan(t1, "ExecuteNonQuery")
                        t1 = Now
                    End If

                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ExecuteNonQuery in SaveDepthLogToSQLServer")
                Finally
                    ' Runs on both success and failure so the connection opened for the write is
                    ' always closed.
                    CloseSQL_Connection(SlbCon)
                End Try
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveDepthLogToSQLServer")
        Finally
            ' Counted whether or not the save succeeded.
            countCheck += 1

        End Try

    End Sub

    ''' <summary>
    ''' Returns True when real-time sliding input is usable. OPC reading always passes; otherwise
    ''' the TS column map needs GTF or MTF, plus hole depth, bit depth and RPM, where -1 means the
    ''' column is absent. Any exception counts as invalid.
    ''' </summary>
    Function CheckValidInputForRTSliding() As Boolean
        Try
            If ReadOPCData = True Then
                Return True
            End If

            If TS.GTF = -1 AndAlso TS.MTF = -1 Then Return False

            If TS.HoleDepth = -1 OrElse TS.BitDepth = -1 OrElse TS.RPM = -1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends sliding rows from logTest to the text file at FilePath. maxBitDepth is returned as
    ''' the first field of the last numeric line already in the file, and only rows deeper than that
    ''' are added, so repeated calls do not duplicate rows.
    ''' </summary>
    Sub GetSlidingData(logTest As obj_logs, ByVal FilePath As String, ByRef maxBitDepth As Double)
        If RunGetSlidings = False Then
            Exit Sub
        End If

        Dim ErrString As String = "Test"
        If CheckValidInputForRTSliding() = False Then Exit Sub

        Dim FileExists As Boolean = System.IO.File.Exists(FilePath)
        Dim strContent As String = ""

        Dim outString As String = ""
        Try


            If FileExists = True Then
                'Get the max bit depth has been calculated
                Using sr As New StreamReader(FilePath)
                    strContent = sr.ReadToEnd
                    sr.Close()
                End Using

                ' Lines are split on CR only, and scanning runs from the end backwards, so the
                ' first numeric first field found is the most recently appended bit depth.
                Dim arrData() As String = strContent.Split(Chr(13))
                Dim ub As Integer = arrData.GetUpperBound(0)
                For i As Integer = ub To 0 Step -1
                    If arrData(i) IsNot Nothing Then
                        If arrData(i).Trim = "" Then
                            Continue For

                        End If

                        Dim arrStr() As String = arrData(i).Split(Chr(9))
                        If arrStr(0) IsNot Nothing Then
                            If IsNumeric(arrStr(0)) = True Then
                                maxBitDepth = CDbl(arrStr(0))
                                Exit For
                            End If
                        End If
                    End If
                Next i
            End If

            If logTest IsNot Nothing AndAlso logTest.log IsNot Nothing AndAlso logTest.log.Count > 0 Then
                If logTest.log(0).logData IsNot Nothing AndAlso logTest.log(0).logData.Count > 0 Then
                    Dim PreSurveyBitDepth As Double = -9999.9999
                    Dim Increment As Double = 0

                    Dim BitValue As Double
                    Dim FR As String = 0
                    Dim MTF As String = 0
                    Dim dtTime As DateTime = Now
                    Dim countPreData As Integer = 0

                    For i As Integer = 0 To logTest.log(0).logData.Count - 1
                        With logTest.log(0)
                            ' Each logData entry is a comma-separated row whose columns are
                            ' addressed by the TS indices.
                            Dim arrData() As String = CStr(.logData(i)).Split(",")

                            If Not IsNumeric(arrData(TS.HoleDepth)) Then Continue For
                            Increment = CDbl(arrData(TS.HoleDepth))

                            ' A row is used only when its hole depth differs from the last
                            ' accepted row and bit depth, RPM and GTF or MTF are numeric. Flow
                            ' rate must be numeric only when that column exists.
                            If Increment <> PreSurveyBitDepth AndAlso
                               IsNumeric(arrData(TS.BitDepth)) = True AndAlso
                               (TS.FlowRate = -1 OrElse IsNumeric(arrData(TS.FlowRate)) = True) AndAlso
                               IsNumeric(arrData(TS.RPM)) = True AndAlso
                               (IsNumeric(ColumnValue(arrData, TS.GTF)) = True OrElse IsNumeric(ColumnValue(arrData, TS.MTF)) = True) Then

                                PreSurveyBitDepth = Increment
                                BitValue = CDbl(arrData(TS.BitDepth))
                                ' Flow rate becomes "-1" when there is no flow column or the value
                                ' equals that column's null marker in arrTimeNull, so CDbl below
                                ' always gets a number.
                                FR = If(TS.FlowRate = -1 OrElse arrData(TS.FlowRate) = arrTimeNull(TS.FlowRate), "-1", arrData(TS.FlowRate))
                                MTF = arrData(TS.RPM)
                                If GetSlidingSegments(Increment, BitValue, CDbl(FR), CDbl(MTF)) Then
                                    If BitValue > maxBitDepth Then
                                        ' Output columns are bit depth, GTF, flow rate, ROP, WOB
                                        ' and pipe pressure, tab-separated and ending in CRLF;
                                        ' ColumnValue writes an empty field for any column whose
                                        ' index is negative.
                                        outString &= BitValue & Chr(9) & ColumnValue(arrData, TS.GTF) & Chr(9)
                                        outString &= ColumnValue(arrData, TS.FlowRate) & Chr(9) & ColumnValue(arrData, TS.ROP) & Chr(9)
                                        outString &= ColumnValue(arrData, TS.WOB) & Chr(9) & ColumnValue(arrData, TS.PipePress) & Chr(13) & Chr(10)
                                    End If
                                End If
                            End If
                        End With
                    Next i

                    'Update the file
                    Using sw As New StreamWriter(FilePath, FileExists)
                        ' The file is appended to when it already existed and created otherwise;
                        ' it is written even when no row qualified.
                        sw.Write(outString)
                        sw.Close()

                    End Using

                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RTGetSlidings")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns "" for a negative index, which the TS and DS maps use to mark a missing column.
    ''' </summary>
    Private Function ColumnValue(ByVal arrData() As String, ByVal idx As Integer) As String
        If idx < 0 Then Return ""
        Return arrData(idx)
    End Function

    ''' <summary>
    ''' Decides from a row's leading UTC timestamp whether its day is complete. Within 55 seconds of
    ''' 23:59:59 it is complete; otherwise today or yesterday is incomplete and any older day is
    ''' complete. E.g. 23:59:10 leaves 49 s and gives True; 10:00 today gives False; three days ago
    ''' gives True. Null or comma-free input gives False.
    ''' </summary>
    Function IsFullData(ByVal inputString As String) As Boolean
        If inputString Is Nothing Then Return False

        If Not inputString.Contains(",") Then
            Return False
        Else
            Dim arr() As String = inputString.Split(",")
            Dim dtTime As Date = GetUtcTime(arr(0))
            Dim LimitTime As Date = New DateTime(dtTime.Year, dtTime.Month, dtTime.Day, 23, 59, 59)
            If (LimitTime - dtTime).TotalSeconds < 55 Then Return True
            If LimitTime.Date = Today.Date OrElse LimitTime.Date = Today.AddDays(-1).Date Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Pages a log from the server in consecutive index windows from StartInd up to maxInd. It
    ''' returns the last non-empty serialized page and sets endDepth to the index value of that
    ''' page's last row.
    ''' </summary>
    Function GetAndSaveDepthLog(ByVal WellboreUid As String, ByVal LogUid As String,
                                ByVal strQueryFilename As String, ByVal StartInd As Double,
                                ByVal Increment As Double, ByVal maxInd As Double, ByRef endDepth As String, ByVal WriteDataToFile As Boolean) As String
        Dim strContent As String = ""
        Dim newLog As obj_logs = Nothing
        Dim FileListString As String = ""
        Dim CheckTime As Integer = 0
        Dim EndInd As Double = 0
        Dim CountNullData As Integer = 0
        Try

            Dim validLogUID As String = CheckValidFileName(LogUid)
            Dim FolderPath As String = FolderRTJob & "\" & validLogUID

            Try
                ' A folder that cannot be created is only reported; the loop still runs and any
                ' later file write may fail.
                If Directory.Exists(FolderPath) = False Then
                    Directory.CreateDirectory(FolderPath)
                    If Directory.Exists(FolderPath) = False Then
                        MessageBox.Show("Folder does not exist.")
                    End If
                End If
            Catch ex As Exception
                LogException(ex, "", "")
                MessageBox.Show("Folder does not exist.")
            End Try

            Do
                CheckTime += 1

                ' Windows follow each other without overlap: StartInd 0 and Increment 100 give
                ' [0,100], [101,200], [201,300], and so on until StartInd passes maxInd.
                If CheckTime = 1 Then
                    EndInd = StartInd + Increment
                Else
                    StartInd = EndInd + 1
                    EndInd = EndInd + Increment
                End If

                If StartInd > maxInd Then
                    Exit Do
                End If

                newLog = GetDataFromServer(curJob.welluid, WellboreUid, LogUid, StartInd, strQueryFilename, EndInd)

                If newLog IsNot Nothing AndAlso newLog.log IsNot Nothing AndAlso newLog.log.Count > 0 Then
                    ' ub is the row count of the page, so ub - 1 below is its last row.
                    Dim ub As Integer = newLog.log(0).logData.Count

                    If ub > 0 Then
                        ' A page with rows resets the empty-page count, so only consecutive empty
                        ' pages end the loop.
                        CountNullData = 0
                        strContent = Program.SerializeObject(newLog, GetType(obj_logs))
                        If strContent = "" Then
                        Else
                            'Write to file is optional.
                            If WriteDataToFile = True Then
                                Dim strFileName As String = StartInd & "_" & EndInd & ".xml"
                                WriteResultToFile(FolderPath & "\" & strFileName, strContent)
                                FileListString &= strFileName & vbCrLf
                                frmGetTimeLog.txtLogList.Text = FileListString
                                frmGetTimeLog.txtLogContent.Text = strContent
                                ' DoEvents lets the form show the growing file list while the
                                ' download loop is still running.
                                Application.DoEvents()
                            End If
                        End If

                        Try
                            'Get the last depth of depth log
                            Dim arrData() As String = newLog.log(0).logData(ub - 1).Split(",")
                            If arrData IsNot Nothing Then
                                If newLog.log(0).indexCurve IsNot Nothing Then
                                    If arrData.GetUpperBound(0) >= newLog.log(0).indexCurve.columnIndex - 1 Then
                                        ' indexCurve.columnIndex is treated as 1-based, hence the
                                        ' -1 when picking the index column from the last row.
                                        endDepth = arrData(newLog.log(0).indexCurve.columnIndex - 1)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            LogException(ex, "", "")
                        End Try

                    End If
                Else
                    CountNullData += 1
                End If

                ' Four consecutive pages with an empty log list stop the loop; a Nothing reply
                ' stops it at once through the Loop Until test.
                If CountNullData > 3 Then
                    Exit Do
                End If

            Loop Until newLog Is Nothing OrElse newLog.log Is Nothing


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        Finally
        End Try

        Return strContent
    End Function

    'il will check does this well contains more than 1 log and allow the project to load both of  log into the program
    Sub CheckSpecialLog(ByRef IsNormal As Boolean, ByRef MapLogUid As String)
        Select Case curJob.welluid
            Case "645a44e7-e4ac-4a23-91e2-1f98e462ea05"
                If curJob.depthloguid = "L-7371205-MD" Then
                    IsNormal = False
                End If
            Case "99844154-2caa-4dc6-8dd6-db8b2bffe5ab"
                If curJob.depthloguid = "L-7579257-MD" Then
                    IsNormal = False
                End If
            Case "0fd92ca4-9dd6-452b-9861-ab32a2438105"
                If curJob.depthloguid = "FennovikLogUID" Then
                    IsNormal = False
                End If
            Case "1859e397-f97d-4449-a26a-0b7e008ef3a3"
                '            LWD Log:	L-7371205-MD
                '            Advantage Log:	L-7571777-MD
                If curJob.depthloguid = "L-7371205-MD" Then
                    IsNormal = False
                End If

                If curJob.depthloguid = "L-7571777-MD" Then
                    IsNormal = False
                    MapLogUid = "L-7571777-MD"
                End If

            Case "6663d805-b8b3-43a5-a00d-04a514ef0be9"
                If curJob.depthloguid = "LWD_SLB_Final" Then
                    IsNormal = False
                End If
            'same well but different url and username
            Case "448f4714-bb45-473e-82a1-dca5b9a086d8"
                If curJob.depthloguid = "DepthLog1" AndAlso SecondLoguid = "L-7724439-MD" Then
                    IsNormal = False
                End If

                'Non DSLT lateral wells
                If curJob.depthloguid = "L-7794039-MD" AndAlso SecondLoguid = "L-7794039-MD" Then
                    IsNormal = False
                End If
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Gets the depth range of the LWD log, from the main server for a normal log or from the
    ''' second server for a special one.
    ''' </summary>
    Sub GetMinMaxDepth_LWD(ByVal WellboreUid As String, ByVal LogUid As String, ByRef minDepth As Double, ByRef maxDepth As Double)
        Try
            If WellboreUid = "" OrElse LogUid = "" Then Exit Sub
            Dim IsNormalLog As Boolean = True
            'maps to the check box name.
            Dim MapLogUid As String = SecondLoguid

            CheckSpecialLog(IsNormalLog, MapLogUid)

            If IsNormalLog = True Then
                GetMinMaxForLog(curJob.welluid, WellboreUid, LogUid, minDepth, maxDepth, "", "", "")
            Else
                GetMinMaxForLog(SecondWelluid, SecondWellboreuid, MapLogUid, minDepth, maxDepth, SecondURL, SecondUN, SecondPS)
            End If

            ' The sentinel extremes are replaced with fallbacks, 0 for the minimum and 10000 for
            ' the maximum, so callers always get a usable range.
            If minDepth = 99999.99999 Then minDepth = 0
            If maxDepth = -99999.99999 Then maxDepth = 10000

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the given index window for the log. Special logs are read from the second server by
    ''' a WITSML query whose qualifiers are name|value pairs; failures return Nothing.
    ''' </summary>
    Function ReturnDepthLog(ByVal WellboreUid As String, ByVal LogUid As String,
                            ByVal strQueryFilename As String, ByVal startInd As Double,
                            ByVal endInd As Double) As obj_logs

        Dim MatchingLog As obj_logs = Nothing
        Dim IsNormalLog As Boolean = True
        Dim MapLogUid As String = SecondLoguid
        Try
            CheckSpecialLog(IsNormalLog, MapLogUid)
            If IsNormalLog = True Then
                MatchingLog = GetDataFromServer(curJob.welluid, WellboreUid, LogUid, startInd, strQueryFilename, endInd)
            Else
                Dim wits As New WITSML
                Dim QualifierKey As Integer = -1
                Dim KeyMsg As String = ""
                Dim listQualifiers() As String = New String() {"uidWell|" & SecondWelluid, "uidWellbore|" & SecondWellboreuid,
                                "uidLog|" & MapLogUid, "startIndex|" & startInd, "endIndex|" & endInd}

                MatchingLog = wits.GetObject("log", "GetLog_StartAndEndIndex", SecondURL,
                                  SecondUN, SecondPS, GetType(obj_logs), QualifierKey,
                                  KeyMsg, listQualifiers, "Scl_DepthLog")

            End If

            Return MatchingLog
        Catch ex As Exception
            LogException(ex, "", "")
            Return Nothing
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Refreshes the shared CurDepthLog and arrLWDData with the newest depth data. It drops the
    ''' tail rows at or below a short distance behind the current end index, re-fetches from there
    ''' to maxDepth, appends them, then rebuilds the derived depth data.
    ''' </summary>
    Sub GetLWDLog(ByVal WellboreUid As String, ByVal LogUid As String, ByVal strQueryFilename As String, ByRef minDepth As Double, ByRef maxDepth As Double)
        If WellboreUid = "" OrElse LogUid = "" Then Exit Sub

        GetMinMaxDepth_LWD(WellboreUid, LogUid, minDepth, maxDepth)

        ' When curMaxDepth still holds its sentinel, the range comes from the loaded log's own
        ' start and end index instead of the server.
        If curMaxDepth = -99999.99999 AndAlso CurDepthLog IsNot Nothing AndAlso CurDepthLog.log IsNot Nothing AndAlso CurDepthLog.log.Count > 0 Then
            minDepth = CurDepthLog.log(0).startIndex.Value
            maxDepth = CurDepthLog.log(0).endIndex.Value
        End If

        If CurDepthLog Is Nothing OrElse CurDepthLog.log Is Nothing OrElse CurDepthLog.log.Count = 0 Then Exit Sub

        Dim tempLog As obj_logs = Nothing
        'The newest depth is calculated as difference of 1mins
        Dim currentMaxIndex As Double = CurDepthLog.log(0).endIndex.Value
        ' The re-fetch window starts 60 units behind the end index when LENUNIT is True and 20
        ' otherwise, e.g. end 3000 gives 2940 or 2980.
        Dim startIndex As Double = CDbl(IIf(LENUNIT = True, currentMaxIndex - 60, currentMaxIndex - 20))

        If DS.HoleDepth >= 0 AndAlso arrLWDData IsNot Nothing Then
            'Trim the data needs to be grabbed
            Dim CountDeletes As Integer = 0
            Dim ub As Integer = arrLWDData.GetUpperBound(0)
            ' Counts trailing rows whose hole depth is at or beyond startIndex; e.g. depths
            ' ...2930, 2945, 2970 with startIndex 2940 remove the last two. Rows are assumed to be
            ' in ascending depth order.
            For j As Integer = ub To 0 Step -1
                Dim arrData() As String = arrLWDData(j).Split(",")
                If CDbl(arrData(DS.HoleDepth)) >= startIndex Then
                    CountDeletes += 1
                Else
                    Exit For
                End If
            Next
            ' Trimming happens only if at least two rows would remain; otherwise the array is left
            ' whole.
            If CountDeletes > 0 AndAlso ub - CountDeletes > 0 Then
                ReDim Preserve arrLWDData(ub - CountDeletes)
            End If
        End If

        If DS.HoleDepth >= 0 AndAlso startIndex < maxDepth Then
            Dim maxWITSMLLogIndex As genericMeasure = Nothing
            tempLog = ReturnDepthLog(WellboreUid, LogUid, strQueryFilename, startIndex, maxDepth)

            If tempLog IsNot Nothing AndAlso tempLog.log IsNot Nothing AndAlso tempLog.log.Count > 0 AndAlso
                tempLog.log(0) IsNot Nothing AndAlso tempLog.log(0).logData IsNot Nothing AndAlso
                tempLog.log(0).logData.Count > 0 Then

                maxWITSMLLogIndex = tempLog.log(0).endIndex

                Dim ubStringArr As Integer = arrLWDData.GetUpperBound(0)

                Dim tempcount = tempLog.log(0).logData.Count

                Dim ubWITSMLArr As Integer = arrLWDData.GetUpperBound(0)
                Dim arr1() As String = arrLWDData(ubWITSMLArr).Split(",")
                Dim MaxWITSMLLog1Depth As Double = 0
                If IsNumeric(arr1(DS.HoleDepth)) = True Then MaxWITSMLLog1Depth = CDbl(arr1(DS.HoleDepth))

                Dim arr2() As String
                Dim MinWITSMLLog2Depth As Double = 0
                If tempcount > 0 Then
                    arr2 = tempLog.log(0).logData(0).Split(",")
                    MinWITSMLLog2Depth = CDbl(arr2(DS.HoleDepth))
                End If

                ' Fetched rows are appended only when the last kept row is not deeper than the
                ' first fetched row; an overlapping reply is ignored.
                If MaxWITSMLLog1Depth > MinWITSMLLog2Depth Then
                ElseIf ubWITSMLArr > 0 AndAlso ubWITSMLArr < 1000000 Then
                    ' The array grows by the fetched row count and the new rows are copied in
                    ' after the last kept index.
                    ReDim Preserve arrLWDData(ubWITSMLArr + tempcount)
                    Dim writeIndex As Integer = ubWITSMLArr
                    For p As Integer = 0 To tempcount - 1
                        writeIndex += 1
                        arrLWDData(writeIndex) = tempLog.log(0).logData(p)
                    Next
                    If maxWITSMLLogIndex IsNot Nothing Then
                        CurDepthLog.log(0).endIndex = maxWITSMLLogIndex
                    End If

                    ' The log's data is replaced by the merged array, and its end index by the
                    ' fetched log's end index.
                    CurDepthLog.log(0).logData = arrLWDData
                End If
            End If
        End If

        If CurDepthLog IsNot Nothing AndAlso arrLWDData IsNot Nothing AndAlso arrLWDData.GetUpperBound(0) > 0 Then
            GetarrDepthLog(CurDepthLog)
            If DS.HoleDepth < 0 Then
                ' BuildDS is called only when the depth column map has no hole-depth column yet.
                frm3D.BuildDS(CurDepthLog)
            End If

            If DS.HoleDepth < 0 Then
            Else
                'validDepthCount keeps the number of records have the depthvalue.
                HaveDepthLog = True
                ' The returned count is the number of records that have a depth value; above zero
                ' the depth flags are set, depth is not rewritten to file, and an open logger
                ' screen is refreshed.
                Dim validDepthCount As Integer = FillDepthDataForLASFile_Modified(CurDepthLog, DS, GeneralModule.FileIndex.CurrentLogndx)
                If validDepthCount > 0 Then 'It means DepthLOG contains the data.
                    HaveValidWFCurveData = True
                    GetNewestDepthLogForWFCurveData = True
                    NeedWriteDepthToFile = False

                    Try
                        If LoggerScreen IsNot Nothing AndAlso LoggerScreen.Visible = True Then
                            HawkeyeLog.Updatelog()
                        End If
                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try
                End If
            End If
        End If


    End Sub
End Module
