Imports System.IO
Imports System.Data.SqlClient

Partial Module LT_Viewer

    ' Last pressure and flow seen on and off bottom; -9999.25 is the null value.
    Public FlowRateOnBottom As Single = -9999.25
    Public FlowRateOffBottom As Single = -9999.25

    ' Survey suggestion: the default survey spacing, the distance the bit is pulled off bottom to
    ' survey, and the distances under which the boxes turn orange.
    Public CurveInterval_Survey As Double = 30
    Public DistOffBotForSurvey As Double = 2
    Public DistanceToNext_Orange As Double = 10
    Public DistanceToSurvey_Orange As Double = 10

    Public HookLoadUnit As String = ""
    Public LockSystemTrajectory As Boolean
    Public LoopTimer14 As Integer
    Public NeedWriteDepthToFile As Boolean
    Public ProcessingOPCData As Boolean
    Public QueryLWDLog As Boolean = True
    Public QuerySFDepthLog As Boolean = True
    Public LoadCompressCData As Boolean = True
    Public SaveCompressCData As Boolean = True
    Public LocalServerPath As String = ""
    Public WS2Connection As Odbc.OdbcConnection
    Public StabilizerMesh(1) As TrueVision3D.TVMesh
    Public GetNewestDepthLogForWFCurveData As Boolean

    ''' <summary>The text with every character that a file or folder name can't hold replaced by "_".</summary>
    Public Function CheckValidFileName(ByVal Name As String) As String
        If Name Is Nothing Then Return ""
        For Each c As Char In Path.GetInvalidFileNameChars
            Name = Name.Replace(c, "_"c)
        Next
        Return Name
    End Function

    ''' <summary>
    ''' The job's folder for cached logs, trajectories and CSV files, under the application folder
    ''' and named by the well uid; the local server copy of the working file is kept in it.
    ''' </summary>
    Public Sub CheckRTFolder()
        FolderRTJob = ApplicationPath & "\RTJobs\" & CheckValidFileName(curJob.welluid)
        If Not Directory.Exists(FolderRTJob) Then Directory.CreateDirectory(FolderRTJob)
        LocalServerPath = FolderRTJob & "\" & Path.GetFileName(WorkingRTFile)
    End Sub

    ''' <summary>
    ''' Opens the job chosen at login: the WITSML server, the job folder, and the working file,
    ''' which is made from the template (GetGeneralSettings has copied it already) and filled from
    ''' the servers (the local server starts as the template). False when the job could not be loaded.
    ''' </summary>
    Public Function LaunchRT() As Boolean
        Try
            GetServer()
            CheckRTFolder()
            If UseLocalServer_RT AndAlso Not File.Exists(LocalServerPath) Then File.Copy(DefaultRTPath, LocalServerPath)
            HawkEyeFilePath = WorkingRTFile
            ConnectString = strSQLLocalDB & WorkingRTFile
            If Not File.Exists(WorkingRTFile) Then File.Copy(DefaultRTPath, WorkingRTFile, True)
            If Not GetDataForWorkingJob(curJob.welluid) Then Return False
            ' The store's well list and the time log's date range are read beside the rest of the start.
            frm3D.CreateThreadToGetObjWells()
            Return True
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "LaunchRT")
            Return False
        End Try
    End Function

    ''' <summary>Stores one message of the job in tblMessage; the message box it came from is cleared.</summary>
    Public Sub UpdateChatMessagesToDB(ByVal MSTime As Date, ByVal Sender As String, ByVal Receiver As String, ByVal MSType As String, ByVal Content As String, ByVal TxtSource As String)
        Using SqlC As New SqlConnection(RTConnect)
            Try
                OpenSQL_Connection(SqlC)
                Using cmd As New SqlCommand("INSERT INTO tblMessage (ID, MSTime, Sender, Receiver, MSType, Content) VALUES (@ID, @MSTime, @Sender, @Receiver, @MSType, @Content)", SqlC)
                    cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    cmd.Parameters.AddWithValue("@MSTime", MSTime)
                    cmd.Parameters.AddWithValue("@Sender", If(Sender, ""))
                    cmd.Parameters.AddWithValue("@Receiver", If(Receiver, ""))
                    cmd.Parameters.AddWithValue("@MSType", If(MSType, ""))
                    cmd.Parameters.AddWithValue("@Content", If(Content, ""))
                    cmd.ExecuteNonQuery()
                End Using
                Select Case LCase(TxtSource)
                    Case "txtmessage" : frm3D.txtMessage.Text = ""
                    Case "txtmessage2" : frm3D.txtMessage2.Text = ""
                End Select
            Catch ex As Exception
                LogException(ex)
                If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateChatMessagesToDB")
            Finally
                CloseSQL_Connection(SqlC)
            End Try
        End Using
    End Sub

    ''' <summary>Copies the wellbore's WITSML messages from strMaxMSTime on into tblMessage.</summary>
    Public Sub UpdateTimeRemarksToDB(ByVal Sender As String, ByVal Receiver As String, ByVal MSType As String)
        Dim msgs As WITSML_1_3_1_1.obj_messages = GetDataFromServer(curJob.welluid, curJob.wbuid, "", "", "GetMessage_List")
        If msgs Is Nothing OrElse msgs.message Is Nothing Then Exit Sub
        UpdatingTblMessage = True
        Try
            For Each m As WITSML_1_3_1_1.obj_message In msgs.message
                If m.dTim.ToUniversalTime >= strMaxMSTime Then UpdateChatMessagesToDB(m.dTim.ToUniversalTime, Sender, Receiver, MSType, If(m.messageText, m.name), "")
            Next
        Finally
            UpdatingTblMessage = False
        End Try
    End Sub

    ''' <summary>Adds each pasted slot (SlotID holds their IDs, split by "|") to colWells, as AddWorkingWellToColWells does for the working well.</summary>
    Public Sub UpdateColWellsAfterPasting(ByVal SlotID As String, ByVal WellID As String, ByVal LeaseLineID As String, ByVal HardLineID As String, ByVal TVDSSID As String)
        If Not IsNumeric(SlotID.Split("|"c)(0)) Then Exit Sub
        Call frm3D.StructTableAdapter.Fill(frm3D.DataSet_Target.Struct)
        Call frm3D.SlotsTableAdapter.Fill(frm3D.DataSet_Target.Slots)
        For Each ID As String In SlotID.Split("|"c)
            Dim slotRow As System.Data.DataRow = frm3D.DataSet_Target.Slots.FindBySLOT_ID(CInt(ID))
            If slotRow Is Nothing Then Continue For
            Dim structRow As System.Data.DataRow = frm3D.DataSet_Target.Struct.FindByStruct_ID(slotRow.Item("Struct_ID"))
            If structRow Is Nothing Then Continue For
            Dim Elev As Double = If(IsDBNull(slotRow.Item("dbl1")), structRow.Item("Elevation"), slotRow.Item("dbl1"))
            With slotRow
                colWells.Add(.Item("Slot_ID"), .Item("struct_id"), If(IsDBNull(.Item("welluid")), "", .Item("welluid")), .Item("Slot_Name"), Nothing, True, True, Elev, .Item("easting"), .Item("northing"), "", "")
            End With
        Next
    End Sub

    ''' <summary>Saves the tables the paste changed to the remote server and logs each change.</summary>
    Public Sub UpdatePastedWellsToRemoteServer(ByVal SlotID As String, ByVal WellID As String, ByVal LeaseLineID As String, ByVal HardLineID As String, ByVal TVDSSID As String)
        Try
            Using Connect As New SqlConnection(RTConnect)
                If SlotID <> "" Then
                    SaveDataTableToTablesTrack(Connect, "struct", True)
                    SaveDataTableToTablesTrack(Connect, "slots", True)
                    RT_LogChange("slots", DateAndTime.Now, SlotID, "", 0, "")
                End If
                If WellID <> "" Then
                    SaveDataTableToTablesTrack(Connect, "survinfo", True)
                    SaveDataTableToTablesTrack(Connect, "surveys", True)
                    RT_LogChange("survinfo", DateAndTime.Now, WellID, "", 0, "")
                End If
                If LeaseLineID <> "" OrElse HardLineID <> "" OrElse TVDSSID <> "" Then
                    SaveDataTableToTablesTrack(Connect, "targets", True)
                    SaveDataTableToTablesTrack(Connect, "targpoly", True)
                    For Each ID As String In {LeaseLineID, HardLineID, TVDSSID}
                        If ID <> "" Then RT_LogChange("targets", DateAndTime.Now, ID, "", 0, "")
                    Next
                End If
            End Using
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Failed to update data to server")
        End Try
    End Sub

    Public Sub WriteResultToFile(ByVal FilePath As String, ByVal Text As String)
        Dim dir As String = Path.GetDirectoryName(FilePath)
        If dir <> "" AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
        ' Written beside the file and swapped in whole, so a reader never gets it half written and
        ' a reader holding it open can't leave it emptied.
        Dim tmp As String = FilePath & "." & Path.GetRandomFileName
        File.WriteAllText(tmp, Text)
        If File.Exists(FilePath) Then File.Replace(tmp, FilePath, Nothing) Else File.Move(tmp, FilePath)
    End Sub

    Public Function IsThereAFile(ByVal FilePath As String) As Boolean
        Return FilePath <> "" AndAlso File.Exists(FilePath)
    End Function

    ''' <summary>The day's time log cached by SearchTimeLog as FolderRTJob\loguid\yyyy_MM_dd.xml, or Nothing.</summary>
    Public Function GetTimeLogFromFile(ByVal LogDate As Date, ByVal LogUid As String) As WITSML_1_3_1_1.obj_logs
        Return ReadLogFile(FolderRTJob & "\" & CheckValidFileName(LogUid) & "\" & LogDate.Year & "_" & Format(LogDate.Month, "00") & "_" & Format(LogDate.Day, "00") & ".xml")
    End Function

    ''' <summary>The depth log window ending at EndDepth cached by SaveDepthLogToSQLServer, or Nothing.</summary>
    Public Function GetDEPTHLogFromFile(ByVal LogUid As String, ByVal EndDepth As Double) As WITSML_1_3_1_1.obj_logs
        Return ReadLogFile(FolderRTJob & "\" & LogUid & "\" & EndDepth.ToString.Replace(".", "_") & ".xml")
    End Function

    Private Function ReadLogFile(ByVal FilePath As String) As WITSML_1_3_1_1.obj_logs
        If Not File.Exists(FilePath) Then Return Nothing
        Try
            Return Program.DeserializeObject(File.ReadAllText(FilePath), GetType(WITSML_1_3_1_1.obj_logs))
        Catch ex As Exception
            LogException(ex, FilePath, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>The well to update in the store, with the message records in its comments.</summary>
    Public Sub AddMessagesforWell(ByRef Well As WITSML_1_3_1_1.obj_well, ByVal WellUid As String, ByVal Messages As String)
        Well = New WITSML_1_3_1_1.obj_well With {.uid = WellUid, .commonData = New WITSML_1_3_1_1.cs_commonData With {.comments = Messages}}
    End Sub

    Public Sub AddMessagesforWellbore(ByRef Wellbore As WITSML_1_3_1_1.obj_wellbore, ByVal WellboreUid As String, ByVal Messages As String)
        Wellbore = New WITSML_1_3_1_1.obj_wellbore With {.uidWell = curJob.welluid, .uid = WellboreUid, .commonData = New WITSML_1_3_1_1.cs_commonData With {.comments = Messages}}
    End Sub

    ''' <summary>The rig activity from the channels, shown in the activity box.</summary>
    Public Function GetActivity3(ByVal HoleDepth As Double, ByVal BitDepth As Double, ByVal RPM As Double, ByVal WOB As Double, ByVal Torque As Double, ByVal UnavFlow As Boolean, ByVal Flowrate As Double) As String
        Dim Act As String = GetActivityCode_Backup(WOB, HoleDepth, BitDepth, Flowrate, RPM)
        If Act <> "" Then frm3D.txtActivity2.Text = Act
        Return Act
    End Function

    ''' <summary>A target's location as its local X and Y.</summary>
    Public Sub GetLocation(ByRef Location As WITSML_1_3_1_1.cs_location(), ByVal X As Double, ByVal Y As Double)
        Dim lx As WITSML_1_3_1_1.lengthMeasure = Nothing, ly As WITSML_1_3_1_1.lengthMeasure = Nothing
        AssignLengthMeasure(lx, X)
        AssignLengthMeasure(ly, Y)
        Location = {New WITSML_1_3_1_1.cs_location With {.uid = "loc-1", .Items = {lx, ly},
                    .ItemsElementName = {WITSML_1_3_1_1.ItemsChoiceType.localX, WITSML_1_3_1_1.ItemsChoiceType.localY}}}
    End Sub

    ''' <summary>Fills the LAS file Ndx from the depth log; returns the number of depth rows placed.</summary>
    Public Function FillDepthDataForLASFile(ByVal log4 As WITSML_1_3_1_1.obj_logs, ByVal Info As TimeLogData, ByVal Ndx As Integer, Optional ByVal NullValue As Double = -9999.25) As Integer
        If Info.HoleDepth < 0 OrElse CurrentLASProject.ProjectDataFiles.Count <= Ndx Then Return 0
        Dim curFile As LT_LASFile = CurrentLASProject.ProjectDataFiles(Ndx)
        ClearDataForLAS_File(curFile)
        Return FillDataForDetailsFile_LWD(curFile, log4, Double.MinValue, Double.MaxValue, False)
    End Function

    Public Function FillDepthDataForLASFile_Modified(ByVal log4 As WITSML_1_3_1_1.obj_logs, ByVal Info As TimeLogData, ByVal Ndx As Integer) As Integer
        Return FillDepthDataForLASFile(log4, Info, Ndx)
    End Function

    ''' <summary>
    ''' The depth log as arrSmooth(curve, sample): curve 0 is the depth (column 0), curve j column
    ''' j, -9999.25 where a value is missing. blnSmooth averages each curve over three samples.
    ''' </summary>
    Public Sub SmoothCurve(ByVal log4 As WITSML_1_3_1_1.obj_logs, ByVal Info As TimeLogData, ByVal Ndx As Integer, ByRef arrSmooth(,) As Double, ByVal blnSmooth As Boolean)
        Dim rows As New List(Of String())
        For Each r As String In log4.log(0).logData
            Dim v As String() = r.Split(","c)
            If IsNumeric(v(0)) Then rows.Add(v)
        Next
        Dim n As Integer = arrDepthLog.GetUpperBound(0)
        ReDim arrSmooth(n, rows.Count - 1)
        For k As Integer = 0 To rows.Count - 1
            For j As Integer = 0 To n
                arrSmooth(j, k) = If(j < rows(k).Length AndAlso IsNumeric(rows(k)(j)), CDbl(rows(k)(j)), -9999.25)
            Next
        Next
        If Not blnSmooth Then Exit Sub
        Dim raw(,) As Double = arrSmooth.Clone
        For j As Integer = 1 To n
            For k As Integer = 1 To rows.Count - 2
                If raw(j, k - 1) <> -9999.25 AndAlso raw(j, k) <> -9999.25 AndAlso raw(j, k + 1) <> -9999.25 Then arrSmooth(j, k) = (raw(j, k - 1) + raw(j, k) + raw(j, k + 1)) / 3
            Next
        Next
    End Sub

    ''' <summary>Adds the trajectory's stations up to LastIndex to the curve, as GetRTSurveysFromSurconServer does; a station at the curve's last MD replaces its angles.</summary>
    Public Sub GetRTSurveysFromWITSMLServer(ByVal CurveID As Integer, ByVal trajectory As WITSML_1_3_1_1.obj_trajectory, ByVal LastIndex As Integer)
        If Not CurXSurveys.IsContain(CurveID) OrElse trajectory.trajectoryStation Is Nothing Then Exit Sub
        Dim C As Surveys.SurveyCollection = CurXSurveys(CStr(CurveID)).XSurvey
        For i As Integer = 0 To Math.Min(LastIndex, trajectory.trajectoryStation.Count - 1)
            With trajectory.trajectoryStation(i)
                If .md Is Nothing OrElse .incl Is Nothing OrElse .azi Is Nothing Then Continue For
                Dim lastMD As Double = If(C.Count > 0, C(C.Count - 1).MD, -1)
                If Math.Abs(.md.Value - lastMD) < 0.01 Then
                    C(C.Count - 1).Inc = .incl.Value
                    C(C.Count - 1).Azm = .azi.Value
                ElseIf .md.Value > lastMD Then
                    C.Add(New Surveys.Survey(.md.Value, .incl.Value, .azi.Value, "", DefaultSurveyTool) With {.Count = C.Count + 1})
                Else
                    Continue For
                End If
            End With
            CurXSurveys(CStr(CurveID)).IsModified = True
        Next
    End Sub

    ''' <summary>The curve's formation layers read back from the store's formation markers of its wellbore (see AddUpdateLayers), in place of its rows.</summary>
    Public Sub GetLithologyData(ByVal WellID As Integer, Optional ByVal WellUid As String = Nothing, Optional ByVal WellboreUid As String = Nothing)
        Try
            If WellUid Is Nothing Then WellUid = CurXSurveys(CStr(WellID)).WellUid : WellboreUid = CurXSurveys(CStr(WellID)).WellboreUid
            Dim markers As WITSML_1_3_1_1.obj_formationMarkers = GetDataFromServer(WellUid, WellboreUid, "", "", "formationMarkers", "")
            If markers Is Nothing OrElse markers.formationMarker Is Nothing Then Exit Sub
            Dim t As DataTable = frm3D.DataSet_Target.tblWellpathFormation
            frm3D.TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
            frm3D.TblWellpathFormationTableAdapter.FillByWellID(t, WellID)
            For i As Integer = t.Rows.Count - 1 To 0 Step -1
                t.Rows(i).Delete()
            Next
            For Each m As WITSML_1_3_1_1.obj_formationMarker In markers.formationMarker
                Dim r As System.Data.DataRow = t.NewRow
                r("Struct_ID") = WellID
                r("Name") = If(m.name, "")
                r("Top") = If(m.tvdPrognosed Is Nothing, 0, m.tvdPrognosed.Value)
                r("Bottom") = r("Top") + If(m.thicknessBed Is Nothing, 0, m.thicknessBed.Value)
                r("Dip_Angle") = If(m.dip Is Nothing, 0, m.dip.Value)
                r("Dip_Direction") = If(m.dipDirection Is Nothing, 0, m.dipDirection.Value)
                r("Pattern") = If(m.nameFormation, "")
                r("Description") = If(m.description, "")
                t.Rows.Add(r)
            Next
            frm3D.TblWellpathFormationTableAdapter.Update(t)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetLithologyData")
        End Try
    End Sub

    ''' <summary>The curve's casings read back from the store's wellbore geometry of its wellbore (see AddUpdateACasing), in place of its rows.</summary>
    Public Sub GetCasingsData(ByVal WellID As Integer, Optional ByVal WellUid As String = Nothing, Optional ByVal WellboreUid As String = Nothing)
        Try
            If WellUid Is Nothing Then WellUid = CurXSurveys(CStr(WellID)).WellUid : WellboreUid = CurXSurveys(CStr(WellID)).WellboreUid
            Dim geoms As WITSML_1_3_1_1.obj_wbGeometrys = GetDataFromServer(WellUid, WellboreUid, "", "", "wbGeometrys", "")
            If geoms Is Nothing OrElse geoms.wbGeometry Is Nothing Then Exit Sub
            Dim t As DataTable = frm3D.DataSet_Target.tblWellPathCasing
            frm3D.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            frm3D.TblWellPathCasingTableAdapter.FillByWellID(t, WellID)
            For i As Integer = t.Rows.Count - 1 To 0 Step -1
                t.Rows(i).Delete()
            Next
            For Each g As WITSML_1_3_1_1.obj_wbGeometry In geoms.wbGeometry
                If g.wbGeometrySection Is Nothing Then Continue For
                For Each s As WITSML_1_3_1_1.cs_wbGeometrySection In g.wbGeometrySection
                    Dim r As System.Data.DataRow = t.NewRow
                    r("Well_ID") = WellID
                    r("Size") = If(s.diaDrift Is Nothing, "", CStr(s.diaDrift.Value))
                    r("Weight") = If(s.wtPerLen Is Nothing, 0, s.wtPerLen.Value)
                    r("ID") = If(s.idSection Is Nothing, 0, s.idSection.Value)
                    r("OD") = If(s.odSection Is Nothing, 0, s.odSection.Value)
                    r("Top Depth") = If(s.mdTop Is Nothing, 0, s.mdTop.Value)
                    r("Set Depth") = If(s.mdBottom Is Nothing, 0, s.mdBottom.Value)
                    r("Color") = -Color.Green.ToArgb
                    r("Depth_Flag") = 0
                    r("Comment") = " "
                    t.Rows.Add(r)
                Next
            Next
            frm3D.TblWellPathCasingTableAdapter.Update(t)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetCasingsData")
        End Try
    End Sub

    ''' <summary>Keeps a curve's wellbore and trajectory uids in its survinfo row (text1, trajectoryuid), where the next start reads them.</summary>
    Public Sub SaveCurveTrajectoryUids(ByVal CurveID As Integer, ByVal WellboreUid As String, ByVal TrajUid As String)
        Dim ds As New Dataset_Target
        frm3D.SurvinfoTableAdapter.FillByWellID(ds.survinfo, CurveID)
        ds.survinfo.Rows(0)("text1") = WellboreUid
        ds.survinfo.Rows(0)("trajectoryuid") = TrajUid
        frm3D.SurvinfoTableAdapter.Update(ds.survinfo)
    End Sub

    ''' <summary>
    ''' Makes a well path in the well's slot for each trajectory of wellbore wbCount, with the
    ''' trajectory's uids and stations, and the wellbore's formation layers and casings from the store;
    ''' the first wellbore that has trajectories becomes indvalidwellbore.
    ''' </summary>
    Public Sub GetWellboreAndTrajectory(ByVal wellbores As WITSML_1_3_1_1.obj_wellbores, ByVal wbCount As Integer, ByVal convergence As Double)
        Dim wb As WITSML_1_3_1_1.obj_wellbore = wellbores.wellbore(wbCount)
        Dim trajs As WITSML_1_3_1_1.obj_trajectorys = GetDataFromServer(wb.uidWell, wb.uid, "", "", "trajectorys_test", "")
        If trajs Is Nothing OrElse trajs.trajectory Is Nothing OrElse trajs.trajectory.Count = 0 Then Exit Sub
        If indvalidwellbore = -1 Then indvalidwellbore = wbCount
        Dim SlotID As Integer = colWells.GetWellWithWellUid(wb.uidWell).SlotID
        For Each tr As WITSML_1_3_1_1.obj_trajectory In trajs.trajectory
            Dim SurveyType As String = If(tr.commonData IsNot Nothing AndAlso tr.commonData.itemState = WITSML_1_3_1_1.ItemState.actual, "SURVEY", "PROPOSAL")
            Dim CurveID As Integer = frm3D.AddNewWellPath(0, 0, 0, SlotID, CurProject.GeoMagnetics, SurveyType, False, tr.name, -Color.Blue.ToArgb, curJob.JobNo, False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, False)
            If CurveID <= 0 Then Continue For
            SaveCurveTrajectoryUids(CurveID, wb.uid, tr.uid)
            Dim ds As New Dataset_Target
            For Each st As WITSML_1_3_1_1.cs_trajectoryStation In If(tr.trajectoryStation, {})
                If st.md Is Nothing OrElse st.incl Is Nothing OrElse st.azi Is Nothing Then Continue For
                Dim r As System.Data.DataRow = ds.SURVEYS.NewRow
                r("Well_ID") = CurveID : r("MD") = st.md.Value : r("Inc") = st.incl.Value : r("AZIMUTH") = st.azi.Value
                r("Type") = DefaultSurveyTool : r("Comment") = " " : r("Date") = Now
                ds.SURVEYS.Rows.Add(r)
            Next
            frm3D.SURVEYSTableAdapter.Update(ds.SURVEYS)
            GetLithologyData(CurveID, wb.uidWell, wb.uid)
            GetCasingsData(CurveID, wb.uidWell, wb.uid)
        Next
    End Sub

End Module
