<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProjectWizard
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
        Dim Project_NameLabel As System.Windows.Forms.Label
        Dim lblLinearUnit As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label7 As System.Windows.Forms.Label
        Dim lblGeodeticUnit As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkGridNorth = New System.Windows.Forms.RadioButton()
        Me.chkTrueNorth = New System.Windows.Forms.RadioButton()
        Me.btnSetProjectGeodetics = New System.Windows.Forms.Button()
        Me.Project_NameTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnJobInformation = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbLinearUnit = New System.Windows.Forms.ComboBox()
        Me.DataSet_Target = New HawkEye.Dataset_Target()
        Me.TblProjectsTableAdapter = New HawkEye.Dataset_TargetTableAdapters.tblProjectsTableAdapter()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbField = New System.Windows.Forms.ComboBox()
        Me.WinFieldBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WinFieldTableAdapter = New HawkEye.Dataset_TargetTableAdapters.WinFieldTableAdapter()
        Me.cmbGeodeticUnit = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblRKB = New System.Windows.Forms.Label()
        Me.txtRKB = New System.Windows.Forms.TextBox()
        Me.lblElevation = New System.Windows.Forms.Label()
        Me.txtElevation = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblDLSUnit = New System.Windows.Forms.Label()
        Me.cmbDLS = New System.Windows.Forms.ComboBox()
        Me.lblDLS = New System.Windows.Forms.Label()
        Me.cmbCasingUnit = New System.Windows.Forms.ComboBox()
        Me.pnlNav = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnBHA = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnEnvelope = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnDrillingSP = New System.Windows.Forms.Button()
        Me.pnlOKCancel = New System.Windows.Forms.Panel()
        Project_NameLabel = New System.Windows.Forms.Label()
        lblLinearUnit = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        Label7 = New System.Windows.Forms.Label()
        lblGeodeticUnit = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinFieldBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.pnlNav.SuspendLayout()
        Me.pnlOKCancel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Project_NameLabel
        '
        Project_NameLabel.AutoSize = True
        Project_NameLabel.BackColor = System.Drawing.Color.Transparent
        Project_NameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Project_NameLabel.Location = New System.Drawing.Point(83, 68)
        Project_NameLabel.Name = "Project_NameLabel"
        Project_NameLabel.Size = New System.Drawing.Size(116, 18)
        Project_NameLabel.TabIndex = 27
        Project_NameLabel.Text = "Project Name:"
        '
        'lblLinearUnit
        '
        lblLinearUnit.AutoSize = True
        lblLinearUnit.BackColor = System.Drawing.Color.Transparent
        lblLinearUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblLinearUnit.Location = New System.Drawing.Point(6, 28)
        lblLinearUnit.Name = "lblLinearUnit"
        lblLinearUnit.Size = New System.Drawing.Size(94, 18)
        lblLinearUnit.TabIndex = 40
        lblLinearUnit.Text = "Linear Unit:"
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.BackColor = System.Drawing.Color.Transparent
        Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label5.Location = New System.Drawing.Point(83, 100)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(122, 18)
        Label5.TabIndex = 43
        Label5.Text = "Safety Ruleset:"
        '
        'Label7
        '
        Label7.AutoSize = True
        Label7.BackColor = System.Drawing.Color.Transparent
        Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label7.Location = New System.Drawing.Point(83, 24)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(98, 18)
        Label7.TabIndex = 46
        Label7.Text = "Field Name:"
        '
        'lblGeodeticUnit
        '
        lblGeodeticUnit.AutoSize = True
        lblGeodeticUnit.BackColor = System.Drawing.Color.Transparent
        lblGeodeticUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblGeodeticUnit.Location = New System.Drawing.Point(6, 61)
        lblGeodeticUnit.Name = "lblGeodeticUnit"
        lblGeodeticUnit.Size = New System.Drawing.Size(116, 18)
        lblGeodeticUnit.TabIndex = 50
        lblGeodeticUnit.Text = "Geodetic Unit:"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.BackColor = System.Drawing.Color.Transparent
        Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label4.Location = New System.Drawing.Point(223, 61)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(100, 18)
        Label4.TabIndex = 52
        Label4.Text = "Casing Unit:"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.chkGridNorth)
        Me.GroupBox1.Controls.Add(Me.chkTrueNorth)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(22, 240)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(218, 84)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "North Reference"
        '
        'chkGridNorth
        '
        Me.chkGridNorth.AutoSize = True
        Me.chkGridNorth.Checked = True
        Me.chkGridNorth.Location = New System.Drawing.Point(18, 26)
        Me.chkGridNorth.Name = "chkGridNorth"
        Me.chkGridNorth.Size = New System.Drawing.Size(105, 22)
        Me.chkGridNorth.TabIndex = 1
        Me.chkGridNorth.TabStop = True
        Me.chkGridNorth.Text = "Grid North"
        Me.chkGridNorth.UseVisualStyleBackColor = True
        '
        'chkTrueNorth
        '
        Me.chkTrueNorth.AutoSize = True
        Me.chkTrueNorth.Location = New System.Drawing.Point(18, 54)
        Me.chkTrueNorth.Name = "chkTrueNorth"
        Me.chkTrueNorth.Size = New System.Drawing.Size(107, 22)
        Me.chkTrueNorth.TabIndex = 0
        Me.chkTrueNorth.Text = "True North"
        Me.chkTrueNorth.UseVisualStyleBackColor = True
        '
        'btnSetProjectGeodetics
        '
        Me.btnSetProjectGeodetics.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetProjectGeodetics.Location = New System.Drawing.Point(120, 390)
        Me.btnSetProjectGeodetics.Name = "btnSetProjectGeodetics"
        Me.btnSetProjectGeodetics.Size = New System.Drawing.Size(310, 38)
        Me.btnSetProjectGeodetics.TabIndex = 7
        Me.btnSetProjectGeodetics.Text = "Geodetics Information"
        Me.btnSetProjectGeodetics.UseVisualStyleBackColor = True
        '
        'Project_NameTextBox
        '
        Me.Project_NameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Project_NameTextBox.Location = New System.Drawing.Point(208, 62)
        Me.Project_NameTextBox.Margin = New System.Windows.Forms.Padding(10, 10, 15, 10)
        Me.Project_NameTextBox.Name = "Project_NameTextBox"
        Me.Project_NameTextBox.Size = New System.Drawing.Size(284, 24)
        Me.Project_NameTextBox.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(12, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 18)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "STEP 2"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(12, 348)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 18)
        Me.Label2.TabIndex = 35
        Me.Label2.Text = "STEP 3"
        '
        'btnJobInformation
        '
        Me.btnJobInformation.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnJobInformation.Location = New System.Drawing.Point(120, 338)
        Me.btnJobInformation.Name = "btnJobInformation"
        Me.btnJobInformation.Size = New System.Drawing.Size(310, 38)
        Me.btnJobInformation.TabIndex = 6
        Me.btnJobInformation.Text = "Job Information"
        Me.btnJobInformation.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(12, 400)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 18)
        Me.Label3.TabIndex = 39
        Me.Label3.Text = "STEP 4"
        '
        'cmbLinearUnit
        '
        Me.cmbLinearUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLinearUnit.FormattingEnabled = True
        Me.cmbLinearUnit.Items.AddRange(New Object() {"US FEET", "METERS"})
        Me.cmbLinearUnit.Location = New System.Drawing.Point(124, 25)
        Me.cmbLinearUnit.Name = "cmbLinearUnit"
        Me.cmbLinearUnit.Size = New System.Drawing.Size(94, 26)
        Me.cmbLinearUnit.TabIndex = 0
        '
        'DataSet_Target
        '
        Me.DataSet_Target.DataSetName = "DataSet_Target"
        Me.DataSet_Target.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'TblProjectsTableAdapter
        '
        Me.TblProjectsTableAdapter.ClearBeforeFill = True
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(69, 11)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 33)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Default", "ConocoPhillips", "Marathon", "BP", "Exxon", "Shell"})
        Me.ComboBox1.Location = New System.Drawing.Point(208, 97)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(200, 26)
        Me.ComboBox1.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(174, 11)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 33)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Blue
        Me.Label6.Location = New System.Drawing.Point(12, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 18)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "STEP 1"
        '
        'cmbField
        '
        Me.cmbField.DataSource = Me.WinFieldBindingSource
        Me.cmbField.DisplayMember = "Field_Name"
        Me.cmbField.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbField.FormattingEnabled = True
        Me.cmbField.Location = New System.Drawing.Point(208, 21)
        Me.cmbField.Margin = New System.Windows.Forms.Padding(10, 10, 15, 10)
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(284, 26)
        Me.cmbField.TabIndex = 0
        Me.cmbField.ValueMember = "Field_ID"
        '
        'WinFieldBindingSource
        '
        Me.WinFieldBindingSource.DataMember = "WinField"
        Me.WinFieldBindingSource.DataSource = Me.DataSet_Target
        '
        'WinFieldTableAdapter
        '
        Me.WinFieldTableAdapter.ClearBeforeFill = True
        '
        'cmbGeodeticUnit
        '
        Me.cmbGeodeticUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbGeodeticUnit.FormattingEnabled = True
        Me.cmbGeodeticUnit.Items.AddRange(New Object() {"US FEET", "FEET", "METERS"})
        Me.cmbGeodeticUnit.Location = New System.Drawing.Point(124, 58)
        Me.cmbGeodeticUnit.Name = "cmbGeodeticUnit"
        Me.cmbGeodeticUnit.Size = New System.Drawing.Size(94, 26)
        Me.cmbGeodeticUnit.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.lblRKB)
        Me.GroupBox2.Controls.Add(Me.txtRKB)
        Me.GroupBox2.Controls.Add(Me.lblElevation)
        Me.GroupBox2.Controls.Add(Me.txtElevation)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(248, 240)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(244, 84)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Vertical Datum"
        '
        'lblRKB
        '
        Me.lblRKB.AutoSize = True
        Me.lblRKB.BackColor = System.Drawing.Color.Transparent
        Me.lblRKB.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRKB.Location = New System.Drawing.Point(13, 56)
        Me.lblRKB.Name = "lblRKB"
        Me.lblRKB.Size = New System.Drawing.Size(74, 18)
        Me.lblRKB.TabIndex = 31
        Me.lblRKB.Text = "RKB (ft):"
        '
        'txtRKB
        '
        Me.txtRKB.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRKB.Location = New System.Drawing.Point(128, 52)
        Me.txtRKB.Name = "txtRKB"
        Me.txtRKB.Size = New System.Drawing.Size(70, 24)
        Me.txtRKB.TabIndex = 1
        Me.txtRKB.Text = "0.00"
        Me.txtRKB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblElevation
        '
        Me.lblElevation.AutoSize = True
        Me.lblElevation.BackColor = System.Drawing.Color.Transparent
        Me.lblElevation.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblElevation.Location = New System.Drawing.Point(13, 28)
        Me.lblElevation.Name = "lblElevation"
        Me.lblElevation.Size = New System.Drawing.Size(109, 18)
        Me.lblElevation.TabIndex = 29
        Me.lblElevation.Text = "Elevation (ft):"
        '
        'txtElevation
        '
        Me.txtElevation.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElevation.Location = New System.Drawing.Point(128, 24)
        Me.txtElevation.Name = "txtElevation"
        Me.txtElevation.Size = New System.Drawing.Size(70, 24)
        Me.txtElevation.TabIndex = 0
        Me.txtElevation.Text = "0.00"
        Me.txtElevation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.lblDLSUnit)
        Me.GroupBox3.Controls.Add(Me.cmbDLS)
        Me.GroupBox3.Controls.Add(Me.lblDLS)
        Me.GroupBox3.Controls.Add(Label4)
        Me.GroupBox3.Controls.Add(Me.cmbCasingUnit)
        Me.GroupBox3.Controls.Add(lblLinearUnit)
        Me.GroupBox3.Controls.Add(Me.cmbLinearUnit)
        Me.GroupBox3.Controls.Add(Me.cmbGeodeticUnit)
        Me.GroupBox3.Controls.Add(lblGeodeticUnit)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(22, 135)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(470, 94)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Unit System"
        '
        'lblDLSUnit
        '
        Me.lblDLSUnit.AutoSize = True
        Me.lblDLSUnit.BackColor = System.Drawing.Color.Transparent
        Me.lblDLSUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDLSUnit.Location = New System.Drawing.Point(398, 28)
        Me.lblDLSUnit.Name = "lblDLSUnit"
        Me.lblDLSUnit.Size = New System.Drawing.Size(64, 18)
        Me.lblDLSUnit.TabIndex = 60
        Me.lblDLSUnit.Text = "USFeet"
        '
        'cmbDLS
        '
        Me.cmbDLS.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDLS.FormattingEnabled = True
        Me.cmbDLS.Items.AddRange(New Object() {"US FEET", "METERS"})
        Me.cmbDLS.Location = New System.Drawing.Point(329, 25)
        Me.cmbDLS.Name = "cmbDLS"
        Me.cmbDLS.Size = New System.Drawing.Size(63, 26)
        Me.cmbDLS.TabIndex = 2
        '
        'lblDLS
        '
        Me.lblDLS.AutoSize = True
        Me.lblDLS.BackColor = System.Drawing.Color.Transparent
        Me.lblDLS.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDLS.Location = New System.Drawing.Point(246, 28)
        Me.lblDLS.Name = "lblDLS"
        Me.lblDLS.Size = New System.Drawing.Size(74, 18)
        Me.lblDLS.TabIndex = 58
        Me.lblDLS.Text = "DLS =  i/"
        '
        'cmbCasingUnit
        '
        Me.cmbCasingUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCasingUnit.FormattingEnabled = True
        Me.cmbCasingUnit.Items.AddRange(New Object() {"API", "SI"})
        Me.cmbCasingUnit.Location = New System.Drawing.Point(329, 58)
        Me.cmbCasingUnit.Name = "cmbCasingUnit"
        Me.cmbCasingUnit.Size = New System.Drawing.Size(63, 26)
        Me.cmbCasingUnit.TabIndex = 3
        '
        'pnlNav
        '
        Me.pnlNav.Controls.Add(Me.Label10)
        Me.pnlNav.Controls.Add(Me.btnBHA)
        Me.pnlNav.Controls.Add(Me.Label8)
        Me.pnlNav.Controls.Add(Me.btnEnvelope)
        Me.pnlNav.Controls.Add(Me.Label9)
        Me.pnlNav.Controls.Add(Me.btnDrillingSP)
        Me.pnlNav.Location = New System.Drawing.Point(1, 434)
        Me.pnlNav.Name = "pnlNav"
        Me.pnlNav.Size = New System.Drawing.Size(491, 150)
        Me.pnlNav.TabIndex = 49
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Blue
        Me.Label10.Location = New System.Drawing.Point(11, 118)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 18)
        Me.Label10.TabIndex = 45
        Me.Label10.Text = "STEP 7"
        '
        'btnBHA
        '
        Me.btnBHA.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBHA.Location = New System.Drawing.Point(119, 108)
        Me.btnBHA.Name = "btnBHA"
        Me.btnBHA.Size = New System.Drawing.Size(310, 38)
        Me.btnBHA.TabIndex = 44
        Me.btnBHA.Text = "BHA"
        Me.btnBHA.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Blue
        Me.Label8.Location = New System.Drawing.Point(11, 69)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 18)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "STEP 6"
        '
        'btnEnvelope
        '
        Me.btnEnvelope.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnvelope.Location = New System.Drawing.Point(119, 7)
        Me.btnEnvelope.Name = "btnEnvelope"
        Me.btnEnvelope.Size = New System.Drawing.Size(310, 38)
        Me.btnEnvelope.TabIndex = 40
        Me.btnEnvelope.Text = "Envelope"
        Me.btnEnvelope.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Blue
        Me.Label9.Location = New System.Drawing.Point(11, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(65, 18)
        Me.Label9.TabIndex = 42
        Me.Label9.Text = "STEP 5"
        '
        'btnDrillingSP
        '
        Me.btnDrillingSP.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDrillingSP.Location = New System.Drawing.Point(119, 59)
        Me.btnDrillingSP.Name = "btnDrillingSP"
        Me.btnDrillingSP.Size = New System.Drawing.Size(310, 38)
        Me.btnDrillingSP.TabIndex = 41
        Me.btnDrillingSP.Text = "Drilling Set Points"
        Me.btnDrillingSP.UseVisualStyleBackColor = True
        '
        'pnlOKCancel
        '
        Me.pnlOKCancel.Controls.Add(Me.btnCancel)
        Me.pnlOKCancel.Controls.Add(Me.btnOK)
        Me.pnlOKCancel.Location = New System.Drawing.Point(120, 584)
        Me.pnlOKCancel.Margin = New System.Windows.Forms.Padding(10)
        Me.pnlOKCancel.Name = "pnlOKCancel"
        Me.pnlOKCancel.Size = New System.Drawing.Size(310, 54)
        Me.pnlOKCancel.TabIndex = 50
        '
        'ProjectWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(515, 664)
        Me.Controls.Add(Me.pnlOKCancel)
        Me.Controls.Add(Me.pnlNav)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cmbField)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Label7)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnJobInformation)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSetProjectGeodetics)
        Me.Controls.Add(Project_NameLabel)
        Me.Controls.Add(Me.Project_NameTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProjectWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project Quick Start"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DataSet_Target, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinFieldBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.pnlNav.ResumeLayout(False)
        Me.pnlNav.PerformLayout()
        Me.pnlOKCancel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkGridNorth As RadioButton
    Friend WithEvents chkTrueNorth As RadioButton
    Friend WithEvents btnSetProjectGeodetics As Button
    Friend WithEvents Project_NameTextBox As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnJobInformation As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents cmbLinearUnit As ComboBox
    Friend WithEvents DataSet_Target As HawkEye.Dataset_Target
    Friend WithEvents TblProjectsTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblProjectsTableAdapter
    Friend WithEvents btnOK As Button
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents btnCancel As Button
    Friend WithEvents Label6 As Label
    Friend WithEvents cmbField As ComboBox
    Friend WithEvents WinFieldTableAdapter As HawkEye.Dataset_TargetTableAdapters.WinFieldTableAdapter
    Friend WithEvents WinFieldBindingSource As BindingSource
    Friend WithEvents cmbGeodeticUnit As ComboBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtRKB As TextBox
    Friend WithEvents txtElevation As TextBox
    Friend WithEvents lblRKB As Label
    Friend WithEvents lblElevation As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents cmbCasingUnit As ComboBox
    Friend WithEvents lblDLSUnit As Label
    Friend WithEvents cmbDLS As ComboBox
    Friend WithEvents lblDLS As Label
    Friend WithEvents pnlNav As Panel
    Friend WithEvents pnlOKCancel As Panel
    Friend WithEvents Label10 As Label
    Friend WithEvents btnBHA As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents btnEnvelope As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents btnDrillingSP As Button
End Class
