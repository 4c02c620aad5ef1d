' Imports targets from an XML project dataset into the Compass TARGETS table, in two forms of the
' same routine. Both first delete the Targets rows whose Struct_ID is one of the positive ids in
' row 0 of CompassStruct, then turn XML target rows into TARGETS rows. COMPASSTargetsXML_OLD pairs
' each target with a well through site links, converts latitude and longitude itself and builds
' polygon outlines inline. COMPASSTargetsXML keeps only targets linked to the reference well,
' records them in CompassWellTargets, saves with a single Update and leaves polygons to
' CompassTargPoly. Both return the last index of the targets handled, or -1.
Imports System.Data.SqlClient

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the index of the last target row written, so 3 means four rows. It returns -1 when
    ''' countField is -1, when the XML has no DP_PROJECT_TARGET table, when no target-site pairs are
    ''' found, or when an exception is caught.
    ''' </summary>
    Private Function COMPASSTargetsXML_OLD(countField As Integer, countProject As Integer) As Long
        If countField = -1 Then Return -1
        If XMLDataset.Tables.Contains("DP_PROJECT_TARGET") = False Then Return -1
        Dim cnt As Integer = -1
        Dim sentence As String = ""
        Try
            Dim i As Integer
            Dim strSQL As String
            Dim cmd As SqlCommand
            ' Only ids above zero go into the delete list, so structures with id 0 or below keep
            ' their stored targets.
            For i = 0 To countField 'Target
                If CompassStruct(0, i) > 0 Then sentence = sentence & CompassStruct(0, i) & ","
            Next i
            ' Trimming the trailing comma lets the Split below yield exactly one entry per id. For
            ' example, ids 12 and 0 produce "12," before the trim and {"12"} after it.
            sentence = sentence.Trim(",")
            If sentence <> "" Then
                Dim objReader As SqlDataReader = Nothing
                Dim Sqlconnection1 As New SqlConnection(ConnectString)
                Try
                    ' Each id gets its own @idN parameter, so the IN list grows with the id count
                    ' and no id text is placed in the SQL. A failed delete is only logged, and the
                    ' import carries on.
                    Dim structIds As String() = sentence.Split(","c)
                    Dim paramNames(structIds.Length - 1) As String
                    For p As Integer = 0 To structIds.Length - 1
                        paramNames(p) = "@id" & p
                    Next
                    strSQL = "DELETE FROM Targets WHERE Struct_ID in (" & String.Join(",", paramNames) & ") "

                    Sqlconnection1.Open()
                    cmd = New SqlCommand(strSQL, Sqlconnection1)
                    For p As Integer = 0 To structIds.Length - 1
                        ' Each id is sent as a Double, so a non-numeric entry in CompassStruct row
                        ' 0 throws here and is logged.
                        cmd.Parameters.AddWithValue(paramNames(p), CDbl(structIds(p)))
                    Next
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    LogException(ex, "", "")
                Finally
                    Sqlconnection1.Close()
                    Sqlconnection1.Dispose()
                End Try
            End If

            ' ClearBeforeFill makes every FillByField2 call below replace the TARGETS rows rather
            ' than add to them, so Rows(0) is always the match for the current key.
            TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
            TARGETSTableAdapter1.ClearBeforeFill = True
            Dim XMLtbl = XMLDataset.Tables("DP_PROJECT_TARGET")
            Dim tblTargetSites As DataTable = Nothing
            Dim bContainsLatLongColumns As Boolean = False

            ' Grid coordinates are computed only when both columns exist. Otherwise every target
            ' gets the -9.999999 placeholder pair.
            If XMLtbl.Columns.Contains("geo_latitude") AndAlso XMLtbl.Columns.Contains("geo_longitude") Then bContainsLatLongColumns = True

            ' tblTargetSites is still Nothing at this point, so the site table is always rebuilt
            ' from the XML.
            If (tblTargetSites Is Nothing) Then
                tblTargetSites = CreateTableTarget_Site()
                Dim tblTargetWells As DataTable = XMLDataset.Tables("CD_PROJECT_TARGET_WB_LINK")
                Dim tblWells As DataTable = XMLDataset.Tables("CD_WELL")
                If (tblTargetWells IsNot Nothing) Then
                    ' This joins the target-well links to CD_WELL on well_id to learn each linked
                    ' well's site_id.
                    Dim query = From rowPR In tblTargetWells
                        From rowSlotTable In tblWells
                        Where rowPR("well_id") = rowSlotTable("well_id")
                        Select rowPR, site_id = rowSlotTable("site_id")

                    For Each queryRow In query
                        ' A row is added only for a new (project_id, project_target_id, site_id)
                        ' key. Two links to wells on the same site therefore yield one row, and
                        ' the first well seen is kept.
                        Dim foundRows = tblTargetSites.Rows.Find(New String() {queryRow.rowPR("project_id"), queryRow.rowPR("project_target_id"), queryRow.site_id})
                        If foundRows Is Nothing Then
                            Dim newSiteRow As DataRow = tblTargetSites.NewRow()
                            With newSiteRow
                                .Item("project_id") = queryRow.rowPR("project_id")
                                .Item("project_target_id") = queryRow.rowPR("project_target_id")
                                .Item("site_id") = queryRow.site_id
                                .Item("well_id") = queryRow.rowPR("well_id")
                                tblTargetSites.Rows.Add(newSiteRow)
                            End With
                        End If
                    Next
                End If
            End If

            ' With no site pairs, nothing is written, cnt stays -1 and the polygon step is
            ' skipped.
            If countField >= 0 And Not tblTargetSites Is Nothing And tblTargetSites.Rows.Count > 0 Then

                For i = 0 To countField 'Target.
                    Dim projID As String = CompassStruct(1, i)
                    Dim grpName As String = CompassStruct(2, i)
                    Dim ctr As Integer
                    ctr = -1
                    ' This holds up to 10001 well ids. It is filled from the same join as
                    ' targetsQuery1 below, so index iowID lines up with the XML row of the same
                    ' pair.
                    Dim wellArray(10000) As String
                    Dim targetsQuery = From rowPR In XMLtbl.AsEnumerable
                        From rowTL In tblTargetSites.AsEnumerable
                        Where rowPR("project_target_id") = rowTL("project_target_id")
                        Select rowTL
                    For Each row In targetsQuery
                        ctr += 1
                        wellArray(ctr) = row("well_id")
                    Next row

                    ' This shrinks wellArray to exactly the pairs found.
                    ReDim Preserve wellArray(ctr)

                    ' The same join as above, but it yields the XML target row. Because both
                    ' queries run in the same order, the N-th row here belongs to wellArray(N).
                    Dim targetsQuery1 = From rowPR In XMLtbl.AsEnumerable
                        From rowTL In tblTargetSites.AsEnumerable
                        Where rowPR("project_target_id") = rowTL("project_target_id")
                        Select rowPR

                    Dim myCEP = New Geo_Hawk.clsGEOProjection
                    ' Each structure gets its own projection, seeded from CompassStruct row 3.
                    ' 3.2808333… is 3937/1200, the number of US survey feet in a metre, to match
                    ' the USFEET unit.
                    myCEP.InitGeodetics(CompassStruct(3, i), strMagFile, CalculateTRS)
                    myCEP.Output_LinearConversion = 3.2808333333333333

                    myCEP.Output_LinearUnit = "USFEET"

                    Dim newDestinationRow As Boolean = False
                    Dim NewRow As DataRow = Nothing
                    Dim iowID As Integer = -1

                    For Each rowProjectId As DataRow In targetsQuery1
                        iowID += 1
                        ' The lookup key is group name, target id and project id joined by "|". A
                        ' hit is updated in place, and a miss gets a new row that
                        ' AddCompassTargetRowXML is told to add.
                        TARGETSTableAdapter1.FillByField2(CompassDataset.TARGETS, grpName & "|" & rowProjectId("project_target_id") & "|" & CompassStruct(1, i))
                        If CompassDataset.TARGETS.Rows.Count > 0 Then
                            NewRow = CompassDataset.TARGETS.Rows(0)
                            newDestinationRow = False
                        Else
                            NewRow = CompassDataset.TARGETS.NewRow
                            newDestinationRow = True
                        End If
                        ' cnt runs across all structures, not per structure. It is the column
                        ' index passed on and later used to read CompassTargets.
                        cnt += 1
                        Dim wellId As String = wellArray(iowID)
                        If bContainsLatLongColumns Then
                            If Convert.IsDBNull(rowProjectId("geo_latitude")) OrElse Convert.IsDBNull(rowProjectId("geo_longitude")) Then
                                ' A target with a null latitude or longitude gets the same
                                ' -9.999999 placeholders as a file without those columns.
                                AddCompassTargetRowXML(rowProjectId, i, cnt, NewRow, newDestinationRow, -9.999999, -9.999999, wellId)
                            Else
                                myCEP.Input_DecLatitude = rowProjectId("geo_latitude")
                                myCEP.Input_DecLongitude = rowProjectId("geo_longitude")
                                myCEP.DoGeodeticCalculations(True)
                                AddCompassTargetRowXML(rowProjectId, i, cnt, NewRow, newDestinationRow, myCEP.Grid_Easting_X, myCEP.Grid_Northing_Y, wellId)

                            End If

                        Else
                            AddCompassTargetRowXML(rowProjectId, i, cnt, NewRow, newDestinationRow, -9.999999, -9.999999, wellId)
                        End If
                    Next
                Next
            End If
            ' Polygons are drawn only from target entries already stored in CompassTargets, 0
            ' through cnt.
            If cnt >= 0 Then
                Dim point_tbl = XMLDataset.Tables("DP_PROJECT_TARGET_POINT")
                ' Do outer polygons
                Dim myct As Integer
                For myct = 0 To cnt
                    If CompassTargets(3, myct) = "POLYGON" Then
                        ' This holds up to 501 points per polygon. Rows 0 and 1 are east and
                        ' north, and row 2 is point_type.
                        Dim pArray(2, 500) As Double
                        Dim pint As Integer = -1
                        Dim rowSourceID As String = CompassTargets(1, myct)
                        Dim rowProjectID As String = CompassTargets(2, myct)
                        ' Points are sorted by sequence_no as an integer, so "10" follows "9"
                        ' rather than "1".
                        Dim targetsQuery6 = From rowPR In point_tbl.AsEnumerable
                                           Where rowPR("project_id") = rowProjectID AndAlso
                                               rowPR("project_target_id") = rowSourceID
                                           Order By rowPR("project_id"), rowPR("project_target_id"), Convert.ToInt32(rowPR("sequence_no"))
                                           Select rowPR
                        For Each rowEntry In targetsQuery6
                            pint += 1
                            pArray(0, pint) = rowEntry("coordinate_east")
                            pArray(1, pint) = rowEntry("coordinate_north")
                            pArray(2, pint) = rowEntry("point_type")
                        Next
                        ReDim Preserve pArray(2, pint)

                        ' offct starts at 1, so type-0 points are kept only when they outnumber
                        ' the others by at least two. For example, 3 type-0 points and 2 others
                        ' give onCt 3 against offct 3, so the non-zero points are used.
                        Dim onCt As Integer = 0
                        Dim offct As Integer = 1
                        For i = 0 To pArray.GetUpperBound(1)
                            If pArray(2, i) = 0 Then
                                onCt += 1
                            Else
                                offct += 1
                            End If
                        Next
                        Dim opArray(1, 500) As Double
                        Dim opPoint As Integer = -1
                        Dim tString As String = ""
                        ' Only one class of point is copied into opArray, numbered from 0 in
                        ' sequence order.
                        If onCt > offct Then
                            For i = 0 To pArray.GetUpperBound(1)
                                If pArray(2, i) = 0 Then
                                    opPoint += 1
                                    opArray(0, opPoint) = pArray(0, i)
                                    opArray(1, opPoint) = pArray(1, i)
                                    tString += opPoint & vbTab & opArray(0, opPoint) & vbTab & opArray(1, opPoint) & vbCrLf
                                Else
                                    Continue For
                                End If
                            Next
                        Else
                            For i = 0 To pArray.GetUpperBound(1)
                                If pArray(2, i) = 0 Then
                                    Continue For
                                Else
                                    opPoint += 1
                                    opArray(0, opPoint) = pArray(0, i)
                                    opArray(1, opPoint) = pArray(1, i)
                                    tString += opPoint & vbTab & opArray(0, opPoint) & vbTab & opArray(1, opPoint) & vbCrLf
                                End If
                            Next
                        End If
                        ' This trims opArray to the copied points before it is handed on.
                        ReDim Preserve opArray(1, opPoint)
                        ' The same file is written for each polygon in turn, with one
                        ' tab-separated index, east and north line per point.
                        WriteTextToAFile("C:\HawkEye\Polygon.txt", tString)
                        ' CompassTargets row 0 tells PutPolygonPointsIntoTargPoly which target the
                        ' outline belongs to.
                        PutPolygonPointsIntoTargPoly(opArray, CompassTargets(0, myct))
                    End If

                Next
            End If

            Return cnt


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in COMPASSTargetsXML")
            Return (-1)
        End Try

    End Function
    ''' <summary>
    ''' Returns cntr, the last index used in CompassWellTargets, or -1 when the XML lacks the needed
    ''' tables, no link row matches the reference well, the delete fails or an exception is caught.
    ''' </summary>
    Private Function COMPASSTargetsXML(countField As Integer, countProject As Integer) As Long
        If countField = -1 Then Return -1
        If XMLDataset.Tables.Contains("DP_PROJECT_TARGET") = False Then Return -1
        Try
            Dim sentence As String = ""
            Dim i As Integer

            ' The old targets of the chosen structures are deleted only after this check, so
            ' returning here leaves them in place.
            Dim tbl = XMLDataset.Tables("CD_PROJ_TARG_WELL_LINK")  ' 2nd table
            If tbl Is Nothing Then
                Return -1
            End If

            ' strList starts and ends with a comma, so ",id," matches a whole target id and never
            ' part of a longer one.
            Dim cntr As Integer = -1
            Dim strList = ","
            Dim targetsQuery1 = From rowPR In tbl
                                Select rowPR
            For Each row As DataRow In targetsQuery1
                Dim xmlRowWellId = CType(row("well_id"), String)
                For i = 0 To CompassSlots.GetUpperBound(1)
                    ' A link row counts only when its well is one of the CompassSlots wells and is
                    ' also the reference well. The first matching slot index is stored in row 1 of
                    ' CompassWellTargets.
                    If xmlRowWellId = CompassSlots(2, i) AndAlso xmlRowWellId = refWellID Then
                        ' known that well is first in Compass well table.
                        cntr += 1
                        CompassWellTargets(0, cntr) = row("project_target_id")
                        CompassWellTargets(1, cntr) = i
                        strList = strList & CompassWellTargets(0, cntr) & ","
                        Exit For
                    End If
                Next
            Next

            ' With no target linked to the reference well, the method leaves before the delete, so
            ' stored targets stay.
            If cntr = -1 Then Return (-1)

            For i = 0 To countField 'Target
                If CompassStruct(0, i) > 0 Then sentence = sentence & CompassStruct(0, i) & ","
            Next i
            sentence = sentence.Trim(",")
            If sentence <> "" Then
                Dim objReader As SqlDataReader = Nothing
                Dim Sqlconnection1 = New SqlConnection(ConnectString)
                Try
                    Dim structIds As String() = sentence.Split(","c)
                    Dim paramNames(structIds.Length - 1) As String
                    For p As Integer = 0 To structIds.Length - 1
                        paramNames(p) = "@id" & p
                    Next
                    Dim strSQL = "DELETE FROM Targets WHERE Struct_ID in (" & String.Join(",", paramNames) & ") "
                    Sqlconnection1.Open()

                    Dim cmd1 As SqlCommand = New SqlCommand(strSQL, Sqlconnection1)
                    For p As Integer = 0 To structIds.Length - 1
                        cmd1.Parameters.AddWithValue(paramNames(p), CDbl(structIds(p)))
                    Next
                    cmd1.ExecuteNonQuery()

                Catch ex As Exception
                    LogException(ex, "", "")
                    ' A failed delete ends the import with -1. The Finally block still closes the
                    ' connection.
                    Return -1
                Finally
                    Sqlconnection1.Close()
                    Sqlconnection1.Dispose()
                End Try
            End If

            ' ReDim Preserve can change only the last dimension, so CompassWellTargets must
            ' already have rows 0 to 3. This trims its columns to the cntr+1 targets found.
            ReDim Preserve CompassWellTargets(3, cntr)

            ' for the main table.
            TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
            TARGETSTableAdapter1.ClearBeforeFill = True

            ' Because ClearBeforeFill is set first, this fill empties any earlier TARGETS
            ' contents. It leaves only rows for project id 0 before the new targets are added.
            TARGETSTableAdapter1.FillByProjectID(CompassDataset.TARGETS, 0) ' get zero

            Dim XMLtbl = XMLDataset.Tables("DP_PROJECT_TARGET")
            Dim bContainsLatLongColumns As Boolean = False

            If XMLtbl.Columns.Contains("geo_latitude") AndAlso XMLtbl.Columns.Contains("geo_longitude") Then bContainsLatLongColumns = True

            Dim myCEP = New Geo_Hawk.clsGEOProjection
            ' One projection, seeded from the first structure's CompassStruct row 3 value, serves
            ' every target. It is passed to AddCompassTargetRowXML_NEW together with the column
            ' flag.
            myCEP.InitGeodetics(CompassStruct(3, 0), strMagFile, CalculateTRS)
            myCEP.Output_LinearConversion = 3.2808333333333333
            myCEP.Output_LinearUnit = "USFEET"

            Dim ctr As Integer = 0
            Dim targetsQuery = From rowPR In XMLtbl
                               Select rowPR
            For Each rowProjectId As DataRow In targetsQuery
                Dim rowTargetID As String = CType(rowProjectId("project_target_id"), String)
                ' Only targets linked to the reference well pass. Scanning CompassWellTargets from
                ' 0 picks the first entry with this id.
                If strList.Contains("," & rowTargetID & ",") Then
                    For i = 0 To cntr
                        If CompassWellTargets(0, i) = rowTargetID Then
                            ctr += 1
                            ' This passes the well's slot index and the target's position in
                            ' CompassWellTargets.
                            AddCompassTargetRowXML_NEW(rowProjectId, CompassWellTargets(1, i), i, bContainsLatLongColumns, myCEP)
                            ' remove the target from the list so it is added only once
                            strList = strList.Replace("," & rowTargetID & ",", ",")
                            Exit For
                        End If
                    Next
                End If
            Next

            ' All added or changed TARGETS rows are saved to the database in this one call.
            TARGETSTableAdapter1.Update(CompassDataset.TARGETS)

            ' Without a point table, polygons are skipped, but the targets saved above remain.
            If Not XMLDataset.Tables.Contains("DP_PROJECT_TARGET_POINT") Then Return (cntr)
            ' Check for polygons
            Dim PolygonExists As Boolean = False
            For PolyLoop = 0 To cntr
                ' Row 2 of CompassWellTargets is not set in this method. The polygon step runs
                ' only if some entry there reads "POLYGON".
                If CompassWellTargets(2, PolyLoop) = "POLYGON" Then
                    PolygonExists = True
                    Exit For
                End If
            Next
            If PolygonExists = False Then Return (cntr)
            ' Do outer polygons
            CompassTargPoly(cntr, countProject)
            Return cntr

        Catch ex As Exception
            ' Errors are logged, and in DebugMode they are also shown with the stack trace. Any
            ' targets deleted or saved before the error stay that way.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in COMPASSTargetsXML")
            Return (-1)

        End Try
    End Function
End Class
