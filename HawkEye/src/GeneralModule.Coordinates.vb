Option Strict Off

''' <summary>
''' Local (EW/NS from the project origin, in the project's length unit) and grid (easting/northing)
''' coordinates. A project with NorthRef -1 has its local axes on true north, so local and grid
''' differ by the grid convergence (true azimuth = grid azimuth + convergence); any other NorthRef
''' keeps the local axes on grid north.
''' </summary>
Partial Module GeneralModule
    ''' <summary>(E, N) turned by Angle degrees: the azimuth of the vector grows by Angle.</summary>
    Private Sub RotateEN(ByVal E As Double, ByVal N As Double, ByVal Angle As Double, ByRef OutE As Double, ByRef OutN As Double)
        Dim c As Double = Math.Cos(Angle * Math.PI / 180), s As Double = Math.Sin(Angle * Math.PI / 180)
        OutE = E * c + N * s
        OutN = N * c - E * s
    End Sub

    ''' <summary>
    ''' The local X (east) and Y (north) of a point from the reference point: the difference is
    ''' turned by Convergence when NorthRef is -1, then OffsetX/OffsetY are added. Grid values
    ''' (blnSameUnit False) are brought to the project's unit with Geo.InternalConversion.
    ''' </summary>
    Public Sub NorthRefXY(ByVal blnSameUnit As Boolean, ByVal NorthRef As Integer, ByVal RefEasting As Double, ByVal RefNorthing As Double,
                          ByVal Easting As Double, ByVal Northing As Double, ByVal Convergence As Double, ByVal OffsetX As Double, ByVal OffsetY As Double,
                          ByRef X As Double, ByRef Y As Double)
        Dim f As Double = If(blnSameUnit OrElse Geo.InternalConversion = 0, 1.0, Geo.InternalConversion)
        Dim dE As Double = (Easting - RefEasting) * f, dN As Double = (Northing - RefNorthing) * f
        If NorthRef = -1 Then RotateEN(dE, dN, Convergence, dE, dN)
        X = dE + OffsetX
        Y = dN + OffsetY
    End Sub

    ''' <summary>
    ''' The grid easting/northing of a local EW/NS offset from the reference point (the inverse of
    ''' NorthRefXY). Returns 1 when the offset was turned by the convergence, 0 when not.
    ''' </summary>
    Public Function InpNorthRefXY(ByVal NorthRef As Integer, ByVal EW As Double, ByVal NS As Double, ByVal RefEasting As Double, ByVal RefNorthing As Double,
                                  ByRef Easting As Double, ByVal Convergence As Double, ByRef Northing As Double) As Integer
        Dim dE As Double = EW, dN As Double = NS
        If NorthRef = -1 Then RotateEN(EW, NS, -Convergence, dE, dN)
        Dim f As Double = If(Geo.InternalConversion = 0, 1.0, Geo.InternalConversion)
        Easting = RefEasting + dE / f
        Northing = RefNorthing + dN / f
        Return If(NorthRef = -1, 1, 0)
    End Function

    ''' <summary>
    ''' A local EW/NS offset on true north, as the database keeps tie-ins: on a grid-north project
    ''' (NorthRef not -1) the offset is turned by the convergence, on a true-north one it stays.
    ''' </summary>
    Public Sub ConvertLocalTieInToTrueNorth(ByVal NorthRef As Integer, ByVal RefEW As Double, ByVal RefNS As Double, ByVal EW As Double, ByVal NS As Double,
                                            ByVal Convergence As Double, ByVal OffsetX As Double, ByVal OffsetY As Double, ByRef TrueEW As Double, ByRef TrueNS As Double)
        Dim dE As Double = EW - RefEW, dN As Double = NS - RefNS
        If NorthRef <> -1 Then RotateEN(dE, dN, Convergence, dE, dN)
        TrueEW = dE + OffsetX
        TrueNS = dN + OffsetY
    End Sub
End Module
