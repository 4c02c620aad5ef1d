' Computes proximity between the current station and nearby curves, and draws it as a polar plot
' on the form. ProcessCalculateProximity checks the load and update flags and clamps the station
' index. It then hands the current point to the Proximity scan and intersect routines. Finally it
' copies the True, Normal and TVD distance records into tblProximity and invalidates picProximity.
' The paint handler then redraws rings, crosshairs, orientation arrows and one marker per record
' from those same arrays, scaled by MaxScale. The scale, curve-selection and distance controls
' change shared fields such as MaxScale, maxDistProximity and blnForceUpdateProximity, and then
' trigger recalculation or rendering.
Imports HawkEye.TrueVision3D_Stuffs.TVGlobalsForForm3D
Imports HawkEye.GeneralModule
Imports DxVBLibA

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the "tblLadderPlot" table that grdSeperationFactor_CellClick reads by row index, using
    ''' its MD, CurveID and Criticality columns.
    ''' </summary>
    Public DatasetSeparationFactor As DataSet


#Region "Proximity Variables"

    Public WithEvents tblLadderPlot As DataTable
    ''' <summary>
    ''' Cleared and refilled on each forced proximity update; columns 0 to 9 are filled by position
    ''' in ProcessCalculateProximity.
    ''' </summary>
    Friend WithEvents tblProximity As DataTable
    Friend WithEvents Criticality As DataColumn
    ''' <summary>
    ''' Receives the ruleset message for the criticality of the clicked separation-factor row, and
    ''' is blanked when the reference curve changes.
    ''' </summary>
    Public WithEvents lblMessageForCriticality As TextBox
    ''' <summary>
    ''' Read while painting: a numeric value sets the toolface arrow angle, while "n/a" or
    ''' non-numeric text falls back to LastValidTF.
    ''' </summary>
    Friend WithEvents txtToolFace2 As Label
    ''' <summary>
    ''' DrawProximityPlot rewrites the headers of columns 5 and 6 on every paint, to UD/LR or NS/EW,
    ''' to match the plot's reference frame.
    ''' </summary>
    Private Property gridProximity As DataGridView

#End Region

