Imports TrueVision3D
Imports DxVBLibA

' Form3D: target frames, target planes, hard and lease lines in the 3D scene.
Partial Public Class Form3D
    Public ScratchDistanceRec As Proximity.DistRec
    Public SF_ArrowHeads As New ArrowHeads
    ''' <summary>
    ''' Builds a target window frame of Width x Depth (field units) and Thickness, in Color with
    ''' Translucency (percent); blnCurrent frames float with the look-at point, the others stay at
    ''' the end of the plan.
    ''' </summary>
    Public Sub BuildTargetFrame(ByRef Frame As TVMesh, ByVal Scale As Double, ByVal blnVisible As Boolean, ByVal Color As Integer, ByVal Translucency As Integer,
                                ByVal Name As String, ByVal Width As Double, ByVal Depth As Double, ByVal Thickness As Double, ByVal blnCurrent As Boolean)
        If Frame Is Nothing Then Frame = Scene.CreateMeshBuilder(Name)
        Frame.SetMeshName(Name)
        Dim c As Color = System.Drawing.Color.FromArgb(Color)
        Dim m As Integer = MatFactory(Name)
        If m = 0 Then m = MatFactory.CreateMaterial(Name)
        MatFactory.SetDiffuse(m, c.R / 255.0F, c.G / 255.0F, c.B / 255.0F, Translucency / 100.0F)
        Frame.SetMaterial(m, -1)
        Frame.SetColor(Color)
        Frame.ScaleMesh(CSng(Width * Scale * 0.05), CSng(Thickness * 0.05), CSng(Depth * Scale * 0.05))
        Frame.Enable(blnVisible AndAlso If(blnCurrent, blnFloatFrame, blnStaticFrame))
    End Sub

    ''' <summary>
    ''' Draws the texture of target plane TargID: a grid every tenth of SideB and, when given (not
    ''' -99999999.99), the line from the start to the end point crossing it. Saved under SightImages
    ''' and put on the plane's mesh.
    ''' </summary>
    Public Sub BuildTextureForPlaneTarget(ByVal TargID As Integer, ByVal SideB As Double, ByVal StartNS As Double, ByVal StartTVD As Double, ByVal StartEW As Double,
                                          ByVal EndNS As Double, ByVal EndTVD As Double, ByVal EndEW As Double)
        If Not XTARGETS.IsContain(TargID) Then Exit Sub
        Dim x As XTarget = XTARGETS(CStr(TargID))
        Dim row As Dataset_Target.TARGETSRow = x.TargetInfo
        Const px As Integer = 256
        Dim file As String = IO.Path.Combine(ApplicationPath, "SightImages", CurProject.FieldID & "_" & CurProject.Project_ID & "_" & TargID & ".bmp")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        Using bmp As New Bitmap(px, px), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.FromArgb(-row.Color))
            For k As Integer = 0 To 10
                Dim p As Integer = CInt(k * (px - 1) / 10)
                g.DrawLine(Pens.Gray, p, 0, p, px) : g.DrawLine(Pens.Gray, 0, p, px, p)
            Next
            If StartNS <> -99999999.99 AndAlso EndNS <> -99999999.99 AndAlso SideB > 0 Then
                Dim c As D3DVECTOR = x.Centre()
                Dim toPx = Function(ns As Double, ew As Double) New PointF(CSng((ew - c.z) / SideB * px + px / 2), CSng(px / 2 - (ns - c.x) / SideB * px))
                Using pen As New Pen(Color.Red, 3)
                    g.DrawLine(pen, toPx(StartNS, StartEW), toPx(EndNS, EndEW))
                End Using
            End If
            bmp.Save(file, Imaging.ImageFormat.Bmp)
        End Using
        If x.TargetMesh IsNot Nothing Then x.TargetMesh.SetTexture(TextureFactory.LoadTexture(file, "TP" & TargID), -1)
    End Sub

    ''' <summary>Sizes the cross-hair handle of target plane Index (made on first use) to its side B.</summary>
    Public Sub ScaleHandleForTP(ByVal PlaneMesh As TVMesh, ByVal Index As Integer, ByVal SideB As Double)
        If PlaneMesh Is Nothing Then Exit Sub
        Dim h As TVMesh = GetMesh("Handle" & Index)
        If h Is Nothing Then h = Scene.CreateMeshBuilder("Handle" & Index)
        h.Tag = PlaneMesh.GetMeshName
        Dim s As Single = CSng(Math.Max(SideB, 1) * 0.05 / 20)
        h.ScaleMesh(s, s, s)
        h.Enable(PlaneMesh.IsMeshEnabled)
    End Sub

    ''' <summary>
    ''' Rebuilds the mesh of a hard or lease line from its points: PolySides becomes the number of
    ''' points, the wall is WallThickness wide; blnQuiet skips the new frame.
    ''' </summary>
    Public Sub CreateHardLine(ByVal Mesh As TVMesh, ByVal Points As DataTable, ByVal WallThickness As Double, ByRef PolySides As Integer, ByVal IsInner As Boolean, ByVal blnQuiet As Boolean)
        If Mesh Is Nothing OrElse Points Is Nothing Then Exit Sub
        Dim x As XTarget = Nothing
        For i As Integer = 1 To XTARGETS.Count
            If XTARGETS(i).TargetMesh Is Mesh Then x = XTARGETS(i) : Exit For
        Next
        If x Is Nothing Then Exit Sub
        PolySides = Points.Rows.Count
        x.TargetInfo.Field6 = If(IsInner, 1, 0)
        x.TargetInfo.Field5 = WallThickness
        x.BuildTargetMesh(Mesh, x.TargetInfo, Points)
        Dim minE, maxE, minN, maxN As Double
        minE = Double.MaxValue : minN = Double.MaxValue : maxE = Double.MinValue : maxN = Double.MinValue
        For Each v As D3DVECTOR In x.mvarXVertex
            minN = Math.Min(minN, v.x) : maxN = Math.Max(maxN, v.x) : minE = Math.Min(minE, v.z) : maxE = Math.Max(maxE, v.z)
        Next
        Mesh.ScaleMesh(CSng(Math.Max(maxN - minN, WallThickness) * 0.05), CSng(Math.Max(x.TargetInfo.Thickness, 1) * 0.05), CSng(Math.Max(maxE - minE, WallThickness) * 0.05))
        If Not blnQuiet Then ActivateRenderTV()
    End Sub

    ''' <summary>Draws the outline of hard or lease line Index: top, bottom and the posts between them.</summary>
    Public Sub Draw3DLinesForHardLine(ByVal indexViewport As Short, ByVal Index As Integer)
        Dim x As XTarget = XTARGETS(Index)
        If x Is Nothing OrElse x.IsDeleted OrElse x.TargetMesh Is Nothing OrElse Not x.TargetMesh.IsMeshEnabled OrElse x.mvarXVertex Is Nothing Then Exit Sub
        If x.TargetInfo.SHAPE <> "HARD LINE" AndAlso x.TargetInfo.SHAPE <> "LEASE LINE" Then Exit Sub
        Dim c As Integer = Color.FromArgb(255, Color.FromArgb(-x.TargetInfo.Color)).ToArgb
        Dim t() As D3DVECTOR = x.mvarXVertex, b() As D3DVECTOR = x.mvarXBottomVertex
        For k As Integer = 0 To t.Length - 1
            If k > 0 Then
                Line3D(t(k - 1), t(k), c) : Line3D(b(k - 1), b(k), c)
            End If
            Line3D(t(k), b(k), c)
        Next
    End Sub

    Private Sub Line3D(ByVal a As D3DVECTOR, ByVal b As D3DVECTOR, ByVal c As Integer)
        Scr.DRAW_Line3D(a.x * 0.05F, -a.y * 0.05F, -a.z * 0.05F, b.x * 0.05F, -b.y * 0.05F, -b.z * 0.05F, c, c)
    End Sub

    ''' <summary>Applies the edited points of TARGPOLY to the hard or lease line at IndTarget and redraws it.</summary>
    Public Sub UpdateHardOrLeaseLine(ByVal Poly As DataTable)
        If IndTarget < 1 OrElse IndTarget > XTARGETS.Count Then Exit Sub
        Dim x As XTarget = XTARGETS(IndTarget)
        Dim pts As DataTable = Poly.Clone
        For Each r As DataRow In Poly.Select("[TARG ID] = " & x.TargetInfo.TARG_ID, "ORDER")
            pts.ImportRow(r)
        Next
        x.PointsTable = pts
        Dim sides As Integer = x.TargetInfo.Polysides
        CreateHardLine(x.TargetMesh, pts, x.TargetInfo.Field5, sides, x.TargetInfo.Field6 <> 0, False)
        x.TargetInfo.Polysides = sides
        x.PolySides = sides
        indexTargetNeedProcessed = IndTarget
        RefreshCharts()
        UpdateTargetToServer(x.TargetInfo.Field3)
    End Sub

    ''' <summary>
    ''' Least horizontal distances from the look-at point to the inner (dblMinInnerLH) and the outer
    ''' (dblMinOuterLH) lease lines; 1e9 when there is none or the warning is off.
    ''' </summary>
    Public Sub ProcessLeaseLineDist()
        dblMinInnerLH = 1000000000.0 : dblMinOuterLH = 1000000000.0
        If Not blnWarningLeaseLine OrElse XTARGETS Is Nothing Then Exit Sub
        For i As Integer = 1 To XTARGETS.Count
            Dim x As XTarget = XTARGETS(i)
            If x.IsDeleted OrElse x.TargetInfo.RowState = DataRowState.Deleted OrElse x.TargetInfo.RowState = DataRowState.Detached Then Continue For
            If x.TargetInfo.SHAPE <> "LEASE LINE" OrElse x.mvarXVertex Is Nothing Then Continue For
            Dim d As Double = Double.MaxValue
            For k As Integer = 1 To x.mvarXVertex.Length - 1
                d = Math.Min(d, SegmentDistance(curPoint.NS, curPoint.EW, x.mvarXVertex(k - 1), x.mvarXVertex(k)))
            Next
            If x.mvarXVertex.Length = 1 Then d = Math.Sqrt((curPoint.NS - x.mvarXVertex(0).x) ^ 2 + (curPoint.EW - x.mvarXVertex(0).z) ^ 2)
            If x.TargetInfo.Field6 <> 0 Then dblMinInnerLH = Math.Min(dblMinInnerLH, d) Else dblMinOuterLH = Math.Min(dblMinOuterLH, d)
        Next
    End Sub

    Private Function SegmentDistance(ByVal ns As Double, ByVal ew As Double, ByVal a As D3DVECTOR, ByVal b As D3DVECTOR) As Double
        Dim dx As Double = b.x - a.x, dz As Double = b.z - a.z, l2 As Double = dx * dx + dz * dz
        Dim t As Double = If(l2 = 0, 0, Math.Max(0, Math.Min(1, ((ns - a.x) * dx + (ew - a.z) * dz) / l2)))
        Return Math.Sqrt((ns - a.x - t * dx) ^ 2 + (ew - a.z - t * dz) ^ 2)
    End Function

    ''' <summary>
    ''' For a horizontal target plane through a station at subsea TVD, closure Cl/ClDir: PlaneTVD is
    ''' the depth of the first target when it is a plane (else the station's TVD) and Sight the
    ''' plane's apparent dip along the well's azimuth (else 90 - Inc).
    ''' </summary>
    Public Sub GetParametersForTargetPlane(ByVal TVD As Double, ByVal Cl As Double, ByVal ClDir As Double, ByVal Inc As Double, ByVal Azm As Double, ByRef Sight As Double, ByRef PlaneTVD As Double)
        Dim first As XTarget = If(XTARGETS IsNot Nothing AndAlso XTARGETS.FirstIndex > 0, XTARGETS(CStr(XTARGETS.FirstIndex)), Nothing)
        If first IsNot Nothing AndAlso first.TargetInfo.TARGETTYPE = "PLANE" Then
            Dim ns As Double = Cl * Math.Cos(ClDir * Math.PI / 180), ew As Double = Cl * Math.Sin(ClDir * Math.PI / 180)
            PlaneTVD = PlaneTVDAt(first, ns, ew)
            Sight = Math.Atan(Math.Tan(first.TargetInfo.RKB_DIP * Math.PI / 180) * Math.Cos((Azm - first.TargetInfo.RKB_DIRECTION) * Math.PI / 180)) * 180 / Math.PI
        Else
            PlaneTVD = TVD
            Sight = 90 - Inc
        End If
    End Sub

    ''' <summary>False when curve WellID has a live target plane (Index is then its position in XTARGETS), True when one must be made.</summary>
    Public Function SearchTargetPlaneTL(ByVal WellID As Integer, ByRef Index As Integer) As Boolean
        Return SearchTargetOfCurve(WellID, Index, True)
    End Function

    ''' <summary>False when target line WellID's plan has a live PBHL target (Index is then its position), True when one must be made.</summary>
    Public Function SearchPBHLForTL(ByVal WellID As Integer, ByRef Index As Integer) As Boolean
        Dim root As Integer = If(CurXSurveys.IsContain(WellID), CurXSurveys(CStr(WellID)).RootPlanID, 0)
        Return SearchTargetOfCurve(root, Index, False)
    End Function

    Private Function SearchTargetOfCurve(ByVal CurveID As Integer, ByRef Index As Integer, ByVal blnPlane As Boolean) As Boolean
        If XTARGETS Is Nothing OrElse CurveID <= 0 Then Return True
        For i As Integer = 1 To XTARGETS.Count
            With XTARGETS(i)
                If .IsDeleted OrElse .TargetInfo.RowState = DataRowState.Deleted OrElse .TargetInfo.RowState = DataRowState.Detached Then Continue For
                If Val(.TargetInfo("Field10") & "") = CurveID AndAlso (.TargetInfo.TARGETTYPE = "PLANE") = blnPlane Then Index = i : Return False
            End With
        Next
        Return True
    End Function
End Class

''' <summary>The three arrows of the error ellipsoid's axes in the 3D scene.</summary>
Public Class ArrowHeads
    Public EigenVectors(2) As TVMesh

    ''' <summary>Lays arrow Index from From to ToPoint, Size wide, in Color; shown when blnShow.</summary>
    Public Sub PlaceArrow(ByVal From As D3DVECTOR, ByVal ToPoint As D3DVECTOR, ByVal Size As Single, ByVal Color As Color, ByVal Index As Integer, ByVal blnShow As Boolean)
        If EigenVectors(Index) Is Nothing Then EigenVectors(Index) = Scene.CreateMeshBuilder("EigenVector" & Index)
        Dim m As TVMesh = EigenVectors(Index)
        Dim d As D3DVECTOR = TV8math.VSubtract(ToPoint, From)
        Dim len As Single = TV8math.VModulus(d)
        m.SetColor(Color.ToArgb)
        m.SetRotation(0, 0, 0)
        m.ScaleMesh(Size * 0.01F, len, Size * 0.01F)
        m.SetPosition((From.x + ToPoint.x) / 2, (From.y + ToPoint.y) / 2, (From.z + ToPoint.z) / 2)
        If len > 0 Then
            m.RotateZ(CSng(Math.Acos(Math.Max(-1, Math.Min(1, d.y / len))) * 180 / Math.PI), False)
            m.RotateY(CSng(Math.Atan2(-d.z, d.x) * 180 / Math.PI), False)
        End If
        m.Enable(blnShow)
    End Sub
End Class

''' <summary>The scene's template meshes, shared by the 3D form and the NAV module.</summary>
Public Module SceneTemplates
    Private mTemplateStation As TVMesh

    ''' <summary>The hidden station mesh that station, casing and test meshes are copied from; made on first use.</summary>
    Public ReadOnly Property TemplateStation As TVMesh
        Get
            If mTemplateStation Is Nothing AndAlso Scene IsNot Nothing Then
                mTemplateStation = Scene.CreateMeshBuilder("TemplateStation")
                mTemplateStation.Enable(False)
            End If
            Return mTemplateStation
        End Get
    End Property
End Module
