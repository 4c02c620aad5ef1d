Imports System.IO
Imports System.Timers
Imports System.Math
Imports System.Threading
Imports TrueVision3D
Imports Surveys
Imports System.Web.Services.Protocols

Partial Module LT_Viewer


    ''' <summary>
    ''' Only the NAV viewer reads the active DD; for the other viewer types the tick does nothing.
    ''' </summary>
    Public Sub Timer_GetActiveDD_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If IsInitializingData Then Exit Sub
        Try
            If intViewer = TypeUsage.NAV Then ReadActiveDD()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Timer_GetActiveDD_Elapsed")
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds the 24-hour time-log tables, writes each one's CSV header, then copies
    ''' TimeLog_24hours.csv from the job's CSV folder into the KPI folder. The two counters form a
    ''' back-off. If BuildArrTable returns Nothing on ticks 1 to 4, countArrTableIsNothing reaches
    ''' 4. Ticks 5 to 20 then leave at the check below. Tick 21 pushes countTimeLog24hours past 20,
    ''' which resets both counters, so the build is tried again.
    ''' </summary>
    Public Sub Timer_TimeLog24hours_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If IsInitializingData Then Exit Sub
        Try
            countTimeLog24hours += 1
            If countTimeLog24hours > 20 Then
                countTimeLog24hours = 0
                countArrTableIsNothing = 0
            End If
            If countArrTableIsNothing > 3 Then
                Exit Sub
            End If
            Dim arrTblMultipleDay() As DataTable = BuildArrTable(False, 1, 0, "TimeLog_24hours", False)
            If arrTblMultipleDay Is Nothing Then
                countArrTableIsNothing += 1
                Exit Sub
            End If
            ' A successful build clears the failure count, so only failures in a row trigger the
            ' skip.
            countArrTableIsNothing = 0
            If arrTblMultipleDay.GetUpperBound(0) >= 0 Then
                ' The same file is copied again after each table's header is written.
                For i = 0 To arrTblMultipleDay.GetUpperBound(0)
                    LT_SpreadsheetReporting.WriteHeaderForCSVfile(arrTblMultipleDay(i))
                    Try
                        Dim StartDirectory As String = FolderRTJob + "\CSV\"
                        ' Exit Sub leaves the whole handler here, so no later table in the array
                        ' is processed either.
                        If Directory.Exists(StartDirectory) = False Then Exit Sub
                        CopyKPIFileToCorrectFolder(StartDirectory, "TimeLog_24hours.csv")
                    Catch ex As Exception
                        LogException(ex, "", "")
                        If DebugMode Then
                            MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CopyFile")
                        End If
                    End Try
                Next
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Timer_TimeLog24hours_Elapsed")
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A tick that arrives while an earlier one is still building returns here without touching the
    ''' flag.
    ''' </summary>
    Public Sub Timer_TimeLogCvsAllDays_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If IsInitializingData Then Exit Sub
        If CvsAllDaysRunning Then Exit Sub
        CvsAllDaysRunning = True
        Try
            'Timer is having 24hours for every tick (only for NAV Viewer). It generates CVS file for NPT, Bit Transition and Abnomal Events using " TimeLog." log. These data will collect from the beginning of Job to current time.
            Dim arrTblMultipleDay() As DataTable = BuildArrTable(False, 2, 0, "", False)
            If arrTblMultipleDay Is Nothing Then Exit Sub
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Timer_TimeLogCvsAllDays_Elapsed")
            End If
        Finally
            ' Finally runs on every exit from the Try, including the Exit Sub on a Nothing result,
            ' so the flag is cleared even after a failed build.
            CvsAllDaysRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' Copies StartDirectory &amp; FileName into a per-well folder under ApplicationPath &amp;
    ''' FolderKPIData_HawkEyeRT and creates the base and well folders when they are missing. Paths
    ''' are joined by plain concatenation, so StartDirectory must end with a separator. When the
    ''' source file is absent, nothing is copied.
    ''' </summary>
    Public Sub CopyKPIFileToCorrectFolder(ByVal StartDirectory As String, ByVal FileName As String)
        Try
            If Directory.Exists(StartDirectory) = False Then Exit Sub

            If Directory.Exists(ApplicationPath & FolderKPIData_HawkEyeRT) = False Then
                Directory.CreateDirectory(ApplicationPath & FolderKPIData_HawkEyeRT)
            End If
            Dim curFolder As String = ApplicationPath & FolderKPIData_HawkEyeRT & curJob.wellname & "\"
            If Directory.Exists(curFolder) = False Then
                Directory.CreateDirectory(curFolder)
            End If

            Dim curFileName As String = StartDirectory & FileName
            Dim desFileName As String = curFolder & FileName
            If File.Exists(curFileName) Then
                ' File.Open given only a mode requests read-write access with no sharing. A source
                ' file still held open elsewhere therefore raises an exception, which is logged
                ' below.
                Using sourceStream As FileStream = File.Open(curFileName, FileMode.Open)
                    ' File.Create overwrites any earlier copy at the destination, so the folder
                    ' always holds the latest version.
                    Using destinationStream As FileStream = File.Create(desFileName)
                        sourceStream.CopyTo(destinationStream)
                    End Using
                End Using
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CopyKPIFileToCorrectFolder")
            End If
        End Try
    End Sub

    Public Sub Timer_Remarks_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If IsInitializingData Then Exit Sub
        Try
            'Timer is having 1 second for every tick.
            GetLog_Time_Remarks()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Timer_Remarks_Elapsed")
            End If
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Turns the bit mesh by dblRotateValue degrees per tick, but only while OPC_OnBottom is set.
    ''' The Field viewer never rotates the bit.
    ''' </summary>
    Public Sub Timer_RotateBit_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If intViewer = TypeUsage.Field Then
            Exit Sub
        End If
        If IsInitializingData Then Exit Sub
        If OPC_OnBottom = False Then Exit Sub
        Dim loc1 As String = ""
        Try
            ' Drill modes 0 and 1 rotate the bit, and mode 0 also turns both stabilizer meshes.
            ' Any other mode leaves every mesh unchanged.
            Select Case intDrillMode
                Case 0, 1
                    If Bitmesh IsNot Nothing Then
                        Bitmesh.RotateY(dblRotateValue, True)
                        curBitAngle = Bitmesh.GetRotation().y
                        ' GetRotation().y can come back negative. Adding 360 moves it into the
                        ' positive range, so -30 is stored as 330.
                        If curBitAngle < 0 Then curBitAngle += 360
                        If intDrillMode = 0 Then
                            'Stabilizers
                            If StabilizerMesh(0) IsNot Nothing Then StabilizerMesh(0).RotateY(dblRotateValue, True)
                            If StabilizerMesh(1) IsNot Nothing Then StabilizerMesh(1).RotateY(dblRotateValue, True)
                        End If
                        ' Raised only when the bit mesh exists and has been turned.
                        blnActivateRenderTV = True
                    End If
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(loc1 & vbNewLine & vbNewLine & ex.Message & vbNewLine & vbNewLine & ex.StackTrace, "Timer_RotateBit_Elapsed")
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Turns curMesh about Y from angle ang1 to ang2, always by a non-negative amount. With
    ''' ang1=350 and ang2=10, the mesh turns 360-(350-10)=20. With ang1=10 and ang2=350, it turns
    ''' 340. Equal angles give 0.
    ''' </summary>
    Public Sub RotateFromDelta(ByVal curMesh As TVMesh, ByVal ang1 As Single, ByVal ang2 As Single)
        If ang1 - ang2 > 0 Then
            curMesh.RotateY(360 - (ang1 - ang2), True)
        Else
            curMesh.RotateY(ang2 - ang1, True)
        End If
    End Sub


    ''' <summary>
    ''' intTimer1Thread counts ticks from 1 to 60, and Finally resets it after 60, so each Mod test
    ''' fires at fixed ticks within that cycle. Mod 60 fires only at 60. Mod 17 fires at 17, 34 and
    ''' 51, so the gap after 51 is 26 ticks. Mod 23 fires at 23 and 46. A TimeLogInterval of 15
    ''' fires at 15, 30, 45 and 60. The early Exit Sub paths still reach Finally, so the counter
    ''' wraps in every mode.
    ''' </summary>
    Public Sub OnTimer1ThreadEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If IsInitializingData Then Exit Sub
        Try
            'this timer is rund when the LT_viewer is running (NAV, RT, Field)
            intTimer1Thread += 1
            ' In playback, the clock moves speedInterval seconds and the time log is read on every
            ' tick. Once past maxTimeLog, EndSearchLog allows one last step and trajectory check.
            ' The Exit Sub below keeps playback away from all server polling.
            If IsPlaybackMode Then
                If currentTime > maxTimeLog Then
                    'Playback was finished, 
                    If EndSearchLog = False Then
                        EndSearchLog = True
                        currentTime = currentTime.AddSeconds(speedInterval)
                        CheckTrajChanged()

                        UpdateBitAndExtensionProj = True
                    End If
                Else
                    currentTime = currentTime.AddSeconds(speedInterval)
                    CheckTrajChanged()
                    'Do search time log at difference intervals, default time at 1 second when loop each time by curTimer
                    frm3D.GetTimeLog()
                End If
                Exit Sub
            End If
            ' With a local server, the clock advances one second per tick until maxTimeLog. After
            ' that, every tick returns here, having run one final CheckTrajChanged. With a remote
            ' server, currentTime is not changed here and EndSearchLog is cleared on every tick.
            If UseLocalServer_RT Then
                If currentTime > maxTimeLog Then
                    If EndSearchLog = False Then
                        EndSearchLog = True
                        CheckTrajChanged()
                    End If
                    Exit Sub
                Else
                    'increasing with NAV time
                    currentTime = currentTime.AddSeconds(1)
                End If
            Else
                'if Current server is Production server, the currentTime will be updated automatically, no need to increase with NAV time
                EndSearchLog = False
            End If

            If (intTimer1Thread Mod 60 = 0) Then
                CheckTrajChanged()
            End If

            'Do search time log at difference intervals, default time at 15 second when loop each time by curTimer
            If (intTimer1Thread Mod TimeLogInterval = 0) Then
                'when Surface.Count = 360 or get a bad result, we will skip 5 time (per 75 second) of reading time log
                If CountBadResult >= 1 Then
                    CountBadResult = 0
                    CountSkip = 5
                End If

                If CountSkip = 0 Then
                    frm3D.GetTimeLog()
                Else
                    CountSkip -= 1
                End If
            End If

            'Check for every 2 second
            If (intTimer1Thread Mod 2 = 0) Then
                CheckCollectorStatus()
            End If

            'Check for every 17 second, DepthIn query for the LWD DEPTH (not wfd)
            If QueryLWDLog Then
                ' The LWD depth query runs only when currentfilepntr is 2 and no reset is in
                ' progress. HaveCompressDepthLog chooses between GetLWDLog and GetWholeLWDLog, and
                ' both use the range curMinDepth to curMaxDepth.
                If LT_LogModule.currentfilepntr = 2 Then
                    If (intTimer1Thread Mod 17 = 0) Then
                        'to avoid new thread when in loadJobs
                        If Not resettingLWDDepth Then
                            If HaveCompressDepthLog = False Then
                                GetWholeLWDLog(curJob.wbuid, curJob.depthloguid, "GetLog_StartAndEndIndex", curMinDepth, curMaxDepth)
                            Else
                                GetLWDLog(curJob.wbuid, curJob.depthloguid, "GetLog_StartAndEndIndex", curMinDepth, curMaxDepth)
                            End If
                        End If
                    End If
                End If
            End If

            'Check for every 23 second, DepthLog query for the Surface Depth 
            If QuerySFDepthLog Then
                ' This needs currentfilepntr to be 1, so on any tick at most one of the two depth
                ' queries can run.
                If LT_LogModule.currentfilepntr = 1 Then
                    If (intTimer1Thread Mod 23 = 0) Then frm3D.GetSurfDepthLog()
                End If
            End If

            'Read server for changes
            If intTimer1Thread Mod 1 = 0 Then
                ' Skipped while changes from an earlier read are still being processed or a read
                ' is still in progress.
                If ProcessingRTChanges = False AndAlso UpdatingChangesFromServer = False Then

                    ' The first read uses AnchorTime in UTC as its lower bound. After that, T1
                    ' moves to the newest TimeChange returned, so each read asks only for rows
                    ' strictly newer. A read that returns DefaultDate, whether it found nothing,
                    ' failed, or was skipped because HaveRTChanges was set, leaves T1 unchanged.
                    If T1 = DefaultDate Then
                        T1 = AnchorTime.ToUniversalTime()
                    Else
                    End If
                    Dim ChangeTime As Date = RT_ReadChanges(T1, T2)
                    If ChangeTime <> DefaultDate Then T1 = ChangeTime

                    Try
                        ' This call runs whether or not the read found rows. Its own Try logs a
                        ' failure without involving the outer handler.
                        frm3D.ProcessOtherUserChangedData()
                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            If intTimer1Thread >= 60 Then intTimer1Thread = 0
        End Try
    End Sub

    ''' <summary>
    ''' Reads ChangesLog rows for the current job that are newer than T1 and were made from other
    ''' machines. It stores five fields of each row in arrRTChanges, sets HaveRTChanges, and returns
    ''' the largest TimeChange. It returns DefaultDate in the Field viewer, while earlier changes
    ''' are pending, during another read, when no rows are found, and on error.
    ''' UpdatingChangesFromServer is held for the whole read and cleared in Finally.
    ''' </summary>
    Public Function RT_ReadChanges(ByVal T1 As DateTime, ByVal T2 As DateTime) As DateTime
        If intViewer = TypeUsage.Field Then Return DefaultDate
        If HaveRTChanges Then Return DefaultDate
        If UpdatingChangesFromServer Then Return DefaultDate
        Dim ctr As Integer = -1
        UpdatingChangesFromServer = True
        Dim StartPkSS As Date = Now
        Dim connection As New SqlClient.SqlConnection(RTConnect)
        Dim sql As String = ""
        Try
            OpenSQL_Connection(connection)

            Dim curMachineName As String = MachineName
            Dim sqlQuery As String = "Select TableChange, TimeChange, ObjectID, ObjectName, UsernameChange, MachineChange, CodeChange, Comment " _
                & "From ChangesLog " _
                & "Where ID = @ID" & _
                " AND TimeChange > @TimeChange" & _
                " AND MachineChange <> @MachineChange " & _
                "ORDER BY TableChange ASC"

            Dim command As New SqlClient.SqlCommand(sqlQuery, connection)
            command.Parameters.AddWithValue("@ID", "" & curJob.pdtID)
            ' T1 is sent as text precise to the second, so any fraction of a second is dropped
            ' before the comparison.
            command.Parameters.AddWithValue("@TimeChange", Format(T1, "yyyy-MM-ddTHH:mm:ss"))
            ' Rows written from this machine's own name are excluded from the result.
            command.Parameters.AddWithValue("@MachineChange", "" & curMachineName)
            Dim reader As SqlClient.SqlDataReader
            reader = command.ExecuteReader()
            Dim strTableChange As String
            Dim strObjectId As String
            Dim strObjectName As String
            Dim strCodeChange As String
            Dim datTimeChange As Date = Date.MinValue
            Dim datMaxTimeChange As Date = Date.MinValue

            ' This starts with room for 1001 changes, and fields 0 to 4 are used. It is grown
            ' in the loop when more rows arrive.
            ReDim arrRTChanges(10, 1000)
            If reader.HasRows Then
                While reader.Read
                    strTableChange = IIf(IsDBNull(reader("TableChange")), "", reader("TableChange"))
                    strObjectId = IIf(IsDBNull(reader("ObjectID")), "", reader("ObjectID"))
                    strObjectName = IIf(IsDBNull(reader("ObjectName")), "", reader("ObjectName"))
                    strCodeChange = IIf(IsDBNull(reader("CodeChange")), "", reader("CodeChange"))
                    ' A null TimeChange becomes an empty string. CDate rejects that and throws, so
                    ' the whole read ends in the Catch with DefaultDate.
                    datTimeChange = CDate(IIf(IsDBNull(reader("TimeChange")), "", reader("TimeChange")))
                    ctr += 1
                    ' When full, the second dimension grows by another 1000. For example, row 1002
                    ' gives ctr 1001, which exceeds 1000, so the array is resized to 2001.
                    If ctr > arrRTChanges.GetUpperBound(1) Then ReDim Preserve arrRTChanges(10, ctr + 1000)
                    If datTimeChange > datMaxTimeChange Then datMaxTimeChange = datTimeChange

                    arrRTChanges(0, ctr) = strTableChange
                    arrRTChanges(1, ctr) = strObjectId
                    arrRTChanges(2, ctr) = strObjectName
                    arrRTChanges(3, ctr) = strCodeChange
                    arrRTChanges(4, ctr) = Format(datTimeChange, "yyyy-MM-ddTHH:mm:ss")
                End While
                ' Trims the array to exactly ctr+1 columns. With no rows, the array keeps its 11 x
                ' 1001 empty shape and ctr stays at -1.
                ReDim Preserve arrRTChanges(10, ctr)
            Else

            End If
            CloseSQL_Connection(connection)

            ' ctr at 0 or above means at least one row was read.
            If ctr >= 0 Then
                HaveRTChanges = True
                Return datMaxTimeChange
            Else
                HaveRTChanges = False
                Return DefaultDate
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "RT_ReadChanges")
            End If
            Return DefaultDate
        Finally
            CloseSQL_Connection(connection)
            UpdatingChangesFromServer = False
        End Try
    End Function

    ''' <summary>
    ''' Proceeds only when curJob.welluid matches one of the listed values. For the last of them,
    ''' curJob.trajuid must also match the listed id. Any other well returns at once.
    ''' </summary>
    Public Sub CopyTrajectorysFromOtherServer()
        Select Case curJob.welluid
            Case "645a44e7-e4ac-4a23-91e2-1f98e462ea05"
            Case "99844154-2caa-4dc6-8dd6-db8b2bffe5ab"
            Case "448f4714-bb45-473e-82a1-dca5b9a086d8"
            Case "6663d805-b8b3-43a5-a00d-04a514ef0be9"
                If curJob.trajuid = "T-7568904-1" Then
                Else
                    Exit Sub
                End If
            Case Else
                Exit Sub
        End Select
        Try
            Dim ctr As Integer = -1
            Dim sql As String = ""
            Dim StartPkSS As Date = Now
            Dim MyWitsml13 As WITSML = New WITSML()
            Dim Welluid As String = SecondWelluid
            Dim Wellboreuid As String = SecondWellboreuid
            Dim Trajuid As String = SecondTrajuid

            Dim HighDepth As Double

            Dim Xtraj As WITSML_1_3_1_1.obj_trajectorys

            Xtraj = CType(MyWitsml13.GetObject("trajectory", "GetTrajectory", SecondURL, _
                SecondUN, SecondPS, GetType(WITSML_1_3_1_1.obj_trajectorys), _
                ctr, sql, New String() {"uidWell|" & Welluid, "uidWellbore|" & Wellboreuid, "uidtrajectory|" & Trajuid}, ""), WITSML_1_3_1_1.obj_trajectorys)

            Dim count As Integer = 0
            If Xtraj IsNot Nothing AndAlso Xtraj.trajectory IsNot Nothing AndAlso Xtraj.trajectory.Count > 0 _
                AndAlso Xtraj.trajectory(0).trajectoryStation IsNot Nothing AndAlso Xtraj.trajectory(0).trajectoryStation.Count > 0 Then
                count = Xtraj.trajectory(0).trajectoryStation.Count

                'Test if it has trajectry
                If RTWorkingCurveID > 0 AndAlso CurXSurveys.IsContain(RTWorkingCurveID) AndAlso CurXSurveys(CStr(RTWorkingCurveID)).XSurvey IsNot Nothing Then
                    Dim CountTraj As Integer = CurXSurveys(CStr(RTWorkingCurveID)).XSurvey.Count
                    ' The MD of the last XSurvey entry serves as the current depth. An empty curve
                    ' gives index -1, which throws and is logged.
                    Dim MaxDepth As Double = CurXSurveys(CStr(RTWorkingCurveID)).XSurvey(CountTraj - 1).MD
                    With Xtraj.trajectory(0)
                        ' Takes whichever end station has the larger MD, so either station order
                        ' works. If the first station is at 3000 and the last at 100, HighDepth is
                        ' 3000.
                        If (.trajectoryStation(count - 1).md.Value >= .trajectoryStation(0).md.Value) Then
                            HighDepth = .trajectoryStation(count - 1).md.Value
                        Else
                            HighDepth = .trajectoryStation(0).md.Value
                        End If
                    End With
                    'Check if traj has been changed
                    If count > CountTraj OrElse HighDepth > MaxDepth Then
                        If curJob.trajuid <> "" Then
                            DeleteTrajectorys(curJob.welluid, curJob.wbuid, curJob.trajuid)
                        End If
                        'Add Traj
                        With Xtraj.trajectory(0)
                            .uidWell = curJob.welluid
                            .nameWell = curJob.wellname
                            .uidWellbore = curJob.wbuid
                            ' The wellbore name comes from column 1 of the matching row, and an
                            ' empty name is used when no row matches.
                            Dim aryRow() As DataRow = tblWellbore.Select("wbuid = '" & curJob.wbuid & "'")
                            If aryRow IsNot Nothing AndAlso aryRow.Count > 0 Then
                                .nameWellbore = aryRow(0)(1)
                            Else
                                .nameWellbore = ""
                            End If
                            ' If the job had no trajectory uid, it takes the fetched one, which
                            ' changes curJob itself.
                            If curJob.trajuid = "" Then curJob.trajuid = Xtraj.trajectory(0).uid
                            .uid = curJob.trajuid
                            Dim arrTrajName() As DataRow = tblTrajectory.Select("trajuid = '" & curJob.trajuid & "'")
                            If arrTrajName IsNot Nothing AndAlso arrTrajName.Count > 0 Then
                                .name = arrTrajName(0)(1)
                            End If
                        End With
                        Dim Wmls12 As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
                        Dim strOpenWorkSpcXml = Program.SerializeObject(Xtraj, GetType(WITSML_1_3_1_1.obj_trajectorys))
                        Dim strAddToStorahe As String = ""
                        ' Any result other than 1 is logged together with the server's message
                        ' text.
                        Dim res As Short = Wmls12.WMLS_AddToStore("trajectory", strOpenWorkSpcXml, "", "", strAddToStorahe)
                        If res = 1 Then
                        Else
                            LogException(New Exception("WMLS_AddToStore trajectory returned " & res & ": " & strAddToStorahe), "", "")
                        End If
                    End If
                End If
            Else
                Exit Sub
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Appends one survey row built from Rec7_MD, Rec7_Inc and Rec7_Azm to the working curve, with
    ''' the default tool, only when live OPC data is read and the simulator is off. It then flags
    ''' the trajectory for update.
    ''' </summary>
    Public Sub GetNewSurveysFromOPCServer(ByVal curMaxSurveyDepth As Double)
        If ReadOPCData = False Then Exit Sub 'Exit the function If we read static value

        If SimulatorRunning = False Then
            'Real-Time
            CurXSurveys(indexWorkCurve).AddRow(Rec7_MD, Rec7_Inc, Rec7_Azm, 0, DefaultSurveyTool, "", "")
            blnUpdateTrajectory = True

        Else
            'We are running and reading static value from the trajectory calculator
            'No need to increase the survey time
        End If

    End Sub

    ''' <summary>
    ''' Reloads the working survey curve when surveys are not read live. A TrajUid of "-1" selects
    ''' LoadSurveyData_SurconServer, and any other usable uid selects the WITSML loader. The curve
    ''' needs a non-empty WellboreUid and a TrajUid other than "0". The method then saves virtual
    ''' survey history.
    ''' </summary>
    Public Sub CheckTrajChanged()
        If intViewer = TypeUsage.Field Then Exit Sub
        If indexWorkCurve = -1 Then Exit Sub 'There is no survey data at all
        ' arrTraj is recreated at 6 x 101 on every call, which discards its earlier contents.
        ReDim arrTraj(5, 100)
        Dim ctr As Integer = -1
        Try
            If ReadOPCData Then      'if TRUE meanl the application is getting actual valiues from the WITS pipe of OPCServer
                'We are not getting any information from the server since we are getting Surveys from the WITS pipe -- Rec7

            Else
                'if FALSE, we are running today application and reading different static values from the trajectory calculator to simulate MWD
                If CurXSurveys.IsContain(indexWorkCurve) Then
                    With CurXSurveys(indexWorkCurve)
                        If .WellboreUid IsNot Nothing AndAlso .TrajUid IsNot Nothing Then
                            If .WellboreUid <> "" AndAlso .TrajUid <> "" AndAlso .TrajUid <> "0" Then
                                RTWorkingCurveID = .SurveyID
                                ' In the RT viewer, the second server is checked first, so a
                                ' replaced trajectory is loaded by the call below.
                                If intViewer = TypeUsage.RTViewer Then CopyTrajectorysFromOtherServer()
                                If .TrajUid <> "-1" Then
                                    LoadSurveyData_WITSMLServer(CurXSurveys(indexWorkCurve), .IndexCurve, .SurveyID, .WellboreUid, .TrajUid, ctr)
                                Else
                                    LoadSurveyData_SurconServer(CurXSurveys(indexWorkCurve), .IndexCurve, .SurveyID)
                                End If
                            End If
                        End If
                    End With
                End If
            End If


            If IsPlaybackMode Then
                'Status is running
            Else
                If UseLocalServer_RT Then
                    'connect to local server 
                Else
                    'connect to remote server
                    ReDim Preserve arrTraj(5, ctr)
                    Dim LenArr As Integer = arrTraj.Length
                    Dim test As String = ""
                End If
            End If
            If QuickSurveyCalculator.HistoryVirtSurveys.Count > 3 Then
                ' History is saved only when there are more than three entries and the newest MD
                ' is more than 2 beyond the last saved depth. With 1000 last saved, 1003 saves but
                ' 1002 does not.
                If QuickSurveyCalculator.HistoryVirtSurveys.Item(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).MD - LastSavedDepthForHistoryVirt > 2 Then
                    SaveHistoryVirtToFastSerializedCol()
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckTrajChanged")
            End If
        Finally
            If countLoopCheckTrajChanged > 10 Then countLoopCheckTrajChanged = 0
        End Try
    End Sub

End Module
