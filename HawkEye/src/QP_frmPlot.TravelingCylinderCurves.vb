' Draws the traveling cylinder plot into the form's back buffer BufGR, using the records prepared
' in QP_TC. DrawCurvesForTC walks each comma-separated index list in QP_TC.arrTC and draws the
' matching TC_DistRecs as coloured polylines. Segments inside a bit or second projection take that
' projection's colour, and the routine adds dots, depth labels, separation ellipses and hit-test
' regions in TC_Pt_Regions for mouse-over annotation. DrawCurvesForTrueRecs groups TC_TrueRecs by
' plotted survey within a depth window and overlays them as red dashed lines. Both routines map a
' record's left/right and up/down values to pixels as XOff2 + x*Scale and YOff2 - y*Scale, with
' Scale = spcScale / TCSCALE.
Imports System.Drawing.Drawing2D
Imports System.Math

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

#Disable Warning IDE0044 ' Add readonly modifier
#Enable Warning IDE0044 ' Add readonly modifier

    ''' <summary>
    ''' XOff2 and YOff2 are the pixel centre of the cylinder. spcScale is divided by
    ''' MyGraphs.TCSCALE to get pixels per unit. Each arrTC entry yields one polyline, and one hit
    ''' region is recorded per drawn segment.
    ''' </summary>
    Sub DrawCurvesForTC(ByVal XOff2 As Single, ByVal YOff2 As Single, ByVal spcScale As Double)

        Dim Font_Factor As Single
        Dim Fnt As System.Drawing.Font
        Dim MouseOnCurveNdx As Integer
        Dim TC_DistArr() As String
        Dim I As Integer
        Dim TC_POINTS() As String
        Dim Scale As Double
        Dim FromCurve As Double
        Dim ToCurve As Double
        Dim FromDist As Double
        Dim given_object_color As System.Drawing.Color
        Dim SelDist As Double
        Dim sbar As String
        Dim pointsize As Single
        Dim hADJ As Single
        Dim veADJ As Single
        Dim lbpf As Integer
        Dim ellpint As Integer
        Dim interevalStep As Single
        Dim SecsubLn As Integer
        Dim interevalCnt As Integer
        Dim lbinter As Single
        Dim TC_Pens() As System.Drawing.Pen
        Dim TC_Item_Color() As System.Drawing.Color
        Dim pn_BitProj As Drawing.Pen
        Dim pn_BitProjBrush As Drawing.Pen
        Dim pn_OtherProj As Drawing.Pen
        Dim pn_OtherProjBrush As Drawing.Pen
        Dim BitProjColor As Color
        Dim OtherProjColor As Color
        Dim FromLR As Single
        Dim FromUD As Single
        Dim ToLR As Single
        Dim ToUD As Single
        Dim TC_Angle As Double
        Dim g As System.Drawing.Graphics

        ' VZoomer is form-level state. Once it is 1, the FontScaling expression in
        ' DrawCurvesForTrueRecs resolves to MaxAxisfontsize.
        VZoomer = 1
        Font_Factor = 12 'try to base fonts on the graphic size of the plot pane -- its seems that TCs are the only objectyou can actually zoom on visually
        'so, try changing the font size based on the current visual zoom...
        Fnt = New System.Drawing.Font(QP_QuickPlotComponents.MyGraphs.Fontname, (Font_Factor * 0.8 * QP_QuickPlotComponents.Screen_Printer_Ratio))

        ' Starts at -1 and is incremented before each segment, so the first segment uses slot 0 of
        ' TC_Pt_Regions and the slots stay contiguous across every polyline drawn in this call.
        MouseOnCurveNdx = -1 'resets for move over curve ellipse for annotation

        ' A table with a single record, upper bound 0, is treated the same as no table. The font
        ' is disposed on both early exits.
        If QP_TC.TC_DistRecs Is Nothing Then Fnt.Dispose() : Exit Sub
        If QP_TC.TC_DistRecs.GetUpperBound(0) <= 0 Then Fnt.Dispose() : Exit Sub

        ' For example, spcScale 2 and TCSCALE 4 give Scale 0.5. A record at lr 10, ud 6 with
        ' offsets (100, 200) then lands at pixel (105, 197), because up is subtracted from screen
        ' Y.
        Scale = spcScale / QP_QuickPlotComponents.MyGraphs.TCSCALE 'this half scale allows for circles @1 meter radius, since sizes are set earlier @ 2m
        sbar = ""
        pointsize = 3.0
        hADJ = 4.0
        veADJ = 5.0
        lbpf = 4
        ' The label interval is given in depth units and turned into a point stride by dividing by
        ' 50, with CInt rounding. An interval of 200 labels every 4th point, and 125 rounds to 2.
        ' A non-positive setting keeps the default of 4.
        If QP_QuickPlotComponents.MyGraphs.TCLabelsInterval > 0 Then lbpf = CInt(QP_QuickPlotComponents.MyGraphs.TCLabelsInterval / 50)
        ellpint = 4
        ' The ellipse interval is turned into a point stride the same way. A setting of 100 draws
        ' an ellipse on every 2nd point.
        If QP_QuickPlotComponents.MyGraphs.TCEllipseInterval > 0 Then ellpint = CInt(QP_QuickPlotComponents.MyGraphs.TCEllipseInterval / 50)
        interevalStep = 5.0
        Dim DistSegPen As New Pen(Color.Black, 1.0)
        Dim BitProjColorSegPen As Pen = Nothing
        Dim BitProjColorSegPenBrush As Pen = Nothing
        Dim OtherProjColorSegPen As Pen = Nothing
        Dim OtherProjColorSegPenBrush As Pen = Nothing

        'evaluate Projection markers...
        If QP_TC.StartMD_BitProj <> -99999.99999 Then
            ' -99999.99999 is the "no projection" marker. Stored colours are negated, so the sign
            ' is flipped back before FromArgb. The FromCurve pen is dashed, while this second pen,
            ' used when only ToCurve matches, stays solid.
            BitProjColor = Drawing.Color.FromArgb(-curXProjections(1).LineColor)
            BitProjColorSegPen = New Pen(BitProjColor, 3.0)
            BitProjColorSegPen.DashStyle = Drawing2D.DashStyle.Dash
            BitProjColorSegPenBrush = New Pen(BitProjColor, 3.0)
        End If
        If QP_TC.StartMD_OtherProj <> -99999.99999 Then
            ' The second projection's colour comes from curXProjections at QP_TC.intSecondProj.
            ' Both of its pens are dashed.
            OtherProjColor = Drawing.Color.FromArgb(-curXProjections(QP_TC.intSecondProj).LineColor)
            OtherProjColorSegPen = New Pen(OtherProjColor, 3.0)
            OtherProjColorSegPen.DashStyle = Drawing2D.DashStyle.Dash
            OtherProjColorSegPenBrush = New Pen(OtherProjColor, 3.0)
            OtherProjColorSegPenBrush.DashStyle = Drawing2D.DashStyle.Dash
        End If

        ' Each non-blank arrTC entry is a comma list of TC_DistRecs indices. Stray leading or
        ' trailing commas are trimmed before splitting, so the ends yield no empty items.
        For I = 0 To QP_TC.arrTC.GetUpperBound(0)
            If QP_TC.arrTC(I) Is Nothing Then
                Continue For
            Else
                If QP_TC.arrTC(I).Trim = "" Then
                    Continue For
                End If
            End If

            'get current color
            TC_POINTS = QP_TC.arrTC(I).Trim(","c).Split(","c)

            ' The whole polyline takes its colour from its first record's intColor, stored
            ' negated. given_object_color keeps that base colour, while CurColor changes per
            ' segment to match the pen used.
            Dim CurColor As System.Drawing.Color = System.Drawing.Color.FromArgb(-QP_TC.TC_DistRecs(CInt(TC_POINTS(0))).Info.intColor)
            given_object_color = CurColor

            ' At least two indices are needed to form a segment. A one-point entry draws nothing
            ' and adds no region.
            If TC_POINTS.GetUpperBound(0) > 0 Then
                TC_Pens = New Pen() {New Pen(given_object_color, pointsize)}
                TC_Pens(0).EndCap = LineCap.Round
                TC_Pens(0).StartCap = LineCap.Round

                Dim CircPen As New System.Drawing.Pen(given_object_color, 2.0)
                CircPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot

                ' Segment k joins record k to record k+1, so the last index is reached only as a
                ' "To" point. The final ellipse is handled separately below.
                For SecsubLn = 0 To TC_POINTS.GetUpperBound(0) - 1
                    FromDist = QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.MDFrom
                    FromCurve = QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.Fromcurve
                    ToCurve = QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.ToCurve

                    ' HighSide orientation uses the lr/ud offsets, and any other setting uses the
                    ' north-referenced pair. Only the orientation setting decides which pair is
                    ' plotted.
                    If QP_QuickPlotComponents.MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.HighSide Then
                        FromLR = CSng(XOff2 + QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.lr * Scale)
                        FromUD = CSng(YOff2 - QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.ud * Scale)

                        ToLR = CSng(XOff2 + QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn + 1))).Info.lr * Scale)
                        ToUD = CSng(YOff2 - QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn + 1))).Info.ud * Scale)
                    Else
                        FromLR = CSng(XOff2 + QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.LR_NorthRef * Scale)
                        FromUD = CSng(YOff2 - QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.UD_NorthRef * Scale)

                        ToLR = CSng(XOff2 + QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn + 1))).Info.LR_NorthRef * Scale)
                        ToUD = CSng(YOff2 - QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn + 1))).Info.UD_NorthRef * Scale)
                    End If

                    'distance line segment
                    MouseOnCurveNdx = MouseOnCurveNdx + 1
                    ' The region array grows in blocks of 1000 slots, kept with Preserve, instead
                    ' of once per segment.
                    If MouseOnCurveNdx > TC_Pt_Regions.GetUpperBound(0) Then ReDim Preserve TC_Pt_Regions(TC_Pt_Regions.GetUpperBound(0) + 1000)
                    g = BufGR
                    BufGR.SmoothingMode = DrawQuality
                    ' This HighQuality assignment replaces the DrawQuality value set on the line
                    ' before.
                    BufGR.SmoothingMode = SmoothingMode.HighQuality
                    BufGR.CompositingQuality = CompositingQuality.HighQuality
                    BufGR.InterpolationMode = InterpolationMode.HighQualityBilinear
                    BufGR.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

                    ' The pen is chosen by where the segment's start depth FromDist falls. Before
                    ' the first projection start, the base pen is used. Inside a projection range,
                    ' a segment whose FromCurve or ToCurve equals indexCurrentCurve gets that
                    ' projection's colour. Other segments keep the base pen.
                    If QP_TC.StartMD_BitProj <> -99999.99999 Then 'there is a bit projection
                        If QP_TC.StartMD_OtherProj = -99999.99999 Then 'there is only a bit projection
                            'check if in bit proj first
                            If FromDist < QP_TC.StartMD_BitProj Then
                                BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                                CurColor = given_object_color
                            Else
                                If FromCurve = indexCurrentCurve Then
                                    BufGR.DrawLine(BitProjColorSegPen, FromLR, FromUD, ToLR, ToUD)
                                    CurColor = BitProjColor

                                ElseIf ToCurve = indexCurrentCurve Then
                                    BufGR.DrawLine(BitProjColorSegPenBrush, FromLR, FromUD, ToLR, ToUD)
                                    CurColor = BitProjColor
                                Else
                                    BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                                    CurColor = given_object_color
                                End If
                            End If
                        Else 'there is a bit and a second projection
                            ' The bit range is [StartMD_BitProj, StartMD_OtherProj). If the second
                            ' start is not above the bit start, that range is empty and deeper
                            ' segments go straight to the second-projection branch.
                            If FromDist < QP_TC.StartMD_BitProj Then
                                BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                                CurColor = given_object_color
                            ElseIf FromDist < QP_TC.StartMD_OtherProj Then 'in bit proj
                                If FromCurve = indexCurrentCurve Then
                                    BufGR.DrawLine(BitProjColorSegPen, FromLR, FromUD, ToLR, ToUD)
                                    CurColor = BitProjColor

                                ElseIf ToCurve = indexCurrentCurve Then
                                    BufGR.DrawLine(BitProjColorSegPenBrush, FromLR, FromUD, ToLR, ToUD)
                                    CurColor = BitProjColor
                                Else
                                    BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                                    CurColor = given_object_color
                                End If
                            Else 'in other proj
                                If FromCurve = indexCurrentCurve Then
                                    BufGR.DrawLine(OtherProjColorSegPen, FromLR, FromUD, ToLR, ToUD)
                                    CurColor = OtherProjColor

                                ElseIf ToCurve = indexCurrentCurve Then
                                    BufGR.DrawLine(OtherProjColorSegPenBrush, FromLR, FromUD, ToLR, ToUD)
                                    CurColor = OtherProjColor
                                Else
                                    BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                                    CurColor = given_object_color
                                End If
                            End If
                        End If
                    ElseIf QP_TC.StartMD_OtherProj <> -99999.99999 Then 'no bit but a second projection
                        ' With only a second projection, every segment at or past
                        ' StartMD_OtherProj is checked against indexCurrentCurve, using the same
                        ' FromCurve-then-ToCurve order.
                        If FromDist < QP_TC.StartMD_OtherProj Then
                            BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                            CurColor = given_object_color
                        Else
                            If FromCurve = indexCurrentCurve Then
                                BufGR.DrawLine(OtherProjColorSegPen, FromLR, FromUD, ToLR, ToUD)
                                CurColor = OtherProjColor

                            ElseIf ToCurve = indexCurrentCurve Then
                                BufGR.DrawLine(OtherProjColorSegPenBrush, FromLR, FromUD, ToLR, ToUD)
                                CurColor = OtherProjColor
                            Else
                                BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                                CurColor = given_object_color
                            End If
                        End If
                    Else 'no bit or second projection
                        BufGR.DrawLine(TC_Pens(0), FromLR, FromUD, ToLR, ToUD)
                        CurColor = given_object_color
                    End If

                    ' Segments whose ToCurve is the work or proposal curve get no separation
                    ' ellipses. The empty Then branch makes only the Else side do any work.
                    If QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.ToCurve = indexWorkCurve OrElse QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.ToCurve = indexProposalCurve Then
                    Else
                        ' For example, with ellpint 4, ellipses are drawn at points 0, 4, 8 and so
                        ' on.
                        If (SecsubLn Mod ellpint) = 0 Then
                            DrawEllipses(CircPen, TC_POINTS, SecsubLn, XOff2, YOff2, Scale)
                        End If
                        ' The last segment also draws the ellipse for its end point, index
                        ' SecsubLn + 1, so the polyline's final station is always ringed.
                        If SecsubLn = TC_POINTS.GetUpperBound(0) - 1 Then
                            DrawEllipses(CircPen, TC_POINTS, SecsubLn + 1, XOff2, YOff2, Scale)
                        End If
                    End If

                    ' Labelled points get an 8-pixel dot plus a depth label, and other points get
                    ' a 6-pixel dot. Either way, the dot's square becomes the segment's hit
                    ' region, and LDIndx keeps the record index as text.
                    If (SecsubLn Mod lbpf) = 0 Then 'place the text
                        If QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.TypeDist <> "Crossing" Then
                            ' Crossing records are skipped here because the Crossing block below
                            ' draws their own dot and label.
                            Dim arowLB2 As New System.Drawing.RectangleF(FromLR - hADJ, FromUD - hADJ, hADJ * 2, hADJ * 2)
                            If TC_Pt_Regions(MouseOnCurveNdx) Is Nothing Then TC_Pt_Regions(MouseOnCurveNdx) = New QP_clsPTRegion
                            TC_Pt_Regions(MouseOnCurveNdx).LDIndx = TC_POINTS(SecsubLn)
                            TC_Pt_Regions(MouseOnCurveNdx).LabelRegion = New Region(arowLB2)

                            Using ptBrush As New SolidBrush(CurColor)
                                BufGR.FillEllipse(ptBrush, FromLR - hADJ, FromUD - hADJ, hADJ * 2, hADJ * 2)
                            End Using

                            ' The Atan2 angle of the segment on screen is divided by Form3D.DTR
                            ' and passed to DrawTextROT, so the label runs along the segment.
                            TC_Angle = Atan2((ToUD - FromUD), (ToLR - FromLR)) / Form3D.DTR

                            Using lbBrush As New SolidBrush(CurColor)
                                ' Format with "#" gives the start depth with no decimals. The text
                                ' starts 6 pixels right of the dot's centre.
                                DrawTextROT(BufGR, Format(QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.MDFrom, "#"), Fnt.Name, Fnt.Size, FontStyle.Regular, CDbl(FromLR + 6), CDbl(FromUD), TC_Angle, lbBrush)
                            End Using
                        End If
                    Else
                        Dim arowUR As New System.Drawing.RectangleF(FromLR - pointsize, FromUD - pointsize, pointsize * 2, pointsize * 2)
                        If TC_Pt_Regions(MouseOnCurveNdx) Is Nothing Then TC_Pt_Regions(MouseOnCurveNdx) = New QP_clsPTRegion
                        TC_Pt_Regions(MouseOnCurveNdx).LDIndx = TC_POINTS(SecsubLn)
                        TC_Pt_Regions(MouseOnCurveNdx).LabelRegion = New Region(arowUR)

                        Using smBrush As New SolidBrush(CurColor)
                            BufGR.FillEllipse(smBrush, FromLR - pointsize, FromUD - pointsize, pointsize * 2, pointsize * 2)
                        End Using
                    End If
                    'now draw the legend
                    If QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.TypeDist = "Crossing" Then
                        ' A Crossing gets a 10-pixel black dot and a bold label offset 8 pixels.
                        ' It replaces the hit region set above for the same segment slot, because
                        ' MouseOnCurveNdx has not changed.
                        Dim arowSO As New System.Drawing.RectangleF(FromLR - veADJ, FromUD - veADJ, veADJ * 2, veADJ * 2)
                        If TC_Pt_Regions(MouseOnCurveNdx) Is Nothing Then TC_Pt_Regions(MouseOnCurveNdx) = New QP_clsPTRegion
                        TC_Pt_Regions(MouseOnCurveNdx).LDIndx = TC_POINTS(SecsubLn)
                        TC_Pt_Regions(MouseOnCurveNdx).LabelRegion = New Region(arowSO)

                        Using crBrush As New SolidBrush(Color.Black)
                            BufGR.FillEllipse(crBrush, FromLR - veADJ, FromUD - veADJ, veADJ * 2, veADJ * 2)
                        End Using

                        TC_Angle = Atan2((ToUD - FromUD), (ToLR - FromLR)) / Form3D.DTR

                        Using crLbBrush As New SolidBrush(Color.Black)
                            DrawTextROT(BufGR, Format(QP_TC.TC_DistRecs(CInt(TC_POINTS(SecsubLn))).Info.MDFrom, "#"), Fnt.Name, Fnt.Size, FontStyle.Bold, CDbl(FromLR + 8), CDbl(FromUD), TC_Angle, crLbBrush)
                        End Using
                    End If
                    g = Nothing
                Next
                ' Only the per-entry pens are disposed here. A new base pen and a new dotted
                ' ellipse pen are made for each polyline.
                TC_Pens(0).Dispose()
                CircPen.Dispose()
            End If

        Next
        Fnt.Dispose()

    End Sub


    ''' <summary>
    ''' StartMD and EndMD bound which true records are drawn. Points are always placed from lr/ud,
    ''' whatever TCRefOrientation is set to.
    ''' </summary>
    Sub DrawCurvesForTrueRecs(ByVal XOff2 As Single, ByVal YOff2 As Single, ByVal spcScale As Double, ByVal StartMD As Double, ByVal EndMD As Double)


        Dim Fnt As System.Drawing.Font
        Dim Font_Factor As Single
        ' With FontScaling on, the factor is the smaller of VZoomer*MaxAxisfontsize and
        ' MaxAxisfontsize. For example, VZoomer 0.5 with a maximum of 10 gives 5. With FontScaling
        ' off, it is MaxAxisfontsize.
        Font_Factor = CSng(IIf(QP_QuickPlotComponents.MyGraphs.FontScaling, IIf((VZoomer * QP_QuickPlotComponents.MyGraphs.MaxAxisfontsize > QP_QuickPlotComponents.MyGraphs.MaxAxisfontsize), QP_QuickPlotComponents.MyGraphs.MaxAxisfontsize, VZoomer * QP_QuickPlotComponents.MyGraphs.MaxAxisfontsize), QP_QuickPlotComponents.MyGraphs.MaxAxisfontsize)) 'try to base fonts on the graphic size of the plot pane -- its seems that TCs are the only objectyou can actually zoom on visually
        'so, try changing the font size based on the current visual zoom...
        Fnt = New System.Drawing.Font(QP_QuickPlotComponents.MyGraphs.Fontname, (Font_Factor * 0.8 * QP_QuickPlotComponents.Screen_Printer_Ratio))

        ' As in DrawCurvesForTC, a table with only one record counts as empty.
        If QP_TC.TC_TrueRecs Is Nothing Then Exit Sub
        If QP_TC.TC_TrueRecs.GetUpperBound(0) <= 0 Then Exit Sub
        ' Holds one comma list of record indices per plotted survey, with room for up to 1001
        ' survey groups before the trim below.
        Dim arrInterData(1000) As String
        Dim arrSizeNdx As Integer = -1
        Dim TC_DistArr() As String
        Dim I As Integer
        Dim Scale As Double
        Dim FromCurve As Double
        Dim FromDist As Double
        Dim ToCurve As Double
        Dim arLn() As String
        Dim given_object_color As System.Drawing.Color
        Dim SelDist As Double
        Dim sbar As String
        Dim DistSegPen As Pen
        Dim pointsize As Single
        Dim TC_Pens() As System.Drawing.Pen
        Dim TC_Item_Color() As System.Drawing.Color
        ' CurXSurveys is walked from 1 to Count. Only surveys with plotflag set can add a group.
        For I = 1 To CurXSurveys.Count
            If CurXSurveys.Item(I).plotflag Then
                Dim curSurveyID As Integer = CurXSurveys.Item(I).SurveyID
                Dim isDefined As Boolean = False
                Dim QCNdx As String = ""
                For J As Integer = 0 To QP_TC.TC_TrueRecs.GetUpperBound(0)
                    With QP_TC.TC_TrueRecs(J)
                        ' A record belongs to this survey when its ToCurve equals the SurveyID and
                        ' MDFrom lies strictly inside the window widened by 0.01 at each end. With
                        ' StartMD 1000, MDFrom 999.995 is kept.
                        If .Info.ToCurve = curSurveyID AndAlso .Info.MDFrom > StartMD - 0.01 AndAlso .Info.MDFrom < EndMD + 0.01 Then
                            isDefined = True
                            QCNdx = QCNdx & CStr(J) & ","
                        End If
                    End With
                Next
                ' A survey with no matching records adds no entry, so arrInterData holds only
                ' non-empty lists, in survey order.
                If isDefined Then
                    QCNdx = QCNdx.TrimEnd(","c)
                    arrSizeNdx += 1
                    arrInterData(arrSizeNdx) = QCNdx
                End If
            End If
        Next
        ' If no survey matched, arrSizeNdx is -1 and the array becomes empty, so the drawing loop
        ' below does not run.
        ReDim Preserve arrInterData(arrSizeNdx)

        ' This uses the same pixels-per-unit conversion as DrawCurvesForTC, so both overlays line
        ' up on the same cylinder.
        Scale = spcScale / QP_QuickPlotComponents.MyGraphs.TCSCALE 'this half scale allows for circles @1 meter radius, since sizes are set earlier @ 2m
        sbar = ""
        DistSegPen = New Pen(Color.Black, 1.0)

        For I = 0 To arrInterData.GetUpperBound(0)

            'get current color
            TC_DistArr = arrInterData(I).Split(","c)

            Dim CurColor As System.Drawing.Color = Color.Red

            ' A group needs at least two records to draw. Every group is drawn in red whatever its
            ' survey's colour.
            If TC_DistArr.GetUpperBound(0) > 0 Then
                TC_Pens = New Pen() {New Pen(CurColor, 3.0)}
                TC_Pens(0).DashStyle = DashStyle.Dash
                TC_Pens(0).EndCap = LineCap.Round
                TC_Pens(0).StartCap = LineCap.Round

                For SecsubLn As Integer = 0 To TC_DistArr.GetUpperBound(0) - 1
                    With BufGR
                        ' Each segment joins consecutive matching records in table order, which is
                        ' ascending index J, not sorted by depth.
                        BufGR.DrawLine(TC_Pens(0), CSng(XOff2 + QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.lr * Scale), CSng(YOff2 - QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.ud * Scale), CSng(XOff2 + QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn + 1))).Info.lr * Scale), CSng(YOff2 - QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn + 1))).Info.ud * Scale))

                        ' An 8-pixel square centred on the segment's start point, 4 pixels each
                        ' way.
                        Dim arowUR As New System.Drawing.RectangleF((CSng(XOff2 + QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.lr * Scale) - 4), CSng(YOff2 - QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.ud * Scale) - 4, 8, 8)
                        Dim TC_Curve As String = CStr(QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.ToCurve)
                        Dim TC_MD As Double = QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.MDFrom
                        Dim TC_Color As Double = CurXSurveys.Item(TC_Curve).LineColor
                        ' A red dot marks each segment's start point. The group's last record ends
                        ' a line but gets no dot.
                        BufGR.FillEllipse(New SolidBrush(CurColor), CSng(XOff2 + QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.lr * Scale) - 4, CSng(YOff2 - QP_TC.TC_TrueRecs(CInt(TC_DistArr(SecsubLn))).Info.ud * Scale) - 4, 8, 8)
                    End With
                Next
            End If
        Next

        arrSizeNdx = -1

    End Sub

End Class
