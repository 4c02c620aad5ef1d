Imports TrueVision3D
Imports DxVBLibA
Imports Surveys

' Form3D: the 3D room's walls, texts and picked points, the charts' axis titles and small view helpers.
Partial Public Class Form3D

    ''' <summary>Colours a wall ("NS", "SN", "EW", "WE") or the floor ("FLOOR") with its colour and intWallsTranslucency.</summary>
    Public Sub SetWallColor(ByVal Wall As String)
        Dim mesh As TVMesh = Nothing, argb As Integer = FloorColor
        Select Case Wall
            Case "NS" : mesh = NSWall : argb = NSColor
            Case "SN" : mesh = SNwall : argb = NSColor
            Case "EW" : mesh = EWWall : argb = EWColor
            Case "WE" : mesh = WEwall : argb = EWColor
            Case "FLOOR" : mesh = Floor
        End Select
        If mesh Is Nothing Then Exit Sub
        Dim c As Color = Color.FromArgb(argb), a As Single = CSng(1 - intWallsTranslucency / 100)
        Dim name As String = "Wall" & Wall
        Dim m As Integer = If(MatFactory(name) = 0, MatFactory.CreateMaterial(name), TVGlobalsForForm3D.GetMat(name))
        MatFactory.SetDiffuse(m, c.R / 255, c.G / 255, c.B / 255, a)
        MatFactory.SetEmissive(m, c.R / 255, c.G / 255, c.B / 255, a)
        mesh.SetMaterial(m, -1)
    End Sub

    ''' <summary>Comment texts show where blnShow3DTextForComments, the curve's comments and the curve are on, annotations where blnShow3DTextFor3DAnnotations; blnAllOff hides them all.</summary>
    Public Sub Set3DTextVisibilityForComments(ByVal blnAllOff As Boolean)
        For Each kv As KeyValuePair(Of Integer, List(Of TVMesh)) In CurveCommentMeshes
            OnOfCurveCommentMeshes(kv.Key, Not blnAllOff, False)
        Next
        For i As Integer = 0 To DataSet_Target.AnnotationForCurves.Rows.Count - 1
            Create3DTextForAnnoOrComment(i, Not blnAllOff, 0)
        Next
    End Sub

    ''' <summary>Shows (blnOn, subject to the settings and the curve) or hides one curve's comment texts; blnRebuild makes them again first.</summary>
    Public Sub OnOfCurveCommentMeshes(ByVal WellID As Integer, ByVal blnOn As Boolean, ByVal blnRebuild As Boolean)
        If blnRebuild Then CreateCurveCommentOn3D(WellID)
        Dim list As List(Of TVMesh) = Nothing
        If Not CurveCommentMeshes.TryGetValue(WellID, list) Then Exit Sub
        Dim show As Boolean = blnOn AndAlso blnShow3DTextForComments AndAlso CurXSurveys.IsContain(WellID) AndAlso CurXSurveys(CStr(WellID)).plotflag AndAlso CurXSurveys(CStr(WellID)).TurnOnComments <> 0
        For Each m As TVMesh In list
            m.Enable(show)
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>Target names show in 3D with blnShowTargetFlag, for the targets that are shown.</summary>
    Public Sub Set3DTextVisibilityForTargets()
        If XTARGETS Is Nothing Then Exit Sub
        For i As Integer = 1 To XTARGETS.Count
            Dim m As TVMesh = TVGlobalsForForm3D.GetMesh("TargetText" & i)
            If m IsNot Nothing Then m.Enable(blnShowTargetFlag AndAlso XTARGETS(i).TargetInfo.Visible)
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>Casing texts show with blnShow3DTextForCasings where the casings are on.</summary>
    Public Sub Set3DTextVisibilityForCasings()
        For c As Integer = 0 To CasingText.GetUpperBound(1)
            For s As Integer = 0 To CasingText.GetUpperBound(0)
                If CasingText(s, c) IsNot Nothing Then CasingText(s, c).Enable(blnShow3DTextForCasings AndAlso blnCasingOn AndAlso CasingMesh(s, c) IsNot Nothing AndAlso CasingMesh(s, c).IsMeshEnabled)
            Next
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>The picked curve mesh: its tag fields go to CollisionCurve and the impact point is kept (a projection's tag names the projection).</summary>
    Public Sub ProcessCollidedMesh(ByVal Mesh As TVMesh, ByVal ImpactPoint As D3DVECTOR)
        vtCollidedPosition = ImpactPoint
        CollisionTestMeshName = Mesh.GetMeshName
        Collision3CharMN = Strings.Left(CollisionTestMeshName, 3)
        ' A right click on a projection opens the projection menu on it; on an annotation's text, the menu's annotation
        ' items on it ("annotation index|WellID|MD", as mnuCurve_Click reads the menu's Tag).
        Dim anno As Boolean = CollisionTestMeshName.StartsWith("AnnoText")
        If anno OrElse (Mesh.Tag IsNot Nothing AndAlso Mesh.Tag.StartsWith("PROJECTION|")) Then
            If tmpMouseB2 = 0 Then Exit Sub
            SetContextMenuForProjections()
            For Each item As ToolStripItem In ContextMenuForProjections.Items
                item.Available = (intViewer = TypeUsage.Field OrElse item.Available) AndAlso anno = (item Is mnuAnnoEdit OrElse item Is mnuAnnoOnOff OrElse item Is mnuDeleteAnnotation)
            Next
            If anno Then
                SetContextMenuForAnnoMarks()
                Dim r As DataRow = DataSet_Target.AnnotationForCurves.Rows(CInt(CollisionTestMeshName.Substring(8)))
                ContextMenuForProjections.Tag = CollisionTestMeshName.Substring(8) & "|" & CStr(r("WellID")) & "|" & CStr(r("MD"))
            Else
                curContextMenuProjection = CInt(Mesh.Tag.Split("|"c)(1))
            End If
            Picture0.ContextMenuStrip = ContextMenuForProjections
            Exit Sub
        End If
        ' A right click on a slide's pointer or on the rig shows its data on the 3-D view's menu, with the item that opens
        ' the slide's report or shows or hides the rig (GetEllipsoidData fills both).
        Dim kind As String = If(Mesh.Tag IsNot Nothing AndAlso Mesh.Tag.StartsWith("TFPointer|"), "TFPointer", CollisionTestMeshName)
        If kind = "TFPointer" OrElse kind = "RigMesh" OrElse kind = "RigPointer" Then
            If tmpMouseB2 = 0 Then Exit Sub
            GetEllipsoidData(kind, Mesh.Tag)
            Picture0.ContextMenuStrip = ContextMenu3DProperties
            Exit Sub
        End If
        If Mesh.Tag Is Nothing OrElse Mesh.Tag.Split("|"c).Length < 10 Then Exit Sub
        CollisionCurve = Mesh.Tag.Split("|"c)
        If tmpMouseB2 = 0 OrElse Not CurXSurveys.IsContain(CollisionCurve(9)) Then Exit Sub
        ' A right click on a curve opens its menu, as the tree's does: a survey curve's, or the proposal's (or target line's).
        CurContextCurve = CInt(CollisionCurve(9))
        If CurXSurveys(CollisionCurve(9)).SurveyType.ToUpper = "SURVEY" Then
            ContextMenuForWorkCurve.Tag = CurContextCurve
            ResetPopupMenuForWorkCurve(False)
            Picture0.ContextMenuStrip = ContextMenuForWorkCurve
        Else
            OriginalOrTargetLine(Picture0, False)
        End If
    End Sub

    ''' <summary>The MD at the picked point of a curve segment: its start MD plus the share of the segment up to the impact point.</summary>
    Public Function GetMDFromCollidedMesh() As Double
        Dim md0 As Double = Val(CollisionCurve(4)), md1 As Double = Val(CollisionCurve(7))
        Dim xs As XSurv = If(CurXSurveys.IsContain(CollisionCurve(9)), CurXSurveys(CollisionCurve(9)), Nothing)
        Dim i As Integer = CInt(Val(CollisionCurve(2)))
        If xs Is Nothing OrElse i + 1 >= xs.XSurvey.Count Then Return md0
        Dim a As Survey = xs.XSurvey(i), b As Survey = xs.XSurvey(i + 1)
        Dim pa As D3DVECTOR = TVGlobalsForForm3D.Vector(CSng(a.NS * 0.05), CSng((-a.TVD + xs.RefTVDtosubsea) * 0.05), CSng(-a.EW * 0.05))
        Dim pb As D3DVECTOR = TVGlobalsForForm3D.Vector(CSng(b.NS * 0.05), CSng((-b.TVD + xs.RefTVDtosubsea) * 0.05), CSng(-b.EW * 0.05))
        Dim seg As D3DVECTOR = TV8math.VSubtract(pb, pa)
        Dim l2 As Double = TV8math.VDotProduct(seg, seg)
        Dim t As Double = If(l2 = 0, 0, TV8math.VDotProduct(TV8math.VSubtract(vtCollidedPosition, pa), seg) / l2)
        Return md0 + Math.Max(0, Math.Min(1, t)) * (md1 - md0)
    End Function

    ''' <summary>The look-at point goes back to no curve.</summary>
    Public Sub ResetCurPoint()
        ResetInfoStation(curPoint)
        indexCurrentStation = 0
    End Sub

    ''' <summary>Drops the curve's ISCWSA cylinders so that they are built again from its changed stations.</summary>
    Public Sub ShouldRefreshEllipses(ByVal IndexCurve As Integer)
        If IndexCurve < 0 OrElse IndexCurve > HLAEllipMesh.GetUpperBound(1) Then Exit Sub
        For s As Integer = 0 To HLAEllipMesh.GetUpperBound(0)
            If HLAEllipMesh(s, IndexCurve) IsNot Nothing Then HLAEllipMesh(s, IndexCurve).Destroy() : HLAEllipMesh(s, IndexCurve) = Nothing
        Next
        blnRedrawEllipses = True
    End Sub

    ''' <summary>The axis titles' font on both charts, kept for the next start.</summary>
    Public Sub SetAxisTitleFont(ByVal FontName As String, ByVal FontSize As Single, ByVal FontColor As Integer)
        For Each ax As Steema.TeeChart.Axis In {TChartVSP.Axes.Left, TChartVSP.Axes.Bottom, TChartTopView.Axes.Left, TChartTopView.Axes.Bottom}
            ax.Title.Font.Name = FontName
            ax.Title.Font.Size = FontSize
            ax.Title.Font.Color = Color.FromArgb(FontColor)
        Next
        SaveSetting(strAppName, "Chart2D", "strAxisTitleFontName", FontName)
        SaveSetting(strAppName, "Chart2D", "sngAxisTitleFontSize", FontSize)
        SaveSetting(strAppName, "Chart2D", "intAxisTitleFontColor", FontColor)
    End Sub

    ''' <summary>The axis titles of both charts from strVerX/strVerY and strPlanX/strPlanY.</summary>
    Public Sub SetAxisTitleText()
        TChartVSP.Axes.Bottom.Title.Text = strVerX
        TChartVSP.Axes.Left.Title.Text = strVerY
        TChartTopView.Axes.Bottom.Title.Text = strPlanX
        TChartTopView.Axes.Left.Title.Text = strPlanY
    End Sub

    ''' <summary>Value kept within Min and Max.</summary>
    Public Function CheckMinMaxValue(ByVal Value As Double, ByVal Min As Double, ByVal Max As Double) As Double
        Return Math.Max(Min, Math.Min(Max, Value))
    End Function

    ''' <summary>A BOT input: editable unless it is calculated (blnAutoCalc), in the colour that tells which.</summary>
    Public Sub SetBOTControl(ByVal Box As TextBox, ByVal blnAutoCalc As Boolean, ByVal BackColor As Color)
        Box.ReadOnly = blnAutoCalc
        Box.BackColor = BackColor
    End Sub

    ''' <summary>Hue 0-360, saturation and brightness 0-100 of a colour.</summary>
    Public Function RGBtoHSB(ByVal c As Color) As HSB
        Dim mx As Double = Math.Max(c.R, Math.Max(c.G, c.B)) / 255, mn As Double = Math.Min(c.R, Math.Min(c.G, c.B)) / 255
        Return New HSB With {.Hue = c.GetHue, .Saturation = If(mx = 0, 0, (mx - mn) / mx * 100), .Brightness = mx * 100}
    End Function

    Public Function HSBtoColor(ByVal v As HSB) As Color
        Dim s As Double = v.Saturation / 100, b As Double = v.Brightness / 100, h As Double = (v.Hue Mod 360) / 60
        Dim f As Double = h - Math.Floor(h), p As Double = b * (1 - s), q As Double = b * (1 - s * f), t As Double = b * (1 - s * (1 - f))
        Dim rgb() As Double = Choose(CInt(Math.Floor(h)) + 1, {b, t, p}, {q, b, p}, {p, b, t}, {p, q, b}, {t, p, b}, {b, p, q})
        Return Color.FromArgb(CInt(rgb(0) * 255), CInt(rgb(1) * 255), CInt(rgb(2) * 255))
    End Function

End Class
