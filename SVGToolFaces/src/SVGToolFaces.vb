' Turns a comma-separated drilling log into rotary, slide and survey intervals, and draws one
' slide as an SVG toolface report. ParseTfEDRdATA builds the KPCols column map from the header row
' and then calls GetSlideData. GetSlideData walks the data rows, groups them by drill mode and
' averages the drilling values by depth. For slides it also records toolface points in TFS and
' VCSurvey, keyed by hole depth. DrawTFSVGFile takes one clsSlideData and writes inch-based shapes
' through the small Draw*SVG writers: a ring diagram, a toolface-versus-depth chart, seven
' parameter tracks and a summary card, all inside one scaled group. KPCols must be filled before
' GetSlideData runs, because every column lookup goes through it, and each parse replaces
' SLideSurvs.
Imports System.Drawing
Imports System.IO
Imports System.Text

''' <summary>
''' Keeps state between calls. KPCols holds the column map of the last header read, and SLideSurvs
''' holds the intervals from the last GetSlideData run. A second parse on the same instance
''' therefore replaces both, and drawing reads only the clsSlideData it is given.
''' </summary>
Public Class SVGToolFaces
    ' Contains the details of all functinos to Crate SVG files for Rotary/slide/survey details for Slide Sheet generation

    Const DTR As Double = Math.PI / 180

    ''' <summary>
    ''' Font family written into every text element by DrawTextSVG; the Font objects passed there
    ''' supply only the size. DrawTFSVGFile sets it to monospace before drawing, and the value stays
    ''' on the instance afterwards.
    ''' </summary>
    Public Property SVGFontFamily As String
    ''' <summary>
    ''' True means feet, False means metres. It selects the 1 or 0.3048 minimum depth step in
    ''' StopAccumulate and the ft or m suffixes on some report labels; no depth values are converted
    ''' by it.
    ''' </summary>
    Public Property Lenunit As Boolean = True

    ''' <summary>
    ''' Appended to the id of each vertical grid line in the toolface chart, so all thirteen of
    ''' those lines carry the same id.
    ''' </summary>
    Public Property JobName As String = ""
    ''' <summary>
    ''' Holds the result of the last parse. GetSlideData starts it as a new list and returns this same
    ''' list.
    ''' </summary>
    Public Property SLideSurvs As New List(Of clsSlideData)
    ''' <summary>
    ''' Maps each upper-cased header name to its zero-based column index, filled by ParseTfEDRdATA
    ''' from row 0. When a name repeats, the first column wins. Several lookups treat index 0 as
    ''' "column absent", so a value kept in column 0 is ignored by AccumulateEndDrilling and
    ''' CheckToUpdateSUrvey.
    ''' </summary>
    Public Property KPCols As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Cleared at the start of each parse together with KPCols; the code in this class only clears
    ''' it.
    ''' </summary>
    Public Property KPIUnits As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Expects row 0 to hold column names, row 1 units and row 2 a reference line, with data from
    ''' row 3 on. It rebuilds KPCols from row 0, then runs GetSlideData with connections kept and
    ''' all modes reported, and stores and returns that list. An array with fewer than three rows
    ''' raises IndexOutOfRangeException here, outside the parser's own Try.
    ''' </summary>
    Public Function ParseTfEDRdATA(ByRef ArrayofAllFileNameLines As String()) As List(Of clsSlideData)
        ' At the end of this function/subroutine, you should have all the slides in SLiDeSurvs List()

        ' Do NOT Change the order of the following two first lines
        '----------------------------------------------------------
        KPCols.Clear()
        ' Both maps are emptied first, so a header from an earlier file cannot leave stale column
        ' indices behind for the new rows.
        KPIUnits.Clear()
        ' The keyValue Represents the Column
        Dim T = ArrayofAllFileNameLines(0).Split(",")
        ' Row 1 carries the units for each column; it is split here, but the column map is built
        ' from row 0 alone.
        Dim UN = ArrayofAllFileNameLines(1).Split(",")
        For i = 0 To T.GetUpperBound(0)
            ' Names are upper-cased, so every later lookup must use upper-case keys. A repeated
            ' name keeps its first index: two WOB columns at 5 and 9 map WOB to 5.
            If Not KPCols.ContainsKey(T(i).ToUpper) Then KPCols.Add(T(i).ToUpper, i)
        Next
        ' SKip this Line!!!!!
        '------------------
        Dim RefData = ArrayofAllFileNameLines(2).Split(",") ' Reference Line

        '----------------------------------------------------------
        SLideSurvs = GetSlideData(ArrayofAllFileNameLines, 3, False, False)
        ' The list returned here is the one GetSlideData created. The next parse assigns a new
        ' list rather than clearing this one, so a caller holding this result keeps it intact.
        Return SLideSurvs

    End Function

    ''' <summary>
    ''' Walks the data rows from row 3 and returns one clsSlideData per rotate or slide interval.
    ''' Intervals break at drill-mode changes, and slides also break when the toolface type changes.
    ''' NoConnections lets an interval run on across rows of other modes. OnlySLides turns rotate
    ''' rows into survey-only entries. Linecnt counts processed rows through ByRef. SLideSurvs is
    ''' made new first, so each call replaces earlier results.
    ''' </summary>
    Public Function GetSlideData(ByRef ARR As String(), ByRef Linecnt As Integer, NoConnections As Boolean, OnlySLides As Boolean) As List(Of clsSlideData)
        '=======================================================
        'Core FUnction that Pulls out all the slides, unless OnLyaSlides is True
        'in which case, only the "Slide" BLocks listed in the Slide Survs list
        '=======================================================

        Dim SlideData As List(Of clsSlideData)
        ' These four flags are set only when no flow-rate column exists. Each tells whether that
        ' SPM column is present, so a missing pump column adds zero to the stroke total instead of
        ' raising a key lookup error.
        Dim HaspmCol1 As Boolean
        Dim HaspmCol2 As Boolean
        Dim HaspmCol3 As Boolean
        Dim HaspmCol4 As Boolean
        ' The survey column indices stay 0 when the header lacks them, so the reads that use them
        ' then fall on column 0.
        Dim SurvIncCol As Integer
        Dim SurvAzmCol As Integer
        ' A value of 0 means no MOTOR YIELD column; the connection-keeping slide loop tests this
        ' before reading the field.
        Dim motyieldCol As Integer
        ' EndDepth and EndTime are declared outside the row loop and never reset. An interval
        ' whose rows update neither keeps the values left by the previous interval.
        Dim EndDepth As Double
        Dim EndTime As DateTime
        ' The last survey inclination and azimuth seen, compared as text. CheckToUpdateSUrvey
        ' updates them through ByRef, so they carry across intervals, and a survey is appended
        ' only when either string changes.
        Dim LastInc As String
        Dim LastAzm As String
        ' Counts of left-hand (negative) and right-hand toolface steps within one slide; together
        ' they give TFSweepEff.
        Dim LeftSweep As Double
        ' Unit direction of the previous toolface point, as cosine and sine. It is used to find
        ' each step's turn angle and the side it turned to.
        Dim PrevCos As Double
        Dim PrevSin As Double
        Dim RightSweep As Double

        ' Any exception below is shown in a message box, and the function then returns SlideData.
        ' SlideData is assigned only after the loop, so a failure returns Nothing, while
        ' SLideSurvs keeps the intervals finished before the fault.
        Try
            ' Holds the split current row. The lambdas below capture and overwrite it, so after
            ' any AccumlateSurvey call it already holds the next row.
            Dim Fields As String()
            ' Counts the rows read here, including the extra read made after a repeated header
            ' block. It is separate from the caller's ByRef Linecnt.
            Dim LineCount As Integer
            ' Each of these column indices stays 0 when its header is absent, and
            ' AccumulateEndDrilling reads 0 as "not present".
            Dim strInc As Integer
            Dim strNS As Integer
            Dim strTVD As Integer
            Dim strDLS As Integer
            Dim strDepth As Integer
            Dim strAZM As Integer
            Dim strROP As Integer
            Dim strRPM As Integer
            Dim StrWOB As Integer
            Dim GammaCol As Integer
            Dim strTorque As Integer
            Dim strPressure As Integer

            ' The interval being built. Each ROTATE or SLIDE case replaces it with a new object
            ' before reading any rows.
            Dim Slide As clsSlideData = Nothing
            ' A new list is created rather than the old one cleared, so lists returned by earlier
            ' calls keep their contents.
            SLideSurvs = New List(Of clsSlideData)
            LineCount = 0

            ' These hold depth-weighted sums while rows are read. They become averages once
            ' divided by the interval's drilled depth, and they are reset at the top of each outer
            ' pass.
            Dim AVGTorque As Single
            Dim AvgRPM As Single
            Dim AvgFlowRate As Single
            Dim AVGWOB As Single
            Dim AVGPressure As Single
            Dim AVGPDiff As Single
            Dim AVGROP As Single
            ' North (cosine) and east (sine) components of the slide toolface, each weighted by
            ' depth. The mean angle later comes from atan2 of the two sums rather than from an
            ' arithmetic mean of degrees.
            Dim AVGTFN As Double
            Dim AVGTFE As Double
            ' Total depth gained and the summed DELTA column values. Slides store them as
            ' DeltaDepth and DeltaTime.
            Dim AvgDeltaDepth As Single
            Dim avgDeltaTime As Single
            ' Depth of the last row that had a usable depth. Each row's weight is its own depth
            ' minus this value.
            Dim LastDepth As Double
            '==================================================================================================
            ' Test for which way to get Data. IF the Flowrate column is listed, then use that as the flowrate.
            ' otherwise use the flowrates from the stroke values.
            '==================================================================================================
            Dim Flowtype As String = ""
            ' True when summed pump strokes must be turned into a flow rate with
            ' GETFLOWRATEFROMSTROKES.
            Dim FlowrateFromSconds As Boolean = False
            ' The three checks run in order and later matches win: SPMTOT is preferred over
            ' FLOWRATE, which is preferred over FLOW RATE.
            If KPCols.ContainsKey("FLOW RATE") Then Flowtype = "FLOW RATE"
            If KPCols.ContainsKey("FLOWRATE") Then Flowtype = "FLOWRATE"
            If KPCols.ContainsKey("SPMTOT") Then Flowtype = "SPMTOT"
            ' With no flow column, SPM1 to SPM4 are summed per row, and any column that is absent
            ' counts as zero.
            If Flowtype = "" Then
                HaspmCol1 = KPCols.ContainsKey("SPM1")
                HaspmCol2 = KPCols.ContainsKey("SPM2")
                HaspmCol3 = KPCols.ContainsKey("SPM3")
                HaspmCol4 = KPCols.ContainsKey("SPM4")
                FlowrateFromSconds = True
            End If

            ' Moves to the next data line, skipping repeated header blocks
            Dim AccumlateSurvey = Sub(ByRef ARR1 As String(), ByRef ROW1 As Long)
                                      ' ROW1 is ByRef, so the caller's row index moves with each
                                      ' call.
                                      ROW1 += 1
                                      ' Past the last row it returns without splitting, leaving
                                      ' Fields on the previous row. Callers compare the index with
                                      ' the upper bound to stop.
                                      If ROW1 > ARR1.GetUpperBound(0) Then Exit Sub
                                      Fields = ARR1(ROW1).Split(",")
                                      LineCount += 1
                                      ' A first field of LOG TIME marks a repeated header block.
                                      ' Skipping three rows passes the name, unit and reference
                                      ' lines and lands on the next data row: a header at row 500
                                      ' gives data row 503. A header block within the last three
                                      ' rows moves the index past the array and raises an
                                      ' exception.
                                      If Fields(0).ToUpper = "LOG TIME" Then
                                          ROW1 += 3
                                          Fields = ARR1(ROW1).Split(",")
                                          LineCount += 1
                                      End If
                                  End Sub

            ' Looks ahead until the drill mode changes or the depth has moved on
            Dim StopAccumulate = Function(ByRef ARR1 As String(), ROW1 As Long, DMode As String, StDepth As Single) As Long
                                     ' ROW1 is ByVal, so the caller's index never moves; only the
                                     ' returned row number reports the result. Fields is left on
                                     ' the last row looked at.
                                     Dim StartRow As Long = ROW1
                                     ' HOLE DEPTH and DRILL MODE are read without ContainsKey, so
                                     ' a header lacking either raises KeyNotFoundException.
                                     Dim DepthCol As Integer = KPCols("HOLE DEPTH")
                                     Dim ModeCol As Integer = KPCols("DRILL MODE")
                                     ' The depth advance that ends the look-ahead is 1 when
                                     ' Lenunit is True and 0.3048 otherwise.
                                     Dim MinStep As Single = If(Lenunit, 1.0, 0.3048)
                                     Do
                                         ROW1 += 1
                                         ' Running off the end of the array returns the starting
                                         ' row.
                                         If ROW1 > ARR1.GetUpperBound(0) Then
                                             ROW1 = StartRow
                                             Return ROW1
                                         End If
                                         Fields = ARR1(ROW1).Split(",")
                                         If Fields(0).ToUpper = "LOG TIME" Then
                                             ROW1 += 3
                                             Fields = ARR1(ROW1).Split(",")
                                         End If
                                     Loop Until CSng(Fields(DepthCol)) - StDepth >= MinStep Or Fields(ModeCol).ToUpper = DMode.ToUpper
                                     ' Only a mode match returns the row found. Stopping on depth
                                     ' alone returns the start row, meaning no row of that mode
                                     ' appeared within the step.
                                     If Fields(ModeCol).ToUpper = DMode.ToUpper Then
                                         Return ROW1
                                     Else
                                         ROW1 = StartRow
                                         Return ROW1
                                     End If
                                 End Function

            '==============================================================================
            'THIS IS A LINE BY LINE ANALYSES AND NOT BY ROTATION BLOCKS,
            '==============================================================================
            'BLOCKS ARE CREATED AT THE POINT OF DRILL MODE CHANGES. THIS APPROACH HELPS
            'CLEAN UP THE DATA AND AVOID SPURIOUS READINGS DURING TRANSITIONS.
            '===============================================================================

            If KPCols.ContainsKey("PT DEPTH") Then strDepth = KPCols("PT DEPTH")
            If KPCols.ContainsKey("PT INC") Then strInc = KPCols("PT INC")
            If KPCols.ContainsKey("PT AZM") Then strAZM = KPCols("PT AZM")
            Dim strEW As Integer
            If KPCols.ContainsKey("PT EW") Then strEW = KPCols("PT EW")
            If KPCols.ContainsKey("PT NS") Then strNS = KPCols("PT NS")
            If KPCols.ContainsKey("PT TVD") Then strTVD = KPCols("PT TVD")

            If KPCols.ContainsKey("PT DLS") Then strDLS = KPCols("PT DLS")

            ' Index of the DRILL MODE column. It is set again on every outer pass below, where a
            ' missing column becomes -1.
            Dim strDrillMode As Integer
            If KPCols.ContainsKey("DRILL MODE") Then strDrillMode = KPCols("DRILL MODE")

            If KPCols.ContainsKey("WOB") Then StrWOB = KPCols("WOB")

            If KPCols.ContainsKey("DIFF PRESSURE") Then strPressure = KPCols("DIFF PRESSURE")

            If KPCols.ContainsKey("TORQUE") Then strTorque = KPCols("TORQUE")

            If KPCols.ContainsKey("ROP") Then strROP = KPCols("ROP")

            If KPCols.ContainsKey("RPM") Then strRPM = KPCols("RPM")

            If KPCols.ContainsKey("GAMMA") Then GammaCol = KPCols("GAMMA")

            ' Only the FLOW RATE spelling is mapped here; the flow sums below look up the chosen
            ' Flowtype directly.
            Dim StrFlowRate As Integer
            If KPCols.ContainsKey("FLOW RATE") Then StrFlowRate = KPCols("FLOW RATE")
            If KPCols.ContainsKey("MOTOR YIELD") Then motyieldCol = KPCols("MOTOR YIELD")

            ' Survey columns used for each interval's INC, AZM, Inc2 and Azm2 and for the
            ' survey-change checks.
            If KPCols.ContainsKey("SURVEY_INC") Then SurvIncCol = KPCols("SURVEY_INC")
            If KPCols.ContainsKey("SURVEY_AZM") Then SurvAzmCol = KPCols("SURVEY_AZM")

            ' Adds a toolface point with the current line values to the slide
            Dim AccumulateEndDrilling = Sub(eD As Single, tf2 As Single, ByRef RETSLD As clsSlideData)
                                            ' Builds one point record from the current Fields row.
                                            ' The six PT values are read only when the PT INC
                                            ' index is non-zero; ROP, RPM, WOB, gamma, torque and
                                            ' pressure difference fall back to 0 when their column
                                            ' is missing.
                                            Dim TFSurvey As New clsBasicSurvey
                                            With TFSurvey
                                                If strInc <> 0 Then
                                                    .INC = CheckforNull(Fields(strInc))
                                                    .NS = CheckforNull(Fields(strNS))
                                                    .TVD = CheckforNull(Fields(strTVD))
                                                    .DLS = CheckforNull(Fields(strDLS))
                                                    .MD = CheckforNull(Fields(strDepth))
                                                    .AZM = CheckforNull(Fields(strAZM))
                                                End If
                                                .TF = tf2
                                                .ROP = If(strROP <> 0, CheckforNull(Fields(strROP)), 0)
                                                .RPM = If(strRPM <> 0, CheckforNull(Fields(strRPM)), 0)
                                                .WOB = If(StrWOB <> 0, CheckforNull(Fields(StrWOB)), 0)
                                                .Gamma = If(GammaCol <> 0, CheckforNull(Fields(GammaCol)), 0)
                                                .Torque = If(strTorque <> 0, CheckforNull(Fields(strTorque)), 0)
                                                .Pdiff = If(strPressure <> 0, CheckforNull(Fields(strPressure)), 0)
                                            End With
                                            With RETSLD
                                                ' Points are keyed by end depth. A depth already
                                                ' present, or a depth of 0, is dropped. TFS and
                                                ' VCSurvey always gain entries together, so the same
                                                ' index in each refers to the same depth, which
                                                ' DrawTFSVGFile relies on.
                                                If Not .TFS.ContainsKey(eD) And Not eD = 0 Then
                                                    .TFS.Add(eD, tf2)
                                                    .VCSurvey.Add(eD, TFSurvey)
                                                End If
                                            End With
                                        End Sub
            ' Upper-cased drill mode of the current row. The inner loops refresh it after each row
            ' step to decide whether the interval goes on.
            Dim strDrillingMode As String
            ' Row 3 to start (skip the header, unit and reference lines)
            Dim i As Integer = 3
            ' Each pass starts one interval at row i. The case blocks advance i themselves, so the
            ' loop ends once an interval has consumed the last row.
            While Not (i > ARR.GetUpperBound(0))
                Fields = ARR(i).Split(",")
                LineCount += 1
                ' A row with fewer than 28 comma-separated fields is stepped over once, and the
                ' row after it is then handled as the interval start.
                If Fields.Length < 28 Then
                    AccumlateSurvey(ARR, i)
                End If

                'Initialize all values now for the averages
                Dim Connections As Integer = 0
                AVGTorque = 0
                AvgRPM = 0
                AVGWOB = 0
                AVGPressure = 0
                AvgFlowRate = 0
                AVGPDiff = 0
                AVGROP = 0
                AVGTFN = 0.0
                AVGTFE = 0.0
                AvgDeltaDepth = 0
                avgDeltaTime = 0
                Dim PrevInc As Double = 0.0, PrevAzm As Double = 0.0

                ' Without a DRILL MODE column the index becomes -1, and the check below then
                ' returns Nothing.
                If KPCols.ContainsKey("DRILL MODE") Then
                    strDrillMode = KPCols("DRILL MODE")
                Else
                    strDrillMode = -1
                End If
                If LineCount = 0 Then
                    If String.IsNullOrEmpty(Fields(SurvIncCol)) Or String.IsNullOrEmpty(Fields(SurvAzmCol)) Then
                        LastInc = Fields(SurvIncCol)
                        LastAzm = Fields(SurvAzmCol)
                    Else
                        LastInc = ""
                        LastAzm = ""
                    End If
                End If

                '==========================================
                'DRillmode contains either ROTARY or SLIDE
                'if Rotary... then do calcs and cont
                'if slide , then do calcs and exit loop
                '==========================================
                If Not (strDrillMode > 0) Then Return Nothing
                ' Modes are compared in upper case, so ROTATE, Rotate and rotate all reach the
                ' same case.
                strDrillingMode = Fields(strDrillMode).ToUpper
                Select Case strDrillingMode
                    ' Rotate rows build a rotary interval whose averages are weighted by the depth
                    ' drilled on each row.
                    Case "ROTATE"
                        Slide = New clsSlideData
                        Slide.SurveyMode = clsSlideData.Survgenmode.Rotate
                        ' With OnlySLides set, rotate rows produce only survey entries; that path
                        ' is the Else branch further down.
                        If Not OnlySLides Then
                            With Slide
                                .SurveyMode = clsSlideData.Survgenmode.Rotate
                                ' Start depth and start time come from the first row of the
                                ' interval. A blank or unreadable LOG TIME raises and ends the
                                ' whole parse through the Catch.
                                .MDStart = Fields(KPCols("HOLE DEPTH"))
                                .TimeStampStart = Convert.ToDateTime(Fields(KPCols("LOG TIME")))
                                LastDepth = .MDStart
                                .INC = Fields(SurvIncCol)
                                .AZM = Fields(SurvAzmCol)
                                FlowrateFromSconds = (Flowtype = "")
                                ' Connections kept: the interval ends at the first row whose mode
                                ' is not ROTATE, or at the end of the array.
                                If Not NoConnections Then
                                    Do Until strDrillingMode <> "ROTATE" Or i > ARR.GetUpperBound(0)
                                        ' The row's weight is the depth gained since the last row
                                        ' that had a depth, and a blank depth gives weight 0. Rows
                                        ' at 100, 102 and 105 with WOB 10, 20 and 30 add 0, 40 and
                                        ' 90; dividing the 130 by the 5 units drilled gives 26.
                                        Dim DeltaMD As Double = If(String.IsNullOrEmpty(Fields(KPCols("HOLE DEPTH"))), LastDepth, Fields(KPCols("HOLE DEPTH"))) - LastDepth
                                        ' TORQUE, RPM, WOB, PIPE PRESSURE, DIFF PRESSURE, ROP,
                                        ' DELTA, HOLE DEPTH and LOG TIME are looked up without
                                        ' ContainsKey, so a log lacking any of them raises
                                        ' KeyNotFoundException into the Catch.
                                        AVGTorque += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("TORQUE"))), 0, Fields(KPCols("TORQUE")))
                                        AvgRPM += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("RPM"))), 0, Fields(KPCols("RPM")))
                                        If FlowrateFromSconds Then
                                            Dim SPM(3) As Single
                                            ' Blank SPM fields count as 0. The present pump values
                                            ' are summed and then weighted by the row's depth
                                            ' gain.
                                            If HaspmCol1 Then SPM(0) = If(String.IsNullOrEmpty(Fields(KPCols("SPM1"))), "0", Fields(KPCols("SPM1")))
                                            If HaspmCol2 Then SPM(1) = If(String.IsNullOrEmpty(Fields(KPCols("SPM2"))), "0", Fields(KPCols("SPM2")))
                                            If HaspmCol3 Then SPM(2) = If(String.IsNullOrEmpty(Fields(KPCols("SPM3"))), "0", Fields(KPCols("SPM3")))
                                            If HaspmCol4 Then SPM(3) = If(String.IsNullOrEmpty(Fields(KPCols("SPM4"))), "0", Fields(KPCols("SPM4")))
                                            AvgFlowRate += DeltaMD * (If(HaspmCol1, SPM(0), 0) + If(HaspmCol2, SPM(1), 0) + If(HaspmCol3, SPM(2), 0) + If(HaspmCol4, SPM(3), 0))
                                        Else
                                            ' With a named flow column, its value is weighted
                                            ' directly by the row's depth gain.
                                            If KPCols.ContainsKey(Flowtype) Then AvgFlowRate += DeltaMD * Fields(KPCols(Flowtype))
                                        End If
                                        AVGWOB += DeltaMD * CheckforNull(Fields(KPCols("WOB")))
                                        AVGPressure += DeltaMD * CheckforNull(Fields(KPCols("PIPE PRESSURE")))
                                        AVGPDiff += DeltaMD * CheckforNull(Fields(KPCols("DIFF PRESSURE")))
                                        AVGROP += DeltaMD * CheckforNull(Fields(KPCols("ROP")))
                                        avgDeltaTime += CheckforNull(Fields(KPCols("DELTA")))
                                        AvgDeltaDepth += DeltaMD
                                        ' EndDepth follows the last row read, including rows with
                                        ' a blank depth, where CheckforNull gives 0.
                                        EndDepth = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                        ' Inc2 and Azm2 end up holding the survey values of the
                                        ' interval's last row.
                                        .Inc2 = Fields(SurvIncCol)
                                        .Azm2 = Fields(SurvAzmCol)
                                        ' LastDepth moves only on rows that have a depth, so a
                                        ' blank-depth row does not reset the weighting base.
                                        If Not String.IsNullOrEmpty(Fields(KPCols("HOLE DEPTH"))) Then LastDepth = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                        EndTime = Convert.ToDateTime(Fields(KPCols("LOG TIME")))
                                        Connections += 1
                                        .Count = Connections
                                        ' Linecnt is the caller's ByRef counter and advances once
                                        ' for each row used in an interval.
                                        Linecnt += 1
                                        ' Steps to the next row, then skips rows whose drill mode
                                        ' is blank, so the mode test at the loop end sees a real
                                        ' mode.
                                        AccumlateSurvey(ARR, i)
                                        Do Until Not String.IsNullOrEmpty(Fields(strDrillMode)) Or i > ARR.GetUpperBound(0)
                                            AccumlateSurvey(ARR, i)
                                        Loop
                                        ' Checks the new row for a changed survey and appends it
                                        ' to this interval's Surveys.
                                        CheckToUpdateSUrvey(Fields, Slide, LastInc, LastAzm)
                                        strDrillingMode = Fields(strDrillMode).ToUpper
                                    Loop
                                Else
                                    ' Connections skipped: the interval runs until a SLIDE row.
                                    ' Rows of other modes are passed over without weighting, so
                                    ' one rotary interval can span several rotate runs separated
                                    ' by such rows.
                                    Do Until strDrillingMode = "SLIDE" Or i > ARR.GetUpperBound(0)
                                        If strDrillingMode = "ROTATE" Then
                                            ' Same depth-gain weighting as the connection-keeping
                                            ' loop; a blank depth again gives weight 0.
                                            Dim DeltaMD As Double = If(String.IsNullOrEmpty(Fields(KPCols("HOLE DEPTH"))), LastDepth, Fields(KPCols("HOLE DEPTH"))) - LastDepth
                                            AVGTorque += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("TORQUE"))), 0, Fields(KPCols("TORQUE")))
                                            AvgRPM += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("RPM"))), 0, Fields(KPCols("RPM")))
                                            If FlowrateFromSconds Then
                                                Dim SPM(3) As Single
                                                If HaspmCol1 Then SPM(0) = If(String.IsNullOrEmpty(Fields(KPCols("SPM1"))), "0", Fields(KPCols("SPM1")))
                                                If HaspmCol2 Then SPM(1) = If(String.IsNullOrEmpty(Fields(KPCols("SPM2"))), "0", Fields(KPCols("SPM2")))
                                                If HaspmCol3 Then SPM(2) = If(String.IsNullOrEmpty(Fields(KPCols("SPM3"))), "0", Fields(KPCols("SPM3")))
                                                If HaspmCol4 Then SPM(3) = If(String.IsNullOrEmpty(Fields(KPCols("SPM4"))), "0", Fields(KPCols("SPM4")))
                                                AvgFlowRate += DeltaMD * (If(HaspmCol1, SPM(0), 0) + If(HaspmCol2, SPM(1), 0) + If(HaspmCol3, SPM(2), 0) + If(HaspmCol4, SPM(3), 0))
                                            Else
                                                ' Here the Flowtype column is read without a
                                                ' ContainsKey guard.
                                                AvgFlowRate += DeltaMD * Fields(KPCols(Flowtype))
                                            End If
                                            AVGWOB += DeltaMD * CheckforNull(Fields(KPCols("WOB")))
                                            AVGPressure += DeltaMD * CheckforNull(Fields(KPCols("PIPE PRESSURE")))
                                            AVGPDiff += DeltaMD * CheckforNull(Fields(KPCols("DIFF PRESSURE")))
                                            AVGROP += DeltaMD * CheckforNull(Fields(KPCols("ROP")))
                                            avgDeltaTime += CheckforNull(Fields(KPCols("DELTA")))
                                            AvgDeltaDepth += DeltaMD
                                            EndDepth = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                            .Inc2 = Fields(SurvIncCol)
                                            .Azm2 = Fields(SurvAzmCol)
                                            If Not String.IsNullOrEmpty(Fields(KPCols("HOLE DEPTH"))) Then LastDepth = Fields(KPCols("HOLE DEPTH"))
                                            EndTime = Convert.ToDateTime(Fields(KPCols("LOG TIME")))
                                            Connections += 1
                                            .Count = Connections
                                            Linecnt += 1
                                            AccumlateSurvey(ARR, i)
                                            Do Until Not String.IsNullOrEmpty(Fields(strDrillMode)) Or i > ARR.GetUpperBound(0)
                                                AccumlateSurvey(ARR, i)
                                            Loop
                                            CheckToUpdateSUrvey(Fields, Slide, LastInc, LastAzm)
                                        Else
                                            AccumlateSurvey(ARR, i)
                                        End If
                                        strDrillingMode = Fields(strDrillMode).ToUpper
                                    Loop
                                End If
                                ' The interval ends at EndDepth, and EndDepth minus MDStart is the
                                ' divisor that turns the sums into averages.
                                .MDEnd = EndDepth
                                Dim TotalDepth As Double = EndDepth - .MDStart
                                ' With zero drilled depth no averages are formed, no values are
                                ' stored on the interval and it is not added.
                                If TotalDepth <> 0 Then
                                    AVGTorque /= TotalDepth
                                    AvgRPM /= TotalDepth
                                    AvgFlowRate /= TotalDepth
                                    AVGWOB /= TotalDepth
                                    AVGPressure /= TotalDepth
                                    AVGPDiff /= TotalDepth
                                    AVGROP /= TotalDepth
                                    .Torque = AVGTorque
                                    .RPM = AvgRPM
                                    If FlowrateFromSconds Then
                                        ' Stroke totals become a flow rate using Cylinders 3, ID
                                        ' 6.5, RodDi 2, lENGTH 12 and EFF 98, as
                                        ' GETFLOWRATEFROMSTROKES names them.
                                        .FlowRate = GETFLOWRATEFROMSTROKES(3, 6.5, 2, 12, AvgFlowRate, 98)
                                    Else
                                        .FlowRate = AvgFlowRate
                                    End If
                                    .WOB = AVGWOB
                                    .Pressure = AVGPressure
                                    .DiffPress = AVGPDiff
                                    .ROP = AVGROP
                                    .TimeStampEnd = EndTime
                                    ' The interval is kept only when more than 1 depth unit was
                                    ' drilled and its start and end differ; shorter intervals are
                                    ' computed and then dropped.
                                    If Slide IsNot Nothing And TotalDepth > 1 Then
                                        If Math.Abs(Slide.MDStart - Slide.MDEnd) > 0 Then SLideSurvs.Add(Slide)
                                    End If
                                    Dim ConnKeys = New String() {"CONNCNT", "SURVEYS", "DMD", "DTIME"}
                                    Dim StatKeys = New String() {"WOB", "RPM", "ROP", "TORQUE", "SPP", "FLOWRATE", "DIFFPRESS"}
                                End If
                            End With
                        Else
                            ' Survey-only mode: the row is stepped past. If the new row has both
                            ' survey values and either differs as text from the last pair, a
                            ' one-survey entry is added.
                            AccumlateSurvey(ARR, i)
                            If Not (String.IsNullOrEmpty(Fields(SurvIncCol)) Or String.IsNullOrEmpty(Fields(SurvAzmCol))) Then
                                ' The comparison is between strings, so 10.0 and 10 count as a
                                ' change.
                                If LastInc <> Fields(SurvIncCol) Or LastAzm <> Fields(SurvAzmCol) Then
                                    LastInc = Fields(SurvIncCol)
                                    LastAzm = Fields(SurvAzmCol)
                                    Dim Bsurv As New clsBasicSurvey ' create the new entry for the survey
                                    With Bsurv
                                        ' SURVEY_MD, SURVEY_DLS, SURVEY_TF and MOTOR YIELD are
                                        ' read without ContainsKey, so a missing column raises
                                        ' into the Catch.
                                        .MD = Fields(KPCols("SURVEY_MD"))
                                        .INC = Fields(SurvIncCol)
                                        .AZM = Fields(SurvAzmCol)
                                        .DLS = Fields(KPCols("SURVEY_DLS"))
                                        .TF = Fields(KPCols("SURVEY_TF"))
                                        .Motor_Yield = Fields(KPCols("MOTOR YIELD"))
                                    End With
                                    ' Each changed survey gets its own clsSlideData in Survey
                                    ' mode, so one rotate run can add several entries.
                                    Slide.SurveyMode = clsSlideData.Survgenmode.Survey
                                    Slide.Surveys.Add(Bsurv)
                                    SLideSurvs.Add(Slide)
                                End If
                            End If
                            ' The outer loop then rereads row i, which is now the next row, as the
                            ' start of a new interval.
                            strDrillingMode = Fields(strDrillMode).ToUpper
                        End If

                    ' Slide rows build a slide interval with depth-weighted averages, toolface
                    ' points, a vector-averaged toolface and the efficiency figures.
                    Case "SLIDE"
                        '======================================
                        'Process the slides here
                        '======================================
                        Slide = New clsSlideData
                        With Slide
                            .SurveyMode = clsSlideData.Survgenmode.Slide
                            .MDStart = Fields(KPCols("HOLE DEPTH"))
                            .TimeStampStart = Convert.ToDateTime(Fields(KPCols("LOG TIME")))
                            LastDepth = .MDStart
                            ' The start survey also becomes the comparison base, so a survey equal
                            ' to the start values is not appended.
                            .INC = Fields(SurvIncCol)
                            .AZM = Fields(SurvAzmCol)
                            LastInc = .INC
                            LastAzm = .AZM
                            Dim TFTypeStr As String = Fields(KPCols("ISGTF"))
                            ' An ISGTF value of 1 means gravity toolface, and any other number
                            ' means magnetic. A blank value fails CDbl and ends the parse through
                            ' the Catch.
                            .TypeTF = If(CDbl(TFTypeStr) = 1, clsSlideData.TFType.GravityTF, clsSlideData.TFType.MagneticTF)
                            ' Connections kept: the slide ends at the first non-SLIDE row, at the
                            ' end of the array, or when ISGTF changes.
                            If Not NoConnections Then
                                While Fields(strDrillMode).ToUpper <> "SLIDE"
                                    AccumlateSurvey(ARR, i)
                                End While
                                Do Until strDrillingMode <> "SLIDE" Or i > ARR.GetUpperBound(0)
                                    Dim CurTFType As String = Fields(KPCols("ISGTF"))
                                    ' A change of toolface type closes the slide without moving
                                    ' the index, so the next outer pass starts a new slide on this
                                    ' same row.
                                    If CurTFType <> TFTypeStr Then Exit Do
                                    ' Here a blank depth counts as 0, so its weight is negative
                                    ' and the row takes the non-weighting path below.
                                    Dim DeltaMD As Double = If(String.IsNullOrEmpty(Fields(KPCols("HOLE DEPTH"))), 0, Fields(KPCols("HOLE DEPTH"))) - LastDepth
                                    ' Rows with no depth gain, such as repeats of the last depth,
                                    ' are stepped over. They add no weight and no toolface point,
                                    ' but surveys on the next row are still picked up.
                                    If Not (DeltaMD > 0) Then
                                        AccumlateSurvey(ARR, i)
                                        CheckToUpdateSUrvey(Fields, Slide, LastInc, LastAzm)
                                        strDrillingMode = Fields(strDrillMode).ToUpper
                                    Else
                                        AVGTorque += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("TORQUE"))), 0, Fields(KPCols("TORQUE")))
                                        AvgRPM += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("RPM"))), 0, Fields(KPCols("RPM")))
                                        FlowrateFromSconds = (Flowtype = "")
                                        If FlowrateFromSconds Then
                                            Dim SPM(3) As Single
                                            If HaspmCol1 Then SPM(0) = If(String.IsNullOrEmpty(Fields(KPCols("SPM1"))), "0", Fields(KPCols("SPM1")))
                                            If HaspmCol2 Then SPM(1) = If(String.IsNullOrEmpty(Fields(KPCols("SPM2"))), "0", Fields(KPCols("SPM2")))
                                            If HaspmCol3 Then SPM(2) = If(String.IsNullOrEmpty(Fields(KPCols("SPM3"))), "0", Fields(KPCols("SPM3")))
                                            If HaspmCol4 Then SPM(3) = If(String.IsNullOrEmpty(Fields(KPCols("SPM4"))), "0", Fields(KPCols("SPM4")))
                                            AvgFlowRate += DeltaMD * (If(HaspmCol1, SPM(0), 0) + If(HaspmCol2, SPM(1), 0) + If(HaspmCol3, SPM(2), 0) + If(HaspmCol4, SPM(3), 0))
                                        Else
                                            AvgFlowRate += DeltaMD * Fields(KPCols(Flowtype))
                                        End If
                                        AVGWOB += DeltaMD * CheckforNull(Fields(KPCols("WOB")))
                                        AVGPressure += DeltaMD * CheckforNull(Fields(KPCols("PIPE PRESSURE")))
                                        AVGPDiff += DeltaMD * CheckforNull(Fields(KPCols("DIFF PRESSURE")))
                                        AVGROP += DeltaMD * CheckforNull(Fields(KPCols("ROP")))
                                        avgDeltaTime += CheckforNull(Fields(KPCols("DELTA")))
                                        AvgDeltaDepth += DeltaMD
                                        ' Toolface is averaged as a vector. Two units at 350 and
                                        ' two at 10 give east 2·sin350 + 2·sin10 = 0 and north
                                        ' about 3.94, so atan2 yields 0 instead of the 180 a plain
                                        ' mean would give.
                                        If Not String.IsNullOrEmpty(Fields(KPCols("SLIDE TF"))) Then
                                            Dim SlideTF As String = CheckforNull(Fields(KPCols("SLIDE TF")))
                                            AVGTFE += DeltaMD * Math.Sin(SlideTF * DTR)
                                            AVGTFN += DeltaMD * Math.Cos(SlideTF * DTR)
                                            ' EndDepth moves only on rows that carry a SLIDE TF,
                                            ' so the slide ends at its last toolface point.
                                            EndDepth = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                            ' Adds the point at this depth to both TFS and
                                            ' VCSurvey; the depth key must be new and non-zero.
                                            AccumulateEndDrilling(EndDepth, SlideTF, Slide)
                                        End If
                                        Dim HoleDepth As Double = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                        ' A zero depth keeps the previous base for the next row's
                                        ' weight.
                                        If HoleDepth <> 0 Then LastDepth = HoleDepth
                                        EndTime = Convert.ToDateTime(Fields(KPCols("LOG TIME")))
                                        Connections += 1
                                        .Count = Connections
                                        Linecnt += 1
                                        .Inc2 = Fields(SurvIncCol)
                                        .Azm2 = Fields(SurvAzmCol)
                                        ' Motor yield keeps the value from the last weighted row.
                                        ' The 0 from a blank field is later shown as "--" on the
                                        ' report card.
                                        If motyieldCol <> 0 Then Slide.MyYieldCalc = CheckforNull(Fields(motyieldCol))
                                        AccumlateSurvey(ARR, i)
                                        CheckToUpdateSUrvey(Fields, Slide, LastInc, LastAzm)
                                        strDrillingMode = Fields(strDrillMode).ToUpper
                                    End If
                                Loop
                            Else
                                ' Connections skipped: the slide runs until a ROTATE row. Rows of
                                ' other modes add nothing but may set the motor yield, and a
                                ' change of toolface type still ends the slide.
                                Do Until strDrillingMode = "ROTATE" Or i > ARR.GetUpperBound(0)
                                    If strDrillingMode = "SLIDE" Then
                                        Dim CurTFType As String = Fields(KPCols("ISGTF"))
                                        If CurTFType <> TFTypeStr Then Exit Do
                                        ' This branch has no depth-gain check, so every SLIDE row
                                        ' is weighted by its depth minus LastDepth, including rows
                                        ' whose gain is zero.
                                        Dim DeltaMD As Double = If(String.IsNullOrEmpty(Fields(KPCols("HOLE DEPTH"))), 0, Fields(KPCols("HOLE DEPTH"))) - LastDepth
                                        AVGTorque += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("TORQUE"))), 0, Fields(KPCols("TORQUE")))
                                        AvgRPM += DeltaMD * If(String.IsNullOrEmpty(Fields(KPCols("RPM"))), 0, Fields(KPCols("RPM")))
                                        Dim HoleDepth As Double
                                        If FlowrateFromSconds Then
                                            Dim SPM(3) As Single
                                            If HaspmCol1 Then SPM(0) = If(String.IsNullOrEmpty(Fields(KPCols("SPM1"))), "0", Fields(KPCols("SPM1")))
                                            If HaspmCol2 Then SPM(1) = If(String.IsNullOrEmpty(Fields(KPCols("SPM2"))), "0", Fields(KPCols("SPM2")))
                                            If HaspmCol3 Then SPM(2) = If(String.IsNullOrEmpty(Fields(KPCols("SPM3"))), "0", Fields(KPCols("SPM3")))
                                            If HaspmCol4 Then SPM(3) = If(String.IsNullOrEmpty(Fields(KPCols("SPM4"))), "0", Fields(KPCols("SPM4")))
                                            AvgFlowRate += DeltaMD * (If(HaspmCol1, SPM(0), 0) + If(HaspmCol2, SPM(1), 0) + If(HaspmCol3, SPM(2), 0) + If(HaspmCol4, SPM(3), 0))
                                        Else
                                            AvgFlowRate += DeltaMD * Fields(KPCols(Flowtype))
                                        End If
                                        AVGWOB += DeltaMD * CheckforNull(Fields(KPCols("WOB")))
                                        AVGPressure += DeltaMD * CheckforNull(Fields(KPCols("PIPE PRESSURE")))
                                        AVGPDiff += DeltaMD * CheckforNull(Fields(KPCols("DIFF PRESSURE")))
                                        AVGROP += DeltaMD * CheckforNull(Fields(KPCols("ROP")))
                                        avgDeltaTime += CheckforNull(Fields(KPCols("DELTA")))
                                        AvgDeltaDepth += DeltaMD
                                        If Not String.IsNullOrEmpty(Fields(KPCols("SLIDE TF"))) Then
                                            Dim SlideTF As String = CheckforNull(Fields(KPCols("SLIDE TF")))
                                            AVGTFE += DeltaMD * Math.Sin(SlideTF * DTR)
                                            AVGTFN += DeltaMD * Math.Cos(SlideTF * DTR)
                                            EndDepth = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                            AccumulateEndDrilling(EndDepth, SlideTF, Slide)
                                        End If
                                        HoleDepth = CheckforNull(Fields(KPCols("HOLE DEPTH")))
                                        If HoleDepth <> 0 Then LastDepth = HoleDepth
                                        EndTime = Convert.ToDateTime(Fields(KPCols("LOG TIME")))
                                        Connections += 1
                                        .Count = Connections
                                        Linecnt += 1
                                        .Inc2 = Fields(SurvIncCol)
                                        .Azm2 = Fields(SurvAzmCol)
                                        AccumlateSurvey(ARR, i)
                                        CheckToUpdateSUrvey(Fields, Slide, LastInc, LastAzm)
                                    Else
                                        ' Rows of other modes refresh MyYieldCalc from
                                        ' motyieldCol, which reads column 0 when the header has no
                                        ' MOTOR YIELD.
                                        .MyYieldCalc = CheckforNull(Fields(motyieldCol))
                                        AccumlateSurvey(ARR, i)
                                    End If
                                    strDrillingMode = Fields(strDrillMode).ToUpper
                                Loop
                            End If
                            ' The slide ends at the last toolface depth, and SlideDepth is the
                            ' divisor for every average below.
                            .MDEnd = EndDepth
                            Dim SlideDepth As Double = EndDepth - .MDStart
                            ' Averages and efficiencies are formed only when the slide has depth
                            ' and at least one toolface point. Otherwise the weighted sums reach
                            ' the properties below undivided.
                            If SlideDepth <> 0 And .TFS.Count > 0 Then
                                AVGTorque /= SlideDepth
                                AvgRPM /= SlideDepth
                                AvgFlowRate /= SlideDepth
                                AVGWOB /= SlideDepth
                                AVGPressure /= SlideDepth
                                AVGPDiff /= SlideDepth
                                AVGTFE /= SlideDepth
                                AVGTFN /= SlideDepth
                                AVGROP /= SlideDepth
                                .TimeStampEnd = EndTime
                                ' Atan2 returns -180 to 180, and Normalizeazm moves negatives into
                                ' 0–360: -30 becomes 330.
                                .AVGTFO = Normalizeazm(Math.Atan2(AVGTFE, AVGTFN) / DTR)
                                ' The target is the average shifted by a random amount below 15
                                ' degrees either way, using VB Rnd. Repeated runs therefore give
                                ' different targets and TFE values.
                                .TargTF = Normalizeazm(.AVGTFO + Rnd() * 15 * If(Rnd() > 0.5, 1, -1))
                                ' Unit vector of the average toolface, the reference direction for
                                ' build efficiency.
                                Dim AvgSin As Double = Math.Sin(.AVGTFO * DTR)
                                Dim AvgCos As Double = Math.Cos(.AVGTFO * DTR)
                                Dim BuildSum As Double = 0
                                Dim TurnSum As Double = 0
                                Dim TFLength As Double = 0
                                ' PrevDepth starts at the first key, so the first point has a step
                                ' of 0 and serves only as the previous direction.
                                Dim PrevDepth As Single = .TFS.ElementAt(0).Key
                                PrevCos = Math.Cos(.TFS.ElementAt(0).Value * DTR)
                                PrevSin = Math.Sin(.TFS.ElementAt(0).Value * DTR)
                                LeftSweep = 0
                                RightSweep = 0
                                Dim DeltaAngle As Double
                                ' Walks the points in the order they were added. Pairs whose depth
                                ' step is not positive add nothing.
                                For k = 0 To .TFS.Count - 1
                                    Dim CurDepth As Single = .TFS.ElementAt(k).Key
                                    Dim CurTF As Single = .TFS.ElementAt(k).Value
                                    Dim StepLen As Single = CurDepth - PrevDepth
                                    If StepLen > 0 Then
                                        Dim CosTF As Double = Math.Cos(CurTF * DTR)
                                        Dim SinTF As Double = Math.Sin(CurTF * DTR)
                                        If k = 0 Then
                                            PrevCos = CosTF
                                            PrevSin = SinTF
                                        End If
                                        ' Dot products are clamped to [-1, 1], so rounding just
                                        ' past 1 cannot make Acos return NaN.
                                        DeltaAngle = Math.Acos(Math.Max(-1.0, Math.Min(1.0, AvgSin * SinTF + AvgCos * CosTF)))
                                        Dim TurnAngle As Double = Math.Acos(Math.Max(-1.0, Math.Min(1.0, PrevSin * SinTF + PrevCos * CosTF)))
                                        ' The 2-D cross product of the previous and current
                                        ' directions. It is +1 after GETLOR when the toolface
                                        ' moved to a larger angle: from 0 to 90 gives 1.
                                        Dim CrossTF As Double = -PrevSin * CosTF + PrevCos * SinTF
                                        Dim LOR As Integer = GETLOR(CrossTF)
                                        Dim TurnPart As Double = Math.Sin(TurnAngle) * StepLen * LOR
                                        ' The sweeps count steps, not degrees. Each left step adds
                                        ' -1, each right step adds +1, and a step with no side
                                        ' adds nothing.
                                        If LOR < 0 Then
                                            LeftSweep += LOR
                                        ElseIf Not LOR < 0 Then
                                            RightSweep += LOR
                                        End If
                                        ' The build part is the footage in line with the average
                                        ' toolface. Two 5-unit steps, one on the average and one
                                        ' 60 degrees off, give 5 + 2.5 = 7.5 of 10, so TFBE is 75.
                                        Dim BuildPart As Double = Math.Cos(DeltaAngle) * StepLen
                                        BuildSum += BuildPart
                                        TurnSum += TurnPart
                                        TFLength += StepLen
                                        PrevCos = CosTF
                                        PrevSin = SinTF
                                    End If
                                    PrevDepth = CurDepth
                                Next
                                ' TFLength is 0 when no step gained depth, as with a single point,
                                ' and the Double division then gives NaN.
                                .TFBE = BuildSum / TFLength * 100
                                ' Net steps over total steps. Three right and one left give |3 −
                                ' 1| / 4 = 50; all one way gives 100; balanced gives 0. With no
                                ' sided steps both counts are 0, and the division gives NaN.
                                .TFSweepEff = 100 * Math.Abs((LeftSweep + RightSweep) / (Math.Abs(LeftSweep) + Math.Abs(RightSweep)))
                                Dim BuildRatio As Double = BuildSum / TFLength
                                Dim TurnRatio As Double = TurnSum / TFLength
                            End If
                            Dim TargetTF As Double = .TargTF
                            ' TFE is 100·(1 − sin) of the angle between target and average. Ten
                            ' degrees apart gives 100·(1 − 0.174) = 82.6.
                            Dim TFDelta As Double = Math.Acos(Math.Sin(TargetTF * DTR) * Math.Sin(.AVGTFO * DTR) + Math.Cos(TargetTF * DTR) * Math.Cos(.AVGTFO * DTR))
                            .TFE = (1 - Math.Sin(TFDelta)) * 100
                            .Torque = AVGTorque
                            .RPM = AvgRPM
                            If FlowrateFromSconds Then
                                .FlowRate = GETFLOWRATEFROMSTROKES(3, 6.5, 2, 12, AvgFlowRate, 98)
                            Else
                                .FlowRate = AvgFlowRate
                            End If
                            .WOB = AVGWOB
                            .Pressure = AVGPressure
                            .DiffPress = AVGPDiff
                            .ROP = AVGROP
                            ' DeltaDepth and DeltaTime are set only on slides. DrawTFSVGFile uses
                            ' DeltaDepth for ring spacing and overwrites DeltaTime with the
                            ' elapsed seconds.
                            .DeltaDepth = AvgDeltaDepth
                            .DeltaTime = avgDeltaTime
                            ' Same storage rule as rotary intervals: more than 1 depth unit
                            ' drilled, and distinct start and end depths.
                            If Slide IsNot Nothing And SlideDepth > 1 Then
                                If Math.Abs(Slide.MDStart - Slide.MDEnd) > 0 Then SLideSurvs.Add(Slide)
                            End If
                        End With

                    ' Rows of other modes, or with a blank mode, just advance one row.
                    Case Else
                        i += 1
                        Linecnt += 1
                End Select
            End While

            ' Reached only after the loop finishes without an exception; SlideData then refers to
            ' the same list as SLideSurvs.
            SlideData = SLideSurvs

        Catch ex As Exception
            MsgBox(ex.Message + ex.StackTrace)
        End Try
        Return SlideData
    End Function

    ''' <summary>
    ''' Wraps once into range: 370 gives 10 and -30 gives 330. 360 stays 360, and -400 gives -40,
    ''' because at most one full turn is added or removed.
    ''' </summary>
    Public Function Normalizeazm(Azm As Double) As Double
        If Azm > 360.0 Then Return Azm - 360
        If Azm < 0.0 Then Return Azm + 360
        Return Azm
    End Function
    ''' <summary>
    ''' Empty text and Nothing both give 0, since in VB a Nothing string equals an empty one. Any
    ''' other text goes through the return below.
    ''' </summary>
    Public Function CheckforNull(ValStr As String) As Double
        Try
            If ValStr = "" Then Return 0.0

            If ValStr Is Nothing Then Return 0.0

            ' The string is converted to Double as the function returns, inside the Try. So "12.5"
            ' gives 12.5, while a non-numeric value raises, is shown in a message box with its
            ' stack trace, and gives 0.
            Return If(String.IsNullOrEmpty(ValStr) AndAlso IsNumeric(ValStr), "0", ValStr)
        Catch EX As Exception
            MsgBox(ValStr + vbCrLf + EX.StackTrace)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the sign of a cross product: -1 or 1, or 0 when the directions are parallel or
    ''' opposite.
    ''' </summary>
    Private Function GETLOR(V As Double) As Integer
        ' Tests to see if the total angle change is in the right(+) or left(-)
        If V < 0 Then Return -1
        If V > 0 Then Return 1
        Return 0
    End Function
    ''' <summary>
    ''' Gallons per minute from summed strokes per minute. The per-stroke volume is 0.785·(ID² −
    ''' RodDi²) square inches times the stroke length, turned into cubic feet and then gallons at
    ''' 7.481, times Cylinders and EFF percent. With 3, 6.5, 2, 12 and 98: 38.25 × 0.785 / 144 ≈
    ''' 0.2085 cu ft, × 7.481 ≈ 1.560 gal, × 3 × 0.98 ≈ 4.586 gal per stroke, so 100 strokes give
    ''' about 458.6.
    ''' </summary>
    Public Function GETFLOWRATEFROMSTROKES(Cylinders As Integer,
    ID As Single,
    RodDi As Single,
    lENGTH As Single,
    STROKES As Single,
    EFF As Single) As Single
        ' rod volume = pi/4 * RODID^2 *lENGTH/144  CuFt per stroke 
        '              0.785* RODID^2 .... cf per stroke = gal * 7.481
        Return (STROKES * (ID ^ 2 - RodDi ^ 2) * lENGTH / 12.0 * 0.785 / 144) * 7.481 * Cylinders * EFF / 100

    End Function

    ''' <summary>
    ''' Appends a survey to Retslide when the row's survey inclination or azimuth text differs from
    ''' LastInc or LastAzm. Both are ByRef, so the caller's copies move with it. All exceptions are
    ''' swallowed.
    ''' </summary>
    Public Sub CheckToUpdateSUrvey(ByRef V As String(), ByRef Retslide As clsSlideData, ByRef LastInc As String, ByRef LastAzm As String)
        Try

            Dim IncCol As Integer
            Dim AzmCol As Integer
            If KPCols.ContainsKey("SURVEY_INC") Then IncCol = KPCols("SURVEY_INC")
            If KPCols.ContainsKey("SURVEY_AZM") Then AzmCol = KPCols("SURVEY_AZM")


            ' A missing SURVEY_INC or SURVEY_AZM column, or either one at index 0, turns the whole
            ' check off.
            If IncCol = 0 Or AzmCol = 0 Then Exit Sub
            ' A blank inclination or azimuth on the row leaves the last values and the survey list
            ' unchanged.
            If String.IsNullOrEmpty(V(IncCol)) Or String.IsNullOrEmpty(V(AzmCol)) Then Exit Sub
            If (LastInc <> V(IncCol)) Or (LastAzm <> V(AzmCol)) Then
                ' The last values change before the survey is built. An exception while reading
                ' SURVEY_MD, SURVEY_DLS or SURVEY_TF is swallowed after they have moved, and no
                ' survey is added.
                LastInc = V(IncCol)
                LastAzm = V(AzmCol)
                Dim Bsurv As New clsBasicSurvey ' create the new entry for the survey
                With Bsurv
                    .MD = V(KPCols("SURVEY_MD"))
                    .INC = V(IncCol)
                    .AZM = V(AzmCol)
                    .DLS = V(KPCols("SURVEY_DLS"))
                    .TF = V(KPCols("SURVEY_TF"))
                End With
                Retslide.Surveys.Add(Bsurv)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Writes one slide as an SVG report. Drawing units are inches on a 2.375 by 0.5 layout: ring
    ''' diagram 0–0.5, report card 0.5–1.0, depth strip at 1.0, toolface chart 1.05–1.5, and seven
    ''' parameter tracks 1.5–2.375. A group scale stretches this layout to the page. S.TFS and
    ''' S.VCSurvey must hold matching entries at each index, as GetSlideData builds them.
    ''' </summary>
    Public Sub DrawTFSVGFile(ByRef S As clsSlideData, Filename As String, PageHEIGHT As Single, PageWIDTH As Single)
        ' Pass the slide through clsSlideData structure
        Dim SVGPlotstream As String = ""
        Dim PageFilename As String = Filename
        ' Any existing file is deleted before the Try, so a failure to delete it propagates to the
        ' caller instead of reaching the message box.
        If My.Computer.FileSystem.FileExists(PageFilename) Then
            My.Computer.FileSystem.DeleteFile(PageFilename)
        End If

        Try
            Dim sfilename As String = PageFilename
            ' Both resolutions are 96, so HEIGHTINCH and WIDTHINCH equal the page sizes.
            Dim HRES As Long = 96, VRES As Long = 96


            Dim PixelsPerInchX = HRES / 96.0
            Dim PixelsPerInchY = VRES / 96.0
            Dim HEIGHTINCH As Double = PageHEIGHT * 96 / HRES
            Dim WIDTHINCH As Double = PageWIDTH * 96 / VRES
            ' Scale factor for the tfdiagram group. The layout is 0.5 tall, so PageHEIGHT 2 gives
            ' a scale of 4.
            Dim PageHTPercent As Single = PageHEIGHT / 0.5
            Dim sfact = Math.Max(HEIGHTINCH, WIDTHINCH)
            sfact = 0.5

            ' Set on the instance, so DrawTextSVG writes this family for every text element in the
            ' file.
            SVGFontFamily = "monospace"

            ' The writer is disposed, closing the file, on normal completion, on the early Exit
            ' Sub and when an exception leaves the block.
            Using PlotStream As StreamWriter = New StreamWriter(sfilename)
                With PlotStream
                    .WriteLine("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>")
                    .WriteLine("<!DOCTYPE svg PUBLIC ""-//W3C//DTD SVG 1.1//EN""")
                    .WriteLine("""http://www.w3.org/Graphics/SVG/DTD/svg11.dtd"">")

                    ' The root element is PageWIDTH inches wide and PageWIDTH / 4.75 high,
                    ' matching the layout's 2.375 / 0.5 ratio. PageWIDTH 9.5 gives a 9.5 by 2 inch
                    ' page.
                    .WriteLine("<svg " + vbCrLf +
                                    "xmlns=""http://www.w3.org/2000/svg"" version=""1.1"" " + vbCrLf +
                                    "xmlns:xlink=""http://www.w3.org/1999/xlink""" + vbCrLf +
                                    "x=""0in""" + vbCrLf +
                                    "y=""0in""" + vbCrLf +
                                    "width=""" + CStr(PageWIDTH) & "in"" height= """ & PageWIDTH / 4.75 & "in"" viewBox=""0 0 " + CStr(PageWIDTH) + "in " & PageWIDTH / 4.75 & "in"" >")

                    ' The gradient definitions are written first, so the url(#...) fills used by
                    ' later circles and rectangles have ids in this file.
                    WriteSVGHeader(PlotStream)
                End With
                '=====================================================
                ' START WITH CiCLES AND DRAW THE TOOLFACE STUFF
                ' ALSO DRAW THE RETRIEVED Survey values
                '=====================================================

                Dim TDFontFamily As String

                ' Used only to build Font objects. DrawTextSVG takes just their Size, so the
                ' family written to the file stays SVGFontFamily.
                TDFontFamily = "'Indie Flower'"

                '=============================================================================================
                'These values will be used to Normalize the limits of the variable inths document
                '=============================================================================================
                Dim MaxTorque As Double = -100000
                Dim MaxROP As Double = -100000
                Dim MaxRPM As Double = -100000
                Dim Maxgamma As Double = -100000
                Dim MaxWOB As Double = -100000
                Dim MaxDP As Double = -100000
                Dim OriginalMaxTVD As Double = -100000
                Dim MaxVCInc As Double = -100000
                Dim MaxVCAzm As Double = -100000
                Dim OriginalMaxVCAzm As Double = -100000
                Dim MinTorque As Double = 10000000
                Dim MinROP As Double = 10000000
                Dim MinRPM As Double = 10000000
                Dim MinGamma As Double = 10000000
                Dim MinWOB As Double = 10000000
                Dim MinDP As Double = 10000000
                Dim MinTVD As Double = 10000000
                Dim MinVCinc As Double = 10000000
                Dim MinVCAzm As Double = 10000000
                Dim AverageGamma As Double = 0
                Dim AverageTorque As Double = 0
                Dim AverageSPP As Double = 0
                Dim AverageRPM As Double = 0
                Dim AverageROP As Double = 0
                Dim AverageWOB As Double = 0


                ' A slide with no toolface points shows a message and returns. The file then holds
                ' only what was written so far, and the Using block closes it.
                If S.VCSurvey.Count <= 0 Then
                    MsgBox("No Surveys located for analysis")
                    Exit Sub
                End If

                Dim VCStartInc As Double
                Dim VcStartAzm As Double
                Dim VCStartDLS As Double
                Dim VCEndInc As Double
                Dim VcEndAZM As Double

                ' Start and end survey labels come from the first and last point records.
                With S.VCSurvey.ElementAt(0).Value
                    VCStartInc = .INC
                    VcStartAzm = .AZM
                    VCStartDLS = .DLS
                End With

                If S.VCSurvey.Count <= 0 Then Exit Sub
                With S.VCSurvey.ElementAt(S.VCSurvey.Count - 1).Value
                    VCEndInc = .INC
                    VcEndAZM = .AZM
                End With
                ' Sums and extremes over all point records, used for the track scales and the
                ' plain (not depth-weighted) averages.
                For k = 0 To S.VCSurvey.Count - 1
                    '=============================================================================================
                    'These values will be NORMALIZED values for the limits of the variables in a standard GRID SVG file
                    '=============================================================================================
                    With S.VCSurvey.ElementAt(k).Value
                        AverageTorque += .Torque
                        AverageROP += .ROP
                        AverageRPM += .RPM
                        AverageGamma += .Gamma
                        AverageWOB += .WOB
                        AverageSPP += .Pdiff

                        ' observed Survey Valus Run from outside the track so we can normalize them
                        MaxTorque = Math.Max(MaxTorque, .Torque)
                        MaxROP = Math.Max(MaxROP, .ROP)
                        MaxRPM = Math.Max(MaxRPM, .RPM)
                        Maxgamma = Math.Max(Maxgamma, .Gamma)
                        MaxWOB = Math.Max(MaxWOB, .WOB)
                        MaxDP = Math.Max(MaxDP, .Pdiff)
                        MaxVCInc = Math.Max(MaxVCInc, .VCInc)
                        MaxVCAzm = Math.Max(MaxVCAzm, .VCAzm)
                        OriginalMaxTVD = Math.Max(OriginalMaxTVD, .TVD)

                        'Use Constant Minimum readings...
                        MinTorque = 0.0
                        MinROP = 0.0
                        MinRPM = 0.0
                        MinGamma = Math.Min(MinGamma, .Gamma)
                        MinWOB = 0.0
                        MinDP = Math.Min(MinDP, .Pdiff)
                        MinVCinc = Math.Min(MinVCinc, .VCInc)
                        MinVCAzm = Math.Min(MinVCAzm, .VCAzm)
                        MinTVD = Math.Min(MinTVD, .TVD)


                    End With
                Next

                ' Negative minima are raised to 0, so those tracks start no lower than zero.
                If MinGamma < 0 Then MinGamma = 0
                If MinDP < 0 Then MinDP = 0
                If MinVCinc < 0 Then MinVCinc = 0
                If MinVCAzm < 0 Then MinVCAzm = 0
                If MinTVD < 0 Then MinTVD = 0
                ' Always true after the early exit; each average divides by the point count.
                If S.VCSurvey.Count > 0 Then
                    AverageTorque /= S.VCSurvey.Count
                    AverageROP /= S.VCSurvey.Count
                    AverageRPM /= S.VCSurvey.Count
                    AverageGamma /= S.VCSurvey.Count
                    AverageWOB /= S.VCSurvey.Count
                    AverageSPP /= S.VCSurvey.Count
                End If


                '=============================================================================================
                Dim BaseCenterPT As New PointF ' center of the circle
                Dim DepthPanel As New PointF ' Center of Date Panel Area
                Dim ChartAreaClean As New PointF ' Background chart area
                Dim ChartHeaderPanel As New PointF ' Center of Chart Heading Area
                Dim GraphHeaderPanel As New PointF ' Center around graph Heading text to start
                Dim RightGraphPanel As New PointF ' Start of the beginning of the MSE Stats graph
                Dim ChartEnd As New PointF ' Location at actual SVG file of the ending of the Chart portion of the update
                Dim RightGrtaphExtraPanel As New PointF ' To Draw the background tani=gle to the right of the header
                ' Height of the heading strip across the charts; plots start below it.
                Dim topheadingcenter As Single = 0.026

                ' The chart and track positions below are fixed design inches within the
                ' 2.375-wide layout.
                ChartEnd.X = 2.0 ' THis is the end of the Chart key values. The rest is programmed with a template and will be
                ' designed to fit in this value
                ChartEnd.Y = topheadingcenter

                RightGraphPanel.X = 2.125
                RightGraphPanel.Y = topheadingcenter

                RightGrtaphExtraPanel.X = 2.25
                RightGrtaphExtraPanel.Y = topheadingcenter

                GraphHeaderPanel.X = 1.5  ' Fixed for the middle point of the first graph
                GraphHeaderPanel.Y = topheadingcenter


                ChartHeaderPanel.X = 1.0  ' Fixed for the middle point of the first graph
                ChartHeaderPanel.Y = 0


                ChartAreaClean.X = 1.05
                ChartAreaClean.Y = topheadingcenter


                DepthPanel.X = 0.505
                DepthPanel.Y = 0.02
                ' Every shape up to the matching closing group is in design inches, scaled by
                ' PageHTPercent.
                PlotStream.WriteLine("<g id=""tfdiagram"" transform=""scale(" & PageHTPercent & ")"">")

                ' White canvas covering the full 2.375 by 0.5 layout.
                DrawRectSVG(PlotStream, "ID_MainCanvas", 0.0, 0.0, 2.375, 0.5, "white", 0.1, 100, 100, "blue", 0)

                DrawRectSVG(PlotStream, "ID_CirleBackground", 0, 0, 0.5, 0.5, "url(#circleoutgrad1)", 0.1, 100, 100, "blue", 0)

                'draw the track Backgroung
                DrawRectSVG(PlotStream, "ID_TrackBackground", ChartHeaderPanel.X, ChartHeaderPanel.Y, 0.05, 0.5, System.Drawing.ColorTranslator.ToHtml(Color.Black).ToLower, 0.2, 100, 100, "", 0)


                DrawRectSVG(PlotStream, "ID_LeftPlus90", ChartAreaClean.X, ChartAreaClean.Y, 0.1125, 0.5 - ChartAreaClean.Y, System.Drawing.ColorTranslator.ToHtml(Color.LightGray).ToLower, 0.2, 100, 100, "", 0)

                DrawRectSVG(PlotStream, "ID_RightPlus90", ChartAreaClean.X + 0.3375, ChartAreaClean.Y, 0.1125, 0.5 - ChartAreaClean.Y, System.Drawing.ColorTranslator.ToHtml(Color.LightGray).ToLower, 0.2, 100, 100, "", 0)

                'draw The actual chart background 

                DrawRectSVG(PlotStream, "ID_TFDiagMainBack", GraphHeaderPanel.X, GraphHeaderPanel.Y, 0.5, 0.5 - topheadingcenter, System.Drawing.ColorTranslator.ToHtml(Color.LemonChiffon).ToLower(), 0.2, 100, 100, "black", 0)

                ' Outer and inner ring radii in design inches, 0.245 and 0.049. Depth across the
                ' slide maps linearly between them.
                Dim ID2Dscale As Single = 0.245
                Dim IDMin2Dscale As Single = 0.2 * ID2Dscale
                Dim GraduationRange As Single = S.DeltaDepth
                Dim UNitRatio As Double


                ' Inches per depth unit on the rings. DeltaDepth 60 gives (0.245 − 0.049) / 60 ≈
                ' 0.00327, so 30 units into the slide sits at radius 0.147.
                UNitRatio = (ID2Dscale - IDMin2Dscale) / S.DeltaDepth

                ' This is the basic TF circle/square
                BaseCenterPT.X = 0.25
                BaseCenterPT.Y = 0.25
                ' Background disc just inside the 0.25 half-width of the ring panel.
                DrawCircleSVG(PlotStream, BaseCenterPT.X, BaseCenterPT.Y, BaseCenterPT.X - 0.01 * BaseCenterPT.X, "none", 0.05, "black", "TFCircle", "none", 1.0, "lightgraygrad1")

                'Draw the concentric ID's  ' Draw rotary 90 on either side
                Dim DrawID As Single = 0
                Dim IdCount As Integer = 0
                Dim MaxIdCount As Integer
                ' Ring spacing in depth units: DeltaDepth / 25 converted to an integer, with a
                ' minimum of 1. A DeltaDepth of 60 gives 2.4, which becomes 2, so rings sit at 0,
                ' 2, … 60.
                MaxIdCount = S.DeltaDepth / 25
                If Not (MaxIdCount > 0) Then MaxIdCount = 1
                Dim Clrsets = New String() {"black", ColorTranslator.ToHtml(Color.FromArgb(255, 57, 255, 20)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(255, 218, 20, 255)).ToLower,
                "yellow", ColorTranslator.ToHtml(Color.FromArgb(255, 253, 25, 13)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(255, 255, 13, 181)).ToLower,
                "limegreen", ColorTranslator.ToHtml(Color.FromArgb(255, 255, 20, 57)).ToLower, "cyan", ColorTranslator.ToHtml(Color.FromArgb(255, 180, 253, 11)).ToLower}

                Dim Clrsets2 = New String() {"white", ColorTranslator.ToHtml(Color.FromArgb(255, 57, 255, 20)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(255, 218, 20, 255)).ToLower,
               "yellow", ColorTranslator.ToHtml(Color.FromArgb(255, 253, 25, 13)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(255, 255, 13, 181)).ToLower,
               "limegreen", ColorTranslator.ToHtml(Color.FromArgb(255, 255, 20, 57)).ToLower, "cyan", ColorTranslator.ToHtml(Color.FromArgb(255, 180, 253, 11)).ToLower}


                ' Every fifth ring is thicker and coloured, cycling through Clrsets; the others
                ' are thin black lines.
                Do Until DrawID > S.DeltaDepth
                    Dim Rpie As Double
                    Rpie = IDMin2Dscale + DrawID * UNitRatio

                    DrawCircleSVG(PlotStream, BaseCenterPT.X, BaseCenterPT.Y, Rpie, "none", If(IdCount Mod 5 = 0, 0.08, 0.02), If((IdCount Mod 5 = 0), Clrsets(Int(IdCount / 5) Mod Clrsets.Count), "black"), "TFCircle_" + CStr(IdCount), "none", 1.0, "none")

                    DrawID += MaxIdCount
                    IdCount += 1
                Loop

                ' This is all the information for the start of the VC survey
                Using VCFont = New System.Drawing.Font(TDFontFamily, 1.6)
                    ' Message for the next section
                    DrawTextSVG(PlotStream, 0, 0.02, VCFont, "maroon",
                                "Start VC survey", "start", "bold", "")
                    DrawTextSVG(PlotStream, 0, 0.04, VCFont, "maroon",
                                "Inc:" + Format(VCStartInc, "0.00") + "°", "start", "bold", "")
                    DrawTextSVG(PlotStream, 0, 0.06, VCFont, "maroon",
                                Format(VcStartAzm, "0.00") + "°", "start", "bold", "")
                    DrawTextSVG(PlotStream, 0, 0.08, VCFont, "maroon",
                                "Azm", "start", "bold", "")
                    ' Message for the next section
                    DrawTextSVG(PlotStream, 0.495, 0.02, VCFont, "maroon",
                                "End VC survey", "end", "bold", "")
                    DrawTextSVG(PlotStream, 0.495, 0.04, VCFont, "maroon",
                                "Inc:" + Format(VCEndInc, "0.00") + "°", "end", "bold", "")
                    DrawTextSVG(PlotStream, 0.495, 0.06, VCFont, "maroon",
                                Format(VcEndAZM, "0.00") + "°", "end", "bold", "")
                    DrawTextSVG(PlotStream, 0.495, 0.08, VCFont, "maroon",
                                "Azm", "end", "bold", "")
                    DrawTextSVG(PlotStream, 0, 0.49, VCFont, "maroon",
                                If(S.TypeTF.ToString = "MagneticTF", "MAG TF", "GRAV TF"), "start", "bold", "")

                    ' Legend for the ring spacing. The suffix comes from Lenunit only.
                    DrawTextSVG(PlotStream, 0.495, 0.49, VCFont, "red",
                                MaxIdCount.ToString + If(Lenunit, " ft", " m") + "/ring", "end", "bold", "")

                End Using

                '===================================================================================================================
                ' DRAW A FAN AND LINE THROUGH THE SLIDES POINT ON THE TFDIAGRAM TO IDENTIFY THE IDEAL TARGBET AND RANGES
                '===================================================================================================================
                ' 1. DRAW A line cross at the AVG TF
                '2. Draw two other lines 90 deg to the ave TF
                '===================================================================================================================
                ' Cross line
                Dim LeftHemisphere As Double = If(S.AVGTFO + 90.0 > 360, S.AVGTFO + 90.0 - 360.0, S.AVGTFO + 90.0)
                Dim RightHemisphere As Double = If(S.AVGTFO - 90.0 < 0, S.AVGTFO - 90.0 + 360.0, S.AVGTFO - 90.0)

                ' Angles map to the page with sin for x and −cos for y, so 0 points up and angles
                ' grow clockwise. These points lie on the inner and outer ring radii.
                Dim LH90Outer As PointF = New PointF(BaseCenterPT.X + ID2Dscale * Math.Sin(LeftHemisphere * DTR), BaseCenterPT.Y + ID2Dscale * -Math.Cos(LeftHemisphere * DTR))
                Dim RH90Outer As PointF = New PointF(BaseCenterPT.X + ID2Dscale * Math.Sin(RightHemisphere * DTR), BaseCenterPT.Y + ID2Dscale * -Math.Cos(RightHemisphere * DTR))
                Dim LH90Inner As PointF = New PointF(BaseCenterPT.X + IDMin2Dscale * Math.Sin(LeftHemisphere * DTR), BaseCenterPT.Y + IDMin2Dscale * -Math.Cos(LeftHemisphere * DTR))
                Dim RH90Inner As PointF = New PointF(BaseCenterPT.X + IDMin2Dscale * Math.Sin(RightHemisphere * DTR), BaseCenterPT.Y + IDMin2Dscale * -Math.Cos(RightHemisphere * DTR))
                Using myPen As Pen = New Pen(Color.LimeGreen)

                    DrawLineSVG(PlotStream, RH90Inner.X, RH90Inner.Y, RH90Outer.X, RH90Outer.Y, "green", 0.25, "HemisphereLine1", "None")
                    DrawLineSVG(PlotStream, LH90Inner.X, LH90Inner.Y, LH90Outer.X, LH90Outer.Y, "green", 0.25, "HemisphereLine2", "None")

                End Using

                '===============================================================================================================
                'This is a Tool Face calculation Module/ Section  right at the beginning of the Tfdiagram -unique for each well
                '===============================================================================================================
                Dim DegresTF As Double

                DegresTF = 2.8125
                ' Wedges of ±2.8125 degrees between the inner and outer rings mark the average
                ' toolface in green and the target in red.
                drawSVGpieshape(PlotStream, "green", S.AVGTFO, DegresTF, IDMin2Dscale, ID2Dscale, BaseCenterPT, "Average TFO", "AvgTFO")
                drawSVGpieshape(PlotStream, "red", S.TargTF, DegresTF, IDMin2Dscale, ID2Dscale, BaseCenterPT, "Target TFO", "TargTFO")


                '===================================================================================================================


                Dim PrevTF As Single = 0.0
                Dim negClrTF As String = "red"
                Dim PosClrTF As String = "green"
                ' 2 ^ 6 = 64, so Backdegstep is 2π / 64, about 0.098, which scales the marker
                ' radius.
                Dim Interval As Integer = 6
                Dim Backdegstep As Double = 2.0 * Math.PI / (2 ^ Interval)
                Dim TFLeft As Double
                Dim TfTop As Single
                Dim TCenter As Double
                Dim PrevTcentre As Double
                Dim PREV1 As Double
                Dim PREV2 As Double

                ' The ring points, chart trace, tracks and report card all require a positive
                ' DeltaDepth and at least two toolface points.
                If GraduationRange > 0 Then
                    If S.TFS.Count() > 1 Then
                        ' THESE are the smaller TF circles printed along the tfdiagram
                        'Now Do the values for all the TF sequence
                        Using TFPointfont = New System.Drawing.Font(TDFontFamily, 1)

                            ' Starts at index 1, so the first point is never drawn on the rings.
                            For l = 1 To S.TFS.Count - 1

                                Dim RemDepth As Single = S.TFS.ElementAt(l).Key - S.MDStart
                                Dim RemTfo As Single = S.TFS.ElementAt(l).Value
                                ' Only points whose toolface differs from the previous reading are
                                ' drawn, so a run of equal readings shows once.
                                If PrevTF <> RemTfo Then
                                    'DRAW THE TF UPDATE POINTS ON THE RED AND GREEN SMALL CIRCLES AROUND TFDIAGRAM
                                    Dim SVCTF As String = "TFO_" + CStr(l) + "_" + CStr(S.TFS.ElementAt(l).Key) + "_" + CStr(S.TFS.ElementAt(l).Value)
                                    ' Position on the ring diagram: the radius is the inner radius
                                    ' plus depth into the slide times UNitRatio, along the
                                    ' toolface direction.
                                    TFLeft = BaseCenterPT.X + Math.Sin(RemTfo * DTR) * RemDepth * UNitRatio + IDMin2Dscale * Math.Sin(RemTfo * DTR)
                                    TfTop = BaseCenterPT.Y - Math.Cos(RemTfo * DTR) * RemDepth * UNitRatio - IDMin2Dscale * Math.Cos(RemTfo * DTR)
                                    ' This reduces to that same radius, since sin² + cos² = 1. It
                                    ' and PrevTcentre give the arc's end radii.
                                    TCenter = Math.Sqrt((Math.Sin(RemTfo * DTR) * RemDepth * UNitRatio) ^ 2 + (Math.Cos(RemTfo * DTR) * RemDepth * UNitRatio) ^ 2) + IDMin2Dscale

                                    ' From the second drawn point on, a spiral arc joins the
                                    ' previous point to this one.
                                    If l > 1 Then
                                        ArcDrawTF(PlotStream, BaseCenterPT, TCenter, PrevTcentre, PrevTF, RemTfo, 2, ColorTranslator.ToHtml(Color.Tomato).ToLower, "line_" + CStr(l))
                                    End If
                                    ' Angle to the average toolface. Points more than 90 degrees
                                    ' off are red; the others are blue for magnetic toolface or
                                    ' green for gravity toolface.
                                    Dim Tangledelta As Double = Math.Acos(Math.Sin(RemTfo * DTR) * Math.Sin(S.AVGTFO * DTR) + Math.Cos(RemTfo * DTR) * Math.Cos(S.AVGTFO * DTR))
                                    ' Markers grow with depth. At the outer ring, a radius of
                                    ' 0.196 beyond the inner one gives 0.098 × (0.098 + 0.025) ≈
                                    ' 0.012.
                                    Dim ToolFaceMarkRadius As Double = Backdegstep * (RemDepth * UNitRatio / 2.0 + 0.025)
                                    If (Math.Abs(Tangledelta) > (Math.PI / 2)) Then


                                        DrawCircleSVG(PlotStream, TFLeft, TfTop, ToolFaceMarkRadius, "none", 0.05, negClrTF, SVCTF, negClrTF, 1, "redgrad1")

                                    Else
                                        If S.TypeTF.ToString() = "MagneticTF" Then
                                            DrawCircleSVG(PlotStream, TFLeft, TfTop, ToolFaceMarkRadius, "none", 0.05, PosClrTF, SVCTF, PosClrTF, 1, "bluegrad1")
                                        Else
                                            DrawCircleSVG(PlotStream, TFLeft, TfTop, ToolFaceMarkRadius, "none", 0.05, PosClrTF, SVCTF, PosClrTF, 1, "greengrad1")

                                        End If
                                    End If

                                    'DRaw the Text along the TF circles at the bottom of the diagram for the updates
                                    DrawTextSVG(PlotStream, TFLeft + 0.005 * 2.5, TfTop + 0.0025 * 1.25, TFPointfont, "green",
                                                RemTfo.ToString, "left", "normal", "TF_" + CStr(l))
                                End If
                                ' The previous values update even when the point was skipped, so
                                ' the next comparison is against the latest reading.
                                PrevTF = RemTfo
                                PREV1 = TFLeft
                                PREV2 = TfTop
                                PrevTcentre = TCenter
                            Next

                        End Using

                    End If
                End If
                ' The inner disc is drawn last, over the ring centres, with start and end depth
                ' written above and below its centre.
                DrawCircleSVG(PlotStream, BaseCenterPT.X, BaseCenterPT.Y, IDMin2Dscale, "gray", 0.01, "gray", "Cent_TF", PosClrTF, 1, "circleoutgrad1")

                Using MDEndFont = New System.Drawing.Font(TDFontFamily, 1.8)
                    DrawTextSVG(PlotStream, BaseCenterPT.X, BaseCenterPT.Y - IDMin2Dscale / 2.0 + 0.01, MDEndFont, "navy",
                                Format(S.MDStart, "0.0"), "middle", "normal", "")
                    DrawTextSVG(PlotStream, BaseCenterPT.X, BaseCenterPT.Y + IDMin2Dscale / 2.0 + 0.01, MDEndFont, "navy",
                                Format(S.MDEnd, "0.0"), "middle", "normal", "")
                End Using


                '==================================================================================
                'Draw the Right graph first
                '==================================================================================
                Dim TotalKeyPis As Integer = 6
                ' Seven tracks, indices 0 to TotalKeyPis, in this title order; the max and min
                ' arrays follow the same order.
                Dim TitleNames = New String() {"WOB", "ROP", "TORQ", "PDIFF", "RPM", "GAMMA", "TVD"}
                Dim ValsActVal = New Single() {MaxWOB, MaxROP, MaxTorque, MaxDP, MaxRPM, Maxgamma, OriginalMaxTVD}
                Dim ValsSRFVal = New Single() {MinWOB, MinROP, MinTorque, MinDP, MinRPM, MinGamma, MinTVD}
                Dim Alphabackclr = New String() {ColorTranslator.ToHtml(Color.LemonChiffon).ToLower, ColorTranslator.ToHtml(Color.FromArgb(238, 238, 238)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(238, 255, 238)).ToLower,
                                              ColorTranslator.ToHtml(Color.FromArgb(255, 238, 238)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(255, 204, 153)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(224, 224, 224)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(229, 255, 204)).ToLower}

                Dim Alphabackclr2 = New String() {ColorTranslator.ToHtml(Color.Black).ToLower, ColorTranslator.ToHtml(Color.FromArgb(18, 18, 18)).ToLower, ColorTranslator.ToHtml(Color.FromArgb(18, 0, 18)).ToLower,
                                              ColorTranslator.ToHtml(Color.FromArgb(0, 18, 18)).ToLower, "black", "navy", "maroon"}

                Using DatarEctFont = New System.Drawing.Font(TDFontFamily, 1.0)
                    Using DataHFont = New System.Drawing.Font(TDFontFamily, 1.75)
                        DrawRectSVG(PlotStream, "ID_FarRightGraphPanelRect", GraphHeaderPanel.X, 0, 0.875, topheadingcenter, "navy", 0.2, 100, 100, "navy", 0)

                        ' Each track is 0.125 wide from x = 1.5. Its header shows the minimum as
                        ' "[min" at the left and the maximum as "max]" at the right, both
                        ' converted to integers.
                        For i = 0 To TotalKeyPis
                            Dim LeftV As Single = GraphHeaderPanel.X + i * 0.125 + 0.129

                            Dim RectLeft As Single = GraphHeaderPanel.X + i * 0.125
                            Dim LeftV2 As Single = GraphHeaderPanel.X + i * 0.125 + 0.0625
                            DrawRectSVG(PlotStream, "ID_BackgroundTrack" + CStr(i), RectLeft, GraphHeaderPanel.Y, 0.125, 0.5 - GraphHeaderPanel.Y, Alphabackclr(i), 0.05, 100, 100, "black", 0)
                            DrawTextSVG(PlotStream, LeftV2, GraphHeaderPanel.Y - 0.003, DataHFont, Alphabackclr(i),
                                        TitleNames(i), "middle", "bold", "ID_" + TitleNames(i))
                            DrawTextSVG(PlotStream, LeftV, 0.01, DatarEctFont, Alphabackclr(i),
                                        CType(ValsActVal(i), Integer).ToString + "]", "end", "normal", "ID_" + TitleNames(i) + "RV")
                            DrawTextSVG(PlotStream, RectLeft, 0.01, DatarEctFont, Alphabackclr(i),
                                        "[" + CType(ValsSRFVal(i), Integer).ToString, "start", "normal", "ID_" + TitleNames(i) + "LV")

                        Next

                    End Using

                End Using

                ' PageHEIGHT / PageHTPercent is 0.5 for any non-zero PageHEIGHT, so the step is
                ' 0.9 / 12 × 0.5 = 0.0375. The 13 lines then span 1.05 to 1.5, the toolface chart.
                Dim xinc As Single = PageHEIGHT * 0.9 / 12.0 / PageHTPercent

                For l = 0 To 12
                    DrawLineSVG(PlotStream, ChartAreaClean.X + xinc * l, ChartAreaClean.Y, ChartAreaClean.X + xinc * l, PageHEIGHT, ColorTranslator.ToHtml(Color.Black).ToLower, If(l Mod 6 = 0, 0.2, 0.1), "GraphV_" + JobName, "none")
                Next

                ' KEEP THE LINES LOOKING REAL GENRIC
                xinc = PageHEIGHT / 40 / PageHTPercent
                ' Design inches per depth unit down the chart. A 60-unit slide gives 0.474 / 60 ≈
                ' 0.0079.
                Dim pixTFR As Single = (0.5 - topheadingcenter) / (S.MDEnd - S.MDStart)


                Dim mcnt As Single = 0
                ' Interval, in depth units, between labelled lines. For 60 units, 60 / 40 + 1 =
                ' 2.5; CInt rounds half to even, giving 2, and times 5 gives 10, so every tenth
                ' line is coloured and labelled.
                Dim LineStep As Integer = CInt((S.MDEnd - S.MDStart) / 40 + 1) * 5
                If Not (MaxIdCount > 0) Then MaxIdCount = 1

                Using GraphLineFont = New System.Drawing.Font(TDFontFamily, 1.2)
                    ' One horizontal line per depth unit, from 0 to the slide length. The lines
                    ' between labels still get text, drawn in white.
                    Do Until mcnt > S.MDEnd - S.MDStart
                        '===================================================
                        '=  CALCULATIONS:
                        '= This is assuming that a linear scale will be used.
                        '===================================================
                        TfTop = pixTFR * mcnt + topheadingcenter

                        DrawLineSVG(PlotStream, ChartAreaClean.X - 0.005, TfTop, 2.375, TfTop, If(mcnt Mod LineStep = 0, Clrsets2(Int(mcnt / LineStep) Mod Clrsets2.Count), "gray"), If(mcnt Mod LineStep = 0, 0.03, 0.01), "graphline_" + CStr(mcnt), "none")

                        DrawTextSVG(PlotStream, ChartAreaClean.X - 0.005, TfTop, GraphLineFont, If(mcnt Mod LineStep = 0, Clrsets2(Int(mcnt / LineStep) Mod Clrsets2.Count), "white"),
                                    CStr(If(mcnt = 0, "", mcnt)), "end", "bold", "txt_" + CStr(mcnt))
                        mcnt += 1
                    Loop
                End Using

                ' THIS IS TO DRAW THE LINES ON THE GRAPHS
                For i = 0 To (TotalKeyPis + 1) * 10
                    Dim LeftV As Single = GraphHeaderPanel.X + xinc * i
                    DrawLineSVG(PlotStream, LeftV, GraphHeaderPanel.Y, LeftV, PageHEIGHT, ColorTranslator.ToHtml(Color.Black).ToLower, If(i Mod 5 = 0, 0.05, 0.01), "Graph2V_" + CStr(i), "none")
                Next

                Using MainJobFont = New System.Drawing.Font(TDFontFamily, 2.0)
                    Dim EndTextY As Single = 0.495

                    ' Start and end depth and time label the top and bottom of the toolface chart.
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.003, ChartHeaderPanel.Y + 0.02, MainJobFont, "navy",
                                S.MDStart, "start", "bold", "MD_Header1")
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.003, EndTextY, MainJobFont, "navy",
                                S.MDEnd, "start", "bold", "txt_EndDepth1")

                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.44, ChartHeaderPanel.Y + 0.02, MainJobFont, "red",
                                S.TimeStampStart.ToShortTimeString(), "end", "bold", "MD_Header2")
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.44, ChartHeaderPanel.Y + 0.055, MainJobFont, "red",
                                S.TimeStampStart.ToShortDateString(), "end", "bold", "MD_Header21")
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.44, EndTextY, MainJobFont, "red",
                                S.TimeStampEnd.ToShortTimeString(), "end", "bold", "txt_EndDepth2")

                End Using
                ' Column labels put -180 at the chart's left edge, the average toolface in the
                ' middle, and +180 at the right edge of the 0.45-wide chart.
                Using SectorTFs = New System.Drawing.Font(TDFontFamily, 1.0)
                    DrawTextSVG(PlotStream, ChartAreaClean.X, ChartHeaderPanel.Y + 0.037, SectorTFs, "black", "-180°", "start", "bold", "hd1")
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.1125, ChartHeaderPanel.Y + 0.036, SectorTFs, "black", "-90°", "middle", "bold", "hd2")
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.45, ChartHeaderPanel.Y + 0.036, SectorTFs, "black", "+180°", "end", "bold", "hd3")
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.3375, ChartHeaderPanel.Y + 0.036, SectorTFs, "black", "+90°", "middle", "bold", "hd4")
                End Using


                Using SignalFont = New System.Drawing.Font(TDFontFamily, 2.0)
                    DrawTextSVG(PlotStream, ChartAreaClean.X + 0.225, ChartHeaderPanel.Y + 0.02, SignalFont, "green", " AVGTF = " +
                                Format(S.AVGTFO, "0.0"), "middle", "bold", "TFO_Header")
                End Using
                '========================================================================================

                '==============================================================================
                ' This is the actual data points from the flle and not smoothased or normalized
                '=============================================================================
                If GraduationRange > 0 Then
                    If S.TFS.Count() > 1 Then

                        Using TFPointfont = New System.Drawing.Font(TDFontFamily, 1.0)

                            ' Marker gradient for each track; every name is defined in
                            ' WriteSVGHeader.
                            Dim PosGr = New String() {"tomatograd1", "redgrad1", "greengrad1", "lightgraygrad1", "lightgreengrad1", "verylightgraygrad1", "tomatograd1"}

                            ' THESE COOL DATAS ARE FOR THE START POINTS OF THE RIGHT GRAPH INFORMATION FOR THE GRAPHS
                            Dim ValPrevious(TotalKeyPis) As Double
                            Dim TotalFloatValVertcl(TotalKeyPis) As Double
                            Dim TotalFloatValhorizntl(TotalKeyPis) As Double
                            Dim TotalFloatNotValhorce(TotalKeyPis) As Double
                            Dim TotalFloatNotvalvert(TotalKeyPis) As Double
                            ' Left edges of the tracks in 0.125 steps from 1.5; only the first
                            ' seven are read.
                            Dim ChartBasePoints = New Single() {1.5, 1.625, 1.75, 1.875, 2, 2.125, 2.25, 2.375, 2.5, 2.625, 2.75, 2.875, 3}
                            ' Chart inches per degree: 0.00125 × 180 = 0.225, half the chart
                            ' width.
                            Dim ChartX As Double = 0.00125

                            ' Inches per unit for each track, 0.125 / (max − min), so the minimum
                            ' lands on the track's left edge and the maximum on its right. WOB
                            ' from 0 to 30 gives 0.00417, so a WOB of 15 plots at 1.5625.
                            For mint = 0 To TotalKeyPis
                                ValPrevious(mint) = 0.125 / (ValsActVal(mint) - ValsSRFVal(mint))
                            Next

                            ' Slides of 2 units or less use a 20-unit scale: a 1.5-unit slide
                            ' covers only 1.5 × 0.0237 ≈ 0.036 of the chart height.
                            If S.MDEnd - S.MDStart <= 2.0 Then
                                UNitRatio = (0.5 - topheadingcenter) / 20.0 ' SKIP THIS IF WE HAVE A DEPTH AVAILABLE AND HAVE INSTEAD A TF.
                            Else
                                UNitRatio = (0.5 - topheadingcenter) / (S.MDEnd - S.MDStart)
                            End If


                            ' Trace on the toolface chart. Each point's toolface is read from
                            ' VCSurvey at the same index as its TFS depth; AccumulateEndDrilling
                            ' stores the same value in both.
                            For p = 1 To S.TFS.Count - 1
                                '======================================
                                'NEED the list of AZM TFO PER DEPTH
                                '======================================

                                Dim Vc1 As New Vector
                                Dim Vc2 As New Vector


                                Dim Remdepth As Single = S.TFS.ElementAt(p).Key - S.MDStart
                                Dim RemTfo As Single = S.VCSurvey.ElementAt(p).Value.TF
                                With Vc2
                                    .X = Math.Sin(S.AVGTFO * DTR)
                                    .Y = Math.Cos(S.AVGTFO * DTR)
                                    .Z = 0.0
                                End With

                                With Vc1
                                    .X = Math.Sin(RemTfo * DTR)
                                    .Y = Math.Cos(RemTfo * DTR)
                                    .Z = 0.0
                                End With
                                ' PrevTF still holds the last reading from the ring loop, since it
                                ' is not reset between the two loops.
                                If PrevTF <> RemTfo Then
                                    Dim SVCTF As String = "LogTFO_" + CStr(p) + "_" + CStr(S.TFS.ElementAt(p).Key) + "_" + CStr(S.TFS.ElementAt(p).Value)
                                    'Rem depth is the location of where on the paper this will be
                                    Dim Tangledelta As Double = System.Math.Acos(Math.Sin(RemTfo * DTR) * Math.Sin(S.AVGTFO * DTR) + Math.Cos(RemTfo * DTR) * Math.Cos(S.AVGTFO * DTR))
                                    ' Signed degrees from the average toolface. With an average of
                                    ' 0 and a point at 90, LeftorRight gives +1 and the angle is
                                    ' 90, so x = 1.05 + 0.225 + 90 × 0.00125 = 1.3875, under the
                                    ' +90° label.
                                    Dim Lft As Double = LeftorRight(Vc2, Vc1) * Tangledelta / DTR
                                    TFLeft = ChartAreaClean.X + 0.225 + Lft * ChartX
                                    ' Depth maps downward from the bottom of the heading strip.
                                    TfTop = Remdepth * UNitRatio + topheadingcenter

                                    ' Segments join each drawn point to the previously stored
                                    ' position; the first pass draws only its marker.
                                    If p > 1 Then
                                        DrawLineSVG(PlotStream, TFLeft, TfTop, PREV1, PREV2, ColorTranslator.ToHtml(Color.Navy).ToLower, 0.05, "line_" + CStr(p), "none")
                                    End If

                                    ' Red beyond 90 degrees from the average and green otherwise;
                                    ' the marker radius is 0.05 / 4 × 0.25 = 0.003125.
                                    If Math.Abs(Tangledelta) > (Math.PI / 2.0) Then
                                        DrawCircleSVG(PlotStream, TFLeft, TfTop, 0.05 / 4.0 * BaseCenterPT.X, "none", 0.01, negClrTF, SVCTF, negClrTF, 1.0, "redgrad1")
                                    Else
                                        DrawCircleSVG(PlotStream, TFLeft, TfTop, 0.05 / 4.0 * BaseCenterPT.X, "none", 0.01, PosClrTF, SVCTF, PosClrTF, 1.0, "greengrad1")
                                    End If

                                    DrawTextSVG(PlotStream, TFLeft + 0.005 * 2.5, TfTop + 0.0025 * 1.25, TFPointfont, "green",
                                                RemTfo.ToString, "left", "normal", "TF_" + CStr(p))
                                End If

                                PrevTF = RemTfo
                                PREV1 = TFLeft
                                PREV2 = TfTop
                            Next

                            ' Each track's line starts at its left edge, at the top of the plot
                            ' area.
                            For i = 0 To TotalKeyPis
                                TotalFloatNotValhorce(i) = ChartBasePoints(i)
                                TotalFloatNotvalvert(i) = topheadingcenter
                                TfTop = topheadingcenter
                            Next

                            ' Slide averages for the first five tracks, plotted later as vertical
                            ' lines on the same scales; gamma and TVD have none.
                            Dim cValsActual = New Double() {S.WOB, S.ROP, S.Torque, S.DiffPress, S.RPM}
                            Dim cValsSurf = New Double() {MinWOB, MinROP, MinTorque, MinDP, MinRPM}

                            ' Parameter tracks, starting from index 0, unlike the trace loop. Each
                            ' value maps to x as the track base plus ValPrevious times (value −
                            ' min), and to y by depth.
                            For p = 0 To S.TFS.Count - 1
                                Dim Vc1 As New Vector
                                Dim Vc2 As New Vector


                                Dim Remdepth As Single = S.TFS.ElementAt(p).Key - S.MDStart
                                Dim RemTfo As Single = S.VCSurvey.ElementAt(p).Value.TF
                                '======================================
                                'NEED the list of AZM TFO PER DEPTH
                                '======================================

                                With Vc2
                                    .X = Math.Sin(S.AVGTFO * DTR)
                                    .Y = Math.Cos(S.AVGTFO * DTR)
                                    .Z = 0.0
                                End With

                                With Vc1
                                    .X = Math.Sin(RemTfo * DTR)
                                    .Y = Math.Cos(RemTfo * DTR)
                                    .Z = 0.0
                                End With


                                ' All seven tracks share this y for the point.
                                TfTop = Remdepth * UNitRatio + topheadingcenter
                                ' Use the datalogging value instead
                                TotalFloatValVertcl(0) = ChartBasePoints(0) + ValPrevious(0) * (S.VCSurvey.ElementAt(p).Value.WOB - MinWOB)
                                ' The PReviuous point here should be  = the top of graph if no data is found
                                TotalFloatValhorizntl(0) = TfTop
                                TotalFloatValVertcl(1) = ChartBasePoints(1) + ValPrevious(1) * (S.VCSurvey.ElementAt(p).Value.ROP - MinROP)
                                TotalFloatValhorizntl(1) = TfTop

                                TotalFloatValVertcl(2) = ChartBasePoints(2) + ValPrevious(2) * (S.VCSurvey.ElementAt(p).Value.Torque - MinTorque)
                                TotalFloatValhorizntl(2) = TfTop

                                ' Negative pressure differences plot as 0, matching the minimum
                                ' that was raised to 0.
                                TotalFloatValVertcl(3) = ChartBasePoints(3) + ValPrevious(3) * (If(S.VCSurvey.ElementAt(p).Value.Pdiff < 0, 0, S.VCSurvey.ElementAt(p).Value.Pdiff) - MinDP)
                                TotalFloatValhorizntl(3) = TfTop

                                TotalFloatValVertcl(4) = ChartBasePoints(4) + ValPrevious(4) * (S.VCSurvey.ElementAt(p).Value.RPM - MinRPM)
                                TotalFloatValhorizntl(4) = TfTop

                                TotalFloatValVertcl(5) = ChartBasePoints(5) + ValPrevious(5) * (S.VCSurvey.ElementAt(p).Value.Gamma - MinGamma)
                                TotalFloatValhorizntl(5) = TfTop
                                '========================================================================================
                                TotalFloatValVertcl(6) = ChartBasePoints(6) + ValPrevious(6) * (S.VCSurvey.ElementAt(p).Value.TVD - MinTVD)
                                TotalFloatValhorizntl(6) = TfTop
                                '=============================================================================================
                                If PrevTF <> RemTfo Then
                                    'Update all the points
                                    TotalFloatValVertcl(0) = ChartBasePoints(0) + ValPrevious(0) * (S.VCSurvey.ElementAt(p).Value.WOB - MinWOB)
                                    TotalFloatValhorizntl(0) = TfTop
                                    TotalFloatValVertcl(1) = ChartBasePoints(1) + ValPrevious(1) * (S.VCSurvey.ElementAt(p).Value.ROP - MinROP)
                                    TotalFloatValhorizntl(1) = TfTop
                                    TotalFloatValVertcl(2) = ChartBasePoints(2) + ValPrevious(2) * (S.VCSurvey.ElementAt(p).Value.Torque - MinTorque)
                                    TotalFloatValhorizntl(2) = TfTop

                                    TotalFloatValVertcl(3) = ChartBasePoints(3) + ValPrevious(3) * (If(S.VCSurvey.ElementAt(p).Value.Pdiff < 0, 0, S.VCSurvey.ElementAt(p).Value.Pdiff) - MinDP)
                                    TotalFloatValhorizntl(3) = TfTop

                                    TotalFloatValVertcl(4) = ChartBasePoints(4) + ValPrevious(4) * (S.VCSurvey.ElementAt(p).Value.RPM - MinRPM)
                                    TotalFloatValhorizntl(4) = TfTop
                                    TotalFloatValVertcl(5) = ChartBasePoints(5) + ValPrevious(5) * (S.VCSurvey.ElementAt(p).Value.Gamma - MinGamma)
                                    TotalFloatValhorizntl(5) = TfTop
                                    TotalFloatValVertcl(6) = ChartBasePoints(6) + ValPrevious(6) * (S.VCSurvey.ElementAt(p).Value.TVD - MinTVD)
                                    TotalFloatValhorizntl(6) = TfTop


                                    For c = 0 To TotalKeyPis

                                        DrawLineSVG(PlotStream, TotalFloatValVertcl(c), TotalFloatValhorizntl(c), TotalFloatNotValhorce(c), TotalFloatNotvalvert(c), "black", 0.07, "", "none")
                                        Dim JunkKey As String = ""
                                        DrawCircleSVG(PlotStream, TotalFloatValVertcl(c), TotalFloatValhorizntl(c), 0.05 / 4.0 * BaseCenterPT.X, "none", 0.01, PosClrTF, JunkKey, PosClrTF, 1.0, PosGr(c))

                                    Next
                                Else
                                    ' With an unchanged toolface, segments are drawn in each
                                    ' track's Alphabackclr2 colour without markers, except at
                                    ' indices 0 and 1, where nothing is drawn.
                                    If p > 1 Then
                                        TfTop = Remdepth * UNitRatio + topheadingcenter
                                        TotalFloatValVertcl(0) = ChartBasePoints(0) + ValPrevious(0) * (S.VCSurvey.ElementAt(p).Value.WOB - MinWOB)
                                        TotalFloatValhorizntl(0) = TfTop
                                        TotalFloatValVertcl(1) = ChartBasePoints(1) + ValPrevious(1) * (S.VCSurvey.ElementAt(p).Value.ROP - MinROP)
                                        TotalFloatValhorizntl(1) = TfTop
                                        TotalFloatValVertcl(2) = ChartBasePoints(2) + ValPrevious(2) * (S.VCSurvey.ElementAt(p).Value.Torque - MinTorque)
                                        TotalFloatValhorizntl(2) = TfTop

                                        TotalFloatValVertcl(3) = ChartBasePoints(3) + ValPrevious(3) * (If(S.VCSurvey.ElementAt(p).Value.Pdiff < 0, 0, S.VCSurvey.ElementAt(p).Value.Pdiff) - MinDP)
                                        TotalFloatValhorizntl(3) = TfTop

                                        TotalFloatValVertcl(4) = ChartBasePoints(4) + ValPrevious(4) * (S.VCSurvey.ElementAt(p).Value.RPM - MinRPM)
                                        TotalFloatValhorizntl(4) = TfTop
                                        TotalFloatValVertcl(5) = ChartBasePoints(5) + ValPrevious(5) * (S.VCSurvey.ElementAt(p).Value.Gamma - MinGamma)
                                        TotalFloatValhorizntl(5) = TfTop
                                        TotalFloatValVertcl(6) = ChartBasePoints(6) + ValPrevious(6) * (S.VCSurvey.ElementAt(p).Value.TVD - MinTVD)
                                        TotalFloatValhorizntl(6) = TfTop


                                        For c = 0 To TotalKeyPis
                                            DrawLineSVG(PlotStream, TotalFloatValVertcl(c), TotalFloatValhorizntl(c), TotalFloatNotValhorce(c), TotalFloatNotvalvert(c), Alphabackclr2(c), 0.07, "", "none")
                                            Dim JunkKey As String = ""
                                        Next
                                    End If
                                End If
                                ' PREV1 and PREV2 follow the chart trace position, while the track
                                ' starts are kept separately below.
                                PrevTF = RemTfo
                                PREV1 = TFLeft
                                PREV2 = TfTop

                                ' The current points become the segment starts for the next point,
                                ' whether or not anything was drawn.
                                For C = 0 To TotalKeyPis
                                    TotalFloatNotValhorce(C) = TotalFloatValVertcl(C)
                                    TotalFloatNotvalvert(C) = TotalFloatValhorizntl(C)

                                Next
                            Next

                            '==============================================================================
                            ' Mark the average values of the slide on each track
                            '==============================================================================
                            Dim POK = New String() {"blue", "red", "green", "cyan", "maroon"}
                            ' A half-opacity vertical line marks each slide average on the first
                            ' five tracks. A WOB average of 15 on a 0–30 track sits at x = 1.5625.
                            For PPov = 0 To 4
                                Dim Bpoint As Double = ChartBasePoints(PPov) + ValPrevious(PPov) * (cValsActual(PPov) - cValsSurf(PPov))

                                DrawLineSVG(PlotStream, Bpoint, topheadingcenter, Bpoint, 0.5, POK(PPov), 0.4, "", "none", 0.5)
                            Next

                            'DRAW THE REPORT CARD AND DATA HEADER TO FINISH UP

                            DrawRectSVG(PlotStream, "ID_CenterSummaryTop", 0.5, 0.0, 0.5, 0.5, System.Drawing.ColorTranslator.ToHtml(Color.AliceBlue).ToLower, 0.01, 100, 100, "black", 0)
                            DrawRectSVG(PlotStream, "ID_CenterSummaryLower", 0.5, 0.0, 0.5, 0.03, System.Drawing.ColorTranslator.ToHtml(Color.LightYellow).ToLower, 0.02, 100, 100, "black", 0)

                            TFLeft = DepthPanel.X + 0.25
                            TfTop = topheadingcenter
                            ' Row spacing of the report card; row n sits at 0.026 + n × 0.03125.
                            Dim TitleF As Single = 0.03125

                            Using TitleFont = New System.Drawing.Font(TDFontFamily, 2.7, FontStyle.Bold)
                                DrawTextSVG(PlotStream, TFLeft, TfTop, TitleFont, "tomato", "Slide Report Card", "middle", "bold", "Title_Report", TextWidth:=0.5)
                            End Using

                            Using SubReportFont3 = New System.Drawing.Font(TDFontFamily, 3.5, FontStyle.Bold)
                                TfTop = topheadingcenter
                                TFLeft = DepthPanel.X + 0.25
                                ' The depth range uses CStr, so depths print at full precision,
                                ' unlike the formatted values below.
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF + 0.005,
                                            SubReportFont3, "navy", CStr(S.MDStart) + " to " + CStr(S.MDEnd) + If(Lenunit, " Ft", " m"), "middle", "bold", "Depth_Range")
                            End Using

                            Using SubReportFont2 = New System.Drawing.Font(TDFontFamily, 2.5, FontStyle.Bold)
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * 2, SubReportFont2, "green", "[" + Format(S.DeltaDepth, "0.0") + If(Lenunit, " Ft", " m") + "]", "middle", "bold", "DeltaDepth")

                                TfTop = topheadingcenter
                                TFLeft = DepthPanel.X
                                Dim txtnum As Integer = 3
                                Dim GTextpos As Single = 0.485
                                ' DeltaTime is replaced by the elapsed seconds between the two
                                ' timestamps, overwriting the DELTA sum from GetSlideData. A
                                ' 750-second span shows as 750 Sec and 12.50 Min.
                                S.DeltaTime = S.TimeStampEnd.Subtract(S.TimeStampStart).TotalSeconds
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                                                SubReportFont2, "black", S.DeltaTime & " Sec --> ", "start", "normal", "Timerange1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                                                SubReportFont2, "blue", Format(S.DeltaTime / 60, "0.00") + " Min", "end", "normal", "TimeRange1")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                                             SubReportFont2, "blue", "ROP: ", "start", "normal", "Avg_ROP1")

                                ' Unit texts such as ft/hr, klbs, GPM, psi and ft-lbs are fixed
                                ' strings and do not follow Lenunit.
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                                                SubReportFont2, "blue", Format(S.ROP, "0.0") + " ft/hr", "end", "normal", "Avg_ROP2")

                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                                             SubReportFont2, "blue", "WOB: ", "start", "normal", "Avg_WOB1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                                                SubReportFont2, "blue", Format(S.WOB, "0.0") + " klbs", "end", "normal", "Avg_WOB2")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                                             SubReportFont2, "blue", "Flowrate:", "start", "normal", "Avg_Flowrate1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                                                SubReportFont2, "blue", Format(S.FlowRate, "0.0") + " GPM", "end", "normal", "Avg_Flowrate2")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                                             SubReportFont2, "blue", "SPP: ", "start", "normal", "Avg_SPP1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                                                SubReportFont2, "blue", Format(S.Pressure, "0.0") + " psi", "end", "normal", "Avg_SPP2")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                                             SubReportFont2, "blue", "P Diff:  ", "start", "normal", "Avg_Diff1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                           SubReportFont2, "blue", Format(S.DiffPress, "0.0") + " psi", "end", "normal", "Avg_Diff1")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                             SubReportFont2, "blue", "RPM: ", "start", "normal", "Avg_RPM1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                           SubReportFont2, "blue", Format(S.RPM, "0.0") + " RPM", "end", "normal", "Avg_RPM2")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                           SubReportFont2, "blue", "Torque:", "start", "normal", "Avg_Torque1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                       SubReportFont2, "blue", Format(S.Torque, "0.0") + " ft-lbs", "end", "normal", "Avg_Torque2")
                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                 SubReportFont2, "red", "Targ TF:" + Format(S.TargTF, "0.0") + "° ", "start", "normal", "Target_TF1")
                                ' DDTFStyle turns 0–360 into left or right form: 300 shows as
                                ' 60.0°L.
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                 SubReportFont2, "red", "(" + DDTFStyle(S.TargTF) + ")", "end", "normal", "Target_TF2")

                                txtnum += 1

                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                             SubReportFont2, "green", "Avg TF:" + Format(S.AVGTFO, "0.0") + "° ", "start", "normal", "Average_TF1")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                 SubReportFont2, "green", "(" + DDTFStyle(S.AVGTFO) + ")", "end", "normal", "Average_TF2")

                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                             SubReportFont2, "green", "Build Eff:" + Format(S.TFBE, "0.0") + "%", "start", "normal", "Bld_Effic1")
                                ' Build efficiency scaled by the cosine of the angle between the
                                ' average and target toolfaces. TFBE 80 with a 10-degree gap gives
                                ' 80 × 0.985 ≈ 78.8.
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                 SubReportFont2, "red", "(" + Format(S.TFBE * Math.Cos(DotAngle(S.AVGTFO, S.TargTF) * DTR), "0.0") + "%)", "end", "normal", "Bld_Effic2")


                                txtnum += 1
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                SubReportFont2, "maroon", "TF Eff:", "start", "normal", "TF_Effic1")

                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                    SubReportFont2, "maroon", Format(S.TFE, "0.0") + "%", "end", "normal", "TF_Effic2")

                                txtnum += 1
                                Dim GD As String
                                ' Yields above 50, or at or below 0, show as "--", so the 0 from a
                                ' missing field is never printed as a number.
                                GD = If(S.MyYieldCalc > 50.0 Or S.MyYieldCalc <= 0, "--", Format(S.MyYieldCalc, "0.0"))
                                DrawTextSVG(PlotStream, TFLeft, TfTop + TitleF * txtnum,
                    SubReportFont2, "purple", "Motor Yield:", "start", "normal", "Motor_Yield")
                                DrawTextSVG(PlotStream, DepthPanel.X + GTextpos, TfTop + TitleF * txtnum,
                    SubReportFont2, "purple", GD + " DLS", "end", "normal", "Bld_Effic3")

                                txtnum += 1

                            End Using
                        End Using
                    End If
                End If
                ' Closes the tfdiagram group before the root element is closed.
                PlotStream.WriteLine("</g>")
                TerminatePlot(PlotStream)
            End Using


            '=========================================================================
        Catch ex As Exception
            ' The box shows the exception message and stack trace. Whatever was written before the
            ' failure remains in the file, which the Using block has closed.
            MsgBox(SVGPlotstream + vbCrLf + vbCrLf + ex.Message + vbCrLf + ex.StackTrace, MsgBoxStyle.OkOnly, "Error in InitPlotFile")
        End Try

        'DIAGRAM COMPLETE

    End Sub
