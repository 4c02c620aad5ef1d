' Imports sites and targets from an already parsed transfer-file dataset into the HawkEye
' structure and target tables. CompassStructXML walks each project held in the CompasstblProjects
' array and matches its CD_SITE rows. For each site it resolves a geodetic reference, then inserts
' or overwrites a Struct row and records the outcome in the CompassStruct array.
' AddCompassTargetRowXML_NEW turns one transfer-file target row into an in-memory TARGETS row,
' reading structure and slot values from CompassSlots and writing the shape name into
' CompassWellTargets. Both rely on the outCompassConv and convCompassLength scale factors and on
' CompassDataset tables, so that shared state must be populated before either is called.
Imports Geo_Hawk

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only to reload and save the project's tblProjects row once a site's geodetic data is
    ''' resolved; its connection string is reset to ConnectString before each fill.
    ''' </summary>
    Friend WithEvents TblProjectsTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblProjectsTableAdapter


    ''' <summary>
    ''' Returns the zero-based index of the last structure written to CompassStruct, so the count
    ''' minus one, or -1 when none was written. It returns -3 for a negative maxIndProject, -2 when
    ''' the user refuses an overwrite and -1 on any exception. OutArr(0) selects the overwrite mode,
    ''' and columns 0 to maxIndProject of CompasstblProjects are processed.
    ''' </summary>
    Private Function CompassStructXML(ByVal maxIndProject As Integer, ByVal OutArr() As String) As Long
        If maxIndProject < 0 Then
            Return -3
        End If

        ' Counts across all projects so that CompassStruct is filled densely; it is bumped for
        ' each valid site and stepped back when that site's geodetic lookup fails.
        Dim indStruct As Integer = -1
        Dim intStructID_Actual As Integer = 0
        Dim Structure_ID As String = "", strSiteName As String = "", strGEOMAGNETICS As String = ""
        Dim dblEasting As Double, dblNorthing As Double
        Dim dblLat As Double, dblLong As Double, dblConv As Double
        Dim blnGeodeticUpdated As Boolean

        Try
            If maxIndProject >= 0 Then

                Dim dtCompassXMLSite As DataTable = XMLDataset.Tables("CD_SITE")

                For indProject As Integer = 0 To maxIndProject
                    ' Row 1 of CompasstblProjects holds the transfer-file project id that picks
                    ' this project's sites; the LINQ query is evaluated lazily when the For Each
                    ' below runs.
                    Dim strProjectID As String = CompasstblProjects(1, indProject)
                    Dim rowProject = From rowPR In dtCompassXMLSite
                                     Where CStr(rowPR.Item("project_id")) = strProjectID
                                     Select rowPR
                    Dim intindSlot As Integer = 0
                    ' Geodetic project id for this project; it is passed to the geodetic routines
                    ' and written back into row 8 of CompasstblProjects afterwards.
                    Dim dtProjectID = CompasstblProjects(8, indProject)
                    ' One projection object per project, reused for every site in it.
                    Dim utmGEO As New clsGEOProjection
                    ' Set once this project's tblProjects row has been rewritten, so that later
                    ' sites without a northing skip that update.
                    Dim blnGeodeticUpdated1 As Boolean = False
                    For Each rowSite As DataRow In rowProject
                        ' Coordinate columns can be absent from CD_SITE altogether, so their
                        ' presence is checked before any value is read.
                        Dim blnHaveLat As Boolean = dtCompassXMLSite.Columns.Contains("geo_latitude")
                        Dim blnHaveLon As Boolean = dtCompassXMLSite.Columns.Contains("geo_longitude")
                        Dim blnHaveE As Boolean = dtCompassXMLSite.Columns.Contains("geo_map_easting")
                        Dim blnHaveN As Boolean = dtCompassXMLSite.Columns.Contains("geo_map_northing")


                        ' Sites lacking either id are skipped and do not consume a CompassStruct
                        ' index.
                        If IsDBNull(rowSite.Item("site_id")) = False AndAlso IsDBNull(rowSite.Item("project_id")) = False Then
                            indStruct = indStruct + 1
                            intindSlot = intindSlot + 1
                            Structure_ID = rowSite.Item("site_id")
                            strSiteName = rowSite.Item("site_name")
                            Dim StructExistRowCompass As DataRow = Nothing
                            Dim blnStructAlreadyExist As Boolean = False
                            Dim blnClearSlotsTargets As Boolean = False
                            Dim dr As DialogResult
                            ' An existing structure is looked up only when row 10 of the project
                            ' is true and OutArr(0) is 3 or more; otherwise a fresh row is
                            ' created. The lookup key is the Comments value "site_id|project_id",
                            ' the same string written at the end of a successful import.
                            If CBool(CompasstblProjects(10, indProject)) = True AndAlso OutArr(0) >= 3 Then
                                StructTableAdapter.Connection.ConnectionString = ConnectString
                                Me.StructTableAdapter.FillByComments(Me.CompassDataset.Struct, CStr(Structure_ID & "|" & CompasstblProjects(1, indProject)))

                                If Me.CompassDataset.Struct.Rows.Count > 0 Then
                                    StructExistRowCompass = CompassDataset.Struct.Rows(0)
                                    blnStructAlreadyExist = True
                                    ' Mode 3 asks before overwriting and clears the structure's
                                    ' slots and targets; higher modes reuse the existing row
                                    ' silently and leave its slots and targets as they are.
                                    If OutArr(0) = 3 Then
                                        dr = MessageBox.Show("Structure """ & strSiteName & """ already exists in HawkEye database." & ControlChars.CrLf &
                                                                                      "Do you want to overwrite this structure data in HawkEye database with data in this transfer file?",
                                                                                               "Import Transfer File", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                        If dr = Windows.Forms.DialogResult.No Then
                                            ' Declining aborts the whole import, including any
                                            ' remaining sites and projects; structures already
                                            ' saved stay saved.
                                            Return -2
                                        End If

                                        Application.DoEvents()
                                        Me.RenderTV(0, True)
                                        ' Delete slots and targets too
                                        Me.SlotsTableAdapter.FillByStruct_ID(Me.CompassDataset.Slots, StructExistRowCompass.Item("Struct_ID"))
                                        Dim IndZ As Integer
                                        Dim J As Integer
                                        If Me.CompassDataset.Slots.Rows.Count > 0 Then
                                            ' Walking backwards keeps the indices valid, because
                                            ' rows that were added but not yet saved are removed
                                            ' outright by Delete. Saved rows are only marked
                                            ' deleted; they reach the database at the Slots Update
                                            ' further down, or are restored by RejectChanges if
                                            ' the geodetic lookup fails.
                                            For IndZ = Me.CompassDataset.Slots.Rows.Count - 1 To 0 Step -1
                                                Me.CompassDataset.Slots.Rows.Item(IndZ).Delete()
                                            Next
                                        End If
                                        Me.TARGETSTableAdapter1.FillByStruct_ID(Me.CompassDataset.TARGETS, StructExistRowCompass.Item("Struct_ID"))
                                        If Me.CompassDataset.TARGETS.Rows.Count > 0 Then
                                            For J = Me.CompassDataset.TARGETS.Rows.Count - 1 To 0 Step -1
                                                Me.CompassDataset.TARGETS.Rows.Item(J).Delete()
                                            Next
                                        End If
                                        blnClearSlotsTargets = True

                                    End If
                                Else
                                    StructExistRowCompass = CompassDataset.Struct.NewRow
                                    blnStructAlreadyExist = False
                                End If
                            Else
                                StructExistRowCompass = CompassDataset.Struct.NewRow
                                blnStructAlreadyExist = False

                            End If

                            ' EASTING, NORTHING and the reference fields are zeroed; the site
                            ' position goes into Struct_Easting and Struct_Northing only after the
                            ' geodetic calculation succeeds.
                            With StructExistRowCompass
                                .Item("Structure_Name") = strSiteName
                                .Item("Field_ID") = CompasstblProjects(2, indProject)
                                .Item("Reference") = 0
                                .Item("Elevation") = CompasstblProjects(4, indProject)
                                .Item("EASTING") = 0
                                .Item("NORTHING") = 0
                                .Item("Slot_Reference") = 0

                                ' Each missing or null coordinate falls back to a fixed constant.
                                ' Each of the four checks overwrites blnGeodeticUpdated, so after
                                ' all four it reflects only whether the northing was present.
                                If blnHaveLat = False OrElse IsDBNull(rowSite.Item("geo_latitude")) Then
                                    dblLat = 31.812084
                                    blnGeodeticUpdated = False
                                Else
                                    dblLat = rowSite.Item("geo_latitude")
                                    blnGeodeticUpdated = True
                                End If
                                If blnHaveLon = False OrElse IsDBNull(rowSite.Item("geo_longitude")) Then
                                    dblLong = -95.647441
                                    blnGeodeticUpdated = False
                                Else
                                    dblLong = rowSite.Item("geo_longitude")
                                    blnGeodeticUpdated = True
                                End If

                                If blnHaveE = False OrElse IsDBNull(rowSite.Item("geo_map_easting")) Then
                                    dblEasting = 1053156.66
                                    blnGeodeticUpdated = False
                                Else
                                    ' Transfer-file map coordinates are scaled by both factors;
                                    ' for example, a combined product of 2 turns 500 into 1000.
                                    dblEasting = rowSite.Item("geo_map_easting") * outCompassConv * convCompassLength
                                    blnGeodeticUpdated = True
                                End If
                                If blnHaveN = False OrElse IsDBNull(rowSite.Item("geo_map_northing")) Then
                                    dblNorthing = 247175.17
                                    blnGeodeticUpdated = False
                                Else
                                    dblNorthing = rowSite.Item("geo_map_northing") * outCompassConv * convCompassLength
                                    blnGeodeticUpdated = True

                                End If
                                Dim GeoLoaded As Boolean = False
                                ' Tries to load the geodetic reference for this project. If that
                                ' fails and row 12 holds data, the data is added with
                                ' AddNewDataToUTM_HawkEye and the lookup is retried once.
                                ' GeoLoaded is true only if one of the two lookups succeeds.
                                If GetGeoFromDB(dtProjectID, CompasstblProjects(7, indProject), True, dblLat, dblLong, True, dblEasting, dblNorthing, True, CompasstblProjects(11, indProject)) = False Then
                                    If CompasstblProjects(12, indProject) <> "" Then
                                        If AddNewDataToUTM_HawkEye(CompasstblProjects(12, indProject)) = True Then
                                            If GetGeoFromDB(dtProjectID, CompasstblProjects(7, indProject), True, dblLat, dblLong, True, dblEasting, dblNorthing, True, CompasstblProjects(11, indProject)) = True Then
                                                GeoLoaded = True
                                            End If
                                        End If
                                    End If
                                Else
                                    GeoLoaded = True
                                End If

                                ' A failed lookup skips only this site: its CompassStruct index is
                                ' released, any pending slot and target deletions are undone, and
                                ' the loop moves on to the next site.
                                If GeoLoaded = False Then
                                    MessageBox.Show("Failed to import this project because HawkEye could not locate Geographic Reference System from EDM transfer file.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    indStruct = indStruct - 1
                                    If blnClearSlotsTargets = True Then
                                        Me.CompassDataset.Slots.RejectChanges()
                                        Me.CompassDataset.TARGETS.RejectChanges()
                                    End If
                                Else

                                    With utmGEO
                                        ' Output is fixed to USFEET with its linear factor, and
                                        ' GetConversion pairs it with the user's input unit before
                                        ' latitude and longitude are projected to grid coordinates
                                        ' and convergence.
                                        .UTM_HawkEyeConnectionString = strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath
                                        .InitGeodetics(dtProjectID, strMagFile, CalculateTRS)
                                        .strMagneticsFile = strMagFile
                                        .Output_LinearConversion = 3.2808333333333333
                                        .Output_LinearUnit = "USFEET"

                                        .InputUnitFromUser = outCompassGEOUnit

                                        .GetConversion(.Output_LinearUnit, .InputUnitFromUser)

                                        .Input_DecLatitude = dblLat
                                        .Input_DecLongitude = dblLong

                                        .DoGeodeticCalculations(True)

                                        ' Grid results are scaled by outCompassConv only, not by
                                        ' convCompassLength as the raw transfer-file values above
                                        ' are; the same scaling is used for the Struct row and for
                                        ' CompassStruct.
                                        UpdateGeoDeticData(dtProjectID, .Grid_Easting_X * outCompassConv, .Grid_Northing_Y * outCompassConv, .Input_DecLatitude, .Input_DecLongitude, .Convergence)
                                        dblConv = .Convergence
                                        CompasstblProjects(8, indProject) = dtProjectID
                                    End With


                                    ' Equivalent to blnGeodeticUpdated Or Not blnGeodeticUpdated1.
                                    ' The project row is rewritten for every site that had a
                                    ' northing, and for a site without one only if no site in this
                                    ' project has updated it yet.
                                    If blnGeodeticUpdated = True Or (blnGeodeticUpdated = False And blnGeodeticUpdated1 = False) Then
                                        Me.TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
                                        ' Row 0 of CompasstblProjects is the HawkEye project key
                                        ' used here and for the tblProjectItems link, distinct
                                        ' from the transfer-file id in row 1.
                                        Me.TblProjectsTableAdapter.FillByProjectID(Me.CompassDataset.tblProjects, CompasstblProjects(0, indProject))
                                        If Me.CompassDataset.tblProjects.Rows.Count() > 0 Then
                                            With CompassDataset.tblProjects.Rows(0)
                                                .Item("GEOMAGNETICS") = dtProjectID
                                                .Item("NorthRef") = -1
                                                .Item("NorthRef") = CompassNorthReference
                                            End With
                                            Me.TblProjectsTableAdapter.Update(Me.CompassDataset.tblProjects)
                                        End If
                                        blnGeodeticUpdated1 = True
                                    End If

                                    ' The structure's GEOMAGNETICS holds a single space, while the
                                    ' geodetic id is stored on the project row instead.
                                    strGEOMAGNETICS = " "
                                    .Item("GEOMAGNETICS") = strGEOMAGNETICS
                                    .Item("Struct_Easting") = utmGEO.Grid_Easting_X * outCompassConv
                                    .Item("Struct_Northing") = utmGEO.Grid_Northing_Y * outCompassConv

                                    ' A later import of the same file matches on this key through
                                    ' FillByComments.
                                    .Item("Comments") = Structure_ID & "|" & rowSite.Item("project_id")

                                    ' New structures are inserted, their Struct_ID is read back as
                                    ' the table's maximum ID, and they are then linked to the
                                    ' project. Existing structures keep their own Struct_ID, and
                                    ' their slot and target deletions are saved before the
                                    ' structure update.
                                    If blnStructAlreadyExist = False Then
                                        Me.CompassDataset.Struct.Rows.Add(StructExistRowCompass)
                                        Me.StructTableAdapter.Update(Me.CompassDataset.Struct)
                                        intStructID_Actual = Me.StructTableAdapter.GetMaxID()
                                        AddNewRecordTotblProjectItems(strSiteName, CompasstblProjects(2, indProject), CompasstblProjects(0, indProject), intStructID_Actual)

                                    Else
                                        If blnClearSlotsTargets = True Then
                                            Me.SlotsTableAdapter.Update(Me.CompassDataset.Slots)
                                            Me.TARGETSTableAdapter1.Update(Me.CompassDataset.TARGETS)
                                        End If
                                        Me.StructTableAdapter.Update(Me.CompassDataset.Struct)

                                        intStructID_Actual = StructExistRowCompass.Item("Struct_ID")


                                    End If
                                    ' CompassStruct columns hold the database Struct_ID, transfer
                                    ' site id, transfer project id, geodetic project id, grid
                                    ' easting, grid northing and convergence, at the index counted
                                    ' by indStruct.
                                    CompassStruct(0, indStruct) = intStructID_Actual
                                    CompassStruct(1, indStruct) = Structure_ID
                                    CompassStruct(2, indStruct) = CompasstblProjects(1, indProject)
                                    CompassStruct(3, indStruct) = dtProjectID
                                    CompassStruct(4, indStruct) = utmGEO.Grid_Easting_X * outCompassConv
                                    CompassStruct(5, indStruct) = utmGEO.Grid_Northing_Y * outCompassConv
                                    CompassStruct(6, indStruct) = dblConv
                                End If
                            End With
                        End If
                    Next
                Next
            End If

            Return indStruct
        Catch ex As Exception
            ' Any exception ends the import with -1; the message box appears only in debug mode.
            LogException(ex, "", "")

            If DebugMode = True Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "Error in CompassStructXML")
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Builds one TARGETS row from a transfer-file target row and adds it to the in-memory table
    ''' only; nothing here writes it to the database. Struct_ID and Slot_Assigned come from column
    ''' indSlot of CompassSlots, and the shape name is also stored in CompassWellTargets at
    ''' indTarget.
    ''' </summary>
    Private Sub AddCompassTargetRowXML_NEW(rowResult As DataRow, indSlot As Integer, indTarget As Integer, HaveLatLong As Boolean, CompassGeo As clsGEOProjection)
        Dim TARGETSRow11 As DataRow = Me.CompassDataset.TARGETS.NewRow
        Dim TargetShape As String = ""
        With TARGETSRow11
            .Item("Struct_ID") = CompassSlots(13, indSlot)

            .Item("TargetType") = "SHAPE"
            ' Null tolerances count as 0 before scaling, so a missing forward or right tolerance
            ' gives a zero-sized shape along that axis.
            Dim TolForward As Double = IIf(IsDBNull(rowResult.Item("tolerance_forward")) = True, 0, rowResult.Item("tolerance_forward")) * outCompassConv * convCompassLength
            Dim TolRight As Double = IIf(IsDBNull(rowResult.Item("tolerance_right")) = True, 0, rowResult.Item("tolerance_right")) * outCompassConv * convCompassLength
            ' Codes 0 to 4 map to shape names. Any other code leaves TargetShape empty, and that
            ' empty string is stored in CompassWellTargets while the row itself falls through to
            ' CYLINDER below.
            Select Case CInt(IIf(IsDBNull(rowResult.Item("target_geometry")) = True, 0, rowResult.Item("target_geometry")))
                Case 0
                    TargetShape = "POINT"
                Case 1
                    TargetShape = "CYLINDER"
                Case 2
                    TargetShape = "ELLIPSE"
                Case 3
                    TargetShape = "CUBE"
                Case 4
                    TargetShape = "POLYGON"

            End Select
            CompassWellTargets(2, indTarget) = TargetShape
            Dim TolUp As Double, TolDown As Double
            ' If either vertical tolerance is null, both default to 2, applied without scaling.
            If IsDBNull(rowResult.Item("tolerance_up")) OrElse IsDBNull(rowResult.Item("tolerance_down")) Then
                TolUp = 2
                TolDown = 2
            Else
                TolUp = CDbl(rowResult.Item("tolerance_up")) * outCompassConv * convCompassLength
                TolDown = CDbl(rowResult.Item("tolerance_down")) * outCompassConv * convCompassLength
            End If

            ' Thickness is the full vertical span, and the offset centres it: PosZ equals (TolUp -
            ' TolDown) / 2. With up 30 and down 10 the size is 40 and PosZ is -(20 - 30) = 10; the
            ' defaults give 4 and 0.
            Dim sizeZ As Double = TolUp + TolDown
            Dim PosZ As Double = -(sizeZ / 2 - TolUp)
            ' POINT and POLYGON get fixed sizes, and ELLIPSE and CUBE put the right tolerance in
            ' Side_A. CYLINDER, which is also reached by code 1 and by unknown codes, uses twice
            ' the forward tolerance as its diameter, with forward and right swapped.
            Select Case TargetShape
                Case "POINT"
                    TargetShape = "POINT"
                    .Item("Circle_Diameter") = 5
                    .Item("Side_A") = 0
                    .Item("Side_B") = 0
                Case "ELLIPSE"
                    TargetShape = "ELLIPSE"
                    .Item("Circle_Diameter") = TolRight
                    .Item("Side_A") = TolRight
                    .Item("Side_B") = TolForward
                Case "POLYGON"
                    TargetShape = "POLYGON"

                    .Item("Circle_Diameter") = 100
                    .Item("Side_A") = 100
                    .Item("Side_B") = 100
                Case "CUBE"
                    TargetShape = "CUBE"
                    .Item("Circle_Diameter") = TolRight
                    .Item("Side_A") = TolRight
                    .Item("Side_B") = TolForward
                Case Else
                    TargetShape = "CYLINDER"
                    .Item("Circle_Diameter") = TolForward * 2
                    .Item("Side_A") = TolForward
                    .Item("Side_B") = TolRight
            End Select
            .Item("Shape") = TargetShape
            ' Unnamed targets are named from their index, for example "Target 4".
            .Item("Name") = IIf(IsDBNull(rowResult.Item("target_name")) = True, "Target " & indTarget, rowResult.Item("target_name"))
            ' Map coordinates are the default position. When HaveLatLong is set and both latitude
            ' and longitude are present, they are replaced by a projection through the caller's
            ' CompassGeo, whose unit settings then apply, scaled by outCompassConv only.
            Dim TarEasting As Double = rowResult.Item("geo_map_easting") * outCompassConv * convCompassLength, TarNorthing As Double = rowResult.Item("geo_map_northing") * outCompassConv * convCompassLength
            If HaveLatLong = True Then
                If Not (IsDBNull(rowResult.Item("geo_latitude")) = True OrElse IsDBNull(rowResult.Item("geo_longitude")) = True) Then
                    CompassGeo.Input_DecLatitude = rowResult.Item("geo_latitude")
                    CompassGeo.Input_DecLongitude = rowResult.Item("geo_longitude")
                    CompassGeo.DoGeodeticCalculations(True)

                    TarEasting = CompassGeo.Grid_Easting_X * outCompassConv
                    TarNorthing = CompassGeo.Grid_Northing_Y * outCompassConv
                End If
            End If

            .Item("Easting") = TarEasting
            .Item("Northing") = TarNorthing
            .Item("TVD") = IIf(IsDBNull(rowResult.Item("target_tvd")) = True, 0, rowResult.Item("target_tvd")) * outCompassConv * convCompassLength
            ' Left and back tolerances become the X and Y offsets, with nulls treated as 0.
            .Item("Xoffset") = IIf(IsDBNull(rowResult.Item("tolerance_left")) = True, 0, rowResult.Item("tolerance_left")) * outCompassConv * convCompassLength
            .Item("Yoffset") = IIf(IsDBNull(rowResult.Item("tolerance_back")) = True, 0, rowResult.Item("tolerance_back")) * outCompassConv * convCompassLength
            .Item("Rotation") = 0
            .Item("EW") = 0
            .Item("NS") = 0
            .Item("Subsea") = 0
            .Item("Inc") = IIf(IsDBNull(rowResult.Item("target_inclination")) = True, 0, rowResult.Item("target_inclination"))
            .Item("Azm") = IIf(IsDBNull(rowResult.Item("target_azimuth")) = True, 0, rowResult.Item("target_azimuth"))
            .Item("RKB_TVD") = 0
            .Item("RKB_Direction") = IIf(IsDBNull(rowResult.Item("target_azimuth")) = True, 0, rowResult.Item("target_azimuth"))
            .Item("RKB_Dip") = IIf(IsDBNull(rowResult.Item("dip_angle")) = True, 0, rowResult.Item("dip_angle"))
            .Item("VS") = 0
            .Item("Q_MD") = 0
            .Item("Q_DLS") = 0
            .Item("Q_TVD") = 0
            .Item("Q_INC") = 0
            .Item("Q_AZM") = 0
            .Item("Q_TFO") = 0
            ' The colour is stored as the negated ARGB value of blue.
            .Item("Color") = -System.Drawing.Color.Blue.ToArgb

            .Item("Thickness") = sizeZ
            .Item("Visible") = 1
            .Item("XDir") = 0
            .Item("YDir") = 0
            .Item("ZDir") = 0
            .Item("Translucency") = 50
            .Item("Texture_Name") = "softblue.bmp"
            .Item("Ref_Easting") = 0
            .Item("Ref_Northing") = 0
            .Item("Ref_Slot") = 0
            ' Stores the vertical centring offset computed from the up and down tolerances above.
            .Item("TVD_Offset") = PosZ
            .Item("ScaleFactor") = 0
            .Item("Filename") = " "
            .Item("Slot_Assigned") = CompassSlots(0, indSlot)

            .Item("Coord_Type") = 0
            .Item("NorthRef") = 0
            .Item("TargetRef") = 0
            .Item("PolySides") = 0
            .Item("PolyCoords") = "  "
            .Item("Target_ID_Svy") = "-999"
            .Item("VerticesCoords") = " "
            .Item("DatabaseID") = 3
            .Item("SvyFileName") = " "
            ' Field2 joins the transfer project id, the target id and the slot value from row 3 of
            ' CompassSlots with "|", so the target can be traced back to its source.
            .Item("Field2") = rowResult.Item("project_id") & "|" & rowResult.Item("project_target_id") & "|" & CompassSlots(3, indSlot)
        End With
        Me.CompassDataset.TARGETS.Rows.Add(TARGETSRow11)
    End Sub
End Class
