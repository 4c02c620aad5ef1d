' Gathers slide (sliding-mode) drilling data for the working curve from the NavSurveysAnalysis and
' NavDataPoints tables, and turns survey points into slide stations. The parameterised
' GetSlideDataFromNAVSurveysAnalysis picks a window of real surveys around a requested MD. It
' loads the stored survey points for that window, or the calculator's virtual surveys past the
' last real survey, and trims them to the run that shares the slide's TF direction. The
' parameterless overload loads every stored slide list into the curve's SlideStuff and SlideTag
' dictionaries and draws it in 3D, UpdateSlideListToDB writes a station list back as JSON, and
' GetSlideListFromDataPts_UseRPMandTorque converts survey points into RTSlideStation records. The
' database methods key rows by the job's pdtID plus an objID built as
' "<indexWorkCurve>_<timeloguid>", so they depend on indexWorkCurve and LT_Viewer.curJob being set
' first, and both readers raise CollectingSlideData while they run.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports GemBox.Spreadsheet
Imports Newtonsoft.Json.Linq
Imports System.Math


Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents ROP As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Returns the surveys around the slide that contains InputMD, or Nothing when there is no
    ''' working curve, there are fewer than three real surveys, no window can be found, or the
    ''' result is empty. InputMD arrives as text and is converted at each comparison, so a
    ''' non-numeric value throws at the first comparison, before any Try block.
    ''' </summary>
    Public Function GetSlideDataFromNAVSurveysAnalysis(ByVal InputMD As String) As List(Of clsQuickSurvey)
        If indexWorkCurve = -1 Then Return Nothing
        If CurXSurveys.Item(indexWorkCurve).XSurvey.Count < 3 Then Return Nothing

        'them theo real surveys tu NavSurveysAnalysis
        Dim FinalSlideDataList As New List(Of clsQuickSurvey)
        ' Collects deserialized survey points and any appended virtual surveys in MD order; this
        ' is the list that gets trimmed and returned.
        Dim AllDataList As New List(Of clsQuickSurvey) 'list nay dung de chua data lay tu NAVSurveysAnalysis
        ' Set when the window ends at the last real survey, so that virtual surveys past it are
        ' appended after the database rows.
        Dim HasAddLastVirtualSurvList As Boolean = False

        Dim StartPointIndex As Integer = -1
        Dim EndPointIndex As Integer = -1


        Dim LastSurvIndex As Integer = CurXSurveys.Item(indexWorkCurve).XSurvey.Count - 1
        Dim LastMD As Double = CurXSurveys.Item(indexWorkCurve).XSurvey(LastSurvIndex).MD
        ' Beyond the last real survey, data can only come from
        ' QuickSurveyCalculator.VirtualSurveys; with two or fewer virtual surveys the method gives
        ' up.
        If CDbl(InputMD) > LastMD Then
            'input MD is deeper than last MD, only get data from VirtualSurveys

            If QuickSurveyCalculator.VirtualSurveys IsNot Nothing AndAlso QuickSurveyCalculator.VirtualSurveys.Count > 2 Then
                Dim StartVirtualIndex As Integer = -1
                ' Scans backward for the last virtual survey at or above LastMD; the one after it
                ' is the first virtual survey deeper than any real survey. Example: virtual MDs
                ' 1000, 1010, 1020 with LastMD 1010 give StartVirtualIndex 2.
                For i As Integer = QuickSurveyCalculator.VirtualSurveys.Count - 1 To 0 Step -1
                    If QuickSurveyCalculator.VirtualSurveys.Item(i).MD <= LastMD Then
                        StartVirtualIndex = i + 1
                        Exit For
                    End If
                Next

                ' Stays -1 if every virtual survey is deeper than LastMD. In that case, or when no
                ' virtual survey matches InputMD, Start and End stay -1, the real-survey search
                ' below finds no MD at or past InputMD, and the method returns Nothing.
                If StartVirtualIndex > 0 Then

                    Dim IndexOfInputMD As Integer = -1
                    For i As Integer = StartVirtualIndex To QuickSurveyCalculator.VirtualSurveys.Count - 1
                        ' Matches InputMD within 0.01 so that rounding in stored MDs still hits;
                        ' for example, 1234.005 matches an input of 1234.
                        If Math.Abs(QuickSurveyCalculator.VirtualSurveys.Item(i).MD - InputMD) <= 0.01 Then
                            IndexOfInputMD = i
                            Exit For
                        End If
                    Next

                    If IndexOfInputMD > 0 Then
                        'also search for real survey in here just to make sure the surveys are in the same mode
                        Dim LastRealSurveyBeforeInputMDInVirtual As Integer = -1
                        ' Walks back from just above the InputMD survey to the first deep virtual
                        ' survey. It stops at the nearest real-time survey or the nearest change
                        ' of TF direction relative to the survey at InputMD, and that point bounds
                        ' the slide from above.
                        For i As Integer = IndexOfInputMD - 1 To StartVirtualIndex Step -1
                            If QuickSurveyCalculator.VirtualSurveys.Item(i).SurveyMode = clsQuickSurvey.Survgenmode.RealTime OrElse QuickSurveyCalculator.VirtualSurveys.Item(IndexOfInputMD).TFDir <> QuickSurveyCalculator.VirtualSurveys.Item(i).TFDir Then
                                LastRealSurveyBeforeInputMDInVirtual = i
                                Exit For
                            End If
                        Next
                        ' Once a boundary is found, the whole answer comes from virtual surveys:
                        ' everything from the boundary to the end is collected, the database query
                        ' is skipped, and TrimSlideList cuts the list down.
                        If LastRealSurveyBeforeInputMDInVirtual >= 0 Then
                            'we already find vitual survey that match virtual survey => set it to the end
                            For j As Integer = LastRealSurveyBeforeInputMDInVirtual To QuickSurveyCalculator.VirtualSurveys.Count - 1
                                Dim SurvTemp As clsQuickSurvey = QuickSurveyCalculator.VirtualSurveys.Item(j)
                                AllDataList.Add(SurvTemp)
                            Next
                            GoTo TrimSlideList
                        Else

                            ' No boundary among the deep virtual surveys means the slide started
                            ' among the real surveys. The window is then the last few real surveys
                            ' (ten surveys give indices 6 to 9), and the virtual tail is appended
                            ' after the query.
                            EndPointIndex = LastSurvIndex
                            If EndPointIndex - 3 >= 0 Then
                                StartPointIndex = EndPointIndex - 3
                            ElseIf EndPointIndex - 2 >= 0 Then
                                StartPointIndex = EndPointIndex - 2
                            Else
                                StartPointIndex = EndPointIndex - 1
                            End If
                        End If

                    End If

                End If
            Else
                Return Nothing
            End If


        End If
        'slide sheet analysis in the middle of last one and first one and slide sheet for VC
        If StartPointIndex = -1 AndAlso EndPointIndex = -1 Then
            ' Finds the first real survey at or deeper than InputMD; if InputMD is deeper than
            ' every survey, EndPointIndex stays -1 and the method returns Nothing.
            For i As Integer = 0 To LastSurvIndex
                ' into here if CurXSurveys.count >= 3, so we minu 1 only
                If CurXSurveys.Item(indexWorkCurve).XSurvey(i).MD >= CDbl(InputMD) Then
                    EndPointIndex = i
                    Exit For
                End If
            Next


            If EndPointIndex < 0 Then Return Nothing

            ' The window reaches up to three surveys above the match and up to two below it.
            ' Example: a match at index 5 of 10 gives indices 2 to 7, while a match at index 0
            ' gives Start -1 and the method returns Nothing.
            If EndPointIndex - 3 >= 0 Then
                StartPointIndex = EndPointIndex - 3
            ElseIf EndPointIndex - 2 >= 0 Then
                StartPointIndex = EndPointIndex - 2
            Else
                StartPointIndex = EndPointIndex - 1
            End If
            If StartPointIndex < 0 Then Return Nothing

            If EndPointIndex + 2 <= LastSurvIndex Then
                EndPointIndex = EndPointIndex + 2
            ElseIf EndPointIndex + 1 <= LastSurvIndex Then
                EndPointIndex = EndPointIndex + 1
            End If
        End If

        ' Whenever the window touches the last real survey (for example, a match at index 8 of 10
        ' stretched to 9), the stored rows are followed by virtual surveys.
        If EndPointIndex = LastSurvIndex Then HasAddLastVirtualSurvList = True

        Dim StartDepth As Double = CurXSurveys.Item(indexWorkCurve).XSurvey(StartPointIndex).MD
        Dim EndDepth As Double = CurXSurveys.Item(indexWorkCurve).XSurvey(EndPointIndex).MD
        ' The flag stays raised for the database read; it is lowered in Finally and again after
        ' trimming.
        CollectingSlideData = True

        Dim MDString As String = ""
        Dim SQLString As String = ""
        Dim command As SqlCommand = Nothing
        Dim connection As New SqlConnection(RTConnect)
        Dim ShowNavTimeLog As Boolean = False
        Dim LogNavTimeStr As String = ""
        Dim t1Nav As Date = Now
        Try
            OpenSQL_Connection(connection)
            If ShowNavTimeLog Then GetInterval("Open Connection", t1Nav, LogNavTimeStr)
            ' objID ties stored rows to this curve and job; every query in this class builds it
            ' the same way.
            Dim strTraceName As String = CStr(indexWorkCurve) + "_" + LT_Viewer.curJob.timeloguid
            ' Picks analysis rows that start inside [StartDepth, EndDepth); ORDER BY keeps the
            ' concatenated points in depth order, which the MD scans during trimming rely on.
            SQLString = "SELECT StartSurvey, EndSurvey, FastSerializedData " & _
                        "FROM NavSurveysAnalysis " & _
                        "WHERE ID = @ID AND " & _
                        "objID = @objID AND " & _
                        "StartSurvey >= @StartDepth AND " & _
                        "StartSurvey < @EndDepth" & _
                        " ORDER BY StartSurvey"

            command = New SqlCommand(SQLString, connection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@objID", strTraceName)
            command.Parameters.AddWithValue("@StartDepth", StartDepth)
            command.Parameters.AddWithValue("@EndDepth", EndDepth)
            Dim sqlReader As SqlDataReader = command.ExecuteReader()

            If sqlReader.HasRows Then
                While sqlReader.Read()
                    Dim StartSurveyNav As Double = -9999.95
                    Dim EndSurveyNav As Double = -9999.95
                    ' A missing or non-numeric depth falls back to the -9999.95 sentinel.
                    If Not Convert.IsDBNull(sqlReader("StartSurvey")) AndAlso IsNumeric(sqlReader("StartSurvey")) Then StartSurveyNav = sqlReader("StartSurvey")
                    If Not Convert.IsDBNull(sqlReader("EndSurvey")) AndAlso IsNumeric(sqlReader("EndSurvey")) Then EndSurveyNav = sqlReader("EndSurvey")

                    If Not Convert.IsDBNull(sqlReader("FastSerializedData")) Then
                        Dim BytearrayNav As Byte() = sqlReader("FastSerializedData")
                        Dim ThisListFromNav As List(Of clsQuickSurvey) = Nothing    'all survey data from nav surveys analysis
                        ' Each row carries one binary-serialized list of survey points; rows that
                        ' yield no points add nothing.
                        Dim GetNavSurveyData As Boolean = ReadFastSerializer(BytearrayNav, ThisListFromNav, True)
                        If ThisListFromNav IsNot Nothing AndAlso ThisListFromNav.Count > 0 Then
                            Dim tempCountNav As Integer = ThisListFromNav.Count
                            AllDataList.AddRange(ThisListFromNav)
                        End If
                    End If
                End While


                'add virtual Surveys to the last window
                If HasAddLastVirtualSurvList Then
                    ' This step runs only when the query returned rows. It finds the virtual
                    ' survey whose MD matches the window's last real survey within 0.01 and
                    ' appends every virtual survey after it, extending the data past the real
                    ' surveys.
                    Dim LastRealSurveyBeforeInputMDInVirtual As Integer = -1

                    For i As Integer = QuickSurveyCalculator.VirtualSurveys.Count - 1 To 0 Step -1
                        If Math.Abs(QuickSurveyCalculator.VirtualSurveys.Item(i).MD - CurXSurveys.Item(indexWorkCurve).XSurvey.Item(EndPointIndex).MD) <= 0.01 Then
                            LastRealSurveyBeforeInputMDInVirtual = i + 1
                            Exit For
                        End If
                    Next
                    If LastRealSurveyBeforeInputMDInVirtual > 0 Then
                        'we already find vitual survey that match virtual survey => set it to the end
                        For i As Integer = LastRealSurveyBeforeInputMDInVirtual To QuickSurveyCalculator.VirtualSurveys.Count - 1
                            Dim SurvTemp As clsQuickSurvey = QuickSurveyCalculator.VirtualSurveys.Item(i)
                            AllDataList.Add(SurvTemp)
                        Next
                    End If
                Else

                End If
            End If ' readReader.HasRows
            If ShowNavTimeLog Then GetInterval("End While", t1Nav, LogNavTimeStr)

        Catch ex As Exception
            ' Errors are logged and shown only in DebugMode; the method still goes on to trim
            ' whatever was collected.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "GetSlideDataFromNAVSurveysAnalysis")
        Finally
            ' Lowers the flag and releases the command and connection even when the read failed.
            CollectingSlideData = False
            If command IsNot Nothing Then command.Dispose()
            CloseSQL_Connection(connection)
            If ShowNavTimeLog Then GetInterval("GetSlideDataFromNAVSurveysAnalysis", t1Nav, LogNavTimeStr)
            If ShowNavTimeLog Then MessageBox.Show(LogNavTimeStr)
        End Try

' Reached either after the database read or directly through GoTo from the virtual-only path.
TrimSlideList:
        Try
            Dim TotalCount As Integer = AllDataList.Count
            Dim ClsSurv1AtMD0Index As Integer = -1

            If TotalCount > 0 Then
                ' Finds the last point at or above InputMD; it anchors the slide, and its TFDir is
                ' the direction that other points are compared against.
                For i As Integer = TotalCount - 1 To 0 Step -1
                    If AllDataList.Item(i).MD <= CDbl(InputMD) Then
                        ClsSurv1AtMD0Index = i
                        Exit For
                    End If
                Next

                ' When the anchor is index 0 or no point matches, trimming is skipped and the list
                ' is returned whole.
                If ClsSurv1AtMD0Index > 0 Then
                    'trim off all survey that is after the of the same tf with slide survey
                    Dim FirstIndex As Integer = -1
                    ' Cuts the tail first, at the first later point that is real-time or has a
                    ' different TF direction. Trimming the tail before the head keeps
                    ' ClsSurv1AtMD0Index valid for the second scan.
                    For i As Integer = ClsSurv1AtMD0Index + 1 To TotalCount - 1
                        If AllDataList.Item(i).SurveyMode = clsQuickSurvey.Survgenmode.RealTime OrElse AllDataList.Item(ClsSurv1AtMD0Index).TFDir <> AllDataList.Item(i).TFDir Then
                            FirstIndex = i
                            Exit For
                        End If
                    Next
                    If FirstIndex > 0 Then
                        AllDataList.RemoveRange(FirstIndex, TotalCount - FirstIndex)
                    End If

                    'trim off all survey that is before the of the same tf with slide survey
                    Dim LastIndex As Integer = -1
                    ' Finds the nearest earlier point that is real-time or has a different TF
                    ' direction. RemoveRange(0, LastIndex) drops only the points before it, so
                    ' that boundary point stays as the first element; for example, a boundary at
                    ' index 3 removes indices 0 to 2.
                    For i As Integer = ClsSurv1AtMD0Index - 1 To 0 Step -1
                        If AllDataList.Item(i).SurveyMode = clsQuickSurvey.Survgenmode.RealTime OrElse AllDataList.Item(ClsSurv1AtMD0Index).TFDir <> AllDataList.Item(i).TFDir Then
                            LastIndex = i
                            Exit For
                        End If
                    Next
                    If LastIndex >= 0 Then
                        AllDataList.RemoveRange(0, LastIndex)
                    End If

                End If

            End If

            ' Shows the MD, WOB and TFO of the first and last points. On an empty list, Item(0)
            ' throws, the empty Catch swallows the exception, and the function ends without a
            ' Return, giving Nothing.
            MessageBox.Show("Start Slide at " & CStr(AllDataList.Item(0).MD) & " ; End Slide at " & CStr(AllDataList.Item(AllDataList.Count - 1).MD) & vbNewLine _
                            & "Start WOB at " & CStr(AllDataList.Item(0).WOB) & " ; End WOB at " & CStr(AllDataList.Item(AllDataList.Count - 1).WOB) & vbNewLine _
                            & "Start TF at " & CStr(AllDataList.Item(0).TFO) & " ; End TF at " & CStr(AllDataList.Item(AllDataList.Count - 1).TFO))

            Return AllDataList
        Catch ex As Exception
        Finally
            ' Lowers the flag on both the database path and the GoTo path.
            CollectingSlideData = False
        End Try

    End Function

    ''' <summary>
    ''' Loads every stored analysis row for the current curve and job, puts each row's slide list
    ''' into the curve's SlideStuff keyed by EndSurvey, and rebuilds its 3D slide. It declares no
    ''' return type and never returns a value, so callers get Nothing.
    ''' </summary>
    Public Function GetSlideDataFromNAVSurveysAnalysis()

        CollectingSlideData = True
        Dim strPipe12 As String = ""

        Dim command As SqlCommand = Nothing
        Dim connection As New SqlConnection(RTConnect)
        Dim ShowNavTimeLog As Boolean = False
        Dim LogNavTimeStr As String = ""
        Dim t1Nav As Date = Now
        Try
            Dim SlideList As New List(Of RTSlideStation)
            OpenSQL_Connection(connection)
            If ShowNavTimeLog Then GetInterval("Open Connection", t1Nav, LogNavTimeStr)
            Dim strTraceName As String = CStr(indexWorkCurve) + "_" + LT_Viewer.curJob.timeloguid
            ' There is no depth filter: all rows of the trace are read in StartSurvey order, so
            ' when two rows share an EndSurvey key, the later row wins.
            strPipe12 = "SELECT StartSurvey, EndSurvey, DrillProfile, FastSerializedSlide " & _
                        "FROM NavSurveysAnalysis " & _
                        "WHERE ID = @ID AND " & _
                        "objID = @objID " & _
                        " ORDER BY StartSurvey"


            command = New SqlCommand(strPipe12, connection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@objID", strTraceName)
            Dim readReader As SqlDataReader = command.ExecuteReader()


            If readReader.HasRows Then
                While readReader.Read()

                    Dim Str3 As String = ""
                    Dim StartSurveyNav As Double = -9999.95
                    Dim EndSurveyNav As Double = -9999.95
                    Dim HasDataFromFast As Boolean = False
                    Dim HasDataFrom3DSlide As Boolean = False

                    If Not Convert.IsDBNull(readReader("StartSurvey")) AndAlso IsNumeric(readReader("StartSurvey")) Then StartSurveyNav = readReader("StartSurvey")
                    If Not Convert.IsDBNull(readReader("EndSurvey")) AndAlso IsNumeric(readReader("EndSurvey")) Then EndSurveyNav = readReader("EndSurvey")
                    If Not Convert.IsDBNull(readReader("DrillProfile")) Then
                        Dim DrillProfileStr As Object = readReader("DrillProfile")
                        ' A DrillProfile containing "S" marks a row that has slide data; this is
                        ' used only when the binary slide list is missing.
                        If Not String.IsNullOrEmpty(DrillProfileStr) AndAlso DrillProfileStr.ToString.Contains("S") Then HasDataFrom3DSlide = True
                    End If

                    Dim CurrentList As List(Of RTSlideStation) = Nothing

                    ' The binary FastSerializedSlide column is preferred; an empty or unreadable
                    ' list leaves CurrentList as Nothing.
                    If Not Convert.IsDBNull(readReader("FastSerializedSlide")) Then
                        Dim Bytearray As Byte() = readReader("FastSerializedSlide")
                        Dim ThisList As New List(Of RTSlideStation)
                        Dim GetSlideData As Boolean = ReadFastSerializer(Bytearray, ThisList, True)
                        If ThisList IsNot Nothing AndAlso ThisList.Count > 0 Then
                            CurrentList = ThisList
                            HasDataFromFast = True
                        End If
                    End If

                    ' Fallback that fetches the JSON str3 column for the same EndSurvey; only the
                    ' first matching row is read.
                    If HasDataFromFast = False AndAlso HasDataFrom3DSlide = True Then

                        Dim SQLString As String = "SELECT str3 FROM NavSurveysAnalysis " & _
                          "WHERE ID = @ID AND " & _
                        "objID = @objID AND " & _
                        "EndSurvey = @EndSurvey"


                        Try


                            ' Uses a second connection because the outer connection is still
                            ' occupied by its open data reader. Failures here are logged and leave
                            ' this row without a list instead of ending the outer loop.
                            Using connection1 As New SqlConnection(RTConnect)
                                connection1.Open()
                                Using command1 As New SqlCommand(SQLString, connection1)
                                    command1.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
                                    command1.Parameters.AddWithValue("@objID", strTraceName)
                                    command1.Parameters.AddWithValue("@EndSurvey", EndSurveyNav)
                                    Using readReader1 As SqlDataReader = command1.ExecuteReader()

                                        If readReader1.HasRows Then

                                            readReader1.Read()

                                            If Not Convert.IsDBNull(readReader1("str3")) Then
                                                Str3 = CStr(readReader1("str3"))
                                                If Str3 <> "" Then
                                                    CurrentList = JsonConvert.DeserializeObject(Of List(Of RTSlideStation))(Str3)
                                                End If
                                            End If
                                        End If ' readReader1.HasRows
                                    End Using
                                End Using
                            End Using

                        Catch ex As Exception
                            LogException(ex, "", "")
                            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace)

                        End Try
                    End If
                    If CurrentList IsNot Nothing AndAlso CurrentList.Count > 0 Then
                        ' Lists are stored only while the working curve exists in CurXSurveys.
                        If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) Then

                            ' Add-or-replace keeps one slide list per EndSurvey depth; rows with
                            ' an unreadable EndSurvey all share the -9999.95 key.
                            If CurXSurveys.Item(indexWorkCurve).SlideStuff.ContainsKey(EndSurveyNav) = False Then
                                CurXSurveys.Item(indexWorkCurve).SlideStuff.Add(EndSurveyNav, CurrentList)
                            Else
                                CurXSurveys.Item(indexWorkCurve).SlideStuff.Item(EndSurveyNav) = CurrentList
                            End If

                            ' The tag entry for this depth is reset to Nothing and then handed to
                            ' Create3DSlideFromList together with the new list.
                            If CurXSurveys.Item(indexWorkCurve).SlideTag.ContainsKey(EndSurveyNav) = False Then
                                CurXSurveys.Item(indexWorkCurve).SlideTag.Add(EndSurveyNav, Nothing)
                            Else
                                CurXSurveys.Item(indexWorkCurve).SlideTag.Item(EndSurveyNav) = Nothing
                            End If


                            Create3DSlideFromList(CurXSurveys.Item(indexWorkCurve).SlideTag.Item(EndSurveyNav), CurrentList, False)
                        End If
                    End If

                End While
            End If ' readReader.HasRows
            If ShowNavTimeLog Then GetInterval("End While", t1Nav, LogNavTimeStr)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "GetSlideDataFromNAVSurveysAnalysis")
        Finally
            ' The flag is lowered and the shared connection is closed whatever happened in the
            ' loop.
            CollectingSlideData = False
            If command IsNot Nothing Then command.Dispose()
            CloseSQL_Connection(connection)
            If ShowNavTimeLog Then GetInterval("GetSlideDataFromNAVSurveysAnalysis", t1Nav, LogNavTimeStr)
            If ShowNavTimeLog Then MessageBox.Show(LogNavTimeStr)
        End Try

    End Function

    ''' <summary>
    ''' Stores a slide-station list as JSON in NavDataPoints.SlideData, in the row for this curve
    ''' and job whose StartDepth equals the given depth exactly. It returns True once the UPDATE
    ''' runs, even when no row matched, and False only when an exception occurs.
    ''' </summary>
    Public Function UpdateSlideListToDB(ByVal SlideList As List(Of RTSlideStation), ByVal StartDepth As Double) As Boolean
        Dim MDString As String = ""
        Dim SQLString As String = ""
        Dim command As SqlCommand = Nothing
        Dim connection As New SqlConnection(RTConnect)
        Dim ShowLogMessage As Boolean = False
        Dim startTime As Date = Now
        Try
            connection.Open()
            ' Uses the same Newtonsoft JSON form of List(Of RTSlideStation) that the parameterless
            ' loader deserializes from str3.
            Dim SlideListStr As String = JsonConvert.SerializeObject(SlideList)
            SQLString = "UPDATE NavDataPoints SET SlideData = @SlideData WHERE ID = @ID AND " & _
                            "objID = @objID AND " & _
                            "StartDepth = @StartDepth "
            command = New SqlCommand(SQLString, connection)
            command.Parameters.AddWithValue("@SlideData", SlideListStr)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@objID", CStr(indexWorkCurve) + "_" + LT_Viewer.curJob.timeloguid)
            command.Parameters.AddWithValue("@StartDepth", StartDepth)
            Dim rowsaffected As Integer = command.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "UpdateSlideListToDB")
            Return False
        Finally
            If command IsNot Nothing Then command.Dispose()
            connection.Close()
            connection = Nothing
            If ShowLogMessage Then GetTimeSpan(startTime, "UpdateSlideListToDB")
        End Try

    End Function

    ''' <summary>
    ''' Converts consecutive survey points into slide stations: each Slide-mode point becomes one
    ''' RTSlideStation whose length runs to the next point. Returns Nothing in Field usage, for
    ''' lists of two or fewer points, when no point lies deeper than LastMaxMD, or when an exception
    ''' occurs.
    ''' </summary>
    Public Function GetSlideListFromDataPts_UseRPMandTorque(ByVal InputList As List(Of clsQuickSurvey), Optional ByVal LastMaxMD As Double = -9999.95, Optional ByVal ThisIsVC As Boolean = False) As List(Of RTSlideStation)
        If intViewer = TypeUsage.Field Then Return Nothing
        If InputList.Count <= 2 Then Return Nothing

        'We already add virtual survey there


        Try
            Dim MyFinalList As New List(Of RTSlideStation)

            Dim StartIndex As Integer = 0
            ' -9999.95 means LastMaxMD was not given; otherwise the scan starts at the first point
            ' deeper than LastMaxMD, so only points beyond that depth are converted.
            If LastMaxMD <> -9999.95 Then

                StartIndex = -1

                For i As Integer = 0 To InputList.Count - 1
                    If InputList.Item(i).MD > LastMaxMD Then
                        StartIndex = i
                        Exit For
                    End If
                Next
                If StartIndex = -1 Then
                    Return Nothing 'already checked
                End If
            End If

            ' Stops one short of the end because each station needs the following point's MD, so
            ' the last point never becomes a station.
            For i As Integer = StartIndex To InputList.Count - 2
                Dim workPoint As clsQuickSurvey = InputList.Item(i)
                If Not ThisIsVC Then Dim tempStr As String = ""
                ' For VC data, the first point deeper than MaxDepthOfVC ends the scan.
                If ThisIsVC AndAlso workPoint.MD > MaxDepthOfVC Then Exit For
                Dim slidingmode As Integer = IIf(workPoint.SurveyMode = clsQuickSurvey.Survgenmode.Slide, 1, 0)
                If slidingmode = 1 Then
                    Dim slideStation As RTSlideStation = New RTSlideStation
                    With slideStation
                        .MD = workPoint.MD
                        .TF = workPoint.TFO
                        ' Length is the MD step to the next point, whatever that point's mode; for
                        ' example, 1000 followed by 1003.5 gives 3.5.
                        .Length = InputList.Item(i + 1).MD - workPoint.MD
                        .RPM = workPoint.RPM
                        .WOB = workPoint.WOB
                        .DiffPress = workPoint.DiffPress
                        .FlowRate = workPoint.FlowRate
                        ' The leading dot binds ROP to the station, not to the form's ROP group
                        ' box field.
                        .ROP = workPoint.ROP
                        .SPP = workPoint.Pressure
                        .Torque = workPoint.Torque
                        .SlideTime = workPoint.TimeStamp
                        .IsGTF = workPoint.TFDir
                        .Hookload = workPoint.Hookload
                        ' A point marked with UseThis False produces a station flagged as having a
                        ' bad TF.
                        .HasBadTF = (workPoint.UseThis = False)
                    End With
                    MyFinalList.Add(slideStation)


                End If

            Next


            Return MyFinalList
        Catch ex As Exception
            ' Exceptions are logged and the function ends without a Return, so the caller gets
            ' Nothing rather than a partial list.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "GetSlideListFromDataPts_UseRPMandTorque")


        End Try

    End Function

End Class
