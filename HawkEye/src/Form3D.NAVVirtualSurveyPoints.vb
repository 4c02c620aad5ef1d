' Collects depth-indexed drilling data points (MD, tool face, dogleg, slide/rotate mode and
' drilling parameters) for the NAV viewer, loads them from CSV files, the database and a WITSML
' time log, and merges them into MD-ordered lists. The methods split on ReadOPCData:
' GetDataPoints_OPCServer runs only when it is True, while QueryWITSMLServerToGetVirPts and
' ShootDrillCurve run only when it is False. GetDataPoints_OPCServer reads stored points window by
' window, drops depth reversals, writes text snapshots and prepends the result to
' HistoryVirtSurveys. ShootDrillCurve reads HistoryVirtSurveys to pick a look-ahead depth, and
' shared flags and counters (DoneToLoadVirtualPts, CheckingNAVDataPts, countLoopShootDrillCurve,
' indArrSurvey) limit how often each path runs.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols
Imports WITSML_1_3_1_1
Imports Surveys
Imports GemBox.Spreadsheet

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public Const Projcurv3 As Integer = 23

    ''' <summary>
    ''' Reads &lt;FileName&gt;.csv from the local data folder into a list, one clsQuickSurvey per
    ''' non-blank line. Any failure (missing file, non-numeric value, fewer than four fields) is
    ''' logged and the caller gets Nothing instead of a partial list.
    ''' </summary>
    Public Function GetVirtSurveysFromFile(ByVal FileName As String) As List(Of clsQuickSurvey)

        Dim filePath As String = LocalPath("C:\HawkEye\Data\")
        Try
            Using streamReader As StreamReader = New StreamReader(filePath & FileName & ".csv")
                Dim a As String = streamReader.ReadToEnd
                ' Splits the whole text at line breaks. A file with no line breaks still yields
                ' one element.
                Dim allLine As String() = a.Split(vbCrLf)
                Dim listItem As New List(Of clsQuickSurvey)
                ' Split always returns at least one element, so this is always True. An empty file
                ' therefore returns an empty list, not Nothing.
                If allLine.GetUpperBound(0) >= 0 Then
                    For i As Integer = 0 To allLine.GetUpperBound(0)
                        If allLine(i).Trim = "" Then Continue For
                        ' Field layout is MD, TFO, DLS, mode word. Any columns after the fourth
                        ' are ignored, so the 12-column lines written further down can also be
                        ' read here.
                        Dim Fields As String() = allLine(i).Split(",")
                        Dim datapoint As New clsQuickSurvey
                        With datapoint
                            .MD = CDbl(Fields(0))
                            .TFO = CDbl(Fields(1))
                            .DLS = CDbl(Fields(2))
                            ' The match is exact and case-sensitive. A word not listed leaves
                            ' SurveyMode at its default value.
                            Select Case Fields(3)
                                Case "Slide"
                                    .SurveyMode = clsQuickSurvey.Survgenmode.Slide
                                Case "Rotary"
                                    .SurveyMode = clsQuickSurvey.Survgenmode.Rotate
                                Case "TieOn"
                                    .SurveyMode = clsQuickSurvey.Survgenmode.TieOn
                                Case "Survey"
                                    .SurveyMode = clsQuickSurvey.Survgenmode.Survey
                                Case "Notset"
                                    .SurveyMode = clsQuickSurvey.Survgenmode.Notset
                            End Select
                        End With
                        listItem.Add(datapoint)
                    Next
                    Return listItem
                End If
            End Using
        Catch ex As Exception
            LogException(ex)
        End Try
        ' Reached only after an exception, because the If above is always taken.
        Return Nothing
    End Function

    ''' <summary>
    ''' Merges InputVirt into TargetVirt in place, keeping TargetVirt in ascending MD order if it
    ''' already is. Each input point whose MD is not already present goes just before the first
    ''' target point with a greater MD, or at the end if there is none.
    ''' </summary>
    Public Sub CompareAndInsertVirtSurveys(ByVal InputVirt As List(Of clsQuickSurvey), ByRef TargetVirt As List(Of clsQuickSurvey))
        Dim NoOfDataPtsInserted As Integer = 0
        Dim ShowMsg As Boolean = False
        Dim dataStart As DateTime
        dataStart = Now

        Try
            ' Inputs with fewer than two points are ignored entirely.
            If InputVirt Is Nothing OrElse InputVirt.Count < 2 Then Exit Sub
            Dim ArrSize As Integer = InputVirt.Count - 1
            Dim i As Integer = 0
            Dim f As Integer = ArrSize
            ' Walks the input from last to first. Because each inserted point is immediately
            ' visible to Exists, a second input point with the same MD is skipped.
            For i = f To 0 Step -1
                Dim InputMD As Double = InputVirt(i).MD
                ' Uses exact Double equality, so MDs that differ only by rounding count as
                ' different points and are both kept.
                If Not TargetVirt.Exists(Function(x) x.MD = InputMD) Then
                    ' Example: target MDs 100, 200 and input 150. Find returns the 200 point at
                    ' index 1, and inserting there gives 100, 150, 200. An input of 250 finds
                    ' nothing, IndexOf returns -1, and the point is appended.
                    Dim ClosestVirt As clsQuickSurvey = TargetVirt.Find(Function(x) x.MD > InputMD)
                    Dim iClose As Integer = TargetVirt.IndexOf(ClosestVirt)
                    If iClose < 0 Then
                        TargetVirt.Add(InputVirt(i))
                        NoOfDataPtsInserted += 1
                    Else
                        TargetVirt.Insert(iClose, InputVirt(i))
                        NoOfDataPtsInserted += 1
                    End If
                End If
            Next
            If ShowMsg Then
                GetTimeSpan(dataStart, NoOfDataPtsInserted)
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveClsQuickSurveyToDB")
        End Try
    End Sub

    ''' <summary>
    ''' Fetches time-log rows from the WITSML server for the day of startTime. They are converted
    ''' into data points, and only those at or above curNavHoleDepth are appended to the caller's
    ''' outList, which must already exist. outList is set to Nothing when the server returns a log
    ''' that yields no points; minDepth and maxDepth come back from ReadXMLFileToGetActiveDrilling.
    ''' </summary>
    Public Sub GetMissingWITSMLData(ByVal startTime As DateTime, ByRef outList As List(Of clsQuickSurvey), ByRef minDepth As Double, ByRef maxDepth As Double)
        Try
            Dim DeltaTime As Double = LT_Viewer.DeltaHours
            ' Builds an ISO-8601-style stamp with a literal Z. FFF drops trailing zero fractions,
            ' and startTime is formatted as given, without conversion to UTC.
            Dim startDate As String = Format(startTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
            Dim endTime As String
            Dim currentDate As Date
            currentDate = Now.ToUniversalTime.Date
            Dim dCheck As Date = startTime.Date
            ' Same UTC day as now: the window ends DeltaHours before the current time. Earlier
            ' day: it ends at 23:59:59 of that day shifted back by DeltaHours, for example
            ' 21:59:59 when DeltaHours is 2.
            If dCheck = currentDate Then
                endTime = Format(Now.AddHours(-DeltaTime).ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
            Else
                Dim endtime1 As Date = New Date(dCheck.Year, dCheck.Month, dCheck.Day, 23, 59, 59, 0, DateTimeKind.Utc)
                endtime1 = endtime1.AddHours(-DeltaTime)
                endTime = Format(endtime1, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
            End If
            Dim OutputLog As obj_logs = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, startDate, "GetLog_StartAndEndTime", endTime)
            Dim newData As List(Of clsQuickSurvey) = Nothing
            ' Parsing runs only when the log has at least one entry whose first element carries
            ' logData. Otherwise newData stays Nothing and outList is cleared below.
            If OutputLog IsNot Nothing AndAlso OutputLog.log IsNot Nothing AndAlso OutputLog.log.Count > 0 _
            AndAlso Not OutputLog.log(0).logData Is Nothing Then
                ReadXMLFileToGetActiveDrilling("", "", newData, minDepth, maxDepth, OutputLog)
            End If
            If newData IsNot Nothing Then
                ' A parsed but empty result clears outList instead of leaving the caller's earlier
                ' contents.
                If newData.Count = 0 Then
                    outList = Nothing
                    Exit Sub
                End If
                For i As Integer = 0 To newData.Count - 1
                    ' Points deeper than the current hole depth are dropped. outList is appended
                    ' to, not replaced, so a Nothing list raises an exception that is only logged.
                    If newData.Item(i).MD <= curNavHoleDepth Then outList.Add(newData.Item(i))
                Next
            Else
                outList = Nothing
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDataPointsFromTimeLog")
        End Try
    End Sub
    ''' <summary>
    ''' WITSML-mode counterpart of the OPC loader. It makes sure points for the window at
    ''' lastSurveyMD are in the database, pulling them from the time log first if they are not, then
    ''' dumps them to a text file.
    ''' </summary>
    Public Sub QueryWITSMLServerToGetVirPts(lastSurveyMD As Double)
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If ReadOPCData Then Exit Sub
        Dim ModuloMD As Double = CLng(lastSurveyMD) \ DepthInterval_NavDataPoints * DepthInterval_NavDataPoints
        Dim listDataPoints As List(Of clsQuickSurvey) = Nothing
        Dim tmplistDatPts As List(Of clsQuickSurvey) = Nothing
        Dim LookupkeyDatPts As String = ""
        ' Database entries are keyed by working-curve index and time-log uid. The same key format
        ' is used by GetDataPoints_OPCServer.
        Dim DatPtsExists As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, lastSurveyMD, DepthInterval_NavDataPoints)
        If Not DatPtsExists Then
            GetDataPointsFromTimeLog(lastSurveyMD)
        End If
        listDataPoints = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, lastSurveyMD, DepthInterval_NavDataPoints)
        If listDataPoints IsNot Nothing AndAlso listDataPoints.Count > 0 Then
            Dim mdLastPt As Double = listDataPoints(0).MD
            Dim mdStartPt As Double = listDataPoints(listDataPoints.Count - 1).MD
            Dim ptMark As Integer = listDataPoints.Count - 1
            ' Lists with three or more points are written to the file.
            If listDataPoints IsNot Nothing AndAlso listDataPoints.Count > 2 Then
                Dim AllTextLines As String = ""
                Dim curDP As clsQuickSurvey
                For j As Integer = 0 To listDataPoints.Count - 1
                    curDP = listDataPoints(j)
                    ' Each line has 12 comma-separated fields: MD, TFO, DLS, mode name, WOB,
                    ' DiffPress, RPM, Torque, FlowRate, TimeStamp, run number and a constant True.
                    AllTextLines &= CStr(curDP.MD) & "," & CStr(curDP.TFO) & "," & CStr(curDP.DLS) & "," &
                                    curDP.SurveyMode.ToString & "," & CStr(curDP.WOB) & "," & CStr(curDP.DiffPress) &
                                    "," & CStr(curDP.RPM) & "," & CStr(curDP.Torque) & "," & CStr(curDP.FlowRate) &
                                    "," & CStr(curDP.TimeStamp) & "," & CStr(curJob.RunNo) & "," & "True" & vbCrLf
                    curDP = Nothing
                Next
                ' This path uses the fixed data folder directly, while the OPC path below goes
                ' through LocalPath and a per-well subfolder.
                WriteTextToAFile("C:\HawkEye\Data\DataPoints_" & CInt(ModuloMD) & ".txt", AllTextLines) 'Nothing will be returned
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds HistoryVirtSurveys once per load from stored data points between the last survey and
    ''' the current hole depth. Each window's snapshot is written to per-well text files along the
    ''' way, then the working curve's surveys are copied into ArrSurvey.
    ''' </summary>
    Public Sub GetDataPoints_OPCServer()
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If Not ReadOPCData Then Exit Sub
        ' DoneToLoadVirtualPts stops repeat loads after a successful one. CheckingNAVDataPts
        ' blocks re-entry while a load is running, and the Finally block always clears it.
        If DoneToLoadVirtualPts Then Exit Sub
        If CheckingNAVDataPts Then Exit Sub
        CheckingNAVDataPts = True
        Try
            Dim ModuloMD As Double
            Dim ModHoleDpt As Double
            Dim listDataPoints As List(Of clsQuickSurvey) = Nothing
            Dim tmplistDatPts As List(Of clsQuickSurvey) = Nothing
            Dim totalList As List(Of clsQuickSurvey) = Nothing
            ' totalList was just set to Nothing, so this branch is always entered.
            If totalList Is Nothing OrElse totalList.Count <= 2 Then
                If curNavHoleDepth > 0 AndAlso indexWorkCurve <> -1 Then
                    If CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys.Items(indexWorkCurve).XSurvey.Count >= 1 Then
                        ' Loading starts at the MD of the working curve's last survey.
                        Dim LastSurveyMD As Double = CurXSurveys.Items(indexWorkCurve).XSurvey(CurXSurveys.Items(indexWorkCurve).XSurvey.Count - 1).MD
                        ModuloMD = CLng(LastSurveyMD) \ DepthInterval_NavDataPoints * DepthInterval_NavDataPoints
                        ModHoleDpt = CLng(curNavHoleDepth) \ DepthInterval_NavDataPoints * DepthInterval_NavDataPoints
                        ' Steps through depth windows of DepthInterval_NavDataPoints. Windows run
                        ' while one more interval still fits below the hole-depth mark, and the
                        ' window holding the hole depth is handled after the loop.
                        While ModuloMD + DepthInterval_NavDataPoints < ModHoleDpt
                            Dim LookupkeyDatPts As String = ""
                            Dim DatPtsExists As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, ModuloMD, DepthInterval_NavDataPoints)
                            tmplistDatPts = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, ModuloMD, DepthInterval_NavDataPoints)
                            If tmplistDatPts IsNot Nothing AndAlso tmplistDatPts.Count > 0 Then
                                Dim mdLastPt As Double = tmplistDatPts.Item(0).MD
                                Dim mdStartPt As Double = tmplistDatPts.Item(tmplistDatPts.Count - 1).MD
                                Dim ptMark As Integer = tmplistDatPts.Count - 1
                                Dim firstIncreasingIndex As Integer = 0
                                Dim NumDeletingPts As Integer = 0
                                ' Removes depth reversals by scanning backwards. When point i is
                                ' deeper than point i+1, it counts the run of earlier points also
                                ' deeper than point i+1 and deletes that run together with point
                                ' i. Example: MDs 100,118,119,120,115 give i=3, two deeper
                                ' predecessors, and removal of indices 1..3, leaving 100,115. If
                                ' every earlier point is deeper, nothing is removed.
                                For i = tmplistDatPts.Count - 2 To 1 Step -1
                                    Dim currDepth = tmplistDatPts.Item(i).MD
                                    Dim nextDepth = tmplistDatPts.Item(i + 1).MD
                                    If tmplistDatPts(i).MD > tmplistDatPts(i + 1).MD Then
                                        firstIncreasingIndex = i
                                        NumDeletingPts = 0
                                        For j = firstIncreasingIndex - 1 To 0 Step -1
                                            If tmplistDatPts(j).MD > nextDepth Then
                                                NumDeletingPts += 1
                                            Else
                                                Dim highestDepth = tmplistDatPts(firstIncreasingIndex - NumDeletingPts).MD
                                                tmplistDatPts.RemoveRange(firstIncreasingIndex - NumDeletingPts, NumDeletingPts + 1)
                                                ' Resets i to the first surviving index after the
                                                ' cut. The enclosing Next then moves one step
                                                ' further back, so the shortened list is never
                                                ' indexed past its end.
                                                i = firstIncreasingIndex - NumDeletingPts
                                                firstIncreasingIndex = -10000
                                                NumDeletingPts = 0
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                                ' totalList and tmplistDatPts are the same list object, so the
                                ' trim below also affects what is written to file. After the loop,
                                ' totalList holds only the last window that returned data.
                                totalList = tmplistDatPts
                                Dim smallestIndex As Integer = -1
                                ' The loop keeps overwriting smallestIndex, so it ends as the
                                ' highest index with MD at or beyond LastSurveyMD. Everything from
                                ' the start through that index is then removed.
                                For k = 0 To totalList.Count - 1
                                    If totalList.Item(k).MD >= LastSurveyMD Then smallestIndex = k
                                Next
                                If smallestIndex > -1 Then
                                    totalList.RemoveRange(0, smallestIndex + 1)
                                End If
                                If tmplistDatPts IsNot Nothing AndAlso tmplistDatPts.Count > 2 Then
                                    Dim AllTextLines As String = ""
                                    Dim curDP As clsQuickSurvey
                                    For j As Integer = 0 To tmplistDatPts.Count - 1
                                        curDP = tmplistDatPts.Item(j)
                                        AllTextLines &= CStr(curDP.MD) & "," & CStr(curDP.TFO) & "," & CStr(curDP.DLS) & "," &
                                                        curDP.SurveyMode.ToString & "," & CStr(curDP.WOB) & "," & CStr(curDP.DiffPress) & "," & CStr(curDP.RPM) &
                                                        "," & CStr(curDP.Torque) & "," & CStr(curDP.FlowRate) & "," & CStr(curDP.TimeStamp) & "," & CStr(curJob.RunNo) & "," & "True" & vbCrLf
                                        curDP = Nothing
                                    Next
                                    ' Creates the per-well folder if it does not exist. The file
                                    ' is written only once the folder exists.
                                    Dim directoryName As String = LocalPath("C:\HawkEye\Data\" & curJob.wellname)
                                    If Not Directory.Exists(directoryName) Then Directory.CreateDirectory(directoryName)
                                    If Directory.Exists(directoryName) Then _
                                        WriteTextToAFile(directoryName & "\DataPoints_" & CInt(ModuloMD) & ".txt", AllTextLines)
                                End If
                            End If
                            ' Advances to the next window whether or not this one had data.
                            ModuloMD += DepthInterval_NavDataPoints
                        End While

                        Dim DatPtsCurHoleDepthExists As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & curJob.timeloguid, curNavHoleDepth, DepthInterval_NavDataPoints)
                        ' Final window around the current hole depth.
                        listDataPoints = GetDataPointsFromDB(indexWorkCurve & "_" & curJob.timeloguid, curNavHoleDepth, DepthInterval_NavDataPoints)
                        If listDataPoints IsNot Nothing AndAlso listDataPoints.Count > 0 Then
                            Dim NumberPtsForRemainingPts As Integer = listDataPoints.Count
                            For k = listDataPoints.Count - 1 To 0 Step -1
                                ' Points deeper than the hole depth are removed. The loop runs
                                ' backwards so that RemoveAt does not shift indices still to be
                                ' visited.
                                If listDataPoints(k).MD > curNavHoleDepth Then listDataPoints.RemoveAt(k)
                            Next

                            Dim firstIncreasingIndex As Integer = 0
                            Dim NumDeletingPts As Integer = 0
                            ' Same reversal cleanup as in the window loop above.
                            For i = listDataPoints.Count - 2 To 1 Step -1
                                Dim currDepth = listDataPoints.Item(i).MD
                                Dim nextDepth = listDataPoints.Item(i + 1).MD
                                If listDataPoints(i).MD > listDataPoints(i + 1).MD Then
                                    firstIncreasingIndex = i
                                    NumDeletingPts = 0
                                    For j = firstIncreasingIndex - 1 To 0 Step -1
                                        If listDataPoints(j).MD > nextDepth Then
                                            NumDeletingPts += 1
                                        Else
                                            Dim highestDepth = listDataPoints(firstIncreasingIndex - NumDeletingPts).MD
                                            listDataPoints.RemoveRange(firstIncreasingIndex - NumDeletingPts, NumDeletingPts + 1)
                                            i = firstIncreasingIndex - NumDeletingPts
                                            firstIncreasingIndex = -10000
                                            NumDeletingPts = 0
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next

                            If listDataPoints IsNot Nothing AndAlso listDataPoints.Count > 2 Then
                                Dim AllTextLines As String = ""
                                Dim curDP As clsQuickSurvey
                                For j As Integer = 0 To listDataPoints.Count - 1
                                    curDP = listDataPoints.Item(j)
                                    AllTextLines &= CStr(curDP.MD) & "," & CStr(curDP.TFO) & "," & CStr(curDP.DLS) & "," &
                                                    curDP.SurveyMode.ToString & "," & CStr(curDP.WOB) & "," & CStr(curDP.DiffPress) & "," & CStr(curDP.RPM) &
                                                    "," & CStr(curDP.Torque) & "," & CStr(curDP.FlowRate) & "," & CStr(curDP.TimeStamp) & "," & CStr(curJob.RunNo) & "," & "True" & vbCrLf
                                    curDP = Nothing
                                Next
                                Dim directoryName As String = LocalPath("C:\HawkEye\Data\" & curJob.wellname)
                                If Not Directory.Exists(directoryName) Then Directory.CreateDirectory(directoryName)
                                ' Named after the hole depth. CInt rounds half to even, so 1234.5
                                ' gives DataPoints_1234.
                                WriteTextToAFile(directoryName & "\DataPoints_" & CInt(curNavHoleDepth) & ".txt", AllTextLines) 'Nothing will be returned
                            End If
                        End If
                        If totalList Is Nothing Then totalList = New List(Of clsQuickSurvey)
                        ' The final window is added only when it has at least two points.
                        If listDataPoints IsNot Nothing AndAlso listDataPoints.Count > 1 Then totalList.AddRange(listDataPoints)
                    End If
                End If
                If totalList IsNot Nothing AndAlso totalList.Count > 2 Then
                    Dim AllTextLines As String = ""
                    Dim curDP As clsQuickSurvey
                    For j As Integer = 0 To totalList.Count - 1
                        curDP = totalList.Item(j)
                        AllTextLines &= CStr(curDP.MD) & "," & CStr(curDP.TFO) & "," & CStr(curDP.DLS) & "," &
                                        curDP.SurveyMode.ToString & "," & CStr(curDP.WOB) & "," & CStr(curDP.DiffPress) & "," & CStr(curDP.RPM) &
                                        "," & CStr(curDP.Torque) & "," & CStr(curDP.FlowRate) & "," & CStr(curDP.TimeStamp) & "," & CStr(curJob.RunNo) & "," & "True" & vbCrLf
                        curDP = Nothing
                    Next
                    Dim directoryName As String = LocalPath("C:\HawkEye\Data\" & curJob.wellname)
                    If Not Directory.Exists(directoryName) Then Directory.CreateDirectory(directoryName)
                    ' Combined snapshot of all collected points. Each run overwrites the earlier
                    ' file.
                    WriteTextToAFile(directoryName & "\DataPoints.txt", AllTextLines) 'Nothing will be returned
                End If
            End If

            ' HistoryVirtSurveys is updated only with at least two points. Otherwise
            ' DoneToLoadVirtualPts stays False and the next call tries again.
            If totalList IsNot Nothing AndAlso totalList.Count > 1 Then
                If HistoryVirtSurveys Is Nothing Then HistoryVirtSurveys = New List(Of clsQuickSurvey)
                Dim datPtsFirstMD As Double = totalList.Item(0).MD
                Dim datPtsLastMD As Double = totalList.Item(totalList.Count - 1).MD
                Dim count As Integer = HistoryVirtSurveys.Count
                If count > 0 Then
                    Dim firstMD = HistoryVirtSurveys.Item(0).MD
                    Dim lastMD = HistoryVirtSurveys.Item(count - 1).MD
                    Dim lowestIndex As Integer = -1
                    For k = 0 To HistoryVirtSurveys.Count - 1
                        ' Finds the highest history index whose MD is deeper than the new data's
                        ' last MD. That index and everything before it are dropped before the new
                        ' points go in front.
                        If HistoryVirtSurveys.Item(k).MD > datPtsLastMD Then lowestIndex = k
                    Next
                    If lowestIndex > -1 Then
                        HistoryVirtSurveys.RemoveRange(0, lowestIndex + 1)
                    End If
                End If
                HistoryVirtSurveys.InsertRange(0, totalList)
                If CurXSurveys.Items(indexWorkCurve).XSurvey.Count > 1 Then
                    ' Copies every survey except the last into ArrSurvey. The column is
                    ' indArrSurvey after incrementing, and row 0 holds that index plus one as a
                    ' label; rows 1 to 3 hold MD, Inc and Azm. indArrSurvey is shared state and
                    ' keeps growing across calls.
                    For i As Integer = 0 To CurXSurveys.Items(indexWorkCurve).XSurvey.Count - 2
                        Dim s As Survey = CurXSurveys.Items(indexWorkCurve).XSurvey.Item(i)
                        indArrSurvey += 1
                        ArrSurvey(0, indArrSurvey) = CStr(indArrSurvey + 1)
                        ArrSurvey(1, indArrSurvey) = CStr(s.MD)
                        ArrSurvey(2, indArrSurvey) = CStr(s.Inc)
                        ArrSurvey(3, indArrSurvey) = CStr(s.Azm)
                        s = Nothing
                    Next
                End If
                ' Once set, any later call exits at the guard above until something else clears
                ' the flag.
                DoneToLoadVirtualPts = True
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDataPoints_OPCServer")
        Finally
            ' Cleared on every exit path, including exceptions, so a failure does not block later
            ' loads.
            CheckingNAVDataPts = False
        End Try
    End Sub

    'project subcurve
    Public Sub ShootDrillCurve()
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If ReadOPCData Then Exit Sub
        Try
            ' At least three history points are needed, because the look-ahead depth is taken from
            ' the second-to-last one.
            If HistoryVirtSurveys Is Nothing OrElse HistoryVirtSurveys.Count < 3 Then Exit Sub
            ' Limits projection attempts. The counter rises only when a projection is attempted
            ' and is not reset here, so at most 11 attempts are made from a starting value of 0.
            If countLoopShootDrillCurve > 10 Then Exit Sub
            If DrillCurve Is Nothing OrElse DrillCurve.XSurvey.Count <= 1 Then
                countLoopShootDrillCurve += 1
                ' Example: history MDs 1000, 1030, 1060 give a look-ahead depth of 1030.
                Dim lookaheaddepth As Double = HistoryVirtSurveys.Item(HistoryVirtSurveys.Count - 2).MD
                Call clsLimits.CheckAndShootNewProj_NAV(False, lookaheaddepth, True, False)
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ShootDrillCurve")
        End Try
    End Sub
End Class
