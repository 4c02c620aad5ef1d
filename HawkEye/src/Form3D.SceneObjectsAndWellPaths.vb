Imports TrueVision3D
Imports DxVBLibA
Imports Surveys
Imports Steema.TeeChart
Imports Steema.TeeChart.Styles

' Form3D: the 3D view, its scene objects, the well paths and their meshes.
Partial Public Class Form3D

    ''' <summary>The scene's lasting objects and fonts, made once the engine has started.</summary>
    Public Sub CreateSceneObjects()
        Room = Scene.CreateMeshBuilder("Room")
        Floor = Scene.CreateMeshBuilder("Floor")
        NSWall = Scene.CreateMeshBuilder("NSWall")
        SNwall = Scene.CreateMeshBuilder("SNwall")
        EWWall = Scene.CreateMeshBuilder("EWWall")
        WEwall = Scene.CreateMeshBuilder("WEwall")
        For Each m As TVMesh In {Floor, NSWall, SNwall, EWWall, WEwall}
            m.Enable(blnWallsVisible)
        Next
        LookAtStation = Scene.CreateMeshBuilder("LookAtStation")
        RigMesh = Scene.CreateMeshBuilder("RigMesh") : RigPointer = Scene.CreateMeshBuilder("RigPointer")
        Sight(0) = Scene.CreateMeshBuilder("Sig0")
        Sight(1) = Scene.CreateMeshBuilder("Sig1")
        FirstCyl = Scene.CreateMeshBuilder("FirstCyl")
        SecondCyl = Scene.CreateMeshBuilder("SecondCyl")
        TCMesh = Scene.CreateMeshBuilder("TCMesh")
        ' The uncertainty ellipsoid and its NE and HL ellipses at the look-at station (PositionEllipsoid), shown from Advanced Display.
        Ellipsoid3D(0) = Scene.CreateMeshBuilder("Ellipsoid3D") : EllipsoidNE(0) = Scene.CreateMeshBuilder("EllipsoidNE") : EllipsoidHL(0) = Scene.CreateMeshBuilder("EllipsoidHL")
        ' The survey tool and the slide pointers (gravity, magnetic and invalid tool face) that BuildSlideMesh duplicates.
        SurveyToolMesh = Scene.CreateMeshBuilder("SurveyToolMesh") : GTFStation = Scene.CreateMeshBuilder("GTFStation")
        MTFStation = Scene.CreateMeshBuilder("MTFStation") : InvalidTFStation = Scene.CreateMeshBuilder("InvalidTFStation")
        TCMesh.Enable(ShowTCOn3D)
        TargetMat = MatFactory.CreateMaterial("TargetMat")
        MatFactory.SetDiffuse(TargetMat, 1, 1, 1, 0.5)
        MatFactory.SetEmissive(TargetMat, 0.5, 0.5, 0.5, 0.5)
        Dim txt As _TVScreen2DText = ScrT
        TextFontInfoBoard = txt.TextureFont_Create("FontKevin", StrInfoFontName, If(sngInfoFontSize > 0, sngInfoFontSize, 10))
        TextFontBottom3DScreen = txt.TextureFont_Create("MessageFont", StrInfoFontName, If(sngMessageFontSize > 0, sngMessageFontSize, 10))
        TEXTFONT3DAXIS = txt.TextureFont_Create("FontVu", str3DAxisFontName, If(sng3DFontSize > 0, sng3DFontSize, 32), True)
        TextFontBillboard = txt.TextureFont_Create("FontBillboard", StrTargetFontName, If(sngTargetFontSize > 0, sngTargetFontSize, 10))
    End Sub

    ''' <summary>Draws the view while a mouse button is held over it (a drag), else once.</summary>
    Public Sub SmallLoop()
        If Not Form3DLoaded OrElse TV8 Is Nothing Then Exit Sub
        Do
            RenderTV(0, True)
            Application.DoEvents()
        Loop While Control.MouseButtons <> MouseButtons.None AndAlso Hoverover = "Picture0" AndAlso Not IsDisposed
        If MouseDownFlag Then
            MouseDownFlag = False
            blnCalculateProximity = blnCalculateProximityLast
        End If
    End Sub

    ''' <summary>
    ''' Opens the group beside its button, or closes it when it is open. The buttons of a panel act as one toggle group:
    ''' while another of its buttons was just clicked (it has the focus), Button's group closes.
    ''' </summary>
    Public Sub PopupGroup(ByVal Button As Control, ByVal Group As Control)
        If Group.Visible OrElse (Button.Parent IsNot Nothing AndAlso Button.Parent.ContainsFocus AndAlso Not Button.Focused) Then Group.Visible = False Else ShowPopup(Button, Group)
    End Sub

    ''' <summary>Shows the group under Anchor (where it stands when it is its own anchor), kept inside its parent.</summary>
    Public Sub ShowPopup(ByVal Anchor As Control, ByVal Group As Control)
        Dim p As Point = Group.Location
        If Anchor IsNot Group AndAlso Anchor.Parent IsNot Nothing AndAlso Group.Parent IsNot Nothing Then
            p = Group.Parent.PointToClient(Anchor.Parent.PointToScreen(New Point(Anchor.Left, Anchor.Bottom)))
        End If
        If Group.Parent IsNot Nothing Then
            p.X = Math.Max(0, Math.Min(p.X, Group.Parent.ClientSize.Width - Group.Width))
            p.Y = Math.Max(0, Math.Min(p.Y, Group.Parent.ClientSize.Height - Group.Height))
        End If
        Group.Location = p
        Group.Visible = True
        Group.BringToFront()
    End Sub

    ''' <summary>Grows the per-curve mesh arrays to MaxNoCurves curves, keeping what they hold.</summary>
    Public Sub ReDimensionSomeArrays()
        Dim n As Integer = StationMesh.GetUpperBound(0)
        ReDim Preserve StationMesh(n, MaxNoCurves)
        ReDim Preserve CasingMesh(n, MaxNoCurves)
        ReDim Preserve CasingText(n, MaxNoCurves)
        ReDim Preserve HLAEllipMesh(n, MaxNoCurves)
        ReDim Preserve BHAsMesh(n, MaxNoCurves)
        ReDim Preserve PlansMesh(n, MaxNoCurves)
        ReDim Preserve SlidingMesh(n, MaxNoCurves)
    End Sub

    ''' <summary>
    ''' Builds the segment meshes of the curves (all for -999, the last one for a new well, else
    ''' NewWellID's from station StartIndex on). The tag holds: curve type | curve index | station |
    ''' length | MD | TVD | scene TVD | next MD | Inc | well id.
    ''' </summary>
    Public Sub CreateWellPath(ByVal TextureFile As String, ByVal OffsetNorth As Double, ByVal OffsetWest As Double, ByVal OffsetDepth As Double, ByVal UsingXSurvs As Boolean,
                              ByVal NewWellID As Integer, ByVal blnNewWell As Boolean, ByVal blnReloadXsurv As Boolean, ByVal blnChangeColor As Boolean,
                              ByVal StartIndex As Integer, ByVal blnFromStation As Boolean)
        Try
            Dim first, last As Integer
            If NewWellID = -999 Then
                first = 1 : last = CurXSurveys.Count
            ElseIf blnNewWell Then
                first = CurXSurveys.Count : last = first
            Else
                first = CurXSurveys(CStr(NewWellID)).IndexCurve : last = first
            End If
            If Not blnFromStation Then StartIndex = 0
            Dim texture As Integer = TextureFactory.LoadTexture(ApplicationPath & "\Textures\" & TextureFile, TextureFile)
            For c As Integer = first To last
                Dim xs As XSurv = CurXSurveys(c)
                If xs Is Nothing OrElse xs.XSurvey Is Nothing Then Continue For
                Dim idx As Integer = xs.IndexCurve
                If idx > StationMesh.GetUpperBound(1) Then MaxNoCurves = idx + 50 : ReDimensionSomeArrays()
                Dim matName As String = "Curve" & xs.Well_ID
                If blnChangeColor OrElse MatFactory(matName) = 0 Then
                    If MatFactory(matName) <> 0 Then MatFactory.DeleteMaterial(TVGlobalsForForm3D.GetMat(matName))
                    Dim col As Color = Color.FromArgb(If(xs.LineColor > 0, -xs.LineColor, xs.LineColor)) ' stored as -ARGB
                    Dim m As Integer = MatFactory.CreateMaterial(matName)
                    MatFactory.SetAmbient(m, 0, 0, 0, WellTranslucency)
                    MatFactory.SetDiffuse(m, 1, 1, 1, WellTranslucency)
                    MatFactory.SetEmissive(m, col.R / 255, col.G / 255, col.B / 255, WellTranslucency)
                End If
                Dim s As SurveyCollection = xs.XSurvey
                ClearCurveMeshes(idx, Math.Max(0, s.Count - 1))
                Dim depth As Double = If(UsingXSurvs, xs.RefTVDtosubsea, OffsetDepth)
                For i As Integer = StartIndex To Math.Min(s.Count - 2, StationMesh.GetUpperBound(0))
                    Dim a As Survey = s(i), b As Survey = s(i + 1)
                    If StationMesh(i, idx) Is Nothing Then
                        StationMesh(i, idx) = If(TemplateStation Is Nothing, Scene.CreateMeshBuilder("Cylinder," & i & "," & idx), TemplateStation.DuplicateMesh("Cylinder," & i & "," & idx))
                    End If
                    Dim len As Double = Math.Sqrt((b.NS - a.NS) ^ 2 + (b.TVD - a.TVD) ^ 2 + (b.EW - a.EW) ^ 2)
                    Dim sceneTVD As Double = -(a.TVD + b.TVD) / 2
                    With StationMesh(i, idx)
                        .SetRotation(0, 0, 0)
                        .ScaleMesh(CSng(CasingMinRadius * 0.05 * 5), CSng(len * 0.05), CSng(CasingMinRadius * 0.05 * 5))
                        .SetPosition(CSng(((a.NS + b.NS) / 2 + OffsetNorth) * 0.05), CSng((sceneTVD + depth) * 0.05), CSng((-(a.EW + b.EW) / 2 + OffsetWest) * 0.05))
                        .RotateZ(CSng((a.Inc + b.Inc) / 2), False)
                        .RotateY(CSng(Math.Atan2(b.EW - a.EW, b.NS - a.NS) * 180 / Math.PI), False)
                        .SetMaterial(TVGlobalsForForm3D.GetMat(matName), -1)
                        .SetTexture(texture, -1)
                        .Enable(xs.plotflag)
                        .Tag = xs.IndexCurveType & "|" & idx & "|" & i & "|" & len & "|" & a.MD & "|" & a.TVD & "|" & sceneTVD * 0.05 & "|" & b.MD & "|" & a.Inc & "|" & xs.Well_ID
                    End With
                Next
                ShowCurveOnCharts(xs)
            Next
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateWellPath")
        End Try
    End Sub

    ''' <summary>The curve on the vertical section (VS against absolute TVD) and on the plan view (EW against NS), shown while it is plotted, and its casing labels with it.</summary>
    Public Sub ShowCurveOnCharts(ByVal xs As XSurv)
        Dim idx As Integer = xs.IndexCurve
        If curXCasings.IsContain(xs.Well_ID) Then curXCasings(CStr(xs.Well_ID)).plotflag = xs.plotflag
        If FastLinesVSP Is Nothing OrElse FastLinesVSP.GetUpperBound(0) < idx Then
            ReDim Preserve FastLinesVSP(Math.Max(idx, MaxNoCurves))
            ReDim Preserve FastLinesTopView(Math.Max(idx, MaxNoCurves))
        End If
        ShowOnCharts(xs, FastLinesVSP, FastLinesTopView, idx)
        ' Each redraw shows and places only the labels of plotted curves, so a hidden curve's labels are put off here.
        If Not xs.plotflag Then
            SetAnnotationsPosition(TChartVSP, VSPAnnotations, FastLinesVSP, idx, False)
            SetAnnotationsPosition(TChartVSP, VSPCriticalAnno, FastLinesVSP, idx, False)
            SetAnnotationsPosition(TChartTopView, TopViewAnnotations, FastLinesTopView, idx, False)
            If VSPCasingAnno IsNot Nothing Then SetAnnotationsPosition(TChartVSP, VSPCasingAnno, CasingLinesVSP, idx, False)
        End If
    End Sub

    ''' <summary>Curve xs as series Index of the section lines VSP and the plan lines Plan (made when missing).</summary>
    Private Sub ShowOnCharts(ByVal xs As XSurv, ByVal VSP() As FastLine, ByVal Plan() As FastLine, ByVal Index As Integer)
        For Each l In {New With {.Lines = VSP, .Chart = TChartVSP, .X = "VS", .Y = "AbsoluteTVD"}, New With {.Lines = Plan, .Chart = TChartTopView, .X = "EW", .Y = "NS"}}
            If l.Lines(Index) Is Nothing Then l.Lines(Index) = New FastLine(l.Chart.Chart) With {.ZOrder = Index}
            With l.Lines(Index)
                .XValues.Order = ValueListOrder.None : .YValues.Order = ValueListOrder.None
                .Title = xs.Curvename
                .Color = Color.FromArgb(If(xs.LineColor > 0, -xs.LineColor, xs.LineColor))
                .Visible = xs.plotflag
                .XValues.DataMember = l.X : .YValues.DataMember = l.Y
                .DataSource = xs.XSurvey
            End With
        Next
    End Sub

    ''' <summary>Destroys the curve's segment meshes from station FromStation on.</summary>
    Public Sub ClearCurveMeshes(ByVal IndexCurve As Integer, ByVal FromStation As Integer)
        If IndexCurve < 0 OrElse IndexCurve > StationMesh.GetUpperBound(1) Then Exit Sub
        For i As Integer = FromStation To StationMesh.GetUpperBound(0)
            If StationMesh(i, IndexCurve) IsNot Nothing Then
                StationMesh(i, IndexCurve).Destroy()
                StationMesh(i, IndexCurve) = Nothing
            End If
        Next
    End Sub

    ''' <summary>Reads the curve's casings (tblWellPathCasing) into curXCasings, four stations each as CreateCasingPath reads them (shoe, set depth, top, and below it), and draws them.</summary>
    Public Sub CreateXCasings(ByVal ProjectID As Integer, ByVal WellID As Integer, ByVal blnNewWell As Boolean)
        Try
            TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            Dim ids As New List(Of Integer)
            If WellID = -999 Then
                curXCasings.Clear()
                For c As Integer = 1 To CurXSurveys.Count
                    ids.Add(CurXSurveys(c).Well_ID)
                Next
            Else
                ids.Add(WellID)
            End If
            For Each id As Integer In ids
                Dim src As XSurv = CurXSurveys(CStr(id))
                Dim xc As New XSurv
                src.CopyProperties(xc, False)
                Dim t As New Dataset_Target.tblWellPathCasingDataTable
                TblWellPathCasingTableAdapter.FillByWellID(t, id)
                Dim sizes As New List(Of String)
                For Each r As DataRow In t.Select("", "[Top Depth]")
                    Dim col As Double = If(IsDBNull(r("Color")), -Color.Black.ToArgb, CDbl(r("Color")))
                    Dim top As Double = CDbl(r("Top Depth")), bottom As Double = CDbl(r("Set Depth")), part As Double = (bottom - top) / 10
                    ' The shoe's piece (its last tenth) and then the top's (its first tenth), each a marked station and the next.
                    AddCasingStation(xc, src, bottom - part, 1, col)
                    AddCasingStation(xc, src, bottom, 0, col)
                    AddCasingStation(xc, src, top, 2, col)
                    AddCasingStation(xc, src, top + part, 0, col)
                    sizes.Add(CStr(r("Size")))
                Next
                CalculateVS(xc)
                xc.CasingSizes = String.Join("|", sizes)
                If curXCasings.IsContain(id) Then
                    Dim old As XSurv = curXCasings(CStr(id))
                    old.XSurvey = xc.XSurvey : old.CasingSizes = xc.CasingSizes
                Else
                    curXCasings.Add(xc, CStr(id))
                End If
                curXCasings(CStr(id)).GetDataFortbldata()
            Next
            CreateCasingPath("", 0, 0, 0, True, WellID, blnNewWell)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateXCasings")
        End Try
    End Sub

    ''' <summary>Adds the well's point at MD as a casing station (1 bottom, 2 top) with its colour in DLS and its depth on the section.</summary>
    Private Sub AddCasingStation(ByVal xc As XSurv, ByVal src As XSurv, ByVal MD As Double, ByVal CasingType As Integer, ByVal NegColor As Double)
        Dim p As New InfoStation, ind As Integer
        CalculateCurrentNED(True, MD, ind, p, src.XSurvey, src, True)
        xc.AddRow(MD, p.Inc, p.Azm, 0, "", "", "")
        Dim st As Survey = xc.XSurvey(xc.XSurvey.Count - 1)
        st.TVD = p.TVD : st.NS = p.NS : st.EW = p.EW : st.AbsoluteTVD = p.TVD - xc.Subsea
        st.Type = CasingType : st.DLS = NegColor
    End Sub

    ''' <summary>One text mesh per commented station of the curve, its comment in the tag.</summary>
    Public Sub CreateCurveCommentOn3D(ByVal WellID As Integer)
        If Not CurXSurveys.IsContain(WellID) Then Exit Sub
        Dim list As List(Of TVMesh) = Nothing
        If CurveCommentMeshes.TryGetValue(WellID, list) Then
            For Each m As TVMesh In list
                m.Destroy()
            Next
        End If
        list = New List(Of TVMesh)
        CurveCommentMeshes(WellID) = list
        Dim xs As XSurv = CurXSurveys(CStr(WellID))
        For i As Integer = 0 To xs.XSurvey.Count - 1
            If xs.XSurvey(i).Comment <> "" Then
                Dim m As TVMesh = Scene.CreateMeshBuilder("Comment," & WellID & "," & i)
                m.Tag = i & "|" & xs.XSurvey(i).Comment
                m.Enable(blnShow3DTextForComments AndAlso xs.TurnOnComments <> 0 AndAlso xs.plotflag)
                list.Add(m)
            End If
        Next
        RepositionCurveCommentOn3D(WellID)
    End Sub

    ''' <summary>Moves the curve's comment meshes onto their stations after the curve changed.</summary>
    Public Sub RepositionCurveCommentOn3D(ByVal WellID As Integer)
        Dim list As List(Of TVMesh) = Nothing
        If Not CurXSurveys.IsContain(WellID) OrElse Not CurveCommentMeshes.TryGetValue(WellID, list) Then Exit Sub
        Dim xs As XSurv = CurXSurveys(CStr(WellID))
        For Each m As TVMesh In list
            Dim i As Integer = CInt(m.Tag.Split("|"c)(0))
            If i < xs.XSurvey.Count Then
                With xs.XSurvey(i)
                    m.SetPosition(CSng(.NS * 0.05), CSng((-.TVD + xs.RefTVDtosubsea) * 0.05), CSng(-.EW * 0.05))
                End With
            End If
        Next
    End Sub

    ''' <summary>Shows or hides the ISCWSA cylinders of one curve (well id) or all (-1), up to LastStation; no arguments apply the current settings.</summary>
    Public Sub ToggleISCWSACylinders(Optional ByVal blnShow As Boolean = False, Optional ByVal Mode As Integer = -1, Optional ByVal WellID As Integer = -1, Optional ByVal LastStation As Integer = 50000)
        If Mode = -1 Then Mode = intEllipseMode : blnShow = blnShowEllipses
        Dim only As Integer = If(WellID <> -1 AndAlso CurXSurveys.IsContain(CStr(WellID)), CurXSurveys(CStr(WellID)).IndexCurve, -1)
        For c As Integer = 0 To HLAEllipMesh.GetUpperBound(1)
            If only <> -1 AndAlso c <> only Then Continue For
            For s As Integer = 0 To HLAEllipMesh.GetUpperBound(0)
                If HLAEllipMesh(s, c) IsNot Nothing Then HLAEllipMesh(s, c).Enable(blnShow AndAlso Mode > 1 AndAlso s <= LastStation)
            Next
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>Lays the tube mesh along ScratchDistanceRec, from its point to the point it measures to.</summary>
    Public Sub CreateProximityTube(ByVal Tube As TVMesh, ByVal blnShow As Boolean, ByVal TypeDist As Integer, ByVal sngScale As Single,
                                   ByVal OffsetDepth As Double, ByVal OffsetNorth As Double, ByVal OffsetWest As Double)
        If Tube Is Nothing Then Exit Sub
        Dim a As D3DVECTOR = ScratchDistanceRec.Info.From, b As D3DVECTOR = ScratchDistanceRec.Info.ToVector
        Dim d As D3DVECTOR = TV8math.VSubtract(b, a)
        Dim len As Double = TV8math.VModulus(d)
        Tube.SetRotation(0, 0, 0)
        Tube.ScaleMesh(sngScale, CSng(len * 0.05), sngScale)
        Tube.SetPosition(CSng(((a.x + b.x) / 2 + OffsetNorth) * 0.05), CSng(((a.y + b.y) / 2 + OffsetDepth) * 0.05), CSng(((a.z + b.z) / 2 + OffsetWest) * 0.05))
        If len > 0 Then
            Tube.RotateZ(CSng(Math.Acos(Math.Max(-1, Math.Min(1, -d.y / len))) * 180 / Math.PI), False)
            Tube.RotateY(CSng(Math.Atan2(-d.z, d.x) * 180 / Math.PI), False)
        End If
        Dim matName As String = "ProximityTube" & TypeDist
        If MatFactory(matName) = 0 Then
            Dim m As Integer = MatFactory.CreateMaterial(matName)
            Dim col As Color = If(TypeDist = 0, Color.Red, If(TypeDist = 1, Color.Blue, Color.Green))
            MatFactory.SetEmissive(m, col.R / 255, col.G / 255, col.B / 255, 1)
        End If
        Tube.SetMaterial(TVGlobalsForForm3D.GetMat(matName), -1)
        Tube.Enable(blnShow)
    End Sub

    ''' <summary>Moves the look-at point to MD on the current curve.</summary>
    Public Sub GoToMD(ByVal CurveType As Integer, ByVal MD As Double)
        curIndexCurveType = CurveType
        currentMD = MD
        If CurXSurveys.IsContain(indexCurrentCurve) Then
            CalculateCurrentNED(True, currentMD, indexCurrentStation, curPoint, CurXSurveys(indexCurrentCurve).XSurvey, CurXSurveys(indexCurrentCurve), True)
        End If
        ActivateRenderTV()
    End Sub

    ''' <summary>Clears the station back to no curve and all zero.</summary>
    Public Sub ResetInfoStation(ByVal Station As InfoStation)
        With Station
            .Surv = Nothing
            .MD = 0 : .Inc = 0 : .Azm = 0 : .TVD = 0 : .NS = 0 : .EW = 0
        End With
    End Sub

    ''' <summary>
    ''' Makes the work ("SURVEY") or the proposal ("PROPOSAL") curve current: the grid shows it (while blnLoading, filled
    ''' only when it shows other stations), the projection totals build on it, the camera takes its saved view when
    ''' blnSetCamera and the look-at point its MD.
    ''' </summary>
    Public Sub ChangeCurCurve(ByVal strCurve As String, Optional ByVal blnLoading As Boolean = False, Optional ByVal blnSetCamera As Boolean = True, Optional ByVal blnRender As Boolean = True)
        Dim id As Integer = If(strCurve = "PROPOSAL", indexProposalCurve, indexWorkCurve)
        If id = -1 OrElse Not CurXSurveys.IsContain(id) Then Exit Sub
        indexCurrentCurve = id
        curIndexCurveType = If(strCurve = "PROPOSAL", 2, 1)
        ResetProjectionInputControls(-999.9999999, -999.9999999)
        Dim xs As XSurv = CurXSurveys(CStr(id))
        If blnSetCamera AndAlso xs.CamRadius > 0 Then
            sngRadius = xs.CamRadius : sngAngle = xs.CamAngle : sngVerAngle = xs.CamVerAngle
        End If
        currentMD = If(xs.LookAtMD > 0 OrElse xs.XSurvey.Count = 0, xs.LookAtMD, xs.XSurvey(xs.XSurvey.Count - 1).MD)
        If Not blnLoading OrElse GridWellData.DataSource IsNot xs.XSurvey Then FillGrids(id)
        EnablerbPasteAndAppendToCurve()
        LoopTime = 0
        If blnRender Then ActivateRenderTV()
    End Sub

End Class
