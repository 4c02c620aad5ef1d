' Registers the geodetic lookup rows in the local database file named by
' My.Settings.UTM_HAWKEYEFilePath, and two fixed rows in the casing table. Each Check_ builder
' writes a SELECT keyed on the row's id and a matching INSERT into the ByRef strSelect and
' strInsert, then returns whatever CheckAndAddNewRow reports for that pair.
' CheckAndAddRows_UTMHawkEye first makes sure the file opens, rebuilding it through
' CheckUTM_HawkEye if it does not, and then writes one fixed datum, one group and five transverse
' Mercator zones. AddNewDataToUTM_HawkEye reads four sections of a geodetic text with
' ReadGeoContent and writes them in order: ellipsoid, datum, group, zone. The datum id read in the
' second step becomes the datum of the zone written in the last step, so that order must be kept.
Imports System.Data.SqlClient
Imports Gnostice
Imports Gnostice.Documents
Imports System.IO
Imports Microsoft.VisualBasic.Devices
Imports CommonHawkeyeClasses
Imports Geo_Hawk
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


#Region "check survey data table"


    ''' <summary>
    ''' to check up tbkDatums table
    ''' </summary>
    ''' <param name="cmdJobID"></param>
    ''' <param name="conUTM_HawkEye"></param>
    ''' <param name="dreader"></param>
    ''' <param name="strSelect"></param>
    ''' <param name="strInsert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Check_tbkDatums(ByVal cmdJobID As SqlCommand,
                                     ByVal conUTM_HawkEye As SqlConnection,
                                     ByVal dreader As SqlDataReader,
                                     ByRef strSelect As String,
                                     ByRef strInsert As String,
                                     ByVal DATUMID As String,
                                     ByVal DATUM_NAME As String,
                                     ByVal CALCULATION As String,
                                     ByVal ELLIPSE_MODEL As String,
                                     ByVal x_shift As Double,
                                     ByVal y_shift As Double,
                                     ByVal z_shift As Double,
                                     ByVal x_rotate As Double,
                                     ByVal y_rotate As Double,
                                     ByVal z_rotate As Double, ByVal scale_factor As Double) As Boolean

        ' Single quotes in the id are doubled, so an id such as O'Neil becomes 'O''Neil' inside
        ' the literal; every text value below is escaped the same way.
        strSelect = "SELECT DATUMID FROM [tbkDATUMS] WHERE DATUMID = '" & Replace(DATUMID, "'", "''") & "'"
        ' An empty CALCULATION is filled from the inputs. GRS80 is tested first, ignoring case, so
        ' ELLIPSE_MODEL "grs80" gives HARN even when the id also contains "-MRE". Ellipse "INTL"
        ' with id "XYZ-MRE" or name "XYZ MRE" gives MRE, and anything else gives MOLODENSKY. A
        ' non-empty CALCULATION is used as passed.
        If CALCULATION = "" Then
            If ELLIPSE_MODEL.ToUpper = "GRS80" Then
                CALCULATION = "HARN"
            ElseIf (DATUMID.ToUpper.Contains("-MRE")) OrElse (DATUMID.ToUpper.Contains(" MRE")) OrElse (DATUM_NAME.ToUpper.Contains("-MRE")) OrElse (DATUM_NAME.ToUpper.Contains(" MRE")) Then
                CALCULATION = "MRE"
            Else
                CALCULATION = "MOLODENSKY"
            End If

        End If
        ' The seven numbers fill Field5 to Field11 in this order: x, y, z shift, then x, y, z
        ' rotation, then scale factor. SqlNum formats them, and they go into the statement without
        ' quotes.
        strInsert = "INSERT INTO  tbkDATUMS ([DATUMID],[DATUM_NAME],[CALCULATION],[ELLIPSE_MODEL], Field5, Field6, Field7, Field8, Field9, Field10, Field11) Values " &
        "('" & Replace(DATUMID, "'", "''") & "', '" & Replace(DATUM_NAME, "'", "''") & "', " &
                                "'" & Replace(CALCULATION, "'", "''") & "', '" & Replace(ELLIPSE_MODEL, "'", "''") & "', " & SqlNum(x_shift) & ", " & SqlNum(y_shift) & ", " & SqlNum(z_shift) & ", " &
                                "" & SqlNum(x_rotate) & ", " & SqlNum(y_rotate) & ", " & SqlNum(z_rotate) & ", " & SqlNum(scale_factor) & ")"
        ' strSelect and strInsert are ByRef, so after the call the caller still holds the last
        ' statements built here.
        Return CheckAndAddNewRow(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert)

    End Function


    ''' <summary>
    ''' check [TBKGROUP] table
    ''' </summary>
    ''' <param name="cmdJobID"></param>
    ''' <param name="conUTM_HawkEye"></param>
    ''' <param name="dreader"></param>
    ''' <param name="strSelect"></param>
    ''' <param name="strInsert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Check_tbkGroup(ByVal cmdJobID As SqlCommand,
                                    ByVal conUTM_HawkEye As SqlConnection,
                                    ByVal dreader As SqlDataReader,
                                    ByRef strSelect As String,
                                    ByRef strInsert As String,
                                    ByVal GroupID As String,
                                    ByVal Group_Name As String,
                                    ByVal Datum As String,
                                    ByVal Projection As String) As Boolean

        ' The group row is keyed on GroupID alone; Group_Name, Datum and Projection are only
        ' written as part of the INSERT.
        strSelect = "SELECT [GroupID] FROM [TBKGROUP] WHERE [GroupID] = '" & Replace(GroupID, "'", "''") & "'"

        ' Datum is stored exactly as passed; both callers in this class wrap a datum id in
        ' parentheses, for example "(MARCO_GEOCENTRICO_NACIONAL_DE_REFERENCIA)", or pass "ANY".
        strInsert = "INSERT INTO  [TBKGROUP] ([GroupID],[Group_Name],[Datum],[Projection]) Values " &
                    "('" & Replace(GroupID, "'", "''") & "', '" & Replace(Group_Name, "'", "''") & "', '" & Replace(Datum, "'", "''") & "', '" & Replace(Projection, "'", "''") & "')"

        Return CheckAndAddNewRow(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert)

    End Function


    ''' <summary>
    ''' check UTM_HawkEye
    ''' </summary>
    ''' <param name="cmdJobID"></param>
    ''' <param name="conUTM_HawkEye"></param>
    ''' <param name="dreader"></param>
    ''' <param name="strSelect"></param>
    ''' <param name="strInsert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Check_tbkSystem(ByVal cmdJobID As SqlCommand,
                                     ByVal conUTM_HawkEye As SqlConnection,
                                     ByVal dreader As SqlDataReader,
                                     ByRef strSelect As String,
                                     ByRef strInsert As String,
                                     ByVal GEO_SYSTEMID As String,
                                     ByVal SYSTEM_NAME As String,
                                     ByVal Datum As String,
                                     ByVal strUnit As String,
                                     ByVal Projection As String,
                                     ByVal TM_CentralMeridian As Double,
                                     ByVal TM_OriginLat As Double,
                                     ByVal TM_ScaleFactor As Double,
                                     ByVal Lam_Parallel1 As Double,
                                     ByVal Lam_Parallel2 As Double,
                                     ByVal Lam_LatOrigin As Double,
                                     ByVal Lam_LongOrigin As Double,
                                     ByVal False_Easting As Double,
                                     ByVal False_Northing As Double,
                                     ByVal GROUP_ID As String) As Boolean

        ' The system row is keyed on GEO_SYSTEMID only, so a second call with the same id and
        ' different parameters builds the same SELECT.
        strSelect = "SELECT GEO_SYSTEMID FROM [TBKSYSTEM] WHERE [GEO_SYSTEMID] = '" & Replace(GEO_SYSTEMID, "'", "''") & "'"

        ' Values follow the column list one for one. The TM and Lambert parameters are all written
        ' for every row, and the projection family that does not apply is passed as zero by the
        ' callers here.
        strInsert = "INSERT INTO [TBKSYSTEM] " &
                    "([GEO_SYSTEMID],[SYSTEM_NAME],[Datum],[Linear_Unit]," &
                    "[Projection],[TM_CentralMeridian],[TM_OriginLat],[TM_ScaleFactor]," &
                    "[Lam_Parallel1],[Lam_Parallel2],[Lam_LatOrigin],[Lam_LongOrigin]," &
                    "[False_Easting],[False_Northing],[GROUP_ID]) " &
                     "Values ('" & Replace(GEO_SYSTEMID, "'", "''") & "', '" & Replace(SYSTEM_NAME, "'", "''") & "', '" & Replace(Datum, "'", "''") & "', '" & Replace(strUnit, "'", "''") & "', '" & Replace(Projection, "'", "''") & "', " & SqlNum(TM_CentralMeridian) & ", " & SqlNum(TM_OriginLat) & ", " & SqlNum(TM_ScaleFactor) & ", " &
                         "" & SqlNum(Lam_Parallel1) & ", " & SqlNum(Lam_Parallel2) & ", " & SqlNum(Lam_LatOrigin) & ", " & SqlNum(Lam_LongOrigin) & ", " & SqlNum(False_Easting) & ", " &
                         "" & SqlNum(False_Northing) & ", '" & Replace(GROUP_ID, "'", "''") & "')"

        Return CheckAndAddNewRow(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert)

    End Function


    ''' <summary>
    ''' Opens the database file once to see whether it is usable. If the open fails, the database is
    ''' detached, or the sqlservr process is ended when detaching fails, then the data file and its
    ''' log are deleted and CheckUTM_HawkEye is called. Example: C:\Data\UTM.mdf also removes
    ''' C:\Data\UTM_log.ldf.
    ''' </summary>
    Private Sub TestConnectionToUTM_HawkEye(ByVal DriveName As String)
        Dim UTM_HawkEyeFilePath As String = My.Settings.UTM_HAWKEYEFilePath

        ' strSQLLocalDB is a connection-string prefix that the file path is appended to.
        Dim conUTM_HawkEye = New SqlConnection(strSQLLocalDB & UTM_HawkEyeFilePath)
        Try
            Dim blnOpen As Boolean
            ' A False result, rather than an exception, is what triggers the rebuild.
            blnOpen = OpenSQL_Connection(conUTM_HawkEye)
            If blnOpen = False Then
                'try to detachdatabase and delete mdf file
                If Not DetachDatabase(UTM_HawkEyeFilePath) Then
                    KillProcess("sqlservr")
                End If

                File.Delete(UTM_HawkEyeFilePath)
                File.Delete(UTM_HawkEyeFilePath.Replace(".mdf", "_log.ldf"))
                CheckUTM_HawkEye()
                ' Exit Sub still runs the Finally block, so the connection is released on the
                ' rebuild path too.
                Exit Sub
            End If
        Catch objException As SqlException
            ' Only SqlException is caught here; other exceptions, such as those from File.Delete,
            ' leave the method after Finally has run.
            If DebugMode Then MessageBox.Show(objException.Message & vbCrLf & objException.StackTrace, "TestConnectionToUTM_HawkEye")
        Finally
            ' Finally closes and disposes the connection on every path through the Try.
            CloseSQL_Connection(conUTM_HawkEye)
            conUTM_HawkEye.Dispose()
            conUTM_HawkEye = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same open-or-rebuild step as TestConnectionToUTM_HawkEye, then writes the fixed
    ''' rows. The datum is written first because the group and zone rows refer to it by its
    ''' parenthesised id.
    ''' </summary>
    Private Sub CheckAndAddRows_UTMHawkEye(ByVal DriveName As String)
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim cmdJobID As SqlCommand = Nothing
        Dim dreader As SqlDataReader = Nothing

        Dim UTM_HawkEyeFilePath As String = My.Settings.UTM_HAWKEYEFilePath
        Dim conUTM_HawkEye = New SqlConnection(strSQLLocalDB & UTM_HawkEyeFilePath)
        Try
            Dim blnOpen As Boolean
            blnOpen = OpenSQL_Connection(conUTM_HawkEye)
            If blnOpen = False Then
                'try to detachdatabase and delete mdf file
                If Not DetachDatabase(UTM_HawkEyeFilePath) Then
                    KillProcess("sqlservr")
                End If

                File.Delete(UTM_HawkEyeFilePath)
                File.Delete(UTM_HawkEyeFilePath.Replace(".mdf", "_log.ldf"))
                CheckUTM_HawkEye()
            End If
        Catch objException As SqlException
            ' This Try has no Finally, so the connection is closed and disposed here before
            ' leaving.
            LogException(objException, "", "")
            If DebugMode Then MessageBox.Show(objException.Message & vbCrLf & objException.StackTrace, "CheckAndAddRows_UTMHawkEye")
            CloseSQL_Connection(conUTM_HawkEye)
            conUTM_HawkEye.Dispose()
            Exit Sub
        End Try

        ' Seeding stops after an SqlException in the open-or-recreate step, since that
        ' exception is logged and the connection released.
        Dim blnInserted As Boolean

        ' Each Check call overwrites blnInserted, so a False from one call does not stop the later
        ' calls; only an exception ends the sequence, at the Catch below.
        Try

            'insert Marco Geocentrico Nacional de Referencia
            Dim GroupID As String
            Dim Group_Name As String
            Dim Datum As String
            Dim strProjection As String

            'insert UTM_Hawkeye Datum data
            Dim DATUMID As String = "MARCO_GEOCENTRICO_NACIONAL_DE_REFERENCIA"
            Dim DATUM_NAME As String = "Marco Geocentrico Nacional de Referencia"
            Dim CALCULATION As String = ""
            Dim ELLIPSE_MODEL As String = "GRS80"
            Dim x_shift As Double = Nothing
            Dim y_shift As Double = Nothing
            Dim z_shift As Double = Nothing
            Dim x_rotate As Double = Nothing
            Dim y_rotate As Double = Nothing
            Dim z_rotate As Double = Nothing
            Dim scale_factor As Double = Nothing
            blnInserted = Check_tbkDatums(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                          DATUMID, DATUM_NAME, CALCULATION, ELLIPSE_MODEL, x_shift, y_shift, z_shift,
                                          x_rotate, y_rotate, z_rotate, scale_factor)
            'insert UTM_Hawkeye GROUP data
            GroupID = "MAGNA-SIRGAS"
            Group_Name = "Magna-Sirgas"
            Datum = "MARCO_GEOCENTRICO_NACIONAL_DE_REFERENCIA"
            strProjection = "ANY"
            blnInserted = Check_tbkGroup(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                         GroupID, Group_Name, "(" & Datum & ")", strProjection)
            '***************************************************************************************************************


            Dim SYSTEM_NAME As String
            Dim strDatum As String
            Dim strUnit As String = "METERS"
            Dim strProjection2 As String
            Dim Lam_Parallel2 As Double = Nothing
            Dim Lam_Parallel1 As Double = Nothing
            Dim Lam_LatOrigin As Double = Nothing
            Dim Lam_LongOrigin As Double = Nothing
            Dim False_Easting As Double = Nothing
            Dim False_Northing As Double = Nothing
            Dim GEO_SYSTEMID As String
            Dim ZONE_NAME As String

            SYSTEM_NAME = "Magna-Sirgas"
            strDatum = "(" & Datum & ")"
            'insert UTM_Hawkeye SYSTEM data
            GEO_SYSTEMID = "ColombiaEastZone"
            ZONE_NAME = "Colombia East Zone"
            strProjection2 = "TM" ' (TM (Sweden), LAMBERT, STEREOGRAPHIC70)
            ' All five zones share this origin latitude, scale factor 1.0 and false easting and
            ' northing of 1,000,000. Only the central meridian differs, in 3-degree steps from
            ' -68.0775… through -71, -74 and -77 to -80.0775….
            Dim TM_OriginLat As Double = 4.596200416666666
            Dim TM_ScaleFactor As Double = 1.0
            False_Easting = 1000000.0
            False_Northing = 1000000.0
            ' The ids and names are passed as literals equal to GEO_SYSTEMID and ZONE_NAME.
            ' SYSTEM_NAME ("Magna-Sirgas") goes into the GROUP_ID parameter. The four Lambert
            ' values are 0.
            blnInserted = Check_tbkSystem(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                                                                    "ColombiaEastZone", "Colombia East Zone",
                                                                                    strDatum, strUnit, strProjection2, -68.07750791666666,
                                                                                    TM_OriginLat, TM_ScaleFactor, Lam_Parallel1, Lam_Parallel2, Lam_LatOrigin, Lam_LongOrigin, False_Easting, False_Northing, SYSTEM_NAME)

            blnInserted = Check_tbkSystem(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                                                                   "ColombiaEastCentralZone", "Colombia East Central Zone",
                                                                                   strDatum, strUnit, strProjection2, -71.07750791666666,
                                                                                   TM_OriginLat, TM_ScaleFactor, Lam_Parallel1, Lam_Parallel2, Lam_LatOrigin, Lam_LongOrigin, False_Easting, False_Northing, SYSTEM_NAME)

            blnInserted = Check_tbkSystem(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                         "ColombiaBogotaZone", "Colombia Bogota Zone",
                                         strDatum, strUnit, strProjection2, -74.07750791666666,
                                         TM_OriginLat, TM_ScaleFactor, Lam_Parallel1, Lam_Parallel2, Lam_LatOrigin, Lam_LongOrigin, False_Easting, False_Northing, SYSTEM_NAME)

            blnInserted = Check_tbkSystem(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                                                                   "ColombiaWestZone", "Colombia West Zone",
                                                                                   strDatum, strUnit, strProjection2, -77.07750791666666,
                                                                                   TM_OriginLat, TM_ScaleFactor, Lam_Parallel1, Lam_Parallel2, Lam_LatOrigin, Lam_LongOrigin, False_Easting, False_Northing, SYSTEM_NAME)

            blnInserted = Check_tbkSystem(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                       "ColombiaFarWestZone", "Colombia Far West Zone",
                                       strDatum, strUnit, strProjection2, -80.07750791666666,
                                       TM_OriginLat, TM_ScaleFactor, Lam_Parallel1, Lam_Parallel2, Lam_LatOrigin, Lam_LongOrigin, False_Easting, False_Northing, SYSTEM_NAME)

        Catch ex As Exception
            ' Any exception is logged and shown only in debug mode; Finally then releases the
            ' connection.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckAndAddRows_UTMHawkEye")
        Finally
            CloseSQL_Connection(conUTM_HawkEye)
            conUTM_HawkEye.Dispose()
            conUTM_HawkEye = Nothing
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Returns False as soon as a section's write reports False, when the zone's projection code is
    ''' not supported, or when any exception is thrown. It returns True when every section that
    ''' passed its guard was written, including when none did.
    ''' </summary>
    Private Function AddNewDataToUTM_HawkEye(ByVal strEDM_Geo As String) As Boolean
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim cmdJobID As SqlCommand = Nothing
        Dim dreader As SqlDataReader = Nothing
        Dim UTM_HawkEyeFilePath As String = My.Settings.UTM_HAWKEYEFilePath
        Dim conUTM_HawkEye = New SqlConnection(strSQLLocalDB & UTM_HawkEyeFilePath)
        Dim Datum_Description As String = ""
        Dim blnResult As Boolean = False
        Try

            Dim strArray(,) As String = Nothing
            ' Judging by how the loops read it, ReadGeoContent leaves field names in row 0 and
            ' values in row 1 of strArray, one column per field.
            Call ReadGeoContent(strEDM_Geo, "CD_GEO_ELLIPSOID", strArray)
            ' A section is processed only when it has at least two columns and the first two field
            ' names are non-empty; otherwise the section is skipped without failing.
            If strArray.GetUpperBound(1) > 0 AndAlso strArray(0, 0) <> "" AndAlso strArray(0, 1) <> "" Then
                Dim Ellipse_Id As String = ""
                Dim Ellipse_Name As String = ""
                Dim Major_R As Double = Nothing
                Dim Eccentricity As Double = Nothing

                ' Field names are matched exactly, including case. Unknown names are ignored, and
                ' a repeated name overwrites the earlier value.
                For i As Integer = 0 To strArray.GetUpperBound(1)
                    Select Case strArray(0, i)
                        Case "geo_ellipsoid_id"
                            Ellipse_Id = strArray(1, i)
                        Case "name"
                            Ellipse_Name = (strArray(1, i))
                        Case "semi_major"
                            ' A non-numeric value becomes 0; a numeric string such as "6378137"
                            ' converts to 6378137.0 when it is assigned to the Double.
                            Major_R = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "first_eccentricity"
                            Eccentricity = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                    End Select
                Next

                ' Flattening is passed as Nothing, that is 0; the ellipsoid is given by semi-major
                ' axis and eccentricity instead.
                blnResult = Check_tbkEllipseData(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert, Ellipse_Id, Ellipse_Name, Major_R, Nothing, Eccentricity)
                ' Returning from inside Try still runs Finally, so the connection is closed on
                ' every early exit.
                If blnResult = False Then Return False
            End If

            'insert [tbkDATUMS]
            strArray = New String(1, 100) {}
            blnResult = False
            Call ReadGeoContent(strEDM_Geo, "CD_GEO_DATUM", strArray)
            If strArray.GetUpperBound(1) > 0 AndAlso strArray(0, 0) <> "" AndAlso strArray(0, 1) <> "" Then
                Dim DATUMID As String = ""
                Dim DATUM_NAME As String = ""
                Dim ELLIPSE_MODEL As String = ""
                Dim x_shift As Double = Nothing
                Dim y_shift As Double = Nothing
                Dim z_shift As Double = Nothing
                Dim x_rotate As Double = Nothing
                Dim y_rotate As Double = Nothing
                Dim z_rotate As Double = Nothing
                Dim scale_factor As Double = Nothing

                For i As Integer = 0 To strArray.GetUpperBound(1)
                    Select Case strArray(0, i)
                        Case "geo_datum_id"
                            DATUMID = strArray(1, i)
                            ' Kept outside the If so that the zone step later can use this datum
                            ' id as "(id)".
                            Datum_Description = strArray(1, i)
                        Case "datum_name"
                            DATUM_NAME = strArray(1, i)
                        Case "geo_ellipsoid_id"
                            ELLIPSE_MODEL = strArray(1, i)
                        Case "x_shift"
                            x_shift = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "y_shift"
                            y_shift = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "z_shift"
                            z_shift = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "x_rotate"
                            x_rotate = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "y_rotate"
                            y_rotate = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "z_rotate"
                            z_rotate = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "scale_factor"
                            scale_factor = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                    End Select
                Next

                ' CALCULATION is passed empty, so Check_tbkDatums chooses it. ELLIPSE_MODEL here
                ' holds the ellipsoid id, so HARN is chosen only when that id is GRS80, ignoring
                ' case.
                blnResult = Check_tbkDatums(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                          DATUMID, DATUM_NAME, "", ELLIPSE_MODEL, x_shift, y_shift, z_shift,
                                          x_rotate, y_rotate, z_rotate, scale_factor)

                If blnResult = False Then Return False
            End If

            strArray = New String(1, 100) {}
            blnResult = False
            Call ReadGeoContent(strEDM_Geo, "CD_GEO_SYSTEM", strArray)
            If strArray.GetUpperBound(1) > 0 AndAlso strArray(0, 0) <> "" AndAlso strArray(0, 1) <> "" Then
                Dim GroupID As String = ""
                Dim Datum As String = ""
                Dim Group_Name As String = ""
                For i As Integer = 0 To strArray.GetUpperBound(1)
                    Select Case strArray(0, i)
                        Case "geo_system_id"
                            GroupID = strArray(1, i)
                        Case "geo_datum_id"
                            Datum = (strArray(1, i))
                        Case "geo_system_name"
                            Group_Name = (strArray(1, i))
                    End Select
                Next
                ' An empty datum id is stored as ANY, otherwise as "(id)"; for example "WGS84"
                ' becomes "(WGS84)". The projection is always ANY.
                blnResult = Check_tbkGroup(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                         GroupID, Group_Name, IIf(Datum = "", "ANY", "(" & Datum & ")"), "ANY")
                If blnResult = False Then Return False
            End If

            Dim strProjection2 As String = ""
            Dim SYSTEM_NAME As String = ""
            strArray = New String(1, 100) {}
            blnResult = False
            Call ReadGeoContent(strEDM_Geo, "CD_GEO_ZONE", strArray)

            If strArray.GetUpperBound(1) > 0 AndAlso strArray(0, 0) <> "" AndAlso strArray(0, 1) <> "" Then
                Dim GEO_SYSTEMID As String = ""
                Dim GEO_ZONEID As String = ""
                Dim TM_CentralMeridian As Double = Nothing
                Dim TM_OriginLat As Double = Nothing
                Dim TM_ScaleFactor As Double = Nothing
                Dim Lam_Parallel1 As Double = Nothing
                Dim Lam_Parallel2 As Double = Nothing
                Dim False_Easting As Double = Nothing
                Dim False_Northing As Double = Nothing
                ' Starts at -1, so a zone without proj_type falls to Case Else and is rejected. A
                ' non-numeric proj_type becomes 0 and is treated as TM.
                Dim Projection As Double = -1

                For i As Integer = 0 To strArray.GetUpperBound(1)
                    Select Case strArray(0, i)
                        Case "geo_system_id"
                            GEO_SYSTEMID = strArray(1, i)
                        Case "geo_zone_id"
                            GEO_ZONEID = strArray(1, i)
                        Case "zone_name"
                            SYSTEM_NAME = strArray(1, i)
                        Case "lat_origin"
                            TM_OriginLat = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "lon_origin"
                            TM_CentralMeridian = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "standard_lat0"
                            ' standard_lat0 fills Lam_Parallel2 and standard_lat1 fills
                            ' Lam_Parallel1.
                            Lam_Parallel2 = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "standard_lat1"
                            Lam_Parallel1 = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "scale_factor"
                            TM_ScaleFactor = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "false_easting"
                            False_Easting = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))
                        Case "false_northing"
                            False_Northing = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))

                        Case "proj_type"
                            Projection = IIf(Not IsNumeric(strArray(1, i)), 0, strArray(1, i))

                    End Select
                Next
                strProjection2 = ""
                ' Only codes 0, 4 and 29 are accepted, for example proj_type "4" gives LAMBERT;
                ' any other code shows a message and returns False before the zone is written.
                Select Case Projection
                    Case 0
                        strProjection2 = "TM"
                    Case 4
                        strProjection2 = "LAMBERT"
                    Case 29
                        strProjection2 = "STEREOGRAPHIC70"
                    Case Else
                        MessageBox.Show("The geodetic projection of this project is not supported by HawkEye, please contact BRATAFEN.")
                        Return False
                End Select

                ' The zone id becomes GEO_SYSTEMID and zone_name becomes SYSTEM_NAME. lat_origin
                ' and lon_origin are written to both the TM and the Lambert origin columns. The
                ' zone's geo_system_id becomes GROUP_ID, which matches the group id written from
                ' CD_GEO_SYSTEM. If the datum section was skipped, the datum is written as "()".
                blnResult = Check_tbkSystem(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                                                                        GEO_ZONEID, SYSTEM_NAME, "(" & Datum_Description & ")",
                                                                                       "METERS", strProjection2, TM_CentralMeridian, TM_OriginLat, TM_ScaleFactor, Lam_Parallel1, Lam_Parallel2, TM_OriginLat, TM_CentralMeridian, False_Easting, False_Northing, GEO_SYSTEMID)
                If blnResult = False Then Return False
            End If
            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "AddNewDataToUTM_HawkEye")
            Return False
        Finally
            CloseSQL_Connection(conUTM_HawkEye)
            conUTM_HawkEye.Dispose()
            conUTM_HawkEye = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one fixed ellipsoid row through Check_tbkEllipseData. The connection is created here
    ''' and passed as it is, without being opened by this method.
    ''' </summary>
    Public Sub CheckDataForGeodetics()
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim cmdJobID As SqlCommand = Nothing
        Dim dreader As SqlDataReader = Nothing

        Dim UTM_HawkEyeFilePath As String = My.Settings.UTM_HAWKEYEFilePath
        Dim conUTM_HawkEye = New SqlConnection(strSQLLocalDB & UTM_HawkEyeFilePath)
        Dim blnInserted As Boolean
        'insert [tbkEllipse]
        Dim Ellipse_Id As String = ""
        Dim Ellipse_Name As String = ""
        Dim Major_R As Double = Nothing
        Dim Flattening As Double = Nothing
        Dim Eccentricity As Double = Nothing
        Ellipse_Id = "CLARKE 1880 BENOIT"
        Ellipse_Name = "Clarke 1880 Benoit"
        Major_R = 6378300.789
        ' Unlike the ellipsoid rows from AddNewDataToUTM_HawkEye, this row gives Flattening and
        ' leaves Eccentricity at 0.
        Flattening = 293.466315539
        Eccentricity = Nothing
        blnInserted = Check_tbkEllipseData(cmdJobID, conUTM_HawkEye, dreader, strSelect, strInsert,
                                       Ellipse_Id, Ellipse_Name, Major_R, Flattening, Eccentricity)
        If blnInserted Then

        End If
    End Sub

    ''' <summary>
    ''' Adds two casing rows to the database named by ConnectString, which is not the geodetic file.
    ''' Any exception is only logged.
    ''' </summary>
    Public Sub CheckDataFortbkCasing()
        Dim strSelect As String
        Dim strInsert As String
        Try


            strSelect = ""
            strInsert = ""
            Dim cmdJobID As SqlCommand = Nothing

            ' Using disposes the connection even when a Check_tbkCasing call throws.
            Using objConnection = New SqlConnection(ConnectString)
                Dim dreader As SqlDataReader = Nothing
                ' The new id is the current maximum plus one, and the maximum is read again before
                ' the second row. Example: with a maximum of 12, the first row gets 13; if it was
                ' added the second gets 14, otherwise 13 again.
                Dim Current_ID As Integer = GetMaxID1()
                ' The text size and the last number state the same diameter: "8 3/4" is 8.75 and
                ' "9 7/8" below is 9.875.
                Dim blnInserted As Boolean = Check_tbkCasing(cmdJobID, objConnection, dreader, strSelect, strInsert,
                                                 "8 3/4", 49.7, 7.636, 8.75, Current_ID + 1)

                Current_ID = GetMaxID1()
                blnInserted = Check_tbkCasing(cmdJobID, objConnection, dreader, strSelect, strInsert,
                                                 "9 7/8", 62.8, 8.625, 9.875, Current_ID + 1)

            End Using

        Catch ex As Exception
            LogException(ex, "", "")
        End Try


    End Sub
End Class
