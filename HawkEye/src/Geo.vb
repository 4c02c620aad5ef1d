Option Explicit On
Imports System.IO

Namespace Global.Geo_Hawk

    ''' <summary>
    ''' Map projection of a project: grid coordinates from latitude/longitude and back, grid
    ''' convergence, linear units, and the magnetic field from a spherical harmonic model file.
    ''' The settings come as the project's geodetic string, "|"-separated (see InitGeodetics).
    ''' Transverse Mercator (UTM when a zone is given) and Lambert conformal conic are computed.
    ''' </summary>
    Public Class clsGEOProjection
        Private Const DTR As Double = Math.PI / 180
        Private A As Double = 6378137, F As Double = 1 / 298.257223563
        Private Lambert As Boolean
        Private Lat0, Lon0, K0, FE, FN, Par1, Par2 As Double

        Public Property Grid_Easting_X As Double
        Public Property Grid_Northing_Y As Double
        Public Property Input_DecLatitude As Double
        Public Property Input_DecLongitude As Double
        ''' <summary>Grid convergence in degrees: grid azimuth = true azimuth - convergence.</summary>
        Public Property Convergence As Double
        Public Property Output_LinearUnit As String = "METERS"
        ''' <summary>Output units per metre (3.2808333 for US survey feet).</summary>
        Public Property Output_LinearConversion As Double = 1
        Public Property InputUnitFromUser As String = "METERS"
        ''' <summary>Output units per unit of the user's input (GetConversion sets it).</summary>
        Public Property InternalConversion As Double = 1
        Public Property UsingUserInput As Boolean
        Public Property MapX As Double
        Public Property MapY As Double
        Public Property ProjectReference As Boolean
        Public Property UTM_HawkEyeConnectionString As String = ""
        Public Property strMagneticsFile As String = ""
        Public Property IsSearchState As Boolean
        Public Property strBGGM As String = ""
        Public Property strHDGM As String = ""
        Public Property blnCreateLeaseLine As Boolean
        Public Property strSectionKey As String = ""
        Public Property arrGridLeaseLine As String()
        Public Property Proj_Group As String = ""
        Public Property Proj_System As String = ""
        ''' <summary>The ellipsoid of the projection, as "a=..., 1/f=...".</summary>
        Public ReadOnly Property DatumID As String
            Get
                Return "a=" & A & ", 1/f=" & Format(1 / F, "0.000000000")
            End Get
        End Property

        ''' <summary>Metres in one unit of the given name.</summary>
        Public Shared Function MetresPerUnit(ByVal Unit As String) As Double
            Select Case UCase(Trim(Unit))
                Case "USFEET", "US FEET", "USFT", "FTUS" : Return 1200 / 3937
                Case "FEET", "FT", "INTFEET" : Return 0.3048
                Case Else : Return 1
            End Select
        End Function

        Public Sub GetConversion(ByVal OutputUnit As String, ByVal InputUnit As String)
            InternalConversion = MetresPerUnit(InputUnit) / MetresPerUnit(OutputUnit)
        End Sub

        ''' <summary>
        ''' Reads the geodetic string: 2 system, 3 zone, 4 the system's unit, 5/6 grid X/Y, 7-12 latitude and
        ''' longitude in degrees, minutes, seconds, 13 convergence, 14 latitude-or-grid flag,
        ''' 18 projection, 19 flattening (1/f), 20 semi-major axis, 21/22 standard parallels,
        ''' 23/24 origin latitude/longitude, 26 output conversion, 27 UTM latitude of origin,
        ''' 28 central meridian, 29/30 false easting/northing (in the system's unit), 31 scale factor, 32 user input flag,
        ''' 33/34 map X/Y. CalculateTRS tells whether a township/range/section key is asked for. The user's
        ''' unit (InputUnitFromUser, the project's) is kept.
        ''' </summary>
        Public Sub InitGeodetics(ByVal GeoString As String, ByVal MagneticsFile As String, ByRef CalculateTRS As Boolean)
            strMagneticsFile = MagneticsFile
            Dim p() As String = If(GeoString, "").Split("|"c)
            ReDim Preserve p(Math.Max(34, p.Length - 1))
            Dim num = Function(i As Integer, d As Double) If(IsNumeric(p(i)), CDbl(p(i)), d)
            If num(20, 0) > 0 Then A = num(20, 0)
            If num(19, 0) > 1 Then F = 1 / num(19, 0)
            Proj_Group = p(1) : Proj_System = Trim(p(2) & " " & p(3))
            Dim proj As String = UCase(p(18) & " " & p(2))
            Lambert = proj.Contains("LAMBERT") OrElse proj.Contains("LCC")
            If Lambert Then
                Par1 = num(21, 0) : Par2 = num(22, 0) : Lat0 = num(23, 0) : Lon0 = num(24, 0) : K0 = 1
            Else
                Dim zone As Double = num(3, 0)
                Lat0 = num(27, 0)
                Lon0 = If(p(28) = "" AndAlso zone >= 1 AndAlso zone <= 60, zone * 6 - 183, num(28, 0))
                K0 = num(31, If(zone >= 1, 0.9996, 1))
            End If
            ' A false easting/northing given is in the system's unit (4); the defaults are metres.
            Dim u As Double = MetresPerUnit(p(4))
            FE = If(IsNumeric(p(29)), num(29, 0) * u, If(Not Lambert AndAlso num(3, 0) >= 1, 500000, 0))
            FN = If(IsNumeric(p(30)), num(30, 0) * u, If(UCase(p(3)).EndsWith("S"), 10000000, 0))
            ' The seconds may carry the hemisphere, as the template's "00N" and "0W": south and west are negative.
            Dim dms = Function(i As Integer)
                          Dim sec As String = Trim(p(i + 2)), h As String = UCase(Right(sec, 1))
                          If h <> "" AndAlso "NSEW".Contains(h) Then sec = sec.Substring(0, sec.Length - 1)
                          Dim v As Double = DMStoDecimal(num(i, 0), num(i + 1, 0), If(IsNumeric(sec), CDbl(sec), 0))
                          Return If(h = "S" OrElse h = "W", -Math.Abs(v), v)
                      End Function
            If num(14, 0) = 1 Then
                Input_DecLatitude = dms(7)
                Input_DecLongitude = dms(10)
            Else
                Grid_Easting_X = num(5, 0) : Grid_Northing_Y = num(6, 0)
            End If
            If p(32) <> "" Then UsingUserInput = CBool(p(32))
            MapX = num(33, 0) : MapY = num(34, 0)
            CalculateTRS = proj.Contains("TRS")
            GetConversion(Output_LinearUnit, InputUnitFromUser)
        End Sub

        ''' <summary>
        ''' Reads the string (InitGeodetics) and computes the grid coordinates (East, North) of the
        ''' given latitude/longitude. A zone name "UTM Zone 15N" sets the projection.
        ''' </summary>
        Public Sub GetGeoDeticsInfo(ByVal GeoString As String, ByVal MagneticsFile As String, ByVal Latitude As Double, ByVal Longitude As Double,
                                    ByRef CalculateTRS As Boolean, ByVal SPCS_ID As Integer, ByRef East As Double, ByRef North As Double, ByVal ZoneName As String)
            InitGeodetics(GeoString, MagneticsFile, CalculateTRS)
            Dim m = System.Text.RegularExpressions.Regex.Match(If(ZoneName, ""), "(?i)utm\s*zone\s*(\d+)\s*([NS]?)")
            If m.Success Then
                Lambert = False : Lat0 = 0 : K0 = 0.9996 : FE = 500000
                Lon0 = CInt(m.Groups(1).Value) * 6 - 183
                FN = If(UCase(m.Groups(2).Value) = "S", 10000000, 0)
            End If
            Input_DecLatitude = Latitude : Input_DecLongitude = Longitude
            DoGeodeticCalculations(True)
            East = Grid_Easting_X : North = Grid_Northing_Y
        End Sub

        ''' <summary>
        ''' From latitude/longitude (blnFromLatLong) the grid coordinates, else from the grid
        ''' coordinates the latitude/longitude; the convergence either way. Grid values are in the
        ''' output unit.
        ''' </summary>
        Public Sub DoGeodeticCalculations(ByVal blnFromLatLong As Boolean)
            If blnFromLatLong Then
                Dim x, y As Double
                ToGrid(Input_DecLatitude, Input_DecLongitude, x, y)
                Grid_Easting_X = x * Output_LinearConversion
                Grid_Northing_Y = y * Output_LinearConversion
            Else
                Dim lat, lon As Double
                ToGeographic(Grid_Easting_X / Output_LinearConversion, Grid_Northing_Y / Output_LinearConversion, lat, lon)
                Input_DecLatitude = lat : Input_DecLongitude = lon
            End If
            Convergence = GridConvergence(Input_DecLatitude, Input_DecLongitude)
        End Sub

        Private Function Ecc2() As Double
            Return F * (2 - F)
        End Function

        ''' <summary>Meridian arc from the equator to latitude Phi (radians), in metres.</summary>
        Private Function MeridianArc(ByVal Phi As Double) As Double
            Dim e2 As Double = Ecc2(), e4 As Double = e2 * e2, e6 As Double = e4 * e2
            Return A * ((1 - e2 / 4 - 3 * e4 / 64 - 5 * e6 / 256) * Phi - (3 * e2 / 8 + 3 * e4 / 32 + 45 * e6 / 1024) * Math.Sin(2 * Phi) +
                        (15 * e4 / 256 + 45 * e6 / 1024) * Math.Sin(4 * Phi) - 35 * e6 / 3072 * Math.Sin(6 * Phi))
        End Function

        Private Function IsoLatT(ByVal Phi As Double) As Double
            Dim e As Double = Math.Sqrt(Ecc2())
            Return Math.Tan(Math.PI / 4 - Phi / 2) / Math.Pow((1 - e * Math.Sin(Phi)) / (1 + e * Math.Sin(Phi)), e / 2)
        End Function

        Private Sub LambertConstants(ByRef n As Double, ByRef bigF As Double, ByRef rho0 As Double)
            Dim e2 As Double = Ecc2()
            Dim p1 As Double = Par1 * DTR, p2 As Double = Par2 * DTR
            Dim m1 As Double = Math.Cos(p1) / Math.Sqrt(1 - e2 * Math.Sin(p1) ^ 2)
            Dim m2 As Double = Math.Cos(p2) / Math.Sqrt(1 - e2 * Math.Sin(p2) ^ 2)
            n = If(Math.Abs(p1 - p2) < 0.0000000001, Math.Sin(p1), (Math.Log(m1) - Math.Log(m2)) / (Math.Log(IsoLatT(p1)) - Math.Log(IsoLatT(p2))))
            bigF = m1 / (n * Math.Pow(IsoLatT(p1), n))
            rho0 = A * bigF * Math.Pow(IsoLatT(Lat0 * DTR), n)
        End Sub

        ''' <summary>Grid coordinates in metres of a latitude/longitude in degrees.</summary>
        Public Sub ToGrid(ByVal Latitude As Double, ByVal Longitude As Double, ByRef X As Double, ByRef Y As Double)
            Dim phi As Double = Latitude * DTR, dl As Double = (Longitude - Lon0) * DTR
            If Lambert Then
                Dim n, bigF, rho0 As Double
                LambertConstants(n, bigF, rho0)
                Dim rho As Double = A * bigF * Math.Pow(IsoLatT(phi), n)
                X = FE + rho * Math.Sin(n * dl)
                Y = FN + rho0 - rho * Math.Cos(n * dl)
                Return
            End If
            Dim e2 As Double = Ecc2(), ep2 As Double = e2 / (1 - e2)
            Dim nu As Double = A / Math.Sqrt(1 - e2 * Math.Sin(phi) ^ 2)
            Dim t As Double = Math.Tan(phi) ^ 2, c As Double = ep2 * Math.Cos(phi) ^ 2, aa As Double = dl * Math.Cos(phi)
            X = FE + K0 * nu * (aa + (1 - t + c) * aa ^ 3 / 6 + (5 - 18 * t + t * t + 72 * c - 58 * ep2) * aa ^ 5 / 120)
            Y = FN + K0 * (MeridianArc(phi) - MeridianArc(Lat0 * DTR) + nu * Math.Tan(phi) * (aa * aa / 2 + (5 - t + 9 * c + 4 * c * c) * aa ^ 4 / 24 +
                     (61 - 58 * t + t * t + 600 * c - 330 * ep2) * aa ^ 6 / 720))
        End Sub

        ''' <summary>Latitude/longitude in degrees of grid coordinates in metres.</summary>
        Public Sub ToGeographic(ByVal X As Double, ByVal Y As Double, ByRef Latitude As Double, ByRef Longitude As Double)
            Dim e2 As Double = Ecc2()
            If Lambert Then
                Dim n, bigF, rho0 As Double
                LambertConstants(n, bigF, rho0)
                Dim dx As Double = X - FE, dy As Double = rho0 - (Y - FN)
                Dim r As Double = Math.Sign(n) * Math.Sqrt(dx * dx + dy * dy)
                Dim tt As Double = Math.Pow(r / (A * bigF), 1 / n)
                Dim phi As Double = Math.PI / 2 - 2 * Math.Atan(tt), e As Double = Math.Sqrt(e2)
                For k As Integer = 1 To 10
                    phi = Math.PI / 2 - 2 * Math.Atan(tt * Math.Pow((1 - e * Math.Sin(phi)) / (1 + e * Math.Sin(phi)), e / 2))
                Next
                Latitude = phi / DTR
                Longitude = Lon0 + Math.Atan2(dx, dy) / n / DTR
                Return
            End If
            Dim ep2 As Double = e2 / (1 - e2)
            Dim m As Double = MeridianArc(Lat0 * DTR) + (Y - FN) / K0
            Dim mu As Double = m / (A * (1 - e2 / 4 - 3 * e2 * e2 / 64 - 5 * e2 ^ 3 / 256))
            Dim e1 As Double = (1 - Math.Sqrt(1 - e2)) / (1 + Math.Sqrt(1 - e2))
            Dim phi1 As Double = mu + (3 * e1 / 2 - 27 * e1 ^ 3 / 32) * Math.Sin(2 * mu) + (21 * e1 * e1 / 16 - 55 * e1 ^ 4 / 32) * Math.Sin(4 * mu) +
                                 151 * e1 ^ 3 / 96 * Math.Sin(6 * mu) + 1097 * e1 ^ 4 / 512 * Math.Sin(8 * mu)
            Dim nu As Double = A / Math.Sqrt(1 - e2 * Math.Sin(phi1) ^ 2)
            Dim rho As Double = A * (1 - e2) / (1 - e2 * Math.Sin(phi1) ^ 2) ^ 1.5
            Dim t As Double = Math.Tan(phi1) ^ 2, c As Double = ep2 * Math.Cos(phi1) ^ 2
            Dim d As Double = (X - FE) / (nu * K0)
            Latitude = (phi1 - nu * Math.Tan(phi1) / rho * (d * d / 2 - (5 + 3 * t + 10 * c - 4 * c * c - 9 * ep2) * d ^ 4 / 24 +
                        (61 + 90 * t + 298 * c + 45 * t * t - 252 * ep2 - 3 * c * c) * d ^ 6 / 720)) / DTR
            Longitude = Lon0 + (d - (1 + 2 * t + c) * d ^ 3 / 6 + (5 - 2 * c + 28 * t - 3 * c * c + 8 * ep2 + 24 * t * t) * d ^ 5 / 120) / Math.Cos(phi1) / DTR
        End Sub

        ''' <summary>Grid convergence in degrees at a latitude/longitude.</summary>
        Public Function GridConvergence(ByVal Latitude As Double, ByVal Longitude As Double) As Double
            Dim phi As Double = Latitude * DTR, dl As Double = (Longitude - Lon0) * DTR
            If Lambert Then
                Dim n, bigF, rho0 As Double
                LambertConstants(n, bigF, rho0)
                Return n * dl / DTR
            End If
            Dim c As Double = Ecc2() / (1 - Ecc2()) * Math.Cos(phi) ^ 2
            Return (dl * Math.Sin(phi) * (1 + dl * dl * Math.Cos(phi) ^ 2 * (1 + 3 * c + 2 * c * c) / 3)) / DTR
        End Function

        ''' <summary>
        ''' Map coordinates of the current grid point (Grid_Northing_Y/Grid_Easting_X), in the input unit unless blnGridUnit,
        ''' taken from the user's map origin (MapX, MapY) when UsingUserInput; the grid and map names and the convergence at the
        ''' point. Returns them as one line, "" when the project has no projection.
        ''' </summary>
        Public Function GetMapCoordinates(ByRef Northing As String, ByRef Easting As String, ByRef GridName As String, ByRef MapName As String,
                                          ByRef AnglePoint As String, ByVal blnGridUnit As Boolean) As String
            Dim k As Double = If(blnGridUnit, 1, InternalConversion)
            Northing = Format(Grid_Northing_Y / k - If(UsingUserInput, MapY, 0), "0.00")
            Easting = Format(Grid_Easting_X / k - If(UsingUserInput, MapX, 0), "0.00")
            GridName = Proj_System : MapName = Proj_Group
            AnglePoint = Format(Convergence, "0.0000") & Chr(176)
            If Proj_Group = "" OrElse UCase(Proj_Group) = "NONE" Then Return ""
            Return MapName & " " & GridName & ": N " & Northing & "  E " & Easting & "  Grid Convergence " & AnglePoint
        End Function

        Public Shared Function DMStoDecimal(ByVal Deg As Double, ByVal Min As Double, ByVal Sec As Double) As Double
            Return Math.Sign(If(Deg = 0, 1, Deg)) * (Math.Abs(Deg) + Min / 60 + Sec / 3600)
        End Function

        ''' <summary>Degrees as "32° 15' 30.00"" N" (blnLatitude) or with E/W.</summary>
        Public Function DecimaltoDMS(ByVal Value As Double, ByVal blnLatitude As Boolean) As String
            Dim hemi As String = If(blnLatitude, If(Value < 0, "S", "N"), If(Value < 0, "W", "E"))
            Dim c As Long = Math.Round(Math.Abs(Value) * 360000)   ' hundredths of a second
            Dim d As Long = c \ 360000, m As Long = c \ 6000 Mod 60
            Dim s As Double = (c Mod 6000) / 100
            Return d & Chr(176) & " " & m & "' " & Format(s, "0.00") & """ " & hemi
        End Function

        ''' <summary>
        ''' The magnetic field at a date and place from the model file, unless UseOverride: then
        ''' OverrideValues hold declination, field strength and dip; without the model file the values given stand. The declination, field and dip
        ''' come back in Declination, BField, Dip and in Mag.
        ''' </summary>
        Public Sub CalculateMagnetics(ByVal Geo As clsGEOProjection, ByVal MagDate As Date, ByVal MagFile As String, ByVal Latitude As Double,
                                      ByVal Longitude As Double, ByVal ConvergenceRad As Double, Optional ByRef Declination As Double = 0,
                                      Optional ByRef BField As Double = 0, Optional ByRef Dip As Double = 0, Optional ByRef Mag As clsGeoMag = Nothing,
                                      Optional ByRef UseOverride As Boolean = False, Optional ByRef OverrideValues() As Double = Nothing)
            MagFile = HawkEye.GeneralModule.LocalPath(MagFile)
            If UseOverride AndAlso OverrideValues IsNot Nothing AndAlso OverrideValues.Length >= 3 Then
                Mag = New clsGeoMag With {.magDeclination = OverrideValues(0), .magFieldStrength = OverrideValues(1), .MAGDIP = OverrideValues(2)}
            ElseIf Not File.Exists(If(MagFile, "")) Then
                Mag = New clsGeoMag With {.magDeclination = Declination, .magFieldStrength = BField, .MAGDIP = Dip}
            Else
                Mag = clsGeoMag.FromModel(MagFile, MagDate, Latitude, Longitude)
            End If
            Declination = Mag.magDeclination : BField = Mag.magFieldStrength : Dip = Mag.MAGDIP
        End Sub

        ''' <summary>Computes the field (CalculateMagnetics) and shows it; the user may keep the model values or type others.</summary>
        Public Sub ShowMagneticsForm(ByVal Geo As clsGEOProjection, ByRef MagDate As Date, ByRef MagFile As String, ByVal Latitude As Double,
                                     ByVal Longitude As Double, ByVal ConvergenceDeg As Double, ByRef Declination As Double, ByRef BField As Double,
                                     ByRef Dip As Double, ByVal Item1 As String, ByVal Item2 As String, ByVal Item3 As String, ByVal Curvename As String,
                                     ByRef UseOverride As Boolean, ByRef OverrideValues() As Double)
            Dim mag As clsGeoMag = Nothing
            CalculateMagnetics(Geo, MagDate, MagFile, Latitude, Longitude, ConvergenceDeg * DTR, Declination, BField, Dip, mag, UseOverride, OverrideValues)
            Using frm As New Form With {.Text = "Magnetics - " & Curvename, .FormBorderStyle = FormBorderStyle.FixedDialog, .Width = 360, .Height = 250}
                Dim boxes(2) As TextBox
                Dim names() As String = {"Declination (" & Chr(176) & ")", "Field strength (nT)", "Dip (" & Chr(176) & ")"}
                Dim values() As Double = {Declination, BField, Dip}
                For i As Integer = 0 To 2
                    frm.Controls.Add(New Label With {.Text = names(i), .Left = 10, .Top = 15 + i * 30, .Width = 150})
                    boxes(i) = New TextBox With {.Text = Format(values(i), "0.00"), .Left = 170, .Top = 12 + i * 30, .Width = 150}
                    frm.Controls.Add(boxes(i))
                Next
                Dim chk As New CheckBox With {.Text = "Use these values instead of the model", .Left = 10, .Top = 110, .Width = 320, .Checked = UseOverride}
                Dim ok As New Button With {.Text = "OK", .Left = 160, .Top = 150, .DialogResult = DialogResult.OK}
                frm.Controls.AddRange({chk, ok, New Label With {.Text = MagFile & "  " & MagDate.ToShortDateString, .Left = 10, .Top = 185, .Width = 330}})
                frm.AcceptButton = ok
                If frm.ShowDialog() = DialogResult.OK AndAlso chk.Checked Then
                    UseOverride = True
                    OverrideValues = {Val(boxes(0).Text), Val(boxes(1).Text), Val(boxes(2).Text)}
                    Declination = OverrideValues(0) : BField = OverrideValues(1) : Dip = OverrideValues(2)
                Else
                    UseOverride = False
                End If
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' The geomagnetic field of a spherical harmonic model at a place and date. The model file
    ''' holds a header line whose first field is the epoch (decimal year), then one line per
    ''' coefficient "n m g h dg/dt dh/dt" (nT, nT/year); a line starting with 9999 ends it.
    ''' </summary>
    Public Class clsGeoMag
        Public Property magDeclination As Double
        Public Property MAGDIP As Double
        Public Property magFieldStrength As Double
        Public Property magHorz As Double
        Public Property magBX As Double
        Public Property magBY As Double
        Public Property magBZ As Double

        Public Shared Function FromModel(ByVal ModelFile As String, ByVal MagDate As Date, ByVal Latitude As Double, ByVal Longitude As Double,
                                         Optional ByVal AltitudeKm As Double = 0) As clsGeoMag
            Dim lines() As String = File.ReadAllLines(ModelFile)
            Dim epoch As Double = Val(lines(0).Trim.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)(0))
            Dim year As Double = MagDate.Year + (MagDate.DayOfYear - 1) / If(Date.IsLeapYear(MagDate.Year), 366, 365)
            Dim g(13, 13), h(13, 13) As Double
            Dim nMax As Integer = 0
            For i As Integer = 1 To lines.Length - 1
                Dim f() As String = lines(i).Trim.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length < 6 OrElse f(0).StartsWith("9999") Then Exit For
                Dim n As Integer = CInt(f(0)), m As Integer = CInt(f(1))
                If n > 13 Then Continue For
                g(n, m) = Val(f(2)) + (year - epoch) * Val(f(4))
                h(n, m) = Val(f(3)) + (year - epoch) * Val(f(5))
                nMax = Math.Max(nMax, n)
            Next
            ' geodetic (WGS84) to geocentric position
            Const a As Double = 6378.137, b As Double = 6356.7523142, rRef As Double = 6371.2
            Dim lat As Double = Latitude * Math.PI / 180, lon As Double = Longitude * Math.PI / 180
            Dim rho As Double = Math.Sqrt(a * a * Math.Cos(lat) ^ 2 + b * b * Math.Sin(lat) ^ 2)
            Dim r As Double = Math.Sqrt(AltitudeKm ^ 2 + 2 * AltitudeKm * rho + (a ^ 4 * Math.Cos(lat) ^ 2 + b ^ 4 * Math.Sin(lat) ^ 2) / rho ^ 2)
            Dim cd As Double = (AltitudeKm + rho) / r, sd As Double = (a * a - b * b) / rho * Math.Cos(lat) * Math.Sin(lat) / r
            Dim ct As Double = Math.Sin(lat) * cd - Math.Cos(lat) * sd, st As Double = Math.Sqrt(1 - ct * ct)
            ' Schmidt semi-normalised Legendre functions P and dP/dtheta
            Dim p(13, 13), dp(13, 13) As Double
            p(0, 0) = 1
            For n As Integer = 1 To nMax
                For m As Integer = 0 To n
                    If n = m Then
                        Dim k As Double = If(n = 1, 1, Math.Sqrt((2 * n - 1) / (2 * n)))
                        p(n, m) = k * st * p(n - 1, m - 1)
                        dp(n, m) = k * (st * dp(n - 1, m - 1) + ct * p(n - 1, m - 1))
                    Else
                        Dim k1 As Double = (2 * n - 1) / Math.Sqrt(n * n - m * m)
                        Dim k2 As Double = If(n - 2 >= m, Math.Sqrt(((n - 1) ^ 2 - m * m) / (n * n - m * m)), 0)
                        p(n, m) = k1 * ct * p(n - 1, m) - If(n - 2 >= m, k2 * p(n - 2, m), 0)
                        dp(n, m) = k1 * (ct * dp(n - 1, m) - st * p(n - 1, m)) - If(n - 2 >= m, k2 * dp(n - 2, m), 0)
                    End If
                Next
            Next
            Dim bt, bp, br As Double
            For n As Integer = 1 To nMax
                Dim ar As Double = (rRef / r) ^ (n + 2)
                For m As Integer = 0 To n
                    Dim cm As Double = Math.Cos(m * lon), sm As Double = Math.Sin(m * lon)
                    br += ar * (n + 1) * (g(n, m) * cm + h(n, m) * sm) * p(n, m)
                    bt -= ar * (g(n, m) * cm + h(n, m) * sm) * dp(n, m)
                    If st > 0.0000000001 Then bp += ar * m * (g(n, m) * sm - h(n, m) * cm) * p(n, m) / st
                Next
            Next
            ' geocentric north/east/down to geodetic
            Dim x As Double = -bt * cd - br * sd, y As Double = bp, z As Double = bt * sd - br * cd
            Dim hz As Double = Math.Sqrt(x * x + y * y)
            Return New clsGeoMag With {.magBX = x, .magBY = y, .magBZ = z, .magHorz = hz,
                .magFieldStrength = Math.Sqrt(hz * hz + z * z), .magDeclination = Math.Atan2(y, x) * 180 / Math.PI,
                .MAGDIP = Math.Atan2(z, hz) * 180 / Math.PI}
        End Function
    End Class

End Namespace

Partial Module GeneralModule
    ''' <summary>The projection of the open project.</summary>
    Public Geo As New Geo_Hawk.clsGEOProjection
End Module
