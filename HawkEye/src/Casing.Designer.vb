<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Casing
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Casing))
        Me.GridWellData = New Xceed.Grid.GridControl()
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow()
        Me.dataRowStyle1 = New Xceed.Grid.VisualGridElementStyle()
        Me.TextRow1 = New Xceed.Grid.TextRow()
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow()
        Me.ContextMenuForGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddCasing = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertCasing = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCasing = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnAddLayer = New System.Windows.Forms.Button()
        Me.btnDeleteAllCasings = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.radTVD = New System.Windows.Forms.RadioButton()
        Me.radMD = New System.Windows.Forms.RadioButton()
        Me.btnCreateCasingsFromLith = New System.Windows.Forms.Button()
        Me.txtCurveName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAddNewCasingSize = New System.Windows.Forms.Button()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtWeight = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DataSet_Target = New HawkEye.Dataset_Target()
        Me.TbkCASINGBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TbkCASINGTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tbkCASINGTableAdapter()
        Me.TbkCASING1BindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TbkCASING1TableAdapter = New HawkEye.Dataset_TargetTableAdapters.tbkCASING1TableAdapter()
        Me.TblWellPathCasingBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TblWellPathCasingTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblWellPathCasingTableAdapter()
        CType(Me.GridWellData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuForGrid.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbkCASINGBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbkCASING1BindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TblWellPathCasingBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridWellData
        '
        Me.GridWellData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridWellData.CellEditorDisplayConditions = CType(16, Xceed.Grid.CellEditorDisplayConditions)
        Me.GridWellData.DataRowTemplate = Me.dataRowTemplate2
        Me.GridWellData.DataRowTemplateStyles.Add(Me.dataRowStyle1)
        Me.GridWellData.FixedHeaderRows.Add(Me.TextRow1)
        Me.GridWellData.FixedHeaderRows.Add(Me.ColumnManagerRow2)
        Me.GridWellData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridWellData.GridLineBackColor = System.Drawing.Color.Red
        Me.GridWellData.GridLineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.GridWellData.Location = New System.Drawing.Point(0, 149)
        Me.GridWellData.Name = "GridWellData"
        Me.GridWellData.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.GridWellData.SelectionForeColor = System.Drawing.Color.Black
        Me.GridWellData.SingleClickEdit = True
        Me.GridWellData.Size = New System.Drawing.Size(632, 325)
        Me.GridWellData.TabIndex = 165
        Me.GridWellData.UIStyle = CType(1, Xceed.UI.UIStyle)
        Me.GridWellData.UIVirtualizationMode = CType(0, Xceed.Grid.UIVirtualizationMode)
        '
        'dataRowTemplate2
        '
        Me.dataRowTemplate2.Height = 20
        Me.dataRowTemplate2.VerticalAlignment = CType(1, Xceed.Grid.VerticalAlignment)
        '
        'dataRowStyle1
        '
        Me.dataRowStyle1.ClipPartialLine = True
        Me.dataRowStyle1.HorizontalAlignment = CType(2, Xceed.Grid.HorizontalAlignment)
        '
        'TextRow1
        '
        Me.TextRow1.AutoHeightMode = CType(2, Xceed.Grid.AutoHeightMode)
        Me.TextRow1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextRow1.BackgroundImageAlignment = System.Drawing.ContentAlignment.TopLeft
        Me.TextRow1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextRow1.ForeColor = System.Drawing.Color.White
        Me.TextRow1.Height = 32
        Me.TextRow1.HorizontalAlignment = CType(1, Xceed.Grid.HorizontalAlignment)
        Me.TextRow1.ReportStyle.BackgroundImage = CType(resources.GetObject("TextRow1.ReportStyle.BackgroundImage"), System.Drawing.Image)
        Me.TextRow1.ReportStyle.BackgroundImageAlignment = System.Drawing.ContentAlignment.TopLeft
        Me.TextRow1.ReportStyle.ClipPartialLine = False
        Me.TextRow1.ReportStyle.HorizontalAlignment = CType(0, Xceed.Grid.HorizontalAlignment)
        Me.TextRow1.ReportStyle.Indented = False
        Me.TextRow1.ReportStyle.RowHeightExpansion = CType(2, Xceed.Grid.Reporting.RowHeightExpansion)
        Me.TextRow1.ReportStyle.VerticalAlignment = CType(0, Xceed.Grid.VerticalAlignment)
        Me.TextRow1.ReportStyle.WordWrap = True
        Me.TextRow1.VerticalAlignment = CType(1, Xceed.Grid.VerticalAlignment)
        Me.TextRow1.Visible = True
        '
        'ColumnManagerRow2
        '
        Me.ColumnManagerRow2.AllowSort = False
        Me.ColumnManagerRow2.AutoHeightMode = CType(2, Xceed.Grid.AutoHeightMode)
        Me.ColumnManagerRow2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ColumnManagerRow2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColumnManagerRow2.ForeColor = System.Drawing.Color.Black
        Me.ColumnManagerRow2.Height = 28
        Me.ColumnManagerRow2.HorizontalAlignment = CType(1, Xceed.Grid.HorizontalAlignment)
        Me.ColumnManagerRow2.VerticalAlignment = CType(1, Xceed.Grid.VerticalAlignment)
        '
        'ContextMenuForGrid
        '
        Me.ContextMenuForGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddCasing, Me.InsertCasing, Me.DeleteCasing})
        Me.ContextMenuForGrid.Name = "ContextMenuForGrid"
        Me.ContextMenuForGrid.Size = New System.Drawing.Size(147, 70)
        '
        'AddCasing
        '
        Me.AddCasing.Name = "AddCasing"
        Me.AddCasing.Size = New System.Drawing.Size(146, 22)
        Me.AddCasing.Tag = "AddCasing"
        Me.AddCasing.Text = "Add Casing"
        '
        'InsertCasing
        '
        Me.InsertCasing.Name = "InsertCasing"
        Me.InsertCasing.Size = New System.Drawing.Size(146, 22)
        Me.InsertCasing.Tag = "InsertCasing"
        Me.InsertCasing.Text = "Insert Casing"
        '
        'DeleteCasing
        '
        Me.DeleteCasing.Name = "DeleteCasing"
        Me.DeleteCasing.Size = New System.Drawing.Size(146, 22)
        Me.DeleteCasing.Tag = "DeleteCasing"
        Me.DeleteCasing.Text = "Delete Casing"
        '
        'ColorDialog1
        '
        Me.ColorDialog1.AnyColor = True
        Me.ColorDialog1.FullOpen = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(171, 52)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(71, 27)
        Me.btnOK.TabIndex = 166
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(171, 19)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(71, 27)
        Me.btnCancel.TabIndex = 167
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnAddLayer
        '
        Me.btnAddLayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddLayer.Location = New System.Drawing.Point(247, 19)
        Me.btnAddLayer.Name = "btnAddLayer"
        Me.btnAddLayer.Size = New System.Drawing.Size(106, 27)
        Me.btnAddLayer.TabIndex = 169
        Me.btnAddLayer.Text = "Add Casing"
        Me.btnAddLayer.UseVisualStyleBackColor = True
        '
        'btnDeleteAllCasings
        '
        Me.btnDeleteAllCasings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteAllCasings.Location = New System.Drawing.Point(247, 52)
        Me.btnDeleteAllCasings.Name = "btnDeleteAllCasings"
        Me.btnDeleteAllCasings.Size = New System.Drawing.Size(106, 27)
        Me.btnDeleteAllCasings.TabIndex = 170
        Me.btnDeleteAllCasings.Text = "Delete Casings"
        Me.btnDeleteAllCasings.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 200
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.radTVD)
        Me.GroupBox1.Controls.Add(Me.radMD)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 14)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(150, 65)
        Me.GroupBox1.TabIndex = 171
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Depth Type"
        '
        'radTVD
        '
        Me.radTVD.AutoSize = True
        Me.radTVD.Location = New System.Drawing.Point(88, 27)
        Me.radTVD.Name = "radTVD"
        Me.radTVD.Size = New System.Drawing.Size(51, 19)
        Me.radTVD.TabIndex = 1
        Me.radTVD.Text = "TVD"
        Me.radTVD.UseVisualStyleBackColor = True
        '
        'radMD
        '
        Me.radMD.AutoSize = True
        Me.radMD.Checked = True
        Me.radMD.Location = New System.Drawing.Point(17, 27)
        Me.radMD.Name = "radMD"
        Me.radMD.Size = New System.Drawing.Size(47, 19)
        Me.radMD.TabIndex = 0
        Me.radMD.TabStop = True
        Me.radMD.Text = "MD"
        Me.radMD.UseVisualStyleBackColor = True
        '
        'btnCreateCasingsFromLith
        '
        Me.btnCreateCasingsFromLith.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCasingsFromLith.Location = New System.Drawing.Point(358, 19)
        Me.btnCreateCasingsFromLith.Name = "btnCreateCasingsFromLith"
        Me.btnCreateCasingsFromLith.Size = New System.Drawing.Size(216, 27)
        Me.btnCreateCasingsFromLith.TabIndex = 172
        Me.btnCreateCasingsFromLith.Text = "Create Casings From Lithology"
        Me.btnCreateCasingsFromLith.UseVisualStyleBackColor = True
        Me.btnCreateCasingsFromLith.Visible = False
        '
        'txtCurveName
        '
        Me.txtCurveName.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCurveName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurveName.Location = New System.Drawing.Point(675, 22)
        Me.txtCurveName.Name = "txtCurveName"
        Me.txtCurveName.ReadOnly = True
        Me.txtCurveName.Size = New System.Drawing.Size(531, 21)
        Me.txtCurveName.TabIndex = 174
        Me.txtCurveName.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(580, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 15)
        Me.Label1.TabIndex = 173
        Me.Label1.Text = "Curve Name:"
        Me.Label1.Visible = False
        '
        'btnAddNewCasingSize
        '
        Me.btnAddNewCasingSize.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnAddNewCasingSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewCasingSize.Location = New System.Drawing.Point(539, 20)
        Me.btnAddNewCasingSize.Name = "btnAddNewCasingSize"
        Me.btnAddNewCasingSize.Size = New System.Drawing.Size(57, 27)
        Me.btnAddNewCasingSize.TabIndex = 175
        Me.btnAddNewCasingSize.Text = "Add"
        Me.btnAddNewCasingSize.UseVisualStyleBackColor = False
        '
        'txtSize
        '
        Me.txtSize.BackColor = System.Drawing.Color.White
        Me.txtSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSize.Location = New System.Drawing.Point(107, 23)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(70, 21)
        Me.txtSize.TabIndex = 177
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 15)
        Me.Label2.TabIndex = 176
        Me.Label2.Text = "Size (inches):"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtID)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtWeight)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.btnAddNewCasingSize)
        Me.GroupBox2.Controls.Add(Me.txtSize)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(12, 85)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(607, 58)
        Me.GroupBox2.TabIndex = 178
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Add New Casing Size"
        '
        'txtID
        '
        Me.txtID.BackColor = System.Drawing.Color.White
        Me.txtID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtID.Location = New System.Drawing.Point(463, 23)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(70, 21)
        Me.txtID.TabIndex = 181
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(376, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 15)
        Me.Label4.TabIndex = 180
        Me.Label4.Text = "ID (inches):"
        '
        'txtWeight
        '
        Me.txtWeight.BackColor = System.Drawing.Color.White
        Me.txtWeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWeight.Location = New System.Drawing.Point(291, 23)
        Me.txtWeight.Name = "txtWeight"
        Me.txtWeight.Size = New System.Drawing.Size(70, 21)
        Me.txtWeight.TabIndex = 179
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(190, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 15)
        Me.Label3.TabIndex = 178
        Me.Label3.Text = "Weight (lbs/ft):"
        '
        'DataSet_Target
        '
        Me.DataSet_Target.DataSetName = "DataSet_Target"
        Me.DataSet_Target.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'TbkCASINGBindingSource
        '
        Me.TbkCASINGBindingSource.DataMember = "tbkCASING"
        Me.TbkCASINGBindingSource.DataSource = Me.DataSet_Target
        '
        'TbkCASINGTableAdapter
        '
        Me.TbkCASINGTableAdapter.ClearBeforeFill = True
        '
        'TbkCASING1BindingSource
        '
        Me.TbkCASING1BindingSource.DataMember = "tbkCASING1"
        Me.TbkCASING1BindingSource.DataSource = Me.DataSet_Target
        '
        'TbkCASING1TableAdapter
        '
        Me.TbkCASING1TableAdapter.ClearBeforeFill = True
        '
        'TblWellPathCasingBindingSource
        '
        Me.TblWellPathCasingBindingSource.DataMember = "tblWellPathCasing"
        Me.TblWellPathCasingBindingSource.DataSource = Me.DataSet_Target
        '
        'TblWellPathCasingTableAdapter
        '
        Me.TblWellPathCasingTableAdapter.ClearBeforeFill = True
        '
        'Casing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(632, 474)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.txtCurveName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCreateCasingsFromLith)
        Me.Controls.Add(Me.GridWellData)
        Me.Controls.Add(Me.btnDeleteAllCasings)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnAddLayer)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Casing"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Casing Editor"
        Me.TopMost = True
        CType(Me.GridWellData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuForGrid.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbkCASINGBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbkCASING1BindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TblWellPathCasingBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GridWellData As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents dataRowStyle1 As Xceed.Grid.VisualGridElementStyle
    Friend WithEvents TextRow1 As Xceed.Grid.TextRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents DataSet_Target As Dataset_Target
    Friend WithEvents ContextMenuForGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddCasing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertCasing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteCasing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TbkCASINGBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TbkCASINGTableAdapter As HawkEye.Dataset_TargetTableAdapters.tbkCASINGTableAdapter
    Friend WithEvents TbkCASING1BindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TbkCASING1TableAdapter As HawkEye.Dataset_TargetTableAdapters.tbkCASING1TableAdapter
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents TblWellPathCasingBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TblWellPathCasingTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblWellPathCasingTableAdapter
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAddLayer As System.Windows.Forms.Button
    Friend WithEvents btnDeleteAllCasings As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radTVD As System.Windows.Forms.RadioButton
    Friend WithEvents radMD As System.Windows.Forms.RadioButton
    Friend WithEvents btnCreateCasingsFromLith As System.Windows.Forms.Button
    Friend WithEvents txtCurveName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAddNewCasingSize As System.Windows.Forms.Button
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtWeight As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
