' Draws the traveling-cylinder plot onto a supplied Graphics, for the screen or the printer: five
' concentric range rings, 30° spokes, 10° ticks, heading labels, the centre axes, a reference
' caption and scale labels. Offsets are read and stored in the form's vXY_XOFF/vXY_Yoff fields.
' The plot is centred in TCPic, whose size is scaled by PrintRat while drawing and divided back
' afterwards. Curves are drawn by DrawCurvesForTC while clipped to the outermost ring.
' DrawEllipses draws one record's ellipse onto the BufGR field, so it relies on
' PaintTravelingCylinder having set BufGR first.
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True once a zoom rectangle has been drawn; nothing in this method reads it or clears it.
    ''' </summary>
    Dim gc As Boolean


    ''' <summary>
    ''' Draws the whole plot in one pass and ends by clearing PaintTCFlag. Errors are logged, not
    ''' rethrown, so the Finally block and the flag reset always run.
    ''' </summary>
    Public Sub PaintTravelingCylinder(ByRef GR As Graphics, Output As Outputto, Rect As Rectangle)

        XYPLOTPic.Visible = False
        Dim AX As Integer, XOFF As Integer, YOFF As Integer

        ' Timing start for the title-bar display built in the Finally block; countLoop counts the
        ' paints.
        If ShowTimeSpan Then
            curTime = Now
            countLoop += 1
        End If

        AX = 0
        ' OK fetch the largest scale for all plots so then we can then plot each vertical in the correct spot
        Dim FillBrush As Brush = MyGraphs.colors.Color_extendedBorderVert
        Try
            ' BufGR is a form field, so DrawEllipses and the other helpers draw onto this same
            ' Graphics.
            BufGR = GR
            BufGR.SmoothingMode = DrawQuality
            BufGR.SmoothingMode = SmoothingMode.HighQuality
            BufGR.CompositingQuality = CompositingQuality.HighQuality
            BufGR.InterpolationMode = InterpolationMode.HighQualityBilinear
            BufGR.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            Dim StartPt As Point, PrintRat As Single
            ' The screen draws from the origin at scale 1. The printer shifts everything by the
            ' page rectangle's corner and scales sizes by the form's PrintRat.
            If Output = Outputto.Screen Then
                StartPt.X = 0
                StartPt.Y = 0
                PrintRat = 1
            ElseIf Output = Outputto.Printer Then
                StartPt.X = Rect.X
                StartPt.Y = Rect.Y
                PrintRat = Me.PrintRat
            End If

            ' A zero vertical scale is replaced by 20 before anything uses it.
            If MyGraphs.VScale = 0 Then MyGraphs.VScale = 20

            Dim BufVScale As Single
            BufVScale = MyGraphs.VScale

            With TCPic
                .Width *= PrintRat
                .Height *= PrintRat

                ' this was missing and the mouse scroll method was not getting properly set 4/16/2013
                If VMouseScrollFlag Then
                    XOFF = CurrX
                    YOFF = CurrY
                Else
                    ' Without a mouse scroll, the offsets come from CHECKXYOFFSETS, using
                    ' VertsecPic and the last stored offsets.
                    CHECKXYOFFSETS(VertsecPic, vXY_XOFF, vXY_Yoff, XOFF, YOFF)
                End If

                vXY_XOFF = XOFF
                vXY_Yoff = YOFF

                Dim PP As New Drawing.Pen(Color.Red, 20)

                Dim bEq As Single = 0
                BufVScale = MyGraphs.VScale
                If BufVScale <= 0 Then BufVScale = 20
                Dim W, H As Integer, Ang As Double, RS As Integer, RE As Single
                Dim rat As Single
                Dim XC As Integer, YC As Integer
                Dim i As Integer
                Dim c As Pen
                Dim P As Single

                RS = 0
                W = IIf(MyGraphs.Landscape, .Width, .Width)
                H = IIf(MyGraphs.Landscape, .Height, .Height)
                ' XC is the smaller picture dimension and YC the larger, so the round plot fits
                ' both ways.
                XC = IIf(W < H, W, H)
                YC = IIf(W < H, H, W)
                Ang = 1.0#
                RE = (600 / (2 * BufVScale)) * Ang * PrintRat
                rat = 10
                Ang = 1.0#
                Dim FontSizeSng As Single
                Dim FontSizeInt As Integer

                ' Ang is 1.0 here, so every branch gives MaxAxisfontsize.
                FontSizeSng = IIf(MyGraphs.FontScaling,
                              IIf((Ang * MyGraphs.MaxAxisfontsize) > MyGraphs.MaxAxisfontsize, MyGraphs.MaxAxisfontsize, (Ang * MyGraphs.MaxAxisfontsize)), MyGraphs.MaxAxisfontsize)

                Dim axisfont As Font = New Font(MyGraphs.Fontname, FontSizeSng * PrintRat) 'Font for axis captions

                Dim axisFontProp As Font
                axisFontProp = New Font(MyGraphs.Fontname, FontSizeSng * 0.8 * PrintRat)
                Dim S As SizeF
                S = GR.MeasureString("-WWW", axisfont)
                Dim usehorgridpen As Boolean = False
                S.Height += 1
                ' Only the screen gets a background fill; a printout keeps the page's own
                ' background.
                If Output = Outputto.Screen Then BufGR.FillRectangle(CType(MyGraphs.colors.Color_VertBackground, Brush), .DisplayRectangle)
                FontSizeInt = CInt(axisfont.GetHeight)

                Dim Cliprect As RectangleF

                With MyGraphs
                    ' Zero thicknesses mean "unset" and are given defaults before the pens are
                    ' built.
                    If .MinorThickness = 0 Then .MinorThickness = -1
                    If .MajorThickness = 0 Then .MajorThickness = 1
                    If .MajorMinorThickness = 0 Then .MajorMinorThickness = 1
                    If .PropThickness = 0 Then .PropThickness = 3
                    If .CurveThickness = 0 Then .CurveThickness = 2
                    If .AxesThickness = 0 Then .AxesThickness = 3
                End With
                With PP
                    .DashStyle = Drawing2D.DashStyle.Solid
                    .Color = MyGraphs.colors.Color_Major_Minor
                    .DashStyle = Drawing2D.DashStyle.Solid

                    .Width = MyGraphs.MajorMinorThickness
                End With
                Dim BP As Pen = New Pen(Color.Blue, 20)
                BP.Width = MyGraphs.MajorThickness
                Dim boundsize, circsize As Single
                ' Example: an 800×600 picture gives XC = 600, boundsize = 510 and ring spacing P =
                ' 51, so the outermost ring has radius 5·P = 255 = boundsize/2.
                boundsize = 0.85 * XC
                circsize = boundsize / 2
                P = boundsize / 10
                XOFF = CInt(W / 2)
                YOFF = CInt(H / 2)
                c = PP
                Dim arcsize As Single
                ' Ring i has radius i·P around the centre. Its bounding box starts i·P left of and
                ' above the centre and is 2·i·P wide. Only the fifth, outermost ring uses the
                ' major pen BP.
                For i = 1 To 5
                    arcsize = (i * (P) * 2)
                    If i = 5 Then
                        c = BP
                    End If
                    BufGR.DrawEllipse(c, StartPt.X + XOFF + (-i) * P, StartPt.Y + YOFF - i * P, arcsize, arcsize)
                Next i
                If Output = Outputto.Screen Then
                    ' After the loop i is 6, so i−1 = 5 and Cliprect is the outermost ring's
                    ' bounding box. It later becomes the clip region for the curves.
                    Cliprect = New RectangleF(StartPt.X + XOFF + (-(i - 1)) * P, StartPt.Y + YOFF - (i - 1) * P, arcsize, arcsize)
                Else
                    Cliprect = New RectangleF(StartPt.X + XOFF + (-(i - 1)) * P, StartPt.Y + YOFF - (i - 1) * P, arcsize, arcsize)
                End If


                Dim boundsizeRead, halfboundRead As Single
                boundsizeRead = 0.85 * XC
                halfboundRead = boundsizeRead / 2
                '*************Draw Grid for TC Reading

                PP.Color = Color.LightGray
                PP.Width = 2
                Dim Lines() As PointF

                ' Twelve spokes, one per 30°. The angle runs clockwise from straight up: x uses
                ' sin and y uses −cos because screen y grows downward. For example, i = 3 (90°)
                ' points right.
                For i = 0 To 11
                    ReDim Lines(1)

                    ' 1.015 is how much extra we are poking from boundingbox so that grid covers that area
                    Lines(0).X = XOFF + StartPt.X
                    Lines(0).Y = YOFF + StartPt.Y

                    Lines(1).X = (1.015 * halfboundRead * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X
                    Lines(1).Y = (1.015 * halfboundRead * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y

                    BufGR.DrawLine(PP, Lines(0), Lines(1))

                Next i
                '**************Draw small numbers between big numbers OF 6"
                Dim Lines1() As PointF

                'start counting from 0 degree
                PP.Color = Color.LightGray
                PP.Width = 1
                ' Thirty-six minor ticks, one per 10°, run from 0.6 to 1.0 of the grid radius, so
                ' they mark only the outer ring band.
                For i = 0 To 35
                    ReDim Lines1(1)


                    Lines1(0).X = (0.6 * halfboundRead * System.Math.Sin(Math.PI / 180 * i * 10)) + XOFF + StartPt.X
                    Lines1(0).Y = (0.6 * halfboundRead * -System.Math.Cos(Math.PI / 180 * i * 10)) + YOFF + StartPt.Y

                    Lines1(1).X = (halfboundRead * System.Math.Sin(Math.PI / 180 * i * 10)) + XOFF + StartPt.X
                    Lines1(1).Y = (halfboundRead * -System.Math.Cos(Math.PI / 180 * i * 10)) + YOFF + StartPt.Y

                    BufGR.DrawLine(PP, Lines1(0), Lines1(1))
                Next i

                '*********************************************

                For i = 0 To 11
                    Dim GRMark As String
                    Dim ValueSize As SizeF
                    Dim GRPoint As PointF

                    ' Each 30° spoke gets its heading as a label, placed at 1.05 times the radius
                    ' and shifted by RotateTextXY's offset and the text size.
                    GRMark = (i * 30).ToString
                    ValueSize = BufGR.MeasureString((GRMark), axisfont)
                    GRPoint = RotateTextXY(i * 30, ValueSize)

                    Dim StringPoint() As PointF
                    ReDim StringPoint(1)

                    StringPoint(0).X = XOFF + StartPt.X
                    StringPoint(0).Y = YOFF + StartPt.Y

                    ' The first matching Case wins. So 0 falls into "< 90", 90–150 into "< 180",
                    ' 180 alone into "< 270" (210 and 240 match earlier), and 300 alone into Case
                    ' Else.
                    Select Case i * 30
                        Case 30
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y

                        Case 60
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - (0.5 * ValueSize.Width)
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y

                        Case Is < 90
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y - GRPoint.Y

                        Case Is < 90
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y - GRPoint.Y

                        Case Is < 180
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X + GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y - GRPoint.Y

                        Case 210
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X + GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y

                        Case 240
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - ValueSize.Width
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y + 0.5 * GRPoint.Y

                        Case Is < 270

                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X + GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y + GRPoint.Y

                        Case Is = 270

                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - (2 * GRPoint.X)
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y + 0.5 * GRPoint.Y


                        Case Is = 330

                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y

                        Case Else
                            StringPoint(1).X = (halfboundRead * 1.05 * System.Math.Sin(Math.PI / 180 * i * 30)) + XOFF + StartPt.X - GRPoint.X
                            StringPoint(1).Y = (halfboundRead * 1.05 * -System.Math.Cos(Math.PI / 180 * i * 30)) + YOFF + StartPt.Y + GRPoint.Y

                    End Select


                    ' DrawString treats the point as the text's top-left corner, which is why each
                    ' case shifts it by the text size.
                    BufGR.DrawString((GRMark), axisfont, Brushes.Black, StringPoint(1))
                Next i

                '********Show the Axes and set the scale
                PP.Color = MyGraphs.colors.Color_V_Axis
                ' The axes span the full grid diameter through the centre, one horizontal and one
                ' vertical.
                PP.Width = MyGraphs.AxesThickness


                ' now horz axis
                BufGR.DrawLine(PP, StartPt.X + XOFF - (CInt(halfboundRead)), StartPt.Y + YOFF, StartPt.X + XOFF + (CInt(halfboundRead)), StartPt.Y + YOFF)


                'Now draw vert axis
                BufGR.DrawLine(PP, StartPt.X + XOFF, YOFF + StartPt.Y - (CInt(halfboundRead)), StartPt.X + XOFF, YOFF + StartPt.Y + (CInt(halfboundRead)))
                PP.Color = Color.Red
                PP.Width = 1
                ' The caption stays empty, and so draws nothing, if TCRefOrientation is none of
                ' the three listed values.
                Dim strProjOrientation As String = ""
                ' SHOWING REFERENCE ORIENTATION
                Select Case MyGraphs.TCRefOrientation

                    Case GraphSettings.TCOrientation.GridNorth
                        strProjOrientation = "Grid North"
                    Case GraphSettings.TCOrientation.HighSide
                        strProjOrientation = "High Side"
                    Case GraphSettings.TCOrientation.TrueNorth
                        strProjOrientation = "True North"

                End Select
                Dim rotFont2 As New Font("Arial", 12, FontStyle.Bold)
                With BufGR
                    Dim x1 As SizeF = .MeasureString(strProjOrientation, rotFont2)
                    ' The caption is centred on XOFF, the grid's centre, and placed 45 px above
                    ' the top of the grid.
                    .DrawString(strProjOrientation, rotFont2, Brushes.Black, New Point(CInt(StartPt.X + XOFF - x1.Width / 2),
                                                                                CInt(YOFF + StartPt.Y - halfboundRead - 45)))

                End With

                Dim big, small As SizeF
                Dim cnt As Integer
                Dim centery As Single, CenterX As Single
                big = New SizeF
                small = New SizeF
                cnt = 0
                CenterX = XOFF + StartPt.X
                centery = YOFF + StartPt.Y

                '***********Draw TCSACLE**********************************
                BufGR.PageUnit = GraphicsUnit.Display
                ' The scale labels use the same ring spacing P as the rings, so label i sits on
                ' ring i.
                P = boundsize / 10
                For i = 1 To 5

                    With BufGR
                        ' Ring i is labelled i·TCSCALE. For example, TCSCALE = 10 labels the rings
                        ' 10 to 50.
                        Dim strMeasureString = (i * MyGraphs.TCSCALE).ToString
                        Dim ValueSize1 As SizeF = .MeasureString(strMeasureString, axisFontProp)

                        Dim StringPoint() As RectangleF
                        ReDim StringPoint(3)
                        StringPoint(0) = New RectangleF _
                            (New PointF(CenterX + i * P - (ValueSize1.Width / 2), centery + ValueSize1.Height / 2), ValueSize1)
                        StringPoint(1) = New RectangleF _
                            (New PointF(CenterX - i * P - (ValueSize1.Width / 2), centery + ValueSize1.Height / 2), ValueSize1)
                        StringPoint(2) = New RectangleF _
                            (New PointF(CenterX + 5, centery - i * P - (ValueSize1.Height / 2)), ValueSize1)
                        StringPoint(3) = New RectangleF _
                            (New PointF(CenterX + 5, centery + i * P - (ValueSize1.Height / 2)), ValueSize1)
                        ' Each label is drawn four times: right and left of the centre just below
                        ' the horizontal axis, and above and below the centre 5 px right of the
                        ' vertical axis. White boxes with blue outlines go down first so the text
                        ' stays readable over the grid.
                        .FillRectangles(Brushes.White, StringPoint)
                        .DrawRectangles(Pens.Blue, StringPoint)
                        .DrawString(strMeasureString, axisFontProp, Brushes.Blue, New PointF(CenterX + i * P - (ValueSize1.Width / 2), centery + ValueSize1.Height / 2))
                        .DrawString(strMeasureString, axisFontProp, Brushes.Blue, New PointF(CenterX - i * P - (ValueSize1.Width / 2), centery + ValueSize1.Height / 2))
                        .DrawString(strMeasureString, axisFontProp, Brushes.Blue, New PointF(CenterX + 5, centery - i * P - (ValueSize1.Height / 2)))
                        .DrawString(strMeasureString, axisFontProp, Brushes.Blue, New PointF(CenterX + 5, centery + i * P - (ValueSize1.Height / 2)))

                    End With

                Next i

                '**********************************************************
                '****************TRAVELING CYLINDER******************
                If (CircularRegion IsNot Nothing) Then
                    ' The region is rebuilt on every paint because Cliprect changes with the
                    ' picture size and print ratio. The old region is disposed first.
                    CircularRegion.Dispose()
                    CircularRegion = Nothing
                End If

                If (CircularRegion Is Nothing) Then

                    TCpath = New Drawing2D.GraphicsPath
                    TCpath.AddEllipse(Cliprect)
                    CircularRegion = New Region(TCpath)

                End If

                ' The clip keeps the curves inside the outermost ring.
                BufGR.SetClip(CircularRegion, CombineMode.Replace)
                ' Receives the plot centre and ring spacing, so curve positions line up with the
                ' scale labels.
                DrawCurvesForTC(StartPt.X + XOFF, StartPt.Y + YOFF, P)

                ' The measure line and zoom box are interactive overlays, so they appear only on
                ' screen and never in a printout.
                If Output = Outputto.Screen Then
                    If MeasureFlag Then
                        PP.Color = Color.Red
                        PP.Width = 2
                        PP.DashStyle = DashStyle.Dot
                        GR.DrawLine(PP, gStartPT, gEndPT)
                    End If
                    If ZoomFlag Then
                        Dim temp As PointF
                        PP.Color = Color.Blue
                        PP.DashStyle = DashStyle.Dash
                        PP.Width = 2
                        Dim sg, sg2 As PointF

                        ' The drag start and end are normalised so sg is the top-left and sg2 the
                        ' bottom-right corner. This keeps the width and height passed to
                        ' DrawRectangle from going negative when dragging up or left.
                        sg = CType(gStartPT, Drawing.PointF)
                        sg2 = CType(gEndPT, Drawing.PointF)
                        If sg.X > sg2.X Then
                            temp = sg2
                            sg2.X = sg.X
                            sg.X = temp.X
                        End If
                        If sg.Y > sg2.Y Then
                            temp = sg2
                            sg2.Y = sg.Y
                            sg.Y = temp.Y
                        End If

                        GR.DrawRectangle(PP, (sg.X), (sg.Y), sg2.X - sg.X, sg2.Y - sg.Y)
                        gc = True
                    End If
                End If

                .Width /= PrintRat
                .Height /= PrintRat
            End With

        Catch ex As Exception
            ' The caption shown in debug mode is fixed text.
            LogException(ex, "", "")
            If DebugMode = True Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "PaintVertScreen")
        Finally
            ' ForceUsingGraphical is reset after every paint, including one that failed.
            If ForceUsingGraphical Then ForceUsingGraphical = False
            If ShowTimeSpan Then
                Dim Interval As String = ""

                ' The elapsed interval is measured only on every tenth paint; the other paints
                ' show 0 in the title bar.
                If countLoop Mod 10 = 0 Then
                    GetInterval("", curTime, Interval)
                Else
                    Interval = 0
                End If
                Me.Text = Interval
            End If
        End Try
        PaintTCFlag = False

    End Sub
    ''' <summary>
    ''' Draws the ellipse of the record whose key is pntrstr(n), centred at that record's offset
    ''' from (XOff2, YOff2), with distances scaled by dblScale. It draws on BufGR, so it must run
    ''' after PaintTravelingCylinder has set that field.
    ''' </summary>
    Public Sub DrawEllipses(ByVal EllipsePen As Pen, pntrstr() As String, ByVal n As Integer, XOff2 As Single, YOff2 As Single, dblScale As Double)
        Dim Xf(,) As Single = Nothing
        ' Nothing is drawn unless TCIncludeTRUE is set.
        If Not MyGraphs.TCIncludeTRUE Then Exit Sub
        ' CalculateEllipseForTC fills Xf from the record's major axis, minor axis and RotMaj. Row
        ' 1 of Xf is read as x and row 0 as y below.
        CalculateEllipseForTC(TC_DistRecs(pntrstr(n)).Info.MajorAxis, TC_DistRecs(pntrstr(n)).Info.MinorAxis, TC_DistRecs(pntrstr(n)).Info.RotMaj, 24, Xf)
        ' One polygon point per column of Xf.
        Dim pts(Xf.GetUpperBound(1)) As PointF
        Dim xOff, yOff As Single
        ' High-side orientation uses the record's lr/ud offsets, and the north references use
        ' LR_NorthRef/UD_NorthRef. Up is subtracted because screen y grows downward. Example:
        ' XOff2 = 400, lr = 2, dblScale = 10 gives xOff = 420.
        If MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.HighSide Then
            xOff = XOff2 + TC_DistRecs(pntrstr(n)).Info.lr * dblScale
            yOff = YOff2 - TC_DistRecs(pntrstr(n)).Info.ud * dblScale

        Else
            xOff = XOff2 + TC_DistRecs(pntrstr(n)).Info.LR_NorthRef * dblScale
            yOff = YOff2 - TC_DistRecs(pntrstr(n)).Info.UD_NorthRef * dblScale
        End If
        Dim aX, ay As Double
        Dim rotangel As Double
        ' Rot_NorthRef is in degrees and is converted to radians for Math.Cos/Math.Sin.
        rotangel = TC_DistRecs(pntrstr(n)).Info.Rot_NorthRef * (Math.PI / 180)

        For i As Integer = 0 To pts.GetUpperBound(0)
            aX = Xf(1, i)
            ay = Xf(0, i)
            Dim ex, ey As Double
            If MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.HighSide Then
                ex = aX
                ey = ay
            Else
                ' A standard 2-D rotation, used only for the north references. Example: at 90°,
                ' the point (1, 0) becomes (0, 1).
                ex = aX * Math.Cos(rotangel) - ay * Math.Sin(rotangel)
                ey = ay * Math.Cos(rotangel) + aX * Math.Sin(rotangel)

            End If
            ' Ellipse points are scaled by the same dblScale as the centre offset, so size and
            ' position stay consistent.
            pts(i) = New PointF((xOff + ex * dblScale), (yOff + ey * dblScale))

        Next
        ' DrawPolygon closes the shape, joining the last point back to the first.
        BufGR.DrawPolygon(EllipsePen, pts)
    End Sub

End Class
