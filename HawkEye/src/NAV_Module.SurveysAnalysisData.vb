' Builds survey-interval analysis data from depth-bucketed data points in the NavDataPoints table,
' rebuilding a bucket from daily time-log XML when it is missing or stale.
' BuildSurveysAnalysisData walks the work curve's surveys in consecutive pairs. For each pair it
' uses CheckDatPointsExists to judge whether the needed buckets are complete, and calls
' GetDataPointsFromTimeLog to rebuild those that are not. It then reads the buckets with
' GetDataPointsFromDB, joins them into one ordered point list and hands that list to
' QuickSurveyCalculator. All three methods share the bucket arithmetic (start = whole depth
' rounded down to a multiple of the interval, end = start + interval - 0.01), so a bucket written
' by one is found by the others. They also share module state: curJob,
' CurXSurveys(indexWorkCurve), curNavHoleDepth and the ReadOPCData flag.
Imports Microsoft.VisualBasic.ErrMsgBoxStyle
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization.Charting
Imports Surveys
Imports Ab3d.DXEngine
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.DXEngine.Demos
Imports Ab3d.DXEngine.Utilities
Imports Ab3d.DirectX
Imports Ab3d.Common.Cameras
Imports Ab3d.Common.Trackball
Imports Ab3d.DirectX.Controls
Imports Ab3d.Common
Imports Ab3d.Meshes
Imports Ab3d.Visuals
Imports SharpDX
Imports MathNet.Numerics
Imports MathNet.Numerics.Fit
Imports System.Windows.Documents

