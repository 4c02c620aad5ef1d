Imports TrueVision3D
Imports DxVBLibA

''' <summary>How a record is to be written back to the RT server (the codes of AddUpdateDelete_Target).</summary>
Public Enum UpsertAction
    None = 0
    Add = 1
    Update = 2
    Delete = 3
End Enum

''' <summary>
''' One target of the project: its TARGETS row, its outline (TARGPOLY points or the shape's own
''' outline) and the meshes that show it in the 3D scene (field units times 0.05, x = NS,
''' y = -TVD, z = -EW).
''' </summary>
Public Class XTarget
    Public TargetInfo As Dataset_Target.TARGETSRow
    Public Index As Integer
    Public TargetMesh As TVMesh
    Public TarTextMesh As TVMesh
    Public PointsTable As DataTable
    Public PolySides As Integer
    Public IsDeleted As Boolean
    Public TargetUid As String = ""
    Public Action As UpsertAction
    Public mvarXVertex() As D3DVECTOR
    Public mvarXBottomVertex() As D3DVECTOR
    Public XVSPMarks, YVSPMarks, XTopViewMarks, YTopViewMarks As Single
    ''' <summary>The TARG_ID, kept so that it can be read after the row is deleted.</summary>
    Public ReadOnly TargID As Integer

    Public Sub New(ByVal Row As Dataset_Target.TARGETSRow, ByVal Index As Integer, ByVal OriginEasting As Double, ByVal OriginNorthing As Double, ByVal CreateMesh As Boolean)
        TargetInfo = Row
        Me.Index = Index
        TargID = Row.TARG_ID
        TargetUid = (Row("Field3") & "").Trim
        PolySides = Row.Polysides
        ' The label offsets that dragging saved in Field1, "xVSP|yVSP|xTop|yTop".
        Dim marks() As String = (Row("Field1") & "").Split("|"c)
        If marks.Length = 4 Then XVSPMarks = Val(marks(0)) : YVSPMarks = Val(marks(1)) : XTopViewMarks = Val(marks(2)) : YTopViewMarks = Val(marks(3))
        Dim ew, ns As Double
        NorthRefXY(True, CurProject.NorthRef, OriginEasting, OriginNorthing, Row.Easting, Row.Northing, CurProject.Convergence, 0, 0, ew, ns)
        Row.EW = ew : Row.NS = ns
        LoadData()
        If CreateMesh Then
            TargetMesh = Scene.CreateMeshBuilder("Target" & Index)
            BuildTargetMesh(TargetMesh, Row, PointsTable)
            TarTextMesh = CreateTarTextMesh()
        End If
    End Sub

    ''' <summary>
    ''' Reads the target's TARGPOLY points (in ORDER) from the 3D form's data set and rebuilds its
    ''' outline; a shape drawn from points reads them from the database when the data set holds none.
    ''' </summary>
    Public Sub LoadData()
        Dim poly As DataTable = LT_Viewer.frm3D.DataSet_Target.TARGPOLY
        PointsTable = poly.Clone
        For Each r As DataRow In poly.Select("[TARG ID] = " & TargetInfo.TARG_ID, "ORDER")
            PointsTable.ImportRow(r)
        Next
        BuildVertices()
    End Sub

    ''' <summary>
    ''' Top and bottom outline of the target in field units (x = NS, y = TVD, z = EW): square to its axis, about its centre
    ''' (Centre), the faces half its thickness either side along the axis. A shape is turned as its mesh is,
    ''' Side B toward the axis direction and Side A across it; the points of a polygon lie as they are given.
    ''' </summary>
    Private Sub BuildVertices()
        Dim t As Dataset_Target.TARGETSRow = TargetInfo
        Dim pts As New List(Of PointF)
        Dim rot As Double = AxisDirection() * Math.PI / 180, across, along As Double
        GetSides(across, along)
        Select Case t.SHAPE.ToUpper
            Case "CIRCLE", "ELLIPSE", "ELLIPSOID", "CYLINDER", "POINT"
                For k As Integer = 0 To 35
                    pts.Add(New PointF(across / 2 * Math.Sin(k * Math.PI / 18), along / 2 * Math.Cos(k * Math.PI / 18)))
                Next
            Case "RECTANGLE", "CUBE", "SQUARE", "LITH"
                For Each s As Integer() In {New Integer() {-1, -1}, New Integer() {1, -1}, New Integer() {1, 1}, New Integer() {-1, 1}}
                    pts.Add(New PointF(s(0) * across / 2, s(1) * along / 2))
                Next
            Case Else
                If PointsTable.Rows.Count = 0 Then LT_Viewer.frm3D.TARGPOLYTableAdapter.FillByTargIDAsc(PointsTable, t.TARG_ID)
                For Each r As DataRow In PointsTable.Rows
                    pts.Add(New PointF(CSng(r("X Point")), CSng(r("Y Point"))))
                Next
                If pts.Count = 0 Then pts.Add(New PointF(0, 0))
                rot = 0
        End Select
        Dim c As D3DVECTOR = Centre(), h As D3DVECTOR = AlongAxis(t.Thickness / 2), u As D3DVECTOR = AlongAxis(1)
        ReDim mvarXVertex(pts.Count - 1)
        ReDim mvarXBottomVertex(pts.Count - 1)
        For k As Integer = 0 To pts.Count - 1
            Dim dew As Double = pts(k).X * Math.Cos(rot) + pts(k).Y * Math.Sin(rot)
            Dim dns As Double = -pts(k).X * Math.Sin(rot) + pts(k).Y * Math.Cos(rot)
            ' Dipped as the mesh is: s deeper toward the dip direction, drawn in by the dip's cosine.
            Dim s As Double = dns * u.x + dew * u.z
            Dim ew As Double = c.z + dew - s * u.z / (1 + u.y)
            Dim ns As Double = c.x + dns - s * u.x / (1 + u.y)
            mvarXVertex(k) = New D3DVECTOR With {.x = ns + h.x, .y = c.y + s - h.y, .z = ew + h.z}
            mvarXBottomVertex(k) = New D3DVECTOR With {.x = ns - h.x, .y = c.y + s + h.y, .z = ew - h.z}
        Next
    End Sub

    ''' <summary>Length along the target's axis, as the 3D form moves its mesh (GetAlongHole: x = NS, y up, z = EW).</summary>
    Private Function AlongAxis(ByVal Length As Double) As D3DVECTOR
        Dim v As D3DVECTOR
        LT_Viewer.frm3D.GetAlongHole(Length, AxisDirection() * Math.PI / 180, TargetInfo.RKB_DIP * Math.PI / 180, v.x, v.y, v.z)
        Return v
    End Function

    ''' <summary>
    ''' Centre of the target in field units (x = NS, y = TVD, z = EW), as the 3D form's target panel places its mesh: moved
    ''' by TVD_Offset along the axis, Xoffset across the dip direction (GetLateral) and Yoffset down the dip within the plane.
    ''' </summary>
    Public Function Centre() As D3DVECTOR
        Dim a As D3DVECTOR = AlongAxis(TargetInfo.TVD_Offset), x, y As D3DVECTOR
        Dim dir As Double = AxisDirection() * Math.PI / 180, dip As Double = TargetInfo.RKB_DIP * Math.PI / 180
        LT_Viewer.frm3D.GetLateral(TargetInfo.Xoffset, dir, dip, x.x, x.y, x.z)
        LT_Viewer.frm3D.GetAlongHole(TargetInfo.Yoffset, dir, dip + Math.PI / 2, y.x, y.y, y.z)
        Return New D3DVECTOR With {.x = TargetInfo.NS + a.x + x.x + y.x, .y = TargetInfo.TVD - a.y - x.y - y.y, .z = TargetInfo.EW + a.z + x.z + y.z}
    End Function

    ''' <summary>The direction (degrees) the target's axis leans toward, as the 3D form's target panel enters it.</summary>
    Public Function AxisDirection() As Double
        Return If(CurProject.NorthRef = -1, TargetInfo.RKB_DIRECTION, TargetInfo.RKB_DIRECTION - CurProject.Convergence)
    End Function

    ''' <summary>
    ''' The target's width across its axis direction and along it, as the target panel sizes its mesh: a cylinder or point by
    ''' its diameter, a circle or square by Side A, other shapes by Side A across and Side B along.
    ''' </summary>
    Private Sub GetSides(ByRef Across As Double, ByRef Along As Double)
        Dim s As String = TargetInfo.SHAPE.ToUpper
        Across = If(s = "CYLINDER" OrElse s = "POINT", TargetInfo.Circle_Diameter, TargetInfo.Side_A)
        Along = If(s = "CYLINDER" OrElse s = "POINT" OrElse s = "CIRCLE" OrElse s = "SQUARE", Across, TargetInfo.Side_B)
    End Sub

    ''' <summary>Places, turns, colours and names the mesh after the row and its outline, sized as the target panel sizes it (GetSides).</summary>
    Public Sub BuildTargetMesh(ByVal Mesh As TVMesh, ByVal Row As Dataset_Target.TARGETSRow, ByVal Points As DataTable)
        If Mesh Is Nothing Then Exit Sub
        TargetInfo = Row
        PointsTable = Points
        BuildVertices()
        Mesh.SetMeshName("Target" & Index)
        Mesh.Tag = CStr(Row.TARG_ID)
        Mesh.SetColor(Row.Color)
        Dim across, along As Double
        GetSides(across, along)
        SetTargetPosition(Mesh, along, across, 0)
        Mesh.Enable(Row.Visible AndAlso Not IsDeleted)
    End Sub

    ''' <summary>
    ''' Moves the mesh to the target's position, as long as its thickness along its axis, turned toward its axis direction and
    ''' tilted by its dip as the 3D form's target panel turns it, target planes (Mode 1) and other targets alike.
    ''' </summary>
    Public Sub SetTargetPosition(ByVal Mesh As TVMesh, ByVal SideB As Double, ByVal SideA As Double, ByVal Mode As Integer)
        If Mesh Is Nothing Then Exit Sub
        Dim c As D3DVECTOR = Centre()
        With TargetInfo
            Mesh.SetPosition(CSng(c.x * 0.05), CSng(-c.y * 0.05), CSng(-c.z * 0.05))
            Mesh.ScaleMesh(CSng(Math.Max(SideB, 1) * 0.05), CSng(Math.Max(.Thickness, 1) * 0.05), CSng(Math.Max(SideA, 1) * 0.05))
            Mesh.SetRotation(0, CSng(AxisDirection()), CSng(-.RKB_DIP))
        End With
    End Sub

    ''' <summary>The label mesh above the target, named after it.</summary>
    Public Function CreateTarTextMesh() As TVMesh
        If TarTextMesh IsNot Nothing Then TarTextMesh.Destroy()
        Dim m As TVMesh = Scene.CreateMeshBuilder("TargetText" & Index)
        m.Tag = TargetInfo.NAME
        Dim c As D3DVECTOR = Centre()
        With TargetInfo
            m.SetPosition(CSng(c.x * 0.05), CSng(-(c.y - .Thickness) * 0.05), CSng(-c.z * 0.05))
            m.Enable(.Visible AndAlso Not IsDeleted)
        End With
        Return m
    End Function

    ''' <summary>Vertical section of the target along the VSP angle of the 3D form.</summary>
    Public Sub CalculateVS()
        Dim a As Double = LT_Viewer.frm3D.updVSPAngle.Value * Math.PI / 180
        TargetInfo.VS = TargetInfo.NS * Math.Cos(a) + TargetInfo.EW * Math.Sin(a)
    End Sub

    ''' <summary>Makes this the first target of the projections; Rebuild recalculates projections 5 and 6.</summary>
    Public Sub SetAsTarget1(ByVal Rebuild As Boolean)
        With ClassProjection
            .Target_1 = TargetInfo.TARG_ID
            .Tar1TVD = TargetInfo.TVD
            .Tar1NS = TargetInfo.NS
            .Tar1EW = TargetInfo.EW
        End With
        If Rebuild Then
            LT_Viewer.frm3D.CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)
            LT_Viewer.frm3D.CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
        End If
    End Sub

    ''' <summary>Makes this the second target of the projections; Rebuild recalculates projection 6.</summary>
    Public Sub SetAsTarget2(ByVal Rebuild As Boolean)
        With ClassProjection
            .Target_2 = TargetInfo.TARG_ID
            .Tar2TVD = TargetInfo.TVD
            .Tar2NS = TargetInfo.NS
            .Tar2EW = TargetInfo.EW
        End With
        If Rebuild Then LT_Viewer.frm3D.CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
    End Sub
End Class

''' <summary>
''' The project's targets, by 1-based position (a number) or by TARG_ID (a string key).
''' FirstIndex and SecondIndex hold the TARG_IDs of the first and second targets (0 for none).
''' </summary>
Public Class XTargets
    Private ReadOnly List As New List(Of XTarget)
    Private ReadOnly Keys As New Dictionary(Of String, XTarget)
    Public FirstIndex As Integer
    Public SecondIndex As Integer

    Default Public ReadOnly Property Item(ByVal Key As Object) As XTarget
        Get
            If TypeOf Key Is String Then
                Dim x As XTarget = Nothing
                Keys.TryGetValue(CStr(Key), x)
                Return x
            End If
            Dim i As Integer = CInt(Key)
            If i < 1 OrElse i > List.Count Then Return Nothing
            Return List(i - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public Function IsContain(ByVal Key As Object) As Boolean
        Return Keys.ContainsKey(CStr(Key))
    End Function

    Public Sub Add(ByVal Target As XTarget, ByVal Key As String)
        List.Add(Target)
        Keys(Key) = Target
    End Sub

    Public Function SearchByName(ByVal Name As String) As XTarget
        Return List.FirstOrDefault(Function(x) Not x.IsDeleted AndAlso x.TargetInfo.RowState <> DataRowState.Deleted AndAlso x.TargetInfo.RowState <> DataRowState.Detached AndAlso x.TargetInfo.NAME = Name)
    End Function

    ''' <summary>Removes every target and destroys its meshes.</summary>
    Public Sub ClearTargets()
        For Each x As XTarget In List
            If x.TargetMesh IsNot Nothing Then x.TargetMesh.Destroy()
            If x.TarTextMesh IsNot Nothing Then x.TarTextMesh.Destroy()
        Next
        List.Clear()
        Keys.Clear()
        FirstIndex = 0
        SecondIndex = 0
    End Sub
