' Builds and shows a well survey report: on load the form commits pending grid edits in frm3D,
' reloads project data, adds per-slot NS/EW, latitude, longitude and convergence to a copy of the
' Slots table, restores saved options, and builds the report when a curve is selected.
' CreateReport attaches PrintSvyReport, InitPrint and endPrint to the shared PrintDocument pd and
' gives pd to the preview control; Print sends the same pd to a printer. PageNo is shared state:
' CreateReport, InitPrint and Print reset it, DrawCoverPage advances it, and Print copies it into
' TotPages after a refresh. The two WriteCenteredData overloads fill the same centred header lines
' for a slot, one from an ExcelOptions value and one from the form's own controls. blnLoading is
' cleared near the end of load, and the preview's resize handler ignores resizes while it is still
' set.
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    Private Sub frmSurveyReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckSecurity()
        lblDegree.Text = Chr(176)
        ' The projection controls are enabled when projection is turned on or the automatic
        ' projection flag is 1, and disabled otherwise.
        If curTurnOnProjection > 0 Or (ClassProjection.BitProjAutoFlag = 1) Then
            chkIncludeProjection.Enabled = True
            radProjectionOnly.Enabled = True
        Else
            chkIncludeProjection.Enabled = False
            radProjectionOnly.Enabled = False
        End If
        ' Any cell or row edit still open in frm3D's well grid is ended first, so the data read
        ' below includes it.
        If frm3D.GridWellData.CurrentCell IsNot Nothing Then
            If frm3D.GridWellData.CurrentCell.IsBeingEdited Then
                frm3D.GridWellData.CurrentCell.ParentRow.EndEdit()
            End If
        End If
        If frm3D.curGridRow IsNot Nothing Then
            frm3D.curGridRow.EndEdit()
        End If

        frm3D.StructTableAdapter.Connection.ConnectionString = ConnectString
        frm3D.StructTableAdapter.FillByProjectID(frm3D.DataSet_Target.Struct, CurProject.Project_ID)
        DataSet_Target.EnforceConstraints = False

        Try
            'get the path initially
            workingTemplate = ApplicationPath & "\Default Templates\ReportTemplate.fmt"
            ' default.fmt is copied only when ReportTemplate.fmt does not exist, so an existing
            ' working template is left as it is.
            If Not IO.File.Exists(workingTemplate) Then
                IO.File.Copy(ApplicationPath & "\Default Templates\default.fmt", workingTemplate, True)
            End If


            ' This only ever sets the flag; when the marker is absent, IsNoneForGeo keeps whatever
            ' value it already had.
            If CurProject.GeoMagnetics.Contains("|None|None|") Then IsNoneForGeo = True

            If IsNoneForGeo Then
                chkNorthArrow.Enabled = False
                CheckBox1.Enabled = False
                CheckBox2.Enabled = False
            Else
                chkNorthArrow.Enabled = True
                CheckBox1.Enabled = True
                CheckBox2.Enabled = True
            End If

            EnableControls()
            LoadSurveyNames()
            GetHeader(Curve)

            ResetCmbMD()
            ' Slotdata is a DataTable copy, so the five columns added here do not change frm3D's
            ' Slots table.
            Slotdata = frm3D.DataSet_Target.Slots.Copy
            Slotdata.Columns.Add("NS", GetType(Double))
            Slotdata.Columns.Add("EW", GetType(Double))
            Slotdata.Columns.Add("Latitude", GetType(String))
            Slotdata.Columns.Add("Longitude", GetType(String))
            Slotdata.Columns.Add("IsRefSlot", GetType(Boolean))
            Dim ns, ew As Double
            If Slotdata.Rows.Count > 0 Then
                For idx As Integer = 0 To Slotdata.Rows.Count - 1
                    Dim currow As DataRow = Slotdata.Rows(idx)
                    Dim Latitude As String = ""
                    Dim Longitude As String = ""
                    Dim convergence As Double

                    ' ns, ew, Latitude, Longitude and convergence come back by reference from the
                    ' slot's GEOMAGNETICS string. Convergence is not among the added columns, so
                    ' it must already exist in the copied table; it is stored as text with five
                    ' decimals, e.g. 0.123456 becomes "0.12346".
                    GetNSEWLatLong(Geo, CStr(currow("GEOMAGNETICS")), ns, ew, Latitude, Longitude, True, convergence)
                    currow("NS") = ns
                    currow("EW") = ew
                    currow("Latitude") = Latitude
                    currow("Longitude") = Longitude
                    currow("Convergence") = Format(convergence, "0.00000")
                Next

            End If


            ' Each checkbox comes from a stored "True"/"False" string in the "SurveyReport"
            ' section and defaults to unchecked.
            CheckBox1.Checked = GetSetting(strAppName, "SurveyReport", "GeoDetics", CStr(False))
            CheckBox2.Checked = GetSetting(strAppName, "SurveyReport", "GeoMagnetics", CStr(False))
            CheckBox3.Checked = GetSetting(strAppName, "SurveyReport", "Targets", CStr(False))
            CheckBox4.Checked = GetSetting(strAppName, "SurveyReport", "Casings", CStr(False))
            chkLithology.Checked = GetSetting(strAppName, "SurveyReport", "Lithology", CStr(False))
            chkHardLines.Checked = GetSetting(strAppName, "SurveyReport", "HardLines", CStr(False))
            chkLeaseLines.Checked = GetSetting(strAppName, "SurveyReport", "LeaseLines", CStr(False))

            chkWithLith.Checked = GetSetting(strAppName, "SurveyReport", "chkWithLith", CStr(False))
            chkWithCasing.Checked = GetSetting(strAppName, "SurveyReport", "chkWithCasing", CStr(False))
            chkWithTarget.Checked = GetSetting(strAppName, "SurveyReport", "chkWithTarget", CStr(False))

            chkWith3DAnno.Checked = GetSetting(strAppName, "SurveyReport", "chkWith3DAnno", CStr(False))
            ' This value is replaced further down by frm3D's own max-distance text, which is the
            ' one that stays.
            txtMaxDist.Text = CStr(maxDistProximity)
            chkSubseaSwitch.Checked = SwitchSubsea
            cmbPaperSizes.Items.Add("Letter")
            cmbPaperSizes.Items.Add("A4")

            ' The increments are read from the "Survey Report" section, not the "SurveyReport"
            ' section used above. The default is 100 when LENUNIT is set, matching the "ft."
            ' labels, and 30 for metres.
            txtIncrement.Text = GetSetting(strAppName, "Survey Report", "IncrementStraight", CStr(IIf(LENUNIT, 100, 30)))
            txtIncrementCurve.Text = GetSetting(strAppName, "Survey Report", "IncrementCurve", CStr(IIf(LENUNIT, 100, 30)))
            txtAntiCol_Increment.Text = GetSetting(strAppName, "Survey Report", "AntiCol_Increment", CStr(IIf(LENUNIT, 100, 30)))
            If LENUNIT Then lblUnit.Text = "ft." Else lblUnit.Text = "m."
            If LENUNIT Then lblUnit2.Text = "ft." Else lblUnit2.Text = "m."
            If LENUNIT Then lblAntiCol_Unit.Text = "ft." Else lblAntiCol_Unit.Text = "m."
            ' The cut-off defaults to 85. A stored value that CDbl cannot convert throws here and
            ' jumps to the Catch, skipping every later load step.
            txtCutOffValue.Text = GetSetting(strAppName, "Survey Report", "MaxIncCutOff", CStr(85))
            maxTVDInc = CDbl(txtCutOffValue.Text)

            txtMaxDist.Text = frm3D.txtMaxDist.Text
            chkShowProjection.Checked = blnShowProjOnLeastDist

            ' An actual survey (SurveyType "SURVEY") passes False and gets a single increment. A
            ' plan, or no curve at all, passes True and gets separate straight and curve
            ' increments.
            ProcessInterpolateWithCP(IIf(Curve IsNot Nothing AndAlso Curve.SurveyType = "SURVEY", False, True))
            cmbCriticality.Text = minCriticality


            HavingLatLong = CheckLatLong()

            ' The error model is calculated and the report built only when a curve is selected;
            ' Curve.XSurvey and OriginalSurvey are copied into each other before the report is
            ' built.
            If Curve IsNot Nothing Then
                'backup original survey
                CalculateErrorModel(Curve)
                Curve.XSurvey.Copy(OriginalSurvey)
                OriginalSurvey.Copy(Curve.XSurvey)
                SurveyReportWithOptions()
                CreateReport()
            End If
            ' blnLoading is cleared only after the report is built, so preview resizes during the
            ' build do not call SetPages.
            blnLoading = False


            EnableTabs()
            If blnShowCPReport Then radCriticalPoints.Checked = True
            If SelectProjectionOnly = True Then
                radProjectionOnly.Checked = True
            End If


            ' The header colour is stored as an ARGB integer; if nothing is stored, white is used.
            Button2.BackColor = Color.FromArgb(CInt(GetSetting(strAppName, "Colors", "HeadColBackColor", CStr(Color.White.ToArgb))))


        Catch ex As Exception
            ' The stack trace is shown only in DebugMode. The remaining load steps do not run.
            blnLoading = False
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace) Else MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True as soon as any ListBox2 item contains "Lat" or "Long" (case-sensitive, so
    ''' "Latitude" matches); an empty list gives False.
    ''' </summary>
    Private Function CheckLatLong() As Boolean
        If ListBox2.Items.Count = 0 Then Return False

        For i As Integer = 0 To ListBox2.Items.Count - 1
            If ListBox2.Items(i).ToString.Contains("Lat") Then
                Return True
            ElseIf ListBox2.Items(i).ToString.Contains("Long") Then
                Return True
            End If
        Next
        Return False

    End Function


    ''' <summary>
    ''' The increment fields are usable only while the interpolated-survey option is checked. The
    ''' curve increment is also usable only when blnChecked is True: with interpolation checked and
    ''' an actual survey, blnChecked is False, the label reads "Increment:" and the curve box stays
    ''' disabled.
    ''' </summary>
    Private Sub ProcessInterpolateWithCP(ByVal blnChecked As Boolean)
        If blnChecked Then
            lblIncrement1.Text = "Straight:"

        Else
            lblIncrement1.Text = "Increment:"

        End If
        lblIncrement1.Enabled = radInterpolateSurvey.Checked
        txtIncrement.Enabled = radInterpolateSurvey.Checked
        lblUnit.Enabled = radInterpolateSurvey.Checked

        lblIncrement2.Enabled = radInterpolateSurvey.Checked And blnChecked
        txtIncrementCurve.Enabled = radInterpolateSurvey.Checked And blnChecked
        lblUnit2.Enabled = radInterpolateSurvey.Checked And blnChecked

    End Sub
    ''' <summary>
    ''' Shows the hard margins and page margins of the printer's default page settings in a message
    ''' box, in PageSettings units (hundredths of an inch).
    ''' </summary>
    Private Sub ShowMargins()
        With pd.PrinterSettings.DefaultPageSettings
            MsgBox("Hard Margin X =" & .HardMarginX.ToString & vbLf & "Hard Margin Y =" & .HardMarginY.ToString & vbLf & _
                "Margin Left=" & .Margins.Left.ToString & vbLf & _
                "Margin Right =" & .Margins.Right.ToString & vbLf & _
                "Margin Top=" & .Margins.Top.ToString & vbLf & _
                "Margin Bottom =" & .Margins.Bottom.ToString)
        End With
    End Sub
    ''' <summary>
    ''' Shows the print dialog for pd and, on OK, prints all pages to the chosen printer; a
    ''' Win32Exception ends the method without a message.
    ''' </summary>
    Private Sub Print()
        Try
            PrintDialog1.Document = pd
            PrintDialog1.PrinterSettings = pd.PrinterSettings
            RefreshReport()
            With PrintDialog1
                .AllowCurrentPage = True
                .AllowPrintToFile = False
                .AllowSomePages = True
                .AllowSelection = True
                .ShowHelp = True
            End With
            ' TotPages takes the page count that PageNo holds after RefreshReport, before PageNo
            ' is reset for the real print run.
            TotPages = PageNo
            frm3D.RenderTV(0, True)
            If PrintDialog1.ShowDialog = DialogResult.OK Then
                PageNo = 0
                ' The document goes to the printer, not through the preview's own controller (Mono's
                ' preview control gives the document its controller, whose new pages would drop the
                ' images the preview still shows); the preview then takes the document back.
                pd.PrintController = New Printing.StandardPrintController
                pd.Print()
                PrintPreviewControl1.Document = pd
            End If

        Catch ex As System.ComponentModel.Win32Exception

        End Try
    End Sub

    ''' <summary>
    ''' While the form is loading this does nothing; afterwards, with automatic layout on, the
    ''' preview is laid out again for the number of pages already rendered.
    ''' </summary>
    Private Sub printPreviewControl1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintPreviewControl1.SizeChanged
        If blnLoading Then Exit Sub

        If menuAuto.Checked Then SetPages(m_numberOfPagesRendered)
    End Sub

    ''' <summary>
    ''' Sets the document name and orientation on both the document's and the printer's default page
    ''' settings, then attaches the page, begin and end handlers to pd.
    ''' </summary>
    Public Sub CreateReport()
        PageNo = 0
        Try
            With pd
                .DocumentName = "Survey Report"
                .DefaultPageSettings.Landscape = chkLandScape.Checked
                .PrinterSettings.DefaultPageSettings.Landscape = chkLandScape.Checked
            End With
            AddHandler pd.PrintPage, AddressOf PrintSvyReport
            AddHandler pd.BeginPrint, AddressOf InitPrint
            AddHandler pd.EndPrint, AddressOf endPrint

        Catch ex As Exception

        Finally
            ' The Finally block runs even if the page setup throws, so the preview still receives
            ' pd and a refresh.
            With PrintPreviewControl1
                .StartPage = PageNo
                StartSurv = CInt(INITSURV)
                .UseAntiAlias = True

                .Document = pd
                ' Index 0 is "Letter", which the load handler adds before it calls this method;
                ' with an empty list this line would throw.
                cmbPaperSizes.SelectedIndex = 0
                RefreshReport()
            End With

        End Try

    End Sub
    ''' <summary>
    ''' The cover-page flag is set again so the next pass over the document starts with a cover
    ''' page.
    ''' </summary>
    Sub endPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        blnCoverPagenotDrawn = True
        frm3D.RenderTV(0, True)
    End Sub
    ''' <summary>
    ''' Runs at the start of each print or preview pass: page numbering restarts at zero and the
    ''' cover page is drawn again.
    ''' </summary>
    Public Sub InitPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        blnCoverPagenotDrawn = True
        PageNo = 0

    End Sub
    ''' <summary>
    ''' Header lines come from ExcelOptions rather than from the form's controls; the caller's
    ''' Headerrow array must be large enough for the highest index filled. Example: a survey report
    ''' with a legal description, interpolation of an actual survey and mining mode fills rows 0 to
    ''' 8, so it needs 9 elements.
    ''' </summary>
    Public Sub WriteCenteredData(ByRef S As XSurv, ByRef Headerrow() As String, Options As ExcelOptions)
        Dim currentRow As DataRow = frm3D.DataSet_Target.Slots.FindBySLOT_ID(S.SlotID)
        Dim Latitude As String = ""
        Dim Longitude As String = ""

        Dim GeoMagnetic = CurProject.GeoMagnetics
        Dim geoMag = GeoMagnetic.Split("|")
        ' The split needs at least 33 fields before field 32 (the user-input flag) is read; fields
        ' 33 and 34 are used as map X and Y only when present.
        If geoMag.GetUpperBound(0) >= 32 AndAlso geoMag(32) <> "" Then
            Geo.UsingUserInput = geoMag(32)
            If geoMag.GetUpperBound(0) >= 34 Then Geo.MapX = geoMag(33) : Geo.MapY = geoMag(34)
        Else
            Geo.UsingUserInput = False
        End If
        Dim offset As Integer
        With Geo
            .Grid_Easting_X = CDbl(currentRow("Easting"))
            .Grid_Northing_Y = CDbl(currentRow("Northing"))
            .DoGeodeticCalculations(False)
            Dim strNorthing As String = ""
            Dim strEasting As String = ""
            Dim StrGridName As String = ""
            Dim strAnglePnt As String = ""
            Dim strMapName As String = ""

            ' Only the Field viewer recalculates the legal description. In other viewers
            ' strLegalDescription keeps its earlier value, and that value is still tested below.
            If intViewer = TypeUsage.Field Then strLegalDescription = Geo.GetMapCoordinates(strNorthing, strEasting, StrGridName, strMapName, strAnglePnt, False)
            Latitude = Geo.DecimaltoDMS(.Input_DecLatitude, True)
            Longitude = Geo.DecimaltoDMS(.Input_DecLongitude, False)

        End With

        Headerrow(0) = "Calculated by HawkEye Software"
        Headerrow(1) = "Minimum Curvature Method"
        ' Distance reports skip the location lines, so Direction Reference goes to row 2.
        If Options.radLeastDistance Or Options.RadDistanceReport Then
            offset = 2
        Else
            Headerrow(2) = "Vertical Section Plane " & Format$(CDbl(CurProject.VSPAngle), "0.00") & Chr(176)
            ' Northing and Easting are divided by Geo.InternalConversion and shown to two decimals
            ' under the strGeodeticUnit label.
            Headerrow(3) = "Northing (" & strGeodeticUnit & "): " & Format$(CDbl(currentRow("Northing").ToString) / Geo.InternalConversion, "0.00") & "   Easting (" & strGeodeticUnit & "): " & Format$(CDbl(currentRow("Easting").ToString) / Geo.InternalConversion, "0.00")
            ' An empty row 4 is kept when either coordinate is blank, so later rows do not move
            ' up.
            If Latitude = "" Or Longitude = "" Then
                Headerrow(4) = ""
            Else
                Headerrow(4) = "Latitude: " & Latitude & "   Longitude: " & Longitude

            End If

            offset = 5

            If strLegalDescription <> "" Then 'add legal description to header
                Headerrow(5) = "Well Location: " & strLegalDescription
                offset = 6
            Else
                offset = 5

            End If
        End If


        ' The direction line lands at offset 2, 5 or 6. A distance report then adds four lines at
        ' rows 3 to 6, and mining mode adds row 7.
        Headerrow(offset) = "Direction Reference: " & IIf(CurProject.NorthRef, "True North", "Grid North")
        If Options.radLeastDistance Or Options.RadDistanceReport Then

            offset += 1
            Headerrow(offset) = "Scan Method: True (Closest Approach 3D)"

            offset += 1
            Headerrow(offset) = "Error Surface: Elliptical Conic"

            offset += 1
            Headerrow(offset) = "Error Ellipsoids calculated at " & Sigma2D.ToString() & " sigma"

            offset += 1
            Headerrow(offset) = "Collision Ruleset: " & CurProject.RulesetName & "(See below)"


        End If
        ' AndAlso short-circuits, so Curve is read only when the interpolation option is set.
        If Options.radInterpolateSurvey AndAlso Curve.SurveyType = "SURVEY" Then
            offset += 1
            Headerrow(offset) = "Interpolated Survey Report"
        End If
        If Options.chkMiningMode Then
            offset += 1
            Headerrow(offset) = "Inclinations are output in Mining Mode"
        End If
    End Sub
    ''' <summary>
    ''' Builds the same header lines as the ExcelOptions overload, but reads the report type,
    ''' interpolation and mining mode from the form's own controls.
    ''' </summary>
    Public Sub WriteCenteredData(ByRef S As XSurv, ByRef Headerrow() As String)
        Dim currentRow As DataRow = frm3D.DataSet_Target.Slots.FindBySLOT_ID(S.SlotID)
        Dim Latitude As String = ""
        Dim Longitude As String = ""

        Dim GeoMagnetic = CurProject.GeoMagnetics
        Dim geoMag = GeoMagnetic.Split("|")
        If geoMag.GetUpperBound(0) >= 32 AndAlso geoMag(32) <> "" Then
            Geo.UsingUserInput = geoMag(32)
            If geoMag.GetUpperBound(0) >= 34 Then Geo.MapX = geoMag(33) : Geo.MapY = geoMag(34)
        Else
            Geo.UsingUserInput = False
        End If
        Dim offset As Integer
        With Geo
            .Grid_Easting_X = CDbl(currentRow("Easting"))
            .Grid_Northing_Y = CDbl(currentRow("Northing"))
            .DoGeodeticCalculations(False)
            Dim strNorthing As String = ""
            Dim strEasting As String = ""
            Dim StrGridName As String = ""
            Dim strAnglePnt As String = ""
            Dim strMapName As String = ""

            If intViewer = TypeUsage.Field Then strLegalDescription = Geo.GetMapCoordinates(strNorthing, strEasting, StrGridName, strMapName, strAnglePnt, False)
            Latitude = Geo.DecimaltoDMS(.Input_DecLatitude, True)
            Longitude = Geo.DecimaltoDMS(.Input_DecLongitude, False)

        End With

        Headerrow(0) = "Calculated by HawkEye Software"
        Headerrow(1) = "Minimum Curvature Method"
        If radLeastDist.Checked Or radDistanceReport.Checked Then
            offset = 2
        Else
            Headerrow(2) = "Vertical Section Plane " & Format$(CDbl(CurProject.VSPAngle), "0.00") & Chr(176)
            Headerrow(3) = "Northing (" & strGeodeticUnit & "): " & Format$(CDbl(currentRow("Northing").ToString) / Geo.InternalConversion, "0.00") & "   Easting (" & strGeodeticUnit & "): " & Format$(CDbl(currentRow("Easting").ToString) / Geo.InternalConversion, "0.00")
            If Latitude = "" Or Longitude = "" Then
                Headerrow(4) = ""
            Else
                Headerrow(4) = "Latitude: " & Latitude & "   Longitude: " & Longitude

            End If

            offset = 5

            If strLegalDescription <> "" Then 'add legal description to header
                Headerrow(5) = "Well Location: " & strLegalDescription
                offset = 6
            Else
                offset = 5

            End If
        End If


        Headerrow(offset) = "Direction Reference: " & IIf(CurProject.NorthRef, "True North", "Grid North")
        If radLeastDist.Checked Or radDistanceReport.Checked Then

            offset += 1
            Headerrow(offset) = "Scan Method: True (Closest Approach 3D)"

            offset += 1
            Headerrow(offset) = "Error Surface: Elliptical Conic"

            offset += 1
            Headerrow(offset) = "Error Ellipsoids calculated at " & Sigma2D.ToString() & " sigma"

            offset += 1
            Headerrow(offset) = "Collision Ruleset: " & CurProject.RulesetName & "(See below)"


        End If
        If radInterpolateSurvey.Checked AndAlso Curve.SurveyType = "SURVEY" Then
            offset += 1
            Headerrow(offset) = "Interpolated Survey Report"
        End If
        If chkMiningMode.Checked Then
            offset += 1
            Headerrow(offset) = "Inclinations are output in Mining Mode"
        End If
    End Sub
    ''' <summary>
    ''' Each cover page raises PageNo and updates the page selector's maximum and its " of N" label
    ''' to match.
    ''' </summary>
    Public Sub DrawCoverPage(ByRef e As System.Drawing.Printing.PrintPageEventArgs)
        Dim hght As Integer
        PageNo += 1
        NumericUpDown1.Maximum = PageNo
        Label5.Text = " of " & PageNo.ToString
        ' Survey-style reports get logos at the left and right margins plus a snapshot; distance
        ' and least-distance reports get a ladder plot instead.
        If radSurveyReport.Checked Or radProjectionOnly.Checked Or radInterpolateSurvey.Checked Or radCriticalPoints.Checked Then
            Dim rowN As Integer
            rowN = 0
            DrawTheLogo(e, marginLeft + 5, marginTop + 5, rowN, 0, CompanyLogoFilename, True)
            DrawTheLogo(e, marginLeft + intPrintAreaWidth, marginTop + 5, rowN, 0, CompanyLogoFilename, False)
            hght = IIf(intPrintAreaWidth > intPrintAreaHeight - 105, intPrintAreaHeight, intPrintAreaWidth)

            DrawSnapShot(e)
        ElseIf radDistanceReport.Checked Then
            hght = IIf(intPrintAreaWidth > intPrintAreaHeight - 105, intPrintAreaHeight, intPrintAreaWidth)

            DrawLadderPlot(e)

        ElseIf radLeastDist.Checked Then
            hght = IIf(intPrintAreaWidth > intPrintAreaHeight - 105, intPrintAreaHeight, intPrintAreaWidth)

            DrawLadderPlot(e)


        End If
    End Sub
End Class
