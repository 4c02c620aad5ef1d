Partial Public Class cntrl_GridTrackControl
    Inherits UserControl

    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripDropDownButton1 As ToolStripDropDownButton
    Friend WithEvents ToolStripDropDownButton2 As ToolStripDropDownButton
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripButton9 As ToolStripButton
    Friend WithEvents toolHydraulics As ToolStripButton
    Friend WithEvents toolDataList As ToolStripButton
    Friend WithEvents butSmoother As ToolStripButton
    Friend WithEvents cmbDepthPage As ToolStripComboBox
    Friend WithEvents CurrentLogViewPB As PictureBox

    Public Sub New()
        InitializeComponent()
        HawkeyeLog = Me
        LogValueArray = GETLVA(0.01, 100000)
        divdictionary = New Dictionary(Of Integer, String)
        ' Per scale (seconds per inch): label | tics per inch | text offset | depth label step in units of 150 samples.
        For Each s As Integer In {300, 600, 900, 1200, 1800, 3600, 7200}
            divdictionary.Add(s, (s \ 60) & " min|5|2|" & (s / 150))
        Next
    End Sub

    Private Sub InitializeComponent()
        SC = New SplitContainer
        ToolStrip1 = New ToolStrip
        ToolStripDropDownButton1 = New ToolStripDropDownButton("Scale") With {.Name = "ToolStripDropDownButton1"}
        ToolStripDropDownButton2 = New ToolStripDropDownButton("Templates") With {.Name = "ToolStripDropDownButton2"}
        ToolStripButton1 = New ToolStripButton("Redraw") With {.Name = "ToolStripButton1"}
        ToolStripButton9 = New ToolStripButton("Widgets") With {.Name = "ToolStripButton9"}
        toolHydraulics = New ToolStripButton("Hydraulics") With {.Name = "toolHydraulics"}
        butSmoother = New ToolStripButton("Pumps") With {.Name = "butSmoother"}
        toolDataList = New ToolStripButton("Data List") With {.Name = "toolDataList"}
        lblDepthRange = New ToolStripLabel With {.Name = "lblDepthRange", .Visible = False}
        cmbDepthPage = New ToolStripComboBox With {.Name = "cmbDepthPage", .Visible = False, .DropDownStyle = ComboBoxStyle.DropDownList}
        CurrentLogViewPB = New PictureBox With {.Name = "CurrentLogViewPB", .Location = New Point(0, 0), .BackColor = Color.White}

        For Each N As String In {"mnuTemplate1|Time Log 1", "mnuTemplate2|Time Log 2", "mnuCustomTimeLog1|Custom Time Log 1", "mnuCustomTimeLog2|Custom Time Log 2",
                                 "mnuTemplateGeoBalance|Geo Balance Time Log", "mnuTemplate3|Depth Log 1", "mnuTemplate3_1|Depth Log 2", "mnuTemplate3_2|Depth Log 3",
                                 "mnuTemplate5|Depth Log 4", "mnuCustomDepthLog1|Custom Depth Log 1", "mnuCustomDepthLog2|Custom Depth Log 2",
                                 "mnuTemplate4|Surface Depth Log", "mnuConfigCustomTemplates|Configure Custom Templates..."}
            Dim P() As String = N.Split("|"c)
            Dim Item As New ToolStripMenuItem(P(1)) With {.Name = P(0)}
            AddHandler Item.Click, AddressOf mnuTemplate_Click
            ToolStripDropDownButton2.DropDownItems.Add(Item)
        Next
        ToolStrip1.Items.AddRange(New ToolStripItem() {ToolStripDropDownButton2, ToolStripDropDownButton1, ToolStripButton1, ToolStripButton9, toolHydraulics, butSmoother, toolDataList, lblDepthRange, cmbDepthPage})

        SC.Dock = DockStyle.Fill
        SC.Orientation = Orientation.Horizontal
        SC.FixedPanel = FixedPanel.Panel1
        SC.Panel2.AutoScroll = True
        SC.Panel2.Controls.Add(CurrentLogViewPB)

        Me.Controls.Add(SC)
        Me.Controls.Add(ToolStrip1)
        Me.Name = "cntrl_GridTrackControl"
        Me.Size = New Size(600, 700)

        AddHandler ToolStripDropDownButton1.DropDownItemClicked, AddressOf ToolStripDropDownButton1_DropDownItemClicked
        AddHandler ToolStripDropDownButton1.MouseHover, AddressOf ToolStripDropDownButton1_MouseHover
        AddHandler ToolStripButton1.MouseHover, AddressOf ToolStripButton1_MouseHover
        AddHandler ToolStripButton1.Click, Sub() RedoCurrentLog()
        AddHandler ToolStripButton9.Click, AddressOf ToolStripButton9_Click
        AddHandler toolHydraulics.Click, AddressOf ToolStripButton9_Click
        AddHandler butSmoother.Click, AddressOf butSmoother_Click
        ' The job's time and depth log data listed to Excel or CSV, or made into KPI data (frmTimeListDialog).
        AddHandler toolDataList.Click, Sub() frmTimeListDialog.Show()
        AddHandler CurrentLogViewPB.MouseEnter, AddressOf CurrentLogView_MouseEnter
        AddHandler Me.MouseDown, AddressOf cntrl_GridTrackControl_MouseDown
        AddHandler Me.MouseLeave, AddressOf cntrl_GridTrackControl_MouseLeave
    End Sub
End Class