Partial Module NAV_Module
    ''' <summary>
    ''' Compared against -9999.95, and filled from GetKOPDepth only when it holds that value, at the
    ''' start of BuildSurveysAnalysisData.
    ''' </summary>
    Public KOPonPlan As Double



    ''' <summary>
    ''' Returns True only when the bucket holding InputDepth has a row whose Dbl1 is not null, whose
    ''' EndDepth does not pass curNavHoleDepth, and whose Dbl1 lies within 1 of its EndDepth. Every
    ''' other outcome returns False, including no row and any exception.
    ''' </summary>
    Public Function CheckDatPointsExists(ByVal ObjID As String, ByVal InputDepth As Double, ByVal DepthInterval As Integer) As Boolean
        Dim strInfo As String = ""
        Dim SQLcmd As String = ""
        Dim SQLcommand As System.Data.SqlClient.SqlCommand = Nothing
        Dim tmpConn As New SqlConnection(RTConnect)
        Dim ShowDebugInfo As Boolean = False
        Dim StartCheck As DateTime = Now
        Try
            If ShowDebugInfo = True Then GetTimeSpan(StartCheck, "SerializeObject")
            tmpConn.Open()
            If ShowDebugInfo = True Then GetTimeSpan(StartCheck, "Open Connection")
            ' CLng rounds to the nearest whole number (ties to even), and integer division then
            ' snaps down to the bucket start. For example, 1234.6 with an interval of 30 gives
            ' 1235 \ 30 = 41, and 41 * 30 = 1230.
            Dim Startdepth As Double = (CLng(InputDepth) \ DepthInterval) * DepthInterval
            ' With the same numbers, the bucket ends at 1259.99. The WHERE clause matches
            ' StartDepth and EndDepth exactly, so the 0.01 offset is part of the key and must
            ' match what the other methods compute.
            Dim EndDepth As Double = Startdepth + DepthInterval - 0.01
            SQLcmd =
                    "SELECT Dbl1, EndDepth FROM NavDataPoints WHERE ID = @ID AND objID = @objID AND StartDepth = @StartDepth AND EndDepth = @EndDepth "
            SQLcommand = New System.Data.SqlClient.SqlCommand(SQLcmd, tmpConn)
            ' If() substitutes an empty string when the value is Nothing, so each parameter always
            ' carries a value.
            SQLcommand.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            SQLcommand.Parameters.AddWithValue("@objID", If(ObjID, ""))
            SQLcommand.Parameters.AddWithValue("@StartDepth", CDec(Startdepth))
            SQLcommand.Parameters.AddWithValue("@EndDepth", CDec(EndDepth))
            Dim SQLreader As System.Data.SqlClient.SqlDataReader = SQLcommand.ExecuteReader
            If SQLreader.HasRows Then
                SQLreader.Read()
                Dim tmpEndDepth As Double = SQLreader.Item("EndDepth")
                If Not IsDBNull(SQLreader.Item("dbl1")) Then
                    Dim MD As Double = SQLreader.Item("dbl1")
                    ' EndDepth 1259.99 with Dbl1 1259.5 returns True, while Dbl1 1240 returns
                    ' False. A bucket ending below the current hole depth is never reported as
                    ' complete.
                    If tmpEndDepth > curNavHoleDepth Then Return False
                    If Math.Abs(tmpEndDepth - MD) < 1 Then Return True Else Return False
                Else
                    Return False
                End If
            End If
            Return False
        Catch ex As Exception
            ' Failures are logged and shown only in DebugMode. The caller sees False, which makes
            ' it rebuild the bucket.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckDatPointsExists")
            Return False
        Finally
            If SQLcommand IsNot Nothing Then SQLcommand.Dispose()
            ' Runs on every path, including the early Returns above, so the connection is closed
            ' however the check ends.
            tmpConn.Close()
            tmpConn = Nothing
            If ShowDebugInfo = True Then GetTimeSpan(StartCheck, "CheckDatPointsExists")
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the NavDataPoints bucket around InputDepth from the job's time logs. It reads days
    ''' newest first, from curMaxDate back to curMinDate, and stops early once a day reaches above
    ''' the bucket. The points are merged into one list ordered by MD, trimmed, and saved through
    ''' SaveClsQuickSurveyToDB.
    ''' </summary>
    Public Sub GetDataPointsFromTimeLog(ByVal InputDepth As Double)
        ' Works only in NAV usage, and not while ReadOPCData is set.
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If ReadOPCData = True Then Exit Sub
        ' Guards against re-entry. BuildSurveysAnalysisData calls Application.DoEvents, which can
        ' start another rebuild while one is still running.
        If ReadingVirtDataFromTimeLog = True Then Exit Sub
        Try
            ' Cleared in the outer Finally, so each Exit Sub below also releases the guard.
            ReadingVirtDataFromTimeLog = True

            ' Uses the same bucket arithmetic as CheckDatPointsExists, so the saved rows can be
            ' matched later by exact depth.
            Dim Startdepth As Double = (CLng(InputDepth) \ DepthInterval_NavDataPoints) * DepthInterval_NavDataPoints
            Dim EndDepth As Double = Startdepth + DepthInterval_NavDataPoints - 0.01
            Dim MinDate As Date = curMinDate
            Dim MaxDate As Date = curMaxDate
            Dim checkdate As Date = MaxDate
            ' A MaxDate in year 1000 ends the sub before any day is read.
            If checkdate.Year = 1000 Then
                Exit Sub
            End If
            Dim strFolder As String
            Dim strDay As String = ""
            Dim SQLcmd As String
            Dim tmpConn As New SqlConnection(RTConnect)
            Dim DataList As List(Of clsQuickSurvey) = Nothing
            ' Both start at -9999.95, the module's unset value. tmpStartDepth holds the shallowest
            ' MD gathered so far. tmpEndDepth caps the depth of points taken from older days.
            Dim tmpStartDepth As Double = -9999.95
            Dim tmpEndDepth As Double = -9999.95
            ' Each pass handles one calendar day, moving one day back each time.
            Do
                Dim strUid As String = CheckValidFileName(curJob.timeloguid)
                strFolder = FolderRTJob & "\" & strUid
                ' Daily files are named year_month_day.xml, with a two-digit month and day, inside
                ' a folder named from the time-log uid.
                Dim SurvyFile As String = strFolder & "\" & checkdate.Year & "_" & Format(checkdate.Month, "00") & "_" & Format(checkdate.Day, "00") & ".xml"
                Dim strXML As String = ""
                Dim InPutList_Current As List(Of clsQuickSurvey) = Nothing
                Dim Minmd As Double = -9999.95
                Dim MaxMD As Double = -9999.95


                ' Only the newest day is checked against the last survey. If its last MD falls
                ' short, that day's table entry is refreshed and the file is read again, so a log
                ' still being written can catch up. A newest day with no file yet (its rows came
                ' after the job was opened) is loaded the same way first.
                If checkdate = MaxDate AndAlso Not IO.File.Exists(SurvyFile) Then CheckAllTblLogDetail(New Object() {New Date(MaxDate.Year, MaxDate.Month, MaxDate.Day), New Date(MaxDate.Year, MaxDate.Month, MaxDate.Day), curJob.wbuid, curJob.timeloguid, True})
                If checkdate = MaxDate AndAlso IO.File.Exists(SurvyFile) Then
                    ReadXMLFileToGetActiveDrilling(SurvyFile, "", InPutList_Current, Minmd, MaxMD)
                    If InPutList_Current Is Nothing Then
                        GoTo ContinueCheckDate
                    End If
                    Dim LastPosID As Integer = InPutList_Current.Count - 1
                    Dim Lastmd As Double = InPutList_Current(LastPosID).MD
                    Dim Lasttime As Date = InPutList_Current(LastPosID).TimeStamp.ToLocalTime
                    ' The MD of the work curve's last survey. It is compared with the newest day's
                    ' last MD to decide whether that day's data has fallen behind.
                    Dim LastSurveyDepth As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
                    Dim DiffSurveyWithPXY As Double = curNavHoleDepth - MaxMD

                    If Lastmd < LastSurveyDepth Then
                        CheckAllTblLogDetail(New Object() {New Date(MaxDate.Year, MaxDate.Month, MaxDate.Day), New Date(MaxDate.Year, MaxDate.Month, MaxDate.Day), curJob.wbuid, curJob.timeloguid, True})
                        InPutList_Current = Nothing
                        ReadXMLFileToGetActiveDrilling(SurvyFile, "", InPutList_Current, Minmd, MaxMD)
                    End If
                    Dim StrTmp As String = ""

                ElseIf IO.File.Exists(SurvyFile) Then
                    ReadXMLFileToGetActiveDrilling(SurvyFile, "", InPutList_Current, Minmd, MaxMD)
                    If InPutList_Current Is Nothing Then
                        GoTo ContinueCheckDate
                    End If
                Else
                    Try
                        ' A day with no file is read from its tblLogDetail row. The row's startStr
                        ' is the day at midnight in yyyy-MM-ddT00:00:00 form.
                        strDay = Format(checkdate, "yyyy-MM-dd")
                        Dim strStartStr As String = strDay & "T00:00:00"
                        SQLcmd = "SELECT strXML, FastSerializedData  FROM tblLogDetail WHERE ID = @ID AND wbUID = @wbUID AND LogUID = @LogUID AND startStr = @startStr "
                        OpenSQL_Connection(tmpConn)
                        Dim SQLcommand As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQLcmd, tmpConn)
                        SQLcommand.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                        SQLcommand.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
                        SQLcommand.Parameters.AddWithValue("@LogUID", If(curJob.timeloguid, ""))
                        SQLcommand.Parameters.AddWithValue("@startStr", strStartStr)
                        If tmpConn.State = ConnectionState.Closed Then OpenSQL_Connection(tmpConn)
                        ' If the connection cannot be opened, the whole rebuild is abandoned. The
                        ' inner Finally closes the connection and the outer Finally clears the
                        ' guard flag.
                        If tmpConn.State <> ConnectionState.Open Then Exit Sub
                        Dim SQLreader As System.Data.SqlClient.SqlDataReader = SQLcommand.ExecuteReader
                        If SQLreader.HasRows Then
                            SQLreader.Read()

                            ' FastSerializedData is preferred. The strXML column is used only when
                            ' that column is null, fails to deserialize, or gives blank text.
                            If Not IsDBNull(SQLreader.Item("FastSerializedData")) Then
                                Dim fastSerializedData As Byte() = SQLreader.Item("FastSerializedData")

                                Dim tmpstrXML As String = ""
                                If ReadFastSerializer(fastSerializedData, tmpstrXML) = True Then
                                    If Not tmpstrXML.Trim = "" Then
                                        strXML = tmpstrXML
                                    End If
                                End If
                            End If


                            If strXML = "" Then
                                If Not IsDBNull(SQLreader.Item("strXML")) Then strXML = SQLreader.Item("strXML")
                            End If
                        End If
                        SQLreader.Close()
                        ' A day with no text skips the merge, but still passes ContinueCheckDate,
                        ' so the date keeps moving back.
                        If strXML = "" Then GoTo ContinueCheckDate

                        ' Text with no XML declaration and no log tag is treated as compressed and
                        ' decoded before parsing.
                        If strXML.Contains("<?xml") OrElse strXML.Contains("<log") Then
                        Else
                            strXML = DeCompressData(strXML)
                        End If

                        ' The file path is passed along with the text read from the table, and
                        ' ReadXMLFileToGetActiveDrilling receives both.
                        ReadXMLFileToGetActiveDrilling(SurvyFile, strXML, InPutList_Current, Minmd, MaxMD)
                        If InPutList_Current Is Nothing Then
                            GoTo ContinueCheckDate
                        End If
                        Dim LastPosID As Integer = InPutList_Current.Count - 1
                        Dim Lastmd As Double = InPutList_Current(LastPosID).MD
                        Dim Lasttime As Date = InPutList_Current(LastPosID).TimeStamp.ToLocalTime
                        Dim StrTmp As String = ""


                    Catch ex As Exception
                        LogException(ex)
                        If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Read Time Log in GetDataPointsFromTimeLog")
                    Finally
                        CloseSQL_Connection(tmpConn)
                    End Try

                End If
                'Find StartPos
                If tmpStartDepth = -9999.95 AndAlso Minmd <> -9999.95 Then tmpStartDepth = Minmd
                If DataList Is Nothing Then DataList = New List(Of clsQuickSurvey)

                ' A day is merged only if it reaches the bucket start and its deepest MD lies less
                ' than 500 above the shallowest depth kept so far. For example, when the kept data
                ' starts at 2000, a day ending at 1400 is not merged.
                If Minmd <> -9999.95 AndAlso MaxMD <> -9999.95 Then
                    If MaxMD >= Startdepth AndAlso tmpStartDepth - MaxMD < 500 Then 'Just merge tmp data with real time data for in accurate depth
                        ' A day that lies wholly inside the bucket is taken whole. It goes to the
                        ' front of the list only if it does not overlap the deeper points already
                        ' held, so the list stays ordered by MD.
                        If Minmd >= Startdepth AndAlso MaxMD <= EndDepth Then
                            If DataList IsNot Nothing AndAlso DataList.Count > 0 Then
                                If MaxMD <= DataList(0).MD Then 'Only merge tmp data with DB inaccurate data
                                    Dim PointMD As Double = DataList(0).MD
                                    DataList.InsertRange(0, InPutList_Current)
                                End If
                            Else
                                DataList.AddRange(InPutList_Current)
                            End If
                        Else
                            ' Otherwise, points shallower than the bucket start, or deeper than
                            ' the MD already collected, are dropped before the rest are put in
                            ' front.
                            For i As Integer = InPutList_Current.Count - 1 To 0 Step -1
                                If InPutList_Current(i).MD < Startdepth OrElse (tmpEndDepth <> -9999.95 AndAlso InPutList_Current(i).MD > tmpEndDepth) Then InPutList_Current.Remove(InPutList_Current(i))
                            Next

                            If InPutList_Current.Count > 0 Then
                                DataList.InsertRange(0, InPutList_Current)
                            End If
                        End If

                        ' Older days may not add points deeper than this, which keeps a later
                        ' log's values for any overlapping depths.
                        If DataList IsNot Nothing AndAlso DataList.Count > 0 Then tmpEndDepth = DataList(0).MD
                    End If
                End If

                ' A day whose shallowest MD lies above the bucket start already covers the
                ' bucket's top. Days before it would only be shallower, so the walk ends here.
                If Minmd <> -9999.95 AndAlso Minmd < Startdepth Then
                    Exit Do
                End If
ContinueCheckDate:
                ' Also reached from the GoTo jumps, so days without data still update
                ' tmpStartDepth and the date.
                If DataList IsNot Nothing AndAlso DataList.Count > 0 Then tmpStartDepth = DataList(0).MD
                ' On the oldest day, the shallowest MD gathered is passed to
                ' UpdateAzureTblLogMaster.
                If checkdate.Date = MinDate.Date Then
                    UpdateAzureTblLogMaster(curJob.wbuid, curJob.timeloguid, tmpStartDepth)
                End If
                checkdate = checkdate.AddDays(-1)
                ' Days, not times: checkdate keeps MaxDate's time of day, so MinDate's day is read however late it began.
            Loop Until checkdate.Date < MinDate.Date

            'Remove ABOVE NavHoleDepth and dont remove below reach point 
            If DataList IsNot Nothing AndAlso DataList.Count > 0 Then
                ' Points deeper than the hole depth or past the bucket end are removed before
                ' saving.
                For i As Integer = DataList.Count - 1 To 0 Step -1
                    If DataList(i).MD > curNavHoleDepth OrElse DataList(i).MD > EndDepth Then
                        DataList.RemoveAt(i)
                    End If
                Next


                Dim StartDeleteMD As Integer = -1
                Dim DeleteMD As Double = -9999.95
                'Remove dulicate MD if any
                For i As Integer = DataList.Count - 1 To 1 Step -1
                    If DataList(i).MD < DataList(i - 1).MD Then
                        StartDeleteMD = i
                        DeleteMD = DataList(i - 1).MD
                        For j As Integer = DataList.Count - 1 To StartDeleteMD Step -1
                            If DataList(j).MD < DeleteMD Then
                                DataList.RemoveAt(j)
                            End If
                        Next
                    End If
                Next

                ' Reached only when points remain. An empty result saves nothing, so
                ' CheckDatPointsExists keeps returning False for that bucket.
                SaveClsQuickSurveyToDB(DataList, InputDepth)
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetDataPointsFromTimeLog")
        Finally
            ' Always clears the guard, even when an exception or an early exit ended the work.
            ReadingVirtDataFromTimeLog = False
        End Try

    End Sub


    ''' <summary>
    ''' Analyses each pair of consecutive work-curve surveys from MinSurveyDepth up to the survey at
    ''' or below MaxSurveyDepth. For each pair it gathers the data points spanning the interval and
    ''' passes them to QuickSurveyCalculator, either through the fast path from saved results or
    ''' through the full rebuild path. startDate and endDate are filled only while they still equal
    ''' DefaultDate, using the first and last point timestamps.
    ''' </summary>
    Public Sub BuildSurveysAnalysisData(ByVal MinSurveyDepth As Double, ByVal MaxSurveyDepth As Double, ByVal CallerID As String, ByVal UseFastMode As Boolean, ByRef startDate As Date, ByRef endDate As Date)
        Dim StartTime As DateTime = Now
        Dim ShowDebugInfo As Boolean = False
        Dim InfoString As String = ""
        Try
            If KOPonPlan = -9999.95 Then KOPonPlan = GetKOPDepth()

            Dim surveyindex As Integer = 0
            Dim MaxSurveyIndex As Integer
            Dim FirstSurveyDepth As Double = 0


            Dim strSurvey(,) As String = Nothing
            Dim strInterpPoint(,) As String = Nothing
            Dim List As List(Of clsQuickSurvey) = Nothing

            Dim useCurveAnalysis As Boolean = True
            Dim AutoInterval As String = "Manual"

            Dim StartSurveyID As Integer = -1

            Dim StartHole1, EndDepth1, EndHole1, StartNS, StartEW, EndNS, EndEW, StartTVD, EndTVD, StartAzimuth, EndAzimuth, MDForJS, StartInclination, EndInclination As Double
            Dim StartTime1 As Double

            Dim DLSCurvature As Double = -9999.95
            MaxSurveyIndex = CurXSurveys(indexWorkCurve).XSurvey.Count - 1
            Dim EndSurveyID As Integer = -1

            ' The first survey at or deeper than MinSurveyDepth becomes the starting survey.
            For i As Integer = 0 To MaxSurveyIndex
                If CurXSurveys(indexWorkCurve).XSurvey(i).MD >= MinSurveyDepth Then
                    StartSurveyID = i
                    Exit For
                End If
            Next

            ' The search starts at index 1, and MaxSurveyDepth is snapped to the MD of the survey
            ' found. The snapped value is used by the Loop Until test below.
            For i As Integer = 1 To MaxSurveyIndex
                If CurXSurveys(indexWorkCurve).XSurvey(i).MD >= MaxSurveyDepth Then
                    EndSurveyID = i
                    MaxSurveyDepth = CurXSurveys(indexWorkCurve).XSurvey(i).MD
                    Exit For
                End If
            Next

            ' With no survey that deep, the range runs to the last survey. At least two surveys
            ' must exist from the start onward.
            If EndSurveyID = -1 Then EndSurveyID = MaxSurveyIndex
            If StartSurveyID + 1 > MaxSurveyIndex Then Exit Sub
            If StartSurveyID = -1 Then Exit Sub

            Using PI1 As ProgressInfo = NewFormProgress()
                ' Places the progress window near the lower-right corner of frm3D.
                SetupFormProgress(PI1, FormStartPosition.Manual, frm3D.Left + frm3D.Width - PI1.Width - 50, frm3D.Top + frm3D.Height - PI1.Height - 40, "HawkEye NAV is analysing survey data.")

                Dim tmpCnt As Integer = EndSurveyID - StartSurveyID
                ' Clamped to 1 so that the progress percentage never divides by zero.
                If tmpCnt <= 0 Then tmpCnt = 1

                Dim tmpIndex As Integer = 0
                Do
                    tmpIndex += 1

                    Dim CurrentPressureTemp As Double = 0
                    Dim curMTR_MinFlow As Double = 0

                    ' Skips surveys shallower than the current minimum drill depth. With surveys
                    ' at 1000, 1030, 1060 and 1090 and a minimum of 1045, the backward scan first
                    ' meets 1030 at index 1, so StartSurveyID becomes 2. The scan stops at
                    ' StartSurveyID, so the start never moves backward.
                    Dim CurMinDepth As Double = GetMinDrillDepth(curJob.wbuid, curJob.timeloguid)
                    If CurMinDepth <> -9999.95 Then
                        For i As Integer = CurXSurveys(indexWorkCurve).XSurvey.Count - 1 To StartSurveyID Step -1
                            If CurXSurveys(indexWorkCurve).XSurvey(i).MD < CurMinDepth Then
                                StartSurveyID = i + 1
                                Exit For
                            End If
                        Next

                    End If

                    ' Ends the loop when the start index reaches the end survey, or when no
                    ' following survey remains to pair with it.
                    If StartSurveyID = EndSurveyID Then Exit Do
                    If StartSurveyID + 1 > MaxSurveyIndex Then Exit Do

                    ' The start survey and the next one bound the interval analysed in this pass.
                    With CurXSurveys(indexWorkCurve).XSurvey(StartSurveyID)
                        MDForJS = .MD
                        StartInclination = .Inc
                        StartAzimuth = .Azm
                        StartTVD = .TVD
                        StartNS = .NS
                        StartEW = .EW
                    End With


                    With CurXSurveys(indexWorkCurve).XSurvey(StartSurveyID + 1)
                        EndDepth1 = .MD
                        EndInclination = .Inc
                        EndAzimuth = .Azm
                        EndEW = .EW
                        EndNS = .NS
                        EndTVD = .TVD
                    End With

                    If StartSurveyID + 2 <= MaxSurveyIndex Then
                        DLSCurvature = CurXSurveys(indexWorkCurve).XSurvey(StartSurveyID + 2).MD
                    End If

                    ' Progress is the pass count divided by the number of intervals planned, as a
                    ' percentage.
                    UpdateContentFromProgress(PI1, "", "Analysing survey data from " & Format(MDForJS, "0.00") & " to " & Format(EndDepth1, "0.00") & ".", tmpIndex / tmpCnt * 100)

                    Dim startRigMode As Double

                    ' These motor, stroke and circulation values start at -9999.95 and are handed
                    ' to the QuickSurveyCalculator calls below.
                    startRigMode = -9999.95
                    Dim curMTR_Diff_Press As Double = -9999.95
                    Dim EndRigMode As Double = -9999.95
                    Dim curMTR_FlowProg As Double = -9999.95
                    Dim curMTR_FlowPress As Double = -9999.95
                    Dim MTR_REV_PerLtr As Double = -9999.95

                    Dim curStrokeCnt As Integer = -1
                    Dim curStrokingSPM As Double = -9999.95
                    Dim curStrokingGPM As Double = -9999.95
                    Dim curStrokingFlow As Double = -9999.95
                    Dim curCurCirculatingECD As Double = -9999.95
                    Dim curPressureLossOnMotor As Double = -9999.95

                    ' The fast path first tries saved analysis results. Only when
                    ' GetSurveyAnalysis_FastMode returns True does it skip the full path.
                    If UseFastMode = True Then
                        StartTime = Now
                        Dim GetCSV As Boolean = QuickSurveyCalculator.GetSavedDataFromNAVSurveysAnalysis(MDForJS, EndDepth1, List, startRigMode, curMTR_Diff_Press, curMTR_FlowProg, curMTR_FlowPress, EndRigMode, MTR_REV_PerLtr, curStrokeCnt, curStrokingSPM, curStrokingGPM, curStrokingFlow, curCurCirculatingECD, curPressureLossOnMotor)
                        If GetCSV = True Then
                            If Not List Is Nothing AndAlso List.Count > 0 Then
                                Dim mdlist As Double = List(0).MD
                                ' Below MD 1000 the saved list is accepted as is. Deeper, a first
                                ' point more than 5 from the start survey triggers a rebuild from
                                ' the time log and a re-read of the bucket. For example, start
                                ' 1235 and first point 1228 gives a gap of 7, so the bucket is
                                ' rebuilt.
                                If MDForJS > 1000 AndAlso Math.Abs(List(0).MD - MDForJS) > 5 Then
                                    GetDataPointsFromTimeLog(MDForJS)
                                    List = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, MDForJS, DepthInterval_NavDataPoints)
                                End If
                            End If

                            If ShowDebugInfo = True Then GetInterval("GetSavedDataFromNAVSurveysAnalysis", StartTime, InfoString)

                            If QuickSurveyCalculator.GetSurveyAnalysis_FastMode(MDForJS, StartInclination, StartAzimuth, EndDepth1, EndInclination, EndAzimuth, List, StartHole1, EndHole1, CurrentPressureTemp, curMTR_MinFlow, StartTime1, 0, 1, "", False, StartTVD, StartNS, StartEW, EndTVD, EndNS, EndEW, True, curMTR_FlowProg, curMTR_FlowPress, MTR_REV_PerLtr, startRigMode, curMTR_Diff_Press, EndRigMode, curStrokeCnt, curStrokingSPM, curStrokingGPM, curStrokingFlow, curCurCirculatingECD, curPressureLossOnMotor) = True Then


                                If ShowDebugInfo = True Then GetInterval("GetSurveyAnalysis_FastMode", StartTime, InfoString)

                                GoTo ContinueDo_XL
                            End If
                        End If

                    End If

                    ' Lands in the bucket before the start survey's bucket. With MD 1235 and an
                    ' interval of 30, the result is 1204.99, which falls in bucket 1200 to
                    ' 1229.99.
                    Dim NextDepth As Double = MDForJS - DepthInterval_NavDataPoints - 0.01
                    Dim CheckExistsNextDepth As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, MDForJS, DepthInterval_NavDataPoints)
                    If ShowDebugInfo = True Then GetInterval("CheckDatPointsExists with MD1 = " & MDForJS, StartTime, InfoString)
                    If ReadOPCData = False Then
                        If CheckExistsNextDepth = False Then
                            GetDataPointsFromTimeLog(MDForJS)
                            If ShowDebugInfo = True Then GetInterval("GetDataPointsFromTimeLog", StartTime, InfoString)
                        Else
                            ' When both buckets are stored, the current one is still rebuilt if
                            ' its first point lies more than 30 from the bucket start. For
                            ' example, bucket 1230 with a first point at 1265 is rebuilt.
                            Dim CheckExists As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, NextDepth, DepthInterval_NavDataPoints)
                            If CheckExists = True Then
                                List = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, MDForJS, DepthInterval_NavDataPoints)
                                If List IsNot Nothing AndAlso List.Count > 0 Then
                                    Dim mdlist As Double = List(0).MD
                                    If Math.Abs(List(0).MD - (CLng(MDForJS) \ DepthInterval_NavDataPoints) * DepthInterval_NavDataPoints) > 30 Then
                                        GetDataPointsFromTimeLog(MDForJS)
                                    End If
                                End If
                            End If
                        End If


                    End If

                    ' Read again after any rebuild, so the list reflects the latest stored rows.
                    List = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, MDForJS, DepthInterval_NavDataPoints)
                    If ShowDebugInfo = True Then GetInterval("GetDataPointsFromDB", StartTime, InfoString)


                    Dim PrevListMinMD As Double = 0
                    Dim PrevListMaxMD As Double = 0
                    If List Is Nothing Then List = New List(Of clsQuickSurvey)
                    ' Skipped near the surface, where the previous bucket would start below zero.
                    If NextDepth >= 0 Then
                        CheckExistsNextDepth = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, NextDepth, DepthInterval_NavDataPoints)
                        If ShowDebugInfo = True Then GetInterval("CheckDatPointsExists with DepthCheck = " & NextDepth, StartTime, InfoString)
                        If ReadOPCData = False Then
                            If CheckExistsNextDepth = False Then
                                GetDataPointsFromTimeLog(NextDepth)
                                If ShowDebugInfo = True Then GetInterval("GetDataPointsFromTimeLog with DepthCheck = " & NextDepth, StartTime, InfoString)
                            End If
                        End If

                        Dim InputList_Previous As List(Of clsQuickSurvey) = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, NextDepth, DepthInterval_NavDataPoints)
                        If ShowDebugInfo = True Then GetInterval("GetDataPointsFromDB with DepthCheck =" & NextDepth, StartTime, InfoString)
                        If InputList_Previous IsNot Nothing AndAlso InputList_Previous.Count > 0 Then
                            ' Points from the previous bucket go in front, so the interval's start
                            ' is covered even when the survey sits near a bucket's top.
                            List.InsertRange(0, InputList_Previous)
                            If ShowDebugInfo = True Then GetInterval("InsertRange InputList_Previous", StartTime, InfoString)
                        End If
                    End If

                    ' With no points at all, the interval is not analysed, but the loop still
                    ' advances.
                    If List.Count = 0 Then
                        GoTo ContinueDo_XL
                    End If

                    PrevListMinMD = List(0).MD
                    PrevListMaxMD = List(List.Count - 1).MD
                    ' No more buckets are needed when the list spans from the start survey to the
                    ' end survey.
                    If PrevListMinMD <= MDForJS AndAlso PrevListMaxMD >= EndDepth1 Then
                        'No need to add other lists
                        Dim StrTmp As String = ""
                    Else
                        ' If the list reaches the start but stops short of the end survey, the
                        ' bucket holding the end survey is loaded, rebuilt first if incomplete.
                        If MDForJS <= PrevListMaxMD AndAlso EndDepth1 > PrevListMaxMD Then
                            CheckExistsNextDepth = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, EndDepth1, DepthInterval_NavDataPoints)
                            If ShowDebugInfo = True Then GetInterval("CheckDatPointsExists with MD2 = " & EndDepth1, StartTime, InfoString)
                            If ReadOPCData = False Then
                                If CheckExistsNextDepth = False Then
                                    GetDataPointsFromTimeLog(EndDepth1)
                                    If ShowDebugInfo = True Then GetInterval("GetDataPointsFromTimeLog with MD2 = " & EndDepth1, StartTime, InfoString)
                                End If
                            End If
                            Dim InputList_NextNext As List(Of clsQuickSurvey) = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, EndDepth1, DepthInterval_NavDataPoints)
                            If ShowDebugInfo = True Then GetInterval("GetDataPointsFromDB with MD2 = " & EndDepth1, StartTime, InfoString)
                            If InputList_NextNext IsNot Nothing AndAlso InputList_NextNext.Count > 0 Then
                                ' Appended only if it begins deeper than the list's last point,
                                ' which keeps the list ordered by MD.
                                If InputList_NextNext(0).MD > List(List.Count - 1).MD Then
                                    Dim ReachPointID As Integer = List.IndexOf(List.Find(AddressOf GetLastKathyDepth))
                                    List.AddRange(InputList_NextNext)
                                    If ShowDebugInfo = True Then GetInterval("AddRange InputList_Next", StartTime, InfoString)
                                End If
                            End If

                        ElseIf MDForJS > PrevListMinMD Then

                            ' Reached when the start survey lies deeper than every point in the
                            ' list. The list is then replaced by the start survey's own bucket.
                            CheckExistsNextDepth = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, MDForJS, DepthInterval_NavDataPoints)
                            If ShowDebugInfo = True Then GetInterval("CheckDatPointsExists with MD1 =" & MDForJS, StartTime, InfoString)
                            If ReadOPCData = False Then
                                If CheckExistsNextDepth = False Then
                                    GetDataPointsFromTimeLog(MDForJS)
                                    If ShowDebugInfo = True Then GetInterval("GetDataPointsFromTimeLog with MD1 = " & MDForJS, StartTime, InfoString)
                                End If
                            End If
                            List = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, MDForJS, DepthInterval_NavDataPoints)
                            If ShowDebugInfo = True Then GetInterval("GetDataPointsFromDB with MD1 = " & MDForJS, StartTime, InfoString)
                        End If
                    End If

                    If List IsNot Nothing Then

                        If List.Count > 0 Then
                            Dim tmpStartDepth As Double = List(0).MD
                            Dim tmpEndDepth As Double = List(List.Count - 1).MD

                            ' Full analysis of the interval, using the joined point list and the
                            ' two surveys' positions.
                            QuickSurveyCalculator.GetSurveyAnalysis(MDForJS, StartInclination, StartAzimuth, EndDepth1, EndInclination, EndAzimuth, List, StartHole1, EndHole1, CurrentPressureTemp, curMTR_MinFlow, StartTime1, 0, 1, "", False, StartTVD, StartNS, StartEW, True, curCurCirculatingECD, curPressureLossOnMotor)
                            If ShowDebugInfo = True Then GetInterval("GetSurveyAnalysis", StartTime, InfoString)
                        End If
                    End If

