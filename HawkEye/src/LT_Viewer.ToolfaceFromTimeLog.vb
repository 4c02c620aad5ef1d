Imports System.Data.SqlClient

Partial Module LT_Viewer

    ''' <summary>
    ''' Results go back through OutList, MinDepth and MaxDepth; the function's own string result is
    ''' only ever set to an empty string, on no data or on error. New records are appended, so an
    ''' OutList that already holds entries keeps them in front of the new ones.
    ''' </summary>
    Public Function ReadXMLFileToGetActiveDrilling(ByVal filepath As String, ByVal InputString As String, ByRef OutList As List(Of clsQuickSurvey), ByRef MinDepth As Double, ByRef MaxDepth As Double, Optional ByRef InputTimelog As WITSML_1_3_1_1.obj_logs = Nothing) As String
        ' When this flag is set and a file path is given, every record added is also written as a
        ' comma-separated line to a text file next to the XML; when it is clear, no writer is
        ' opened.
        Dim WriteArrDataAfterRead As Boolean = False

        Dim arrString As String = ""
        Dim swArr As System.IO.StreamWriter = Nothing
        ' Each TS column index is saved here and written back in the Finally block, so the column
        ' mapping is the same after the call whichever path leaves the function.
        Dim OldDateTime As Integer = TS.DateTime
        Dim OldHoleDepth As Integer = TS.HoleDepth
        Dim OldBitDepth As Integer = TS.BitDepth
        Dim OldGTF As Integer = TS.GTF
        Dim OldMTF As Integer = TS.MTF
        Dim OldWOB As Integer = TS.WOB
        Dim OldDiffPressure As Integer = TS.DiffPressure
        Dim OldRPM As Integer = TS.RPM
        Dim OldTorque As Integer = TS.Torque
        Dim OldROP As Integer = TS.ROP
        Dim OldGamma As Integer = TS.Gamma

        Dim i As Integer = 0
        Dim mystr As String = ""
        Dim LastTime As String = ""
        ' Gives twelve digits, two each for year, month, day, hour, minute and second, and is used
        ' only for the timestamp in the text dump lines.
        Dim fmt As String = "yyMMddHHmmss"

        Try
            If WriteArrDataAfterRead Then
                If filepath <> "" Then
                    If IO.File.Exists(filepath) Then
                        Dim f As New System.IO.FileInfo(filepath)
                        ' The dump name swaps ".xml" for "_ArrData.txt", so "run.xml" becomes
                        ' "run_ArrData.txt"; the writer is opened with append False, so an
                        ' existing dump is overwritten.
                        arrString = f.FullName.Replace(".xml", "_ArrData.txt")
                    Else
                        arrString = filepath.Replace(".xml", "_ArrData.txt")
                    End If
                    swArr = My.Computer.FileSystem.OpenTextFileWriter(arrString, False)
                End If
            End If

            ReleaseMemory()
            Dim dtStart As DateTime = Now()
            Dim SerialObject As System.Xml.Serialization.XmlSerializer
            SerialObject = New System.Xml.Serialization.XmlSerializer(GetType(WITSML_1_3_1_1.obj_logs))

            Dim TimeLogs As WITSML_1_3_1_1.obj_logs = Nothing
            ' Sources are tried in order: the passed object, then InputString when the path is
            ' empty or the file is missing, then the file. A missing file with an empty
            ' InputString leaves TimeLogs Nothing, which returns an empty string below.
            If InputTimelog IsNot Nothing Then
                TimeLogs = InputTimelog
            ElseIf filepath = "" OrElse IO.File.Exists(filepath) = False Then
                If InputString <> "" Then

                    Using Reader As System.IO.StringReader = New System.IO.StringReader(InputString)
                        TimeLogs = SerialObject.Deserialize(Reader)
                    End Using
                End If
            Else
                'to avoid error "The process cannot access the file because it is being used by another process."
                Using objReader As New System.IO.StreamReader(filepath)
                    Try
                        ' A file that fails to deserialize is logged and treated like no data, so
                        ' it gives the same empty result as a missing file.
                        TimeLogs = SerialObject.Deserialize(objReader)
                    Catch ex As Exception
                        LogException(ex, "FilePath: " & filepath, "")
                        TimeLogs = Nothing
                    End Try
                End Using
            End If

            ' OrElse stops at the first true test, so log.Count is read only when TimeLogs exists;
            ' a Nothing log list throws instead and ends in the outer Catch, which also returns an
            ' empty string.
            If TimeLogs Is Nothing OrElse TimeLogs.log.Count = 0 OrElse TimeLogs.log(0).dataRowCount = 0 Then

                Return ""
            End If
            If TimeLogs.log IsNot Nothing AndAlso TimeLogs.log.Count > 0 Then
                Dim log1 As WITSML_1_3_1_1.obj_log = TimeLogs.log(0)
                ' Each logData entry is one comma-separated row, and every column is located
                ' through a TS index; num is the index of the last row.
                Dim LogData() As String = log1.logData.ToArray
                Dim num As Integer = log1.logData.Count - 1
                Dim writecommand As Boolean = True

                Dim prevWritecommand As Boolean = True

                Dim LastGTF As Integer = -1
                Dim LastMTF As Integer = -1

                Dim LastBit As Double = -9999.95
                ' Toolface is judged over blocks of 100 rows, so each work array holds indexes 0
                ' to 99.
                Dim Samplecount As Integer = 100
                Dim subMD As Integer = Samplecount - 1
                Dim MaxGTFCount As Integer = 0
                Dim MaxMTFCount As Integer = 0
                Dim mtf(subMD) As String
                Dim gtf(subMD) As String
                Dim MD(subMD) As String
                Dim BitD(subMD) As String
                Dim StartAdjustedInd As Integer = 0
                ' Finds the last place where hole depth falls by more than 20 from one row to the
                ' next, and starts reading at the row after it. For example, depths 5000 at row 40
                ' and 4970 at row 41 give a drop of 30 and a start index of 41. An exception ends
                ' the scan but keeps the last index found.
                Try
                    For j As Integer = 0 To num - 1 Step 1
                        Dim tmpData() As String = LogData(j).Split(",")
                        Dim tmpData2() As String = LogData(j + 1).Split(",")
                        If TS.HoleDepth >= 0 AndAlso tmpData IsNot Nothing AndAlso tmpData2 IsNot Nothing AndAlso IsNumeric(tmpData(TS.HoleDepth)) AndAlso IsNumeric(tmpData2(TS.HoleDepth)) Then
                            If CType(tmpData(TS.HoleDepth), Double) - CType(tmpData2(TS.HoleDepth), Double) > 20 Then

                                StartAdjustedInd = j + 1
                            End If
                        End If
                    Next
                Catch ex As Exception
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Get StartAdjustedInd")
                End Try


                'get data point
                For i = StartAdjustedInd To num Step 1
                    ' Blocks are aligned to multiples of 100 from row 0, not from
                    ' StartAdjustedInd. With a start of 41, rows 41 to 99 use the initial
                    ' writecommand of True, and the first block is judged at row 100.
                    If i Mod Samplecount = 0 Then
                        ReDim gtf(subMD)
                        ReDim mtf(subMD)

                        If DebugMode Then
                            ReDim MD(subMD)
                            ReDim BitD(subMD)
                        End If

                        Dim Count As Integer = -1
                        MaxGTFCount = 0
                        MaxMTFCount = 0
                        LastGTF = -1
                        LastMTF = -1

                        If TS.HoleDepth >= 0 AndAlso TS.BitDepth >= 0 Then

                            ' A block is filled only when all 100 of its rows exist. In the last,
                            ' partial block Count stays -1, so nothing is judged again, and
                            ' writecommand carries over from the previous block with LastGTF and
                            ' LastMTF reset to -1.
                            If i + subMD <= num Then
                                Dim str As String = ""
                                For m As Integer = i To i + subMD Step 1
                                    If (LogData(m) IsNot Nothing AndAlso LogData(m) <> "") Then
                                        str = LogData(m)
                                        Dim str2() As String = str.Split(",")

                                        If str2.GetUpperBound(0) > 0 Then
                                            ' Only rows where hole depth and bit depth agree
                                            ' within 0.01 are collected, packed from index 0.
                                            ' Count ends as the index of the last row kept.
                                            If IsNumeric(str2(TS.HoleDepth)) AndAlso IsNumeric(str2(TS.BitDepth)) AndAlso Math.Abs(CType(str2(TS.HoleDepth), Double) - CType(str2(TS.BitDepth), Double)) < 0.01 Then
                                                Count += 1

                                                ' A column index of 0 counts as absent here, and the
                                                ' -9999.95 sentinel is stored in its place; a
                                                ' sentinel in slot 0 or 1 fails the non-negative
                                                ' tests used further down.
                                                If TS.GTF > 0 Then
                                                    gtf(Count) = str2(TS.GTF)
                                                Else
                                                    gtf(Count) = -9999.95
                                                End If

                                                If TS.MTF > 0 Then
                                                    mtf(Count) = str2(TS.MTF)
                                                Else
                                                    mtf(Count) = -9999.95
                                                End If

                                                If DebugMode Then
                                                    If TS.HoleDepth > 0 Then
                                                        MD(Count) = str2(TS.HoleDepth)
                                                    End If

                                                    If TS.BitDepth > 0 Then BitD(Count) = str2(TS.BitDepth)
                                                End If
                                            End If
                                        End If

                                    End If

                                Next

                                ' Trims the arrays to the Count + 1 entries actually filled; when
                                ' Count is -1 they become empty.
                                ReDim Preserve mtf(Count) 'check to see if we can get any data from file to set GTF and MTF
                                ReDim Preserve gtf(Count) 'check to see if we can get any data from file to set GTF and MTF

                                If DebugMode Then
                                    ReDim Preserve MD(Count)
                                    ReDim Preserve BitD(Count)
                                End If

                            End If
                        End If

                        If Count >= 0 Then

                            ' Each entry is compared with the next. MaxMTFCount and MaxGTFCount
                            ' give the length of the current run of equal values, and they reset
                            ' to 0 when a pair differs. LastMTF and LastGTF hold i + m for the
                            ' entry where that run started, or -1. For example, with i = 200 and
                            ' mtf = 10,10,10,20,20, the loop ends with MaxMTFCount 1 and LastMTF
                            ' 203. Because m indexes packed on-bottom entries, i + m is not always
                            ' a real row number.
                            For m As Integer = 0 To Count - 1
                                If (mtf(m) IsNot Nothing AndAlso mtf(m) <> "") AndAlso mtf(m) = mtf(m + 1) Then
                                    MaxMTFCount += 1
                                    If LastMTF = -1 Then LastMTF = i + m
                                Else
                                    MaxMTFCount = 0
                                    LastMTF = -1
                                End If

                                If (gtf(m) IsNot Nothing AndAlso gtf(m) <> "") AndAlso gtf(m) = gtf(m + 1) Then
                                    MaxGTFCount += 1
                                    If LastGTF = -1 Then LastGTF = i + m
                                Else
                                    MaxGTFCount = 0
                                    LastGTF = -1
                                End If

                            Next

                            'if the stand changed during the previous test, then writecommand (whether or not we write GTF or MTF)
                            'needs to be reevaluated, otherwise just carry forward the old value (writecommand = prevwritecommand)

                            If MaxGTFCount = 0 Then
                                ' Without a repeating GTF run at the end of the block, GTF is
                                ' chosen. A run above 0 means there were at least two entries, so
                                ' gtf(1) and mtf(1) exist in the branches below.
                                writecommand = True
                            Else

                                If LastGTF > i Then 'stand changed to GTF
                                    If LastGTF > LastMTF Then

                                        ' AndAlso binds tighter than OrElse, so the test reads as:
                                        ' gtf(0) is a non-negative number, or gtf(1) is. For
                                        ' example, a GTF run starting at 203 with LastMTF at -1
                                        ' gives True when gtf(0) is 45, and False when both slots
                                        ' hold the sentinel.
                                        If gtf(0) <> "" AndAlso CType(gtf(0), Double) >= 0 OrElse (gtf(1) <> "" AndAlso CType(gtf(1), Double) >= 0) Then
                                            writecommand = True
                                        Else
                                            writecommand = False
                                        End If
                                    Else
                                        writecommand = prevWritecommand
                                    End If
                                Else 'stand changed to MTF
                                    ' This branch is reached when the GTF run started at the
                                    ' block's first entry, so LastGTF equals i.
                                    If LastMTF = i Then 'if the stand changed to MTF, carry forward the old writecommand
                                        writecommand = prevWritecommand
                                    Else 'LastMTF could be negative
                                        'if currently reading GTF, and stand changed to MTF, then MaxMTFCount = 0 and LastMTF = -1
                                        If MaxMTFCount = 0 Then
                                            ' When the last MTF pair differed, a non-negative
                                            ' value in mtf(0) or mtf(1) selects MTF (False);
                                            ' otherwise GTF is kept.
                                            If mtf(0) <> "" AndAlso CType(mtf(0), Double) >= 0 OrElse (mtf(1) <> "" AndAlso CType(mtf(1), Double) >= 0) Then
                                                writecommand = False
                                            Else
                                                writecommand = True
                                            End If
                                        Else 'When reading MTF data, but some GTF data popped up
                                            If LastMTF > i Then
                                                If LastMTF > LastGTF Then
                                                    If mtf(0) <> "" AndAlso CType(mtf(0), Double) >= 0 OrElse (mtf(1) <> "" AndAlso CType(mtf(1), Double) >= 0) Then
                                                        writecommand = False
                                                    Else
                                                        writecommand = True
                                                    End If
                                                Else
                                                    writecommand = prevWritecommand
                                                End If
                                            ElseIf LastGTF = i Then
                                                writecommand = prevWritecommand
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' This runs on every row, not just at block starts, so prevWritecommand also
                    ' keeps the overrides made below until the next block is judged.
                    prevWritecommand = writecommand 'finished the test above for current stand

                    Dim data() As String = LogData(i).Split(",")

                    Dim rowSize As Integer = data.GetUpperBound(0)

                    ' Rows whose hole depth or bit depth is not numeric are skipped entirely and
                    ' leave LastBit unchanged.
                    If TS.HoleDepth >= 0 AndAlso TS.BitDepth >= 0 AndAlso IsNumeric(data(TS.HoleDepth)) AndAlso IsNumeric(data(TS.BitDepth)) Then
                        Dim LogTime As DateTime = GetUtcTime(data(TS.DateTime))
                        Dim localTime As DateTime = LogTime.ToLocalTime
                        Dim curMD As Double = CType(data(TS.HoleDepth), Double)
                        Dim curBit As Double = CType(data(TS.BitDepth), Double)

                        ' This on-bottom test uses fuzzyValueOnBottom, not the fixed 0.01 used
                        ' when filling a block, so rows left out of the toolface judgement can
                        ' still produce records.
                        If curMD >= 0 AndAlso curBit >= 0 AndAlso Math.Abs(curMD - curBit) < fuzzyValueOnBottom Then
                            ' Every output value starts as -9999.95 and stays that way when its
                            ' column is absent, out of range or not numeric.
                            Dim curTFO As Double = -9999.95
                            Dim curWOB As Double = -9999.95
                            Dim curDiffPressure As Double = -9999.95
                            Dim curRPM As Double = -9999.95
                            Dim curTorque As Double = -9999.95
                            Dim curFlowrate As Double = -9999.95
                            Dim curROP As Double = -9999.95
                            Dim LogTimeStr As String = Format(LogTime, fmt)
                            Dim curHookLoad As Double = -9999.95
                            Dim curPipePress As Double = -9999.95
                            Dim curGTFValue As Double = -9999.95
                            Dim curMTFValue As Double = -9999.95
                            Dim curGammaValue As Double = -9999.95
                            ' When GTF is chosen, the choice is switched to MTF if this block
                            ' ended in an MTF run that started after the GTF run, and LastMTF does
                            ' not fall on a multiple of 100. For example, LastMTF 257 with LastGTF
                            ' 230 gives 57, so MTF is used, and writecommand and prevWritecommand
                            ' turn False for the rest of the block.
                            If writecommand AndAlso TS.GTF > 0 Then
                                Dim MinGTFRowBeforeBit As Integer = LastMTF Mod Samplecount
                                If MinGTFRowBeforeBit > 0 AndAlso LastMTF > 0 AndAlso LastGTF > 0 AndAlso LastMTF > LastGTF AndAlso TS.MTF > 0 Then
                                    'the stand turned from GTF to MTF, so show the MTF offset. Only applies when writecommand=true.
                                    writecommand = False
                                    If IsNumeric(data(TS.MTF)) Then curTFO = CType(data(TS.MTF), Double)
                                    prevWritecommand = writecommand
                                Else
                                    If IsNumeric(data(TS.GTF)) Then curTFO = CType(data(TS.GTF), Double)
                                End If
                            Else
                                ' This mirrors the GTF case: a later GTF run switches back to GTF.
                                ' When neither column exists, curTFO stays the sentinel.
                                If TS.MTF > 0 Then
                                    Dim MinMTFRowBeforeBit As Integer = LastGTF Mod Samplecount
                                    If MinMTFRowBeforeBit > 0 AndAlso LastMTF > 0 AndAlso LastGTF > 0 AndAlso LastGTF > LastMTF AndAlso TS.GTF > 0 Then
                                        'the stand turned from MTF to GTF, so show the GTF offset
                                        writecommand = True
                                        If IsNumeric(data(TS.GTF)) Then curTFO = CType(data(TS.GTF), Double)
                                        prevWritecommand = writecommand
                                    Else
                                        If IsNumeric(data(TS.MTF)) Then curTFO = CType(data(TS.MTF), Double)
                                    End If
                                End If
                            End If

                            ' Each optional channel is read only when its index is above 0 and
                            ' within this row's upper bound, so short rows leave the sentinel in
                            ' place and do not throw.
                            If TS.WOB > 0 AndAlso TS.WOB <= rowSize AndAlso IsNumeric(data(TS.WOB)) Then curWOB = CType(data(TS.WOB), Double)

                            If TS.DiffPressure > 0 AndAlso TS.DiffPressure <= rowSize AndAlso IsNumeric(data(TS.DiffPressure)) Then curDiffPressure = CType(data(TS.DiffPressure), Double)

                            If TS.RPM > 0 AndAlso TS.RPM <= rowSize AndAlso IsNumeric(data(TS.RPM)) Then curRPM = CType(data(TS.RPM), Double)

                            If TS.Torque > 0 AndAlso TS.Torque <= rowSize AndAlso IsNumeric(data(TS.Torque)) Then curTorque = CType(data(TS.Torque), Double)

                            If TS.FlowRate > 0 AndAlso TS.FlowRate <= rowSize AndAlso IsNumeric(data(TS.FlowRate)) Then curFlowrate = CType(data(TS.FlowRate), Double)

                            If TS.ROP > 0 AndAlso TS.ROP <= rowSize AndAlso IsNumeric(data(TS.ROP)) Then curROP = CType(data(TS.ROP), Double)

                            If TS.HookLoad > 0 AndAlso TS.HookLoad <= rowSize AndAlso IsNumeric(data(TS.HookLoad)) Then curHookLoad = CType(data(TS.HookLoad), Double)

                            If TS.PipePress > 0 AndAlso TS.PipePress <= rowSize AndAlso IsNumeric(data(TS.PipePress)) Then curPipePress = CType(data(TS.PipePress), Double)

                            If TS.GTF > 0 AndAlso TS.GTF <= rowSize AndAlso IsNumeric(data(TS.GTF)) Then curGTFValue = CType(data(TS.GTF), Double)

                            If TS.MTF > 0 AndAlso TS.MTF <= rowSize AndAlso IsNumeric(data(TS.MTF)) Then curMTFValue = CType(data(TS.MTF), Double)

                            If TS.Gamma > 0 AndAlso TS.Gamma <= rowSize AndAlso IsNumeric(data(TS.Gamma)) Then curGammaValue = CType(data(TS.Gamma), Double)
                            ' Only the first on-bottom row at each hole depth becomes a record.
                            ' LastBit is updated on every on-bottom row, so depths 5000, 5000,
                            ' 5001 give records at 5000 and 5001.
                            If LastBit = -9999.95 OrElse LastBit <> curMD Then
                                Dim tmpSurvey As New clsQuickSurvey
                                If OutList Is Nothing Then OutList = New List(Of clsQuickSurvey)
                                With tmpSurvey
                                    .MD = curMD
                                    .TFO = curTFO
                                    .DLS = 0
                                    .SurveyMode = clsQuickSurvey.Survgenmode.Notset
                                    .WOB = curWOB
                                    .DiffPress = curDiffPressure
                                    .RPM = curRPM
                                    .Torque = curTorque
                                    .FlowRate = curFlowrate
                                    .TimeStamp = LogTime
                                    .RunNumber = curJob.RunNo
                                    .UseThis = True
                                    .ROP = curROP
                                    ' TFDir records which source the toolface came from, following
                                    ' writecommand after any override above.
                                    .TFDir = IIf(writecommand, clsQuickSurvey.TFType.GTF, clsQuickSurvey.TFType.MTF)
                                    .MTF = curMTFValue
                                    .GTF = curGTFValue
                                    .Gamma = curGammaValue
                                    .Hookload = curHookLoad
                                    .Pressure = curPipePress

                                End With
                                OutList.Add(tmpSurvey)
                                If WriteArrDataAfterRead AndAlso swArr IsNot Nothing Then
                                    ' Drillers with ZX and older have the MTF/GTF written into the same column and the GTF column appears
                                    ' always 0.00 GTF or MTF. As these XML files are very large and take a long time to write, the write
                                    ' is switched off by WriteArrDataAfterRead.

                                    Dim arrLine As String = curMD & "," & curTFO & ",0,," & curWOB & "," & curDiffPressure & "," & curRPM & "," & curTorque & "," & curFlowrate & "," & LogTimeStr & "," & curJob.RunNo & "," & "True," & IIf(tmpSurvey.TFDir = clsQuickSurvey.TFType.GTF, "GTF", "MTF") & "," & curJob.RunNo & "," & "True"
                                    swArr.WriteLine(arrLine)
                                End If
                            End If

                            LastBit = curMD

                        End If
                    End If
                Next

                Dim Index As Integer = 0

                If OutList IsNot Nothing Then
                    ' MinDepth and MaxDepth come from the first and last entries in list order,
                    ' not from searching for the smallest and largest, and they include any
                    ' entries that were in OutList before the call.
                    Index = OutList.Count
                    If Index > 0 Then
                        MinDepth = OutList(0).MD
                        MaxDepth = OutList(Index - 1).MD

                        Dim StartDelInd As Integer = -1
                        'drop data from the beginning to the last break with no data > 500ft
                        For j As Integer = Index - 1 To 1 Step -1
                            If OutList(j).MD - OutList(j - 1).MD > 500 AndAlso MinDepth <= 1000 Then
                                MinDepth = OutList(j).MD
                                StartDelInd = j
                                Exit For
                            End If
                        Next
                        If StartDelInd >= 1 Then
                            ' Removing from the highest index down keeps the lower indexes valid
                            ' while earlier entries are deleted.
                            For j As Integer = StartDelInd - 1 To 0 Step -1
                                OutList.RemoveAt(j)
                            Next
                        End If

                    End If
                End If

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            ' The debug message includes i, the row being read when the failure happened.
            If DebugMode Then MessageBox.Show("i = " & i & "  ; " & mystr & "  ; " & LastTime & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "ReadXMLFileToGetActiveDrilling on file" & filepath)
            Return ""
        Finally
            ' Finally also runs after the early Return statements, so the dump writer is closed
            ' and the TS indexes are restored on every exit.
            If swArr IsNot Nothing Then swArr.Close()
            TS.DateTime = OldDateTime
            TS.HoleDepth = OldHoleDepth
            TS.BitDepth = OldBitDepth
            TS.GTF = OldGTF
            TS.MTF = OldMTF
            TS.WOB = OldWOB
            TS.DiffPressure = OldDiffPressure
            TS.RPM = OldRPM
            TS.Torque = OldTorque
            TS.ROP = OldROP
            TS.Gamma = OldGamma

        End Try

    End Function

    ''' <summary>
    ''' Wraps each arrTimeData entry in its own &lt;data&gt; element, one per line, and compresses
    ''' the text. The result goes into SmallXML of the tblLogDetail row matched by curJob's pdtID,
    ''' wbuid and timeloguid together with startStr, and SmallEndValue and SmallModified are set at
    ''' the same time.
    ''' </summary>
    Public Sub SaveTimeLogDataToSmallXML(ByVal SmallEndValue As String, startStr As String)
        Dim xmlStart As String = ""
        If arrTimeData Is Nothing Then Exit Sub
        Dim myCount As Integer = arrTimeData.GetUpperBound(0)
        ' GetUpperBound returns -1 for an empty array, so an empty buffer leaves the table
        ' untouched.
        If myCount < 0 Then Exit Sub
        For i As Integer = 0 To myCount
            xmlStart &= "<data>" & arrTimeData(i) & "</data>" & vbCrLf
        Next

        Dim con As New SqlConnection(RTConnect)

        Try

            Dim strXML As String = frm3D.CompressData(xmlStart)
            strXML = InsertDelimeter(strXML)

            Dim strSQL As String = "UPDATE tblLogDetail SET SmallXML = '" & strXML & "', " _
                & "SmallEndValue = @SmallEndValue, " _
                & "SmallModified = CONVERT(DATETIME, '" & Format(Now.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF") & "', 126) WHERE ID = @ID " _
                & "AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
            OpenSQL_Connection(con)
            Dim cmd As New SqlCommand(strSQL, con)
            ' Nothing arguments and job fields are sent as empty strings, so a missing value
            ' matches only rows that store an empty string.
            cmd.Parameters.AddWithValue("@SmallEndValue", If(SmallEndValue, ""))
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            cmd.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
            cmd.Parameters.AddWithValue("@LogUID", If(curJob.timeloguid, ""))
            cmd.Parameters.AddWithValue("@startStr", If(startStr, ""))
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveTimeLogDataToSmallXML")
        Finally
            ' The connection is closed whether the update succeeded or threw.
            CloseSQL_Connection(con)
        End Try

    End Sub


    ''' <summary>
    ''' Loads the whole text of a local file into one tblLogDetail row, found by ID, wbUID, LogUID
    ''' and startStr. With UseGZipToCompress set, the text is compressed into strXML and endStr is
    ''' set from HasFullData. Otherwise the text is stored as WriteFastSerializer bytes in
    ''' FastSerializedData, and endStr is left as it is.
    ''' </summary>
    Public Sub UpdateTblLogDetailFromLocalFile(pdtID As String, wbUID As String, LogUID As String, startStr As String, HasFullData As String, FilePath As String)
        If IO.File.Exists(FilePath) = False Then
            MessageBox.Show(FilePath & " does not exist.")
            Exit Sub
        End If

        ' The three identifiers must not be empty, but startStr may be.
        If pdtID = "" OrElse wbUID = "" OrElse LogUID = "" Then
            MessageBox.Show("Please check pdtID, wbUID and LogUID.")
            Exit Sub
        End If

        Dim con As New SqlConnection(RTConnect)

        Dim strXMLlogData As String = ""
        Dim cnt As Integer = -1

        Try
            Using objWriter As New System.IO.StreamReader(FilePath)
                strXMLlogData = objWriter.ReadToEnd
                objWriter.Close()
            End Using

            OpenSQL_Connection(con)

            ' This flag decides which column holds the data, so readers of this row must check the
            ' same setting.
            If UseGZipToCompress Then
                Dim strXML As String = frm3D.CompressData(strXMLlogData)
                strXML = InsertDelimeter(strXML)

                Dim strSQL As String = "UPDATE tblLogDetail SET strXML = '" & strXML & "', endStr = @endStr WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                Dim cmd As New SqlCommand(strSQL, con)
                cmd.Parameters.AddWithValue("@endStr", If(HasFullData, ""))
                cmd.Parameters.AddWithValue("@ID", If(pdtID, ""))
                cmd.Parameters.AddWithValue("@wbUID", If(wbUID, ""))
                cmd.Parameters.AddWithValue("@LogUID", If(LogUID, ""))
                cmd.Parameters.AddWithValue("@startStr", If(startStr, ""))
                cnt = cmd.ExecuteNonQuery()

            Else
                Dim byteArr() As Byte = WriteFastSerializer(strXMLlogData, "", "", "", True, False)

                Dim strSQL2 As String = "UPDATE tblLogDetail SET FastSerializedData = @ArrByte WHERE ID = @ID AND wbUID = @wbUID " _
                & "AND LogUID = @LogUID AND startStr = @startStr "
                Using cmd2 As New SqlCommand(strSQL2, con)
                    cmd2.Parameters.Add(New SqlParameter("@ArrByte", byteArr))
                    cmd2.Parameters.AddWithValue("@ID", If(pdtID, ""))
                    cmd2.Parameters.AddWithValue("@wbUID", If(wbUID, ""))
                    cmd2.Parameters.AddWithValue("@LogUID", If(LogUID, ""))
                    cmd2.Parameters.AddWithValue("@startStr", If(startStr, ""))
                    cnt = cmd2.ExecuteNonQuery()
                End Using

            End If

        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(con)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateTblLogDetailFromLocalFile")
        Finally
            CloseSQL_Connection(con)
        End Try


    End Sub


    ''' <summary>
    ''' Changes the shared strNoLogDates so it begins and ends with one pipe, turning "x|y" into
    ''' "|x|y|". It then looks for "|" &amp; strDate &amp; "|", so only a whole entry matches: "y"
    ''' is found, but a part of an entry is not. An empty list becomes "|" and always returns False.
    ''' </summary>
    Public Function CheckstrNoLogDates(ByVal strDate As String) As Boolean
        strNoLogDates = strNoLogDates.TrimEnd("|") & "|"
        strNoLogDates = "|" & strNoLogDates.TrimStart("|")
        If strNoLogDates <> "" AndAlso strNoLogDates <> "|" AndAlso strNoLogDates.Contains("|" & strDate & "|") Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Deserializes the log and reads column 0 of the last logData row as the time. It returns that
    ''' time as "yyyy-MM-ddTHH:mm:ss", or an empty string when there is no data, in which case
    ''' IsFullDay is left unchanged.
    ''' </summary>
    Public Function GetEndStr(ByVal strXML As String, ByRef IsFullDay As String) As String
        GetEndStr = ""
        Dim obj As WITSML_1_3_1_1.obj_logs = CType(Program.DeserializeObject(strXML, GetType(WITSML_1_3_1_1.obj_logs)), WITSML_1_3_1_1.obj_logs)
        If obj IsNot Nothing AndAlso obj.log IsNot Nothing AndAlso obj.log.Count > 0 AndAlso obj.log(0).logData IsNot Nothing AndAlso obj.log(0).logData.Count > 0 Then
            Dim strArr() As String = obj.log(0).logData(obj.log(0).logData.Count - 1).Split(",")
            Dim dt As DateTime = GetUtcTime(strArr(0))
            Dim myBreakTime As DateTime = New DateTime(dt.Year, dt.Month, dt.Day, 23, 59, 59)
            ' The day counts as full when the last time is less than 55 seconds before 23:59:59 on
            ' the same date. A last row at 23:59:30 gives 29 seconds and "True"; one at 23:50:00
            ' gives 599 seconds and "False".
            If (myBreakTime - dt).TotalSeconds < 55 Then
                IsFullDay = "True"

            Else
                IsFullDay = "False"

            End If

            Return Format(dt, "yyyy-MM-dd""T""HH:mm:ss")
        End If
    End Function

    Public Function GetXMLForLogDetail(ByVal LogUID As String, ByVal startStr As String)
        Dim strXMLlogData As String = ""
        Dim myFileName As String = ""

        Try

            ' startStr must hold the year at positions 0 to 3, the month at 5 and 6, and the day
            ' at 8 and 9. A start of "YYYY-MM-DD..." maps to the file YYYY_MM_DD.xml in the LogUID
            ' folder under FolderRTJob. A string shorter than 10 characters throws, which is
            ' caught and returns an empty string.
            Dim myYear As String = startStr.Substring(0, 4)
            Dim myMonth As String = startStr.Substring(5, 2)
            Dim myDay As String = startStr.Substring(8, 2)
            myFileName = myYear & "_" & myMonth & "_" & myDay & ".xml"

            Dim mypath As String = FolderRTJob & "\" & LogUID & "\" & myFileName
            If IO.File.Exists(mypath) Then
                Using objWriter As New System.IO.StreamReader(mypath)

                    strXMLlogData = objWriter.ReadToEnd

                    objWriter.Close()
                End Using


            End If
            ' A missing file returns an empty string; any text that was read is passed through
            ' InsertDelimeter first.
            If strXMLlogData <> "" Then
                strXMLlogData = InsertDelimeter(strXMLlogData)
            End If
            Return strXMLlogData
        Catch ex As Exception
            LogException(ex, "", "")
            Return ""
        End Try
    End Function


End Module
