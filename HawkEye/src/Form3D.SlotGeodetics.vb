' Form3D: the reference slot, slot data and the geodetics of projects and slots.
Imports System.Data.SqlClient
Imports Xceed.SmartUI.Controls.TreeView
Partial Public Class Form3D
    ''' <summary>Makes SlotID the project's reference slot (kept as LastDrillingSite), its node bold and the old one regular.</summary>
    Private Sub SetReferenceSlot(ByVal SlotID As Integer, ByVal OldSlotNode As Node, ByVal NewSlotNode As Node)
        ' The slot ID is stored both as the current reference and as LastDrillingSite, so the next
        ' open of this project starts from the same slot.
        CurProject.CurSlotReference = SlotID
        CurProject.LastDrillingSite = SlotID
        ' The structure ID is the second backtick-separated field of the tag of the new slot
        ' node's parent.
        If NewSlotNode IsNot Nothing Then CurProject.LastStructure = CInt(CStr(NewSlotNode.ParentItem.Tag).Split("`"c)(1))
        ' The choice is written to the project's row as well as kept in CurProject.
        ExecuteProjectSql("UPDATE tblProjects SET LastDrillingSite = @p WHERE ProjectID = @f", CurProject.Project_ID, SlotID)
        ' Fonts are swapped only when they exist; either node may be Nothing, and then only the
        ' other one changes.
        If OldSlotNode IsNot Nothing AndAlso NormalTreeviewFont IsNot Nothing Then OldSlotNode.Font = NormalTreeviewFont
        If NewSlotNode IsNot Nothing AndAlso BoldTreeviewFont IsNot Nothing Then NewSlotNode.Font = BoldTreeviewFont
    End Sub

    ''' <summary>The curve's slot: name, latitude, longitude (as DMS), grid easting, northing and convergence; "" when the slot has no geodetics.</summary>
    Private Sub GetSlotData(ByVal Curve As XSurv, ByRef SlotName As String, ByRef Lat As String, ByRef Lon As String, ByRef East As String, ByRef North As String, ByRef Conv As String)
        Dim t As New Dataset_Target.SlotsDataTable
        Call New Dataset_TargetTableAdapters.SlotsTableAdapter().FillBySlot_ID(t, Curve.SlotID)
        ' With no slot row, every ByRef output keeps whatever value the caller passed in.
        If t.Rows.Count = 0 Then Exit Sub
        SlotName = CStr(t.Rows(0)("Slot_Name"))
        ' Without geodetics, only SlotName is set; Lat, Lon, East, North and Conv stay as passed.
        If IsDBNull(t.Rows(0)("GEOMAGNETICS")) OrElse CStr(t.Rows(0)("GEOMAGNETICS")).Trim = "" Then Exit Sub
        ' The string is also split here only so that field 14 can be read below.
        Dim g As New Geo_Hawk.clsGEOProjection, p() As String = CStr(t.Rows(0)("GEOMAGNETICS")).Split("|"c)
        g.InitGeodetics(CStr(t.Rows(0)("GEOMAGNETICS")), My.Settings.MagneticFile, False)
        ' Field 14 equal to 1 gives True to DoGeodeticCalculations; a string with 14 or fewer
        ' fields gives False.
        g.DoGeodeticCalculations(p.Length > 14 AndAlso Val(p(14)) = 1)
        Lat = g.DecimaltoDMS(g.Input_DecLatitude, True) : Lon = g.DecimaltoDMS(g.Input_DecLongitude, False)
        East = Format(g.Grid_Easting_X, "0.00") : North = Format(g.Grid_Northing_Y, "0.00") : Conv = Format(g.Convergence, "0.0000")
    End Sub

    ''' <summary>The geodetics of the project of ProjectNode (tag "PRO`id`..."), else the default ones.</summary>
    Private Function CheckGeoDetics(ByVal ProjectNode As Node) As String
        Dim t As New Dataset_Target.tblProjectsDataTable
        ' The project ID is the second backtick-separated field of the node's tag.
        Call New Dataset_TargetTableAdapters.tblProjectsTableAdapter().FillByProjectID(t, CInt(CStr(ProjectNode.Tag).Split("`"c)(1)))
        If t.Rows.Count > 0 AndAlso Not IsDBNull(t.Rows(0)("GEOMAGNETICS")) AndAlso CStr(t.Rows(0)("GEOMAGNETICS")).Trim <> "" Then Return CStr(t.Rows(0)("GEOMAGNETICS"))
        ' Falls back to the registry default, which is "" when it was never saved.
        Return GetSetting(strAppName, "Form3DSettings", "DefaultGeodetcis", "")
    End Function

    ''' <summary>Puts a position into a geodetic string: 5/6 grid, 7-12 latitude/longitude as degrees, minutes, seconds, 13 convergence.</summary>
    Private Sub UpdateGeoDeticData(ByRef GeoString As String, ByVal Easting As Double, ByVal Northing As Double, ByVal Latitude As Double, ByVal Longitude As Double, ByVal Convergence As Double)
        ' Nothing is treated as an empty string.
        Dim p() As String = If(GeoString, "").Split("|"c)
        ' The string is padded to 35 fields so every index written here exists; longer strings
        ' keep their extra fields.
        If p.Length < 35 Then ReDim Preserve p(34)
        ' Str always writes a period as the decimal point and a leading space before positive
        ' numbers, hence the Trim.
        p(5) = Str(Easting).Trim : p(6) = Str(Northing).Trim : p(13) = Str(Convergence).Trim
        For k As Integer = 0 To 1
            Dim v As Double = If(k = 0, Latitude, Longitude), a As Double = Math.Abs(v)
            ' Rounding once to whole millionths means any carry passes into minutes and degrees
            ' before the split.
            Dim c As Long = Math.Round(a * 3600000000.0)   ' millionths of a second
            ' Example: 0.2575 gives c = 927,000,000, d = 0, m = 15 and s = 27.
            Dim d As Double = c \ 3600000000L, m As Double = c \ 60000000 Mod 60, s As Double = (c Mod 60000000) / 1000000
            ' The sign sits on the degrees, or on the seconds when the degrees are 0, so -0.2575
            ' is written as 0, 15, -27.
            p(7 + 3 * k) = Str(If(v < 0 AndAlso d > 0, -d, d)).Trim
            p(8 + 3 * k) = Str(m).Trim
            p(9 + 3 * k) = Str(If(v < 0 AndAlso d = 0, -s, s)).Trim
        Next
        GeoString = String.Join("|", p)
    End Sub

    ''' <summary>
    ''' The geodetic string of system SystemID (TBKSYSTEM in UTM_HawkEye): 2 system, 3 zone name, 4 unit, 18 projection, 19-20 its datum's ellipsoid, 21-24 and 27-31
    ''' the projection's constants; with UseLatLong the position Lat/Lon, with UseGrid East/North. False when the system is not there.
    ''' </summary>
    Friend Function GetGeoFromDB(ByRef GeoString As String, ByVal SystemID As String, ByVal UseLatLong As Boolean, ByVal Lat As Double, ByVal Lon As Double,
                                  ByVal UseGrid As Boolean, ByVal East As Double, ByVal North As Double, ByVal UseZone As Boolean, ByVal ZoneName As String) As Boolean
        Using con As New SqlConnection(strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath), cmd As New SqlCommand("SELECT * FROM TBKSYSTEM WHERE GEO_SYSTEMID = @id", con)
            ' Nothing is sent as an empty ID.
            cmd.Parameters.AddWithValue("@id", If(SystemID, ""))
            Try
                ' A connection that can't be opened returns False with GeoString unchanged.
                If Not OpenSQL_Connection(con) Then Return False
                Using r As SqlDataReader = cmd.ExecuteReader
                    ' An unknown system also returns False with GeoString unchanged.
                    If Not r.Read Then Return False
                    Dim p() As String = If(GeoString, "").Split("|"c)
                    If p.Length < 35 Then ReDim Preserve p(34)
                    ' f maps DBNull to "" and writes numbers through Str, trimmed.
                    Dim f = Function(c As String) If(IsDBNull(r(c)), "", Str(r(c)).Trim)
                    ' The zone name replaces SYSTEM_NAME only when UseZone is set and a name is
                    ' given.
                    p(1) = CStr(r("GROUP_ID")) : p(2) = SystemID : p(3) = If(UseZone AndAlso ZoneName <> "", ZoneName, CStr(r("SYSTEM_NAME")))
                    p(4) = CStr(r("Linear_Unit")) : p(18) = CStr(r("Projection"))
                    p(21) = f("Lam_Parallel1") : p(22) = f("Lam_Parallel2") : p(23) = f("Lam_LatOrigin") : p(24) = f("Lam_LongOrigin")
                    p(27) = f("TM_OriginLat") : p(28) = f("TM_CentralMeridian") : p(29) = f("False_Easting") : p(30) = f("False_Northing") : p(31) = f("TM_ScaleFactor")
                    ' The datum ID is stored with enclosing parentheses, which are stripped so it
                    ' matches DATUMID.
                    Dim Datum As String = If(IsDBNull(r("Datum")), "", CStr(r("Datum"))).Trim("("c, ")"c)
                    ' The same connection runs the datum query; without multiple active result
                    ' sets, that needs this reader closed first.
                    r.Close()
                    ' 19 and 20, the ellipsoid (1/f and semi-major axis) of the system's datum.
                    Using e As New SqlCommand("SELECT l.FLATTENING, l.MAJOR_R FROM tbkDATUMS d JOIN tbkEllipse l ON l.ELLIPSEID = d.ELLIPSE_MODEL WHERE d.DATUMID = @d", con)
                        e.Parameters.AddWithValue("@d", Datum)
                        Using er As SqlDataReader = e.ExecuteReader
                            ' When the datum or its ellipsoid is not found, fields 19 and 20 keep
                            ' their previous values.
                            If er.Read Then p(19) = Str(er(0)).Trim : p(20) = Str(er(1)).Trim
                        End Using
                    End Using
                    GeoString = String.Join("|", p)
                End Using
            Catch ex As Exception
                LogException(ex, "GetGeoFromDB", SystemID)
                Return False
            End Try
        End Using
        ' The projection is built from the completed string, so it uses the system's constants and
        ' ellipsoid just written.
        Dim g As New Geo_Hawk.clsGEOProjection
        g.InitGeodetics(GeoString, My.Settings.MagneticFile, False)
        ' UseLatLong takes precedence over UseGrid: the given lat/long is projected to grid, or
        ' the given grid is converted back to lat/long.
        If UseLatLong Then
            g.Input_DecLatitude = Lat : g.Input_DecLongitude = Lon : g.DoGeodeticCalculations(True)
        ElseIf UseGrid Then
            g.Grid_Easting_X = East : g.Grid_Northing_Y = North : g.DoGeodeticCalculations(False)
        End If
        ' The computed position is written into fields 5–13; with neither flag set, those fields
        ' keep their values.
        If UseLatLong OrElse UseGrid Then UpdateGeoDeticData(GeoString, g.Grid_Easting_X, g.Grid_Northing_Y, g.Input_DecLatitude, g.Input_DecLongitude, g.Convergence)
        Return True
    End Function

    ''' <summary>Keeps the geodetics and origin chosen in GeoHawk for the open project; blnReload reopens it (units or north reference changed).</summary>
    Private Sub ProcessDataAfterCallGeoHawk(ByVal ProjectNode As Node, ByVal GeoDetics As String, ByVal OriginEasting As Double, ByVal OriginNorthing As Double, ByVal blnReload As Boolean)
        Try
            ' The geodetics and origin are stored on the open project's row, whatever project
            ' ProjectNode shows.
            Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("UPDATE tblProjects SET GEOMAGNETICS = @g, OriginEasting = @e, OriginNorthing = @n WHERE ProjectID = @id", con)
                cmd.Parameters.AddWithValue("@g", GeoDetics)
                cmd.Parameters.AddWithValue("@e", OriginEasting)
                cmd.Parameters.AddWithValue("@n", OriginNorthing)
                cmd.Parameters.AddWithValue("@id", CurProject.Project_ID)
                If OpenSQL_Connection(con) Then cmd.ExecuteNonQuery()
            End Using
            ' The in-memory project is updated so later reads need no reload from the database.
            CurProject.GeoMagnetics = GeoDetics : CurProject.OriginEasting = OriginEasting : CurProject.OriginNorthing = OriginNorthing
            ' The shared Geo object is reinitialised so every later calculation and render uses
            ' the new geodetics.
            Geo.InitGeodetics(GeoDetics, My.Settings.MagneticFile, CalculateTRS)
            ' Reloading goes through ProcessInputFormat with "FieldID|ProjectID"; otherwise the
            ' scene is only rendered again.
            If blnReload Then ProcessInputFormat(2, False, CurProject.FieldID & "|" & CurProject.Project_ID, True) Else RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "ProcessDataAfterCallGeoHawk", GeoDetics)
        End Try
    End Sub

    ''' <summary>Adds the casing size to tbkCASING (ID1 NewID) unless a casing of that size is there.</summary>
    Private Function Check_tbkCasing(ByVal cmdJobID As SqlCommand, ByVal con As SqlConnection, ByVal dreader As SqlDataReader, ByRef strSelect As String, ByRef strInsert As String,
                                     ByVal Size As String, ByVal Weight As Double, ByVal ID As Double, ByVal OD As Double, ByVal NewID As Integer) As Boolean
        ' The texts are handed back through strSelect and strInsert; a row is found by Size alone.
        strSelect = "SELECT COUNT(*) FROM tbkCASING WHERE [Size] = @s"
        strInsert = "INSERT INTO tbkCASING ([ID1],[Size],[Weight],[ID],[OD]) VALUES (@i, @s, @w, @id, @od)"
        ' Size is passed first because AddRowIfMissing checks existence on the first pair only.
        Return AddRowIfMissing(con, strSelect, strInsert, "@s", Size, "@i", NewID, "@w", Weight, "@id", ID, "@od", OD)
    End Function

    ''' <summary>Adds the ellipsoid to tbkEllipse of UTM_HawkEye unless it is there.</summary>
    Private Function Check_tbkEllipseData(ByVal cmdJobID As SqlCommand, ByVal con As SqlConnection, ByVal dreader As SqlDataReader, ByRef strSelect As String, ByRef strInsert As String,
                                          ByVal EllipseID As String, ByVal EllipseName As String, ByVal Major_R As Double, ByVal Flattening As Double, ByVal Eccentricity As Double) As Boolean
        ' Existence is decided by ELLIPSEID alone; a row with the same ID and different values is
        ' left as it is.
        strSelect = "SELECT COUNT(*) FROM tbkEllipse WHERE [ELLIPSEID] = @id"
        strInsert = "INSERT INTO tbkEllipse ([ELLIPSEID],[ELLIPSE_NAME],[MAJOR_R],[FLATTENING],[ECCENTRICITY]) VALUES (@id, @n, @r, @f, @e)"
        Return AddRowIfMissing(con, strSelect, strInsert, "@id", EllipseID, "@n", EllipseName, "@r", Major_R, "@f", Flattening, "@e", Eccentricity)
    End Function

    ''' <summary>Runs Insert when Count finds no row; the values come as name, value pairs. False on a database error.</summary>
    Private Function AddRowIfMissing(ByVal con As SqlConnection, ByVal Count As String, ByVal Insert As String, ByVal ParamArray NameValues() As Object) As Boolean
        Try
            If Not OpenSQL_Connection(con) Then Return False
            Using c As New SqlCommand(Count, con)
                ' Only the first name/value pair is bound to the count query, so it must be the
                ' key that Count uses.
                c.Parameters.AddWithValue(CStr(NameValues(0)), NameValues(1))
                ' A row already there counts as success, so calling again with the same key is
                ' harmless.
                If CInt(c.ExecuteScalar) > 0 Then Return True
            End Using
            Using c As New SqlCommand(Insert, con)
                ' Every pair is bound to the insert; NameValues must hold an even number of items,
                ' in name-then-value order.
                For i As Integer = 0 To NameValues.Length - 1 Step 2
                    c.Parameters.AddWithValue(CStr(NameValues(i)), NameValues(i + 1))
                Next
                c.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            ' The insert text is logged so the failing table can be identified; the caller gets
            ' False.
            LogException(ex, "AddRowIfMissing", Insert)
            Return False
        End Try
    End Function
End Class