End Class

Partial Public Class Form3D
    ''' <summary>The TARGETS row of the target being edited from the target list.</summary>
    Private ReadOnly Property TargetListRow As Dataset_Target.TARGETSRow
        Get
            Return XTARGETS(IndTarget).TargetInfo
        End Get
    End Property

    ''' <summary>Loads the project's targets and their outlines and builds XTARGETS from them, one per row, to be drawn on the charts.</summary>
    Public Sub BuildXTargets(ByVal ProjectID As Integer)
        TARGETSTableAdapter1.FillByProjectID(DataSet_Target.TARGETS, ProjectID)
        If XTARGETS Is Nothing Then XTARGETS = New XTargets Else XTARGETS.ClearTargets()
        For i As Integer = 0 To DataSet_Target.TARGETS.Rows.Count - 1
            Dim row As Dataset_Target.TARGETSRow = DataSet_Target.TARGETS.Rows(i)
            XTARGETS.Add(New XTarget(row, i + 1, CurProject.OriginEasting, CurProject.OriginNorthing, True), CStr(row.TARG_ID))
        Next
        maxTargetWin3D = XTARGETS.Count
        ReDim Preserve chkBoxTargets(maxTargetWin3D)
        ReDim Preserve TargetAnnoVSP(maxTargetWin3D)
        ReDim Preserve TargetAnnoTopView(maxTargetWin3D)
        ' The next pass of the render loop draws every target on the charts.
        indexTargetNeedProcessed = 0
        LoopTime = 0
    End Sub
End Class
