' Moves one job's data and one WITSML well's data between stores. It clears a job's rows from
' seven job tables in the local SQL database, or copies the same seven tables for that job from a
' source file into it. It can also push the survey tables and job data to a remote SQL Server. It
' rebuilds a working database from a WITSML well: slot, structure, offset wells, geodetic origin,
' wellbores and targets. It also picks a trajectory station beyond the current hole depth and
' starts a one-minute timer for OPC data. The parts share module and form state: ConnectString,
' set by ReadWITSMLObjects and used by DeleteJobTables; the frm3D table adapters; and
' StationIndex, PreviousStationInd and arrTraj.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports Geo_Hawk.CoordinateTransformation
Imports Geo_Hawk.SQLStatment
Imports Microsoft.Win32
Imports Newtonsoft
Imports Newtonsoft.Json
Imports WITSML_1_3_1_1
Imports System.Timers

Partial Module LT_Viewer

    ''' <summary>
    ''' Deletes every row keyed by strJobID from seven tables in a fixed order over one connection,
    ''' with no transaction. If one delete fails, the earlier deletes stay, the later ones are
    ''' skipped, and the message names the failing table. The key column is spelled differently per
    ''' table ("job no id", "Job no ID", "JOB ID", "Job ID"), so each statement uses its own column
    ''' name.
    ''' </summary>
    Public Sub DeleteJobTables(ByVal strJobID As String)
        Dim CMD As SqlCommand
        Dim SQL As String = ""
        Dim intAffectedRecs As Integer = 0
        ' Set before each delete so the Catch block can report which table was being cleared.
        Dim strTable As String = ""

        Dim conn = New SqlConnection(ConnectString)
        Try
            conn.Open()

            ' tblBHAINFO


            strTable = "tblBHAINFO"
            SQL = "DELETE FROM tblBHAINFO" & _
                  " WHERE [job no id] = @JobID"
            ' Each table gets a fresh command carrying its own @JobID parameter.
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            ' The row count is not checked, so a job with no rows in a table is not treated as an
            ' error.
            intAffectedRecs = CMD.ExecuteNonQuery()


            ' tblBHAitems
            strTable = "tblBHAitems"
            SQL = "DELETE FROM tblBHAitems" & _
                  " WHERE [Job no ID] = @JobID"
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            intAffectedRecs = CMD.ExecuteNonQuery()


            ' tblJOBUNITS
            strTable = "tblJOBUNITS"
            SQL = "DELETE FROM tblJOBUNITS" & _
                  " WHERE [JOB ID] = @JobID"
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            intAffectedRecs = CMD.ExecuteNonQuery()


            ' tblJobDate
            strTable = "tblJobDate"
            SQL = "DELETE FROM tblJobDate" & _
                  " WHERE [Job ID] = @JobID"
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            intAffectedRecs = CMD.ExecuteNonQuery()


            ' tblJobDateItems
            strTable = "tblJobDateItems"
            SQL = "DELETE FROM tblJobDateItems" & _
                  " WHERE [Job ID] = @JobID"
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            intAffectedRecs = CMD.ExecuteNonQuery()


            ' tblBHAHYDINPUTS
            strTable = "TBLBHAHYDINPUTS"
            SQL = "DELETE FROM TBLBHAHYDINPUTS" & _
                " WHERE [Job ID] = @JobID"
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            intAffectedRecs = CMD.ExecuteNonQuery()


            ' tblJOBCASING
            strTable = "TBLJobCasing"
            SQL = "DELETE FROM TBLJobCasing" & _
                  " WHERE [Job ID] = @JobID"
            CMD = New SqlCommand(SQL, conn)
            CMD.Parameters.AddWithValue("@JobID", strJobID)
            intAffectedRecs = CMD.ExecuteNonQuery()


        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show("Error when deleting record in table " & strTable & "." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in DeleteJobTables")
        Finally
            ' CMD is still Nothing only when the failure came before the first command was built,
            ' for example when conn.Open threw.
            If CMD IsNot Nothing Then CMD.Dispose()
            conn.Close()
            conn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Copies the same seven job tables DeleteJobTables clears, from the source file into the local
    ''' database. First, each table is checked in the destination through CheckWinSurv2_SQLLocalDB.
    ''' Only after all seven checks do the imports run, each filtered on that table's job key
    ''' column.
    ''' </summary>
    Public Sub GetJobDataToLocalDB(ByRef accConnection As System.Data.Odbc.OdbcConnection, ByVal strJobID As String)

        Dim blnDebug As Boolean = False

        Dim tStart As DateTime = Now

        ' The job ID is passed through InsertDelimeter and wrapped in single quotes, because
        ' PerformImportToSql receives it as a literal value for its "=" filter.
        strJobID = "'" & InsertDelimeter(strJobID) & "'"

        ' The source path is wrapped in double quotes after the connToWS2 prefix, so the file path
        ' reaches the connection string as one value.
        Dim sourceConnStr As String = connToWS2 & """" & Winsurv2FilePath & """"

        Dim DestConnStr As String = HawkEyeFilePath

        Try
            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tblBHAINFO", True)

            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tblBHAitems", True)

            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tblJOBUNITS", True)

            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tblJobDate", True)

            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tblJobDateItems", True)

            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tblbhahydinputs", True)

            frm3D.CheckWinSurv2_SQLLocalDB(accConnection, sourceConnStr, DestConnStr, "tbljobcasing", True)


            ' Each import gets the key column, the "=" operator and the quoted job ID. The
            ' trailing empty strings and False are options whose meaning lies in
            ' PerformImportToSql.
            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "tblBHAINFO", "job no id", "=", strJobID, "", "", False)


            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "tblBHAitems", "Job no ID", "=", strJobID, "", "", False)


            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "tblJOBUNITS", "JOB ID", "=", strJobID, "", "", False)

            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "tbljobdate", "Job ID", "=", strJobID, "", "", False)

            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "tbljobdateitems", "JOb ID", "=", strJobID, "", "", False)

            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "TBLBHAHYDINPUTS", "Job Id", "=", strJobID, "", "", False)

            PerformImportToSql(accConnection, Winsurv2FilePath, HawkEyeFilePath, "tbljobcasing", "JOb ID", "=", strJobID, "", "", False)


        Catch ex As Exception
            LogException(ex, "", "")
            ' blnDebug is fixed at False, so errors are only logged and the timing in Finally is
            ' skipped.
            If blnDebug Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetJobDataToLocalDB")
        Finally
            If blnDebug Then
                GetTimeSpan(tStart, "GetJobDataToLocalDB")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing in the Field viewer. Otherwise it stores the per-curve settings, writes the
    ''' survinfo and surveys tables over an RTConnect connection, then calls
    ''' frm3D.SaveJobDataToSQLServer. The progress form is hidden in Finally on every path,
    ''' including Field mode, where it was never opened.
    ''' </summary>
    Public Sub SaveJobTablesToRemoteSQLServer()

        'this is used to save job tables to the sql server
        Try
            If intViewer <> TypeUsage.Field Then '<== not copy job to sql server

                frm3D.OpenfrmProgress("Please wait while saving data to the server ...", False)
                frm3D.SaveSettingForEachCurve()

                frm3D.UpdateContentfrmProgress("Please wait while saving data to the server ...", 10)

                ' The Using block closes the RTConnect connection before SaveJobDataToSQLServer
                ' runs.
                Using conn = New SqlClient.SqlConnection(RTConnect)

                    SaveDataTableToTablesTrack(conn, "survinfo", True)

                    SaveDataTableToTablesTrack(conn, "surveys", True)
                End Using
                frm3D.SaveJobDataToSQLServer()
            End If


        Catch ex As Exception

            LogException(ex, "", "")


        Finally
            frm3D.SetInvisiblefrmProgress()
        End Try

    End Sub

    ''' <summary>
    ''' Returns False, with no further work, when not connected, when the well list is empty or
    ''' cannot be fetched, or when WellUID is not in the list. Returns False with intReturnCode 2
    ''' when a named zone has no SPCS mapping. Otherwise it rebuilds the working database for the
    ''' well, loads its wellbores and targets, and returns True with intReturnCode 1.
    ''' </summary>
    Public Function ReadWITSMLObjects(ByVal Allwells As obj_wells, ByVal WellUID As String) As Boolean
        If Not ConnectedToWITSML Then Return False
        Dim wellIndex As Integer = -1

        If Allwells Is Nothing Then
            Try
                ' With no list passed in, the wells are fetched for curJob.welluid rather than the
                ' WellUID argument, and the result is cached in objWells.
                Allwells = CType(GetDataFromServer(curJob.welluid, "", "", "", "wells", ""), obj_wells)
                ' A null list, a null well array or zero wells all mark the WITSML connection as
                ' lost.
                If Not (Allwells IsNot Nothing AndAlso Allwells.well IsNot Nothing) OrElse Allwells.well.Count = 0 Then
                    ConnectedToWITSML = False
                    Return False
                End If
                objWells = Allwells
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetObjWellsFromServer")
                Return False
            End Try
        End If

        ' Linear search; the first well whose uid matches is used.
        For k As Integer = 0 To Allwells.well.Count - 1

            If Allwells.well(k).uid = WellUID Then
                wellIndex = k
                Exit For
            End If
        Next


        If wellIndex = -1 Then Return False

        ' Overwrites the working file with the template, so every load starts from a fresh copy.
        ' ConnectString then points at that copy, which is the database DeleteJobTables later
        ' clears.
        File.Copy(DefaultRTPath, WorkingRTFile, True)

        ConnectString = strSQLLocalDB & WorkingRTFile
        frm3D.SetConnectString(ConnectString)
        frm3D.DataSet_Target.TARGETS.Clear()
        Dim mode As String = "WITSML"
        Dim intdatum As Integer = 0
        Dim Datum As Integer
        Datum = frm3D.FillDefaultWinFieldAndProject(mode, True, intdatum)
        Dim newStructID As Integer = frm3D.CreateNewStruct(curJob.wellname, Datum, intdatum, 0.0)
        Dim newSlotID As Integer = frm3D.CreateNewHawkeyeSlot(curJob.wellname, newStructID, "|None|None|CLARKE 1866|USFEET|0|0|0|0|00N|0|0|0W|0°|False|Texas|Anderson||LAMBERT|294.9786982|6378206.4|30.1166666667|31.8833333333|29.6666666667|-100.3333333333|0|0|0|0|2000000|0|0", " ", 0.0)
        Dim GeoMagstr As String = "|None|None|CLARKE 1866|USFEET|0|0|0|0|00N|0|0|0W|0°|False|Texas|Anderson||LAMBERT|294.9786982|6378206.4|30.1166666667|31.8833333333|29.6666666667|-100.3333333333|0|0|0|0|2000000|0|0"

        ' These start at -1 and empty. GetGeoForCurWell fills them from the reference well's
        ' location. If both EPSGID and ZoneName come back empty, the geodetic branch below is
        ' skipped and the origin becomes 0,0.
        Dim Lat As Double = -1
        Dim Longit As Double = -1
        Dim East As Double = -1
        Dim North As Double = -1
        Dim ZoneName As String = ""
        Dim EPSGID As String = ""


        GetGeoForCurWell(Allwells.well(wellIndex), Lat, Longit, East, North, ZoneName, EPSGID, GeoMagstr)

        'WELL SURVEY COVERAGE
        frm3D.chlOffsetWells.Items.Clear()

        ' Lists every other well whose first location lies within 0.15 of the reference well in
        ' both latitude and longitude. Example: a reference latitude of 30.00 admits 30.10 and
        ' rejects 30.20.
        For i As Integer = 0 To Allwells.well.Count - 1

            Dim wellName = Allwells.well(i).name

            If Allwells.well(i).uid <> WellUID AndAlso Allwells.well(i).wellLocation IsNot Nothing AndAlso Allwells.well(i).wellLocation.Count > 0 Then


                Dim offsetLocat As cs_location = Allwells.well(i).wellLocation(0)

                ' Wells without location items are skipped. A well missing latitude or longitude
                ' keeps NaN, and NaN fails the comparison below, so it is excluded.
                If offsetLocat.Items Is Nothing OrElse offsetLocat.Items.Count = 0 Then Continue For

                Dim offLat As Double = Double.NaN
                Dim offLong As Double = Double.NaN

                For a As Integer = 0 To offsetLocat.Items.Count - 1

                    ' ItemsElementName runs parallel to Items and tells which element each value
                    ' came from.
                    Dim nodetype As String = offsetLocat.ItemsElementName(a).ToString

                    Select Case nodetype
                        Case "latitude" 'latitude
                            offLat = offsetLocat.Items(a).Value
                        Case "longitude" 'longitude
                            offLong = offsetLocat.Items(a).Value
                    End Select

                Next

                If (Math.Abs(offLat - Lat) < 0.15 AndAlso Math.Abs(offLong - Longit) < 0.15) Then
                    frm3D.chlOffsetWells.Items.Add(wellName, False)

                End If

            End If
        Next


        ' "All" is inserted after the list is filled, so it is always the first entry, even when
        ' no offset well qualified.
        frm3D.chlOffsetWells.Items.Insert(0, "All")

        '========================================================================================================================
        Dim convergence As Double = 0.0
        Dim objGeodetic As New Geo_Hawk.clsGEOProjection

        If EPSGID <> "" OrElse ZoneName <> "" Then

            objGeodetic.UTM_HawkEyeConnectionString = strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath
            objGeodetic.InitGeodetics(GeoMagstr, strMagFile, CalculateTRS)
            objGeodetic.strMagneticsFile = strMagFile
            ' 3.2808333333333333 is US survey feet per metre, matching the "USFEET" output unit.
            objGeodetic.Output_LinearConversion = 3.2808333333333333
            objGeodetic.Output_LinearUnit = "USFEET"

            Dim SPCS_ID As Integer = -999

            Dim connString As String = strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath & ";"
            Dim strSQL As String
            Dim HawkEyeConnection As New SqlClient.SqlConnection(connString)
            HawkEyeConnection.Open()

            ' A UTM zone name is passed straight to GetGeoDeticsInfo with SPCS_ID left at -999.
            ' Any other zone or EPSG code first needs an SPCS_ID from SpcsToEPSG.
            If ZoneName.ToLower().Contains("utm zone") Then
                ' IsSearchState is True only in the Field viewer.
                If intViewer = TypeUsage.Field Then
                    objGeodetic.IsSearchState = True
                Else
                    objGeodetic.IsSearchState = False
                End If


                objGeodetic.GetGeoDeticsInfo(GeoMagstr, strMagFile, Lat, Longit, False, SPCS_ID, East, North, ZoneName)

            Else
                If EPSGID <> "" Then
                    strSQL = "SELECT SPCS_ID FROM SpcsToEPSG WHERE EPSG_ID = @EPSGID"
                Else
                    strSQL = "SELECT SPCS_ID FROM SpcsToEPSG WHERE DatumAndGridName = @ZoneName"
                End If


                Dim reader As SqlClient.SqlDataReader
                Dim command As New SqlClient.SqlCommand(strSQL, HawkEyeConnection)
                ' Both parameters are always bound, although each query uses only one of them.
                command.Parameters.AddWithValue("@EPSGID", EPSGID)
                command.Parameters.AddWithValue("@ZoneName", ZoneName)
                reader = command.ExecuteReader
                ' Only the first matching row is used.
                If reader.HasRows Then

                    reader.Read()

                    With reader
                        SPCS_ID = !SPCS_ID
                    End With
                    reader.Close()

                    If intViewer = TypeUsage.Field Then
                        objGeodetic.IsSearchState = True
                    Else
                        objGeodetic.IsSearchState = False
                    End If


                    objGeodetic.GetGeoDeticsInfo(GeoMagstr, strMagFile, Lat, Longit, False, SPCS_ID, East, North, "")
                Else 'No Datum and no unit

                    ' With no mapping, the function returns before CurProject or the slot tables
                    ' are touched. By this point, however, the working file has been replaced and
                    ' a structure and slot created.
                    reader.Close()
                    HawkEyeConnection.Close()
                    intReturnCode = 2

                    Return False


                End If

            End If

            HawkEyeConnection.Close()

        Else
            East = 0.0
            North = 0.0

        End If

        convergence = objGeodetic.Convergence
        '========================================================================================================================
        If CurProject Is Nothing Then
            CurProject = New clsProject
            CurProject.OriginEasting = East
            CurProject.OriginNorthing = North
            CurProject.Convergence = convergence
        End If



        ' The adapters are pointed at the working copy, so the fills and updates below act on it.
        frm3D.DataSet_Target.EnforceConstraints = False
        frm3D.SlotsTableAdapter.Connection.ConnectionString = ConnectString
        frm3D.StructTableAdapter.Connection.ConnectionString = ConnectString
        frm3D.TblProjectsTableAdapter.Connection.ConnectionString = ConnectString

        HadLengthUnit = False

        ' Only the slot with ID 1 is read and updated. If no such row exists, the slot, structure
        ' and wellbore loading is skipped, but targets still load and the function returns True.
        frm3D.SlotsTableAdapter.FillBySlot_ID(frm3D.DataSet_Target.Slots, 1)

        If frm3D.DataSet_Target.Slots.Rows.Count > 0 Then
            Dim Elev As Double
            Dim boreElev As Double

            GetSlotRKBandStructElev(Allwells.well(wellIndex), Elev, boreElev)

            StartTime = Now



            With frm3D.DataSet_Target.Slots.Rows(0)

                ' The well name becomes both the slot name and the structure name, while the
                ' slot's wellboreuid is set to a single space.
                curReferencedSlotName = Allwells.well(wellIndex).name

                !Slot_Name = curReferencedSlotName
                !Easting = East
                !Northing = North
                !Elevation = Elev
                !GEOMAGNETICS = GeoMagstr
                !welluid = WellUID
                !wellboreuid = " "
            End With

            'save slot table
            frm3D.SlotsTableAdapter.Update(frm3D.DataSet_Target.Slots)
            StartTime = Now


            ' The structure is found through the Struct_ID stored on slot 1.
            frm3D.StructTableAdapter.FillByStruct_ID(frm3D.DataSet_Target.Struct, CInt(frm3D.DataSet_Target.Slots.Rows(0)("Struct_ID")))
            If frm3D.DataSet_Target.Struct.Rows.Count > 0 Then


                With frm3D.DataSet_Target.Struct.Rows(0)
                    !Structure_Name = curReferencedSlotName
                    !Elevation = boreElev
                    !Easting = East
                    !Northing = North
                    !Struct_Easting = East
                    !Struct_Northing = North

                End With
                frm3D.StructTableAdapter.Update(frm3D.DataSet_Target.Struct)

            End If
            'for surveys
            Dim curWorkCurve As String = ""
            Dim curPlanCurve As String = ""

            If Allwells.well(wellIndex).customData IsNot Nothing Then
                If Allwells.well(wellIndex).customData.currentWorkCurve IsNot Nothing Then
                    curWorkCurve = Allwells.well(wellIndex).customData.currentWorkCurve

                End If
                If Allwells.well(wellIndex).customData.currentPlanCurve IsNot Nothing Then
                    curPlanCurve = Allwells.well(wellIndex).customData.currentPlanCurve
                End If
            End If
            colWells.Add(1, 1, WellUID, curReferencedSlotName, 0, True, True, boreElev, East, North, curWorkCurve, curPlanCurve)

            ' Wellbores are fetched for WellUID and processed in server order. The same
            ' convergence is passed to each one.
            Dim wellbores As obj_wellbores = CType(GetDataFromServer(WellUID, "", "", "", "wellbores", ""), obj_wellbores)


            If wellbores IsNot Nothing AndAlso wellbores.wellbore IsNot Nothing Then

                Dim wellboreCount As Integer = wellbores.wellbore.Count

                If wellboreCount > 0 Then
                    ' indvalidwellbore is reset before and after the loop, so no wellbore index
                    ' carries over from an earlier load.
                    indvalidwellbore = -1
                    For wbCount As Integer = 0 To wellboreCount - 1 'For each wellbore

                        GetWellboreAndTrajectory(wellbores, wbCount, convergence)

                    Next
                    indvalidwellbore = -1
                End If

                Dim kk As String = ""

            End If


            ' Hands the final geomagnetic string and origin to UpdateProjectRT.
            UpdateProjectRT(GeoMagstr, East, North)

        End If



        ' A failure loading targets is only logged; it does not change the return value.
        Try
            Dim allTargets As obj_targets = CType(GetDataFromServer(WellUID, "", "", "", "GetTarget_List_2", ""), obj_targets)
            LoadTargetFromTargetList_Modified(allTargets, False)
        Catch ex As Exception
            LogException(ex, "", "")

        End Try

        intReturnCode = 1
        Return True

    End Function
    ''' <summary>
    ''' Uses only the first trajectory. It picks one station and, when a station is chosen, records
    ''' the survey ID and the trajectory in arrTraj column 0. It then sets blnUpdateTrajectory and
    ''' stamps the current hole section with that station's time. Returns 0 when the input is empty
    ''' or one entry was recorded, and -1 when nothing was recorded.
    ''' </summary>
    Public Function SearchLastDepth(ByVal i As Integer, ByVal trajectorys As obj_trajectorys) As Integer

        If trajectorys Is Nothing OrElse trajectorys.trajectory Is Nothing OrElse Not trajectorys.trajectory.Count > 0 OrElse Not trajectorys.trajectory(0).trajectoryStation.Count > 0 Then Return 0

        Dim StationIndex_Local As Integer = -1

        Dim trajTime As DateTime = DateTime.MinValue
        Dim trajMD As Double = -99999.99999

        Try


            Dim curHoleSection As XSurv = CurXSurveys.Item(i)

            ' With EndSearchLog set, the last station is taken without checking depth.
            If EndSearchLog = True Then
                StationIndex = trajectorys.trajectory(0).trajectoryStation.Count - 1
                curHoleSection.dTimLastChange = trajectorys.trajectory(0).trajectoryStation(StationIndex).dTimStn
                curHoleSection.IsModified = True

                ' StationIndex_Local starts at -1, so the single entry recorded per call lands in
                ' column 0. Every path records at most once.
                StationIndex_Local = StationIndex_Local + 1

                arrTraj(0, StationIndex_Local) = curHoleSection.SurveyID
                arrTraj(1, StationIndex_Local) = trajectorys.trajectory(0)
                ' The writes come before the ReDim, so arrTraj must already have a column 0. The
                ' Preserve resize then keeps rows 0 to 5 and one column, holding the values just
                ' written.
                ReDim Preserve arrTraj(5, StationIndex_Local)
                blnUpdateTrajectory = True

                PreviousStationInd = StationIndex
                Return StationIndex_Local
            End If

            Dim indiceFound As Boolean = False

            For j As Integer = 0 To trajectorys.trajectory(0).trajectoryStation.Count - 1

                'check whether station has md greater than the current hole depth
                trajMD = trajectorys.trajectory(0).trajectoryStation(j).md.Value

                ' Picks the first station deeper than the hole depth text. Example: for a depth of
                ' 5000 and stations at 4900, 5010 and 5100, station 1 is chosen. If that station
                ' equals PreviousStationInd, nothing is recorded, but the search still stops, so
                ' the same station is not reported twice in a row.
                If IsNumeric(frm3D.txtHoleDepth2.Text) AndAlso trajMD > frm3D.txtHoleDepth2.Text Then
                    If PreviousStationInd <> j Then
                        StationIndex = j

                        curHoleSection.dTimLastChange = trajectorys.trajectory(0).trajectoryStation(j).dTimStn
                        curHoleSection.IsModified = True

                        StationIndex_Local = StationIndex_Local + 1

                        arrTraj(0, StationIndex_Local) = curHoleSection.SurveyID
                        arrTraj(1, StationIndex_Local) = trajectorys.trajectory(0)
                        ReDim Preserve arrTraj(5, StationIndex_Local)
                        blnUpdateTrajectory = True

                        PreviousStationInd = StationIndex
                    End If
                    indiceFound = True
                    Exit For
                End If

            Next


            'take the last station instead
            If indiceFound = False And StationIndex = 0 Then
                ' Falls back to the last station only when no station lies past the hole depth, or
                ' the depth is not numeric, and StationIndex is still 0.
                StationIndex = trajectorys.trajectory(0).trajectoryStation.Count - 1
                curHoleSection.dTimLastChange = trajectorys.trajectory(0).trajectoryStation(StationIndex).dTimStn
                curHoleSection.IsModified = True
                StationIndex_Local = StationIndex_Local + 1
                arrTraj(0, StationIndex_Local) = curHoleSection.SurveyID
                arrTraj(1, StationIndex_Local) = trajectorys.trajectory(0)
                ReDim Preserve arrTraj(5, StationIndex_Local)
                blnUpdateTrajectory = True
                PreviousStationInd = StationIndex
                Return StationIndex_Local
            End If

            curHoleSection = Nothing

            Return StationIndex_Local

        Catch ex As Exception
            ' After an exception the function falls through and returns the Integer default, 0.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SearchLastDepth")
        End Try



    End Function


    ''' <summary>
    ''' Does nothing unless ReadOPCData is set. The new thread only creates and starts the timer and
    ''' then ends; the Elapsed handler runs on thread-pool threads.
    ''' </summary>
    Public Sub ThreadToCollectOPCServerData()

        If Not ReadOPCData Then Return

        OPCServerThread = New System.Threading.Thread(AddressOf CollectOPCServerData)
        OPCServerThread.Start()

    End Sub

    Public Sub CollectOPCServerData()
        If Not ReadOPCData Then Return
        ' The interval is 60000 ms, so the first OnTimerOPCServerThread call comes one minute
        ' after start, not immediately.
        TimerOPCServerThread = New System.Timers.Timer(60000)
        AddHandler TimerOPCServerThread.Elapsed, AddressOf OnTimerOPCServerThread


        StartTimerOPCServerThread()

    End Sub
    ''' <summary>
    ''' Resumes the timer made by CollectOPCServerData, and does nothing before it exists.
    ''' StopTimerOPCServerThread pauses it the same way without discarding it.
    ''' </summary>
    Public Sub StartTimerOPCServerThread()
        If Not TimerOPCServerThread Is Nothing Then
            TimerOPCServerThread.Enabled = True
            TimerOPCServerThread.Start()
        End If
    End Sub
    Public Sub StopTimerOPCServerThread()
        If Not TimerOPCServerThread Is Nothing Then
            TimerOPCServerThread.Stop()
            TimerOPCServerThread.Enabled = False
        End If
    End Sub

End Module
