' Renders the vertical section, with VS across and TVD down, onto a caller's Graphics for the
' screen or for a printer page. It picks a pixel offset and a pixel ratio for the output, resolves
' the origin offsets b and c, and works out the pixels-per-unit scale VScaler. It draws the grid
' levels and both axes, then passes the same origin, scale and "VS"/"TVD" axis names to the shared
' Draw helpers. It then adds edge cover strips, axis labels stored through AddAxisLabel, corner
' boxes and the screen-only measure and zoom overlays. VertsecPic's size is scaled during the
' paint and divided back before the method leaves the With block. State shared with other code
' includes BufGR, vXY_XOFF/vXY_Yoff, MyGraphs.VScale/Vscaler/Vzoomer/MaxTVD, overidecount,
' overidemethod and the axis label arrays.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms

Imports HawkEye.GeneralModule
Imports System.Web
Imports HawkEye.CommonHawkeyeClasses


Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' GR is the surface drawn on. Output selects screen or printer rules, and Rect is read only
    ''' for the printer offset. Exceptions are caught and logged rather than rethrown, so
    ''' PaintVertFlag is cleared after every call.
    ''' </summary>
    Public Sub PaintVertScreen(ByRef GR As Graphics, ByVal Output As QP_frmPlot.Outputto, ByVal Rect As Rectangle)




        Dim b, c As Integer 'Offset in Pixels from left and top of work area to zero of logical space
        ' Added to every drawn coordinate: zero on screen, and the top-left of Rect on a printer
        ' page.
        Dim drawoffset As Point
        Dim PixelRatio As Single 'Printing/Display Ratio '1 for DISPLAY;  0<PrintRat for Printing
        'DO NOT USE PRINTRAT.  Use PixelRatio instead!
        Dim GridSpacing As Single
        ' These loop bounds are set anew for each grid level and reused for the labels.
        ' LowerGridCount is also the 1-based index into the label arrays and caps each label loop
        ' at 1000 entries.
        Dim LowerGridCount As Integer, UpperGridCount As Integer
        Dim LowLoopStart As Integer, UpLoopStart As Integer
        Dim LowLoopStop As Integer, UpLoopStop As Integer
        ' AnchorOnScreen is a label's pixel position; Anchor1 is a small nudge handed to
        ' AddAxisLabel with it.
        Dim AnchorOnScreen As Point
        Dim Anchor1 As Point


        ' With ShowTimeSpan on, the start time and a paint counter are recorded so that the
        ' Finally block can show the elapsed interval on every tenth paint.
        If ShowTimeSpan Then
            curTime = Now
            countLoop += 1
        End If
        Dim Hadline As Integer = 0
        Dim t As Integer
        ' Brush for the margin strips painted when the origin lies outside the picture.
        Dim CoverBrush As Brush = MyGraphs.colors.Color_extendedBorderVert
        Try

            ' Every drawing call below goes through BufGR, so it must point at GR before anything
            ' is drawn.
            BufGR = GR

            BufGR.SmoothingMode = DrawQuality


            ' A printer page has its own origin and a reduced pixel ratio (PrintRat); the screen
            ' uses a zero offset and a ratio of 1.
            If Output = Outputto.Screen Then
                drawoffset.X = 0
                drawoffset.Y = 0
                PixelRatio = 1
            ElseIf Output = Outputto.Printer Then
                drawoffset.X = Rect.X
                drawoffset.Y = Rect.Y
                PixelRatio = PrintRat
            End If

            ' A zero VScale is replaced with 20 and written back to MyGraphs, so later readers see
            ' 20 as well; the local copy is also guarded against negatives further down.
            If MyGraphs.VScale = 0 Then MyGraphs.VScale = 20

            Dim VSscale As Single = MyGraphs.VScale
            Dim VScaler As Single

            With VertsecPic

                ' The picture size is multiplied by PixelRatio for the whole paint, so every
                ' Width/Height read below is in output units. The division near the end of the
                ' With block undoes it.
                .Width = .Width * PixelRatio
                .Height = .Height * PixelRatio

                ' While mouse scrolling, the origin is taken straight from CurrX/CurrY; otherwise
                ' CHECKXYOFFSETS is given the stored offsets along with b and c.
                If VMouseScrollFlag = True Then
                    b = CurrX
                    c = CurrY
                Else
                    CHECKXYOFFSETS(VertsecPic, vXY_XOFF, vXY_Yoff, b, c)
                End If
                ' The origin is stored back so that the cover-strip tests below and the next paint
                ' use the same values.
                vXY_XOFF = b
                vXY_Yoff = c


                ' A single pen serves the grid, axes, measure line and zoom box; each stage resets
                ' its colour, width and dash, and it is disposed at the end.
                Dim pen As New Pen(Color.Red, 20)
                Dim rad As Single = 0  '0=horizontal 1=Vertical
                Dim belowlinestart As Single
                VSscale = MyGraphs.VScale
                If VSscale <= 0 Then VSscale = 20
                LowerGridCount = 0

                ' EndLeft and StartBelow are the picture's width and height in the scaled units
                ' set above.
                Dim EndLeft As Integer = IIf(MyGraphs.Landscape, VertsecPic.Width, .Width)
                Dim StartBelow As Integer = IIf(MyGraphs.Landscape, .Height, .Height)

                ' Called with the division type before any spacing is computed from LINESET.
                Call setGridParameters(MyGraphs.PlotDivision)

                ' Both branches keep VScaler*VSscale = 300*VZoomer*PixelRatio. In the first,
                ' VScale 20, zoom 1 on screen gives 600/40 = 15 px per unit, so one VScale step is
                ' 300 px. In the inch branch VScaler comes from the division count, and VZoomer is
                ' worked back from it and saved; a divisor of 4 with VScale 20 gives 20 px per
                ' unit and a zoom of about 1.33.
                If MyGraphs.ScaleinInches = False Then
                    VScaler = 600 / (2 * VSscale) * VZoomer * PixelRatio
                Else
                    VScaler = 100 / (VSscale / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1)))
                    VZoomer = VScaler * VSscale / (300 * PixelRatio)
                    MyGraphs.Vzoomer = VZoomer
                End If
                ' Written back so that other code reading MyGraphs.Vscaler uses this paint's
                ' scale.
                MyGraphs.Vscaler = VScaler

                Dim length As Single = 10
#Disable Warning BC42016 ' The conversion from Double to Single may introduce a runtime error.
                ' With FontScaling, the size is VZoomer times the maximum, capped at the maximum:
                ' a max of 10 at zoom 0.5 gives 5, and at zoom 2 gives 10. Without FontScaling it
                ' is always the maximum.
                Dim FSIZEL As Single = IIf(MyGraphs.FontScaling, IIf(VZoomer * MyGraphs.MaxAxisfontsize > MyGraphs.MaxAxisfontsize, MyGraphs.MaxAxisfontsize, VZoomer * MyGraphs.MaxAxisfontsize), MyGraphs.MaxAxisfontsize)
#Enable Warning BC42016 ' The conversion from Double to Single may introduce a runtime error.

#Disable Warning BC42016 ' The conversion from Double to Single may introduce a runtime error.
                Dim FSIZE As Single = IIf(MyGraphs.FontScaling, IIf(VZoomer * MyGraphs.MaxFontsize > MyGraphs.MaxFontsize, MyGraphs.MaxFontsize, VZoomer * MyGraphs.MaxFontsize), MyGraphs.MaxFontsize)
#Enable Warning BC42016 ' The conversion from Double to Single may introduce a runtime error.
                ' Labs/Axis are full size and labl/axel are 66% of it. All four are multiplied by
                ' PixelRatio for print and disposed at the end.
                Dim V_Labs As Font = New Font(MyGraphs.Fontname, FSIZE * PixelRatio)
                Dim V_labl As Font = New Font(MyGraphs.Fontname, (FSIZE * 0.66 * PixelRatio))
                Dim V_Axis As Font = New Font(MyGraphs.Fontname, FSIZEL * PixelRatio)
                Dim V_axel As Font = New Font(MyGraphs.Fontname, (FSIZEL * 0.66 * PixelRatio))

                ' The width of "-WWW" in the axis font, plus one pixel of height, sizes the margin
                ' strips and the corner boxes.
                Dim WID As SizeF = GR.MeasureString("-WWW", V_Axis)
                Dim boolgoing As Boolean = False
                WID.Height = WID.Height + 1

                ' The background is filled only on screen; a printed page keeps its own.
                If Output = Outputto.Screen Then
                    BufGR.FillRectangle(MyGraphs.colors.Color_VertBackground, VertsecPic.DisplayRectangle)

                End If
                Dim TOPOFFSET As Integer = V_Axis.GetHeight

                Call SETLOGICALLIMITS("VERTSECPIC")


                With MyGraphs
                    ' Comparing a numeric to Nothing tests for zero, so any thickness still at 0
                    ' gets a default here, and that default is written back into MyGraphs.
                    If .MinorThickness = Nothing Then .MinorThickness = -1
                    If .MajorThickness = Nothing Then .MajorThickness = 1
                    If .MajorMinorThickness = Nothing Then .MajorMinorThickness = 1
                    If .PropThickness = Nothing Then .PropThickness = 3
                    If .CurveThickness = Nothing Then .CurveThickness = 2
                    If .AxesThickness = Nothing Then .AxesThickness = 3
                End With
                pen.DashStyle = DashStyle.Solid
                Dim GridLevel As Integer

                ' Below a scale of 5 no grid is drawn at all, but the axes and labels still are.
                If VSscale < 5 Then

                Else

                    ' Level 0 is the dotted minor grid and the last level is the major grid. Only
                    ' TenTicsperDivision adds a middle major-minor level, so ww is 2; otherwise ww
                    ' is 1 and the -1 test below never matches.
                    Dim ww As Integer = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 2, 1)
                    For GridLevel = 0 To ww
                        If GridLevel = 0 Then
                            pen.Color = MyGraphs.colors.color_MinorGrid
                            pen.DashStyle = DashStyle.Dot
                            pen.Width = MyGraphs.MinorThickness
                            ' Spacing in pixels is VSscale / LINESET(level) * VScaler; for example
                            ' 20 / 10 * 15 = 30 px.
                            GridSpacing = VSscale / LINESET(0) * VScaler
                        ElseIf GridLevel = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 2, 1) Then
                            pen.Color = MyGraphs.colors.Color_MajorGrid
                            pen.DashStyle = DashStyle.Solid
                            pen.Width = MyGraphs.MajorThickness
                            GridSpacing = VSscale / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1)) * VScaler

                        ElseIf GridLevel = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 1, -1) Then
                            pen.Color = MyGraphs.colors.Color_Major_Minor
                            pen.DashStyle = DashStyle.Solid
                            pen.Width = MyGraphs.MajorMinorThickness
                            GridSpacing = VSscale / LINESET(1) * VScaler

                        End If
                        'Below center line
                        If c <= StartBelow And c >= 0 Then '1st run
                            ' Origin row inside the picture: lines are drawn upward from the
                            ' origin (t = 0…) and downward (t = 1…). With height 600, c = 150 and
                            ' spacing 30, CInt's half-to-even rounding gives belowlinestart 16 and
                            ' UpLoopStop 20 - 16 = 4. Lines then fall at y = 150 up to 30 and at
                            ' 180 down to 630.
                            UpLoopStart = 0
                            LowLoopStart = 1

                            belowlinestart = CInt((StartBelow - c) / GridSpacing + 0.5)
                            UpLoopStop = CInt(StartBelow / GridSpacing + 0.5) - belowlinestart
                            LowLoopStop = belowlinestart


                        ElseIf c > StartBelow Then
                            ' Origin below the picture: only the rows that land inside are drawn
                            ' upward. With c = 900, height 600 and spacing 30, t runs from 10 to
                            ' 30, which puts lines at y = 600 up to 0; the lower loop runs only at
                            ' t = 0, on the origin row itself.
                            UpLoopStart = CInt(c / GridSpacing) - CInt(StartBelow / GridSpacing + 0.5)
                            LowLoopStart = 0

                            belowlinestart = CInt(c / GridSpacing) + CInt(StartBelow / GridSpacing + 0.5)

                            LowLoopStop = 0

                            UpLoopStop = c / GridSpacing
                        ElseIf c < 0 Then
                            ' Origin above the picture: t starts negative, and c - t*spacing moves
                            ' the line down. c = -90 with spacing 30 gives t from -3, whose line
                            ' lands at y = 0.
                            UpLoopStart = c / GridSpacing
                            belowlinestart = CInt(StartBelow / GridSpacing + 0.5) + System.Math.Abs(UpLoopStart) + 1
                            UpLoopStop = 0
                            LowLoopStop = belowlinestart
                        End If

                        ' And binds tighter than Or, so each level is drawn only when its own flag
                        ' (VMinorGrid, VMajorMinor or VMajorGrid) is set; the loop bounds are
                        ' still computed for skipped levels.
                        If MyGraphs.VMinorGrid And GridLevel = 0 Or (MyGraphs.VMajorGrid And GridLevel = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 2, 1)) Or (MyGraphs.VMajorMinor And GridLevel = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 1, -1)) Then ''1st run

                            t = UpLoopStart
                            Do Until t > UpLoopStop Or LowerGridCount > 999
                                ' Horizontal lines span the full picture width, above the origin
                                ' at c - t*spacing.
                                BufGR.DrawLine(pen, drawoffset.X, drawoffset.Y + c - t * GridSpacing, drawoffset.X + VertsecPic.Width, drawoffset.Y + c - t * GridSpacing)
                                t += 1
                            Loop
                            For t = LowLoopStart To LowLoopStop
                                BufGR.DrawLine(pen, drawoffset.X, drawoffset.Y + c + t * GridSpacing, drawoffset.X + VertsecPic.Width, drawoffset.Y + c + t * GridSpacing)
                            Next


                            'things left
                            If b <= EndLeft + 1 And b >= 0 Then
                                ' Vertical lines: the left loop draws at b - t*spacing and the
                                ' right loop at b + t*spacing. With b = 120, width 800 and spacing
                                ' 30, belowlinestart is CInt(4.5) + 1 = 5 and UpLoopStop is 27 - 5
                                ' + 1 = 23, giving lines from x = 120 down to -30 and from 150 up
                                ' to 810.
                                LowLoopStart = 0
                                UpLoopStart = 1
                                belowlinestart = CInt(b / GridSpacing + 0.5) + 1

                                UpLoopStop = CInt(EndLeft / GridSpacing + 0.5) - belowlinestart + 1.0F
                                LowLoopStop = belowlinestart

                            ElseIf b > EndLeft Then
                                ' Origin right of the picture: the left loop runs from 0 to
                                ' b/spacing, covering b back to x = 0. UpLoopStart 2 exceeds
                                ' UpLoopStop 0, so the right loop draws nothing.
                                LowLoopStart = CInt(b / GridSpacing) - CInt(EndLeft / GridSpacing + 0.5)
                                UpLoopStop = 0
                                UpLoopStart = 2
                                belowlinestart = CInt(b / GridSpacing) + CInt(EndLeft / GridSpacing + 0.5)
                                LowLoopStart = 0
                                LowLoopStop = b / GridSpacing

                            ElseIf b < 0 Then
                                ' Origin left of the picture: LowLoopStart 2 exceeds LowLoopStop
                                ' 0, so only the right loop runs, starting at a negative t. With b
                                ' = -90, spacing 30 and width 800, t runs from -3 to 33, covering
                                ' x = 0 to 900.
                                LowLoopStop = 0

                                LowLoopStart = 2
                                UpLoopStart = b / GridSpacing

                                UpLoopStop = (System.Math.Abs(b) + EndLeft) / GridSpacing + System.Math.Abs(UpLoopStart)
                            End If

                            For t = LowLoopStart To LowLoopStop
                                BufGR.DrawLine(pen, drawoffset.X + b - t * GridSpacing, drawoffset.Y, drawoffset.X + b - t * GridSpacing, drawoffset.Y + VertsecPic.Height)

                            Next
                            For t = UpLoopStart To UpLoopStop
                                BufGR.DrawLine(pen, drawoffset.X + b + t * GridSpacing, drawoffset.Y, drawoffset.X + b + t * GridSpacing, drawoffset.Y + VertsecPic.Height)

                            Next


                        End If

                    Next

                End If

                ' The axes are drawn after the grid so that they lie on top, along the origin row
                ' c and column b, extending past the picture edge.
                pen.Color = MyGraphs.colors.Color_V_Axis
                pen.Width = MyGraphs.AxesThickness
                BufGR.DrawLine(pen, drawoffset.X, drawoffset.Y + c, drawoffset.X + 2 * VertsecPic.Width, drawoffset.Y + c)
                BufGR.DrawLine(pen, drawoffset.X + b, drawoffset.Y, drawoffset.X + b, drawoffset.Y + 2 * VertsecPic.Height)

                pen.Color = Color.Red
                pen.Width = 1
                ' The draw order sets the stacking. Targets, path, curves and projections come
                ' first, then labels, log track and casings, then cover strips, lithology and axis
                ' labels on top.
                ' A NaN depth is replaced, and shown in the text box, before DrawTargets and the
                ' later calls receive it.
                If Double.IsNaN(MyGraphs.MaxTVD) Then
                    MyGraphs.MaxTVD = 5000
                    MaxTVD.Text = "5000"
                End If
                ' Every helper receives the same origin, drawoffset, VScaler, axis names and
                ' MaxTVD, so they all map data into the same pixel space as the grid.
                Call DrawTargets(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Axis, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD)
                Call DrawBlankPath(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Axis, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD)
                With MyGraphs
                    ' IndexLogTrackCurve is chosen here, before DRAWTHELOG receives it after the
                    ' log track is drawn.
                    If .TrackFollowcurve = TrackFollowCurve.Work_Curve Then
                        IndexLogTrackCurve = indexWorkCurve
                    ElseIf .TrackFollowcurve = TrackFollowCurve.Proposal_Curve Then
                        IndexLogTrackCurve = indexProposalCurve
                    ElseIf .TrackFollowcurve = TrackFollowCurve.Vertical Then
                        MsgBox("To do: Log needs to go vertical if not Proposal or Horizontal selected")
                    End If
                End With
                Call DrawCurves(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Axis, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD)

                Call DrawProjections(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Axis, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD)

                Call DrawTrackheader(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Axis, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, MDOWN)

                ' FrequencyCode selects the label routine; any code not listed draws no position
                ' labels.
                Select Case MyGraphs.FrequencyCode
                    Case FrequencyCode.Smart, FrequencyCode.EveryNDFSeen
                        Call DrawLabels(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Labs, V_axel, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, "VerticalComments", "VerticalGroup", VerticalComments)
                    Case FrequencyCode.EveryLabel, FrequencyCode.Every_X_Vertical_grids
                        Call DrawLabels_New(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Labs, V_axel, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, "VerticalComments", "VerticalGroup", VerticalComments)
                End Select

                ' Each label helper gets the full and small fonts plus a collection's name, its
                ' group name and the collection itself.
                Call DrawCurveLabels(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Labs, V_axel, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, "CurvesVert", "CurvesVertGroup", CurvesVert)
                Call DrawProjectionLabels(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Labs, V_axel, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, "ProjectionsVert", "ProjectionsVertGroup", ProjectionsVert)

                Call DrawTargetLabels(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Labs, V_axel, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, "TargetsVert", "TargetVertGroup", TargetsVert)


                Call DrawLogTrack(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Axis, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, MDOWN, ThisHawkeye)

                Call DRAWTHELOG(BufGR, b, c, drawoffset, "GR", IndexLogTrackCurve, MDOWN)

                Call DrawCasings(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_labl, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD)
                ' When the origin column lies outside the picture, strips WID.Width wide are
                ' painted down both edges with black borders, giving a margin for the TVD labels
                ' drawn later. boolgoing records this so the horizontal borders stop at the
                ' strips.
                If vXY_XOFF < 0 Or vXY_XOFF > EndLeft Then
                    BufGR.FillRectangle(CoverBrush, drawoffset.X, drawoffset.Y, WID.Width, StartBelow)
                    BufGR.FillRectangle(CoverBrush, drawoffset.X + EndLeft - WID.Width, drawoffset.Y, WID.Width, StartBelow)
                    BufGR.DrawLine(Pens.Black, drawoffset.X + WID.Width, drawoffset.Y, drawoffset.X + WID.Width, drawoffset.Y + StartBelow)
                    BufGR.DrawLine(Pens.Black, drawoffset.X + EndLeft - WID.Width, drawoffset.Y, drawoffset.X + EndLeft - WID.Width, drawoffset.Y + StartBelow)
                    boolgoing = True
                End If
                ' The same applies to the top and bottom for the VS labels; the bottom strip sits
                ' 2 px above the edge.
                If vXY_Yoff < 0 Or vXY_Yoff > StartBelow Then
                    BufGR.FillRectangle(CoverBrush, drawoffset.X, drawoffset.Y, EndLeft, WID.Height)
                    BufGR.FillRectangle(CoverBrush, drawoffset.X, drawoffset.Y + StartBelow - WID.Height - 2, EndLeft, WID.Height)
                    If boolgoing Then
                        BufGR.DrawLine(Pens.Black, drawoffset.X + WID.Width, drawoffset.Y + WID.Height, drawoffset.X + EndLeft - WID.Width, drawoffset.Y + WID.Height)
                        BufGR.DrawLine(Pens.Black, drawoffset.X + WID.Width, drawoffset.Y + StartBelow - WID.Height - 2, drawoffset.X + EndLeft - WID.Width, drawoffset.Y + StartBelow - WID.Height - 2)
                    Else
                        BufGR.DrawLine(Pens.Black, drawoffset.X, drawoffset.Y + WID.Height, drawoffset.X + EndLeft, drawoffset.Y + WID.Height)
                        BufGR.DrawLine(Pens.Black, drawoffset.X, drawoffset.Y + StartBelow - WID.Height - 2, drawoffset.X + EndLeft, drawoffset.Y + StartBelow - WID.Height - 2)
                    End If
                End If
                'Lithology Below
                Dim previousLith As SizeF = New SizeF
                Dim PreviousRepeat As SizeF = New SizeF

                ' Spacing is reset to the major level here because the grid loop may have left it
                ' at another level, or never set it when the scale was below 5; the labels mark
                ' major lines only.
                GridSpacing = VSscale / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1)) * VScaler


                t = 0
                ' Lithology is drawn after the cover strips, so it is not hidden by them.
                DrawLithology(BufGR, b, c, drawoffset, VertsecPic, VScaler, V_Labs, Output, "VS", "TVD", 1, Nothing, MyGraphs.MaxTVD, PixelRatio)
                ' The TVD label ranges follow the grid cases but with a 50 px margin. overidecount
                ' records which case the last paint used, and a change of case triggers
                ' ResetArrays(True) before labels are added again.
                If c <= StartBelow + 50 And c >= 0 Then '1st run
                    If overidecount <> 1 Then
                        ResetArrays(True)
                        overidecount = 1
                    End If
                    t = 0

                    belowlinestart = CInt((StartBelow - c) / GridSpacing + 0.5)
                    UpLoopStop = CInt(StartBelow / GridSpacing + 0.5) - belowlinestart
                    LowLoopStop = belowlinestart

                ElseIf c > StartBelow + 50 Then
                    If overidecount <> 2 Then
                        ResetArrays(True)
                        overidecount = 2
                    End If
                    t = CInt(c / GridSpacing) - CInt(StartBelow / GridSpacing + 0.5)
                    belowlinestart = CInt(c / GridSpacing) + CInt(StartBelow / GridSpacing + 0.5)
                    LowLoopStop = 0

                    UpLoopStop = c / GridSpacing
                ElseIf c < 0 Then
                    If overidecount <> 3 Then
                        ResetArrays(True)
                        overidecount = 3
                    End If
                    t = c / GridSpacing
                    belowlinestart = CInt(StartBelow / GridSpacing + 0.5) + System.Math.Abs(t) + 1
                    UpLoopStop = 0
                    LowLoopStop = belowlinestart
                End If
                Dim V_Numbers As Integer

                If Output = Outputto.Printer Then
                    V_Numbers = 1
                Else
                    V_Numbers = 1
                End If

                t = 1
                ' Labels above the origin show MaxTVD - t*VSscale, right-aligned to column b and
                ' centred on each line; MaxTVD 5000 with VSscale 20 gives 4980 at t = 1. They are
                ' stored in AxisLower from index 1.
                Do Until t > UpLoopStop Or LowerGridCount > 999
                    PreviousRepeat = BufGR.MeasureString((MyGraphs.MaxTVD - (t * VSscale)).ToString, V_Axis)
                    Anchor1.X = -4
                    Anchor1.Y = 0
                    AnchorOnScreen.X = drawoffset.X + b - PreviousRepeat.Width
                    AnchorOnScreen.Y = drawoffset.Y + c - t * GridSpacing - PreviousRepeat.Height / 2
                    LowerGridCount += 1
                    If AxisLower(LowerGridCount) Is Nothing Then
                        AxisLower(LowerGridCount) = New ClsLabels
                    End If
                    Call AddAxisLabel(VertsecPic, LowerGridCount, t, b, c, V_Axis, PreviousRepeat, AxisLower(LowerGridCount), (MyGraphs.MaxTVD - (t * VSscale)).ToString,
                                      New PointF(0, MyGraphs.MaxTVD - (t * VSscale)), AnchorOnScreen, "AxisLower", "TVD", labfix, False, True, labLine, drawoffset, Anchor1, Output, BufGR)
                    t += 1
                Loop
                ' Reset so that the next loop indexes its array from 1.
                LowerGridCount = 0   ' reset for next time

                UpperGridCount = 0
                ' Labels below the origin show MaxTVD + n*VSscale (5000, 5020, 5040…). Entry 0 is
                ' the origin value in the small font, set just above the row (Anchor1.Y -3); the
                ' rest are centred on their lines. They go into AxisUpper.
                Do Until UpperGridCount > LowLoopStop Or LowerGridCount > 999
                    If UpperGridCount = 0 Then

                        PreviousRepeat = BufGR.MeasureString((MyGraphs.MaxTVD - (UpperGridCount * -VSscale)).ToString, V_axel)
                        AnchorOnScreen = New Point(drawoffset.X + b - PreviousRepeat.Width, drawoffset.Y + c + UpperGridCount * GridSpacing - PreviousRepeat.Height)
                        LowerGridCount += 1
                        Anchor1.X = -4
                        Anchor1.Y = -3
                        If AxisUpper(LowerGridCount) Is Nothing Then
                            AxisUpper(LowerGridCount) = New ClsLabels
                        End If

                        Call AddAxisLabel(VertsecPic, LowerGridCount, UpperGridCount, b, c, V_axel, PreviousRepeat, AxisUpper(LowerGridCount), (MyGraphs.MaxTVD - (UpperGridCount * -VSscale)).ToString,
                                      New PointF(0, MyGraphs.MaxTVD - (UpperGridCount * -VSscale)), AnchorOnScreen, "AxisUpper", "TVD", labfix, False, True, labLine, drawoffset, Anchor1, Output, BufGR)

                    Else
                        PreviousRepeat = BufGR.MeasureString((MyGraphs.MaxTVD - (UpperGridCount * -VSscale)).ToString, V_Axis)
                        AnchorOnScreen = New Point(drawoffset.X + b - PreviousRepeat.Width, drawoffset.Y + c + UpperGridCount * GridSpacing - PreviousRepeat.Height / 2)
                        LowerGridCount += 1

                        Anchor1.X = -4
                        Anchor1.Y = 0
                        If AxisUpper(LowerGridCount) Is Nothing Then
                            AxisUpper(LowerGridCount) = New ClsLabels
                        End If
                        Call AddAxisLabel(VertsecPic, LowerGridCount, UpperGridCount, b, c, V_Axis, PreviousRepeat, AxisUpper(LowerGridCount), (MyGraphs.MaxTVD - (UpperGridCount * -VSscale)).ToString,
                                          New PointF(0, MyGraphs.MaxTVD - (UpperGridCount * -VSscale)), AnchorOnScreen, "AxisUpper", "TVD", labfix, False, True, labLine, drawoffset, Anchor1, Output, BufGR)

                    End If
                    UpperGridCount += 1
                Loop
                ' The VS label ranges mirror the vertical-line cases with a 50 px margin;
                ' overidemethod tracks the case, and ResetArrays(False) runs when it changes.
                If b <= EndLeft + 50 And b >= 0 Then '1st run
                    If overidemethod <> 1 Then
                        ResetArrays(False)
                        overidemethod = 1
                    End If
                    LowLoopStart = 0
                    UpLoopStart = 1
                    belowlinestart = CInt(b / GridSpacing + 0.5) + 1

                    UpLoopStop = CInt(EndLeft / GridSpacing + 0.5) - belowlinestart + 1.0F
                    LowLoopStop = belowlinestart
                ElseIf b > EndLeft + 50 Then
                    If overidemethod <> 2 Then
                        ResetArrays(False)
                        overidemethod = 2
                    End If
                    LowLoopStart = CInt(b / GridSpacing) - CInt(EndLeft / GridSpacing + 0.5)
                    UpLoopStop = 0
                    UpLoopStart = 2
                    belowlinestart = CInt(b / GridSpacing) + CInt(EndLeft / GridSpacing + 0.5)
                    LowLoopStart = 0
                    LowLoopStop = b / GridSpacing

                ElseIf b < 0 Then
                    If overidemethod <> 3 Then
                        ResetArrays(False)
                        overidemethod = 3
                    End If
                    LowLoopStop = 0

                    LowLoopStart = 2
                    UpLoopStart = b / GridSpacing

                    UpLoopStop = (System.Math.Abs(b) + EndLeft) / GridSpacing + System.Math.Abs(UpLoopStart)
                End If
                LowerGridCount = 0
                t = LowLoopStart
                ' Left labels show -t*VSscale at x = b - t*spacing, for example -40 at t = 2 with
                ' VSscale 20. t = 0 is the origin label in the small font, nudged by (3,4); the
                ' others are centred under their lines.
                Do Until t > LowLoopStop Or LowerGridCount > 999
                    LowerGridCount += 1
                    If VSECAXISLEFT(LowerGridCount) Is Nothing Then
                        VSECAXISLEFT(LowerGridCount) = New ClsLabels
                    End If

                    If t = 0 Then
                        PreviousRepeat = BufGR.MeasureString((t * -VSscale).ToString, V_axel)
                        Anchor1.X = 3
                        Anchor1.Y = 4
                        Call AddAxisLabel(VertsecPic, LowerGridCount, t, b, c, V_axel, PreviousRepeat, VSECAXISLEFT(LowerGridCount), (t * -VSscale).ToString,
                                      New PointF(t * -VSscale, MyGraphs.MaxTVD), New Point(drawoffset.X + b - t * GridSpacing, drawoffset.Y + c), "VSECAXISLEFT", "EW", labfix, False, False, labLine, drawoffset, Anchor1, Output, BufGR)


                    Else

                        PreviousRepeat = BufGR.MeasureString((t * -VSscale).ToString, V_Axis)
                        Anchor1.X = 0
                        Anchor1.Y = 4
                        Call AddAxisLabel(VertsecPic, LowerGridCount, t, b, c, V_Axis, PreviousRepeat, VSECAXISLEFT(LowerGridCount), (t * -VSscale).ToString,
                                      New PointF(t * -VSscale, MyGraphs.MaxTVD), New Point(drawoffset.X + b - t * GridSpacing - PreviousRepeat.Width / 2, drawoffset.Y + c), "VSECAXISLEFT", "EW", labfix, False, False, labLine, drawoffset, Anchor1, Output, BufGR)

                    End If
                    t += 1
                Loop
                LowerGridCount = 0
                t = UpLoopStart
                ' Right labels show t*VSscale centred under b + t*spacing. Starting at UpLoopStart
                ' (1 when the origin is inside) keeps the origin from being labelled twice.
                Do Until t > UpLoopStop Or LowerGridCount > 999
                    LowerGridCount += 1
                    If vSECAXISRIGHT(LowerGridCount) Is Nothing Then
                        vSECAXISRIGHT(LowerGridCount) = New ClsLabels
                    End If

                    PreviousRepeat = BufGR.MeasureString((t * VSscale).ToString, V_Axis)
                    Anchor1.X = 0
                    Anchor1.Y = 4

                    Call AddAxisLabel(VertsecPic, LowerGridCount, t, b, c, V_Axis, PreviousRepeat, vSECAXISRIGHT(LowerGridCount), (t * VSscale).ToString,
                                      New PointF(t * VSscale, MyGraphs.MaxTVD), New Point(drawoffset.X + b + t * GridSpacing - PreviousRepeat.Width / 2, drawoffset.Y + c), "VSECAXISRIGHT", "EW", labfix, False, False, labLine, drawoffset, Anchor1, Output, BufGR)

                    t += 1
                Loop
                ' Corner boxes are drawn only when both pairs of strips exist, covering the
                ' squares where they cross.
                If (vXY_XOFF < 0 Or vXY_XOFF > EndLeft) And (vXY_Yoff < 0 Or vXY_Yoff > StartBelow) Then

                    Dim rect1 As Rectangle = New Rectangle(drawoffset.X, drawoffset.Y, WID.Width, WID.Height)
                    Dim rect2 As Rectangle = New Rectangle(drawoffset.X + EndLeft - WID.Width, drawoffset.Y, WID.Width, WID.Height)
                    Dim rect3 As Rectangle = New Rectangle(drawoffset.X + EndLeft - WID.Width, drawoffset.Y + StartBelow - WID.Height - 2, WID.Width, WID.Height)
                    Dim rect4 As Rectangle = New Rectangle(drawoffset.X, drawoffset.Y + StartBelow - WID.Height - 2, WID.Width, WID.Height)
                    BufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, rect1)
                    BufGR.DrawRectangle(Pens.Black, rect1)

                    BufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, rect2)
                    BufGR.DrawRectangle(Pens.Black, rect2)

                    BufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, rect3)
                    BufGR.DrawRectangle(Pens.Black, rect3)

                    BufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, rect4)
                    BufGR.DrawRectangle(Pens.Black, rect4)


                    boolgoing = True
                End If
                ' The measure line and the zoom box are screen-only overlays drawn last, straight
                ' onto GR.
                If Output = Outputto.Screen Then
                    If MeasureFlag Then
                        pen.Color = Color.Red
                        pen.Width = 2
                        pen.DashStyle = DashStyle.Dot
                        GR.DrawLine(pen, gStartPT, gEndPT)
                    End If
                    If ZoomFlag Then
                        pen.Color = Color.Blue
                        pen.DashStyle = DashStyle.Dash
                        pen.Width = 2
                        Dim Zstartpt As PointF = gStartPT
                        Dim Zendpt As PointF = gEndPT
                        Dim ZendZero As PointF
                        ' The corners are swapped so that the rectangle has a positive size: start
                        ' (200,50) and end (100,150) become (100,50) with size 100×100.
                        If Zstartpt.X > Zendpt.X Then
                            ZendZero = Zendpt
                            Zendpt.X = Zstartpt.X
                            Zstartpt.X = ZendZero.X
                        End If
                        If Zstartpt.Y > Zendpt.Y Then
                            ZendZero = Zendpt
                            Zendpt.Y = Zstartpt.Y
                            Zstartpt.Y = ZendZero.Y
                        End If
                        GR.DrawRectangle(pen, Zstartpt.X, Zstartpt.Y, Zendpt.X - Zstartpt.X, Zendpt.Y - Zstartpt.Y)
                        gg = True
                    End If
                End If

                ' The pen and the four fonts were created in this paint, so they are released
                ' here.
                pen.Dispose()
                V_Labs.Dispose()
                V_labl.Dispose()
                V_Axis.Dispose()
                V_axel.Dispose()

                ' Divides out the PixelRatio scaling applied at the start of the With block,
                ' returning the picture to screen units.
                .Width = .Width / PixelRatio
                .Height = .Height / PixelRatio
            End With


        Catch ex As Exception
            ' Errors are logged, and only shown in a dialog in DebugMode; they are not rethrown,
            ' so the caller's paint carries on.
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "PaintVertScreen")
            End If
        Finally
            ' ForceUsingGraphical lasts for a single paint. With timing on, every tenth paint puts
            ' the interval in the title bar, and the other paints show "0".
            If ForceUsingGraphical Then ForceUsingGraphical = False
            If ShowTimeSpan Then
                Dim ts As String = ""
                If (countLoop Mod 10) = 0 Then
                    GetInterval("", curTime, ts)
                Else
                    ts = 0
                End If
                Me.Text = ts
            End If
        End Try
        ' Cleared after every call, because the Catch block absorbs all exceptions.
        PaintVertFlag = False

    End Sub

End Class