#Region "Proximity Process Code"
    ''' <summary>
    ''' Return Nothing in a Boolean function yields False, so each early exit below reports False,
    ''' the same as the explicit Return False. True is returned only after the table has been
    ''' rebuilt or the plot invalidated.
    ''' </summary>
    Private Function ProcessCalculateProximity() As Boolean
        If blnForm3DLoading Then
            Return Nothing
        End If


        If Not blnCalculateProximity And Not blnForceUpdateProximity Then Return Nothing

        Dim strCurveName As String
        Dim strTimeName As String

        Dim intProximityType As Integer


        ' Only a forced update gets past this point. When proximity is enabled but not forced, the
        ' method returns False, so everything below runs with blnForceUpdateProximity set.
        If blnForceUpdateProximity Then
            strTimeName = "Test"
        Else
            Return False
        End If
        intProximityType = 2

        Dim intcurveIndexToIncludeInAnalysis As Integer = 0

        Dim intCurveToInclude As Integer 'proposal or projection
        ' Only the work curve or the proposal curve can be analysed. Any other current curve ends
        ' the calculation.
        If indexCurrentCurve = indexWorkCurve Then
            intCurveToInclude = indexWorkCurve
        ElseIf indexCurrentCurve = indexProposalCurve Then
            intCurveToInclude = indexProposalCurve
        Else
            Return Nothing
        End If


        ' CurXSurveys is looked up here by the curve index converted to a string key. A missing
        ' key exits before Count is read.
        If Not GeneralModule.CurXSurveys.IsContain(CStr(intCurveToInclude)) Then Return Nothing

        Dim intTotalSurveys As Integer = CurXSurveys(CStr(intCurveToInclude)).XSurvey.Count

        Dim intCurrentStationIndex As Integer
        ' Clamps the station into range. For example, with 10 surveys an index of 12 becomes 9 and
        ' an index of -1 becomes 0. A curve with no surveys exits.
        If intTotalSurveys > 0 Then
            If indexCurrentStation < 0 Then
                intCurrentStationIndex = 0
            ElseIf indexCurrentStation > intTotalSurveys - 1 Then
                intCurrentStationIndex = intTotalSurveys - 1
            Else
                intCurrentStationIndex = indexCurrentStation
            End If
        Else
            Return Nothing
        End If
        Dim intStartMDStationIndex As Integer = 0
        Dim intCurveIDStartIndex As Integer = 0
        Dim intCurveIDEndIndex As Integer = 0

        strCurveName = "TVD"


        ' Below the MagnetictoHighSide inclination the station orientation is passed as zero,
        ' which matches the plot switching to a North reference for near-vertical points.
        If curPoint.Inc < MagnetictoHighSide Then
            GeneralModule.WorkWithProximityStation(0, 0)
        Else
            GeneralModule.WorkWithProximityStation(curPoint.Inc, curPoint.Azm)
        End If


        If blnCalculateProximity = True Then
            If blnTrueProximity = True Then

                ' Builds the scan origin with x = EW, y = vertical and z = NS. Non-projection
                ' surveys have the curve's Subsea value subtracted from TVD, while projections use
                ' TVD as it stands.
                Dim AStart As D3DVECTOR
                Dim MyPoint As InfoStation = curPoint

                AStart.x = MyPoint.EW


                If CurPoint.Surv.SurveyType = "PROJECTION" Then
                    AStart.y = MyPoint.TVD
                Else
                    AStart.y = MyPoint.TVD - CurXSurveys(CStr(intCurveToInclude)).Subsea
                End If

                AStart.z = MyPoint.NS

                Dim intCurveIndex As Integer
                Dim intCurveSide As Single
                Proximity.ScanLeastDistances(False, intProximityType, intCurveSide, AStart, intCurveIndex, intCurveToInclude, intCurrentStationIndex, intcurveIndexToIncludeInAnalysis, CurPoint.MD, 0)
            End If
        End If

        ' The critical-point scan runs only while the RICHINFO panel is visible.
        If RICHINFO.Visible Then
            Proximity.scanCriticaPoints()
        End If

        If blnCalculateProximity = True Then
            If blnNormalproximity = True Then
                ' ShowIntersect runs once for each enabled mode, and the last argument selects
                ' "Normal" or "TVD" handling.
                Proximity.ShowIntersect(intStartMDStationIndex, intCurveToInclude, intCurrentStationIndex, intCurveIDStartIndex, intCurveIDEndIndex, Proximity.MaxScale, "Normal")
            End If
        End If

        If blnCalculateProximity = True Then
            If blnTVDproximity Then
                Proximity.ShowIntersect(intStartMDStationIndex, intCurveToInclude, intCurrentStationIndex, intCurveIDStartIndex, intCurveIDEndIndex, Proximity.MaxScale, "TVD")
            End If
        End If

        If blnForceUpdateProximity Then
            ' The table is emptied first so that it shows only the latest scan.
            tblProximity.Rows.Clear()

            ' With no record arrays at all, the plot is still repainted and the method returns
            ' True, leaving the table empty.
            If (Proximity.NormalDistRecs Is Nothing) And (Proximity.TVDDistRecs Is Nothing) And (Proximity.TrueDistRecs Is Nothing) Then

                picProximity.Invalidate()
                Return True
            End If

            Dim row As DataRow

            ' Each record pointing at curve 0 is skipped. Columns hold distance, kind, negated ud
            ' and lr, target name, target MD, colour, and the record's index in its array. Values
            ' are rounded to 2 places, so 12.3456 becomes 12.35.
            If (Proximity.TrueDistRecs IsNot Nothing) And blnTrueProximity Then
                For i As Integer = 0 To Proximity.TrueDistRecs.GetLength(0) - 1
                    If Proximity.TrueDistRecs(i).Info.ToCurve = 0 Then Continue For
                    row = tblProximity.NewRow

                    With Proximity.TrueDistRecs(i).Info
                        row(0) = Math.Round(.distance, 2)
                        row(1) = "True"
                        row(2) = Math.Round(-.ud, 2)
                        row(3) = Math.Round(-.lr, 2)
                        row(4) = Proximity.TrueDistRecs(i).ToName
                        row(5) = Math.Round(.MDTo, 2)
                        row(6) = .intColor
                        row(7) = i

                        ' The angle is written back into the record as well as into the row, so
                        ' later readers of TrueDistRecs see it.
                        Proximity.TrueDistRecs(i).Info.Angle = GetAngleFrom2Vectors(Proximity.TrueDistRecs(i).Info)
                        row(8) = Proximity.TrueDistRecs(i).Info.Angle

                        row(9) = Proximity.TrueDistRecs(i).Info.SP


                        tblProximity.Rows.Add(row)
                    End With
                Next i
            End If


            ' Normal rows fill columns 0 to 8. Column 9 (SP) is set only for True rows.
            If (Proximity.NormalDistRecs IsNot Nothing) And blnNormalproximity Then
                For i As Integer = 0 To Proximity.NormalDistRecs.GetLength(0) - 1
                    If Proximity.NormalDistRecs(i).Info.ToCurve = 0 Then Continue For
                    row = tblProximity.NewRow

                    With Proximity.NormalDistRecs(i).Info
                        row(0) = Math.Round(.distance, 2)
                        row(1) = "Normal"
                        row(2) = Math.Round(-.ud, 2)
                        row(3) = Math.Round(-.lr, 2)
                        row(4) = Proximity.NormalDistRecs(i).ToName
                        row(5) = Math.Round(.MDTo, 2)
                        row(6) = .intColor
                        row(7) = i

                        Proximity.NormalDistRecs(i).Info.Angle = GetAngleFrom2Vectors(Proximity.NormalDistRecs(i).Info)
                        row(8) = Proximity.NormalDistRecs(i).Info.Angle
                        tblProximity.Rows.Add(row)
                    End With
                Next i
            End If


            ' TVD rows fill only columns 0 to 7, with no angle and no SP.
            If (Proximity.TVDDistRecs IsNot Nothing) And blnTVDproximity Then
                For i As Integer = 0 To Proximity.TVDDistRecs.GetLength(0) - 1
                    If Proximity.TVDDistRecs(i).Info.ToCurve = 0 Then Continue For
                    row = tblProximity.NewRow

                    With Proximity.TVDDistRecs(i).Info
                        row(0) = Math.Round(.distance, 2)
                        row(1) = "TVD"
                        row(2) = Math.Round(-.ud, 2)
                        row(3) = Math.Round(-.lr, 2)
                        row(4) = Proximity.TVDDistRecs(i).ToName
                        row(5) = Math.Round(.MDTo, 2)
                        row(6) = .intColor
                        row(7) = i

                        tblProximity.Rows.Add(row)
                    End With
                Next i
            End If
            ' Invalidating raises the paint path, which redraws the markers from the same record
            ' arrays.
            picProximity.Invalidate()


        End If


        Return True

    End Function

    ''' <summary>
    ''' The whole drawing runs inside Try. Any exception is logged and ends the paint early, and the
    ''' message is shown only in DebugMode.
    ''' </summary>
    Private Sub DrawProximityPlot(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim CProxy As Single
        Dim DR As Single
        Dim FF1 As Single
        Dim FF2 As Single
        Dim CW As Single
        Dim CH As Single


        Dim I As Integer
        I = 0

        Try
            Dim c1 As System.Windows.Forms.PictureBox
            c1 = DirectCast(sender, System.Windows.Forms.PictureBox)

            Dim myPen As System.Drawing.Pen
            myPen = New System.Drawing.Pen(System.Drawing.Color.Red, 20)

            Dim posX As Single = 0

            ' The view extends 20% past MaxScale. For example, MaxScale 50 gives UserScale1 60,
            ' and a non-positive result falls back to 25.
            UserScale1 = CSng(MaxScale + MaxScale * 0.2)

            If UserScale1 <= 0 Then UserScale1 = 25


            'Find the middle of the screen, the Cross Hairs go here
            CW = c1.Width / 2
            CH = c1.Height / 2

            ' Pixels per distance unit, chosen so that half the box height spans UserScale1. A
            ' 300-pixel-high box with UserScale1 60 gives 300 / 120 = 2.5.
            Dim ConversionFactor As Single = c1.Height / (2 * UserScale1)


            ' Rings are drawn only for UserScale1 of 5 or more. Each ring is inset by a further
            ' FF1 = UserScale1/6 units. With width 300 and factor 2.5, FF1 is 25 px and the insets
            ' are 25, 50 and so on up to 150, at which point the ring's diameter reaches zero.
            ' Width is used for both dimensions, so every ring is a circle, and the outermost ring
            ' (radius 5/6 of UserScale1, which equals MaxScale) is drawn 2 px thick.
            If UserScale1 >= 5 Then
                myPen.Color = System.Drawing.Color.Black
                myPen.Width = 1


                Dim iPen As Integer
                FF1 = UserScale1 / 6 * ConversionFactor
                iPen = 1
                Do Until iPen * FF1 > CW
                    If (iPen = 1) Then
                        myPen.Width = 2
                    Else
                        myPen.Width = 1
                    End If
                    e.Graphics.DrawEllipse(myPen, iPen * FF1, iPen * FF1, c1.Width - 2 * (iPen * FF1), c1.Width - 2 * (iPen * FF1))
                    iPen = iPen + 1
                Loop

            End If

            Dim drawFont As New Drawing.Font("Arial", 10, Drawing.FontStyle.Bold)


            ' The current MaxScale is printed at the lower left, raised by Projcurv2 from the
            ' bottom edge.
            e.Graphics.DrawString("Scale=" & MaxScale, drawFont, System.Drawing.Brushes.Black, 2, _
            (picProximity.Height - Projcurv2))




            Dim textSize As SizeF
            Dim textString As String
            Dim textBrush As System.Drawing.Brush

            ' Chooses the reference frame. Without a proximity calculation it uses high side, with
            ' UD/LR headers, a black arrow at 0 and, for non-Field viewers, a toolface arrow.
            If blnCalculateProximity = False Then
                textString = "High Side"
                textBrush = System.Drawing.Brushes.Black
                gridProximity.Columns(5).HeaderText = "UD"
                gridProximity.Columns(6).HeaderText = "LR"


                NorthArrow(e, 0, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Black)

                If intViewer <> TypeUsage.Field Then
                    ' The toolface arrow points at 360 minus the toolface, so 30 is drawn at 330.
                    ' It is blue while the activity is "Drilling" and red otherwise, and falls
                    ' back to a blue LastValidTF arrow when the text is "n/a" or not numeric.
                    If txtToolFace2.Text <> "n/a" AndAlso IsNumeric(txtToolFace2.Text) Then

                        If txtActivity2.Text = "Drilling" Then
                            NorthArrow(e, 360 - CDbl(txtToolFace2.Text), UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Blue)

                        Else
                            NorthArrow(e, 360 - CDbl(txtToolFace2.Text), UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Red)

                        End If

                    Else
                        NorthArrow(e, 360 - LastValidTF, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Blue)
                    End If
                End If


            Else   'Proximity is Calculated
                ' At or below the MagnetictoHighSide inclination the plot is framed to North, with
                ' red title text and NS/EW grid headers.
                If (curPoint.Inc <= MagnetictoHighSide) Then
                    textString = "North"
                    textBrush = System.Drawing.Brushes.Red
                    gridProximity.Columns(5).HeaderText = "NS"
                    gridProximity.Columns(6).HeaderText = "EW"


                    If intViewer = TypeUsage.Field Then
                        NorthArrow(e, 0, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Red)


                    ElseIf txtToolFace2.Text <> "n/a" AndAlso IsNumeric(txtToolFace2.Text) Then

                        If txtActivity2.Text = "Drilling" Then
                            NorthArrow(e, 360 - CDbl(txtToolFace2.Text), UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Blue)

                        Else
                            NorthArrow(e, 360 - CDbl(txtToolFace2.Text), UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Red)

                        End If

                    Else
                        NorthArrow(e, 360 - LastValidTF, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Blue)
                    End If


                Else

                    textString = "High Side"
                    textBrush = System.Drawing.Brushes.Black
                    gridProximity.Columns(5).HeaderText = "UD"
                    gridProximity.Columns(6).HeaderText = "LR"

                    If intViewer = TypeUsage.Field Then
                        ' Field viewers in the high-side frame get an azimuth arrow only when Azm
                        ' is positive.
                        If curPoint.Azm > 0 Then NorthArrow(e, curPoint.Azm, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Red)
                    ElseIf txtToolFace2.Text <> "n/a" AndAlso IsNumeric(txtToolFace2.Text) Then

                        If txtActivity2.Text = "Drilling" Then
                            NorthArrow(e, 360 - CDbl(txtToolFace2.Text), UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Blue)

                        Else
                            NorthArrow(e, 360 - CDbl(txtToolFace2.Text), UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Red)

                        End If

                    Else
                        NorthArrow(e, 360 - LastValidTF, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Blue)
                    End If

                    NorthArrow(e, 0, UserScale1 * ConversionFactor, CW, CH, System.Drawing.Color.Black)
                End If

            End If




            'need to center text based on width
            'Here Calculate the size of the drawn text
            textSize = e.Graphics.MeasureString(textString, drawFont)
            Dim drawWidth As Single = textSize.Width
            Dim drawHeight As Single = textSize.Height

            'align center
            Dim posX3 As Single = CW - drawWidth / 2
            ' The title is centred horizontally and centred vertically within the top band of
            ' height FF1, above the outer ring.
            Dim posY3 As Single = (FF1 - drawHeight) / 2

            e.Graphics.DrawString(textString, drawFont, textBrush, posX3, posY3)

            'draw interval marks
            FF1 = UserScale1 / 6 * ConversionFactor
            ' The label font size follows the ring step, so a 25 px step gives a 10-point font.
            Dim ReF As Single = FF1 / 2.5
            Dim drawFont1 As New Drawing.Font("Arial", ReF, Drawing.FontStyle.Bold)
            textBrush = System.Drawing.Brushes.DarkBlue
            If UserScale1 >= 5 Then

                Dim iPen As Integer
                iPen = 1
                Do Until iPen * FF1 > CW
                    ' Labels sit on every other ring step (1, 3, 5) to the right of centre. One
                    ' step equals UserScale1/6 = MaxScale/5 units, so with MaxScale 50 the labels
                    ' read 10, 30 and 50. This match holds only when UserScale1 came from MaxScale
                    ' rather than from the fallback of 25.
                    textString = CStr(MaxScale / 5 * iPen)
                    'Here Calculate the size of the drawn text
                    textSize = e.Graphics.MeasureString(textString, drawFont1)
                    drawWidth = textSize.Width
                    drawHeight = textSize.Height

                    posX3 = CW + (iPen * FF1 - drawWidth / 2)
                    posY3 = CH - drawHeight * 0.9
                    e.Graphics.DrawString(textString, drawFont1, textBrush, posX3, posY3)
                    iPen = iPen + 2
                Loop
            End If


            myPen.Color = System.Drawing.Color.Black
            myPen.Color = System.Drawing.Color.Black

            myPen.Width = 2
            myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash

            FF1 = UserScale1 / 6 * ConversionFactor
            ' The dashed crosshair runs from one ring step inside each edge. The vertical line
            ' reuses the width-based endpoints, just as the rings do.
            FF2 = 2 * CW - FF1

            e.Graphics.DrawLine(myPen, FF1, CH, FF2, CH)
            e.Graphics.DrawLine(myPen, CW, FF1, CW, FF2)

            myPen.Width = 3
            myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid


            ' The centre mark has a radius of UserScale1/48 units. With UserScale1 60 and a factor
            ' of 2.5 that is about 3.1 px.
            FF1 = UserScale1 / 48 * ConversionFactor
            e.Graphics.DrawEllipse(myPen, CW - FF1, CH - FF1, FF1 * 2, FF1 * 2)


            Dim drawBrush1 As New SolidBrush(Color.Black)
            Dim drawPen As New Pen(Color.Black, 1)

            ' Markers are circles for True, squares for Normal and triangles for TVD. Position is
            ' CW + lr·factor and CH − ud·factor, so a positive ud plots upward. For example, lr 10
            ' and ud −4 at factor 2.5 about a centre of (150,150) lands at (175,160). Colour comes
            ' from the CurXSurveys entry at the same index as the record, with its LineColor
            ' negated into an ARGB value.
            If Not TrueDistRecs Is Nothing Then
                For I = 0 To TrueDistRecs.GetLength(0) - 1
                    If I > CurXSurveys.Count Then Exit For
                    If Not CurXSurveys Is Nothing Then
                        ' True markers are filtered on a non-empty FromName, whereas Normal and
                        ' TVD markers are filtered on a non-zero ToCurve.
                        If Not TrueDistRecs(I).FromName Is Nothing Then
                            DR = CW + TrueDistRecs(I).Info.lr * ConversionFactor
                            CProxy = CH - TrueDistRecs(I).Info.ud * ConversionFactor
                            drawBrush1.Color = Color.FromArgb(-CurXSurveys(I).LineColor)
                            e.Graphics.FillEllipse(drawBrush1, DR - 4, CProxy - 4, 8, 8)
                            e.Graphics.DrawEllipse(drawPen, DR - 4, CProxy - 4, 8, 8)
                        End If
                    End If
                Next I
            End If

            If Not NormalDistRecs Is Nothing Then
                For I = 0 To NormalDistRecs.GetLength(0) - 1
                    If I > CurXSurveys.Count Then Exit For
                    If Not CurXSurveys Is Nothing Then
                        If NormalDistRecs(I).Info.ToCurve <> 0 Then
                            DR = CW + NormalDistRecs(I).Info.lr * ConversionFactor
                            CProxy = CH - NormalDistRecs(I).Info.ud * ConversionFactor
                            drawBrush1.Color = Color.FromArgb(-CurXSurveys(I).LineColor)
                            e.Graphics.FillRectangle(drawBrush1, DR - 4, CProxy - 4, 8, 8)
                            e.Graphics.DrawRectangle(drawPen, DR - 4, CProxy - 4, 8, 8)
                        End If
                    End If
                Next I
            End If

            If Not TVDDistRecs Is Nothing Then
                For I = 0 To TVDDistRecs.GetLength(0) - 1
                    If I > CurXSurveys.Count Then Exit For
                    If Not CurXSurveys Is Nothing Then
                        If TVDDistRecs(I).Info.ToCurve <> 0 Then
                            DR = CW + TVDDistRecs(I).Info.lr * ConversionFactor
                            CProxy = CH - TVDDistRecs(I).Info.ud * ConversionFactor
                            drawBrush1.Color = Color.FromArgb(-CurXSurveys(I).LineColor)
                            ' Triangle vertices lie 5 px from the centre at 120° spacing, since
                            ' 4.33 ≈ 5·cos 30°, giving an equilateral marker.
                            Dim drawPoints(2) As System.Drawing.PointF
                            drawPoints(0) = New System.Drawing.PointF(DR, CProxy - 5)
                            drawPoints(1) = New System.Drawing.PointF(DR - 4.33, CProxy + 2.5)
                            drawPoints(2) = New System.Drawing.PointF(DR + 4.33, CProxy + 2.5)
                            e.Graphics.FillPolygon(drawBrush1, drawPoints)
                            e.Graphics.DrawPolygon(drawPen, drawPoints)
                        End If
                    End If
                Next I
            End If

            ' The drawing objects created above are disposed here, once every marker has been
            ' drawn.
            drawPen.Dispose()
            drawBrush1.Dispose()
            drawFont1.Dispose()
            drawFont.Dispose()
            myPen.Dispose()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in DrawProximityPlot")
            End If
        End Try

    End Sub

    Private Sub picProximity_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawProximityPlot(sender, e)
    End Sub

    ''' <summary>
    ''' Draws a filled dart plus a shaft from the centre (XC,YC), turned by DR degrees through
    ''' RotateX/RotateY. Lengths are fractions of R. With R 150, the tip is at 125 (5/6), the barbs
    ''' at 112.5 (4.5/6) offset by ±3.5°, the notch at 115 (4.6/6), and the 4 px shaft reaches 120
    ''' (4.8/6).
    ''' </summary>
    Public Sub NorthArrow(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal DR As Double, _
                          ByVal R As Single, ByVal XC As Single, ByVal YC As Single, ByVal pickColor As Color)

        'DR turn from north in degrees
        'R is radius
        'XC and YC is coordinate of center
        Dim N As D3DVECTOR
        Dim NW As D3DVECTOR
        Dim S As D3DVECTOR
        Dim SF As D3DVECTOR
        Dim TR As Double
        Dim RR As Single
        Dim RR1 As Single
        Dim RR2 As Single
        Dim AA As Single

        'DR is turn from up
        TR = DR
        'RR is radius of Arc
        RR = R / 6 * 5
        'RR1 is arrow line length
        RR1 = R / 6 * 4.5
        'arrow width
        RR2 = R / 6 * 4.6
        'arrow width angle
        AA = 3.5


        N.x = CSng(XC - RotateX((RR1) * Math.Sin(AA * DTR), (RR1) * Math.Cos(AA * DTR), TR, 0))
        N.y = CSng(YC - RotateY((RR1) * Math.Sin(AA * DTR), (RR1) * Math.Cos(AA * DTR), TR, 0))
        NW.x = CSng(XC - RotateX(0, RR, TR, 0))
        NW.y = CSng(YC - RotateY(0, RR, TR, 0))
        S.x = CSng(XC - RotateX(((RR1) * Math.Sin(-AA * DTR)), (RR1) * Math.Cos(-AA * DTR), TR, 0))
        S.y = CSng(YC - RotateY(((RR1) * Math.Sin(-AA * DTR)), (RR1) * Math.Cos(-AA * DTR), TR, 0))


        SF.x = CSng(XC - RotateX(0, RR2, TR, 0))
        SF.y = CSng(YC - RotateY(0, RR2, TR, 0))


        Dim myBrush1 As New SolidBrush(pickColor)
        Dim p(3) As Point
        ' Polygon order runs tip, barb, notch, other barb, which gives a concave arrowhead. Points
        ' are converted to whole pixels.
        p(0) = New Point(NW.x, NW.y)
        p(1) = New Point(N.x, N.y)
        p(2) = New Point(SF.x, SF.y)
        p(3) = New Point(S.x, S.y)

        e.Graphics.FillPolygon(myBrush1, p)
        myBrush1.Dispose()


        'draw line to center
        RR = R / 6 * 4.8
        N.x = CSng(XC - RotateX(0, RR, TR, 0))
        N.y = CSng(YC - RotateY(0, RR, TR, 0))
        NW.x = XC
        NW.y = YC


        Dim myPen As New Pen(pickColor, 4)
        e.Graphics.DrawLine(myPen, N.x, N.y, NW.x, NW.y)
        myPen.Dispose()


    End Sub


    ''' <summary>
    ''' Marking the wheel event as handled stops scrolling over the scale combo from changing its
    ''' selection. WinForms supplies HandledMouseEventArgs for MouseWheel.
    ''' </summary>
    Private Sub cmbProxScale_MouseWheel(sender As Object, e As MouseEventArgs)
        Dim eW As HandledMouseEventArgs = e
        eW.Handled = True
    End Sub

    Private Sub RadioButtonScale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If blnForm3DLoading Then Return

        ' Checking one radio button also raises this event for the button being unchecked, and
        ' that call is ignored here. The checked button's Text is taken as the new scale value,
        ' and the update is forced before rendering.
        If sender.Checked = False Then Return

        dblProximityMinDist = sender.Text
        MaxScale = dblProximityMinDist
        blnForceUpdateProximity = True


        RenderTV(0, False)


    End Sub


#End Region

#Region "Proximity Menu initializations"

    ''' <summary>
    ''' Checks and then unchecks chkCalculateProximity, calling ActivateRenderTV before and after
    ''' each change. Any exception ends the sequence silently.
    ''' </summary>
    Public Sub InitTexturing()
        Try
            ActivateRenderTV()
            chkCalculateProximity.Checked = True
            ActivateRenderTV()
            chkCalculateProximity.Checked = False
            ActivateRenderTV()

        Catch
            Exit Sub
        Finally

        End Try
    End Sub

    Private Sub grdSeperationFactor_MouseLeave(sender As Object, e As EventArgs)
        'restore focus to the 3D view

        Picture0.Select()
        Picture0.Focus()

    End Sub

    Private Sub grdSeperationFactor_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Header clicks (row -1) and clicks with no reference curve selected are ignored.
        If e.RowIndex = -1 Then Exit Sub

        Dim ReferencedIndex As Integer = cmbRefCurveForSepFactor.SelectedIndex
        If ReferencedIndex = -1 Then Exit Sub


        Dim datRow As DataRow = DatasetSeparationFactor.Tables("tblLadderPlot").Rows(e.RowIndex)

        ' Combo position 0 maps to CurXSurveys item 1, so the integer lookup is one-based.
        Dim intWell_ID As Integer = CurXSurveys(ReferencedIndex + 1).Well_ID

        ' Navigation happens only when the reference curve is the work curve (type 1) or the
        ' proposal curve (type 2). The clicked row's curve is first made visible, then the view
        ' jumps to the row's MD. The criticality message is updated in every case.
        If intWell_ID = indexWorkCurve OrElse intWell_ID = indexProposalCurve Then
            If intWell_ID = indexWorkCurve Then
                curIndexCurveType = 1
            Else
                curIndexCurveType = 2
            End If
            Dim dblMD = CDbl(datRow("MD"))
            If Not CurXSurveys(CStr(datRow("CurveID"))).CheckBoxCurve.Checked Then
                CurXSurveys(CStr(datRow("CurveID"))).CheckBoxCurve.Checked = True
            End If
            GoToMD(curIndexCurveType, dblMD)

        End If
        Dim Criticality = New clsSeparationRulesets
        Dim lblMessageForSafety = Criticality.GetMessageFromCriticality(CurProject.RulesetName, datRow("Criticality"))
        lblMessageForCriticality.Text = lblMessageForSafety

    End Sub

    ''' <summary>
    ''' Column 0 is painted in the colour held by its own value, negated into ARGB. Setting the text
    ''' and selection colours to the same value hides the text and keeps the swatch unchanged when
    ''' selected.
    ''' </summary>
    Private Sub gridProximity_CellFormatting(sender As System.Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        Select Case e.ColumnIndex
            Case 0
                e.CellStyle.BackColor = System.Drawing.Color.FromArgb(-sender.Rows(e.RowIndex).Cells(0).Value)
                e.CellStyle.ForeColor = e.CellStyle.BackColor
                e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
                e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
        End Select
    End Sub


    ''' <summary>
    ''' Recomputes proximity for the curve chosen in cmbReferencedCurve and mirrors that choice into
    ''' the separation-factor combo. The wait cursor is shown while it runs.
    ''' </summary>
    Public Sub ProcessForcmbReferencedCurve()
        If cmbReferencedCurve.SelectedIndex = -1 Then Exit Sub
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim intWell_ID As Integer = CurXSurveys(cmbReferencedCurve.SelectedIndex + 1).Well_ID

        ProximityCompCurveChanged_Modified(intWell_ID, 0, 5, minCriticality, 0, "", True)

        cmbRefCurveForSepFactor.SelectedIndex = cmbReferencedCurve.SelectedIndex
        Picture0.Select()
        Picture0.Focus()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnCalcProximity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ProcessForcmbReferencedCurve()
    End Sub

    Private Sub cmbReferencedCurve_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Selection changes made while the form or a project node is loading do not trigger a
        ' recalculation.
        If blnForm3DLoading OrElse blnLoadingProjectNode Then
            Exit Sub
        End If
        ProcessForcmbReferencedCurve()
    End Sub

    Private Sub cmbRefCurveForSepFactor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbRefCurveForSepFactor.SelectedIndex = -1 Then Exit Sub
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        lblMessageForCriticality.Text = ""
        ' ComboBox raises SelectedIndexChanged only when the index actually changes, so mirroring
        ' the same index back and forth does not repeat the recalculation.
        cmbReferencedCurve.SelectedIndex = cmbRefCurveForSepFactor.SelectedIndex
        Picture0.Select()
        Picture0.Focus()

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub txtMaxDist_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Non-numeric input keeps focus in the box with its text selected until it is corrected.
        If Not IsNumeric(txtMaxDist.Text) Then
            txtMaxDist.SelectAll()
            txtMaxDist.Focus()

        Else
            ' Values below maxsurveys are raised to it. For example, with maxsurveys 100 an entry
            ' of 40 becomes 100. The accepted value is saved to settings before proximity is
            ' recomputed.
            If CDbl(txtMaxDist.Text) < maxsurveys Then
                txtMaxDist.Text = CStr(maxsurveys)
            End If
            SaveSetting(strAppName, "Form3DSettings", "maxDistProximity", txtMaxDist.Text)
            maxDistProximity = CDbl(txtMaxDist.Text)
            If cmbReferencedCurve.SelectedIndex = -1 Then Return
            Dim intWell_ID As Integer = CurXSurveys(cmbReferencedCurve.SelectedIndex + 1).Well_ID

            ProximityCompCurveChanged_Modified(intWell_ID, 0, 5, minCriticality, 0, "", False)
        End If

    End Sub

    ''' <summary>
    ''' Builds a plane through three points in a space scaled by 0.05 with y negated, so the segment
    ''' ends must be given in those same coordinates. X is at depth TVD, X1 lies 1000 along dblDir
    ''' dropped by 1000·tan(dip), and X2 lies 1000 along dblDir+90 at the same depth. Dip therefore
    ''' tilts only along dblDir. For example, dir 0, dip 0 and TVD 2000 give the horizontal plane y
    ''' = −100. The hit point is returned through vtIntersectResult.
    ''' </summary>
    Private Function CheckIntersection(ByVal dblTVD As Double, ByVal dblDip As Double, ByVal dblDir As Double, ByVal StartLine As D3DVECTOR, _
                                       ByVal EndLine As D3DVECTOR, ByRef vtIntersectResult As D3DVECTOR) As Boolean
        Dim X As D3DVECTOR = Vector(0, -dblTVD * 0.05, 0)
        Dim X1 As D3DVECTOR = Vector(1000 * Math.Cos(dblDir * DTR) * 0.05, -(dblTVD + 1000 * Math.Tan(dblDip * DTR)) * 0.05, -1000 * Math.Sin(dblDir * DTR) * 0.05)

        Dim X2 As D3DVECTOR = Vector(1000 * Math.Cos((dblDir + 90) * DTR) * 0.05, -dblTVD * 0.05, -1000 * Math.Sin((dblDir + 90) * DTR) * 0.05)

        Dim Pln As D3DPLANE = MakePlaneFromPoints(X, X1, X2)

        'Check line intersection with the plane
        Return TV8math.GetPlaneIntersection(vtIntersectResult, StartLine, EndLine, Pln)
    End Function

#End Region


End Class
