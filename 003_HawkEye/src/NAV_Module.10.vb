Imports System.IO
Imports System.Math

Partial Module NAV_Module

    ' Active plan: shoot from the last survey rather than the bit, and use the NBR projection (6)
    ' rather than the horizontal one (8).
    Public APShootFromLastSurvey As Boolean
    Public UseNBRProj As Boolean
    ' The end MD of the survey whose slide meshes are rebuilt on the next tick.
    Public MD_NeedRebuildSlides As Double = -9999.95
    Public ReadingVirtDataFromTimeLog As Boolean
    Public preRS_Yield As Double
    ' Segment meshes of the offset test paths, by station and curve.
    Public TestMesh(1000, 10) As TrueVision3D.TVMesh

    ''' <summary>Shows a state on a button or box: its text, its colour and, on a button, an image (none when Nothing).</summary>
    Public Sub ChangeButtonProperties(ByVal Target As Control, ByVal Text As String, ByVal BackColor As Color, Optional ByVal Picture As Image = Nothing)
        If Target Is Nothing Then Return
        Target.Text = Text
        Target.BackColor = BackColor
        If TypeOf Target Is ButtonBase Then CType(Target, ButtonBase).Image = Picture
    End Sub

    ''' <summary>The text gzip-compressed and Base64-encoded, as DeCompressData reads it back.</summary>
    Public Function CompressText(ByVal Text As String) As String
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(Text)
        Using ms As New MemoryStream
            Using gs As New Compression.GZipStream(ms, Compression.CompressionMode.Compress, True)
                gs.Write(data, 0, data.Length)
            End Using
            Return Convert.ToBase64String(ms.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' The point UD above (high side) and LR right of the station at TVD/NS/EW with Inc and Azm,
    ''' returned in the same order: TVD, NS, EW.
    ''' </summary>
    Public Sub GetOffsetCoordinates(ByVal TVD As Double, ByVal NS As Double, ByVal EW As Double, ByVal Inc As Double, ByVal Azm As Double,
                                    ByVal UD As Double, ByVal LR As Double, ByRef OutTVD As Double, ByRef OutNS As Double, ByRef OutEW As Double)
        Dim i As Double = Inc * PI / 180, a As Double = Azm * PI / 180
        OutTVD = TVD - UD * Sin(i)
        OutNS = NS + UD * Cos(i) * Cos(a) - LR * Sin(a)
        OutEW = EW + UD * Cos(i) * Sin(a) + LR * Cos(a)
    End Sub

    ''' <summary>The radius of the arc leaving point 1 along Inc/Azm that passes through point 2 (points as TVD, NS, EW).</summary>
    Public Function GetRMinFromCoordinates(ByVal TVD1 As Double, ByVal NS1 As Double, ByVal EW1 As Double, ByVal Inc As Double, ByVal Azm As Double,
                                           ByVal TVD2 As Double, ByVal NS2 As Double, ByVal EW2 As Double) As Double
        Dim i As Double = Inc * PI / 180, a As Double = Azm * PI / 180
        Dim dV As Double = TVD2 - TVD1, dN As Double = NS2 - NS1, dE As Double = EW2 - EW1
        Dim dd As Double = dV * dV + dN * dN + dE * dE
        Dim along As Double = dV * Cos(i) + dN * Sin(i) * Cos(a) + dE * Sin(i) * Sin(a)
        Return dd / (2 * Sqrt(Max(dd - along * along, 0)))
    End Function

    ''' <summary>The arc length on radius R between two directions (the dogleg angle times R).</summary>
    Public Function MDFromDLSSev(ByVal Inc1 As Double, ByVal Azm1 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double, ByVal R As Double) As Double
        Dim i1 As Double = Inc1 * PI / 180, i2 As Double = Inc2 * PI / 180, da As Double = (Azm2 - Azm1) * PI / 180
        Dim c As Double = Cos(i2 - i1) - Sin(i1) * Sin(i2) * (1 - Cos(da))
        Return R * Acos(Max(-1, Min(1, c)))
    End Function

    ''' <summary>Shows or hides the test path meshes of curve indexCurve from station StartStation on.</summary>
    Public Sub OnOffTestMeshes(ByVal indexCurve As Integer, ByVal OnOff As Boolean, ByVal StartStation As Integer)
        If indexCurve < 0 OrElse indexCurve > TestMesh.GetUpperBound(1) Then Exit Sub
        For j As Integer = Math.Max(StartStation, 0) To TestMesh.GetUpperBound(0)
            If TestMesh(j, indexCurve) IsNot Nothing Then TestMesh(j, indexCurve).Enable(OnOff)
        Next
        ActivateRenderTV()
    End Sub

End Module
