' Form3D's designer part: creates the controls the designer pieces declare, lays out the main window
' (ribbon, project tree, 3-D view, charts, survey grid, left and right tabs, menus) and joins the handlers.
' ElementHost1 (WPF interop) is left out: nothing uses it and Mono has no WindowsFormsIntegration.
Partial Public Class Form3D
    ''' <summary>
    ''' These unit labels pair with the readout labels below, one pair per row of LayoutReadings.
    ''' InitializeComponent builds those rows with Rows, each value first and its unit second.
    ''' </summary>
    Friend WithEvents lblHoleDepthUnit As Label
    Friend WithEvents lblIncUnit As Label
    Friend WithEvents lblAzmUnit As Label
    Friend WithEvents lblFlowRateUnit As Label
    Friend WithEvents lblBitDepthUnit As Label
    Friend WithEvents lblPipePressUnit As Label
    Friend WithEvents lblHookLoadUnit As Label
    Friend WithEvents lblWOBUnit As Label
    Friend WithEvents lblRPMUnit As Label
    Friend WithEvents lblROPUnit As Label
    Friend WithEvents lblTorqueUnit As Label
    Friend WithEvents lblDeltaPressUnit As Label
    Friend WithEvents lblToolFaceUnit As Label
    Friend WithEvents lblGammaUnit As Label
    Friend WithEvents lblOffBottomPressUnit As Label
    Friend WithEvents lblFieldResult As Label
    Friend WithEvents lblLiveDataServer As Label
    Friend WithEvents lblSlot As Label
    Friend WithEvents lblDiameter As Label
    Friend WithEvents lblSideA As Label
    Friend WithEvents lblRotation As Label
    Friend WithEvents lblThickness As Label
    ''' <summary>
    ''' Though named like text boxes, these readouts are Labels, so the user cannot edit them. They
    ''' sit in the left column of LayoutReadings.
    ''' </summary>
    Friend WithEvents txtInc2 As Label
    Friend WithEvents txtAzm2 As Label
    Friend WithEvents txtFlowRate2 As Label
    Friend WithEvents txtHookLoad2 As Label
    Friend WithEvents txtWOB2 As Label
    Friend WithEvents txtRPM2 As Label
    Friend WithEvents txtROP2 As Label
    Friend WithEvents txtTorque2 As Label
    Friend WithEvents txtGamma2 As Label
    ''' <summary>
    ''' The ladder plot tab fills with this chart. ColorLine5 and ColorLine6 mark the zero of its
    ''' left and bottom axes.
    ''' </summary>
    Friend WithEvents TChartProximity As Steema.TeeChart.TChart
    Friend WithEvents chlOffsetWells As CheckedListBox
    Friend WithEvents tabLadderPlot As TabPage
    Friend WithEvents TabAlert As TabPage
    Friend WithEvents tabMessages As TabPage
    Friend WithEvents TabParameters As TabPage
    Friend WithEvents TabCurves As TabPage
    Friend WithEvents TabPictureBoxes As TabPage
    Friend WithEvents tabGauges As TabPage
    Friend WithEvents PnlNavigator As Panel
    Friend WithEvents pnlListOfWells As Panel
    Friend WithEvents pnlSortSlots As Panel
    Friend WithEvents pnlMessage As Panel
    Friend WithEvents pnlTargetColor As Panel
    Friend WithEvents panelCurPlan As Panel
    Friend WithEvents cmbReceiver As ComboBox
    Friend WithEvents cmbCriticality As ComboBox
    Friend WithEvents cmbAddProjection As ComboBox
    Friend WithEvents cmbSlotTargets As ComboBox
    Friend WithEvents ComboBox1 As ComboBox
    ''' <summary>
    ''' Docked at the foot of the 3-D page and hidden when the form is built.
    ''' </summary>
    Friend WithEvents scrMD As HScrollBar
    ''' <summary>
    ''' Menu items that no line gives a caption take one from their name through NameCaptions. For
    ''' example, mnu1CutFromHere (proposal curve menu) and mnu2CutFromHere (work curve menu) both
    ''' read "Cut From Here".
    ''' </summary>
    Friend WithEvents mnuToggleLithilogy As ToolStripMenuItem
    Friend WithEvents mnuShowLithology As ToolStripMenuItem
    Friend WithEvents mnuSetReferenceSlot As ToolStripMenuItem
    Friend WithEvents mnuProposalSetTL As ToolStripMenuItem
    Friend WithEvents mnu1HideTL As ToolStripMenuItem
    Friend WithEvents mnuDeleteTL As ToolStripMenuItem
    Friend WithEvents mnuCreateTarPlaneTL As ToolStripMenuItem
    Friend WithEvents mnu1CutFromHere As ToolStripMenuItem
    Friend WithEvents mnu1AddAnno As ToolStripMenuItem
    Friend WithEvents mnu1CreateTargetPlane As ToolStripMenuItem
    Friend WithEvents mnuPropPaste As ToolStripMenuItem
    Friend WithEvents mnuPropAppend As ToolStripMenuItem
    Friend WithEvents mnu1TurnOnComments As ToolStripMenuItem
    Friend WithEvents mnuProposalSet As ToolStripMenuItem
    Friend WithEvents mnu1AddSideTrack As ToolStripMenuItem
    Friend WithEvents mnu1Hide As ToolStripMenuItem
    Friend WithEvents mnuPropInsertSurvey As ToolStripMenuItem
    Friend WithEvents mnuMainExporterProp As ToolStripMenuItem
    Friend WithEvents mnuImportFile_Prop As ToolStripMenuItem
    Friend WithEvents mnuPropSepTP As ToolStripSeparator
    Friend WithEvents mnuProTreeShowTDrag As ToolStripMenuItem
    Friend WithEvents mnuPropSepTD As ToolStripSeparator
    Friend WithEvents mnuProTreeCopy As ToolStripMenuItem
    Friend WithEvents mnuWorkTreeCopy As ToolStripMenuItem
    Friend WithEvents mnu2CutFromHere As ToolStripMenuItem
    Friend WithEvents mnu2AddAnno As ToolStripMenuItem
    Friend WithEvents mnu2CreateTargetPlane As ToolStripMenuItem
    Friend WithEvents mnuWorkPaste As ToolStripMenuItem
    Friend WithEvents mnuWorkAppend As ToolStripMenuItem
    Friend WithEvents mnu2TurnOnComments As ToolStripMenuItem
    Friend WithEvents mnu2AddSideTrack As ToolStripMenuItem
    Friend WithEvents mnu2Hide As ToolStripMenuItem
    ''' <summary>
    ''' These four, with mnu2Hide and the other mnu1/mnu2 items, all go to
    ''' ItemContextMenuForWork3D_Click, which must tell them apart by sender.
    ''' </summary>
    Friend WithEvents mnu2SetColor, mnu1SetColor, mnuLeastDistancesFromThisPoint, mnuWorkInsertSurvey As ToolStripMenuItem
    Friend WithEvents rbSplitView As Button
    Friend WithEvents mnuPasteCopiedCurve As ToolStripMenuItem
    Friend WithEvents mnuEmptyPaste As ToolStripMenuItem
    Friend WithEvents mnuWorkSepTD As ToolStripSeparator
    Friend WithEvents mnuWorkTreeShowTD As ToolStripMenuItem
    ''' <summary>
    ''' Both curve menus' RKB and curve list items share ItemContextMenuForWorkCurve_Click.
    ''' </summary>
    Friend WithEvents mnuWorkRKB, mnuProposalRKB, mnuWorkCurveList, mnuProposalCurveList As ToolStripMenuItem
    Friend WithEvents mnuDeleteThisField As ToolStripMenuItem
    Friend WithEvents mnuTreePaste As ToolStripMenuItem
    Friend WithEvents mnuAddNewField As ToolStripMenuItem
    Friend WithEvents mnuSurveyGridSep As ToolStripSeparator
    Friend WithEvents mnuPutInCenter As ToolStripMenuItem
    Friend WithEvents mnuSetAsWayPoint As ToolStripMenuItem
    Friend WithEvents mnuSaveAsPermTarget As ToolStripMenuItem
    Friend WithEvents mnuEditSlotData As ToolStripMenuItem
    Friend WithEvents mnuRetrieveRealTimeCurve As ToolStripMenuItem
    Friend WithEvents mnuSlotTargetsList As ToolStripMenuItem
    Friend WithEvents mnuAddNewWell As ToolStripMenuItem
    Friend WithEvents mnuDeleteThisSlot As ToolStripMenuItem
    Friend WithEvents mnuEditCasings As ToolStripMenuItem
    Friend WithEvents mnuOnOffCasings As ToolStripMenuItem
    Friend WithEvents mnuDeleteCasings As ToolStripMenuItem
    Friend WithEvents mnuAdd3DFormation As ToolStripMenuItem
    Friend WithEvents OnOffTargetLines As ToolStripMenuItem
    Friend WithEvents DeleteAllTargetLines As ToolStripMenuItem
    Friend WithEvents LithologyEditorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents picWITSML As PictureBox
    Friend WithEvents picSQL As PictureBox
    Friend WithEvents picLithology As PictureBox
    Friend WithEvents picTargetPlane As PictureBox
    Friend WithEvents picPlot As PictureBox
    Friend WithEvents grpScale As GroupBox
    Friend WithEvents btnPrevious As Button
    Friend WithEvents btnPlot1 As Button
    Friend WithEvents btnPlot2 As Button
    Friend WithEvents btnShowHardEditor As Button
    Friend WithEvents btnTVDMenu As Button
    Friend WithEvents chkShowEllipses As CheckBox
    Friend WithEvents chkCurrent As CheckBox
    Friend WithEvents chkNormalProximity As CheckBox
    Friend WithEvents chkTVDProximity As CheckBox
    Friend WithEvents chkLeaseLineDist As CheckBox
    Friend WithEvents chkAligntoTarget2 As CheckBox
    Friend WithEvents txtTLTangent As TextBox
    Friend WithEvents tbtQ1TFO2 As TextBox
    Friend WithEvents tbtQ1NS2 As TextBox
    Friend WithEvents tbtQ1EW2 As TextBox
    Friend WithEvents tbtTotalTVD2 As TextBox
    Friend WithEvents tbtBitToSensor2 As TextBox
    Friend WithEvents tbtTLMinDist As TextBox
    Friend WithEvents radDistance As RadioButton
    Friend WithEvents radDlsTfoMd2 As RadioButton
    Friend WithEvents radTarLocal As RadioButton
    Friend WithEvents radTarSubsea As RadioButton
    ''' <summary>
    ''' Each caption is the name after its first three letters, so rad250 shows "250". All nine
    ''' share RadioButtonScale_CheckedChanged and sit in one flow panel inside grpScale.
    ''' </summary>
    Friend WithEvents rad10 As RadioButton
    Friend WithEvents rad25 As RadioButton
    Friend WithEvents rad50 As RadioButton
    Friend WithEvents rad100 As RadioButton
    Friend WithEvents rad250 As RadioButton
    Friend WithEvents rad500 As RadioButton
    Friend WithEvents rad750 As RadioButton
    Friend WithEvents rad1000 As RadioButton
    Friend WithEvents rad10000 As RadioButton
    Friend WithEvents Timer12 As Timer
    Friend WithEvents ImgListWinSURV3D As ImageList
    ''' <summary>
    ''' The target editor's up-downs, TVDUpDown through DirOffUpDown, get a range of ±1,000,000 with
    ''' two decimals and one ValueChanged handler. RotationUpDown alone takes its own MouseWheel
    ''' handler.
    ''' </summary>
    Friend WithEvents TVDUpDown As NumericUpDown
    Friend WithEvents SideAUpDown As NumericUpDown
    Friend WithEvents SideBUpDown As NumericUpDown
    Friend WithEvents ThicknessUpDown As NumericUpDown
    Friend WithEvents DipUpDown As NumericUpDown
    Friend WithEvents DirDiPUpDown As NumericUpDown
    Friend WithEvents XoffUpDown As NumericUpDown
    Friend WithEvents YoffUpDown As NumericUpDown
    Friend WithEvents RotationUpDown As NumericUpDown
    Friend WithEvents OpacityUpDown As NumericUpDown
    Friend WithEvents NSUpdown As NumericUpDown
    Friend WithEvents EWUpDown As NumericUpDown
    Friend WithEvents DiameterUpDown As NumericUpDown
    Friend WithEvents Cl_DirUpdown As NumericUpDown
    Friend WithEvents ClosureUpdown As NumericUpDown
    Friend WithEvents DirOffUpDown As NumericUpDown
    Friend WithEvents updSurveySteps As NumericUpDown
    ''' <summary>
    ''' Most of these strips are filled in InitializeComponent. The tree sets them on SmartTreeView1
    ''' per node, and a press on the tree clears that again.
    ''' </summary>
    Friend WithEvents ContextMenuSlotNode As ContextMenuStrip
    Friend WithEvents ContextMenuForWorkCurve As ContextMenuStrip
    Friend WithEvents ContextMenuForStruct As ContextMenuStrip
    Friend WithEvents ContextMenuForField As ContextMenuStrip
    Friend WithEvents ContextMenuForProjections As ContextMenuStrip
    Friend WithEvents ContextMenuForRoot As ContextMenuStrip
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents SplitInPnlSetPts As SplitContainer
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents SepAddSlot As ToolStripSeparator
    Friend WithEvents SepRemoveFromProject As ToolStripSeparator
    Friend WithEvents SepStructHardLeaseLine As ToolStripSeparator
    Friend WithEvents SepDeleteSlot As ToolStripSeparator
    Friend WithEvents ColorLine1 As Steema.TeeChart.Tools.ColorLine
    Friend WithEvents ColorLine2 As Steema.TeeChart.Tools.ColorLine
    Friend WithEvents ColorLine3 As Steema.TeeChart.Tools.ColorLine
    Friend WithEvents ColorLine4 As Steema.TeeChart.Tools.ColorLine
    Friend WithEvents ColorLine5 As Steema.TeeChart.Tools.ColorLine
    Friend WithEvents ColorLine6 As Steema.TeeChart.Tools.ColorLine

    ''' <summary>
    ''' Wraps the given controls in an auto-sizing, scrolling flow panel, in the order given. Adding
    ''' a control gives it this panel as its parent, taking it away from any earlier one.
    ''' </summary>
    Private Shared Function Flow(dock As DockStyle, ParamArray items As Control()) As FlowLayoutPanel
        Dim panel As New FlowLayoutPanel With {.Dock = dock, .AutoSize = True, .AutoScroll = True}
        panel.Controls.AddRange(items)
        Return panel
    End Function

    ' Lays the cells out on the table by rows: a string is a label of that text, a button is as wide as its caption.
    Private Shared Sub Rows(table As TableLayoutPanel, cells(,) As Object)
        ' The column count comes from the array's second dimension. The 13×3 drilling-parameter
        ' array therefore gives three columns and thirteen rows, and each cell lands at its
        ' (column, row).
        table.AutoSize = True : table.ColumnCount = cells.GetLength(1)
        For r As Integer = 0 To cells.GetUpperBound(0)
            For c As Integer = 0 To cells.GetUpperBound(1)
                Dim cell As Object = cells(r, c)
                ' A string cell becomes a new left-anchored label. The empty string "" still
                ' yields a label, so the top-left corner of a header row keeps its cell.
                If TypeOf cell Is String Then cell = New Label With {.Text = CStr(cell), .AutoSize = True, .Anchor = AnchorStyles.Left}
                If TypeOf cell Is ButtonBase Then CType(cell, ButtonBase).AutoSize = True
                ' A Nothing cell is skipped and leaves that cell empty, as in the
                ' drilling-parameter rows that have only two entries.
                If cell IsNot Nothing Then table.Controls.Add(CType(cell, Control), c, r)
            Next
        Next
    End Sub

    ' Buttons, boxes, pages and menu items that no line gives a caption show their name in words: "rbAddSurvey" shows "Add Survey", "rb2DSettings" "2D Settings".
    Private Shared Function Caption(name As String) As String
        ' First strips the lower-case prefix and any trailing "_digits", then turns underscores
        ' into spaces. The first alternative takes "rb" from "rb2DSettings" before the second
        ' alternative can take "rb2", which would leave "DSettings". "rbTargetList_2" becomes
        ' "TargetList".
        name = System.Text.RegularExpressions.Regex.Replace(name, "^[a-z]+(?=[23]D[A-Z_])|^[a-z]+\d*(?=[A-Z])|_\d+$", "").Replace("_", " ")
        ' Inserts a space before each capital that follows a lower-case letter or digit, and
        ' between an acronym and a capitalised word. "Show3DAxes" becomes "Show3 D Axes" and
        ' "ShowHL" becomes "Show HL".
        name = System.Text.RegularExpressions.Regex.Replace(name, "(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " ")
        ' Rejoins the "2 D" or "3 D" that the split above leaves: "Show3 D Axes" becomes "Show3D
        ' Axes".
        name = System.Text.RegularExpressions.Regex.Replace(name, "([23]) D\b", "$1D")
        ' Separates a word from a following 2D/3D: "Show3D Axes" becomes "Show 3D Axes". "2D
        ' Settings" has no lower-case letter before the 2D and stays as it is.
        Return System.Text.RegularExpressions.Regex.Replace(name, "(?<=[a-z])(?=[23]D\b)", " ")
    End Function

    ''' <summary>
    ''' Walks every child at every depth, including the TabPages inside tab controls. Only empty
    ''' captions on buttons, check boxes, radio buttons and tab pages change, so texts set earlier
    ''' in InitializeComponent stay.
    ''' </summary>
    Private Shared Sub NameCaptions(ctl As Control)
        For Each c As Control In ctl.Controls
            If c.Text = "" AndAlso (TypeOf c Is ButtonBase OrElse TypeOf c Is TabPage) Then c.Text = Caption(c.Name)
            ' A ToolStrip's items are not Controls, so they are walked separately.
            If TypeOf c Is ToolStrip Then NameCaptions(CType(c, ToolStrip).Items)
            NameCaptions(c)
        Next
        ' Reaches the context menu attached to a control. Strips that are not attached are named
        ' by the loop near the end of InitializeComponent.
        If ctl.ContextMenuStrip IsNot Nothing Then NameCaptions(ctl.ContextMenuStrip.Items)
    End Sub

    ''' <summary>
    ''' Only menu items and tool strip buttons get captions. Separators and tool strip text boxes
    ''' keep their text. Nested drop-downs are walked to any depth.
    ''' </summary>
    Private Shared Sub NameCaptions(items As ToolStripItemCollection)
        For Each it As ToolStripItem In items
            If it.Text = "" AndAlso (TypeOf it Is ToolStripMenuItem OrElse TypeOf it Is ToolStripButton) Then it.Text = Caption(it.Name)
            If TypeOf it Is ToolStripMenuItem Then NameCaptions(CType(it, ToolStripMenuItem).DropDownItems)
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.LayoutTextPipePress = New TableLayoutPanel With {.Name = "LayoutTextPipePress"}
        Me.Label208 = New Label With {.Name = "Label208"}
        Me.LayoutTextWOB = New TableLayoutPanel With {.Name = "LayoutTextWOB"}
        Me.Label198 = New Label With {.Name = "Label198"}
        Me.LayoutTextRPM = New TableLayoutPanel With {.Name = "LayoutTextRPM"}
        Me.Label212 = New Label With {.Name = "Label212"}
        Me.LayoutTextROP = New TableLayoutPanel With {.Name = "LayoutTextROP"}
        Me.Label213 = New Label With {.Name = "Label213"}
        Me.LayoutTextFlowRate = New TableLayoutPanel With {.Name = "LayoutTextFlowRate"}
        Me.Label206 = New Label With {.Name = "Label206"}
        Me.TableLayoutPanel3 = New TableLayoutPanel With {.Name = "TableLayoutPanel3"}
        Me.Label210 = New Label With {.Name = "Label210"}
        Me.TableLayoutPanel2 = New TableLayoutPanel With {.Name = "TableLayoutPanel2"}
        Me.Panel4 = New Panel With {.Name = "Panel4"}
        Me.txtActivity2 = New Label With {.Name = "txtActivity2"}
        Me.txtDate2 = New Label With {.Name = "txtDate2"}
        Me.txtTime2 = New Label With {.Name = "txtTime2"}
        Me.TableLayoutPanel4 = New TableLayoutPanel With {.Name = "TableLayoutPanel4"}
        Me.TableLayoutPanel5 = New TableLayoutPanel With {.Name = "TableLayoutPanel5"}
        Me.CheckBox6 = New CheckBox With {.Name = "CheckBox6"}
        Me.CheckBox7 = New CheckBox With {.Name = "CheckBox7"}
        Me.CheckBox8 = New CheckBox With {.Name = "CheckBox8"}
        Me.TableLayoutPanel36 = New TableLayoutPanel With {.Name = "TableLayoutPanel36"}
        Me.TableLayoutPanel37 = New TableLayoutPanel With {.Name = "TableLayoutPanel37"}
        Me.TableLayoutPanel30 = New TableLayoutPanel With {.Name = "TableLayoutPanel30"}
        Me.TableLayoutPanel31 = New TableLayoutPanel With {.Name = "TableLayoutPanel31"}
        Me.TableLayoutPanel32 = New TableLayoutPanel With {.Name = "TableLayoutPanel32"}
        Me.TableLayoutPanel28 = New TableLayoutPanel With {.Name = "TableLayoutPanel28"}
        Me.TableLayoutPanel24 = New TableLayoutPanel With {.Name = "TableLayoutPanel24"}
        Me.Panel7 = New Panel With {.Name = "Panel7"}
        Me.DCurActivity = New Label With {.Name = "DCurActivity"}
        Me.DNextActivity = New Label With {.Name = "DNextActivity"}
        Me.DNextStartMD = New Label With {.Name = "DNextStartMD"}
        Me.DNextEndMD = New Label With {.Name = "DNextEndMD"}
        Me.DNextTargetTF = New Label With {.Name = "DNextTargetTF"}
        Me.DNextOFfBOtTF = New Label With {.Name = "DNextOFfBOtTF"}
        Me.DCurTFEfficiency = New Label With {.Name = "DCurTFEfficiency"}
        Me.DCurWOB = New Label With {.Name = "DCurWOB"}
        Me.DCurPump3 = New Label With {.Name = "DCurPump3"}
        Me.DCurDiffPress = New Label With {.Name = "DCurDiffPress"}
        Me.DCurStringRPM = New Label With {.Name = "DCurStringRPM"}
        Me.DCurPump2 = New Label With {.Name = "DCurPump2"}
        Me.DCurPump1 = New Label With {.Name = "DCurPump1"}
        Me.DNextPump3 = New Label With {.Name = "DNextPump3"}
        Me.DNextPump1 = New Label With {.Name = "DNextPump1"}
        Me.DNextPump2 = New Label With {.Name = "DNextPump2"}
        Me.DNextWOB = New Label With {.Name = "DNextWOB"}
        Me.DNextDiffPress = New Label With {.Name = "DNextDiffPress"}
        Me.DNextStringRPM = New Label With {.Name = "DNextStringRPM"}
        Me.DCurStartMD = New Label With {.Name = "DCurStartMD"}
        Me.DCurEndMD = New Label With {.Name = "DCurEndMD"}
        Me.DCurTargetTF = New Label With {.Name = "DCurTargetTF"}
        Me.DCurOffBotTF = New Label With {.Name = "DCurOffBotTF"}
        Me.chkShowSlides3d = New CheckBox With {.Name = "chkShowSlides3d"}
        Me.chkShowCompass3d = New CheckBox With {.Name = "chkShowCompass3d"}
        Me.chkShowGauges3d = New CheckBox With {.Name = "chkShowGauges3d"}
        Me.gridMY = New Xceed.Grid.GridControl With {.Name = "gridMY"}
        Me.colID = New Xceed.Grid.DataBoundColumn("ID")
        Me.colObjId = New Xceed.Grid.DataBoundColumn("ObjId")
        Me.colStartSurvey = New Xceed.Grid.DataBoundColumn("StartSurvey")
        Me.colEndSurvey = New Xceed.Grid.DataBoundColumn("EndSurvey")
        Me.colSurveysTF = New Xceed.Grid.DataBoundColumn("SurveysTF")
        Me.colSurveysDLS = New Xceed.Grid.DataBoundColumn("SurveysDLS")
        Me.colDrillProfile = New Xceed.Grid.DataBoundColumn("DrillProfile")
        Me.colSlideLength = New Xceed.Grid.DataBoundColumn("SlideLength")
        Me.colSlideFraction = New Xceed.Grid.DataBoundColumn("SlideFraction")
        Me.colDateTimeCreated = New Xceed.Grid.DataBoundColumn("DateTimeCreated")
        Me.colDateTimeModified = New Xceed.Grid.DataBoundColumn("DateTimeModified")
        Me.colMotorYield = New Xceed.Grid.DataBoundColumn("MotorYield")
        Me.colMinDistance = New Xceed.Grid.DataBoundColumn("MinDistance")
        Me.colRotateWR = New Xceed.Grid.DataBoundColumn("RotateWR")
        Me.colRotateBR = New Xceed.Grid.DataBoundColumn("RotateBR")
        Me.colTFBias = New Xceed.Grid.DataBoundColumn("TFBias")
        Me.colTargetTF = New Xceed.Grid.DataBoundColumn("TargetTF")
        Me.colTFEfficiency = New Xceed.Grid.DataBoundColumn("TFEfficiency")
        Me.colPreviousMY = New Xceed.Grid.DataBoundColumn("PreviousMY")
        Me.colDiffDistance = New Xceed.Grid.DataBoundColumn("DiffDistance")
        Me.colUpDown = New Xceed.Grid.DataBoundColumn("UpDown")
        Me.colLeftRight = New Xceed.Grid.DataBoundColumn("LeftRight")
        Me.colSlideRPM = New Xceed.Grid.DataBoundColumn("SlideRPM")
        Me.colSlideTorque = New Xceed.Grid.DataBoundColumn("SlideTorque")
        Me.colSlideWOB = New Xceed.Grid.DataBoundColumn("SlideWOB")
        Me.colSlideFlowRate = New Xceed.Grid.DataBoundColumn("SlideFlowRate")
        Me.colSlideDiffPress = New Xceed.Grid.DataBoundColumn("SlideDiffPress")
        Me.colRotateRPM = New Xceed.Grid.DataBoundColumn("RotateRPM")
        Me.colRotateTorque = New Xceed.Grid.DataBoundColumn("RotateTorque")
        Me.colRotateWOB = New Xceed.Grid.DataBoundColumn("RotateWOB")
        Me.colRotateFlowRate = New Xceed.Grid.DataBoundColumn("RotateFlowRate")
        Me.colRotateDiffPress = New Xceed.Grid.DataBoundColumn("RotateDiffPress")
        Me.DataRow2 = New Xceed.Grid.DataRow
        Me.VisualGridElementStyle2 = New Xceed.Grid.VisualGridElementStyle
        Me.ColumnManagerRow4 = New Xceed.Grid.ColumnManagerRow
        Me.ROP = New GroupBox With {.Name = "ROP"}
        Me.InsertionRow3 = New Xceed.Grid.InsertionRow
        Me.dataRowStyle2 = New Xceed.Grid.VisualGridElementStyle
        Me.Panel1 = New Panel With {.Name = "Panel1"}
        Me.Panel2 = New Panel With {.Name = "Panel2"}
        Me.TableLayoutPanel33 = New TableLayoutPanel With {.Name = "TableLayoutPanel33"}
        Me.lblBlockHeightUnit = New Label With {.Name = "lblBlockHeightUnit"}
        Me.Label192 = New Label With {.Name = "Label192"}
        Me.txtBlockHeight = New Label With {.Name = "txtBlockHeight"}
        Me.txtActivePlanDLS = New TextBox With {.Name = "txtActivePlanDLS"}
        Me.tabNAVManager = New TabPage With {.Name = "tabNAVManager"}
        Me.LayoutDDSetPoints = New TableLayoutPanel With {.Name = "LayoutDDSetPoints"}
        Me.TableLayoutPanel21 = New TableLayoutPanel With {.Name = "TableLayoutPanel21"}
        Me.txtDistToNextDD = New TextBox With {.Name = "txtDistToNextDD"}
        Me.txtHoleDepthDD = New TextBox With {.Name = "txtHoleDepthDD"}
        Me.btnAcceptNextSP = New Button With {.Name = "btnAcceptNextSP"}
        Me.TableLayoutPanel6 = New TableLayoutPanel With {.Name = "TableLayoutPanel6"}
        Me.TableLayoutPanel7 = New TableLayoutPanel With {.Name = "TableLayoutPanel7"}
        Me.txtMYInput = New TextBox With {.Name = "txtMYInput"}
        Me.txtWRInput = New TextBox With {.Name = "txtWRInput"}
        Me.txtBRInput = New TextBox With {.Name = "txtBRInput"}
        Me.btnDDApply = New Button With {.Name = "btnDDApply"}
        Me.txtMYCur = New TextBox With {.Name = "txtMYCur"}
        Me.txtBRCur = New TextBox With {.Name = "txtBRCur"}
        Me.txtWRCur = New TextBox With {.Name = "txtWRCur"}
        Me.btnAcceptCurSP = New Button With {.Name = "btnAcceptCurSP"}
        Me.chkPump3SP = New CheckBox With {.Name = "chkPump3SP"}
        Me.chkPump2SP = New CheckBox With {.Name = "chkPump2SP"}
        Me.chkPump1SP = New CheckBox With {.Name = "chkPump1SP"}
        Me.TableLayoutPanel8 = New TableLayoutPanel With {.Name = "TableLayoutPanel8"}
        Me.txtSPM3Input = New TextBox With {.Name = "txtSPM3Input"}
        Me.txtSPM3Cur = New TextBox With {.Name = "txtSPM3Cur"}
        Me.txtSPM2Input = New TextBox With {.Name = "txtSPM2Input"}
        Me.txtSPM2Cur = New TextBox With {.Name = "txtSPM2Cur"}
        Me.txtSPM1Input = New TextBox With {.Name = "txtSPM1Input"}
        Me.txtDiffPressInput = New TextBox With {.Name = "txtDiffPressInput"}
        Me.txtRPMInput = New TextBox With {.Name = "txtRPMInput"}
        Me.txtSPM1Cur = New TextBox With {.Name = "txtSPM1Cur"}
        Me.txtRPMCur = New TextBox With {.Name = "txtRPMCur"}
        Me.txtWOBInput = New TextBox With {.Name = "txtWOBInput"}
        Me.txtDiffPressCur = New TextBox With {.Name = "txtDiffPressCur"}
        Me.txtWOBCur = New TextBox With {.Name = "txtWOBCur"}
        Me.TableLayoutPanel9 = New TableLayoutPanel With {.Name = "TableLayoutPanel9"}
        Me.txtWOBNextInput = New TextBox With {.Name = "txtWOBNextInput"}
        Me.txtDiffPressNextInput = New TextBox With {.Name = "txtDiffPressNextInput"}
        Me.txtWOBNextNAV = New TextBox With {.Name = "txtWOBNextNAV"}
        Me.txtRPMNextInput = New TextBox With {.Name = "txtRPMNextInput"}
        Me.txtSPM3NextInput = New TextBox With {.Name = "txtSPM3NextInput"}
        Me.txtDiffPressNextNAV = New TextBox With {.Name = "txtDiffPressNextNAV"}
        Me.txtSPM1NextInput = New TextBox With {.Name = "txtSPM1NextInput"}
        Me.txtSPM3NextNAV = New TextBox With {.Name = "txtSPM3NextNAV"}
        Me.txtRPMNextNAV = New TextBox With {.Name = "txtRPMNextNAV"}
        Me.txtSPM2NextInput = New TextBox With {.Name = "txtSPM2NextInput"}
        Me.txtSPM2NextNAV = New TextBox With {.Name = "txtSPM2NextNAV"}
        Me.txtSPM1NextNAV = New TextBox With {.Name = "txtSPM1NextNAV"}
        Me.TableLayoutPanel16 = New TableLayoutPanel With {.Name = "TableLayoutPanel16"}
        Me.cmbActNextInput = New ComboBox With {.Name = "cmbActNextInput"}
        Me.cmbActNextNAV = New TextBox With {.Name = "cmbActNextNAV"}
        Me.txtOffBotTFNextNAV = New TextBox With {.Name = "txtOffBotTFNextNAV"}
        Me.txtOffBotTFNextInput = New TextBox With {.Name = "txtOffBotTFNextInput"}
        Me.txtTargetTFNextNAV = New TextBox With {.Name = "txtTargetTFNextNAV"}
        Me.txtStartMDNextInput = New TextBox With {.Name = "txtStartMDNextInput"}
        Me.txtTargetTFNextInput = New TextBox With {.Name = "txtTargetTFNextInput"}
        Me.txtEndMDNextInput = New TextBox With {.Name = "txtEndMDNextInput"}
        Me.txtStartMDNextNAV = New TextBox With {.Name = "txtStartMDNextNAV"}
        Me.txtEndMDNextNAV = New TextBox With {.Name = "txtEndMDNextNAV"}
        Me.TableLayoutPanel17 = New TableLayoutPanel With {.Name = "TableLayoutPanel17"}
        Me.txtOffBotTFInput = New TextBox With {.Name = "txtOffBotTFInput"}
        Me.txtEndMDInput = New TextBox With {.Name = "txtEndMDInput"}
        Me.txtTargetTFInput = New TextBox With {.Name = "txtTargetTFInput"}
        Me.txtStartMDCur = New TextBox With {.Name = "txtStartMDCur"}
        Me.txtEndMDCur = New TextBox With {.Name = "txtEndMDCur"}
        Me.cmbActInput = New ComboBox With {.Name = "cmbActInput"}
        Me.txtOffBotTFCur = New TextBox With {.Name = "txtOffBotTFCur"}
        Me.cmbActCur = New TextBox With {.Name = "cmbActCur"}
        Me.txtTargetTFCur = New TextBox With {.Name = "txtTargetTFCur"}
        Me.TableLayoutPanel18 = New TableLayoutPanel With {.Name = "TableLayoutPanel18"}
        Me.txtWOBDriller = New TextBox With {.Name = "txtWOBDriller"}
        Me.txtDiffPressDriller = New TextBox With {.Name = "txtDiffPressDriller"}
        Me.txtRPMDriller = New TextBox With {.Name = "txtRPMDriller"}
        Me.txtSPM3Driller = New TextBox With {.Name = "txtSPM3Driller"}
        Me.txtSPM1Driller = New TextBox With {.Name = "txtSPM1Driller"}
        Me.txtSPM2Driller = New TextBox With {.Name = "txtSPM2Driller"}
        Me.TableLayoutPanel19 = New TableLayoutPanel With {.Name = "TableLayoutPanel19"}
        Me.TableLayoutPanel20 = New TableLayoutPanel With {.Name = "TableLayoutPanel20"}
        Me.picProximity = New PictureBox With {.Name = "picProximity"}
        Me.tabProximity = New TabPage With {.Name = "tabProximity"}
        Me.chkCalculateProximity = New CheckBox With {.Name = "chkCalculateProximity"}
        Me.Timer8 = New Timer(components)
        Me.GridControl1 = New Xceed.Grid.GridControl With {.Name = "GridControl1"}
        Me.chkTrueProximity = New CheckBox With {.Name = "chkTrueProximity"}
        Me.splitProximity = New SplitContainer With {.Name = "splitProximity"}
        Me.PnlProximity = New Panel With {.Name = "PnlProximity"}
        Me.TabSetPoints = New TabPage With {.Name = "TabSetPoints"}
        Me.updVSPAngle = New NumericUpDown With {.Name = "updVSPAngle", .Maximum = 360}
        Me.txtSuggestSurveyDD = New TextBox With {.Name = "txtSuggestSurveyDD"}
        Me.txtOffBotTFDriller = New TextBox With {.Name = "txtOffBotTFDriller"}
        Me.chkAutoApproveCur = New CheckBox With {.Name = "chkAutoApproveCur"}
        Me.txtDrillerACK = New Label With {.Name = "txtDrillerACK"}
        Me.btnAPCreate = New Button With {.Name = "btnAPCreate"}
        Me.Label184 = New Label With {.Name = "Label184"}
        Me.txtNavPreHold = New TextBox With {.Name = "txtNavPreHold"}
        Me.Label193 = New Label With {.Name = "Label193"}
        Me.txtNavTangent = New TextBox With {.Name = "txtNavTangent"}
        Me.butShowDDComments = New Button With {.Name = "butShowDDComments"}
        Me.butShowLayoutArrows = New Button With {.Name = "butShowLayoutArrows"}
        Me.LayoutArrows = New TableLayoutPanel With {.Name = "LayoutArrows"}
        Me.TableLayoutPanel39 = New TableLayoutPanel With {.Name = "TableLayoutPanel39"}
        Me.Label202 = New Label With {.Name = "Label202"}
        Me.TableLayoutPanel40 = New TableLayoutPanel With {.Name = "TableLayoutPanel40"}
        Me.Label203 = New Label With {.Name = "Label203"}
        Me.txtTarg1LeftRight = New NAVManager.SizeableTextBox With {.Name = "txtTarg1LeftRight"}
        Me.LayoutTarget1Adjuster = New TableLayoutPanel With {.Name = "LayoutTarget1Adjuster"}
        Me.BUTT1UP = New Button With {.Name = "BUTT1UP", .Text = "Up"}
        Me.BUTT1LEFT = New Button With {.Name = "BUTT1LEFT", .Text = "Left"}
        Me.BUTT1CENT = New Button With {.Name = "BUTT1CENT", .Text = "Centre"}
        Me.BUTT1RIGHT = New Button With {.Name = "BUTT1RIGHT", .Text = "Right"}
        Me.BUTT1DOWN = New Button With {.Name = "BUTT1DOWN", .Text = "Down"}
        Me.TableLayoutPanel35 = New TableLayoutPanel With {.Name = "TableLayoutPanel35"}
        Me.LAYOUTINC = New TableLayoutPanel With {.Name = "LAYOUTINC"}
        Me.targ1INC = New NAVManager.SizeableTextBox With {.Name = "targ1INC"}
        Me.Label197 = New Label With {.Name = "Label197"}
        Me.butResetINC = New Button With {.Name = "butResetINC"}
        Me.BUTLESSINC = New Button With {.Name = "BUTLESSINC", .Text = "Less INC"}
        Me.BUTMOREINC = New Button With {.Name = "BUTMOREINC", .Text = "More INC"}
        Me.Label199 = New Label With {.Name = "Label199"}
        Me.LayoutAzimuth = New TableLayoutPanel With {.Name = "LayoutAzimuth"}
        Me.BUTLESSAZM = New Button With {.Name = "BUTLESSAZM", .Text = "Less AZM"}
        Me.LAYOUTAZM = New TableLayoutPanel With {.Name = "LAYOUTAZM"}
        Me.Label195 = New Label With {.Name = "Label195"}
        Me.Targ1AZM = New NAVManager.SizeableTextBox With {.Name = "Targ1AZM"}
        Me.BUTMOREAZM = New Button With {.Name = "BUTMOREAZM", .Text = "More AZM"}
        Me.Label196 = New Label With {.Name = "Label196"}
        Me.butResetAZM = New Button With {.Name = "butResetAZM"}
        Me.TableLayoutPanel38 = New TableLayoutPanel With {.Name = "TableLayoutPanel38"}
        Me.TableLayoutPanel48 = New TableLayoutPanel With {.Name = "TableLayoutPanel48"}
        Me.Label200 = New Label With {.Name = "Label200"}
        Me.txtTarg1UpDown = New NAVManager.SizeableTextBox With {.Name = "txtTarg1UpDown"}
        Me.Label201 = New Label With {.Name = "Label201"}
        Me.rtbAlertsForDD = New RichTextBox With {.Name = "rtbAlertsForDD"}
        Me.rtbDDComment = New RichTextBox With {.Name = "rtbDDComment"}
        Me.GroupBox3 = New GroupBox With {.Name = "GroupBox3"}
        Me.Label204 = New Label With {.Name = "Label204"}
        Me.txtMDonPlan = New TextBox With {.Name = "txtMDonPlan"}
        Me.Label205 = New Label With {.Name = "Label205"}
        Me.btnAPSave = New Button With {.Name = "btnAPSave"}
        Me.btnReloadGridMY = New Button With {.Name = "btnReloadGridMY"}
        Me.btnReCalculateMY = New Button With {.Name = "btnReCalculateMY"}
        Me.btnLoadNewSurveyData = New Button With {.Name = "btnLoadNewSurveyData"}
        Me.btnOpenCSVFile = New Button With {.Name = "btnOpenCSVFile"}
        Me.coldbl1 = New Xceed.Grid.DataBoundColumn("dbl1")
        Me.coldbl2 = New Xceed.Grid.DataBoundColumn("dbl2")
        Me.coldbl3 = New Xceed.Grid.DataBoundColumn("dbl3")
        Me.ZipForge1 = New ComponentAce.Compression.ZipForge.ZipForge
        Me.txtMaxDist = New TextBox With {.Name = "txtMaxDist"}
        Me.lblGradChannel = New Label With {.Name = "lblGradChannel"}
        Me.cmbGradientChannel = New ComboBox With {.Name = "cmbGradientChannel"}
        Me.EllRow10 = New ToolStripTextBox With {.Name = "EllRow10"}
        Me.EllRow11 = New ToolStripTextBox With {.Name = "EllRow11"}
        Me.EllRow12 = New ToolStripTextBox With {.Name = "EllRow12"}
        Me.TVD = New Button With {.Name = "TVD"}
        Me.ContextMenuForProposalCurve = New ContextMenuStrip With {.Name = "ContextMenuForProposalCurve"}
        Me.EllRow1 = New ToolStripTextBox With {.Name = "EllRow1"}
        Me.EllRow2 = New ToolStripTextBox With {.Name = "EllRow2"}
        Me.EllRow3 = New ToolStripTextBox With {.Name = "EllRow3"}
        Me.EllRow4 = New ToolStripTextBox With {.Name = "EllRow4"}
        Me.EllRow5 = New ToolStripTextBox With {.Name = "EllRow5"}
        Me.mnuPasteSD1 = New ToolStripMenuItem With {.Name = "mnuPasteSD1"}
        Me.EllRow6 = New ToolStripTextBox With {.Name = "EllRow6"}
        Me.mnuShowRigMesh = New ToolStripMenuItem With {.Name = "mnuShowRigMesh"}
        Me.ToolStripSeparator15 = New ToolStripSeparator With {.Name = "ToolStripSeparator15"}
        Me.mnuPasteCP1 = New ToolStripMenuItem With {.Name = "mnuPasteCP1"}
        Me.mnuCreateCP1 = New ToolStripMenuItem With {.Name = "mnuCreateCP1"}
        Me.EllRow7 = New ToolStripTextBox With {.Name = "EllRow7"}
        Me.EllRow8 = New ToolStripTextBox With {.Name = "EllRow8"}
        Me.EllRow9 = New ToolStripTextBox With {.Name = "EllRow9"}
        Me.mnuPasteList = New ToolStripMenuItem With {.Name = "mnuPasteList"}
        Me.mnuCreateCurveFromList = New ToolStripMenuItem With {.Name = "mnuCreateCurveFromList"}
        Me.mnuAddNewCurveInNewSlot = New ToolStripMenuItem With {.Name = "mnuAddNewCurveInNewSlot"}
        Me.ContextMenuForTL = New ContextMenuStrip With {.Name = "ContextMenuForTL"}
        Me.tabSurvey = New TabPage With {.Name = "tabSurvey"}
        Me.DataSet_Target = New Dataset_Target
        Me.ContextMenuForWayPoint = New ContextMenuStrip With {.Name = "ContextMenuForWayPoint"}
        Me.ContextMenu3DProperties = New ContextMenuStrip With {.Name = "ContextMenu3DProperties"}
        Me.txtRow1 = New ToolStripTextBox With {.Name = "txtRow1"}
        Me.txtRow2 = New ToolStripTextBox With {.Name = "txtRow2"}
        Me.txtRow3 = New ToolStripTextBox With {.Name = "txtRow3"}
        Me.txtRow4 = New ToolStripTextBox With {.Name = "txtRow4"}
        Me.txtRow5 = New ToolStripTextBox With {.Name = "txtRow5"}
        Me.txtRow6 = New ToolStripTextBox With {.Name = "txtRow6"}
        Me.txtRow7 = New ToolStripTextBox With {.Name = "txtRow7"}
        Me.txtRow8 = New ToolStripTextBox With {.Name = "txtRow8"}
        Me.txtRow9 = New ToolStripTextBox With {.Name = "txtRow9"}
        Me.ReportViewer1 = New Microsoft.Reporting.WinForms.ReportViewer With {.Name = "ReportViewer1"}
        Me.chkActivePlanFromLastSurvey = New CheckBox With {.Name = "chkActivePlanFromLastSurvey"}
        Me.btnDeleteRow = New Button With {.Name = "btnDeleteRow"}
        Me.tabEDRData = New TabPage With {.Name = "tabEDRData"}
        Me.radProjection = New RadioButton With {.Name = "radProjection"}
        Me.btnLoadNotUsedSurveys = New Button With {.Name = "btnLoadNotUsedSurveys"}
        Me.bntSaveVCBCDDCurves = New Button With {.Name = "bntSaveVCBCDDCurves"}
        Me.TableLayoutNAVRT = New TableLayoutPanel With {.Name = "TableLayoutNAVRT"}
        Me.SplitContainer1 = New SplitContainer With {.Name = "SplitContainer1"}
        Me.TChartTopView = New Steema.TeeChart.TChart With {.Name = "TChartTopView"}
        Me.TChartVSP = New Steema.TeeChart.TChart With {.Name = "TChartVSP"}
        Me.Dist = New DataColumn("Dist", GetType(Double))
        Me.Curvename = New DataColumn("Curvename", GetType(String))
        Me.txtGoTVD = New TextBox With {.Name = "txtGoTVD"}
        Me.txtGoMD = New TextBox With {.Name = "txtGoMD"}
        Me.TableLayoutPanel34 = New TableLayoutPanel With {.Name = "TableLayoutPanel34"}
        Me.TableLayoutPanel41 = New TableLayoutPanel With {.Name = "TableLayoutPanel41"}
        Me.btnTakeControl = New Button With {.Name = "btnTakeControl"}
        Me.btnAPUndo = New Button With {.Name = "btnAPUndo"}
        Me.btnSendDrillCurve = New Button With {.Name = "btnSendDrillCurve"}
        Me.radOtherCurve = New RadioButton With {.Name = "radOtherCurve"}
        Me.TableLayoutReadings = New TableLayoutPanel With {.Name = "TableLayoutReadings"}
        Me.rbProposalSight = New CheckBox With {.Name = "rbProposalSight"}
        Me.rbHighSIdeToggle = New CheckBox With {.Name = "rbHighSIdeToggle"}
        Me.rbSightEditor = New Button With {.Name = "rbSightEditor"}
        Me.rbDrillersViewReset = New Button With {.Name = "rbDrillersViewReset"}
        Me.rbSplitView = New Button With {.Name = "rbSplitView", .Tag = "viewsplit"}
        Me.rbSwitchCurve = New Button With {.Name = "rbSwitchCurve"}
        Me.QuickPlots = New Button With {.Name = "QuickPlots"}
        Me.rbAddSurvey = New Button With {.Name = "rbAddSurvey"}
        Me.Reports = New Button With {.Name = "Reports"}
        Me.mnuSaveData = New Button With {.Name = "mnuSaveData"}
        Me.rbWellPlanning = New Button With {.Name = "rbWellPlanning"}
        Me.rbEditTab = New TabPage With {.Name = "rbEditTab"}
        Me.rbCurveList = New Button With {.Name = "rbCurveList"}
        Me.rbCurrentPad = New Button With {.Name = "rbCurrentPad"}
        Me.rbCurrentSlot = New Button With {.Name = "rbCurrentSlot"}
        Me.rbShowLithologies = New CheckBox With {.Name = "rbShowLithologies"}
        Me.rbLithology = New Button With {.Name = "rbLithology"}
        Me.rbCasing = New Button With {.Name = "rbCasing"}
        Me.rbJobData = New Button With {.Name = "rbJobData"}
        Me.rbShowCasings = New CheckBox With {.Name = "rbShowCasings"}
        Me.rbAddSideTrack = New Button With {.Name = "rbAddSideTrack"}
        Me.rbCopyThisCurve = New Button With {.Name = "rbCopyThisCurve"}
        Me.rbPasteToThisCurve = New Button With {.Name = "rbPasteToThisCurve"}
        Me.rbAppendtoThisCurve = New Button With {.Name = "rbAppendtoThisCurve"}
        Me.rbAddLeaseLine = New Button With {.Name = "rbAddLeaseLine"}
        Me.rbAddHardLine = New Button With {.Name = "rbAddHardLine"}
        Me.rbAddTargetPlane = New Button With {.Name = "rbAddTargetPlane"}
        Me.rbGeodetics = New Button With {.Name = "rbGeodetics"}
        Me.rbMagnetics = New Button With {.Name = "rbMagnetics"}
        Me.PresentationPlot = New Button With {.Name = "PresentationPlot"}
        Me.StructureMgr = New Button With {.Name = "StructureMgr"}
        Me.rbSnapShots = New Button With {.Name = "rbSnapShots"}
        Me.rbViewTab = New TabPage With {.Name = "rbViewTab"}
        Me.Layout2DCharts = New TableLayoutPanel With {.Name = "Layout2DCharts"}
        Me.TableLayoutPanel15 = New TableLayoutPanel With {.Name = "TableLayoutPanel15"}
        Me.Label111 = New Label With {.Name = "Label111"}
        Me.Panel15 = New Panel With {.Name = "Panel15"}
        Me.txtVerPlotX = New Label With {.Name = "txtVerPlotX"}
        Me.Label112 = New Label With {.Name = "Label112"}
        Me.Panel16 = New Panel With {.Name = "Panel16"}
        Me.txtVerPlotY = New Label With {.Name = "txtVerPlotY"}
        Me.Label113 = New Label With {.Name = "Label113"}
        Me.LayoutBackground = New TableLayoutPanel With {.Name = "LayoutBackground"}
        Me.Label114 = New Label With {.Name = "Label114"}
        Me.Panel17 = New Panel With {.Name = "Panel17"}
        Me.Panel18 = New Panel With {.Name = "Panel18"}
        Me.chkUseMiddle = New CheckBox With {.Name = "chkUseMiddle"}
        Me.radGradient = New RadioButton With {.Name = "radGradient"}
        Me.radSolid = New RadioButton With {.Name = "radSolid"}
        Me.Panel19 = New Panel With {.Name = "Panel19"}
        Me.btnGraColor3 = New Button With {.Name = "btnGraColor3"}
        Me.btnGraColor2 = New Button With {.Name = "btnGraColor2"}
        Me.btnGraColor1 = New Button With {.Name = "btnGraColor1"}
        Me.btnSolidColor = New Button With {.Name = "btnSolidColor"}
        Me.TableLayoutPanel13 = New TableLayoutPanel With {.Name = "TableLayoutPanel13"}
        Me.Panel14 = New Panel With {.Name = "Panel14"}
        Me.Panel13 = New Panel With {.Name = "Panel13"}
        Me.txtMessagesList2 = New RichTextBox With {.Name = "txtMessagesList2"}
        Me.chkShowDrillHole = New CheckBox With {.Name = "chkShowDrillHole"}
        Me.Panel5 = New Panel With {.Name = "Panel5"}
        Me.TableLayoutPanel42 = New TableLayoutPanel With {.Name = "TableLayoutPanel42"}
        Me.txtMessage2 = New TextBox With {.Name = "txtMessage2"}
        Me.Label60 = New Label With {.Name = "Label60"}
        Me.btnSendMessage2 = New Button With {.Name = "btnSendMessage2"}
        Me.Label98 = New Label With {.Name = "Label98"}
        Me.cmbMessageSince2 = New ComboBox With {.Name = "cmbMessageSince2"}
        Me.Label169 = New Label With {.Name = "Label169"}
        Me.cmbMessageType2 = New ComboBox With {.Name = "cmbMessageType2"}
        Me.Label176 = New Label With {.Name = "Label176"}
        Me.cmbReceiver2 = New ComboBox With {.Name = "cmbReceiver2"}
        Me.btnAddMessage = New Button With {.Name = "btnAddMessage"}
        Me.btnReloadVC = New Button With {.Name = "btnReloadVC"}
        Me.chkUseHighSideForFrame = New CheckBox With {.Name = "chkUseHighSideForFrame"}
        Me.chkFloatFrame = New CheckBox With {.Name = "chkFloatFrame"}
        Me.chkStaticFrame = New CheckBox With {.Name = "chkStaticFrame"}
        Me.btnRefreshVC = New Button With {.Name = "btnRefreshVC"}
        Me.txtTimeSpanActivity = New Label With {.Name = "txtTimeSpanActivity"}
        Me.pnlCurveMenu = New Panel With {.Name = "pnlCurveMenu"}
        Me.pnlBot3DForNAV = New Panel With {.Name = "pnlBot3DForNAV"}
        Me.txtRS_TF_VC = New TextBox With {.Name = "txtRS_TF_VC"}
        Me.lblMotorYield = New Label With {.Name = "lblMotorYield"}
        Me.chkRotarySteerable = New CheckBox With {.Name = "chkRotarySteerable"}
        Me.tblLayout_RS_TF = New TableLayoutPanel With {.Name = "tblLayout_RS_TF"}
        Me.pnlShowSlideTFO = New Panel With {.Name = "pnlShowSlideTFO"}
        Me.chkFromLastSurvey = New CheckBox With {.Name = "chkFromLastSurvey"}
        Me.Panel20 = New Panel With {.Name = "Panel20"}
        Me.txtStartMDDriller = New TextBox With {.Name = "txtStartMDDriller"}
        Me.txtTargetTFDriller = New TextBox With {.Name = "txtTargetTFDriller"}
        Me.txtEndMDDriller = New TextBox With {.Name = "txtEndMDDriller"}
        Me.txtActDriller = New TextBox With {.Name = "txtActDriller"}
        Me.lblTargetTF = New Label With {.Name = "lblTargetTF"}
        Me.pnlWinSurv3 = New Panel With {.Name = "pnlWinSurv3"}
        Me.btnCallWinSurv3 = New Button With {.Name = "btnCallWinSurv3"}
        Me.btnHydraulics = New Button With {.Name = "btnHydraulics"}
        Me.TblJobPumpsHydraulicsTableAdapter = New Dataset_TargetTableAdapters.tblJobPumpsHydraulicsTableAdapter
        Me.btnSendJobToServer = New Button With {.Name = "btnSendJobToServer"}
        Me.WebBrowser1 = New WebBrowser With {.Name = "WebBrowser1"}
        Me.Button2 = New Button With {.Name = "Button2"}
        Me.Button1 = New Button With {.Name = "Button1"}
        Me.btnActivePlan = New Button With {.Name = "btnActivePlan"}
        Me.colSlideROP = New Xceed.Grid.DataBoundColumn("SlideROP")
        Me.colRotateROP = New Xceed.Grid.DataBoundColumn("RotateROP")
        Me.TblJOBTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblJOBTableAdapter
        Me.TARGETSTableAdapter1 = New HawkEye.Dataset_TargetTableAdapters.TARGETSTableAdapter
        Me.StructTableAdapter = New HawkEye.Dataset_TargetTableAdapters.StructTableAdapter
        Me.TblDatabaseVersionTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblDatabaseVersionTableAdapter
        Me.SlotsTableAdapter = New Dataset_TargetTableAdapters.SlotsTableAdapter
        Me.cmbReferencedCurve = New ComboBox With {.Name = "cmbReferencedCurve"}
        Me.chlProComparedCurves = New CheckedListBox With {.Name = "chlProComparedCurves"}
        Me.mnuProCreateNewStruct = New ToolStripMenuItem With {.Name = "mnuProCreateNewStruct", .Text = "Create New Structure"}
        Me.mnuAddCurrentStructure = New ToolStripMenuItem With {.Name = "mnuAddCurrentStructure"}
        Me.cmbRefCurveForSepFactor = New ComboBox With {.Name = "cmbRefCurveForSepFactor"}
        Me.mnuToggleAllStruct = New ToolStripMenuItem With {.Name = "mnuToggleAllStruct"}
        Me.MoveThisProject = New ToolStripMenuItem With {.Name = "MoveThisProject"}
        Me.chlCompared_Alerts = New CheckedListBox With {.Name = "chlCompared_Alerts"}
        Me.mnuEditStruct = New ToolStripMenuItem With {.Name = "mnuEditStruct"}
        Me.mnuAddNewSlot = New ToolStripMenuItem With {.Name = "mnuAddNewSlot"}
        Me.mnuStructLithology = New ToolStripMenuItem With {.Name = "mnuStructLithology"}
        Me.mnuRemoveStructure = New ToolStripMenuItem With {.Name = "mnuRemoveStructure"}
        Me.OnOffAllCurvesInSlot = New ToolStripMenuItem With {.Name = "OnOffAllCurvesInSlot"}
        Me.mnuToggleAllSlots = New ToolStripMenuItem With {.Name = "mnuToggleAllSlots"}
        Me.mnuOnOffAllCurves = New ToolStripMenuItem With {.Name = "mnuOnOffAllCurves"}
        Me.mnuOnOffAllTargets = New ToolStripMenuItem With {.Name = "mnuOnOffAllTargets", .Tag = ""}
        Me.mnuStructTargetList = New ToolStripMenuItem With {.Name = "mnuStructTargetList"}
        Me.SurvinfoTableAdapter = New HawkEye.Dataset_TargetTableAdapters.survinfoTableAdapter
        Me.mnuWorkSet = New ToolStripMenuItem With {.Name = "mnuWorkSet"}
        Me.mnuDeleteWorkCurve = New ToolStripMenuItem With {.Name = "mnuDeleteWorkCurve"}
        Me.mnuAddWorkSurvey = New ToolStripMenuItem With {.Name = "mnuAddWorkSurvey"}
        Me.mnuWorkLithology = New ToolStripMenuItem With {.Name = "mnuWorkLithology"}
        Me.mnuWorkCasing = New ToolStripMenuItem With {.Name = "mnuWorkCasing"}
        Me.mnuWorkJob = New ToolStripMenuItem With {.Name = "mnuWorkJob"}
        Me.mnuDeleteProposalCurve = New ToolStripMenuItem With {.Name = "mnuDeleteProposalCurve"}
        Me.mnuAddProposalSurvey = New ToolStripMenuItem With {.Name = "mnuAddProposalSurvey"}
        Me.RKBGROUP = New GroupBox With {.Name = "RKBGROUP"}
        Me.txtRKBValue = New TextBox With {.Name = "txtRKBValue"}
        Me.btnOK = New Button With {.Name = "btnOK"}
        Me.btnCancel = New Button With {.Name = "btnCancel"}
        Me.TblStructFormationTableAdapter = New Dataset_TargetTableAdapters.tblStructFormationTableAdapter
        Me.TblWellpathFormationTableAdapter = New Dataset_TargetTableAdapters.tblWellpathFormationTableAdapter
        Me.mnuEditWorkCurve = New ToolStripMenuItem With {.Name = "mnuEditWorkCurve"}
        Me.mnuEditPropCurve = New ToolStripMenuItem With {.Name = "mnuEditPropCurve"}
        Me.mnuPropTreeAutoComments = New ToolStripMenuItem With {.Name = "mnuPropTreeAutoComments"}
        Me.mnuWorkTreeSurveyReport = New ToolStripMenuItem With {.Name = "mnuWorkTreeSurveyReport"}
        Me.mnuPropTreeSurveyReport = New ToolStripMenuItem With {.Name = "mnuPropTreeSurveyReport"}
        Me.mnuClearComments = New ToolStripMenuItem With {.Name = "mnuClearComments"}
        Me.mnuWorkTA = New ToolStripMenuItem With {.Name = "mnuWorkTA"}
        Me.mnuPropTA = New ToolStripMenuItem With {.Name = "mnuPropTA"}
        Me.mnuWorkClearComments = New ToolStripMenuItem With {.Name = "mnuWorkClearComments"}
        Me.mnuSendToSlideSheet = New ToolStripMenuItem With {.Name = "mnuSendToSlideSheet"}
        Me.mnuWorkSaveProjection = New ToolStripMenuItem With {.Name = "mnuWorkSaveProjection"}
        Me.mnuPropSaveProjection = New ToolStripMenuItem With {.Name = "mnuPropSaveProjection"}
        Me.mnuEditPropCurveTL = New ToolStripMenuItem With {.Name = "mnuEditPropCurveTL"}
        Me.Panel27 = New Panel With {.Name = "Panel27"}
        Me.updMinorThickness = New NumericUpDown With {.Name = "updMinorThickness"}
        Me.btnMinorColor = New Button With {.Name = "btnMinorColor"}
        Me.Label115 = New Label With {.Name = "Label115"}
        Me.Label116 = New Label With {.Name = "Label116"}
        Me.Panel28 = New Panel With {.Name = "Panel28"}
        Me.radMinor_Dot = New RadioButton With {.Name = "radMinor_Dot"}
        Me.radMinor_Dash = New RadioButton With {.Name = "radMinor_Dash"}
        Me.radMinor_Solid = New RadioButton With {.Name = "radMinor_Solid"}
        Me.TableLayoutPanel10 = New TableLayoutPanel With {.Name = "TableLayoutPanel10"}
        Me.rbReset2DLabels = New Button With {.Name = "rbReset2DLabels"}
        Me.rb2DSettings = New Button With {.Name = "rb2DSettings"}
        Me.Label117 = New Label With {.Name = "Label117"}
        Me.TableLayoutPanel11 = New TableLayoutPanel With {.Name = "TableLayoutPanel11"}
        Me.Panel29 = New Panel With {.Name = "Panel29"}
        Me.radGrid_Major_minor = New RadioButton With {.Name = "radGrid_Major_minor"}
        Me.radGrid_Major = New RadioButton With {.Name = "radGrid_Major"}
        Me.radGrid_No = New RadioButton With {.Name = "radGrid_No"}
        Me.Label118 = New Label With {.Name = "Label118"}
        Me.TableLayoutPanel12 = New TableLayoutPanel With {.Name = "TableLayoutPanel12"}
        Me.Label119 = New Label With {.Name = "Label119"}
        Me.Panel30 = New Panel With {.Name = "Panel30"}
        Me.radMajor_Dot = New RadioButton With {.Name = "radMajor_Dot"}
        Me.radMajor_Dash = New RadioButton With {.Name = "radMajor_Dash"}
        Me.radMajor_Solid = New RadioButton With {.Name = "radMajor_Solid"}
        Me.Panel31 = New Panel With {.Name = "Panel31"}
        Me.updMajorThickness = New NumericUpDown With {.Name = "updMajorThickness"}
        Me.btnMajorColor = New Button With {.Name = "btnMajorColor"}
        Me.Label120 = New Label With {.Name = "Label120"}
        Me.TableLayoutPanel14 = New TableLayoutPanel With {.Name = "TableLayoutPanel14"}
        Me.Label121 = New Label With {.Name = "Label121"}
        Me.chkTransparent = New CheckBox With {.Name = "chkTransparent"}
        Me.Panel32 = New Panel With {.Name = "Panel32"}
        Me.updAngle = New NumericUpDown With {.Name = "updAngle"}
        Me.Label122 = New Label With {.Name = "Label122"}
        Me.Panel33 = New Panel With {.Name = "Panel33"}
        Me.updAlpha = New NumericUpDown With {.Name = "updAlpha"}
        Me.Label123 = New Label With {.Name = "Label123"}
        Me.LayoutTopView = New TableLayoutPanel With {.Name = "LayoutTopView"}
        Me.Label124 = New Label With {.Name = "Label124"}
        Me.Panel34 = New Panel With {.Name = "Panel34"}
        Me.txtPlanViewX = New Label With {.Name = "txtPlanViewX"}
        Me.Label125 = New Label With {.Name = "Label125"}
        Me.Panel35 = New Panel With {.Name = "Panel35"}
        Me.txtPlanViewY = New Label With {.Name = "txtPlanViewY"}
        Me.Label126 = New Label With {.Name = "Label126"}
        Me.rb3DScreenTab = New TabPage With {.Name = "rb3DScreenTab"}
        Me.Panel39 = New Panel With {.Name = "Panel39"}
        Me.chkShowAnnotations = New CheckBox With {.Name = "chkShowAnnotations"}
        Me.chkShowComments = New CheckBox With {.Name = "chkShowComments"}
        Me.Panel38 = New Panel With {.Name = "Panel38"}
        Me.radJustThisCurve = New RadioButton With {.Name = "radJustThisCurve"}
        Me.radAllCurves = New RadioButton With {.Name = "radAllCurves"}
        Me.rbCreateAnnotation = New Button With {.Name = "rbCreateAnnotation"}
        Me.rbShowCompass = New CheckBox With {.Name = "rbShowCompass"}
        Me.chkShowTC = New CheckBox With {.Name = "chkShowTC"}
        Me.chkShowSurveyMarkers = New CheckBox With {.Name = "chkShowSurveyMarkers"}
        Me.chkShowSliding = New CheckBox With {.Name = "chkShowSliding"}
        Me.chkHorizontalAutoCalc2 = New CheckBox With {.Name = "chkHorizontalAutoCalc2"}
        Me.chkQuijaAutoCalc2 = New CheckBox With {.Name = "chkQuijaAutoCalc2"}
        Me.chkBOTAutoCalc2 = New CheckBox With {.Name = "chkBOTAutoCalc2"}
        Me.chkMDAutoCalc2 = New CheckBox With {.Name = "chkMDAutoCalc2"}
        Me.chkTVDAutoCalc2 = New CheckBox With {.Name = "chkTVDAutoCalc2"}
        Me.chkSlantAutoCalc2 = New CheckBox With {.Name = "chkSlantAutoCalc2"}
        Me.chkAlignedAutoCalc2 = New CheckBox With {.Name = "chkAlignedAutoCalc2"}
        Me.tolProjSet = New ToolStripMenuItem With {.Name = "tolProjSet"}
        Me.mnuAnnoOnOff = New ToolStripMenuItem With {.Name = "mnuAnnoOnOff"}
        Me.mnuDeleteAnnotation = New ToolStripMenuItem With {.Name = "mnuDeleteAnnotation"}
        Me.mnuAnnoEdit = New ToolStripMenuItem With {.Name = "mnuAnnoEdit"}
        Me.tolProjShowSurveyReport = New ToolStripMenuItem With {.Name = "tolProjShowSurveyReport"}
        Me.mnuProjMakeTargetPlane = New ToolStripMenuItem With {.Name = "mnuProjMakeTargetPlane"}
        Me.AZM = New GroupBox With {.Name = "AZM"}
        Me.radWellPath = New RadioButton With {.Name = "radWellPath"}
        Me.Slant = New Button With {.Name = "Slant"}
        Me.Aligned = New Button With {.Name = "Aligned"}
        Me.SURVEYSTableAdapter = New HawkEye.Dataset_TargetTableAdapters.SURVEYSTableAdapter
        Me.TblProjectsTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblProjectsTableAdapter
        Me.TARGPOLYTableAdapter = New HawkEye.Dataset_TargetTableAdapters.TARGPOLYTableAdapter
        Me.chkShowRig = New CheckBox With {.Name = "chkShowRig"}
        Me.chkShowGauges = New CheckBox With {.Name = "chkShowGauges"}
        Me.Label130 = New Label With {.Name = "Label130"}
        Me.Label131 = New Label With {.Name = "Label131"}
        Me.Layout3DColors = New TableLayoutPanel With {.Name = "Layout3DColors"}
        Me.LayoutCasingComments = New TableLayoutPanel With {.Name = "LayoutCasingComments"}
        Me.Label132 = New Label With {.Name = "Label132"}
        Me.Panel36 = New Panel With {.Name = "Panel36"}
        Me.radAllSlots = New RadioButton With {.Name = "radAllSlots"}
        Me.radCurSlot = New RadioButton With {.Name = "radCurSlot"}
        Me.Panel42 = New Panel With {.Name = "Panel42"}
        Me.chkShow3DTextsForCasings = New CheckBox With {.Name = "chkShow3DTextsForCasings"}
        Me.chkShow3DTextsForTargets = New CheckBox With {.Name = "chkShow3DTextsForTargets"}
        Me.Panel43 = New Panel With {.Name = "Panel43"}
        Me.updownTargetSize = New NumericUpDown With {.Name = "updownTargetSize"}
        Me.btn3Dtargetcolor = New Button With {.Name = "btn3Dtargetcolor", .Text = "3D Target Color"}
        Me.Label133 = New Label With {.Name = "Label133"}
        Me.Label134 = New Label With {.Name = "Label134"}
        Me.btnTargetFont = New ComboBox With {.Name = "btnTargetFont"}
        Me.TableLayoutPanel25 = New TableLayoutPanel With {.Name = "TableLayoutPanel25"}
        Me.Panel44 = New Panel With {.Name = "Panel44"}
        Me.updownInfoSize = New NumericUpDown With {.Name = "updownInfoSize"}
        Me.btnTextColor = New Button With {.Name = "btnTextColor"}
        Me.Label135 = New Label With {.Name = "Label135"}
        Me.Label136 = New Label With {.Name = "Label136"}
        Me.btnInfoFont = New ComboBox With {.Name = "btnInfoFont"}
        Me.Label137 = New Label With {.Name = "Label137"}
        Me.Panel45 = New Panel With {.Name = "Panel45"}
        Me.btnInfoColor = New Button With {.Name = "btnInfoColor"}
        Me.chkTextShadow = New CheckBox With {.Name = "chkTextShadow"}
        Me.chkShow3DInfo = New CheckBox With {.Name = "chkShow3DInfo"}
        Me.TableLayoutPanel26 = New TableLayoutPanel With {.Name = "TableLayoutPanel26"}
        Me.Label138 = New Label With {.Name = "Label138"}
        Me.Panel46 = New Panel With {.Name = "Panel46"}
        Me.up3DFontSize = New NumericUpDown With {.Name = "up3DFontSize"}
        Me.btn3DFontColor = New Button With {.Name = "btn3DFontColor"}
        Me.Label139 = New Label With {.Name = "Label139"}
        Me.Label140 = New Label With {.Name = "Label140"}
        Me.btn3DAxisFont = New ComboBox With {.Name = "btn3DAxisFont"}
        Me.TableLayoutPanel27 = New TableLayoutPanel With {.Name = "TableLayoutPanel27"}
        Me.Label141 = New Label With {.Name = "Label141"}
        Me.Panel47 = New Panel With {.Name = "Panel47"}
        Me.btnFloorColor = New Button With {.Name = "btnFloorColor"}
        Me.btnEWColor = New Button With {.Name = "btnEWColor"}
        Me.btnNSColor = New Button With {.Name = "btnNSColor"}
        Me.Panel48 = New Panel With {.Name = "Panel48"}
        Me.chkVisibleWalls = New CheckBox With {.Name = "chkVisibleWalls"}
        Me.btnBackColor = New Button With {.Name = "btnBackColor"}
        Me.LayoutGeneral = New TableLayoutPanel With {.Name = "LayoutGeneral"}
        Me.TableLayoutPanel23 = New TableLayoutPanel With {.Name = "TableLayoutPanel23"}
        Me.rbAutoComments = New Button With {.Name = "rbAutoComments"}
        Me.rbClearComments = New Button With {.Name = "rbClearComments"}
        Me.Label142 = New Label With {.Name = "Label142"}
        Me.rbFixedTVD = New CheckBox With {.Name = "rbFixedTVD"}
        Me.rbShow3DLines = New CheckBox With {.Name = "rbShow3DLines"}
        Me.rbShow3DObject = New CheckBox With {.Name = "rbShow3DObject"}
        Me.LayoutMiscellaneous = New TableLayoutPanel With {.Name = "LayoutMiscellaneous"}
        Me.Label144 = New Label With {.Name = "Label144"}
        Me.Panel50 = New Panel With {.Name = "Panel50"}
        Me.InsertionRow1 = New Xceed.Grid.InsertionRow
        Me.Timer5 = New Timer(components)
        Me.mnuGridManager = New ToolStripMenuItem With {.Name = "mnuGridManager"}
        Me.TblWellPathCasingTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblWellPathCasingTableAdapter
        Me.tbtTargetName = New TextBox With {.Name = "tbtTargetName", .CausesValidation = False}
        Me.ContextMenuGridFunctions = New ContextMenuStrip With {.Name = "ContextMenuGridFunctions"}
        Me.Timer13 = New Timer(components)
        Me.CurveID = New DataColumn("CurveID", GetType(Integer))
        Me.txtCurveNorthOffset = New TextBox With {.Name = "txtCurveNorthOffset"}
        Me.txtCurveEastOffset = New TextBox With {.Name = "txtCurveEastOffset"}
        Me.txtTVD = New TextBox With {.Name = "txtTVD"}
        Me.txtAzm = New TextBox With {.Name = "txtAzm"}
        Me.txtInc = New TextBox With {.Name = "txtInc"}
        Me.txtMD = New TextBox With {.Name = "txtMD"}
        Me.RICHGRIDERROR = New RichTextBox With {.Name = "RICHGRIDERROR"}
        Me.chkShowQAT = New CheckBox With {.Name = "chkShowQAT"}
        Me.chkShowUpdateTip = New CheckBox With {.Name = "chkShowUpdateTip"}
        Me.Panel51 = New Panel With {.Name = "Panel51"}
        Me.chkAutoSave = New CheckBox With {.Name = "chkAutoSave"}
        Me.cmbAutoSaveMinutes = New ComboBox With {.Name = "cmbAutoSaveMinutes"}
        Me.Label145 = New Label With {.Name = "Label145"}
        Me.Panel52 = New Panel With {.Name = "Panel52"}
        Me.chkShowProjAnno = New CheckBox With {.Name = "chkShowProjAnno"}
        Me.cmbIntervalLength = New ComboBox With {.Name = "cmbIntervalLength"}
        Me.lblIntervalUnit = New Label With {.Name = "lblIntervalUnit"}
        Me.Label146 = New Label With {.Name = "Label146"}
        Me.Label147 = New Label With {.Name = "Label147"}
        Me.Panel53 = New Panel With {.Name = "Panel53"}
        Me.Label148 = New Label With {.Name = "Label148"}
        Me.chkCurvesCriticality = New CheckBox With {.Name = "chkCurvesCriticality"}
        Me.cmbDistance = New ComboBox With {.Name = "cmbDistance"}
        Me.lblUnit = New Label With {.Name = "lblUnit"}
        Me.Label149 = New Label With {.Name = "Label149"}
        Me.TableLayoutPanel29 = New TableLayoutPanel With {.Name = "TableLayoutPanel29"}
        Me.Label150 = New Label With {.Name = "Label150"}
        Me.Panel54 = New Panel With {.Name = "Panel54"}
        Me.rbTheme = New ComboBox With {.Name = "rbTheme"}
        Me.rbSurveyGrid = New Button With {.Name = "rbSurveyGrid"}
        Me.rbRemoteView = New Button With {.Name = "rbRemoteView"}
        Me.rbSpecialToolsTab = New TabPage With {.Name = "rbSpecialToolsTab"}
        Me.rbCalcProximity = New Button With {.Name = "rbCalcProximity"}
        Me.IPM = New Button With {.Name = "IPM"}
        Me.ErrorDisplayMode = New Button With {.Name = "ErrorDisplayMode"}
        Me.RecalculateModel = New Button With {.Name = "RecalculateModel"}
        Me.TorqueandDrag = New Button With {.Name = "TorqueandDrag"}
        Me.Interpolation = New Button With {.Name = "Interpolation"}
        Me.ScratchPad = New Button With {.Name = "ScratchPad"}
        Me.CommandLine = New Button With {.Name = "CommandLine"}
        Me.GoogleEarth = New Button With {.Name = "GoogleEarth"}
        Me.rbreset3DEngine = New Button With {.Name = "rbreset3DEngine"}
        Me.rbGDelete = New Button With {.Name = "rbGDelete"}
        Me.rbGUpdate = New Button With {.Name = "rbGUpdate"}
        Me.rbGCurve = New ComboBox With {.Name = "rbGCurve"}
        Me.Label155 = New Label With {.Name = "Label155"}
        Me.rbGFromCurve = New ComboBox With {.Name = "rbGFromCurve"}
        Me.Label156 = New Label With {.Name = "Label156"}
        Me.Label157 = New Label With {.Name = "Label157"}
        Me.rbGStartMD = New TextBox With {.Name = "rbGStartMD"}
        Me.Label158 = New Label With {.Name = "Label158"}
        Me.rbGDirection = New TextBox With {.Name = "rbGDirection"}
        Me.Label159 = New Label With {.Name = "Label159"}
        Me.rbGDip = New TextBox With {.Name = "rbGDip"}
        Me.Label161 = New Label With {.Name = "Label161"}
        Me.rbGUpDown = New TextBox With {.Name = "rbGUpDown"}
        Me.rbRTTab = New TabPage With {.Name = "rbRTTab"}
        Me.Panel65 = New Panel With {.Name = "Panel65"}
        Me.radPlayback = New RadioButton With {.Name = "radPlayback"}
        Me.radRealTime = New RadioButton With {.Name = "radRealTime"}
        Me.pnlRTSettings = New Panel With {.Name = "pnlRTSettings"}
        Me.chkShowRTSliding = New CheckBox With {.Name = "chkShowRTSliding"}
        Me.pnlRTPlayback = New Panel With {.Name = "pnlRTPlayback"}
        Me.chkKeepLookAtToEnd = New CheckBox With {.Name = "chkKeepLookAtToEnd"}
        Me.rbPBStartDate = New TextBox With {.Name = "rbPBStartDate"}
        Me.Label167 = New Label With {.Name = "Label167"}
        Me.TblWellPlanningTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblWellPlanningTableAdapter
        Me.mnuShowBHADetail = New ToolStripMenuItem With {.Name = "mnuShowBHADetail"}
        Me.chkShowProxPanel = New CheckBox With {.Name = "chkShowProxPanel"}
        Me.tabTreeView = New TabPage With {.Name = "tabTreeView"}
        Me.TabPageTopView = New TabPage With {.Name = "TabPageTopView"}
        Me.TabPageVSP = New TabPage With {.Name = "TabPageVSP"}
        Me.TabPage3D = New TabPage With {.Name = "TabPage3D"}
        Me.txtVSExaggeration = New TextBox With {.Name = "txtVSExaggeration"}
        Me.ContextMenuForTargets = New ContextMenuStrip With {.Name = "ContextMenuForTargets"}
        Me.mnuTarGo = New ToolStripMenuItem With {.Name = "mnuTarGo"}
        Me.mnuTarFirst = New ToolStripMenuItem With {.Name = "mnuTarFirst"}
        Me.mnuTarSecond = New ToolStripMenuItem With {.Name = "mnuTarSecond"}
        Me.mnuTarDelete = New ToolStripMenuItem With {.Name = "mnuTarDelete"}
        Me.mnuAdjustTarget = New ToolStripMenuItem With {.Name = "mnuAdjustTarget"}
        Me.mnuTargetHide = New ToolStripMenuItem With {.Name = "mnuTargetHide"}
        Me.mnuTarClone = New ToolStripMenuItem With {.Name = "mnuTarClone"}
        Me.mnuSetasHorzTarget = New ToolStripMenuItem With {.Name = "mnuSetasHorzTarget"}
        Me.mnuEditHardLeaseLine = New ToolStripMenuItem With {.Name = "mnuEditHardLeaseLine"}
        Me.mnuAddHardLine = New ToolStripMenuItem With {.Name = "mnuAddHardLine"}
        Me.mnuAddLeaseLine = New ToolStripMenuItem With {.Name = "mnuAddLeaseLine"}
        Me.mnuEdit3DTargFont = New ToolStripMenuItem With {.Name = "mnuEdit3DTargFont"}
        Me.mnuTargetsList = New ToolStripMenuItem With {.Name = "mnuTargetsList"}
        Me.mnuProjAddHardLine = New ToolStripMenuItem With {.Name = "mnuProjAddHardLine"}
        Me.mnuProjAddLeaseLine = New ToolStripMenuItem With {.Name = "mnuProjAddLeaseLine"}
        Me.mnuStructAddHardLine = New ToolStripMenuItem With {.Name = "mnuStructAddHardLine"}
        Me.mnuStructAddLeaseLine = New ToolStripMenuItem With {.Name = "mnuStructAddLeaseLine"}
        Me.mnuOnOffCrossHair = New ToolStripMenuItem With {.Name = "mnuOnOffCrossHair"}
        Me.c1Ribbon1 = New TabControl With {.Name = "c1Ribbon1"}
        Me.tblLadderPlot = New DataTable("tblLadderPlot")
        Me.tblProximity = New DataTable("tblProximity")
        Me.Criticality = New DataColumn("Criticality", GetType(Integer))
        Me.lblMessageForCriticality = New TextBox With {.Name = "lblMessageForCriticality"}
        Me.txtToolFace2 = New Label With {.Name = "txtToolFace2"}
        Me.cmbSpeed = New ComboBox With {.Name = "cmbSpeed"}
        Me.Label168 = New Label With {.Name = "Label168"}
        Me.rbHelpTab = New TabPage With {.Name = "rbHelpTab"}
        Me.AboutHawkEye = New Button With {.Name = "AboutHawkEye"}
        Me.Usersguide = New Button With {.Name = "Usersguide", .Text = "Users Guide"}
        Me.Quickstart = New Button With {.Name = "Quickstart"}
        Me.TutorialVideos = New Button With {.Name = "TutorialVideos"}
        Me.ShowHotKeyMap = New Button With {.Name = "ShowHotKeyMap"}
        Me.DownloadFlagsFolder = New Button With {.Name = "DownloadFlagsFolder"}
        Me.DownloadUSshapeFiles = New Button With {.Name = "DownloadUSshapeFiles", .Text = "Download US Shape Files"}
        Me.CheckforUpdates = New Button With {.Name = "CheckforUpdates", .Text = "Check for Updates"}
        Me.MinimizeButton = New Button With {.Name = "MinimizeButton"}
        Me.mnuPrimary = New ContextMenuStrip With {.Name = "mnuPrimary"}
        Me.rbNewProjectWizard = New ToolStripMenuItem With {.Name = "rbNewProjectWizard"}
        Me.ToolStripSeparator9 = New ToolStripSeparator With {.Name = "ToolStripSeparator9"}
        Me.NewDatabase = New ToolStripMenuItem With {.Name = "NewDatabase"}
        Me.OpenDatabases = New ToolStripMenuItem With {.Name = "OpenDatabases"}
        Me.OpenHawkDB = New ToolStripMenuItem With {.Name = "OpenHawkDB"}
        Me.OpenWinserveDB = New ToolStripMenuItem With {.Name = "OpenWinserveDB"}
        Me.OpenCompassDB = New ToolStripMenuItem With {.Name = "OpenCompassDB"}
        Me.rbBackupDB = New ToolStripMenuItem With {.Name = "rbBackupDB"}
        Me.rbSaveAsNewFile = New ToolStripMenuItem With {.Name = "rbSaveAsNewFile"}
        Me.MergeHawkeyeDatabases = New ToolStripMenuItem With {.Name = "MergeHawkeyeDatabases"}
        Me.ToolStripSeparator12 = New ToolStripSeparator With {.Name = "ToolStripSeparator12"}
        Me.saveasexportproject = New ToolStripMenuItem With {.Name = "saveasexportproject"}
        Me.SaveCurrentProject = New ToolStripMenuItem With {.Name = "SaveCurrentProject"}
        Me.ExportoWinserve = New ToolStripMenuItem With {.Name = "ExportoWinserve", .Text = "Export to WinSERVE"}
        Me.SendToServer = New ToolStripMenuItem With {.Name = "SendToServer"}
        Me.ToolStripSeparator13 = New ToolStripSeparator With {.Name = "ToolStripSeparator13"}
        Me.ExportCurrentCurve = New ToolStripMenuItem With {.Name = "ExportCurrentCurve"}
        Me.LAS = New ToolStripMenuItem With {.Name = "LAS"}
        Me.DIMMS = New ToolStripMenuItem With {.Name = "DIMMS"}
        Me.MMS = New ToolStripMenuItem With {.Name = "MMS"}
        Me.SAYWINSERVE = New ToolStripMenuItem With {.Name = "SAYWINSERVE"}
        Me.ExportCurrentToCSV = New ToolStripMenuItem With {.Name = "ExportCurrentToCSV"}
        Me.ImportSAYfile = New ToolStripMenuItem With {.Name = "ImportSAYfile", .Text = "Import SAY File"}
        Me.ImportTextFiles = New ToolStripMenuItem With {.Name = "ImportTextFiles"}
        Me.ImportCOMPASSTextFile = New ToolStripMenuItem With {.Name = "ImportCOMPASSTextFile"}
        Me.ToolStripSeparator14 = New ToolStripSeparator With {.Name = "ToolStripSeparator14"}
        Me.rbRecentProjects = New ToolStripMenuItem With {.Name = "rbRecentProjects"}
        Me.rbRecentFiles = New ToolStripMenuItem With {.Name = "rbRecentFiles"}
        Me.rbGCreate = New Button With {.Name = "rbGCreate"}
        Me.ToolStripSeparator19 = New ToolStripSeparator With {.Name = "ToolStripSeparator19"}
        Me.Saveandexit = New ToolStripMenuItem With {.Name = "Saveandexit", .Text = "Save and Exit"}
        Me.PBPause = New Button With {.Name = "PBPause"}
        Me.PBPlay = New Button With {.Name = "PBPlay"}
        Me.PBMoveForward = New Button With {.Name = "PBMoveForward"}
        Me.PBMoveBackward = New Button With {.Name = "PBMoveBackward"}
        Me.TableLayoutPanel1 = New TableLayoutPanel With {.Name = "TableLayoutPanel1"}
        Me.Label174 = New Label With {.Name = "Label174"}
        Me.Panel66 = New Panel With {.Name = "Panel66"}
        Me.updFontSize = New NumericUpDown With {.Name = "updFontSize"}
        Me.SixthContainer = New SplitContainer With {.Name = "SixthContainer"}
        Me.CtrlCOMMANDLINE1 = New HawkEyeCommandline.CtrlCOMMANDLINE With {.Name = "CtrlCOMMANDLINE1"}
        Me.cmbMovingStep = New ComboBox With {.Name = "cmbMovingStep"}
        Me.ComboBox3 = New ComboBox With {.Name = "ComboBox3"}
        Me.mnuNormalSight = New ToolStripMenuItem With {.Name = "mnuNormalSight"}
        Me.mnuTVDSight = New ToolStripMenuItem With {.Name = "mnuTVDSight"}
        Me.mnuSightEditor = New ToolStripMenuItem With {.Name = "mnuSightEditor"}
        Me.MDPROJECTIONGROUP = New GroupBox With {.Name = "MDPROJECTIONGROUP"}
        Me.TVDPROJECTIONGROUP = New GroupBox With {.Name = "TVDPROJECTIONGROUP"}
        Me.ALIGNEDPROJECTIONGROUP = New GroupBox With {.Name = "ALIGNEDPROJECTIONGROUP"}
        Me.DataSetProximity = New System.Data.DataSet
        Me.ErrorSigma = New DataColumn("ErrorSigma", GetType(Double))
        Me.ToMD = New DataColumn("ToMD", GetType(Double))
        Me.Sigma1 = New DataColumn("Sigma1", GetType(Double))
        Me.Sigma2 = New DataColumn("Sigma2", GetType(Double))
        Me.Rad1 = New DataColumn("Rad1", GetType(Double))
        Me.Rad2 = New DataColumn("Rad2", GetType(Double))
        Me.SepFactor = New DataColumn("SepFactor", GetType(Double))
        Me.SigmaSurf = New DataColumn("SigmaSurf", GetType(Double))
        Me.CurveColor = New DataColumn("CurveColor", GetType(Integer))
        Me.mnuHideSight = New ToolStripMenuItem With {.Name = "mnuHideSight"}
        Me.mnuShowCurrentSight = New ToolStripMenuItem With {.Name = "mnuShowCurrentSight"}
        Me.NS1 = New DataColumn("NS1", GetType(Double))
        Me.EW1 = New DataColumn("EW1", GetType(Double))
        Me.TVD1 = New DataColumn("TVD1", GetType(Double))
        Me.NS2 = New DataColumn("NS2", GetType(Double))
        Me.EW2 = New DataColumn("EW2", GetType(Double))
        Me.TVD2 = New DataColumn("TVD2", GetType(Double))
        Me.picHor = New PictureBox With {.Name = "picHor"}
        Me.tbtHorStrikeDir2 = New TextBox With {.Name = "tbtHorStrikeDir2"}
        Me.tbtHorStrikeInc2 = New TextBox With {.Name = "tbtHorStrikeInc2"}
        Me.picQuija = New PictureBox With {.Name = "picQuija"}
        Me.radHorStrikeInc2 = New RadioButton With {.Name = "radHorStrikeInc2"}
        Me.picMD = New PictureBox With {.Name = "picMD"}
        Me.picTVD = New PictureBox With {.Name = "picTVD"}
        Me.picBOT = New PictureBox With {.Name = "picBOT"}
        Me.tbtBitTFO2 = New TextBox With {.Name = "tbtBitTFO2"}
        Me.picBit = New PictureBox With {.Name = "picBit"}
        Me.tbtBitDLS2 = New TextBox With {.Name = "tbtBitDLS2"}
        Me.radSlantDLS2 = New RadioButton With {.Name = "radSlantDLS2"}
        Me.tbtSlantAngle2 = New TextBox With {.Name = "tbtSlantAngle2"}
        Me.radSlantHoldAngle2 = New RadioButton With {.Name = "radSlantHoldAngle2"}
        Me.tbtSlantDLS2 = New TextBox With {.Name = "tbtSlantDLS2"}
        Me.picSlant = New PictureBox With {.Name = "picSlant"}
        Me.chkAlignExtensionNextTarget2 = New CheckBox With {.Name = "chkAlignExtensionNextTarget2"}
        Me.radLonger2 = New RadioButton With {.Name = "radLonger2"}
        Me.chkHoldIncOnturn2 = New CheckBox With {.Name = "chkHoldIncOnturn2"}
        Me.radShorter2 = New RadioButton With {.Name = "radShorter2"}
        Me.picAligned = New PictureBox With {.Name = "picAligned"}
        Me.tbtAlignExtensionAfter2 = New TextBox With {.Name = "tbtAlignExtensionAfter2"}
        Me.chkBOTToWayPoint2 = New CheckBox With {.Name = "chkBOTToWayPoint2"}
        Me.PictureBox11 = New PictureBox With {.Name = "PictureBox11"}
        Me.PictureBox10 = New PictureBox With {.Name = "PictureBox10"}
        Me.chkAlignSameDLS = New CheckBox With {.Name = "chkAlignSameDLS"}
        Me.chkTLToWayPoint = New CheckBox With {.Name = "chkTLToWayPoint"}
        Me.chkTLAutoCalc = New CheckBox With {.Name = "chkTLAutoCalc"}
        Me.TextureLabel = New Label With {.Name = "TextureLabel", .Tag = True, .AutoSize = False, .Size = New Size(64, 64), .BorderStyle = BorderStyle.FixedSingle}
        Me.toolSetAsTarget1 = New ToolStripButton With {.Name = "toolSetAsTarget1"}
        Me.toolSetAsTarget2 = New ToolStripButton With {.Name = "toolSetAsTarget2"}
        Me.toolGoToTarget = New ToolStripButton With {.Name = "toolGoToTarget"}
        Me.toolCloneTarget = New ToolStripButton With {.Name = "toolCloneTarget"}
        Me.tbtQ1DLS2 = New TextBox With {.Name = "tbtQ1DLS2"}
        Me.tbtHorExtension2 = New TextBox With {.Name = "tbtHorExtension2"}
        Me.tbtQ1MD2 = New TextBox With {.Name = "tbtQ1MD2"}
        Me.tbtQ1TVD2 = New TextBox With {.Name = "tbtQ1TVD2"}
        Me.tbtQ1AZM2 = New TextBox With {.Name = "tbtQ1AZM2"}
        Me.tbtQ1INC2 = New TextBox With {.Name = "tbtQ1INC2"}
        Me.tbtTotalMD2 = New TextBox With {.Name = "tbtTotalMD2"}
        Me.tbtAddedMD2 = New TextBox With {.Name = "tbtAddedMD2"}
        Me.tbtAddedTVD2 = New TextBox With {.Name = "tbtAddedTVD2"}
        Me.tbtAlignedDLS12 = New TextBox With {.Name = "tbtAlignedDLS12"}
        Me.tbtAlignExtensionBefore2 = New TextBox With {.Name = "tbtAlignExtensionBefore2"}
        Me.tbtAlignAzm2 = New TextBox With {.Name = "tbtAlignAzm2"}
        Me.tbtAlignedInc2 = New TextBox With {.Name = "tbtAlignedInc2"}
        Me.tbtAlignedDLS22 = New TextBox With {.Name = "tbtAlignedDLS22"}
        Me.cmbTieCurve = New ComboBox With {.Name = "cmbTieCurve"}
        Me.Horizontal = New Button With {.Name = "Horizontal"}
        Me.Timer9 = New Timer(components)
        Me.btn2DAxesColor = New Button With {.Name = "btn2DAxesColor"}
        Me.Label172 = New Label With {.Name = "Label172"}
        Me.Label173 = New Label With {.Name = "Label173"}
        Me.rbFontName = New ComboBox With {.Name = "rbFontName"}
        Me.Panel67 = New Panel With {.Name = "Panel67"}
        Me.SurveysContainer = New SplitContainer With {.Name = "SurveysContainer"}
        Me.GridWellData = New Xceed.Grid.GridControl With {.Name = "GridWellData"}
        Me.btnDrillerViewBottom = New Button With {.Name = "btnDrillerViewBottom"}
        Me.btnWorkPlanBottom = New Button With {.Name = "btnWorkPlanBottom"}
        Me.mnuEllipsoidMode = New ContextMenuStrip With {.Name = "mnuEllipsoidMode"}
        Me.None = New ToolStripMenuItem With {.Name = "None"}
        Me.Ellipsoid = New ToolStripMenuItem With {.Name = "Ellipsoid"}
        Me.EllipsoidWireCyl = New ToolStripMenuItem With {.Name = "EllipsoidWireCyl"}
        Me.WireCylinder = New ToolStripMenuItem With {.Name = "WireCylinder"}
        Me.EllipSolidCyl = New ToolStripMenuItem With {.Name = "EllipSolidCyl"}
        Me.EllipSolidWireCyl = New ToolStripMenuItem With {.Name = "EllipSolidWireCyl"}
        Me.AllSolidCylinders = New ToolStripMenuItem With {.Name = "AllSolidCylinders"}
        Me.FlowLayoutHome = New FlowLayoutPanel With {.Name = "FlowLayoutHome"}
        Me.grpWellDisplay = New FlowLayoutPanel With {.Name = "grpWellDisplay"}
        Me.grpLookAtPosition = New FlowLayoutPanel With {.Name = "grpLookAtPosition"}
        Me.grpProjections = New FlowLayoutPanel With {.Name = "grpProjections"}
        Me.grpWellPlanningMode = New FlowLayoutPanel With {.Name = "grpWellPlanningMode"}
        Me.FlowLayoutPanel4 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel4"}
        Me.rbGrpLeaseHardLine = New FlowLayoutPanel With {.Name = "rbGrpLeaseHardLine"}
        Me.FlowLayoutPanel6 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel6"}
        Me.FlowLayoutPanel9 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel9"}
        Me.grpLabels = New FlowLayoutPanel With {.Name = "grpLabels"}
        Me.FlowLayoutPanel15 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel15"}
        Me.grpSpecialTools = New FlowLayoutPanel With {.Name = "grpSpecialTools"}
        Me.FlowLayoutPanel18 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel18"}
        Me.FlowLayoutPanel2 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel2"}
        Me.RTMode = New FlowLayoutPanel With {.Name = "RTMode"}
        Me.FlowLayoutHelp = New FlowLayoutPanel With {.Name = "FlowLayoutHelp"}
        Me.rbRTSettings = New FlowLayoutPanel With {.Name = "rbRTSettings"}
        Me.rbPlayback = New FlowLayoutPanel With {.Name = "rbPlayback"}
        Me.grpRTConfig = New FlowLayoutPanel With {.Name = "grpRTConfig"}
        Me.rbSimulator = New Button With {.Name = "rbSimulator"}
        Me.rbGetBHA = New Button With {.Name = "rbGetBHA"}
        Me.rbConfig = New Button With {.Name = "rbConfig"}
        Me.BHAInput = New Button With {.Name = "BHAInput"}
        Me.grpRT = New FlowLayoutPanel With {.Name = "grpRT"}
        Me.rbRTLog = New Button With {.Name = "rbRTLog"}
        Me.rbGrpTarget = New FlowLayoutPanel With {.Name = "rbGrpTarget"}
        Me.rbTargetList_2 = New Button With {.Name = "rbTargetList_2"}
        Me.rbAddQuickTarget = New Button With {.Name = "rbAddQuickTarget"}
        Me.Panel68 = New Panel With {.Name = "Panel68"}
        Me.rbSecondTarget = New ComboBox With {.Name = "rbSecondTarget"}
        Me.rbFirstTarget = New ComboBox With {.Name = "rbFirstTarget"}
        Me.Label164 = New Label With {.Name = "Label164"}
        Me.Label163 = New Label With {.Name = "Label163"}
        Me.rbGrpCurves = New FlowLayoutPanel With {.Name = "rbGrpCurves"}
        Me.rbGrpEditors = New FlowLayoutPanel With {.Name = "rbGrpEditors"}
        Me.Panel69 = New Panel With {.Name = "Panel69"}
        Me.rbGrpGeodetics = New FlowLayoutPanel With {.Name = "rbGrpGeodetics"}
        Me.grpSettings = New FlowLayoutPanel With {.Name = "grpSettings"}
        Me.Panel63 = New Panel With {.Name = "Panel63"}
        Me.Panel64 = New Panel With {.Name = "Panel64"}
        Me.Panel70 = New Panel With {.Name = "Panel70"}
        Me.FlowLayoutPanel3 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel3"}
        Me.Panel71 = New Panel With {.Name = "Panel71"}
        Me.TblBHAitemsTableAdapter = New Dataset_TargetTableAdapters.tblBHAitemsTableAdapter
        Me.TblprojectitemsTableAdapter = New Dataset_TargetTableAdapters.tblprojectitemsTableAdapter
        Me.WinFieldTableAdapter = New Dataset_TargetTableAdapters.WinFieldTableAdapter
        Me.WinSURV3DSettingsTableAdapter1 = New Dataset_TargetTableAdapters.WinSURV3DSettingsTableAdapter
        Me.AnnotationForCurvesTableAdapter = New Dataset_TargetTableAdapters.AnnotationForCurvesTableAdapter
        Me.TbkCASING1TableAdapter = New Dataset_TargetTableAdapters.tbkCASING1TableAdapter
        Me.TblJOBUNITSTableAdapter = New Dataset_TargetTableAdapters.tblJOBUNITSTableAdapter
        Me.TbljobdateitemsTableAdapter = New Dataset_TargetTableAdapters.tbljobdateitemsTableAdapter
        Me.TblBHAINFOTableAdapter = New Dataset_TargetTableAdapters.tblBHAINFOTableAdapter
        Me.TbljobdateTableAdapter = New Dataset_TargetTableAdapters.tbljobdateTableAdapter
        Me.TBLBHAHYDINPUTSTableAdapter = New Dataset_TargetTableAdapters.TBLBHAHYDINPUTSTableAdapter
        Me.TBKTBLTOOLGROUPSTableAdapter = New Dataset_TargetTableAdapters.TBKTBLTOOLGROUPSTableAdapter
        Me.TbljobcasingTableAdapter = New Dataset_TargetTableAdapters.tbljobcasingTableAdapter
        Me.cmbWellList = New ComboBox With {.Name = "cmbWellList"}
        Me.Gamma = New GroupBox With {.Name = "Gamma"}
        Me.Timer16 = New Timer(components)
        Me.trbZoomFactor = New TrackBar With {.Name = "trbZoomFactor", .Minimum = 1, .Maximum = 100}
        Me.trbTranslucency = New TrackBar With {.Name = "trbTranslucency", .Maximum = 100}
        Me.grpHardLeaseLines = New FlowLayoutPanel With {.Name = "grpHardLeaseLines"}
        Me.Panel40 = New Panel With {.Name = "Panel40"}
        Me.Label100 = New Label With {.Name = "Label100"}
        Me.grpUncertaintyOptions = New FlowLayoutPanel With {.Name = "grpUncertaintyOptions"}
        Me.FlowLayoutPanel1 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel1"}
        Me.pnlFormationMover = New Panel With {.Name = "pnlFormationMover"}
        Me.rbWPTab = New TabPage With {.Name = "rbWPTab"}
        Me.FlowLayoutWP = New FlowLayoutPanel With {.Name = "FlowLayoutWP"}
        Me.grpWellPlan = New FlowLayoutPanel With {.Name = "grpWellPlan"}
        Me.grpWellPlanning = New FlowLayoutPanel With {.Name = "grpWellPlanning"}
        Me.FlowLayoutPanel8 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel8"}
        Me.FlowLayoutPanel10 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel10"}
        Me.Panel49 = New Panel With {.Name = "Panel49"}
        Me.Panel55 = New Panel With {.Name = "Panel55"}
        Me.Panel56 = New Panel With {.Name = "Panel56"}
        Me.mnuISCWSADisplays = New ContextMenuStrip With {.Name = "mnuISCWSADisplays"}
        Me.rbISCWSASigma = New ToolStripTextBox With {.Name = "rbISCWSASigma"}
        Me.chkShowEllipsoid = New ToolStripMenuItem With {.Name = "chkShowEllipsoid"}
        Me.chkShow3DAxes = New ToolStripMenuItem With {.Name = "chkShow3DAxes"}
        Me.chkLDEllipses = New ToolStripMenuItem With {.Name = "chkLDEllipses"}
        Me.chkShowSightPlane = New ToolStripMenuItem With {.Name = "chkShowSightPlane"}
        Me.chkWithPedalCurves = New ToolStripMenuItem With {.Name = "chkWithPedalCurves"}
        Me.chkShowEllipsoidCompCurve = New ToolStripMenuItem With {.Name = "chkShowEllipsoidCompCurve"}
        Me.chkShowNE = New ToolStripMenuItem With {.Name = "chkShowNE"}
        Me.tsLblSigma = New ToolStripMenuItem With {.Name = "tsLblSigma"}
        Me.chkShowHL = New ToolStripMenuItem With {.Name = "chkShowHL"}
        Me.btnAdvancedDisplay = New Button With {.Name = "btnAdvancedDisplay"}
        Me.FlowLayoutPanel5 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel5"}
        Me.FlowLayoutPanel7 = New FlowLayoutPanel With {.Name = "FlowLayoutPanel7"}
        Me.btnDisplaySettings = New Button With {.Name = "btnDisplaySettings"}
        Me.Label38 = New Label With {.Name = "Label38"}
        Me.tabVSView_Right = New TabPage With {.Name = "tabVSView_Right"}
        Me.tabTopView_Right = New TabPage With {.Name = "tabTopView_Right"}
        Me.tab3D_Right = New TabPage With {.Name = "tab3D_Right"}
        Me.TextBox4 = New TextBox With {.Name = "TextBox4"}
        Me.Slide_Stroke3 = New TextBox With {.Name = "Slide_Stroke3"}
        Me.Rotate_Stroke3 = New TextBox With {.Name = "Rotate_Stroke3"}
        Me.TextBox1 = New TextBox With {.Name = "TextBox1"}
        Me.Slide_Stroke2 = New TextBox With {.Name = "Slide_Stroke2"}
        Me.Rotate_Stroke2 = New TextBox With {.Name = "Rotate_Stroke2"}
        Me.btnPumps = New Button With {.Name = "btnPumps"}
        Me.btnAccept = New Button With {.Name = "btnAccept"}
        Me.btnReset = New Button With {.Name = "btnReset"}
        Me.Panel8 = New Panel With {.Name = "Panel8"}
        Me.Unit_FlowRate = New TextBox With {.Name = "Unit_FlowRate"}
        Me.Unit_BitRPM = New TextBox With {.Name = "Unit_BitRPM"}
        Me.Unit_MotorRPM = New TextBox With {.Name = "Unit_MotorRPM"}
        Me.Slide_Calc_FlowRate = New TextBox With {.Name = "Slide_Calc_FlowRate"}
        Me.Slide_Calc_BitRPM = New TextBox With {.Name = "Slide_Calc_BitRPM"}
        Me.Slide_Calc_MotorRPM = New TextBox With {.Name = "Slide_Calc_MotorRPM"}
        Me.Rotate_Calc_FlowRate = New TextBox With {.Name = "Rotate_Calc_FlowRate"}
        Me.Rotate_Calc_BitRPM = New TextBox With {.Name = "Rotate_Calc_BitRPM"}
        Me.Rotate_Calc_MotorRPM = New TextBox With {.Name = "Rotate_Calc_MotorRPM"}
        Me.Unit_Strokes = New TextBox With {.Name = "Unit_Strokes"}
        Me.Unit_WOB = New TextBox With {.Name = "Unit_WOB"}
        Me.ISCWSADataSet = New HawkEye.ISCWSADataSet
        Me.TOOLDESCRIPTIONTableAdapter = New HawkEye.ISCWSADataSetTableAdapters.TOOLDESCRIPTIONTableAdapter
        Me.chkBitAutoCalc2 = New CheckBox With {.Name = "chkBitAutoCalc2"}
        Me.Timer1 = New Timer(components)
        Me.Timer3 = New Timer(components)
        Me.picCompass = New PictureBox With {.Name = "picCompass"}
        Me.picSight = New PictureBox With {.Name = "picSight"}
        Me.grpExtension = New GroupBox With {.Name = "grpExtension"}
        Me.pnlBitProjection = New Panel With {.Name = "pnlBitProjection"}
        Me.pic2DGauges = New PictureBox With {.Name = "pic2DGauges", .SizeMode = PictureBoxSizeMode.Zoom}
        Me.txtHoleDepth2 = New Label With {.Name = "txtHoleDepth2"}
        Me.txtBitDepth2 = New Label With {.Name = "txtBitDepth2"}
        Me.txtDeltaPess2 = New Label With {.Name = "txtDeltaPess2"}
        Me.txtPipePress2 = New Label With {.Name = "txtPipePress2"}
        Me.txtBottomPress = New TextBox With {.Name = "txtBottomPress"}
        Me.tbtBitExtDLS2 = New TextBox With {.Name = "tbtBitExtDLS2"}
        Me.chkFindKOP = New CheckBox With {.Name = "chkFindKOP"}
        Me.mnuStructureManager = New ToolStripMenuItem With {.Name = "mnuStructureManager"}
        Me.btnFieldMode = New Button With {.Name = "btnFieldMode"}
        Me.rbMDProjection = New Button With {.Name = "rbMDProjection"}
        Me.rbAppend = New Button With {.Name = "rbAppend"}
        Me.Multinudge = New Button With {.Name = "Multinudge"}
        Me.Nudge = New Button With {.Name = "Nudge"}
        Me.BittoSensor = New Button With {.Name = "BittoSensor"}
        Me.BOT = New Button With {.Name = "BOT"}
        Me.grdSeperationFactor = New DataGridView With {.Name = "grdSeperationFactor"}
        Me.txtCurveVSDir = New TextBox With {.Name = "txtCurveVSDir"}
        Me.txtMessage = New TextBox With {.Name = "txtMessage"}
        Me.cmbMessageSince = New ComboBox With {.Name = "cmbMessageSince"}
        Me.radName = New RadioButton With {.Name = "radName"}
        Me.txtMessagesList = New RichTextBox With {.Name = "txtMessagesList"}
        Me.cmbMessageType = New ComboBox With {.Name = "cmbMessageType"}
        Me.cmbWellTrans = New ComboBox With {.Name = "cmbWellTrans"}
        Me.Unit_StringRPM = New TextBox With {.Name = "Unit_StringRPM"}
        Me.Unit_DiffPress = New TextBox With {.Name = "Unit_DiffPress"}
        Me.Slide_Stroke1 = New TextBox With {.Name = "Slide_Stroke1"}
        Me.Slide_WOB = New TextBox With {.Name = "Slide_WOB"}
        Me.Slide_StringRPM = New TextBox With {.Name = "Slide_StringRPM"}
        Me.Slide_DiffPress = New TextBox With {.Name = "Slide_DiffPress"}
        Me.Rotate_Stroke1 = New TextBox With {.Name = "Rotate_Stroke1"}
        Me.Rotate_WOB = New TextBox With {.Name = "Rotate_WOB"}
        Me.Rotate_StringRPM = New TextBox With {.Name = "Rotate_StringRPM"}
        Me.Rotate_DiffPress = New TextBox With {.Name = "Rotate_DiffPress"}
        Me.txtCurrentTime = New TextBox With {.Name = "txtCurrentTime"}
        Me.txtSettingTime = New TextBox With {.Name = "txtSettingTime"}
        Me.chkStroke3 = New CheckBox With {.Name = "chkStroke3"}
        Me.chkStroke2 = New CheckBox With {.Name = "chkStroke2"}
        Me.chkStroke1 = New CheckBox With {.Name = "chkStroke1"}
        Me.chkSameStroke = New CheckBox With {.Name = "chkSameStroke"}
        Me.tabDrillingSetPts1 = New TabPage With {.Name = "tabDrillingSetPts1"}
        Me.tabAlertsRT = New TabPage With {.Name = "tabAlertsRT"}
        Me.TabMY = New TabPage With {.Name = "TabMY"}
        Me.tabTF = New TabPage With {.Name = "tabTF"}
        Me.Chart2 = New DataVisualization.Charting.Chart With {.Name = "Chart2"}
        Me.tabTFEfficiency = New TabPage With {.Name = "tabTFEfficiency"}
        Me.tabDrillerSP = New TabPage With {.Name = "tabDrillerSP"}
        Me.txtDDComment = New RichTextBox With {.Name = "txtDDComment"}
        Me.btnDrillerConfirm = New Button With {.Name = "btnDrillerConfirm"}
        Me.TimeReceivedFromDD = New TextBox With {.Name = "TimeReceivedFromDD"}
        Me.TimerDriller = New Timer(components)
        Me.txtHoleDepthDriller = New TextBox With {.Name = "txtHoleDepthDriller"}
        Me.txtSuggestSurveyDriller = New TextBox With {.Name = "txtSuggestSurveyDriller"}
        Me.txtDistToNextDriller = New TextBox With {.Name = "txtDistToNextDriller"}
        Me.TimerDD = New Timer(components)
        Me.RTDataSet = New HawkEye.RTDataSet
        Me.NavSurveysAnalysisBindingSource = New BindingSource With {.DataSource = Me.RTDataSet, .DataMember = "NavSurveysAnalysis"}
        Me.NavSurveysAnalysisTableAdapter = New HawkEye.RTDataSetTableAdapters.NavSurveysAnalysisTableAdapter
        Me.DataPointsDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn With {.Name = "DataPointsDataGridViewTextBoxColumn"}
        Me.radBackboneCurve = New RadioButton With {.Name = "radBackboneCurve"}
        Me.radVirtualCurve = New RadioButton With {.Name = "radVirtualCurve"}
        Me.radDrillCurve = New RadioButton With {.Name = "radDrillCurve"}
        Me.radProposalCurve = New RadioButton With {.Name = "radProposalCurve"}
        Me.radWorkCurve = New RadioButton With {.Name = "radWorkCurve"}
        Me.LayoutReadings = New TableLayoutPanel With {.Name = "LayoutReadings"}
        Me.LayoutTorqueText = New TableLayoutPanel With {.Name = "LayoutTorqueText"}
        Me.Label194 = New Label With {.Name = "Label194"}
        Me.LayoutHoleDepthText = New TableLayoutPanel With {.Name = "LayoutHoleDepthText"}
        Me.Label207 = New Label With {.Name = "Label207"}
        Me.LayoutTextGamma = New TableLayoutPanel With {.Name = "LayoutTextGamma"}
        Me.Label214 = New Label With {.Name = "Label214"}
        Me.LayoutTextInc = New TableLayoutPanel With {.Name = "LayoutTextInc"}
        Me.lblIncParameter = New Label With {.Name = "lblIncParameter"}
        Me.LayoutTextGTF = New TableLayoutPanel With {.Name = "LayoutTextGTF"}
        Me.lblToolFace = New Label With {.Name = "lblToolFace"}
        Me.LayoutTextAZM = New TableLayoutPanel With {.Name = "LayoutTextAZM"}
        Me.lblAzmParameter = New Label With {.Name = "lblAzmParameter"}
        Me.LayoutTextHookLoad = New TableLayoutPanel With {.Name = "LayoutTextHookLoad"}
        Me.Label219 = New Label With {.Name = "Label219"}
        Me.LayoutTextDeltaPress = New TableLayoutPanel With {.Name = "LayoutTextDeltaPress"}
        Me.Label215 = New Label With {.Name = "Label215"}
        Me.GTF = New GroupBox With {.Name = "GTF"}
        Me.RPM = New GroupBox With {.Name = "RPM"}
        Me.lblMainStatus = New Label With {.Name = "lblMainStatus"}
        Me.TLGroup = New GroupBox With {.Name = "TLGroup"}
        Me.tbtTLDLS2 = New TextBox With {.Name = "tbtTLDLS2"}
        Me.tbtTLDLS1 = New TextBox With {.Name = "tbtTLDLS1"}
        Me.rbWorkSight = New CheckBox With {.Name = "rbWorkSight"}
        Me.ColorDialog1 = New ColorDialog
        Me.FontDialog1 = New FontDialog
        Me.Timer17 = New Timer(components)
        Me.DateTimePicker1 = New DateTimePicker With {.Name = "DateTimePicker1"}
        Me.tbtBOTDLS12 = New TextBox With {.Name = "tbtBOTDLS12"}
        Me.tbtBOTDLS22 = New TextBox With {.Name = "tbtBOTDLS22"}
        Me.txtBOTTangent = New TextBox With {.Name = "txtBOTTangent"}
        Me.chkBOTSameDLS = New CheckBox With {.Name = "chkBOTSameDLS"}
        Me.BOTDLS2 = New TextBox With {.Name = "BOTDLS2"}
        Me.BOTDLS1 = New TextBox With {.Name = "BOTDLS1"}
        Me.BOTMinDist = New TextBox With {.Name = "BOTMinDist"}
        Me.TCLDLS2 = New TextBox With {.Name = "TCLDLS2"}
        Me.TCLDLS1 = New TextBox With {.Name = "TCLDLS1"}
        Me.TCLMinDist = New TextBox With {.Name = "TCLMinDist"}
        Me.TOTDLS2 = New TextBox With {.Name = "TOTDLS2"}
        Me.TOTDLS1 = New TextBox With {.Name = "TOTDLS1"}
        Me.TOTMinDist = New TextBox With {.Name = "TOTMinDist"}
        Me.BOTTangent = New TextBox With {.Name = "BOTTangent"}
        Me.TCLTangent = New TextBox With {.Name = "TCLTangent"}
        Me.TOTTangent = New TextBox With {.Name = "TOTTangent"}
        Me.btnCurrentReport = New Button With {.Name = "btnCurrentReport"}
        Me.btnBOTReport = New Button With {.Name = "btnBOTReport"}
        Me.btnTCLReport = New Button With {.Name = "btnTCLReport"}
        Me.btnTOTReport = New Button With {.Name = "btnTOTReport"}
        Me.rtbAlerts = New RichTextBox With {.Name = "rtbAlerts"}
        Me.appMenu = New TabPage With {.Name = "appMenu"}
        Me.EDITTARGETGROUP = New GroupBox With {.Name = "EDITTARGETGROUP"}
        Me.OpenFileDialog1 = New OpenFileDialog
        Me.MenuItem14 = New Xceed.SmartUI.Controls.MenuBar.MenuItem
        Me.QUIJAPROJECTIONGROUP = New GroupBox With {.Name = "QUIJAPROJECTIONGROUP"}
        Me.rad3DLines = New Xceed.SmartUI.Controls.OptionList.RadioButtonNode
        Me.chkMovable = New Xceed.SmartUI.Controls.OptionList.CheckBoxNode
        Me.BOTPROJECTIONGROUP = New GroupBox With {.Name = "BOTPROJECTIONGROUP"}
        Me.SlantProjectionGroup = New GroupBox With {.Name = "SlantProjectionGroup"}
        Me.HORIZONTALPROJECTIONGROUP = New GroupBox With {.Name = "HORIZONTALPROJECTIONGROUP"}
        Me.RightTab = New TabControl With {.Name = "RightTab"}
        Me.LeftTab = New TabControl With {.Name = "LeftTab"}
        Me.SmartTreeView1 = New Xceed.SmartUI.Controls.TreeView.SmartTreeView With {.Name = "SmartTreeView1"}
        Me.Node5 = New Xceed.SmartUI.Controls.TreeView.Node
        Me.VSPGroup = New Panel With {.Name = "VSPGroup"}
        Me.Picture0 = New PictureBox With {.Name = "Picture0"}
        Me.ContextMenuForGrid = New ContextMenuStrip With {.Name = "ContextMenuForGrid"}
        Me.AddSurvey = New ToolStripMenuItem With {.Name = "AddSurvey"}
        Me.InsertSurvey = New ToolStripMenuItem With {.Name = "InsertSurvey"}
        Me.DeleteSurvey = New ToolStripMenuItem With {.Name = "DeleteSurvey"}
        Me.GenerateReport = New ToolStripMenuItem With {.Name = "GenerateReport"}
        Me.ResetColumns = New ToolStripMenuItem With {.Name = "ResetColumns"}
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow
        Me.dataRowStyle1 = New Xceed.Grid.VisualGridElementStyle
        Me.TextRow1 = New Xceed.Grid.TextRow
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.MenuItem13 = New Xceed.SmartUI.Controls.MenuBar.MenuItem
        Me.tolSetAsNewProposal = New ToolStripMenuItem With {.Name = "tolSetAsNewProposal"}
        Me.Timer2 = New Timer(components)
        Me.mnuCallGeoDetics = New ToolStripMenuItem With {.Name = "mnuCallGeoDetics", .Text = "Geodetics"}
        Me.ContextMenuForProject = New ContextMenuStrip With {.Name = "ContextMenuForProject"}
        Me.mnuEditProject = New ToolStripMenuItem With {.Name = "mnuEditProject"}
        Me.mnuDeleteThisProject = New ToolStripMenuItem With {.Name = "mnuDeleteThisProject", .Tag = "Delete This Project"}
        Me.MenuItem11 = New Xceed.SmartUI.Controls.MenuBar.MenuItem
        Me.BittoSensorGroup = New GroupBox With {.Name = "BittoSensorGroup"}
        Me.MenuItem12 = New Xceed.SmartUI.Controls.MenuBar.MenuItem
        Me.Timer6 = New Timer(components)
        Me.grpProjectCurves = New GroupBox With {.Name = "grpProjectCurves"}
        Me.RICHINFO = New RichTextBox With {.Name = "RICHINFO"}
        Me.TblLithologyTableAdapter = New Dataset_TargetTableAdapters.tblLithologyTableAdapter
        Me.lblHoleDepthUnit = New Label With {.Name = "lblHoleDepthUnit"}
        Me.lblIncUnit = New Label With {.Name = "lblIncUnit"}
        Me.lblAzmUnit = New Label With {.Name = "lblAzmUnit"}
        Me.lblFlowRateUnit = New Label With {.Name = "lblFlowRateUnit"}
        Me.lblBitDepthUnit = New Label With {.Name = "lblBitDepthUnit"}
        Me.lblPipePressUnit = New Label With {.Name = "lblPipePressUnit"}
        Me.lblHookLoadUnit = New Label With {.Name = "lblHookLoadUnit"}
        Me.lblWOBUnit = New Label With {.Name = "lblWOBUnit"}
        Me.lblRPMUnit = New Label With {.Name = "lblRPMUnit"}
        Me.lblROPUnit = New Label With {.Name = "lblROPUnit"}
        Me.lblTorqueUnit = New Label With {.Name = "lblTorqueUnit"}
        Me.lblDeltaPressUnit = New Label With {.Name = "lblDeltaPressUnit"}
        Me.lblToolFaceUnit = New Label With {.Name = "lblToolFaceUnit"}
        Me.lblGammaUnit = New Label With {.Name = "lblGammaUnit"}
        Me.lblOffBottomPressUnit = New Label With {.Name = "lblOffBottomPressUnit"}
        Me.lblFieldResult = New Label With {.Name = "lblFieldResult"}
        Me.lblLiveDataServer = New Label With {.Name = "lblLiveDataServer"}
        Me.lblSlot = New Label With {.Name = "lblSlot"}
        Me.lblDiameter = New Label With {.Name = "lblDiameter"}
        Me.lblSideA = New Label With {.Name = "lblSideA"}
        Me.lblRotation = New Label With {.Name = "lblRotation"}
        Me.lblThickness = New Label With {.Name = "lblThickness"}
        Me.txtInc2 = New Label With {.Name = "txtInc2"}
        Me.txtAzm2 = New Label With {.Name = "txtAzm2"}
        Me.txtFlowRate2 = New Label With {.Name = "txtFlowRate2"}
        Me.txtHookLoad2 = New Label With {.Name = "txtHookLoad2"}
        Me.txtWOB2 = New Label With {.Name = "txtWOB2"}
        Me.txtRPM2 = New Label With {.Name = "txtRPM2"}
        Me.txtROP2 = New Label With {.Name = "txtROP2"}
        Me.txtTorque2 = New Label With {.Name = "txtTorque2"}
        Me.txtGamma2 = New Label With {.Name = "txtGamma2"}
        Me.TChartProximity = New Steema.TeeChart.TChart With {.Name = "TChartProximity"}
        Me.chlOffsetWells = New CheckedListBox With {.Name = "chlOffsetWells"}
        Me.tabLadderPlot = New TabPage With {.Name = "tabLadderPlot"}
        Me.TabAlert = New TabPage With {.Name = "TabAlert"}
        Me.tabMessages = New TabPage With {.Name = "tabMessages"}
        Me.TabParameters = New TabPage With {.Name = "TabParameters"}
        Me.TabCurves = New TabPage With {.Name = "TabCurves"}
        Me.TabPictureBoxes = New TabPage With {.Name = "TabPictureBoxes"}
        Me.tabGauges = New TabPage With {.Name = "tabGauges"}
        Me.PnlNavigator = New Panel With {.Name = "PnlNavigator", .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Me.pnlListOfWells = New Panel With {.Name = "pnlListOfWells"}
        Me.pnlSortSlots = New Panel With {.Name = "pnlSortSlots"}
        Me.pnlMessage = New Panel With {.Name = "pnlMessage"}
        Me.pnlTargetColor = New Panel With {.Name = "pnlTargetColor"}
        Me.panelCurPlan = New Panel With {.Name = "panelCurPlan"}
        Me.cmbReceiver = New ComboBox With {.Name = "cmbReceiver"}
        Me.cmbCriticality = New ComboBox With {.Name = "cmbCriticality"}
        Me.cmbAddProjection = New ComboBox With {.Name = "cmbAddProjection"}
        Me.cmbSlotTargets = New ComboBox With {.Name = "cmbSlotTargets"}
        Me.ComboBox1 = New ComboBox With {.Name = "ComboBox1"}
        Me.scrMD = New HScrollBar With {.Name = "scrMD"}
        Me.mnuToggleLithilogy = New ToolStripMenuItem With {.Name = "mnuToggleLithilogy"}
        Me.mnuShowLithology = New ToolStripMenuItem With {.Name = "mnuShowLithology"}
        Me.mnuSetReferenceSlot = New ToolStripMenuItem With {.Name = "mnuSetReferenceSlot"}
        Me.mnuProposalSetTL = New ToolStripMenuItem With {.Name = "mnuProposalSetTL"}
        Me.mnu1HideTL = New ToolStripMenuItem With {.Name = "mnu1HideTL"}
        Me.mnuDeleteTL = New ToolStripMenuItem With {.Name = "mnuDeleteTL"}
        Me.mnuCreateTarPlaneTL = New ToolStripMenuItem With {.Name = "mnuCreateTarPlaneTL"}
        Me.mnu1CutFromHere = New ToolStripMenuItem With {.Name = "mnu1CutFromHere"}
        Me.mnu1AddAnno = New ToolStripMenuItem With {.Name = "mnu1AddAnno"}
        Me.mnu1CreateTargetPlane = New ToolStripMenuItem With {.Name = "mnu1CreateTargetPlane"}
        Me.mnuPropPaste = New ToolStripMenuItem With {.Name = "mnuPropPaste"}
        Me.mnuPropAppend = New ToolStripMenuItem With {.Name = "mnuPropAppend"}
        Me.mnu1TurnOnComments = New ToolStripMenuItem With {.Name = "mnu1TurnOnComments"}
        Me.mnuProposalSet = New ToolStripMenuItem With {.Name = "mnuProposalSet"}
        Me.mnu1AddSideTrack = New ToolStripMenuItem With {.Name = "mnu1AddSideTrack"}
        Me.mnu1Hide = New ToolStripMenuItem With {.Name = "mnu1Hide"}
        Me.mnuPropInsertSurvey = New ToolStripMenuItem With {.Name = "mnuPropInsertSurvey"}
        Me.mnuMainExporterProp = New ToolStripMenuItem With {.Name = "mnuMainExporterProp"}
        Me.mnuImportFile_Prop = New ToolStripMenuItem With {.Name = "mnuImportFile_Prop"}
        Me.mnuPropSepTP = New ToolStripSeparator With {.Name = "mnuPropSepTP"}
        Me.mnuProTreeShowTDrag = New ToolStripMenuItem With {.Name = "mnuProTreeShowTDrag"}
        Me.mnuPropSepTD = New ToolStripSeparator With {.Name = "mnuPropSepTD"}
        Me.mnuProTreeCopy = New ToolStripMenuItem With {.Name = "mnuProTreeCopy"}
        Me.mnuWorkTreeCopy = New ToolStripMenuItem With {.Name = "mnuWorkTreeCopy"}
        Me.mnu2CutFromHere = New ToolStripMenuItem With {.Name = "mnu2CutFromHere"}
        Me.mnu2AddAnno = New ToolStripMenuItem With {.Name = "mnu2AddAnno"}
        Me.mnu2CreateTargetPlane = New ToolStripMenuItem With {.Name = "mnu2CreateTargetPlane"}
        Me.mnuWorkPaste = New ToolStripMenuItem With {.Name = "mnuWorkPaste"}
        Me.mnuWorkAppend = New ToolStripMenuItem With {.Name = "mnuWorkAppend"}
        Me.mnu2TurnOnComments = New ToolStripMenuItem With {.Name = "mnu2TurnOnComments"}
        Me.mnu2AddSideTrack = New ToolStripMenuItem With {.Name = "mnu2AddSideTrack"}
        Me.mnu2Hide = New ToolStripMenuItem With {.Name = "mnu2Hide"}
        Me.mnu2SetColor = New ToolStripMenuItem With {.Name = "mnu2SetColor"}
        Me.mnu1SetColor = New ToolStripMenuItem With {.Name = "mnu1SetColor"}
        Me.mnuLeastDistancesFromThisPoint = New ToolStripMenuItem With {.Name = "mnuLeastDistancesFromThisPoint"}
        Me.mnuWorkInsertSurvey = New ToolStripMenuItem With {.Name = "mnuWorkInsertSurvey"}
        Me.mnuPasteCopiedCurve = New ToolStripMenuItem With {.Name = "mnuPasteCopiedCurve"}
        Me.mnuEmptyPaste = New ToolStripMenuItem With {.Name = "mnuEmptyPaste"}
        Me.mnuWorkSepTD = New ToolStripSeparator With {.Name = "mnuWorkSepTD"}
        Me.mnuWorkTreeShowTD = New ToolStripMenuItem With {.Name = "mnuWorkTreeShowTD"}
        Me.mnuWorkRKB = New ToolStripMenuItem With {.Name = "mnuWorkRKB"}
        Me.mnuProposalRKB = New ToolStripMenuItem With {.Name = "mnuProposalRKB"}
        Me.mnuWorkCurveList = New ToolStripMenuItem With {.Name = "mnuWorkCurveList"}
        Me.mnuProposalCurveList = New ToolStripMenuItem With {.Name = "mnuProposalCurveList"}
        Me.mnuDeleteThisField = New ToolStripMenuItem With {.Name = "mnuDeleteThisField"}
        Me.mnuTreePaste = New ToolStripMenuItem With {.Name = "mnuTreePaste"}
        Me.mnuAddNewField = New ToolStripMenuItem With {.Name = "mnuAddNewField"}
        Me.mnuSurveyGridSep = New ToolStripSeparator With {.Name = "mnuSurveyGridSep"}
        Me.mnuPutInCenter = New ToolStripMenuItem With {.Name = "mnuPutInCenter"}
        Me.mnuSetAsWayPoint = New ToolStripMenuItem With {.Name = "mnuSetAsWayPoint"}
        Me.mnuSaveAsPermTarget = New ToolStripMenuItem With {.Name = "mnuSaveAsPermTarget"}
        Me.mnuEditSlotData = New ToolStripMenuItem With {.Name = "mnuEditSlotData"}
        Me.mnuRetrieveRealTimeCurve = New ToolStripMenuItem With {.Name = "mnuRetrieveRealTimeCurve"}
        Me.mnuSlotTargetsList = New ToolStripMenuItem With {.Name = "mnuSlotTargetsList"}
        Me.mnuAddNewWell = New ToolStripMenuItem With {.Name = "mnuAddNewWell"}
        Me.mnuDeleteThisSlot = New ToolStripMenuItem With {.Name = "mnuDeleteThisSlot"}
        Me.mnuEditCasings = New ToolStripMenuItem With {.Name = "mnuEditCasings"}
        Me.mnuOnOffCasings = New ToolStripMenuItem With {.Name = "mnuOnOffCasings"}
        Me.mnuDeleteCasings = New ToolStripMenuItem With {.Name = "mnuDeleteCasings"}
        Me.mnuAdd3DFormation = New ToolStripMenuItem With {.Name = "mnuAdd3DFormation"}
        Me.OnOffTargetLines = New ToolStripMenuItem With {.Name = "OnOffTargetLines"}
        Me.DeleteAllTargetLines = New ToolStripMenuItem With {.Name = "DeleteAllTargetLines"}
        Me.LithologyEditorToolStripMenuItem = New ToolStripMenuItem With {.Name = "LithologyEditorToolStripMenuItem", .Text = "Lithology Editor"}
        Me.picWITSML = New PictureBox With {.Name = "picWITSML"}
        Me.picSQL = New PictureBox With {.Name = "picSQL"}
        Me.picLithology = New PictureBox With {.Name = "picLithology"}
        Me.picTargetPlane = New PictureBox With {.Name = "picTargetPlane"}
        Me.picPlot = New PictureBox With {.Name = "picPlot"}
        Me.grpScale = New GroupBox With {.Name = "grpScale"}
        Me.btnPrevious = New Button With {.Name = "btnPrevious"}
        Me.btnPlot1 = New Button With {.Name = "btnPlot1"}
        Me.btnPlot2 = New Button With {.Name = "btnPlot2"}
        Me.btnShowHardEditor = New Button With {.Name = "btnShowHardEditor"}
        Me.btnTVDMenu = New Button With {.Name = "btnTVDMenu"}
        Me.chkShowEllipses = New CheckBox With {.Name = "chkShowEllipses"}
        Me.chkCurrent = New CheckBox With {.Name = "chkCurrent"}
        Me.chkNormalProximity = New CheckBox With {.Name = "chkNormalProximity"}
        Me.chkTVDProximity = New CheckBox With {.Name = "chkTVDProximity"}
        Me.chkLeaseLineDist = New CheckBox With {.Name = "chkLeaseLineDist"}
        Me.chkAligntoTarget2 = New CheckBox With {.Name = "chkAligntoTarget2"}
        Me.txtTLTangent = New TextBox With {.Name = "txtTLTangent"}
        Me.tbtQ1TFO2 = New TextBox With {.Name = "tbtQ1TFO2"}
        Me.tbtQ1NS2 = New TextBox With {.Name = "tbtQ1NS2"}
        Me.tbtQ1EW2 = New TextBox With {.Name = "tbtQ1EW2"}
        Me.tbtTotalTVD2 = New TextBox With {.Name = "tbtTotalTVD2"}
        Me.tbtBitToSensor2 = New TextBox With {.Name = "tbtBitToSensor2"}
        Me.tbtTLMinDist = New TextBox With {.Name = "tbtTLMinDist"}
        Me.radDistance = New RadioButton With {.Name = "radDistance"}
        Me.radDlsTfoMd2 = New RadioButton With {.Name = "radDlsTfoMd2"}
        Me.radTarLocal = New RadioButton With {.Name = "radTarLocal"}
        Me.radTarSubsea = New RadioButton With {.Name = "radTarSubsea"}
        Me.rad10 = New RadioButton With {.Name = "rad10"}
        Me.rad25 = New RadioButton With {.Name = "rad25"}
        Me.rad50 = New RadioButton With {.Name = "rad50"}
        Me.rad100 = New RadioButton With {.Name = "rad100"}
        Me.rad250 = New RadioButton With {.Name = "rad250"}
        Me.rad500 = New RadioButton With {.Name = "rad500"}
        Me.rad750 = New RadioButton With {.Name = "rad750"}
        Me.rad1000 = New RadioButton With {.Name = "rad1000"}
        Me.rad10000 = New RadioButton With {.Name = "rad10000"}
        Me.Timer12 = New Timer(components)
        Me.ImgListWinSURV3D = New ImageList(components)
        Me.TVDUpDown = New NumericUpDown With {.Name = "TVDUpDown"}
        Me.SideAUpDown = New NumericUpDown With {.Name = "SideAUpDown"}
        Me.SideBUpDown = New NumericUpDown With {.Name = "SideBUpDown"}
        Me.ThicknessUpDown = New NumericUpDown With {.Name = "ThicknessUpDown"}
        Me.DipUpDown = New NumericUpDown With {.Name = "DipUpDown"}
        Me.DirDiPUpDown = New NumericUpDown With {.Name = "DirDiPUpDown"}
        Me.XoffUpDown = New NumericUpDown With {.Name = "XoffUpDown"}
        Me.YoffUpDown = New NumericUpDown With {.Name = "YoffUpDown"}
        Me.RotationUpDown = New NumericUpDown With {.Name = "RotationUpDown"}
        Me.OpacityUpDown = New NumericUpDown With {.Name = "OpacityUpDown"}
        Me.NSUpdown = New NumericUpDown With {.Name = "NSUpdown"}
        Me.EWUpDown = New NumericUpDown With {.Name = "EWUpDown"}
        Me.DiameterUpDown = New NumericUpDown With {.Name = "DiameterUpDown"}
        Me.Cl_DirUpdown = New NumericUpDown With {.Name = "Cl_DirUpdown"}
        Me.ClosureUpdown = New NumericUpDown With {.Name = "ClosureUpdown"}
        Me.DirOffUpDown = New NumericUpDown With {.Name = "DirOffUpDown"}
        Me.updSurveySteps = New NumericUpDown With {.Name = "updSurveySteps"}
        Me.ContextMenuSlotNode = New ContextMenuStrip With {.Name = "ContextMenuSlotNode"}
        Me.ContextMenuForWorkCurve = New ContextMenuStrip With {.Name = "ContextMenuForWorkCurve"}
        Me.ContextMenuForStruct = New ContextMenuStrip With {.Name = "ContextMenuForStruct"}
        Me.ContextMenuForField = New ContextMenuStrip With {.Name = "ContextMenuForField"}
        Me.ContextMenuForProjections = New ContextMenuStrip With {.Name = "ContextMenuForProjections"}
        Me.ContextMenuForRoot = New ContextMenuStrip With {.Name = "ContextMenuForRoot"}
        Me.ToolStrip2 = New ToolStrip With {.Name = "ToolStrip2"}
        Me.SplitInPnlSetPts = New SplitContainer With {.Name = "SplitInPnlSetPts"}
        Me.ToolTip1 = New ToolTip(components)
        Me.ToolStripSeparator1 = New ToolStripSeparator With {.Name = "ToolStripSeparator1"}
        Me.SepAddSlot = New ToolStripSeparator With {.Name = "SepAddSlot"}
        Me.SepRemoveFromProject = New ToolStripSeparator With {.Name = "SepRemoveFromProject"}
        Me.SepStructHardLeaseLine = New ToolStripSeparator With {.Name = "SepStructHardLeaseLine"}
        Me.SepDeleteSlot = New ToolStripSeparator With {.Name = "SepDeleteSlot"}
        ' Layout: the ribbon on top, the left tabs (project tree, 3-D, charts) and the right tabs in SixthContainer.
        Me.SuspendLayout()
        Me.Text = "HawkEye" : Me.Name = "Form3D" : Me.ClientSize = New Size(1280, 860) : Me.KeyPreview = True
        ' The ribbon's tabs stand as high as the minimize button at their right (intMinSizeOfc1Ribbon1, the ribbon minimized).
        Me.c1Ribbon1.Dock = DockStyle.Top : Me.c1Ribbon1.Height = 120 : Me.c1Ribbon1.ItemSize = New Size(0, 42)
        Me.c1Ribbon1.TabPages.AddRange({Me.appMenu, Me.rbEditTab, Me.rbViewTab, Me.rb3DScreenTab, Me.rbSpecialToolsTab, Me.rbWPTab, Me.rbRTTab, Me.rbHelpTab})
        Me.appMenu.Text = "File" : Me.rbEditTab.Text = "Home" : Me.rbViewTab.Text = "View" : Me.rb3DScreenTab.Text = "3D Screen" : Me.rbSpecialToolsTab.Text = "Special Tools" : Me.rbWPTab.Text = "Well Planning" : Me.rbRTTab.Text = "Real Time" : Me.rbHelpTab.Text = "Help"
        Me.FlowLayoutHome.Dock = DockStyle.Fill : Me.rbEditTab.Controls.Add(Me.FlowLayoutHome)
        Me.FlowLayoutHome.Controls.AddRange({Me.rbGrpCurves, Me.rbGrpTarget, Me.rbGrpEditors, Me.rbGrpGeodetics, Me.rbGrpLeaseHardLine})
        Me.FlowLayoutPanel1.Dock = DockStyle.Fill : Me.rbViewTab.Controls.Add(Me.FlowLayoutPanel1)
        Me.FlowLayoutPanel1.Controls.AddRange({Me.grpWellDisplay, Me.grpLookAtPosition, Me.grpLabels, Me.grpSettings, Me.grpUncertaintyOptions})
        Me.FlowLayoutPanel2.Dock = DockStyle.Fill : Me.rb3DScreenTab.Controls.Add(Me.FlowLayoutPanel2)
        Me.FlowLayoutPanel2.Controls.AddRange({Me.grpProjections, Me.grpHardLeaseLines})
        Me.grpSpecialTools.Dock = DockStyle.Fill : Me.rbSpecialToolsTab.Controls.Add(Me.grpSpecialTools)
        Me.FlowLayoutWP.Dock = DockStyle.Fill : Me.rbWPTab.Controls.Add(Me.FlowLayoutWP)
        Me.FlowLayoutWP.Controls.AddRange({Me.grpWellPlanningMode, Me.grpWellPlan, Me.grpWellPlanning})
        Me.RTMode.Dock = DockStyle.Fill : Me.rbRTTab.Controls.Add(Me.RTMode)
        Me.RTMode.Controls.AddRange({Me.grpRT, Me.grpRTConfig, Me.pnlRTSettings})
        ' The real-time settings, the RT log and the playback controls sit on pnlRTSettings, which RT and NAV move to the Home tab
        ' (the RT log ahead of the playback controls, whose buttons stand above the dates and speed to keep within the ribbon's width).
        For Each pnl As Panel In {Me.pnlRTSettings, Me.pnlRTPlayback} : pnl.AutoSize = True : pnl.AutoSizeMode = AutoSizeMode.GrowAndShrink : Next
        Me.pnlRTPlayback.Controls.Add(Me.rbPlayback) : Me.rbPlayback.SetFlowBreak(Me.PBMoveForward, True)
        Me.pnlRTSettings.Controls.Add(Flow(DockStyle.None, Me.rbRTSettings, Me.rbRTLog, Me.pnlRTPlayback)) : CType(Me.pnlRTSettings.Controls(0), FlowLayoutPanel).AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.FlowLayoutHelp.Dock = DockStyle.Fill : Me.rbHelpTab.Controls.Add(Me.FlowLayoutHelp)
        Me.FlowLayoutHelp.Controls.AddRange({Me.Quickstart, Me.Usersguide, Me.TutorialVideos, Me.AboutHawkEye, Me.CheckforUpdates, Me.DownloadUSshapeFiles, Me.DownloadFlagsFolder, Me.ShowHotKeyMap})
        For Each pnl As Panel In {Me.FlowLayoutHome, Me.FlowLayoutPanel1, Me.FlowLayoutPanel2, Me.grpSpecialTools, Me.FlowLayoutWP, Me.RTMode, Me.FlowLayoutHelp}
            pnl.AutoScroll = True
            For Each c As Control In pnl.Controls : If TypeOf c Is ButtonBase Then c.AutoSize = True
            Next
        Next
        ' The proximity data set: the ladder plot rows and the proximity list that gridProximity shows.
        Me.tblLadderPlot.Columns.AddRange({Me.CurveID, Me.Dist, Me.Curvename, Me.Criticality, Me.ErrorSigma, Me.ToMD, Me.Sigma1, Me.Sigma2, Me.Rad1, Me.Rad2, Me.SepFactor, Me.SigmaSurf, Me.CurveColor, Me.NS1, Me.EW1, Me.TVD1, Me.NS2, Me.EW2, Me.TVD2})
        For Each f In {"MD", "INC1", "AZM1", "INC2", "AZM2", "NSUD", "EWLR"}
            Me.tblLadderPlot.Columns.Add(f, GetType(Double))
        Next
        Me.tblLadderPlot.Columns.Add("SlotID", GetType(Integer)) : Me.tblLadderPlot.Columns.Add("StructID", GetType(Integer))
        ' The least-distance report's marks of the minimums and its criticality label (boxed at the width of "Level-5").
        For Each f In {"MinCC", "MinES", "MinSF"} : Me.tblLadderPlot.Columns.Add(New DataColumn(f, GetType(Boolean)) With {.DefaultValue = False}) : Next
        Me.tblLadderPlot.Columns.Add("Warning", GetType(String), "'Level-' + Criticality")
        Me.tblProximity.Columns.AddRange({New DataColumn("Dist", GetType(Double)), New DataColumn("Type"), New DataColumn("UD", GetType(Double)), New DataColumn("LR", GetType(Double)), New DataColumn("Curve"), New DataColumn("MD", GetType(Double)), New DataColumn("Color", GetType(Integer)), New DataColumn("Index", GetType(Integer)), New DataColumn("Angle", GetType(Double)), New DataColumn("SP", GetType(Double))})
        Me.DataSetProximity.Tables.AddRange({Me.tblLadderPlot, Me.tblProximity})
        Me.gridProximity = New DataGridView With {.Name = "gridProximity", .Dock = DockStyle.Fill, .AutoGenerateColumns = False, .ReadOnly = True, .AllowUserToAddRows = False}
        For Each f In {"Color", "Dist", "Type", "Curve", "MD", "UD", "LR", "Index", "Angle", "SP"}
            Me.gridProximity.Columns.Add(New DataGridViewTextBoxColumn With {.Name = f, .HeaderText = f, .DataPropertyName = f})
        Next
        Me.gridProximity.DataSource = Me.tblProximity
        AddHandler Me.gridProximity.CellFormatting, AddressOf gridProximity_CellFormatting
        AddHandler Me.gridProximity.CellContentClick, AddressOf gridProximity_CellContentClick
        Me.SplitContainer1.Location = New Point(0, 120) : Me.SplitContainer1.Size = New Size(1280, 740) : Me.SplitContainer1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right : Me.SplitContainer1.Panel1Collapsed = True
        Me.SixthContainer.Dock = DockStyle.Fill : Me.SplitContainer1.Panel2.Controls.Add(Me.SixthContainer) : Me.SixthContainer.Panel1MinSize = 250
        Me.lblMainStatus.Dock = DockStyle.Bottom : Me.SplitContainer1.Panel2.Controls.Add(Me.lblMainStatus)
        Me.CtrlCOMMANDLINE1.Dock = DockStyle.Bottom : Me.CtrlCOMMANDLINE1.Visible = False
        Me.LeftTab.Dock = DockStyle.Fill : Me.SixthContainer.Panel1.Controls.Add(Me.LeftTab)
        Me.RightTab.Dock = DockStyle.Fill : Me.SixthContainer.Panel2.Controls.Add(Me.RightTab)
        Me.LeftTab.TabPages.AddRange({Me.tabTreeView, Me.TabPage3D, Me.TabPageVSP, Me.TabPageTopView, Me.TabCurves, Me.TabParameters, Me.TabSetPoints, Me.tabDrillerSP, Me.TabPictureBoxes})
        Me.tabTreeView.Text = "Project" : Me.TabPage3D.Text = "3D" : Me.TabPageVSP.Text = "Vertical Section" : Me.TabPageTopView.Text = "Plan View" : Me.TabCurves.Text = "Curves" : Me.TabParameters.Text = "Parameters" : Me.TabSetPoints.Text = "Set Points" : Me.tabDrillerSP.Text = "Driller" : Me.TabPictureBoxes.Text = "Pictures"
        Me.RightTab.TabPages.AddRange({Me.tab3D_Right, Me.tabVSView_Right, Me.tabTopView_Right, Me.tabSurvey, Me.tabProximity, Me.tabLadderPlot, Me.tabGauges, Me.TabAlert, Me.tabAlertsRT, Me.tabNAVManager, Me.TabMY, Me.tabTF, Me.tabTFEfficiency, Me.tabDrillingSetPts1, Me.tabEDRData, Me.tabMessages})
        Me.tab3D_Right.Text = "3D" : Me.tabVSView_Right.Text = "Vertical Section" : Me.tabTopView_Right.Text = "Plan View" : Me.tabSurvey.Text = "Surveys" : Me.tabProximity.Text = "Proximity" : Me.tabLadderPlot.Text = "Ladder Plot" : Me.tabGauges.Text = "Gauges" : Me.tabMessages.Text = "Messages" : Me.TabAlert.Text = "Alerts" : Me.tabAlertsRT.Text = "RT Alerts" : Me.tabNAVManager.Text = "NAV Manager" : Me.TabMY.Text = "Motor Yield" : Me.tabTF.Text = "Tool Face" : Me.tabTFEfficiency.Text = "TF Efficiency" : Me.tabDrillingSetPts1.Text = "Drilling Set Points" : Me.tabEDRData.Text = "EDR Data"
        Me.SmartTreeView1.Dock = DockStyle.Fill : Me.tabTreeView.Controls.Add(Me.SmartTreeView1)
        Me.pnlListOfWells.Dock = DockStyle.Top : Me.pnlSortSlots.Dock = DockStyle.Top : Me.tabTreeView.Controls.AddRange({Me.pnlListOfWells, Me.pnlSortSlots})
        Me.pnlListOfWells.Controls.Add(Flow(DockStyle.Fill, Me.cmbWellList)) : Me.pnlListOfWells.Height = 30
        Me.radName.Text = "Name" : Me.radDistance.Text = "Distance" : Me.pnlSortSlots.Controls.Add(Flow(DockStyle.Fill, Me.radName, Me.radDistance)) : Me.pnlSortSlots.Height = 30 : Me.SmartTreeView1.AllowDrop = True : Me.tab3D_Right.AllowDrop = True
        Me.Picture0.Dock = DockStyle.Fill : Me.Picture0.BackColor = Color.Black : Me.TabPage3D.Controls.Add(Me.Picture0)
        Me.scrMD.Dock = DockStyle.Bottom : Me.scrMD.Visible = False : Me.TabPage3D.Controls.Add(Me.scrMD)
        ' The curve menu and the slide and NAV panels sit over the bottom of the 3-D view.
        For Each pnl In {Me.pnlCurveMenu, Me.pnlShowSlideTFO, Me.pnlBot3DForNAV}
            pnl.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left : pnl.Location = New Point(0, 50) : pnl.Size = New Size(200, 40)
            Me.TabPage3D.Controls.Add(pnl) : pnl.BringToFront()
        Next
        Me.TChartVSP.Dock = DockStyle.Fill : Me.TabPageVSP.Controls.Add(Me.TChartVSP) : Me.TChartVSP.Axes.Left.Inverted = True
        Me.TChartTopView.Dock = DockStyle.Fill : Me.tabTopView_Right.Controls.Add(Me.TChartTopView)
        Me.ColorLine1 = New Steema.TeeChart.Tools.ColorLine(Me.TChartVSP.Chart) With {.Axis = Me.TChartVSP.Axes.Left, .Value = 0}
        Me.ColorLine2 = New Steema.TeeChart.Tools.ColorLine(Me.TChartVSP.Chart) With {.Axis = Me.TChartVSP.Axes.Bottom, .Value = 0}
        Me.ColorLine3 = New Steema.TeeChart.Tools.ColorLine(Me.TChartTopView.Chart) With {.Axis = Me.TChartTopView.Axes.Left, .Value = 0}
        Me.ColorLine4 = New Steema.TeeChart.Tools.ColorLine(Me.TChartTopView.Chart) With {.Axis = Me.TChartTopView.Axes.Bottom, .Value = 0}
        Me.ColorLine5 = New Steema.TeeChart.Tools.ColorLine(Me.TChartProximity.Chart) With {.Axis = Me.TChartProximity.Axes.Left, .Value = 0}
        Me.ColorLine6 = New Steema.TeeChart.Tools.ColorLine(Me.TChartProximity.Chart) With {.Axis = Me.TChartProximity.Axes.Bottom, .Value = 0}
        Me.SurveysContainer.Dock = DockStyle.Fill : Me.SurveysContainer.Orientation = Orientation.Horizontal : Me.tabSurvey.Controls.Add(Me.SurveysContainer)
        Me.GridWellData.Dock = DockStyle.Fill : Me.SurveysContainer.Panel2.Controls.Add(Me.GridWellData) : Me.GridWellData.ContextMenuStrip = Me.ContextMenuForGrid
        Me.GridWellData.BeginInit()
        Me.GridWellData.DataRowTemplate = Me.dataRowTemplate2 : Me.GridWellData.DataRowTemplateStyles.Add(Me.dataRowStyle1)
        Me.GridWellData.FixedHeaderRows.Add(Me.TextRow1) : Me.GridWellData.FixedHeaderRows.Add(Me.ColumnManagerRow2) : Me.GridWellData.FixedHeaderRows.Add(Me.InsertionRow1)
        Me.GridWellData.EndInit()
        Me.gridMY.Dock = DockStyle.Fill : Me.TabMY.Controls.Add(Me.gridMY)
        Me.gridMY.BeginInit()
        For Each c In {Me.colID, Me.colObjId, Me.colStartSurvey, Me.colEndSurvey, Me.colSurveysTF, Me.colSurveysDLS, Me.colDrillProfile, Me.colSlideLength, Me.colSlideFraction, Me.colDateTimeCreated, Me.colDateTimeModified, Me.colMotorYield, Me.colMinDistance, Me.colRotateWR, Me.colRotateBR, Me.colTFBias, Me.colTargetTF, Me.colTFEfficiency, Me.colPreviousMY, Me.colDiffDistance, Me.colUpDown, Me.colLeftRight, Me.colSlideRPM, Me.colSlideTorque, Me.colSlideWOB, Me.colSlideFlowRate, Me.colSlideDiffPress, Me.colRotateRPM, Me.colRotateTorque, Me.colRotateWOB, Me.colRotateFlowRate, Me.colRotateDiffPress, Me.coldbl1, Me.coldbl2, Me.coldbl3, Me.colSlideROP, Me.colRotateROP}
            Me.gridMY.Columns.Add(c)
        Next
        Me.gridMY.DataRowTemplate = Me.DataRow2 : Me.gridMY.DataRowTemplateStyles.Add(Me.VisualGridElementStyle2) : Me.gridMY.DataRowTemplateStyles.Add(Me.dataRowStyle2)
        Me.gridMY.FixedHeaderRows.Add(Me.ColumnManagerRow4) : Me.gridMY.FixedHeaderRows.Add(Me.InsertionRow3)
        Me.cellDataRow2dbl3 = Me.DataRow2.Cells("dbl3")
        Me.gridMY.EndInit()
        Me.gridMY.DataSource = Me.NavSurveysAnalysisBindingSource
        Me.GridControl1.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.splitProximity.Dock = DockStyle.Fill : Me.tabProximity.Controls.Add(Me.splitProximity)
        Me.picProximity.Dock = DockStyle.Fill : Me.splitProximity.Panel1.Controls.Add(Me.picProximity)
        Me.PnlProximity.Dock = DockStyle.Fill : Me.splitProximity.Panel2.Controls.Add(Me.PnlProximity)
        Me.gridProximity.Dock = DockStyle.Fill : Me.PnlProximity.Controls.Add(Me.gridProximity)
        Me.GridControl1.Dock = DockStyle.Fill : Me.SurveysContainer.Panel1.Controls.Add(Me.GridControl1)
        Me.PnlProximity.Controls.Add(Flow(DockStyle.Top, Me.chkCalculateProximity, Me.chkTrueProximity, Me.chkNormalProximity, Me.chkTVDProximity, Me.chkLeaseLineDist, Me.grpScale))
        Me.TChartProximity.Dock = DockStyle.Fill : Me.tabLadderPlot.Controls.Add(Me.TChartProximity)
        Me.grdSeperationFactor.Dock = DockStyle.Bottom : Me.tabLadderPlot.Controls.Add(Me.grdSeperationFactor)
        Me.tabLadderPlot.Controls.Add(Flow(DockStyle.Top, Me.cmbReferencedCurve, Me.cmbRefCurveForSepFactor, Me.cmbCriticality, Me.chlProComparedCurves, Me.chlCompared_Alerts, Me.chlOffsetWells))
        Dim gaugeRoom As New Panel With {.Dock = DockStyle.Fill} : gaugeRoom.Controls.Add(Me.pic2DGauges) : Me.tabGauges.Controls.Add(gaugeRoom)
        Me.txtMessagesList.Dock = DockStyle.Fill : Me.tabMessages.Controls.Add(Me.txtMessagesList) : Me.pnlMessage.Dock = DockStyle.Bottom : Me.tabMessages.Controls.Add(Me.pnlMessage)
        Me.pnlMessage.Controls.Add(Flow(DockStyle.Fill, Me.txtMessage, Me.cmbMessageSince, Me.cmbMessageType, Me.cmbReceiver))
        Me.rtbAlerts.Dock = DockStyle.Fill : Me.TabAlert.Controls.Add(Me.rtbAlerts)
        Me.rtbAlertsForDD.Dock = DockStyle.Fill : Me.tabAlertsRT.Controls.Add(Me.rtbAlertsForDD)
        Me.Controls.AddRange({Me.SplitContainer1, Me.c1Ribbon1, Me.CtrlCOMMANDLINE1})
        ' The projection and target groups float over the 3-D view until PopupGroup shows them.
        For Each gb As GroupBox In {Me.BOTPROJECTIONGROUP, Me.BittoSensorGroup, Me.EDITTARGETGROUP, Me.HORIZONTALPROJECTIONGROUP, Me.QUIJAPROJECTIONGROUP, Me.SlantProjectionGroup, Me.MDPROJECTIONGROUP, Me.TVDPROJECTIONGROUP, Me.ALIGNEDPROJECTIONGROUP, Me.TLGroup, Me.RKBGROUP, Me.grpProjectCurves}
            gb.Visible = False : gb.Size = New Size(300, 320) : Me.Controls.Add(gb) : gb.BringToFront()
        Next
        ' Each projection group lists its inputs in a flow panel.
        Me.MDPROJECTIONGROUP.Controls.Add(Flow(DockStyle.Fill, Me.chkMDAutoCalc2, Me.tbtTotalMD2, Me.tbtAddedMD2))
        Me.TVDPROJECTIONGROUP.Controls.Add(Flow(DockStyle.Fill, Me.chkTVDAutoCalc2, Me.tbtAddedTVD2, Me.tbtTotalTVD2))
        Me.HORIZONTALPROJECTIONGROUP.Controls.Add(Flow(DockStyle.Fill, Me.chkHorizontalAutoCalc2, Me.tbtHorStrikeDir2, Me.tbtHorStrikeInc2, Me.radHorStrikeInc2, Me.tbtHorExtension2))
        Me.QUIJAPROJECTIONGROUP.Controls.Add(Flow(DockStyle.Fill, Me.chkQuijaAutoCalc2, Me.tbtQ1DLS2, Me.tbtQ1MD2, Me.tbtQ1TVD2, Me.tbtQ1AZM2, Me.tbtQ1INC2, Me.tbtQ1TFO2, Me.tbtQ1NS2, Me.tbtQ1EW2))
        Me.BOTPROJECTIONGROUP.Controls.Add(Flow(DockStyle.Fill, Me.chkBOTAutoCalc2, Me.chkBOTToWayPoint2, Me.tbtBOTDLS12, Me.tbtBOTDLS22, Me.txtBOTTangent, Me.chkBOTSameDLS))
        Me.SlantProjectionGroup.Controls.Add(Flow(DockStyle.Fill, Me.chkSlantAutoCalc2, Me.radSlantDLS2, Me.tbtSlantAngle2, Me.radSlantHoldAngle2, Me.tbtSlantDLS2))
        Me.ALIGNEDPROJECTIONGROUP.Controls.Add(Flow(DockStyle.Fill, Me.chkAlignedAutoCalc2, Me.chkAlignExtensionNextTarget2, Me.tbtAlignExtensionAfter2, Me.chkAlignSameDLS, Me.tbtAlignedDLS12, Me.tbtAlignExtensionBefore2, Me.tbtAlignAzm2, Me.tbtAlignedInc2, Me.tbtAlignedDLS22, Me.chkAligntoTarget2))
        Me.BittoSensorGroup.Controls.Add(Flow(DockStyle.Fill, Me.tbtBitTFO2, Me.tbtBitDLS2, Me.chkBitAutoCalc2, Me.tbtBitExtDLS2, Me.tbtBitToSensor2))
        ' Their inputs have no labels: each names itself in its tool tip.
        For Each gb As GroupBox In {Me.MDPROJECTIONGROUP, Me.TVDPROJECTIONGROUP, Me.HORIZONTALPROJECTIONGROUP, Me.QUIJAPROJECTIONGROUP, Me.BOTPROJECTIONGROUP, Me.SlantProjectionGroup, Me.ALIGNEDPROJECTIONGROUP, Me.BittoSensorGroup}
            For Each c As Control In gb.Controls(0).Controls : Me.ToolTip1.SetToolTip(c, Caption(c.Name)) : Next
        Next
        Me.RKBGROUP.Controls.Add(Flow(DockStyle.Fill, Me.txtRKBValue, Me.btnOK, Me.btnCancel)) : Me.RKBGROUP.Text = "RKB" : Me.RKBGROUP.Size = New Size(300, 80)
        Me.TLGroup.Controls.Add(Flow(DockStyle.Fill, Me.chkTLToWayPoint, Me.chkTLAutoCalc, Me.tbtTLDLS2, Me.tbtTLDLS1, Me.txtTLTangent, Me.tbtTLMinDist))
        Me.EDITTARGETGROUP.Controls.Add(Flow(DockStyle.Fill, Me.tbtTargetName, Me.ComboBox1, Me.cmbSlotTargets, Me.TVDUpDown, Me.NSUpdown, Me.EWUpDown, Me.ClosureUpdown, Me.Cl_DirUpdown, Me.SideAUpDown, Me.SideBUpDown, Me.ThicknessUpDown, Me.DipUpDown, Me.DirDiPUpDown, Me.XoffUpDown, Me.YoffUpDown, Me.RotationUpDown, Me.OpacityUpDown, Me.DiameterUpDown, Me.DirOffUpDown, Me.radTarLocal, Me.radTarSubsea, Me.pnlTargetColor, Me.TextureLabel, Me.lblSideA, Me.lblThickness, Me.lblRotation, Me.lblDiameter, Me.lblSlot))
        Me.ToolStrip2.Dock = DockStyle.Top : Me.EDITTARGETGROUP.Controls.Add(Me.ToolStrip2)
        ' Each group's close box hides it (PictureBox1_Click reads the Tag).
        Me.picBit.Tag = "BITGROUP" : Me.BittoSensorGroup.Controls.Add(Me.picBit)
        Me.picAligned.Tag = "ALIGNEDGROUP" : Me.ALIGNEDPROJECTIONGROUP.Controls.Add(Me.picAligned)
        Me.picBOT.Tag = "BOTGROUP" : Me.BOTPROJECTIONGROUP.Controls.Add(Me.picBOT)
        Me.PictureBox11.Tag = "TLGROUP" : Me.TLGroup.Controls.Add(Me.PictureBox11)
        Me.picTVD.Tag = "TVDGROUP" : Me.TVDPROJECTIONGROUP.Controls.Add(Me.picTVD)
        Me.picMD.Tag = "MDGROUP" : Me.MDPROJECTIONGROUP.Controls.Add(Me.picMD)
        Me.picQuija.Tag = "QUIJAGROUP" : Me.QUIJAPROJECTIONGROUP.Controls.Add(Me.picQuija)
        Me.PictureBox10.Tag = "ADJUSTTARGETGROUP" : Me.EDITTARGETGROUP.Controls.Add(Me.PictureBox10) : Me.EDITTARGETGROUP.Controls.Add(Me.btnShowHardEditor)
        Me.picSlant.Tag = "SLANTGROUP" : Me.SlantProjectionGroup.Controls.Add(Me.picSlant)
        Me.picHor.Tag = "HORIZONTALGROUP" : Me.HORIZONTALPROJECTIONGROUP.Controls.Add(Me.picHor)
        For Each pic In {Me.picBit, Me.picAligned, Me.picBOT, Me.PictureBox11, Me.picTVD, Me.picMD, Me.picQuija, Me.PictureBox10, Me.picSlant, Me.picHor}
            pic.Size = New Size(16, 16) : pic.Location = New Point(280, 2) : pic.BackColor = Color.IndianRed : pic.BringToFront()
            AddHandler pic.Click, AddressOf PictureBox1_Click
        Next
        For Each ud As NumericUpDown In {Me.TVDUpDown, Me.NSUpdown, Me.EWUpDown, Me.ClosureUpdown, Me.Cl_DirUpdown, Me.SideAUpDown, Me.SideBUpDown, Me.ThicknessUpDown, Me.DipUpDown, Me.DirDiPUpDown, Me.XoffUpDown, Me.YoffUpDown, Me.RotationUpDown, Me.OpacityUpDown, Me.DiameterUpDown, Me.DirOffUpDown}
            ud.Minimum = -1000000 : ud.Maximum = 1000000 : ud.DecimalPlaces = 2
            AddHandler ud.ValueChanged, AddressOf UpDownButtons_ValueChanged
            AddHandler ud.GotFocus, AddressOf UpDownControls_GotFocus
            If ud IsNot Me.RotationUpDown Then AddHandler ud.MouseWheel, AddressOf UpDownButtons_MouseWheel
        Next
        AddHandler Me.RotationUpDown.MouseWheel, AddressOf RotationUpDown_MouseWheel
        AddHandler Me.TVDUpDown.MouseClick, AddressOf TVDUpDown_MouseClick
        Dim scales() As RadioButton = {Me.rad10, Me.rad25, Me.rad50, Me.rad100, Me.rad250, Me.rad500, Me.rad750, Me.rad1000, Me.rad10000}
        For Each rb In scales
            rb.Text = rb.Name.Substring(3) : rb.AutoSize = True
            AddHandler rb.CheckedChanged, AddressOf RadioButtonScale_CheckedChanged
        Next
        Me.grpScale.Controls.Add(Flow(DockStyle.Fill, scales))
        Me.rbGrpCurves.Controls.AddRange({Me.rbCurveList, Me.rbCurrentPad, Me.rbCurrentSlot, Me.rbSwitchCurve, Me.rbAddSurvey, Me.rbCopyThisCurve, Me.rbPasteToThisCurve, Me.rbAppendtoThisCurve, Me.rbAddSideTrack})
        Me.rbGrpTarget.Controls.AddRange({Me.rbTargetList_2, Me.rbAddQuickTarget, Me.rbFirstTarget, Me.rbSecondTarget, Me.rbAddTargetPlane})
        Me.rbGrpLeaseHardLine.Controls.AddRange({Me.rbAddLeaseLine, Me.rbAddHardLine})
        Me.rbGrpEditors.Controls.AddRange({Me.rbLithology, Me.rbShowLithologies, Me.rbCasing, Me.rbShowCasings, Me.rbJobData, Me.rbSightEditor, Me.rbProposalSight, Me.rbWorkSight, Me.rbHighSIdeToggle})
        Me.rbGrpGeodetics.Controls.AddRange({Me.rbGeodetics, Me.rbMagnetics})
        Me.FlowLayoutHome.Controls.AddRange({Me.mnuSaveData, Me.QuickPlots, Me.Reports, Me.rbWellPlanning, Me.rbSurveyGrid, Me.rbSnapShots, Me.BHAInput})
        Me.grpWellDisplay.Controls.AddRange({Me.rbShow3DLines, Me.rbShow3DObject, Me.rbFixedTVD, Me.rbShowCompass, Me.rbTheme, Me.rbDrillersViewReset, Me.rbSplitView, Me.rbRemoteView})
        Me.grpLabels.Controls.AddRange({Me.rbCreateAnnotation, Me.rbAutoComments, Me.rbClearComments, Me.rbReset2DLabels, Me.rb2DSettings, Me.rbFontName, Flow(DockStyle.None, Me.updFontSize), Me.btn2DAxesColor})
        Me.grpProjections.Controls.AddRange({Me.BittoSensor, Me.TVD, Me.BOT, Me.Nudge, Me.Multinudge, Me.Slant, Me.Aligned, Me.Horizontal, Me.rbMDProjection, Me.rbAppend})
        Me.grpUncertaintyOptions.Controls.AddRange({Me.IPM, Me.RecalculateModel, Me.rbCalcProximity, Me.ErrorDisplayMode, Me.btnAdvancedDisplay})
        ' The 3-D display options that Set3DScreenRibbonToolBar fills sit on the 3D Screen tab (the scene, its colours, its texts), with Display Settings leading to the View tab;
        ' the settings, grid distance and the 2-D charts' background sit on the View tab. Each pair of radio buttons has its own panel.
        Me.FlowLayoutPanel5.Controls.AddRange({Me.chkShowRig, Me.chkShowGauges, Me.chkShowTC, Me.chkShowSurveyMarkers, Me.chkShowSliding, Me.chkVisibleWalls, Me.trbZoomFactor, Me.trbTranslucency, Me.btnBackColor, Me.btnFloorColor, Me.btnEWColor, Me.btnNSColor})
        Me.FlowLayoutPanel7.Controls.AddRange({Me.btnTargetFont, Me.updownTargetSize, Me.btn3Dtargetcolor, Me.chkShow3DTextsForTargets, Me.chkShow3DTextsForCasings, Flow(DockStyle.None, Me.radAllSlots, Me.radCurSlot), Me.btnInfoFont, Me.updownInfoSize, Me.btnInfoColor, Me.chkShow3DInfo, Me.chkTextShadow, Me.btnTextColor, Me.btn3DAxisFont, Me.up3DFontSize, Me.btn3DFontColor, Me.chkShowAnnotations, Me.chkShowComments, Flow(DockStyle.None, Me.radJustThisCurve, Me.radAllCurves)})
        Me.FlowLayoutPanel2.Controls.AddRange({Me.FlowLayoutPanel5, Me.FlowLayoutPanel7, Me.btnDisplaySettings})
        Me.grpSettings.Controls.AddRange({Me.chkAutoSave, Me.cmbAutoSaveMinutes, Me.chkShowUpdateTip, Me.chkShowQAT, Me.chkShowProjAnno, Me.cmbIntervalLength, Me.chkCurvesCriticality, Me.cmbDistance, Me.lblUnit})
        Me.radGradient.Tag = "gradient" : Me.radSolid.Tag = "solid"
        Me.FlowLayoutPanel1.Controls.Add(Flow(DockStyle.None, Me.radGradient, Me.radSolid, Me.chkUseMiddle, Me.btnGraColor1, Me.btnGraColor2, Me.btnGraColor3, Me.btnSolidColor))
        For Each grp As FlowLayoutPanel In {Me.FlowLayoutPanel5, Me.FlowLayoutPanel7, Me.grpSettings, CType(Me.radGradient.Parent, FlowLayoutPanel)}
            grp.AutoSize = True : grp.AutoSizeMode = AutoSizeMode.GrowAndShrink : grp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            grp.MaximumSize = New Size(560, 0)
            For Each c As Control In grp.Controls : c.AutoSize = TypeOf c Is ButtonBase OrElse TypeOf c Is TrackBar : Next
        Next
        For Each grp As FlowLayoutPanel In {Me.grpHardLeaseLines, Me.grpLookAtPosition}
            grp.AutoSize = True : grp.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Next
        Me.btnDisplaySettings.AutoSize = True
        For Each c As Control In {Me.trbZoomFactor, Me.trbTranslucency, Me.btnTargetFont, Me.updownTargetSize, Me.btnInfoFont, Me.updownInfoSize, Me.btn3DAxisFont, Me.up3DFontSize, Me.cmbAutoSaveMinutes, Me.cmbIntervalLength, Me.cmbDistance, Me.rbGCurve, Me.rbGFromCurve, Me.rbGStartMD, Me.rbGDirection, Me.rbGDip, Me.rbGUpDown}
            Me.ToolTip1.SetToolTip(c, Caption(c.Name))
        Next
        ' WinSurv3 and sending its job to the server, on the panel that the start shows in the planner only.
        Me.pnlWinSurv3.AutoSize = True : Me.pnlWinSurv3.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.pnlWinSurv3.Controls.Add(Flow(DockStyle.None, Me.btnCallWinSurv3, Me.btnSendJobToServer)) : CType(Me.pnlWinSurv3.Controls(0), FlowLayoutPanel).AutoSizeMode = AutoSizeMode.GrowAndShrink : Me.btnCallWinSurv3.AutoSize = True : Me.btnSendJobToServer.AutoSize = True
        Me.FlowLayoutHome.Controls.Add(Me.pnlWinSurv3)
        ' The ribbon's minimize button at its top right corner beside the tabs (RelocateMinimizeButton), the ribbon being at its full height at the start.
        Me.MinimizeButton.Size = New Size(42, 42) : Me.MinimizeButton.Tag = 1 : Me.MinimizeButton.BackgroundImage = My.Resources._42x42_Maximize : Me.MinimizeButton.BackgroundImageLayout = ImageLayout.Stretch
        Me.MinimizeButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right : Me.MinimizeButton.Location = New Point(Me.ClientSize.Width - 46, 2)
        Me.Controls.Add(Me.MinimizeButton) : Me.MinimizeButton.BringToFront()
        Me.grpSpecialTools.Controls.AddRange({Me.GoogleEarth, Me.ScratchPad, Me.Interpolation, Me.PresentationPlot, Me.StructureMgr, Me.TorqueandDrag, Me.CommandLine, Me.rbreset3DEngine, Me.rbGCurve, Me.rbGFromCurve, Me.rbGStartMD, Me.rbGDirection, Me.rbGDip, Me.rbGUpDown, Me.rbGCreate, Me.rbGUpdate, Me.rbGDelete})
        Me.grpRT.Controls.AddRange({Me.rbConfig, Me.rbGetBHA, Me.rbSimulator})
        Me.rbRTSettings.Controls.AddRange({Me.radRealTime, Me.radPlayback, Me.chkKeepLookAtToEnd, Me.chkShowRTSliding})
        Me.rbPlayback.Controls.AddRange({Me.PBMoveBackward, Me.PBPlay, Me.PBPause, Me.PBMoveForward, Me.rbPBStartDate, Me.cmbSpeed, Me.DateTimePicker1})
        For Each grp As FlowLayoutPanel In {Me.rbGrpCurves, Me.rbGrpTarget, Me.rbGrpLeaseHardLine, Me.rbGrpEditors, Me.rbGrpGeodetics, Me.FlowLayoutHome, Me.grpWellDisplay, Me.grpLabels, Me.grpProjections, Me.grpUncertaintyOptions, Me.grpSpecialTools, Me.grpRT, Me.rbRTSettings, Me.rbPlayback}
            grp.AutoSize = True : grp.AutoSizeMode = AutoSizeMode.GrowAndShrink : grp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            For Each c As Control In grp.Controls : c.AutoSize = True : Next
        Next
        Me.ContextMenuForGrid.Items.AddRange({Me.mnuGridManager, Me.mnuShowBHADetail, Me.AddSurvey, Me.InsertSurvey, Me.DeleteSurvey, Me.GenerateReport, Me.ResetColumns, Me.mnuSurveyGridSep})
        Me.ContextMenuSlotNode.Items.AddRange({Me.mnuSetReferenceSlot, Me.mnuPasteCopiedCurve, Me.mnuEditSlotData, Me.mnuRetrieveRealTimeCurve, Me.mnuSlotTargetsList, Me.mnuAddNewWell, Me.mnuDeleteThisSlot, Me.SepDeleteSlot})
        Me.ContextMenuForTargets.Items.AddRange({Me.mnuTarGo, Me.mnuTarFirst, Me.mnuTarSecond, Me.mnuTarDelete, Me.mnuAdjustTarget, Me.mnuTargetHide, Me.mnuTarClone, Me.mnuSetasHorzTarget, Me.mnuEditHardLeaseLine, Me.mnuAddHardLine, Me.mnuAddLeaseLine, Me.mnuEdit3DTargFont, Me.mnuTargetsList, Me.mnuProjAddHardLine, Me.mnuProjAddLeaseLine, Me.mnuStructAddHardLine, Me.mnuStructAddLeaseLine, Me.mnuOnOffCrossHair})
        Me.ContextMenuForProject.Items.AddRange({Me.mnuProCreateNewStruct, Me.mnuAddCurrentStructure, Me.mnuToggleAllStruct, Me.MoveThisProject, Me.mnuCallGeoDetics, Me.mnuEditProject, Me.mnuDeleteThisProject, Me.ToolStripSeparator1})
        Me.ContextMenuForWorkCurve.Items.AddRange({Me.mnuWorkSet, Me.mnuDeleteWorkCurve, Me.mnuAddWorkSurvey, Me.mnuWorkLithology, Me.mnuWorkCasing, Me.mnuWorkJob, Me.mnuEditWorkCurve, Me.mnuWorkTreeSurveyReport, Me.mnuClearComments, Me.mnuWorkTA, Me.mnuWorkRKB, Me.mnuWorkCurveList, Me.mnuWorkClearComments, Me.mnuSendToSlideSheet, Me.mnuWorkSaveProjection, Me.mnuWorkPaste, Me.mnuWorkAppend, Me.mnuWorkSepTD, Me.mnu2CutFromHere, Me.mnu2AddAnno, Me.mnu2CreateTargetPlane, Me.mnu2TurnOnComments, Me.mnu2AddSideTrack, Me.mnu2Hide, Me.mnu2SetColor, Me.mnuLeastDistancesFromThisPoint, Me.mnuWorkInsertSurvey, Me.mnuWorkTreeShowTD, Me.mnuWorkTreeCopy})
        Me.ContextMenuForWayPoint.Items.AddRange({Me.txtRow1, Me.txtRow2, Me.txtRow3, Me.txtRow4, Me.txtRow5, Me.txtRow6, Me.txtRow7, Me.txtRow8, Me.txtRow9, Me.mnuNormalSight, Me.mnuTVDSight, Me.mnuSightEditor, Me.mnuHideSight, Me.mnuShowCurrentSight, Me.mnuPutInCenter, Me.mnuSetAsWayPoint, Me.mnuSaveAsPermTarget})
        Me.ContextMenuForProjections.Items.AddRange({Me.tolProjSet, Me.mnuAnnoOnOff, Me.mnuDeleteAnnotation, Me.mnuAnnoEdit, Me.tolProjShowSurveyReport, Me.mnuProjMakeTargetPlane, Me.tolSetAsNewProposal})
        Me.ContextMenuForStruct.Items.AddRange({Me.mnuEditStruct, Me.mnuAddNewSlot, Me.mnuStructLithology, Me.mnuRemoveStructure, Me.OnOffAllCurvesInSlot, Me.mnuToggleAllSlots, Me.mnuOnOffAllCurves, Me.mnuOnOffAllTargets, Me.mnuStructTargetList, Me.mnuStructureManager, Me.mnuToggleLithilogy, Me.mnuShowLithology, Me.SepAddSlot, Me.SepRemoveFromProject, Me.SepStructHardLeaseLine})
        Me.ContextMenu3DProperties.Items.AddRange({Me.EllRow10, Me.EllRow11, Me.EllRow12, Me.EllRow1, Me.EllRow2, Me.EllRow3, Me.EllRow4, Me.EllRow5, Me.EllRow6, Me.mnuShowRigMesh, Me.ToolStripSeparator15, Me.EllRow7, Me.EllRow8, Me.EllRow9, Me.mnuEditCasings, Me.mnuOnOffCasings, Me.mnuDeleteCasings, Me.mnuAdd3DFormation, Me.LithologyEditorToolStripMenuItem})
        For Each it As ToolStripItem In {Me.EllRow7, Me.EllRow8, Me.EllRow9, Me.EllRow10, Me.EllRow11, Me.EllRow12, Me.mnuShowRigMesh, Me.ToolStripSeparator15} : it.Visible = False : Next    ' the layout GetEllipsoidData starts from
        Me.ContextMenuForProposalCurve.Items.AddRange({Me.mnuDeleteProposalCurve, Me.mnuAddProposalSurvey, Me.mnuEditPropCurve, Me.mnuPropTreeAutoComments, Me.mnuPropTreeSurveyReport, Me.mnuPropTA, Me.mnuProposalRKB, Me.mnuProposalCurveList, Me.mnuPropSaveProjection, Me.mnuPropPaste, Me.mnuPropAppend, Me.mnuProposalSet, Me.mnuMainExporterProp, Me.mnuImportFile_Prop, Me.mnuPropSepTP, Me.mnuPropSepTD, Me.mnuProTreeCopy, Me.mnu1CutFromHere, Me.mnu1AddAnno, Me.mnu1CreateTargetPlane, Me.mnu1TurnOnComments, Me.mnu1AddSideTrack, Me.mnu1Hide, Me.mnu1SetColor, Me.mnuPropInsertSurvey, Me.mnuProTreeShowTDrag, Me.OnOffTargetLines, Me.DeleteAllTargetLines})
        Me.ContextMenuForField.Items.AddRange({Me.mnuEmptyPaste, Me.mnuDeleteThisField, Me.mnuTreePaste})
        Me.mnuPrimary.Items.AddRange({Me.rbNewProjectWizard, Me.ToolStripSeparator9, Me.NewDatabase, Me.OpenDatabases, Me.rbBackupDB, Me.rbSaveAsNewFile, Me.MergeHawkeyeDatabases, Me.ToolStripSeparator12, Me.saveasexportproject, Me.ToolStripSeparator13, Me.ExportCurrentCurve, Me.ExportCurrentToCSV, Me.ImportSAYfile, Me.ImportTextFiles, Me.ImportCOMPASSTextFile, Me.ToolStripSeparator14, Me.rbRecentProjects, Me.rbRecentFiles, Me.ToolStripSeparator19, Me.Saveandexit})
        Me.mnuEllipsoidMode.Items.AddRange({Me.None, Me.Ellipsoid, Me.EllipsoidWireCyl, Me.WireCylinder, Me.EllipSolidCyl, Me.EllipSolidWireCyl, Me.AllSolidCylinders})
        For i As Integer = 0 To Me.mnuEllipsoidMode.Items.Count - 1 : Me.mnuEllipsoidMode.Items(i).Tag = i + 1 : Next
        Me.mnuISCWSADisplays.Items.AddRange({Me.rbISCWSASigma, Me.chkShowEllipsoid, Me.chkShow3DAxes, Me.chkLDEllipses, Me.chkShowSightPlane, Me.chkWithPedalCurves, Me.chkShowEllipsoidCompCurve, Me.chkShowNE, Me.tsLblSigma, Me.chkShowHL})
        For Each it In {Me.chkShowEllipsoid, Me.chkShow3DAxes, Me.chkLDEllipses, Me.chkShowSightPlane, Me.chkWithPedalCurves, Me.chkShowEllipsoidCompCurve, Me.chkShowNE, Me.chkShowHL} : it.CheckOnClick = True : Next
        Me.ContextMenuForTL.Items.AddRange({Me.mnuEditPropCurveTL, Me.mnuProposalSetTL, Me.mnuDeleteTL, Me.mnu1HideTL, Me.mnuCreateTarPlaneTL})
        Me.ContextMenuForRoot.Items.AddRange({Me.mnuAddNewField})
        Me.ToolStrip2.Items.AddRange({Me.toolSetAsTarget1, Me.toolSetAsTarget2, Me.toolGoToTarget, Me.toolCloneTarget})
        Me.ExportCurrentCurve.DropDownItems.AddRange({Me.LAS, Me.DIMMS, Me.MMS, Me.SAYWINSERVE})
        Me.OpenDatabases.DropDownItems.AddRange({Me.OpenHawkDB, Me.OpenWinserveDB, Me.OpenCompassDB})
        Me.saveasexportproject.Text = "Save As / Export Project" : Me.saveasexportproject.DropDownItems.AddRange({Me.SaveCurrentProject, Me.ExportoWinserve, Me.SendToServer})
        ' The remaining inputs of each page, in declaration order.
        Me.TabParameters.Controls.Add(Flow(DockStyle.Fill, Me.Label208, Me.Label198, Me.Label212, Me.Label213, Me.Label206, Me.Label210, Me.TableLayoutPanel2, Me.Panel4, Me.Panel1, Me.Panel2, Me.Label192, Me.Label184, Me.Label193, Me.Label202, Me.Label203, Me.Label197, Me.Label199, Me.Label195, Me.Label196, Me.Label200, Me.Label201, Me.Label204, Me.Label205, Me.txtMaxDist, Me.Label111, Me.txtVerPlotX, Me.Label112, Me.txtVerPlotY, Me.Label113, Me.Label114, Me.chkShowDrillHole, Me.txtTimeSpanActivity, Me.Panel20, Me.lblTargetTF, Me.Button2, Me.Button1, Me.Label115, Me.Label116, Me.radMinor_Dot, Me.radMinor_Dash, Me.radMinor_Solid, Me.Label117, Me.radGrid_Major_minor, Me.radGrid_Major, Me.radGrid_No, Me.Label118, Me.Label119, Me.radMajor_Dot, Me.radMajor_Dash, Me.radMajor_Solid, Me.Label120, Me.Label121, Me.chkTransparent, Me.Label122, Me.Label123, Me.Label124, Me.txtPlanViewX, Me.Label125, Me.txtPlanViewY, Me.Label126, Me.radWellPath, Me.Label130, Me.Label131, Me.Label132, Me.Label133, Me.Label134, Me.Label135, Me.Label136, Me.Label137, Me.Label138, Me.Label139, Me.Label140, Me.Label141, Me.Label142, Me.Label144, Me.txtCurveNorthOffset, Me.txtCurveEastOffset, Me.txtTVD, Me.txtAzm, Me.txtInc, Me.txtMD, Me.RICHGRIDERROR, Me.Label145, Me.Label146, Me.Label147, Me.Label148, Me.Label149, Me.Label150, Me.Label155, Me.Label156, Me.Label157, Me.Label158, Me.Label159, Me.Label161, Me.Label167, Me.chkShowProxPanel, Me.txtVSExaggeration, Me.lblMessageForCriticality, Me.Label168, Me.TableLayoutPanel1, Me.Label174, Me.cmbMovingStep, Me.ComboBox3, Me.radLonger2, Me.chkHoldIncOnturn2, Me.radShorter2, Me.cmbTieCurve, Me.Label172, Me.Label173, Me.btnWorkPlanBottom, Me.Panel68, Me.Label164, Me.Label163, Me.Label100, Me.pnlFormationMover, Me.Label38, Me.TextBox4, Me.TextBox1, Me.Unit_FlowRate, Me.Unit_BitRPM, Me.Unit_MotorRPM, Me.Unit_Strokes, Me.Unit_WOB, Me.picCompass, Me.picSight, Me.grpExtension, Me.pnlBitProjection, Me.chkFindKOP, Me.Unit_StringRPM, Me.Unit_DiffPress, Me.txtCurrentTime, Me.Label194, Me.Label207, Me.Label214, Me.lblIncParameter, Me.lblToolFace, Me.lblAzmParameter, Me.Label219, Me.Label215, Me.BOTDLS2, Me.BOTDLS1, Me.BOTMinDist, Me.TCLDLS2, Me.TCLDLS1, Me.TCLMinDist, Me.TOTDLS2, Me.TOTDLS1, Me.TOTMinDist, Me.BOTTangent, Me.TCLTangent, Me.TOTTangent, Me.btnCurrentReport, Me.btnBOTReport, Me.btnTCLReport, Me.btnTOTReport, Me.RICHINFO, Me.lblFieldResult, Me.lblLiveDataServer, Me.PnlNavigator, Me.panelCurPlan, Me.cmbAddProjection, Me.picWITSML, Me.picSQL, Me.picLithology, Me.picTargetPlane, Me.picPlot, Me.btnPrevious, Me.btnPlot1, Me.btnPlot2, Me.btnTVDMenu, Me.chkShowEllipses, Me.chkCurrent, Me.radDlsTfoMd2, Me.updSurveySteps, Me.SplitInPnlSetPts))
        ' The DD's drilling parameters, which the Activity list gives the set points from, on the drilling set-point page (the project wizard's
        ' Drilling SP opens it): rotate and slide, the pumps that are on, the flow and speeds they give, and when they were set.
        Dim drillingParameters As New TableLayoutPanel
        Rows(drillingParameters, {{"", "Rotate", "Slide"}, {"WOB", Me.Rotate_WOB, Me.Slide_WOB}, {"Diff. pressure", Me.Rotate_DiffPress, Me.Slide_DiffPress}, {"String RPM", Me.Rotate_StringRPM, Me.Slide_StringRPM},
            {Me.chkStroke1, Me.Rotate_Stroke1, Me.Slide_Stroke1}, {Me.chkStroke2, Me.Rotate_Stroke2, Me.Slide_Stroke2}, {Me.chkStroke3, Me.Rotate_Stroke3, Me.Slide_Stroke3}, {Me.chkSameStroke, Me.btnPumps, Nothing},
            {"Flow rate", Me.Rotate_Calc_FlowRate, Me.Slide_Calc_FlowRate}, {"Motor RPM", Me.Rotate_Calc_MotorRPM, Me.Slide_Calc_MotorRPM}, {"Bit RPM", Me.Rotate_Calc_BitRPM, Me.Slide_Calc_BitRPM},
            {"Set at", Me.txtSettingTime, Nothing}, {Me.btnReset, Me.btnAccept, Nothing}})
        Me.tabDrillingSetPts1.Controls.Add(Flow(DockStyle.Fill, drillingParameters))
        Me.tabDrillerSP.Controls.Add(Flow(DockStyle.Fill, Me.txtActivity2, Me.txtDate2, Me.txtTime2, Me.TableLayoutPanel24, Me.txtDDComment))
        ' The readouts, each value with its unit, beside the gauges' dial, which takes the room left to it.
        Rows(Me.LayoutReadings, {{Me.txtHoleDepth2, Me.lblHoleDepthUnit}, {Me.txtBitDepth2, Me.lblBitDepthUnit}, {Me.txtInc2, Me.lblIncUnit}, {Me.txtAzm2, Me.lblAzmUnit}, {Me.txtToolFace2, Me.lblToolFaceUnit}, {Me.txtFlowRate2, Me.lblFlowRateUnit},
            {Me.txtPipePress2, Me.lblPipePressUnit}, {Me.txtBottomPress, Me.lblOffBottomPressUnit}, {Me.txtDeltaPess2, Me.lblDeltaPressUnit}, {Me.txtHookLoad2, Me.lblHookLoadUnit}, {Me.txtWOB2, Me.lblWOBUnit},
            {Me.txtRPM2, Me.lblRPMUnit}, {Me.txtROP2, Me.lblROPUnit}, {Me.txtTorque2, Me.lblTorqueUnit}, {Me.txtGamma2, Me.lblGammaUnit}})
        Me.TableLayoutReadings.Size = New Size(220, 356) : Me.TableLayoutReadings.Controls.Add(Me.LayoutReadings, 0, 0)
        Dim readouts As FlowLayoutPanel = Flow(DockStyle.Left, Me.TableLayoutReadings, Me.CheckBox6, Me.CheckBox7, Me.CheckBox8, Me.ROP, Me.GroupBox3, Me.AZM, Me.lblIntervalUnit, Me.Gamma, Me.GTF, Me.RPM)
        readouts.AutoSize = False : readouts.Width = 250 : readouts.FlowDirection = FlowDirection.TopDown : readouts.WrapContents = False : Me.tabGauges.Controls.Add(readouts)
        Me.TabSetPoints.Controls.Add(Flow(DockStyle.Fill, Me.lblBlockHeightUnit, Me.txtBlockHeight, Me.LayoutDDSetPoints, Me.TableLayoutPanel18, Me.txtDistToNextDD, Me.txtHoleDepthDD, Me.btnAcceptNextSP, Me.lblMotorYield, Me.txtMYInput, Me.txtWRInput, Me.txtBRInput, Me.btnDDApply, Me.txtMYCur, Me.txtBRCur, Me.txtWRCur, Me.btnAcceptCurSP, Me.chkPump3SP, Me.chkPump2SP, Me.chkPump1SP, Me.txtSPM3Input, Me.txtSPM3Cur, Me.txtSPM2Input, Me.txtSPM2Cur, Me.txtSPM1Input, Me.txtDiffPressInput, Me.txtRPMInput, Me.txtSPM1Cur, Me.txtRPMCur, Me.txtWOBInput, Me.txtDiffPressCur, Me.txtWOBCur, Me.txtWOBNextInput, Me.txtDiffPressNextInput, Me.txtWOBNextNAV, Me.txtRPMNextInput, Me.txtSPM3NextInput, Me.txtDiffPressNextNAV, Me.txtSPM1NextInput, Me.txtSPM3NextNAV, Me.txtRPMNextNAV, Me.txtSPM2NextInput, Me.txtSPM2NextNAV, Me.txtSPM1NextNAV, Me.cmbActNextInput, Me.cmbActNextNAV, Me.txtOffBotTFNextNAV, Me.txtOffBotTFNextInput, Me.txtTargetTFNextNAV, Me.txtStartMDNextInput, Me.txtTargetTFNextInput, Me.txtEndMDNextInput, Me.txtStartMDNextNAV, Me.txtEndMDNextNAV, Me.txtOffBotTFInput, Me.txtEndMDInput, Me.txtTargetTFInput, Me.txtStartMDCur, Me.txtEndMDCur, Me.cmbActInput, Me.txtOffBotTFCur, Me.cmbActCur, Me.txtTargetTFCur, Me.txtSuggestSurveyDD, Me.chkAutoApproveCur, Me.butShowDDComments, Me.rtbDDComment))
        ' The DD's set points in labelled rows on LayoutDDSetPoints: the current and next ones the live loop offers (NAV)
        ' and those the DD enters and accepts, the pumps each with its box, then the motor yield and the rates to apply.
        Dim spRows(,) As Object = {{"", "Current (NAV)", "Current (DD)", "Next (NAV)", "Next (DD)"},
            {"Activity", Me.cmbActCur, Me.cmbActInput, Me.cmbActNextNAV, Me.cmbActNextInput},
            {"Start MD", Me.txtStartMDCur, Nothing, Me.txtStartMDNextNAV, Me.txtStartMDNextInput},
            {"End MD", Me.txtEndMDCur, Me.txtEndMDInput, Me.txtEndMDNextNAV, Me.txtEndMDNextInput},
            {"Target TF", Me.txtTargetTFCur, Me.txtTargetTFInput, Me.txtTargetTFNextNAV, Me.txtTargetTFNextInput},
            {"Off-bottom TF", Me.txtOffBotTFCur, Me.txtOffBotTFInput, Me.txtOffBotTFNextNAV, Me.txtOffBotTFNextInput},
            {"WOB", Me.txtWOBCur, Me.txtWOBInput, Me.txtWOBNextNAV, Me.txtWOBNextInput},
            {"Diff. pressure", Me.txtDiffPressCur, Me.txtDiffPressInput, Me.txtDiffPressNextNAV, Me.txtDiffPressNextInput},
            {"String RPM", Me.txtRPMCur, Me.txtRPMInput, Me.txtRPMNextNAV, Me.txtRPMNextInput},
            {Me.chkPump1SP, Me.txtSPM1Cur, Me.txtSPM1Input, Me.txtSPM1NextNAV, Me.txtSPM1NextInput},
            {Me.chkPump2SP, Me.txtSPM2Cur, Me.txtSPM2Input, Me.txtSPM2NextNAV, Me.txtSPM2NextInput},
            {Me.chkPump3SP, Me.txtSPM3Cur, Me.txtSPM3Input, Me.txtSPM3NextNAV, Me.txtSPM3NextInput},
            {Nothing, Nothing, Me.btnAcceptCurSP, Nothing, Me.btnAcceptNextSP},
            {Me.lblMotorYield, Me.txtMYCur, Me.txtMYInput, Me.btnDDApply, Nothing},
            {"Build rate", Me.txtBRCur, Me.txtBRInput, "Hole depth", Me.txtHoleDepthDD},
            {"Walk rate", Me.txtWRCur, Me.txtWRInput, "To next", Me.txtDistToNextDD},
            {"Block height", Me.txtBlockHeight, Me.lblBlockHeightUnit, "To survey", Me.txtSuggestSurveyDD}}
        Me.lblMotorYield.Text = "Mot. Yield"
        Rows(Me.LayoutDDSetPoints, spRows)
        ' Under the DD's set points, the set point the driller was sent and his acknowledgement, in labelled rows on TableLayoutPanel18.
        Rows(Me.TableLayoutPanel18, {{"Driller", Me.txtDrillerACK, Nothing, Nothing}, {"Activity", Me.txtActDriller, "WOB", Me.txtWOBDriller}, {"Start MD", Me.txtStartMDDriller, "Diff. pressure", Me.txtDiffPressDriller},
            {"End MD", Me.txtEndMDDriller, "String RPM", Me.txtRPMDriller}, {"Target TF", Me.txtTargetTFDriller, "SPM 1", Me.txtSPM1Driller},
            {"Off-bottom TF", Me.txtOffBotTFDriller, "SPM 2", Me.txtSPM2Driller}, {Nothing, Nothing, "SPM 3", Me.txtSPM3Driller}})
        ' The driller's page: the current and next set points he receives from the DD in labelled rows on TableLayoutPanel24, his buttons below them.
        Rows(Me.TableLayoutPanel24, {{"", "Current", "Next"}, {"Activity", Me.DCurActivity, Me.DNextActivity}, {"Start MD", Me.DCurStartMD, Me.DNextStartMD},
            {"End MD", Me.DCurEndMD, Me.DNextEndMD}, {"Target TF", Me.DCurTargetTF, Me.DNextTargetTF}, {"Off-bottom TF", Me.DCurOffBotTF, Me.DNextOFfBOtTF},
            {"WOB", Me.DCurWOB, Me.DNextWOB}, {"Diff. pressure", Me.DCurDiffPress, Me.DNextDiffPress}, {"String RPM", Me.DCurStringRPM, Me.DNextStringRPM},
            {"SPM 1", Me.DCurPump1, Me.DNextPump1}, {"SPM 2", Me.DCurPump2, Me.DNextPump2}, {"SPM 3", Me.DCurPump3, Me.DNextPump3}, {"TF efficiency", Me.DCurTFEfficiency, Nothing},
            {"Hole depth", Me.txtHoleDepthDriller, Nothing}, {"To next", Me.txtDistToNextDriller, Nothing}, {"To survey", Me.txtSuggestSurveyDriller, Nothing},
            {"Received", Me.TimeReceivedFromDD, Nothing}, {Me.btnDrillerViewBottom, Me.btnDrillerConfirm, Nothing}})
        ' Control and the active plan at the foot of the DD's set-point page.
        Me.TabSetPoints.Controls.Add(Flow(DockStyle.Bottom, Me.btnTakeControl, Me.btnActivePlan, Me.txtActivePlanDLS, Me.btnAPCreate, Me.txtNavPreHold, Me.txtNavTangent, Me.txtTarg1LeftRight, Me.BUTT1UP, Me.BUTT1LEFT, Me.BUTT1CENT, Me.BUTT1RIGHT, Me.BUTT1DOWN, Me.targ1INC, Me.butResetINC, Me.BUTLESSINC, Me.BUTMOREINC, Me.BUTLESSAZM, Me.Targ1AZM, Me.BUTMOREAZM, Me.butResetAZM, Me.txtTarg1UpDown, Me.txtMDonPlan, Me.btnAPSave, Me.chkActivePlanFromLastSurvey, Me.btnAPUndo, Me.btnSendDrillCurve))
        ' The active plan's boxes have no labels: each names itself in its tool tip, as the projection groups' inputs do.
        Me.ToolTip1.SetToolTip(Me.txtActivePlanDLS, "DLS") : Me.ToolTip1.SetToolTip(Me.txtNavPreHold, "Pre-hold") : Me.ToolTip1.SetToolTip(Me.txtNavTangent, "Tangent") : Me.ToolTip1.SetToolTip(Me.txtTarg1LeftRight, "Target 1 left/right")
        Me.ToolTip1.SetToolTip(Me.txtTarg1UpDown, "Target 1 up/down") : Me.ToolTip1.SetToolTip(Me.targ1INC, "Target 1 INC") : Me.ToolTip1.SetToolTip(Me.Targ1AZM, "Target 1 AZM") : Me.ToolTip1.SetToolTip(Me.txtMDonPlan, "MD on plan")
        Me.TabCurves.Controls.Add(Flow(DockStyle.Fill, Me.updVSPAngle, Me.butShowLayoutArrows, Me.LayoutArrows, Me.radProjection, Me.txtGoTVD, Me.txtGoMD, Me.radOtherCurve, Me.chkFromLastSurvey, Me.txtCurveVSDir, Me.cmbWellTrans))
        ' NAV's tools on the 3-D view, which NAV keeps: the view's options and the target frames on the slide panel, the
        ' grid's curves, the virtual curve and BHA hydraulics on the NAV panel (the active plan is on the DD's set-point page).
        Me.pnlShowSlideTFO.Controls.Add(Flow(DockStyle.Fill, Me.chkShowSlides3d, Me.chkShowCompass3d, Me.chkShowGauges3d, Me.lblGradChannel, Me.cmbGradientChannel, Me.chkFloatFrame, Me.chkStaticFrame, Me.chkUseHighSideForFrame))
        For Each chk In {Me.chkFloatFrame, Me.chkStaticFrame, Me.chkUseHighSideForFrame} : chk.Visible = False : Next    ' shown by the NAV start (OnOffTaretFrameControls)
        Me.tblLayout_RS_TF.Controls.Add(Me.txtRS_TF_VC) : Me.tblLayout_RS_TF.AutoSize = True
        AddHandler Me.btnSendDrillCurve.Click, Sub() SaveDataToNavDrillCurve()    ' the drill curve to the server, as Send To Viewers sends the active plan
        Me.pnlBot3DForNAV.Controls.Add(Flow(DockStyle.Fill, Me.radWorkCurve, Me.radProposalCurve, Me.radVirtualCurve, Me.radBackboneCurve, Me.radDrillCurve, Me.btnReloadVC, Me.btnRefreshVC, Me.btnLoadNotUsedSurveys, Me.bntSaveVCBCDDCurves, Me.chkRotarySteerable, Me.tblLayout_RS_TF, Me.btnHydraulics))
        ' The two panels' room, the NAV panel's foot on the page's; their buttons and boxes, and the buttons of the DD's set-point page, as wide as their captions.
        Me.pnlShowSlideTFO.Bounds = New Rectangle(Me.pnlCurveMenu.Right, 0, 320, 100) : Me.pnlBot3DForNAV.Bounds = New Rectangle(0, Me.TabPage3D.ClientSize.Height - 175, 320, 175)
        For Each pnl In {Me.pnlShowSlideTFO, Me.pnlBot3DForNAV, Me.TabSetPoints}
            For Each c In pnl.Controls.Cast(Of Control).SelectMany(Function(f) f.Controls.OfType(Of ButtonBase)) : c.AutoSize = True : Next
        Next
        Me.TabMY.Controls.Add(Flow(DockStyle.Top, Me.btnReloadGridMY, Me.btnReCalculateMY, Me.btnLoadNewSurveyData, Me.btnOpenCSVFile, Me.btnDeleteRow))
        Me.tabNAVManager.Controls.Add(Flow(DockStyle.Top, Me.Panel14, Me.Panel13, Me.txtMessagesList2, Me.Panel5))
        ' Panel5 holds the manager's message row, whose fonts follow its size (Panel5_Resize).
        For Each lbl In {Me.Label60, Me.Label98, Me.Label169, Me.Label176} : lbl.AutoSize = True : Next
        Rows(Me.TableLayoutPanel42, {{Me.txtMessage2, Me.Label60, Me.btnSendMessage2, Me.Label98, Me.cmbMessageSince2, Me.Label169, Me.cmbMessageType2, Me.Label176, Me.cmbReceiver2, Me.btnAddMessage}})
        Me.Panel5.AutoSize = True : Me.Panel5.Controls.Add(Me.TableLayoutPanel42)
        ' Tags and items that the dispatchers and the message, speed and criticality lists read.
        Me.OpenHawkDB.Tag = 1 : Me.OpenWinserveDB.Tag = 2 : Me.OpenCompassDB.Tag = 3
        Me.LAS.Tag = "LAS" : Me.DIMMS.Tag = "DIMMS" : Me.MMS.Tag = "MMS" : Me.SAYWINSERVE.Tag = "SAYWINSERVE" : Me.ImportTextFiles.Tag = "ImportTextFiles"
        Me.GoogleEarth.Tag = "Google Earth" : Me.ScratchPad.Tag = "Scratch Pad" : Me.Interpolation.Tag = "Interpolation" : Me.PresentationPlot.Tag = "Presentation Plot" : Me.StructureMgr.Tag = "Structure Manager" : Me.TorqueandDrag.Tag = "TorqueAndDrag" : Me.CommandLine.Tag = "EnableCommand"
        Me.RecalculateModel.Tag = "ISCWSA" : Me.IPM.Tag = "IPM" : Me.rbCalcProximity.Tag = "CalculateProximity"
        Me.updMajorThickness.Tag = "major" : Me.updMinorThickness.Tag = "minor" : Me.btnMajorColor.Tag = "major" : Me.btnMinorColor.Tag = "minor" : Me.updAngle.Tag = "angle" : Me.updAlpha.Tag = "alpha"
        Me.rbFontName.Tag = "2daxesfontname" : Me.btn3DAxisFont.Tag = "3daxesfontname" : Me.btnInfoFont.Tag = "3dinfofontname" : Me.btnTargetFont.Tag = "3dtargetfontname"
        For Each cb In {Me.rbFontName, Me.btn3DAxisFont, Me.btnInfoFont, Me.btnTargetFont}
            cb.Items.AddRange(FontFamily.Families.Select(Function(ff) ff.Name).ToArray)
        Next
        Me.updFontSize.Tag = "2daxesfontsize" : Me.up3DFontSize.Tag = "3daxesfontsize" : Me.updownInfoSize.Tag = "3dinfofontsize" : Me.updownTargetSize.Tag = "3dtargetfontsize"
        Me.btn2DAxesColor.Tag = "2daxesfontcolor" : Me.btn3DFontColor.Tag = "3daxesfontcolor" : Me.btnInfoColor.Tag = "3dinfofontcolor" : Me.btnTextColor.Tag = "3dinfoshadowcolor" : Me.btn3Dtargetcolor.Tag = "3dtargetfontcolor"
        Me.btnSolidColor.Tag = "solidcolor" : Me.btnGraColor1.Tag = "gracolor1" : Me.btnGraColor2.Tag = "gracolor2" : Me.btnGraColor3.Tag = "gracolor3"
        Me.btnFloorColor.Tag = "floorcolor" : Me.btnEWColor.Tag = "ewcolor" : Me.btnNSColor.Tag = "nscolor" : Me.btnBackColor.Tag = "background"
        For Each b In {Me.btn3Dtargetcolor, Me.btnInfoColor, Me.btnTextColor, Me.btn3DFontColor, Me.btnFloorColor, Me.btnEWColor, Me.btnNSColor, Me.btnBackColor, Me.btn2DAxesColor, Me.btnMajorColor, Me.btnMinorColor, Me.btnSolidColor, Me.btnGraColor1, Me.btnGraColor2, Me.btnGraColor3}    ' each colour button's caption black or white, as its colour lets it be read
            AddHandler b.BackColorChanged, Sub() b.ForeColor = If(b.BackColor.R * 299 + b.BackColor.G * 587 + b.BackColor.B * 114 < 128000, Color.White, Color.Black)
        Next
        For Each cb In {Me.cmbMessageSince, Me.cmbMessageSince2}
            cb.Items.AddRange({"the beginning of job", "1 day", "2 days", "3 days", "4 days", "5 days", "6 days", "1 week", "2 weeks", "3 weeks", "4 weeks", "1 month", "2 months"})
        Next
        For Each cb In {Me.cmbMessageType, Me.cmbMessageType2}
            cb.Items.AddRange({"Message", "Chat", "Remark"})
        Next
        Me.cmbCriticality.Items.AddRange({"1", "2", "3", "4", "5"})
        Me.cmbSpeed.Items.AddRange({"1 sec", "10 sec", "30 sec", "1 min", "5 min", "10 min", "30 min", "1 hour", "2 hour", "6 hour", "12 hour", "1 day"})
        For Each cb In {Me.cmbActInput, Me.cmbActNextInput}
            cb.Items.AddRange({"Rotate", "Slide"})
        Next
        NameCaptions(Me)
        For Each cms In {Me.ContextMenuForGrid, Me.ContextMenuForProject, Me.ContextMenuForProposalCurve, Me.ContextMenuForTL, Me.ContextMenuForWayPoint, Me.ContextMenu3DProperties, Me.ContextMenuGridFunctions, Me.ContextMenuForTargets, Me.mnuPrimary, Me.mnuEllipsoidMode, Me.mnuISCWSADisplays, Me.ContextMenuSlotNode, Me.ContextMenuForWorkCurve, Me.ContextMenuForStruct, Me.ContextMenuForField, Me.ContextMenuForProjections, Me.ContextMenuForRoot}
            NameCaptions(cms.Items)
        Next
        For Each it As ToolStripMenuItem In {Me.mnuPasteSD1, Me.mnuPasteList, Me.mnuCreateCurveFromList, Me.mnuAddNewCurveInNewSlot, Me.mnuCreateCP1, Me.mnuPasteCP1}
            it.Text = Caption(it.Name)
        Next
        Me.ResumeLayout(False)
        ' The projection inputs carry their dispatch names in Tag.
        Me.chkAlignExtensionNextTarget2.Tag = "chkAlignExtensionNextTarget" : AddHandler Me.chkAlignExtensionNextTarget2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkAlignSameDLS.Tag = "chkAlignSameDLS" : AddHandler Me.chkAlignSameDLS.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkAlignedAutoCalc2.Tag = "chkAlignedAutoCalc" : AddHandler Me.chkAlignedAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkBOTAutoCalc2.Tag = "chkBOTAutoCalc" : AddHandler Me.chkBOTAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkBOTToWayPoint2.Tag = "chkBOTToWayPoint" : AddHandler Me.chkBOTToWayPoint2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkBitAutoCalc2.Tag = "chkBitAutoCalc" : AddHandler Me.chkBitAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkHoldIncOnturn2.Tag = "chkHoldIncOnTurn" : AddHandler Me.chkHoldIncOnturn2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkHorizontalAutoCalc2.Tag = "chkHorizontalAutoCalc" : AddHandler Me.chkHorizontalAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkMDAutoCalc2.Tag = "chkMDAutoCalc" : AddHandler Me.chkMDAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkQuijaAutoCalc2.Tag = "chkQuijaAutoCalc" : AddHandler Me.chkQuijaAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkSlantAutoCalc2.Tag = "chkSlantAutoCalc" : AddHandler Me.chkSlantAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkTLAutoCalc.Tag = "chkTLAutoCalc" : AddHandler Me.chkTLAutoCalc.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkTLToWayPoint.Tag = "chkTLToWayPoint" : AddHandler Me.chkTLToWayPoint.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.chkTVDAutoCalc2.Tag = "chkTVDAutoCalc" : AddHandler Me.chkTVDAutoCalc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.radHorStrikeInc2.Tag = "radHorStrikeInc" : AddHandler Me.radHorStrikeInc2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.radSlantDLS2.Tag = "radSlantDLS" : AddHandler Me.radSlantDLS2.CheckedChanged, AddressOf chkProjections_CheckedChanged
        Me.tbtAddedMD2.Tag = "tbtAddedMD" : AddHandler Me.tbtAddedMD2.Leave, AddressOf Textboxes_Leave
        Me.tbtAddedTVD2.Tag = "tbtAddedTVD" : AddHandler Me.tbtAddedTVD2.Leave, AddressOf Textboxes_Leave
        Me.tbtAlignAzm2.Tag = "tbtAlignAZM" : AddHandler Me.tbtAlignAzm2.Leave, AddressOf Textboxes_Leave
        Me.tbtAlignExtensionAfter2.Tag = "tbtAlignExtensionAfter" : AddHandler Me.tbtAlignExtensionAfter2.Leave, AddressOf Textboxes_Leave
        Me.tbtAlignExtensionBefore2.Tag = "tbtAlignExtensionBefore" : AddHandler Me.tbtAlignExtensionBefore2.Leave, AddressOf Textboxes_Leave
        Me.tbtBitDLS2.Tag = "tbtBitDLS" : AddHandler Me.tbtBitDLS2.Leave, AddressOf Textboxes_Leave
        Me.tbtBitExtDLS2.Tag = "tbtBitExtDLS" : AddHandler Me.tbtBitExtDLS2.Leave, AddressOf Textboxes_Leave
        Me.tbtBitTFO2.Tag = "tbtBitTFO" : AddHandler Me.tbtBitTFO2.Leave, AddressOf Textboxes_Leave
        Me.tbtBitToSensor2.Tag = "tbtBitToSensor" : AddHandler Me.tbtBitToSensor2.Leave, AddressOf Textboxes_Leave
        Me.tbtHorExtension2.Tag = "tbtHorExtension" : AddHandler Me.tbtHorExtension2.Leave, AddressOf Textboxes_Leave
        Me.tbtHorStrikeDir2.Tag = "tbtHorStrikeDir" : AddHandler Me.tbtHorStrikeDir2.Leave, AddressOf Textboxes_Leave
        Me.tbtHorStrikeInc2.Tag = "tbtHorStrikeInc" : AddHandler Me.tbtHorStrikeInc2.Leave, AddressOf Textboxes_Leave
        Me.tbtQ1AZM2.Tag = "tbtQ1AZM" : AddHandler Me.tbtQ1AZM2.Leave, AddressOf Textboxes_Leave
        Me.tbtQ1DLS2.Tag = "tbtQ1DLS" : AddHandler Me.tbtQ1DLS2.Leave, AddressOf Textboxes_Leave
        Me.tbtQ1INC2.Tag = "tbtQ1INC" : AddHandler Me.tbtQ1INC2.Leave, AddressOf Textboxes_Leave
        Me.tbtQ1TFO2.Tag = "tbtQ1TFO" : AddHandler Me.tbtQ1TFO2.Leave, AddressOf Textboxes_Leave
        Me.tbtQ1TVD2.Tag = "tbtQ1TVD" : AddHandler Me.tbtQ1TVD2.Leave, AddressOf Textboxes_Leave
        Me.tbtSlantAngle2.Tag = "tbtSlantAngle" : AddHandler Me.tbtSlantAngle2.Leave, AddressOf Textboxes_Leave
        Me.tbtSlantDLS2.Tag = "tbtSlantDLS" : AddHandler Me.tbtSlantDLS2.Leave, AddressOf Textboxes_Leave
        Me.tbtTLDLS1.Tag = "tbtTLDLS1" : AddHandler Me.tbtTLDLS1.Leave, AddressOf Textboxes_Leave
        Me.tbtTLDLS2.Tag = "tbtTLDLS2" : AddHandler Me.tbtTLDLS2.Leave, AddressOf Textboxes_Leave
        Me.tbtTotalMD2.Tag = "tbtTotalMD" : AddHandler Me.tbtTotalMD2.Leave, AddressOf Textboxes_Leave
        Me.tbtTotalTVD2.Tag = "tbtTotalTVD" : AddHandler Me.tbtTotalTVD2.Leave, AddressOf Textboxes_Leave
        Me.txtBOTTangent.Tag = "txtBOTTangent" : AddHandler Me.txtBOTTangent.Leave, AddressOf Textboxes_Leave
        Me.txtRKBValue.Tag = "txtRKBValue" : AddHandler Me.txtRKBValue.Leave, AddressOf Textboxes_Leave
        ' Handlers that the pieces name without a Handles clause.
        For Each ch In {Me.TChartVSP, Me.TChartTopView}
            AddHandler ch.BeforeDrawAxes, AddressOf TChart_BeforeDrawAxes
            AddHandler ch.ClickAxis, AddressOf TCharts_ClickObjects
            AddHandler ch.MouseLeave, AddressOf TCharts_MouseLeave
            AddHandler ch.MouseMove, AddressOf TCharts_MouseMove
            AddHandler ch.MouseUp, AddressOf TCharts_MouseUp
            AddHandler ch.MouseHover, AddressOf TCharts_MouseHover
            AddHandler ch.MouseWheel, AddressOf TCharts_MouseWheel
        Next
        AddHandler Me.TChartVSP.BeforeDraw, AddressOf TChartVSP_BeforeDraw
        AddHandler Me.TChartTopView.BeforeDraw, AddressOf TChartTopView_BeforeDraw
        AddHandler Me.TChartVSP.BeforeDrawSeries, AddressOf TChartVSP_BeforeDrawSeries
        AddHandler Me.TChartTopView.BeforeDrawSeries, AddressOf TChartTopView_BeforeDrawSeries
        AddHandler Me.TChartVSP.AfterDraw, AddressOf TChartVSP_AfterDraw
        AddHandler Me.TChartTopView.AfterDraw, AddressOf TChartTopView_AfterDraw
        AddHandler Me.TChartProximity.AfterDraw, AddressOf TChartProximity_AfterDraw
        AddHandler Me.TChartVSP.Scroll, AddressOf TChartVSP_Scroll
        AddHandler Me.TChartVSP.UndoneZoom, AddressOf TChartVSP_UndoneZoom
        AddHandler Me.TChartTopView.UndoneZoom, AddressOf TChartTopView_UndoneZoom
        AddHandler Me.TChartVSP.ChartPrint, AddressOf TChartVSP_ChartPrint
        AddHandler Me.mnuProposalSet.Click, AddressOf ItemContextMenuProposalCurve_Click
        AddHandler Me.mnuProposalSetTL.Click, AddressOf ItemContextMenuProposalCurve_Click
        AddHandler Me.SixthContainer.Panel1.SizeChanged, AddressOf SixthContainer_Panel1_SizeChanged
        AddHandler Me.cellDataRow2dbl3.ValidationError, AddressOf cellDataRow2dbl3_ValidationError
        AddHandler Me.SmartTreeView1.DragDrop, AddressOf Containers_DragDrop
        AddHandler Me.Picture0.MouseWheel, AddressOf Form3D_MouseWheel
        AddHandler Me.GridWellData.MouseWheel, AddressOf Form3D_MouseWheel
        AddHandler Me.Picture0.Resize, AddressOf Picture0_SizeChanged
        AddHandler Me.EDITTARGETGROUP.MouseHover, AddressOf BittoSensorGroup_MouseHover
        For Each it In {Me.mnuEmptyPaste, Me.mnuWorkPaste, Me.mnuPropPaste, Me.mnuWorkAppend, Me.mnuPropAppend}
            AddHandler it.Click, AddressOf ItemCurves_Click
        Next
        For Each btn In {Me.rbMDProjection, Me.TVD, Me.Nudge, Me.Slant, Me.Aligned, Me.Horizontal, Me.BOT, Me.rbAppend, Me.btnFieldMode}
            AddHandler btn.Click, AddressOf ProjectionTools_Click
        Next
        For Each it In {Me.mnuToggleLithilogy, Me.mnuShowLithology}
            AddHandler it.Click, Sub() ToggleShowLithologies()    ' as Show Lithologies on the ribbon, whose state they show
        Next
        AddHandler Me.mnuProTreeCopy.Click, AddressOf mnuPro3DCopy_Click
        AddHandler Me.mnuWorkTreeCopy.Click, AddressOf mnuPro3DCopy_Click
        AddHandler Me.mnuPasteList.Click, AddressOf mnuPasteList_Click
        AddHandler Me.mnuAddNewCurveInNewSlot.Click, AddressOf mnuAddNewCurveInNewSlot_Click
        AddHandler Me.mnuCreateCurveFromList.Click, AddressOf mnuCreateCurveFromList_Click
        AddHandler Me.cmbAddProjection.SelectedIndexChanged, AddressOf cmbAddProjection_SelectedIndexChanged
        AddHandler Me.chkShowProxPanel.CheckedChanged, AddressOf chkShowProxPanel_CheckedChanged
        AddHandler Me.SixthContainer.SplitterMoved, AddressOf SixthContainer_SplitterMoved
        AddHandler Me.TChartTopView.Invalidated, AddressOf TChartTopView_Invalidated
        AddHandler Me.TChartTopView.Paint, AddressOf TChartTopView_Paint
        AddHandler Me.TChartVSP.MouseDown, AddressOf TChartVSP_MouseDown
        AddHandler Me.picProximity.Paint, AddressOf picProximity_Paint
        AddHandler Me.grdSeperationFactor.MouseLeave, AddressOf grdSeperationFactor_MouseLeave
        AddHandler Me.grdSeperationFactor.CellClick, AddressOf grdSeperationFactor_CellClick
        AddHandler Me.cmbReferencedCurve.SelectedIndexChanged, AddressOf cmbReferencedCurve_SelectedIndexChanged
        AddHandler Me.cmbRefCurveForSepFactor.SelectedIndexChanged, AddressOf cmbRefCurveForSepFactor_SelectedIndexChanged
        AddHandler Me.txtMaxDist.LostFocus, AddressOf txtMaxDist_LostFocus
        AddHandler Me.mnuNormalSight.Click, AddressOf mnuNormalSight_Click
        AddHandler Me.mnuSaveAsPermTarget.Click, AddressOf mnuSaveAsPermTarget_Click
        AddHandler Me.mnuSetAsWayPoint.Click, AddressOf mnuSetAsWayPoint_Click
        AddHandler Me.mnuPutInCenter.Click, AddressOf mnuPutInCenter_Click
        AddHandler Me.BittoSensorGroup.MouseHover, AddressOf BittoSensorGroup_MouseHover
        AddHandler Me.tbtBitDLS2.Click, AddressOf tbtBitDLS2_Click
        AddHandler Me.tbtBitToSensor2.KeyPress, AddressOf tbtBitToSensor2_KeyPress
        AddHandler Me.GridControl1.KeyDown, AddressOf GridControl1_KeyDown
        AddHandler Me.radDlsTfoMd2.CheckedChanged, AddressOf radDlsTfoMd2_CheckedChanged
        AddHandler Me.tbtTargetName.LostFocus, AddressOf tbtTargetName_LostFocus
        AddHandler Me.tbtTargetName.Validated, AddressOf tbtTargetName_Validated
        AddHandler Me.tbtTargetName.Validating, AddressOf tbtTargetName_Validating
        AddHandler Me.ComboBox1.Click, AddressOf ComboBox1_Click
        AddHandler Me.ComboBox1.TextChanged, AddressOf ComboBox1_TextChanged
        AddHandler Me.cmbSlotTargets.Click, AddressOf cmbSlotTargets_Click
        AddHandler Me.cmbSlotTargets.TextChanged, AddressOf cmbSlotTargets_TextChanged
        AddHandler Me.mnuStructureManager.Click, AddressOf mnuStructureManager_Click
        AddHandler Me.Timer1.Tick, AddressOf Timer1_Tick
        AddHandler Me.Timer3.Tick, AddressOf Timer3_Tick
        AddHandler Me.cmbWellList.SelectedIndexChanged, AddressOf cmbWellList_SelectedIndexChanged
        AddHandler Me.txtBottomPress.LostFocus, AddressOf txtBottomPress_LostFocus
        AddHandler Me.Timer12.Tick, AddressOf Timer12_Tick
        AddHandler Me.Timer17.Tick, AddressOf Timer17_Tick
        AddHandler Me.txtBitDepth2.Click, AddressOf txtBitDepth2_Click
        AddHandler Me.txtHoleDepth2.Click, AddressOf txtHoleDepth2_Click
        AddHandler Me.Timer13.Tick, AddressOf Timer13_Tick
        AddHandler Me.InsertionRow1.EndingEdit, AddressOf InsertionRow1_EndingEdit1
        AddHandler Me.InsertionRow1.RowInserted, AddressOf InsertionRow1_RowInserted1
        AddHandler Me.BittoSensor.Click, AddressOf BittoSensor_Click
        AddHandler Me.Multinudge.Click, AddressOf Multinudge_Click
        AddHandler Me.Timer16.Tick, AddressOf Timer16_Tick
        AddHandler Me.ComboBox3.SelectedValueChanged, AddressOf ComboBox3_SelectedValueChanged
        AddHandler Me.radName.CheckedChanged, AddressOf radName_CheckedChanged
        AddHandler Me.txtCurveVSDir.LostFocus, AddressOf txtCurveVSDir_LostFocus
        AddHandler Me.cmbMessageType.SelectedIndexChanged, AddressOf cmbMessageType_SelectedIndexChanged
        AddHandler Me.cmbMessageSince.SelectedIndexChanged, AddressOf cmbMessageSince_SelectedIndexChanged
        AddHandler Me.chkShowEllipses.CheckedChanged, AddressOf chkShowEllipses_CheckedChanged
        AddHandler Me.updSurveySteps.ValueChanged, AddressOf updSurveySteps_ValueChanged
        AddHandler Me.cmbWellTrans.SelectedIndexChanged, AddressOf cmbWellTrans_SelectedIndexChanged
        AddHandler Me.mnuDeleteTL.Click, AddressOf mnuDeleteTL_Click
        AddHandler Me.btnCurrentReport.Click, AddressOf btnCurrentReport_Click
        AddHandler Me.c1Ribbon1.Selecting, AddressOf c1Ribbon1_Selecting
        AddHandler Me.txtMessage.TextChanged, AddressOf txtMessage_TextChanged
        AddHandler Me.Timer5.Tick, AddressOf Timer5_Tick
        AddHandler Me.Timer6.Tick, AddressOf Timer6_Tick
        AddHandler Me.Timer8.Tick, AddressOf Timer8_Tick
        AddHandler Me.Timer9.Tick, AddressOf Timer9_Tick
        AddHandler Me.cmbCriticality.SelectedIndexChanged, AddressOf cmbCriticality_SelectedIndexChanged
        AddHandler Me.mnuShowRigMesh.Click, AddressOf mnuShowRigMesh_Click
        AddHandler Me.rbWorkSight.CheckedChanged, AddressOf rbWorkSight_CheckedChanged
        AddHandler Me.picCompass.Paint, AddressOf picCompass_Paint
        AddHandler Me.picSight.Paint, AddressOf picSight_Paint
        AddHandler Me.mnuGridManager.Click, AddressOf mnuGrid_Click
        AddHandler Me.mnuEditSlotData.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuSlotTargetsList.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuSetReferenceSlot.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuAddNewWell.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuRetrieveRealTimeCurve.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuDeleteThisSlot.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuPasteCopiedCurve.Click, AddressOf ItemContextMenuForSlotNode_Click
        AddHandler Me.mnuTargetsList.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuEdit3DTargFont.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuSetasHorzTarget.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuTargetHide.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuOnOffCrossHair.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuAdjustTarget.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuEditHardLeaseLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuAddHardLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuProjAddHardLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuStructAddHardLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuAddLeaseLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuProjAddLeaseLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuStructAddLeaseLine.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuTarClone.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuTarGo.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuTarFirst.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuTarSecond.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuTarDelete.Click, AddressOf mnuTarget_Click
        AddHandler Me.mnuToggleAllStruct.Click, AddressOf ItemContextMenuForProject_Click
        AddHandler Me.mnuAddCurrentStructure.Click, AddressOf ItemContextMenuForProject_Click
        AddHandler Me.MoveThisProject.Click, AddressOf ItemContextMenuForProject_Click
        AddHandler Me.mnuProCreateNewStruct.Click, AddressOf ItemContextMenuForProject_Click
        AddHandler Me.mnuSendToSlideSheet.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkTreeSurveyReport.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkSet.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkSaveProjection.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuClearComments.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuEditWorkCurve.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkTA.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuAddWorkSurvey.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuDeleteWorkCurve.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkLithology.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkCasing.Click, AddressOf ItemContextMenuForWorkCurve_Click
        AddHandler Me.mnuWorkJob.Click, AddressOf ItemContextMenuForWorkCurve_Click
        For Each it As ToolStripMenuItem In {Me.mnuWorkRKB, Me.mnuProposalRKB, Me.mnuWorkCurveList, Me.mnuProposalCurveList, Me.mnuPropSaveProjection, Me.mnuEditPropCurve, Me.mnuDeleteProposalCurve, Me.mnuAddProposalSurvey, Me.mnuPropTA, Me.mnuPropTreeAutoComments, Me.mnuPropTreeSurveyReport, Me.mnuWorkClearComments, Me.mnuEditPropCurveTL}
            AddHandler it.Click, AddressOf ItemContextMenuForWorkCurve_Click
        Next
        AddHandler Me.mnuTVDSight.Click, AddressOf mnuNormalSight_Click
        AddHandler Me.mnuSightEditor.Click, AddressOf mnuNormalSight_Click
        AddHandler Me.mnuHideSight.Click, AddressOf mnuNormalSight_Click
        AddHandler Me.mnuShowCurrentSight.Click, AddressOf mnuNormalSight_Click
        AddHandler Me.mnuProjMakeTargetPlane.Click, AddressOf mnuTar_Click
        AddHandler Me.tolProjSet.Click, AddressOf mnuTar_Click
        AddHandler Me.tolProjShowSurveyReport.Click, AddressOf mnuTar_Click
        AddHandler Me.mnuAnnoEdit.Click, AddressOf mnuCurve_Click
        AddHandler Me.mnuAnnoOnOff.Click, AddressOf mnuCurve_Click
        AddHandler Me.mnuDeleteAnnotation.Click, AddressOf mnuCurve_Click
        AddHandler Me.mnuToggleAllSlots.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.OnOffAllCurvesInSlot.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuOnOffAllCurves.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuOnOffAllTargets.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuEditStruct.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuStructTargetList.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuAddNewSlot.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuRemoveStructure.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnuStructLithology.Click, AddressOf ItemContextMenuForStruct_Click
        AddHandler Me.mnu2Hide.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1Hide.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1HideTL.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.OnOffTargetLines.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.DeleteAllTargetLines.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu2CreateTargetPlane.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1CreateTargetPlane.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnuCreateTarPlaneTL.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu2AddSideTrack.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1AddSideTrack.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu2CutFromHere.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1CutFromHere.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnuWorkTreeShowTD.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnuProTreeShowTDrag.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu2AddAnno.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1AddAnno.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnuPropInsertSurvey.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu2TurnOnComments.Click, AddressOf ItemContextMenuForWork3D_Click
        AddHandler Me.mnu1TurnOnComments.Click, AddressOf ItemContextMenuForWork3D_Click
        For Each it As ToolStripMenuItem In {Me.mnu2SetColor, Me.mnu1SetColor, Me.mnuLeastDistancesFromThisPoint, Me.mnuWorkInsertSurvey}
            AddHandler it.Click, AddressOf ItemContextMenuForWork3D_Click
        Next
    End Sub
End Class