ContinueDo_XL:

                    ' Moves to the next survey pair.
                    StartSurveyID += 1

                    ' Set from the first point of the first list that has any points, then left
                    ' alone on later passes.
                    If startDate = DefaultDate Then
                        If List IsNot Nothing AndAlso List.Count > 0 Then
                            startDate = List(0).TimeStamp
                        End If
                    End If

                    'Update startSurveyIndex to mincurdepth if exists
                    Dim MinCurDepth As Double = GetMinDrillDepth(curJob.wbuid, curJob.timeloguid)
                    Dim MaxSurveyDepth1 As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
                    ' Applied again after advancing, so the next pass also skips surveys above the
                    ' current minimum drill depth. The start still only moves forward.
                    If MinCurDepth <> -9999.95 AndAlso MinCurDepth < MaxSurveyDepth1 Then
                        For i As Integer = CurXSurveys(indexWorkCurve).XSurvey.Count - 1 To StartSurveyID Step -1
                            If CurXSurveys(indexWorkCurve).XSurvey(i).MD < MinCurDepth Then
                                StartSurveyID = i + 1
                                Exit For
                            End If
                        Next
                    End If
                    ' Set after every pass, whether or not that pass analysed anything.
                    NeedRefreshMotorYieldGrid = True
                    ' Stops once no survey follows the new start index.
                    If StartSurveyID + 1 > MaxSurveyIndex Then Exit Do

                    ' Lets the UI repaint and update the progress window between intervals.
                    Application.DoEvents()
                Loop Until EndDepth1 > MaxSurveyDepth
                ' Filled from the last point of the final pass's list, and only if the caller
                ' passed DefaultDate.
                If endDate = DefaultDate Then

                    If List IsNot Nothing AndAlso List.Count > 0 Then
                        endDate = List(List.Count - 1).TimeStamp
                    End If

                End If
            End Using

            If ShowDebugInfo = True Then
                MessageBox.Show(InfoString)
            End If
        Catch ex As Exception
            ' Errors are logged, and shown only in DebugMode. Intervals finished before the error
            ' keep their results.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "BuildSurveysAnalysisData")
        Finally
        End Try
    End Sub

End Module
