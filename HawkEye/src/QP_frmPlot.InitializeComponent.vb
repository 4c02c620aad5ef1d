' Builds the quick plot window in code. Down the left are white picture boxes for the header,
' plan, vertical section, traveling cylinder view and footer. On the right is an anchored panel of
' button rows, option tabs and group boxes. Small factory functions create each control, add it to
' its parent and return it so it can be stored in a field. Grouped buttons, the origin radios and
' the option check boxes each share one handler. The traveling cylinder picture and its group
' start hidden, in the same places as the plan and section views and their options.
Partial Public Class QP_frmPlot

    ''' <summary>Creates the quick plot's controls, lays them out and joins their events.</summary>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        ToolTip1 = New ToolTip(components) : Timer1 = New Timer(components)
        OpenFileDialog1 = New OpenFileDialog : PrintDialog1 = New PrintDialog : PageSetupDialog1 = New PageSetupDialog
        PD = New Printing.PrintDocument
        SuspendLayout()
        Text = "Quick Plot" : Name = "QP_frmPlot" : KeyPreview = True
        ClientSize = New Size(1180, 860) : StartPosition = FormStartPosition.Manual

        HeaderPic = Pic("HeaderPic", Me, 0, 0, 900, 110) : LogoPic = Pic("LogoPic", HeaderPic, 4, 4, 100, 100)
        XYBorder = Pic("XYBorder", Me, 0, 110, 900, 320) : XYPLOTPic = Pic("XYPLOTPic", XYBorder, 40, 20, 820, 280)
        VertBorder = Pic("VertBorder", Me, 0, 430, 900, 330) : VertsecPic = Pic("VertsecPic", VertBorder, 40, 20, 820, 290)
        TRACKHEADERPIC = Pic("TRACKHEADERPIC", VertBorder, 40, 0, 820, 20)
        TCPic = Pic("TCPic", Me, 0, 110, 900, 650) : TCPic.Visible = False
        FooterPic = Pic("FooterPic", Me, 0, 760, 900, 100)

        Panel1 = New Panel With {.Name = "Panel1", .Location = New Point(905, 0), .Size = New Size(270, 860), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Controls.Add(Panel1)
        Panel2 = Pnl("Panel2", Panel1, 0, 0, 270, 60) : Panel3 = Pnl("Panel3", Panel1, 0, 60, 270, 60) : Panel5 = Pnl("Panel5", Panel1, 0, 120, 270, 30)
        butPVH = Btn("butPVH", Panel2, "P-VH", 0, 0, 44) : butPH = Btn("butPH", Panel2, "P-H", 44, 0, 44) : butPV = Btn("butPV", Panel2, "P-V", 88, 0, 44)
        butHVH = Btn("butHVH", Panel2, "L-VH", 132, 0, 44) : ButHH = Btn("ButHH", Panel2, "L-H", 176, 0, 44) : butHV = Btn("butHV", Panel2, "L-V", 220, 0, 44)
        ButTC = Btn("ButTC", Panel2, "TC", 0, 28, 44) : Button1 = Btn("Button1", Panel2, "Button1", 44, 28, 44) : Button2 = Btn("Button2", Panel2, "Close", 220, 28, 44)
        Button6 = Btn("Button6", Panel3, "Print", 0, 0, 66) : Button10 = Btn("Button10", Panel3, "Printer", 66, 0, 66)
        Button9 = Btn("Button9", Panel3, "Colours", 132, 0, 66) : Button3 = Btn("Button3", Panel3, "Reset", 198, 0, 66)
        btnPlotLabels = Btn("btnPlotLabels", Panel3, "Labels", 0, 28, 66) : btnAddText = Btn("btnAddText", Panel3, "Text", 66, 28, 66)
        AddImage = Btn("AddImage", Panel3, "Image", 132, 28, 66) : Button4 = Btn("Button4", Panel3, "PDF", 198, 28, 66)
        Button8 = Btn("Button8", Panel5, "Curves", 0, 0, 66) : Button11 = Btn("Button11", Panel5, "Move", 66, 0, 66)
        btnSaveTemplate = Btn("btnSaveTemplate", Panel5, "Save", 132, 0, 66) : btnGetTemplate = Btn("btnGetTemplate", Panel5, "Open", 198, 0, 66)
        Button5 = Btn("Button5", Panel5, "", 0, 0, 0) : Button5.Visible = False

        TabControl1 = New TabControl With {.Name = "TabControl1", .Location = New Point(0, 505), .Size = New Size(270, 350)}
        Panel1.Controls.Add(TabControl1)
        TabPage1 = New TabPage With {.Name = "TabPage1", .Text = "Plot Options"} : TabPage2 = New TabPage With {.Name = "TabPage2", .Text = "Projections"}
        TabControl1.TabPages.Add(TabPage1) : TabControl1.TabPages.Add(TabPage2)
        Panel4 = Pnl("Panel4", TabPage1, 0, 0, 262, 320) : Panel4.Dock = DockStyle.Fill
        pnlProjections = Pnl("pnlProjections", TabPage2, 0, 0, 262, 320)

        VertPlotGroup = Grp("VertPlotGroup", Panel1, "Vertical Section", 0, 150, 260, 150)
        radVertical = Rad("radVertical", VertPlotGroup, "Vertical", 6, 16) : Label1 = Lbl("Label1", VertPlotGroup, "Scale", 6, 40)
        numericupdown1 = Num("numericupdown1", VertPlotGroup, 60, 38) : lblVscale = Lbl("lblVscale", VertPlotGroup, "", 140, 40)
        Label2 = Lbl("Label2", VertPlotGroup, "Max TVD", 6, 66) : MaxTVD = Txt("MaxTVD", VertPlotGroup, 80, 64)
        Label8 = Lbl("Label8", VertPlotGroup, "VSP", 6, 92) : TXTVSP = Txt("TXTVSP", VertPlotGroup, 80, 90)
        vmingrid = Chk("vmingrid", VertPlotGroup, "Minor", 6, 118) : vmajgrid = Chk("vmajgrid", VertPlotGroup, "Major", 70, 118)
        vMAJORMINOR = Chk("vMAJORMINOR", VertPlotGroup, "Maj/Min", 134, 118) : btnVertAuto = Btn("btnVertAuto", VertPlotGroup, "Auto", 190, 88, 60)

        HorzGroup = Grp("HorzGroup", Panel1, "Plan View", 0, 300, 260, 200)
        radHorizontal = Rad("radHorizontal", HorzGroup, "Plan", 6, 16) : Label5 = Lbl("Label5", HorzGroup, "Scale", 6, 40)
        NumericUpDown2 = Num("NumericUpDown2", HorzGroup, 60, 38) : lblHScale = Lbl("lblHScale", HorzGroup, "", 140, 40)
        MinGrid = Chk("MinGrid", HorzGroup, "Minor", 6, 64) : MajGrid = Chk("MajGrid", HorzGroup, "Major", 70, 64) : MAJORMINOR = Chk("MAJORMINOR", HorzGroup, "Maj/Min", 134, 64)
        GroupBox1 = Grp("GroupBox1", HorzGroup, "Origin", 6, 88, 110, 100)
        ul = Rad("ul", GroupBox1, "", 8, 18) : uc = Rad("uc", GroupBox1, "", 40, 18) : ur = Rad("ur", GroupBox1, "", 72, 18)
        ML = Rad("ML", GroupBox1, "", 8, 44) : mc = Rad("mc", GroupBox1, "", 40, 44) : MR = Rad("MR", GroupBox1, "", 72, 44)
        LL = Rad("LL", GroupBox1, "", 8, 70) : lc = Rad("lc", GroupBox1, "", 40, 70) : LR = Rad("LR", GroupBox1, "", 72, 70)
        For Each r As RadioButton In GroupBox1.Controls : r.Width = 24 : Next
        Label3 = Lbl("Label3", HorzGroup, "EW:", 124, 96) : Label4 = Lbl("Label4", HorzGroup, "NS:", 124, 116)
        radZoom = Rad("radZoom", HorzGroup, "Zoom", 124, 136) : radMeasure = Rad("radMeasure", HorzGroup, "Measure", 124, 156)
        btnHorzAuto = Btn("btnHorzAuto", HorzGroup, "Auto", 190, 36, 60)

        CheckBox1 = Chk("CheckBox1", Panel4, "Landscape", 6, 5) : chkGeoDetics = Chk("chkGeoDetics", Panel4, "Geodetics", 6, 27)
        chkMagnetics = Chk("chkMagnetics", Panel4, "Magnetics", 6, 49) : chkLeaselines = Chk("chkLeaselines", Panel4, "Lease lines", 6, 71)
        chkHardlines = Chk("chkHardlines", Panel4, "Hard lines", 6, 93) : chkCasing = Chk("chkCasing", Panel4, "Casing", 6, 115)
        chkCasingList = Chk("chkCasingList", Panel4, "Casing list", 6, 137) : chkLithology = Chk("chkLithology", Panel4, "Lithology", 6, 159)
        chkLithologyList = Chk("chkLithologyList", Panel4, "Lithology list", 6, 181) : chkTargetList = Chk("chkTargetList", Panel4, "Target list", 6, 203)
        ChkCRpts = Chk("ChkCRpts", Panel4, "Critical points", 132, 5) : chkProjection = Chk("chkProjection", Panel4, "Projections", 132, 27)
        chkLogTrack = Chk("chkLogTrack", Panel4, "Log track", 132, 49) : chkWhiteout = Chk("chkWhiteout", Panel4, "Whiteout", 132, 71)
        chkShowCRPLines = Chk("chkShowCRPLines", Panel4, "CRP lines", 132, 93) : chkShowTargets = Chk("chkShowTargets", Panel4, "Targets", 132, 115)
        chkEllipse = Chk("chkEllipse", Panel4, "Ellipses", 132, 137) : chk3D = Chk("chk3D", Panel4, "3D view", 132, 159)
        chkShowNorthArrow = Chk("chkShowNorthArrow", Panel4, "North arrow", 132, 181) : chkShowTargets.Checked = True
        TextBox2 = Txt("TextBox2", Panel4, 6, 230) : Label6 = Lbl("Label6", Panel4, "", 132, 230) : Label7 = Lbl("Label7", Panel4, "", 132, 250)

        TCGroup = Grp("TCGroup", Panel1, "Traveling Cylinder", 0, 150, 260, 350) : TCGroup.Visible = False
        pnlTC = Pnl("pnlTC", TCGroup, 4, 16, 252, 330)
        GroupBox2 = Grp("GroupBox2", pnlTC, "Reference", 0, 0, 250, 44)
        radHighSide = Rad("radHighSide", GroupBox2, "High Side", 4, 16) : radGridNorth = Rad("radGridNorth", GroupBox2, "Grid N", 90, 16) : radTrueNorth = Rad("radTrueNorth", GroupBox2, "True N", 170, 16)
        For Each r As RadioButton In GroupBox2.Controls : r.Width = 78 : Next
        radRefPlan = Rad("radRefPlan", pnlTC, "Plan", 4, 48) : radAsDrilled = Rad("radAsDrilled", pnlTC, "As drilled", 100, 48)
        Label10 = Lbl("Label10", pnlTC, "From MD", 4, 76) : txtfromMD = Txt("txtfromMD", pnlTC, 80, 74)
        Label11 = Lbl("Label11", pnlTC, "To MD", 4, 100) : txtToMD = Txt("txtToMD", pnlTC, 80, 98)
        Label12 = Lbl("Label12", pnlTC, "Scale", 4, 126) : NumericUpDown_TCScale = Num("NumericUpDown_TCScale", pnlTC, 80, 124) : lblScale = Lbl("lblScale", pnlTC, "", 160, 126)
        Label14 = Lbl("Label14", pnlTC, "Step", 4, 152) : NumericUpDown_TCStep = Num("NumericUpDown_TCStep", pnlTC, 80, 150) : lblStep = Lbl("lblStep", pnlTC, "", 160, 152)
        Button12 = Btn("Button12", pnlTC, "<", 190, 148, 28) : Button7 = Btn("Button7", pnlTC, ">", 220, 148, 28)
        Label9 = Lbl("Label9", pnlTC, "Mag to HS", 4, 178) : txtMagtoHS = Txt("txtMagtoHS", pnlTC, 80, 176) : lblFlip = Lbl("lblFlip", pnlTC, "", 160, 178)
        lblTCUnit = Lbl("lblTCUnit", pnlTC, "", 200, 126)
        cmbEllipseInterval = New ComboBox With {.Name = "cmbEllipseInterval", .Location = New Point(80, 202), .Width = 80, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbEllipseInterval.Items.AddRange(New Object() {"50", "100", "200", "500", "1000"}) : pnlTC.Controls.Add(cmbEllipseInterval)
        chkShowNoGo = Chk("chkShowNoGo", pnlTC, "No-go zone", 4, 230) : chkIncludeTRUE = Chk("chkIncludeTRUE", pnlTC, "Ellipses", 120, 230)
        btnApply = Btn("btnApply", pnlTC, "Apply", 4, 258, 80) : Button13 = Btn("Button13", pnlTC, "Proximity", 90, 258, 80)

        tcPanel = Pnl("tcPanel", Me, 0, 0, 262, 320) : tcPanel.Visible = False
        pnlTCrads = Pnl("pnlTCrads", tcPanel, 0, 0, 262, 90)
        radTCPanel = Rad("radTCPanel", pnlTCrads, "Panel", 4, 4) : radQuad1 = Rad("radQuad1", pnlTCrads, "Q1", 90, 4) : radQuad2 = Rad("radQuad2", pnlTCrads, "Q2", 170, 4)
        radQuad3 = Rad("radQuad3", pnlTCrads, "Q3", 4, 26) : radQuad4 = Rad("radQuad4", pnlTCrads, "Q4", 90, 26) : radTCMax = Rad("radTCMax", pnlTCrads, "Max", 170, 26)
        radCircular = Rad("radCircular", pnlTCrads, "Circular", 4, 48)
        chShowEllipCylinders = Chk("chShowEllipCylinders", pnlTCrads, "Ellipse cylinders", 90, 48)
        Label13 = Lbl("Label13", pnlTCrads, "3D view", 4, 70) : Label15 = Lbl("Label15", pnlTCrads, "", 90, 70)
        Panel6 = Pnl("Panel6", tcPanel, 0, 90, 262, 4)

        ' Events that the pieces handle without a Handles clause.
        For Each b As Button In {butPVH, butPH, butPV, butHVH, ButHH, butHV} : AddHandler b.Click, AddressOf butPVH_Click : Next
        For Each r As RadioButton In {ul, uc, ur, ML, mc, MR, LL, lc, LR} : AddHandler r.CheckedChanged, AddressOf ul_CheckedChanged : Next
        AddHandler radZoom.CheckedChanged, AddressOf radZoom_CheckedChanged : AddHandler radMeasure.CheckedChanged, AddressOf radZoom_CheckedChanged
        AddHandler VertPlotGroup.EnabledChanged, AddressOf VertPlotGroup_EnabledChanged : AddHandler HorzGroup.EnabledChanged, AddressOf HorzGroup_EnabledChanged
        AddHandler MaxTVD.Validated, AddressOf MaxTVD_Validated
        AddHandler TXTVSP.GotFocus, AddressOf TXTVSP_GotFocus : AddHandler TXTVSP.LostFocus, AddressOf TXTVSP_LostFocus : AddHandler TXTVSP.Validated, AddressOf TXTVSP_Validated
        AddHandler Button3.Click, AddressOf Button3_Click : AddHandler Button4.Click, AddressOf Button4_Click : AddHandler Button6.Click, AddressOf Button6_Click
        AddHandler Button8.Click, AddressOf Button8_Click : AddHandler Button9.Click, AddressOf Button9_Click : AddHandler Button10.Click, AddressOf Button10_Click
        AddHandler Button11.Click, AddressOf Button11_Click : AddHandler btnPlotLabels.Click, AddressOf btnPlotLabels_Click : AddHandler btnAddText.Click, AddressOf btnAddText_Click
        AddHandler btnVertAuto.Click, AddressOf btnVertAuto_Click : AddHandler btnHorzAuto.Click, AddressOf btnHorzAuto_Click
        AddHandler Button2.Click, Sub() Close()
        ' The dialog closes without validating its children, as a modal dialog does on Windows: Mono's close
        ' validates them all, and the borrowed target panel's empty target name would keep it open.
        AddHandler FormClosing, Sub(s, e) e.Cancel = False
        For Each c As CheckBox In {chkCasing, chkCasingList, ChkCRpts, chkLithology, chkLogTrack, chkWhiteout, chkGeoDetics, chkMagnetics, chkHardlines, chkLeaselines, chkTargetList, chkProjection}
            AddHandler c.MouseDown, AddressOf chkCasing_MouseDown
        Next
        For Each c As CheckBox In Panel4.Controls.OfType(Of CheckBox).Concat({vmingrid, vmajgrid, vMAJORMINOR, MinGrid, MajGrid, MAJORMINOR})
            If c IsNot chkLithologyList Then AddHandler c.CheckedChanged, AddressOf PlotOption_CheckedChanged
        Next
        AddHandler chkCasing.CursorChanged, AddressOf chkCasing_CursorChanged
        AddHandler chkLithologyList.CheckedChanged, AddressOf chkLithologyList_CheckedChanged
        AddHandler Panel4.MouseDoubleClick, AddressOf Panel4_MouseDoubleClick
        AddHandler TRACKHEADERPIC.MouseDown, AddressOf TRACKHEADERPIC_MouseDown
        AddHandler HeaderPic.Paint, AddressOf HeaderPic_Paint : AddHandler HeaderPic.Click, AddressOf HeaderPic_Click : AddHandler Label15.Click, AddressOf Label15_Click
        AddHandler FooterPic.Paint, AddressOf HeaderPic_Paint : AddHandler XYBorder.Paint, AddressOf HeaderPic_Paint : AddHandler VertBorder.Paint, AddressOf HeaderPic_Paint
        AddHandler XYPLOTPic.MouseMove, AddressOf XYPLOTPic_MouseMove
        AddHandler chShowEllipCylinders.CheckedChanged, AddressOf chShowEllipCylinders_CheckedChanged
        AddHandler radTCPanel.CheckedChanged, AddressOf radTCPanel_CheckedChanged : AddHandler radTCMax.CheckedChanged, AddressOf radTCPanel_CheckedChanged
        AddHandler KeyDown, AddressOf frmPlot_KeyDown : AddHandler FormClosed, AddressOf QP_frmPlot_FormClosed : AddHandler Move, AddressOf QP_frmPlot_Move
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Each factory adds the new control to the parent it is given before returning it, so its
    ''' coordinates are relative to that parent; picture boxes start with a white background.
    ''' </summary>
    Private Function Pic(ByVal nm As String, ByVal parent As Control, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As PictureBox
        Dim p As New PictureBox With {.Name = nm, .Location = New Point(x, y), .Size = New Size(w, h), .BackColor = Color.White}
        parent.Controls.Add(p)
        Return p
    End Function
    Private Function Pnl(ByVal nm As String, ByVal parent As Control, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Panel
        Dim p As New Panel With {.Name = nm, .Location = New Point(x, y), .Size = New Size(w, h)}
        parent.Controls.Add(p)
        Return p
    End Function
    Private Function Grp(ByVal nm As String, ByVal parent As Control, ByVal txt As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As GroupBox
        Dim g As New GroupBox With {.Name = nm, .Text = txt, .Location = New Point(x, y), .Size = New Size(w, h)}
        parent.Controls.Add(g)
        Return g
    End Function
    ''' <summary>
    ''' Every button gets a height of 26 pixels, and only the width varies; a width of 0 gives an
    ''' empty button.
    ''' </summary>
    Private Function Btn(ByVal nm As String, ByVal parent As Control, ByVal txt As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer) As Button
        Dim b As New Button With {.Name = nm, .Text = txt, .Location = New Point(x, y), .Size = New Size(w, 26)}
        parent.Controls.Add(b)
        Return b
    End Function
    Private Function Chk(ByVal nm As String, ByVal parent As Control, ByVal txt As String, ByVal x As Integer, ByVal y As Integer) As CheckBox
        Dim c As New CheckBox With {.Name = nm, .Text = txt, .Location = New Point(x, y), .AutoSize = True}
        parent.Controls.Add(c)
        Return c
    End Function
    ''' <summary>
    ''' Radio buttons start 80 pixels wide; callers then resize those in the origin grid and the
    ''' reference group by looping over the group's controls.
    ''' </summary>
    Private Function Rad(ByVal nm As String, ByVal parent As Control, ByVal txt As String, ByVal x As Integer, ByVal y As Integer) As RadioButton
        Dim r As New RadioButton With {.Name = nm, .Text = txt, .Location = New Point(x, y), .Width = 80}
        parent.Controls.Add(r)
        Return r
    End Function
    Private Function Lbl(ByVal nm As String, ByVal parent As Control, ByVal txt As String, ByVal x As Integer, ByVal y As Integer) As Label
        Dim l As New Label With {.Name = nm, .Text = txt, .Location = New Point(x, y), .AutoSize = True}
        parent.Controls.Add(l)
        Return l
    End Function
    Private Function Txt(ByVal nm As String, ByVal parent As Control, ByVal x As Integer, ByVal y As Integer) As TextBox
        Dim t As New TextBox With {.Name = nm, .Location = New Point(x, y), .Width = 76}
        parent.Controls.Add(t)
        Return t
    End Function
    ''' <summary>
    ''' Scale and step boxes use the NumericUpDownEx control, 70 pixels wide with a maximum of 1000;
    ''' other limits stay at the control's own values.
    ''' </summary>
    Private Function Num(ByVal nm As String, ByVal parent As Control, ByVal x As Integer, ByVal y As Integer) As CoolSoft.UI.NumericUpDownEx
        Dim n As New CoolSoft.UI.NumericUpDownEx With {.Name = nm, .Location = New Point(x, y), .Width = 70, .Maximum = 1000}
        parent.Controls.Add(n)
        Return n
    End Function
End Class
