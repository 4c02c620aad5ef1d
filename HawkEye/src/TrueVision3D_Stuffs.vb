Imports TrueVision3D
Imports DxVBLibA

''' <summary>
''' The program's layer over the 3D engine: the engine objects Form3D draws with, the sight planes
''' and their handle, and the helpers of TVGlobalsForForm3D.
''' </summary>
Public Module TrueVision3D_Stuffs

    Public TV8 As TVEngine
    Public Scene As TVScene
    Public Scr As TVScreen2DImmediate
    ' Text_Renamed draws with the fonts made through ScrT, so both name one object.
    Public Text_Renamed As TVScreen2DText
    Public ScrT As TVScreen2DText
    Public InputEngine As TVInputEngine
    Public MatFactory As TVMaterialFactory
    Public TextureFactory As TVTextureFactory
    Public Viewports As New List(Of TVViewport)
    Public TV8math As New TVMathLibrary
    Public CollisionResult As TVCollisionResult
    ' Plane(1)'s matrix and its inverse, for moving a picked handle on its plane.
    Public MatPlane1 As D3DMATRIX
    Public RevMatPlane1 As D3DMATRIX

    ' 0 work sight, 1 proposal sight, 2 and 3 lithology, 4 and 5 pictures, 8 and 9 sight marks,
    ' 10 compass. ProHandle moves in Plane(1)'s local space.
    Public Plane(10) As TVMesh
    Public ProHandle As TVMesh
    Public GaugeMesh As TVMesh
    Public blnCreateGaugeMesh As Boolean

    Private hostForm As Form

    ''' <summary>Starts the engine in the picture box and builds the scene's lasting objects.</summary>
    Public Sub TVEngineSettings(ByVal frm As Form, ByVal pic As PictureBox)
        hostForm = frm
        TV8 = New TVEngine
        TV8.Init3DWindowedMode(pic.Handle)
        Scene = New TVScene
        Scr = New TVScreen2DImmediate
        Text_Renamed = New TVScreen2DText
        ScrT = Text_Renamed
        InputEngine = New TVInputEngine
        MatFactory = New TVMaterialFactory
        TextureFactory = New TVTextureFactory
        Viewports.Clear()
        Viewports.Add(New TVViewport)
        For i As Integer = 0 To Plane.GetUpperBound(0)
            Plane(i) = Scene.CreateMeshBuilder("TextSight" & i)
        Next
        ProHandle = Scene.CreateMeshBuilder("ProHandle")
    End Sub

    ''' <summary>The gauge mesh is made on first use; its texture comes from UpdateGaugeImage.</summary>
    Public Sub CreateGaugeMesh()
        GaugeMesh = Scene.CreateMeshBuilder("GaugeMesh")
        blnCreateGaugeMesh = True
    End Sub

    ''' <summary>Opens the sight editor on the work or the proposal sight.</summary>
    Public Sub ShowTheSightMaker(ByVal blnProposal As Boolean)
        Using frm As New frmSightMaker
            frm.radProposal.Checked = blnProposal
            frm.radWork.Checked = Not blnProposal
            frm.ShowDialog(hostForm)
        End Using
    End Sub

    Public Class TVGlobalsForForm3D

        ''' <summary>The mesh of that name, Nothing when there is none.</summary>
        Public Shared Function GetMesh(ByVal name As String) As TVMesh
            Return Scene.GetMesh(name)
        End Function

        ''' <summary>The index of the material of that name.</summary>
        Public Shared Function GetMat(ByVal name As String) As Integer
            Return MatFactory(name)
        End Function

        Public Shared Sub DestroyMesh(ByVal mesh As TVMesh)
            If mesh IsNot Nothing Then mesh.Destroy()
        End Sub

        ''' <summary>Packs colour parts from 0 to 1 into an ARGB integer.</summary>
        Public Shared Function RGBA(ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single) As Integer
            Return Color.FromArgb(CInt(a * 255), CInt(r * 255), CInt(g * 255), CInt(b * 255)).ToArgb()
        End Function

        Public Shared Function Vector(ByVal x As Single, ByVal y As Single, ByVal z As Single) As D3DVECTOR
            Dim v As D3DVECTOR
            v.x = x : v.y = y : v.z = z
            Return v
        End Function

        Public Shared Function Vscale(ByVal v As D3DVECTOR, ByVal s As Single) As D3DVECTOR
            Return TV8math.VScale(v, s)
        End Function

        ''' <summary>The angle in degrees between two vectors, 90 when they are square.</summary>
        Public Shared Function VDot(ByVal a As D3DVECTOR, ByVal b As D3DVECTOR) As Double
            Return Math.Acos(TV8math.VDotProduct(a, b) / (TV8math.VModulus(a) * TV8math.VModulus(b))) * 180 / Math.PI
        End Function

        ''' <summary>The plane through three points, its normal (p2 - p1) x (p3 - p1) made unit length.</summary>
        Public Shared Function MakePlaneFromPoints(ByVal p1 As D3DVECTOR, ByVal p2 As D3DVECTOR, ByVal p3 As D3DVECTOR) As D3DPLANE
            Dim u As D3DVECTOR = TV8math.VSubtract(p2, p1), w As D3DVECTOR = TV8math.VSubtract(p3, p1), n As D3DVECTOR
            TV8math.TVVec3Normalize(n, Vector(u.y * w.z - u.z * w.y, u.z * w.x - u.x * w.z, u.x * w.y - u.y * w.x))
            Dim pl As D3DPLANE
            pl.a = n.x : pl.b = n.y : pl.c = n.z : pl.d = -TV8math.VDotProduct(n, p1)
            Return pl
        End Function

        ''' <summary>x of the point (x, y) seen from axes turned by angle; RotateY gives its y. In plan
        ''' (x north, y the negated east of the scene) an angle is an azimuth.</summary>
        Public Shared Function RotateX(ByVal x As Double, ByVal y As Double, ByVal angle As Double, Optional ByVal blnRadians As Boolean = False) As Double
            If Not blnRadians Then angle *= Math.PI / 180
            Return x * Math.Cos(angle) + y * Math.Sin(angle)
        End Function

        Public Shared Function RotateY(ByVal x As Double, ByVal y As Double, ByVal angle As Double, Optional ByVal blnRadians As Boolean = False) As Double
            If Not blnRadians Then angle *= Math.PI / 180
            Return y * Math.Cos(angle) - x * Math.Sin(angle)
        End Function
    End Class

End Module
