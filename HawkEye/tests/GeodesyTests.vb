' Tests clsGEOProjection by setting its inputs and then calling DoGeodeticCalculations. A test
' sets latitude and longitude, or easting and northing, and passes True to go from latitude and
' longitude to grid or False to go back, then reads Convergence. Inverse checks first zero the
' latitude and longitude, so the values read back can only come from the grid. Other tests cover
' unit factors and degree-minute-second text, and CalculateMagnetics reading a small model file
' written under a temporary GeneralModule.DriveName.
Imports System.IO
Imports Geo_Hawk

Public Class GeodesyTests
    ''' <summary>
    ''' Each call builds a new projection set to UTM zone 15 in meters, so no state passes between
    ''' tests.
    ''' </summary>
    Private Shared Function Utm15() As clsGEOProjection
        Dim g As New clsGEOProjection
        g.InitGeodetics("0|UTM|UTM|15|METERS", "", False)
        Return g
    End Function

    <Fact>
    Public Sub GridFromLatLongOnCentralMeridian()
        Dim g = Utm15()
        ' Longitude -93 is the middle of zone 15 (-96 to -90), so the easting is the 500000 m
        ' false easting and the convergence is zero.
        g.Input_DecLatitude = 45 : g.Input_DecLongitude = -93
        g.DoGeodeticCalculations(True)
        Assert.Equal(500000, g.Grid_Easting_X, 3)
        Assert.Equal(4982950.4, g.Grid_Northing_Y, 1)
        Assert.Equal(0, g.Convergence, 9)
    End Sub

    <Fact>
    Public Sub LatLongFromGridGivesBackThePoint()
        Dim g = Utm15()
        ' This is the same factor the LinearUnitsAndDMS test gets for USFEET to METERS, and it is
        ' set once for both directions.
        g.Output_LinearConversion = 3937 / 1200
        g.Input_DecLatitude = 31.5 : g.Input_DecLongitude = -90.25
        g.DoGeodeticCalculations(True)
        Dim e As Double = g.Grid_Easting_X, n As Double = g.Grid_Northing_Y
        g.Input_DecLatitude = 0 : g.Input_DecLongitude = 0
        g.Grid_Easting_X = e : g.Grid_Northing_Y = n
        g.DoGeodeticCalculations(False)
        ' Worked: -90.25 lies 2.75° east of -93, so the convergence is about 2.75 × sin 31.5° ≈
        ' 1.44°.
        Assert.Equal(31.5, g.Input_DecLatitude, 7)
        Assert.Equal(-90.25, g.Input_DecLongitude, 7)
        ' east of the central meridian grid north lies east of true north
        Assert.Equal(2.75 * Math.Sin(31.5 * Math.PI / 180), g.Convergence, 2)
    End Sub

    <Fact>
    Public Sub LambertRoundTrip()
        Dim g As New clsGEOProjection
        g.InitGeodetics("0|LCC|Lambert|0|METERS||||||||||||||Lambert|298.257222101|6378137|33|45|23|-96|0|||||0|0", "", False)
        g.Input_DecLatitude = 40 : g.Input_DecLongitude = -96
        g.DoGeodeticCalculations(True)
        ' The point at -96 gives easting 0, so -93 lies 3° from it, and the expected convergence
        ' is 3 × sin 39.2° ≈ 1.90°.
        Assert.Equal(0, g.Grid_Easting_X, 3)
        g.Input_DecLatitude = 40 : g.Input_DecLongitude = -93
        g.DoGeodeticCalculations(True)
        g.Input_DecLatitude = 0 : g.Input_DecLongitude = 0
        g.DoGeodeticCalculations(False)
        Assert.Equal(40, g.Input_DecLatitude, 7)
        Assert.Equal(-93, g.Input_DecLongitude, 7)
        ' the convergence of the cone: n times the longitude from the central meridian
        Assert.Equal(3 * Math.Sin(39.2 * Math.PI / 180), g.Convergence, 1)
    End Sub

    <Fact>
    Public Sub LinearUnitsAndDMS()
        Dim g As New clsGEOProjection
        g.GetConversion("USFEET", "METERS")
        Assert.Equal(3937 / 1200, g.InternalConversion, 9)
        ' 0.258333333° × 60 = 15.5 minutes, which gives 15' and 0.5 × 60 = 30". True gives N or S,
        ' and False gives E or W with the sign dropped.
        Assert.Equal("32" & Chr(176) & " 15' 30.00"" N", g.DecimaltoDMS(32.258333333, True))
        Assert.Equal("95" & Chr(176) & " 30' 0.00"" W", g.DecimaltoDMS(-95.5, False))
        Assert.Equal("99" & Chr(176) & " 18' 0.00"" W", g.DecimaltoDMS(-99.3, False))   ' minutes of 17.99999...
    End Sub

    ''' <summary>The model file named as the setting's default names it, C:\HawkEye\WMM2015.MIF, a temporary folder standing for the drive.</summary>
    <Fact>
    Public Sub MagneticsFromModelFile()
        ' DriveName is saved here and restored at the end, after the temporary folder is deleted.
        Dim drive As String = HawkEye.GeneralModule.DriveName, f As String = "C:\HawkEye\WMM2015.MIF"
        HawkEye.GeneralModule.DriveName = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Path.Combine(HawkEye.GeneralModule.DriveName, "HawkEye"))
        File.WriteAllLines(Path.Combine(HawkEye.GeneralModule.DriveName, "HawkEye", "WMM2015.MIF"), {"    2015.0            TEST              12/15/2014",
                               "  1  0  -30000.0       0.0       10.0        0.0",
                               "  1  1       0.0   -5000.0        0.0        0.0",
                               "999999999999999999999999999999999999999999999999"})
        Dim g As New clsGEOProjection
        Dim decl, field, dip As Double
        Dim mag As clsGeoMag = Nothing
        ' At latitude, longitude and altitude 0, the expected declination is atan2(5000, 30000) ≈
        ' 9.46° and the dip is 0. The expected field is the coefficients' magnitude times
        ' (6371.2/6378.137)^3.
        g.CalculateMagnetics(g, New Date(2015, 1, 1), f, 0, 0, 0, decl, field, dip, mag, False, Nothing)
        Dim scale As Double = (6371.2 / 6378.137) ^ 3
        Assert.Equal(Math.Atan2(5000, 30000) * 180 / Math.PI, decl, 6)
        Assert.Equal(Math.Sqrt(30000.0 ^ 2 + 5000.0 ^ 2) * scale, field, 3)
        Assert.Equal(0, dip, 6)
        ' a year later g10 has grown by 10 nT
        g.CalculateMagnetics(g, New Date(2016, 1, 1), f, 0, 0, 0, decl, field, dip, mag, False, Nothing)
        ' -30000 + 10 × 1 year = -29990, so BX is 29990 × scale.
        Assert.Equal(29990 * scale, mag.magBX, 3)
        ' values typed by the user replace the model
        g.CalculateMagnetics(g, Today, f, 0, 0, 0, decl, field, dip, mag, True, {1.5, 48000, 60})
        Assert.Equal(1.5, decl)
        Assert.Equal(60, mag.MAGDIP)
        Directory.Delete(HawkEye.GeneralModule.DriveName, True)
        HawkEye.GeneralModule.DriveName = drive
    End Sub
End Class
