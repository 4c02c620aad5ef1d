' Lays out the parts of the printed survey report and handles the report option controls. It draws
' the logo, icons, cover snapshot, ladder plot chart, thick frames and a north-arrow diagram with
' rotated labels. It also saves the report template, zooms the print preview and switches the
' report to another survey curve. The drawing methods paint either onto the PrintPageEventArgs
' graphics they are given or onto the form-level GR surface around the centre CX, CY. MakeArrows
' calls Doarrow, which calls DrawTextROT, and MakeArrows then calls DrawArrowRoot so the hub is
' painted over the arrow tails. Curve, OriginalSurvey, PageNo and the margin and print-area fields
' are shared across these methods.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Math
Imports System.io
Imports Surveys.Survey

Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the template as plain lines in a fixed order: the centred label, a "~L" marker, then
    ''' five True/False flags (landscape, cover page, snapshot, comments, north arrow), the cover
    ''' text, a "~C" marker and one line per ListBox2 item. Any reader must expect exactly this
    ''' order. An empty path writes nothing.
    ''' </summary>
    Private Sub SaveTemplateToFile(ByVal FrmFile As String)
        If FrmFile = "" Then Exit Sub
        Dim swrite As StreamWriter
        'now save 
        With My.Computer.FileSystem
            ' Any existing template is removed, so the file holds only what this call writes.
            If .FileExists(FrmFile) Then .DeleteFile(FrmFile)
            swrite = .OpenTextFileWriter(FrmFile, False)
        End With
        With swrite
            .WriteLine(lblCentered.Text)
            .WriteLine("~L")
            .WriteLine(chkLandScape.Checked.ToString)
            .WriteLine(chkCoverPage.Checked.ToString)
            .WriteLine(chkSnapShot.Checked.ToString)
            .WriteLine(chkComments.Checked.ToString)
            .WriteLine(chkNorthArrow.Checked.ToString)
            ' The "~C" line follows the cover text, so cover text that spans several lines still
            ' ends at a known marker.
            .WriteLine(txtCoverPage.Text)
            .WriteLine("~C")
            For I = 0 To ListBox2.Items.Count - 1
                .WriteLine(ListBox2.Items(I))
            Next
            ' Closing flushes the buffered lines to disk.
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Repaints the preview so that an edit to the centred label text shows up.
    ''' </summary>
    Private Sub lblCentered_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCentered.LostFocus
        RefreshReport()
    End Sub

    Private Sub ProjectSurveys_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProjectSurveys.SelectedIndexChanged
        ' Ignores selection changes raised while the form is still filling its controls.
        If blnLoading Then Exit Sub

        OriginalSurvey.Copy(Curve.XSurvey)
        ' The list text is split at commas and its first field is the key into CurXSurveys, e.g.
        ' "Well A,SURVEY" gives "Well A".
        Dim strName() = ProjectSurveys.SelectedItem.ToString.Split(","c)
        Curve = CurXSurveys(strName(0))

        LT_Viewer.frm3D.CalculateMagneticsForCurve(Curve.SurveyID)
        Call GetHeader(CurXSurveys(strName(0)))
        Call ResetCmbMD()
        INITSURV = 0
        ' IIf passes False for curves of type "SURVEY" and True for every other type.
        Call ProcessInterpolateWithCP(IIf(Curve.SurveyType = "SURVEY", False, True))

        If Curve IsNot Nothing Then
            Curve.XSurvey.Copy(OriginalSurvey)
        Else
            MessageBox.Show("The selected curve does not have any data.")
            Exit Sub
        End If

        'building the report for the first time is always with survey
        radSurveyReport.Checked = True
        If radSurveyReport.Checked Then
            OriginalSurvey.Copy(Curve.XSurvey)
            SurveyReportWithOptions()

        ElseIf radCriticalPoints.Checked Then
            OriginalSurvey.Copy(Curve.XSurvey)
            SurveyReportWithOptions()
        ElseIf radInterpolateSurvey.Checked Then
            ProcessInterpolateReport(True)
        End If
        ' Restarts the preview at the first page of the rebuilt report.
        PageNo = 0
        RefreshReport()

    End Sub
    ''' <summary>
    ''' Refills cmbMD with one entry per survey station, showing the measured depth to two decimals.
    ''' </summary>
    Private Sub ResetCmbMD()
        Dim I As Integer

        cmbMD.Items.Clear()

        For I = 0 To Curve.XSurvey.Count - 1
            cmbMD.Items.Add(Format(Curve.XSurvey(I).MD, "0.00"))
        Next
        ' With the flag cleared, the combo's change handling ignores this programmatic selection.
        ' The flag is set again straight afterwards.
        blnProcessChangecmbMD = False
        cmbMD.SelectedIndex = 0
        blnProcessChangecmbMD = True

    End Sub
    ''' <summary>
    ''' Finds the first station whose measured depth, rounded to two decimals, is at or past the
    ''' given depth. For example, MD 1500.004 rounds to 1500.00, and stations at 1499.50 and 1500.00
    ''' give index 1. If an exception occurs, the message is shown and the function returns 0, the
    ''' Integer default.
    ''' </summary>
    Private Function GETSTARTINDEX(ByVal MD As Double) As Integer
        Try
            Dim MD1 As Double

            MD1 = Round(MD, 2)
            Dim STARTINDEX = 0
            Dim I As Integer
            For I = 0 To Curve.XSurvey.Count - 1
                If Round((Curve.XSurvey(I).MD), 2) >= MD1 Then
                    STARTINDEX = I
                    Exit For
                End If
            Next

            If I = Curve.XSurvey.Count Then STARTINDEX = 0
            GETSTARTINDEX = STARTINDEX
        Catch ex As Exception
            MsgBox(ex.Message & " IN GETSTARTINDEX")
            Exit Function
        End Try
    End Function

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call CreateReport()
        ' Lets pending window messages, such as repaints from CreateReport, run before the modal
        ' dialog opens.
        Application.DoEvents()
        PageSetupDialog1.PageSettings = CurrentPagesettings
        PageSetupDialog1.ShowDialog()

    End Sub
    ''' <summary>
    ''' A left click zooms out by 0.05 and a right click zooms in by 0.05. The zoom is clamped to
    ''' the range 0.1 to 2, so 0.12 zoomed out becomes 0.1 rather than 0.07. Other buttons leave the
    ''' zoom unchanged.
    ''' </summary>
    Private Sub PrintPreviewControl1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PrintPreviewControl1.MouseDown

        With PrintPreviewControl1
            Dim ZoomNo As Double = .Zoom

            Select Case e.Button
                Case Windows.Forms.MouseButtons.Left
                    If ZoomNo - 0.05 < 0.1 Then
                        ZoomNo = 0.1
                    Else
                        ZoomNo = ZoomNo - 0.05
                    End If
                Case Windows.Forms.MouseButtons.Right
                    If ZoomNo + 0.05 > 2 Then
                        ZoomNo = 2
                    Else
                        ZoomNo = ZoomNo + 0.05
                    End If

            End Select
            .Zoom = ZoomNo
        End With

    End Sub
    ''' <summary>
    ''' Scales the logo so that its longer side fits within intSideMax less 10. WidthOfImage returns
    ''' the scaled width plus 20, so the caller can place the next item after the logo. A missing
    ''' file reports width 0 and draws nothing.
    ''' </summary>
    Private Sub DrawTheLogo(ByRef e As PrintPageEventArgs, ByVal X As Integer, ByVal Y As Integer, ByRef WidthOfImage As Single, ByVal intHeader As Integer, ByVal FileName As String, ByVal LeftAlign As Boolean)
        '_____________________________________________________________________
        ' open the selected logo

        If IO.File.Exists(FileName) = False Then
            WidthOfImage = 0
            Exit Sub
        End If

        Dim imgToDraw As Image

        imgToDraw = New Bitmap(FileName)

        Dim W As Integer = imgToDraw.PhysicalDimension.Width
        Dim H As Integer = imgToDraw.PhysicalDimension.Height
        Dim WidthOutput As Integer = 0
        Dim HeightOutput As Integer = 0

        GetScaleImage(intSideMax, W, H, WidthOutput, HeightOutput)

        WidthOfImage = WidthOutput + 20

        Dim YY As Integer = Y
        Dim XX As Integer
        If LeftAlign Then
            XX = X
        Else
            ' When not left-aligned, X is taken as the right edge: a 100-wide logo gives
            ' WidthOfImage 120 and XX = X - 108.
            XX = X - WidthOfImage + 12
        End If
        If intHeader = 0 Then
            YY = Y
        Else
            ' Centres the logo vertically in a header band of height intHeader: a band of 80 and a
            ' logo of 60 give Y + 10.
            YY = CInt(System.Math.Abs(intHeader - HeightOutput) / 2 + Y)
        End If
        ' copy the image on the left margin of the picture at the top of the right edge-20 space
        e.Graphics.DrawImage(imgToDraw, XX, YY, WidthOutput, HeightOutput)
        ' Disposing the bitmap releases the lock GDI+ keeps on the logo file while the bitmap is
        ' alive.
        imgToDraw.Dispose()

    End Sub
    ''' <summary>
    ''' Flags 1 to 4 each pick one bitmap, drawn at 12 by 12. Any other flag leaves imgToDraw as
    ''' Nothing, and nothing is drawn.
    ''' </summary>
    Private Sub DrawTheIcon(ByRef e As PrintPageEventArgs, ByVal X As Integer, ByVal Y As Integer, ByVal intFlag As Integer)
        Dim imgToDraw As Image = Nothing

        Select Case intFlag
            Case 1 ' LITHOSTRATIGRAPHY
                imgToDraw = New Bitmap(My.Resources._32_lith_B_active)
            Case 2
                imgToDraw = New Bitmap(My.Resources._32_casing_active)
            Case 3
                imgToDraw = New Bitmap(LT_Viewer.frm3D.ImgListWinSURV3D.Images(9))
            Case 4
                imgToDraw = New Bitmap(My.Resources._16x16_Edit3DFont)
        End Select
        If imgToDraw Is Nothing Then Exit Sub
        e.Graphics.DrawImage(imgToDraw, X, Y, 12, 12)

    End Sub
    ''' <summary>
    ''' Temporarily moves the proximity chart's legend to the bottom, shows it and hides the
    ''' subheader. The chart is then rendered as a metafile into the printable area. Any exception
    ''' is swallowed so printing carries on, and the Finally block still restores the legend
    ''' visibility and shows the subheader again.
    ''' </summary>
    Sub DrawLadderPlot(ByRef e As PrintPageEventArgs)
        Dim blnLegend As Boolean
        Dim tchartsubtitle As String = ""

        Try
            'Set the printable area 
            Dim PrintArea As New Rectangle(marginLeft + 5, marginTop + 5, intPrintAreaWidth - 10, intPrintAreaHeight - 10)

            With LT_Viewer.frm3D.TChartProximity
                blnLegend = .Legend.Visible
                tchartsubtitle = .SubHeader.Text
                .Legend.Alignment = Steema.TeeChart.LegendAlignments.Bottom
                .Legend.Visible = True
                .SubHeader.Visible = False

            End With

            'Draw the border around the printable area 
            Dim pPen As New Pen(Color.Black, 2)

            e.Graphics.DrawRectangle(pPen, PrintArea)

            'now draw the chart meta file and scale it to fit the printable area 
            Dim ChartEmf As Metafile = LT_Viewer.frm3D.TChartProximity.Chart.Metafile(LT_Viewer.frm3D.TChartProximity.Chart, PrintArea.Width, PrintArea.Height)

            'Draw 
            e.Graphics.DrawImage(ChartEmf, PrintArea, LT_Viewer.frm3D.TChartProximity.Chart.ChartBounds, GraphicsUnit.Pixel)
            ChartEmf.Dispose()
            pPen.Dispose()

        Catch ex As Exception

        Finally
            With LT_Viewer.frm3D.TChartProximity
                .Legend.Visible = blnLegend
                .SubHeader.Visible = True
            End With
        End Try
    End Sub
    ''' <summary>
    ''' Draws the cover page. Without a snapshot, the cover text is centred horizontally 100 units
    ''' above the middle of the print area. With a snapshot, the saved cover bitmap is scaled to the
    ''' print width less 60 and centred below a top band of 105 units. It is then framed in blue 7
    ''' units thick, and the cover text goes at the top.
    ''' </summary>
    Public Sub DrawSnapShot(ByRef e As PrintPageEventArgs)


        Dim b As New SolidBrush(Color.Black)
        Dim X As Integer
        Dim Y As Integer

        If chkSnapShot.Checked = False Then
            Y = CInt(marginTop + intPrintAreaHeight / 2 - 100)
            X = CInt(marginLeft + intPrintAreaWidth / 2)
            CenterMessage(e, txtCoverPage.Text, Y, 24, b, X)
            b = Nothing
        Else
            Dim CoverSnapshotPath As String = ApplicationPath & "\Snapshots\LastCoverSnapshot.bmp"


            Dim imgToDraw As Image

            ' The snapshot file must already exist under the application's Snapshots folder,
            ' because the Bitmap constructor opens it here.
            imgToDraw = New Bitmap(CoverSnapshotPath)

            Dim W As Integer = imgToDraw.PhysicalDimension.Width
            Dim H As Integer = imgToDraw.PhysicalDimension.Height
            Dim WidthOutput As Integer = 0
            Dim HeightOutput As Integer = 0
            Dim XX As Integer
            Dim YY As Integer

            GetScaleImage(intPrintAreaWidth - 50, W, H, WidthOutput, HeightOutput)


            'center the image
            XX = CInt(marginLeft + intPrintAreaWidth / 2 - (WidthOutput) / 2)
            ' Centres the image in the area below the 105-unit band. With marginTop 50, area
            ' height 1000 and image height 400, this gives 50 + 105 + 447.5 - 200 = 402.5, which
            ' CInt rounds to the even value 402.
            YY = CInt(marginTop + 105 + (intPrintAreaHeight - 105) / 2 - (HeightOutput) / 2)


            ' copy the image centered in the printable area
            e.Graphics.DrawImage(imgToDraw, XX, YY, WidthOutput, HeightOutput)
            imgToDraw.Dispose()
            ' The info font name, size and colour are read from the application's registry
            ' settings under "Chart2D", defaulting to Arial, 20 and black. They are read only when
            ' blnShowInfoFlag is set.
            If blnShowInfoFlag Then
                ' load font
                StrInfoFontName = GetSetting(strAppName, "Chart2D", "InfoFontName", "Arial")
                sngInfoFontSize = GetSetting(strAppName, "Chart2D", "InfoFontSize", 20)
                intInfoFontColor = GetSetting(strAppName, "Chart2D", "InfoFontColor", Color.Black.ToArgb)
            End If

            ' The frame lies outside the image rectangle, so it does not cover the picture.
            DrawthickBorder(e, XX, YY, WidthOutput, HeightOutput, Color.Blue, 7, True)
            X = CInt(marginLeft + intPrintAreaWidth / 2)
            Y = marginTop + 5
            CenterMessage(e, txtCoverPage.Text, Y, 10, b, X)
            b = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Builds one path made of the outer rectangle, grown by Thickness, followed by the inner
    ''' rectangle. FillPath's default alternate fill mode then paints only the ring between the two.
    ''' BorderFlag adds thin black outlines on both edges of the ring.
    ''' </summary>
    Public Sub DrawthickBorder(ByRef e As PrintPageEventArgs, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Color As Color, ByVal Thickness As Integer, ByVal BorderFlag As Boolean)
        Dim pts(9) As PointF
        Dim gp As GraphicsPath = New GraphicsPath
        Dim myBrush As SolidBrush

        pts(0).X = X - Thickness
        pts(0).Y = Y - Thickness
        pts(1).X = X + Width + Thickness
        pts(1).Y = pts(0).Y
        pts(2).X = pts(1).X
        pts(2).Y = Y + Height + Thickness
        pts(3).X = pts(0).X
        pts(3).Y = pts(2).Y
        pts(4).X = pts(0).X
        pts(4).Y = pts(0).Y
        pts(5).X = X
        pts(5).Y = Y
        pts(6).X = X + Width
        pts(6).Y = pts(5).Y
        pts(7).X = pts(6).X
        pts(7).Y = Y + Height
        pts(8).X = pts(5).X
        pts(8).Y = pts(7).Y
        pts(9).X = pts(5).X
        pts(9).Y = pts(5).Y
        ' Points 0 to 4 close the outer loop and points 5 to 9 close the inner loop. AddLines
        ' joins them with a short segment between the two top-left corners.
        gp.AddLines(pts)
        myBrush = New SolidBrush(Color)

        e.Graphics.FillPath(myBrush, gp)
        If BorderFlag Then
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(X, Y, Width, Height))
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(X - Thickness, Y - Thickness, Width + 2 * Thickness, Height + 2 * Thickness))
        End If
        myBrush = Nothing
        gp = Nothing
    End Sub
    ''' <summary>
    ''' Keeps the original size when the longer side fits within MaxSize less 10; otherwise it
    ''' scales the longer side down to that limit and keeps the aspect ratio. With MaxSize 310 and
    ''' an 800 by 600 image, the limit is 300, giving 300 by 225. A square image takes the height
    ''' branch with the same result. A 0 by 0 image is returned unchanged, without any division.
    ''' </summary>
    Private Sub GetScaleImage(ByVal MaxSize As Integer, ByVal OriginalWidth As Integer, ByVal OriginalHeight As Integer, ByRef OutputWidth As Integer, ByRef OutputHeight As Integer)
        Dim MaxMeasure As Integer = System.Math.Max(OriginalHeight, OriginalWidth)
        MaxSize -= 10 ' MAX WIDTH WE CAN TAKE
        If MaxMeasure <= MaxSize Then
            OutputWidth = OriginalWidth : OutputHeight = OriginalHeight
        Else
            If MaxMeasure = OriginalHeight Then
                OutputHeight = MaxSize
                OutputWidth = CInt(OriginalWidth / OriginalHeight * OutputHeight)
            Else

                OutputWidth = MaxSize
                OutputHeight = CInt(OriginalHeight / OriginalWidth * OutputWidth)
            End If

        End If

    End Sub
    Private Sub btnLoadLogo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadLogo.Click, mnuLoadLogo.Click
        ' Lets the user pick the header logo, then repaints the preview so the new logo shows.
        Call SelectLogoForQuickPlot("header", 0)
        RefreshReport()
    End Sub
    ''' <summary>
    ''' One handler serves all five option check boxes and tells them apart by the sender's name.
    ''' Landscape changes the orientation on both the document and the printer defaults, resets to
    ''' page 1 and starts the timing display. Cover page enables the snapshot option only while it
    ''' is checked.
    ''' </summary>
    Private Sub chkOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLandScape.Click, chkComments.Click, chkSnapShot.Click, chkCoverPage.Click, chkNorthArrow.Click
        Try
            Select Case sender.name.ToString
                Case "chkLandScape"
                    checkTime = DateAndTime.Now
                    showTimeSpan = True
                    PageNo = 0
                    With pd
                        .DocumentName = "Survey Report"
                        .DefaultPageSettings.Landscape = chkLandScape.Checked
                        .PrinterSettings.DefaultPageSettings.Landscape = chkLandScape.Checked
                    End With

                Case "chkCoverPage"
                    chkSnapShot.Enabled = CBool(sender.checked)
            End Select

            ' Saves the template whenever any of the survey, projection-only, critical-points or
            ' interpolation report modes is selected.
            If Not (radSurveyReport.Checked = False AndAlso radProjectionOnly.Checked = False AndAlso radCriticalPoints.Checked = False) OrElse radInterpolateSurvey.Checked Then
                ' Saving the file must be done when we load an existing report or change survey, anyway 
                SaveTemplateToFile(workingTemplate)
            End If
            RefreshReport()
        Catch ex As Exception
            MsgBox(ex.Message)

        Finally

        End Try


    End Sub

    Private Sub PrintPreviewControl1_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles PrintPreviewControl1.Invalidated
        ' showTimeSpan, set by the landscape toggle, lasts only until the preview is next
        ' invalidated.
        If showTimeSpan Then showTimeSpan = False
    End Sub
    ''' <summary>
    ''' Converts ang from degrees and draws the main arrow, labelled TRUE in blue for a true-north
    ''' reference or GRID in green otherwise. The secondary arrows use fixed display angles of 20,
    ''' 30 and 40 degrees, while their labels carry the real values. Type 3 arrows lean right for
    ''' positive values and type 1 arrows lean left for negative ones. When both values share a
    ''' sign, the one nearer zero sits at 20 degrees with length 0.9 and the other at 40 degrees
    ''' with length 0.8.
    ''' </summary>
    Private Sub MakeArrows(ByVal NorthRef As Boolean, ByVal ang As Single, ByVal L As Single, ByVal AL As Single)
        Dim D2R = Math.PI / 180
        Dim Red As New Pen(Color.Red)
        Dim Blue, Green As Pen

        Blue = New Pen(Color.Blue)
        Green = New Pen(Color.Green)
        ang = ang * D2R
        Doarrow(If(NorthRef, Blue, Green), IIf(NorthRef, "TRUE", "GRID"), 2, 0, ang, L, AL)
        If NorthRef Then
            ' Sign combinations not listed, such as a positive declination with zero grid
            ' convergence, draw only the main arrow.
            If MagDeclination > 0 And Grid_Convergence > 0 Then
                If MagDeclination < Grid_Convergence Then
                    Doarrow(Red, "Mag " & NSEW(MagDeclination, "°W", "°E"), 3, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Green, "Grid " & NSEW(Grid_Convergence, "°W", "°E"), 3, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                Else
                    Doarrow(Green, "Grid " & NSEW(Grid_Convergence, "°W", "°E"), 3, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Red, "Mag " & NSEW(MagDeclination, "°W", "°E"), 3, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                End If
            ElseIf MagDeclination >= 0 And Grid_Convergence < 0 Then
                Doarrow(Red, "Mag " & NSEW(MagDeclination, "°W", "°E"), 3, 30 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                Doarrow(Green, "Grid " & NSEW(Grid_Convergence, "°W", "°E"), 1, 30 * D2R, D2R * 30, L * 0.8, AL * 0.8)
            ElseIf MagDeclination < 0 And Grid_Convergence > 0 Then
                Doarrow(Red, "Mag " & NSEW(MagDeclination, "°W", "°E"), 1, 30 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                Doarrow(Green, "Grid " & NSEW(Grid_Convergence, "°W", "°E"), 3, 30 * D2R, D2R * 30, L * 0.8, AL * 0.8)
            ElseIf MagDeclination < 0 And Grid_Convergence < 0 Then
                If MagDeclination > Grid_Convergence Then
                    Doarrow(Red, "Mag " & NSEW(MagDeclination, "°W", "°E"), 1, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Green, "Grid " & NSEW(Grid_Convergence, "°W", "°E"), 1, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                Else
                    Doarrow(Green, "Grid " & NSEW(Grid_Convergence, "°W", "°E"), 1, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Red, "Mag " & NSEW(MagDeclination, "°W", "°E"), 1, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                End If
            End If
        Else
            ' Resultant is the magnetic-to-grid correction. For example, declination 5 and
            ' convergence 2 give 3.00°E on a right-leaning arrow, and a True arrow labelled
            ' -2.00°W leaning left.
            Dim Resultant As Double = MagDeclination - Grid_Convergence
            If Grid_Convergence < 0 And Resultant > 0 Then
                If Abs(Grid_Convergence) < Resultant Then
                    Doarrow(Blue, "True " & NSEW(-Grid_Convergence, "°W", "°E"), 3, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Red, "Mag->Grid " & NSEW(Resultant, "°W", "°E"), 3, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                Else
                    Doarrow(Red, "Mag->Grid " & NSEW(Resultant, "°W", "°E"), 3, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Blue, "True " & NSEW(-Grid_Convergence, "°W", "°E"), 3, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                End If
            ElseIf Grid_Convergence >= 0 And Resultant < 0 Then
                If Grid_Convergence < Abs(Resultant) Then
                    Doarrow(Red, "Mag->Grid " & NSEW(Resultant, "°W", "°E"), 1, 40 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Blue, "True " & NSEW(-Grid_Convergence, "°W", "°E"), 1, 20 * D2R, D2R * 45, L * 0.9, AL * 0.9)
                Else
                    Doarrow(Blue, "True " & NSEW(-Grid_Convergence, "°W", "°E"), 1, 20 * D2R, D2R * 30, L * 0.9, AL * 0.9)
                    Doarrow(Red, "Mag->Grid " & NSEW(Resultant, "°W", "°E"), 1, 40 * D2R, D2R * 30, L * 0.8, AL * 0.8)
                End If

            ElseIf Grid_Convergence < 0 And Resultant < 0 Then
                Doarrow(Red, "Mag->Grid " & NSEW(Resultant, "°W", "°E"), 1, 30 * D2R, D2R * 20, L * 0.9, AL * 0.9)
                Doarrow(Blue, "True" & NSEW(-Grid_Convergence, "°W", "°E"), 3, 30 * D2R, D2R * 40, L * 0.8, AL * 0.8)
            ElseIf Grid_Convergence > 0 And Resultant > 0 Then
                Doarrow(Red, "Mag->Grid " & NSEW(Resultant, "°W", "°E"), 3, 30 * D2R, D2R * 20, L * 0.9, AL * 0.9)
                Doarrow(Blue, "True " & NSEW(-Grid_Convergence, "°W", "°E"), 1, 30 * D2R, D2R * 40, L * 0.8, AL * 0.8)
            End If
        End If
        ' The hub is drawn last so that it covers the tails of the arrows at the centre.
        DrawArrowRoot()
    End Sub
    ''' <summary>
    ''' Fills a light green disc of radius 10 at CX, CY and outlines three concentric navy rings of
    ''' radius 10, 6 and 2.
    ''' </summary>
    Public Sub DrawArrowRoot()
        Dim CIRCLESIZE = 10
        Dim Region As RectangleF
        Region.X = CX - CIRCLESIZE
        Region.Y = CY - CIRCLESIZE
        Region.Height = 2 * CIRCLESIZE
        Region.Width = 2 * CIRCLESIZE
        GR.FillEllipse(Brushes.LightGreen, Region)
        For j = 0 To 2
            Region.X = CX - CIRCLESIZE + j * 4
            Region.Y = CY - CIRCLESIZE + j * 4
            Region.Height = 2 * CIRCLESIZE - 2 * (j * 4)
            Region.Width = 2 * CIRCLESIZE - 2 * (j * 4)
            GR.DrawEllipse(Pens.Navy, Region)
        Next
    End Sub

    ''' <summary>
    ''' Angles are measured clockwise from straight up, so an arrow ends at CX + sin·L, CY - cos·L
    ''' on a y-down surface. Type 1 mirrors the angle to the left and type 3 keeps it to the right,
    ''' each with a single barb. Type 2 is a 3-wide main arrow with two barbs and a label above its
    ''' tip.
    ''' </summary>
    Public Sub Doarrow(ByVal PN As Pen, ByVal Lbl As String, ByVal TypeArrow As Integer, ByVal ang As Double, ByVal ba As Double, ByVal L As Single, ByVal AL As Single)
        PN.LineJoin = LineJoin.Round
        PN.StartCap = LineCap.Round
        Dim B As Brush
        Dim Sa As Double = Sin(ang)
        Dim Ca As Double = Cos(ang)
        Dim Xn, Yn As Single
        ' The measured label width is used only by type 2, to shift its label left by 0.37 of the
        ' text width.
        Dim LEN = TextRenderer.MeasureText(Lbl, Me.Font)
        Dim LENW = LEN.Width
        Dim LENH = LEN.Height
        B = PN.Brush

        With GR
            Select Case TypeArrow
                Case 1
                    PN.Width = 2
                    ang = -ang
                    Sa = Sin(ang)
                    Ca = Cos(ang)
                    .DrawLine(PN, CInt(CX), CInt(CY), CInt(CX + Sa * L), CInt(CY - Ca * L))
                    .DrawLine(PN, CInt(CX + Sa * L), CInt(CY - Ca * L), CInt(CX + Sa * L - Sin(ba / 2) * AL), CInt(CY - Ca * L + Cos(ba / 2) * AL))
                    ' In type 1, "Mag" labels sit at the arrow tip and all others at 0.8 of its
                    ' length, each shifted 5 units left.
                    If Lbl.StartsWith("Mag") Then
                        Xn = CSng(CX + Sa * L * 1 - 5)
                        Yn = CSng(CY - Ca * L * 1)
                    Else
                        Xn = CSng(CX + Sa * L * 0.8 - 5)
                        Yn = CSng(CY - Ca * L * 0.8)

                    End If
                Case 3
                    PN.Width = 2
                    .DrawLine(PN, CInt(CX), CInt(CY), CInt(CX + Sa * L), CInt(CY - Ca * L))
                    .DrawLine(PN, CInt(CX + Sa * L), CInt(CY - Ca * L), CInt(CX + Sa * L + Sin(ba / 2) * AL), CInt(CY - Ca * L + Cos(ba / 2) * AL))

                    Xn = CSng(CX + Sa * L * 0.8)
                    Yn = CSng(CY - Ca * L * 0.8)

                Case 2
                    PN.Width = 3
                    .DrawLine(PN, CInt(CX), CInt(CY), CInt(CX + Sa * L), CInt(CY - Ca * L))
                    Xn = CSng(CX + Sa * L * 0.8)
                    Yn = CSng(CY - Ca * L * 0.8)

                    .DrawLine(PN, CInt(CX), CInt(CY - L), CInt(CX + Sin(-ba + ang) * AL), CInt(CY - L + Cos(-ba + ang) * AL))
                    .DrawLine(PN, CInt(CX), CInt(CY - Ca * L), CInt(CX - Sin(-ba + ang) * AL), CInt(CY - Ca * L + Cos(-ba + ang) * AL))

                    ' The label position set here replaces the one set a few lines above and puts
                    ' the type 2 label at 1.15 times the arrow length.
                    Xn = CSng(CX - 0.37 * LENW)
                    Yn = CSng(CY - Ca * L * 1.15)
            End Select
            Dim Pt As New Point
            Pt.X = CInt((Xn))
            Pt.Y = CInt((Yn))

            Dim BN As New StringFormat
            Dim D2R = Math.PI / 180
            ' The label colour follows the pen, and the label is drawn only for red, green or blue
            ' pens. Dividing by D2R turns the angle back into degrees, so type 1 labels get a
            ' negative angle.
            Select Case PN.Color
                Case Color.Red
                    DrawTextROT(Lbl, "Arial", 9, FontStyle.Regular, Xn, Yn, ang / D2R, Brushes.Red)
                Case Color.Green
                    DrawTextROT(Lbl, "Arial", 9, FontStyle.Regular, Xn, Yn, ang / D2R, Brushes.Green)
                Case Color.Blue
                    DrawTextROT(Lbl, "Arial", 9, FontStyle.Regular, Xn, Yn, ang / D2R, Brushes.Blue)

            End Select
        End With
    End Sub


    ''' <summary>
    ''' Turns the text into a path at the given point and rotates it about a pivot offset from that
    ''' point. The offsets come from a table for rounded angles of 0, ±20, ±30 and ±40; other angles
    ''' use no offset. The path is then filled on GR.
    ''' </summary>
    Private Sub DrawTextROT(ByVal TextValue As String, ByVal FontName As String, ByVal FontSize As Single, ByVal fontStyle As FontStyle, _
                               ByVal xValue As Double, ByVal yValue As Double, ByVal RotationAngle As Double, ByVal BrushColor As Brush)
        Dim oFont As New Font(FontName, FontSize, fontStyle)
        Dim D2R = Math.PI / 180
        Dim strToDraw As String
        strToDraw = TextValue
        Dim OFFSETX, OFFSETY As Integer
        Dim RoundedAngle As Double = Round(RotationAngle)

        Dim Path As GraphicsPath = New GraphicsPath()

        If RoundedAngle = 40 Then
            OFFSETX = 0
            OFFSETY = 30
        ElseIf RoundedAngle = 30 Then
            OFFSETX = 5
            OFFSETY = 32
        ElseIf RoundedAngle = 20 Then
            OFFSETX = 7
            OFFSETY = 25
        ElseIf RoundedAngle = 0 Then
            OFFSETX = 0
            OFFSETY = 0
        ElseIf RoundedAngle = -40 Then
            OFFSETX = 32
            OFFSETY = -28
        ElseIf RoundedAngle = -30 Then
            OFFSETX = 27
            OFFSETY = -15
        ElseIf RoundedAngle = -20 Then
            OFFSETX = 25
            OFFSETY = -12
        Else

        End If
        ' Positive angles become angle + 270 and negative angles become angle + 90, while zero
        ' stays unrotated. For example, 30 is drawn at 300 degrees about (x + 5, y + 32).
        If RotationAngle > 0 Then
            RotationAngle = RoundedAngle + 270
        ElseIf RotationAngle < 0 Then
            RotationAngle = RoundedAngle + 90
        End If

        ' Add the string to the path.
        Path.AddString(strToDraw, oFont.FontFamily, CInt(oFont.Style), oFont.Size, _
              New PointF(CSng(xValue), CSng(yValue)), New StringFormat())

        ' Create a matrix and rotate at the given center point.
        Dim Matrix As Matrix = New Matrix()
        Matrix.RotateAt(CSng(RotationAngle), New PointF(CSng(xValue + OFFSETX), CSng(yValue + OFFSETY)))
        Path.Transform(Matrix)
        ' Draw the path to the screen.
        GR.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        GR.FillPath(BrushColor, Path)

    End Sub
    ''' <summary>
    ''' Formats the value to two decimals and keeps its sign. NLESS is appended for negative values
    ''' and NGREAT for zero and above, so -3.2 gives "-3.20°W".
    ''' </summary>
    Public Function NSEW(ByVal NUM As Double, ByVal NLESS As String, ByVal NGREAT As String) As String
        If NUM < 0 Then
            Return Format(NUM, "0.00") & NLESS
        Else
            Return Format(NUM, "0.00") & NGREAT
        End If
    End Function

    Private Sub Label5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label5.Click

        blnFirstPass = False
        ' A Tag of 0 marks a first pass. Any other Tag is taken as the total page count, and the
        ' preview is re-rendered from page 1.
        If Label5.Tag = 0 Then
            blnFirstPass = True
        Else
            TotalPages = CInt((Label5.Tag))
            PageNo = 0
            PrintPreviewControl1.InvalidatePreview()
        End If

    End Sub
End Class
