' Builds one KPI CSV per day for the current job under KPIData\<well name>, can join those days
' into AllDays.csv, and derives slide segments from one day's CSV. CreateJobFile walks each day
' from curMinDate to curMaxDate and calls WriteKPIData for days that have no file yet, and always
' for today. CreateThread_CollectKPIData runs CreateJobFile on a background en-US thread.
' FeedDataForKPI does the same for a single day and returns the CSV path.
' BuildMetaDataForSelectedSlide scans that CSV for drill-mode runs, saves them as ModeRorS records
' in the JSON file named by SVGTFFileName, and copies the slide containing a given time into
' SelectedSlide.csv. Every method reads the shared curJob and ApplicationPath.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Newtonsoft.Json

Partial Module NAV_Module
    ''' <summary>
    ''' Holds the last KPI worker thread. CreateThread_CollectKPIData replaces it whenever it is
    ''' Nothing or no longer alive.
    ''' </summary>
    Public ThreadGenerateKPIData As Thread

    ''' <summary>
    ''' Builds one CSV for each calendar day of the job's time range and, when GetAllDays is True,
    ''' rebuilds AllDays.csv as those days joined end to end. Any exception stops the whole run, is
    ''' logged, and is shown only in debug mode.
    ''' </summary>
    Public Sub CreateJobFile(Optional GetAllDays As Boolean = True)
        Try
            Using ProgressInfo As ProgressInfo = NewFormProgress()
                ' Places the progress form near the bottom-right corner of the 3D viewer, 50
                ' pixels in from its right edge and 40 up from its bottom.
                SetupFormProgress(ProgressInfo, FormStartPosition.Manual, LT_Viewer.frm3D.Left + LT_Viewer.frm3D.Width - ProgressInfo.Width - 50, LT_Viewer.frm3D.Top + LT_Viewer.frm3D.Height - ProgressInfo.Height - 40, "HawkEye NAV is processing data.")

                'for each day in slide time of the curJob create the KPIData 
                'if the file is not available then create it

                Dim DateDiff As TimeSpan = curMaxDate - curMinDate
                ' Counts whole days, truncated, and serves only as the divisor for progress. A
                ' range shorter than 24 hours gives 0, and progress is then reported as 100.
                Dim nDayDiff As Integer = DateDiff.Days
                ' Starts at midnight of the first day, so each pass covers one whole calendar day,
                ' including the partial first and last days.
                Dim RigDate As Date = curMinDate.Date
                If Not Directory.Exists(ApplicationPath & "\KPIData\") Then Directory.CreateDirectory(ApplicationPath & "\KPIData\")
                ' Each well gets its own folder, so day files of jobs with different well names
                ' don't overwrite each other.
                Dim KPIDataPath As String = ApplicationPath & "\KPIData\" & curJob.wellname & "\"
                If Not Directory.Exists(KPIDataPath) Then Directory.CreateDirectory(KPIDataPath)

                Dim writeHead = False
                Dim WholejobFileName As String = KPIDataPath & "AllDays.csv"
                ' Empties AllDays.csv up front because each day below is appended to it. Without
                ' this, a rerun would stack a second copy of the same days.
                If GetAllDays Then
                    Using swAllDays As New StreamWriter(WholejobFileName, False)
                        swAllDays.Write("")
                        swAllDays.Close()
                    End Using
                End If

                ' Do...Loop Until runs the body at least once, so a job whose min and max fall on
                ' the same day still gets that day processed.
                Do
                    Dim FileYear As String = RigDate.Year.ToString
                    Dim FileMonth As String = RigDate.Month.ToString.PadLeft(2, "0")
                    Dim FileDay As String = RigDate.Day.ToString.PadLeft(2, "0")
                    ' Names use year_month_day with month and day padded to two digits; for
                    ' example, month 3 and day 5 give ..._03_05.csv.
                    Dim KpiDataFileName As String = FileYear & "_" & FileMonth & "_" & FileDay & ".csv"
                    Dim KPIDataFilePath As String = KPIDataPath & KpiDataFileName

                    ' Keeps an existing CSV for a past day, but rebuilds today's file on every
                    ' pass even when it is present.
                    If File.Exists(KPIDataFilePath) AndAlso Not RigDate.Date = Today.Date Then
                    Else
                        ' The source XML sits under FolderRTJob, in a folder named by the job's
                        ' timeloguid, and uses the same year_month_day naming as the CSV.
                        Dim FileName As String = FolderRTJob & "\" & curJob.timeloguid & "\" & FileYear & "_" & FileMonth & "_" & FileDay & ".xml"
                        Dim DateTimeBegin As New Date(RigDate.Year, RigDate.Month, RigDate.Day, 0, 0, 0, DateTimeKind.Local)
                        ' The window ends at 23:59:59 local time, so both calls below are bounded
                        ' by the same calendar day.
                        Dim DateTimeEnd As New Date(RigDate.Year, RigDate.Month, RigDate.Day, 23, 59, 59, DateTimeKind.Local)
                        WriteKPIData(KpiDataFileName, FileName, DateTimeBegin, DateTimeEnd)
                        Dim NextDay As Date = RigDate.AddDays(1)
                        Dim NextFileYear As String = NextDay.Year.ToString
                        Dim NextFileMonth As String = NextDay.Month.ToString.PadLeft(2, "0")
                        Dim NextFileDay As String = NextDay.Day.ToString.PadLeft(2, "0")
                        Dim NextFilename As String = FolderRTJob & "\" & curJob.timeloguid & "\" & NextFileYear & "_" & NextFileMonth & "_" & NextFileDay & ".xml"
                        ' Passes the following day's XML but keeps this day's window and adds the
                        ' True flag, which is the step the trailing note refers to.
                        WriteKPIData(KpiDataFileName, NextFilename, DateTimeBegin, DateTimeEnd, True) 'add the beginning of next day
                    End If

                    If GetAllDays Then
                        Using swAllDays As New StreamWriter(WholejobFileName, True)
                            ' A day whose CSV still doesn't exist after WriteKPIData is left out
                            ' of AllDays.csv.
                            If File.Exists(KPIDataFilePath) Then
                                Dim StrList As String() = File.ReadAllLines(KPIDataFilePath)
                                ' The first day written supplies the three heading lines. Later
                                ' days start at index 3, so AllDays.csv keeps a single header
                                ' block.
                                If Not writeHead Then 'write also the headings
                                    writeHead = True
                                    For i = 0 To StrList.GetUpperBound(0)
                                        swAllDays.WriteLine(StrList(i))
                                    Next
                                Else
                                    For i = 3 To StrList.GetUpperBound(0)
                                        swAllDays.WriteLine(StrList(i))
                                    Next
                                End If
                            End If
                            swAllDays.Close()
                        End Using
                    End If

                    ' Progress is the whole days elapsed divided by nDayDiff. For example, with
                    ' curMinDate at midnight and nDayDiff 4, the third day reports 50. When
                    ' curMinDate has a time of day, the first day's difference is negative hours,
                    ' which Days truncates to 0.
                    Dim percent = If(nDayDiff > 0, (RigDate - curMinDate).Days / nDayDiff * 100, 100)
                    UpdateContentFromProgress(ProgressInfo, "", "Processing data for the date " & RigDate.ToShortDateString & ".", percent)
                    RigDate = RigDate.AddDays(1)
                Loop Until RigDate > curMaxDate.Date
            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateJobFile")
        End Try
    End Sub

    ''' <summary>
    ''' Starts CreateJobFile(True) on a new background thread, and creates a new Thread object only
    ''' when none exists or the last one has finished.
    ''' </summary>
    Public Sub CreateThread_CollectKPIData()
        Try
            If ThreadGenerateKPIData Is Nothing Then
                ThreadGenerateKPIData = New Thread(Sub() CreateJobFile(True))
                ' The en-US culture sets how dates and numbers are formatted and parsed on this
                ' thread, whatever the user's regional settings are.
                ThreadGenerateKPIData.CurrentCulture = New CultureInfo("en-US", True)
                ' Uses an STA apartment because CreateJobFile opens a Windows Forms progress
                ' window on this thread.
                ThreadGenerateKPIData.SetApartmentState(ApartmentState.STA)
                ' Runs as a background thread, so it doesn't keep the process alive when the
                ' application exits.
                ThreadGenerateKPIData.IsBackground = True
            End If
            ' A thread that is still running is kept. Calling Start on it then raises
            ' ThreadStateException, which the Catch logs, so two runs never overlap.
            If Not ThreadGenerateKPIData.IsAlive Then
                ThreadGenerateKPIData = New Thread(Sub() CreateJobFile(True))
                ThreadGenerateKPIData.CurrentCulture = New CultureInfo("en-US", True)
                ThreadGenerateKPIData.SetApartmentState(ApartmentState.STA)
                ThreadGenerateKPIData.IsBackground = True
            End If
            ThreadGenerateKPIData.Start()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateThread_CollectKPIData")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path KPIData\&lt;well name&gt;\year_month_day.json that holds the slide segments
    ''' for InputDate, creating the folders if needed. It neither checks for nor creates the file.
    ''' </summary>
    Public Function SVGTFFileName(InputDate As Date, Optional ReGenerateFile As Boolean = False) As String
        If Not Directory.Exists(ApplicationPath & "\KPIData\") Then Directory.CreateDirectory(ApplicationPath & "\KPIData\")
        Dim KPIDataPath As String = ApplicationPath & "\KPIData\" & curJob.wellname & "\"
        If Not Directory.Exists(KPIDataPath) Then Directory.CreateDirectory(KPIDataPath)

        Dim FileYear As String = InputDate.Year.ToString
        Dim FileMonth As String = InputDate.Month.ToString.PadLeft(2, "0")
        Dim FileDay As String = InputDate.Day.ToString.PadLeft(2, "0")
        Dim SVGTFDataFileName As String = FileYear & "_" & FileMonth & "_" & FileDay & ".json"
        Dim SVGTFDataFilePath As String = KPIDataPath & SVGTFDataFileName

        Return SVGTFDataFilePath
    End Function

    ''' <summary>
    ''' Makes sure the KPI CSV for InputDate exists, rebuilding it when ReGenerateFile is True.
    ''' Returns the full path, or an empty string when the file still doesn't exist or any step
    ''' throws.
    ''' </summary>
    Public Function FeedDataForKPI(InputDate As Date, Optional ReGenerateFile As Boolean = False) As String
        Try
            'creates the source file for feeding the KPI file and call it KPIData file
            If Not Directory.Exists(ApplicationPath & "\KPIData\") Then Directory.CreateDirectory(ApplicationPath & "\KPIData\")
            Dim KPIDataPath As String = ApplicationPath & "\KPIData\" & curJob.wellname & "\"
            If Not Directory.Exists(KPIDataPath) Then Directory.CreateDirectory(KPIDataPath)

            Dim FileYear As String = InputDate.Year.ToString
            Dim FileMonth As String = InputDate.Month.ToString.PadLeft(2, "0")
            Dim FileDay As String = InputDate.Day.ToString.PadLeft(2, "0")
            Dim KpiDataFileName As String = FileYear & "_" & FileMonth & "_" & FileDay & ".csv"
            Dim KPIDataFilePath As String = KPIDataPath & KpiDataFileName

            ' Unlike CreateJobFile, an existing file is rebuilt only on request, not because the
            ' date is today.
            If File.Exists(KPIDataFilePath) AndAlso Not ReGenerateFile Then
            Else
                'Create the feed file
                Dim FileName As String = FolderRTJob & "\" & curJob.timeloguid & "\" & FileYear & "_" & FileMonth & "_" & FileDay & ".xml"
                Dim DateTimeBegin As New Date(InputDate.Year, InputDate.Month, InputDate.Day, 0, 0, 0, DateTimeKind.Local)
                Dim DateTimeEnd As New Date(InputDate.Year, InputDate.Month, InputDate.Day, 23, 59, 59, DateTimeKind.Local)
                WriteKPIData(KpiDataFileName, FileName, DateTimeBegin, DateTimeEnd)
                Dim NextDay As Date = InputDate.AddDays(1)
                Dim NextFileYear As String = NextDay.Year.ToString
                Dim NextFileMonth As String = NextDay.Month.ToString.PadLeft(2, "0")
                Dim NextFileDay As String = NextDay.Day.ToString.PadLeft(2, "0")
                Dim NextFilename As String = FolderRTJob & "\" & curJob.timeloguid & "\" & NextFileYear & "_" & NextFileMonth & "_" & NextFileDay & ".xml"
                WriteKPIData(KpiDataFileName, NextFilename, DateTimeBegin, DateTimeEnd, True) 'add the beginning of next day
            End If
            ' Checks again after generation, since generating is not shown here to always produce
            ' the file. Callers test for the empty string.
            If File.Exists(KPIDataFilePath) Then Return KPIDataFilePath
            Return ""
        Catch ex As Exception
            LogException(ex)
            Return ""
        End Try
    End Function

    Private Class TFaces
        Public Property LogTime As Date
        Public Property HoleDepth As Single
        Public Property DrillMode As String
        Public Property ISGTF As String
        Public Property Delta As Single
    End Class

    ''' <summary>
    ''' One run of drill mode in a day's KPI CSV: the source file, the mode, row counters at start
    ''' and end, and the time and hole depth at each end. Lists of these are written to and read
    ''' from the per-day JSON file.
    ''' </summary>
    Private Class ModeRorS
        Public Property Filename As String
        Public Property Mode As String
        ''' <summary>
        ''' Startndx and Endndx count rows read so far. The SelectedSlide.csv writer uses them to
        ''' skip and copy rows after the three heading lines.
        ''' </summary>
        Public Property Startndx As Long
        Public Property Endndx As Long
        Public Property StartTime As Date
        Public Property EndTIme As Date
        Public Property StartDepth As Single
        Public Property EndDepth As Single
    End Class

    ''' <summary>
    ''' Reads a segment JSON file back into ModeRorS records. The read sits outside the Try, so a
    ''' missing or unreadable file throws to the caller. An empty file falls through and returns
    ''' Nothing, and a parse failure shows a message and also returns Nothing.
    ''' </summary>
    Private Function GetSVGTFS(Filename As String) As List(Of ModeRorS)
        Dim SVGTFListResult As List(Of ModeRorS)
        Dim json As String = My.Computer.FileSystem.ReadAllText(Filename)
        Try
            If Not json = "" Then
                SVGTFListResult = JsonConvert.DeserializeObject(Of List(Of ModeRorS))(json)
                Return SVGTFListResult
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Summary Tool Face File")
            Return Nothing
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Finds the segment containing SlideDateTime in that day's KPI CSV and writes its rows to
    ''' SelectedSlide.csv. It rebuilds the day's segment list from the CSV, saves it as JSON, then
    ''' picks the first segment whose time range holds the slide time. Returns True once the file is
    ''' written. Returns False when the first column isn't LOG TIME, there is no DRILL MODE column,
    ''' no segment matches, the CSV is missing, or an exception occurs.
    ''' </summary>
    Public Function BuildMetaDataForSelectedSlide(SlideMD As Double, SlideDateTime As String, Optional ReGenerateFile As Boolean = False) As Boolean
        Dim curDateTime As Date = Now
        ' CDate parses with the current thread's culture. A string without an offset yields an
        ' Unspecified date, which ToLocalTime treats as UTC and shifts by the local offset. The
        ' result is compared with row and segment times below.
        Dim CurSlideDate As Date = CDate(SlideDateTime).ToLocalTime
        ' Holds the three heading lines: column titles, units, and the third heading row.
        Dim HeadLines(2) As String
        Dim DrillModeNdx As Integer = -1
        Dim ISGtfNdx As Integer = -1
        Dim DeltaNdx As Integer = -1
        Dim HoleDepthNdx As Integer = -1
        Dim LogTimeNdx As Integer = -1
        ' Records the row counter of a row whose log time equals the slide time. It is reported
        ' only in the exception log.
        Dim SelectedIndex As Integer = -1
        Dim SelectedSlide As ModeRorS
        Dim listmoders As New List(Of ModeRorS)

        Try

            Dim OPSDictionary As New Dictionary(Of Date, TFaces)
            Dim RORDictionary As New Dictionary(Of Date, TFaces)
            If Not Directory.Exists(ApplicationPath & "\KPIData\") Then Directory.CreateDirectory(ApplicationPath & "\KPIData\")
            Dim KPIDataPath As String = ApplicationPath & "\KPIData\" & curJob.wellname & "\"
            If Not Directory.Exists(KPIDataPath) Then Directory.CreateDirectory(KPIDataPath)

            ' Makes sure the day's CSV exists first. An empty result skips straight to Return
            ' Nothing, which means False.
            Dim InputFileName As String = FeedDataForKPI(CurSlideDate, ReGenerateFile)
            Dim OutPutSVGTFFileName As String = SVGTFFileName(CurSlideDate)
            Dim jsonStr As String = ""

            If Not InputFileName = "" AndAlso File.Exists(InputFileName) Then
                Dim TotalDeltaHoleDepth As Long
                Dim rcc As Long = 0
                Dim orcc As Long = 0
                Dim srcc As Long = 0
                Dim rrcc As Long = 0

                'Get the first line index for the selected slide
                Using sr As New StreamReader(InputFileName)
                    'first 3 lines contain column titles and the second line contains the units 
                    Dim line = sr.ReadLine
                    HeadLines(0) = line
                    Dim StrSplit As String() = line.Split(CChar(","))

                    'find the index for Drillmode and ISGTF
                    Dim ColumnTitles As New Dictionary(Of String, Integer)
                    ' Rejects a file whose first column isn't LOG TIME, in any case, before
                    ' indexing columns, because every row lookup below depends on these indices.
                    If StrSplit(0).ToUpper <> "LOG TIME" Then
                        MsgBox(InputFileName & " does not have a legal set of column labels." & vbCrLf & line)
                        Return False
                    End If
                    ColumnTitles.Clear()

                    ' Maps each trimmed, upper-cased title to its column. On a duplicate title the
                    ' first column wins and the user is warned.
                    For ndx = 0 To StrSplit.GetUpperBound(0)
                        Dim curColumnTitle As String = StrSplit(ndx).ToUpper.Trim
                        If Not ColumnTitles.ContainsKey(curColumnTitle) Then
                            ColumnTitles.Add(curColumnTitle, ndx)
                        Else
                            MsgBox(curColumnTitle & " already exists as a named column")
                        End If
                    Next

                    'DrillModeNdx
                    If ColumnTitles.ContainsKey("DRILL MODE") Then
                        DrillModeNdx = ColumnTitles("DRILL MODE")
                    Else
                        DrillModeNdx = -1
                    End If
                    'ISGTFNDX
                    If ColumnTitles.ContainsKey("ISGTF") Then
                        ISGtfNdx = ColumnTitles("ISGTF")
                    Else
                        ISGtfNdx = -1
                    End If
                    'DELTA
                    If ColumnTitles.ContainsKey("DELTA") Then
                        DeltaNdx = ColumnTitles("DELTA")
                    Else
                        DeltaNdx = -1
                    End If
                    'HOLE DEPTH
                    If ColumnTitles.ContainsKey("HOLE DEPTH") Then
                        HoleDepthNdx = ColumnTitles("HOLE DEPTH")
                    Else
                        HoleDepthNdx = -1
                    End If
                    'LOG TIME
                    If ColumnTitles.ContainsKey("LOG TIME") Then
                        LogTimeNdx = ColumnTitles("LOG TIME")
                    Else
                        LogTimeNdx = -1
                    End If

                    ' DRILL MODE drives all segmenting, so without it there is nothing to build.
                    ' Other missing columns keep -1, and a row lookup with -1 throws into the
                    ' Catch below.
                    If DrillModeNdx < 0 Then Return False

                    ' Deleting the saved JSON first means the branch that reuses it isn't taken
                    ' here, and the list is always rebuilt from the CSV.
                    If File.Exists(OutPutSVGTFFileName) Then File.Delete(OutPutSVGTFFileName)


                    If File.Exists(OutPutSVGTFFileName) Then
                        jsonStr = My.Computer.FileSystem.ReadAllText(OutPutSVGTFFileName)
                        listmoders = JsonConvert.DeserializeObject(Of List(Of ModeRorS))(jsonStr)
                    Else
                        ' Reads the units line and the third heading line so the loop starts at
                        ' the first data row. rcc holds 2 after these reads and counts rows from
                        ' there.
                        HeadLines(1) = sr.ReadLine 'unit
                        HeadLines(2) = sr.ReadLine
                        rcc += 2

                        ' RoSMode is the mode of the segment being built. Its starting value Start
                        ' differs from the Slide and Rotate values the checks compare for, so the
                        ' first data row opens a segment.
                        Dim RoSMode = "Start"
                        Dim SlideSensor As String
                        Dim SlideFirstLine As Long
                        Dim rc As Long = rcc

                        Do Until sr.EndOfStream
                            line = sr.ReadLine
                            StrSplit = line.Split(CChar(","))
                            Dim curTFrec = New TFaces
                            Dim CurRorS = New ModeRorS
                            Dim curMode As String = StrSplit(DrillModeNdx)
                            Dim LinerndxEnd As Long = rcc
                            ' A change of drill mode opens a new segment at the current row count,
                            ' taking its start time and depth from this row. For a Slide row, the
                            ' ISGTF value is kept as the sensor the segment must keep.
                            If curMode <> RoSMode Then
                                RoSMode = curMode
                                rc = 0
                                SlideFirstLine = rcc
                                With CurRorS
                                    .Filename = InputFileName
                                    .Startndx = SlideFirstLine
                                    .StartTime = CDate(StrSplit(LogTimeNdx))
                                    .StartDepth = CSng(StrSplit(HoleDepthNdx))
                                    .Mode = curMode
                                    If curMode = "Slide" Then SlideSensor = StrSplit(ISGtfNdx)
                                End With

                            Else
                                rc += 1
                            End If
                            ' For a slide, reads ahead row by row and moves the segment's end
                            ' forward. A Rotate row, a change of ISGTF, the end of the file, or a
                            ' long blank-mode run closes it and adds it to listmoders.
                            If curMode = "Slide" Then
                                Do Until sr.EndOfStream
                                    srcc += 1
                                    line = sr.ReadLine
                                    StrSplit = line.Split(CChar(","))
                                    rcc += 1
                                    rc += 1
                                    ' A Rotate row ends the slide. RoSMode stays Slide, so the
                                    ' next row read by the outer loop opens a new segment if its
                                    ' mode differs.
                                    If StrSplit(DrillModeNdx) = "Rotate" Then
                                        listmoders.Add(CurRorS)
                                        Exit Do
                                    ElseIf StrSplit(DrillModeNdx) = "" Then
                                        TotalDeltaHoleDepth = 0
                                        Do Until Not String.IsNullOrEmpty(StrSplit(DrillModeNdx)) Or sr.EndOfStream
                                            line = sr.ReadLine
                                            StrSplit = line.Split(CChar(","))
                                            TotalDeltaHoleDepth += CDbl(StrSplit(DeltaNdx))
                                            rcc += 1
                                            rc += 1
                                            With CurRorS
                                                .Endndx = rcc
                                                .EndTIme = CDate(StrSplit(LogTimeNdx))
                                                .EndDepth = CSng(StrSplit(HoleDepthNdx))
                                            End With
                                        Loop
                                        If sr.EndOfStream Then
                                            Exit Do
                                        End If
                                        ' After a blank run, the segment closes if the next row
                                        ' with a mode is Rotate, the summed DELTA is over 900, or
                                        ' its ISGTF differs. For example, blank rows with DELTA
                                        ' 400 and 600 sum to 1000 and close it. Otherwise the
                                        ' slide goes on with the following row.
                                        If StrSplit(DrillModeNdx) = "Rotate" Or TotalDeltaHoleDepth > 900 Or StrSplit(ISGtfNdx) <> SlideSensor Then
                                            If StrSplit(DrillModeNdx) = "Slide" Then SlideSensor = StrSplit(ISGtfNdx)
                                            listmoders.Add(CurRorS)
                                            ' Setting RoSMode to Rotate when the closing row isn't
                                            ' Rotate makes the next Slide row in the outer loop
                                            ' open a new segment instead of continuing this one.
                                            If Not (StrSplit(DrillModeNdx) = "Rotate") Then RoSMode = "Rotate"
                                            Exit Do
                                        End If
                                    Else
                                        ' Only an exact match of row time and slide time is
                                        ' recorded, and only for the error message.
                                        If CDate(StrSplit(LogTimeNdx)).Equals(CurSlideDate) Then SelectedIndex = CInt(rcc)
                                        'If found a different sensor output for Sets of Slides then exit out of the slide loop
                                        If StrSplit(ISGtfNdx) <> SlideSensor Then
                                            SlideSensor = StrSplit(ISGtfNdx)
                                            listmoders.Add(CurRorS)
                                            If Not (StrSplit(DrillModeNdx) = "Rotate") Then RoSMode = "Rotate"
                                            Exit Do
                                        End If
                                        With CurRorS
                                            .Endndx = rcc
                                            .EndTIme = CDate(StrSplit(LogTimeNdx))
                                            .EndDepth = CSng(StrSplit(HoleDepthNdx))
                                        End With
                                    End If
                                Loop
                                ' If the file ends during a slide, the open segment is added,
                                ' since no closing row arrived.
                                If sr.EndOfStream Then listmoders.Add(CurRorS)
                            ElseIf curTFrec.DrillMode = "Rotate" Then
                                Do Until sr.EndOfStream
                                    rrcc += 1
                                    line = sr.ReadLine
                                    StrSplit = line.Split(CChar(","))
                                    rcc += 1
                                    rc += 1
                                    If Not StrSplit(DrillModeNdx) = "Rotate" Then
                                        listmoders.Add(CurRorS)
                                        Exit Do
                                    Else
                                        With CurRorS
                                            .Endndx = rcc
                                            .EndTIme = CDate(StrSplit(LogTimeNdx))
                                            .EndDepth = CSng(StrSplit(HoleDepthNdx))
                                        End With
                                    End If
                                Loop
                                If sr.EndOfStream Then listmoders.Add(CurRorS)
                            Else
                                orcc += 1
                                rcc += 1
                            End If
                        Loop
                        ' Serializes every segment collected and replaces any earlier JSON for the
                        ' day.
                        If File.Exists(OutPutSVGTFFileName) Then File.Delete(OutPutSVGTFFileName)
                        jsonStr = JsonConvert.SerializeObject(listmoders)
                        My.Computer.FileSystem.WriteAllText(OutPutSVGTFFileName, jsonStr, False)
                    End If
                End Using '-------------------------------------------------------------------------------------------------------------------------------------------------------------------

                ' Picks the first segment whose start-to-end time range, with both ends included,
                ' holds the slide time.
                For Each curModeRorS As ModeRorS In listmoders
                    If CurSlideDate >= curModeRorS.StartTime And CurSlideDate <= curModeRorS.EndTIme Then
                        SelectedSlide = curModeRorS
                        Exit For
                    End If
                Next

                If SelectedSlide Is Nothing Then
                    MsgBox("Slide not identified")
                    Return False
                End If

                'create the slide csv file
                Dim selectedCSVFile As String = KPIDataPath & "SelectedSlide.csv"
                If SelectedSlide IsNot Nothing Then
                    Using sw As New StreamWriter(selectedCSVFile, False)
                        Dim NdxSelected As Long = 0
                        Dim strline = ""
                        Using sr As New StreamReader(InputFileName)
                            Do Until sr.EndOfStream
                                'first 3 lines contain column titles and the second line contains the units 
                                sw.WriteLine(sr.ReadLine)
                                sw.WriteLine(sr.ReadLine)
                                sw.WriteLine(sr.ReadLine)
                                ' Skips rows until Startndx rows after the headings have been
                                ' read, then writes the last one read as the first data row. If
                                ' Startndx is 0, nothing is read or written here.
                                Do Until NdxSelected = SelectedSlide.Startndx
                                    strline = sr.ReadLine
                                    NdxSelected += 1
                                Loop
                                If Not String.IsNullOrEmpty(strline) Then sw.WriteLine(strline)
                                ' Copies rows up to Endndx and drops those with an empty drill
                                ' mode, so the blank rows taken into the segment don't appear.
                                ' Reading past the end of the file gives Nothing, and the Split
                                ' then throws into the Catch.
                                Do Until NdxSelected = SelectedSlide.Endndx
                                    strline = sr.ReadLine
                                    Dim StrSplit As String() = strline.Split(CChar(","))
                                    If Not String.IsNullOrEmpty(StrSplit(DrillModeNdx)) Then sw.WriteLine(strline)
                                    NdxSelected += 1
                                Loop
                                ' The outer Do runs only once and just wraps the copy steps.
                                Exit Do
                            Loop
                        End Using
                        sw.Close()
                        Return True
                    End Using
                Else
                End If

                '--------------------------------------------------------------------------------------------------------------------------------------------------------------------    

            End If
            ' Reached only when the day's CSV is missing. In a Boolean function, Nothing converts
            ' to False.
            Return Nothing
        Catch ex As Exception
            ' Adds the matched row counter and slide date to the log, so a failing row can be
            ' traced to its day file.
            Dim StrError As String = ""
            StrError &= "Selected Index = " & SelectedIndex & " in the data file of the date " & CurSlideDate & vbCrLf
            LogException(ex, "", StrError)
            If DebugMode Then MessageBox.Show(StrError & ex.Message & vbCrLf & ex.StackTrace, "BuildMetaDataForSelectedSlide")
            Return False
        Finally
        End Try
    End Function

End Module
