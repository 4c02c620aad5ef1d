' Moves well data between the in-memory survey curves in CurXSurveys (keyed by the well ID as a
' string), the frm3D datasets and a WITSML store. UpdateFromWITSML rebuilds one curve from a
' downloaded trajectory: it clears the old rows and annotations, sets type, colour and tie-in, and
' can write survinfo. It then re-adds the stations, recalculates, redraws and reloads lithology
' and casings. Casing upload runs in a fixed order: AddAndUpdateCasingToServer first has
' ClearCasingsDataOnServer delete the wellbore's wbGeometry objects, then reloads
' tblWellPathCasing and hands it to AddUpdateACasing, which sends all rows as one object.
' ClosingViewer saves registry settings, may push an LWD log update and copies the working RT
' file.
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Drawing2D
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Surveys
Imports System.Math
Imports FAST_Serializer
Imports System.Web
Imports System.Runtime.InteropServices
Imports WITSML_1_3_1_1

Partial Friend Module LT_Viewer


    ''' <summary>
    ''' commonData is ByRef, so a caller passing Nothing gets back the new instance. "SURVEY" maps
    ''' to actual and "PROPOSAL" to plan. Any other string keeps the value from the Nothing
    ''' initializer, and itemStateSpecified is still set True, so that value is marked as present.
    ''' </summary>
    Public Sub GetCurveTypeInCommon(ByRef commonData As cs_commonData, ByVal strCurveType As String)
        If commonData Is Nothing Then commonData = New cs_commonData
        Dim curveItemState As ItemState = Nothing
        Select Case strCurveType
            Case "SURVEY"
                curveItemState = ItemState.actual
            Case "PROPOSAL"
                curveItemState = ItemState.plan
        End Select
        commonData.itemState = curveItemState
        commonData.itemStateSpecified = True
    End Sub

    ''' <summary>
    ''' These three setters store the given string into the ByRef custom data and return nothing.
    ''' </summary>
    Public Sub GetCurrentWorkCurve(ByRef csCustomData As cs_customData, ByVal wellboreuid As String)
        csCustomData.currentWorkCurve = wellboreuid
    End Sub

    Public Sub GetCurrentPlanCurve(ByRef csCustomData As cs_customData, ByVal wellboreuid As String)
        csCustomData.currentPlanCurve = wellboreuid
    End Sub

    Public Sub GetVSAngle(ByRef csCustomData As cs_customData, ByVal VSangle As String)
        csCustomData.VSAngle = VSangle
    End Sub

    Public Sub ClosingViewer()
        ' Settings are saved before the Try block, so they persist even if the log update below
        ' throws.
        SaveViewerSettings()
        Try
            If ConnectedToWITSML = True Then
                If LT_Viewer.CurDepthLog IsNot Nothing Then
                    ' Each step guards the next dereference, so the code reaches endIndex.Value
                    ' only when the first log, its data and its end index all exist.
                    If CurDepthLog.log.Count > 0 AndAlso CurDepthLog.log(0) IsNot Nothing AndAlso CurDepthLog.log(0).logData IsNot Nothing Then
                        If CurDepthLog.log(0).logData.Count > 0 Then
                            If CurDepthLog.log(0).endIndex IsNot Nothing Then
                                If maxLWDDepth > 0 Then
                                    ' The update runs only when a positive recorded LWD depth lies
                                    ' below the log's end. For example, maxLWDDepth 1500 with
                                    ' endIndex 1620 triggers it, while 1620 with 1620 does not.
                                    If maxLWDDepth < CurDepthLog.log(0).endIndex.Value Then
                                        Dim strStartIndex As String = ""
                                        Dim strEndIndex As String = ""
                                        ' A missing index is sent as an empty string rather than
                                        ' failing.
                                        If CurDepthLog.log(0).startIndex IsNot Nothing Then
                                            strStartIndex = CurDepthLog.log(0).startIndex.Value.ToString
                                        End If
                                        If CurDepthLog.log(0).endIndex IsNot Nothing Then
                                            strEndIndex = CurDepthLog.log(0).endIndex.Value.ToString
                                        End If

                                        UpdateTblLogMaster_LWD(LT_Viewer.curJob.wbuid, LT_Viewer.curJob.depthloguid, True, "", CurDepthLog, strStartIndex, strEndIndex)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so closing continues to the target checks and
            ' the file copy.
            LogException(ex, "", "")
        End Try

        Dim bolWarn As Boolean = False
        ' XTARGETS is indexed from 1 to Count.
        If frm3D.XTARGETS IsNot Nothing AndAlso frm3D.XTARGETS.Count > 0 Then
            With frm3D.XTARGETS
                For i As Integer = 1 To .Count
                    ' Deleted or detached rows are skipped, because reading a deleted DataRow's
                    ' fields throws.
                    If .Item(i).TargetInfo.RowState = DataRowState.Deleted OrElse .Item(i).TargetInfo.RowState = DataRowState.Detached Then Continue For
                    ' A Field3 that is DBNull, a single space or empty sets the warning flag. The
                    ' first such target ends the scan.
                    If IsDBNull(.Item(i).TargetInfo.Item("Field3")) = True OrElse .Item(i).TargetInfo.Item("Field3") = " " OrElse _
                    .Item(i).TargetInfo.Item("Field3") = "" Then
                        bolWarn = True
                        Exit For
                    End If
                Next
            End With
        End If
        Dim bolUpdatedTargets As Boolean = IIf(strUpdatedTargetUids = "", False, True)

        ' Leading backtick separators are stripped. A string made only of backticks therefore
        ' becomes empty and counts as no deletions.
        strDeletedTargetUids = strDeletedTargetUids.TrimStart("`"c)
        Dim bolDeletedTargets As Boolean = IIf(strDeletedTargetUids = "", False, True)

        Dim bolUseSurveyLocal As Boolean = False
        With CurXSurveys
            ' The flag becomes True if at least one survey has not been updated on the server.
            For i As Integer = 1 To .Count
                If .Item(i).UpdatedOnServer = False Then
                    bolUseSurveyLocal = True
                End If
            Next
        End With

        If UseLocalServer_RT Then
            ' The third argument allows overwriting an existing file at LocalServerPath.
            File.Copy(WorkingRTFile, LocalServerPath, True)
        Else
        End If

    End Sub

    ''' <summary>
    ''' Only the first well in colWells (index 1) is handled. Adds and updates go out before
    ''' deletions. indTarget defaults to 0 and is passed through unchanged.
    ''' </summary>
    Public Sub SaveTargetsToServer(Optional ByVal indTarget As Integer = 0)
        Try
            If colWells.Count > 0 Then
                colWells(1).AddAndUpdateTargetToServer(indTarget, False)

                colWells(1).DeleteTargetFromServer(False)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    Public Sub SaveViewerSettings()
        ' SaveSetting and GetSetting use the Visual Basic per-user registry settings under
        ' strAppName, section "Viewer3D".
        SaveSetting(strAppName, "Viewer3D", "AskBeforeDeletingOnServer", AskBeforeDeletingOnServer)
        SaveSetting(strAppName, "Viewer3D", "SaveManuallyOnServer", SaveManuallyOnServer)
    End Sub

    Public Sub GetViewerSettings()
        Dim str As String

        ' A missing key defaults to True. The returned string is converted implicitly to the
        ' Boolean setting on assignment.
        str = GetSetting(strAppName, "Viewer3D", "AskBeforeDeletingOnServer", True)
        AskBeforeDeletingOnServer = str

        str = GetSetting(strAppName, "Viewer3D", "SaveManuallyOnServer", True)
        SaveManuallyOnServer = str

    End Sub

    Public Sub SaveTrajectoryToServerWithCurveID(ByVal CurveID As Integer)
        If intViewer = TypeUsage.Field Then Exit Sub

    End Sub

    Public Sub UpdateFromWITSML(WellID As Integer, trajectorys As obj_trajectorys, IsNewWell As Boolean, indTrajectory As Integer, UpdateSurvInfo As Boolean)
        Dim logBtch As DateTime = Now

        ' The curve is flagged modified before any of its contents change.
        CurXSurveys.Item(CStr(WellID)).IsModified = True

        ' Get current trajectory
        Dim trajectory As obj_trajectory = trajectorys.trajectory(indTrajectory)

        ' Get number of stations in current trajectory
        Dim iStations As Integer = 0

        ' A trajectory without a station array is treated as having zero stations.
        If trajectory.trajectoryStation Is Nothing Then
            iStations = 0
        Else
            iStations = trajectory.trajectoryStation.Count
        End If

        ' remove annotations before removing XSurvey object from the CurveArray
        With CurXSurveys.Item(CStr(WellID)).XSurvey
            ' A well whose survey list is already empty has no annotations or rows to remove, so
            ' only the removal below is skipped.
            If .Count > 0 Then


            ' The loop walks backward so RemoveAt never shifts indices that are still to be
            ' visited. Each annotation is deleted with the same index before its row is removed.
            For ind As Integer = .Count - 1 To 0 Step -1
                frm3D.Delete3DAnno(WellID, ind)

                .RemoveAt(ind)

            Next
            End If
        End With

        ' Get trajectory parameters
        Dim SurveyType As String = "PROPOSAL"        ' Type of Survey (can be PROPOSAL or SURVEY). This is used for WITSML conversion
        ' This default colour is used only when IndexCurve falls outside 1 to 7.
        Dim AutocadColor As Integer = 16744448
        Dim Elevation As Double = 0.0

        If Not trajectory.commonData Is Nothing Then
            ' Every item state other than actual, plan included, is treated as PROPOSAL.
            Select Case trajectory.commonData.itemState
                Case ItemState.actual
                    SurveyType = "SURVEY"
                Case Else
                    SurveyType = "PROPOSAL"
            End Select
        End If

        Select Case CurXSurveys.Item(CStr(WellID)).IndexCurve
            Case 1
                ' ToArgb is negative for opaque colours, so negating it gives a positive value.
                ' For example, Blue's ARGB is -16776961, so 16776961 is stored.
                AutocadColor = -Drawing.Color.Blue.ToArgb
            Case 2
                AutocadColor = -Drawing.Color.Green.ToArgb
            Case 3
                AutocadColor = -Drawing.Color.Red.ToArgb
            Case 4
                AutocadColor = -Drawing.Color.Magenta.ToArgb
            Case 5
                AutocadColor = -Drawing.Color.Orange.ToArgb
            Case 6
                AutocadColor = -Drawing.Color.Brown.ToArgb
            Case 7
                AutocadColor = -Drawing.Color.Maroon.ToArgb
        End Select

        ' Elevation is fixed at 0, so Rkb is 0 and RefTVDtosubsea equals the structure elevation.
        Elevation = 0.0

        With CurXSurveys.Item(CStr(WellID))
            .Curvename = trajectory.name
            .TrajUid = trajectory.uid
            .SurveyType = SurveyType
            .Rkb = Elevation
            .LineColor = AutocadColor

            ' The structure elevation comes from the well found by WellUid. For example, a
            ' structure elevation of 25 gives RefTVDtosubsea 25, and with RefTVDToMSL 10, Subsea
            ' is 15.
            Dim strutElevation As Double = colWells.GetWellWithWellUid(CurXSurveys.Item(CStr(WellID)).WellUid).StructElevation
            Dim RefTVDtosubsea As Double = .Rkb + strutElevation
            .RefTVDtosubsea = RefTVDtosubsea
            .Subsea = .RefTVDtosubsea - CurProject.RefTVDToMSL
        End With

        ' Get tie information
        Dim NorthRef As Integer = IIf(trajectory.aziRef = AziRef.gridnorth, 0, -1)
        ' The feet/metres flag is -1 for feet and 0 for metres. It stays -1 when there are no
        ' stations.
        Dim FeetMeters As Integer = -1
        Dim TieNS As Double
        Dim TieEW As Double
        Dim TieTVD As Double

        If iStations > 0 Then
            ' The tie-in comes from the first station only. Any missing displacement or TVD counts
            ' as 0.
            Dim firstStation As cs_trajectoryStation = trajectory.trajectoryStation(0)

            FeetMeters = IIf(firstStation.md.uom = MeasuredDepthUom.ft, -1, 0)

            If firstStation.dispEw Is Nothing Then
                TieEW = 0.0
            Else
                TieEW = CDbl(firstStation.dispEw.Value)
            End If

            If firstStation.dispNs Is Nothing Then
                TieNS = 0.0
            Else
                TieNS = CDbl(firstStation.dispNs.Value)
            End If

            If firstStation.tvd Is Nothing Then
                TieTVD = 0.0
            Else
                TieTVD = CDbl(firstStation.tvd.Value)
            End If

        Else
            TieNS = 0.0
            TieEW = 0.0
            TieTVD = 0.0

        End If

        CurXSurveys.Item(CStr(WellID)).TieEW = TieEW
        CurXSurveys.Item(CStr(WellID)).TieNS = TieNS
        CurXSurveys.Item(CStr(WellID)).TieTVD = TieTVD

        logBtch = Now

        ' Update survey information in the database.
        If UpdateSurvInfo Then
            ' The fill followed by Rows(0) requires survinfo to already hold a row for this well.
            frm3D.SurvinfoTableAdapter.FillByWellID(frm3D.DataSet_Target.survinfo, WellID)
            With frm3D.DataSet_Target.survinfo.Rows(0)
                .Item("Wellpath_Name") = trajectory.name
                .Item("trajectoryuid") = trajectory.uid
                .Item("SurveyType") = SurveyType
                .Item("Elevation") = Elevation
                .Item("AutocadColor") = AutocadColor
                Dim GridNSTie As Double
                Dim GridEWTie As Double
                ' The local tie-in EW and NS are converted with the project north reference and
                ' convergence, and the results are stored as the tie-in columns. TVD is stored
                ' unconverted.
                ConvertLocalTieInToTrueNorth(CurProject.NorthRef, 0.0, 0.0, TieEW, TieNS, CurProject.Convergence, 0.0, 0.0, GridEWTie, GridNSTie)

                .Item("TIE_IN_NS") = GridNSTie
                .Item("TIE_IN_EW") = GridEWTie
                .Item("TIE_IN_TVD") = TieTVD
                .Item("NorthReference") = NorthRef
                .Item("Feet/Meters") = FeetMeters
                ' Edits to the loaded row are written back to the database only here.
                frm3D.SurvinfoTableAdapter.Update(frm3D.DataSet_Target.survinfo)
            End With
        End If

        ' LengthUnit is set once, from the first trajectory handled. A first station in metres
        ' selects m, and anything else selects ft. Later trajectories leave it unchanged.
        If HadLengthUnit = False Then
            If iStations > 0 Then
                If trajectory.trajectoryStation(0).md.uom = MeasuredDepthUom.m Then
                    LengthUnit = lengthUom.m
                Else
                    LengthUnit = lengthUom.ft
                End If
            Else
                LengthUnit = lengthUom.ft
            End If
            HadLengthUnit = True
        End If

        Dim commentS As Object = Nothing

        ' Meshes for this curve index are cleared before stations are re-added, so the redraw does
        ' not stack on the old path.
        frm3D.ClearCurveMeshes(CurXSurveys.Item(CStr(WellID)).IndexCurve, 0)

        If iStations > 0 Then
            For Each trajectoryStation In trajectory.trajectoryStation
                ' Add a Survey to the XSurvey object
                ' and ADD text information at that specific survey.

                If Not trajectoryStation.commonData Is Nothing Then
                    ' A station without comments gets a single space instead of Nothing.
                    commentS = trajectoryStation.commonData.comments
                    If commentS Is Nothing Then
                        commentS = " "
                    End If
                Else
                    commentS = " "
                End If

                ' md, incl and azi are read through .Value directly, so each station must carry
                ' all three.
                CurXSurveys.Item(CStr(WellID)).AddRow(trajectoryStation.md.Value, trajectoryStation.incl.Value, trajectoryStation.azi.Value, 0, DefaultSurveyTool, CStr(commentS), "")
            Next

            ' The calculation covers rows from index 0 to the last row added above.
            Call Xsurveycalculation(0, CurXSurveys.Item(CStr(WellID)), CurXSurveys.Item(CStr(WellID)).XSurvey.Count - 1, False, True)

            ' add to 3D
            frm3D.CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, WellID, False, True, True, 0, True)

        End If

        With CurXSurveys.Item(CStr(WellID))
            ' Is and = have equal precedence, so this reads Not ((CheckBoxCurve Is Nothing) =
            ' True), which is true when the checkbox exists.
            If Not .CheckBoxCurve Is Nothing = True Then
                ' Image 7 marks an actual survey, and image 13 marks a proposal.
                .CheckBoxCurve.ImageIndex = IIf(.SurveyType = "SURVEY", 7, 13)
                .CheckBoxCurve.Text = .Curvename
                .CheckBoxCurve.Refresh()
            End If
        End With

        ' Get the node associated to the Curve, so we can update it as well.
        frm3D.SearchSlotNode(CurXSurveys.Item(CStr(WellID)).STRUCTID, CurXSurveys.Item(CStr(WellID)).SlotID)
        With selectedNode
            ' The node item keyed "CUR`" plus the well ID is renamed to match the curve.
            .Items("CUR`" & WellID).Text = CurXSurveys.Item(CStr(WellID)).Curvename
        End With

        ' After the curve is rebuilt, projections, lithology and casings are refreshed in that
        ' order.
        frm3D.CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)

        GetLithologyData(WellID)

        GetCasingsData(WellID)

    End Sub

    Public Function AddAndUpdateLithologyToServer(ByVal WellID As Integer, Optional ShowMessage As Boolean = False) As Integer
    End Function

    Public Sub ClearLithologyDataOnServer(ByVal WellID As Integer)
        Dim curXSurvey As XSurv = CurXSurveys(CStr(WellID))
        Dim strWellUid As String = curXSurvey.WellUid
        Dim strWellboreUid As String = curXSurvey.WellboreUid
        ' The formation markers currently stored on the server for this well and wellbore are
        ' fetched first.
        Dim Result As obj_formationMarkers = GetDataFromServer(strWellUid, strWellboreUid, "", "", "formationMarkers", "")

        Dim formationMarkers As obj_formationMarkers = New obj_formationMarkers()
        Dim arrMarkers(100) As obj_formationMarker
        Dim indFormationMarker As Integer = -1
        Dim strWMLS As String = ""
        Dim strErrMsg As String = ""
        Dim iSuccess As Short

        ' Start WITSML instance
        Dim wmls As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
        ' Nothing is deleted when the fetch returns no object or no marker array.
        If Result Is Nothing Then Exit Sub
        If Result.formationMarker Is Nothing Then Exit Sub

        If Result.formationMarker.Count > 0 Then
            ' If servers has information, delete it
            strWMLS = Program.SerializeObject(Result, GetType(obj_formationMarkers))

            ' The fetched object is serialized whole and sent as the delete query.
            iSuccess = wmls.WMLS_DeleteFromStore("formationMarker", strWMLS, "", "", strErrMsg)

            If iSuccess = 1 Then
            End If
        Else
            'There is no formationMarker to delete
            curXSurvey = Nothing
        End If

    End Sub

    Public Sub ClearCasingsDataOnServer(ByVal WellID As Integer)
        Dim curXSurvey As XSurv = CurXSurveys(CStr(WellID))
        Dim strWellUid As String = curXSurvey.WellUid
        Dim strWellboreUid As String = curXSurvey.WellboreUid
        ' The casings currently stored on the server for this well and wellbore are fetched first.
        Dim Result As obj_wbGeometrys = GetDataFromServer(strWellUid, strWellboreUid, "", "", "wbGeometrys", "")

        Dim casings As obj_wbGeometrys = New obj_wbGeometrys()
        ' The array holds up to 101 matches, indices 0 to 100. A 102nd match would raise an index
        ' exception.
        Dim arrCasings(100) As obj_wbGeometry
        Dim indCasing As Integer = -1
        Dim strWMLS As String = ""
        Dim strErrMsg As String = ""
        Dim iSuccess As Short

        ' Start WITSML instance
        Dim wmls As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
        If Result Is Nothing Then Exit Sub
        If Result.wbGeometry Is Nothing Then Exit Sub

        Dim datLogCreationTime As String = ""

        If Result.wbGeometry.Count > 0 Then
            For i As Integer = 0 To Result.wbGeometry.Count - 1

                With Result.wbGeometry(i)
                    ' Only geometries whose well and wellbore uids both match the curve are
                    ' queued. Each is reduced to its identifying uids.
                    If .uidWell = CurXSurveys.Item(CStr(WellID)).WellUid AndAlso .uidWellbore = CurXSurveys.Item(CStr(WellID)).WellboreUid Then

                        indCasing += 1
                        arrCasings(indCasing) = New obj_wbGeometry
                        With arrCasings(indCasing)
                            .uidWell = (Result.wbGeometry(i).uidWell)
                            .uidWellbore = (Result.wbGeometry(i).uidWellbore)
                            .uid = (Result.wbGeometry(i).uid)
                            .dTimReport = DateTime.MinValue         ' blank value to delete complete object
                        End With
                    End If
                End With

            Next

            If indCasing >= 0 Then
                ' The array is trimmed to the matches found, so no Nothing slots are serialized.
                ReDim Preserve arrCasings(indCasing)
                casings.wbGeometry = arrCasings


                ' If servers has information, delete it
                strWMLS = Program.SerializeObject(casings, GetType(obj_wbGeometrys))
                strWMLS = strWMLS.Replace("utf-16", "utf-8")
                strErrMsg = ""
                iSuccess = wmls.WMLS_DeleteFromStore("wbGeometry", strWMLS, "", "", strErrMsg)
                If iSuccess = 1 Then
                End If
            End If
        Else
            'There is no casing to delete
        End If

        curXSurvey = Nothing

    End Sub

    Public Sub AddAndUpdateCasingToServer(ByVal WellID As Integer, Optional ShowMessage As Boolean = False)
        'delete existing casing section
        'create new casing section
        'Update casings

        ClearCasingsDataOnServer(WellID)


        Dim strWellUid As String
        Dim strWellboreUid As String
        With CurXSurveys(CStr(WellID))
            strWellUid = .WellUid
            strWellboreUid = .WellboreUid

        End With

        ' Without both uids there is nothing to address on the server.
        If strWellUid = "" OrElse strWellboreUid = "" Then ' no wellUid or wellboreuid found for this job
            Exit Sub
        End If

        ' Start WITSML instance
        Dim wmls As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)

        Dim i As Integer = 0
        Dim intActivitycalculated As Integer = 0

        Try
            ' The adapter's connection string is set before every fill, so it uses the current
            ' ConnectString.
            frm3D.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            frm3D.TblWellPathCasingTableAdapter.ClearBeforeFill = True
            frm3D.TblWellPathCasingTableAdapter.FillByWellID(frm3D.DataSet_Target.tblWellPathCasing, WellID)
            Dim workingCasings As DataTable = frm3D.DataSet_Target.tblWellPathCasing

            ' Activity 1 makes AddUpdateACasing use AddToStore.
            intActivitycalculated = 1
            AddUpdateACasing(wmls, WellID, strWellUid, strWellboreUid, intActivitycalculated, frm3D.DataSet_Target.tblWellPathCasing)

            ' The table is written back and then refilled, so the dataset matches the database
            ' afterwards.
            frm3D.TblWellPathCasingTableAdapter.Update(frm3D.DataSet_Target.tblWellPathCasing)
            frm3D.TblWellPathCasingTableAdapter.FillByWellID(frm3D.DataSet_Target.tblWellPathCasing, WellID)


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in AddAndUpdateCasingToServer")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the "Set Depth" of the last row in FillByWellID's order. It returns -9999.99 when
    ''' there are no rows or when an error is caught.
    ''' </summary>
    Function GetDeepestCasing(ByVal WellID As Integer) As Double
        Dim DeepestS As Double = -9999.99
        Try
            frm3D.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            frm3D.TblWellPathCasingTableAdapter.ClearBeforeFill = True
            frm3D.TblWellPathCasingTableAdapter.FillByWellID(frm3D.DataSet_Target.tblWellPathCasing, WellID)

            If frm3D.DataSet_Target.tblWellPathCasing.Rows.Count > 0 Then
                DeepestS = frm3D.DataSet_Target.tblWellPathCasing.Rows(frm3D.DataSet_Target.tblWellPathCasing.Rows.Count - 1)("Set Depth")
            End If
            Return DeepestS

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDeepestCasing")
            Return DeepestS
        End Try

    End Function

    Public Sub AddUpdateACasing(ByVal w As WMLS, ByVal ID As Integer, ByVal WellID As String, ByVal WellboreID As String, ByVal intActivity As Integer, ByRef workingCasing As DataTable)
        ' Activity 0, or an empty casing table, sends nothing.
        If intActivity = 0 Then Exit Sub
        If workingCasing.Rows.Count = 0 Then Exit Sub
        Dim FinalObj As obj_wbGeometrys = New obj_wbGeometrys()
        ' All rows go into one wbGeometry, as sections of a single object.
        Dim ArrCasing(0) As obj_wbGeometry
        Dim indRow As Integer = workingCasing.Rows.Count - 1

        Dim WellRecord As Well = colWells.GetWellWithWellUid(WellID)
        Select Case intActivity
            Case 1, 2
                ArrCasing(0) = New obj_wbGeometry
                With ArrCasing(0)
                    .uidWell = WellID
                    .uidWellbore = WellboreID
                    ' The uid and name are fixed as "Casing", so each wellbore gets one geometry
                    ' under that uid.
                    .uid = "Casing"
                    .nameWell = WellRecord.WellName
                    .nameWellbore = CurXSurveys(CStr(ID)).WellboreName
                    .name = "Casing"
                    ' T and Z are quoted literals. FFF drops trailing zeros, so 12:30:05.120 UTC
                    ' becomes "12:30:05.12Z".
                    .dTimReport = Format(Now.ToUniversalTime, "yyyy-MM-dd""T""HH:mm:ss.FFF""Z""")
                End With

                ' The array is sized indRow + 1, giving one section per table row.
                Dim casingSection As cs_wbGeometrySection() = New cs_wbGeometrySection(indRow) {}

                For r As Integer = 0 To indRow
                    casingSection(r) = New cs_wbGeometrySection
                    With casingSection(r)
                        ' + binds tighter than &, so r + 1 is computed first. Row 0 therefore
                        ' becomes "wbsection-1".
                        .uid = "wbsection-" & r + 1

                        AssigntypeHoleCasing(.typeHoleCasing)

                        ' Top Depth and Set Depth become the section's top and bottom measured
                        ' depths.
                        AssignMeasuredDepthCoord(.mdTop, workingCasing.Rows(r).Item("Top Depth"))
                        AssignMeasuredDepthCoord(.mdBottom, workingCasing.Rows(r).Item("Set Depth"))

                        AssignLengthMeasure(.idSection, workingCasing.Rows(r).Item("ID"))
                        AssignLengthMeasure(.odSection, workingCasing.Rows(r).Item("OD"))

                        AssignWtPerLen(.wtPerLen, workingCasing.Rows(r).Item("Weight"))

                        ' Size is split on spaces with empty entries dropped. For example, "9 5/8"
                        ' gives the tokens "9" and "5/8".
                        Dim casingSizeSplit() As String = workingCasing.Rows(r).Item("Size").ToString.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

                        ' 4.5 is used only when Size has no tokens.
                        Dim diaDriftValue As Double = 4.5

                        If casingSizeSplit.GetUpperBound(0) < 0 Then
                            'do nothing
                        ElseIf casingSizeSplit.GetUpperBound(0) = 0 Then
                            ' A single token such as "7" is taken as a whole number, giving 7.
                            diaDriftValue = casingSizeSplit(0)
                        Else
                            ' The second token must contain a slash with numerator and
                            ' denominator. For example, "9 5/8" gives 9 + 5 / 8 = 9.625.
                            Dim otherCasingSizeSplit() As String = casingSizeSplit(1).Split("/"c)
                            diaDriftValue = casingSizeSplit(0) + CDbl(otherCasingSizeSplit(0)) / CDbl(otherCasingSizeSplit(1))

                        End If
                        AssignLengthMeasure(.diaDrift, diaDriftValue)

                    End With

                Next

                ArrCasing(0).wbGeometrySection = casingSection

        End Select

        FinalObj.wbGeometry = ArrCasing

        Dim strObject As String = Program.SerializeObject(FinalObj, GetType(obj_wbGeometrys))
        ' The XML declaration is rewritten to utf-8 before the object is sent.
        strObject = strObject.Replace("utf-16", "utf-8")
        Dim strError As String = ""
        Dim iSuccess As Short
        ' 1 adds, 2 updates and 3 deletes. Only add and update failures are logged, with the
        ' server's error text.
        Select Case intActivity
            Case 1
                iSuccess = w.WMLS_AddToStore("wbGeometry", strObject, "", "", strError)
                If iSuccess = 1 Then
                Else
                    LogException(New Exception(strError), "", "")
                End If
            Case 2
                iSuccess = w.WMLS_UpdateInStore("wbGeometry", strObject, "", "", strError)
                If iSuccess <> 1 Then LogException(New Exception(strError), "", "")
            Case 3
                iSuccess = w.WMLS_DeleteFromStore("wbGeometry", strObject, "", "", strError)
        End Select

    End Sub
End Module
