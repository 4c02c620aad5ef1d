' Assembles a whole depth-indexed log by fetching it in fixed 100-unit depth windows and appending
' each window's comma-separated rows to one string array, which then replaces the logData of the
' first window's log object. It also turns daily time logs into per-curve point lists filtered by
' depth, and turns those lists into a DataTable for export. GetWholeLWDLog stores its merged log
' in CurDepthLog. GetWholeDepthLog may take windows from a stored copy and saves the windows it
' fetches, then feeds the merged log to GetarrDepthLog and FillDepthDataForLASFile.
' GetDetailsDataForExcel can call GetDataForDetailsFile, which clears the curves and calls
' FillDataForDetailsFile once per day. Module state such as RequeryDepthLog, arrDepthLog, TS, DS,
' curMinDate and curMaxDate is read or set across these calls.
Option Strict Off
Option Explicit On

Imports System.Globalization

Imports WITSML_1_3_1_1


Partial Module LT_Viewer

    ''' <summary>
    ''' Fetches every window between the bounds set by GetMinMaxDepth_LWD and stores the merged log
    ''' in CurDepthLog. maxDepth is ByRef and can grow while the loop runs. RequeryDepthLog is
    ''' cleared in Finally on every path past the empty-uid check.
    ''' </summary>
    Public Sub GetWholeLWDLog(ByVal WellboreUid As String _
                            , ByVal LogUid As String _
                            , ByVal strQueryFilename As String _
                            , ByRef minDepth As Double _
                            , ByRef maxDepth As Double)
        ' Empty uids return at once, before minDepth, maxDepth or RequeryDepthLog are touched.
        If WellboreUid = "" OrElse LogUid = "" Then Exit Sub
        GetMinMaxDepth_LWD(WellboreUid, LogUid, minDepth, maxDepth)
        ' Rows are appended at maxIndex + 1, starting from -1. The array is trimmed to the rows
        ' actually stored after the loop.
        Dim arrData(1000000) As String
        Dim maxIndex As Integer = -1
        Dim log4 As obj_logs = Nothing
        Dim logTemp As obj_logs = Nothing
        Dim DepthStep As Integer = 0

        Dim StartDepth As Double = 0
        Dim EndDepth As Double = 0
        Dim DepthInterval As Double = 100


        ' j counts windows that gave no rows since the last window that did. When it passes 100
        ' (101 windows, about 10,100 depth units), the loop stops.
        Dim I As Integer, j As Integer = 0

        Dim pt As genericMeasure = Nothing

        Try
            ' The log uid is passed through CheckValidFileName before it becomes a folder name
            ' under FolderRTJob. A failure to create the folder is logged, and fetching goes on.
            Dim CurveFolderName As String = CheckValidFileName(LogUid)
            Dim FilePath As String = FolderRTJob + "\" + CurveFolderName

            Try
                If Not System.IO.Directory.Exists(FilePath) Then
                    System.IO.Directory.CreateDirectory(FilePath)
                End If
                If Not System.IO.Directory.Exists(FilePath) Then
                    MessageBox.Show("Folder does not exist.")
                End If
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then
                    MessageBox.Show("Folder does not exist.")
                End If
            End Try

            Do
                DepthStep += 1

                If DepthStep = 1 Then
                    ' The first window is aligned down to a multiple of DepthInterval. So
                    ' minDepth 1234.7 gives StartDepth 1200 and EndDepth 1300, and 1299.6 also
                    ' gives StartDepth 1200.
                    StartDepth = Math.Floor(minDepth / DepthInterval) * DepthInterval
                    EndDepth = StartDepth + DepthInterval
                Else
                    ' Later windows start 0.01 past the previous end so consecutive bounds do not
                    ' overlap: 1200–1300, then 1300.01–1400, and so on.
                    StartDepth = EndDepth + 0.01
                    EndDepth += DepthInterval
                End If

                ' With maxDepth 1450 the windows starting at 1200, 1300.01 and 1400.01 run, and
                ' 1500.01 > 1460 ends the loop.
                If StartDepth > maxDepth + 10 Then
                    Exit Do
                End If

                logTemp = Nothing
                logTemp = ReturnDepthLog(WellboreUid, LogUid, strQueryFilename, StartDepth, EndDepth)

                If logTemp IsNot Nothing Then
                    If logTemp.log IsNot Nothing AndAlso logTemp.log.Count > 0 Then
                        If logTemp.log(0).logData IsNot Nothing Then

                            Dim LenLogData As Integer = logTemp.log(0).logData.Count

                            ' pt is overwritten by every window that has logData. A reported
                            ' endIndex deeper than maxDepth raises maxDepth, which lets the loop
                            ' run further.
                            pt = logTemp.log(0).endIndex
                            If Not pt Is Nothing Then
                                If pt.Value > maxDepth Then
                                    maxDepth = pt.Value
                                End If
                            End If

                            If LenLogData > 0 Then
                                j = 0
                                For I = 0 To LenLogData - 1
                                    maxIndex += 1
                                    arrData(maxIndex) = logTemp.log(0).logData(I)
                                Next
                            End If

                            ' The first window that actually has rows becomes the container for
                            ' the merged data.
                            If log4 Is Nothing AndAlso LenLogData > 0 Then
                                log4 = logTemp
                            End If

                            If LenLogData = 0 Then
                                j += 1
                            End If

                        Else
                            j += 1
                        End If
                    Else
                        j += 1
                    End If

                Else
                    j += 1
                End If

                If j > 100 Then
                    Exit Do
                End If

                If StartDepth > maxDepth + 10 Then
                    Exit Do
                End If

            Loop

            Dim JobEndInd As String = ""

            ' With no rows or no container, CurDepthLog keeps its previous value.
            If maxIndex >= 0 AndAlso Not log4 Is Nothing Then
                ReDim Preserve arrData(maxIndex)

                If pt IsNot Nothing Then
                    ' The container takes the endIndex of the last window that had logData, so its
                    ' end matches the deepest rows appended.
                    log4.log(0).endIndex = pt
                End If
                log4.log(0).logData = arrData
                CurDepthLog = log4

            End If


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, "GetWholeLWDLog")
            End If
        Finally
            RequeryDepthLog = False
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same windowing as GetWholeLWDLog, but unless RequeryDepthLog is set each window may
    ''' come from a stored copy. Fetched windows are saved. The merged log then sets arrDepthLog, DS
    ''' and the LAS depth data, plus several module flags.
    ''' </summary>
    Public Sub GetWholeDepthLog(ByVal WellboreUid As String _
                              , ByVal LogUid As String _
                              , ByVal strQueryFilename As String _
                              , ByRef minDepth As Double _
                              , ByRef maxDepth As Double)
        If WellboreUid = "" OrElse LogUid = "" Then Exit Sub
        GetMinMaxDepth_LWD(WellboreUid, LogUid, minDepth, maxDepth)

        ' Uses the same append-then-trim scheme as GetWholeLWDLog, with 200,001 slots.
        Dim arrData(200000) As String
        Dim maxIndex As Integer = -1
        Dim log4 As obj_logs = Nothing
        Dim logTemp As obj_logs = Nothing
        Dim JobEndInd As String = ""
        Dim DepthStep As Integer = 0

        Dim StartDepth As Double = 0
        Dim EndDepth As Double = 0
        Dim DepthInterval As Double = 100

        Dim PrevEndDepth As Double = 0
        Dim I As Integer, j As Integer = 0
        Dim pt As genericMeasure = Nothing
        Dim LogDepthStart As String = ""

        Try
            Dim CurveFolderName As String = CheckValidFileName(LogUid)   ' Replacing invalid folder characters
            Dim FilePath As String = FolderRTJob + "\" + CurveFolderName

            Try
                If Not System.IO.Directory.Exists(FilePath) Then
                    System.IO.Directory.CreateDirectory(FilePath)
                End If
                If Not System.IO.Directory.Exists(FilePath) Then
                    MessageBox.Show("Folder does not exist.")
                End If
            Catch ex As Exception
                LogException(ex, "", "")
                MessageBox.Show("Folder does not exist.")
            End Try

            Dim GetFromFile As Boolean = True

            Do
                DepthStep += 1

                If DepthStep = 1 Then
                    ' Same windowing as GetWholeLWDLog: 100-unit windows, the first one aligned
                    ' down to a multiple of the interval.
                    StartDepth = Math.Floor(minDepth / DepthInterval) * DepthInterval
                    EndDepth = StartDepth + DepthInterval
                Else
                    StartDepth = EndDepth + 0.01
                    EndDepth += DepthInterval
                End If

                If StartDepth > maxDepth + 10 Then
                    Exit Do
                End If

                GetFromFile = True

                ' A stored window is reused only if its deepest row is close enough to EndDepth.
                ' Otherwise it is fetched again, so a window stored while it was still partly
                ' drilled gets refreshed.
                If Not RequeryDepthLog Then
                    ' The stored copy is looked up by curJob.depthloguid and the window's
                    ' EndDepth, not by the LogUid argument.
                    logTemp = GetDEPTHLogFromFile(curJob.depthloguid, EndDepth)
                    If logTemp IsNot Nothing Then
                        GetFromFile = False
                    End If
                    ' The window reaching past maxDepth is reused only if its deepest row reaches
                    ' maxDepth. For example, with maxDepth 1450 a stored maximum of 1440 causes a
                    ' refetch.
                    If EndDepth > maxDepth Then
                        If logTemp IsNot Nothing Then
                            Dim logDepthMin As Double = -99999
                            Dim logDepthmax As Double = -99999

                            SearchMinMaxDepth(logTemp, logDepthMin, logDepthmax)
                            If maxDepth > logDepthmax Then
                                GetFromFile = True
                            Else
                                GetFromFile = False
                            End If
                        Else
                            GetFromFile = True
                        End If
                    Else
                        If logTemp IsNot Nothing Then
                            Dim logDepthMin As Double = -99999
                            Dim logDepthmax As Double = -99999

                            SearchMinMaxDepth(logTemp, logDepthMin, logDepthmax)

                            ' For a window ending at 1400, a stored maximum of 1398.5 (difference
                            ' 1.5) is reused, while 1350 (difference 50) is fetched again. When no
                            ' stored log is found, GetFromFile stays True.
                            Dim difinterval As Double = Math.Abs(EndDepth - logDepthmax)
                            If difinterval > 3 Then
                                GetFromFile = True
                            Else
                                GetFromFile = False
                            End If
                        End If
                    End If
                End If

                If GetFromFile = True Then
                    ' Each window fetched from the server is saved with its EndDepth, even when
                    ' the result is Nothing.
                    logTemp = ReturnDepthLog(WellboreUid, LogUid, strQueryFilename, StartDepth, EndDepth)
                    SaveDepthLogToSQLServer(logTemp, LogUid, EndDepth)
                End If

                If Not logTemp Is Nothing Then
                    If logTemp.log IsNot Nothing AndAlso logTemp.log.Count > 0 Then
                        If logTemp.log(0).logData IsNot Nothing Then

                            Dim LenLogData As Integer = logTemp.log(0).logData.Count

                            pt = logTemp.log(0).endIndex
                            If Not pt Is Nothing Then
                                If pt.Value > maxDepth Then
                                    maxDepth = pt.Value
                                End If
                            End If

                            ' Any window with non-null logData resets j, even an empty one. Unlike
                            ' GetWholeLWDLog, such a window can also become the container.
                            If LenLogData >= 0 Then
                                j = 0
                                For I = 0 To LenLogData - 1
                                    maxIndex += 1
                                    arrData(maxIndex) = logTemp.log(0).logData(I)
                                Next
                            End If

                            ' The first window that returns a log becomes the container. Its own
                            ' logData is replaced below.
                            If log4 Is Nothing Then
                                log4 = logTemp
                            End If
                        Else
                            j += 1
                        End If
                    Else
                        j += 1
                    End If

                Else
                    j += 1
                End If

                If j > 100 Then
                    Exit Do
                End If

                If StartDepth > maxDepth + 10 Then
                    Exit Do
                End If

            Loop

            ' Here the flag is cleared only on the normal path, not in Finally.
            RequeryDepthLog = False
            JobEndInd = ""

            If maxIndex >= 0 AndAlso Not log4 Is Nothing Then

                ReDim Preserve arrData(maxIndex)
                If Not pt Is Nothing Then
                    log4.log(0).endIndex = pt
                End If

                log4.log(0).logData = arrData

                ' The local JobEndInd shadows the module member of the same name. The module
                ' member is only tested for Nothing here.
                If LT_Viewer.JobEndInd IsNot Nothing Then
                    JobEndInd = log4.log(0).endIndex.Value.ToString
                Else
                    JobEndInd = maxDepth
                End If

                ' Sets arrDepthLog from the merged rows before DS is checked.
                GetarrDepthLog(log4)
                ' A negative DS.HoleDepth means the depth column is not yet known. frm3D.BuildDS
                ' gets one chance to set it, and if it stays negative the method leaves without
                ' setting HaveDepthLog.
                If DS.HoleDepth < 0 Then
                    frm3D.BuildDS(log4)
                End If

                If DS.HoleDepth < 0 Then
                    Exit Sub
                End If

                HaveDepthLog = True
                ' A positive result marks the depth curve data as valid and current and turns off
                ' the pending depth write. It also refreshes the logger screen when that screen is
                ' visible.
                Dim indexForDepth As Integer = FillDepthDataForLASFile(log4, DS, FileIndex.CurrentLogndx, -9999.9999)
                If indexForDepth > 0 Then

                    HaveValidWFCurveData = True
                    GetNewestDepthLogForWFCurveData = True
                    NeedWriteDepthToFile = False
                    Try
                        If Not LoggerScreen Is Nothing Then
                            If LoggerScreen.Visible Then
                                HawkeyeLog.Updatelog()
                            End If
                        End If

                    Catch ex As Exception
                        ' A failed refresh is only logged, so the flags set above stay in place.
                        LogException(ex, "", "")
                    End Try
                End If

            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            End If

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sets arrDepthLog to the fields of the last row whose first field is not empty, scanning from
    ''' the end. For rows "a,1" and ",2" it picks "a,1". A single row is used as-is, and if no row
    ''' qualifies, arrDepthLog is left unchanged.
    ''' </summary>
    Public Sub GetarrDepthLog(ByVal log4 As obj_logs)

        If log4 Is Nothing OrElse log4.log Is Nothing OrElse log4.log.Count = 0 OrElse log4.log(0).logData Is Nothing OrElse log4.log(0).logData.Count = 0 Then
            Exit Sub
        End If

        Dim LenData As Integer = log4.log(0).logData.Count

        If LenData = 1 Then
            arrDepthLog = log4.log(0).logData(0).Split(",")
        ElseIf LenData > 1 Then
            For j As Integer = LenData - 1 To 0 Step -1
                Dim str3 As String = log4.log(0).logData(j)
                Dim arrTemp() As String = log4.log(0).logData(j).Split(",")
                If arrTemp(0) <> "" Then
                    arrDepthLog = log4.log(0).logData(j).Split(",")
                    Exit For
                End If
                str3 = Nothing
            Next
        End If

    End Sub

    Public Sub ShowHydrTD()
        ' CurXSurveys is indexed by indexWorkCurve converted to a string, and the BHA number comes
        ' from its last XSurvey entry.
        Dim JobID As String = CurXSurveys(CStr(indexWorkCurve)).Jobno
        Dim BhaNumber As String = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).BHAno

        ' Any existing Overlay is disposed before the hydraulics and torque-and-drag form is
        ' shown.
        If Not Overlay Is Nothing Then
            Overlay.Dispose()
            Overlay = Nothing
        End If

        ' When BHAHydraulics is Nothing, GetBHADataFromHawkEye loads the BHA and casing data and
        ' opens the form itself.
        If BHAHydraulics Is Nothing Then
            Hydraulics.GetBHADataFromHawkEye(True, 0, 0)
            BHAHydraulics.CasingList = Hydraulics.GetCasingInfo

        Else
            ' When the form object exists, the BHA is reloaded if it has no items, and the casing
            ' list is reloaded if it is Nothing or empty. Casing, BHA items, units,
            ' torque-and-drag inputs and hydraulic inputs are then copied into Hydraulics and
            ' module variables before the form is shown.
            With BHAHydraulics
                If .BHAItems Is Nothing Then
                    Hydraulics.GetBHADataFromHawkEye(True, 0, 0)
                    .CasingList.Clear()
                    .CasingList = Hydraulics.GetCasingInfo

                End If
                If .CasingList Is Nothing Then
                    .CasingList = Hydraulics.GetCasingInfo()
                ElseIf .CasingList.Count = 0 Then
                    .CasingList = Hydraulics.GetCasingInfo()
                End If
                Hydraulics.TransferCasingtoHydraulics(.CasingList)
                Hydraulics.SetupHydBHAItems(.BHAItems)
                HTDUnits = .Units
                Hydraulics.TransferToMyUnitsFromClass(HTDUnits)

                TDInputs = .TorqueandDrag
                TDParameters = TDInputs.OpParameters
                TDsections = TDInputs.GeneralSections
                TDUserSections = TDInputs.UserSections

                Hydinputs = .HydraulicInputs
                Hydraulics.ShowHydTDForm(True)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Empties each curve's point list but keeps the curves and their track settings, so mnemonics
    ''' and curve count survive into the next fill.
    ''' </summary>
    Public Sub ClearDataForLAS_File(ByVal LAS_File As LT_LASFile)
        Dim I As Integer

        If LAS_File.CurveData Is Nothing Then Exit Sub

        For I = 0 To LAS_File.CurveData.Count - 1
            LAS_File.CurveData(I).LASCurveData.Clear()
        Next I

    End Sub

    ''' <summary>
    ''' Appends one point per field to curve k for every row whose depth lies in
    ''' StartValue..EndValue, both ends inclusive, and returns the number of rows accepted.
    ''' TS.HoleDepth is the index of the depth field, and -1 yields 0.
    ''' </summary>
    Public Function FillDataForDetailsFile(ByVal curFile As LT_LASFile, _
                                           ByVal log4 As obj_logs, _
                                           ByVal StartValue As Double, _
                                           ByVal EndValue As Double) As Integer
        Dim CurDate As DateTime
        Dim CurDepth As Double = 0
        Dim CurValue As Double = 0

        If TS.HoleDepth = -1 Then
            Return 0
        End If

        Dim ci As New CultureInfo("en-US")
        Dim NumPoints As Integer = 0
        Dim LoopStart As DateTime = Now

        If log4 Is Nothing OrElse log4.log Is Nothing OrElse log4.log.Count = 0 OrElse log4.log(0).logData Is Nothing OrElse log4.log(0).logData.Count = 0 Then
            Return 0
        End If

        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim LastIndex As Integer = log4.log(0).logData.Count - 1
        Dim strArrData() As String = log4.log(0).logData
        Dim FirstRow() As String = strArrData(0).Split(",")
        Dim LastRow() As String = strArrData(LastIndex).Split(",")

        ' Only the first and last rows are compared with the range. If either depth is missing or
        ' non-numeric, its default falls outside most ranges and the whole log is skipped. With
        ' first 1200, last 1500 and range 1000–1100, it returns 0 without scanning.
        Dim FirstDepth As Double = 9999999
        If FirstRow(TS.HoleDepth) IsNot Nothing AndAlso FirstRow(TS.HoleDepth).Trim <> "" AndAlso IsNumeric(FirstRow(TS.HoleDepth)) Then
            FirstDepth = CDbl(FirstRow(TS.HoleDepth))
        End If

        Dim LastDepth As Double = -9999999
        If LastRow(TS.HoleDepth) IsNot Nothing AndAlso LastRow(TS.HoleDepth).Trim <> "" AndAlso IsNumeric(LastRow(TS.HoleDepth)) Then
            LastDepth = CDbl(LastRow(TS.HoleDepth))
        End If

        If FirstDepth > EndValue Then
            Return 0
        ElseIf LastDepth < StartValue Then
            Return 0
        End If

        Try
            For j = 0 To LastIndex
                Dim arrRow() As String = strArrData(j).Split(",")
                ' Field 0 of each row is the time stamp, parsed by GetUtcTime.
                CurDate = GetUtcTime(arrRow(0))
                If arrRow(TS.HoleDepth) Is Nothing OrElse arrRow(TS.HoleDepth).Trim = "" OrElse Not IsNumeric(arrRow(TS.HoleDepth)) Then
                    Continue For
                End If

                CurDepth = CDbl(arrRow(TS.HoleDepth))
                ' Rows with a negative depth are skipped as well as those outside the range.
                If CurDepth < StartValue OrElse CurDepth < 0 Then
                    Continue For
                End If
                If CurDepth > EndValue OrElse CurDepth < 0 Then
                    Continue For
                End If

                NumPoints += 1
                ' curFile.CurveData must have at least as many curves as the row has fields.
                ' GetDataForDetailsFile creates 101.
                For k = 0 To arrRow.GetUpperBound(0)
                    Dim DataPt As New LT_DATAPT
                    Dim LocalTime As DateTime = DateTime.MinValue
                    ' The UTC parts are relabelled as Local time and shifted by a fixed
                    ' OffsetHours. For example, 10:00 with OffsetHours -5 becomes 05:00.
                    LocalTime = New DateTime(CurDate.Year, CurDate.Month, CurDate.Day, CurDate.Hour, CurDate.Minute, CurDate.Second, CurDate.Millisecond, DateTimeKind.Local).AddHours(OffsetHours)
                    DataPt.aqTime = LocalTime
                    DataPt.MD = CurDepth
                    If k = 0 Then
                        ' Column 0 stores the time as an OLE Automation date, a day count with
                        ' fractional days.
                        DataPt.Value = LocalTime.ToOADate
                    Else
                        ' Blank or non-numeric fields become -999.25. Numeric fields go through
                        ' GetChannelValue with arrTimeIndex(k) and CurveInfos.
                        If arrRow(k) Is Nothing OrElse arrRow(k).Trim = "" Then
                            CurValue = -999.25
                        Else
                            If IsNumeric(arrRow(k)) Then
                                CurValue = CDbl(GetChannelValue(k, arrTimeIndex(k), CurveInfos, arrRow))
                            Else
                                CurValue = -999.25
                            End If
                        End If
                        DataPt.Value = CurValue
                    End If
                    curFile.CurveData(k).LASCurveData.Add(DataPt)
                Next
            Next

        Catch ex As Exception
            ' The message gives the failing row and field. Points added before the failure stay in
            ' curFile, and the count returned covers rows up to that point.
            LogException(ex, "", "")
            MessageBox.Show("row = " & CStr(j) & " ; column = " & CStr(k) & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "FillDataForDetailsFile")
        End Try

        Return NumPoints

    End Function

    ''' <summary>
    ''' curFile is ByRef and is created when Nothing. If it has no curves, 101 are added, each with
    ''' Min set above Max.
    ''' </summary>
    Public Sub GetDataForDetailsFile(ByRef curFile As LT_LASFile, _
                                   ByVal StartValue As Double, _
                                   ByVal EndValue As Double)
        Dim i As Integer
        Dim logTemp As obj_logs

        Dim StartDate As DateTime
        Dim LoopStart As DateTime = Now
        Dim HaveError As Boolean = False

        Try
            If curFile Is Nothing Then
                curFile = New LT_LASFile
            End If
            If curFile.CurveData.Count = 0 Then
                For I = 0 To 100
                    Dim lt_settings As LT_LogTrackSettings = New LT_LogTrackSettings()
                    Dim CurvePt = New LT_Curve()
                    With CurvePt
                        .Min = 100000000
                        .Max = -100000000
                    End With

                    CurvePt.TrackSettings = lt_settings

                    curFile.CurveData.Add(CurvePt)
                Next
            End If
            ' Existing points are cleared so repeated calls do not accumulate data from earlier
            ' ranges.
            ClearDataForLAS_File(curFile)
            Dim TotalLen As Integer = 0

            StartDate = curMinDate
            ' Reads one time log per day, and the first day is always read. Days are compared by
            ' calendar date, so the final calendar day is read as well.
            Do
                logTemp = GetTimeLogFromFile(StartDate, curJob.timeloguid)
                TotalLen += FillDataForDetailsFile(curFile, logTemp, StartValue, EndValue)
                StartDate = StartDate.AddDays(1)
                If StartDate.Date > curMaxDate.Date Then Exit Do
            Loop

        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show(StartDate.ToShortDateString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "GetDataForDetailsFile")
        End Try
    End Sub

    ''' <summary>
    ''' -9999.95 marks a bound as not given. In "Time" mode with both bounds given, the data is
    ''' rebuilt from the time logs and the mnemonics are copied by curve index from InputFile.
    ''' Otherwise InputFile is used as-is.
    ''' </summary>
    Public Function GetDetailsDataForExcel(ByVal InputFile As LT_LASFile _
                                         , ByVal FileType As String _
                                         , Optional ByVal StartValue As Double = -9999.95 _
                                         , Optional ByVal EndValue As Double = -9999.95) As DataTable
        Dim i As Integer
        Dim LcurveData As LT_LASFile

        Dim HaveError As Boolean = False
        Dim StartDate As DateTime = Now
        Dim dt As DataTable = Nothing

        Dim strTemp As String = ""
        If InputFile Is Nothing Then
            GetDetailsDataForExcel = Nothing
            Exit Function
        End If

        LcurveData = Nothing
        Dim I1 As Integer
        If FileType = "Time" AndAlso StartValue <> -9999.95 AndAlso EndValue <> -9999.95 Then
            GetDataForDetailsFile(LcurveData, StartValue, EndValue)
            For I1 = 0 To InputFile.CurveData.Count - 1
                LcurveData.CurveData(I1).TrackSettings.Mnemonic = InputFile.CurveData(I1).TrackSettings.Mnemonic
            Next
        Else
            LcurveData = InputFile
        End If

        If LcurveData Is Nothing Then
            GetDetailsDataForExcel = Nothing
            Exit Function
        End If
        Dim j As Integer
        i = 0
        ' arrIndex maps each DataTable column to its curve index, with 999 marking the Delta
        ' column.
        Dim arrIndex(114) As Integer
        Try
            Dim LenCurveData As Integer = LcurveData.CurveData.Count - 1
            Dim LenCurvePoint As Integer = LcurveData.CurveData(0).LASCurveData.Count - 1
            If LenCurveData = -1 OrElse LenCurvePoint = -1 Then
                GetDetailsDataForExcel = Nothing
                Exit Function
            End If

            dt = New DataTable
            Dim ind As Integer = -1
            Dim prevVal As Double
            ' A column is added for each curve with a mnemonic, and Delta is added right after the
            ' first one. Curves 0, 2 and 5 give the columns [c0, Delta, c2, c5] and arrIndex {0,
            ' 999, 2, 5}.
            For I1 = 0 To LenCurveData
                If Not LcurveData.CurveData(I1) Is Nothing AndAlso _
                LcurveData.CurveData(I1).TrackSettings IsNot Nothing AndAlso _
                LcurveData.CurveData(I1).TrackSettings.Mnemonic IsNot Nothing Then
                    ind += 1
                    arrIndex(ind) = I1
                    dt.Columns.Add(New DataColumn(LcurveData.CurveData(I1).TrackSettings.Mnemonic))
                    If ind = 0 Then
                        ind += 1
                        arrIndex(ind) = 999
                        dt.Columns.Add(New DataColumn("Delta"))
                    End If
                End If
            Next

            ReDim Preserve arrIndex(ind)
            prevVal = -9999.9999
            ' The row count comes from the first curve's point count.
            For j = 0 To LenCurvePoint
                Dim NewRow = dt.NewRow
                For i = 0 To arrIndex.GetUpperBound(0)
                    ' Delta is this row's value of the preceding curve minus the previous row's
                    ' value, and 0 on the first row. In "Time" mode the values are day counts, so
                    ' ×86400 gives seconds: a difference of 0.0000578704 days shows as "5.00".
                    If arrIndex(i) = 999 Then
                        If j = 0 Then
                            NewRow(i) = 0
                        Else
                            If FileType = "Time" Then
                                NewRow(i) = Format((LcurveData.CurveData(arrIndex(i - 1)).LASCurveData(j).Value - prevVal) * 3600 * 24, "0.00")

                            Else
                                NewRow(i) = LcurveData.CurveData(arrIndex(i - 1)).LASCurveData(j).Value - prevVal

                            End If

                        End If
                        prevVal = LcurveData.CurveData(arrIndex(i - 1)).LASCurveData(j).Value
                    Else
                        If FileType = "Time" Then
                            ' In "Time" mode the first curve shows its aqTime, and curves shorter
                            ' than the first curve give blank cells.
                            If arrIndex(i) = 0 Then
                                NewRow(i) = LcurveData.CurveData(arrIndex(i)).LASCurveData(j).aqTime
                            Else
                                If j <= LcurveData.CurveData(arrIndex(i)).LASCurveData.Count - 1 Then
                                    NewRow(i) = LcurveData.CurveData(arrIndex(i)).LASCurveData(j).Value
                                Else
                                    NewRow(i) = ""

                                End If
                            End If

                        Else
                            NewRow(i) = LcurveData.CurveData(arrIndex(i)).LASCurveData(j).Value
                        End If
                    End If
                Next i
                dt.Rows.Add(NewRow)

            Next j
            If HaveError = True Then
                Dim NumRows As Integer = dt.Rows.Count - 1
                Dim NumColumns As Integer = dt.Columns.Count - 1
                If NumRows > 20 Then
                    For col As Integer = 0 To NumColumns
                        strTemp += dt.Columns(col).ColumnName + vbTab
                    Next
                    strTemp += vbCrLf
                    For m As Integer = 0 To 9
                        For n As Integer = 0 To NumColumns
                            strTemp &= dt.Rows(m)(n) & vbTab
                        Next
                        strTemp += vbCrLf
                    Next
                    strTemp += " ..... " + vbCrLf
                    For m As Integer = NumRows - 9 To NumRows
                        For n As Integer = 0 To NumColumns - 1
                            strTemp &= dt.Rows(m)(n) & vbTab
                        Next
                        strTemp += vbCrLf

                    Next
                End If

                MessageBox.Show(strTemp)
            End If

            GetDetailsDataForExcel = dt

        Catch ex As Exception
            LogException(ex, "", "")
            ' Any failure while building the table logs, shows the current row and column, and
            ' returns Nothing.
            MessageBox.Show("Row = " + CStr(j) + " ; Column = " + CStr(I1) + vbCrLf + "ind = " + CStr(i) + " ; arr(ind) = " + CStr(arrIndex(i)) + vbCrLf + ex.Message + vbCrLf + ex.StackTrace, "GetDetailsDataForExcel")
            GetDetailsDataForExcel = Nothing
        Finally

        End Try

    End Function

    Public Function GetMinDepthForTimeLog(ByVal InputDate As DateTime) As Double
        Dim logTemp As obj_logs
        Dim strArrData() As String, strArr() As String
        ' InputDate is replaced by curMinDate, so the depth always comes from the time log of
        ' curMinDate's day.
        InputDate = curMinDate
        logTemp = GetTimeLogFromFile(InputDate, curJob.timeloguid)
        If logTemp Is Nothing OrElse logTemp.log Is Nothing OrElse logTemp.log.Count = 0 OrElse logTemp.log(0).logData Is Nothing OrElse logTemp.log(0).logData.Count = 0 Then
            Return 0
        End If

        strArrData = logTemp.log(0).logData
        If strArrData Is Nothing OrElse strArrData.Length = 0 Then
            Return 0
        End If

        strArr = strArrData(0).Split(",")
        If strArr Is Nothing OrElse strArr.Length = 0 Then
            Return 0
        End If

        Dim HoleDepth As Double = 9999999
        ' Only the first row is read, and a missing or non-numeric depth returns 0 like a missing
        ' log. A TS.HoleDepth of -1 also returns 0.
        If TS.HoleDepth >= 0 AndAlso Not strArr(TS.HoleDepth) Is Nothing AndAlso strArr(TS.HoleDepth).Trim <> "" AndAlso IsNumeric(strArr(TS.HoleDepth)) Then
            HoleDepth = CDbl(strArr(TS.HoleDepth))

        Else
            Return 0
        End If
        Return HoleDepth

    End Function

End Module
