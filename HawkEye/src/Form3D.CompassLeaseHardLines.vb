' Imports well-planning data from the XML dataset into the database tables TARGETS and TARGPOLY.
' It brings in the outline points of polygon targets, and polylines that become lease-line or
' hard-line shape targets with their vertices. CompassTargPoly first links each well target to a
' Targ_ID from the TARGETS rows of the listed projects, then writes the points of polygon targets.
' CompassLeaseHardLinesXML reads polyline headers into the shared CompassPolylines array and ties
' each line to a structure or slot. It then replaces earlier rows for the same line, adds new rows
' through AddCompassHardLeaseLineRowXML, reads their TARG_IDs back and hands converted vertices to
' PutPointsIntoTargPoly. TARGPOLY rows are written only after the TARGETS rows they point to have
' a TARG_ID, and the arrays CompassWellTargets, CompassStruct and CompassSlots must already be
' filled.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used with two datasets: CompassTargPoly writes through CompassDataset.TARGPOLY, while
    ''' PutPointsIntoTargPoly and PutPolygonPointsIntoTargPoly use DataSet_Target.TARGPOLY. Each
    ''' caller sets its connection string to ConnectString before filling.
    ''' </summary>
    Friend WithEvents TARGPOLYTableAdapter As HawkEye.Dataset_TargetTableAdapters.TARGPOLYTableAdapter

#Region "Targets"

    ''' <summary>
    ''' indTarg and countProject are inclusive upper bounds into CompassWellTargets and
    ''' CompasstblProjects, so -1 means none. CompassWellTargets keeps the target id in column 0 and
    ''' the type in column 2, and receives the Targ_ID in column 3. The first loop must fill column
    ''' 3 before the second loop can write any point.
    ''' </summary>
    Public Sub CompassTargPoly(ByVal indTarg As Integer, ByVal countProject As Integer)
        Try

            ' A TARGETS row matches a well target when its Field2 holds the target id between
            ' pipes. For example, id 42 matches "|42|" but not "|142|".
            For indProj = 0 To countProject
                TARGETSTableAdapter1.FillByProjectID(CompassDataset.TARGETS, CompasstblProjects(0, indProj))
                If CompassDataset.TARGETS.Rows.Count > 0 Then
                    For i = 0 To CompassDataset.TARGETS.Rows.Count - 1
                        For indWellCompTarg = 0 To indTarg
                            Dim rowTarget As DataRow
                            rowTarget = CompassDataset.TARGETS.Rows(i)
                            If Not IsDBNull(rowTarget("Field2")) Then
                                If rowTarget("Field2").ToString.Contains("|" & CompassWellTargets(0, indWellCompTarg) & "|") Then
                                    CompassWellTargets(3, indWellCompTarg) = rowTarget("Targ_ID")
                                    ' Exit For leaves only the well-target loop, so one row fills
                                    ' at most the first matching target. A later row or project
                                    ' that matches the same target overwrites its Targ_ID.
                                    Exit For
                                End If
                            End If
                            rowTarget = Nothing
                        Next
                    Next

                End If
            Next

            TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
            ' Existing rows stay unchanged, so the Update after the loop sends only the rows appended
            ' below.
            TARGPOLYTableAdapter.FillByTargIDAsc(CompassDataset.TARGPOLY, 0)

            Dim tblPP = XMLDataset.Tables("DP_PROJECT_TARGET_POINT")

            ' Sorting by project, target and numeric sequence keeps each target's points together
            ' and in drawing order. Convert.ToInt32 makes 10 sort after 9 rather than after 1.
            Dim query = From rowPR In tblPP Order By rowPR("project_id"), rowPR("project_target_id"), Convert.ToInt32(rowPR("sequence_no")) Select rowPR

            Dim PTTarg As String = ""
            Dim PTTargID As Integer = 0

            For Each rowPR In query
                ' The lookup runs only when project_target_id differs from the previous row, so a
                ' run of points costs one search. project_id takes no part in this comparison.
                If PTTarg <> rowPR("project_target_id") Then
                    Dim targFound As Boolean = False
                    For i = 0 To indTarg
                        If CompassWellTargets(2, i) = "POLYGON" AndAlso CompassWellTargets(0, i) = rowPR("project_target_id") Then
                            PTTargID = CompassWellTargets(3, i)
                            PTTarg = CompassWellTargets(0, i)
                            targFound = True
                            Exit For
                        End If
                    Next
                    ' Points of targets that are not polygons, or that have no Targ_ID, are
                    ' skipped by the PTTargID check below.
                    If Not targFound Then
                        PTTarg = ""
                        PTTargID = 0
                    End If
                End If
                If PTTargID > 0 Then
                    Dim TARGrow As DataRow
                    TARGrow = CompassDataset.TARGPOLY.NewRow
                    With TARGrow
                        .Item("TARG ID") = PTTargID
                        ' Order keeps the XML sequence_no as given, whereas the lease-line
                        ' vertices get an Order renumbered from zero.
                        .Item("Order") = rowPR("sequence_no")
                        .Item("X Point") = rowPR("coordinate_east")
                        .Item("Y Point") = rowPR("coordinate_north")
                    End With
                    CompassDataset.TARGPOLY.Rows.Add(TARGrow)
                End If

            Next
            ' One Update sends every appended point. Any failure in this method is logged, and the
            ' message box appears only in DebugMode.
            TARGPOLYTableAdapter.Update(CompassDataset.TARGPOLY)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CompassTargPoly")
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Returns -1 at once when countField is -1 or either XML table is missing, and -1 after
    ''' logging any exception. CompassPolylines columns hold: 0 header_id, 1 attachment_locator, 2
    ''' attachment_point, 3 name, 4 color, 5 type, 6 and 7 anchor easting and northing, 8 Struct_ID,
    ''' 9 shape, 10 TARG_ID, 11 the value from CompassStruct column 6.
    ''' </summary>
    Private Function CompassLeaseHardLinesXML(ByVal countField As Integer, ByVal countProject As Integer) As Long
        If countField = -1 Then
            Return -1
        End If

        If Not XMLDataset.Tables.Contains("CD_POLYLINE_HEADER") Then
            Return -1
        End If

        If Not XMLDataset.Tables.Contains("CD_POLYLINE_POINT") Then
            Return -1
        End If
        Dim countSTruct As Integer = -1

        Try
            'Polylines Table
            Dim tblPolylineHead As DataTable = XMLDataset.Tables("CD_POLYLINE_HEADER")
            ' countPolyl is the index of the last header read, ending at the row count minus one.
            ' CompassPolylines must already have at least that many columns.
            Dim countPolyl As Integer = -1
            If countField >= 0 Then
                If tblPolylineHead IsNot Nothing Then
                    If tblPolylineHead.Rows.Count > 0 Then
                        Dim query = From rowPR In tblPolylineHead
                                    Select rowPR

                        For Each rowPR In query
                            countPolyl += 1
                            If IsDBNull(rowPR("header_id")) Then
                                CompassPolylines(0, countPolyl) = ""
                            Else
                                CompassPolylines(0, countPolyl) = rowPR("header_id")
                            End If
                            If IsDBNull(rowPR("attachment_locator")) Then
                                CompassPolylines(1, countPolyl) = ""
                            Else
                                CompassPolylines(1, countPolyl) = rowPR("attachment_locator")
                            End If
                            If IsDBNull(rowPR("attachment_point")) Then
                                CompassPolylines(2, countPolyl) = ""
                            Else
                                CompassPolylines(2, countPolyl) = rowPR("attachment_point")
                            End If
                            If IsDBNull(rowPR("name")) Then
                                CompassPolylines(3, countPolyl) = ""
                            Else
                                CompassPolylines(3, countPolyl) = rowPR("name")
                            End If
                            ' Maroon's ARGB is -8388608, so 8388608 is stored. It is non-zero, so
                            ' the black fallback in AddCompassHardLeaseLineRowXML never applies to these rows.
                            CompassPolylines(4, countPolyl) = -System.Drawing.Color.Maroon.ToArgb
                            If tblPolylineHead.Columns.Contains("type") Then
                                If IsDBNull(rowPR("type")) Then
                                    CompassPolylines(5, countPolyl) = ""
                                Else
                                    CompassPolylines(5, countPolyl) = rowPR("type")
                                End If
                            Else
                                CompassPolylines(5, countPolyl) = ""
                            End If

                            ' Name wins over type. "lease" and then "hard" are tested in order, so
                            ' a name holding both, such as "Hard Lease Edge", ends as HARD LINE.
                            ' Only when neither word appears does the type decide: 0 gives HARD
                            ' LINE, while 2, any other number or an empty type give LEASE LINE.
                            If CompassPolylines(3, countPolyl).ToLower.Contains("lease") Then
                                CompassPolylines(9, countPolyl) = "LEASE LINE"
                            End If
                            If CompassPolylines(3, countPolyl).ToLower.Contains("hard") Then
                                CompassPolylines(9, countPolyl) = "HARD LINE"
                            End If
                            If CompassPolylines(9, countPolyl) Is Nothing OrElse CompassPolylines(9, countPolyl) = "" Then
                                If CompassPolylines(5, countPolyl) = "" Then
                                    CompassPolylines(9, countPolyl) = "LEASE LINE"
                                Else
                                    ' CDbl throws on a non-numeric type, which ends the import
                                    ' through the outer Catch with -1.
                                    If CDbl(CompassPolylines(5, countPolyl)) = 2 Then
                                        CompassPolylines(9, countPolyl) = "LEASE LINE"
                                    ElseIf CDbl(CompassPolylines(5, countPolyl)) = 0 Then
                                        CompassPolylines(9, countPolyl) = "HARD LINE"
                                    Else
                                        CompassPolylines(9, countPolyl) = "LEASE LINE"
                                    End If

                                End If
                            End If
                        Next

                        If countPolyl >= 0 Then
                            ' ReDim Preserve may resize only the last dimension, so Projcurv1 - 1
                            ' has to equal the current first bound. The second bound is cut down
                            ' to the headers read.
                            ReDim Preserve CompassPolylines(Projcurv1 - 1, countPolyl)
                        End If

                        ' Each structure's existing TARGETS rows are loaded so that rows left by
                        ' an earlier import of the same polyline can be deleted before new ones
                        ' are added.
                        For indCompStruct = 0 To countField
                            TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
                            TARGETSTableAdapter1.ClearBeforeFill = True
                            TARGETSTableAdapter1.FillByStruct_ID(CompassDataset.TARGETS, CompassStruct(0, indCompStruct))

                            For countPol = 0 To countPolyl
                                ' The closing parenthesis keeps site 1 from matching a locator
                                ' holding site_id=(12). A polyline that matches several structures
                                ' keeps the values of the last one.
                                If CompassPolylines(1, countPol).Contains("site_id=(" & CompassStruct(1, indCompStruct) & ")") Then
                                    CompassPolylines(8, countPol) = CompassStruct(0, indCompStruct)
                                    CompassPolylines(11, countPol) = CompassStruct(6, indCompStruct)
                                    ' Site-attached lines take the site's coordinates.
                                    ' Well-attached lines get theirs from the slot loop below.
                                    If CompassPolylines(2, countPol) = "CD_SITE" Then
                                        CompassPolylines(6, countPol) = CompassStruct(4, indCompStruct)
                                        CompassPolylines(7, countPol) = CompassStruct(5, indCompStruct)
                                    End If
                                    If CompassDataset.TARGETS.Rows.Count > 0 Then
                                        For indt As Integer = CompassDataset.TARGETS.Rows.Count - 1 To 0 Step -1
                                            ' Rows deleted for an earlier polyline of this
                                            ' structure stay in the table with state Deleted, and
                                            ' reading their fields would throw, hence this check.
                                            If CompassDataset.TARGETS.Rows(indt).RowState <> DataRowState.Deleted Then
                                                ' Field2 holds header_id|attachment_locator, the key
                                                ' written in AddCompassHardLeaseLineRowXML and read back below. Changing its
                                                ' format in one place breaks re-import cleanup and
                                                ' the TARG_ID lookup.
                                                If CompassDataset.TARGETS.Rows(indt).Item("Field2").ToString = CompassPolylines(0, countPol) & "|" & CompassPolylines(1, countPol) Then
                                                    CompassDataset.TARGETS.Rows(indt).Delete()
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next

                            ' Each structure's deletions are written before the next Fill, because
                            ' ClearBeforeFill would otherwise drop them unsent.
                            TARGETSTableAdapter1.Update(CompassDataset.TARGETS)

                        Next

                        ' A well-attached polyline takes its anchor from the slot whose column 2
                        ' matches the well_id in its locator, using CompassSlots columns 5 and 6.
                        ' A later matching slot overwrites an earlier one.
                        For DeltaCount = 0 To CompassSlots.GetUpperBound(1)
                            For indWell = 0 To countPolyl
                                If CompassPolylines(2, indWell) = "CD_WELL" _
                                    AndAlso CompassPolylines(1, indWell).Contains("well_id=(" & CompassSlots(2, DeltaCount) & ")") Then
                                    CompassPolylines(6, indWell) = CompassSlots(5, DeltaCount)
                                    CompassPolylines(7, indWell) = CompassSlots(6, DeltaCount)
                                End If
                            Next
                        Next
                    End If
                End If
            End If

            ' Runs when at least one header was read. It adds the TARGETS rows, reads their
            ' TARG_IDs back and then builds the vertices.
            If countPolyl >= 0 Then

                TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
                TARGETSTableAdapter1.ClearBeforeFill = True
                ' ClearBeforeFill drops the rows left from the structure passes, so the Update after
                ' the loop sends only the rows added here.
                TARGETSTableAdapter1.FillByProjectID(CompassDataset.TARGETS, 0)

                ' CompStructid keeps each structure id once between commas, for example ",5,12,",
                ' so testing for ",5," cannot match 15 or 52.
                Dim CompStructid = ","
                For i = 0 To countPolyl
                    ' Only polylines tied to a structure and given both anchor coordinates get a
                    ' TARGETS row. The others, and later their vertices, are left out.
                    If CompassPolylines(8, i) > 0 AndAlso CompassPolylines(6, i) <> "" AndAlso CompassPolylines(7, i) <> "" Then
                        AddCompassHardLeaseLineRowXML(i)
                        If Not CompStructid.Contains("," & CompassPolylines(8, i) & ",") Then
                            CompStructid = CompStructid & CompassPolylines(8, i) & ","
                        End If
                    End If
                Next
                TARGETSTableAdapter1.Update(CompassDataset.TARGETS)
                ' Trimming turns ",5,12," into "5,12". The split then gives one parameter per
                ' structure, as in "IN (@sid0,@sid1)".
                CompStructid = CompStructid.Trim(",")
                If CompStructid <> "" Then
                    Dim ConnG As SqlConnection
                    Dim commandG As SqlCommand
                    Dim readerG As SqlDataReader = Nothing
                    Dim StrG As String
                    ConnG = New SqlConnection(ConnectString)

                    Try
                        Dim structIds() As String = CompStructid.Split(","c)
                        Dim structParams As String = ""
                        For indP = 0 To structIds.GetUpperBound(0)
                            If indP > 0 Then
                                structParams = structParams & ","
                            End If
                            structParams = structParams & "@sid" & indP
                        Next

                        ' Any hard or lease line of these structures whose Field2 starts with a
                        ' header_id and a pipe can set that polyline's TARG_ID. When several rows
                        ' match, the last one read wins.
                        StrG = "SELECT * " _
                             & "FROM Targets " _
                             & "WHERE Struct_ID in (" & structParams & ")" _
                             & " AND (SHAPE = 'HARD LINE' OR SHAPE = 'LEASE LINE')"

                        ConnG.Open()
                        commandG = New SqlCommand(StrG, ConnG)
                        For indP = 0 To structIds.GetUpperBound(0)
                            commandG.Parameters.AddWithValue("@sid" & indP, structIds(indP))
                        Next
                        readerG = commandG.ExecuteReader
                        If readerG.HasRows = True Then
                            Do While readerG.Read()
                                For i = 0 To countPolyl
                                    If Not IsDBNull(readerG("Field2")) Then
                                        ' Each database row sets the TARG_ID of the first polyline
                                        ' whose header_id followed by the pipe begins its Field2.
                                        If readerG("Field2").ToString.StartsWith(CompassPolylines(0, i) & "|") Then
                                            ' The pipe in the prefix keeps header 1 from matching
                                            ' the Field2 "12|site_id=(5)".
                                            CompassPolylines(10, i) = readerG("TARG_ID").ToString
                                            Exit For
                                        End If
                                    End If
                                Next
                            Loop
                        End If

                    Catch ex As Exception
                        ' A failure here is only logged. The vertex pass still runs, and polylines
                        ' without a TARG_ID contribute no vertices.
                        LogException(ex, "", "")
                    Finally
                        If readerG IsNot Nothing Then
                            readerG.Close()
                        End If
                        readerG = Nothing
                        ConnG.Close()
                        ConnG.Dispose()
                    End Try
                End If


                ' Vertices Table
                Dim tblVert As DataTable = XMLDataset.Tables("CD_POLYLINE_POINT")

                ' This holds one column per vertex row of the table.
                Dim VerticeArray(5, tblVert.Rows.Count - 1) As Double
                ' countVert indexes the next column of VerticeArray across all polylines.
                ' orderVert restarts for each header and becomes the point's Order.
                Dim countVert As Integer = -1
                Dim orderVert As Integer = -1
                Dim polylineVert As String = ""
                Dim headerId As Integer = 0
                Dim vertEasting As Double = 0
                Dim polyLon As Double = 0
                Dim polyLat As Double = 0
                Dim vertN As Double = 0
                Dim vertE As Double = 0
                Dim vertX As Double = 0
                Dim vertY As Double = 0

                ' Sorting by header_id and numeric sequence_no keeps each polyline's points
                ' together and in order, so the lookup below runs once per header.
                Dim queryPV = From rowPV In tblVert Order By rowPV("header_id"), Convert.ToInt32(rowPV("sequence_no")) Select rowPV
                For Each rowPV In queryPV
                    If rowPV("header_id") <> polylineVert Then
                        orderVert = -1
                        headerId = -1
                        For countStr1 = 0 To countPolyl
                            ' headerId takes the TARG_ID read back from the database. It stays -1
                            ' for headers that have none, so their points are skipped.
                            If CompassPolylines(10, countStr1) <> "" AndAlso CompassPolylines(0, countStr1) = rowPV("header_id") Then
                                headerId = CompassPolylines(10, countStr1)
                                polyLon = CompassPolylines(6, countStr1)
                                polyLat = CompassPolylines(7, countStr1)
                                vertEasting = CompassPolylines(11, countStr1)
                                Exit For
                            End If
                        Next
                        polylineVert = rowPV("header_id")
                    End If

                    If headerId <> -1 Then
                        countVert = countVert + 1
                        orderVert = orderVert + 1

                        ' The local x and y are scaled by convCompassLength and converted with the
                        ' column 11 value into vertN and vertE. Scaling by outCompassConv gives
                        ' the offsets stored in rows 2 and 3, and adding the polyline's anchor
                        ' gives the values in rows 4 and 5.
                        ConvertLocalTieInToGridNorth(-1, 0, 0, rowPV("x") * convCompassLength, rowPV("y") * convCompassLength, vertEasting, 0, 0, vertN, vertE)
                        vertX = polyLon + vertN * outCompassConv
                        vertY = polyLat + vertE * outCompassConv

                        ' Rows 0 to 5 become TARG ID, Order, X Point, Y Point, Easting and
                        ' Northing in PutPointsIntoTargPoly.
                        VerticeArray(0, countVert) = headerId
                        VerticeArray(1, countVert) = orderVert
                        VerticeArray(2, countVert) = vertN * outCompassConv
                        VerticeArray(3, countVert) = vertE * outCompassConv
                        VerticeArray(4, countVert) = vertX
                        VerticeArray(5, countVert) = vertY

                    End If
                Next

                ' Drops the columns reserved for skipped points. With 10 vertex rows, 3 of them
                ' under headers without a TARG_ID, countVert ends at 6 and 7 columns remain. With
                ' none kept the bounds become (5, -1) and no rows are written.
                ReDim Preserve VerticeArray(5, countVert)

                Dim pointsAdded = PutPointsIntoTargPoly(VerticeArray)

            End If

            Return countSTruct

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in COMPASSTargetsXML")
            End If
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Appends one TARGPOLY row per column of arrPoints and writes them in one Update, returning
    ''' True. It returns False after logging any exception. The rows loaded for TARG ID 0 stay
    ''' unchanged, so the Update does not send them.
    ''' </summary>
    Private Function PutPointsIntoTargPoly(ByVal arrPoints(,) As Double) As Boolean
        Try
            TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
            TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, 0)

            Dim TARGrow As DataRow
            TARGrow = DataSet_Target.TARGPOLY.NewRow
            For indarr As Integer = 0 To arrPoints.GetUpperBound(1)
                TARGrow = DataSet_Target.TARGPOLY.NewRow
                With TARGrow
                    .Item("TARG ID") = arrPoints(0, indarr)
                    .Item("Order") = arrPoints(1, indarr)

                    .Item("X Point") = arrPoints(2, indarr)
                    .Item("Y Point") = arrPoints(3, indarr)

                    .Item("Easting") = arrPoints(4, indarr)
                    .Item("Northing") = arrPoints(5, indarr)
                End With
                DataSet_Target.TARGPOLY.Rows.Add(TARGrow)
            Next

            TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
            TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, 0)
            Return True

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The row is only added to the table here. It is written by the caller's Update.
    ''' </summary>
    Private Sub AddCompassHardLeaseLineRowXML(ByVal countInd As Integer)
        ' Struct_ID, shape, name, anchor easting and northing, color and Field2 come from column
        ' set countInd of CompassPolylines. Every other field gets a fixed default.
        Dim ChangeRow As DataRow = CompassDataset.TARGETS.NewRow
        With ChangeRow
            .Item("Struct_ID") = CompassPolylines(8, countInd)
            .Item("TargetType") = "SHAPE"
            .Item("Shape") = CompassPolylines(9, countInd)
            .Item("Name") = CompassPolylines(3, countInd)
            .Item("Circle_Diameter") = 100
            .Item("Side_A") = 100
            .Item("Side_B") = 100
            .Item("Easting") = CompassPolylines(6, countInd)
            .Item("Northing") = CompassPolylines(7, countInd)
            .Item("TVD") = 0
            .Item("Xoffset") = 0
            .Item("Yoffset") = 0
            .Item("Rotation") = 0
            .Item("EW") = 0
            .Item("NS") = 0
            .Item("Subsea") = 0
            .Item("Inc") = 0
            .Item("Azm") = 0
            .Item("RKB_TVD") = 0
            .Item("RKB_Direction") = 0
            .Item("RKB_Dip") = 0
            .Item("VS") = 0
            .Item("Q_MD") = 0
            .Item("Q_DLS") = 0
            .Item("Q_TVD") = 0
            .Item("Q_INC") = 0
            .Item("Q_AZM") = 0
            .Item("Q_TFO") = 0
            If CompassPolylines(4, countInd) = 0 Then
                .Item("Color") = 10000000   ' 0 = Black   
            Else
                .Item("Color") = CompassPolylines(4, countInd)
            End If
            .Item("Field5") = 0
            .Item("Thickness") = 250
            .Item("Visible") = 1
            .Item("XDir") = 0
            .Item("YDir") = 0
            .Item("ZDir") = 0
            .Item("Translucency") = 50
            .Item("Texture_Name") = "softblue.bmp"
            .Item("Ref_Easting") = 0
            .Item("Ref_Northing") = 0
            .Item("Ref_Slot") = 0
            .Item("TVD_Offset") = 0
            .Item("ScaleFactor") = 0
            .Item("Filename") = " "
            .Item("Slot_Assigned") = 0
            .Item("Coord_Type") = 0
            .Item("NorthRef") = 0
            .Item("TargetRef") = 0
            .Item("PolySides") = 0
            .Item("PolyCoords") = "  "
            .Item("Target_ID_Svy") = "-999"
            .Item("VerticesCoords") = " "
            .Item("DatabaseID") = 3
            .Item("SvyFileName") = " "
            ' For header 7 attached at site_id=(12) the key is "7|site_id=(12)". The import
            ' matches it exactly to delete old rows, and by its "7|" prefix to find the TARG_ID.
            .Item("Field2") = CompassPolylines(0, countInd) & "|" & CompassPolylines(1, countInd)
        End With
        CompassDataset.TARGETS.Rows.Add(ChangeRow)
    End Sub

    ''' <summary>
    ''' Replaces the outline of one target. Existing rows for TargetID are deleted, then arrPoints
    ''' row 0 (X) and row 1 (Y) are added with Order equal to the column index, and the ring is
    ''' closed. Returns an empty string.
    ''' </summary>
    Private Function PutPolygonPointsIntoTargPoly(ByVal arrPoints(,) As Double, ByVal TargetID As Integer) As String
        Dim strError As String = ""

        Dim countArr As Integer = arrPoints.GetUpperBound(1)

        ' countArr is the last column index, so 0 means a single point; the method then returns
        ' without touching the table.
        If countArr = 0 Then
            Return ""
        End If

        TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
        TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, TargetID)
        If DataSet_Target.TARGPOLY.Rows.Count > 0 Then
            For i As Integer = DataSet_Target.TARGPOLY.Rows.Count - 1 To 0 Step -1
                DataSet_Target.TARGPOLY.Rows(i).Delete()
            Next
            ' Update removes the deleted rows from the table once they are written, so the Rows(0)
            ' and Rows(countArr) checks below see the new points.
            TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
        End If
        Dim TARGrow As DataRow
        TARGrow = DataSet_Target.TARGPOLY.NewRow
        For indarr As Integer = 0 To countArr
            TARGrow = DataSet_Target.TARGPOLY.NewRow
            With TARGrow
                .Item("TARG ID") = TargetID
                .Item("Order") = indarr

                .Item("X Point") = arrPoints(0, indarr)
                .Item("Y Point") = arrPoints(1, indarr)

            End With
            DataSet_Target.TARGPOLY.Rows.Add(TARGrow)
        Next
        With DataSet_Target.TARGPOLY
            ' If the last point differs from the first, a copy of the first is appended to close
            ' the outline. A square given as 4 corners gets 5 rows with Order 0 to 4, row 4
            ' repeating corner 0. An outline that is already closed is kept as given.
            If Not (.Rows(0)("X Point") = .Rows(countArr)("X Point") AndAlso .Rows(0)("Y Point") = .Rows(countArr)("Y Point")) Then
                TARGrow = DataSet_Target.TARGPOLY.NewRow
                With TARGrow
                    .Item("TARG ID") = TargetID
                    .Item("Order") = countArr + 1

                    .Item("X Point") = arrPoints(0, 0)
                    .Item("Y Point") = arrPoints(1, 0)

                End With
                DataSet_Target.TARGPOLY.Rows.Add(TARGrow)
            End If
        End With

        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

        Return strError

    End Function

    ''' <summary>
    ''' Returns the smallest element, starting the search from 100000. {5, 3, 9} gives 3, but an
    ''' empty array, or one whose elements are all 100000 or more, gives 100000.
    ''' </summary>
    Private Function FindMin(ByVal arr() As Integer) As Integer
        Dim minVar As Integer = 100000
        For indArr As Integer = 0 To arr.GetUpperBound(0)
            If arr(indArr) < minVar Then
                minVar = arr(indArr)
            End If
        Next
        Return minVar
    End Function

#End Region
End Class
