' Keeps real-time survey curves in step with a WITSML or SurCon server. Each load routine fetches
' the remote stations and compares them with the local curve's last station. If the remote side is
' deeper, has more distinct depths, or shows new inclination or azimuth at the same depth, the
' routine marks the curve modified and raises blnUpdateTrajectory. The WITSML routine also queues
' the changed trajectory in arrTraj under the caller's running count, and in the real-time viewer
' mirrors it into a "Shade - " curve through LoadTrajectoryToShadeCurve. That curve is refilled by
' LoadNewestSurveysForTraj, which drops annotations, optionally empties it, loads stations and has
' RefreshXSurvey recompute and redraw it. The counter countLoopCheckTrajChanged is shared by both
' load routines, so only the first pass rebuilds the Traj_MDIssued list of repeated depths.
Imports System.Xml
Imports System.Xml.Serialization
Imports Surveys
Imports System.Math
Imports System.IO

Partial Module LT_Viewer

    ''' <summary>
    ''' Decides whether the WITSML trajectory trajuid differs from the local curve SurveyID. In
    ''' playback or with the local real-time server it only sets count from SearchLastDepth.
    ''' Otherwise count is a running slot counter shared with the caller, advanced once per changed
    ''' trajectory, and S receives only IsModified.
    ''' </summary>
    Sub LoadSurveyData_WITSMLServer(ByRef S As XSurv, ByVal IndCurve As Integer,
                               ByVal SurveyID As Integer, ByVal wellboreuid As String,
                               ByVal trajuid As String, ByRef count As Integer)

        Try
            ' Asks for the single trajectory trajuid of the current job's well and the given
            ' wellbore.
            Dim query As WITSML_1_3_1_1.obj_trajectorys = GetDataFromServer(curJob.welluid, wellboreuid, trajuid, "", "one_trajectory", "")
            ' A missing level or an empty station list ends the call with count and S untouched.
            If query IsNot Nothing AndAlso query.trajectory IsNot Nothing AndAlso query.trajectory.Count > 0 AndAlso query.trajectory(0).trajectoryStation IsNot Nothing AndAlso
            query.trajectory(0).trajectoryStation.Count > 0 Then
                Dim num_surveys As Integer
                Dim istaReadConfig As Boolean = False
                Dim Index As Integer = SurveyID
                If IsPlaybackMode = False Then
                    If UseLocalServer_RT = True Then
                        count = SearchLastDepth(IndCurve, query)
                    Else
                        ' Counts passes through the remote path; the value 1 marks the first pass,
                        ' which alone rebuilds Traj_MDIssued.
                        countLoopCheckTrajChanged += 1
                        num_surveys = query.trajectory(0).trajectoryStation.Count
                        Dim maxMDIssued As Double
                        ' -9999.95 marks a value not yet read; the same-depth angle check below is
                        ' skipped while any of the four values still holds it.
                        Dim Inc_Max As Double = -9999.95
                        Dim Azm_Max As Double = -9999.95
                        Dim MD_RT As Double = 0
                        Dim IncHaveChanged As Double = -9999.95
                        Dim AzmHaveChanged As Double = -9999.95

                        'xác định station có MD_Issued lớn nhất: 
                        With query.trajectory(0)
                            ' Stations may arrive deepest-first. When the last MD is at least the
                            ' first, the last station is taken with its Inc and Azm; otherwise
                            ' only the first MD is taken, so Inc_Max and Azm_Max keep the marker
                            ' and the angle check cannot fire.
                            If .trajectoryStation(num_surveys - 1).md.Value >= .trajectoryStation(0).md.Value Then
                                maxMDIssued = .trajectoryStation(num_surveys - 1).md.Value
                                Inc_Max = .trajectoryStation(num_surveys - 1).incl.Value
                                Azm_Max = .trajectoryStation(num_surveys - 1).azi.Value
                            Else
                                maxMDIssued = .trajectoryStation(0).md.Value
                            End If
                        End With

                        ' A curve not loaded locally is never reported as changed, since every
                        ' change test sits inside this block.
                        If CurXSurveys.IsContain(Index) Then
                            Dim last_Survey As Integer = CurXSurveys(CStr(Index)).XSurvey.Count - 1
                            ' A curve that has no station yet (as Retrieve Real Time Curve makes it) takes them all.
                            If last_Survey >= 0 Then
                                MD_RT = CurXSurveys(CStr(Index)).XSurvey(last_Survey).MD
                                IncHaveChanged = CurXSurveys(CStr(Index)).XSurvey(last_Survey).Inc
                                AzmHaveChanged = CurXSurveys(CStr(Index)).XSurvey(last_Survey).Azm
                            End If
                            ' Counts steps between neighbouring stations whose MDs differ by more
                            ' than 0.01, i.e. distinct depths minus one; MDs 100, 200, 200, 300
                            ' give 2.
                            Dim index_measure_md As Integer = 0
                            Dim index_traj_MDIssued As Integer = -1

                            If countLoopCheckTrajChanged = 1 Then
                                ' Room for 301 repeated depths, trimmed after the loop.
                                ReDim Traj_MDIssued(300)
                            End If

                            'vòng For dưới để nếu có 2 Stations MDIssued_current = MDIssued_Old  thì chỉ lấy 1 giá trị
                            If num_surveys > 1 Then
                                For mea As Integer = 0 To num_surveys - 2
                                    If Abs(query.trajectory(0).trajectoryStation(mea).md.Value - query.trajectory(0).trajectoryStation(mea + 1).md.Value) > 0.01 Then
                                        index_measure_md += 1
                                    Else
                                        'Bỏ qua 1 station có thể cùng magneticModel-sao phải bỏ qua những trạm mà MD_Issued current = MD_Issued_old. 
                                        If countLoopCheckTrajChanged = 1 Then
                                            index_traj_MDIssued += 1
                                            ' Stores the MD of the first station of each equal
                                            ' pair, so three equal depths in a row add two
                                            ' entries.
                                            Traj_MDIssued(index_traj_MDIssued) = query.trajectory(0).trajectoryStation(mea).md.Value
                                        End If
                                    End If
                                Next

                                If countLoopCheckTrajChanged = 1 Then
                                    ' Shrinks to the entries written; with no repeats
                                    ' index_traj_MDIssued is -1 and the array becomes empty.
                                    ReDim Preserve Traj_MDIssued(index_traj_MDIssued)
                                End If
                            End If

                            'Nếu có trạm lớn hơn MDRT hoặc có 2 station mà md_issued_current = md_Issued_old  
                            If (maxMDIssued > 0 AndAlso maxMDIssued > MD_RT) OrElse (index_measure_md > 0 AndAlso index_measure_md > CurXSurveys(CStr(Index)).XSurvey.Count) Then
                                istaReadConfig = True
                                S.IsModified = True
                            End If

                            'Cộng thêm cả Inc and Azm cho trường hợp: Nếu maxMDIssued = MDIssue của lần load survey trước - lần load này mà cập nhật Azm và Inc tại station cuối đã đc MD_Issued.
                            'Thêm cho trường hợp DQ sau khi hoán đổi các vị trí station.
                            If Abs(maxMDIssued - MD_RT) < 0.01 AndAlso Inc_Max <> -9999.95 AndAlso Azm_Max <> -9999.95 AndAlso IncHaveChanged <> -9999.95 AndAlso AzmHaveChanged <> -9999.95 Then
                                If Abs(Inc_Max - IncHaveChanged) > 0.01 OrElse Abs(Azm_Max - AzmHaveChanged) > 0.01 Then
                                    istaReadConfig = True
                                    S.IsModified = True
                                End If
                            End If
                        End If
                        If istaReadConfig = True Then
                            count += 1
                            ' Column count of arrTraj holds the curve ID in row 0 and the
                            ' trajectory object in row 1, starting at the caller's count plus one.
                            arrTraj(0, count) = Index
                            arrTraj(1, count) = query.trajectory(0)
                            blnUpdateTrajectory = True
                        End If
                        If intViewer = TypeUsage.RTViewer Then
                            ' Runs on every remote pass, whether or not a change was found.
                            LoadTrajectoryToShadeCurve(query)
                        End If
                    End If
                Else
                    count = SearchLastDepth(IndCurve, query)
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a server error, is logged and the call ends with whatever
            ' count and S.IsModified were already set.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "LoadSurveyData_WITSMLServer")
            End If
        End Try


    End Sub

    ''' <summary>
    ''' SurCon counterpart of the WITSML check, for the NAV viewer only. It keeps the fetched list
    ''' in curSurconSurveyList and raises blnUpdateTrajectory, but fills no count or arrTraj.
    ''' </summary>
    Sub LoadSurveyData_SurconServer(ByRef S As XSurv, ByVal IndCurve As Integer, ByVal SurveyID As Integer)
        If intViewer <> TypeUsage.NAV Then Exit Sub 'chi load cho NAV du
        Try

            If NAVSurconWellbore IsNot Nothing Then
                ' Credentials are copied only when all three are non-empty; otherwise objSurcon
                ' keeps the ones it already had.
                If NAVSurconWellbore.Url <> "" AndAlso NAVSurconWellbore.UN <> "" AndAlso NAVSurconWellbore.PD <> "" Then
                    objSurcon.Url = NAVSurconWellbore.Url
                    objSurcon.UserName = NAVSurconWellbore.UN
                    objSurcon.Password = NAVSurconWellbore.PD
                End If
            End If

            If Not CurXSurveys.IsContain(SurveyID) Then Exit Sub 'Survey Phai load chi dinh

            Dim SurconWellbore As SurConReader.SurConWellbore = objSurcon.GetWellbore(NAVSurconWellbore.wellboreId)
            Dim timeStamp As String = ""
            ' timeStamp is passed in empty, and the result is kept module-wide rather than local.
            curSurconSurveyList = GetSureysData_SurconServer(SurconWellbore, timeStamp)
            If curSurconSurveyList Is Nothing OrElse curSurconSurveyList.Count = 0 Then Exit Sub

            Dim start As Integer = 0
            If curSurconSurveyList.Count > 0 Then
                Dim istaReadConfig As Boolean = False
                Dim Index As Integer = SurveyID

                countLoopCheckTrajChanged += 1

                Dim num_surveys_RT As Integer = curSurconSurveyList.Count
                Dim last_RT_index As Integer = num_surveys_RT - 1
                ' Unlike the WITSML path, the last station in list order is taken as the remote
                ' end, with no check on the order of depths.
                Dim MD_RT As Double = curSurconSurveyList(last_RT_index).MD
                Dim inc_RT As Double = curSurconSurveyList(last_RT_index).Inc
                Dim azm_RT As Double = curSurconSurveyList(last_RT_index).Azm
                Dim last_local_index As Integer = CurXSurveys(CStr(Index)).XSurvey.Count - 1
                ' A curve that has no station yet (as Retrieve Real Time Curve makes it) takes them all.
                Dim MD_local, inc_local, azm_local As Double
                If last_local_index >= 0 Then
                    MD_local = CurXSurveys(CStr(Index)).XSurvey(last_local_index).MD
                    inc_local = CurXSurveys(CStr(Index)).XSurvey(last_local_index).Inc
                    azm_local = CurXSurveys(CStr(Index)).XSurvey(last_local_index).Azm
                End If
                Dim index_measure_md As Integer = 0
                Dim index_traj_MDIssued As Integer = -1

                If countLoopCheckTrajChanged = 1 Then
                    ReDim Traj_MDIssued(300)
                End If

                'vòng For dưới để nếu có 2 Stations MDIssued_current = MDIssued_Old  thì chỉ lấy 1 giá trị
                If num_surveys_RT > 1 Then
                    For mea As Integer = 0 To num_surveys_RT - 2
                        If Abs(curSurconSurveyList(mea).MD - curSurconSurveyList(mea + 1).MD) > 0.01 Then
                            index_measure_md += 1
                        Else
                            'Bỏ qua 1 station có thể cùng magneticModel-sao phải bỏ qua những trạm mà MD_Issued current = MD_Issued_old. 
                            If countLoopCheckTrajChanged = 1 Then
                                index_traj_MDIssued += 1
                                Traj_MDIssued(index_traj_MDIssued) = curSurconSurveyList(mea).MD
                            End If
                        End If
                    Next

                    If countLoopCheckTrajChanged = 1 Then
                        ReDim Preserve Traj_MDIssued(index_traj_MDIssued)
                    End If
                End If

                'Nếu có trạm lớn hơn MDRT hoặc có 2 station mà md_issued_current = md_Issued_old  
                If (MD_RT > 0 AndAlso MD_RT > MD_local) OrElse (index_measure_md > 0 AndAlso index_measure_md > CurXSurveys(CStr(Index)).XSurvey.Count) Then
                    istaReadConfig = True
                    S.IsModified = True
                End If

                'Cộng thêm cả Inc and Azm cho trường hợp: Nếu MD_RT = MDIssue của lần load Survey trước - lần load này mà cập nhật Azm và Inc tại station cuối đã đc MD_Issued.
                'Thêm cho trường hợp DQ sau khi hoán đổi các vị trí station.
                If Abs(MD_RT - MD_local) < 0.01 AndAlso inc_RT <> -9999.95 AndAlso azm_RT <> -9999.95 AndAlso inc_local <> -9999.95 AndAlso azm_local <> -9999.95 Then
                    If Abs(inc_RT - inc_local) > 0.01 OrElse Abs(azm_RT - azm_local) > 0.01 Then
                        istaReadConfig = True
                        S.IsModified = True
                    End If
                End If

                        ' Only the shared flag is raised; this routine loads no stations into the
                        ' curve.
                        If istaReadConfig = True Then
                    blnUpdateTrajectory = True
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "LoadSurveyData_SurconServer")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors a WITSML trajectory into the work curve's shade curve. When traj is Nothing it is
    ''' read from the job's cached XML file for curJob.trajuid. A missing or empty file, or one that
    ''' fails to deserialize, ends the call with nothing changed.
    ''' </summary>
    Sub LoadTrajectoryToShadeCurve(ByVal traj As WITSML_1_3_1_1.obj_trajectorys)
        Dim shadeWellID As Integer = 0
        Dim nowTime As DateTime = Now
        Dim trajFile As String = FolderRTJob & "\Trajectorys\" & curJob.trajuid & ".xml"
        ' The reader exists only when the file does, and it is read only in the branch that has
        ' checked the file exists.
        Using read As StreamReader = If(File.Exists(trajFile), New StreamReader(trajFile), Nothing)
            Try
                If traj Is Nothing Then
                    If File.Exists(trajFile) = False Then
                        Exit Sub
                    Else
                        Dim s As String = read.ReadToEnd
                        read.Close()
                        If s = "" Then
                            Exit Sub
                        Else
                            Dim x As XmlSerializer = New XmlSerializer(GetType(WITSML_1_3_1_1.obj_trajectorys))
                            Using sr As New StringReader(s)
                                Using xmlSr As New XmlTextReader(sr)
                                    ' DTDs in the cached file are ignored rather than processed.
                                    xmlSr.DtdProcessing = DtdProcessing.Ignore
                                    Dim obj As New Object
                                    Try
                                        obj = x.Deserialize(xmlSr)
                                        xmlSr.Close()
                                        sr.Close()
                                        traj = CType(obj, WITSML_1_3_1_1.obj_trajectorys)
                                    Catch ex As Exception
                                        LogException(ex, "", "")
                                        Exit Sub
                                    Finally
                                        xmlSr.Close()
                                        sr.Close()
                                    End Try
                                End Using
                            End Using
                        End If
                    End If
                End If
            Catch ex As Exception
                LogException(ex, "", "")
                Exit Sub
            Finally

            End Try
        End Using

        Try
            Dim isCreateNewpath As Boolean
            Dim nItem As Integer = CurXSurveys.Count
            ' CurXSurveys is walked by position from 1, and the first curve whose name contains
            ' "Shade - " and whose parent is the work curve is reused.
            For idx As Integer = 1 To nItem
                If CurXSurveys(idx).curvename.Contains("Shade - ") AndAlso CurXSurveys(idx).ParentWellID = indexWorkCurve Then
                    shadeWellID = CurXSurveys(idx).Well_ID
                    Exit For
                End If
            Next

            ' Tạo ra shadecurve trong project khác
            isCreateNewpath = False
            ' With no shade curve yet, one is created as a magenta survey path named after the
            ' work curve. ParentWellID is set to the work curve only while the path is created and
            ' its input fetched, then set back to 0.
            If shadeWellID = 0 Then
                ParentWellID = indexWorkCurve

                shadeWellID = frm3D.AddNewWellPath(0, 0, 0, CurProject.CurSlotReference, CurProject.GeoMagnetics, "SURVEY", False, "Shade - " & CurXSurveys(CStr(indexWorkCurve)).curvename, -Color.Magenta.ToArgb, CurXSurveys(CStr(indexWorkCurve)).Jobno, False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, False)
                ' Getting data inputed from winsurv3d 
                frm3D.GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, shadeWellID, True, True, False, True, False)
                ' Phương án vẽ lại đường xu hướng vì getinput chỉ vẽ lại path đã tồn tại nên không nhận được curve cha.
                ParentWellID = 0
                ' A new curve passes True as ClearExistingSurveys below; a reused one passes
                ' False, so its existing stations are not cleared first.
                If shadeWellID > 0 Then isCreateNewpath = True
            End If

            If shadeWellID > 0 Then
                If traj IsNot Nothing AndAlso traj.trajectory.Count > 0 AndAlso traj.trajectory(0) IsNot Nothing Then
                    Dim num_stations As Integer = traj.trajectory(0).trajectoryStation.Count
                    ' Tạo ra 1 traject mới. 
                    LoadNewestSurveysForTraj(shadeWellID, traj.trajectory(0), isCreateNewpath)
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Factor from the WITSML depth unit to the display unit. With LENUNIT True, metres scale by
    ''' 3.28084, so 100 m gives 328.084. Otherwise ft and ftUS both scale by 0.3048, so 1000 ft
    ''' gives 304.8. Any other unit returns 1, unconverted.
    ''' </summary>
    Function GetConvForSurvey(ByVal inputUnit As WITSML_1_3_1_1.MeasuredDepthUom) As Double
        If LENUNIT = True Then
            If inputUnit = WITSML_1_3_1_1.MeasuredDepthUom.m Then Return 3.28084 Else Return 1
        Else
            If inputUnit = WITSML_1_3_1_1.MeasuredDepthUom.ft OrElse inputUnit = WITSML_1_3_1_1.MeasuredDepthUom.ftUS Then Return 0.3048 Else Return 1
        End If
    End Function
    ''' <summary>
    ''' Reloads a curve's stations from a WITSML trajectory, or from the SurCon list when trajectory
    ''' is Nothing, then recomputes and redraws it. An unknown curve, or one with no station
    ''' collection, is left alone.
    ''' </summary>
    Sub LoadNewestSurveysForTraj(ByVal CurveID As Integer, ByVal trajectory As WITSML_1_3_1_1.obj_trajectory, Optional ByVal ClearExistingSurveys As Boolean = True)

        ' Load tất cả surveys và nối vào cuối curve. 
        Try
            If CurXSurveys.IsContain(CurveID) = False Then Exit Sub
            If CurXSurveys(CStr(CurveID)).XSurvey Is Nothing Then Exit Sub
            Dim C As XSurv = CurXSurveys(CStr(CurveID))

            If CurXSurveys(CStr(CurveID)).XSurvey.Count > 0 Then
                ' Runs from the last station down; IndexOfAnno -1 marks a station with no
                ' annotation to delete.
                For idx As Integer = C.XSurvey.Count - 1 To 0 Step -1
                    Dim ID As Integer = CurXSurveys(CStr(CurveID)).XSurvey.Item(idx).IndexOfAnno
                    If ID <> -1 Then
                        frm3D.ProcessDeleteAnno(ID, CurveID, CurXSurveys(CStr(CurveID)).XSurvey.Item(idx).MD)
                    End If
                Next idx
            End If

            ' blnDeletingRows stays True for the whole reload and is reset in Finally, even when
            ' loading fails.
            blnDeletingRows = True

            If C.XSurvey Is Nothing Then Exit Sub
            If ClearExistingSurveys = True Then
                C.XSurvey.Clear()
            End If
            C.IsModified = True

            Dim FirstID As Integer = 0
            Dim SourceStatus As Boolean = True
            If trajectory IsNot Nothing Then
                If trajectory.trajectoryStation(trajectory.trajectoryStation.Count - 1).md.Value < trajectory.trajectoryStation(0).md.Value Then SourceStatus = False
                If IsPlaybackMode = False Then
                    If UseLocalServer_RT = True Then
                        ' Local server and playback load the stations up to two before StationIndex.
                        ' With 10 stations, StationIndex 9 gives 9, 8 gives 7 and 5 gives 3.
                        If StationIndex = trajectory.trajectoryStation.Count - 1 Then
                            FirstID = StationIndex
                        ElseIf StationIndex = trajectory.trajectoryStation.Count - 2 Then
                            FirstID = StationIndex - 1
                        Else
                            FirstID = StationIndex - 2
                        End If
                    Else
                        ' A remote server's stations are all loaded.
                        FirstID = trajectory.trajectoryStation.Count - 1
                    End If
                Else
                    If StationIndex = trajectory.trajectoryStation.Count - 1 Then
                        FirstID = StationIndex
                    ElseIf StationIndex = trajectory.trajectoryStation.Count - 2 Then
                        FirstID = StationIndex - 1
                    Else
                        FirstID = StationIndex - 2
                    End If
                End If

                GetRTSurveysFromWITSMLServer(CurveID, trajectory, FirstID)
            Else
                ' With no trajectory the stations come from the SurCon list, ending at its last
                ' index.
                GetRTSurveysFromSurconServer(CurveID, NAV_SurconServer.curSurconSurveyList.Count - 1)
            End If

            ' refresh XSurv - QC moi cai se bi lap lai
            RefreshXSurvey(CurveID, 0)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        Finally
            blnDeletingRows = False
        End Try
        ' The survey grid showing this curve is bound to its station list, which does not tell it of the stations just loaded.
        If CStr(frm3D.GridWellData.Tag) = CStr(CurveID) Then frm3D.FillGrids(CurveID)

    End Sub

    ''' <summary>
    ''' Snapshots the station lists of real-time curves into arrRTTraj at the same position they
    ''' hold in CurXSurveys. The array is reset to slots 0 to 200 on each call, so earlier copies
    ''' are dropped. Only curves that have a slot, a Well_ID equal to the work curve, and both
    ''' WITSML uids set are copied.
    ''' </summary>
    Sub BackupRTTrajectories()
        Try
            Dim startTime As DateTime = Now
            ReDim arrRTTraj(200)
            Dim nItem As Integer = CurXSurveys.Count
            For idx As Integer = 1 To nItem
                With CurXSurveys(idx)
                    If .SlotID > 0 AndAlso .Well_ID = indexWorkCurve AndAlso .WellboreUid <> "" AndAlso .TrajUid <> "" Then
                        arrRTTraj(idx) = New SurveyCollection
                        .XSurvey.Copy(arrRTTraj(idx))
                    End If
                End With
            Next idx
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "BackupRTTrajectories")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Recomputes the curve's stations from BeginIndex to the last one. started is passed ByRef,
    ''' and only when it comes back True is the 3D path rebuilt from BeginIndex, along with its
    ''' casings and curve comments.
    ''' </summary>
    Sub RefreshXSurvey(ByVal CurveID As Integer, ByVal BeginIndex As Integer)
        Dim started As Boolean = True
        Xsurveycalculation(BeginIndex, CurXSurveys(CStr(CurveID)), CurXSurveys(CStr(CurveID)).XSurvey.Count - 1, False, started)
        If started = True Then
            frm3D.CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, CurveID, False, False, False, BeginIndex, False)
            frm3D.CreateXCasings(CurProject.Project_ID, CurveID, False)
            ' Chèn comment vào. 
            frm3D.CreateCurveCommentOn3D(CurveID)
            frm3D.RepositionCurveCommentOn3D(CurveID)
        End If
    End Sub

End Module
