Imports System.IO
Imports TrueVision3D
Imports DxVBLibA
Imports Surveys

' Form3D: the 3D room's grids and labels, survey markers, centre lines, projection paths, the ISCWSA
' cylinders and the scene's colour materials.
Partial Public Class Form3D

    ''' <summary>Lines every sngGridScale across a wall box (its thin side is the wall's normal): along it, and across it with blnVer.</summary>
    Private Sub DrawGridOnWall(ByVal Wall As TVMesh, ByVal blnVer As Boolean)
        If Wall Is Nothing OrElse sngGridScale <= 0 Then Exit Sub
        Dim p As D3DVECTOR = Wall.GetPosition, s As D3DVECTOR = Wall.GetMeshScale
        Dim alongX As Boolean = s.x > s.z
        Dim w As Single = If(alongX, s.x, s.z) / 2, bottom As Single = p.y - s.y / 2, top As Single = p.y + s.y / 2
        Dim y As Single = bottom
        Do While y <= top
            If alongX Then Scr.DRAW_Line3D(p.x - w, y, p.z, p.x + w, y, p.z, MajorColor) Else Scr.DRAW_Line3D(p.x, y, p.z - w, p.x, y, p.z + w, MajorColor)
            y += sngGridScale
        Loop
        If Not blnVer Then Exit Sub
        Dim t As Single = -w
        Do While t <= w
            If alongX Then Scr.DRAW_Line3D(p.x + t, bottom, p.z, p.x + t, top, p.z, MinorColor) Else Scr.DRAW_Line3D(p.x, bottom, p.z + t, p.x, top, p.z + t, MinorColor)
            t += sngGridScale
        Loop
    End Sub

    Public Sub DrawNorthGrids(ByVal blnVer As Boolean)
        DrawGridOnWall(NSWall, blnVer)
    End Sub

    Public Sub DrawSouthGrids(ByVal blnVer As Boolean)
        DrawGridOnWall(SNwall, blnVer)
    End Sub

    Public Sub DrawEastGrids(ByVal blnVer As Boolean)
        DrawGridOnWall(WEwall, blnVer)
    End Sub

    Public Sub DrawWestGrids(ByVal blnVer As Boolean)
        DrawGridOnWall(EWWall, blnVer)
    End Sub

    ''' <summary>The floor's grid, every sngGridScale, in the main view (unless indexChartGrid is 0), under the look-at point or, with ShowWholeGrid, over the whole floor.</summary>
    Public Sub DrawFloorGrids(ByVal indexViewport As Integer)
        If Floor Is Nothing OrElse indexViewport <> 0 OrElse indexChartGrid = 0 OrElse sngGridScale <= 0 Then Exit Sub
        Dim p As D3DVECTOR = Floor.GetPosition, s As D3DVECTOR = Floor.GetMeshScale
        Dim hx As Single = s.x / 2, hz As Single = s.z / 2, cx As Single = p.x, cz As Single = p.z
        If Not ShowWholeGrid Then
            hx = Math.Min(hx, sngGridScale * 5) : hz = Math.Min(hz, sngGridScale * 5)
            cx = CSng(curPoint.NS * 0.05) : cz = CSng(-curPoint.EW * 0.05)
        End If
        For t As Single = -hx To hx Step sngGridScale
            Scr.DRAW_Line3D(cx + t, p.y, cz - hz, cx + t, p.y, cz + hz, MajorColor)
        Next
        For t As Single = -hz To hz Step sngGridScale
            Scr.DRAW_Line3D(cx - hx, p.y, cz + t, cx + hx, p.y, cz + t, MajorColor)
        Next
    End Sub

    ''' <summary>The depth labels on the north and south walls, every sngGridScale above (Pos) and below (Neg) zero; shown with the wall in view when blnShow.</summary>
    Public Sub CreateTextsForCage(ByVal blnShow As Boolean)
        If NSWall Is Nothing OrElse sngGridScale <= 0 Then Exit Sub
        Dim n As D3DVECTOR = NSWall.GetPosition, so As D3DVECTOR = SNwall.GetPosition, h As Single = NSWall.GetMeshScale.y / 2
        maxAdjustedY = Math.Min(Text3DNorthPos.GetUpperBound(0), Math.Floor(Math.Max(0, n.y + h) / sngGridScale))
        minAdjustedY = -Math.Min(Text3DNorthNeg.GetUpperBound(0), Math.Floor(Math.Max(0, -(n.y - h)) / sngGridScale))
        For Each set3D In {New With {.Arr = Text3DNorthPos, .W = n, .Sign = 1, .Last = maxAdjustedY, .North = True}, New With {.Arr = Text3DSouthPos, .W = so, .Sign = 1, .Last = maxAdjustedY, .North = False},
                           New With {.Arr = Text3DNorthNeg, .W = n, .Sign = -1, .Last = -minAdjustedY, .North = True}, New With {.Arr = Text3DSouthNeg, .W = so, .Sign = -1, .Last = -minAdjustedY, .North = False}}
            For i As Integer = 0 To CInt(set3D.Last)
                Dim y As Single = set3D.Sign * i * sngGridScale
                Dim m As TVMesh = Scene.CreateMeshBuilder("CageText" & If(set3D.North, "N", "S") & set3D.Sign & "," & i)
                m.SetPosition(set3D.W.x, y, set3D.W.z)
                m.Tag = Format(-y / 0.05 + CurProject.RefTVDToMSL, "0")
                m.Enable(blnShow AndAlso If(set3D.North, ShowNS, Not ShowNS))
                set3D.Arr(i) = m
            Next
        Next
    End Sub

    ''' <summary>Destroys the wall depth labels.</summary>
    Public Sub Reset3DTexts()
        For Each arr As TVMesh() In {Text3DNorthPos, Text3DSouthPos, Text3DNorthNeg, Text3DSouthNeg}
            For i As Integer = 0 To arr.GetUpperBound(0)
                If arr(i) IsNot Nothing Then arr(i).Destroy() : arr(i) = Nothing
            Next
        Next
    End Sub

    ''' <summary>Shows the walls behind the look-at point as seen from the camera angle Alfa (radians from north): the far north or south wall, the far east or west one.</summary>
    Public Sub ShowWalls(ByVal Alfa As Double)
        ShowNS = Math.Cos(Alfa) < 0 : ShowSN = Not ShowNS
        ShowEW = Math.Sin(Alfa) < 0 : ShowWE = Not ShowEW
        If NSWall Is Nothing Then Exit Sub
        NSWall.Enable(blnWallsVisible AndAlso ShowNS) : SNwall.Enable(blnWallsVisible AndAlso ShowSN)
        EWWall.Enable(blnWallsVisible AndAlso ShowEW) : WEwall.Enable(blnWallsVisible AndAlso ShowWE)
    End Sub

    ''' <summary>A marker at each survey station of the plotted curves while blnShowSurveyMarkers, else none.</summary>
    Public Sub CreateSurveyMarkers()
        Dim k As Integer = 0
        Do While TVGlobalsForForm3D.GetMesh("SurveyMarker" & k) IsNot Nothing
            TVGlobalsForForm3D.GetMesh("SurveyMarker" & k).Destroy() : k += 1
        Loop
        If blnShowSurveyMarkers Then
            k = 0
            For c As Integer = 1 To CurXSurveys.Count
                If Not CurXSurveys(c).plotflag Then Continue For
                For Each st As Survey In CurXSurveys(c).XSurvey
                    Dim m As TVMesh = Scene.CreateMeshBuilder("SurveyMarker" & k)
                    m.SetPosition(CSng(st.NS * 0.05), CSng((-st.TVD + CurXSurveys(c).RefTVDtosubsea) * 0.05), CSng(-st.EW * 0.05))
                    m.Tag = CurXSurveys(c).Well_ID & "|" & st.MD
                    k += 1
                Next
            Next
        End If
        ActivateRenderTV()
    End Sub

    ''' <summary>The centre line of each plotted curve, in its colour, while blnShow.</summary>
    Public Sub DrawCenLineForWells(ByVal blnShow As Boolean)
        If Not blnShow Then Exit Sub
        For c As Integer = 1 To CurXSurveys.Count
            Dim xs As XSurv = CurXSurveys(c)
            If Not xs.plotflag OrElse xs.XSurvey Is Nothing Then Continue For
            Dim col As Integer = If(xs.LineColor > 0, -xs.LineColor, xs.LineColor), d As Double = xs.RefTVDtosubsea
            For i As Integer = 0 To xs.XSurvey.Count - 2
                Dim a As Survey = xs.XSurvey(i), b As Survey = xs.XSurvey(i + 1)
                Scr.DRAW_Line3D(CSng(a.NS * 0.05), CSng((-a.TVD + d) * 0.05), CSng(-a.EW * 0.05), CSng(b.NS * 0.05), CSng((-b.TVD + d) * 0.05), CSng(-b.EW * 0.05), col)
            Next
        Next
    End Sub

    ''' <summary>A mesh on each course of projection index (named "Proj,station,index"), textured, offset, lifted by its RefTVDtosubsea when UsingXSurvs.</summary>
    Public Sub CreateProjectionPaths(ByVal TextureFile As String, ByVal OffsetNorth As Double, ByVal OffsetWest As Double, ByVal OffsetDepth As Double, ByVal UsingXSurvs As Boolean, ByVal Index As Integer)
        Dim k As Integer = 0
        Do While TVGlobalsForForm3D.GetMesh("Proj," & k & "," & Index) IsNot Nothing
            TVGlobalsForForm3D.GetMesh("Proj," & k & "," & Index).Destroy() : k += 1
        Loop
        Dim xs As XSurv = curXProjections(Index), s As SurveyCollection = xs.XSurvey
        Dim texture As Integer = TextureFactory.LoadTexture(ApplicationPath & "\Textures\" & TextureFile, TextureFile)
        Dim depth As Double = If(UsingXSurvs, xs.RefTVDtosubsea, OffsetDepth)
        For i As Integer = 0 To s.Count - 2
            Dim a As Survey = s(i), b As Survey = s(i + 1)
            Dim len As Double = Math.Sqrt((b.NS - a.NS) ^ 2 + (b.TVD - a.TVD) ^ 2 + (b.EW - a.EW) ^ 2)
            Dim m As TVMesh = Scene.CreateMeshBuilder("Proj," & i & "," & Index)
            m.ScaleMesh(CSng(CasingMinRadius * 0.05 * 5), CSng(len * 0.05), CSng(CasingMinRadius * 0.05 * 5))
            m.SetPosition(CSng(((a.NS + b.NS) / 2 + OffsetNorth) * 0.05), CSng((-(a.TVD + b.TVD) / 2 + depth) * 0.05), CSng((-(a.EW + b.EW) / 2 + OffsetWest) * 0.05))
            m.RotateZ(CSng((a.Inc + b.Inc) / 2), False)
            m.RotateY(CSng(Math.Atan2(b.EW - a.EW, b.NS - a.NS) * 180 / Math.PI), False)
            m.SetTexture(texture, -1)
            m.Tag = "PROJECTION|" & Index & "|" & i & "|" & len & "|" & a.MD & "|" & a.TVD & "|" & b.MD
        Next
        ShowOnCharts(xs, ProjectionVSP, ProjectionTopView, Index)
        ActivateRenderTV()
    End Sub

    ''' <summary>The ring of 32 points of each station's error ellipse (ISCWSASigma times its axes) across the hole, into ELVLR_HLA(point, station).</summary>
    Public Sub InitEllipsoidCylinder(ByVal S As XSurv, ByVal OffsetNorth As Double, ByVal OffsetWest As Double)
        If S Is Nothing OrElse S.XSurvey Is Nothing Then Exit Sub
        ReDim ELVLR_HLA(31, S.XSurvey.Count)
        For i As Integer = 0 To S.XSurvey.Count - 1
            Dim st As Survey = S.XSurvey(i)
            Dim inc As Double = st.Inc * Math.PI / 180, azm As Double = st.Azm * Math.PI / 180
            For j As Integer = 0 To 31
                Dim t As Double = j * Math.PI / 16
                Dim hs As Double = st.MajorAxis * ISCWSASigma * Math.Cos(t), rt As Double = st.MinorAxis * ISCWSASigma * Math.Sin(t)
                ' High side and right of the hole, in north, east and down.
                Dim n As Double = hs * Math.Cos(inc) * Math.Cos(azm) - rt * Math.Sin(azm)
                Dim e As Double = hs * Math.Cos(inc) * Math.Sin(azm) + rt * Math.Cos(azm)
                Dim d As Double = -hs * Math.Sin(inc)
                ELVLR_HLA(j, i) = TVGlobalsForForm3D.Vector(CSng((st.NS + n + OffsetNorth) * 0.05), CSng((-(st.TVD + d) + S.RefTVDtosubsea) * 0.05), CSng((-(st.EW + e) + OffsetWest) * 0.05))
            Next
        Next
    End Sub

    ''' <summary>Puts cylinder 1 (FirstCyl) on the error ellipse of the station before the look-at point and 2 (SecondCyl) on the one after it.</summary>
    Public Sub ModifyFirstAndSecondCyl(ByVal S As XSurv, ByVal Which As Integer)
        If S Is Nothing OrElse S.XSurvey.Count = 0 Then Exit Sub
        Dim cyl As TVMesh = If(Which = 1, FirstCyl, SecondCyl)
        If cyl Is Nothing Then Exit Sub
        Dim i As Integer = Math.Max(0, Math.Min(S.XSurvey.Count - 1, indexCurrentStation + Which - 1))
        PlaceEllipseMesh(cyl, S, S.XSurvey(i))
        cyl.Enable(blnShowEllipsoid3D)
    End Sub

    Private Sub PlaceEllipseMesh(ByVal m As TVMesh, ByVal S As XSurv, ByVal st As Survey)
        m.SetRotation(0, 0, 0)
        m.ScaleMesh(CSng(Math.Max(st.MajorAxis, 0.01) * ISCWSASigma * 0.1), 0.05F, CSng(Math.Max(st.MinorAxis, 0.01) * ISCWSASigma * 0.1))
        m.SetPosition(CSng(st.NS * 0.05), CSng((-st.TVD + S.RefTVDtosubsea) * 0.05), CSng(-st.EW * 0.05))
        m.RotateZ(CSng(st.Inc), False)
        m.RotateY(CSng(st.Azm - 90), False)
    End Sub

    ''' <summary>The error-ellipse meshes (HLAEllipMesh) on every intEllipStep-th station of a curve (well id) or of all (-1).</summary>
    Public Sub MakeISCWSACylinders(ByVal WellID As Integer)
        For c As Integer = 1 To CurXSurveys.Count
            Dim xs As XSurv = CurXSurveys(c)
            If WellID <> -1 AndAlso xs.Well_ID <> WellID Then Continue For
            Dim idx As Integer = xs.IndexCurve
            For i As Integer = 0 To HLAEllipMesh.GetUpperBound(0)
                If HLAEllipMesh(i, idx) IsNot Nothing Then HLAEllipMesh(i, idx).Destroy() : HLAEllipMesh(i, idx) = Nothing
            Next
            For i As Integer = 0 To Math.Min(xs.XSurvey.Count - 1, HLAEllipMesh.GetUpperBound(0)) Step Math.Max(1, intEllipStep)
                HLAEllipMesh(i, idx) = Scene.CreateMeshBuilder("HLA," & i & "," & idx)
                PlaceEllipseMesh(HLAEllipMesh(i, idx), xs, xs.XSurvey(i))
                HLAEllipMesh(i, idx).SetMaterial(SetColorObjectType(HlaTranslucency, Color.Magenta, "HLA", "", "ELLIPSE"), -1)
            Next
        Next
        ToggleISCWSACylinders()
    End Sub

    ''' <summary>Sizes the error-ellipse meshes again, after ISCWSASigma or the curves changed.</summary>
    Public Sub ResizeCylinders()
        For c As Integer = 1 To CurXSurveys.Count
            Dim xs As XSurv = CurXSurveys(c), idx As Integer = xs.IndexCurve
            For i As Integer = 0 To Math.Min(xs.XSurvey.Count - 1, HLAEllipMesh.GetUpperBound(0))
                If HLAEllipMesh(i, idx) IsNot Nothing Then PlaceEllipseMesh(HLAEllipMesh(i, idx), xs, xs.XSurvey(i))
            Next
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>The material of that name in that colour (made on first use); emissive, ambient and diffuse grey levels 0 to 100, -1 for the colour itself.</summary>
    Public Function SetColorMaterial(ByVal Name As String, ByVal c As Color, ByVal Emissive As Integer, ByVal Ambient As Integer, ByVal Diffuse As Integer) As Short
        If MatFactory(Name) <> 0 Then Return CShort(MatFactory(Name))
        Dim m As Integer = MatFactory.CreateMaterial(Name)
        Dim lv = Function(v As Integer, part As Byte) CSng(If(v = -1, part / 255, v / 100))
        MatFactory.SetEmissive(m, lv(Emissive, c.R), lv(Emissive, c.G), lv(Emissive, c.B), 1)
        MatFactory.SetAmbient(m, lv(Ambient, c.R), lv(Ambient, c.G), lv(Ambient, c.B), 1)
        MatFactory.SetDiffuse(m, lv(Diffuse, c.R), lv(Diffuse, c.G), lv(Diffuse, c.B), 1)
        Return CShort(m)
    End Function

    ''' <summary>Sets (making it on first use) the material Name to colour c at Opacity (0 to 1); a plane target is lit on both faces. Returns the material.</summary>
    Public Function SetColorObjectType(ByVal Opacity As Double, ByVal c As Color, ByVal Name As String, ByVal Texture As String, ByVal ObjectType As String) As Integer
        Dim m As Integer = If(MatFactory(Name) = 0, MatFactory.CreateMaterial(Name), MatFactory(Name))
        Dim a As Single = CSng(Opacity)
        MatFactory.SetDiffuse(m, c.R / 255, c.G / 255, c.B / 255, a)
        MatFactory.SetEmissive(m, c.R / 255, c.G / 255, c.B / 255, a)
        MatFactory.SetAmbient(m, If(ObjectType = "PLANE", c.R / 255, 0), If(ObjectType = "PLANE", c.G / 255, 0), If(ObjectType = "PLANE", c.B / 255, 0), a)
        Return m
    End Function

    ''' <summary>The colour of Value between Min and Max on the gradient's stops (blue, green, yellow, red without one).</summary>
    Public Function GetColorFromRange(ByVal Gradient As Windows.Media.GradientStopCollection, ByVal Min As Double, ByVal Max As Double, ByVal Value As Double) As Color
        Dim stops As New List(Of KeyValuePair(Of Double, Color))
        If Gradient Is Nothing Then
            stops.AddRange({New KeyValuePair(Of Double, Color)(0, Color.Blue), New KeyValuePair(Of Double, Color)(1 / 3, Color.Lime), New KeyValuePair(Of Double, Color)(2 / 3, Color.Yellow), New KeyValuePair(Of Double, Color)(1, Color.Red)})
        Else
            For Each gs In Gradient.OrderBy(Function(g) g.Offset)
                stops.Add(New KeyValuePair(Of Double, Color)(gs.Offset, Color.FromArgb(gs.Color.A, gs.Color.R, gs.Color.G, gs.Color.B)))
            Next
        End If
        Dim f As Double = If(Max > Min, Math.Max(0, Math.Min(1, (Value - Min) / (Max - Min))), 0)
        For i As Integer = 1 To stops.Count - 1
            If f <= stops(i).Key Then
                Dim a = stops(i - 1), b = stops(i)
                Dim t As Double = If(b.Key > a.Key, (f - a.Key) / (b.Key - a.Key), 0)
                Return Color.FromArgb(CInt(a.Value.R + (b.Value.R - CInt(a.Value.R)) * t), CInt(a.Value.G + (b.Value.G - CInt(a.Value.G)) * t), CInt(a.Value.B + (b.Value.B - CInt(a.Value.B)) * t))
            End If
        Next
        Return stops(stops.Count - 1).Value
    End Function

    ''' <summary>Puts the compass of the project's north reference (SightImages\CompassSight&lt;ref&gt;.bmp, drawn when missing) on the compass plane.</summary>
    Public Sub LoadCompassTexture()
        strNorthRef = If(CurProject.NorthRef = -1, "TN", "GN")
        Dim f As String = Path.Combine(ApplicationPath, "SightImages", "CompassSight" & strNorthRef & ".bmp")
        If Not File.Exists(f) Then SavePicCompass(picCompass)
        If Plane(10) IsNot Nothing Then Plane(10).SetTexture(TextureFactory.LoadTexture(f, "Compass" & strNorthRef))
    End Sub

    ''' <summary>Saves the sight drawn in Pic (the work sight, or the proposal sight) as SightImages\WorkSight.bmp or ProposalSight.bmp and puts it on its sight plane.</summary>
    Public Sub SaveSightImage(ByVal Pic As PictureBox, ByVal blnWork As Boolean)
        Dim dir As String = Path.Combine(ApplicationPath, "SightImages")
        If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
        Dim f As String = Path.Combine(dir, If(blnWork, "WorkSight.bmp", "ProposalSight.bmp"))
        Using bmp As New Bitmap(Math.Max(Pic.Width, 1), Math.Max(Pic.Height, 1))
            Pic.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
            bmp.Save(f, Imaging.ImageFormat.Bmp)
        End Using
        Dim p As TVMesh = Plane(If(blnWork, 0, 1))
        If p IsNot Nothing Then p.SetTexture(TextureFactory.LoadTexture(f, Path.GetFileNameWithoutExtension(f)))
    End Sub
End Class
