' Polls the drilling time log on each call and turns its newest valid row into gauge, tool-face
' and drilling-mode updates on the 3D form. GetTimeLog picks a time window from playback time, the
' shifted clock or the demo clock, fetches the main log and an optional second log from a WITSML
' server or a file, falls back to a remembered valid window when nothing comes back, and appends
' new rows to the LAS curve buffers. In OPC mode it reads numbered WITS records from a text file
' instead, or builds one from the simulator. The chosen row is converted to numbers and, together
' with the last survey, used to choose a tool face, classify rotating versus sliding, redraw the
' gauge image and extend the virtual and drill curves. Its state lives in fields shared across
' calls, such as the valid-time window, the TS column indexes, the staleness counters and the
' one-shot flags, so each call builds on what earlier calls left.
Imports System.IO.File
Imports System.Math
Imports System.Drawing.Imaging
Imports ProLatLib
Imports Geo_Hawk.clsRigInfo.Desem
Imports Geo_Hawk.clsRigInfo
Imports HawkEye.clsNGTAngles
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Geo_Hawk.clsRigInfo.Ramirig

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fetches the newest time-log data, keeps the valid-time window current, fills the LAS
    ''' buffers, and, when the gauge component is present, refreshes gauges, tool face, drilling
    ''' mode and the virtual and drill curves from the selected row. Errors are logged by two nested
    ''' handlers rather than thrown, so the next call starts again from the shared fields.
    ''' </summary>
    Public Sub GetTimeLog()
        Try

            ' Outside OPC mode both a wellbore uid and a time-log uid are required. Without either
            ' one, HaveTimeLog is cleared and the method returns before any query or gauge work.
            If Not ReadOPCData Then
                If LT_Viewer.curJob.wbuid = "" OrElse LT_Viewer.curJob.timeloguid = "" Then
                    HaveTimeLog = False
                    Exit Sub
                End If
            End If

            ' ProcessTimeLog runs once, on the first call. The flag is cleared before the call, so
            ' if ProcessTimeLog throws, the outer handler logs it and later calls do not run it
            ' again.
            If FirstTimeRunLog Then
                FirstTimeRunLog = False
                ProcessTimeLog()
            Else

            End If

            ' The flag is set before any rows are fetched, so here it only means the identifiers
            ' are present.
            HaveTimeLog = True

            Dim curTimeDrill As Date
            ' The end of the query window is the playback cursor in playback mode and otherwise
            ' the clock shifted back by DeltaHours. A local real-time server replaces both with
            ' WellDemoTime advanced by countInterval seconds.
            If IsPlaybackMode = True Then
                CurrentTimeForLog = currentTime
            Else
                CurrentTimeForLog = Now.AddHours(-DeltaHours)

            End If
            If UseLocalServer_RT Then
                CurrentTimeForLog = WellDemoTime.AddSeconds(countInterval)
            End If

            ' The window start is the end time moved by BackwardMinutes, so it is earlier only
            ' when BackwardMinutes is negative. For example, with an end of 12:00 and
            ' BackwardMinutes = -10, the window runs from 11:50 to 12:00.
            curTimeDrill = CurrentTimeForLog.AddMinutes(CDbl(BackwardMinutes))  'collect the last BackwardMinutes of TL/WITS log

            Dim strFromTime, strToTime As String 'the time data will be retrieved from WITSML server
            ' Both bounds are sent as UTC ISO-8601 text ending in Z, which is the form
            ' GetDataFromServer receives for a start-and-end-time log query; FFF writes the
            ' milliseconds without trailing zeros.
            strFromTime = Format(curTimeDrill.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
            strToTime = Format(CurrentTimeForLog.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
            ' objLogData holds the main log and objLogData2 holds the second log. Both stay
            ' Nothing when no query runs.
            Dim objLogData As WITSML_1_3_1_1.obj_logs = Nothing
            Dim objLogData2 As WITSML_1_3_1_1.obj_logs = Nothing


            If Not ReadOPCData Then
                ' The main log is queried only while connected. The second log is queried only
                ' when a second log uid is configured.
                If ConnectedToWITSML Then 'only query from WITSML servers when the program connects to WITSML servers    
                    objLogData = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, strFromTime, "GetLog_StartAndEndTime", strToTime)

                    If curJob.timelog2uid <> "" Then 'only for PSTL 2 option
                        ' The second log's window is always taken from the current clock shifted
                        ' by DeltaHours2, not from the playback cursor or demo time. The same
                        ' BackwardMinutes span is applied to it.
                        curTimeDrill = Now.AddHours(-DeltaHours2)
                        curTimeDrill = curTimeDrill.AddMinutes(CDbl(BackwardMinutes))  'collect the last BackwardMinutes for TL/WITS log


                        Dim strFromTime2 As String = Format(curTimeDrill.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        Dim strToTime2 As String = Format(Now.AddHours(-DeltaHours2).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        objLogData2 = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timelog2uid, strFromTime2, "GetLog_StartAndEndTime", strToTime2)
                    End If

                Else
                    ' When not connected in live mode nothing is fetched, so objLogData stays
                    ' Nothing and the fallback below takes over. In playback mode the query is
                    ' made without checking the connection flag.
                    If IsPlaybackMode = False Then
                        Dim str As String = ""
                    Else
                        objLogData = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, strFromTime, "GetLog_StartAndEndTime", strToTime)


                    End If
                End If
            End If

            ' In playback mode an empty result means the current playback file is exhausted. The
            ' index then moves to the next file, and ChangeFileTimeLog asks the next cycle to
            ' switch files.
            If IsPlaybackMode Then
                If objLogData Is Nothing Then
                    ' The index cycles 0, 1, …, 37 and then back to 0, so 38 file positions are
                    ' visited in turn.
                    If TimeLogIndexFile < 37 Then
                        TimeLogIndexFile += 1
                        ChangeFileTimeLog = True
                    Else
                        TimeLogIndexFile = 0
                        ChangeFileTimeLog = True
                    End If
                    Exit Sub
                End If
            End If

            ' The block below handles log sources. The Else branch handles OPC mode, which takes
            ' its values from WITS records rather than from objLogData.
            If Not ReadOPCData Then
                ' The result is checked at every level (object, log list, first log, its rows), so
                ' later code can index log(0).logData without further null checks.
                If objLogData Is Nothing OrElse objLogData.log Is Nothing OrElse objLogData.log.Count = 0 OrElse objLogData.log(0).logData Is Nothing OrElse objLogData.log(0).logData.Count = 0 Then 'no data
                    If IsPlaybackMode = False Then
                        ' The live fallback starts with a remembered valid window. If none is
                        ' stored yet, one is seeded from curMaxDate, spanning BackwardMinutes back
                        ' from it.
                        If LT_Viewer.EndValidTime = "" Then
                            LT_Viewer.StartValidTime = Format(curMaxDate.AddMinutes(CDbl(BackwardMinutes)).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            LT_Viewer.EndValidTime = Format(curMaxDate.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        End If
                        If LT_Viewer.StartValidTime <> "" AndAlso LT_Viewer.EndValidTime <> "" Then
                            If ConnectedToWITSML Then
                                ' The fallback window is re-queried from the server when
                                ' connected. Otherwise the file for the UTC date of curMaxDate is
                                ' read.
                                objLogData = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, LT_Viewer.StartValidTime, "GetLog_StartAndEndTime", LT_Viewer.EndValidTime)
                            Else
                                objLogData = GetTimeLogFromFile(LT_Viewer.curMaxDate.ToUniversalTime.Date, curJob.timeloguid)
                            End If
                        Else
                            ' A window with only one bound set cannot be queried. The panel is
                            ' switched to its no-data state and the method returns.
                            UpdateWITSMLPanelWhenNoLogData()
                            Exit Sub
                        End If

                        ' Each fallback that still yields no rows is counted in CountBadResult
                        ' before the method returns.
                        If objLogData Is Nothing OrElse objLogData.log Is Nothing OrElse objLogData.log.Count = 0 OrElse objLogData.log(0).logData Is Nothing OrElse objLogData.log(0).logData.Count = 0 Then
                            UpdateWITSMLPanelWhenNoLogData()
                            CountBadResult += 1
                            Exit Sub
                        Else
                            ' When rows exist but CheckValidRow finds none usable (-1), the window
                            ' is widened to run from four hours before curMaxDate to curMaxDate
                            ' plus BackwardMinutes. For example, with BackwardMinutes = -10 that
                            ' is four hours back up to ten minutes before curMaxDate. The server
                            ' is queried once more.
                            If CheckValidRow(objLogData, TS, arrTimeNull) = -1 Then
                                LT_Viewer.StartValidTime = Format(curMaxDate.AddHours(-4).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                LT_Viewer.EndValidTime = Format(curMaxDate.AddMinutes(CDbl(BackwardMinutes)).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                objLogData = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, LT_Viewer.StartValidTime, "GetLog_StartAndEndTime", LT_Viewer.EndValidTime)
                                If objLogData Is Nothing OrElse objLogData.log Is Nothing OrElse objLogData.log.Count = 0 OrElse objLogData.log(0).logData Is Nothing OrElse objLogData.log(0).logData.Count = 0 Then
                                    UpdateWITSMLPanelWhenNoLogData()
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        ' In playback mode a non-null result with no rows ends the call. A Nothing
                        ' result already returned above.
                        Exit Sub
                    End If
                Else

                    If IsPlaybackMode = False Then
                        ' With data in live mode the remembered window is kept current. When no
                        ' valid row exists, it is seeded from curMaxDate only if no window is
                        ' stored yet.
                        If CheckValidRow(objLogData, TS, arrTimeNull) = -1 Then
                            ' curMaxDate is used only when it is neither DefaultDate nor
                            ' DateTime.MinValue, so an unset maximum cannot create a window from
                            ' year one.
                            If LT_Viewer.EndValidTime = "" AndAlso curMaxDate <> DefaultDate AndAlso curMaxDate <> DateTime.MinValue AndAlso IsDate(curMaxDate) Then
                                LT_Viewer.StartValidTime = Format(curMaxDate.AddMinutes(CDbl(BackwardMinutes)).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                                LT_Viewer.EndValidTime = Format(curMaxDate.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            End If
                        Else
                            ' A valid row makes the current query window the one to reuse on later
                            ' empty results.
                            LT_Viewer.StartValidTime = strFromTime
                            LT_Viewer.EndValidTime = strToTime
                        End If

                        Try     'Fill data for *.LAS files from data of the main TL
                            ' The LAS buffers are filled only when no other curve-data query is
                            ' running and valid curve data exists. Any exception here is logged so
                            ' the gauge update still proceeds.
                            If Not blnQueryingWFCurveData Then
                                If HaveValidWFCurveData Then
                                    Dim countData2 As Integer = 0

                                    Dim countData As Integer = 0
                                    If GetNewestTimeLogForWFCurveData = True Then
                                        ' Only rows newer than the last buffered acquisition time
                                        ' are appended. WF(0) takes the main log and WF(4) the
                                        ' second log. An empty file (today's, before its first
                                        ' row) takes the rows from the day's start.
                                        Dim BufferLASCurveDataTime As Date = If(WF(0).CurveData(0).LASCurveData.Count > 0, WF(0).CurveData(0).LASCurveData.Last.aqTime, Today)
                                        ' FillTimeDataForLASFile returns how many rows it
                                        ' appended. Zero means nothing newer than the buffered
                                        ' time was found.
                                        countData = FillTimeDataForLASFile(objLogData, BufferLASCurveDataTime, Today, DefaultDate, "Time")
                                    End If

                                    countData2 = 0
                                    ' The second log is appended only when a second uid is set and
                                    ' its query returned an object.
                                    If curJob.timelog2uid <> "" AndAlso objLogData2 IsNot Nothing Then    'fill data from timelog2
                                        If GetNewestTimeLogFor2TimeLog = True Then
                                            Dim BufferLASCurveDataTime2 As Date = If(WF(4).CurveData(0).LASCurveData.Count > 0, WF(4).CurveData(0).LASCurveData.Last.aqTime, Today)
                                            countData2 = FillTimeDataForLASFile(objLogData2, BufferLASCurveDataTime2, Today, DefaultDate, "Time2")
                                        End If
                                    End If


                                    ' The logger screen is refreshed only when at least one row
                                    ' was appended to either buffer and the screen is visible. Its
                                    ' own errors are logged, not propagated.
                                    If countData > 0 OrElse countData2 > 0 Then 'update screen
                                        Dim countShowMessage As Integer = 0
                                        Try
                                            If LoggerScreen IsNot Nothing AndAlso LoggerScreen.Visible Then HawkeyeLog.Updatelog()
                                        Catch ex As Exception
                                            LogException(ex, "", "")
                                        End Try
                                    End If
                                End If
                            End If

                        Catch ex As Exception

                            LogException(ex, "", "")
                        End Try
                    End If
                End If

                ' Reaching this point outside OPC mode guarantees that objLogData has a first log
                ' with rows, so log(0) can be read directly.
                If NeedBuilLogCurveInfos Then
                    If (objLogData.log(0).logCurveInfo IsNot Nothing) AndAlso (objLogData.log(0).logCurveInfo.Count > 0) Then
                        Try
                            BuildTS(objLogData)
                            ' The flag is cleared only after BuildTS succeeds. A failure is logged
                            ' and the mapping is rebuilt on the next call, and CheckTemplates runs
                            ' only after a successful build.
                            NeedBuilLogCurveInfos = False
                            CheckTemplates()
                        Catch ex As Exception
                            LogException(ex, "", "")
                        End Try
                    End If
                End If
            Else 'read OPC server
                ' In OPC mode, when neither depth column is mapped (both -1), a fixed set of
                ' record positions is assigned. These are the same positions the simulator record
                ' below uses for bit depth, WOB and RPM.
                If TS.HoleDepth = -1 AndAlso TS.BitDepth = -1 Then
                    'map automatically
                    TS.BitDepth = 8
                    TS.HoleDepth = 10
                    TS.BlockHeight = 12
                    TS.ROP = 13
                    TS.HookLoad = 14
                    TS.WOB = 16
                    TS.Torque = 18
                    TS.RPM = 20
                    TS.PipePress = Projcurv1
                    TS.SPM1 = Projcurv3 'SPM1
                    TS.SPM2 = MULTDLSCURVe 'SPM2
                    TS.SPM3 = 25 'SPM3
                    TS.TankVolumeActive = BWcurv
                    TS.FlowRate = 30
                End If
                ' The OPC survey analysis runs once the form has finished loading and only until
                ' GetSurveysAnalysisForOPCData reports it done.
                If blnForm3DLoading = False AndAlso GetSurveysAnalysisForOPCData = False Then
                    ProcessSurveysAnalysisForOPCData()
                End If

            End If

            Dim strTimeLog As String
            strTimeLog = ""
            Dim row As Integer = -1
            ' -999.25 serves as the missing-value marker throughout, and the parse fallbacks below
            ' use it too. A value left at -999.25 means no source supplied it.
            Dim DiffPressure As Single = -999.25F
            Dim onBottom As Boolean = False
            Dim BitDepth As Double = -999.25
            Dim HoleDepth As Double = -999.25

            Dim RPM As Double = -999.25
            Dim arrwits() As String = Nothing

            Dim tq As Double = -999.25


            ' The row is chosen by a different routine per source. A local real-time server uses
            ' GetValidRow, live queries use CheckValidRow against TS and arrTimeNull, and playback
            ' uses GetValidRow_New. OPC mode always proceeds with row 0.
            If ReadOPCData = False Then
                If IsPlaybackMode = False Then
                    If UseLocalServer_RT Then 'check if the first record time updated
                        row = GetValidRow(objLogData)
                    Else
                        row = CheckValidRow(objLogData, TS, arrTimeNull)
                    End If

                Else
                    row = GetValidRow_New(objLogData)
                End If
            Else
                row = 0
            End If

            ' A negative row means no usable row, so no gauge or curve update happens on this
            ' call.
            If row >= 0 Then
                If ReadOPCData = False Then
                    ' Outside OPC mode the selected row is split on commas, together with the row
                    ' before it. For the first row, the previous-row array is simply the same row
                    ' again.
                    arrTimeLog = objLogData.log(0).logData(row).Split(",")
                    If row >= 1 Then
                        arrPreTimeLog = objLogData.log(0).logData(row - 1).Split(",")
                    Else
                        arrPreTimeLog = objLogData.log(0).logData(row).Split(",")
                    End If
                End If
                blnUpdateTimeLog = True

                Try
                    ' Wits0 starts each pass as 13 empty slots indexed by WITS record number. It
                    ' is either replaced by the lines read from a file or filled at slot 1 by the
                    ' simulator.
                    Wits0 = New String(12) {}


                    ' All gauge work needs the flag set and newCls created. Otherwise only the row
                    ' selection above has taken effect.
                    If RunShineItDll Then
                        If Not newCls Is Nothing Then
                            Dim arrTimeLogDouble() As Single
                            Dim MD_Single As Single = -999.25
                            Dim Inc_Single As Single = -999.25
                            Dim Azm_Single As Single = -999.25
                            Dim TVD As Single = -999.25
                            If Not ReadOPCData Then
                                ' Each field becomes a Single for newCls.ReloadData. Blank text
                                ' gives -999.25, the TS.DateTime column becomes an OLE Automation
                                ' date, numeric text is converted, and anything else gives
                                ' -999.25. For example, "12.5" becomes 12.5 and "n/a" becomes
                                ' -999.25.
                                ReDim arrTimeLogDouble(arrTimeLog.GetUpperBound(0))
                                For i As Integer = 0 To arrTimeLog.GetUpperBound(0)
                                    If arrTimeLog(i) Is Nothing OrElse arrTimeLog(i).Trim = "" Then
                                        arrTimeLogDouble(i) = -999.25
                                    Else
                                        If i = TS.DateTime AndAlso IsDate(arrTimeLog(i)) Then
                                            arrTimeLogDouble(i) = CDate(arrTimeLog(i)).ToOADate
                                        ElseIf IsNumeric(arrTimeLog(i).Trim) Then
                                            arrTimeLogDouble(i) = CSng(arrTimeLog(i))
                                        Else
                                            arrTimeLogDouble(i) = -999.25
                                        End If
                                    End If
                                Next

                                ' In TF test mode intDrillMode flips between 0 and 1 every fifth
                                ' call. Target and current TF are generated from the call count
                                ' plus a random offset and wrapped into 0 to 359.
                                If TestTFLogicForGauge = True Then
                                    countTestTF += 1
                                    If countTestTF Mod 5 = 0 Then
                                        If intDrillMode = 0 Then
                                            intDrillMode = 1
                                        Else
                                            intDrillMode = 0
                                        End If
                                    End If

                                    Dim mRandom As New Random()
                                    ' Random.Next(20, 40) returns 20 to 39. For example, at
                                    ' countTestTF = 355 with an offset of 30 the sum is 385, and
                                    ' mod 360 gives 25.
                                    InTargetTF = (countTestTF Mod 360) + mRandom.Next(20, 40)
                                    InTargetTF = InTargetTF Mod 360

                                    InCurrentTF = (countTestTF Mod 360) + mRandom.Next(10, 60)
                                    InCurrentTF = InCurrentTF Mod 360
                                End If

                                ' In NAV mode the bit is on bottom when hole and bit depth differ
                                ' by less than fuzzyValueOnBottom. For example, with hole 1000.0,
                                ' bit 999.8 and a tolerance of 0.5, onBottom is True. Column 0
                                ' counts as unmapped here, because both indexes must be greater
                                ' than 0.
                                If intViewer = TypeUsage.NAV Then
                                    If TS.BitDepth > 0 AndAlso TS.HoleDepth > 0 Then
                                        BitDepth = CDbl(arrTimeLog(TS.BitDepth))
                                        HoleDepth = CDbl(arrTimeLog(TS.HoleDepth))

                                        curNavHoleDepth = HoleDepth
                                        onBottom = CBool(IIf(Math.Abs(HoleDepth - BitDepth) < fuzzyValueOnBottom, True, False))
                                    Else
                                        onBottom = False
                                    End If
                                    OPC_OnBottom = onBottom
                                    Try
                                        If OPC_OnBottom Then
                                            ' While on bottom, a numeric entry in the target-TF
                                            ' box overrides InTargetTF, rounded to one decimal.
                                            ' Conversion errors are swallowed so the box cannot
                                            ' stop the update.
                                            If IsNumeric(txtTargetTFInput.Text) Then
                                                InTargetTF = Format(CDbl(txtTargetTFInput.Text), "0.0")
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                ElseIf intViewer = TypeUsage.RTViewer Then
                                    If TS.BitDepth > 0 AndAlso TS.HoleDepth > 0 Then
                                        BitDepth = CDbl(arrTimeLog(TS.BitDepth))
                                        HoleDepth = CDbl(arrTimeLog(TS.HoleDepth))

                                        ' The RT viewer uses a fixed 0.01 tolerance instead of
                                        ' fuzzyValueOnBottom.
                                        onBottom = CBool(IIf(Math.Abs(HoleDepth - BitDepth) < 0.01, True, False))
                                    Else
                                        onBottom = False
                                    End If
                                    OPC_OnBottom = onBottom
                                End If

                            Else
                                ' In OPC mode the records come from a demo file, from Wits0.txt in
                                ' the application folder, or from the simulator. Each line read
                                ' from the file becomes one Wits0 slot.
                                If SimulatorRunning = False Then
                                    If RunDemoHawkEyeNAV Then
                                        Dim fileLog As String
                                        ' Each demo entry is split on "|". Its fields 0 and 6 are
                                        ' written to the demo Wits0.txt, which is then read back
                                        ' like a live file.
                                        Dim temp As String() = ArrDemo(IndDemoNAV).Split("|")
                                        fileLog = ApplicationPath & "/Demo/" & "Wits0.txt"

                                        If temp.GetUpperBound(0) >= 0 Then
                                            WriteWITSDataForDemo(fileLog, temp.GetValue(0), temp.GetValue(6))
                                        End If
                                        ' The demo index advances until it reaches
                                        ' ArrDemo.GetUpperBound(0) - 1 and then stays there, so
                                        ' that entry is replayed on every later call.
                                        If IndDemoNAV + 1 < ArrDemo.GetUpperBound(0) Then
                                            IndDemoNAV += 1
                                        End If

                                        ' Wits0 is replaced only when the read returns lines.
                                        ' Otherwise the 13 empty slots from the start of the pass
                                        ' remain.
                                        Dim arrStr = ReadTextFile(fileLog)
                                        If Not arrStr Is Nothing Then
                                            Wits0 = arrStr
                                        End If

                                    Else
                                        Dim arrStr = ReadTextFile(ApplicationPath & "/Wits0.txt") 'wits format of Pason is A|10
                                        If Not arrStr Is Nothing Then
                                            Wits0 = arrStr
                                        End If
                                    End If
                                Else
                                    ' The simulator record puts MDout at field 8, WOBout at 16,
                                    ' RPMTotal at 20, Strokesout at 37 and dblTFO at 44 and 45.
                                    ' The other fields are fixed values, so hole depth at field 10
                                    ' stays constant. The leading comma makes field 0 empty.
                                    Wits0(1) = ",Well Identifier_ 79,2076,3076,4076,5076,6076,7076," & Convert.ToString(Drill_Simulator.MDout, System.Globalization.CultureInfo.InvariantCulture) & ",907.6,1007.6" _
                                        & ",1107.6," _
                                        & ",1307.6,1407.6,1507.6," _
                                        & Convert.ToString(Drill_Simulator.WOBout, System.Globalization.CultureInfo.InvariantCulture) & ",1707.6,1807.6,1907.6," & Convert.ToString(Drill_Simulator.RPMTotal, System.Globalization.CultureInfo.InvariantCulture) & ",2107.6,2207.6" _
                                        & ",23076,24076,25076,2607.6,2707.6,28076,2907.6,3007.6" _
                                        & ",3107.6,3207.6,3307.6,3407.6,3507.6,3607.6," & Convert.ToString(Drill_Simulator.Strokesout, System.Globalization.CultureInfo.InvariantCulture) & ",0,3907.6" _
                                        & ",4007.6,4107.6,4207.6,4307.6," & Convert.ToString(QuickSurveyCalculator.dblTFO, System.Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(QuickSurveyCalculator.dblTFO, System.Globalization.CultureInfo.InvariantCulture) & ","
                                End If


                                ' Empty slots hold Nothing, which VB treats as equal to "", so a
                                ' missing record 1 skips all parsing below.
                                If Wits0(1) <> "" Then
                                    If PreWits0_rec1 = Wits0(1) Then
                                        countWits0TheSame += 1
                                    End If
                                    ' A record that repeats unchanged is counted. For example,
                                    ' after a change the first, second and third identical reads
                                    ' give counts 1, 2 and 3, and 3 marks the link disconnected
                                    ' with the red image. Any change resets the count and restores
                                    ' green. Images are swapped only on a state change.
                                    If countWits0TheSame > 2 Then
                                        countWits0TheSame = 0
                                        If ConnectedToXnBox Then picWITSML.Image = My.Resources.RedCircle
                                        ConnectedToXnBox = False
                                    Else
                                        If PreWits0_rec1 <> Wits0(1) Then
                                            countWits0TheSame = 0
                                            If Not ConnectedToXnBox Then picWITSML.Image = My.Resources.GreenCircle
                                            ConnectedToXnBox = True
                                        End If
                                    End If
                                    PreWits0_rec1 = Wits0(1)

                                    ' Record 1 is converted with the same blank, date, numeric and
                                    ' fallback rules as log rows, replacing the array built above.
                                    arrwits = Wits0(1).Split(",")
                                    ReDim arrTimeLogDouble(arrwits.GetUpperBound(0))
                                    For i As Integer = 0 To arrwits.GetUpperBound(0)
                                        If arrwits(i) Is Nothing OrElse arrwits(i).Trim = "" Then
                                            arrTimeLogDouble(i) = -999.25
                                        Else
                                            If i = TS.DateTime AndAlso IsDate(arrwits(i)) Then
                                                arrTimeLogDouble(i) = CDate(arrwits(i)).ToOADate
                                            ElseIf IsNumeric(arrwits(i).Trim) Then
                                                arrTimeLogDouble(i) = CSng(arrwits(i))
                                            Else
                                                arrTimeLogDouble(i) = -999.25
                                            End If
                                        End If
                                    Next

                                    ' The drilling mode starts each OPC pass as -1 (unclassified)
                                    ' and is set only by the on-bottom classification further
                                    ' down.
                                    intDrillMode = -1


                                    ' Depths here come from fixed fields 8 and 10, not from TS,
                                    ' and are accepted only when both are numeric and
                                    ' non-negative. The on-bottom test uses fuzzyValueOnBottom.
                                    If arrwits.GetUpperBound(0) >= 10 Then
                                        If IsNumeric(arrwits(8)) AndAlso CDbl(arrwits(8)) >= 0 AndAlso IsNumeric(arrwits(10)) AndAlso CDbl(arrwits(10)) >= 0 Then
                                            BitDepth = CDbl(arrwits(8))
                                            HoleDepth = CDbl(arrwits(10))
                                            curNavHoleDepth = HoleDepth
                                            onBottom = CBool(IIf(Math.Abs(HoleDepth - BitDepth) < fuzzyValueOnBottom, True, False))
                                            OPC_OnBottom = onBottom
                                        End If
                                    End If

                                End If
                            End If

                            Dim GTF_Single As Single = -999.25
                            Dim MTF_Single As Single = -999.25

                            If ReadOPCData = False Then
                                ' Outside OPC mode, differential pressure is computed only when no
                                ' column is mapped for it. A mapped column is read further down
                                ' while on bottom.
                                If TS.DiffPressure < 0 Then DiffPressure = CalculateDiffPressure()
                            Else
                                If SimulatorRunning = False Then

                                Else

                                End If

                            End If

                            ' Survey-based values need a valid work-curve index with at least one
                            ' survey. Without them MD, Inc, Azm and TVD stay -999.25 when passed
                            ' to ReloadData.
                            If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                                If ReadOPCData = False Then
                                    LoadSlideDataForVirtualCurve()

                                    ' The last survey of the work curve supplies each value whose
                                    ' column is unmapped (index below 0) or holds an out-of-range
                                    ' entry.
                                    Dim lastXSurvey As Surveys.Survey = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1)
                                    If LT_Viewer.TS.MDofMWD < 0 Then
                                        MD_Single = CSng(lastXSurvey.MD)
                                        Rec7_MD = MD_Single
                                    Else
                                        ' MD and TVD must be numeric and at least 0. Inc and Azm
                                        ' only need to be at least -360, so a -999.25 entry falls
                                        ' back to the survey.
                                        If IsNumeric(arrTimeLog(LT_Viewer.TS.MDofMWD)) AndAlso CDbl(arrTimeLog(LT_Viewer.TS.MDofMWD)) >= 0 Then
                                            MD_Single = CSng(arrTimeLog(LT_Viewer.TS.MDofMWD))
                                        Else
                                            MD_Single = CSng(lastXSurvey.MD)
                                        End If
                                        Rec7_MD = MD_Single
                                    End If
                                    If LT_Viewer.TS.Inc < 0 Then
                                        Inc_Single = CSng(lastXSurvey.Inc)
                                    Else
                                        If IsNumeric(arrTimeLog(LT_Viewer.TS.Inc)) AndAlso CDbl(arrTimeLog(LT_Viewer.TS.Inc)) >= -360 Then
                                            Inc_Single = CSng(arrTimeLog(LT_Viewer.TS.Inc))
                                        Else
                                            Inc_Single = CSng(lastXSurvey.Inc)
                                        End If
                                    End If
                                    Rec7_Inc = Inc_Single


                                    If LT_Viewer.TS.Azm < 0 Then
                                        Azm_Single = CSng(lastXSurvey.Azm)
                                    Else
                                        If IsNumeric(arrTimeLog(LT_Viewer.TS.Azm)) AndAlso CDbl(arrTimeLog(LT_Viewer.TS.Azm)) >= -360 Then
                                            Azm_Single = CSng(arrTimeLog(LT_Viewer.TS.Azm))
                                        Else
                                            Azm_Single = CSng(lastXSurvey.Azm)
                                        End If
                                    End If
                                    Rec7_Azm = Azm_Single

                                    If LT_Viewer.TS.TVD < 0 Then
                                        TVD = CSng(lastXSurvey.TVD)
                                    Else
                                        If IsNumeric(arrTimeLog(LT_Viewer.TS.TVD)) AndAlso CDbl(arrTimeLog(LT_Viewer.TS.TVD)) >= 0 Then
                                            TVD = CSng(arrTimeLog(LT_Viewer.TS.TVD))
                                        Else
                                            TVD = CSng(lastXSurvey.TVD)
                                        End If
                                    End If
                                    lastXSurvey = Nothing

                                    Dim GTF As Double = -999.25
                                    Dim MTF As Double = -999.25
                                    ' A tool-face column is read only when its index is above 0
                                    ' and inside the row. The value is passed through NormalizeAzm
                                    ' before use.
                                    If TS.GTF > 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.GTF Then
                                        If IsNumeric(arrTimeLog(TS.GTF)) Then
                                            GTF = CDbl(arrTimeLog(TS.GTF))
                                            NormalizeAzm(GTF)
                                        End If
                                    End If
                                    If TS.MTF > 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.MTF Then
                                        If IsNumeric(arrTimeLog(TS.MTF)) Then
                                            MTF = CDbl(arrTimeLog(TS.MTF))
                                            NormalizeAzm(MTF)
                                        End If
                                    End If
                                    ' Above the Mag2Highside inclination gravity TF is preferred
                                    ' with magnetic as fallback, and below it the reverse. If
                                    ' neither is at least 0, InCurrentTF keeps its previous value.
                                    ' UsingMagneticTF follows the inclination only. For example,
                                    ' with inclination 12 against a threshold of 5, GTF missing
                                    ' and MTF 80, InCurrentTF becomes 80 with UsingMagneticTF
                                    ' False.
                                    If Inc_Single > frmmodDD.DDEnvelope.Mag2Highside Then
                                        If GTF >= 0 Then
                                            InCurrentTF = GTF
                                        Else
                                            If MTF >= 0 Then _
                                                InCurrentTF = MTF
                                        End If

                                        UsingMagneticTF = False
                                    Else
                                        If MTF >= 0 Then
                                            InCurrentTF = MTF
                                        Else
                                            If GTF >= 0 Then
                                                InCurrentTF = GTF
                                            End If
                                        End If
                                        UsingMagneticTF = True
                                    End If
                                    ' Drilling parameters are refreshed only on bottom and only
                                    ' when RPM or torque is mapped. Off bottom, the In* fields
                                    ' keep their last values.
                                    If onBottom Then
                                        If TS.RPM >= 0 OrElse TS.Torque >= 0 Then
                                            If TS.RPM >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.RPM Then
                                                If IsNumeric(arrTimeLog(TS.RPM)) Then
                                                    RPM = CDbl(arrTimeLog(TS.RPM))
                                                    InRPM = RPM
                                                Else
                                                    ' Unparsable mapped values become -9999.95, a
                                                    ' different marker from the -999.25 used for unset
                                                    ' locals.
                                                    RPM = -9999.95
                                                    InRPM = -9999.95
                                                End If
                                            End If
                                            If TS.Torque >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.Torque Then
                                                If IsNumeric(arrTimeLog(TS.Torque)) AndAlso CDbl(arrTimeLog(TS.Torque)) >= 0 Then
                                                    tq = CDbl(arrTimeLog(TS.Torque))
                                                    InTorque = tq
                                                Else
                                                    tq = -9999.95
                                                    InTorque = -9999.95
                                                End If
                                            End If

                                            If TS.WOB >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.WOB Then
                                                ' WOB must be at least -999, so a stored -999.25
                                                ' marker is rejected and becomes -9999.95.
                                                If IsNumeric(arrTimeLog(TS.WOB)) AndAlso CDbl(arrTimeLog(TS.WOB)) >= -999 Then
                                                    InWOB = CDbl(arrTimeLog(TS.WOB))
                                                Else
                                                    InWOB = -9999.95
                                                End If
                                            End If

                                            If TS.FlowRate >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.FlowRate Then
                                                If IsNumeric(arrTimeLog(TS.FlowRate)) AndAlso CDbl(arrTimeLog(TS.FlowRate)) >= 0 Then
                                                    InFlowRate = CDbl(arrTimeLog(TS.FlowRate))
                                                Else
                                                    ' In NAV mode a missing or negative flow rate is
                                                    ' replaced by the value from
                                                    ' LT_LogModule.CalculateFlowRate. In other modes
                                                    ' InFlowRate keeps its previous value.
                                                    If intViewer = TypeUsage.NAV Then InFlowRate = LT_LogModule.CalculateFlowRate()
                                                End If
                                            Else
                                                If intViewer = TypeUsage.NAV Then InFlowRate = LT_LogModule.CalculateFlowRate()
                                            End If

                                            If TS.ROP >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.ROP Then
                                                If IsNumeric(arrTimeLog(TS.ROP)) AndAlso CDbl(arrTimeLog(TS.ROP)) >= 0 Then
                                                    InROP = CDbl(arrTimeLog(TS.ROP))
                                                Else
                                                    InROP = -9999.95
                                                End If
                                            End If


                                            If TS.DiffPressure >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.DiffPressure Then
                                                If IsNumeric(arrTimeLog(TS.DiffPressure)) Then
                                                    DiffPressure = CSng(arrTimeLog(TS.DiffPressure))
                                                    InDiffPress = DiffPressure
                                                Else
                                                    InDiffPress = -9999.95
                                                End If
                                            End If
                                            If TS.HookLoad >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= TS.HookLoad Then
                                                If IsNumeric(arrTimeLog(TS.HookLoad)) Then
                                                    InHookload = CDbl(arrTimeLog(TS.HookLoad))
                                                Else
                                                    InHookload = -9999.95
                                                End If
                                            End If
                                            'pipe press
                                            If TS.PipePress >= 0 AndAlso arrTimeLog.GetUpperBound(0) >= LT_Viewer.TS.PipePress Then
                                                If IsNumeric(arrTimeLog(TS.PipePress)) Then
                                                    InPipePress = CDbl(arrTimeLog(TS.PipePress))
                                                Else
                                                    InPipePress = -9999.95
                                                End If
                                            End If
                                            ' The point's timestamp is the raw TS.DateTime text of
                                            ' the row. The last argument is True when gravity TF
                                            ' is in use. Drill-mode search and projection happen
                                            ' only when this call returns True.
                                            If LoadNewPointForVirtualSurveys(onBottom, HoleDepth, InCurrentTF, InRPM, InTorque, InROP, arrTimeLog(TS.DateTime), Not UsingMagneticTF) Then
                                                ' SearchDrillMode runs only with more than five
                                                ' virtual survey points. CurInc is the last
                                                ' work-curve inclination, or -9999.95 if the curve
                                                ' has no surveys.
                                                If QuickSurveyCalculator.HistoryVirtSurveys.Count > 5 Then
                                                    Dim CurInc As Double = -9999.95
                                                    If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then CurInc = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Inc

                                                    QuickSurveyCalculator.SearchDrillMode(QuickSurveyCalculator.HistoryVirtSurveys, intDrillMode, QuickSurveyCalculator.HistoryVirtSurveys.Count - 1, MD_Single, InRPM, InTorque, InROP, _
                                                    VC_AverageRPM, VC_AverageTorque, VC_AverageROP, VC_intLastMode, _
                                                    VC_PreAvgRotRPM, VC_PreAvgRotTorque, VC_PreAvgRotROP, _
                                                    VC_PreAvgSlideRPM, VC_PreAvgSlideTorque, VC_PreAvgSlideROP, CurInc, _
                                                    VC_DeltaHLConnection, VC_DeltaHLRotToSlide)

                                                End If
                                                ' A hole depth of -999.25, which happens when
                                                ' columns are unmapped, skips the projection check.
                                                If HoleDepth > 0 Then
                                                    If Not VirtualCurve Is Nothing AndAlso VirtualCurve.XSurvey.Count > 1 Then 'VirtualCurve surveys aren't reconstructed() when have new survey, so HoleDepth is 
                                                        clsLimits.CheckAndShootNewProj_NAV(onBottom, VirtualCurve.XSurvey(VirtualCurve.XSurvey.Count - 2).MD, False, True)
                                                        CheckNewSlideTFFromVirtualCurve()
                                                        '        ' Is VirtualCurve.XSurvey.Count - 1, because the survey at HoleDepth may be not reconstructed in virtual survey list.
                                                    Else
                                                        clsLimits.CheckAndShootNewProj_NAV(onBottom, HoleDepth, False, True)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    If SimulatorRunning = False Then
                                        ' In OPC mode record 7 supplies MD (field 8), TVD (9),
                                        ' inclination (13) and azimuth (15) only when it has at
                                        ' least 16 fields. A non-numeric inclination falls back to
                                        ' the last work-curve survey, which exists because of the
                                        ' check above.
                                        If Wits0 IsNot Nothing AndAlso Wits0.GetUpperBound(0) >= 7 AndAlso Wits0(7) IsNot Nothing AndAlso Wits0(7).Trim <> "" Then
                                            Dim arrwits7() As String = Wits0(7).Split(",")
                                            If arrwits7.GetUpperBound(0) >= 15 Then
                                                If IsNumeric(arrwits7(8)) Then
                                                    MD_Single = CSng(arrwits7(8))
                                                    Rec7_MD = CDbl(arrwits7(8))
                                                End If
                                                If IsNumeric(arrwits7(9)) Then
                                                    TVD = CSng(arrwits7(9))
                                                End If

                                                If IsNumeric(arrwits7(13)) Then
                                                    Inc_Single = CSng(arrwits7(13))
                                                Else
                                                    Inc_Single = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Inc
                                                End If
                                                Rec7_Inc = Inc_Single
                                                If IsNumeric(arrwits7(15)) Then
                                                    Azm_Single = CSng(arrwits7(15))
                                                    Rec7_Azm = CDbl(arrwits7(15))
                                                End If
                                            End If
                                            If arrwits7.GetUpperBound(0) >= 16 Then
                                                If IsNumeric(arrwits7(16)) Then
                                                    GTF_Single = CSng(arrwits7(16))
                                                End If
                                            End If
                                            If arrwits7.GetUpperBound(0) >= 17 Then
                                                If IsNumeric(arrwits7(17)) Then
                                                    MTF_Single = CSng(arrwits7(17))
                                                End If
                                            End If

                                            ' The tie-in from the test surveys file is attempted
                                            ' until OverwriteDataToThisCurve returns True, and
                                            ' only with non-negative MD, Inc and Azm. After
                                            ' success it never runs again.
                                            If Not GetTieInFromOPCTest AndAlso Not LoadingSurveysOPCTest AndAlso MD_Single >= 0 AndAlso Inc_Single >= 0 AndAlso Azm_Single >= 0 Then
                                                Dim tempResult As Boolean = OverwriteDataToThisCurve(indexWorkCurve, TestSurveysFileOPCTest, CDbl(MD_Single))
                                                If tempResult = True Then
                                                    GetTieInFromOPCTest = True
                                                End If
                                            End If

                                            ' The simulator data file is loaded once, on the first
                                            ' record 7 that arrives.
                                            If Not AlreadyLoadedSimulator_NAV Then
                                                AlreadyLoadedSimulator_NAV = True
                                                QuickSurveyCalculator.LoadSimulatorData(SimulatorFilePath)
                                            End If


                                            Dim GTF As Double = -999.25
                                            Dim MTF As Double = -999.25
                                            ' In this block field 16 is read as MTF and field 17
                                            ' as GTF, each only when numeric and non-negative.
                                            If arrwits7.GetUpperBound(0) >= 16 Then
                                                If IsNumeric(arrwits7(16)) AndAlso CDbl(arrwits7(16)) >= 0 Then
                                                    MTF = CDbl(arrwits7(16))
                                                End If
                                            End If
                                            If arrwits7.GetUpperBound(0) >= 17 Then
                                                If IsNumeric(arrwits7(17)) AndAlso CDbl(arrwits7(17)) >= 0 Then
                                                    GTF = CDbl(arrwits7(17))
                                                End If
                                            End If
                                            ' There is no fallback to the other tool face here. If
                                            ' the preferred one is missing, InCurrentTF keeps its
                                            ' earlier value.
                                            If Inc_Single > frmmodDD.DDEnvelope.Mag2Highside Then
                                                If GTF >= 0 Then InCurrentTF = GTF
                                                UsingMagneticTF = False
                                            Else
                                                If MTF >= 0 Then InCurrentTF = MTF
                                                UsingMagneticTF = True
                                            End If
                                            Dim LastMDXSurvey As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
                                            ' When the record-7 MD is past the last survey, newer
                                            ' surveys are requested from the OPC server starting
                                            ' at that survey's MD, and RebuiltDC_NewSurvey is
                                            ' cleared.
                                            If Rec7_MD > LastMDXSurvey Then
                                                LT_Viewer.GetNewSurveysFromOPCServer(LastMDXSurvey)
                                                RebuiltDC_NewSurvey = False
                                            End If

                                            ' On bottom, the mode comes from record 1. Mode 1 is
                                            ' the value the simulator's "Slide Drill" maps to
                                            ' below, and 0 is used for rotation. RPM at field 20
                                            ' decides first, and torque at field 18 or 19 is used
                                            ' only when RPM is missing.
                                            If onBottom Then
                                                If arrwits IsNot Nothing AndAlso arrwits.GetUpperBound(0) >= 18 Then
                                                    If arrwits.GetUpperBound(0) >= 20 AndAlso IsNumeric(arrwits(20)) AndAlso CDbl(arrwits(20)) >= 0 Then
                                                        RPM = CDbl(arrwits(20))
                                                        If RPM >= 0 Then
                                                            ' An RPM at or above |BoundaryRPM + FuzzyRPM| counts
                                                            ' as rotating. For example, with a boundary of 30
                                                            ' and a fuzz of 10, RPM 45 gives 0.
                                                            If RPM >= Math.Abs(BoundaryRPM + FuzzyRPM) Then
                                                                intDrillMode = 0
                                                            Else

                                                                If QuickSurveyCalculator.HistoryVirtSurveys IsNot Nothing AndAlso QuickSurveyCalculator.HistoryVirtSurveys.Count > 1 Then
                                                                    Dim lastRowSurvey As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count - 1
                                                                    If QuickSurveyCalculator.HistoryVirtSurveys.Count > 4 Then
                                                                        ' With more than four history points, a current TF
                                                                        ' close to both of the last two survey TFOs (within
                                                                        ' FuzzyTFO_Slide1 and FuzzyTFO_Slide2) means
                                                                        ' sliding. Otherwise RPM below BoundaryRPM decides.
                                                                        Dim LastDeltaTFO As Double = Math.Abs(GetDeltaAngle(InCurrentTF, QuickSurveyCalculator.HistoryVirtSurveys(lastRowSurvey).TFO))
                                                                        Dim preDeltaTFO As Double = Math.Abs(GetDeltaAngle(InCurrentTF, QuickSurveyCalculator.HistoryVirtSurveys(lastRowSurvey - 1).TFO))
                                                                        If LastDeltaTFO < FuzzyTFO_Slide1 AndAlso preDeltaTFO < FuzzyTFO_Slide2 Then
                                                                            intDrillMode = 1
                                                                        Else
                                                                            If RPM < BoundaryRPM Then
                                                                                intDrillMode = 1
                                                                            Else
                                                                                intDrillMode = 0
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' With two to four history points only RPM decides.
                                                                        ' For example, with a boundary of 30, RPM 35 gives 0
                                                                        ' and RPM 20 gives 1. With fewer than two points the
                                                                        ' mode stays -1.
                                                                        intDrillMode = CInt(IIf(RPM > BoundaryRPM, 0, 1))
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        ' Torque above TorqueCap counts as rotating. Field
                                                        ' 19 is tried only when field 18 is missing or
                                                        ' negative.
                                                        If IsNumeric(arrwits(18)) AndAlso CDbl(arrwits(18)) >= 0 Then
                                                            tq = CDbl(arrwits(18))
                                                            intDrillMode = CInt(IIf(tq > TorqueCap, 0, 1))
                                                        Else
                                                            If arrwits.GetUpperBound(0) >= 19 AndAlso IsNumeric(arrwits(19)) AndAlso CDbl(arrwits(19)) >= 0 Then
                                                                tq = CDbl(arrwits(19))
                                                                intDrillMode = CInt(IIf(tq > TorqueCap, 0, 1))
                                                            End If
                                                        End If
                                                    End If

                                                    ' Gauge inputs come from fixed record-1 fields: ROP
                                                    ' 13, WOB 16, RPM 20, torque 18, flow rate at
                                                    ' DLScurv and differential pressure 43. Each missing
                                                    ' one becomes -9999.95.
                                                    If arrwits.GetUpperBound(0) >= 13 AndAlso IsNumeric(arrwits(13)) Then
                                                        InROP = CDbl(arrwits(13))
                                                    Else
                                                        InROP = -9999.95
                                                    End If

                                                    If arrwits.GetUpperBound(0) >= 16 AndAlso IsNumeric(arrwits(16)) Then
                                                        InWOB = CDbl(arrwits(16))
                                                    Else
                                                        InWOB = -9999.95
                                                    End If

                                                    If arrwits.GetUpperBound(0) >= 20 AndAlso IsNumeric(arrwits(20)) Then
                                                        InRPM = CDbl(arrwits(20))
                                                    Else
                                                        InRPM = -9999.95
                                                    End If

                                                    If arrwits.GetUpperBound(0) >= 18 AndAlso IsNumeric(arrwits(18)) Then
                                                        InTorque = CDbl(arrwits(18))
                                                    Else
                                                        InTorque = -9999.95
                                                    End If

                                                    If arrwits.GetUpperBound(0) >= DLScurv AndAlso IsNumeric(arrwits(DLScurv)) Then
                                                        InFlowRate = CDbl(arrwits(DLScurv))
                                                    Else
                                                        InFlowRate = -9999.95
                                                    End If

                                                    'diff pressure
                                                    If arrwits.GetUpperBound(0) >= 43 AndAlso IsNumeric(arrwits(43)) Then
                                                        DiffPressure = CDbl(arrwits(43))
                                                        InDiffPress = CDbl(arrwits(43))
                                                    Else
                                                        InDiffPress = -9999.95
                                                    End If
                                                End If
                                            End If

                                            ' This runs whether or not the bit is on bottom.
                                            ' Unlike the log path, the projection is not gated on
                                            ' a positive hole depth.
                                            If LoadNewPointForVirtualSurveys(onBottom, HoleDepth, InCurrentTF, InRPM, InTorque, InROP, arrTimeLog(TS.DateTime), Not UsingMagneticTF) Then
                                                If Not VirtualCurve Is Nothing AndAlso VirtualCurve.XSurvey.Count > 1 Then
                                                    clsLimits.CheckAndShootNewProj_NAV(onBottom, VirtualCurve.XSurvey(VirtualCurve.XSurvey.Count - 2).MD, False, True)
                                                Else
                                                    clsLimits.CheckAndShootNewProj_NAV(onBottom, HoleDepth, False, True)
                                                End If
                                            End If
                                        End If

                                    Else

                                    End If
                                End If
                            End If

                            ' With the simulator, its slide state overrides the classified mode,
                            ' and no flow rate is passed (-999.25).
                            If SimulatorRunning = True Then
                                If Drill_Simulator.curDrillMode = "Slide Drill" Then intDrillMode = 1
                                GaugeImage = newCls.ReloadData(arrTimeLogDouble, False, MD_Single, Inc_Single, Azm_Single, TVD, DiffPressure, intDrillMode, InTargetTF, InCurrentTF, True, -999.25)
                            Else
                                If onBottom Then
                                End If
                                ' The tool-face flag is recomputed for the gauge with >=, so an
                                ' inclination exactly at Mag2Highside gives 0 here.
                                If Inc_Single >= frmmodDD.DDEnvelope.Mag2Highside Then
                                    UsingMagneticTF = 0
                                Else
                                    UsingMagneticTF = 1
                                End If
                                ' ReloadData receives the converted row plus the derived values
                                ' and returns the image that is shown below.
                                GaugeImage = newCls.ReloadData(arrTimeLogDouble, False, MD_Single, Inc_Single, Azm_Single, TVD, DiffPressure, intDrillMode, InTargetTF, InCurrentTF, UsingMagneticTF, InFlowRate)

                            End If


                            ' The 3D gauges are refreshed only when enabled. The 2D picture below
                            ' is updated independently.
                            If Show3DGauges Then UpdateGaugeImage()


                            ' The gauge picture is positioned before the image is assigned, and
                            ' then invalidated so it repaints. This is skipped while the second
                            ' container is moving or when no image was produced.
                            If Not (LT_Viewer.frm3D Is Nothing) AndAlso Not SecondContainerMoving Then
                                If Not GaugeImage Is Nothing Then
                                    positionpic2dGauges()
                                    LT_Viewer.frm3D.pic2DGauges.Image = GaugeImage
                                    LT_Viewer.frm3D.pic2DGauges.Invalidate()
                                End If
                            End If

                            ' These three steps run on every gauge pass in both modes, in this
                            ' order, after the gauge image is set.
                            LoadSavedDataToVirtualCurve()
                            GetDataPoints_OPCServer()
                            ShootDrillCurve()

                        End If
                    End If
                Catch ex As Exception 'Processing WITSML Time and PSTL time
                    ' Errors while processing the selected row are logged and, in debug mode,
                    ' shown with their stack trace. Fields already changed keep their new values.
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in GetTimeLog")
                    Dim str As String = ""
                End Try

            End If
        Catch ex As Exception
            ' The outer handler catches failures from window setup, queries and LAS filling, so a
            ' bad cycle never stops the polling caller.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetTimeLog")
        End Try
    End Sub

End Class
