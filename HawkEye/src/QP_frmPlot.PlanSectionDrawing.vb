' Holds the quick plot's drawing state and turns survey stations, projections, casings, targets,
' slots and formation tops into pixels on the plan or section. The Draw routines share one set of
' placement arguments that ToScreen combines: pixel origin b and c, picture shift off, Scaler, the
' axis names strX and strY, YSign and the logical origin XOrigin and YOrigin. Many routines return
' at once when their option box is cleared, then read shared collections such as CurXSurveys,
' curXProjections, curXCasings and the 3D view's targets. Label routines only gather anchor points
' and pass them to DrawLabelSet, which keeps one ClsLabels per anchor in the caller's array so
' positions carry from one draw to the next. LogicaltoGraphical and GraphtoLogical read LINESET
' through DivisionSize, and LINESET holds zeros until setGridParameters runs.
Imports System.IO
Imports System.Math

''' <summary>Plot state, coordinate helpers and the routines that draw the wells on the plan and section.</summary>
Partial Public Class QP_frmPlot

    ''' <summary>Grid divisions: LINESET(0) minor lines, LINESET(1) major-minor lines, LINESET(2) major lines per division.</summary>
    Dim LINESET(2) As Single
    ''' <summary>
    ''' Label arrays for plan (XY) and section (Vert) items. An array handed to DrawLabelSet is used
    ''' from index 1 up, with index 0 left empty, and its entries persist between redraws, so a
    ''' label keeps its place.
    ''' </summary>
    Dim CurvesXY(), SlotsXY(), TargetsXY(), ProjectionsXY(), Horizontalcomments() As ClsLabels
    Dim CurvesVert(), TargetsVert(), ProjectionsVert(), VerticalComments(), CasingComments() As ClsLabels
    Dim MaxNoTargets As Integer = 100
    ''' <summary>
    ''' While this is Nothing, DrawTrackheader and DRAWTHELOG draw nothing; BuildDefaultTracks fills
    ''' it with a GR and an ROP track.
    ''' </summary>
    Dim TrackItems() As QP_clsTrackItem
    Dim gg, gh, gl As Boolean
    Dim gi, gj, overidecount, overidemethod As Integer
    Dim gk As String = ""
    Dim HVcnt As Integer
    ''' <summary>
    ''' Starts at -1, the value DRAWTHELOG takes as no curve to follow.
    ''' </summary>
    Dim IndexLogTrackCurve As Integer = -1
    Dim QPMoving, ForceUsingGraphical, DrawingPrintPlot As Boolean
    Dim VMouseScrollFlag As Boolean
    Dim CurrX, CurrY As Integer
    Dim TC3DisON, TC3DDisplayFlag, TCUpdatedProjection As Boolean
    Dim ScratchDistanceRec As Proximity.DistRec
    ''' <summary>
    ''' Keyed by the name given to SETLOGICALLIMITS; an entry is replaced on each call made with a
    ''' nonzero scale.
    ''' </summary>
    Dim LogicalLimits As New Dictionary(Of String, RectangleF)
    Dim Picture0Home As Control

    ''' <summary>
    ''' LINESET(0), (1) and (2) become 10, 2, 1 for ten tics and 5, 1, 1 otherwise, so the entry
    ''' DivisionSize reads for the matching PlotDivision is 1 in both cases.
    ''' </summary>
    Public Sub setGridParameters(ByVal Division As GridType)
        If Division = GridType.TenTicsperDivision Then
            LINESET(0) = 10 : LINESET(1) = 2 : LINESET(2) = 1
        Else
            LINESET(0) = 5 : LINESET(1) = 1 : LINESET(2) = 1
        End If
    End Sub

    ''' <summary>
    ''' Picks LINESET(2) for ten-tic grids and LINESET(1) otherwise; after setGridParameters with
    ''' the same grid type both are 1, and before any call both are 0.
    ''' </summary>
    Private Function DivisionSize() As Single
        Return IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))
    End Function

    ''' <summary>Pixel position of a logical point: graphical offset plus (logical - logical offset) × scaler per division.</summary>
    Public Function LogicaltoGraphical(ByVal P As PointF, ByVal Scaler As Single, ByVal LogX As Single, ByVal LogY As Single, ByVal GraphX As Integer, ByVal GraphY As Integer) As Point
        ' A zero division size is taken as 1, since dividing by it would leave no finite pixel.
        ' Example: P (10, 5), Scaler 4, logical origin (0, 0), graphical origin (100, 50) and d 1
        ' give pixel (140, 70).
        Dim d As Single = If(DivisionSize() = 0, 1, DivisionSize())
        Return New Point(CInt(GraphX + (P.X - LogX) * Scaler / d), CInt(GraphY + (P.Y - LogY) * Scaler / d))
    End Function

    ''' <summary>Logical point of a pixel, the inverse of LogicaltoGraphical (as TCGraphtoLogical does).</summary>
    Public Function GraphtoLogical(ByVal X As Single, ByVal Y As Single, ByVal GraphX As Single, ByVal GraphY As Single, ByVal LogX As Single, ByVal LogY As Single, ByVal Scaler As Single) As PointF
        ' Solves LogicaltoGraphical for the logical point: (X − GraphX) / Scaler × division +
        ' LogX, and the same for Y. With the numbers above, pixel (140, 70) maps back to (10, 5).
        Return New PointF(-(GraphX - X) / Scaler * DivisionSize() + LogX, -(GraphY - Y) / Scaler * DivisionSize() + LogY)
    End Function
    Public Function GraphtoLogical(ByVal P As Point, ByVal GraphX As Single, ByVal GraphY As Single, ByVal LogX As Single, ByVal LogY As Single, ByVal Scaler As Single) As PointF
        Return GraphtoLogical(P.X, P.Y, GraphX, GraphY, LogX, LogY, Scaler)
    End Function

    Public Function AddPTS(ByVal A As Point, ByVal B As Point) As Point
        Return New Point(A.X + B.X, A.Y + B.Y)
    End Function

    ''' <summary>Origin of a plot in pixels, kept as a fraction of the picture size in MyGraphs.</summary>
    Public Sub CHECKXYOFFSETS(ByVal Pic As PictureBox, ByVal CurX As Integer, ByVal CurY As Integer, ByRef OutX As Integer, ByRef OutY As Integer)
        ' The section always takes its stored fraction. The plan takes MyGraphs.XYOFFPT unless
        ' both current coordinates are -999, which centres it.
        Dim f As PointF = If(Pic Is VertsecPic, MyGraphs.VertOffPt, MyGraphs.XYOFFPT)
        If Pic IsNot VertsecPic AndAlso CurX = -999 AndAlso CurY = -999 Then f = New PointF(0.5, 0.5)
        ' Example: a plan picture 820 × 280 with the centre fraction (0.5, 0.5) gives the origin
        ' (410, 140).
        OutX = CInt(Pic.Width * f.X)
        OutY = CInt(Pic.Height * f.Y)
    End Sub

    ''' <summary>Records the logical window a plot shows, so drawing can skip what lies outside.</summary>
    Public Sub SETLOGICALLIMITS(ByVal PicName As String)
        ' Any name other than "VERTSECPIC" selects the plan picture; the name as passed is the
        ' dictionary key.
        Dim pic As PictureBox = If(PicName = "VERTSECPIC", VertsecPic, XYPLOTPic)
        Dim sc As Single = If(pic Is VertsecPic, MyGraphs.Vscaler, MyGraphs.HScaler)
        ' A zero scale returns before dividing, leaving any earlier limits for this name in place.
        If sc = 0 Then Exit Sub
        Dim o As Point = If(pic Is VertsecPic, New Point(vXY_XOFF, vXY_Yoff), New Point(XY_XOFF, XY_Yoff))
        ' The window starts at minus the pixel origin over the scale and spans the picture size
        ' over the scale. For example, origin 410, scale 2 and width 820 give left −205 and width
        ' 410.
        LogicalLimits(PicName) = New RectangleF(-o.X / sc, -o.Y / sc, pic.Width / sc, pic.Height / sc)
    End Sub

    ''' <summary>
    ''' Pixel = picture shift + plot origin + (value − logical origin) × Scaler on each axis, with
    ''' YSign turning the vertical direction. Example: off (0, 0), b 100, Scaler 2, X 30 and XOrigin
    ''' 10 give x 140. With c 50, Y 20, YOrigin 0 and YSign −1, y is 10, so larger values rise up
    ''' the picture.
    ''' </summary>
    Private Function ToScreen(ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal X As Double, ByVal Y As Double, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double) As PointF
        Return New PointF(CSng(off.X + b + (X - XOrigin) * Scaler), CSng(off.Y + c + YSign * (Y - YOrigin) * Scaler))
    End Function

    ''' <summary>Value of a station for an axis name: EW, NS, TVD or VS.</summary>
    Private Function Coord(ByVal S As Surveys.Survey, ByVal Name As String) As Double
        ' Names are matched without regard to case, and any name other than EW, NS or TVD reads
        ' VS.
        Select Case Name.ToUpper
            Case "EW" : Return S.EW
            Case "NS" : Return S.NS
            Case "TVD" : Return S.TVD
            Case Else : Return S.VS
        End Select
    End Function

    ''' <summary>
    ''' Gives one point per station, in station order, so the polyline follows the survey sequence.
    ''' </summary>
    Private Function CurvePoints(ByVal Crv As XSurv, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double) As PointF()
        Dim pts As New List(Of PointF)
        For k As Integer = 0 To Crv.XSurvey.Count - 1
            Dim s = Crv.XSurvey.Item(k)
            pts.Add(ToScreen(b, c, off, Scaler, Coord(s, strX), Coord(s, strY), YSign, XOrigin, YOrigin))
        Next
        Return pts.ToArray()
    End Function

    Private Sub DrawCurveSet(ByVal GR As Graphics, ByVal Crvs As XSurvs, ByVal Width As Single, ByVal Dash As Drawing2D.DashStyle, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double)
        ' The curve collections are indexed from 1. Curves with fewer than two stations are
        ' skipped because DrawLines needs at least two points.
        For i As Integer = 1 To Crvs.Count
            Dim crv As XSurv = Crvs.Item(i)
            If Not crv.plotflag OrElse crv.XSurvey.Count < 2 Then Continue For
            ' The stored LineColor is negated to give the ARGB value, and alpha is then forced to
            ' 255, so every curve is drawn opaque.
            Using p As New Pen(Color.FromArgb(255, Color.FromArgb(-crv.LineColor)), Width)
                p.DashStyle = Dash
                GR.DrawLines(p, CurvePoints(crv, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin))
            End Using
        Next
    End Sub

    Public Sub DrawCurves(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double)
        ' For printer output the width is multiplied by PrintRat; on screen it is CurveThickness
        ' as stored.
        DrawCurveSet(GR, CurXSurveys, MyGraphs.CurveThickness * IIf(Output = Outputto.Printer, PrintRat, 1), Drawing2D.DashStyle.Solid, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin)
    End Sub

    Public Sub DrawProjections(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double)
        If Not chkProjection.Checked Then Exit Sub
        ' Projections go through the same drawing path as curves but are dashed, use PropThickness
        ' and get no printer factor.
        DrawCurveSet(GR, curXProjections, MyGraphs.PropThickness, Drawing2D.DashStyle.Dash, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin)
    End Sub

    ''' <summary>With Whiteout on, clears a band under each curve so the grid does not run through it.</summary>
    Public Sub DrawBlankPath(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double)
        ' Whiteout paints over whatever lies beneath it, so it only hides grid lines when drawn
        ' after the grid and before the curves.
        If Not chkWhiteout.Checked Then Exit Sub
        For i As Integer = 1 To CurXSurveys.Count
            Dim crv As XSurv = CurXSurveys.Item(i)
            If Not crv.plotflag OrElse crv.XSurvey.Count < 2 Then Continue For
            ' The band is 8 pixels wider than the curve pen and drawn in the section background
            ' colour on either picture.
            Using p As New Pen(MyGraphs.colors.VertBackground, MyGraphs.CurveThickness + 8)
                GR.DrawLines(p, CurvePoints(crv, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin))
            End Using
        Next
    End Sub

    ''' <summary>Casing strings of the plotted curves, drawn thick with a shoe mark at their end.</summary>
    Public Sub DrawCasings(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double)
        If Not chkCasing.Checked Then Exit Sub
        For i As Integer = 1 To curXCasings.Count
            Dim crv As XSurv = curXCasings.Item(i)
            ' A casing whose well is not plotted is skipped; the well is looked up in CurXSurveys
            ' with its Well_ID as a string key.
            If Not CurXSurveys(CStr(crv.Well_ID)).plotflag Then Continue For
            ' Sizes are '|'-separated, one per casing, in the same order as the four-station
            ' groups.
            Dim sizes() As String = crv.CasingSizes.Split("|"c)
            ' Four stations a casing (CreateXCasings): its shoe at k + 1, its top at k + 2; drawn from the top along the well to the shoe.
            For k As Integer = 0 To crv.XSurvey.Count - 4 Step 4
                ' The loop runs while four stations remain, so a trailing group of fewer than four
                ' is not drawn; for example, 8 stations give k = 0 and 4.
                Dim top As Surveys.Survey = crv.XSurvey(k + 2), bottom As Surveys.Survey = crv.XSurvey(k + 1)
                ' The path uses the well's own stations strictly between the top and shoe depths,
                ' so the casing bends with the well rather than running as a straight chord.
                Dim path = {top}.Concat(CurXSurveys(CStr(crv.Well_ID)).XSurvey.Where(Function(s) s.MD > top.MD AndAlso s.MD < bottom.MD)).Concat({bottom})
                Dim pts() As PointF = path.Select(Function(s) ToScreen(b, c, off, Scaler, Coord(s, strX), Coord(s, strY), YSign, XOrigin, YOrigin)).ToArray
                GR.DrawLines(New Pen(Color.DimGray, MyGraphs.CurveThickness + 3), pts)
                ' The shoe mark is a small filled triangle whose right-angle corner lies 6 pixels
                ' left of the shoe point and which reaches 8 pixels up.
                Dim shoe As PointF = pts(pts.Length - 1)
                GR.FillPolygon(Brushes.Black, {shoe, New PointF(shoe.X - 6, shoe.Y), New PointF(shoe.X - 6, shoe.Y - 8)})
                ' k \ 4 numbers the casing, so k = 4 reads the second size. The text starts 4
                ' pixels right of the shoe and is centred on it vertically.
                GR.DrawString(sizes(k \ 4), Fnt, Brushes.Black, shoe.X + 4, shoe.Y - Fnt.Height / 2)
            Next
        Next
    End Sub

    Public Sub DrawTargets(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double)
        ' Nothing is drawn until the 3D view has a target list.
        If Not chkShowTargets.Checked OrElse LT_Viewer.frm3D.XTARGETS Is Nothing Then Exit Sub
        For Each p As PointF In TargetPoints(b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin).Values
            ' Each target is a 2-pixel red circle 12 pixels across, with a cross 18 pixels wide
            ' over its centre.
            GR.DrawEllipse(New Pen(Color.Red, 2), p.X - 6, p.Y - 6, 12, 12)
            GR.DrawLine(Pens.Red, p.X - 9, p.Y, p.X + 9, p.Y) : GR.DrawLine(Pens.Red, p.X, p.Y - 9, p.X, p.Y + 9)
        Next
    End Sub

    ''' <summary>Screen points of the targets that are not deleted, keyed by name.</summary>
    Private Function TargetPoints(ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double) As Dictionary(Of String, PointF)
        Dim res As New Dictionary(Of String, PointF)
        Dim XT = LT_Viewer.frm3D.XTARGETS
        For i As Integer = 1 To XT.Count
            ' The target list is indexed from 1, and deleted targets are left out.
            If XT.Item(i).IsDeleted Then Continue For
            Dim r As Dataset_Target.TARGETSRow = XT.Item(i).TargetInfo
            ' A survey station is built from the target row so that Coord picks axis values the
            ' same way as for curves.
            Dim s As New Surveys.Survey With {.EW = r.EW, .NS = r.NS, .TVD = r.TVD, .VS = r.VS}
            ' The index suffix keeps two targets with the same name as separate entries;
            ' DrawTargetLabels strips it again.
            res(r.NAME & "|" & i) = ToScreen(b, c, off, Scaler, Coord(s, strX), Coord(s, strY), YSign, XOrigin, YOrigin)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Draws one label set: each entry is created at its anchor the first time, then drawn at its
    ''' logical or graphical position with an optional box and a leader line to the anchor. Given IDs (the curves'
    ''' Well_IDs), an anchor takes the label made for its ID (ParentID) or, kept from before, one that bears its name,
    ''' else a free entry; without, the n-th label goes with the n-th anchor.
    ''' </summary>
    Private Sub DrawLabelSet(ByVal GR As Graphics, ByVal Labels() As ClsLabels, ByVal Anchors As List(Of KeyValuePair(Of String, PointF)), ByVal ArrayName As String, ByVal b As Integer, ByVal c As Integer, ByVal Scaler As Single, ByVal Fnt As Font, Optional ByVal IDs As List(Of Integer) = Nothing)
        ' With no label array there is nowhere to keep positions, so the whole set is skipped.
        If Labels Is Nothing Then Exit Sub
        For i As Integer = 0 To Anchors.Count - 1
            ' Label slots start at 1, so anchor i uses slot i + 1 unless IDs are given.
            Dim n As Integer = i + 1
            If IDs IsNot Nothing Then
                ' AndAlso binds tighter than OrElse. A label matches when its ParentID is this ID,
                ' or when it has no ParentID yet and its text is the anchor's name. Failing both,
                ' the first empty slot is taken.
                n = Array.FindIndex(Labels, 1, Function(l) l IsNot Nothing AndAlso (l.ParentID = IDs(i) OrElse l.ParentID = 0 AndAlso l.Text = Anchors(i).Key))
                If n < 0 Then n = Array.FindIndex(Labels, 1, Function(l) l Is Nothing)
            End If
            ' No match and no free slot gives −1, and anchors past the array's end are dropped;
            ' either way that anchor gets no label on this draw.
            If n < 1 OrElse n > Labels.GetUpperBound(0) Then Continue For
            Dim a As PointF = Anchors(i).Value
            ' A new label starts 8 pixels right of its anchor and 8 up. It is stored both as that
            ' graphical offset and as the logical point of the same pixel. Example: anchor (140,
            ' 70), origin (100, 50), Scaler 4 and division 1 give LogicalPt (12, 3).
            If Labels(n) Is Nothing Then
                Labels(n) = New ClsLabels With {.Text = Anchors(i).Key, .ArrayName = ArrayName, .ArrayIndex = n, .AnchorType = MyGraphs.DefComAnchor, .GraphicalPT = New Point(8, -8)}
                Labels(n).LogicalPt = GraphtoLogical(a.X + 8, a.Y - 8, b, c, 0, 0, Scaler)
            End If
            ' Setting ParentID binds the slot to this well, so later draws find it by ID even if
            ' the order of curves changes.
            If IDs IsNot Nothing Then Labels(n).ParentID = IDs(i)
            With Labels(n)
                ' The anchor is refreshed on every draw, hidden labels included, before the
                ' visibility test.
                .AnchorPt = GraphtoLogical(a.X, a.Y, b, c, 0, 0, Scaler)
                If Not .Visible Then Continue For
                ' Logical labels stay at a fixed place in plot units. All other labels keep their
                ' pixel offset from the anchor and follow it.
                Dim pos As Point = If(.AnchorType = TypeAnchor.Logical, LogicaltoGraphical(.LogicalPt, Scaler, 0, 0, b, c), AddPTS(Point.Round(a), .GraphicalPT))
                Dim sz As SizeF = GR.MeasureString(.Text, Fnt)
                ' The leader line, background box and frame are drawn before the text, so the text
                ' lies on top.
                If .LineConnect Then GR.DrawLine(New Pen(.forecolor), a, pos)
                If .ShowBox Then GR.FillRectangle(New SolidBrush(.Backcolor), pos.X, pos.Y, sz.Width, sz.Height)
                If .Framed Then GR.DrawRectangle(New Pen(.forecolor), pos.X, pos.Y, sz.Width, sz.Height)
                GR.DrawString(.Text, Fnt, New SolidBrush(.forecolor), pos)
                ' The old region is disposed before it is replaced by the rectangle of the text
                ' just drawn.
                If .LabelRegion IsNot Nothing Then .LabelRegion.Dispose()
                .LabelRegion = New Region(New RectangleF(pos, sz))
            End With
        Next
    End Sub

    ''' <summary>The end of each plotted curve with its name; IDs, where given, gets their Well_IDs in the same order.</summary>
    Private Function CurveAnchors(ByVal Crvs As XSurvs, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, Optional ByVal IDs As List(Of Integer) = Nothing) As List(Of KeyValuePair(Of String, PointF))
        Dim res As New List(Of KeyValuePair(Of String, PointF))
        For i As Integer = 1 To Crvs.Count
            Dim crv As XSurv = Crvs.Item(i)
            ' A curve with a single station still gets an anchor here, though DrawCurveSet draws
            ' no line for it.
            If Not crv.plotflag OrElse crv.XSurvey.Count = 0 Then Continue For
            Dim pts() As PointF = CurvePoints(crv, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin)
            ' The anchor is the curve's last station, keyed by the curve name.
            res.Add(New KeyValuePair(Of String, PointF)(crv.Curvename, pts(pts.Length - 1)))
            ' IDs grows in step with the anchors, so IDs(i) belongs to anchor i.
            If IDs IsNot Nothing Then IDs.Add(crv.Well_ID)
        Next
        Return res
    End Function

    Public Sub DrawCurveLabels(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal BoldFnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal ArrayName As String, ByVal GroupName As String, ByVal Labels() As ClsLabels)
        ' Curve labels are matched by Well_ID, so hiding or reordering a curve leaves the other
        ' wells' labels in their own slots. The origin passed on is b + off, the same pixel origin
        ' ToScreen used.
        Dim ids As New List(Of Integer)
        DrawLabelSet(GR, Labels, CurveAnchors(CurXSurveys, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin, ids), ArrayName, b + off.X, c + off.Y, Scaler, BoldFnt, ids)
    End Sub

    Public Sub DrawProjectionLabels(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal BoldFnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal ArrayName As String, ByVal GroupName As String, ByVal Labels() As ClsLabels)
        ' Projection labels have no IDs and are matched by position among the plotted projections,
        ' so slot n serves whichever projection is n-th visible.
        If chkProjection.Checked Then DrawLabelSet(GR, Labels, CurveAnchors(curXProjections, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin), ArrayName, b + off.X, c + off.Y, Scaler, BoldFnt)
    End Sub

    Public Sub DrawTargetLabels(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal BoldFnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal ArrayName As String, ByVal GroupName As String, ByVal Labels() As ClsLabels)
        If Not chkShowTargets.Checked OrElse LT_Viewer.frm3D.XTARGETS Is Nothing Then Exit Sub
        ' The '|index' suffix is dropped so the label shows the bare target name; labels pair with
        ' targets in the order the dictionary enumerates them.
        Dim lst = TargetPoints(b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin).Select(Function(kv) New KeyValuePair(Of String, PointF)(kv.Key.Split("|"c)(0), kv.Value)).ToList()
        DrawLabelSet(GR, Labels, lst, ArrayName, b + off.X, c + off.Y, Scaler, Fnt)
    End Sub

    ''' <summary>Slot names at their offsets, read from the Slots table by the given column names.</summary>
    Public Sub DrawSlotLabels(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal BoldFnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal ArrayName As String, ByVal GroupName As String, ByVal Labels() As ClsLabels)
        Dim lst As New List(Of KeyValuePair(Of String, PointF))
        For Each r As DataRow In LT_Viewer.frm3D.DataSet_Target.Slots.Rows
            ' Here strX and strY are Slots column names, not station axis names; a row missing
            ' either value gets neither a marker nor a label.
            If IsDBNull(r(strX)) OrElse IsDBNull(r(strY)) Then Continue For
            Dim p As PointF = ToScreen(b, c, off, Scaler, CDbl(r(strX)), CDbl(r(strY)), YSign, XOrigin, YOrigin)
            ' Each slot is marked by a 6-pixel black square centred on its position.
            GR.FillRectangle(Brushes.Black, p.X - 3, p.Y - 3, 6, 6)
            lst.Add(New KeyValuePair(Of String, PointF)(CStr(r("Slot_Name")), p))
        Next
        DrawLabelSet(GR, Labels, lst, ArrayName, b + off.X, c + off.Y, Scaler, Fnt)
    End Sub

    ''' <summary>Station labels (MD) along the plotted curves, every LabelFrequency of measured depth.</summary>
    Public Sub DrawLabels(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal BoldFnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal ArrayName As String, ByVal GroupName As String, ByVal Labels() As ClsLabels)
        DrawLabelSet(GR, Labels, StationAnchors(False, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin), ArrayName, b + off.X, c + off.Y, Scaler, Fnt)
    End Sub

    ''' <summary>Station labels placed every grid division of the plot instead of every depth step.</summary>
    Public Sub DrawLabels_New(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal BoldFnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal ArrayName As String, ByVal GroupName As String, ByVal Labels() As ClsLabels)
        ' Works like DrawLabels, but the MD step is the grid scale: VScale when strY is TVD,
        ' HScale otherwise.
        DrawLabelSet(GR, Labels, StationAnchors(True, b, c, off, Scaler, strX, strY, YSign, XOrigin, YOrigin), ArrayName, b + off.X, c + off.Y, Scaler, Fnt)
    End Sub

    Private Function StationAnchors(ByVal ByGrid As Boolean, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double) As List(Of KeyValuePair(Of String, PointF))
        Dim res As New List(Of KeyValuePair(Of String, PointF))
        For i As Integer = 1 To CurXSurveys.Count
            Dim crv As XSurv = CurXSurveys.Item(i)
            ' Curves that are not plotted or have Labelflag 0 get no station labels. Anchors of
            ' all curves go into one list, so one label array covers every curve.
            If Not crv.plotflag OrElse crv.Labelflag = 0 Then Continue For
            Dim stepMD As Double = If(ByGrid, If(strY.ToUpper = "TVD", MyGraphs.VScale, MyGraphs.HScale), crv.LabelFrequency)
            ' A step of zero or less skips the curve, which also keeps the division below from
            ' being by zero.
            If stepMD <= 0 Then Continue For
            Dim nextMD As Double = 0
            For k As Integer = 0 To crv.XSurvey.Count - 1
                Dim s = crv.XSurvey.Item(k)
                ' Only the first station at or past each step boundary is labelled, at its own
                ' position rather than at the exact boundary depth.
                If s.MD < nextMD Then Continue For
                res.Add(New KeyValuePair(Of String, PointF)(Format(s.MD, "0"), ToScreen(b, c, off, Scaler, Coord(s, strX), Coord(s, strY), YSign, XOrigin, YOrigin)))
                ' The next boundary is the step multiple above the labelled MD. Example: step 100
                ' with MDs 0, 50, 120, 180 and 230 labels 0, 120 and 230, because after 120 the
                ' next boundary is 200.
                nextMD = (Int(s.MD / stepMD) + 1) * stepMD
            Next
        Next
        Return res
    End Function

    ''' <summary>Formation tops of the work curve as horizontal lines across the section.</summary>
    Public Sub DrawLithology(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal PixelRatio As Single)
        If Not chkLithology.Checked Then Exit Sub
        For Each r As DataRow In LT_Viewer.frm3D.DataSet_Target.tblWellpathFormation.Rows
            If IsDBNull(r("Top")) Then Continue For
            ' Only the vertical position is used: X is passed as 0, and CurProject.RefTVDToMSL is
            ' added to the formation top before ToScreen scales it. Rows without a Top are
            ' skipped.
            Dim y As Single = ToScreen(b, c, off, Scaler, 0, CDbl(r("Top")) + CurProject.RefTVDToMSL, YSign, XOrigin, YOrigin).Y
            ' Each line is dash-dotted, spans the picture's full width from off.X and has
            ' PixelRatio as its width; the formation name sits just above it.
            GR.DrawLine(New Pen(Color.SaddleBrown, PixelRatio) With {.DashStyle = Drawing2D.DashStyle.DashDot}, off.X, y, off.X + Pic.Width, y)
            GR.DrawString(r("Name") & "", Fnt, Brushes.SaddleBrown, off.X + 2, y - Fnt.Height)
        Next
    End Sub

    ''' <summary>Frame of the log track: a band TrackWidth wide, TrackMargin right of the section's origin.</summary>
    Public Sub DrawLogTrack(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal MouseDown As Boolean, ByVal Edition As TypeHawkeye)
        If Not chkLogTrack.Checked Then Exit Sub
        ' The band is filled white before its border is drawn, giving the log a clear background.
        Dim r As RectangleF = TrackRect(b, off, Scaler, Pic)
        GR.FillRectangle(Brushes.White, r)
        GR.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
    End Sub

    Private Function TrackRect(ByVal b As Integer, ByVal off As Point, ByVal Scaler As Single, ByVal Pic As PictureBox) As RectangleF
        ' The band starts TrackMargin plot units right of the origin, is TrackWidth units wide,
        ' both scaled to pixels, and fills the picture's height. Example: off.X 0, b 100, margin
        ' 50, width 40 and Scaler 2 give x 200 and width 80.
        Return New RectangleF(off.X + b + MyGraphs.TrackMargin * Scaler, off.Y, MyGraphs.TrackWidth * Scaler, Pic.Height)
    End Function

    Public Sub DrawTrackheader(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal Pic As PictureBox, ByVal Scaler As Single, ByVal Fnt As Font, ByVal Output As Outputto, ByVal strX As String, ByVal strY As String, ByVal YSign As Integer, ByVal XOrigin As Double, ByVal YOrigin As Double, ByVal MouseDown As Boolean)
        ' The header picture follows the check box even when there are no track items.
        TRACKHEADERPIC.Visible = chkLogTrack.Checked
        If Not chkLogTrack.Checked OrElse TrackItems Is Nothing Then Exit Sub
        Dim r As RectangleF = TrackRect(b, off, Scaler, Pic)
        ' The header is drawn straight onto TRACKHEADERPIC's own surface, not onto GR, so it is
        ' not part of a printed page and is erased the next time the control paints.
        Using g As Graphics = TRACKHEADERPIC.CreateGraphics
            g.Clear(Color.White)
            Dim x As Single = r.X
            For Each t In TrackItems
                Dim txt As String = t.Curve.ToString & " " & t.MinValue & "-" & t.MaxValue
                g.DrawString(txt, Fnt, New SolidBrush(t.LineColor), x, 2)
                ' Items run left to right from the track's x, each text followed by a 6-pixel gap.
                x += g.MeasureString(txt, Fnt).Width + 6
            Next
        End Using
    End Sub

    ''' <summary>Plots a logged value of the real-time data along the track, at the TVD of its MD on the followed curve.</summary>
    Public Sub DRAWTHELOG(ByVal GR As Graphics, ByVal b As Integer, ByVal c As Integer, ByVal off As Point, ByVal CurveName As String, ByVal CurveIndex As Integer, ByVal MouseDown As Boolean)
        ' A CurveIndex of -1 means there is no curve to follow; otherwise the curve is looked up
        ' with the index as a string key.
        If Not chkLogTrack.Checked OrElse TrackItems Is Nothing OrElse HistoryVirtSurveys Is Nothing OrElse CurveIndex = -1 Then Exit Sub
        Dim crv As XSurv = CurXSurveys(CStr(CurveIndex))
        ' The band always comes from the section's scale and picture, whichever surface GR belongs
        ' to.
        Dim r As RectangleF = TrackRect(b, off, MyGraphs.Vscaler, VertsecPic)
        For Each t In TrackItems
            ' An item whose range is empty is skipped, since its scale would divide by zero.
            If t.MaxValue = t.MinValue Then Continue For
            Dim pts As New List(Of PointF)
            For Each q In HistoryVirtSurveys
                ' GR, ROP, WOB, RPM, FLOW and INCL each pick their own field; any other curve type
                ' reads Pressure.
                Dim v As Double = If(t.Curve = CrvTypes.GR, q.Gamma, If(t.Curve = CrvTypes.ROP, q.ROP, If(t.Curve = CrvTypes.WOB, q.WOB, If(t.Curve = CrvTypes.RPM, q.RPM, If(t.Curve = CrvTypes.FLOW, q.FlowRate, If(t.Curve = CrvTypes.INCL, q.INC, q.Pressure))))))
                Dim tvd As Double
                ' A reading whose MD lies outside the followed curve's stations has no TVD and is
                ' left out.
                If Not PointAtMD(crv, q.MD, tvd) Then Continue For
                ' x places the value linearly across the band without clamping, so values outside
                ' MinValue to MaxValue land outside it; for example, range 0–150, value 75, band x
                ' 200 and width 80 give 240. y measures TVD from MyGraphs.MaxTVD at the vertical
                ' scale.
                pts.Add(New PointF(CSng(r.X + (v - t.MinValue) / (t.MaxValue - t.MinValue) * r.Width), CSng(off.Y + c + (tvd - MyGraphs.MaxTVD) * MyGraphs.Vscaler)))
            Next
            ' A line needs at least two points.
            If pts.Count > 1 Then GR.DrawLines(New Pen(t.LineColor, 1.5), pts.ToArray())
        Next
    End Sub

    Private Function PointAtMD(ByVal Crv As XSurv, ByVal MD As Double, ByRef TVD As Double) As Boolean
        ' Stops at the first pair of consecutive stations whose MDs bracket the depth and
        ' interpolates TVD linearly. Example: stations at MD 1000 / TVD 900 and MD 1100 / TVD 980
        ' give TVD 940 at MD 1050.
        For k As Integer = 1 To Crv.XSurvey.Count - 1
            Dim a = Crv.XSurvey.Item(k - 1), z = Crv.XSurvey.Item(k)
            If MD >= a.MD AndAlso MD <= z.MD Then
                ' Two stations at the same MD would divide by zero, so the first one's TVD is
                ' used.
                TVD = a.TVD + If(z.MD = a.MD, 0, (MD - a.MD) / (z.MD - a.MD) * (z.TVD - a.TVD))
                Return True
            End If
        Next
        ' Fewer than two stations, or a depth outside their span, returns False and leaves TVD as
        ' it was.
        Return False
    End Function

    Public Sub BuildDefaultTracks()
        ' Replaces any existing tracks with a green GR track over 0–150 and a blue ROP track over
        ' 0–300.
        TrackItems = {New QP_clsTrackItem(CrvTypes.GR, Color.Green, 0, 150), New QP_clsTrackItem(CrvTypes.ROP, Color.Blue, 0, 300)}
    End Sub

    ''' <summary>Draws an axis value at its place and records it as a label of the axis array.</summary>
    Public Sub AddAxisLabel(ByVal Pic As PictureBox, ByVal Index As Integer, ByVal GridNo As Integer, ByVal b As Integer, ByVal c As Integer, ByVal Fnt As Font, ByVal Size As SizeF, ByVal Label As ClsLabels, ByVal Text As String,
                            ByVal LogicalPt As PointF, ByVal OnScreen As Point, ByVal ArrayName As String, ByVal AxisName As String, ByVal Fixed As Boolean, ByVal Boxed As Boolean, ByVal IsDepthAxis As Boolean, ByVal LineTo As Boolean,
                            ByVal off As Point, ByVal Shift As Point, ByVal Output As Outputto, ByVal GR As Graphics)
        ' The label's fields are filled even when it is hidden, so a hidden axis label still
        ' carries its current text, place and size.
        With Label
            .Text = Text : .ArrayName = ArrayName : .ArrayIndex = Index : .LogicalPt = LogicalPt : .ShowBox = Boxed : .LineConnect = LineTo
            ' The screen position is the grid point plus Shift.
            .Location = New PointF(OnScreen.X + Shift.X, OnScreen.Y + Shift.Y) : .width = Size.Width : .Height = Size.Height
            If Not .Visible Then Exit Sub
            If Boxed Then GR.FillRectangle(New SolidBrush(.Backcolor), New RectangleF(.Location, Size))
            GR.DrawString(Text, Fnt, New SolidBrush(.forecolor), .Location)
            If .LabelRegion IsNot Nothing Then .LabelRegion.Dispose()
            ' The old region is disposed before a new one, covering the drawn rectangle, replaces
            ' it.
            .LabelRegion = New Region(New RectangleF(.Location, Size))
        End With
    End Sub

    Public Sub DrawTextROT(ByVal GR As Graphics, ByVal TextValue As String, ByVal FontName As String, ByVal FontSize As Single, ByVal Style As FontStyle, ByVal X As Double, ByVal Y As Double, ByVal Angle As Double, ByVal Brush As Brush)
        ' The graphics state is saved and restored around the transform, so later drawing on GR is
        ' neither moved nor rotated.
        Dim st = GR.Save()
        GR.TranslateTransform(CSng(X), CSng(Y))
        ' The text's top-left lies at (X, Y), turned by Angle degrees about that point; the font
        ' exists only for this call.
        GR.RotateTransform(CSng(Angle))
        Using Fnt As New Font(FontName, FontSize, Style)
            GR.DrawString(TextValue, Fnt, Brush, 0, 0)
        End Using
        GR.Restore(st)
    End Sub

    Public Function GETFontSTYLE(ByVal StY As String) As FontStyle
        ' Matching ignores case and returns a single style; any other string, including combined
        ' names, gives Regular.
        Select Case StY.ToUpper
            Case "BOLD" : Return FontStyle.Bold
            Case "ITALIC" : Return FontStyle.Italic
            Case "UNDERLINE" : Return FontStyle.Underline
            Case Else : Return FontStyle.Regular
        End Select
    End Function

    ''' <summary>Offset that keeps a ring label outside the circle at the given bearing.</summary>
    Public Function RotateTextXY(ByVal Angle As Double, ByVal Size As SizeF) As PointF
        ' Degrees are converted to radians. Half the width is scaled by the sine and half the
        ' height by the cosine; for example, a 40 × 10 label gives (0, 5) at 0°, (20, 0) at 90°
        ' and about (14.1, 3.5) at 45°.
        Dim a As Double = Angle * PI / 180
        Return New PointF(CSng(Size.Width / 2 * Abs(Sin(a))), CSng(Size.Height / 2 * Abs(Cos(a))))
    End Function

    ''' <summary>The smallest standard scale at or above a value; for a negative value -S the scale above S, the auto fit's step back.</summary>
    Public Function GetClosestScale_Modified(ByVal Value As Single) As Single
        ' Returns the first entry in Scales order that is at least Value and greater than −Value.
        ' A positive value needs only the first test. A negative value −S passes the first test
        ' for any positive scale and needs a scale above S. Example with Scales 50, 100, 200: 100
        ' gives 100 and −100 gives 200.
        For Each s In Scales
            If s >= Value AndAlso s > -Value Then Return s
        Next
        ' When no entry qualifies, the last entry of Scales is returned; for example, 500 with the
        ' scales above gives 200.
        Return Scales(Scales.GetUpperBound(0))
    End Function
End Class
