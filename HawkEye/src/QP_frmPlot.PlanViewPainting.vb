' Paints the plan-view plot (east-west across, north-south up and down) onto a supplied Graphics,
' either the on-screen picture box or a region of a printer page. PaintXYScreen first scales the
' picture box by the screen-to-printer ratio. It derives the pixels per plot unit (STEP1) from the
' horizontal scale and zoom, then draws up to three grid levels and the two axes through the
' origin pixel offsets. Those offsets, the step and the fonts are then handed unchanged to the
' target, curve, projection and label routines. Afterwards it shades edge strips when the origin
' lies outside the picture, and places numbered axis labels into four label arrays whose layout
' case is remembered in gi and gj. The picture box size is divided back at the end of the Try
' block, and the pen and fonts are disposed in Finally.
Imports System.Math

Partial Public Class QP_frmPlot
    Inherits Form

    ''' <summary>
    ''' GR is the surface drawn on and is never disposed here; Rect is read only for printer output,
    ''' where its top-left corner shifts every drawn coordinate.
    ''' </summary>
    Public Sub PaintXYScreen(ByRef GR As Graphics, ByVal output As Outputto, ByVal Rect As Rectangle)
        Dim PT As Integer = 0
        Dim iCount As Integer
        Dim Hseek, HOff As Int32
        Dim jx As Single
        Dim GXY_OFFSET As Point
        Dim GridStep As Single
        Dim initialstep As Single
        Dim ShiftVal As Point
        Dim iLabelNo As Int32
        Dim FontGR As Font = Nothing, BoldFontGR As Drawing.Font = Nothing, FontGR1 As Drawing.Font = Nothing
        Dim R As Pen = Nothing
        Dim aPT As Point
        Dim ABSH, ABSV As Int32
        Dim Hfontsize As Single, VFontsize As Single
        Dim sf As SizeF
        Dim FR As Rectangle
        Dim ABSOFFSETV, ABSOFFSETH As Integer
        Dim VPlotupper As Single
        Dim XYPic As PictureBox = XYPLOTPic

        ' If output is neither value, GXY_OFFSET stays at zero and Screen_Printer_Ratio keeps
        ' whatever value it already had.
        If output = Outputto.Screen Then
            GXY_OFFSET.X = 0
            GXY_OFFSET.Y = 0
            Screen_Printer_Ratio = 1
        ElseIf output = Outputto.Printer Then
            GXY_OFFSET.X = Rect.X
            GXY_OFFSET.Y = Rect.Y
            Screen_Printer_Ratio = PrintRat
        End If

        ' The picture box is enlarged so every width and height based range below (PLH, PLV, line
        ' lengths) covers the printed area; with a ratio of 3, a 400-pixel box becomes 1200, and
        ' the last lines of the Try block divide it back.
        XYPic.Width = XYPic.Width * Screen_Printer_Ratio
        XYPic.Height = XYPic.Height * Screen_Printer_Ratio

        ' A zero scale is replaced by 20 and written back into MyGraphs, so later paints also see
        ' 20; initialstep is the plot-unit value of one labelled step.
        If MyGraphs.HScale = 0 Then
            MyGraphs.HScale = 20
        End If
        initialstep = MyGraphs.HScale

        Try

            HBufGR = GR
            HBufGR.SmoothingMode = DrawQuality

            ' The offsets left in ABSOFFSETH and ABSOFFSETV after this call are stored back as
            ' XY_XOFF and XY_Yoff, and they are the pixel position where the axes cross for the
            ' rest of the method.
            CHECKXYOFFSETS(XYPic, XY_XOFF, XY_Yoff, ABSOFFSETH, ABSOFFSETV)
            XY_XOFF = ABSOFFSETH
            XY_Yoff = ABSOFFSETV

            ' One pen serves every grid level, the axes and the overlays; its colour, dash style
            ' and width are set before each use.
            R = New Pen(Color.Red, 20.0F)

            jx = 0
            ' Still catches a negative scale, which the zero test above lets through.
            If initialstep <= 0 Then
                initialstep = 20
            End If
            Dim STEP1 As Single

            iLabelNo = 0

            ' PLH and PLV are the scaled picture width and height, the pixel extents every range
            ' test below compares against.
            Dim PLH As Integer = IIf(MyGraphs.Landscape, XYPic.Width, XYPic.Width)
            Dim PLV As Integer = IIf(MyGraphs.Landscape, XYPic.Height, XYPic.Height)

            ' Runs before LINESET is read to compute STEP1 and GridStep.
            setGridParameters(MyGraphs.PlotDivision)
            If MyGraphs.ScaleinInches = False Then
                ' STEP1 is pixels per plot unit, chosen so that one initialstep spans 300 × Zoomer
                ' × ratio pixels; with initialstep 20, Zoomer 1 and ratio 1, STEP1 = 600 / 40 =
                ' 15, and 20 units span 300 pixels.
                STEP1 = (600 / (initialstep * 2)) * Zoomer * Screen_Printer_Ratio
            Else
                ' In inch mode STEP1 makes one major division (initialstep / LINESET entry) span
                ' 100 pixels. Zoomer is then solved from the formula used in the other branch, so
                ' that formula would give this same STEP1, and it is stored for other code.
                STEP1 = 100 / (initialstep / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1)))
                Zoomer = (STEP1 * initialstep / (300 * Screen_Printer_Ratio))     ' This should be the zoomer for one div = 1 grid = 1 inch
                MyGraphs.Zoomer = Zoomer
            End If

            MyGraphs.HScaler = STEP1

            ' With font scaling the size grows with Zoomer but never exceeds the maximum: with a
            ' maximum of 10, Zoomer 0.5 gives 5 and Zoomer 2 gives 10.
            Hfontsize = IIf(MyGraphs.FontScaling, IIf(Zoomer * MyGraphs.MaxAxisfontsize > MyGraphs.MaxAxisfontsize, MyGraphs.MaxAxisfontsize, Zoomer * MyGraphs.MaxAxisfontsize), MyGraphs.MaxAxisfontsize)
            VFontsize = IIf(MyGraphs.FontScaling, IIf(Zoomer * MyGraphs.Max_H_Fontsize > MyGraphs.Max_H_Fontsize, MyGraphs.Max_H_Fontsize, Zoomer * MyGraphs.Max_H_Fontsize), MyGraphs.Max_H_Fontsize)

            ' FontGR1 (vertical size) is passed to the label routines, FontGR sizes the axis
            ' numbers and data layers, and BoldFontGR is a regular-style font at 0.66 of the axis
            ' size used for the origin labels.
            FontGR1 = New Font(MyGraphs.Fontname, VFontsize * Screen_Printer_Ratio)
            FontGR = New Font(MyGraphs.Fontname, Hfontsize * Screen_Printer_Ratio)
            BoldFontGR = New Font(MyGraphs.Fontname, Hfontsize * 0.66 * Screen_Printer_Ratio)

            ' SS, the size of a four-character sample string plus one pixel, sets the width and
            ' height of the edge strips and corner boxes drawn later.
            Dim SS As SizeF = HBufGR.MeasureString("-WWW", FontGR)
            SS.Height = SS.Height + 1

            ' Only the screen gets a background fill; a printed page keeps its own.
            If output = Outputto.Screen Then
                HBufGR.FillRectangle(MyGraphs.colors.Color_HorzBackground, XYPic.DisplayRectangle)
            End If
            Dim FontH1 As Integer = FontGR.GetHeight
            SETLOGICALLIMITS("XYPLOTPIC")

            Dim DivCount As Integer
            Dim BB As Brush
            Dim DC As Boolean

            ' Zero counts as unset, and the defaults are stored back into MyGraphs so they persist
            ' across paints.
            With MyGraphs                       ' Set up default values for thicknesses.
                If .MinorThickness = 0 Then
                    .MinorThickness = -1
                End If
                If .MajorThickness = 0 Then
                    .MajorThickness = 1
                End If
                If .MajorMinorThickness = 0 Then
                    .MajorMinorThickness = 1
                End If
                If .PropThickness = 0 Then
                    .PropThickness = 3
                End If
                If .CurveThickness = 0 Then
                    .CurveThickness = 2
                End If
                If .AxesThickness = 0 Then
                    .AxesThickness = 3
                End If
            End With

            Dim DivLimit As Integer
            ' A step below 1 skips every grid line; the axes and everything after them are still
            ' drawn.
            If initialstep < 1 Then
            Else
                ' Ten-tic grids make three passes (0 minor, 1 major-minor, 2 major); other grids
                ' make two (0 minor, 1 major). The -1 in the third test matches no DivCount, so
                ' major-minor lines exist only with ten tics.
                DivLimit = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 2, 1)
                For DivCount = 0 To DivLimit
                    If DivCount = 0 Then
                        R.Color = MyGraphs.colors.color_MinorGrid
                        R.DashStyle = Drawing2D.DashStyle.Dot
                        R.Width = MyGraphs.MinorThickness
                        ' GridStep is the pixel gap between lines of this level: plot-unit spacing
                        ' initialstep / LINESET entry, times STEP1 pixels per unit.
                        GridStep = initialstep / LINESET(0) * STEP1
                    ElseIf DivCount = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 2, 1) Then
                        R.Color = MyGraphs.colors.Color_MajorGrid
                        R.DashStyle = Drawing2D.DashStyle.Solid
                        R.Width = MyGraphs.MajorThickness
                        GridStep = initialstep / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1)) * STEP1
                    ElseIf DivCount = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 1, -1) Then  ' This is the X-Set where there are only 10 divisions in it.
                        R.Color = MyGraphs.colors.Color_Major_Minor
                        R.DashStyle = Drawing2D.DashStyle.Solid
                        R.Width = MyGraphs.MajorMinorThickness
                        GridStep = initialstep / LINESET(1) * STEP1
                    End If
                    ' ************************************* Draw the  lines *******************************'
                    If ABSOFFSETV <= PLV And ABSOFFSETV >= 0 Then
                        Hseek = 0
                        HOff = 1
                        VPlotupper = CInt((PLV - ABSOFFSETV) / GridStep + 0.5)
                        ABSH = CInt(PLV / GridStep + 0.5) - VPlotupper
                        ABSV = VPlotupper
                    ElseIf ABSOFFSETV > PLV Then
                        ' Origin below the picture: upward drawing starts near the bottom edge
                        ' instead of at the off-screen axis. With ABSOFFSETV 1000, PLV 400,
                        ' GridStep 40, Hseek = 25 − 10 = 15, and the first line is at 1000 − 600 =
                        ' 400.
                        Hseek = CInt(ABSOFFSETV / GridStep) - CInt(PLV / GridStep + 0.5)
                        HOff = 0
                        VPlotupper = CInt(ABSOFFSETV / GridStep) + CInt(PLV / GridStep + 0.5)
                        ABSV = 0
                        ABSH = ABSOFFSETV / GridStep
                    ElseIf ABSOFFSETV < 0 Then
                        ' Origin above the picture: Hseek is negative, so the upward loop starts
                        ' at the top edge. With ABSOFFSETV −200 and GridStep 40, Hseek = −5 gives
                        ' y = 0, and ABSV = 10 + 5 + 1 = 16 reaches y = 440.
                        Hseek = ABSOFFSETV / GridStep
                        VPlotupper = CInt(PLV / GridStep + 0.5) + Abs(Hseek) + 1
                        ABSH = 0
                        ABSV = VPlotupper
                    End If
                    '     ********************************************* LETS do the grid Right and left

                    If MyGraphs.HMinorGrid And (DivCount = 0) Or ((MyGraphs.HMajorGrid) And DivCount = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 2, 1)) Or (MyGraphs.MajorMinor And DivCount = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, 1, -1)) Then
                        iCount = Hseek
                        ' The upward loop ends at the first line above the surface top; the
                        ' downward loop ends on the ABSV count, which may lie one step past the
                        ' bottom.
                        Do Until GXY_OFFSET.Y + ABSOFFSETV - iCount * GridStep < 0
                            HBufGR.DrawLine(R, GXY_OFFSET.X, GXY_OFFSET.Y + ABSOFFSETV - iCount * GridStep, GXY_OFFSET.X + XYPic.Width, GXY_OFFSET.Y + ABSOFFSETV - iCount * GridStep)
                            iCount = iCount + 1
                        Loop
                        iCount = HOff
                        Do While iCount <= ABSV
                            HBufGR.DrawLine(R, GXY_OFFSET.X, GXY_OFFSET.Y + ABSOFFSETV + iCount * GridStep, GXY_OFFSET.X + XYPic.Width, GXY_OFFSET.Y + ABSOFFSETV + iCount * GridStep)
                            iCount = iCount + 1
                        Loop
                        ' *********************************************************     REPEAT THE ABOVE FOR THE VERTICLE AXIS
                        If ABSOFFSETH <= PLH + 1 And ABSOFFSETH >= 0 Then
                            HOff = 0
                            Hseek = 1
                            VPlotupper = CInt(ABSOFFSETH / GridStep + 0.5) + 1
                            ABSH = CInt(PLH / GridStep + 0.5) - VPlotupper + 1
                            ABSV = VPlotupper
                        ElseIf ABSOFFSETH > PLH Then
                            ' Origin right of the picture: ABSH 0 with Hseek 2 skips the rightward
                            ' loop, and the leftward loop starts at the axis and walks to x < 0.
                            HOff = CInt(ABSOFFSETH / GridStep) - CInt(PLH / GridStep + 0.5)
                            ABSH = 0
                            Hseek = 2
                            VPlotupper = CInt(ABSOFFSETH / GridStep) + CInt(PLH / GridStep + 0.5)
                            HOff = 0
                            ABSV = ABSOFFSETH / GridStep
                        ElseIf ABSOFFSETH < 0 Then
                            ' Origin left of the picture: HOff 2 puts the first leftward line
                            ' already below zero, so nothing draws leftward. The rightward range
                            ' starts at the left edge; with ABSOFFSETH −200, PLH 600, GridStep 40:
                            ' Hseek = −5 and ABSH = 800 / 40 + 5 = 25.
                            ABSV = 0
                            HOff = 2
                            Hseek = ABSOFFSETH / GridStep
                            ABSH = (Abs(ABSOFFSETH) + PLH) / GridStep + Abs(Hseek)
                        End If
                        iCount = HOff
                        Do Until GXY_OFFSET.X + ABSOFFSETH - iCount * GridStep < 0
                            HBufGR.DrawLine(R, GXY_OFFSET.X + ABSOFFSETH - iCount * GridStep, GXY_OFFSET.Y, GXY_OFFSET.X + ABSOFFSETH - iCount * GridStep, GXY_OFFSET.Y + XYPic.Height)
                            iCount = iCount + 1
                        Loop
                        iCount = Hseek
                        Do While iCount <= ABSH
                            HBufGR.DrawLine(R, GXY_OFFSET.X + ABSOFFSETH + iCount * GridStep, GXY_OFFSET.Y, GXY_OFFSET.X + ABSOFFSETH + iCount * GridStep, GXY_OFFSET.Y + XYPic.Height)
                            iCount = iCount + 1
                        Loop
                    End If
                Next
            End If
            ' Axes are drawn after the grid so they lie on top. The dash style is left from the
            ' last grid pass, which is always the solid major pass, or from the new pen when the
            ' grid was skipped.
            R.Color = MyGraphs.colors.Color_H_Axis
            R.Width = MyGraphs.AxesThickness
            HBufGR.DrawLine(R, GXY_OFFSET.X, GXY_OFFSET.Y + ABSOFFSETV, GXY_OFFSET.X + XYPic.Width, GXY_OFFSET.Y + ABSOFFSETV)
            HBufGR.DrawLine(R, GXY_OFFSET.X + ABSOFFSETH, GXY_OFFSET.Y, GXY_OFFSET.X + ABSOFFSETH, GXY_OFFSET.Y + XYPic.Height)

            R.Color = Drawing.Color.Red
            R.Width = 1

            ' The measure line and zoom box are interactive overlays, drawn only on screen.
            If output = Outputto.Screen Then
                If MeasureFlag = True Then
                    R.Color = Drawing.Color.Red
                    R.Width = 2
                    R.DashStyle = Drawing2D.DashStyle.Dot
                    HBufGR.DrawLine(R, gStartPT, gEndPT)
                End If
                If ZoomFlag Then
                    R.Color = Drawing.Color.Blue
                    R.DashStyle = Drawing2D.DashStyle.Dash
                    R.Width = 2
                    Dim GT As PointF = gStartPT
                    Dim GE As PointF = gEndPT
                    Dim BF As PointF

                    ' Corners are swapped per axis so width and height are never negative: start
                    ' (300,50) and end (100,200) give a box at (100,50) of 200 × 150.
                    If GT.X > GE.X Then
                        BF = GE
                        GE.X = GT.X
                        GT.X = BF.X
                    End If
                    If GT.Y > GE.Y Then
                        BF = GE
                        GE.Y = GT.Y
                        GT.Y = BF.Y
                    End If
                    HBufGR.DrawRectangle(R, GT.X, GT.Y, GE.X - GT.X, GE.Y - GT.Y)
                    gh = True
                End If
            End If
            ' All data layers get the same origin offsets, step and fonts; they are drawn before
            ' any labels, so labels land on top.
            DrawTargets(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR, output, "EW", "NS", -1, 0, 0)

            DrawCurves(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR, output, "EW", "NS", -1, 0, 0)  ' New routine for drawing curves.
            DrawProjections(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR, output, "EW", "NS", -1, 0, 0)

            ' Codes 0 and 1 use DrawLabels and codes 2 and 3 use DrawLabels_New; any other code
            ' draws no comment labels.
            Select Case MyGraphs.FrequencyCode
                Case 0, 1
                    DrawLabels(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR1, BoldFontGR, output, "EW", "NS", -1, 0, 0, "Horizontalcomments", "HorizontalGroup", Horizontalcomments)
                Case 2, 3
                    DrawLabels_New(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR1, BoldFontGR, output, "EW", "NS", -1, 0, 0, "Horizontalcomments", "HorizontalGroup", Horizontalcomments)
            End Select
            DrawCurveLabels(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR1, BoldFontGR, output, "EW", "NS", -1, 0, 0, "CurvesXY", "CurvesXYGroup", CurvesXY)
            DrawProjectionLabels(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR1, BoldFontGR, output, "EW", "NS", -1, 0, 0, "ProjectionsXY", "ProjectionsXYGroup", ProjectionsXY)

            DrawTargetLabels(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR1, BoldFontGR, output, "EW", "NS", -1, 0, 0, "TargetsXY", "TargetXYGroup", TargetsXY)

            ' Slot labels are keyed on "East_Offset" and "North_Offset" instead of "EW" and "NS".
            DrawSlotLabels(HBufGR, ABSOFFSETH, ABSOFFSETV, GXY_OFFSET, XYPic, STEP1, FontGR1, BoldFontGR, output, "East_Offset", "North_Offset", -1, 0, 0, "SlotsXY", "SlotXYGroup", SlotsXY)

            BB = MyGraphs.colors.COlor_ExtendedBorderHorz
            DC = False
            ' When the origin is outside the width, strips SS.Width wide are shaded down the left
            ' and right edges with black inner edge lines.
            If XY_XOFF < 0 Or XY_XOFF > PLH Then
                HBufGR.FillRectangle(BB, GXY_OFFSET.X, GXY_OFFSET.Y, SS.Width, PLV)
                HBufGR.FillRectangle(BB, GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y, SS.Width, PLV)
                HBufGR.DrawLine(Pens.Black, GXY_OFFSET.X + SS.Width, GXY_OFFSET.Y, GXY_OFFSET.X + SS.Width, GXY_OFFSET.Y + PLV)
                HBufGR.DrawLine(Pens.Black, GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y, GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y + PLV)
                DC = True
            End If
            ' The bottom strip sits 2 pixels higher. When the side strips exist (DC), the
            ' horizontal edge lines stop at their inner edges rather than crossing them.
            If XY_Yoff < 0 Or XY_Yoff > PLV Then
                HBufGR.FillRectangle(BB, GXY_OFFSET.X, GXY_OFFSET.Y, PLH, SS.Height)
                HBufGR.FillRectangle(BB, GXY_OFFSET.X, GXY_OFFSET.Y + PLV - SS.Height - 2, PLH, SS.Height)
                If DC Then
                    HBufGR.DrawLine(Pens.Black, GXY_OFFSET.X + SS.Width, GXY_OFFSET.Y + SS.Height, GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y + SS.Height)
                    HBufGR.DrawLine(Pens.Black, GXY_OFFSET.X + SS.Width, GXY_OFFSET.Y + PLV - SS.Height - 2, GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y + PLV - SS.Height - 2)
                Else
                    HBufGR.DrawLine(Pens.Black, GXY_OFFSET.X, GXY_OFFSET.Y + SS.Height, GXY_OFFSET.X + PLH, GXY_OFFSET.Y + SS.Height)
                    HBufGR.DrawLine(Pens.Black, GXY_OFFSET.X, GXY_OFFSET.Y + PLV - SS.Height - 2, GXY_OFFSET.X + PLH, GXY_OFFSET.Y + PLV - SS.Height - 2)
                End If
            End If

            Dim HszOld As SizeF
            HszOld = New SizeF
            sf = New SizeF
            ' Labels always use the major spacing, whatever the last grid pass set and even when
            ' the grid was skipped.
            GridStep = initialstep / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1)) * STEP1
            iCount = 0
            ' This sorting repeats the grid's with a 50-pixel tolerance. gi remembers the last
            ' case, and hResetArrays(True) runs once each time the case changes, before any
            ' vertical-axis label is placed.
            If ABSOFFSETV <= PLV + 50 And ABSOFFSETV >= 0 Then  ' Test to see if we can move the axis label gaps due to small label size and we are printing a large area
                If gi <> 1 Then
                    hResetArrays(True)
                    gi = 1
                End If
                iCount = 0
                VPlotupper = CInt((PLV - ABSOFFSETV) / GridStep + 0.5)
                ABSH = CInt(PLV / GridStep + 0.5) - VPlotupper
                ABSV = VPlotupper
            ElseIf ABSOFFSETV > PLV + 50 Then
                If gi <> 2 Then
                    hResetArrays(True)
                    gi = 2
                End If
                iCount = CInt(ABSOFFSETV / GridStep) - CInt(PLV / GridStep + 0.5)
                VPlotupper = CInt(ABSOFFSETV / GridStep) + CInt(PLV / GridStep + 0.5)
                ABSV = 0
                ABSH = ABSOFFSETV / GridStep
            ElseIf ABSOFFSETV < 0 Then
                If gi <> 3 Then
                    hResetArrays(True)
                    gi = 3
                End If
                iCount = ABSOFFSETV / GridStep
                VPlotupper = CInt(PLV / GridStep + 0.5) + Abs(iCount) + 1
                ABSH = 0
                ABSV = VPlotupper
            End If
            'VERTICAL AXIS

            If output = Outputto.Printer Then
            End If

            ' Labels above the axis carry positive values, right-aligned against the vertical axis
            ' and centred on each line. With initialstep 20 and GridStep 40, index 2 shows "40" at
            ' 80 pixels above. Labelling stops once the array bound is reached.
            iCount = 1
            Do While iCount <= ABSH
                sf = HBufGR.MeasureString((iCount * initialstep).ToString(), FontGR)
                aPT.X = GXY_OFFSET.X + ABSOFFSETH - sf.Width
                aPT.Y = GXY_OFFSET.Y + ABSOFFSETV - iCount * GridStep - sf.Height / 2
                ShiftVal.X = -3
                ShiftVal.Y = 0
                iLabelNo = iLabelNo + 1
                If iLabelNo > hAxisLower.GetUpperBound(0) Then Exit Do
                If hAxisLower(iLabelNo) Is Nothing Then hAxisLower(iLabelNo) = New ClsLabels
                AddAxisLabel(XYPic, iLabelNo, iCount, ABSOFFSETH, ABSOFFSETV, FontGR, sf, hAxisLower(iLabelNo), (iCount * initialstep).ToString(), New PointF(0, (0 - iCount) * initialstep), aPT, "hAxisLower", "NS", labfix, False, True, labLine, GXY_OFFSET, ShiftVal, output, HBufGR)
                iCount = iCount + 1
            Loop
            iLabelNo = 0
            Dim ZXU = 0
            ' Labels below the axis carry negated values. Index 0 is the origin, drawn in the
            ' smaller font, right-aligned and sitting just above the axis with shift (−2,−1)
            ' instead of centred.
            Do While ZXU <= ABSV
                If ZXU = 0 Then
                    sf = HBufGR.MeasureString((ZXU * -initialstep).ToString(), BoldFontGR)
                    aPT = New Point(GXY_OFFSET.X + ABSOFFSETH - sf.Width, GXY_OFFSET.Y + ABSOFFSETV + ZXU * GridStep - sf.Height)
                    iLabelNo = iLabelNo + 1
                    If iLabelNo > hAxisUpper.GetUpperBound(0) Then Exit Do
                    ShiftVal.X = -2
                    ShiftVal.Y = -1
                    If hAxisUpper(iLabelNo) Is Nothing Then hAxisUpper(iLabelNo) = New ClsLabels
                    AddAxisLabel(XYPic, iLabelNo, ZXU, ABSOFFSETH, ABSOFFSETV, BoldFontGR, sf, hAxisUpper(iLabelNo), (ZXU * -initialstep).ToString(), New PointF(0, ZXU * initialstep), aPT, "hAxisUpper", "NS", labfix, False, True, labLine, GXY_OFFSET, ShiftVal, output, HBufGR)
                Else
                    sf = HBufGR.MeasureString((ZXU * -initialstep).ToString(), FontGR)
                    aPT = New Point(GXY_OFFSET.X + ABSOFFSETH - sf.Width, GXY_OFFSET.Y + ABSOFFSETV + ZXU * GridStep - sf.Height / 2)
                    iLabelNo = iLabelNo + 1
                    If iLabelNo > hAxisUpper.GetUpperBound(0) Then Exit Do
                    ShiftVal.X = -3
                    ShiftVal.Y = 0
                    If hAxisUpper(iLabelNo) Is Nothing Then hAxisUpper(iLabelNo) = New ClsLabels
                    AddAxisLabel(XYPic, iLabelNo, ZXU, ABSOFFSETH, ABSOFFSETV, FontGR, sf, hAxisUpper(iLabelNo), (ZXU * -initialstep).ToString(), New PointF(0, ZXU * initialstep), aPT, "hAxisUpper", "NS", labfix, False, True, labLine, GXY_OFFSET, ShiftVal, output, HBufGR)
                End If
                ZXU = ZXU + 1
            Loop
            ' The east-west labels use the same horizontal sorting with a 50-pixel tolerance. gj
            ' remembers the case, and hResetArrays(False) runs when it changes.
            If ABSOFFSETH <= PLH + 50 And ABSOFFSETH >= 0 Then
                If gj <> 1 Then
                    hResetArrays(False)
                    gj = 1
                End If
                HOff = 0
                Hseek = 1
                VPlotupper = CInt(ABSOFFSETH / GridStep + 0.5) + 1
                ABSH = CInt(PLH / GridStep + 0.5) - VPlotupper + 1
                ABSV = VPlotupper
            ElseIf ABSOFFSETH > PLH + 50 Then
                If gj <> 2 Then
                    hResetArrays(False)
                    gj = 2
                End If
                HOff = CInt(ABSOFFSETH / GridStep) - CInt(PLH / GridStep + 0.5)
                ABSH = 0
                Hseek = 2
                VPlotupper = CInt(ABSOFFSETH / GridStep) + CInt(PLH / GridStep + 0.5)
                HOff = 0
                ABSV = ABSOFFSETH / GridStep
            ElseIf ABSOFFSETH < 0 Then
                If gj <> 3 Then
                    hResetArrays(False)
                    gj = 3
                End If
                ABSV = 0
                HOff = 2
                Hseek = ABSOFFSETH / GridStep
                ABSH = (Abs(ABSOFFSETH) + PLH) / GridStep + Abs(Hseek)
            End If
            'THE EAST AXIS  - the left and right sides of the horizontal axis
            iLabelNo = 0
            ' Left-side labels run from HOff to ABSV, placed left of the vertical axis with
            ' negated values. The origin uses the smaller font at the axis with shift (3,4); the
            ' others are centred under their lines by subtracting half the text width.
            iCount = HOff
            Do While iCount <= ABSV
                iLabelNo = iLabelNo + 1
                If iLabelNo > hEWAxisLEFT.GetUpperBound(0) Then Exit Do
                If hEWAxisLEFT(iLabelNo) Is Nothing Then hEWAxisLEFT(iLabelNo) = New ClsLabels
                If iCount = 0 Then
                    sf = HBufGR.MeasureString((iCount * -initialstep).ToString, BoldFontGR)
                    ShiftVal.X = 3
                    ShiftVal.Y = 4
                    AddAxisLabel(XYPic, iLabelNo, iCount, ABSOFFSETH, ABSOFFSETV, BoldFontGR, sf, hEWAxisLEFT(iLabelNo), (iCount * -initialstep).ToString, New PointF(iCount * -initialstep, MyGraphs.MaxTVD), New Point(GXY_OFFSET.X + ABSOFFSETH - iCount * GridStep, GXY_OFFSET.Y + ABSOFFSETV), "HEWAXISLEFT", "EW", labfix, False, False, labLine, GXY_OFFSET, ShiftVal, output, HBufGR)
                Else
                    ShiftVal.X = 0
                    ShiftVal.Y = 4
                    sf = HBufGR.MeasureString((iCount * -initialstep).ToString, FontGR)
                    AddAxisLabel(XYPic, iLabelNo, iCount, ABSOFFSETH, ABSOFFSETV, FontGR, sf, hEWAxisLEFT(iLabelNo), (iCount * -initialstep).ToString, New PointF(iCount * -initialstep, MyGraphs.MaxTVD), New Point(GXY_OFFSET.X + ABSOFFSETH - iCount * GridStep - sf.Width / 2, GXY_OFFSET.Y + ABSOFFSETV), "HEWAXISLEFT", "EW", labfix, False, False, labLine, GXY_OFFSET, ShiftVal, output, HBufGR)
                End If
                iCount = iCount + 1
            Loop
            iLabelNo = 0
            iCount = Hseek
            ' Right-side labels run from Hseek to ABSH with positive values, centred under their
            ' lines.
            Do While iCount <= ABSH
                iLabelNo = iLabelNo + 1
                If iLabelNo > hEWAxisRIGHT.GetUpperBound(0) Then Exit Do
                If hEWAxisRIGHT(iLabelNo) Is Nothing Then hEWAxisRIGHT(iLabelNo) = New ClsLabels
                sf = HBufGR.MeasureString((iCount * initialstep).ToString, FontGR)
                ShiftVal.X = 0
                ShiftVal.Y = 4
                AddAxisLabel(XYPic, iLabelNo, iCount, ABSOFFSETH, ABSOFFSETV, FontGR, sf, hEWAxisRIGHT(iLabelNo), (iCount * initialstep).ToString, New PointF(iCount * initialstep, MyGraphs.MaxTVD), New Point(GXY_OFFSET.X + ABSOFFSETH + iCount * GridStep - sf.Width / 2, GXY_OFFSET.Y + ABSOFFSETV), "HEWAXISRIGHT", "EW", labfix, False, False, labLine, GXY_OFFSET, ShiftVal, output, HBufGR)
                iCount = iCount + 1
            Loop
            ' Corner boxes are drawn only when both strip pairs were drawn, covering the four
            ' squares where the strips overlap.
            If (XY_XOFF < 0 Or XY_XOFF > PLH) And (XY_Yoff < 0 Or XY_Yoff > PLV) Then
                FR = New Rectangle(GXY_OFFSET.X, GXY_OFFSET.Y, SS.Width, SS.Height)
                HBufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, FR)
                HBufGR.DrawRectangle(Drawing.Pens.Black, FR)
                FR = New Rectangle(GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y, SS.Width, SS.Height)
                HBufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, FR)
                HBufGR.DrawRectangle(Drawing.Pens.Black, FR)
                FR = New Rectangle(GXY_OFFSET.X + PLH - SS.Width, GXY_OFFSET.Y + PLV - SS.Height - 2, SS.Width, SS.Height)
                HBufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, FR)
                HBufGR.DrawRectangle(Drawing.Pens.Black, FR)
                FR = New Rectangle(GXY_OFFSET.X, GXY_OFFSET.Y + PLV - SS.Height - 2, SS.Width, SS.Height)
                HBufGR.FillRectangle(MyGraphs.colors.Color_CornerCovers, FR)
                HBufGR.DrawRectangle(Drawing.Pens.Black, FR)
                DC = True
            End If
            ' Reverses the enlargement made at the start of the method.
            XYPic.Width = XYPic.Width / Screen_Printer_Ratio
            XYPic.Height = XYPic.Height / Screen_Printer_Ratio
        Catch ex As Exception
            ' Exceptions are logged and shown only in debug mode; drawing stops at the failing
            ' step.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "PaintXYScreen")
        Finally
            ' Only the pen and fonts created in this method are released, whether or not drawing
            ' failed.
            If R IsNot Nothing Then R.Dispose()
            If FontGR IsNot Nothing Then FontGR.Dispose()
            If BoldFontGR IsNot Nothing Then BoldFontGR.Dispose()
            If FontGR1 IsNot Nothing Then FontGR1.Dispose()
        End Try
        ' The flag is cleared after every call, including ones that raised an exception.
        PaintXYflag = False
    End Sub

End Class
