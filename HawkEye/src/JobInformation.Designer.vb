<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JobInformation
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
        Dim Job_IDLabel As System.Windows.Forms.Label
        Dim CompanyLabel As System.Windows.Forms.Label
        Dim LocationLabel As System.Windows.Forms.Label
        Dim API_JOB__Label As System.Windows.Forms.Label
        Dim Rig_NameLabel As System.Windows.Forms.Label
        Dim State_ProvinceLabel As System.Windows.Forms.Label
        Dim County_ParishLabel As System.Windows.Forms.Label
        Dim CountryLabel As System.Windows.Forms.Label
        Dim CommentLabel As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JobInformation))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Job_IDComboBox = New System.Windows.Forms.ComboBox()
        Me.CompanyTextBox = New System.Windows.Forms.TextBox()
        Me.LocationTextBox = New System.Windows.Forms.TextBox()
        Me.API_JOB__TextBox = New System.Windows.Forms.TextBox()
        Me.Rig_NameTextBox = New System.Windows.Forms.TextBox()
        Me.State_ProvinceTextBox = New System.Windows.Forms.TextBox()
        Me.County_ParishTextBox = New System.Windows.Forms.TextBox()
        Me.CountryTextBox = New System.Windows.Forms.TextBox()
        Me.CommentTextBox = New System.Windows.Forms.TextBox()
        Me.DataSet_Target = New HawkEye.Dataset_Target()
        Me.TblJOBBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TblJOBTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblJOBTableAdapter()
        Me.LEASEWELLTEXTBOX = New System.Windows.Forms.TextBox()
        Me.btnCopyToWinsurv2 = New System.Windows.Forms.Button()
        Me.chkGetFromWinsurv2 = New System.Windows.Forms.CheckBox()
        Me.SurvinfoBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SurvinfoTableAdapter = New HawkEye.Dataset_TargetTableAdapters.survinfoTableAdapter()
        Me.cmbBHA = New System.Windows.Forms.ComboBox()
        Me.txtCurveName = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Job_IDLabel = New System.Windows.Forms.Label()
        CompanyLabel = New System.Windows.Forms.Label()
        LocationLabel = New System.Windows.Forms.Label()
        API_JOB__Label = New System.Windows.Forms.Label()
        Rig_NameLabel = New System.Windows.Forms.Label()
        State_ProvinceLabel = New System.Windows.Forms.Label()
        County_ParishLabel = New System.Windows.Forms.Label()
        CountryLabel = New System.Windows.Forms.Label()
        CommentLabel = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TblJOBBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SurvinfoBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Job_IDLabel
        '
        Job_IDLabel.AutoSize = True
        Job_IDLabel.BackColor = System.Drawing.Color.Transparent
        Job_IDLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Job_IDLabel.Location = New System.Drawing.Point(12, 44)
        Job_IDLabel.Name = "Job_IDLabel"
        Job_IDLabel.Size = New System.Drawing.Size(48, 13)
        Job_IDLabel.TabIndex = 20
        Job_IDLabel.Text = "Job ID:"
        '
        'CompanyLabel
        '
        CompanyLabel.AutoSize = True
        CompanyLabel.BackColor = System.Drawing.Color.Transparent
        CompanyLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CompanyLabel.Location = New System.Drawing.Point(12, 108)
        CompanyLabel.Name = "CompanyLabel"
        CompanyLabel.Size = New System.Drawing.Size(62, 13)
        CompanyLabel.TabIndex = 21
        CompanyLabel.Text = "Company:"
        '
        'LocationLabel
        '
        LocationLabel.AutoSize = True
        LocationLabel.BackColor = System.Drawing.Color.Transparent
        LocationLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        LocationLabel.Location = New System.Drawing.Point(12, 169)
        LocationLabel.Name = "LocationLabel"
        LocationLabel.Size = New System.Drawing.Size(60, 13)
        LocationLabel.TabIndex = 22
        LocationLabel.Text = "Location:"
        '
        'API_JOB__Label
        '
        API_JOB__Label.AutoSize = True
        API_JOB__Label.BackColor = System.Drawing.Color.Transparent
        API_JOB__Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        API_JOB__Label.Location = New System.Drawing.Point(12, 199)
        API_JOB__Label.Name = "API_JOB__Label"
        API_JOB__Label.Size = New System.Drawing.Size(70, 13)
        API_JOB__Label.TabIndex = 23
        API_JOB__Label.Text = "API JOB #:"
        '
        'Rig_NameLabel
        '
        Rig_NameLabel.AutoSize = True
        Rig_NameLabel.BackColor = System.Drawing.Color.Transparent
        Rig_NameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Rig_NameLabel.Location = New System.Drawing.Point(12, 229)
        Rig_NameLabel.Name = "Rig_NameLabel"
        Rig_NameLabel.Size = New System.Drawing.Size(66, 13)
        Rig_NameLabel.TabIndex = 24
        Rig_NameLabel.Text = "Rig Name:"
        '
        'State_ProvinceLabel
        '
        State_ProvinceLabel.AutoSize = True
        State_ProvinceLabel.BackColor = System.Drawing.Color.Transparent
        State_ProvinceLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        State_ProvinceLabel.Location = New System.Drawing.Point(12, 259)
        State_ProvinceLabel.Name = "State_ProvinceLabel"
        State_ProvinceLabel.Size = New System.Drawing.Size(97, 13)
        State_ProvinceLabel.TabIndex = 25
        State_ProvinceLabel.Text = "State/Province:"
        '
        'County_ParishLabel
        '
        County_ParishLabel.AutoSize = True
        County_ParishLabel.BackColor = System.Drawing.Color.Transparent
        County_ParishLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        County_ParishLabel.Location = New System.Drawing.Point(12, 289)
        County_ParishLabel.Name = "County_ParishLabel"
        County_ParishLabel.Size = New System.Drawing.Size(91, 13)
        County_ParishLabel.TabIndex = 26
        County_ParishLabel.Text = "County/Parish:"
        '
        'CountryLabel
        '
        CountryLabel.AutoSize = True
        CountryLabel.BackColor = System.Drawing.Color.Transparent
        CountryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CountryLabel.Location = New System.Drawing.Point(12, 319)
        CountryLabel.Name = "CountryLabel"
        CountryLabel.Size = New System.Drawing.Size(54, 13)
        CountryLabel.TabIndex = 27
        CountryLabel.Text = "Country:"
        '
        'CommentLabel
        '
        CommentLabel.AutoSize = True
        CommentLabel.BackColor = System.Drawing.Color.Transparent
        CommentLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CommentLabel.Location = New System.Drawing.Point(12, 349)
        CommentLabel.Name = "CommentLabel"
        CommentLabel.Size = New System.Drawing.Size(62, 13)
        CommentLabel.TabIndex = 28
        CommentLabel.Text = "Comment:"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.BackColor = System.Drawing.Color.Transparent
        Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label2.Location = New System.Drawing.Point(11, 75)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(98, 13)
        Label2.TabIndex = 31
        Label2.Text = "Available BHAs:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.BackColor = System.Drawing.Color.Transparent
        Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label3.Location = New System.Drawing.Point(12, 137)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(84, 13)
        Label3.TabIndex = 33
        Label3.Text = "Lease / Well:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "Curve Name:"
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(335, 71)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 30)
        Me.btnOK.TabIndex = 18
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(405, 71)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 30)
        Me.btnCancel.TabIndex = 19
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Job_IDComboBox
        '
        Me.Job_IDComboBox.FormattingEnabled = True
        Me.Job_IDComboBox.Location = New System.Drawing.Point(114, 41)
        Me.Job_IDComboBox.Name = "Job_IDComboBox"
        Me.Job_IDComboBox.Size = New System.Drawing.Size(198, 21)
        Me.Job_IDComboBox.TabIndex = 1
        '
        'CompanyTextBox
        '
        Me.CompanyTextBox.Location = New System.Drawing.Point(114, 105)
        Me.CompanyTextBox.Name = "CompanyTextBox"
        Me.CompanyTextBox.Size = New System.Drawing.Size(198, 20)
        Me.CompanyTextBox.TabIndex = 2
        '
        'LocationTextBox
        '
        Me.LocationTextBox.Location = New System.Drawing.Point(114, 166)
        Me.LocationTextBox.Name = "LocationTextBox"
        Me.LocationTextBox.Size = New System.Drawing.Size(198, 20)
        Me.LocationTextBox.TabIndex = 4
        '
        'API_JOB__TextBox
        '
        Me.API_JOB__TextBox.Location = New System.Drawing.Point(114, 196)
        Me.API_JOB__TextBox.Name = "API_JOB__TextBox"
        Me.API_JOB__TextBox.Size = New System.Drawing.Size(198, 20)
        Me.API_JOB__TextBox.TabIndex = 5
        '
        'Rig_NameTextBox
        '
        Me.Rig_NameTextBox.Location = New System.Drawing.Point(114, 226)
        Me.Rig_NameTextBox.Name = "Rig_NameTextBox"
        Me.Rig_NameTextBox.Size = New System.Drawing.Size(198, 20)
        Me.Rig_NameTextBox.TabIndex = 6
        '
        'State_ProvinceTextBox
        '
        Me.State_ProvinceTextBox.Location = New System.Drawing.Point(114, 256)
        Me.State_ProvinceTextBox.Name = "State_ProvinceTextBox"
        Me.State_ProvinceTextBox.Size = New System.Drawing.Size(198, 20)
        Me.State_ProvinceTextBox.TabIndex = 7
        '
        'County_ParishTextBox
        '
        Me.County_ParishTextBox.Location = New System.Drawing.Point(114, 286)
        Me.County_ParishTextBox.Name = "County_ParishTextBox"
        Me.County_ParishTextBox.Size = New System.Drawing.Size(198, 20)
        Me.County_ParishTextBox.TabIndex = 8
        '
        'CountryTextBox
        '
        Me.CountryTextBox.Location = New System.Drawing.Point(114, 316)
        Me.CountryTextBox.Name = "CountryTextBox"
        Me.CountryTextBox.Size = New System.Drawing.Size(198, 20)
        Me.CountryTextBox.TabIndex = 9
        '
        'CommentTextBox
        '
        Me.CommentTextBox.Location = New System.Drawing.Point(114, 346)
        Me.CommentTextBox.Multiline = True
        Me.CommentTextBox.Name = "CommentTextBox"
        Me.CommentTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CommentTextBox.Size = New System.Drawing.Size(355, 62)
        Me.CommentTextBox.TabIndex = 10
        '
        'DataSet_Target
        '
        Me.DataSet_Target.DataSetName = "DataSet_Target"
        Me.DataSet_Target.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'TblJOBBindingSource
        '
        Me.TblJOBBindingSource.DataMember = "tblJOB"
        Me.TblJOBBindingSource.DataSource = Me.DataSet_Target
        '
        'TblJOBTableAdapter
        '
        Me.TblJOBTableAdapter.ClearBeforeFill = True
        '
        'LEASEWELLTEXTBOX
        '
        Me.LEASEWELLTEXTBOX.Location = New System.Drawing.Point(114, 134)
        Me.LEASEWELLTEXTBOX.Name = "LEASEWELLTEXTBOX"
        Me.LEASEWELLTEXTBOX.Size = New System.Drawing.Size(198, 20)
        Me.LEASEWELLTEXTBOX.TabIndex = 3
        '
        'btnCopyToWinsurv2
        '
        Me.btnCopyToWinsurv2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyToWinsurv2.Location = New System.Drawing.Point(335, 117)
        Me.btnCopyToWinsurv2.Name = "btnCopyToWinsurv2"
        Me.btnCopyToWinsurv2.Size = New System.Drawing.Size(134, 32)
        Me.btnCopyToWinsurv2.TabIndex = 35
        Me.btnCopyToWinsurv2.Text = "Copy To Winsurv2"
        Me.btnCopyToWinsurv2.UseVisualStyleBackColor = True
        '
        'chkGetFromWinsurv2
        '
        Me.chkGetFromWinsurv2.AutoSize = True
        Me.chkGetFromWinsurv2.BackColor = System.Drawing.Color.Transparent
        Me.chkGetFromWinsurv2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGetFromWinsurv2.Location = New System.Drawing.Point(335, 41)
        Me.chkGetFromWinsurv2.Name = "chkGetFromWinsurv2"
        Me.chkGetFromWinsurv2.Size = New System.Drawing.Size(134, 17)
        Me.chkGetFromWinsurv2.TabIndex = 36
        Me.chkGetFromWinsurv2.Text = "Get From Winsurv2"
        Me.chkGetFromWinsurv2.UseVisualStyleBackColor = False
        '
        'SurvinfoBindingSource
        '
        Me.SurvinfoBindingSource.DataMember = "survinfo"
        Me.SurvinfoBindingSource.DataSource = Me.DataSet_Target
        '
        'SurvinfoTableAdapter
        '
        Me.SurvinfoTableAdapter.ClearBeforeFill = True
        '
        'cmbBHA
        '
        Me.cmbBHA.FormattingEnabled = True
        Me.cmbBHA.Location = New System.Drawing.Point(114, 72)
        Me.cmbBHA.Name = "cmbBHA"
        Me.cmbBHA.Size = New System.Drawing.Size(51, 21)
        Me.cmbBHA.TabIndex = 38
        '
        'txtCurveName
        '
        Me.txtCurveName.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCurveName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurveName.Location = New System.Drawing.Point(114, 6)
        Me.txtCurveName.Name = "txtCurveName"
        Me.txtCurveName.ReadOnly = True
        Me.txtCurveName.Size = New System.Drawing.Size(355, 21)
        Me.txtCurveName.TabIndex = 40
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(14, 414)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(455, 71)
        Me.GroupBox1.TabIndex = 41
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Real Time Logos"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "All Logos should be located in the Hawkeye/Logos directory")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Logo file name"
        Me.ToolTip1.SetToolTip(Me.Label5, "This logo should be approximately 30-50 pixels high.")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Logo file name"
        Me.ToolTip1.SetToolTip(Me.Label4, "This logo should be approx 200 x 200 pixels")
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'JobInformation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(484, 493)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtCurveName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbBHA)
        Me.Controls.Add(Me.chkGetFromWinsurv2)
        Me.Controls.Add(Me.btnCopyToWinsurv2)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.LEASEWELLTEXTBOX)
        Me.Controls.Add(Label2)
        Me.Controls.Add(CommentLabel)
        Me.Controls.Add(Me.CommentTextBox)
        Me.Controls.Add(CountryLabel)
        Me.Controls.Add(Me.CountryTextBox)
        Me.Controls.Add(County_ParishLabel)
        Me.Controls.Add(Me.County_ParishTextBox)
        Me.Controls.Add(State_ProvinceLabel)
        Me.Controls.Add(Me.State_ProvinceTextBox)
        Me.Controls.Add(Rig_NameLabel)
        Me.Controls.Add(Me.Rig_NameTextBox)
        Me.Controls.Add(API_JOB__Label)
        Me.Controls.Add(Me.API_JOB__TextBox)
        Me.Controls.Add(LocationLabel)
        Me.Controls.Add(Me.LocationTextBox)
        Me.Controls.Add(CompanyLabel)
        Me.Controls.Add(Me.CompanyTextBox)
        Me.Controls.Add(Job_IDLabel)
        Me.Controls.Add(Me.Job_IDComboBox)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "JobInformation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Job Information"
        Me.TopMost = True
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TblJOBBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SurvinfoBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataSet_Target As HawkEye.Dataset_Target
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TblJOBBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TblJOBTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblJOBTableAdapter
    Friend WithEvents Job_IDComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CompanyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LocationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents API_JOB__TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Rig_NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents State_ProvinceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents County_ParishTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CountryTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CommentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LEASEWELLTEXTBOX As System.Windows.Forms.TextBox
    Friend WithEvents btnCopyToWinsurv2 As System.Windows.Forms.Button
    Friend WithEvents chkGetFromWinsurv2 As System.Windows.Forms.CheckBox
    Friend WithEvents SurvinfoBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents SurvinfoTableAdapter As HawkEye.Dataset_TargetTableAdapters.survinfoTableAdapter
    Friend WithEvents cmbBHA As System.Windows.Forms.ComboBox
    Friend WithEvents txtCurveName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
