' Stand-in for the TrueVision3D engine (engine, scene, meshes, camera, viewport, 2D text and
' immediate drawing, material and texture factories, maths, input). A renderer is not rebuilt:
' objects keep the state the program sets and reads back, the maths computes, drawing draws nothing.
Namespace TrueVision3D

    Public Enum CONST_TV_KEY
        TV_KEY_LEFT = Keys.Left
        TV_KEY_UP = Keys.Up
        TV_KEY_RIGHT = Keys.Right
        TV_KEY_DOWN = Keys.Down
    End Enum

    Public Enum CONST_TV_COLORKEY
        TV_COLORKEY_NO = 0
        TV_COLORKEY_WHITE = &HFFFFFF
    End Enum

    Public Enum CONST_TV_OBJECT_TYPE
        TV_COLLIDE_MESH = 1
    End Enum

    Public Enum CONST_TV_TESTTYPE
        TV_TESTTYPE_BOUNDINGBOX = 1
    End Enum

    Public Class TVEngine
        Friend Shared Window As Control
        ''' <summary>The viewport drawn last, whose camera the scene picks with.</summary>
        Friend Shared Current As TVViewport
        Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()
        Private lastFrame As Double
        Public Property DisplayFPS As Boolean
        ''' <summary>Milliseconds between the last two frames shown.</summary>
        Public ReadOnly Property TimeElapsed As Single

        Public Sub Init3DWindowedMode(hWnd As IntPtr)
            ' Only the window's control is remembered and no Direct3D device is created. The real
            ' engine sets up rendering into that window at this point.
            Window = Control.FromHandle(hWnd)
        End Sub

        Public Function GetFPS() As Single
            Return If(TimeElapsed > 0, 1000 / TimeElapsed, 0)
        End Function

        Public Sub SetViewport(viewport As TVViewport, Optional clearIt As Boolean = True)
            ' clearIt is ignored and nothing is cleared. The viewport is only recorded, for
            ' MousePicking to take its camera from.
            Current = viewport
        End Sub

        Public Sub Clear(Optional onlyZBuffer As Boolean = False)
        End Sub

        Public Sub RenderToScreen()
            ' Only the time since the previous call is measured, for TimeElapsed and GetFPS. No
            ' frame is presented, whereas the engine shows the rendered frame on screen here.
            Dim now As Double = clock.Elapsed.TotalMilliseconds
            _TimeElapsed = CSng(now - lastFrame)
            lastFrame = now
        End Sub

        ''' <summary>Saves the render window as it stands on the screen.</summary>
        Public Sub ScreenShot(fileName As String)
            Using bmp As New Bitmap(Math.Max(1, Window.Width), Math.Max(1, Window.Height))
                Window.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                bmp.Save(fileName)
            End Using
        End Sub
    End Class

    Public Class TVViewport
        Private ReadOnly camera As New TVCamera
        Private backColor As Integer

        Public Function GetCamera() As TVCamera
            Return camera
        End Function

        Public Sub SetBackgroundColor(color As Integer)
            backColor = color
        End Sub
    End Class

    Public Class _TVCamera
        Private position, lookAt As D3DVECTOR
        Private roll, farPlane, nearPlane As Single
        Private fieldOfView As Single = 60

        Public Sub SetCamera(x As Single, y As Single, z As Single, lookX As Single, lookY As Single, lookZ As Single)
            position = TVMathLibrary.Vec(x, y, z)
            lookAt = TVMathLibrary.Vec(lookX, lookY, lookZ)
        End Sub

        Public Function GetPosition() As D3DVECTOR
            Return position
        End Function

        Public Function GetLookAt() As D3DVECTOR
            Return lookAt
        End Function

        Public Sub SetViewFrustum(fov As Single, farP As Single, Optional nearP As Single = 1)
            fieldOfView = fov : farPlane = farP : nearPlane = nearP
        End Sub

        Public Sub RotateZ(angle As Single)
            roll = angle
        End Sub

        ''' <summary>
        ''' The ray from the camera through point (x, y) of a window Width by Height: left-handed, y up turned by the
        ''' roll, the field of view the vertical one in degrees; the direction reaches the screen plane at distance 1.
        ''' </summary>
        Friend Sub GetRay(x As Integer, y As Integer, width As Integer, height As Integer, ByRef origin As D3DVECTOR, ByRef direction As D3DVECTOR)
            Dim m As New TVMathLibrary, f, r As D3DVECTOR
            m.TVVec3Normalize(f, m.VSubtract(lookAt, position))
            Dim up As D3DVECTOR = TVMathLibrary.Vec(CSng(-Math.Sin(roll * Math.PI / 180)), CSng(Math.Cos(roll * Math.PI / 180)), 0)
            m.TVVec3Normalize(r, TVMathLibrary.Cross(up, f))
            Dim u As D3DVECTOR = TVMathLibrary.Cross(f, r), t As Single = CSng(Math.Tan(fieldOfView * Math.PI / 360))
            width = Math.Max(1, width) : height = Math.Max(1, height)
            origin = position
            direction = TVMathLibrary.VAdd(f, TVMathLibrary.VAdd(m.VScale(r, (2.0F * x / width - 1) * t * width / height), m.VScale(u, (1 - 2.0F * y / height) * t)))
        End Sub

        ''' <summary>Puts the camera at the mesh's position plus the offsets (no smoothing, nothing is drawn).</summary>
        Public Sub ChaseCamera(mesh As TVMesh, relativePosition As D3DVECTOR, relativeLookAt As D3DVECTOR, Optional speed As Single = 0, Optional smooth As Boolean = False, Optional distance As Single = 0, Optional collide As Boolean = False, Optional height As Single = 0)
            position = TVMathLibrary.VAdd(mesh.GetPosition(), relativePosition)
            lookAt = TVMathLibrary.VAdd(mesh.GetPosition(), relativeLookAt)
        End Sub
    End Class

    Public Class TVCamera
        Inherits _TVCamera
    End Class

    Public Class TVScene
        ''' <summary>A new scene starts empty: the meshes of the one before are gone with it.</summary>
        Public Sub New()
            _TVMesh.Live.Clear()
        End Sub

        Public Function CreateMeshBuilder(Optional name As String = "") As TVMesh
            Dim mesh As New TVMesh
            mesh.SetMeshName(name)
            _TVMesh.Live.Add(mesh)
            Return mesh
        End Function

        ''' <summary>The live mesh of that name, Nothing when there is none.</summary>
        Public Function GetMesh(name As String) As TVMesh
            Return _TVMesh.Live.Find(Function(m) m.GetMeshName() = name)
        End Function

        ''' <summary>
        ''' The nearest shown mesh with a shape whose bounding box the ray from the current camera through window point
        ''' (x, y) enters. A mesh's box is the unit cube about its origin, sized, turned and moved by its world matrix;
        ''' a box the camera stands in is not hit. With no hit the result holds no collision.
        ''' </summary>
        Public Function MousePicking(x As Integer, y As Integer, objectType As CONST_TV_OBJECT_TYPE, testType As CONST_TV_TESTTYPE) As TVCollisionResult
            ' objectType and testType are ignored. Every enabled mesh with a shape gets the same
            ' box test whatever its geometry, where the engine tests against the mesh's own
            ' bounds.
            If TVEngine.Current Is Nothing OrElse TVEngine.Window Is Nothing Then Return New TVCollisionResult
            Dim o, d As D3DVECTOR, m As New TVMathLibrary
            TVEngine.Current.GetCamera.GetRay(x, y, TVEngine.Window.ClientSize.Width, TVEngine.Window.ClientSize.Height, o, d)
            Dim best As TVMesh = Nothing, bestT As Single = Single.MaxValue
            For Each mesh As TVMesh In _TVMesh.Live
                If Not mesh.IsMeshEnabled OrElse Not mesh.HasShape Then Continue For
                Dim inv As D3DMATRIX, det As Single, lo, lp As D3DVECTOR
                m.TVMatrixInverse(inv, det, mesh.GetMatrix)
                If det = 0 Then Continue For
                TVMathLibrary.TVVec3TransformCoord(lo, o, inv)
                TVMathLibrary.TVVec3TransformCoord(lp, TVMathLibrary.VAdd(o, d), inv)
                Dim ld As D3DVECTOR = m.VSubtract(lp, lo), near As Single = Single.MinValue, far As Single = Single.MaxValue
                For Each a As Single() In {New Single() {lo.x, ld.x}, New Single() {lo.y, ld.y}, New Single() {lo.z, ld.z}}
                    If a(1) = 0 Then
                        If Math.Abs(a(0)) > 0.5 Then far = Single.MinValue
                    Else
                        Dim t1 As Single = (-0.5F - a(0)) / a(1), t2 As Single = (0.5F - a(0)) / a(1)
                        near = Math.Max(near, Math.Min(t1, t2)) : far = Math.Min(far, Math.Max(t1, t2))
                    End If
                Next
                If near <= far AndAlso near > 0 AndAlso near < bestT Then best = mesh : bestT = near
            Next
            Return If(best Is Nothing, New TVCollisionResult, New TVCollisionResult(best, TVMathLibrary.VAdd(o, m.VScale(d, bestT))))
        End Function

        Public Sub RenderAllMeshes(Optional sorted As Boolean = False)
        End Sub
    End Class

    Public Class TVCollisionResult
        Private ReadOnly mesh As TVMesh
        Private ReadOnly impact As D3DVECTOR

        Public Sub New()
        End Sub

        Friend Sub New(hit As TVMesh, point As D3DVECTOR)
            mesh = hit : impact = point
        End Sub

        Public Function IsCollision() As Boolean
            Return mesh IsNot Nothing
        End Function

        Public Function GetCollisionMesh() As TVMesh
            Return mesh
        End Function

        Public Function GetImpactPoint() As D3DVECTOR
            Return impact
        End Function
    End Class

    Public Class _TVMesh
        Friend Shared ReadOnly Live As New List(Of TVMesh)
        Private name As String = ""
        Private enabled As Boolean = True
        Private position, rotation As D3DVECTOR
        Private scale As D3DVECTOR = TVMathLibrary.Vec(1, 1, 1)
        Private vertices As New List(Of D3DVECTOR)
        Private material, texture, color As Integer
        Public Property Tag As String
        ''' <summary>A built mesh is empty until it is sized or loaded from a file; only then can it be picked.</summary>
        Friend HasShape As Boolean

        Public Sub SetMeshName(meshName As String)
            name = meshName
        End Sub

        Public Function GetMeshName() As String
            Return name
        End Function

        Public Sub Enable(enable As Boolean)
            enabled = enable
        End Sub

        Public Function IsMeshEnabled() As Boolean
            Return enabled
        End Function

        Public Sub Destroy()
            enabled = False
            vertices.Clear()
            Live.Remove(Me)
        End Sub

        Public Sub SetPosition(x As Single, y As Single, z As Single)
            position = TVMathLibrary.Vec(x, y, z)
        End Sub

        Public Function GetPosition() As D3DVECTOR
            Return position
        End Function

        ''' <summary>Angles in degrees about x, y and z.</summary>
        Public Sub SetRotation(x As Single, y As Single, z As Single)
            rotation = TVMathLibrary.Vec(x, y, z)
        End Sub

        Public Function GetRotation() As D3DVECTOR
            Return rotation
        End Function

        ''' <summary>Relative adds the angle to the current one; otherwise it replaces it.</summary>
        Public Sub RotateX(angle As Single, Optional relative As Boolean = True)
            rotation.x = If(relative, rotation.x, 0) + angle
        End Sub

        Public Sub RotateY(angle As Single, Optional relative As Boolean = True)
            rotation.y = If(relative, rotation.y, 0) + angle
        End Sub

        Public Sub RotateZ(angle As Single, Optional relative As Boolean = True)
            rotation.z = If(relative, rotation.z, 0) + angle
        End Sub

        Public Sub ScaleMesh(x As Single, y As Single, z As Single)
            scale = TVMathLibrary.Vec(x, y, z)
            HasShape = True
        End Sub

        Public Function GetMeshScale() As D3DVECTOR
            Return scale
        End Function

        ''' <summary>World matrix: scale, then rotation about z, x and y, then translation.</summary>
        Public Function GetMatrix() As D3DMATRIX
            Dim m As D3DMATRIX = TVMathLibrary.Multiply(TVMathLibrary.Scaling(scale), TVMathLibrary.Rotation(rotation))
            m.m41 = position.x : m.m42 = position.y : m.m43 = position.z
            Return m
        End Function

        Public Function GetWorldPosition(localPosition As D3DVECTOR) As D3DVECTOR
            Dim result As D3DVECTOR
            TVMathLibrary.TVVec3TransformCoord(result, localPosition, GetMatrix())
            Return result
        End Function

        Public Sub SetMaterial(materialIndex As Integer, Optional group As Integer = -1)
            material = materialIndex
        End Sub

        Public Sub SetTexture(textureIndex As Integer, Optional group As Integer = -1)
            texture = textureIndex
        End Sub

        Public Sub SetColor(newColor As Integer, Optional onlyVertices As Boolean = False)
            color = newColor
        End Sub

        ''' <summary>
        ''' Every argument is ignored and no normal map is attached, unlike the engine, which
        ''' bump-maps the mesh with that texture.
        ''' </summary>
        Public Sub SetBumpMapping(enable As Boolean, normalTexture As Integer, Optional a As Integer = -1, Optional b As Integer = -1, Optional c As Single = 0)
        End Sub

        Public Sub ShowBoundingBox(show As Boolean)
        End Sub

        ''' <summary>
        ''' Stays 0 for built and loaded meshes alike, because nothing here fills the vertex list
        ''' and DuplicateMesh only copies it. The engine counts the vertices of the loaded geometry.
        ''' On such a mesh, MoveVertex throws ArgumentOutOfRangeException for any index.
        ''' </summary>
        Public Function GetVertexCount() As Integer
            Return vertices.Count
        End Function

        Public Sub MoveVertex(index As Integer, x As Single, y As Single, z As Single, Optional relative As Boolean = False)
            Dim v As D3DVECTOR = TVMathLibrary.Vec(x, y, z)
            If relative Then v = TVMathLibrary.VAdd(vertices(index), v)
            vertices(index) = v
        End Sub

        ''' <summary>No file reader: a mesh file only has to exist.</summary>
        Public Function LoadXFile(fileName As String, Optional loadTextures As Boolean = True, Optional loadMaterials As Boolean = True) As Boolean
            HasShape = HasShape OrElse IO.File.Exists(fileName)
            Return IO.File.Exists(fileName)
        End Function

        Public Function Load3DSMesh(fileName As String, Optional a As Boolean = True, Optional b As Boolean = True, Optional c As Boolean = False, Optional d As Boolean = True, Optional e As Boolean = True) As Boolean
            HasShape = HasShape OrElse IO.File.Exists(fileName)
            Return IO.File.Exists(fileName)
        End Function

        Public Function DuplicateMesh(newName As String) As TVMesh
            Dim copy As TVMesh = CType(MemberwiseClone(), TVMesh)
            copy.name = newName
            copy.vertices = New List(Of D3DVECTOR)(vertices)
            Live.Add(copy)
            Return copy
        End Function
    End Class

    Public Class TVMesh
        Inherits _TVMesh
    End Class

    Public Class TVScreen2DImmediate
        Public Sub ACTION_Begin2D()
        End Sub

        Public Sub ACTION_End2D()
        End Sub

        Public Sub DRAW_Line3D(x1 As Single, y1 As Single, z1 As Single, x2 As Single, y2 As Single, z2 As Single, color1 As Integer, Optional color2 As Integer = -2)
        End Sub
    End Class

    Public Class _TVScreen2DText
        Private ReadOnly fonts As New List(Of Font)

        ''' <summary>Returns the index of the new font.</summary>
        Public Function TextureFont_Create(name As String, fontName As String, size As Single, Optional bold As Boolean = False, Optional underline As Boolean = False, Optional italic As Boolean = False, Optional international As Boolean = False) As Integer
            ' name and international are not kept, and only a GDI+ Font is made. The engine builds
            ' a texture font that the draw calls then render.
            fonts.Add(New Font(fontName, size, CType(If(bold, 1, 0) Or If(italic, 2, 0) Or If(underline, 4, 0), FontStyle)))
            Return fonts.Count - 1
        End Function

        Public Sub ACTION_BeginText()
        End Sub

        Public Sub ACTION_EndText()
        End Sub

        Public Sub TextureFont_DrawTextFontID(text As String, x As Single, y As Single, color As Integer, fontId As Integer)
        End Sub

        Public Sub TextureFont_DrawBillboardText(text As String, x As Single, y As Single, z As Single, color As Integer, fontId As Integer, Optional scaleX As Single = 1, Optional scaleY As Single = 1)
        End Sub
    End Class

    Public Class TVScreen2DText
        Inherits _TVScreen2DText
    End Class

    Public Class TVMaterialFactory
        Private ReadOnly names As New List(Of String) From {Nothing}
        Private ReadOnly materials As New List(Of Single()) From {Nothing}

        ''' <summary>The index of the material of that name, 0 when there is none.</summary>
        Default Public ReadOnly Property Item(name As String) As Integer
            Get
                Return Math.Max(0, names.IndexOf(name))
            End Get
        End Property

        ''' <summary>Returns the index (from 1) of the new material; each holds ambient, diffuse, specular and emissive RGBA and the power.</summary>
        Public Function CreateMaterial(Optional name As String = "") As Integer
            names.Add(name)
            materials.Add(New Single(16) {})
            Return materials.Count - 1
        End Function

        Public Sub DeleteMaterial(index As Integer)
            If index > 0 Then names(index) = Nothing : materials(index) = Nothing
        End Sub

        Private Sub SetColour(index As Integer, offset As Integer, r As Single, g As Single, b As Single, a As Single)
            Dim m As Single() = materials(index)
            m(offset) = r : m(offset + 1) = g : m(offset + 2) = b : m(offset + 3) = a
        End Sub

        Public Sub SetAmbient(index As Integer, r As Single, g As Single, b As Single, a As Single)
            SetColour(index, 0, r, g, b, a)
        End Sub

        Public Sub SetDiffuse(index As Integer, r As Single, g As Single, b As Single, a As Single)
            SetColour(index, 4, r, g, b, a)
        End Sub

        Public Sub SetSpecular(index As Integer, r As Single, g As Single, b As Single, a As Single)
            SetColour(index, 8, r, g, b, a)
        End Sub

        Public Sub SetEmissive(index As Integer, r As Single, g As Single, b As Single, a As Single)
            SetColour(index, 12, r, g, b, a)
        End Sub

        Public Sub SetPower(index As Integer, power As Single)
            materials(index)(16) = power
        End Sub
    End Class

    Public Class TVTextureFactory
        Private ReadOnly textures As New List(Of String)

        ''' <summary>Returns the index of the texture, or 0 when the file is missing.</summary>
        Public Function LoadTexture(fileName As String, Optional name As String = "", Optional width As Integer = -1, Optional height As Integer = -1, Optional colorKey As CONST_TV_COLORKEY = CONST_TV_COLORKEY.TV_COLORKEY_NO, Optional a As Boolean = True, Optional b As Boolean = True) As Integer
            ' The method only checks that the file exists and keeps its path. No image is read,
            ' and name, size and colour key are ignored, where the engine loads the image into a
            ' texture.
            If Not IO.File.Exists(fileName) Then Return 0
            textures.Add(fileName)
            Return textures.Count
        End Function

        Public Sub DeleteTexture(index As Integer)
            If index > 0 AndAlso index <= textures.Count Then textures(index - 1) = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Keyboard and mouse state, read from the Windows Forms messages before the controls get them: the keys and mouse
    ''' buttons held, and where the mouse last was, in the render window's coordinates.
    ''' </summary>
    Public Class TVInputEngine
        Implements IMessageFilter
        Private ReadOnly keysDown As New HashSet(Of Integer)
        Private mouse, lastRead As Point
        Private ReadOnly buttons(2) As Boolean
        Private roll As Integer

        Public Sub New()
            Application.AddMessageFilter(Me)
        End Sub

        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg = &H100 Then keysDown.Add(m.WParam.ToInt32())
            If m.Msg = &H101 Then keysDown.Remove(m.WParam.ToInt32())
            If m.Msg = &H20A Then roll += SignedWord(m.WParam.ToInt64() >> 16) \ 120
            If m.Msg >= &H200 AndAlso m.Msg <= &H208 Then
                ' Mouse move, then down and up of the left (201, 202), right (204, 205) and middle (207, 208) button.
                Dim c As Control = Control.FromHandle(m.HWnd), l As Integer = m.LParam.ToInt32()
                If c IsNot Nothing AndAlso Not c.IsDisposed AndAlso TVEngine.Window IsNot Nothing AndAlso Not TVEngine.Window.IsDisposed Then mouse = TVEngine.Window.PointToClient(c.PointToScreen(New Point(SignedWord(l), SignedWord(l >> 16))))
                If m.Msg > &H200 Then buttons((m.Msg - &H201) \ 3) = ((m.Msg - &H201) Mod 3 = 0)
            End If
            Return False
        End Function

        ''' <summary>The low 16 bits of a message word as the signed number they hold (wheel delta, client coordinates).</summary>
        Private Shared Function SignedWord(v As Long) As Integer
            Return (CInt(v And &HFFFF) Xor &H8000) - &H8000
        End Function

        Public Function IsKeyPressed(key As CONST_TV_KEY) As Boolean
            Return keysDown.Contains(key)
        End Function

        Public Sub GetAbsMouseState(ByRef x As Integer, ByRef y As Integer, Optional ByRef button1 As Boolean = False, Optional ByRef button2 As Boolean = False, Optional ByRef button3 As Boolean = False)
            x = mouse.X : y = mouse.Y
            button1 = buttons(0) : button2 = buttons(1) : button3 = buttons(2)
        End Sub

        ''' <summary>The mouse's movement since the last call, the buttons held and the wheel's notches turned so far.</summary>
        Public Sub GetMouseState(ByRef x As Integer, ByRef y As Integer, Optional ByRef button1 As Boolean = False, Optional ByRef button2 As Boolean = False, Optional ByRef button3 As Boolean = False, Optional ByRef wheel As Integer = 0)
            x = mouse.X - lastRead.X : y = mouse.Y - lastRead.Y
            lastRead = mouse
            button1 = buttons(0) : button2 = buttons(1) : button3 = buttons(2)
            wheel = roll
        End Sub
    End Class

    ''' <summary>Vector, matrix and plane maths on the DirectX types.</summary>
    Public Class TVMathLibrary

        Friend Shared Function Vec(x As Single, y As Single, z As Single) As D3DVECTOR
            Return New D3DVECTOR With {.x = x, .y = y, .z = z}
        End Function

        Friend Shared Function VAdd(a As D3DVECTOR, b As D3DVECTOR) As D3DVECTOR
            Return Vec(a.x + b.x, a.y + b.y, a.z + b.z)
        End Function

        Friend Shared Function Cross(a As D3DVECTOR, b As D3DVECTOR) As D3DVECTOR
            Return Vec(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x)
        End Function

        Public Function VSubtract(a As D3DVECTOR, b As D3DVECTOR) As D3DVECTOR
            Return Vec(a.x - b.x, a.y - b.y, a.z - b.z)
        End Function

        Public Sub TVVec3Subtract(ByRef result As D3DVECTOR, a As D3DVECTOR, b As D3DVECTOR)
            result = VSubtract(a, b)
        End Sub

        Public Function VScale(v As D3DVECTOR, s As Single) As D3DVECTOR
            Return Vec(v.x * s, v.y * s, v.z * s)
        End Function

        Public Function VDotProduct(a As D3DVECTOR, b As D3DVECTOR) As Single
            Return a.x * b.x + a.y * b.y + a.z * b.z
        End Function

        Public Function VModulus(v As D3DVECTOR) As Single
            Return CSng(Math.Sqrt(VDotProduct(v, v)))
        End Function

        ''' <summary>1 when the two vectors are equal, else 0.</summary>
        Public Function VCompare(a As D3DVECTOR, b As D3DVECTOR) As Integer
            Return If(a.x = b.x AndAlso a.y = b.y AndAlso a.z = b.z, 1, 0)
        End Function

        Public Sub TVVec3Normalize(ByRef result As D3DVECTOR, v As D3DVECTOR)
            Dim length As Single = VModulus(v)
            result = If(length = 0, v, VScale(v, 1 / length))
        End Sub

        ''' <summary>Transforms the point by the matrix (row vector, w = 1) and divides by w.</summary>
        Public Shared Sub TVVec3TransformCoord(ByRef result As D3DVECTOR, v As D3DVECTOR, m As D3DMATRIX)
            Dim w As Single = v.x * m.m14 + v.y * m.m24 + v.z * m.m34 + m.m44
            If w = 0 Then w = 1
            result = Vec((v.x * m.m11 + v.y * m.m21 + v.z * m.m31 + m.m41) / w,
                         (v.x * m.m12 + v.y * m.m22 + v.z * m.m32 + m.m42) / w,
                         (v.x * m.m13 + v.y * m.m23 + v.z * m.m33 + m.m43) / w)
        End Sub

        ''' <summary>Inverts the matrix by Gauss-Jordan elimination; the determinant comes back in det.</summary>
        Public Sub TVMatrixInverse(ByRef result As D3DMATRIX, ByRef det As Single, m As D3DMATRIX)
            Dim a As Double(,) = ToArray(m), inv As Double(,) = ToArray(Scaling(Vec(1, 1, 1)))
            Dim d As Double = 1
            For c As Integer = 0 To 3
                Dim p As Integer = c
                For r As Integer = c + 1 To 3
                    If Math.Abs(a(r, c)) > Math.Abs(a(p, c)) Then p = r
                Next
                If a(p, c) = 0 Then det = 0 : Return
                If p <> c Then d = -d
                For k As Integer = 0 To 3
                    Dim t As Double = a(c, k) : a(c, k) = a(p, k) : a(p, k) = t
                    t = inv(c, k) : inv(c, k) = inv(p, k) : inv(p, k) = t
                Next
                Dim pivot As Double = a(c, c)
                d *= pivot
                For k As Integer = 0 To 3
                    a(c, k) /= pivot : inv(c, k) /= pivot
                Next
                For r As Integer = 0 To 3
                    If r <> c AndAlso a(r, c) <> 0 Then
                        Dim f As Double = a(r, c)
                        For k As Integer = 0 To 3
                            a(r, k) -= f * a(c, k) : inv(r, k) -= f * inv(c, k)
                        Next
                    End If
                Next
            Next
            det = CSng(d)
            result = FromArray(inv)
        End Sub

        ''' <summary>Where the segment from p1 to p2 meets the plane; False when it does not.</summary>
        Public Function GetPlaneIntersection(ByRef result As D3DVECTOR, p1 As D3DVECTOR, p2 As D3DVECTOR, plane As D3DPLANE) As Boolean
            Dim n As D3DVECTOR = Vec(plane.a, plane.b, plane.c)
            Dim d1 As Single = VDotProduct(n, p1) + plane.d, d2 As Single = VDotProduct(n, p2) + plane.d
            If d1 = d2 OrElse (d1 > 0 AndAlso d2 > 0) OrElse (d1 < 0 AndAlso d2 < 0) Then Return False
            result = VAdd(p1, VScale(VSubtract(p2, p1), d1 / (d1 - d2)))
            Return True
        End Function

        Friend Shared Function Scaling(s As D3DVECTOR) As D3DMATRIX
            Return New D3DMATRIX With {.m11 = s.x, .m22 = s.y, .m33 = s.z, .m44 = 1}
        End Function

        ''' <summary>Rotation about z, then x, then y (degrees), as yaw-pitch-roll.</summary>
        Friend Shared Function Rotation(r As D3DVECTOR) As D3DMATRIX
            Dim x As Double = r.x * Math.PI / 180, y As Double = r.y * Math.PI / 180, z As Double = r.z * Math.PI / 180
            Dim rz As New D3DMATRIX With {.m11 = Math.Cos(z), .m12 = Math.Sin(z), .m21 = -Math.Sin(z), .m22 = Math.Cos(z), .m33 = 1, .m44 = 1}
            Dim rx As New D3DMATRIX With {.m11 = 1, .m22 = Math.Cos(x), .m23 = Math.Sin(x), .m32 = -Math.Sin(x), .m33 = Math.Cos(x), .m44 = 1}
            Dim ry As New D3DMATRIX With {.m11 = Math.Cos(y), .m13 = -Math.Sin(y), .m22 = 1, .m31 = Math.Sin(y), .m33 = Math.Cos(y), .m44 = 1}
            Return Multiply(Multiply(rz, rx), ry)
        End Function

        Friend Shared Function Multiply(a As D3DMATRIX, b As D3DMATRIX) As D3DMATRIX
            Dim x As Double(,) = ToArray(a), y As Double(,) = ToArray(b), r(3, 3) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        r(i, j) += x(i, k) * y(k, j)
                    Next
                Next
            Next
            Return FromArray(r)
        End Function

        Private Shared Function ToArray(m As D3DMATRIX) As Double(,)
            Return {{m.m11, m.m12, m.m13, m.m14}, {m.m21, m.m22, m.m23, m.m24}, {m.m31, m.m32, m.m33, m.m34}, {m.m41, m.m42, m.m43, m.m44}}
        End Function

        Private Shared Function FromArray(a As Double(,)) As D3DMATRIX
            Return New D3DMATRIX With {.m11 = a(0, 0), .m12 = a(0, 1), .m13 = a(0, 2), .m14 = a(0, 3), .m21 = a(1, 0), .m22 = a(1, 1), .m23 = a(1, 2), .m24 = a(1, 3),
                                       .m31 = a(2, 0), .m32 = a(2, 1), .m33 = a(2, 2), .m34 = a(2, 3), .m41 = a(3, 0), .m42 = a(3, 1), .m43 = a(3, 2), .m44 = a(3, 3)}
        End Function
    End Class

End Namespace
