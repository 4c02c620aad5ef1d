' Builds the survey report form's controls in code and stacks each tab's controls in scrolling
' top-down panels.
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>The form's controls: report type and option tabs on the left, the page preview on the right.</summary>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        PrintDocument1 = New Printing.PrintDocument : PrintPreviewDialog1 = New PrintPreviewDialog : PrintPreviewControl1 = New PrintPreviewControl
        PrintDialog1 = New PrintDialog : PageSetupDialog1 = New PageSetupDialog : ColorDialog1 = New ColorDialog
        ToolTip1 = New ToolTip(components) : Timer1 = New Timer(components) With {.Interval = 1000}
        DataSet_Target = New Dataset_Target : SURVEYSBindingSource = New BindingSource(components) With {.DataSource = DataSet_Target, .DataMember = "SURVEYS"}
        SURVEYSTableAdapter = New Dataset_TargetTableAdapters.SURVEYSTableAdapter
        TblWellpathFormationTableAdapter = New Dataset_TargetTableAdapters.tblWellpathFormationTableAdapter
        AnnotationForCurvesTableAdapter = New Dataset_TargetTableAdapters.AnnotationForCurvesTableAdapter
        Dim Lbl = Function(t As String) New Label With {.Text = t, .AutoSize = True}
        Dim Btn = Function(t As String) New Button With {.Text = t, .AutoSize = True}
        Dim Chk = Function(t As String) New CheckBox With {.Text = t, .AutoSize = True}
        Dim Rad = Function(t As String) New RadioButton With {.Text = t, .AutoSize = True}
        Dim Txt = Function(t As String) New TextBox With {.Text = t, .Width = 60}
        ListBox1 = New ListBox With {.Height = 150, .Width = 140} : ListBox2 = New ListBox With {.Height = 150, .Width = 140}
        btnExport = Btn("Export CSV") : btnFromMD = Btn("From MD") : lblAvailable = Lbl("Available columns") : btnGetTemplate = Btn("Get Template")
        btnSaveTemplate = Btn("Save Template") : Label1 = Lbl("Title") : lblCentered = New TextBox With {.Multiline = True, .Height = 60, .Width = 280}
        chkLandScape = Chk("Landscape") : btnPrint = Btn("Print") : chkComments = Chk("Comments on their own line") : Label3 = Lbl("Surveys")
        ProjectSurveys = New ListBox With {.Height = 80, .Width = 280} : Label2 = Lbl("Start at MD") : btnLoadLogo = Btn("Load Logo")
        Label4 = Lbl("Report columns") : chkSnapShot = Chk("Snapshot") : chkCoverPage = Chk("Cover Page") : btnMakeDefault = Btn("Make Default")
        chkCoverPage.Name = "chkCoverPage" : chkLandScape.Name = "chkLandScape"   ' chkOptions_Click tells them by name
        lblCover = Lbl("Cover page text") : txtCoverPage = New TextBox With {.Multiline = True, .Height = 150, .Width = 280} : Label5 = Lbl(" of 1")
        chkNorthArrow = Chk("North Arrow") : cmbMD = New ComboBox With {.Width = 100}
        grpReportType = New GroupBox With {.Text = "Report", .Dock = DockStyle.Top, .Height = 130}
        radDistanceReport = Rad("Criticality Report") : radSurveyReport = Rad("Survey Report") : radLeastDist = Rad("Anticollision Report")
        radCriticalPoints = Rad("Critical Points") : radInterpolateSurvey = Rad("Interpolated Survey") : radProjectionOnly = Rad("Projection Only")
        radSurveyReport.Checked = True
        Label6 = Lbl("Reference curve") : Label7 = Lbl("Compared curves") : cmbRefCurve = New ComboBox With {.Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
        btnCreateReport = Btn("Create Report")
        CheckBox1 = Chk("Geodetics") : CheckBox2 = Chk("Geomagnetics") : CheckBox3 = Chk("Targets") : CheckBox4 = Chk("Casings")
        cmbPaperSizes = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList} : Label8 = Lbl("Paper")
        chkLithology = Chk("Lithology") : chkLeaseLines = Chk("Lease Lines") : chkHardLines = Chk("Hard Lines")
        lblIncrement1 = Lbl("Increment straight") : txtIncrement = Txt("") : lblUnit = Lbl("ft.") : lblUnit2 = Lbl("ft.")
        txtIncrementCurve = Txt("") : lblIncrement2 = Lbl("Increment curve") : chkWithLith = Chk("With lithology") : Label9 = Lbl("Max. inclination")
        chkShowProjection = Chk("Show projection") : txtMaxDist = Txt("")
        chkWithTarget = Chk("With targets") : chkWithCasing = Chk("With casings") : chkWith3DAnno = Chk("With 3D annotations")
        grpInterpolate = New GroupBox With {.Text = "Interpolation", .Width = 290, .Height = 230}
        btnKeepCurve = Btn("Keep Curve") : Button1 = Btn("Excel") : radGrid = Rad("Grid") : radLatLong = Rad("Lat/Long") : radGrid.Checked = True
        cmbCriticality = New ComboBox With {.Width = 60} : cmbCriticality.Items.AddRange({"1", "2", "3", "4", "5"})
        chkSubseaSwitch = Chk("Subsea positive up") : chkIncludeProjection = Chk("Include projection")
        chlProComparedCurves = New CheckedListBox With {.Width = 280, .Height = chlProComparedCurvesHeight, .CheckOnClick = True}
        chkGlossary = Chk("Glossary") : Button2 = Btn("Header Color") : chkMiningMode = Chk("Mining mode") : lblDegree = Lbl("°") : txtCutOffValue = Txt("")
        Label10 = Lbl("Minimum criticality") : Label11 = Lbl("Maximum distance") : chkAntiCol_InterpolatedSurveys = Chk("Interpolated surveys")
        lblAntiCol_Unit = Lbl("ft.") : txtAntiCol_Increment = Txt("") : chkShowForwardOnly = Chk("Forward only") : Label12 = Lbl("Increment")

        ' Preview toolbar: Tag "Print" and "PageSetup" are read by toolBar1_ButtonClick.
        toolbarImages = New ImageList(components)
        contextMenu1 = New ContextMenu
        menuAuto = New MenuItem("Auto") With {.Checked = True} : menu10 = New MenuItem("10%") : menu25 = New MenuItem("25%") : menu50 = New MenuItem("50%")
        menu75 = New MenuItem("75%") : menu100 = New MenuItem("100%") : menu150 = New MenuItem("150%") : menu200 = New MenuItem("200%")
        menu250 = New MenuItem("250%") : menu500 = New MenuItem("500%")
        contextMenu1.MenuItems.AddRange({menuAuto, menu10, menu25, menu50, menu75, menu100, menu150, menu200, menu250, menu500})
        tbtPrint = New ToolBarButton("Print") With {.Tag = "Print"}
        tlbtZoom = New ToolBarButton("Zoom") With {.Style = ToolBarButtonStyle.DropDownButton, .DropDownMenu = contextMenu1}
        separator2 = New ToolBarButton With {.Style = ToolBarButtonStyle.Separator}
        tbtOne = New ToolBarButton("1") : tbtTwo = New ToolBarButton("2") : tbtThree = New ToolBarButton("3") : tbtFour = New ToolBarButton("4") : tbtSix = New ToolBarButton("6")
        tbtPageSetup = New ToolBarButton("Page Setup") With {.Tag = "PageSetup"}
        toolBar1 = New ToolBar With {.Appearance = ToolBarAppearance.Flat, .TextAlign = ToolBarTextAlign.Right, .ImageList = toolbarImages}
        toolBar1.Buttons.AddRange({tbtPrint, tlbtZoom, separator2, tbtOne, tbtTwo, tbtThree, tbtFour, tbtSix, tbtPageSetup})
        NumericUpDown1.Minimum = 1 : NumericUpDown1.Maximum = 1 : NumericUpDown1.Width = 60
        Dim pnlPage As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 28}
        pnlPage.Controls.AddRange({New Label With {.Text = "Page", .AutoSize = True}, NumericUpDown1, Label5})
        PrintPreviewControl1.Dock = DockStyle.Fill

        mnuGetTemplate = New ToolStripMenuItem("Get Template") : mnuSaveTemplate = New ToolStripMenuItem("Save Template")
        mnuExportCSV = New ToolStripMenuItem("Export CSV") : mnuPrint = New ToolStripMenuItem("Print")
        PrintLastPageToolStripMenuItem = New ToolStripMenuItem("Print Last Page") : mnuLoadLogo = New ToolStripMenuItem("Load Logo")
        FileToolStripMenuItem = New ToolStripMenuItem("File")
        FileToolStripMenuItem.DropDownItems.AddRange({mnuGetTemplate, mnuSaveTemplate, mnuExportCSV, mnuLoadLogo, mnuPrint, PrintLastPageToolStripMenuItem})
        MenuStrip1 = New MenuStrip
        MenuStrip1.Items.Add(FileToolStripMenuItem)

        grpReportType.Controls.Add(Flow(radSurveyReport, radProjectionOnly, radInterpolateSurvey, radCriticalPoints, radDistanceReport, radLeastDist, chkIncludeProjection))
        grpInterpolate.Controls.Add(Flow(lblIncrement1, txtIncrement, lblUnit, lblIncrement2, txtIncrementCurve, lblUnit2, Label9, txtCutOffValue, lblDegree,
                                         chkWithLith, chkWithTarget, chkWithCasing, chkWith3DAnno, btnKeepCurve))
        Dim grid As New FlowLayoutPanel With {.AutoSize = True}
        grid.Controls.AddRange({radGrid, radLatLong})

        TabControl1 = New TabControl With {.Dock = DockStyle.Fill}
        tabListOfCurves = New TabPage("Columns") : tabHeader = New TabPage("Header") : tabCoverPage = New TabPage("Cover Page")
        tabExtraData = New TabPage("Extra Data") : tabProximity = New TabPage("Proximity")
        tabListOfCurves.Controls.Add(Flow(Label3, ProjectSurveys, Label2, cmbMD, btnFromMD, lblAvailable, ListBox1, Label4, ListBox2, grpInterpolate))
        tabHeader.Controls.Add(Flow(Label1, lblCentered, btnLoadLogo, chkLandScape, chkComments, chkSnapShot, chkNorthArrow, chkSubseaSwitch, chkMiningMode, chkGlossary,
                                    Label8, cmbPaperSizes, grid, Button2, btnGetTemplate, btnSaveTemplate, btnMakeDefault))
        tabCoverPage.Controls.Add(Flow(chkCoverPage, lblCover, txtCoverPage))
        tabExtraData.Controls.Add(Flow(CheckBox1, CheckBox2, CheckBox3, CheckBox4, chkLithology, chkHardLines, chkLeaseLines))
        tabProximity.Controls.Add(Flow(Label6, cmbRefCurve, Label7, chlProComparedCurves, Label10, cmbCriticality, Label11, txtMaxDist, chkShowProjection,
                                       chkShowForwardOnly, chkAntiCol_InterpolatedSurveys, Label12, txtAntiCol_Increment, lblAntiCol_Unit, btnCreateReport))
        TabControl1.TabPages.AddRange({tabListOfCurves, tabCoverPage, tabHeader, tabExtraData, tabProximity})

        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        pnlButtons.Controls.AddRange({btnPrint, btnExport, Button1})
        Dim pnlLeft As New Panel With {.Dock = DockStyle.Left, .Width = 320}
        pnlLeft.Controls.AddRange({TabControl1, grpReportType, pnlButtons})

        Text = "Survey Report"
        ClientSize = New Size(1100, 760)
        MainMenuStrip = MenuStrip1
        Controls.AddRange({PrintPreviewControl1, pnlPage, toolBar1, pnlLeft, MenuStrip1})
    End Sub

    Private Shared Function Flow(ParamArray c() As Control) As FlowLayoutPanel
        ' Each control gets its own row, and the panel scrolls when they overflow.
        Dim f As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        f.Controls.AddRange(c)
        Return f
    End Function
End Class
