' The quick-plot form's start-up fills scale tables and default state, then loads a template,
' which is a binary-serialized MyGraphs settings object. Saving runs the other way:
' PassArraystoList copies the label arrays into MyGraphs, which is serialized into the project row
' and optionally into a file, and PassListToArray rebuilds the arrays after a load. Redraw
' requests only set a paint flag and invalidate a picture; the Paint handlers do the drawing.
' StartForm is the shared guard that stops option handlers from writing to MyGraphs while code
' fills the controls. Picture-box slots in PBList are created on first use and can be dragged;
' slot 3 borrows the main window's 3D view and hands it back when the form closes.
Imports System.IO

''' <summary>Start-up, layout, redraw requests, settings transfer and the plot's mouse and option events.</summary>
Partial Public Class QP_frmPlot

    Private Sub QP_frmPlot_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' StartForm stays True until the end of Load, so option handlers ignore the control
        ' changes that LoadQuickPlot makes and the paint handlers draw only on request.
        StartForm = True
        ' The scale up-down controls hold an index into these arrays, not a scale, so each Maximum
        ' is the array's upper bound (15 for the 16 plot scales, 9 for the TC scales, 5 for the TC
        ' steps).
        Scales = {1, 2, 5, 10, 20, 25, 50, 100, 200, 250, 500, 1000, 2000, 2500, 5000, 10000}
        TCScales = {1, 2, 5, 10, 20, 25, 50, 100, 200, 500}
        TCSteps = {1, 5, 10, 25, 50, 100}
        numericupdown1.Maximum = Scales.GetUpperBound(0) : NumericUpDown2.Maximum = Scales.GetUpperBound(0)
        NumericUpDown_TCScale.Maximum = TCScales.GetUpperBound(0) : NumericUpDown_TCStep.Maximum = TCSteps.GetUpperBound(0)
        UndoStack = New Stack(Of GraphSettings)
        TC3DPATH = New Drawing2D.GraphicsPath
        ' The offsets start at -999 and both zoom factors at 1; ResetDrawing with RESET later
        ' turns the stored fractional origins into pixel offsets.
        XY_XOFF = -999 : XY_Yoff = -999 : Zoomer = 1 : VZoomer = 1
        DrawQuality = Drawing2D.SmoothingMode.AntiAlias
        ' The mesh is built only when none exists yet, so loading the form again reuses the
        ' existing one.
        If TC_Normal_Mesh Is Nothing Then TC_Normal_Mesh = Scene.CreateMeshBuilder("TC_Normal")
        ' Room for 10001 point regions (indices 0 to 10000); Load_TC sizes the array the same way
        ' again.
        ReDim TC_Pt_Regions(10000)
        setGridParameters(MyGraphs.PlotDivision)
        ' Captions and Pnames pair up by position, 14 entries each. The Pnames buttons carry only
        ' a name, while the PControls buttons carry only a caption and a small font.
        Dim captions() As String = {"Switch", "Reports", "Reset view", "Add survey", "Targets", "MD", "TVD", "Nudge", "Multi nudge", "Slant", "Aligned", "Horizontal", "BOT", "Append"}
        Pnames = {"rbSwitchCurve", "Reports", "rbDrillersViewReset", "rbAddSurvey", "rbTargetList_2", "rbMDProjection", "TVD", "Nudge", "Multinudge", "Slant", "Aligned", "Horizontal", "BOT", "rbAppend"}.Select(Function(n) New Button With {.Name = n}).ToArray()
        PControls = captions.Select(Function(t) New Button With {.Text = t, .Font = New Font("Arial", 6.5F)}).ToArray()
        SetupProjections()
        ' This runs while StartForm is still True, so the controls that the loaded settings change
        ' do not feed back into MyGraphs.
        LoadQuickPlot(ApplicationPath & "\Default.hawkplot")
        StartForm = False
    End Sub

    ''' <summary>Each report clears the document's handlers, so the page handler is joined again as the preview opens.</summary>
    Private Sub PrintPreviewDialog1_Load(sender As Object, e As EventArgs) Handles PrintPreviewDialog1.Load
        ' Removing first makes sure the handler is attached exactly once, however often the
        ' preview opens. RemoveHandler on a handler that is not attached does nothing.
        RemoveHandler PD.PrintPage, AddressOf document_PrintPage
        AddHandler PD.PrintPage, AddressOf document_PrintPage
    End Sub

    ''' <summary>Stores the plot settings in the project (tblProjects.BinaryField, as LoadQuickPlot reads them) and in a template file.</summary>
    Private Sub btnSaveTemplate_Click(sender As Object, e As EventArgs) Handles btnSaveTemplate.Click
        ' Only MyGraphs is serialized, so the label arrays must be copied into it before
        ' serializing, or labels moved since the last save would be lost.
        PassArraystoList()
        Dim data() As Byte
        Using ms As New MemoryStream
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            bf.Serialize(ms, MyGraphs)
            data = ms.ToArray()
        End Using
        ' The project gets the settings even when the file dialog below is cancelled.
        StoreInProject(data)
        Using dlg As New SaveFileDialog With {.Filter = "Quick plot template|*.hawkplot", .FileName = "Default.hawkplot"}
            ' The file gets the same bytes as the project, so both hold identical settings.
            If dlg.ShowDialog(Me) = DialogResult.OK Then File.WriteAllBytes(dlg.FileName, data)
        End Using
    End Sub

    ''' <summary>Reads a template file into the project and reloads the plot from it.</summary>
    Private Sub btnGetTemplate_Click(sender As Object, e As EventArgs) Handles btnGetTemplate.Click
        OpenFileDialog1.Filter = "Quick plot template|*.hawkplot"
        If OpenFileDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        ' The project takes the file's raw bytes before the plot is reloaded. LoadingNewTemplate
        ' is True only for the duration of the LoadQuickPlot call.
        StoreInProject(File.ReadAllBytes(OpenFileDialog1.FileName))
        LoadingNewTemplate = True
        LoadQuickPlot(OpenFileDialog1.FileName)
        LoadingNewTemplate = False
    End Sub

    ''' <summary>
    ''' Writes only into row 0 of tblProjects and does nothing when the table is empty. Any
    ''' exception is logged and swallowed, so a failed store never stops the caller (the save dialog
    ''' still appears).
    ''' </summary>
    Private Sub StoreInProject(ByVal data() As Byte)
        Try
            With LT_Viewer.frm3D
                If .DataSet_Target.tblProjects.Rows.Count = 0 Then Exit Sub
                .DataSet_Target.tblProjects.Rows(0).Item("BinaryField") = data
                .TblProjectsTableAdapter.Update(.DataSet_Target.tblProjects)
            End With
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Drawing is deferred: the flag lets the Paint handler draw even during start-up, and
    ''' invalidating the border as well keeps its scale caption in step with the plot.
    ''' </summary>
    Public Sub UpdateXYPlot()
        PaintXYflag = True
        XYBorder.Invalidate() : XYPLOTPic.Invalidate()   ' the border's caption shows the scale
    End Sub
    Public Sub UpdateVertPlot()
        PaintVertFlag = True
        VertBorder.Invalidate() : VertsecPic.Invalidate()   ' the border's caption shows the scale and the VSP
    End Sub
    Public Sub UpdateTCPlot()
        PaintTCFlag = True
        TCPic.Invalidate()
    End Sub

    Private Sub XYPLOTPic_Paint(sender As Object, e As PaintEventArgs) Handles XYPLOTPic.Paint
        ' Outside start-up every paint draws; during start-up only a plot that was requested
        ' through UpdateXYPlot is drawn.
        If PaintXYflag OrElse Not StartForm Then PaintXYScreen(e.Graphics, Outputto.Screen, DummyRect)
    End Sub
    Private Sub VertsecPic_Paint(sender As Object, e As PaintEventArgs) Handles VertsecPic.Paint
        If PaintVertFlag OrElse Not StartForm Then PaintVertScreen(e.Graphics, Outputto.Screen, DummyRect)
    End Sub

    ''' <summary>Left button starts a measure or zoom, or picks a label to drag; right button starts a pan.</summary>
    Private Sub XYPLOTPic_MouseDown(sender As Object, e As MouseEventArgs) Handles XYPLOTPic.MouseDown
        ' MDOWN is cleared again below unless the press lands on a label with a single click, so
        ' after this handler a True MDOWN means a label drag or a non-left-button pan.
        MDOWN = True
        STX1 = e.X : STY1 = e.Y
        ' The offsets at the moment of the press, from which a pan is measured.
        SOFFS = New Point(XY_XOFF, XY_Yoff)
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' Y is negated because screen Y grows downward while the plan's north axis grows upward;
        ' StartPT is in plot units.
        StartPT = GraphtoLogical(e.X, -e.Y, XY_XOFF, -XY_Yoff, 0.0, 0.0, MyGraphs.HScaler)
        gStartPT = e.Location : gEndPT = e.Location
        AName = ""
        ' The label sets are searched in this order and the first hit wins, so a horizontal
        ' comment lying over a slot label is the one picked.
        For Each kv In {New KeyValuePair(Of String, ClsLabels())("HORIZONTALCOMMENTS", Horizontalcomments), New KeyValuePair(Of String, ClsLabels())("SLOTSXY", SlotsXY),
                        New KeyValuePair(Of String, ClsLabels())("CURVESXY", CurvesXY), New KeyValuePair(Of String, ClsLabels())("TARGETSXY", TargetsXY), New KeyValuePair(Of String, ClsLabels())("PROJECTIONSXY", ProjectionsXY)}
            If kv.Value Is Nothing Then Continue For
            For i As Integer = 0 To kv.Value.GetUpperBound(0)
                Dim l As ClsLabels = kv.Value(i)
                If l IsNot Nothing AndAlso l.Visible AndAlso l.LabelRegion IsNot Nothing AndAlso l.LabelRegion.IsVisible(e.Location) Then
                    AName = kv.Key : myindex = i
                    ' The size of the hit label's region is kept for the drag that follows.
                    Rwidth = CInt(l.LabelRegion.GetBounds(XYPLOTPic.CreateGraphics).Width) : Rheight = CInt(l.LabelRegion.GetBounds(XYPLOTPic.CreateGraphics).Height)
                    ' In a single-line If every statement after Then belongs to it. A double click
                    ' opens the label dialog and clears MDOWN, so no drag follows.
                    If e.Clicks = 2 Then MDOWN = False : showLabelDialog(sender, i, kv.Value) : UpdateXYPlot()
                    Exit Sub
                End If
            Next
        Next
        ' No label was hit, so a left press is no drag; the current left-button mode decides
        ' between measuring and zooming.
        MDOWN = False
        MeasureFlag = (Measuremode = LeftButtonMode.Measuremode)
        ZoomFlag = (Measuremode = LeftButtonMode.Zoommode)
        QP_frmLogData.Visible = MeasureFlag
    End Sub

    ''' <summary>Ends a drag; a zoom box sets the plan scale to the nearest scale that shows the box.</summary>
    Private Sub XYPLOTPic_MouseUp(sender As Object, e As MouseEventArgs) Handles XYPLOTPic.MouseUp
        ' The box must be more than 5 pixels wide on screen, so a plain click does not zoom.
        If ZoomFlag AndAlso e.Button = MouseButtons.Left AndAlso Math.Abs(gEndPT.X - gStartPT.X) > 5 Then
            ' The larger side of the box in plot units, taken between StartPT and EndPT, the box's
            ' current end point.
            Dim span As Double = Math.Max(Math.Abs(EndPT.X - StartPT.X), Math.Abs(EndPT.Y - StartPT.Y))
            ' The target scale makes the span fill half of a 600-pixel width. Example: a span of
            ' 500 on a 600-pixel picture gives 500 * 300 / 600 = 250, which goes to
            ' GetClosestScale_Modified.
            MyGraphs.HScale = GetClosestScale_Modified(CSng(span * 300 / XYPLOTPic.Width))
            Dim mid As New PointF((StartPT.X + EndPT.X) / 2, (StartPT.Y + EndPT.Y) / 2)
            ' Pixels per plot unit at the new scale. With HScale 250 and Zoomer 1 this gives 600 /
            ' 500 = 1.2.
            Dim stp As Single = 600 / (MyGraphs.HScale * 2) * Zoomer
            ' Offsets that put the box's midpoint at the picture centre. Example: width 600, mid.X
            ' 100, stp 1.2 gives 300 - 120 = 180. Y adds instead of subtracting because the axis
            ' is flipped.
            XY_XOFF = CInt(XYPLOTPic.Width / 2 - mid.X * stp) : XY_Yoff = CInt(XYPLOTPic.Height / 2 + mid.Y * stp)
            ' Stored as fractions of the picture, so ResetDrawing can rebuild the offsets at any
            ' later size.
            MyGraphs.XYOFFPT = New PointF(XY_XOFF / XYPLOTPic.Width, XY_Yoff / XYPLOTPic.Height)
            lblHScale.Text = MyGraphs.HScale.ToString
            SetscaleIndex(NumericUpDown2, MyGraphs.HScale)
        End If
        ' Any button release ends every drag mode, whichever one was active.
        MDOWN = False : MeasureFlag = False : ZoomFlag = False
        QP_frmLogData.Visible = False
        UpdateXYPlot()
    End Sub

    ''' <summary>Size left for the plots: the client area less the side panel, header and footer.</summary>
    Public Sub SETORIENTATION(ByRef W As Integer, ByRef H As Integer)
        ' W and H are outputs; 8 pixels beyond the side panel are kept as margin.
        W = ClientSize.Width - Panel1.Width - 8
        H = ClientSize.Height - HeaderPic.Height - FooterPic.Height
    End Sub

    ''' <summary>
    ''' Places header, plan, section and footer in the plot area: side by side in landscape, stacked in portrait, a view
    ''' of one plot over the whole area. The plan-only and TC views clear the section's border, so its plot and log track
    ''' header go back into it.
    ''' </summary>
    Public Sub ArrangePicBoxes(ByVal W As Integer, ByVal H As Integer, ByVal RESET As Boolean)
        ' Reattaches the section plot and its track header only when another view has taken them
        ' out of the border.
        If VertsecPic.Parent IsNot VertBorder Then VertBorder.Controls.AddRange({VertsecPic, TRACKHEADERPIC})
        HeaderPic.SetBounds(0, 0, W, HeaderPic.Height)
        FooterPic.SetBounds(0, HeaderPic.Height + H, W, FooterPic.Height)
        ' The area is split only when both borders are shown and the view is not the traveling
        ' cylinder.
        Dim both As Boolean = XYBorder.Visible AndAlso VertBorder.Visible AndAlso MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder
        If both AndAlso MyGraphs.Landscape Then
            ' W \ 2 and W - W \ 2 together lose no pixel on odd sizes: for W = 801 the plan gets
            ' 400 and the section 401.
            XYBorder.SetBounds(0, HeaderPic.Height, W \ 2, H) : VertBorder.SetBounds(W \ 2, HeaderPic.Height, W - W \ 2, H)
        ElseIf both Then
            XYBorder.SetBounds(0, HeaderPic.Height, W, H \ 2) : VertBorder.SetBounds(0, HeaderPic.Height + H \ 2, W, H - H \ 2)
        Else
            XYBorder.SetBounds(0, HeaderPic.Height, W, H) : VertBorder.SetBounds(0, HeaderPic.Height, W, H)
        End If
        For Each bp In {New KeyValuePair(Of PictureBox, PictureBox)(XYBorder, XYPLOTPic), New KeyValuePair(Of PictureBox, PictureBox)(VertBorder, VertsecPic)}
            ' Each plot sits 40 pixels from its border's left and 20 from its top, and is 60
            ' pixels narrower and 40 shorter, but never smaller than 10 by 10.
            bp.Value.SetBounds(40, 20, Math.Max(10, bp.Key.Width - 60), Math.Max(10, bp.Key.Height - 40))
        Next
        ' The log track header is a 20-pixel strip at the top of the section border, lined up with
        ' the section plot.
        TRACKHEADERPIC.SetBounds(VertsecPic.Left, 0, VertsecPic.Width, 20)
        If RESET Then ResetDrawing(True, False) Else SetXYReference(mc, False)   ' the plan's origin in pixels follows the new size
    End Sub

    ''' <summary>Clears the axis labels of the section (True: depth axis, False: section axis).</summary>
    Public Sub ResetArrays(Optional ByVal Depth As Boolean = False)
        ' Each cleared array holds 1001 empty entries (0 to 1000).
        If Depth Then
            ReDim AxisUpper(1000) : ReDim AxisLower(1000)
        Else
            ReDim vSECAXISRIGHT(1000) : ReDim VSECAXISLEFT(1000)
        End If
    End Sub
    ''' <summary>Clears the axis labels of the plan (True: north axis, False: east axis).</summary>
    Public Sub hResetArrays(Optional ByVal North As Boolean = False)
        If North Then
            ReDim hAxisUpper(1000) : ReDim hAxisLower(1000)
        Else
            ReDim hEWAxisRIGHT(1000) : ReDim hEWAxisLEFT(1000)
        End If
    End Sub
    Public Sub ResetCommentArrays(ByVal Scope As CommScope)
        ' Horizontal clears only the horizontal comments and Vertical only the vertical ones; any
        ' other scope clears both.
        If Scope <> CommScope.Horizontal Then VerticalComments = New ClsLabels(1000) {}
        If Scope <> CommScope.Vertical Then Horizontalcomments = New ClsLabels(1000) {}
    End Sub

    ''' <summary>Returns both plots to zoom 1; with RESET the origins go back to the stored positions.</summary>
    Public Sub ResetDrawing(ByVal RESET As Boolean, ByVal KeepLabels As Boolean)
        ' The zoom is reset on every call; the origins are reset only with RESET.
        Zoomer = 1 : VZoomer = 1 : VMouseScrollFlag = False
        If RESET Then
            ' Example: a 600 by 400 plan with XYOFFPT (0.5, 0.5) gets offsets 300 and 200.
            XY_XOFF = CInt(XYPLOTPic.Width * MyGraphs.XYOFFPT.X) : XY_Yoff = CInt(XYPLOTPic.Height * MyGraphs.XYOFFPT.Y)
            vXY_XOFF = CInt(VertsecPic.Width * MyGraphs.VertOffPt.X) : vXY_Yoff = CInt(VertsecPic.Height * MyGraphs.VertOffPt.Y)
        End If
        ' All four clears are in the single-line If, so KeepLabels leaves every axis label array
        ' untouched.
        If Not KeepLabels Then ResetArrays(True) : ResetArrays(False) : hResetArrays(True) : hResetArrays(False)
    End Sub

    Public Sub ResetVerticalPlot()
        ' Like ResetDrawing with RESET, but only for the section, and without touching the zoom.
        vXY_XOFF = CInt(VertsecPic.Width * MyGraphs.VertOffPt.X) : vXY_Yoff = CInt(VertsecPic.Height * MyGraphs.VertOffPt.Y)
        ResetArrays(True) : ResetArrays(False)
        UpdateVertPlot()
    End Sub

    ''' <summary>Factory state: empty label sets and text boxes, every overlay off.</summary>
    Public Sub MasterReset()
        ResetSELECTLABELS(LABELSCOPE.ALL)
        ' 51 empty text-box entries (0 to 50), the same bound that PassListToArray uses.
        ReDim BoxInformation(50)
        ResetDrawing(True, False)
    End Sub

    ''' <summary>Repairs settings read from an older or damaged template.</summary>
    Public Sub DoValidityChecks()
        With MyGraphs
            If .colors Is Nothing Then .colors = New GraphSettings.PlotColors
            ' A zero or negative scale would break the pixels-per-unit calculation, so both scales
            ' fall back to 200.
            If .HScale <= 0 Then .HScale = 200
            If .VScale <= 0 Then .VScale = 200
            If .TCSCALE <= 0 Then .TCSCALE = 10
            If String.IsNullOrEmpty(.Fontname) Then .Fontname = "Arial"
            If .MaxAxisfontsize <= 0 Then .MaxAxisfontsize = 10
            ' A plot font outside 4 to 22 points falls back to 8.
            If .MaxFontsize < 4 OrElse .MaxFontsize > 22 Then .MaxFontsize = 8
            If .Max_H_Fontsize <= 0 Then .Max_H_Fontsize = 10
            ' An origin is a fraction of its picture that Auto or a pan may put outside 0..1; only one that is no number is damaged.
            Dim damaged = Function(p As PointF) Single.IsNaN(p.X) OrElse Single.IsNaN(p.Y) OrElse Single.IsInfinity(p.X) OrElse Single.IsInfinity(p.Y)
            ' A damaged plan origin goes to the centre; a damaged section origin goes to 10 % of
            ' the width and 90 % of the height.
            If damaged(.XYOFFPT) Then .XYOFFPT = New PointF(0.5, 0.5)
            If damaged(.VertOffPt) Then .VertOffPt = New PointF(0.1, 0.9)
            If String.IsNullOrEmpty(.PlotDisplayString) Then .PlotDisplayString = "BUTPVH"
        End With
    End Sub

    ''' <summary>Copies the label arrays and boxes into MyGraphs, which is what gets saved.</summary>
    Public Sub PassArraystoList()
        With MyGraphs
            ' ToList turns a missing array into an empty list, and keeps null entries, so every
            ' label keeps its index when read back.
            .CurvesVert_Labels = ToList(CurvesVert) : .CurvesXY_Labels = ToList(CurvesXY) : .TargetsVert_Labels = ToList(TargetsVert)
            .TargetsXY_Labels = ToList(TargetsXY) : .SlotsXY_Labels = ToList(SlotsXY) : .CasingComment_Labels = ToList(CasingComments)
            .BoxInfo_Labels = ToList(BoxInformation)
            ' Each picture box is stored as a ClsLabels: Text carries the object name, ArrayIndex
            ' the slot, and rtf the image path.
            Dim pbs As New ArrayList
            If PBList IsNot Nothing Then
                For Each pb In PBList
                    If pb IsNot Nothing Then pbs.Add(New ClsLabels With {.Text = pb.strObject, .ArrayIndex = pb.Index, .rtf = pb.ImagePath, .Location = pb.Location, .width = pb.Width, .Height = pb.Height, .Visible = pb.Visible})
                Next
            End If
            .PBInfo_Labels = pbs
        End With
    End Sub
    ''' <summary>Rebuilds the label arrays and boxes from MyGraphs after a template was read.</summary>
    Public Sub PassListToArray()
        ' This comes first so that MaxNoTargets and the curve count reflect the loaded data before
        ' ToArray sizes the arrays.
        PrepareXSurveyEvery()
        With MyGraphs
            CurvesVert = ToArray(.CurvesVert_Labels, MaxNoCurves) : CurvesXY = ToArray(.CurvesXY_Labels, MaxNoCurves) : SlotsXY = ToArray(.SlotsXY_Labels, MaxNoCurves)
            TargetsVert = ToArray(.TargetsVert_Labels, MaxNoTargets) : TargetsXY = ToArray(.TargetsXY_Labels, MaxNoTargets)
            CasingComments = ToArray(.CasingComment_Labels, 100) : BoxInformation = ToArray(.BoxInfo_Labels, 50)
            ' The comment arrays are not part of the template and are created only when missing.
            If VerticalComments Is Nothing Then ResetCommentArrays(CommScope.All)
            If ProjectionsXY Is Nothing Then ProjectionsXY = New ClsLabels(MaxNoCurves) {} : ProjectionsVert = New ClsLabels(MaxNoCurves) {}
            ' Each stored box is recreated in its slot through SetPBInformation, then moved to its
            ' saved place; Point.Round turns the stored PointF location into pixels.
            For Each l As ClsLabels In .PBInfo_Labels
                SetPBInformation(.PlotDisplayType, l.Text, l.ArrayIndex, l.Visible, New Size(CInt(l.width), CInt(l.Height)), l.rtf)
                If PBList(l.ArrayIndex) IsNot Nothing Then PBList(l.ArrayIndex).Location = Point.Round(l.Location)
            Next
        End With
        ' A text box is rebuilt for each non-null BoxInformation entry, with its saved visibility
        ' and size.
        For i As Integer = 0 To BoxInformation.GetUpperBound(0)
            If BoxInformation(i) IsNot Nothing Then SetRTBInformation(BoxInformation(i).rtf, i, BoxInformation(i).Visible, New Size(CInt(BoxInformation(i).width), CInt(BoxInformation(i).Height)))
        Next
    End Sub
    Private Function ToList(ByVal arr() As ClsLabels) As ArrayList
        Dim res As New ArrayList
        If arr IsNot Nothing Then res.AddRange(arr)
        Return res
    End Function
    Private Function ToArray(ByVal lst As ArrayList, ByVal Upper As Integer) As ClsLabels()
        ' The upper bound is the larger of Upper and the list's last index. Upper 50 with 10 items
        ' gives 51 slots, the last 41 empty; with 60 items it gives 60. A missing list gives Upper
        ' + 1 empty slots.
        Dim res(Math.Max(Upper, If(lst Is Nothing, 0, lst.Count - 1))) As ClsLabels
        If lst IsNot Nothing Then lst.CopyTo(0, res, 0, lst.Count)
        Return res
    End Function

    ''' <summary>Sizes the label arrays to the curves and targets now loaded.</summary>
    Public Sub PrepareXSurveyEvery()
        ' One slot per survey and projection plus one. Example: 3 surveys and 2 projections need
        ' 6, unless MaxNoCurves is larger.
        Dim nCurves As Integer = Math.Max(MaxNoCurves, CurXSurveys.Count + curXProjections.Count + 1)
        If LT_Viewer.frm3D.XTARGETS IsNot Nothing Then MaxNoTargets = Math.Max(MaxNoTargets, LT_Viewer.frm3D.XTARGETS.Count + 1)
        ' ReDim Preserve only ever grows the arrays and keeps the existing labels; arrays that are
        ' still Nothing are left alone.
        If CurvesXY IsNot Nothing AndAlso CurvesXY.GetUpperBound(0) < nCurves Then ReDim Preserve CurvesXY(nCurves)
        If CurvesVert IsNot Nothing AndAlso CurvesVert.GetUpperBound(0) < nCurves Then ReDim Preserve CurvesVert(nCurves)
        If TargetsXY IsNot Nothing AndAlso TargetsXY.GetUpperBound(0) < MaxNoTargets Then ReDim Preserve TargetsXY(MaxNoTargets)
        If TargetsVert IsNot Nothing AndAlso TargetsVert.GetUpperBound(0) < MaxNoTargets Then ReDim Preserve TargetsVert(MaxNoTargets)
    End Sub

    ''' <summary>Shows the settings of MyGraphs in the controls without running their handlers.</summary>
    Public Sub UpdateControls()
        ' Saving and restoring StartForm, instead of setting it False, keeps the guard on when
        ' this runs inside a load that set it.
        Dim was As Boolean = StartForm
        StartForm = True
        With MyGraphs
            ' The VSP box shows the project's angle, at which the section is drawn (as Auto sets it).
            .VSP = Val(CurProject.VSPAngle) : MaxTVD.Text = .MaxTVD.ToString : TXTVSP.Text = Format(.VSP, "0.00")
            lblVscale.Text = .VScale.ToString : lblHScale.Text = .HScale.ToString : lblScale.Text = .TCSCALE.ToString : lblStep.Text = .TCStep.ToString
            SetscaleIndex(numericupdown1, .VScale) : SetscaleIndex(NumericUpDown2, .HScale)
            SetTCscaleIndex(NumericUpDown_TCScale, .TCSCALE) : SetTCStepIndex(NumericUpDown_TCStep, .TCStep)
            vmingrid.Checked = .VMinorGrid : vmajgrid.Checked = .VMajorGrid : vMAJORMINOR.Checked = .VMajorMinor
            MinGrid.Checked = .HMinorGrid : MajGrid.Checked = .HMajorGrid : MAJORMINOR.Checked = .MajorMinor
            chkGeoDetics.Checked = .ShowGeodetics : chkMagnetics.Checked = .ShowMagnetics : chk3D.Checked = .Show3DBox
            ' The list boxes and the north arrow come back as they were kept (PBInfo_Labels), their ticks with them.
            Dim boxTicks() As CheckBox = {chkTargetList, chkCasingList, chkLithologyList, Nothing, chkShowNorthArrow}
            For Each l As ClsLabels In If(.PBInfo_Labels, New ArrayList)
                ' Custom pictures in slots 5 and up have no tick and are skipped.
                If l.ArrayIndex <= boxTicks.GetUpperBound(0) AndAlso boxTicks(l.ArrayIndex) IsNot Nothing Then boxTicks(l.ArrayIndex).Checked = l.Visible
            Next
            CheckBox1.Checked = .Landscape
            txtfromMD.Text = .TCStartMD.ToString : txtToMD.Text = .TCEndMD.ToString : txtMagtoHS.Text = .TCSwitchOverInc.ToString
            chkIncludeTRUE.Checked = .TCIncludeTRUE : chkShowNoGo.Checked = .TCShowNoGo
            ' As-drilled is always the opposite of plan, so exactly one of the two is checked.
            radRefPlan.Checked = (.TCCenterRef = GraphSettings.TCTypeREF.Plan) : radAsDrilled.Checked = Not radRefPlan.Checked
            radHighSide.Checked = (.TCRefOrientation = GraphSettings.TCOrientation.HighSide)
            radGridNorth.Checked = (.TCRefOrientation = GraphSettings.TCOrientation.GridNorth)
            radTrueNorth.Checked = (.TCRefOrientation = GraphSettings.TCOrientation.TrueNorth)
        End With
        StartForm = was
    End Sub

    ''' <summary>Grid, overlay and box options: stores them in MyGraphs and redraws.</summary>
    Private Sub PlotOption_CheckedChanged(sender As Object, e As EventArgs)
        ' Ignored while UpdateControls or Load fill the controls, so that filling them does not
        ' rewrite MyGraphs.
        If StartForm Then Exit Sub
        ' Every option is copied, whichever box changed, so MyGraphs always matches all the ticks.
        With MyGraphs
            .VMinorGrid = vmingrid.Checked : .VMajorGrid = vmajgrid.Checked : .VMajorMinor = vMAJORMINOR.Checked
            .HMinorGrid = MinGrid.Checked : .HMajorGrid = MajGrid.Checked : .MajorMinor = MAJORMINOR.Checked
            .ShowGeodetics = chkGeoDetics.Checked : .ShowMagnetics = chkMagnetics.Checked : .Show3DBox = chk3D.Checked
        End With
        If sender Is chkGeoDetics Then ShowFrame("GEODETIC", New Size(260, 170))
        If sender Is chkMagnetics Then ShowFrame("MAGNETICS", New Size(260, 190))
        ' The 3D box is shown or hidden only when its slot exists and the view is not the
        ' traveling cylinder.
        If sender Is chk3D AndAlso PBList IsNot Nothing AndAlso PBList(3) IsNot Nothing AndAlso MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder Then PBList(3).Visible = chk3D.Checked
        ' Slots and default sizes agree with the boxTicks order in UpdateControls.
        If sender Is chkShowNorthArrow Then SetPBInformation(MyGraphs.PlotDisplayType, "NORTHARROW", 4, chkShowNorthArrow.Checked, New Size(40, 60), "")
        If sender Is chkCasingList Then SetPBInformation(MyGraphs.PlotDisplayType, "CASINGLIST", 1, chkCasingList.Checked, New Size(300, 120), "")
        If sender Is chkTargetList Then SetPBInformation(MyGraphs.PlotDisplayType, "TARGETLIST", 0, chkTargetList.Checked, New Size(300, 120), "")
        ' The section's lithology draws the work curve's formations.
        If sender Is chkLithology Then
            ' The connection string is set before the fill so that it reads from the current
            ' project database.
            LT_Viewer.frm3D.TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
            LT_Viewer.frm3D.TblWellpathFormationTableAdapter.FillByWellID_Eu(LT_Viewer.frm3D.DataSet_Target.tblWellpathFormation, indexWorkCurve)
        End If
        ' Everything after Else belongs to it, so outside the cylinder view both the plan and the
        ' section redraw.
        If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then UpdateTCPlot() Else UpdateXYPlot() : UpdateVertPlot()
    End Sub

    ''' <summary>Shows or hides the table of the work curve's formations on the plot.</summary>
    Private Sub chkLithologyList_CheckedChanged(sender As Object, e As EventArgs)
        If StartForm Then Exit Sub
        SetPBInformation(MyGraphs.PlotDisplayType, "LITHOLOGYLIST", 2, chkLithologyList.Checked, New Size(300, 120), "")
    End Sub

    ''' <summary>Log track and its check box only exist for the section views.</summary>
    Public Sub EnableCHeckboxes()
        Dim vert As Boolean = VertsecPic.Visible AndAlso MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder
        chkLogTrack.Enabled = vert : chkLithology.Enabled = vert : chkCasing.Enabled = vert
        ' Only the log track is unchecked when disabled; the lithology and casing ticks keep their
        ' state.
        If Not vert Then chkLogTrack.Checked = False
    End Sub

    Public Sub ActivatePBControls()
        If PBList Is Nothing Then Exit Sub
        For Each pb In PBList
            ' Both statements belong to the If, so hidden boxes stay as they are.
            If pb IsNot Nothing AndAlso pb.Visible Then pb.Enabled = True : pb.BringToFront()
        Next
    End Sub

    ''' <summary>Check boxes with a right-click editor show a hand cursor.</summary>
    Public Sub SetCursorForCheckboxes()
        For Each c As CheckBox In {chkCasing, chkCasingList, chkLithology, chkLogTrack, chkWhiteout, chkGeoDetics, chkMagnetics, chkTargetList}
            c.Cursor = Cursors.Hand
            ToolTip1.SetToolTip(c, "Right click to edit")
        Next
    End Sub

    ''' <summary>Creates or updates picture box slot Index (3 = 3D view, 10 and up = custom pictures).</summary>
    Public Sub SetPBInformation(ByVal DisplayType As PlotDisplay, ByVal strObject As String, ByVal Index As Integer, ByVal blnVisible As Boolean, ByVal Sz As Size, ByVal ImagePath As String)
        ' A missing list or a slot beyond its bound is ignored without error.
        If PBList Is Nothing OrElse Index > PBList.GetUpperBound(0) Then Exit Sub
        ' A box and its mouse handlers are created only once per slot, so repeated calls never add
        ' handlers twice.
        If PBList(Index) Is Nothing Then
            PBList(Index) = New PBPrintCtrl(Index, strObject) With {.ImagePath = ImagePath, .Size = Sz}
            ' The 3D box goes to its saved place; any other new box goes 20 pixels in from the
            ' header's right edge and 20 below it.
            PBList(Index).Location = If(Index = 3, MyGraphs.HV3DLOCATION, New Point(HeaderPic.Width - Sz.Width - 20, HeaderPic.Bottom + 20))
            If Index = 3 AndAlso DisplayType <> PlotDisplay.Traveling_Cylinder Then PBList(Index).Size = MyGraphs.HV3dsize
            Controls.Add(PBList(Index))
            AddHandler PBList(Index).MouseDown, AddressOf PB_MouseDown
            AddHandler PBList(Index).MouseMove, AddressOf PB_MouseMove
        End If
        ' Every call refreshes the box's data, shows or hides it, brings it forward and repaints
        ' it, whether it is new or not.
        PBList(Index).GetTblData()
        PBList(Index).Visible = blnVisible
        PBList(Index).BringToFront()
        PBList(Index).Invalidate()
    End Sub

    Private Sub PB_MouseDown(sender As Object, e As MouseEventArgs)
        ' The grab point inside the box, which PB_MouseMove keeps under the cursor.
        STX = e.X : STY = e.Y
    End Sub
    ''' <summary>Dragging a box with the left button moves it; the 3D box keeps its place in MyGraphs.</summary>
    Private Sub PB_MouseMove(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        Dim pb As PBPrintCtrl = CType(sender, PBPrintCtrl)
        ' e.X is relative to the box, which moves too, so adding the displacement from the grab
        ' point keeps the box under the cursor.
        pb.Location = New Point(pb.Left + e.X - STX, pb.Top + e.Y - STY)
        ' Only the 3D box outside the cylinder view has its place kept for saving.
        If pb.Index = 3 AndAlso MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder Then MyGraphs.HV3DLOCATION = pb.Location
    End Sub

    Public Sub RemovePBList()
        If PBList Is Nothing Then Exit Sub
        For i As Integer = 0 To PBList.GetUpperBound(0)
            If PBList(i) Is Nothing Then Continue For
            ' The borrowed 3D view and its buttons are taken out first, because disposing a
            ' control also disposes its children.
            For Each c As Control In {LT_Viewer.frm3D.Picture0, btn3DMove, btn3DResize, btn3dX}
                PBList(i).Controls.Remove(c)
            Next
            Controls.Remove(PBList(i)) : PBList(i).Dispose() : PBList(i) = Nothing
        Next
    End Sub
    Public Sub RemoveRTBList()
        If RTBList Is Nothing Then Exit Sub
        For i As Integer = 0 To RTBList.GetUpperBound(0)
            If RTBList(i) Is Nothing Then Continue For
            Controls.Remove(RTBList(i)) : RTBList(i).Dispose() : RTBList(i) = Nothing
        Next
    End Sub

    ''' <summary>Move, resize and close buttons on the 3D box.</summary>
    Public Sub Setup3DControlButtons()
        ' The buttons are created and wired only once; later calls just attach them to the current
        ' 3D box.
        If PBList(3) Is Nothing Then Exit Sub
        If btn3DMove Is Nothing Then
            btn3DMove = New Button With {.Text = "+", .Size = New Size(18, 18), .Cursor = Cursors.SizeAll}
            btn3DResize = New Button With {.Text = "□", .Size = New Size(18, 18)}
            btn3dX = New Button With {.Text = "X", .Size = New Size(18, 18)}
            AddHandler btn3DMove.MouseDown, Sub(s, e) PB_MouseDown(s, e)
            ' The move button passes the box as sender, so the box moves rather than the button;
            ' the button moves with the box, so its e.X stays a valid offset.
            AddHandler btn3DMove.MouseMove, Sub(s, e) If e.Button = MouseButtons.Left Then PB_MouseMove(PBList(3), e)
            AddHandler btn3DResize.Click, AddressOf btn3DResize_Click
            ' Closing simply unchecks chk3D.
            AddHandler btn3dX.Click, Sub() chk3D.Checked = False
        End If
        For Each b In {btn3dX, btn3DResize, btn3DMove}
            PBList(3).Controls.Add(b)
            ' The buttons are laid right to left from the top-right corner: X at width - 20,
            ' resize at width - 40, move at width - 60. The right anchor keeps them there when the
            ' box resizes.
            b.Location = New Point(PBList(3).Width - 20 * (Array.IndexOf({btn3dX, btn3DResize, btn3DMove}, b) + 1), 0)
            b.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            b.BringToFront()
        Next
    End Sub
    ''' <summary>Maximises the 3D box, or restores the place it had before.</summary>
    Private Sub btn3DResize_Click(sender As Object, e As EventArgs)
        ' A second click restores the place and size saved by the maximising click.
        If Push3dResizeState Then
            Push3dResizeState = False
            PBList(3).Location = Push3DLocation : PBList(3).Size = Push3Dsize
        ElseIf MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
            SetTC3Dposition(TC3DPosition.Max, CType(MyGraphs.TC3dPos, TC3DPosition))
        Else
            ' The old bounds are kept before maximising. The box then spans from the plan border's
            ' left edge and the header's bottom to the footer's top.
            Push3DLocation = PBList(3).Location : Push3Dsize = PBList(3).Size : Push3dResizeState = True
            PBList(3).SetBounds(XYBorder.Left, HeaderPic.Bottom, HeaderPic.Width, FooterPic.Top - HeaderPic.Bottom)
        End If
        PBList(3).BringToFront()
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' Takes the 3D view from the main window; it goes back when the quick plot closes, and so do the navigator and
    ''' the target panel that the plot takes after it (left on the plot, they would be disposed with it).
    ''' </summary>
    Public Sub BringPicture0ToOtherForm()
        Dim p0 As Control = LT_Viewer.frm3D.Picture0
        ' Only the first borrowing records the home parent and hooks FormClosed; since
        ' Picture0Home is set, later calls add no second handler.
        If Picture0Home Is Nothing AndAlso p0.Parent IsNot Nothing Then
            Picture0Home = p0.Parent
            ' The 3D view's layout is captured before it moves, so it can be restored exactly.
            Dim bounds As Rectangle = p0.Bounds, dock As DockStyle = p0.Dock, anchor As AnchorStyles = p0.Anchor
            ' The navigator and the target panel are recorded with their parent, bounds and dock
            ' while they are still in the main window.
            Dim borrowed = {LT_Viewer.frm3D.PnlNavigator, LT_Viewer.frm3D.EDITTARGETGROUP}.Select(Function(c) Tuple.Create(c, c.Parent, c.Bounds, c.Dock)).ToArray
            ' Clearing Picture0Home after the return lets the next open of the form borrow again.
            AddHandler FormClosed, Sub()
                                       Picture0Home.Controls.Add(p0)
                                       p0.Anchor = anchor : p0.Dock = dock : p0.Bounds = bounds
                                       For Each b In borrowed
                                           b.Item2.Controls.Add(b.Item1) : b.Item1.Dock = b.Item4 : b.Item1.Bounds = b.Item3
                                       Next
                                       Picture0Home = Nothing
                                   End Sub
        End If
        ' The 3D view is put into the 3D box only when the box exists and does not hold the view
        ' yet.
        If PBList(3) IsNot Nothing AndAlso Not PBList(3).Controls.Contains(p0) Then PBList(3).Controls.Add(p0)
    End Sub

    ''' <summary>Reads the default template into data, when the file exists.</summary>
    Public Sub ReadDefaultHawkPlot(ByVal FilePath As String, ByRef data() As Byte)
        ' When the file is missing, data keeps whatever value the caller passed.
        If File.Exists(FilePath) Then data = File.ReadAllBytes(FilePath)
    End Sub

    ''' <summary>Fills the header fields from the curve's job, slot and geodetic settings.</summary>
    Public Sub GetHeader(ByVal Crv As XSurv)
        If Crv Is Nothing Then Exit Sub
        ' Numbers are stored as strings with two decimals and the date as month/day/year for the
        ' header.
        JOBID = Crv.Jobno : LEASE_WELL = Crv.Curvename : VSP = Format(Crv.VSP, "0.00") : RKB = Crv.Rkb.ToString
        MagDate = Format(Crv.MagDate, "MM/dd/yyyy") : Declination = Format(Crv.Magnetic_Declination, "0.00")
        Easting = Format(Crv.Easting, "0.00") : Northing = Format(Crv.Northing, "0.00")
        For Each r As DataRow In LT_Viewer.frm3D.DataSet_Target.tblJOB.Rows
            ' Rows are matched on Job ID; if several rows match, the last one's values remain.
            If CStr(r("Job ID")) <> Crv.Jobno Then Continue For
            OilCompany = r("Company").ToString : strLocation = r("Location").ToString : APINAME = r("API JOB #").ToString
            Rigname = r("Rig Name").ToString : State = r("State/Province").ToString : County = r("County/Parish").ToString : COUNTRY = r("Country").ToString
        Next
        Dim slot As Dataset_Target.SlotsRow = LT_Viewer.frm3D.DataSet_Target.Slots.FindBySLOT_ID(Crv.SlotID)
        ' The elevation is set only when the slot row exists and its value is not null; otherwise
        ' the previous value stays.
        If slot IsNot Nothing AndAlso Not IsDBNull(slot("ELEVATION")) Then STRUCTELEVATION = CDbl(slot("ELEVATION")).ToString
        ProjectionSystem = Geo.Proj_System : ProjectionGroup = Geo.Proj_Group : ProjectionDatum = Geo.DatumID : Convergence = Format(Geo.Convergence, "0.00")
    End Sub

    Public Function IsWorkMode() As Boolean
        ' -1 means that no work curve is set, so in that case the result is False even if the
        ' current index is also -1.
        Return indexCurrentCurve = indexWorkCurve AndAlso indexWorkCurve <> -1
    End Function

    ''' <summary>True when (X, Y) lies in one of the point regions; Index and Region return which.</summary>
    Public Function IsTCPoint(ByVal Regions() As QP_clsPTRegion, ByVal X As Integer, ByVal Y As Integer, ByRef Region As Region, ByRef Index As Integer) As Boolean
        If Regions Is Nothing Then Return False
        ' The first region containing the point wins; Region and Index stay unchanged when there
        ' is no hit.
        For i As Integer = 0 To Regions.GetUpperBound(0)
            If Regions(i) IsNot Nothing AndAlso Regions(i).LabelRegion IsNot Nothing AndAlso Regions(i).LabelRegion.IsVisible(X, Y) Then
                Region = Regions(i).LabelRegion : Index = i
                Return True
            End If
        Next
        Return False
    End Function

    Private Function IsFileLocked(ByVal FilePath As String) As Boolean
        ' A missing file counts as not locked.
        If Not File.Exists(FilePath) Then Return False
        Try
            ' An exclusive read-write open fails with an IOException while another process holds
            ' the file; any other exception is passed on.
            Using fs As New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return False
        Catch ex As IOException
            Return True
        End Try
    End Function

    ''' <summary>Prepares the traveling-cylinder view: its point regions and controls.</summary>
    Public Sub Load_TC()
        ReDim TC_Pt_Regions(10000)
        UpdateControls()
        ' Checks the radio button that belongs to the saved 3D position.
        setTCRadControl(CInt(MyGraphs.TC3dPos), True)
    End Sub

    ''' <summary>Checks the 3D-position radio button for a TC3DPosition value.</summary>
    Public Sub setTCRadControl(ByVal Position As Integer, ByVal Value As Boolean)
        ' The array index is the TC3DPosition value; value 5 has no button here.
        Dim rads() As RadioButton = {radTCPanel, radQuad1, radQuad2, radQuad3, radQuad4, Nothing, radCircular}
        ' Any value from Max upward picks radTCMax; a negative value, an out-of-range value or 5
        ' picks nothing.
        Dim r As RadioButton = If(Position >= CInt(TC3DPosition.Max), radTCMax, If(Position >= 0 AndAlso Position < rads.Length, rads(Position), Nothing))
        If r IsNot Nothing Then r.Checked = Value
    End Sub

    ''' <summary>North arrow pointing to the project's north reference, drawn on the box's graphics.</summary>
    Public Sub MakeNorthArrows(ByVal NorthRef As Object, ByVal Size As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Rect As Rectangle, ByVal Output As Outputto, ByVal FromPaintEvent As Boolean, ByVal e As PaintEventArgs)
        ' A paint event draws on its own graphics; any other call draws on GR.
        Dim g As Graphics = If(FromPaintEvent, e.Graphics, GR)
        ' The arrow is centred on Rect's width, offset by X, and starts 14 pixels below Y, which
        ' leaves room for the label drawn at Y.
        Dim cx As Single = X + Rect.Width / 2.0F, top As Single = Y + 14, bottom As Single = Y + Rect.Height - 4
        ' The arrowhead is Size * 2 / 5 wide and Size / 2 tall; with Size 40 that is 16 by 20
        ' pixels.
        g.FillPolygon(Brushes.Black, {New PointF(cx, top), New PointF(cx - Size / 5.0F, top + Size / 2.0F), New PointF(cx + Size / 5.0F, top + Size / 2.0F)})
        g.DrawLine(New Pen(Color.Black, 2), cx, top, cx, bottom)
        Dim lbl As String = If(NorthRef Is Nothing, "N", "N " & NorthRef.ToString)
        g.DrawString(lbl, New Font("Arial", 8, FontStyle.Bold), Brushes.Black, cx - g.MeasureString(lbl, New Font("Arial", 8, FontStyle.Bold)).Width / 2, Y)
    End Sub

    ''' <summary>Returns a projection group to the main window when its tool window closes.</summary>
    Public Sub CleanupProjectionsonexit(ByVal Group As GroupBox)
        ' The dock is cleared before the group moves, so it does not fill the main window; it
        ' stays hidden there.
        Group.Dock = DockStyle.None
        Group.Visible = False
        LT_Viewer.frm3D.Controls.Add(Group)
    End Sub
    Public Sub CleanupbITProjectionsonexit(ByVal Group As GroupBox)
        CleanupProjectionsonexit(Group)
    End Sub
End Class

''' <summary>Removes every handler attached to a component's events, so a reused print object runs only the new ones.</summary>
Public Class cEventHelper
    Public Shared Sub RemoveAllEventHandlers(ByVal Target As System.ComponentModel.Component)
        If Target Is Nothing Then Exit Sub
        ' Events is a non-public property of Component, so it is read through reflection.
        Dim p = GetType(System.ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Disposing the handler list empties it, so every handler attached to the component's
        ' events is dropped at once.
        CType(p.GetValue(Target, Nothing), System.ComponentModel.EventHandlerList).Dispose()
    End Sub
End Class
