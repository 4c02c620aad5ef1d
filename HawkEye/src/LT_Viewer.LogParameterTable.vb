' Loads and caches the well's depth log, reads a log's index range, and fills the grids in
' JobConfiguration.DataSet1. ResetLWDDepth fills the module-level depth buffer (arrLWDData,
' maxLWDDepth, HaveCompressDepthLog) from the log that GetWholeLWDLog leaves in CurDepthLog.
' FillDataFortblParameter decodes curve settings stored for a log into a fixed 115-row parameter
' table. ResetGrids and FilterData clear or refill the grids, and FilterData copies rows from
' tblAllLogCurveInfos. Every method catches its own exceptions and passes them to LogException,
' and most also show a message box when DebugMode is on.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Module LT_Viewer

    ''' <summary>
    ''' Rebuilds the depth buffer for the current job's depth log. Afterwards arrLWDData holds
    ''' exactly one element per logData row and HaveCompressDepthLog is True, or the buffer is reset
    ''' to its empty state when nothing usable came back.
    ''' </summary>
    Public Sub ResetLWDDepth()
        Try
            ' The flag stays raised for the whole rebuild, and the Finally block lowers it again
            ' even if an exception escapes.
            resettingLWDDepth = True
            HaveCompressDepthLog = False
            ' -99999 marks "no depth known". It is replaced only when the fetched log carries an
            ' endIndex.
            maxLWDDepth = -99999
            CurDepthLog = Nothing
            ' ReDim without Preserve discards the old rows and allocates slots 0 to 1000000 as a
            ' working buffer, which is trimmed after filling.
            ReDim arrLWDData(1000000)
            ' CurDepthLog was set to Nothing just above, so the test below can only pass if this
            ' call stored a log in it.
            Call GetWholeLWDLog(curJob.wbuid, curJob.depthloguid, "GetLog_StartAndEndIndex", curMinDepth, curMaxDepth)
            ' The AndAlso chain short-circuits, so each later member access runs only after the
            ' earlier ones were found non-null and non-empty.
            If Not CurDepthLog Is Nothing AndAlso CurDepthLog.log.Count > 0 AndAlso CurDepthLog.log(0) IsNot Nothing AndAlso CurDepthLog.log(0).logData IsNot Nothing AndAlso CurDepthLog.log(0).logData.Count > 0 Then
                Try
                    Dim strStartIndex As String = ""
                    Dim strEndIndex As String = ""
                    ' Missing start or end indexes are passed on as empty strings instead of
                    ' failing.
                    If CurDepthLog.log(0).startIndex IsNot Nothing Then strStartIndex = CurDepthLog.log(0).startIndex.Value.ToString
                    If CurDepthLog.log(0).endIndex IsNot Nothing Then strEndIndex = CurDepthLog.log(0).endIndex.Value.ToString
                    ' A failure while updating the master record is logged and swallowed in the
                    ' inner Catch, so the data is still buffered below.
                    Call UpdateTblLogMaster_LWD(curJob.wbuid, curJob.depthloguid, True, "", CurDepthLog, strStartIndex, strEndIndex)
                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateTblLogMaster_LWD in FillDataFortblAllLogCurveInfos")
                End Try
                HaveCompressDepthLog = True
                ' p starts at -1 so the first increment writes slot 0. After the loop, p equals
                ' iCount - 1.
                Dim p As Integer = -1
                Dim iCount As Integer = CurDepthLog.log(0).logData.Count
                If CurDepthLog.log(0).endIndex IsNot Nothing Then maxLWDDepth = CurDepthLog.log(0).endIndex.Value
                For m As Integer = 0 To iCount - 1
                    p += 1
                    arrLWDData(p) = CurDepthLog.log(0).logData(m)
                Next
                ' Trims the buffer to the rows actually copied. For example, 250 logData rows give
                ' p = 249, leaving indices 0 to 249.
                ReDim Preserve arrLWDData(p)
            Else
                ' Puts back the same empty state set at the start, so callers see the sentinel
                ' depth, no log and a fresh buffer.
                maxLWDDepth = -99999
                CurDepthLog = Nothing
                ReDim arrLWDData(1000000)
            End If
        Catch ex As Exception
            ' Errors here are only logged. There is no DebugMode message box, and the Finally
            ' block still clears resettingLWDDepth.
            LogException(ex, "", "")
        Finally
            resettingLWDDepth = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the low and high index of one log through strMin and strMax. The query goes to the
    ''' default server through GetDataFromServer, or to a second WITSML endpoint when a second URL
    ''' or user is given. If the log is missing or has an unsupported index type, both ByRef outputs
    ''' keep whatever the caller passed in.
    ''' </summary>
    Public Sub GetMinMaxForLog(ByVal welluid As String, ByVal wellboreuid As String, ByVal loguid As String, ByRef strMin As String, ByRef strMax As String, Optional ByVal secondUrl As String = "", Optional ByVal secondUS As String = "", Optional ByVal secondPS As String = "")
        Try
            Dim curLogs As WITSML_1_3_1_1.obj_logs
            ' Only secondUrl and secondUS decide the route. A password given without either of
            ' them is ignored.
            If secondUrl = "" AndAlso secondUS = "" Then
                curLogs = GetDataFromServer(welluid, wellboreuid, loguid, "", "GetLog_StartEndRows", "")
            Else
                Dim AdaptWITSML As WITSML = New WITSML()
                Dim logCount As Integer = -1
                Dim logSummary As String = ""

                ' Filters are passed as "name|value" strings that select the well, wellbore and
                ' log by uid. The result is requested as WITSML_1_3_1_1.obj_logs.
                curLogs = AdaptWITSML.GetObject("log", "GetLog_StartEndRows", secondUrl, secondUS, secondPS, GetType(WITSML_1_3_1_1.obj_logs), logCount, logSummary, {"uidWell|" & welluid, "uidWellbore|" & wellboreuid, "uidLog|" & loguid}, "")
            End If
            Dim strIndexType As String = ""
            If Not curLogs Is Nothing AndAlso Not curLogs.log Is Nothing AndAlso curLogs.log.Count >= 1 AndAlso curLogs.log(0) IsNot Nothing Then
                With curLogs.log(0)
                    ' Only datetime and measured-depth indexes are handled. Any other type leaves
                    ' through Exit Sub, and strMin and strMax stay unchanged.
                    Select Case .indexType
                        Case WITSML_1_3_1_1.LogIndexType.datetime : strIndexType = "datetime"
                        Case WITSML_1_3_1_1.LogIndexType.measureddepth : strIndexType = "depth"
                        Case Else : Exit Sub
                    End Select
                    If strIndexType = "depth" Then
                        Dim startDepth As Double = .startIndex.Value
                        Dim endDepth As Double = .endIndex.Value
                        ' The two ends are ordered so strMin is never greater than strMax,
                        ' whichever way the log runs. For example, start 3200 and end 1500 give
                        ' strMin "1500" and strMax "3200".
                        If startDepth < endDepth Then
                            strMin = startDepth
                            strMax = endDepth
                        Else
                            strMin = endDepth
                            strMax = startDepth
                        End If
                        ' Depth results are clamped to the range 0 to 15000. A value of -5 becomes
                        ' 0 and 16250 becomes 15000. The Doubles are stored as strings through
                        ' implicit conversion and read back with CDbl for the comparison.
                        If CDbl(strMin) < 0 Then strMin = 0
                        If CDbl(strMax) > 15000 Then strMax = 15000
                    Else
                        Dim startDateTime As Date = .startDateTimeIndex
                        Dim endDateTime As Date = .endDateTimeIndex
                        If startDateTime < endDateTime Then
                            ' The custom format puts a literal T between date and time and appends
                            ' a literal Z. FFF drops trailing zero fraction digits. No time-zone
                            ' conversion happens here.
                            strMin = Format(startDateTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            strMax = Format(endDateTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        Else
                            strMin = Format(endDateTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                            strMax = Format(startDateTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetMinMaxForLog")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns a new, empty wellbore table with string columns wbuid and wbname, ready for callers
    ''' to fill.
    ''' </summary>
    Public Function CreateTblWellbore() As DataTable
        Dim tmpTable As New DataTable("Wellbores")
        tmpTable.Columns.Add("wbuid", Type.GetType("System.String"))
        tmpTable.Columns.Add("wbname", Type.GetType("System.String"))
        CreateTblWellbore = tmpTable
    End Function

    ''' <summary>
    ''' Returns a new, empty trajectory table with string columns trajuid and trajname.
    ''' </summary>
    Public Function CreateTblTrajectory() As DataTable
        Dim tmpTable As New DataTable("Trajectorys")
        tmpTable.Columns.Add("trajuid", Type.GetType("System.String"))
        tmpTable.Columns.Add("trajname", Type.GetType("System.String"))
        CreateTblTrajectory = tmpTable
    End Function

    ''' <summary>
    ''' Returns a new, empty log-list table whose three string columns hold the uids, name and type
    ''' of each log.
    ''' </summary>
    Public Function CreateLogListTable() As DataTable
        Dim tblLogList_tmp As New DataTable("LogList")
        tblLogList_tmp.Columns.Add("UIDs", Type.GetType("System.String"))
        tblLogList_tmp.Columns.Add("LogName", Type.GetType("System.String"))
        tblLogList_tmp.Columns.Add("LogType", Type.GetType("System.String"))
        CreateLogListTable = tblLogList_tmp
    End Function

    ''' <summary>
    ''' Blanks columns 1 and 2 of every row in the first grid table while keeping the channel names
    ''' in column 0, then removes all rows of tblLogCurveInfo.
    ''' </summary>
    Public Sub ResetGrids()
        Try
            If JobConfiguration.DataSet1.Tables(0) IsNot Nothing AndAlso JobConfiguration.DataSet1.Tables(0).Rows.Count >= 0 Then
                For i As Integer = 0 To JobConfiguration.DataSet1.Tables(0).Rows.Count - 1
                    ' Rows are kept rather than removed, so the fixed channel order built by
                    ' FillDataFortblParameter stays in place for later refills.
                    JobConfiguration.DataSet1.Tables(0).Rows(i).Item(1) = ""
                    JobConfiguration.DataSet1.Tables(0).Rows(i).Item(2) = ""
                Next
            End If
            If JobConfiguration.DataSet1.Tables("tblLogCurveInfo") IsNot Nothing AndAlso JobConfiguration.DataSet1.Tables("tblLogCurveInfo").Rows.Count >= 0 Then
                JobConfiguration.DataSet1.Tables("tblLogCurveInfo").Rows.Clear()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ResetGrids")
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the first table of JobConfiguration.DataSet1 with one row per channel slot from 0
    ''' to 114. It fetches the encoded curve settings of LogUID through GetDataFromTblLogMaster and
    ''' decodes them into LogInfos with DecodeCurveInfos. Each row is then filled from LogInfos,
    ''' with defaults wherever a value is missing.
    ''' </summary>
    Public Sub FillDataFortblParameter(ByRef usingUID As Boolean, ByRef LogInfos(,) As String, ByVal LogUID As String, ByVal LogType As String)
        ' i is declared outside the Try so the Catch can report which channel slot failed.
        Dim i As Integer = -1
        Dim strInfo As String = ""
        Dim startInd As String
        Try
            ' Rows are appended below, so the table must be emptied first. Skipping this would
            ' duplicate every channel on each call.
            JobConfiguration.DataSet1.Tables(0).Rows.Clear()
            ' startInd is a String, so this stores "0".
            startInd = 0
            ' LogType picks the range passed on: JobStartDate/JobEndDate for "Time",
            ' JobStartDate2/JobEndDate2 for "Time2", JobStartInd/JobEndInd for "Depth", and the
            ' SurfDepth pair for any other value, including an empty one.
            If LogType = "Time" Then
                'tblLogMaster
                Call GetDataFromTblLogMaster(curJob.wbuid, LogUID, usingUID, strInfo, "Empty", LogType, startInd, JobStartDate, JobEndDate, "")
            ElseIf LogType = "Time2" Then
                'tblLogMaster
                Call GetDataFromTblLogMaster(curJob.wbuid, LogUID, usingUID, strInfo, "Empty", LogType, startInd, JobStartDate2, JobEndDate2, "")
            ElseIf LogType = "Depth" Then
                'tblLogMaster
                Call GetDataFromTblLogMaster(curJob.wbuid, LogUID, usingUID, strInfo, "Empty", LogType, startInd, JobStartInd, JobEndInd, "")
            Else
                Call GetDataFromTblLogMaster(curJob.wbuid, LogUID, usingUID, strInfo, "Empty", LogType, startInd, SurfDepthStartInd, SurfDepthEndInd, "")
            End If
            ' LogInfos is ByRef. Its second dimension indexes the channel slot and its first
            ' dimension indexes the setting.
            DecodeCurveInfos(strInfo, LogInfos)
            ' When nothing was fetched, the array is reallocated with 11 setting rows and the same
            ' channel bound. Because it is reallocated without Preserve, every element is Nothing,
            ' so every row below receives its defaults.
            If strInfo = "" Then ReDim LogInfos(10, LogInfos.GetUpperBound(1))
            ' Slots past this bound fall back to the defaults instead of reading out of range.
            Dim iCount As Integer = LogInfos.GetUpperBound(1)

            With JobConfiguration.DataSet1.Tables(0).Rows
                ' These names match GetChannelName for slots 0 to 88. Slots 89 to 114 exist only
                ' in this table, and GetChannelName returns "" for them.
                For i = 0 To 114
                    Dim newRow1 As DataRow = JobConfiguration.DataSet1.Tables(0).NewRow
                    Select Case i
                        Case 0 : newRow1(0) = "Log Time"
                        Case 1 : newRow1(0) = "Hole Depth"
                        Case 2 : newRow1(0) = "Bit Depth"
                        Case 3 : newRow1(0) = "Flow Rate"
                        Case 4 : newRow1(0) = "WOB"
                        Case 5 : newRow1(0) = "Pipe Pressure"
                        Case 6 : newRow1(0) = "Hook Load"
                        Case 7 : newRow1(0) = "RPM"
                        Case 8 : newRow1(0) = "ROP"
                        Case 9 : newRow1(0) = "Torque"
                        Case 10 : newRow1(0) = "Inclination"
                        Case 11 : newRow1(0) = "Azimuth"
                        Case 12 : newRow1(0) = "Gravity Toolface"
                        Case 13 : newRow1(0) = "Magnetic Toolface"
                        Case 14 : newRow1(0) = "Gamma"
                        Case 15 : newRow1(0) = "Block Height"
                        Case 16 : newRow1(0) = "TVD"
                        Case 17 : newRow1(0) = "NS"
                        Case 18 : newRow1(0) = "EW"
                        Case 19 : newRow1(0) = "VS"
                        Case 20 : newRow1(0) = "DLS"
                        Case 21 : newRow1(0) = "SPM1"
                        Case 22 : newRow1(0) = "SPM2"
                        Case 23 : newRow1(0) = "SPM3"
                        Case 24 : newRow1(0) = "Total Strokes"
                        Case 25 : newRow1(0) = "Gained Volume"
                        Case 26 : newRow1(0) = "FlowOut Percentage"
                        Case 27 : newRow1(0) = "Inflow"
                        Case 28 : newRow1(0) = "Flow Out Density"
                        Case 29 : newRow1(0) = "Flow In Density"
                        Case 30 : newRow1(0) = "Time Delay"
                        Case 31 : newRow1(0) = "OutFlow Temp."
                        Case 32 : newRow1(0) = "InFlow Temp."
                        Case 33 : newRow1(0) = "Unit Of Gas"
                        Case 34 : newRow1(0) = "Motor RPM"
                        Case 35 : newRow1(0) = "Volume Of Settlement"
                        Case 36 : newRow1(0) = "Volume Of Mixing Pit"
                        Case 37 : newRow1(0) = "Volume Of Suction Pit"
                        Case 38 : newRow1(0) = "MD Of MWD"
                        Case 39 : newRow1(0) = "TVD Of MWD"
                        Case 40 : newRow1(0) = "C1 Methane"
                        Case 41 : newRow1(0) = "C2 Ethane"
                        Case 42 : newRow1(0) = "C3 Propane"
                        Case 43 : newRow1(0) = "IC4 Iso-Butane"
                        Case 44 : newRow1(0) = "NC4 Nor-Butane"
                        Case 45 : newRow1(0) = "IC5 Iso-Pentane"
                        Case 46 : newRow1(0) = "NC5 Nor-Pentane"
                        Case 47 : newRow1(0) = "CO2 Carbon Dioxide"
                        Case 48 : newRow1(0) = "Gamma Ray 2"
                        Case 49 : newRow1(0) = "Trip Tank"
                        Case 50 : newRow1(0) = "Activity Code"
                        Case 51 : newRow1(0) = "Lag Strokes"
                        Case 52 : newRow1(0) = "ECD"
                        Case 53 : newRow1(0) = "Tank 04 Volume"
                        Case 54 : newRow1(0) = "Tank Volume Active"
                        Case 55 : newRow1(0) = "Shallow Resistivity"
                        Case 56 : newRow1(0) = "Deep Resistivity"
                        Case 57 : newRow1(0) = "Conductivity Shallow"
                        Case 58 : newRow1(0) = "Conductivity Deep"
                        Case 59 : newRow1(0) = "Sonic Log"
                        Case 60 : newRow1(0) = "Annular (Casing) Pressure"
                        Case 61 : newRow1(0) = "Depth Returns"
                        Case 62 : newRow1(0) = "Porosity Tool 1"
                        Case 63 : newRow1(0) = "Porosity Tool 2"
                        Case 64 : newRow1(0) = "Formation Density"
                        Case 65 : newRow1(0) = "Caliper"
                        Case 66 : newRow1(0) = "Pore Pressure Grad"
                        Case 67 : newRow1(0) = "Frac Pressure Grad"
                        Case 68 : newRow1(0) = "Tank 05 Volume"
                        Case 69 : newRow1(0) = "Tank 06 Volume"
                        Case 70 : newRow1(0) = "Tank 07 Volume"
                        Case 71 : newRow1(0) = "Tank 08 Volume"
                        Case 72 : newRow1(0) = "Tank 09 Volume"
                        Case 73 : newRow1(0) = "Tank 10 Volume"
                        Case 74 : newRow1(0) = "Trip Tank 2"
                        Case 75 : newRow1(0) = "IC6 Iso-Hexane"
                        Case 76 : newRow1(0) = "NC6 Nor-Hexane"
                        Case 77 : newRow1(0) = "Acetylene"
                        Case 78 : newRow1(0) = "EC5 Neo-Pentane"
                        Case 79 : newRow1(0) = "Diff Pressure"
                        Case 80 : newRow1(0) = "Head Pressure"
                        Case 81 : newRow1(0) = "U/S Pressure"
                        Case 82 : newRow1(0) = "Gas Temperature"
                        Case 83 : newRow1(0) = "Head Temperature"
                        Case 84 : newRow1(0) = "D/S Pressure"
                        Case 85 : newRow1(0) = "Static Pressure"
                        Case 86 : newRow1(0) = "Liquid Temperature"
                        Case 87 : newRow1(0) = "NPHI"
                        Case 88 : newRow1(0) = "RHOB"
                        Case 89 : newRow1(0) = "Control Mode"
                        Case 90 : newRow1(0) = "Steer Force"
                        Case 91 : newRow1(0) = "Steer Vector"
                        Case 92 : newRow1(0) = "Build Force"
                        Case 93 : newRow1(0) = "Walk Force"
                        Case 94 : newRow1(0) = "Target Inc"
                        Case 95 : newRow1(0) = "NB Azm"
                        Case 96 : newRow1(0) = "NB Inc"
                        Case 97 : newRow1(0) = "Rot Azm"
                        Case 98 : newRow1(0) = "Time Since Up"
                        Case 99 : newRow1(0) = "Actuator Force"
                        Case 100 : newRow1(0) = "Actuator Vector"
                        Case 101 : newRow1(0) = "Custom Field 1"
                        Case 102 : newRow1(0) = "Custom Field 2"
                        Case 103 : newRow1(0) = "Custom Field 3"
                        Case 104 : newRow1(0) = "Custom Field 4"
                        Case 105 : newRow1(0) = "Custom Field 5"
                        Case 106 : newRow1(0) = "Custom Field 6"
                        Case 107 : newRow1(0) = "Custom Field 7"
                        Case 108 : newRow1(0) = "Custom Field 8"
                        Case 109 : newRow1(0) = "Custom Field 9"
                        Case 110 : newRow1(0) = "Custom Field 10"
                        Case 111 : newRow1(0) = "Custom Field 11"
                        Case 112 : newRow1(0) = "Custom Field 12"
                        Case 113 : newRow1(0) = "Custom Field 13"
                        Case 114 : newRow1(0) = "Custom Field 14"
                    End Select
                    ' Columns 1 to 3 take settings 0 to 2, column 4 takes setting 4 (setting 3 is
                    ' not copied), and columns 5 to 8 take settings 5 to 8. OrElse checks i >
                    ' iCount before indexing, so the array is never read past its bound.
                    newRow1(1) = If(i > iCount OrElse LogInfos(0, i) Is Nothing, CObj(""), LogInfos(0, i))
                    newRow1(2) = If(i > iCount OrElse LogInfos(1, i) Is Nothing, CObj(""), LogInfos(1, i))
                    newRow1(3) = If(i > iCount OrElse LogInfos(2, i) Is Nothing, CObj(""), LogInfos(2, i))
                    newRow1(4) = If(i > iCount OrElse LogInfos(4, i) Is Nothing, CObj(""), LogInfos(4, i))
                    ' The non-text columns have numeric defaults: 1 for column 5, 0 for column 7
                    ' and 10000 for column 8. For example, with iCount = 88, slot 100 gets "", "",
                    ' "", "", 1, "", 0 and 10000.
                    newRow1(5) = If(i > iCount OrElse LogInfos(5, i) Is Nothing, CObj(1), LogInfos(5, i))
                    newRow1(6) = If(i > iCount OrElse LogInfos(6, i) Is Nothing, CObj(""), LogInfos(6, i))
                    newRow1(7) = If(i > iCount OrElse LogInfos(7, i) Is Nothing, CObj(0), LogInfos(7, i))
                    newRow1(8) = If(i > iCount OrElse LogInfos(8, i) Is Nothing, CObj(10000), LogInfos(8, i))
                    .Add(newRow1)
                Next
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            ' Rows added before the failure stay in the table, and the reported i shows which slot
            ' stopped the loop.
            If DebugMode Then MessageBox.Show("i = " & i & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "FillDataFortblParameter")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a channel slot number to the same display name used in column 0 of the parameter table.
    ''' Any value outside 0 to 88, including negative numbers, returns "". If the Catch ever runs,
    ''' the function ends without a Return and yields Nothing.
    ''' </summary>
    Public Function GetChannelName(ByVal InputInd As Integer) As String
        Try
            Select Case InputInd
                Case 0 : Return "Log Time"
                Case 1 : Return "Hole Depth"
                Case 2 : Return "Bit Depth"
                Case 3 : Return "Flow Rate"
                Case 4 : Return "WOB"
                Case 5 : Return "Pipe Pressure"
                Case 6 : Return "Hook Load"
                Case 7 : Return "RPM"
                Case 8 : Return "ROP"
                Case 9 : Return "Torque"
                Case 10 : Return "Inclination"
                Case 11 : Return "Azimuth"
                Case 12 : Return "Gravity Toolface"
                Case 13 : Return "Magnetic Toolface"
                Case 14 : Return "Gamma"
                Case 15 : Return "Block Height"
                Case 16 : Return "TVD"
                Case 17 : Return "NS"
                Case 18 : Return "EW"
                Case 19 : Return "VS"
                Case 20 : Return "DLS"
                Case 21 : Return "SPM1"
                Case 22 : Return "SPM2"
                Case 23 : Return "SPM3"
                Case 24 : Return "Total Strokes"
                Case 25 : Return "Gained Volume"
                Case 26 : Return "FlowOut Percentage"
                Case 27 : Return "Inflow"
                Case 28 : Return "Flow Out Density"
                Case 29 : Return "Flow In Density"
                Case 30 : Return "Time Delay"
                Case 31 : Return "OutFlow Temp."
                Case 32 : Return "InFlow Temp."
                Case 33 : Return "Unit Of Gas"
                Case 34 : Return "Motor RPM"
                Case 35 : Return "Volume Of Settlement"
                Case 36 : Return "Volume Of Mixing Pit"
                Case 37 : Return "Volume Of Suction Pit"
                Case 38 : Return "MD Of MWD"
                Case 39 : Return "TVD Of MWD"
                Case 40 : Return "C1 Methane"
                Case 41 : Return "C2 Ethane"
                Case 42 : Return "C3 Propane"
                Case 43 : Return "IC4 Iso-Butane"
                Case 44 : Return "NC4 Nor-Butane"
                Case 45 : Return "IC5 Iso-Pentane"
                Case 46 : Return "NC5 Nor-Pentane"
                Case 47 : Return "CO2 Carbon Dioxide"
                Case 48 : Return "Gamma Ray 2"
                Case 49 : Return "Trip Tank"
                Case 50 : Return "Activity Code"
                Case 51 : Return "Lag Strokes"
                Case 52 : Return "ECD"
                Case 53 : Return "Tank 04 Volume"
                Case 54 : Return "Tank Volume Active"
                Case 55 : Return "Shallow Resistivity"
                Case 56 : Return "Deep Resistivity"
                Case 57 : Return "Conductivity Shallow"
                Case 58 : Return "Conductivity Deep"
                Case 59 : Return "Sonic Log"
                Case 60 : Return "Annular (Casing) Pressure"
                Case 61 : Return "Depth Returns"
                Case 62 : Return "Porosity Tool 1"
                Case 63 : Return "Porosity Tool 2"
                Case 64 : Return "Formation Density"
                Case 65 : Return "Caliper"
                Case 66 : Return "Pore Pressure Grad"
                Case 67 : Return "Frac Pressure Grad"
                Case 68 : Return "Tank 05 Volume"
                Case 69 : Return "Tank 06 Volume"
                Case 70 : Return "Tank 07 Volume"
                Case 71 : Return "Tank 08 Volume"
                Case 72 : Return "Tank 09 Volume"
                Case 73 : Return "Tank 10 Volume"
                Case 74 : Return "Trip Tank 2"
                Case 75 : Return "IC6 Iso-Hexane"
                Case 76 : Return "NC6 Nor-Hexane"
                Case 77 : Return "Acetylene"
                Case 78 : Return "EC5 Neo-Pentane"
                Case 79 : Return "Diff Pressure"
                Case 80 : Return "Head Pressure"
                Case 81 : Return "U/S Pressure"
                Case 82 : Return "Gas Temperature"
                Case 83 : Return "Head Temperature"
                Case 84 : Return "D/S Pressure"
                Case 85 : Return "Static Pressure"
                Case 86 : Return "Liquid Temperature"
                Case 87 : Return "NPHI"
                Case 88 : Return "RHOB"
                Case Else : Return ""
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetChannelName")
        End Try
    End Function

    ''' <summary>
    ''' Replaces the rows of the named table with copies of the rows in tblAllLogCurveInfos that
    ''' match strFilter. strFilter uses DataTable.Select expression syntax, and SelectAll overrides
    ''' it to return every row.
    ''' </summary>
    Public Sub FilterData(ByRef curDataset As DataSet, ByVal TableName As String, ByVal strFilter As String, ByVal SelectAll As Boolean)
        Try
            ' The target is cleared before the source is checked, so an empty or missing source
            ' leaves an empty grid rather than stale rows.
            curDataset.Tables(TableName).Rows.Clear()
            If tblAllLogCurveInfos IsNot Nothing AndAlso tblAllLogCurveInfos.Rows.Count > 0 Then
                If SelectAll Then strFilter = ""
                ' An empty filter string makes Select return all rows. A malformed expression
                ' throws, is logged, and leaves the target already cleared.
                Dim result As DataRow() = tblAllLogCurveInfos.Select(strFilter)
                ' GetUpperBound(0) is -1 for an empty result, so the copy loop is skipped when
                ' nothing matches.
                If Not result.GetUpperBound(0) < 0 Then
                    For j As Integer = 0 To result.GetUpperBound(0)
                        ' ItemArray values are added by position, so the target table's columns
                        ' must line up in order and type with those of tblAllLogCurveInfos.
                        Dim currow As Object() = result(j).ItemArray
                        curDataset.Tables(TableName).Rows.Add(currow)
                    Next
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "FilterData")
        End Try
    End Sub
End Module
