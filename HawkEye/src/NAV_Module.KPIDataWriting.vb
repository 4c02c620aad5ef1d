' Recomputes survey analysis and turns WITSML log data into per-well KPI CSV files. A background
' STA thread reads the depth span covered by the rows selected in gridMY and rebuilds survey
' analysis for that span. It then calls FeedDataForKPI once for each local calendar day between
' the xmin and xmax times it gets back. WhenNewSurveyAdded extends the analysis only past the
' deepest EndSurvey already held in NavSurveysAnalysis, and a shared flag makes overlapping calls
' return at once. WriteKPIData writes header lines plus each log row inside a time window, adding
' survey columns when a row's hole depth lands on a survey station.
Imports System
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports DxVBLibA
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Partial Module NAV_Module

    ''' <summary>
    ''' Holds the worker created by CreateThread_RecalcualteSurveysAnalysis; a finished thread
    ''' cannot be restarted, so a new one is built whenever this one is not alive.
    ''' </summary>
    Public ThreadRecalculateSurveysAnalysis As System.Threading.Thread
    ''' <summary>
    ''' Set to the Index of the last row visited in the selection loop of RecalculateSurveyAnalysis,
    ''' so after a run it holds the last selected row's index, not the largest index.
    ''' </summary>
    Public maxIndRowGridMY As Integer
    ''' <summary>
    ''' Busy flag for WhenNewSurveyAdded; set on entry and cleared in its Finally block, so a call
    ''' that arrives while it is true returns without doing anything.
    ''' </summary>
    Public Processing_WhenNewSurveyAdded As Boolean

