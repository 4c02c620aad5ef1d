<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LeaseLineEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.Grid = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.radDirectionDistance = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.radLatLong = New System.Windows.Forms.RadioButton()
        Me.radDMSDistance = New System.Windows.Forms.RadioButton()
        Me.radLocalCoor = New System.Windows.Forms.RadioButton()
        Me.radGridCoor = New System.Windows.Forms.RadioButton()
        Me.ContextMenuForGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddSurvey = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSurvey = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSurvey = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataSet_Target = New Global.HawkEye.Dataset_Target()
        Me.TARGPOLYTableAdapter = New Global.HawkEye.Dataset_TargetTableAdapters.TARGPOLYTableAdapter()
        Me.btnAddPoint = New System.Windows.Forms.Button()
        Me.radInner = New System.Windows.Forms.RadioButton()
        Me.radOuter = New System.Windows.Forms.RadioButton()
        Me.btnImportData = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkClosedLine = New System.Windows.Forms.CheckBox()
        Me.chkShow3DObject = New System.Windows.Forms.CheckBox()
        Me.chkShow3DLines = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkMovableTVD = New System.Windows.Forms.CheckBox()
        Me.ContextMenuForPasting = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PasteByEW_NS = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByNS_EW = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByEastingNorthing = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByNorthingEasting = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByLatLong = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByLongLat = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByDirDist = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteByDMSDist = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuForGrid.SuspendLayout()
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.ContextMenuForPasting.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnUpdate
        '
        Me.btnUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpdate.Location = New System.Drawing.Point(192, 149)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(118, 24)
        Me.btnUpdate.TabIndex = 125
        Me.btnUpdate.Text = "Apply"
        Me.btnUpdate.UseVisualStyleBackColor = True
        Me.btnUpdate.Visible = False
        '
        'Grid
        '
        Me.Grid.DataRowTemplate = Me.dataRowTemplate1
        Me.Grid.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.Grid.Location = New System.Drawing.Point(0, 298)
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(692, 206)
        Me.Grid.TabIndex = 126
        '
        'ColumnManagerRow1
        '
        Me.ColumnManagerRow1.AllowSort = False
        Me.ColumnManagerRow1.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left
        '
        'radDirectionDistance
        '
        Me.radDirectionDistance.AutoSize = True
        Me.radDirectionDistance.Location = New System.Drawing.Point(12, 86)
        Me.radDirectionDistance.Name = "radDirectionDistance"
        Me.radDirectionDistance.Size = New System.Drawing.Size(152, 19)
        Me.radDirectionDistance.TabIndex = 1
        Me.radDirectionDistance.Tag = "3"
        Me.radDirectionDistance.Text = "Direction - Distance"
        Me.radDirectionDistance.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radLatLong)
        Me.GroupBox1.Controls.Add(Me.radDMSDistance)
        Me.GroupBox1.Controls.Add(Me.radLocalCoor)
        Me.GroupBox1.Controls.Add(Me.radGridCoor)
        Me.GroupBox1.Controls.Add(Me.radDirectionDistance)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(172, 170)
        Me.GroupBox1.TabIndex = 124
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Input Mode"
        '
        'radLatLong
        '
        Me.radLatLong.AutoSize = True
        Me.radLatLong.Location = New System.Drawing.Point(12, 146)
        Me.radLatLong.Name = "radLatLong"
        Me.radLatLong.Size = New System.Drawing.Size(154, 19)
        Me.radLatLong.TabIndex = 3
        Me.radLatLong.Tag = "5"
        Me.radLatLong.Text = "Latitude - Longitude"
        Me.radLatLong.UseVisualStyleBackColor = True
        '
        'radDMSDistance
        '
        Me.radDMSDistance.AutoSize = True
        Me.radDMSDistance.Location = New System.Drawing.Point(12, 116)
        Me.radDMSDistance.Name = "radDMSDistance"
        Me.radDMSDistance.Size = New System.Drawing.Size(125, 19)
        Me.radDMSDistance.TabIndex = 2
        Me.radDMSDistance.Tag = "4"
        Me.radDMSDistance.Text = "DMS - Distance"
        Me.radDMSDistance.UseVisualStyleBackColor = True
        '
        'radLocalCoor
        '
        Me.radLocalCoor.AutoSize = True
        Me.radLocalCoor.Checked = True
        Me.radLocalCoor.Location = New System.Drawing.Point(12, 26)
        Me.radLocalCoor.Name = "radLocalCoor"
        Me.radLocalCoor.Size = New System.Drawing.Size(141, 19)
        Me.radLocalCoor.TabIndex = 1
        Me.radLocalCoor.TabStop = True
        Me.radLocalCoor.Tag = "1"
        Me.radLocalCoor.Text = "Local Coordinates"
        Me.radLocalCoor.UseVisualStyleBackColor = True
        '
        'radGridCoor
        '
        Me.radGridCoor.AutoSize = True
        Me.radGridCoor.Location = New System.Drawing.Point(12, 56)
        Me.radGridCoor.Name = "radGridCoor"
        Me.radGridCoor.Size = New System.Drawing.Size(133, 19)
        Me.radGridCoor.TabIndex = 0
        Me.radGridCoor.Tag = "2"
        Me.radGridCoor.Text = "Grid Coordinates"
        Me.radGridCoor.UseVisualStyleBackColor = True
        '
        'ContextMenuForGrid
        '
        Me.ContextMenuForGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddSurvey, Me.InsertSurvey, Me.DeleteSurvey})
        Me.ContextMenuForGrid.Name = "ContextMenuForGrid"
        Me.ContextMenuForGrid.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ContextMenuForGrid.Size = New System.Drawing.Size(139, 70)
        '
        'AddSurvey
        '
        Me.AddSurvey.AutoToolTip = True
        Me.AddSurvey.Image = My.Resources.Resources.add16
        Me.AddSurvey.ImageTransparentColor = System.Drawing.Color.White
        Me.AddSurvey.Name = "AddSurvey"
        Me.AddSurvey.Size = New System.Drawing.Size(138, 22)
        Me.AddSurvey.Tag = "AddSurvey"
        Me.AddSurvey.Text = "Add Point"
        '
        'InsertSurvey
        '
        Me.InsertSurvey.Image = My.Resources.Resources.Insertbmp16
        Me.InsertSurvey.ImageTransparentColor = System.Drawing.Color.White
        Me.InsertSurvey.Name = "InsertSurvey"
        Me.InsertSurvey.Size = New System.Drawing.Size(138, 22)
        Me.InsertSurvey.Tag = "InsertSurvey"
        Me.InsertSurvey.Text = "Insert Point"
        '
        'DeleteSurvey
        '
        Me.DeleteSurvey.Image = My.Resources.Resources.X
        Me.DeleteSurvey.Name = "DeleteSurvey"
        Me.DeleteSurvey.Size = New System.Drawing.Size(138, 22)
        Me.DeleteSurvey.Tag = "DeleteSurvey"
        Me.DeleteSurvey.Text = "Delete Point"
        '
        'DataSet_Target
        '
        Me.DataSet_Target.DataSetName = "DataSet_Target"
        Me.DataSet_Target.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'TARGPOLYTableAdapter
        '
        Me.TARGPOLYTableAdapter.ClearBeforeFill = True
        '
        'btnAddPoint
        '
        Me.btnAddPoint.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPoint.Location = New System.Drawing.Point(192, 33)
        Me.btnAddPoint.Name = "btnAddPoint"
        Me.btnAddPoint.Size = New System.Drawing.Size(118, 24)
        Me.btnAddPoint.TabIndex = 134
        Me.btnAddPoint.Text = "Add Point"
        Me.btnAddPoint.UseVisualStyleBackColor = True
        '
        'radInner
        '
        Me.radInner.AutoSize = True
        Me.radInner.Location = New System.Drawing.Point(12, 21)
        Me.radInner.Name = "radInner"
        Me.radInner.Size = New System.Drawing.Size(73, 19)
        Me.radInner.TabIndex = 141
        Me.radInner.Text = "Mode A"
        Me.radInner.UseVisualStyleBackColor = True
        '
        'radOuter
        '
        Me.radOuter.AutoSize = True
        Me.radOuter.Location = New System.Drawing.Point(12, 51)
        Me.radOuter.Name = "radOuter"
        Me.radOuter.Size = New System.Drawing.Size(74, 19)
        Me.radOuter.TabIndex = 142
        Me.radOuter.Text = "Mode B"
        Me.radOuter.UseVisualStyleBackColor = True
        '
        'btnImportData
        '
        Me.btnImportData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImportData.Location = New System.Drawing.Point(192, 73)
        Me.btnImportData.Name = "btnImportData"
        Me.btnImportData.Size = New System.Drawing.Size(118, 24)
        Me.btnImportData.TabIndex = 143
        Me.btnImportData.Text = "Import Data"
        Me.btnImportData.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkClosedLine)
        Me.GroupBox2.Controls.Add(Me.radInner)
        Me.GroupBox2.Controls.Add(Me.radOuter)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(12, 185)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(145, 107)
        Me.GroupBox2.TabIndex = 144
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Boundary"
        '
        'chkClosedLine
        '
        Me.chkClosedLine.AutoSize = True
        Me.chkClosedLine.Location = New System.Drawing.Point(12, 81)
        Me.chkClosedLine.Name = "chkClosedLine"
        Me.chkClosedLine.Size = New System.Drawing.Size(102, 19)
        Me.chkClosedLine.TabIndex = 145
        Me.chkClosedLine.Text = "Closed Line"
        Me.chkClosedLine.UseVisualStyleBackColor = True
        '
        'chkShow3DObject
        '
        Me.chkShow3DObject.AutoSize = True
        Me.chkShow3DObject.Location = New System.Drawing.Point(19, 20)
        Me.chkShow3DObject.Name = "chkShow3DObject"
        Me.chkShow3DObject.Size = New System.Drawing.Size(128, 19)
        Me.chkShow3DObject.TabIndex = 147
        Me.chkShow3DObject.Text = "Show 3D Object"
        Me.chkShow3DObject.UseVisualStyleBackColor = True
        '
        'chkShow3DLines
        '
        Me.chkShow3DLines.AutoSize = True
        Me.chkShow3DLines.Location = New System.Drawing.Point(19, 51)
        Me.chkShow3DLines.Name = "chkShow3DLines"
        Me.chkShow3DLines.Size = New System.Drawing.Size(122, 19)
        Me.chkShow3DLines.TabIndex = 148
        Me.chkShow3DLines.Text = "Show 3D Lines"
        Me.chkShow3DLines.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkMovableTVD)
        Me.GroupBox3.Controls.Add(Me.chkShow3DLines)
        Me.GroupBox3.Controls.Add(Me.chkShow3DObject)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(163, 186)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(153, 107)
        Me.GroupBox3.TabIndex = 149
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "3D View"
        '
        'chkMovableTVD
        '
        Me.chkMovableTVD.AutoSize = True
        Me.chkMovableTVD.Location = New System.Drawing.Point(19, 82)
        Me.chkMovableTVD.Name = "chkMovableTVD"
        Me.chkMovableTVD.Size = New System.Drawing.Size(110, 19)
        Me.chkMovableTVD.TabIndex = 149
        Me.chkMovableTVD.Text = "Movable TVD"
        Me.chkMovableTVD.UseVisualStyleBackColor = True
        '
        'ContextMenuForPasting
        '
        Me.ContextMenuForPasting.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PasteByEW_NS, Me.PasteByNS_EW, Me.PasteByEastingNorthing, Me.PasteByNorthingEasting, Me.PasteByLatLong, Me.PasteByLongLat, Me.PasteByDirDist, Me.PasteByDMSDist})
        Me.ContextMenuForPasting.Name = "ContextMenuForGrid"
        Me.ContextMenuForPasting.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ContextMenuForPasting.Size = New System.Drawing.Size(230, 180)
        '
        'PasteByEW_NS
        '
        Me.PasteByEW_NS.AutoToolTip = True
        Me.PasteByEW_NS.ImageTransparentColor = System.Drawing.Color.White
        Me.PasteByEW_NS.Name = "PasteByEW_NS"
        Me.PasteByEW_NS.Size = New System.Drawing.Size(229, 22)
        Me.PasteByEW_NS.Tag = "AddSurvey"
        Me.PasteByEW_NS.Text = "Paste by EW - NS"
        '
        'PasteByNS_EW
        '
        Me.PasteByNS_EW.Name = "PasteByNS_EW"
        Me.PasteByNS_EW.Size = New System.Drawing.Size(229, 22)
        Me.PasteByNS_EW.Text = "Paste By NS - EW"
        '
        'PasteByEastingNorthing
        '
        Me.PasteByEastingNorthing.ImageTransparentColor = System.Drawing.Color.White
        Me.PasteByEastingNorthing.Name = "PasteByEastingNorthing"
        Me.PasteByEastingNorthing.Size = New System.Drawing.Size(229, 22)
        Me.PasteByEastingNorthing.Tag = "InsertSurvey"
        Me.PasteByEastingNorthing.Text = "Paste By Easting - Northing"
        '
        'PasteByNorthingEasting
        '
        Me.PasteByNorthingEasting.Name = "PasteByNorthingEasting"
        Me.PasteByNorthingEasting.Size = New System.Drawing.Size(229, 22)
        Me.PasteByNorthingEasting.Text = "Paste By Northing - Easting"
        '
        'PasteByLatLong
        '
        Me.PasteByLatLong.Name = "PasteByLatLong"
        Me.PasteByLatLong.Size = New System.Drawing.Size(229, 22)
        Me.PasteByLatLong.Text = "Paste By Latitude - Longitude"
        '
        'PasteByLongLat
        '
        Me.PasteByLongLat.Name = "PasteByLongLat"
        Me.PasteByLongLat.Size = New System.Drawing.Size(229, 22)
        Me.PasteByLongLat.Text = "Paste By Longitude - Latitude"
        '
        'PasteByDirDist
        '
        Me.PasteByDirDist.Name = "PasteByDirDist"
        Me.PasteByDirDist.Size = New System.Drawing.Size(229, 22)
        Me.PasteByDirDist.Text = "Paste By Direction - Distance"
        '
        'PasteByDMSDist
        '
        Me.PasteByDMSDist.Name = "PasteByDMSDist"
        Me.PasteByDMSDist.Size = New System.Drawing.Size(229, 22)
        Me.PasteByDMSDist.Text = "Paste By DMS - Distance"
        '
        'btnClear
        '
        Me.btnClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClear.Location = New System.Drawing.Point(192, 111)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(118, 24)
        Me.btnClear.TabIndex = 150
        Me.btnClear.Text = "Clear All Points"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Panel2
        '
        Me.Panel2.Location = New System.Drawing.Point(322, 2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(360, 290)
        Me.Panel2.TabIndex = 210
        '
        'LeaseLineEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(692, 503)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnImportData)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnAddPoint)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LeaseLineEditor"
        Me.Text = "LeaseLineEditor"
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenuForGrid.ResumeLayout(False)
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ContextMenuForPasting.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents Grid As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents radDirectionDistance As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radLocalCoor As System.Windows.Forms.RadioButton
    Friend WithEvents radGridCoor As System.Windows.Forms.RadioButton
    Friend WithEvents ContextMenuForGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataSet_Target As Global.HawkEye.Dataset_Target
    Friend WithEvents TARGPOLYTableAdapter As Global.HawkEye.Dataset_TargetTableAdapters.TARGPOLYTableAdapter
    Friend WithEvents radDMSDistance As System.Windows.Forms.RadioButton
    Friend WithEvents btnAddPoint As System.Windows.Forms.Button
    Friend WithEvents radInner As System.Windows.Forms.RadioButton
    Friend WithEvents radOuter As System.Windows.Forms.RadioButton
    Friend WithEvents btnImportData As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkClosedLine As System.Windows.Forms.CheckBox
    Friend WithEvents chkShow3DObject As System.Windows.Forms.CheckBox
    Friend WithEvents chkShow3DLines As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenuForPasting As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PasteByEW_NS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteByEastingNorthing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteByNS_EW As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteByNorthingEasting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents PasteByLatLong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteByLongLat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteByDirDist As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteByDMSDist As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents radLatLong As System.Windows.Forms.RadioButton
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkMovableTVD As System.Windows.Forms.CheckBox
End Class
