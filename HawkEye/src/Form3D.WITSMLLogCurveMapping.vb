' Polls a SQL message table into LT_Viewer's message display, maps WITSML log curve mnemonics to
' data-column positions, starts the time-log timer, and exports sliding records from a real-time
' time log to text files. GetAllMessages loads the full message history and sets
' LT_Viewer.MaxChatTime. GetMessages then polls a short window and adds only chats newer than that
' mark, so the two share the mark and GetAllMessages is expected to run first. BuildDS resizes the
' depth null, unit and index arrays and then calls MapLogCurveInfos once per curve. RTGetSlidings
' reads row fields through the column positions held in TS, so the time log must be mapped before
' it runs.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents Gamma As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Started and reset by ProcessTimeLog. Its Tick handler is the periodic work that the comments
    ''' in ProcessTimeLog describe.
    ''' </summary>
    Friend WithEvents Timer16 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Checks for new chat messages for the current job and passes each one to LT_Viewer. strFilter
    ''' is not used by the query. It does nothing when intMSType is 2.
    ''' </summary>
    Public Sub GetMessages(ByVal strFilter As String)
        If intMSType = 2 Then
            Exit Sub
        End If
        Dim cnnMS As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Try
            Dim ComMs As SqlClient.SqlCommand
            Dim dtrMs As SqlClient.SqlDataReader
            Dim sMs As String
            ' Reads only chats whose MSTime falls in the last ten seconds (UTC). Style 126 makes
            ' CONVERT parse the ISO 8601 text built below. Ascending order lets MaxChatTime
            ' advance row by row.
            sMs = "SELECT * FROM tblMessage WHERE ID = @ID AND MSType = 'Chat' AND MSTime > " _
                & "CONVERT(DATETIME, @MSTime, 126) " _
                & "ORDER BY MSTime ASC"

            ComMs = New SqlClient.SqlCommand(sMs, cnnMS)
            ComMs.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            ' The cutoff is converted to UTC before formatting, so stored MSTime values are
            ' compared as UTC. FFF writes up to three fraction digits and drops trailing zeros,
            ' and style 126 still accepts the shorter text.
            ComMs.Parameters.AddWithValue("@MSTime", Format((Now.AddSeconds(-10)).ToUniversalTime, _
             "yyyy-MM-dd""T""HH:mm:ss.FFF"))
            OpenSQL_Connection(cnnMS)
            ' When the connection could not be opened, the method leaves quietly. Exit Sub inside
            ' the Try still runs the Finally block.
            If cnnMS.State = ConnectionState.Closed Then
                Exit Sub
            End If
            dtrMs = ComMs.ExecuteReader()
            Dim MDate As Date
            Dim lgcReadChat As Boolean = False
            If dtrMs.HasRows Then
                While dtrMs.Read()
                    Dim MSTime As String = dtrMs("MSTime")
                    MDate = CDate(dtrMs("MSTime"))
                    ' Repeated polls inside the ten-second window return the same rows again. Only
                    ' rows later than MaxChatTime are shown, so a chat seen at one poll is skipped
                    ' at the next. MaxChatTime is kept in the stored (UTC) time, and only the
                    ' displayed value is converted to local time.
                    If MDate > LT_Viewer.MaxChatTime Then
                        ' The last argument marks the sender: 3 for messages sent by the current
                        ' UserID, 4 for messages from anyone else.
                        If dtrMs("Sender") = UserID Then
                            LT_Viewer.GetMessageStr(dtrMs("MSType"), dtrMs("Content"), CDate(MDate).ToLocalTime, dtrMs("Sender"), 3)
                        Else
                            LT_Viewer.GetMessageStr(dtrMs("MSType"), dtrMs("Content"), CDate(MDate).ToLocalTime, dtrMs("Sender"), 4)
                        End If
                        LT_Viewer.MaxChatTime = MDate
                        lgcReadChat = True
                    End If
                End While
                ' This is set whenever the query returned rows, even if every row was already
                ' shown.
                blnUpdateMessagesBox = True
            End If
            ' The log viewer is refreshed only when a new chat was added. Failures here are logged
            ' and do not affect the chat display.
            If lgcReadChat Then
                Try
                    If LoggerScreen IsNot Nothing AndAlso LoggerScreen.Visible AndAlso HawkeyeLog IsNot Nothing Then
                        ' Only a log viewer that is showing today's date is reloaded, so a user
                        ' looking at an earlier day is not moved.
                        If HawkeyeLog.CurDate.Date = Today.Date Then
                            LT_Viewer.GetMessagesForLogViewer(Today.Date)
                            HawkeyeLog.Updatelog()
                        End If
                    End If
                Catch ex As Exception
                    LogException(ex, "", "")
                End Try

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(cnnMS)
        Finally
            CloseSQL_Connection(cnnMS)
        End Try
    End Sub
    ''' <summary>
    ''' Loads every message of any type for the current job that is newer than minDateTimeMessage.
    ''' All rows go to LT_Viewer with sender code "3", passed as text here and as the number 3 in
    ''' GetMessages. On an error the connection is closed and the error logged.
    ''' </summary>
    Public Sub GetAllMessages()
        Dim cnnMS As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Try
            Dim ComMs As SqlClient.SqlCommand
            Dim dtrMs As SqlClient.SqlDataReader
            Dim sMs As String
            OpenSQL_Connection(cnnMS)
            sMs = "SELECT * FROM tblMessage WHERE ID = @ID AND " _
                & "MSTime > " _
                & "CONVERT(DATETIME, @MSTime, 126) " _
                & "ORDER BY MSTime ASC"

            ComMs = New SqlClient.SqlCommand(sMs, cnnMS)
            ComMs.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            ' Unlike GetMessages, the cutoff is formatted as given, with no UTC conversion here.
            ComMs.Parameters.AddWithValue("@MSTime", Format(minDateTimeMessage,
             "yyyy-MM-dd""T""HH:mm:ss.FFF"))

            dtrMs = ComMs.ExecuteReader()
            If dtrMs.HasRows Then
                While dtrMs.Read()
                    ' Rows arrive in ascending MSTime order, so MaxChatTime ends at the newest
                    ' chat time. GetMessages then skips everything loaded here.
                    If dtrMs("MSType") = "Chat" Then LT_Viewer.MaxChatTime = dtrMs("MSTime")
                    LT_Viewer.GetMessageStr(dtrMs("MSType"), dtrMs("Content"), CDate(dtrMs("MSTime")).ToLocalTime, dtrMs("Sender"), "3")
                End While
                blnUpdateMessagesBox = True
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(cnnMS)
            ' The message box appears only in DebugMode. Otherwise the error is only logged.
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetAllMessages")
        Finally
            CloseSQL_Connection(cnnMS)
        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '  MapLogCurveInfos
    '  Input:
    '         UID - is the log curve info id
    '         Mnemonic - the name of the UID
    '         indColumn - the column index in the data array
    '         arr - array of mnemonics
    '         LogType - recognizes the table of log curved
    '           Structure will return the proper structure

    Public Sub MapLogCurveInfos(
                                ByVal uid As String,
                                  ByVal mnemonic As String,
                                    ByVal indColumn As Integer,
                                      ByVal arr() As String,
                                        ByVal LogType As String)
        ' Finds mnemonic in arr and records the match in two places: the index array chosen by
        ' LogType gets the position at indColumn, and the field of the record chosen by LogType,
        ' picked by that position, gets indColumn. Example with LogType "Depth" and indColumn 5:
        ' if arr(2) matches, arrDepthIndex(5) = 2 and d1.BitDepth = 5.
        Dim d1 As LT_Viewer.TimeLogData
        ' A missing mnemonic list leaves every mapping unchanged.
        If arr Is Nothing Then Exit Sub
        ' A LogType that matches no case leaves d1 unset, and the closing Select then writes
        ' nothing back.
        Select Case LogType
            Case "Time"
                d1 = TS
            Case "Time2"
                d1 = SS
            Case "Depth"
                d1 = DS
            Case "SurfaceDepth"
                d1 = SD
            Case "TorqueandDrag"
                d1 = TDPntr
        End Select

        ' The scan stops at the first match, so duplicate mnemonics in arr map only the lowest
        ' position. Null entries are skipped.
        For i As Integer = 0 To arr.GetUpperBound(0)
            If IsNothing(arr(i)) Then Continue For
            ' Only the array side is upper-cased, so callers must pass mnemonic already in upper
            ' case, as BuildDS does.
            If mnemonic = arr(i).ToUpper Then
                ' "TorqueandDrag" has no index array, so for that log only the record field is
                ' set.
                Select Case LogType
                    Case "Time"
                        arrTimeIndex(indColumn) = i
                    Case "Time2"
                        arrTimeIndex2(indColumn) = i
                    Case "Depth"
                        arrDepthIndex(indColumn) = i
                    Case "SurfaceDepth"
                        arrSurfDepthIndex(indColumn) = i
                End Select

                ' A position in arr stands for one field of the record, so the order of the
                ' mnemonic list must follow this table from 0 to 129.
                Select Case i
                    Case 0
                        d1.DateTime = indColumn
                    Case 1
                        d1.HoleDepth = indColumn
                    Case 2
                        d1.BitDepth = indColumn
                    Case 3
                        d1.FlowRate = indColumn
                    Case 4
                        d1.WOB = indColumn
                    Case 5
                        d1.PipePress = indColumn
                    Case 6
                        d1.HookLoad = indColumn
                    Case 7
                        d1.RPM = indColumn
                    Case 8
                        d1.ROP = indColumn
                    Case 9
                        d1.Torque = indColumn
                    Case 10
                        d1.Inc = indColumn
                    Case 11
                        d1.Azm = indColumn
                    Case 12
                        d1.GTF = indColumn
                    Case 13
                        d1.MTF = indColumn
                    Case 14
                        d1.Gamma = indColumn
                    Case 15
                        d1.BlockHeight = indColumn
                    Case 16
                        d1.TVD = indColumn
                    Case 17
                        d1.NS = indColumn
                    Case 18
                        d1.EW = indColumn
                    Case 19
                        d1.VS = indColumn
                    Case 20
                        d1.DLS = indColumn
                    Case 21
                        d1.SPM1 = indColumn
                    Case 22
                        d1.SPM2 = indColumn
                    Case 23
                        d1.SPM3 = indColumn
                    Case 24
                        d1.TotalStrokes = indColumn
                    Case 25
                        d1.GainedVolume = indColumn
                    Case 26
                        d1.FlowOutPercentage = indColumn
                    Case 27
                        d1.Inflow = indColumn
                    Case 28
                        d1.FlowOutDensity = indColumn
                    Case 29
                        d1.FlowInDensity = indColumn
                    Case 30
                        d1.TimeDelay = indColumn
                    Case 31
                        d1.OutFlowTemp = indColumn
                    Case 32
                        d1.InFlowTemp = indColumn
                    Case 33
                        d1.UnitOfGas = indColumn
                    Case 34
                        d1.MotorRPM = indColumn
                    Case 35
                        d1.VolumeOfSettlement = indColumn
                    Case 36
                        d1.VolumeOfMixingPit = indColumn
                    Case 37
                        d1.VolumeOfSuctionPit = indColumn
                    Case 38
                        d1.MDofMWD = indColumn
                    Case 39
                        d1.TVDofMWD = indColumn
                    Case 40
                        d1.C1 = indColumn
                    Case 41
                        d1.C2 = indColumn
                    Case 42
                        d1.C3 = indColumn
                    Case 43
                        d1.IC4 = indColumn
                    Case 44
                        d1.NC4 = indColumn
                    Case 45
                        d1.IC5 = indColumn
                    Case 46
                        d1.NC5 = indColumn
                    Case 47
                        d1.CarbonDioxide = indColumn
                    Case 48
                        d1.Gamma2 = indColumn
                    Case 49
                        d1.TripTank = indColumn
                    Case 50
                        d1.ActivityCode = indColumn
                    Case 51
                        d1.LagStrokes = indColumn
                    Case 52
                        d1.ECD = indColumn
                    Case 53
                        d1.Tank04Volume = indColumn
                    Case 54
                        d1.TankVolumeActive = indColumn
                    Case 55
                        d1.ShallowResistivity = indColumn
                    Case 56
                        d1.DeepResistivity = indColumn
                    Case 57
                        d1.ConductivityShallow = indColumn
                    Case 58
                        d1.ConductivityDeep = indColumn
                    Case 59
                        d1.SonicLog = indColumn
                    Case 60
                        d1.CasingPressure = indColumn
                    Case 61
                        d1.DepthReturns = indColumn
                    Case 62
                        d1.PorosityTool1 = indColumn
                    Case 63
                        d1.PorosityTool2 = indColumn
                    Case 64
                        d1.FormationDensity = indColumn
                    Case 65
                        d1.Caliper = indColumn
                    Case 66
                        d1.PorePressureGrad = indColumn
                    Case 67
                        d1.FracPressureGrad = indColumn
                    Case 68
                        d1.Tank05Volume = indColumn
                    Case 69
                        d1.Tank06Volume = indColumn
                    Case 70
                        d1.Tank07Volume = indColumn
                    Case 71
                        d1.Tank08Volume = indColumn
                    Case 72
                        d1.Tank09Volume = indColumn
                    Case 73
                        d1.Tank10Volume = indColumn
                    Case 74
                        d1.TripTank2 = indColumn
                    Case 75
                        d1.IC6 = indColumn
                    Case 76
                        d1.NC6 = indColumn
                    Case 77
                        d1.Acetylene = indColumn
                    Case 78
                        d1.EC5 = indColumn
                    Case 79
                        d1.DiffPressure = indColumn
                    Case 80
                        d1.HeadPressure = indColumn
                    Case 81
                        d1.PressBeforeCheck = indColumn
                    Case 82
                        d1.GasTemp = indColumn
                    Case 83
                        d1.HeadTemp = indColumn
                    Case 84
                        d1.PressAfterCheck = indColumn
                    Case 85
                        d1.PressStaticSep = indColumn
                    Case 86
                        d1.LiqTemp = indColumn
                    Case 87
                        d1.NPHI = indColumn
                    Case 88
                        d1.RHOB = indColumn
                    Case 89  ''''Advisor Variables
                        d1.Control_Mode = indColumn
                    Case 90
                        d1.Steer_Force = indColumn
                    Case 91
                        d1.Steer_Vector = indColumn
                    Case 92
                        d1.Build_Force = indColumn
                    Case 93
                        d1.Walk_Force = indColumn
                    Case 94
                        d1.Target_Inc = indColumn
                    Case 95
                        d1.NB_Azm = indColumn
                    Case 96
                        d1.NB_Inc = indColumn
                    Case 97
                        d1.Rot_Azm = indColumn
                    Case 98
                        d1.Time_Since_Up = indColumn
                    Case 99
                        d1.Actuator_Force = indColumn
                    Case 100
                        d1.Actuator_Vector = indColumn
                    Case 101
                        d1.CustomField1 = indColumn
                    Case 102
                        d1.CustomField2 = indColumn
                    Case 103
                        d1.CustomField3 = indColumn
                    Case 104
                        d1.CustomField4 = indColumn
                    Case 105
                        d1.CustomField5 = indColumn
                    Case 106
                        d1.CustomField6 = indColumn
                    Case 107
                        d1.CustomField7 = indColumn
                    Case 108
                        d1.CustomField8 = indColumn
                    Case 109
                        d1.CustomField9 = indColumn
                    Case 110
                        d1.CustomField10 = indColumn
                    Case 111
                        d1.CustomField11 = indColumn
                    Case 112
                        d1.CustomField12 = indColumn
                    Case 113
                        d1.CustomField13 = indColumn
                    Case 114
                        d1.CustomField14 = indColumn
                    Case 115
                        d1.TorqueGIH = indColumn
                    Case 116
                        d1.TorquePOOH = indColumn
                    Case 117
                        d1.TorqueStatic = indColumn
                    Case 118
                        d1.TensionGIHRotary = indColumn
                    Case 119
                        d1.TensionGIH = indColumn
                    Case 120
                        d1.TensionPOOHSliding = indColumn
                    Case 121
                        d1.TensionPOOHRotary = indColumn
                    Case 122
                        d1.TensionDrilling = indColumn
                    Case 123
                        d1.tensionSliding = indColumn
                    Case 124
                        d1.Drag = indColumn
                    Case 125
                        d1.SideForce = indColumn
                    Case 126
                        d1.TensionLimit = indColumn
                    Case 127
                        d1.TorqueLimit = indColumn
                    Case 128
                        d1.FrictionFactor = indColumn
                    Case 129
                        d1.Tortuosity = indColumn
                    ' A match beyond position 129 maps no field and the scan goes on to later
                    ' entries instead of stopping.
                    Case Else
                        Continue For
                End Select
                ' Reached only after a field was set, so a mnemonic is mapped at most once per
                ' call.
                Exit For
            End If
        Next
        ' The record is written back to the variable it was read from, so the change reaches it
        ' whether d1 holds a copy or a reference.
        Select Case LogType
            Case "Time"
                TS = d1

            Case "Time2"
                SS = d1
            Case "Depth"
                DS = d1
            Case "SurfaceDepth"
                SD = d1
            Case "TorqueandDrag"
                TDPntr = d1
        End Select
    End Sub
    ''' <summary>
    ''' Starts Timer16 and resets countInterval so the tick count starts again from zero. For a
    ''' local server, WellDemoTime is also reset to the configured start. Start also sets Enabled to
    ''' True. A Windows Forms timer ticks on the UI thread, so the first tick comes after this
    ''' method returns.
    ''' </summary>
    Public Sub ProcessTimeLog()
        'run ProcessTimeLog based on the stablished interval
        Timer16.Enabled = True
        Timer16.Start()

        countInterval = 0
        'run ProcessTimeLog once if it used local server
        If UseLocalServer_RT Then
            'run the timeLog For the first time to avoid the delay of several seconds
            Timer16.Enabled = True
            Timer16.Start()
            countInterval = 0
            ' With a local server, the simulated clock restarts at startDateTimeForLocalServer
            ' each time this is called.
            WellDemoTime = startDateTimeForLocalServer
        End If
    End Sub


    ''' <summary>
    ''' Read Real Time data and extract the records that are Sliding
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RTGetSlidings()
        ' Reads the time log from eight days back in blocks. It writes each block's sliding rows
        ' to its own numbered text file and shows a message when done. It runs only while
        ' RunGetSlidings is True.
        If RunGetSlidings = False Then Exit Sub
        Try
            Dim rsLogs As WITSML_1_3_1_1.obj_logs
            ' The trailing Z marks the start time as UTC, matching the ToUniversalTime conversion.
            Dim StartTime As String = Format((Now.AddDays(-8)).ToUniversalTime, _
             "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
            rsLogs = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, StartTime, "GetLog_StartTime", "")

            ' Counts the blocks read. It is used both to decide whether to fetch again and to
            ' number the output files.
            Dim StartRepeat As Integer = 0
            ' The loop ends when GetDataFromServer returns Nothing or a block with no log rows.
            ' Each non-empty block writes its own file.
            While rsLogs IsNot Nothing
                ' After the first block, StartTime holds the time of the previous block's last
                ' row, so each request continues from there.
                If StartRepeat > 0 Then
                    'read the next block of reocrds
                    rsLogs = GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, StartTime, "GetLog_StartTime", "")
                End If
                ' A Nothing result, no log, or a log with no data rows ends the loop. This is the
                ' only normal exit besides an exception.
                If rsLogs IsNot Nothing AndAlso
                    rsLogs.log IsNot Nothing AndAlso
                    rsLogs.log.Count > 0 AndAlso
                    rsLogs.log(0).logData IsNot Nothing AndAlso
                    rsLogs.log(0).logData.Count > 0 Then
                    'Read the timelog records
                    StartRepeat = StartRepeat + 1

                    ' The sentinel makes the first row's hole depth differ from the "previous"
                    ' one, so the first row is always checked.
                    Dim hd_previous As Double = -9999.9999
                    Dim hd_now As Double = 0
                    Dim bitD As Double = 0
                    Dim flowRate As String = 0
                    Dim RPM As String = 0
                    Dim itmsData As String()

                    Dim resultSliding As String = ""
                    For k As Integer = 0 To rsLogs.log(0).logData.Count - 1
                        With rsLogs.log(0)
                            itmsData = .logData(k).Split(",")
                            ' Rows are comma-separated, and TS supplies the column position of
                            ' each value, so the time log mapping must already be filled.
                            hd_now = CDbl(itmsData(TS.HoleDepth))
                            If k = rsLogs.log(0).logData.Count - 1 Then
                                ' The first field of the last row becomes the start of the next
                                ' request.
                                StartTime = itmsData(0)
                            End If
                            ' Only the first row of each new hole depth is checked. Example with
                            ' hole depths 100, 100, 101: rows 0 and 2 are checked and row 1 is
                            ' skipped.
                            If hd_now <> hd_previous Then
                                hd_previous = hd_now
                                bitD = CDbl(itmsData(TS.BitDepth))
                                ' A flow rate equal to that column's null value is passed as -1,
                                ' so GetSlidingSegments gets a number instead of the null marker.
                                flowRate = IIf(itmsData(TS.FlowRate) = LT_Viewer.arrTimeNull(TS.FlowRate), -1, itmsData(TS.FlowRate))
                                RPM = itmsData(TS.RPM)
                                If GetSlidingSegments(hd_now, bitD, CDbl(flowRate), CDbl(RPM)) Then
                                    ' Each sliding row is written tab-separated as bit depth, GTF,
                                    ' flow rate, ROP, WOB and pipe pressure. The flow rate is
                                    ' written as read, not as the -1 substitute.
                                    resultSliding = resultSliding & bitD & vbTab & itmsData(TS.GTF) & vbTab
                                    resultSliding = resultSliding & itmsData(TS.FlowRate) & vbTab & itmsData(TS.ROP) & vbTab
                                    resultSliding = resultSliding & itmsData(TS.WOB) & vbTab & itmsData(TS.PipePress) & vbNewLine
                                Else
                                    Continue For

                                End If
                            End If
                        End With
                    Next

                    Dim file As System.IO.StreamWriter
                    ' Files are numbered by block, so block 1 goes to SlidingsVu_1.txt. A later
                    ' run overwrites files with the same numbers.
                    file = New System.IO.StreamWriter("C:\SlidingsVu_" & StartRepeat & ".txt")
                    file.Write(resultSliding)
                    file.Close()
                Else
                    Exit While
                End If
            End While
            ' Shown after the loop ends normally, even when no block had data.
            MessageBox.Show("Done to get sliding data.")
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "RTGetSlidings")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the depth log's column tables from the first log's curve list. Each curve's null
    ''' value and unit are stored at its zero-based column, and the curve is mapped through
    ''' MapLogCurveInfos against curJob.arrDepth.
    ''' </summary>
    Public Sub BuildDS(log4 As WITSML_1_3_1_1.obj_logs)
        ' With no log, or a Nothing first log, the existing depth tables are kept.
        If log4 Is Nothing OrElse log4.log.Count = 0 OrElse log4.log(0) Is Nothing Then
            Exit Sub
        End If
        Dim i As Integer = -1
        Try

            'retrieve depthLogcurveinfo
            'the index of each curve is stored at the arrDepthIndex
            If log4.log(0).logCurveInfo IsNot Nothing AndAlso log4.log(0).logCurveInfo.Count > 0 Then
                ' ReDim without Preserve clears the earlier null, unit and index values. The
                ' arrays hold one slot per curve, indexed by columnIndex - 1.
                ReDim LT_Viewer.arrDepthNull(log4.log(0).logCurveInfo.Count - 1)
                ReDim LT_Viewer.arrDepthUnit(log4.log(0).logCurveInfo.Count - 1)
                ReDim LT_Viewer.arrDepthIndex(log4.log(0).logCurveInfo.Count - 1)
                LT_Viewer.DS.Initialize()
                For i = 0 To log4.log(0).logCurveInfo.Count - 1
                    Dim lciitem As WITSML_1_3_1_1.cs_logCurveInfo = log4.log(0).logCurveInfo(i)
                    ' WITSML column indexes start at 1, hence the -1. A columnIndex outside 1 to
                    ' Count throws here, outside the inner Try, so the outer Catch ends the loop
                    ' for the remaining curves.
                    If lciitem.nullValue Is Nothing Then
                        LT_Viewer.arrDepthNull(lciitem.columnIndex - 1) = ""
                    Else
                        LT_Viewer.arrDepthNull(lciitem.columnIndex - 1) = lciitem.nullValue
                    End If
                    If lciitem.unit IsNot Nothing Then
                        LT_Viewer.arrDepthUnit(lciitem.columnIndex - 1) = lciitem.unit
                    End If
                    ' A failure while mapping one curve is logged and the loop moves on to the
                    ' next curve.
                    Try
                        MapLogCurveInfos(lciitem.uid, lciitem.mnemonic.ToUpper, lciitem.columnIndex - 1, curJob.arrDepth, "Depth")
                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try

                Next
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Sets a field, chosen by name, on a boxed structure through reflection and returns the boxed
    ''' value. iStruct itself is never reassigned, so callers use the returned object.
    ''' </summary>
    Public Function StructSetValue(ByRef iStruct As Object, ByVal iFldName As String, ByVal iValue As Object) As Object
        Dim aValueType As ValueType = iStruct
        ' GetField without binding flags finds only public fields. A name that matches none leaves
        ' aMemberInfo Nothing, and that exception is not the one caught below, so it reaches the
        ' caller.
        Dim aMemberInfo As System.Reflection.FieldInfo = aValueType.GetType().GetField(iFldName)
        Try
            aMemberInfo.SetValue(aValueType, iValue)
            Return aValueType
        Catch e As System.NotSupportedException
            ' Only NotSupportedException turns into a Nothing result. Other reflection errors,
            ' such as a value of the wrong type, propagate to the caller.
            Return Nothing
        End Try
    End Function
End Class