#Region "Recalculate surveys analysis"
    ''' <summary>
    ''' Starts RecalculateSurveyAnalysis on a background STA thread whose culture is en-US, so
    ''' number and date text on that thread follows one fixed format; a background thread does not
    ''' keep the process alive when the app exits.
    ''' </summary>
    Public Sub CreateThread_RecalcualteSurveysAnalysis()
        Try
            If ThreadRecalculateSurveysAnalysis Is Nothing Then
                ThreadRecalculateSurveysAnalysis = New System.Threading.Thread(AddressOf RecalculateSurveyAnalysis)
                ThreadRecalculateSurveysAnalysis.CurrentCulture = New System.Globalization.CultureInfo("en-US", True)
                ThreadRecalculateSurveysAnalysis.SetApartmentState(System.Threading.ApartmentState.STA)
                ThreadRecalculateSurveysAnalysis.IsBackground = True
            End If

            ' A thread that has already run to the end is not alive and cannot be started again,
            ' so a fresh Thread object with the same settings replaces it.
            If ThreadRecalculateSurveysAnalysis.IsAlive = False Then
                ThreadRecalculateSurveysAnalysis = New System.Threading.Thread(AddressOf RecalculateSurveyAnalysis)
                ThreadRecalculateSurveysAnalysis.CurrentCulture = New System.Globalization.CultureInfo("en-US", True)
                ThreadRecalculateSurveysAnalysis.SetApartmentState(System.Threading.ApartmentState.STA)
                ThreadRecalculateSurveysAnalysis.IsBackground = True
            End If

            ' If the held thread is still running, Start raises an exception, which the Catch
            ' below logs, and the running pass carries on.
            ThreadRecalculateSurveysAnalysis.Start()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateThread_DoSurveysAnalysis")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread: reads the selected motor-yield rows, rebuilds survey analysis for
    ''' their depth span, then refeeds KPI data for every local day that span's times cover.
    ''' </summary>
    Public Sub RecalculateSurveyAnalysis()
        ''Recalculate NAV Surveys Analysis based on selected rows
        Try
            ' With no rows selected, a message is shown and the method returns before any rebuild.
            Dim cntRows As Integer = LT_Viewer.frm3D.gridMY.SelectedRows.Count
            Dim t As DateTime = Now
            Dim blnByMinRoll As Boolean = False
            Dim strTraceLog As String = ""

            If cntRows = 0 Then
                MessageBox.Show("Please select at least one row from below grid.", "Recalculate Motor Yield", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim strSelectedSurveys As String = ""
            ' -9999.95 serves as the "not set" marker for both bounds; the comparisons below check
            ' against this exact value.
            Dim minSurvey As Double = -9999.95
            Dim maxSurvey As Double = -9999.95
            Dim row As Xceed.Grid.DataRow
            For i As Integer = 0 To cntRows - 1
                row = CType(LT_Viewer.frm3D.gridMY.SelectedRows(i), Xceed.Grid.DataRow)
                ' minSurvey comes only from the first selected row's StartSurvey, and maxSurvey
                ' ends as the last selected row's EndSurvey. For example, rows 1000–1030 then
                ' 1030–1090 give the span 1000–1090, so the span follows the order of
                ' SelectedRows.
                maxIndRowGridMY = row.Index
                Dim xStartSurvey As Double = row.Cells("StartSurvey").Value
                Dim xEndSurvey As Double = row.Cells("EndSurvey").Value

                If minSurvey = -9999.95 Then minSurvey = xStartSurvey
                maxSurvey = xEndSurvey

                strSelectedSurveys = strSelectedSurveys & xEndSurvey & vbCrLf
            Next i

            ' GetInterval records timing into strTraceLog against the start time t.
            GetInterval("Debug Loop", t, strTraceLog)

            Dim xmin As DateTime = DefaultDate
            Dim xmax As DateTime = DefaultDate
            If minSurvey <> -9999.95 AndAlso maxSurvey <> -9999.95 Then
                ''Notes: can not updat data directly to grid NAVSurveysAnalysis and "Select"-ing DataRow ServewsAnalysis based on "MinMD" and "MaxMD" because grid Survey Analysis has "Group By Minroll column which leads to 2 MinMD for only one MaxMD
                ''Solution: Build new DataTable then modifies it.  

                BuildSurveysAnalysisData(minSurvey, maxSurvey, "btnReCalculateMY", True, xmin, xmax)

                ' Days are counted in local time, so the UTC bounds are converted before taking
                ' .Date.
                Dim min_LocalTime As DateTime = xmin.ToLocalTime
                Dim max_LocalTime As DateTime = xmax.ToLocalTime
                Dim mydate As DateTime = min_LocalTime.Date
                ' Do…Loop Until runs the body at least once, so FeedDataForKPI is called for
                ' min_LocalTime's day even when xmin and xmax fall on the same day. A span over
                ' three local days gives three calls.
                Do
                    FeedDataForKPI(mydate, True)
                    mydate = mydate.AddDays(1)
                Loop Until mydate > max_LocalTime.Date

            End If

            GetInterval("BuildSurveysAnalysisData", t, strTraceLog)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RecalculateSurveyAnalysis")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Extends survey analysis when the work curve gains surveys, rebuilding only the depth range
    ''' not yet covered; it runs only for the NAV viewer, outside form loading, and when ReadOPCData
    ''' is False.
    ''' </summary>
    Public Sub WhenNewSurveyAdded()
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If blnForm3DLoading Then Exit Sub
        If intViewer <> TypeUsage.NAV OrElse ReadOPCData = True Then Exit Sub

        ''Do not allow multi-threads running in the same time
        If Processing_WhenNewSurveyAdded = True Then Exit Sub
        ' The flag is set only after the early exits, so an early return never leaves it stuck at
        ' True.
        Processing_WhenNewSurveyAdded = True

        Try
            Dim xmin As DateTime = DefaultDate
            Dim xmax As DateTime = DefaultDate
            ' At least two surveys are needed on the work curve; its last survey's MD is the
            ' deepest depth to cover.
            If (indexWorkCurve <> -1 AndAlso CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count >= 2) Then
                Dim maxMD_surveys As Double = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).MD
                Dim maxEndSurvey As Double = -99999.99

                If frm3D.RTDataSet.NavSurveysAnalysis.Rows.Count > 0 Then
                    ' DataTable.Select with an aggregate returns every row whose EndSurvey equals
                    ' the column maximum; the last match is used. If nothing matches, the loop
                    ' below scans all rows for the largest EndSurvey.
                    Dim rows As DataRow() = frm3D.RTDataSet.NavSurveysAnalysis.Select("EndSurvey = MAX(EndSurvey)")
                    If rows.GetUpperBound(0) >= 0 Then
                        maxEndSurvey = rows(rows.GetUpperBound(0))("EndSurvey")
                    Else
                        For ii As Integer = frm3D.RTDataSet.NavSurveysAnalysis.Rows.Count - 1 To 0 Step -1
                            maxEndSurvey = Math.Max(CDbl(frm3D.RTDataSet.NavSurveysAnalysis.Rows(ii)("EndSurvey")), maxEndSurvey)
                        Next ii
                    End If
                    ' -99999.99 left unchanged means no usable maximum was found, so the analysis
                    ' is built from depth 0. Otherwise only new depth is covered: with the deepest
                    ' EndSurvey at 1500 and the last survey at 1590, 1500–1590 is rebuilt, and a
                    ' last survey at or above 1500 in the table does nothing.
                    If maxEndSurvey = -99999.99 Then
                        ''do LTFEED
                        BuildSurveysAnalysisData(0, maxMD_surveys, "WhenNewSurveyAdded", True, xmin, xmax)
                    Else
                        If maxMD_surveys > maxEndSurvey Then
                            ''do LTFEED
                            BuildSurveysAnalysisData(maxEndSurvey, maxMD_surveys, "WhenNewSurveyAdded", True, xmin, xmax)
                        End If
                    End If
                Else
                    ''Do LTFEED
                    BuildSurveysAnalysisData(0, maxMD_surveys, "WhenNewSurveyAdded", True, xmin, xmax)
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "WhenNewSurveyAdded")
        Finally
            ''reset flag
            Processing_WhenNewSurveyAdded = False
        End Try
    End Sub

    Public Sub WriteKPIData(ByVal FileName As String, ByVal XMLPath As String, ByVal minDateTime As DateTime, ByVal maxDateTime As DateTime, Optional ByVal blnAppend As Boolean = False)
        Dim t As DateTime = Now
        Try

            ''find path and create in case it doesnt exist
            If Not Directory.Exists(ApplicationPath & "\KPIData\") Then
                ' The KPIData root and the well's subfolder are created on demand, so the
                ' StreamWriter below can open CSVPath.
                Directory.CreateDirectory(ApplicationPath & "\KPIData\")
            End If

            ''get path of well
            Dim wellpath As String = ApplicationPath & "\KPIData\" & curJob.wellname & "\"
            If Not Directory.Exists(wellpath) Then Directory.CreateDirectory(wellpath)
            Dim CSVPath As String = wellpath & FileName

            ''Load XML logdata file
            If Not File.Exists(XMLPath) Then Exit Sub
            Dim contents As String = ""

            Dim clsLogDataOut As WITSML_1_3_1_1.obj_logs = Nothing
            Dim clsLogData As WITSML_1_3_1_1.obj_log = Nothing
            ' The whole XML file is read into a string first; a missing or empty file ends the
            ' method before any CSV is opened.
            Using reader As New StreamReader(XMLPath)

                contents = reader.ReadToEnd
                reader.Close()
                If contents = "" Then Exit Sub

                ' A deserialization failure is logged and ends the method, leaving clsLogDataOut
                ' Nothing, so no CSV is written.
                Dim x As XmlSerializer = New XmlSerializer(GetType(WITSML_1_3_1_1.obj_logs))

                'Deserialize the current string and extract out the object
                Using ts As New StringReader(contents)
                    Using tr As XmlReader = New XmlTextReader(ts)

                        Dim xResult As Object = New Object()
                        Try
                            xResult = x.Deserialize(tr)
                            clsLogDataOut = CType(xResult, WITSML_1_3_1_1.obj_logs)
                        Catch ex As Exception
                            LogException(ex, "", "")
                            Exit Sub
                        Finally
                            tr.Close()
                            ts.Close()
                        End Try
                    End Using
                End Using
            End Using

            ' Only the first log in the collection is used; every later step reads logCurveInfo
            ' and logData from clsLogData.
            If clsLogDataOut IsNot Nothing AndAlso clsLogDataOut.log.Count > 0 AndAlso clsLogDataOut.log(0) IsNot Nothing Then clsLogData = clsLogDataOut.log(0)

            ' Opening with blnAppend False truncates any existing CSV, while True adds rows after
            ' what is already there without repeating the headers.
            Using w As StreamWriter = New StreamWriter(CSVPath, blnAppend)
                Dim mdMin As DateTime
                Dim mdMax As DateTime
                Dim bitDepthMin As Double
                Dim bitDepthMax As Double

                If blnAppend = False Then
                    Dim strMnemonics As String = ""
                    Dim strUOM As String = ""
                    Dim strDesc As String = ""
                    Dim i As Integer = 0
                    Dim internalInd As Integer = -1
                    Try
                        ''tag nav data with channel name.
                        For i = 0 To clsLogData.logCurveInfo.Count - 1
                            Dim lcurve As WITSML_1_3_1_1.cs_logCurveInfo = clsLogData.logCurveInfo(i)

                            ''Build strMnemonics based on array TS index and Channelnames 
                            internalInd = -1

                            ' Each logCurveInfo position i is mapped through arrTimeIndex to an
                            ' internal channel whose name is used as the mnemonic. Curves beyond
                            ' arrTimeIndex's bound get no header column, and a mapping of -1 shows
                            ' a message and ends the method.
                            If i <= arrTimeIndex.GetUpperBound(0) Then
                                internalInd = arrTimeIndex(i)
                                If internalInd = -1 Then
                                    MessageBox.Show("Please check the ""RT Config"" form because the number of logCurveInfo from WITSML server is different from the number of configured channels.")
                                    Exit Sub
                                End If

                                strMnemonics &= GetChannelName(internalInd) & ","
                                strUOM &= lcurve.unit & ","
                                strDesc &= lcurve.curveDescription & ","
                            End If
                            lcurve = Nothing
                        Next

                    Catch ex As Exception
                        LogException(ex, "", "")
                        If DebugMode Then MessageBox.Show(minDateTime & vbTab & "i = " & i & " ; internalInd = " & internalInd & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Build strMnemonics")
                    End Try

                    ''additional headers
                    strMnemonics &= "Delta,Survey_Inc,Survey_Azm,Survey_MD,Slide TF,Drill Mode,IsGTF,Survey_TF,Survey_DLS,Motor Yield,MetaData1,MetaData2,"
                    ' The fixed extra columns are 19: Delta, then nine survey columns, two
                    ' metadata columns and seven point columns. Each data row fills them in the
                    ' same order.
                    strMnemonics &= "Pt Depth,Pt Inc,Pt Azm,Pt NS,Pt EW,Pt TVD,Pt DLS,"
                    strUOM &= "s,deg,deg,length Unit,deg, , ,deg,length Unit/deg,,,,,,,,,,,"
                    strDesc &= "Delta Time,Survey Inc,Survey Azm,Survey MD,Slide TF,Slide or Rotate,Is Gravity TF,Survey TF,Survey DLS,Motor Yield,Metadata 1,Metadata 2,"
                    strDesc &= "Point Depth,Point Inc,Point Azm,Point NS,Point EW,Point TVD,Point DLS,"

                    ' TrimEnd removes every trailing comma, not just the final one, so any empty
                    ' trailing fields on these header lines are dropped.
                    strMnemonics = strMnemonics.TrimEnd(","c)
                    strUOM = strUOM.TrimEnd(","c)
                    strDesc = strDesc.TrimEnd(","c)

                    If strMnemonics <> "" Then
                        w.WriteLine(strMnemonics)
                        w.WriteLine(strUOM)
                        w.WriteLine(strDesc)
                    End If
                End If

                ' The DateTime and HoleDepth positions from TS are needed for every row; if either
                ' is -1, the method ends after the headers are written.
                If TS.DateTime = -1 OrElse TS.HoleDepth = -1 Then
                    Exit Sub
                End If

                mdMin = DefaultDate
                mdMax = DefaultDate
                bitDepthMin = -9999.95
                bitDepthMax = -9999.95

                ' The first and last rows with enough fields give the time and hole-depth bounds,
                ' scanning forward for the minimum and backward for the maximum; an empty depth
                ' counts as 0.
                If clsLogData.logData.Count > 1 Then
                    ''mdMin
                    Dim arrData As String()
                    For i As Integer = 0 To clsLogData.logData.Count - 1
                        arrData = clsLogData.logData(i).Split(","c)

                        If arrData.GetUpperBound(0) >= TS.DateTime AndAlso arrData.GetUpperBound(0) >= TS.HoleDepth Then
                            mdMin = GetUtcTime(arrData(TS.DateTime))
                            bitDepthMin = If(String.IsNullOrEmpty(arrData(TS.HoleDepth)), 0, arrData(TS.HoleDepth))
                            Exit For
                        End If
                    Next

                    ''mdMax
                    For i As Integer = clsLogData.logData.Count - 1 To 0 Step -1
                        arrData = clsLogData.logData(i).Split(","c)

                        If arrData.GetUpperBound(0) >= TS.DateTime AndAlso arrData.GetUpperBound(0) >= TS.HoleDepth Then
                            mdMax = GetUtcTime(arrData(TS.DateTime))
                            bitDepthMax = If(String.IsNullOrEmpty(arrData(TS.HoleDepth)), 0, arrData(TS.HoleDepth))
                            Exit For
                        End If
                    Next

                    Dim alsNavSurveyAnalysis As New List(Of clsQuickSurvey)
                    Dim navTricky As String
                    ' Survey stations are fetched only when both times were found; otherwise the
                    ' list stays empty and no row gets survey columns.
                    If mdMin <> DefaultDate AndAlso mdMax <> DefaultDate Then
                        navTricky = ""

                        ''Get list NAVSurveysAnalysis from bitDepthMin to bitDepthMax
                        alsNavSurveyAnalysis = GetListDataFromNAVSurveysAnalysis(bitDepthMin, bitDepthMax)
                    End If

                    t = Now

                    ''variables to store surveyAnalysis row
                    Dim indCurMin As Integer = -1
                    ' indCurMin and indCurMax index the survey stations bracketing the current
                    ' depth, and curBitDepthMin and curBitDepthMax hold their MDs. -1 and -9999.95
                    ' mean none is locked yet.
                    Dim indCurMax As Integer = -1

                    Dim curBitDepthMin As Double = -9999.95
                    Dim curBitDepthMax As Double = -9999.95

                    ' Deepest hole depth whose metadata has already been written; a later row at
                    ' the same or a shallower depth gets empty metadata fields.
                    Dim alreadywritten As Double = -9999.95

                    Dim arr As String()
                    Dim indArr As Integer = -1
                    Dim tmpCurHoleDepth As Double = -9999.95
                    Dim tmpCurBitDepth As Double = -9999.95
                    Dim deltaT As Double = 0.0R
                    Dim blnIsSlide As Boolean = False
                    Dim tmpDT As DateTime
                    ' dTPrev only advances on rows inside the time window, so Delta is the gap to
                    ' the previous written row.
                    Dim dTPrev As DateTime = DefaultDate

                    ''Re-write logdata
                    For i As Integer = 0 To clsLogData.logData.Count - 1
                        ' Rows are assumed to run in time order: rows before minDateTime are
                        ' skipped, and the first row after maxDateTime ends the loop.
                        If clsLogData.logData(i) Is Nothing Then Continue For
                        If clsLogData.logData(i).Trim = "" Then Continue For

                        arr = clsLogData.logData(i).Split(","c)
                        ''Convert Date time from UTC => local tz and make format
                        indArr = arr.GetUpperBound(0)

                        ''Reset variables each loop
                        tmpCurHoleDepth = -9999.95
                        tmpCurBitDepth = -9999.95
                        deltaT = 0.0R
                        blnIsSlide = False

                        If indArr >= TS.DateTime AndAlso indArr >= TS.HoleDepth Then
                            tmpDT = (GetUtcTime(arr(TS.DateTime))).ToLocalTime
                            ''FileName Minmal date and maximal date
                            If tmpDT < minDateTime Then
                                Continue For
                            ElseIf tmpDT > maxDateTime Then
                                Exit For
                            End If

                            ' The time field is rewritten in place as local time in a fixed text
                            ' format before the row is joined back into CSV text.
                            Dim strDT As String = Format(tmpDT, "MM/dd/yy hh:mm:ss tt")

                            ''find delta time
                            If i > 0 AndAlso dTPrev <> DefaultDate Then deltaT = (tmpDT - dTPrev).TotalSeconds

                            ' Delta is in seconds; rows at 10:00:00 and then 10:00:05 give 5 for
                            ' the second row. The first written row keeps 0.
                            dTPrev = tmpDT

                            ''fix for datatype cast of gh file: 7/13/15
                            arr(TS.DateTime) = strDT

                            If Not String.IsNullOrEmpty(arr(TS.HoleDepth)) Then tmpCurHoleDepth = arr(TS.HoleDepth)
                            ' Bit depth is read only when TS.BitDepth is above 0. Otherwise it
                            ' stays -9999.95, and the on-bottom test below cannot pass for real
                            ' depths.
                            If TS.BitDepth > 0 Then tmpCurBitDepth = arr(TS.BitDepth)

                            ' blnIsSlide is true when hole depth is set and bit depth lies within
                            ' 0.01 of it; this is the only condition under which survey columns
                            ' are written.
                            blnIsSlide = IIf(tmpCurHoleDepth <> -9999.95 AndAlso Math.Abs(tmpCurHoleDepth - tmpCurBitDepth) < 0.01, True, False)

                            If alsNavSurveyAnalysis.Count > 1 Then
                                ' When depth falls below the locked station's MD, the lock is
                                ' searched again from the start of the list. Before any lock,
                                ' curBitDepthMin is -9999.95, so this branch stays idle until the
                                ' first lock below.
                                If (blnIsSlide AndAlso tmpCurHoleDepth < curBitDepthMin) Then

                                    For k As Integer = 0 To alsNavSurveyAnalysis.Count - 1
                                        If Math.Abs(tmpCurHoleDepth - alsNavSurveyAnalysis(k).MD) < 0.01 Then
                                            indCurMin = k
                                            curBitDepthMin = alsNavSurveyAnalysis(indCurMin).MD

                                            ''reset indCurMax
                                            For m As Integer = indCurMin + 1 To alsNavSurveyAnalysis.Count - 1
                                                If alsNavSurveyAnalysis(m).MD > tmpCurHoleDepth Then
                                                    indCurMax = m
                                                    curBitDepthMax = alsNavSurveyAnalysis(indCurMax).MD
                                                    Exit For
                                                End If
                                            Next m

                                            Exit For
                                        End If
                                    Next k
                                End If
                            End If

                            ''debugging data segment/All portions
                            Dim NavPortionStrData As String = ""

                            If alsNavSurveyAnalysis.Count > 1 Then
                                ' The first lock happens on the first qualifying row whose hole
                                ' depth matches a station MD within 0.01; indCurMax becomes the
                                ' next station deeper than that depth.
                                If indCurMin = -1 Then
                                    If blnIsSlide Then
                                        For k As Integer = 0 To alsNavSurveyAnalysis.Count - 1
                                            If Math.Abs(tmpCurHoleDepth - alsNavSurveyAnalysis(k).MD) < 0.01 Then
                                                indCurMin = k
                                                curBitDepthMin = alsNavSurveyAnalysis(indCurMin).MD

                                                ''reset indCurMax
                                                For m As Integer = indCurMin + 1 To alsNavSurveyAnalysis.Count - 1
                                                    If alsNavSurveyAnalysis(m).MD > tmpCurHoleDepth Then
                                                        indCurMax = m
                                                        curBitDepthMax = alsNavSurveyAnalysis(indCurMax).MD
                                                        Exit For
                                                    End If
                                                Next m

                                                Exit For
                                            End If
                                        Next k
                                    End If
                                End If
                            End If

                            ' Every field of the source row is copied, including fields with no
                            ' header column, then Delta is appended.
                            For n As Integer = 0 To indArr
                                NavPortionStrData &= arr(n) & ","
                            Next n
                            NavPortionStrData &= deltaT & ","

                            If alsNavSurveyAnalysis.Count > 1 Then
                                ' Once depth reaches the upper station, the bracket moves on. With
                                ' stations 1000, 1030 and 1060 and a lock at 1000/1030, depth
                                ' 1030.005 moves min to 1030 and max to 1060. Depth 1045 keeps min
                                ' at 1000 and moves max to 1060.
                                If indCurMin >= 0 AndAlso tmpCurHoleDepth >= 0 AndAlso blnIsSlide Then
                                    If tmpCurHoleDepth >= curBitDepthMax Then
                                        If Math.Abs(tmpCurHoleDepth - curBitDepthMax) < 0.01 Then
                                            indCurMin = indCurMax
                                            curBitDepthMin = curBitDepthMax
                                        End If

                                        ''Set values for next item (done)
                                        For m As Integer = indCurMin + 1 To alsNavSurveyAnalysis.Count - 1
                                            If alsNavSurveyAnalysis(m).MD > tmpCurHoleDepth Then
                                                indCurMax = m
                                                curBitDepthMax = alsNavSurveyAnalysis(indCurMax).MD
                                                Exit For
                                            End If
                                        Next m
                                    End If
                                End If

                                ''Handle Nav portion MY, Dirtection, Tool face, TF Dir and LP Data
                                If blnIsSlide AndAlso Math.Abs(tmpCurHoleDepth - curBitDepthMin) < 0.01 Then
                                    ' Survey columns are filled only on rows sitting within 0.01
                                    ' of the locked lower station. The nine survey fields come
                                    ' first, with mode written as Slide or Rotate and GTF as 1 or
                                    ' 0.
                                    Dim clsSLT As clsQuickSurvey = alsNavSurveyAnalysis.Item(indCurMin)
                                    NavPortionStrData &= clsSLT.SurveyInc & "," & clsSLT.SurveyAzm & "," & clsSLT.SurveyMD & "," & clsSLT.TFO & "," & IIf(clsSLT.SurveyMode = clsQuickSurvey.Survgenmode.Slide, "Slide", "Rotate") & "," & IIf(clsSLT.TFDir = clsQuickSurvey.TFType.GTF, 1, 0) & "," & clsSLT.SurveyTF & "," & clsSLT.SurveyDLS & "," & clsSLT.MotorYield & ","
                                    clsSLT = Nothing

                                    ' Metadata is written for the first row at a new depth; later
                                    ' rows at that depth get two empty fields instead.
                                    If tmpCurHoleDepth > alreadywritten Then
                                        Dim xMetaData2 As String = alsNavSurveyAnalysis(indCurMin).MetaData2
                                        NavPortionStrData &= alsNavSurveyAnalysis(indCurMin).MetaData1 & ","
                                        If xMetaData2 <> "" Then
                                            NavPortionStrData &= xMetaData2 & ","

                                            Dim cls As clsQuickSurvey = alsNavSurveyAnalysis.Item(indCurMin)
                                            NavPortionStrData &= cls.MD & "," & cls.INC & "," & cls.AZM & "," & cls.NS & "," & cls.EW & "," & cls.TVD & "," & cls.DLS
                                            cls = Nothing
                                            NavPortionStrData &= ","

                                        Else
                                            ' The trailing "@," protects empty fields:
                                            ' TrimEnd(",") stops at "@", and TrimEnd("@") then
                                            ' removes it, so the commas before it stay and the
                                            ' column count holds.
                                            NavPortionStrData &= ","

                                            Dim cls As clsQuickSurvey = alsNavSurveyAnalysis.Item(indCurMin)
                                            NavPortionStrData &= cls.MD & "," & cls.INC & "," & cls.AZM & "," & cls.NS & "," & cls.EW & "," & cls.TVD & "," & cls.DLS
                                            cls = Nothing
                                            NavPortionStrData &= "@,"
                                        End If
                                        alreadywritten = tmpCurHoleDepth
                                    Else
                                        ' Repeated depth: both metadata fields are left empty, but
                                        ' the seven point fields are still written.
                                        NavPortionStrData &= ",,"

                                        Dim cls As clsQuickSurvey = alsNavSurveyAnalysis.Item(indCurMin)
                                        NavPortionStrData &= cls.MD & "," & cls.INC & "," & cls.AZM & "," & cls.NS & "," & cls.EW & "," & cls.TVD & "," & cls.DLS
                                        cls = Nothing

                                        NavPortionStrData &= "@,"
                                    End If
                                Else
                                    'Handle when not slide after a slide portion.
                                    NavPortionStrData &= ",,,,,,,,,,,,,,,,,@,"
                                End If
                            Else
                                'Handle when not slide after a slide portion.
                                NavPortionStrData &= ",,,,,,,,,,,,,,,,,@,"
                            End If
                            ' In the no-survey case, ",,,,,,,,,,,,,,,,,@," becomes 17 commas after
                            ' both trims. With the comma after Delta that gives exactly 18 empty
                            ' fields, one for each column after Delta.
                            NavPortionStrData = NavPortionStrData.TrimEnd(","c)
                            NavPortionStrData = NavPortionStrData.TrimEnd("@"c)

                            ''Write to csv file
                            w.WriteLine(NavPortionStrData)

                        End If ''If detected TimeIndex is not -1 => create csv files
                    Next
                End If
                w.Close()
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "WriteKPIData")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the MD on the proposal curve closest to a chosen point of the plan stored under key
    ''' "6" in curXProjections, or -9999.95 when that plan has fewer than two points or any step
    ''' fails.
    ''' </summary>
    Public Function GetMDonPlanFromTargetCurve() As Double
        ''Call this function when user changed at combobox
        Dim mdToTarget As Double = -9999.95
        Try
            Dim xPlan As XSurv = curXProjections(CStr(6))
            If xPlan IsNot Nothing AndAlso xPlan.XSurvey.Count > 1 Then
                Dim xpoint As D3DVECTOR

                Dim subseaLast As Double = 0.0R
                Dim tvdLast As Double = 0.0R
                Dim AbsTvdLast As Double = 0.0R
                Dim dleg As Integer = xPlan.XSurvey.Count - 1
                ' If the last plan point's DLS is below 0.01, the point before it is used instead;
                ' a five-point plan with a last DLS of 0 uses index 3.
                If xPlan.XSurvey(xPlan.XSurvey.Count - 1).DLS < 0.01 Then
                    dleg = xPlan.XSurvey.Count - 2
                End If

                Dim md As Proximity.mindist
                ' The vector is laid out as x = EW, y = SubSea minus RefTVDtosubsea, and z = NS,
                ' the order passed to Proximity.PointoCurve.
                With xPlan.XSurvey(dleg)
                    xpoint.x = .EW
                    xpoint.y = (.SubSea - xPlan.RefTVDtosubsea)
                    xpoint.z = .NS

                    subseaLast = .SubSea
                    AbsTvdLast = .AbsoluteTVD
                    tvdLast = .TVD
                End With

                ' PointoCurve measures against the curve at indexProposalCurve; only its MDTo
                ' field is returned.
                md = Proximity.PointoCurve(indexProposalCurve, xpoint)

                mdToTarget = md.MDTo
            End If
            GetMDonPlanFromTargetCurve = mdToTarget
        Catch ex As Exception
            ' Any exception returns the same -9999.95 marker used for a missing plan, so callers
            ' cannot tell the two apart.
            GetMDonPlanFromTargetCurve = -9999.95
            LogException(ex, "", "")
        End Try
    End Function

End Module
