' Renders the survey report printout one page per PrintPage call, drawing either survey-station
' tables or anticollision comparison tables into e.Graphics. The first call, or the one after a
' cover page, draws the header block with logos, job fields, title lines and curve details; every
' page then lays out the columns listed in ListBox2 at widths proportional to their HD1 widths.
' Rows come from Curve.XSurvey for the survey-style reports and from CompRows for the distance and
' least-distance reports; survey reports can then append geodetic, magnetic, target, casing,
' lithology, hard-line and lease-line sections. Progress between calls lives in form fields such
' as PageNo, StartSurv, increment, curComparedID and blnCoverPagenotDrawn, so they must hold their
' starting values when a print run begins. When a page fills, the code writes the page number,
' records where to resume, sets e.HasMorePages and returns.
Imports System.Drawing.Printing
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Math
Imports Surveys

Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Draws exactly one page per call. Because every local is rebuilt on each call, the only
    ''' memory between pages is the form-level state (PageNo, StartSurv, increment, curComparedID,
    ''' blnCoverPagenotDrawn). Each mid-loop page break updates that state, sets e.HasMorePages to
    ''' True and exits, so the next call resumes at the recorded row. When a row loop runs to its
    ''' end, control falls through to the final page-number block.
    ''' </summary>
    Sub PrintSvyReport(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' OffsetLast keeps the Y returned by the most recent text draw, which is the bottom of the
        ' last row. Lastdrawn is the Y handed to the next row as its top, and it is the value
        ' tested against the page bottom.
        Dim OffsetLast As Integer
        ' Running pen position. DRAWTHETEXT returns a PointF that replaces it, so YY.Y moves down
        ' as text is drawn; only its Y part feeds the layout.
        Dim YY As PointF
        ' Right edge of the column being drawn. Right-aligned values are placed against it, and
        ' after each column it also becomes the left reference for the next one.
        Dim varYYNext As Integer
        Dim Lastdrawn As Integer
        Dim c As Color = Color.FromKnownColor(KnownColor.LightBlue)
        ' Header band colour comes from the application settings (section "Colors", key
        ' "HeadColBackColor") and is stored as an ARGB integer in text form. Light blue's ARGB is
        ' the default when the key is absent. A stored value that CInt cannot convert throws
        ' before any drawing.
        Dim headColor As String = GetSetting(strAppName, "Colors", "HeadColBackColor", c.ToArgb.ToString)
        Dim HeaderBackColor As New SolidBrush(Color.FromArgb(CInt(headColor)))
        ' Row text size for the distance and least-distance tables and the centred curve lines.
        ' The survey tables use a fixed size of 8 instead.
        Dim FontSize As Single = 7.0
        Dim f As New Font("Microsoft Sans Serif", 24)
        Dim hdrBrush As New SolidBrush(Color.Black)
        Dim dataBrush As New SolidBrush(Color.Blue)
        Dim RedBrush As New SolidBrush(Color.Red)
        ' Measuring fonts matching what DRAWTHETEXT is asked to draw, so the highlight boxes fit
        ' the text. The cell font is 7 pt, and the bold one is 7 × 1.2 = 8.4 pt, the same size
        ' used for the red minimum values.
        Dim headerMeasureFont As New Font("Arial", 8)
        Dim cellMeasureFont As New Font("Arial", FontSize)
        Dim cellBoldMeasureFont As New Font("Arial", FontSize * 1.2)
        ' The Finally block disposes the brushes and fonts on every way out, including the many
        ' Exit Sub page breaks and the early exit when validation fails.
        Try

        ' For the least-distance report a failed CheckValidData ends the call before anything is
        ' drawn. e.HasMorePages is left at its default of False, so the print job stops there.
        If radLeastDist.Checked Then
            If Not CheckValidData() Then
                Exit Sub
            End If
        End If

        ' Both comparison reports run these scans at the start of every page call, before any
        ' drawing, not only on the first page.
        If radLeastDist.Checked = True Or radDistanceReport.Checked = True Then
            ScanforSurveytools()
            ScanforMinimums(CompRows)
        End If

        PrintPreviewControl1.AutoZoom = True
        Dim TopMargin As Integer = 50
        Dim SideMargin As Integer = 50
        Dim thePS As Printing.PageSettings
        thePS = pd.DefaultPageSettings
        ' The landscape choice from chkLandScape is written both to the document's default page
        ' settings and to the printer's default page settings, so later reads of
        ' pd.DefaultPageSettings.Landscape see the same value.
        thePS.Landscape = chkLandScape.Checked
        pd.PrinterSettings.DefaultPageSettings.Landscape = chkLandScape.Checked

        ' On a real printer the 50-unit margins are reduced by the printer's hard margins so the
        ' frame lands where it does in preview. For example, a HardMarginX of 18 gives a side
        ' margin of 32. Preview skips this step because it has no hard margin.
        If Not pd.PrintController.IsPreview Then
            If thePS.Landscape Then
                TopMargin = TopMargin - pd.DefaultPageSettings.HardMarginY
                SideMargin = SideMargin - pd.DefaultPageSettings.HardMarginX
            Else
                TopMargin = TopMargin - pd.DefaultPageSettings.HardMarginY
                SideMargin = SideMargin - pd.DefaultPageSettings.HardMarginX
            End If
        End If

        ' Top and right margins take TopMargin while left and bottom take SideMargin. With both at
        ' 50 in preview, all four come out as 50.
        thePS.Margins.Top = TopMargin
        thePS.Margins.Left = SideMargin
        thePS.Margins.Bottom = SideMargin
        thePS.Margins.Right = TopMargin
        ' The printable area is the paper size minus 100 in each direction. PaperSize is in
        ' hundredths of an inch, so a Letter sheet of 850 × 1100 gives a 750 × 1000 area.
        intPrintAreaHeight = thePS.PaperSize.Height - 100
        intPrintAreaWidth = thePS.PaperSize.Width - 100

        ' The margins are copied into form-level fields here because thePS is released right
        ' after.
        marginLeft = thePS.Margins.Left
        marginTop = thePS.Margins.Top
        marginRight = thePS.Margins.Right
        marginbottom = thePS.Margins.Bottom

        thePS = Nothing
        Dim i As Integer

        ' PaperSize always reports portrait dimensions, so landscape swaps them. The Letter
        ' example becomes 1000 wide by 750 high.
        If pd.DefaultPageSettings.Landscape Then
            i = intPrintAreaHeight
            intPrintAreaHeight = intPrintAreaWidth
            intPrintAreaWidth = i
        End If
        CurrentPagesettings = pd.DefaultPageSettings
        Dim PrintRect As New RectangleF(marginLeft, marginTop, intPrintAreaWidth, intPrintAreaHeight)

        Dim withBorder As New StringFormat(StringFormatFlags.LineLimit)
        ' The page is cleared to white, and the page's Graphics object is also stored in GR before
        ' the frames are drawn.
        e.Graphics.Clear(Color.White)
        Dim XX As Integer
        GR = e.Graphics
        ' A thin outer frame around the print area, plus a heavier border inset by 2 on each side.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(marginLeft, marginTop, intPrintAreaWidth, intPrintAreaHeight))
        DrawthickBorder(e, marginLeft + 2, marginTop + 2, intPrintAreaWidth - 4, intPrintAreaHeight - 4, Color.Black, 2, False)

        ' Horizontal centre of the print area, used for all centred title and curve lines. For
        ' example, 50 + 750 / 2 = 425.
        Dim MX As Integer = marginLeft + intPrintAreaWidth / 2
        Dim MY As Integer = marginLeft + 20

        Dim CurveDrawn As Boolean
        Dim FontHeader, fontTitle As Single
        fontTitle = 8.0
        FontHeader = 8.0

        CurveDrawn = False
        ' Header-page test. With a cover page, the first call draws it, clears
        ' blnCoverPagenotDrawn and returns without changing PageNo. The second call therefore
        ' still sees PageNo 0, skips the cover branch because the flag is now cleared, and draws
        ' the header page.
        If PageNo = 0 Or (PageNo = 1 And chkCoverPage.Checked = True) Then
            If chkCoverPage.Checked And blnCoverPagenotDrawn Then
                DrawCoverPage(e)
                blnCoverPagenotDrawn = False
                e.HasMorePages = True
                Exit Sub
            End If

            Dim OffsetLogo As Integer = 0
            ' Company logo at the top left and client logo anchored at the right edge. The offsets
            ' start at 0 and afterwards feed XX and HeaderCenter, which place the two label bands
            ' between the logos.
            DrawTheLogo(e, marginLeft + 12, marginTop + 8, OffsetLogo, 105, CompanyLogoFilename, True)
            Dim OffsetClientlogo As Integer = 0
            DrawTheLogo(e, marginLeft + intPrintAreaWidth, marginTop + 8, OffsetClientlogo, 105, ClientLogoFilename, False)

            ' Each header page restarts the row index at INITSURV; continuation pages instead use
            ' the StartSurv value saved at the last page break.
            StartSurv = INITSURV
            XX = OffsetLogo + marginLeft
            YY.Y = marginTop + 5
            Dim OffsetHeaderCenter As Integer = 0
            ' Height of the shaded label bands. The survey layout drops it to 105 when there is no
            ' API number, because that header row is then not printed.
            Dim dimY As Integer = 118
            ' Midpoint of the space between the two logos. For example, margin 50, logo offsets
            ' 100 and 120, and width 750 give 50 + 100 + (750 − 100 − 120) / 2 = 415.
            Dim HeaderCenter As Integer = marginLeft + OffsetLogo + (intPrintAreaWidth - OffsetLogo - OffsetClientlogo) / 2
            Dim ExtraSpace As Integer = 5
            Dim unit As String
            Dim widthdescriptions, WidthValues As Integer

            unit = IIf(LENUNIT, "ft", "m")
            ' Each band is sized from one sample label plus 5 units of padding. The comparison
            ' reports measure "Job Number: " and ReportMagModel; the survey reports measure
            ' "State/County: " and ReportGridConv.
            If radLeastDist.Checked = True OrElse radDistanceReport.Checked = True Then
                widthdescriptions = e.Graphics.MeasureString("Job Number: ", headerMeasureFont).Width + ExtraSpace
                WidthValues = e.Graphics.MeasureString(ReportMagModel, headerMeasureFont).Width + ExtraSpace
            Else
                widthdescriptions = e.Graphics.MeasureString("State/County: ", headerMeasureFont).Width + ExtraSpace
                WidthValues = e.Graphics.MeasureString(ReportGridConv, headerMeasureFont).Width + ExtraSpace
                If APINAME Is Nothing OrElse APINAME.Trim = "" Then
                    dimY = 105
                End If
                ' Geodetic values for the curve are computed before the header prints, but only
                ' when lat/long data exists.
                If HavingLatLong Then
                    CalculateGeodeticForSurveys(Curve, 0)
                End If
            End If

            'Job Number: | Job Number 40 | Lease/Well:  Rig Name: | Error Model:
            e.Graphics.FillRectangle(HeaderBackColor, XX, marginTop + 1, widthdescriptions, dimY)
            ' A second shaded band is drawn behind the right-hand column of labels.
            e.Graphics.FillRectangle(HeaderBackColor, HeaderCenter, marginTop + 1, WidthValues, dimY)

            ' Values in the left column start 3 units past the right end of the label band.
            Dim descBegin As Integer = XX + widthdescriptions + 3
            HeaderField("Job Number: ", JOBID, FontHeader, hdrBrush, XX, YY, descBegin, True)
            HeaderField("Company: ", OILCOMPANY, FontHeader, hdrBrush, XX, YY, descBegin, True)
            HeaderField("Lease/Well: ", LEASE_WELL, FontHeader, hdrBrush, XX, YY, descBegin, True)
            HeaderField("Location: ", strLocation, FontHeader, hdrBrush, XX, YY, descBegin, True)
            HeaderField("Rig Name: ", RIGNAME, FontHeader, hdrBrush, XX, YY, descBegin, True)
            If radLeastDist.Checked = True OrElse radDistanceReport.Checked = True Then
                ' CDbl requires STRUCTELEVATION and RKB to be numeric text; a non-numeric value
                ' throws here. The values print with two decimals and the unit, such as "12.50
                ' ft".
                HeaderField("Elevation: ", Format(CDbl(STRUCTELEVATION), "0.00") & " " & unit, FontHeader, hdrBrush, XX, YY, descBegin, True)
                HeaderField("RKB: ", Format(CDbl(RKB), "0.00") & " " & unit, FontHeader, hdrBrush, XX, YY, descBegin, True)
                HeaderField("Error Model: ", "ISCWSA", FontHeader, hdrBrush, XX, YY, descBegin, True)
            Else
                HeaderField("State/County: ", Trim(STATE) & "/ " & Trim(COUNTY), FontHeader, hdrBrush, XX, YY, descBegin, True)
                HeaderField("Country: ", COUNTRY, FontHeader, hdrBrush, XX, YY, descBegin, True)
                ' The API row appears only when APINAME is non-blank, matching the shorter
                ' 105-unit band chosen above.
                If APINAME IsNot Nothing Then
                    If APINAME.Trim <> "" Then
                        HeaderField("API Number: ", APINAME, FontHeader, hdrBrush, XX, YY, descBegin, True)
                    End If
                End If
            End If

            ' The Y reached after the left column becomes the bottom of the heavy header border
            ' drawn further down.
            OffsetHeaderCenter = CInt(YY.Y)
            Dim magdeclStr As String
            ' The magnetic model note is appended to the declination value, for example " (<model
            ' file> - Manual Input)" when Curve.MagManual is set.
            magdeclStr = " (" & strMagFile & IIf(Curve.MagManual, " - Manual Input", "") & ")"

            'outputing GEO header data
            ' Without a geodetic system there is no grid convergence; the declination is the curve's own.
            If IsNoneForGeo Then
                ' This overwrites the form-level CONVERGENCE value itself, so "N/A" remains after
                ' this page as well.
                CONVERGENCE = "N/A"
            End If

            ' The right column restarts at the top of the header, beginning at HeaderCenter, with
            ' its values placed after the second band.
            XX = HeaderCenter
            YY.Y = marginTop + 5
            Dim descBeginR As Integer = HeaderCenter + WidthValues + 3

            If radLeastDist.Checked = True OrElse radDistanceReport.Checked = True Then
                Dim lat As String
                Dim lon As String
                ' The site coordinates come from Geo's decimal input, converted to
                ' degrees-minutes-seconds text. True selects latitude formatting and False selects
                ' longitude.
                lat = Geo.DecimaltoDMS(Geo.Input_DecLatitude, True)
                lon = Geo.DecimaltoDMS(Geo.Input_DecLongitude, False)

                ' The site and well error rows print the fixed text "0.00" plus the length unit,
                ' not a computed value.
                HeaderField(ReportSiteError, "0.00 " & unit, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportWellError, "0.00 " & unit, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportMagModel, strMagFile & IIf(Curve.MagManual, " - Manual Input", ""), FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportMagField, BFIELD, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportDipAngle, DIPANGLE, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportMagDecl, DECLINATION & magdeclStr, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportLatLong, lat & " / " & lon, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                ' The report date is the current date at print time, not a stored date.
                HeaderField(ReportDate, Today.ToLongDateString, FontHeader, hdrBrush, XX, YY, descBeginR, True)
            Else
                Dim s As String
                ' Elevation and RKB share one value string, built as "<elevation> <unit>RKB:<rkb>
                ' <unit>", so 12.5 and 30 in feet read "12.50 ftRKB:30.00 ft".
                s = (Format(CDbl(STRUCTELEVATION), "0.00") & " " & unit) & "RKB:" & Format(CDbl(RKB), "0.00") & " " & unit
                HeaderField(ReportElevation, s, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportSystem, PROJECTIONSYSTEM, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportGroup, PROJECTIONGROUP, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportDatum, PROJECTIONDATUM, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportMagDecl, DECLINATION & magdeclStr, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportGridConv, CONVERGENCE, FontHeader, hdrBrush, XX, YY, descBeginR, True)
                HeaderField(ReportDate, Today.ToLongDateString, FontHeader, hdrBrush, XX, YY, descBeginR, True)
            End If

            ' The heavy border frames the header from 3 units inside the top margin down to the
            ' left column's bottom, OffsetHeaderCenter.
            DrawthickBorder(e, marginLeft + 3, marginTop + 3, intPrintAreaWidth - 6, OffsetHeaderCenter - (marginTop + 3), Color.Black, 3, False)

            XX = MX
            YY.Y = OffsetHeaderCenter + 10
            Dim str As String
            ' The title is the label text by default; the two comparison reports substitute fixed
            ' titles. The "[COMPANY]" token is replaced below.
            str = lblCentered.Text
            If radLeastDist.Checked = True Then
                str = "[COMPANY]" & vbCr & "Anticollision Report"
            ElseIf radDistanceReport.Checked = True Then
                str = "[COMPANY]" & vbCr & "Criticality Report" & vbCr & "Summary"
            Else
                str = lblCentered.Text
            End If
            ' Title lines are split on carriage returns. A "[COMPANY]" line becomes OILCOMPANY
            ' when that value is set, otherwise the token prints as is. Blank lines are skipped,
            ' so "[COMPANY]" + CR + "Anticollision Report" prints two centred bold lines.
            Dim strArr() As String = str.Split(CChar(vbCr))
            Dim titleFound As Boolean = False
            For i = 0 To strArr.GetUpperBound(0)
                If strArr(i) IsNot Nothing Then
                    If strArr(i).Trim.ToUpper = "[COMPANY]" AndAlso OILCOMPANY IsNot Nothing Then
                        strArr(i) = OILCOMPANY
                    End If
                    Dim s As String = strArr(i).Trim
                    If s <> "" Then
                        YY = DRAWTHETEXT(s, "BOLD", "ARIAL", fontTitle, hdrBrush, "CENTERED", XX, YY.Y)
                        titleFound = True
                    End If
                End If
            Next
            XX = MX
            ' An extra gap equal to the title size (8) is added only when at least one title line
            ' was drawn.
            If titleFound = True Then
                YY.Y = YY.Y + fontTitle
            End If
            ' Eleven slots (0 to 10) for the centred curve lines filled by WriteCenteredData.
            ' Empty or Nothing entries are skipped. Without a geodetic system, lines starting with
            ' "Northing: ", "Latitude: " or "Direction Reference: " are skipped too.
            Dim t(10) As String

            If Not Curve Is Nothing Then
                WriteCenteredData(Curve, t)
                For i = 0 To t.GetUpperBound(0)
                    If t(i) IsNot Nothing Then
                        If t(i) <> "" Then
                            If IsNoneForGeo Then
                                If t(i).StartsWith("Northing: ") OrElse t(i).StartsWith("Latitude: ") OrElse _
                                    t(i).StartsWith("Direction Reference: ") Then
                                    Continue For
                                End If
                            End If
                            YY = DRAWTHETEXT(t(i), "BOLD", "ARIAL", FontSize, hdrBrush, "CENTERED", MX, YY.Y)
                        End If
                    End If
                Next
            End If

            ' The anchor sits at 89% of the print width from the left margin and 10 units above
            ' the current line. It is assigned to CX and CY after the optional north arrow.
            Dim RightEdgeNorthArrow As Single = marginLeft + intPrintAreaWidth * 0.89
            Dim HeaderYPos As Single = YY.Y - 10

            ' The north arrow is drawn only when requested and a geodetic system exists. CX and CY
            ' are set first, at 91% of the width and the current Y. The size arguments come from
            ' 78: 70.2 and 7.02.
            If chkNorthArrow.Checked = True And Not IsNoneForGeo Then
                CY = YY.Y
                CX = marginLeft + intPrintAreaWidth * 0.91
                Dim CxSize As Integer = 78
                MakeArrows(Curve.NORTHREFERENCE, 30, CSng(CxSize * 0.9), CSng(CxSize * 0.09))
            End If

            CX = RightEdgeNorthArrow
            CY = HeaderYPos
            If radLeastDist.Checked = True Then
                ' The least-distance report records the first comparison row's CurveID as the
                ' curve currently being compared.
                curComparedID = CompRows(0)("CurveID")
            End If
            ' Every report except least-distance draws its column header here. Least-distance
            ' draws its header later, after the tool-type and critical summaries.
            If Not radLeastDist.Checked Then
                DrawTheHeader(CInt(YY.Y + 20), hdrBrush, YY, radSurveyReport.Checked)
            End If
        Else
            ' On continuation pages, survey-style reports draw the column header only while
            ' stations remain. A page holding only the appended sections gets no column header.
            ' The comparison reports always get one at the top margin.
            If radSurveyReport.Checked = True Or radProjectionOnly.Checked = True Or radInterpolateSurvey.Checked = True _
                Or radCriticalPoints.Checked = True Then
                If StartSurv <= Curve.XSurvey.Count - 1 Then
                    DrawTheHeader(marginTop + 5, hdrBrush, YY, radSurveyReport.Checked)
                End If
            Else
                DrawTheHeader(marginTop + 5, hdrBrush, YY, radSurveyReport.Checked)
            End If
        End If


        ' i3 is the index of the last selected column. With no column, nothing below runs: no
        ' table, no page number, no change to the page count.
        Dim i3 As Integer = ListBox2.Items.Count - 1
        ' Both arrays have i3 + 1 slots. When no column is listed, i3 is -1 and the arrays are
        ' empty.
        Dim ColsList() As Integer = New Integer(i3) {}
        Dim ColumnsWidth() As Single = New Single(i3) {}
        If i3 >= 0 Then
            ' ColsList receives one index into HD1 for each listed column, in display order.
            GetArrayofColumns(ColsList)
            Dim TotalWidth As Integer = 0
            ' TotalWidth sums the HD1 widths of the listed columns. A "Comment" column is left out
            ' when chkComments prints comments on their own line.
            For i = 0 To i3
                If HD1(ColsList(i)).Itemstr.Trim = "Comment" Then
                    'will be drawn in next line
                    If Not chkComments.Checked Then
                        TotalWidth += HD1(ColsList(i)).Width
                    End If
                Else
                    TotalWidth += HD1(ColsList(i)).Width
                End If
            Next
            ' Each column receives its share of the print width less 5, rounded by CInt. For
            ' example, widths 40, 60 and 100 over 745 units give 149, 224 and 372, since CInt
            ' rounds 223.5 and 372.5 to the even integer. A skipped Comment column keeps width 0,
            ' which the cell code below tests for.
            For i = 0 To i3
                Dim s As String = HD1(ColsList(i)).Itemstr.Trim
                If s = "Comment" Then
                    If chkComments.Checked Then
                        'will be drawn in next line
                        Continue For
                    End If
                End If
                ColumnsWidth(i) = CInt((HD1(ColsList(i)).Width / TotalWidth) * (intPrintAreaWidth - 5))
            Next

            ' Where the first row starts. On the header page it is 70 below the header. On survey
            ' continuation pages it is 105 below while stations remain. Once stations are
            ' exhausted it resets to marginTop + 2, and CurveDrawn = True so the next appended
            ' section starts there without the usual 20-unit gap.
            If PageNo = 0 Or (PageNo = 1 And chkCoverPage.Checked = True) Then
                Lastdrawn = CInt(YY.Y + 70)
                OffsetLast = CInt(YY.Y + 70)
            Else
                If radSurveyReport.Checked = True Or radProjectionOnly.Checked = True Or radInterpolateSurvey.Checked = True _
                    Or radCriticalPoints.Checked = True Then
                    If StartSurv <= Curve.XSurvey.Count - 1 Then
                        Lastdrawn = CInt(YY.Y + 105)
                        OffsetLast = CInt(YY.Y + 105)
                        CurveDrawn = False
                    Else
                        YY.Y = marginTop + 2
                        Lastdrawn = CInt(YY.Y)
                        CurveDrawn = True
                    End If
                Else
                    If radDistanceReport.Checked Then
                        Lastdrawn = CInt(YY.Y + 105)
                    ElseIf radLeastDist.Checked Then
                        Lastdrawn = CInt(YY.Y + 105)
                    End If
                End If
            End If
            Dim LR_UD_Drawn As Boolean = False

            If radSurveyReport.Checked = True Or radProjectionOnly.Checked = True _
                Or radInterpolateSurvey.Checked = True Or radCriticalPoints.Checked = True Then
                Dim textComment As String

                ' Stations are printed from StartSurv to the end of the list. After every fifth
                ' station (relative to StartSurv, except when that offset equals INITSURV), an
                ' empty draw and GetnextY add a gap, and the page bottom is checked there. The
                ' critical-points report gets no gaps.
                For i2 = StartSurv To Curve.XSurvey.Count - 1
                    If i2 - StartSurv <> INITSURV Then
                        If (i2 - StartSurv) Mod 5 = 0 And (radSurveyReport.Checked Or radProjectionOnly.Checked Or radInterpolateSurvey.Checked) Then
                            YY = DRAWTHETEXT("", "BOLD", "ARIAL", 8, hdrBrush, "Left", marginLeft + 4, Lastdrawn)
                            OffsetLast = CInt(YY.Y)
                            Lastdrawn = GetnextY(YY, i2)

                            ' The page is full once Lastdrawn passes the area bottom minus 16; for
                            ' example, 1000 + 50 − 16 = 1034. A break happens only if more
                            ' stations remain. StartSurv = i2 because this station has not been
                            ' drawn yet.
                            If Lastdrawn > (intPrintAreaHeight + marginTop) - 16 And i2 < Curve.XSurvey.Count - 1 Then
                                WritePageNumber(hdrBrush)

                                ' Lastdrawn and YY are locals, and the call exits right after, so
                                ' these resets have no effect on the next page, which recomputes
                                ' its own positions.
                                Lastdrawn = 110
                                YY.Y = 110
                                PageNo = PageNo + 1
                                ' The page selector's maximum and the " of N" label grow as pages
                                ' are discovered, so preview navigation can reach the new page.
                                NumericUpDown1.Maximum = PageNo + 1
                                Label5.Text = " of " & (PageNo + 1).ToString
                                StartSurv = i2
                                e.HasMorePages = True
                                Exit Sub
                            Else
                                Lastdrawn = OffsetLast
                            End If
                        End If
                    End If
                    Dim s1 As Survey = Curve.XSurvey.Item(i2)
                    textComment = s1.Comment.Trim

                    ' With chkComments on, a non-blank comment prints on its own line above the
                    ' station's values. A comment containing one of the markers "|%", "|&", "|#"
                    ' or "|`" is handed to ProcessCommentWithIcon. Either way, a 28-high box is
                    ' then drawn starting 15 units above the new Lastdrawn.
                    If chkComments.Checked And textComment <> "" Then
                        If textComment.Contains("|%") OrElse _
                            textComment.Contains("|&") OrElse _
                            textComment.Contains("|#") OrElse _
                            textComment.Contains("|`") Then
                            ProcessCommentWithIcon(e, textComment, YY, Lastdrawn, hdrBrush)
                        Else
                            YY = DRAWTHETEXT(s1.Comment, "BOLD", "ARIAL", 8, hdrBrush, "LEFT", marginLeft + 8, Lastdrawn + 2)
                        End If
                        YY.Y = YY.Y - 2
                        Lastdrawn = CInt(YY.Y)
                        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(marginLeft + 2, Lastdrawn - 15, intPrintAreaWidth - 4, 28))
                    End If
                    s1 = Nothing

                    Dim svystartEWNSTVDx As Integer = 0
                    ' svystartEWNSTVDx accumulates the widths of the columns already drawn.
                    ' intInitialXpos starts at the first column's right edge and then follows the
                    ' previous column's right edge; it is passed as the left reference to the
                    ' Distance cell.
                    Dim intInitialXpos As Integer = svystartEWNSTVDx + ColumnsWidth(0) + marginLeft
                    If radSurveyReport.Checked = True Or radProjectionOnly.Checked = True Or radInterpolateSurvey.Checked = True Then
                        ' Running row number shown in the "# " column. It is a form field, so
                        ' numbering continues across pages, and it returns to 0 after the last
                        ' station.
                        increment += 1
                        For j = 0 To i3
                            ' Three anchors per cell: the column centre, the right edge and the
                            ' left edge plus 5. For example, margin 50, previous widths 149 and a
                            ' 224-wide column give 311, 423 and 204.
                            Dim centerXpos As Integer = svystartEWNSTVDx + ColumnsWidth(j) / 2 + marginLeft
                            varYYNext = svystartEWNSTVDx + ColumnsWidth(j) + marginLeft
                            Dim leftXpos As Integer = svystartEWNSTVDx + marginLeft + 5
                            Dim s2 As Survey = Curve.XSurvey.Item(i2)

                            ' Header labels match exactly, including their trailing space, such as
                            ' "INC ". A label with no matching Case falls through to Case Else,
                            ' which prints the property indexed by ColsList(j) with two decimals.
                            Select Case HD1(ColsList(j)).Itemstr
                                Case "INC "
                                    Dim inc As Double
                                    ' Mining mode shows inclination relative to horizontal: 95
                                    ' prints as 5.00 and 90 as 0.00.
                                    If chkMiningMode.Checked Then
                                        inc = Curve.XSurvey.Item(i2).Inc - 90
                                    Else
                                        inc = Curve.XSurvey.Item(i2).Inc
                                    End If
                                    YY = DRAWTHETEXT(Format(inc, "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                Case "AZM "
                                    ' Stations whose type reads "COMPASS, INC" in any letter case
                                    ' show "N/A" instead of an azimuth.
                                    If Curve.XSurvey.Item(i2).Type.ToUpper = "COMPASS, INC" Then
                                        YY = DRAWTHETEXT("N/A", "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Else
                                        YY = DRAWTHETEXT(Format(Curve.XSurvey.Item(i2).Azm, "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    End If
                                Case "Latitude DMS "
                                    Dim t As String
                                    ' This branch always reads the LATITUDE and LONGITUDE
                                    ' properties, whatever the column's ColsList index, and
                                    ' formats them as degrees-minutes-seconds.
                                    t = Geo.DecimaltoDMS(CDbl(s2.GetProperty(Svy.LATITUDE)), True)
                                    YY = DRAWTHETEXT(t, "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                Case "Longitude DMS "
                                    Dim t As String
                                    t = Geo.DecimaltoDMS(CDbl(s2.GetProperty(Svy.LONGITUDE)), False)
                                    YY = DRAWTHETEXT(t, "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                Case "Easting ", "Northing "
                                    ' Grid coordinates are divided by Geo.InternalConversion
                                    ' before printing.
                                    YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)) / Geo.InternalConversion, "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                ' These labels, and "Separation Factor " below, draw nothing, but
                                ' their width is still added afterwards, so they show as blank
                                ' columns.
                                Case "AZM (TN) "
                                Case "EW (TN) "
                                Case "NS (TN) "
                                Case "Distance "
                                    ' The Distance cell is drawn only when U/D or L/R data exists
                                    ' and the column has width. PrintNSUDorEWLRDistance receives
                                    ' the SEU and SNU values, the inclination, and both column
                                    ' edges.
                                    If blnHaveUDorLR = True Then
                                        If ColumnsWidth(j) > 0 Then

                                            Dim d As Double = Math.Sqrt(
                                            CDbl(s2.GetProperty(Svy.SEU) ^ 2 + s2.GetProperty(Svy.SNU) ^ 2))

                                            PrintNSUDorEWLRDistance("",
                                                            CDbl(s2.GetProperty(Svy.SEU)),
                                                            CDbl(s2.GetProperty(Svy.SNU)),
                                                            Curve.XSurvey.Item(i2).Inc, YY, hdrBrush, varYYNext, intInitialXpos, Lastdrawn)

                                        End If
                                    End If
                                Case "Separation Factor "
                                Case "Tool Type "
                                    ' A missing tool type leaves the cell empty. Otherwise the
                                    ' value prints as left-aligned text, but only when the column
                                    ' has width.
                                    If IsDBNull(s2.GetProperty(ColsList(j))) Then
                                        YY = DRAWTHETEXT("", "NORMAL", "ARIAL", 8, hdrBrush, "LEFT", leftXpos, Lastdrawn)
                                    Else
                                        If ColumnsWidth(j) > 0 Then
                                            YY = DRAWTHETEXT(CStr(s2.GetProperty(ColsList(j))), "NORMAL", "ARIAL", 8, hdrBrush, "LEFT", leftXpos, Lastdrawn)
                                        End If
                                    End If
                                ' The Case value is built at run time from strLREW, so it matches
                                ' the header label created from that same string. strUDNS below
                                ' works the same way.
                                Case strLREW & " "
                                    If blnHaveUDorLR = True Then
                                        If ColumnsWidth(j) > 0 Then
                                            PrintNSUDorEWLR(strLREW, CDbl(s2.GetProperty(ColsList(j))), Curve.XSurvey.Item(i2).Inc, YY, hdrBrush, varYYNext, Lastdrawn)
                                        End If
                                    End If
                                Case strUDNS & " "
                                    If blnHaveUDorLR = True Then
                                        If ColumnsWidth(j) > 0 Then
                                            PrintNSUDorEWLR(strUDNS, CDbl(s2.GetProperty(ColsList(j))), Curve.XSurvey.Item(i2).Inc, YY, hdrBrush, varYYNext, Lastdrawn)
                                        End If
                                    End If
                                Case "Latitude Dec. ", "Longitude Dec. "
                                    ' The format "#.0000000" gives seven decimals with no leading
                                    ' zero, so 0.5 prints as ".5000000".
                                    YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)), "#.0000000"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                Case "# "
                                    ' Prints the running counter rather than the station index, so
                                    ' rows are numbered 1, 2, 3… across pages.
                                    YY = DRAWTHETEXT(Format(increment, "#"), "NORMAL", "ARIAL", 8, hdrBrush, "CENTERED", centerXpos, Lastdrawn)
                                Case "BHA No "
                                    ' With the "#" format, a BHA number of 0 prints as an empty
                                    ' cell.
                                    YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)), "#"), "NORMAL", "ARIAL", 8, hdrBrush, "CENTERED", centerXpos, Lastdrawn)
                                Case "Comment "
                                    ' With chkComments on, the comment was already printed on its
                                    ' own line, so this cell stays blank.
                                    If chkComments.Checked Then
                                    Else
                                        'comment
                                        YY = DRAWTHETEXT(CStr(s2.GetProperty(ColsList(j))), "NORMAL", "ARIAL", 8, hdrBrush, "LEFT", leftXpos, Lastdrawn)
                                    End If
                                Case "Subsea TVD "
                                    ' Subsea TVD is scaled by intSubsea before formatting.
                                    YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)) * intSubsea, "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                Case Else
                                    ' A missing value prints empty. Otherwise the value prints
                                    ' with two decimals only when the column has width.
                                    If IsDBNull(s2.GetProperty(ColsList(j))) Then
                                        YY = DRAWTHETEXT("", "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Else
                                        If ColumnsWidth(j) > 0 Then
                                            YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)), "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                        End If
                                    End If
                            End Select
                            s2 = Nothing
                            ' The running X advances by this column's width, and the next column's
                            ' left reference becomes this one's right edge.
                            svystartEWNSTVDx += ColumnsWidth(j)
                            intInitialXpos = varYYNext
                        Next

                        ' OffsetLast keeps the bottom of this row, and GetnextY computes the
                        ' proposed next top, which is tested against the page end below.
                        OffsetLast = CInt(YY.Y)
                        Lastdrawn = GetnextY(YY, i2)

                    ElseIf radCriticalPoints.Checked = True Then
                        'critical points
                        Dim svyComment As Object
                        ' Critical-points mode prints only stations whose comment is non-blank.
                        ' Stations without a comment leave no row and no space.
                        svyComment = Curve.XSurvey.Item(i2).Comment
                        If Not IsDBNull(svyComment) Then
                            If Trim(svyComment) <> "" Then
                                For j = 0 To i3
                                    Dim centerXPos As Integer = svystartEWNSTVDx + ColumnsWidth(j) / 2 + marginLeft
                                    varYYNext = svystartEWNSTVDx + ColumnsWidth(j) + marginLeft
                                    Dim leftXpos As Integer = svystartEWNSTVDx + marginLeft + 5
                                    Dim s2 As Survey = Curve.XSurvey.Item(i2)


                                    Select Case HD1(ColsList(j)).Itemstr
                                        Case "Latitude DMS "
                                            Dim t As String
                                            t = Geo.DecimaltoDMS(CDbl(s2.GetProperty(ColsList(j))), True)
                                            YY = DRAWTHETEXT(t, "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Case "Longitude DMS "
                                            Dim t As String
                                            t = Geo.DecimaltoDMS(CDbl(s2.GetProperty(ColsList(j))), False)
                                            YY = DRAWTHETEXT(t, "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Case "Easting ", "Northing "
                                            YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)) / Geo.InternalConversion, "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Case "AZM (TN) "
                                        Case "EW (TN) "
                                        Case "NS (TN) "
                                        Case "Distance "
                                            If blnHaveUDorLR = True Then
                                                If ColumnsWidth(j) > 0 Then

                                                    Dim d As Double = Math.Sqrt(
                                                    CDbl(s2.GetProperty(Svy.SEU) ^ 2 +
                                                             s2.GetProperty(Svy.SNU) ^ 2))

                                                    PrintNSUDorEWLRDistance("",
                                                                    CDbl(s2.GetProperty(Svy.SEU)),
                                                                    CDbl(s2.GetProperty(Svy.SNU)),
                                                                    Curve.XSurvey.Item(i2).Inc, YY, hdrBrush, varYYNext, intInitialXpos, Lastdrawn)

                                                End If
                                            End If
                                        Case "Separation Factor "
                                        Case "Tool Type "
                                            'Do Nothing
                                        Case strLREW & " "
                                            If blnHaveUDorLR = True Then
                                                If ColumnsWidth(j) > 0 Then
                                                    PrintNSUDorEWLR(strLREW, CDbl(s2.GetProperty(ColsList(j))), Curve.XSurvey.Item(i2).Inc, YY, hdrBrush, varYYNext, Lastdrawn)
                                                End If
                                            End If
                                        Case strUDNS & " "
                                            If blnHaveUDorLR = True Then
                                                If ColumnsWidth(j) > 0 Then
                                                    PrintNSUDorEWLR(strUDNS, CDbl(s2.GetProperty(ColsList(j))), Curve.XSurvey.Item(i2).Inc, YY, hdrBrush, varYYNext, Lastdrawn)
                                                End If
                                            End If
                                        Case "Latitude Dec. ", "Longitude Dec. "
                                            YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)), "#.0000000"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Case "# "
                                            ' Numbers by position in the survey list (i2 + 1), not
                                            ' by the running counter, so skipped stations leave
                                            ' gaps in the numbering.
                                            YY = DRAWTHETEXT(Format(i2 + 1, "#"), "NORMAL", "ARIAL", 8, hdrBrush, "CENTERED", centerXPos, Lastdrawn)
                                        Case "BHA No "
                                            YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)), "#"), "NORMAL", "ARIAL", 8, hdrBrush, "CENTERED", centerXPos, Lastdrawn)
                                        Case "Comment "
                                            If chkComments.Checked Then
                                            Else
                                                'comment
                                                YY = DRAWTHETEXT(CStr(s2.GetProperty(ColsList(j))), "NORMAL", "ARIAL", 8, hdrBrush, "LEFT", leftXpos, Lastdrawn)
                                            End If
                                        Case "Subsea TVD "
                                            YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)) * intSubsea, "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Case Else
                                            YY = DRAWTHETEXT(Format(s2.GetProperty(ColsList(j)), "0.00"), "NORMAL", "ARIAL", 8, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    End Select
                                    s2 = Nothing
                                    svystartEWNSTVDx += ColumnsWidth(j)
                                    intInitialXpos = varYYNext

                                Next
                                OffsetLast = CInt(YY.Y)
                                Lastdrawn = GetnextY(YY, i2)
                            End If
                        End If
                    End If

                    ' End-of-row page check. This station is finished, so the next page resumes at
                    ' i2 + 1. The last station never triggers a break here; anything that follows
                    ' it continues on the same page.
                    If Lastdrawn > (intPrintAreaHeight + marginTop) - 16 And i2 < Curve.XSurvey.Count - 1 Then
                        'end of page, set start for next page
                        WritePageNumber(hdrBrush)

                        Lastdrawn = 110
                        YY.Y = 110
                        PageNo = PageNo + 1
                        NumericUpDown1.Maximum = PageNo + 1
                        Label5.Text = " of " & (PageNo + 1).ToString
                        StartSurv = i2 + 1
                        e.HasMorePages = True
                        Exit Sub
                    Else
                        ' No break, so the next row starts at this row's bottom. e.HasMorePages is
                        ' reset to False after every row so the job can end once the loop
                        ' finishes.
                        YY.Y = OffsetLast
                        Lastdrawn = OffsetLast
                        e.HasMorePages = False
                        If i2 = Curve.XSurvey.Count - 1 Then
                            'check to see if anything is left to draw
                            If CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked Or chkLithology.Checked Then
                                YY.Y = OffsetLast
                                Lastdrawn = OffsetLast
                                e.HasMorePages = False
                            End If
                            ' Resetting the counter after the last station means the next print
                            ' run numbers from 1 again.
                            increment = 0
                        End If
                    End If
                Next

                Dim s As String = ""

                ' Each appended section prints only when its checkbox is on and strDrawingObject
                ' is empty or names that section. The geodetic and geomagnetic sections also need
                ' a geodetic system.
                If CheckBox1.Checked = True AndAlso Not IsNoneForGeo AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "GEODETICS") Then
                    s = BuildGeoData(CurProject.CurSlotReference, "GEODETICS")
                    ' A 20-unit gap separates a section from the content above it, unless
                    ' CurveDrawn shows the page has just been reset to the top.
                    If Not CurveDrawn Then
                        Lastdrawn = CInt(YY.Y + 20)
                    End If
                    ' A False result ends this call at once, skipping the remaining sections and
                    ' the final page-number block.
                    If Not DrawTextFlow(s, YY, OffsetLast, Lastdrawn, e, "GEODETICS") Then
                        Exit Sub
                    End If
                    CurveDrawn = False
                End If
                If CheckBox2.Checked = True AndAlso Not IsNoneForGeo AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "GEOMAGNETICS") Then
                    s = BuildGeoData(CurProject.CurSlotReference, "GEOMAGNETICS")
                    If Not CurveDrawn Then
                        Lastdrawn = CInt(YY.Y + 20)
                    End If
                    If Not DrawTextFlow(s, YY, OffsetLast, Lastdrawn, e, "GEOMAGNETICS") Then
                        Exit Sub
                    End If
                    CurveDrawn = False
                End If

                If CheckBox3.Checked = True AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "TARGETS") Then
                    'TARGETS
                    curGridTable = frm3D.DataSet_Target.TARGETS.Copy
                    If curGridTable.Rows.Count > 0 Then
                        Dim SlotID As Integer
                        ' Survey and proposal curves take their slot from the matching CurXSurveys
                        ' entry; other curve types use Curve.SlotID.
                        If Curve.SurveyType = "SURVEY" Or Curve.SurveyType = "PROPOSAL" Then
                            SlotID = CurXSurveys.Item(CStr(Curve.Well_ID)).SlotID
                        Else
                            SlotID = Curve.SlotID
                        End If
                        ' Iterating backwards lets rows be removed without skipping the next one.
                        ' Targets shaped HARD LINE, LEASE LINE, LITH or WAYPOINT3D, and targets
                        ' assigned to another slot, are dropped.
                        For i = curGridTable.Rows.Count - 1 To 0 Step -1
                            Dim TargetShape As String = curGridTable.Rows(i).Item("SHAPE")
                            If (TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" _
                            OrElse TargetShape = "LITH" OrElse TargetShape = "WAYPOINT3D") _
                            OrElse curGridTable.Rows(i).Item("slot_assigned") <> SlotID Then
                                curGridTable.Rows.Remove(curGridTable.Rows(i))
                            End If
                        Next

                        'We may need to add Latitude and longitude.If they have no values for any targets
                        curGridTable.Columns.Add("Latitude", GetType(String))
                        curGridTable.Columns.Add("Longitude", GetType(String))
                        curGridTable.Columns.Add("MapX", GetType(String))
                        curGridTable.Columns.Add("MapY", GetType(String))
                        curGridTable.Columns.Add("MapData", GetType(String))
                        If curGridTable.Rows.Count > 0 Then
                            For i = 0 To curGridTable.Rows.Count - 1
                                Dim gridrow As DataRow = curGridTable.Rows(i)

                                Dim mapX As String = ""
                                Dim mapY As String = ""
                                Dim mapDATA As String = ""
                                Dim strLat As String = ""
                                Dim strLon As String = ""

                                GetLatLongAndMapForTarget(Geo, CDbl(gridrow("Northing")), CDbl(gridrow("Easting")), strLat, strLon, mapX, mapY, mapDATA)
                                gridrow("Latitude") = strLat
                                gridrow("Longitude") = strLon
                                gridrow("MapX") = mapX
                                gridrow("MapY") = mapY
                                gridrow("MapData") = mapDATA
                                gridrow = Nothing
                            Next
                        End If
                        If curGridTable.Rows.Count > 0 Then
                            If Not CurveDrawn Then
                                Lastdrawn = CInt(YY.Y + 20)
                            End If
                            ' The header fields must be filled for the section before
                            ' DrawGridTable draws it.
                            FillHeader("TARGETS", HD11, HD22)
                            If Not DrawGridTable(YY, OffsetLast, Lastdrawn, e, "TARGETS") Then
                                Exit Sub
                            End If
                            CurveDrawn = False
                        End If
                    End If
                End If

                If CheckBox4.Checked = True AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "CASINGS") Then
                    ' The adapter's connection string is set to ConnectString before the fill.
                    ' Casings for this well load straight into frm3D's dataset table, and
                    ' curGridTable refers to that table itself.
                    frm3D.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
                    frm3D.TblWellPathCasingTableAdapter.FillByWellID(frm3D.DataSet_Target.tblWellPathCasing, CInt(Curve.Well_ID))
                    curGridTable = frm3D.DataSet_Target.tblWellPathCasing
                    If curGridTable.Rows.Count > 0 Then
                        If Not CurveDrawn Then
                            Lastdrawn = CInt(YY.Y + 20)
                        End If
                        FillHeader("CASINGS", HD11, HD22)
                        If Not DrawGridTable(YY, OffsetLast, Lastdrawn, e, "CASINGS") Then
                            Exit Sub
                        End If
                        CurveDrawn = False
                    End If
                End If

                If chkLithology.Checked = True AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "LITHOLOGY") Then
                    frm3D.TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
                    ' Lithology rows for the well come from FillByWellID_Eu into frm3D's formation
                    ' table.
                    frm3D.TblWellpathFormationTableAdapter.FillByWellID_Eu(frm3D.DataSet_Target.tblWellpathFormation, CInt(Curve.Well_ID))
                    curGridTable = frm3D.DataSet_Target.tblWellpathFormation
                    If curGridTable.Rows.Count > 0 Then
                        If Not CurveDrawn Then
                            Lastdrawn = CInt(YY.Y + 20)
                        End If
                        FillHeader("LITHOLOGY", HD11, HD22)
                        If Not DrawGridTable(YY, OffsetLast, Lastdrawn, e, "LITHOLOGY") Then
                            Exit Sub
                        End If
                        CurveDrawn = False
                    End If
                End If

                If chkHardLines.Checked = True AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "HARDLINE") Then
                    ' The hard-line list is rebuilt only when curIndexInGrid is -1; otherwise
                    ' curGridTable keeps whatever it already holds. Clone copies the TARGPOLY
                    ' schema, and Clear ensures no rows remain.
                    If curIndexInGrid = -1 Then   'Drawing Hardlines from TTARGET table
                        curGridTable = frm3D.DataSet_Target.TARGPOLY.Clone
                        curGridTable.Rows.Clear()
                        HardLineTable = frm3D.DataSet_Target.TARGETS.Copy
                        'check if hardline targets exist
                        Dim HdIDs As Integer = 0

                        Dim strHdids As String = ""
                        ' Backward scan keeps only HARD LINE targets and collects their IDs as
                        ' text. Rows with IDs 7 then 9 produce "9,7,", trimmed to "9,7".
                        For i = HardLineTable.Rows.Count - 1 To 0 Step -1
                            Dim TargetShape As String = HardLineTable.Rows(i).Item("SHAPE")
                            If TargetShape = "HARD LINE" Then
                                HdIDs += 1
                                strHdids = strHdids & (HardLineTable.Rows(i).Item("TARG_ID") & ",")
                            Else
                                HardLineTable.Rows.Remove(HardLineTable.Rows(i))
                            End If
                        Next
                        If strHdids.EndsWith(",") Then
                            strHdids = strHdids.TrimEnd(","c)
                        End If
                        If HdIDs > 0 Then
                            Dim arrthing() As String = strHdids.Split(CChar(","))
                            ' For each hard-line target, its polygon points are loaded into
                            ' frm3D's TARGPOLY table and appended to curGridTable as value arrays,
                            ' target by target in the order the IDs were collected.
                            For jj = 0 To arrthing.GetUpperBound(0)
                                frm3D.TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
                                frm3D.TARGPOLYTableAdapter.FillByTargIDAsc(frm3D.DataSet_Target.TARGPOLY, CInt(arrthing(jj)))
                                If frm3D.DataSet_Target.TARGPOLY.Rows.Count > 0 Then
                                    For ii = 0 To frm3D.DataSet_Target.TARGPOLY.Rows.Count - 1
                                        curGridTable.Rows.Add(frm3D.DataSet_Target.TARGPOLY.Rows(ii).ItemArray)
                                    Next
                                End If

                            Next
                        End If
                    End If
                    If curGridTable.Rows.Count > 0 Then
                        If Not CurveDrawn Then
                            Lastdrawn = CInt(YY.Y + 20)
                        End If

                        FillHeader("HARDLINE", HD11, HD22)
                        If Not DrawGridTable(YY, OffsetLast, Lastdrawn, e, "HARDLINE") Then
                            Exit Sub
                        End If
                        CurveDrawn = False
                    End If
                End If

                If chkLeaseLines.Checked = True AndAlso _
                (strDrawingObject = "" Or strDrawingObject = "LEASELINE") Then
                    ' Same build as the hard lines, but collecting LEASE LINE targets;
                    ' HardLineTable is reused for the filtered copy.
                    If curIndexInGrid = -1 Then
                        curGridTable = frm3D.DataSet_Target.TARGPOLY.Clone
                        curGridTable.Rows.Clear()
                        HardLineTable = frm3D.DataSet_Target.TARGETS.Copy

                        Dim LHdIDs As Integer = 0
                        Dim strLHdids As String = ""
                        For i = HardLineTable.Rows.Count - 1 To 0 Step -1
                            Dim TargetShape As String = HardLineTable.Rows(i).Item("SHAPE")
                            If TargetShape = "LEASE LINE" Then
                                LHdIDs += 1
                                strLHdids = strLHdids & (HardLineTable.Rows(i).Item("TARG_ID") & ",")
                            Else
                                HardLineTable.Rows.Remove(HardLineTable.Rows(i))
                            End If
                        Next
                        If strLHdids.EndsWith(",") Then
                            strLHdids = strLHdids.TrimEnd(","c)
                        End If

                        If LHdIDs > 0 Then
                            Dim arrthing() As String = strLHdids.Split(CChar(","))
                            For jj = 0 To arrthing.GetUpperBound(0)
                                frm3D.TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
                                frm3D.TARGPOLYTableAdapter.FillByTargIDAsc(frm3D.DataSet_Target.TARGPOLY, CInt(arrthing(jj)))
                                If frm3D.DataSet_Target.TARGPOLY.Rows.Count > 0 Then
                                    For ii = 0 To frm3D.DataSet_Target.TARGPOLY.Rows.Count - 1
                                        curGridTable.Rows.Add(frm3D.DataSet_Target.TARGPOLY.Rows(ii).ItemArray)
                                    Next
                                End If
                            Next
                        End If
                    End If
                    If curGridTable.Rows.Count > 0 Then
                        If Not CurveDrawn Then
                            Lastdrawn = CInt(YY.Y + 20)
                        End If
                        FillHeader("LEASELINE", HD11, HD22)
                        If Not DrawGridTable(YY, OffsetLast, Lastdrawn, e, "LEASELINE") Then
                            Exit Sub
                        End If
                        CurveDrawn = False
                    End If
                End If
            Else 'if radSurveyReport.Checked = True Or radProjectionOnly.Checked = True Then
                'CompRows

                If radDistanceReport.Checked = True Then
                    ' The distance report leaves an 8-unit gap before its first row.
                    YY.Y += 8
                    Dim rowcount As Integer = CompRows.GetUpperBound(0)
                    Dim drawnRows As Integer = 0
                    For i2 = StartSurv To rowcount
                        Dim xRow As DataRow = CompRows(i2)
                        With xRow
                            ' Only rows flagged as a centre-to-centre, ellipse or
                            ' separation-factor minimum, or with criticality at or above
                            ' minCriticality, are printed.
                            If Not (.Item("MinCC") = True OrElse .Item("MinES") = True OrElse .Item("MinSF") = True _
                                        OrElse .Item("Criticality") >= minCriticality) Then Continue For

                        End With
                        ' Rows where MD equals ToMD and both distance and separation factor are
                        ' zero, all compared at four decimals, are skipped.
                        If Math.Round(xRow("MD"), 4) = Math.Round(xRow("ToMD"), 4) And Math.Round(xRow("Dist"), 4) = 0 And Math.Round(xRow("SepFactor"), 4) = 0 Then
                            Continue For

                        End If


                        ' drawnRows counts only printed rows and restarts on each page, so a
                        ' spacer follows every fifth printed row. A break taken at a spacer keeps
                        ' StartSurv = i2, so the row is retested on the next page.
                        If drawnRows > 0 AndAlso drawnRows Mod 5 = 0 Then
                            YY = DRAWTHETEXT("", "BOLD", "ARIAL", FontSize, hdrBrush, "Left", marginLeft + 4, Lastdrawn)
                            OffsetLast = CInt(YY.Y)
                            Lastdrawn = GetnextY(YY, i2)

                            If i2 < rowcount AndAlso Lastdrawn > (intPrintAreaHeight + marginTop) - 16 Then
                                WritePageNumber(hdrBrush)

                                Lastdrawn = 110
                                YY.Y = 110
                                PageNo = PageNo + 1
                                NumericUpDown1.Maximum = PageNo + 1
                                Label5.Text = " of " & (PageNo + 1).ToString
                                StartSurv = i2
                                e.HasMorePages = True
                                Exit Sub
                            Else
                                Lastdrawn = OffsetLast
                            End If
                        End If

                        Dim intCurveID As Integer = xRow("CurveID")
                        ' Both stations of the comparison row are copied into InfoStation values,
                        ' and GetProximityInfo turns them into the PIH values used by the "-/+
                        ' N-Plane " column.
                        Dim InfoUp As New InfoStation, InfoLo As New InfoStation
                        With xRow
                            InfoUp.Inc = .Item("Inc1")
                            InfoUp.Azm = .Item("Azm1")
                            InfoUp.EW = .Item("EW1")
                            InfoUp.NS = .Item("NS1")
                            InfoUp.TVD = .Item("TVD1")
                            InfoLo.Inc = .Item("Inc2")
                            InfoLo.Azm = .Item("Azm2")
                            InfoLo.EW = .Item("EW2")
                            InfoLo.NS = .Item("NS2")
                            InfoLo.TVD = .Item("TVD2")
                        End With

                        Dim PIH As ProximityStuff = GetProximityInfo(InfoUp, InfoLo)

                        Dim svystartEWNS2TVDx As Integer = 0
                        Dim centerXpos As Integer
                        Dim leftXpos As Integer
                        For j = 0 To i3
                            centerXpos = svystartEWNS2TVDx + ColumnsWidth(j) / 2 + marginLeft
                            varYYNext = svystartEWNS2TVDx + ColumnsWidth(j) + marginLeft
                            leftXpos = svystartEWNS2TVDx + marginLeft + 10
                            Dim RowIDEAL As DataRow = xRow
                            Select Case HD1(ColsList(j)).Itemstr
                                Case "Structure-Slot-Wellname "
                                    Dim s As String = ""
                                    Dim s2 As String = ""
                                    ' Built as structure-slot-wellname. A slot or structure
                                    ' without a matching row leaves that part empty, for example
                                    ' "<structure>--<well>". The text is drawn at the fixed X 55,
                                    ' not at the column's position.
                                    Dim nameWellName As String = CurXSurveys(CStr(intCurveID)).Curvename
                                    Dim strID As String = CurXSurveys(CStr(intCurveID)).SlotID
                                    Dim strStruc As String = CurXSurveys(CStr(intCurveID)).STRUCTID
                                    Dim Slottable As Dataset_Target.SlotsRow
                                    If Not frm3D.DataSet_Target.Slots Is Nothing Then
                                        If frm3D.DataSet_Target.Slots.Rows.Count > 0 Then
                                            Slottable = frm3D.DataSet_Target.Slots.FindBySLOT_ID(CInt(strID))
                                            If Not Slottable Is Nothing Then
                                                s = Slottable.Slot_Name
                                            End If
                                        End If
                                    End If
                                    Dim Structabel As Dataset_Target.StructRow
                                    If Not frm3D.DataSet_Target.Struct Is Nothing Then
                                        If frm3D.DataSet_Target.Struct.Rows.Count > 0 Then
                                            Structabel = frm3D.DataSet_Target.Struct.FindByStruct_ID(CInt(strStruc))
                                            If Not Structabel Is Nothing Then
                                                s2 = Structabel.Structure_Name
                                            End If
                                        End If
                                    End If
                                    YY = DRAWTHETEXT(s2 & "-" & s & "-" & nameWellName, "NORMAL", "ARIAL", FontSize, hdrBrush, "LEFT", CInt(55), CInt(Lastdrawn))

                                Case "Measured Depth "
                                    YY = DRAWTHETEXT(Format(RowIDEAL("MD"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                Case "Offset MD "
                                    YY = DRAWTHETEXT(Format(RowIDEAL("ToMD"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                Case "Criticality/ Warning "
                                    Dim WCol As SolidBrush = Nothing
                                    ' Criticality 2 to 5 selects a light green, light gray, light
                                    ' pink or magenta box behind the warning. The box is sized to
                                    ' "Level-5" in the 7 pt font and sits against the column's
                                    ' right edge, 2 units above the row.
                                    If RowIDEAL("Criticality") > 1 Then
                                        Select Case RowIDEAL("Criticality")
                                            Case 2
                                                WCol = New SolidBrush(Color.LightGreen)
                                            Case 3
                                                WCol = New SolidBrush(Color.LightGray)
                                            Case 4
                                                WCol = New SolidBrush(Color.LightPink)
                                            Case 5
                                                WCol = New SolidBrush(Color.Magenta)
                                        End Select
                                        Dim S As SizeF = e.Graphics.MeasureString("Level-5", cellMeasureFont)
                                        e.Graphics.FillRectangle(WCol, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                        WCol.Dispose()
                                    End If
                                    YY = DRAWTHETEXT(RowIDEAL("Warning"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                Case "Between Centers "
                                    ' A row flagged as the centre-to-centre minimum prints in bold
                                    ' red at 8.4 pt. A red outline sized with the same bold font
                                    ' is drawn around it.
                                    If Not RowIDEAL("minCC") Then
                                        YY = DRAWTHETEXT(Format(RowIDEAL("Dist"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Else
                                        YY = DRAWTHETEXT(Format(RowIDEAL("Dist"), "0.00"), "BOLD", "ARIAL", FontSize * 1.2, RedBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Dim S As SizeF = e.Graphics.MeasureString(Format(RowIDEAL("Dist"), "0.00"), cellBoldMeasureFont)
                                        e.Graphics.DrawRectangle(Pens.Red, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                    End If

                                Case "Between Ellipses "
                                    Dim S As SizeF
                                    If RowIDEAL("minES") Then
                                        ' Ellipse separation is Dist minus both sigmas. Dist 25
                                        ' with sigmas 6 and 4 prints 15.00; Dist 8 prints -2.00,
                                        ' and any negative value prints in red.
                                        YY = DRAWTHETEXT(Format(RowIDEAL("Dist") - (RowIDEAL("Sigma1") + RowIDEAL("Sigma2")), "0.00"), "BOLD", "ARIAL", FontSize * 1.2, RedBrush, "RIGHT", varYYNext, Lastdrawn)
                                        S = e.Graphics.MeasureString(Format(RowIDEAL("Dist") - (RowIDEAL("Sigma1") + RowIDEAL("Sigma2")), "0.00"), cellBoldMeasureFont)
                                        e.Graphics.DrawRectangle(Pens.Red, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                    Else
                                        YY = DRAWTHETEXT(Format(RowIDEAL("Dist") - (RowIDEAL("Sigma1") + RowIDEAL("Sigma2")), "0.00"), "NORMAL", "ARIAL", FontSize, IIf(RowIDEAL("Dist") - (RowIDEAL("Sigma1") + RowIDEAL("Sigma2")) < 0, RedBrush, hdrBrush), "RIGHT", varYYNext, Lastdrawn)
                                    End If

                                Case "Separation Factor "
                                    Dim s1 As Double = RowIDEAL("Sigma1")
                                    Dim s2 As Double = RowIDEAL("Sigma2")
                                    Dim nsf As Double = RowIDEAL("minSF")
                                    ' When both sigmas round to 0.00 there is no ellipse to
                                    ' compare, so dashes print. Otherwise a flagged minimum prints
                                    ' boxed in bold red, and a factor below 1 prints in red.
                                    If Math.Round(RowIDEAL("Sigma1"), 2) = 0 And Math.Round(RowIDEAL("Sigma2"), 2) = 0 Then
                                        YY = DRAWTHETEXT("-------", "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Else
                                        If RowIDEAL("minSF") Then
                                            YY = DRAWTHETEXT(Format(RowIDEAL("SepFactor"), "0.00"), "BOLD", "ARIAL", FontSize * 1.2, RedBrush, "RIGHT", varYYNext, Lastdrawn)
                                            Dim S As SizeF = e.Graphics.MeasureString(Format(RowIDEAL("SepFactor"), "0.00"), cellBoldMeasureFont)
                                            e.Graphics.DrawRectangle(Pens.Red, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                        Else
                                            YY = DRAWTHETEXT(Format(RowIDEAL("SepFactor"), "0.00"), "NORMAL", "ARIAL", FontSize, IIf(RowIDEAL("SepFactor") < 1, RedBrush, hdrBrush), "RIGHT", varYYNext, Lastdrawn)
                                        End If
                                    End If
                                Case "To Curve "
                                    YY = DRAWTHETEXT(RowIDEAL("Curvename").ToString, "NORMAL", "ARIAL", FontSize, hdrBrush, "LEFT", leftXpos, Lastdrawn)
                                Case "-/+ N-Plane "
                                    YY = DRAWTHETEXT(Format(PIH.AH, "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                Case Else

                            End Select
                            RowIDEAL = Nothing
                            svystartEWNS2TVDx += ColumnsWidth(j)
                        Next
                        ' The counter advances only for printed rows; it drives the spacer every
                        ' fifth row.
                        drawnRows += 1
                        OffsetLast = CInt(YY.Y)
                        Lastdrawn = GetnextY(YY, i2)

                        ' Normal overflow: this row is finished, so the next page resumes at i2 +
                        ' 1.
                        If Lastdrawn > (intPrintAreaHeight + marginTop) - 16 And i2 < rowcount Then
                            'end of page, set start for next page
                            WritePageNumber(hdrBrush)

                            Lastdrawn = 110
                            YY.Y = 110
                            PageNo = PageNo + 1
                            NumericUpDown1.Maximum = PageNo + 1
                            Label5.Text = " of " & (PageNo + 1).ToString
                            StartSurv = i2 + 1
                            e.HasMorePages = True
                            Exit Sub
                        Else
                            YY.Y = OffsetLast
                            Lastdrawn = OffsetLast
                            e.HasMorePages = False
                        End If
                    Next 'next i2 row
                ElseIf radLeastDist.Checked = True Then


                    ' The tool types and critical summary print only on the header page, followed by
                    ' the anticollision column header.
                    If PageNo = 0 Or (PageNo = 1 And chkCoverPage.Checked = True) Then
                        ' A 20-unit gap is added, then the tool types and a critical summary print
                        ' below it.
                        YY.Y += 20
                        Lastdrawn = CInt(YY.Y)
                        PrintToolTypes(YY, hdrBrush)

                        YY.Y += 3
                        Lastdrawn = CInt(YY.Y)

                        ' The summary takes tblLadderPlot rows flagged as any minimum or with
                        ' criticality 4 or more, sorted by structure, slot, curve and MD.
                        Dim Rows() As Data.DataRow = frm3D.DatasetSeparationFactor.Tables("tblLadderPlot").Select(
                                            "MinCC=True or MinES=True or MinSF=True or Criticality>=4",
                                            "StructID ASC, SlotID ASC, CurveID ASC, MD ASC")

                        PrintCriticalSummary(Rows, e, YY, 7, hdrBrush, Lastdrawn, varYYNext, False)

                        DrawTheHeader(CInt(YY.Y + 20), hdrBrush, YY, radSurveyReport.Checked)
                        ' The comparison rows start 70 units below the column header.
                        Lastdrawn = CInt(YY.Y + 70)
                    End If

                    Dim bolMark As Boolean = False
                    Dim TotalLengthSEL As Double = 0
                    ' When the reference curve is the working curve, rows whose From MD lies
                    ' beyond that curve's last station are printed in bold blue. With a last MD of
                    ' 3500, a row at 3600 is highlighted.
                    If RefCurveID = indexWorkCurve Then
                        bolMark = True
                        TotalLengthSEL = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).MD
                    End If
                    Dim rowcount As Integer = CompRows.GetUpperBound(0)
                    Dim drawnRows As Integer = 0
                    Dim inMR As Boolean = False
                    For i2 = StartSurv To rowcount

                        ' Starting from the first row resets the compared curve to that row's
                        ' CurveID.
                        If i2 = 0 Then
                            curComparedID = CompRows(0)("CurveID")
                        End If

                        Dim xRow As DataRow = CompRows(i2)
                        Dim InfoUp As New InfoStation, InfoLo As New InfoStation


                        With xRow
                            InfoUp.Inc = .Item("Inc1")
                            InfoUp.Azm = .Item("Azm1")
                            InfoUp.EW = .Item("Ew1")
                            InfoUp.NS = .Item("NS1")
                            InfoUp.TVD = .Item("TVD1")

                            InfoLo.Inc = .Item("Inc2")
                            InfoLo.Azm = .Item("Azm2")
                            InfoLo.EW = .Item("EW2")
                            InfoLo.NS = .Item("NS2")
                            InfoLo.TVD = .Item("TVD2")
                        End With
                        Dim PIH As ProximityStuff = GetProximityInfo(InfoUp, InfoLo)
                        ' Rows farther apart than the maximum in txtMaxDist are skipped. Val
                        ' returns 0 for non-numeric text, which skips every row with a positive
                        ' distance. A skipped row that is the last for its curve still forces a
                        ' page break, so each offset curve starts on a new page.
                        If PIH.Distance > Val(txtMaxDist.Text) Then
                            If i2 < rowcount AndAlso i2 >= 0 Then
                                If CompRows(i2)("CurveID") <> CompRows(i2 + 1)("CurveID") Then
                                    WritePageNumber(hdrBrush)

                                    ' Locals only; the call exits right after, and the next page
                                    ' recomputes its positions.
                                    Lastdrawn = 0
                                    YY.Y = 0
                                    PageNo = PageNo + 1
                                    NumericUpDown1.Maximum = PageNo + 1
                                    Label5.Text = " of " & (PageNo + 1).ToString
                                    StartSurv = i2 + 1
                                    curComparedID = CompRows(i2 + 1)("CurveID")
                                    e.HasMorePages = True
                                    Exit Sub
                                End If
                            End If
                            Continue For
                        End If
                        ' Forward-only mode keeps a row only when AH is below 0.001 or the centre
                        ' distance is less than twice Sigma1. Skipped rows still force the break
                        ' at a change of curve.
                        If chkShowForwardOnly.Checked Then
                            If Not (PIH.AH < 0.001 OrElse xRow("Dist") < xRow("Sigma1") * 2) Then
                                If i2 < rowcount AndAlso i2 >= 0 Then
                                    If CompRows(i2)("CurveID") <> CompRows(i2 + 1)("CurveID") Then
                                        WritePageNumber(hdrBrush)

                                        Lastdrawn = 0
                                        YY.Y = 0
                                        PageNo = PageNo + 1
                                        NumericUpDown1.Maximum = PageNo + 1
                                        Label5.Text = " of " & (PageNo + 1).ToString
                                        StartSurv = i2 + 1
                                        curComparedID = CompRows(i2 + 1)("CurveID")
                                        e.HasMorePages = True
                                        Exit Sub
                                    End If
                                End If
                                Continue For
                            End If
                        End If

                        ' A spacer follows every fifth printed row on the page. An overflow found
                        ' there keeps StartSurv = i2, so that row is printed first on the next
                        ' page.
                        If drawnRows > 0 AndAlso drawnRows Mod 5 = 0 Then
                            YY = DRAWTHETEXT("", "BOLD", "ARIAL", FontSize, hdrBrush, "Left", marginLeft + 4, Lastdrawn)
                            OffsetLast = CInt(YY.Y)
                            Lastdrawn = GetnextY(YY, i2)

                            If i2 < rowcount AndAlso Lastdrawn > (intPrintAreaHeight + marginTop) - 16 Then
                                WritePageNumber(hdrBrush)

                                Lastdrawn = 110
                                YY.Y = 110
                                PageNo = PageNo + 1
                                NumericUpDown1.Maximum = PageNo + 1
                                Label5.Text = " of " & (PageNo + 1).ToString
                                StartSurv = i2
                                e.HasMorePages = True
                                Exit Sub
                            Else
                                Lastdrawn = OffsetLast
                            End If
                        End If

                        Dim svystartEWNS2TVDx As Integer = 0
                        Dim centerXpos As Integer
                        Dim leftXpos As Integer

                        For j = 0 To i3

                            centerXpos = svystartEWNS2TVDx + ColumnsWidth(j) / 2 + marginLeft
                            varYYNext = svystartEWNS2TVDx + ColumnsWidth(j) + marginLeft
                            leftXpos = svystartEWNS2TVDx + marginLeft + 10

                            With xRow
                                Select Case HD1(ColsList(j)).Itemstr
                                    Case "From MD "
                                        If bolMark Then
                                            If .Item("MD") > TotalLengthSEL Then
                                                YY = DRAWTHETEXT(Format(.Item("MD"), "0.00"), "BOLD", "ARIAL", FontSize, dataBrush, "RIGHT", varYYNext, Lastdrawn)
                                            Else
                                                YY = DRAWTHETEXT(Format(.Item("MD"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                            End If
                                        Else
                                            YY = DRAWTHETEXT(Format(.Item("MD"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        End If

                                    Case "From NS "
                                        ' A missing coordinate prints as 0.00. The To NS, EW and
                                        ' TVD columns use the same rule.
                                        YY = DRAWTHETEXT(Format(IIf(IsDBNull(.Item("NS1")), 0, .Item("NS1")), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    Case "From EW "
                                        YY = DRAWTHETEXT(Format(IIf(IsDBNull(.Item("EW1")), 0, .Item("EW1")), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case "From TVD "
                                        YY = DRAWTHETEXT(Format(IIf(IsDBNull(.Item("TVD1")), 0, .Item("TVD1")), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case "Criticality/ Warning "
                                        Dim WCol As SolidBrush = Nothing
                                        If .Item("Criticality") > 1 Then
                                            Select Case .Item("Criticality")
                                                Case 2
                                                    WCol = New SolidBrush(Color.LightGreen)
                                                Case 3
                                                    WCol = New SolidBrush(Color.LightGray)
                                                Case 4
                                                    WCol = New SolidBrush(Color.LightPink)
                                                Case 5
                                                    WCol = New SolidBrush(Color.Magenta)
                                            End Select
                                            Dim S As SizeF = e.Graphics.MeasureString("Level-5", cellMeasureFont)
                                            e.Graphics.FillRectangle(WCol, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                            WCol.Dispose()
                                        End If
                                        YY = DRAWTHETEXT(.Item("Warning"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    Case "Between Centers "
                                        If Not .Item("minCC") Then
                                            YY = DRAWTHETEXT(Format(.Item("Dist"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Else
                                            YY = DRAWTHETEXT(Format(.Item("Dist"), "0.00"), "BOLD", "ARIAL", FontSize * 1.2, RedBrush, "RIGHT", varYYNext, Lastdrawn)
                                            Dim S As SizeF = e.Graphics.MeasureString(Format(.Item("Dist"), "0.00"), cellBoldMeasureFont)
                                            e.Graphics.DrawRectangle(Pens.Red, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                        End If

                                    Case "Between Ellipses "
                                        If .Item("minES") Then
                                            YY = DRAWTHETEXT(Format(.Item("Dist") - (.Item("Sigma1") + .Item("Sigma2")), "0.00"), "BOLD", "ARIAL", FontSize * 1.2, RedBrush, "RIGHT", varYYNext, Lastdrawn)
                                            Dim S As SizeF = e.Graphics.MeasureString(Format(.Item("Dist") - (.Item("Sigma1") + .Item("Sigma2")), "0.00"), cellBoldMeasureFont)
                                            e.Graphics.DrawRectangle(Pens.Red, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                        Else
                                            YY = DRAWTHETEXT(Format(.Item("Dist") - (.Item("Sigma1") + .Item("Sigma2")), "0.00"), "NORMAL", "ARIAL", FontSize, IIf(.Item("Dist") - (.Item("Sigma1") + .Item("Sigma2")) < 0, RedBrush, hdrBrush), "RIGHT", varYYNext, Lastdrawn)
                                        End If


                                    Case "SF "
                                        Dim s1 As Double = .Item("Sigma1")
                                        Dim s2 As Double = .Item("Sigma2")
                                        Dim nsf As Double = .Item("minSF")

                                        If Math.Round(.Item("Sigma1"), 2) = 0 And Math.Round(.Item("Sigma2"), 2) = 0 Then
                                            YY = DRAWTHETEXT("-------", "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                        Else
                                            If .Item("minSF") Then
                                                YY = DRAWTHETEXT(Format(.Item("SepFactor"), "0.00"), "BOLD", "ARIAL", FontSize * 1.2, RedBrush, "RIGHT", varYYNext, Lastdrawn)
                                                Dim S As SizeF = e.Graphics.MeasureString(Format(.Item("SepFactor"), "0.00"), cellBoldMeasureFont)
                                                e.Graphics.DrawRectangle(Pens.Red, varYYNext - 1 - S.Width, Lastdrawn - 2, S.Width, S.Height)
                                            Else
                                                YY = DRAWTHETEXT(Format(.Item("SepFactor"), "0.00"), "NORMAL", "ARIAL", FontSize, IIf(.Item("SepFactor") < 1, RedBrush, hdrBrush), "RIGHT", varYYNext, Lastdrawn)
                                            End If
                                        End If
                                    ' The minimum separation is the sum of both sigmas. The
                                    ' Reference and Offset columns show each sigma alone.
                                    Case "Minimum Separation "
                                        YY = DRAWTHETEXT(Format(.Item("Sigma1") + .Item("Sigma2"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    Case "Reference "
                                        YY = DRAWTHETEXT(Format(.Item("Sigma1"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case "Offset "
                                        YY = DRAWTHETEXT(Format(.Item("Sigma2"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    Case "To MD "
                                        YY = DRAWTHETEXT(Format(.Item("ToMD"), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case "To NS "
                                        YY = DRAWTHETEXT(Format(IIf(IsDBNull(.Item("NS2")), 0, .Item("NS2")), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    Case "To EW "
                                        YY = DRAWTHETEXT(Format(IIf(IsDBNull(.Item("EW2")), 0, .Item("EW2")), "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)

                                    Case "To TVD "
                                        Dim TVD2 As Double = 0
                                        If IsDBNull(.Item("TVD2")) Then
                                            TVD2 = 0
                                        Else
                                            ' The offset TVD is shifted by its curve's Subsea
                                            ' value from CurXSurveys. TVD 2000 with Subsea -45
                                            ' prints 1955.00.
                                            TVD2 = .Item("TVD2") + CurXSurveys(CStr(.Item("CurveID"))).Subsea
                                        End If

                                        YY = DRAWTHETEXT(Format(TVD2, "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case "Highside Toolface "
                                        YY = DRAWTHETEXT(Format(PIH.Toolface, "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case "-/+ N-Plane "
                                        YY = DRAWTHETEXT(Format(PIH.AH, "0.00"), "NORMAL", "ARIAL", FontSize, hdrBrush, "RIGHT", varYYNext, Lastdrawn)
                                    Case Else

                                End Select
                            End With
                            svystartEWNS2TVDx += ColumnsWidth(j)
                        Next

                        drawnRows += 1
                        OffsetLast = CInt(YY.Y)
                        Lastdrawn = GetnextY(YY, i2)

                        ' After each printed row, a change of CurveID in the next row forces a new
                        ' page, and the compared curve is recorded for it. Only then is ordinary
                        ' overflow checked.
                        If i2 < rowcount AndAlso i2 >= 0 Then
                            If CompRows(i2)("CurveID") <> CompRows(i2 + 1)("CurveID") Then
                                WritePageNumber(hdrBrush)

                                Lastdrawn = 0
                                YY.Y = 0
                                PageNo = PageNo + 1
                                NumericUpDown1.Maximum = PageNo + 1
                                Label5.Text = " of " & (PageNo + 1).ToString
                                StartSurv = i2 + 1
                                curComparedID = CompRows(i2 + 1)("CurveID")
                                e.HasMorePages = True
                                Exit Sub
                            End If
                        End If

                        ' Normal overflow within one curve: the next page resumes at i2 + 1.
                        If Lastdrawn > (intPrintAreaHeight + marginTop) - 16 And i2 < rowcount Then
                            'end of page, set start for next page
                            WritePageNumber(hdrBrush)

                            Lastdrawn = 110
                            YY.Y = 110
                            PageNo = PageNo + 1
                            NumericUpDown1.Maximum = PageNo + 1
                            Label5.Text = " of " & (PageNo + 1).ToString
                            StartSurv = i2 + 1
                            e.HasMorePages = True
                            Exit Sub
                        Else
                            YY.Y = OffsetLast
                            Lastdrawn = OffsetLast
                            e.HasMorePages = False
                        End If
                    Next 'next i2 row
                End If
            End If

            ' Reached only after the row loops complete. The last page number is written, PageNo
            ' becomes the page count, and the selector maximum, the " of N" label and Label5.Tag
            ' all take that total.
            WritePageNumber(hdrBrush)

            PageNo = PageNo + 1
            NumericUpDown1.Maximum = PageNo
            Label5.Text = " of " & PageNo.ToString
            Label5.Tag = PageNo
        End If

        Finally
            ' Disposing here covers every exit path, including each Exit Sub page break above.
            hdrBrush.Dispose()
            RedBrush.Dispose()
            dataBrush.Dispose()
            f.Dispose()
            HeaderBackColor.Dispose()
            headerMeasureFont.Dispose()
            cellMeasureFont.Dispose()
            cellBoldMeasureFont.Dispose()
        End Try
    End Sub

End Class
