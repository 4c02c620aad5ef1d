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

    ''' <summary>Shows or hides the test path meshes of curve indexCurve from station StartStation on.</summary>
    Public Sub OnOffTestMeshes(ByVal indexCurve As Integer, ByVal OnOff As Boolean, ByVal StartStation As Integer)
        If indexCurve < 0 OrElse indexCurve > TestMesh.GetUpperBound(1) Then Exit Sub
        For j As Integer = Math.Max(StartStation, 0) To TestMesh.GetUpperBound(0)
            If TestMesh(j, indexCurve) IsNot Nothing Then TestMesh(j, indexCurve).Enable(OnOff)
        Next
        ActivateRenderTV()
    End Sub

End Module
