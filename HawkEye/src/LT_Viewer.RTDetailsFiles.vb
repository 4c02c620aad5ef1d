' Builds spreadsheet-style DataTables of real-time log data, grouped per calendar day for time
' logs or as one depth-range table for depth logs, and can also drive per-day CSV output.
' CreateRTDetailsFile first builds an empty LT_LASFile with 201 curve slots, a template DataTable,
' and an index array arr that maps each table column to a curve index. FillDataForDetailsFile_TIME
' or FillDataForDetailsFile_LWD then appends data points to those curves. GetDetailsTable turns
' the curves into table rows, guided by arr. BuildArrTable repeats the fill-and-table step once
' per day (or once for depth) on copies of the template, BuildCsvForKPI does the same for a single
' date, and ReadImageFile reads any file into a byte array.
Option Explicit On
Imports WITSML_1_3_1_1

Imports Ab3d.DXEngine
Imports System.Windows.Forms
Imports Ab3d.DXEngine.Wpf

Partial Module LT_Viewer

    ''' <summary>
    ''' Adds one row to outTable for each sample index of curve 0, so curve 0's length sets the row
    ''' count. Entry arr(j) names the curve shown in column j, and the value 999 marks a delta
    ''' column computed from the curve named in the entry before it. outTable's columns must line up
    ''' with arr, as CreateRTDetailsFile builds them; the caller clears the curves and refills them
    ''' before each call.
    ''' </summary>
    Public Sub GetDetailsTable(ByVal curFile As LT_LASFile, ByVal FileType As String, ByRef outTable As DataTable, ByVal arr() As Integer)
        Dim blnPrint As Boolean
        Dim dtmstart As Date = Now
        blnPrint = False

        Dim StrPrint As String = ""
        Dim i, j As Integer
        Try
            ' Count is the last index of curve 0; an empty curve 0 gives -1 and the table is left
            ' without rows.
            Dim count As Integer = curFile.CurveData(0).LASCurveData.Count - 1
            If count = -1 Then
                Exit Sub
            End If

            Dim TempDouble As Double
            ' TempDouble carries the previous row's value of the column before the delta column.
            ' Row 0 writes 0 instead of a difference, so this start value never reaches the table.
            ' A single variable serves every 999 column, which works because CreateRTDetailsFile
            ' adds at most one.
            TempDouble = -9999.9999


            For i = 0 To count
                Dim row As DataRow
                row = outTable.NewRow
                Dim iMaxArr As Integer = arr.GetUpperBound(0)
                For j = 0 To iMaxArr
                    ' A 999 entry reads arr(j - 1), so a delta column can never be first;
                    ' CreateRTDetailsFile only puts it at index 1.
                    If arr(j) = 999 Then
                        If i = 0 Then
                            row(j) = 0
                        Else
                            If FileType = "Time" Then
                                ' In Time mode the curve before the delta column is curve 0, whose
                                ' Value is an OLE Automation date in days, so the difference times
                                ' 86400 gives seconds. For example, two samples 1/86400 day apart
                                ' give "1.00". The formatted string is converted by the Double
                                ' column.
                                row(j) = Format((curFile.CurveData(arr(j - 1)).LASCurveData(i).Value - TempDouble) * 3600 * 24, "0.00")
                            Else
                                row(j) = curFile.CurveData(arr(j - 1)).LASCurveData(i).Value - TempDouble
                            End If
                        End If
                        ' Saved after the difference is written, so the next row's delta is taken
                        ' against this row.
                        TempDouble = curFile.CurveData(arr(j - 1)).LASCurveData(i).Value
                    Else
                        If FileType = "Time" Then
                            ' Curve 0 in Time mode shows the stored acquisition DateTime rather
                            ' than its numeric OADate value.
                            If arr(j) = 0 Then
                                row(j) = curFile.CurveData(arr(j)).LASCurveData(i).aqTime
                            Else
                                ' Time curves can be shorter than curve 0, because a log row with
                                ' fewer fields adds no point to the higher curves. Missing cells
                                ' get the -999.25 null value.
                                If i <= curFile.CurveData(arr(j)).LASCurveData.Count - 1 Then
                                    row(j) = curFile.CurveData(arr(j)).LASCurveData(i).Value
                                Else
                                    row(j) = -999.25
                                End If
                            End If
                        Else
                            row(j) = curFile.CurveData(arr(j)).LASCurveData(i).Value
                        End If
                    End If
                Next
                outTable.Rows.Add(row)
            Next

            ' blnPrint is set False above, so this dump of the first and last ten rows runs only
            ' if that line is changed.
            If blnPrint Then
                Dim maxRow, maxcol As Integer
                maxRow = outTable.Rows.Count - 1
                maxcol = outTable.Columns.Count - 1
                ' With 20 rows or fewer, nothing is appended and an empty message box is shown.
                ' The tail loop stops at maxcol - 1, so it prints one column fewer than the header
                ' does.
                If maxRow > 20 Then
                    For i = 0 To maxcol
                        StrPrint &= outTable.Columns(i).ColumnName & Chr(9)
                    Next
                    StrPrint = StrPrint & vbNewLine
                    For i = 0 To 9
                        For j = 0 To maxcol
                            StrPrint &= outTable.Rows(i).Item(j) & Chr(9)
                        Next
                        StrPrint = StrPrint & vbNewLine
                    Next
                    StrPrint = StrPrint & " ..... " & vbNewLine
                    For i = maxRow - 9 To maxRow
                        For j = 0 To maxcol - 1
                            StrPrint &= outTable.Rows(i).Item(j) & Chr(9)
                        Next
                        StrPrint = StrPrint & vbNewLine
                    Next
                End If
                MessageBox.Show(StrPrint)
            End If

        Catch ex As Exception
            LogException(ex)
            ' i and j still hold the row and column being written when the exception was raised.
            If DebugMode Then MessageBox.Show("Row = " & i & " ; Column = " & j & vbNewLine &
                     "ind = " & j & " ; " & vbNewLine &
                     ex.Message & vbNewLine & ex.StackTrace, "GetDetailsDataForExcel")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Fills curFile from the smoothed depth log and returns how many depth samples fell inside
    ''' [StartValue, EndValue]. log4 is only checked for rows; the values themselves come from
    ''' SmoothCurve applied to CurDepthLog. Each kept sample adds exactly one point to every curve 0
    ''' to arrDepthLog's upper bound, so all of those curves keep equal length for GetDetailsTable.
    ''' </summary>
    Public Function FillDataForDetailsFile_LWD(ByVal curFile As LT_LASFile, log4 As obj_logs, ByVal StartValue As Double, ByVal EndValue As Double, ByVal blnSmooth As Boolean) As Integer
        Dim DepthValue, CurValue As Double
        Dim arrSmooth(,) As Double = Nothing
        ' DS.HoleDepth is the field position of hole depth in a log row; -1 means the layout has
        ' none, and nothing is added.
        If DS.HoleDepth = -1 Then
            Return 0
        End If
        Dim MyCultureInfo As New System.Globalization.CultureInfo("en-US")
        Dim countAddedRows As Integer = 0
        Dim MinDateTimeLocal As Date = Now


        Dim i, j As Integer

        'Check if there are data in this log.

        '2019.12.25
        If Not log4 Is Nothing AndAlso
            Not log4.log Is Nothing AndAlso
            log4.log.Count <> 0 AndAlso
            Not log4.log(0).logData Is Nothing Then
            ' A log that is missing, or whose first entry has no rows, yields 0 and leaves curFile
            ' untouched.
            If log4.log(0).logData.Count = 0 Then Return 0
        Else
            Return 0
        End If

        i = 0
        j = 0
        Dim imax = log4.log(0).logData.Count - 1
        Dim strFirstRow() As String = log4.log(0).logData(0).Split(",")
        Dim strLastRow() As String = log4.log(0).logData(imax).Split(",")
        Dim hd As Double = 9999999.0#
        If Not (strFirstRow(DS.HoleDepth) Is Nothing) AndAlso
           Not (strFirstRow(DS.HoleDepth).Trim = "") AndAlso
           IsNumeric(strFirstRow(DS.HoleDepth)) Then
            hd = CDbl(strFirstRow(DS.HoleDepth))
        End If

        Dim hd2 As Double = -9999999.0#
        If Not (strLastRow(DS.HoleDepth) Is Nothing) AndAlso
           Not (strLastRow(DS.HoleDepth).Trim = "") AndAlso
           IsNumeric(strLastRow(DS.HoleDepth)) Then
            hd2 = CDbl(strLastRow(DS.HoleDepth))
        End If

        Try
            Dim imax1, jmax1 As Integer
            imax1 = DepthInfos.GetUpperBound(0)
            jmax1 = DepthInfos.GetUpperBound(1)

            Dim arrHDline(arrDepthLog.GetUpperBound(0)) As Double
            Dim objHD As Object

            ' arrHDline(j) takes row 5 of DepthInfos at column arrDepthIndex(j). It falls back to
            ' 1 when DepthInfos has fewer than six rows, is too narrow, or holds a non-numeric
            ' entry.
            For j = 0 To arrDepthLog.GetUpperBound(0)
                If imax1 >= 5 AndAlso jmax1 >= arrDepthLog.GetUpperBound(0) Then
                    objHD = DepthInfos(5, arrDepthIndex(j))
                    If Not (objHD Is Nothing) AndAlso IsNumeric(objHD) Then
                        arrHDline(j) = CDbl(objHD)
                    Else
                        arrHDline(j) = 1
                    End If
                Else
                    arrHDline(j) = 1

                End If

            Next


            ' arrSmooth starts as Nothing and is read after this call as curves × samples, with
            ' row 0 used as the depth. If it is still Nothing, GetUpperBound throws, the Catch
            ' logs the error, and 0 is returned.
            SmoothCurve(CurDepthLog, DS, GeneralModule.FileIndex.CurrentLogndx, arrSmooth, blnSmooth)
            Dim imaxatemp As Integer = arrSmooth.GetUpperBound(1)
            For k As Integer = 0 To imaxatemp
                DepthValue = arrSmooth(0, k)

                ' Both range ends are inclusive; samples outside are skipped without ending the
                ' loop, so depth need not be sorted.
                If DepthValue < StartValue Then
                    Continue For
                End If
                If DepthValue > EndValue Then
                    Continue For
                End If
                countAddedRows += 1

                ' Curve j takes arrSmooth row j, so curve 0 holds the depth again as its Value.
                For j = 0 To arrDepthLog.GetUpperBound(0)
                    Dim newData As New LT_DATAPT
                    newData.MD = DepthValue
                    newData.Value = arrSmooth(j, k)
                    curFile.CurveData(j).LASCurveData.Add(newData)
                Next
            Next

        Catch ex As Exception
            ' Points added before an exception stay in curFile, and the partial count is still
            ' returned.
            LogException(ex)
        Finally
        End Try


        Return countAddedRows

    End Function

    ''' <summary>
    ''' Parses each comma-separated row of log4's first log, taking field 0 as the timestamp and
    ''' field TS.HoleDepth as depth. It keeps a row only when the depth is numeric, non-negative,
    ''' and inside [StartValue, EndValue], unless both bounds are -9999.95, which turns depth
    ''' filtering off. The shifted local time must also lie in [MinDateTimeLocal, maxDateTimeLocal].
    ''' For a kept row, field k becomes one point on curve k, and the return value is the number of
    ''' rows kept.
    ''' </summary>
    Public Function FillDataForDetailsFile_TIME(ByVal curFile As LT_LASFile, log4 As obj_logs,
                                                ByVal StartValue As Double, ByVal EndValue As Double, curDate As Date, MinDateTimeLocal As Date, maxDateTimeLocal As Date) As Integer

        Dim tempDate As Date
        Dim DepthValue, CurValue As Double
        DepthValue = 0
        CurValue = 0

        If TS.HoleDepth = -1 Then
            Return 0
        End If
        Dim MyCultureInfo As New System.Globalization.CultureInfo("en-US")
        Dim countAddedRows As Integer = 0
        Dim dtmStart As Date = Now


        Dim i, j, k As Integer

        'Check if there are data in this log.

        '2019.12.25
        If Not log4 Is Nothing AndAlso
            Not log4.log Is Nothing AndAlso
            log4.log.Count <> 0 AndAlso
            Not log4.log(0).logData Is Nothing Then
            If log4.log(0).logData.Count = 0 Then Return 0
        Else
            Return 0
        End If

        j = 0
        k = 0
        Dim imax = log4.log(0).logData.Count - 1
        Dim strFirstRow() As String = log4.log(0).logData(0).Split(",")
        ' hd defaults high and hd2 low. If the first row's depth can't be read and a depth range
        ' is active, hd stays 9999999 and the whole log is rejected below.
        Dim hd As Double = 9999999.0#

        If Not (strFirstRow(TS.HoleDepth) Is Nothing) AndAlso
           Not (strFirstRow(TS.HoleDepth).Trim = "") AndAlso
           IsNumeric(strFirstRow(TS.HoleDepth)) Then
            hd = CDbl(strFirstRow(TS.HoleDepth))
        End If

        Dim hd2 As Double = -9999999.0#
        Dim strLastRow() As String = log4.log(0).logData(imax).Split(",")
        If Not (strLastRow(TS.HoleDepth) Is Nothing) AndAlso
           Not (strLastRow(TS.HoleDepth).Trim = "") AndAlso
           IsNumeric(strLastRow(TS.HoleDepth)) Then
            hd2 = CDbl(strLastRow(TS.HoleDepth))
        End If

        ' Treats the first and last rows as the log's depth extent for a quick reject. With range
        ' 1000–2000, a first depth of 2100 returns 0 without scanning any rows.
        If StartValue = -9999.95 AndAlso EndValue = -9999.95 Then
        Else
            If hd > EndValue Then
                Return 0
            End If
            If hd2 < StartValue Then
                Return 0
            End If
        End If

        Try
            For i = 0 To imax
                Dim strTemp() As String = log4.log(0).logData(i).Split(",")
                ' A row with more fields than curFile has curve slots (201 from
                ' CreateRTDetailsFile) is skipped, not cut short.
                If strTemp.GetUpperBound(0) > curFile.CurveData.Count - 1 Then Continue For
                tempDate = GetUtcTime(strTemp(0))
                Dim aqTime As DateTime = Nothing
                ' Copies the parsed time into a Local-kind Date and then shifts it by OffsetHours.
                ' The window check and the stored aqTime both use this shifted value.
                aqTime = New Date(tempDate.Year, tempDate.Month, tempDate.Day, tempDate.Hour, tempDate.Minute, tempDate.Second, tempDate.Millisecond, DateTimeKind.Local)
                aqTime = aqTime.AddHours(OffsetHours)

                If Not (strTemp(TS.HoleDepth) Is Nothing) AndAlso
                   Not (strTemp(TS.HoleDepth).Trim = "") AndAlso
                   IsNumeric(strTemp(TS.HoleDepth)) Then


                    DepthValue = CDbl(strTemp(TS.HoleDepth))

                    If DepthValue < 0 Then
                        Continue For
                    End If

                    If StartValue = -9999.95 AndAlso EndValue = -9999.95 Then
                    Else
                        If DepthValue < StartValue Then Continue For
                        If DepthValue > EndValue Then Continue For
                    End If

                    ' DateTime.Compare compares ticks only and ignores Kind, so both window ends
                    ' are inclusive whatever Kind the callers built.
                    If DateTime.Compare(aqTime, MinDateTimeLocal) < 0 Then
                        Continue For
                    End If

                    If DateTime.Compare(aqTime, maxDateTimeLocal) > 0 Then
                        Continue For
                    End If

                    countAddedRows += 1

                    ' Only fields present in this row add points, so curves past the row's last
                    ' field fall behind curve 0 in length.
                    For k = 0 To strTemp.GetUpperBound(0) '.log.logData = time
                        Dim newData As New LT_DATAPT
                        newData.aqTime = aqTime

                        newData.MD = DepthValue
                        If k = 0 Then
                            ' Curve 0 stores the time as an OLE Automation date (days), which
                            ' GetDetailsTable differences to get seconds.
                            newData.Value = aqTime.ToOADate
                        Else
                            ' Empty or non-numeric fields become -999.25; numeric ones are
                            ' converted by GetChannelValue using the field index, arrTimeIndex(k)
                            ' and CurveInfos.
                            If strTemp(k) Is Nothing OrElse strTemp(k).Trim = "" Then
                                CurValue = -999.25

                            Else
                                If IsNumeric(strTemp(k)) Then
                                    CurValue = GetChannelValue(k, arrTimeIndex(k), CurveInfos, strTemp)
                                Else
                                    CurValue = -999.25
                                End If
                            End If
                            newData.Value = CurValue
                        End If
                        curFile.CurveData(k).LASCurveData.Add(newData)
                    Next
                End If
            Next
        Catch ex As Exception
            LogException(ex)
        Finally
        End Try


        Return countAddedRows

    End Function

    ''' <summary>
    ''' Prepares the output pieces: curFile with 201 empty curves named from the chosen log,
    ''' OutTable with one column per shown curve (plus a delta column for time data), and arr
    ''' mapping columns to curve indices. When curMaxDate is unset or the log has no data, it exits
    ''' with OutTable left as the caller passed it; in the no-data case curFile is set to Nothing.
    ''' </summary>
    Public Sub CreateRTDetailsFile(ByVal InputFile As LT_LASFile, ByRef OutTable As DataTable, ByRef curFile As LT_LASFile, ByRef arr() As Integer)

        ' Year 1 is the DateTime default, so no data time has been recorded yet.
        If curMaxDate.Year = 1 Then Exit Sub
        If curMaxDate = DefaultDate Then Exit Sub
        Dim curLog As obj_logs = Nothing

        Dim i, j As Integer

        Try
            curFile = New LT_LASFile
            i = 0
            Dim curCurve As LT_Curve
            Dim curTrack As LT_LogTrackSettings
            ' Creates curves 0 through 200 (201 in all), copying track mnemonics by position.
            ' InputFile therefore needs at least 201 curves, or the exception path exits with
            ' curFile half-built.
            Do
                curCurve = New LT_Curve
                curTrack = New LT_LogTrackSettings
                curTrack.Mnemonic = InputFile.CurveData(i).TrackSettings.Mnemonic
                With curCurve
                    ' Min and Max start at opposite extremes, so the first real value can replace
                    ' both.
                    .Min = 99999999
                    .Max = -99999999
                    .TrackSettings = curTrack
                End With
                curFile.CurveData.Add(curCurve)
                i += 1
            Loop While i <= 200

            ' Type 1 uses the loaded depth log; any other type loads the time log for curMaxDate
            ' shifted by OffsetHours and DeltaHours.
            If intRTPumpLogType = 1 Then 'LWD case
                curLog = CurDepthLog
            Else
                curLog = GetTimeLogFromFile(curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours), curJob.timeloguid)
            End If

            ' The OrElse short-circuits, so curLog.log(0) is only read once the Nothing checks
            ' have passed.
            If Not (Not curLog Is Nothing AndAlso
                    Not curLog.log Is Nothing AndAlso curLog.log.Count <> 0 AndAlso
                    Not curLog.log(0).logData Is Nothing) OrElse
                    curLog.log(0).logData.Count = 0 Then
                curFile = Nothing
                Exit Sub
            End If

            Dim intCol As Integer
            ' Mnemonics and units are copied by position, so curve k lines up with field k of each
            ' log row.
            For intCol = 0 To curLog.log(0).logCurveInfo.Count - 1
                curFile.CurveData(intCol).Mnemonic = curLog.log(0).logCurveInfo(intCol).mnemonic
                curFile.CurveData(intCol).Units = curLog.log(0).logCurveInfo(intCol).unit
            Next

            Dim count As Integer = curFile.CurveData.Count - 1
            If count = -1 Then
                Exit Sub
            End If

            ' Sized for all 201 curves here, then trimmed to the used columns at the end.
            ReDim arr(200)

            OutTable = New DataTable()

            Dim inCol As Integer = -1
            Dim ss As String = ""

            For j = 0 To count
                If intRTPumpLogType = 1 Then 'LWD case
                    ' The depth log gets a column for each curve whose mnemonic from logCurveInfo
                    ' is non-empty; the name is mnemonic, a backtick, then the unit label.
                    If Not (curFile.CurveData(j) Is Nothing) AndAlso
                            Not (curFile.CurveData(j).Mnemonic Is Nothing) AndAlso
                            curFile.CurveData(j).Mnemonic <> "" Then
                        inCol += 1
                        arr(inCol) = j
                        ss = curFile.CurveData(j).Mnemonic
                        OutTable.Columns.Add(New DataColumn(ss & "`" & GetUnitLabel(curFile, ss, j)))
                        OutTable.Columns(inCol).DataType = GetType(Double)
                    End If
                Else 'TIME
                    ' AllRTData picks curves by the log's own mnemonics. Otherwise the selection
                    ' follows the track mnemonics copied from InputFile, where only Nothing is
                    ' excluded, so an empty track mnemonic still gets a column.
                    If RTDataScope = DataScope.AllRTData Then
                        If Not (curFile.CurveData(j) Is Nothing) AndAlso
                            Not (curFile.CurveData(j).Mnemonic Is Nothing) AndAlso
                            curFile.CurveData(j).Mnemonic <> "" Then
                            inCol += 1
                            arr(inCol) = j
                            ss = curFile.CurveData(j).Mnemonic
                            OutTable.Columns.Add(New DataColumn(ss & "`" & GetUnitLabel(curFile, ss, j)))
                            'Add Delta T samples
                            If intRTPumpLogType = 0 Then
                                If inCol = 0 Then 'First column
                                    inCol += 1
                                    arr(inCol) = 999
                                    OutTable.Columns.Add(New DataColumn("Delta`s"))
                                    OutTable.Columns(inCol).DataType = GetType(Double)
                                Else
                                    OutTable.Columns(inCol).DataType = GetType(Double)
                                End If
                            Else
                                OutTable.Columns(inCol).DataType = GetType(Double)
                            End If
                        End If
                    Else
                        If Not (curFile.CurveData(j) Is Nothing) AndAlso
                                          Not (curFile.CurveData(j).TrackSettings Is Nothing) AndAlso
                                          Not (curFile.CurveData(j).TrackSettings.Mnemonic Is Nothing) Then
                            inCol += 1
                            arr(inCol) = j
                            ss = curFile.CurveData(j).TrackSettings.Mnemonic
                            OutTable.Columns.Add(New DataColumn(ss & "`" & GetUnitLabel(curFile, ss, j)))
                            'Add Delta T samples
                            If intRTPumpLogType = 0 Then
                                If inCol = 0 Then 'First column
                                    inCol += 1
                                    arr(inCol) = 999
                                    OutTable.Columns.Add(New DataColumn("Delta`s"))
                                    OutTable.Columns(inCol).DataType = GetType(Double)
                                Else
                                    OutTable.Columns(inCol).DataType = GetType(Double)
                                End If
                            Else
                                OutTable.Columns(inCol).DataType = GetType(Double)
                            End If
                        End If
                    End If
                End If

            Next

            ' With no columns, inCol is -1 and arr becomes a zero-length array.
            ReDim Preserve arr(inCol)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show("k = " & i & "  ;  iCol = " & j & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "CreateRTDetailsFile")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Both Select branches return the curve's Units at position iCol. A Nothing mnemonic makes
    ''' ToLower throw, which is logged and returns "".
    ''' </summary>
    Function GetUnitLabel(ByVal curfile As LT_LASFile, ByVal strMnemonic As String, ByVal iCol As Integer) As String
        'This function return specified-unit of each curves, which will be displayed on the Spreadsheet (in ScoutHead).
        Dim StrUnitLabel As String = ""
        Try
            Select Case strMnemonic.ToLower
                Case "rop"
                    StrUnitLabel = curfile.CurveData(iCol).Units
                Case Else
                    StrUnitLabel = curfile.CurveData(iCol).Units
            End Select

        Catch ex As Exception
            LogException(ex)
            Return ""
        End Try

        Return StrUnitLabel

    End Function

    ''' <summary>
    ''' Returns an array of filled DataTables, one per day for time data or one for depth data, or
    ''' Nothing when none has rows or an error occurs. Room is reserved for 1001 tables; a longer
    ''' day range overflows it and lands in the Catch.
    ''' </summary>
    Public Function BuildArrTable(ByVal blnSmoothCurves As Boolean, ByVal intCase As Integer, Optional InputIndFile As Integer = -1, Optional InputTableName As String = "", Optional OpenProgressForm As Boolean = True) As DataTable()
        Dim countTable As Integer
        Dim arrTable(1000) As DataTable
        Dim curTable As DataTable = Nothing
        Dim curFile As LT_LASFile = Nothing
        Dim arr() As Integer = Nothing
        countTable = -1

        Dim EndTime As Date = RTEndTime
        Try
            If OpenProgressForm Then frm3D.OpenfrmProgress("Please wait while processing data ...", False)
            Dim ind As Integer = 0

            ' ind picks the WF entry: 0 for time and 1 for depth. Other log types keep 0, and a
            ' non-default InputIndFile overrides either choice.
            Select Case intRTPumpLogType
                Case 0
                    ind = 0
                Case 1
                    ind = 1
            End Select
            If Not InputIndFile = -1 Then
                ind = InputIndFile
            End If


            ' curTable comes back as an empty template; every result table is a Copy of it, so all
            ' share its columns and arr.
            CreateRTDetailsFile(WF(ind), curTable, curFile, arr)
            If Not curTable Is Nothing Then
                Dim curDate As Date
                curDate = RTStartTime
                ' Case 0 spans RTStartTime to RTEndTime, and case 1 covers only curMaxDate's day.
                ' Case 2 runs from curMinDate's date to the day before curMaxDate; with a minimum
                ' on day 3 and a maximum on day 6, it produces days 3, 4 and 5.
                Select Case intCase
                    Case 0 'Default, take all data
                    Case 1 'Current Day
                        curDate = curMaxDate
                        EndTime = curMaxDate
                    Case 2  'Loop all day
                        curDate = curMinDate.Date
                        EndTime = curMaxDate.AddDays(-1)
                End Select

                ' -9999.95 in both bounds tells FillDataForDetailsFile_TIME to skip depth
                ' filtering.
                Dim StartValue As Double = -9999.95
                Dim EndValue As Double = -9999.95

                Dim curLog As obj_logs

                ' The depth path depends on ind, not the log type, so InputIndFile = 1 forces it;
                ' it builds at most one table named "LWD Log".
                If ind = 1 Then
                    StartValue = RTStartDepth
                    EndValue = RTEndDepth
                    ClearDataForLAS_File(curFile)
                    Dim countRecord As Integer = 0
                    curLog = CurDepthLog
                    countRecord += FillDataForDetailsFile_LWD(curFile, curLog, StartValue, EndValue, blnSmoothCurves)
                    If countRecord > 0 Then
                        Dim curTable3 As DataTable
                        curTable3 = curTable.Copy
                        Dim str3 As String = "LWD Log"
                        curTable3.TableName = str3
                        GetDetailsTable(curFile, "Depth", curTable3, arr)
                        If curTable3.Rows.Count > 0 Then
                            If OpenProgressForm Then frm3D.UpdateContentfrmProgress("Please wait while processing data ...", countTable * 20)
                            countTable += 1
                            arrTable(countTable) = curTable3
                        End If
                    End If
                Else
                    If RTDataRange = DataRange.Depth_Range Then
                        StartValue = RTStartDepth
                        EndValue = RTEndDepth
                    End If
                    ' Each pass clears the curves and builds one day's table, so the loop always
                    ' runs at least once even when EndTime is before curDate.
                    Do
                        ClearDataForLAS_File(curFile)
                        Dim countRecord As Integer = 0
                        Dim MinDateTimeLocal As DateTime
                        Dim MaxDateTimeLocal As DateTime
                        ' Case 1 uses a 24-hour window ending at curMaxDate in local time, and
                        ' Last24hours uses one ending now. Both also read the previous day's file,
                        ' because the window reaches back into it.
                        If intCase = 1 Then 'Current Dat
                            MaxDateTimeLocal = curMaxDate.ToLocalTime
                            MinDateTimeLocal = MaxDateTimeLocal.AddDays(-1)
                            curLog = GetTimeLogFromFile(curDate.AddDays(-1), curJob.timeloguid)
                            countRecord = FillDataForDetailsFile_TIME(curFile, curLog, StartValue, EndValue, curDate, MinDateTimeLocal, MaxDateTimeLocal)
                        ElseIf RTDataRange = DataRange.Last24hours Then
                            MaxDateTimeLocal = Now
                            MinDateTimeLocal = MaxDateTimeLocal.AddDays(-1)
                            curLog = GetTimeLogFromFile(curDate.AddDays(-1), curJob.timeloguid)
                            countRecord = FillDataForDetailsFile_TIME(curFile, curLog, StartValue, EndValue, curDate, MinDateTimeLocal, MaxDateTimeLocal)
                        Else
                            ' Any other case uses the whole local calendar day of curDate, with
                            ' both ends inclusive.
                            MinDateTimeLocal = New Date(curDate.Year, curDate.Month, curDate.Day, 0, 0, 0, 0, DateTimeKind.Local)
                            MaxDateTimeLocal = New Date(curDate.Year, curDate.Month, curDate.Day, 23, 59, 59, 999, DateTimeKind.Local)
                        End If


                        ' The current and next day's files are read as well; the time window
                        ' decides which rows count, so extra files only add rows inside it.
                        curLog = GetTimeLogFromFile(curDate, curJob.timeloguid)
                        countRecord += FillDataForDetailsFile_TIME(curFile, curLog, StartValue, EndValue, curDate, MinDateTimeLocal, MaxDateTimeLocal)
                        curLog = GetTimeLogFromFile(curDate.AddDays(1), curJob.timeloguid)
                        countRecord += FillDataForDetailsFile_TIME(curFile, curLog, StartValue, EndValue, curDate, MinDateTimeLocal, MaxDateTimeLocal)


                        If countRecord > 0 Then
                            Dim curTable2 As DataTable
                            curTable2 = curTable.Copy
                            ' The name has no zero padding, for example year_3_5; a non-empty
                            ' InputTableName replaces it for every day.
                            Dim str2 As String = curDate.Year & "_" & curDate.Month & "_" & curDate.Day
                            If InputTableName <> "" Then str2 = InputTableName
                            curTable2.TableName = str2
                            GetDetailsTable(curFile, "Time", curTable2, arr)
                            If curTable2.Rows.Count > 0 Then
                                If OpenProgressForm Then frm3D.UpdateContentfrmProgress("Please wait while processing data ...", countTable * 20)
                                countTable += 1
                                arrTable(countTable) = curTable2

                                ' Only case 2 also writes a CSV per day. An error here is logged
                                ' and the loop moves on to the next day.
                                If intCase = 2 Then 'Create csv file for that day/current day
                                    If Not curTable2 Is Nothing Then
                                        Try
                                            WriteHeaderForCSVfile(arrTable(countTable))
                                            Dim strCSVDir As String = FolderRTJob & "\CSV\"
                                            Dim strTablename As String = arrTable(countTable).TableName
                                            If IO.Directory.Exists(strCSVDir) Then
                                                CopyKPIFileToCorrectFolder(strCSVDir, strTablename & ".csv")
                                            End If
                                        Catch ex As Exception
                                            LogException(ex)
                                            If DebugMode Then MessageBox.Show("Tablename = " & InputTableName & vbNewLine &
                                                                              ex.Message & vbNewLine & ex.StackTrace, "Create csv file in BuildArrTable")
                                        End Try

                                    End If
                                End If

                            End If
                        End If
                        curDate = curDate.AddDays(1)
                    Loop While Not curDate.Date > EndTime.Date
                End If
            End If

            If countTable >= 0 Then
                ' Trims the 1001-slot array to the tables actually built.
                ReDim Preserve arrTable(countTable)
                Return arrTable
            Else
                Return Nothing
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show("countTable = " & countTable & vbNewLine &
                                              ex.Message & vbNewLine & ex.StackTrace, "BuildArrTable")
            Return Nothing
        Finally
            ' Runs on success and on error, so the progress form never stays visible.
            If OpenProgressForm Then frm3D.SetInvisiblefrmProgress()
        End Try

    End Function

    ''' <summary>
    ''' Builds one time-log table for inputDate's local calendar day and passes it to the CSV
    ''' routines. The table itself is not returned. It follows the same steps as one pass of
    ''' BuildArrTable's calendar-day path, always using WF(0) and no depth filter.
    ''' </summary>
    Sub BuildCsvForKPI(ByVal inputDate As Date)
        Dim curTable As DataTable = Nothing
        Dim curFile As LT_LASFile = Nothing
        Dim arr() As Integer

        Dim countTable As Integer = -1
        Dim strDesc As String = "Nothing"

        Try
            Dim ind As Integer

            ind = 0  '0: for time log, 1: for depth log.

            CreateRTDetailsFile(WF(ind), curTable, curFile, arr)
            If Not curTable Is Nothing Then
                Dim StartValue As Double = -9999.95
                Dim EndValue As Double = -9999.95

                Dim curLog As obj_logs

                ClearDataForLAS_File(curFile)
                Dim countRecord As Integer = 0
                Dim MinDateTimeLocal As DateTime
                Dim MaxDateTimeLocal As DateTime

                ' Both ends are inclusive, down to 23:59:59.999.
                MinDateTimeLocal = New Date(inputDate.Year, inputDate.Month, inputDate.Day, 0, 0, 0, 0, DateTimeKind.Local)
                MaxDateTimeLocal = New Date(inputDate.Year, inputDate.Month, inputDate.Day, 23, 59, 59, 999, DateTimeKind.Local)

                ' The inputDate and next-day files are combined; the time window keeps only rows
                ' from inputDate's day after the OffsetHours shift.
                curLog = GetTimeLogFromFile(inputDate, curJob.timeloguid)
                countRecord += FillDataForDetailsFile_TIME(curFile, curLog, StartValue, EndValue, inputDate, MinDateTimeLocal, MaxDateTimeLocal)

                curLog = GetTimeLogFromFile(inputDate.AddDays(1), curJob.timeloguid)
                countRecord += FillDataForDetailsFile_TIME(curFile, curLog, StartValue, EndValue, inputDate, MinDateTimeLocal, MaxDateTimeLocal)

                If countRecord > 0 Then
                    Dim curTable2 As DataTable
                    curTable2 = curTable.Copy
                    Dim str2 As String = inputDate.Year & "_" & inputDate.Month & "_" & inputDate.Day
                    curTable2.TableName = str2
                    GetDetailsTable(curFile, "Time", curTable2, arr)
                    If curTable2.Rows.Count > 0 Then
                        countTable += 1

                        'Create csv file for that day/current day
                        If Not curTable2 Is Nothing Then
                            Try
                                WriteHeaderForCSVfile(curTable2)
                                Dim strCSVDir As String = FolderRTJob & "\CSV\"
                                strDesc = curTable2.TableName
                                If IO.Directory.Exists(strCSVDir) Then
                                    CopyKPIFileToCorrectFolder(strCSVDir, strDesc & ".csv")
                                End If
                            Catch ex As Exception
                                LogException(ex)
                                If DebugMode Then MessageBox.Show("Tablename = " & strDesc & vbNewLine &
                                                                  ex.Message & vbNewLine & ex.StackTrace, "Create csv file in BuildCsvForKPI")
                            End Try

                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show("countTable = " & countTable & vbNewLine &
                                              ex.Message & vbNewLine & ex.StackTrace, "BuildCsvForKPI")

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Reads the whole file into a byte array, or returns Nothing on any error. CInt on the length
    ''' throws for files of 2 GB or more, which also returns Nothing.
    ''' </summary>
    Function ReadImageFile(ByVal sPath As String) As Byte()
        ' Initialize a byte array to the
        ' size of the source image file.
        Try
            Dim bytImage() As Byte = Nothing
            Dim fiInfo As New System.IO.FileInfo(sPath)
            Dim fiLength As Long = fiInfo.Length

            ' Initialize a file stream
            ' to read the source file.
            Dim fsStream As New System.IO.FileStream(
                sPath,
                System.IO.FileMode.Open,
                System.IO.FileAccess.Read)

            ' Initialize a binary reader
            ' to read the soruce file.
            Dim brBinary As New System.IO.BinaryReader(fsStream)

            ' Read the source file into the byte array.
            bytImage = brBinary.ReadBytes(CInt(fiLength))
            ' Closing the BinaryReader also closes the FileStream it wraps.
            brBinary.Close()
            Return bytImage
        Catch ex As Exception
            LogException(ex)
            Return Nothing
        End Try

    End Function
End Module