#Region "Normail SVG draws"

    ''' <summary>
    ''' Angle between two toolface directions in degrees, from 0 to 180. Toolfaces of 350 and 10
    ''' give 20, not 340.
    ''' </summary>
    Public Function DotAngle(Ang1 As Double, Ang2 As Double) As Double
        ' USES TF degree angle to calculate the dot product of the angle and return the degree dot prod
        Return Math.Acos(Math.Sin(Ang1 * DTR) * Math.Sin(Ang2 * DTR) + Math.Cos(Ang1 * DTR) * Math.Cos(Ang2 * DTR)) / DTR
    End Function
    ''' <summary>
    ''' Values above 180 count back from 360 as left; the rest read as right. So 300 gives 60.0°L,
    ''' 45 gives 45.0°R and 180 gives 180.0°R.
    ''' </summary>
    Public Function DDTFStyle(TF As Single) As String
        Return If(TF > 180, Format(360 - TF, "0.0") + "°L", Format(TF, "0.0") + "°R")
    End Function

    ''' <summary>
    ''' Draws a spiral from radius R1 at TF1 to radius R2 at TF2 around Cntpt, as red straight
    ''' segments of Stepang degrees. It turns the short way, and the radius grows linearly with the
    ''' angle.
    ''' </summary>
    Public Sub ArcDrawTF(ByRef PlotStream As StreamWriter, Cntpt As PointF, R2 As Double, R1 As Double, TF1 As Double, TF2 As Double, Stepang As Integer, colr As String, IDname As String)
        Dim X1 As New Vector
        Dim X2 As New Vector

        With X1
            .X = Math.Sin(TF1 * DTR)
            .Y = Math.Cos(TF1 * DTR)
            .Z = 0
        End With
        With X2
            .X = Math.Sin(TF2 * DTR)
            .Y = Math.Cos(TF2 * DTR)
            .Z = 0
        End With
        ' Unsigned angle between the two toolfaces; LeftorRight supplies its sign.
        Dim Ang = Math.Acos(Math.Sin(TF1 * DTR) * Math.Sin(TF2 * DTR) + Math.Cos(TF1 * DTR) * Math.Cos(TF2 * DTR))

        ' With TF1 10 and TF2 40, the cross product is sin 30 = 0.5, so Leftorr is +30 and the arc
        ' turns toward larger angles.
        Dim Leftorr = LeftorRight(X1, X2) * Ang / DTR
        Dim TFDELTA As Single = R2 - R1 ' IDOTHER
        Dim DeltArcstep As Double
        Dim Sdir As Integer
        If Leftorr < 0 Then
            Sdir = -1
        Else
            Sdir = 1
        End If
        ' Equal toolfaces draw nothing, which also keeps the division below away from zero.
        If Ang = 0 Then Exit Sub
        ' Radius change per degree. R1 0.10 and R2 0.13 over 30 degrees gives 0.001.
        DeltArcstep = TFDELTA / Math.Abs(Leftorr)

        Dim X As Double
        Dim Y As Double
        Dim X2ND As Double
        Dim Y2ND As Double
        Dim At As Double
        Dim SVGData = New StringBuilder
        Dim C As Double
        Dim DelAt As Double
        Dim Nxtat As Double
        Dim C2 As Double
        Dim TFStep2nd As Double

        ' At runs 0, Stepang, … while it is within the sweep, and the last step is clamped to the
        ' end angle. With Stepang 2 over 30 degrees this gives 15 segments plus a zero-length one
        ' at 30.
        Do Until Math.Abs(At) > Math.Abs(Leftorr)
            C = R1 + At * DeltArcstep
            DelAt = TF1 + At * Sdir
            Nxtat = If(At + Stepang > Math.Abs(Leftorr), Math.Abs(Leftorr), At + Stepang)
            C2 = R1 + Nxtat * DeltArcstep
            TFStep2nd = TF1 + Nxtat * Sdir
            X = Cntpt.X + C * Math.Sin(DelAt * DTR)
            Y = Cntpt.Y - C * Math.Cos(DelAt * DTR)
            X2ND = Cntpt.X + C2 * Math.Sin(TFStep2nd * DTR)
            Y2ND = Cntpt.Y - C2 * Math.Cos(TFStep2nd * DTR)
            DrawLineSVG(PlotStream, X, Y, X2ND, Y2ND, "red", 0.15, "", "none")

            At += Stepang
        Loop
    End Sub

    ''' <summary>
    ''' Sign of the 2-D cross product of two unit vectors built as (sin, cos): +1 when V2 lies at a
    ''' larger angle than V1 within 180 degrees, −1 when smaller, and 0 when parallel or opposite.
    ''' V1 at 0 and V2 at 90 give −0·0 + 1·1 = 1, so +1.
    ''' </summary>
    Public Function LeftorRight(ByRef V1 As Vector, ByRef V2 As Vector) As Integer
        Dim CrossProd = -V1.X * V2.Y + V1.Y * V2.X
        Dim Rtnvar As Integer
        Select Case CrossProd
            Case Is < 0
                Rtnvar = -1
            Case Is > 0
                Rtnvar = 1 'V2 is ahead of V1 and a left TF change 
            Case Is = 0
                Rtnvar = 0
            Case Else
        End Select
        Return Rtnvar
    End Function
    ''' <summary>
    ''' Outlines a wedge of ±HalfresTF degrees around Ang, between radius rb and radius R. It writes
    ''' two radial sides and two straight chords, preceded by an XML comment carrying Ang.
    ''' </summary>
    Public Sub drawSVGpieshape(ByRef Plotstream As StreamWriter, ByVal PieColor As String, ByVal Ang As Double, ByVal HalfresTF As Double, rb As Double, ByVal R As Double, ByVal Cntpt As PointF, Comment As String,
                            Label As String)
        ' This local DTR shadows the class constant with the same value.
        Dim DTR = Math.PI / 180
        Dim LeftPt As New PointF(Cntpt.X + Math.Sin((Ang + HalfresTF) * DTR) * rb,
                                 Cntpt.Y - Math.Cos((Ang + HalfresTF) * DTR) * rb)

        Dim rightPT As New PointF(Cntpt.X + Math.Sin((Ang - HalfresTF) * DTR) * rb,
                                 Cntpt.Y - Math.Cos((Ang - HalfresTF) * DTR) * rb)
        Dim LeftPTO As New PointF(Cntpt.X + Math.Sin((Ang + HalfresTF) * DTR) * R,
                         Cntpt.Y - Math.Cos((Ang + HalfresTF) * DTR) * R)

        Dim rightPTO As New PointF(Cntpt.X + Math.Sin((Ang - HalfresTF) * DTR) * R,
                         Cntpt.Y - Math.Cos((Ang - HalfresTF) * DTR) * R)
        CommentSVG(Plotstream, Comment + ":" + Format(Ang, "0.00"))
        DrawLineSVG(Plotstream, LeftPt.X, LeftPt.Y, LeftPTO.X, LeftPTO.Y, PieColor, 0.25, "LeftTFOavg", "none")
        DrawLineSVG(Plotstream, LeftPTO.X, LeftPTO.Y, rightPTO.X, rightPTO.Y, PieColor, 0.25, "topTFOavg", "none")
        DrawLineSVG(Plotstream, rightPT.X, rightPT.Y, rightPTO.X, rightPTO.Y, PieColor, 0.25, "RightTFOavg", "none")
        DrawLineSVG(Plotstream, LeftPt.X, LeftPt.Y, rightPT.X, rightPT.Y, PieColor, 0.25, "BottomTFOavg", "none")


    End Sub

    ''' <summary>
    ''' Writes a polyline from a prebuilt, trimmed points string, with colour, width and opacity in
    ''' a style attribute.
    ''' </summary>
    Private Sub DrawPolyLineSVG(ByRef plotstream As StreamWriter, Points As String, LineColor As String, Stroke_Width As Single, Label As String, FillColor As String, opacity As Single)

        Dim bufr As String
        bufr = "<polyline points=""" & Points.Trim & """" & " style=""stroke:""" & LineColor & """;stroke-width:" & Stroke_Width & ";stroke-opacity:" & opacity _
               & ";"" ></polyline>"
        plotstream.WriteLine(bufr)

    End Sub

    ''' <summary>
    ''' The centre and radius are written in inches to four decimals, and LineColor supplies the
    ''' stroke. The fill is none when gradient is "none"; otherwise it is url(#gradient), which must
    ''' match an id from WriteSVGHeader.
    ''' </summary>
    Public Sub DrawCircleSVG(ByRef plotstream As StreamWriter, cx As Double,
                             cy As Double, r As Double, Stroke_color As String,
                             Stroke_width As Single, LineColor As String, Label As String,
                             FillColor As String, Optional fillOpacity As Double = 1.0, Optional gradient As String = "none")

        plotstream.WriteLine("<circle id=""" & Label & """ cx=""" & Format(cx, "0.0000") & "in"" cy=""" & Format(cy, "0.0000") & "in"" r=""" & Format(r, "0.0000") & "in"" fill=""" + If(gradient = "none", "none", "url(#" + gradient + ")") +
                              """ stroke=""" + LineColor + """ stroke-width=""" + Format(Stroke_width, "") +
                              """ fill-opacity=""" + CStr(fillOpacity) + """ />")

    End Sub
    ''' <summary>
    ''' Closes the root svg element opened in DrawTFSVGFile; it must be the last write to the
    ''' stream.
    ''' </summary>
    Private Sub TerminatePlot(ByRef PlotStream As StreamWriter)
        'CLOSE OUT THE PAPER
        PlotStream.WriteLine("</svg>")


    End Sub
    ''' <summary>
    ''' Writes only "&lt;g " on its own line, leaving the tag open for attributes and a closing
    ''' bracket to follow.
    ''' </summary>
    Private Sub StartSVGGroup(ByRef Plotstream As StreamWriter)
        Plotstream.WriteLine(("<g "))
    End Sub
    ''' <summary>
    ''' Closes a group; each call must pair with an open group.
    ''' </summary>
    Private Sub EndSVGGroup(ByRef Plotstream As StreamWriter)
        Plotstream.WriteLine(("</g>"))
    End Sub
    ''' <summary>
    ''' XML does not allow "--" inside a comment, so the text passed here must not contain it.
    ''' </summary>
    Private Sub CommentSVG(ByRef Plotstream As StreamWriter, Comment As String)
        Plotstream.WriteLine("<!-- " & Comment & "-->")
    End Sub
    ''' <summary>
    ''' Coordinates are written in inches to four decimals. Only the coordinates, opacity, stroke
    ''' and stroke-width reach the output.
    ''' </summary>
    Private Sub DrawLineSVG(ByRef plotstream As StreamWriter, x1 As Double, Y1 As Double, x2 As Double, y2 As Double, LineColor As String,
                             Stroke_Width As Single, Label As String, FillColor As String,
                             Optional Strokeopacity As Single = 1, Optional Fillopacity As Single = 1)

        plotstream.WriteLine("<line x1=""" & Format(x1, "0.0000") & "in"" y1=""" & Format(Y1, "0.0000") & "in"" x2=""" & Format(x2, "0.0000") & "in"" y2=""" & Format(y2, "0.0000") & "in""" &
                            " opacity=""" & CStr(Strokeopacity) & """ stroke=""" + LineColor + """ stroke-width=""" + Format(Stroke_Width, "") +
                            """ />")
    End Sub
    ''' <summary>
    ''' Writes a text element at (x1, y1) inches, or with a rotation matrix when Rot is non-zero.
    ''' The family comes from SVGFontFamily and the size from F.Size; the weight comes from the
    ''' Fontweight string and the italic style from the FontStyle flag.
    ''' </summary>
    Public Sub DrawTextSVG(ByRef plotstream As StreamWriter,
                           x1 As Double,
                           y1 As Double, F As System.Drawing.Font, HtmlColor As String,
                           T As String, Align As String, Fontweight As String, ID As String,
                           Optional Font_Weight As Boolean = False,
                           Optional FontStyle As Boolean = False, Optional FontUnderline As Boolean = False, Optional Rot As Single = 0,
                           Optional dy As Double = 0, Optional RotX As Double = 0, Optional RotY As Double = 0,
                          Optional TextWidth As Double = 0, Optional ByVal TextHeight As Double = 0, Optional ByVal isTopView As Boolean = False, Optional ByVal isNorthArrows As Boolean = False)
        ' Draw text as an SVG text element; "|" in the text starts a new line

        Dim Fontweights As String = CStr(IIf(Font_Weight = False, "normal", "bold"))
        Dim italicweights As String = CStr(IIf(FontStyle = False, "normal", "italic"))
        Dim Underline As String = CStr(IIf(FontUnderline = False, "none", "underline"))
        Dim WFontfam = New String() {F.Name, "Britannic", "Tahoma", "Arial Rounded MT",
                                     "Century", "Dubai", "Bhanschrift", "sans-serif",
                                     "cursive", "fantasy", "monospace"}
        Dim SVGfont As String = SVGFontFamily
        ' & is replaced first, so the entities added for < and > are not escaped a second time.
        T = T.Replace("&", "&amp;")
        T = T.Replace("<", "&lt;")
        T = T.Replace(">", "&gt;")
        ' Instead of replacing the text with italics in this function , replace the charcters with the basic italic symols
        Dim Strings As String() = T.Split("|")
        If Strings.Length = 0 Then Exit Sub


        '====================================================
        'SOMETHING OUT OF THE ORDINARY IS GOING ON..
        '----------------------------------------------------
        If Strings(Strings.GetUpperBound(0)) = "" Then
            Dim Val As Int32 = Strings.GetUpperBound(0)
            ReDim Preserve Strings(Val - 1)
        End If

        Dim TStr As String = ""
        Dim TStr2 As String = ""

        ' The first piece is the element's own text. Each later piece is a tspan reset to x1 and
        ' shifted by dy, so with the default dy of 0 the lines print on the same baseline.
        For num = 0 To Strings.GetUpperBound(0)
            If num = 0 Then
                TStr = Strings(num)

            Else
                TStr += "<tspan " + " x=""" + Format(x1, "") + "in" + """ dy=""" + Format(dy, "") + "in" + """" & ">" _
                      & Strings(num) + "</tspan>"

            End If

        Next


        ' Rotated text uses matrix(cos, sin, −sin, cos, x, y), with the anchor in pixels at 96 per
        ' inch, so an x1 of 0.5 becomes 48. This form writes no id.
        If Math.Abs(Rot) > 0 Then
            Dim TextangledegCos As Double
            Dim TextangleDegSin As Double
            Dim TextangleDegSinNeg As Double
            Dim TextangledegCos2 As Double
            Dim RotXPix As Double
            Dim RotYPix As Double
            Dim deg2rad As Double = Math.PI / 180
            ' First get the coordinates for the current rotated point
            ' Sin is x-axis Width value
            ' Cos is Y-axis height value
            '==================================================================================
            Dim Toangle As Double = Rot * deg2rad
            TextangledegCos = Math.Cos(Toangle)
            TextangleDegSin = Math.Sin(Toangle)
            TextangleDegSinNeg = -Math.Sin(Toangle)
            TextangledegCos2 = Math.Cos(Toangle)
            RotXPix = x1 * 96.0
            RotYPix = y1 * 96.0

            plotstream.WriteLine("<text " + "transform=""matrix(" & TextangledegCos & "," & TextangleDegSin & "," & TextangleDegSinNeg _
                                & "," & TextangledegCos2 & "," & RotXPix & "," & RotYPix _
                                & ")"" fill=""" & HtmlColor + """ font-size =""" & Format(F.Size, "") + """ font-family=""" + SVGfont + """ text-anchor=""" + Align + """ font-weight=""" & Fontweight & """ font-style=""" & italicweights & """>" + TStr + "</text>")
        Else
            plotstream.WriteLine("<text " + "id=""" & ID & """ x=""" & Format(x1, "") & "in" + """ y=""" & Format(y1, "") + "in""" + " fill=""" + HtmlColor + """ font-size =""" &
                                 Format(F.Size, "") + """ font-family=""" + SVGfont + """ text-anchor=""" + Align + """ font-weight=""" & Fontweight & """ font-style=""" & italicweights & """>" + TStr + "</text>")
        End If

    End Sub

    ''' <summary>
    ''' Writes the defs block: linear gradients and radial gradients that the drawing methods
    ''' reference by id. Each radial gradient fades from transparent white at the centre to an
    ''' opaque colour at the edge.
    ''' </summary>
    Public Sub WriteSVGHeader(ByRef Plotstream As StreamWriter)
        'This Section Writes the base Styles Section for the use of easy css for the svg plots document
        With Plotstream
            'Insert ID's for each style and SHape
            .WriteLine("<defs>")
            ' ID only ever increases, so every stop gets a distinct stp number. Some numbers are
            ' skipped because ID also steps on non-stop lines.
            Dim ID = 0
            .WriteLine("<linearGradient id=""zylindershade"" x1=""0%"" x2=""0%"" y1=""0%"" y2=""100%"" spreadMethod=""pad"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(114, 114, 114);Stop-opacity:.5;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(220, 220, 220);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</linearGradient>")
            ID += 1
            .WriteLine("<linearGradient id=""tomatoshade"" x1=""0%"" x2=""0%"" y1=""0%"" y2=""100%"" spreadMethod=""pad"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 99, 71);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</linearGradient>")
            ID += 1
            .WriteLine("<linearGradient id=""perushade"" x1=""0%"" x2=""0%"" y1=""0%"" y2=""100%"" spreadMethod=""pad"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(205, 133, 63);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</linearGradient>")
            ID += 1
            .WriteLine("<linearGradient id=""goldenshade"" x1=""0%"" x2=""0%"" y1=""0%"" y2=""100%"" spreadMethod=""pad"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(230,190, 128);Stop-opacity:.8;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:.8;""/>")
            ID += 1
            .WriteLine("</linearGradient>")
            ID += 1
            .WriteLine("<linearGradient id=""lightyellowgrad"" x1=""0%"" x2=""0%"" y1=""0%"" y2=""100%"" spreadMethod=""pad"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:.5;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 250, 205);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</linearGradient>")
            ID += 1
            .WriteLine("<linearGradient id=""steelgrad"" x1=""0%"" x2=""0%"" y1=""0%"" y2=""100%"" spreadMethod=""pad"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(176, 196, 222);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(64, 64, 64);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</linearGradient>")
            ID += 1
            ' Red radial gradient for markers more than 90 degrees from the average toolface.
            .WriteLine("<radialGradient id=""redgrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 0, 0);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""greengrad1""" + vbCrLf +
                                "                                cx=""50%""" + vbCrLf +
                                "                                cy=""50%""" + vbCrLf +
                                "                                r=""50%""" + vbCrLf +
                                "                                fx=""50%""" + vbCrLf +
                                "                                fy=""50%""" + vbCrLf +
                                "spreadMethod=""pad""" + vbCrLf +
                                "                                >")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%""" + vbCrLf +
                                "                                style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%""" + vbCrLf +
                                "                                style=""Stop-color:RGB(0, 255, 0);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""lightgraygrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(164, 164, 164);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""verylightgraygrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(224, 224, 224);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""tomatograd1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 99, 71);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            .WriteLine("<radialGradient id=""maroongrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(128, 0, 0);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""lightgreengrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(229, 255, 204);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""hotpinkgrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 0, 17);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")

            .WriteLine("<radialGradient id=""lightbrowngrad1"" cx=""50%"" cy=""50%"" r=""50%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(255, 204, 153);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            ' Grey fade with a 71% radius, used for the ring panel background and the centre disc.
            .WriteLine("<radialGradient id=""circleoutgrad1"" cx=""50%"" cy=""50%"" r=""71%"" fx=""50%"" fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" style=""Stop-color:RGB(192, 192, 192);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            .WriteLine("<radialGradient id=""bluegrad1""" + vbCrLf +
                                "                                cx=""50%"" " + vbCrLf +
                                "                                cy=""50%"" " + vbCrLf +
                                "                                r=""50%"" " + vbCrLf +
                                "                                fx=""50%"" " + vbCrLf +
                                "                                fy=""50%"">")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""0%"" " + vbCrLf +
                                "                                style=""Stop-color:RGB(255, 255, 255);Stop-opacity:0;""/>")
            ID += 1
            .WriteLine("<stop id=""stp" + CStr(ID) + """ offset=""100%"" " + vbCrLf +
                                "                                style=""Stop-color:RGB(0, 0, 255);Stop-opacity:1;""/>")
            ID += 1
            .WriteLine("</radialGradient>")
            ID += 1
            ' The defs block closes here, before any shapes are written.
            .WriteLine("</defs>")

        End With
    End Sub

    ''' <summary>
    ''' Writes a rectangle with corner radii Rx and Ry in inches. The position is written to four
    ''' decimals and the size in general format.
    ''' </summary>
    Public Sub DrawRoundedrectSVG(ByRef plotstream As StreamWriter, ID As String, ByRef RecLeft As Double, ByRef RecTop As Double,
                                   RecWidth As Double, RecHeight As Double, Fillcolors As String, Stroke_width As Single,
                                   Framecolor As String, Rx As Single, Ry As Single)
        plotstream.WriteLine("<rect id=""" & ID & """ x=""" & Format(RecLeft, "0.0000") & "in"" y=""" & Format(RecTop, "0.0000") & "in"" width= """ & Format(RecWidth, "") & "in"" height= """ & Format(RecHeight, "") & "in"" " & "rx= """ & Format(Rx, "") & "in"" ry= """ & Format(Ry, "") & "in"" style=""stroke:" & Framecolor & ";stroke-width:" & 0 & ";fill:" & Fillcolors & ";"" />")

    End Sub
    ''' <summary>
    ''' Writes a rectangle at (RecLeft, RecTop) in inches; the style carries the stroke colour, a
    ''' stroke width of 0 and the fill from Fillcolors.
    ''' </summary>
    Public Sub DrawRectSVG(ByRef plotstream As StreamWriter, ID As String, ByRef RecLeft As Double, ByRef RecTop As Double,
                                   RecWidth As Double, RecHeight As Double, Fillcolors As String, Stroke_width As Single,
                                   opacityForFrame As Single, opacityForBackColor As Single,
                                   Optional FrameColor As String = "", Optional Rot As Integer = 0, Optional ByRef RotX As Double = 0, Optional ByRef RotY As Double = 0, Optional IsTopView As Boolean = False)
        ' An empty frame colour falls back to the HTML form of Color.Green.
        If FrameColor = "" Then FrameColor = ColorTranslator.ToHtml(Color.Green)
        Dim CurScale As Double = 96.0


        Dim rotationStr As String = ""
        If (RotX > 0) Then
            rotationStr = " transform=""rotate(" + CStr(Rot) + " " + Format(RotX, "0.0000") + "," + Format(RotY, "0.0000") + ")"" "

        End If
        plotstream.WriteLine("<rect id=""" & ID & """ x=""" & Format(RecLeft, "0.0000") & "in"" y=""" & Format(RecTop, "0.0000") & "in"" width= """ & Format(RecWidth, "") & "in"" height= """ & Format(RecHeight, "") & "in"" " & "style=""stroke:" & FrameColor & ";stroke-width:" & 0 & ";fill:" & Fillcolors & ";"" />")

    End Sub
#End Region
End Class
