<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSightMaker
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents optSize10 As System.Windows.Forms.RadioButton
    Public WithEvents optSize20 As System.Windows.Forms.RadioButton
    Public WithEvents optSize50 As System.Windows.Forms.RadioButton
    Public WithEvents optSize100 As System.Windows.Forms.RadioButton
    Public WithEvents optSize200 As System.Windows.Forms.RadioButton
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents optStyle1 As System.Windows.Forms.RadioButton
    Public WithEvents optStyle0 As System.Windows.Forms.RadioButton
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public sdlgTextFile As System.Windows.Forms.SaveFileDialog
    Public CommonDialog1Color As System.Windows.Forms.ColorDialog
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents SavePicture As System.Windows.Forms.Button
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents lblColor1 As System.Windows.Forms.Label
    Public WithEvents lblColor0 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSightMaker))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.optSize500 = New System.Windows.Forms.RadioButton()
        Me.optSize10 = New System.Windows.Forms.RadioButton()
        Me.optSize20 = New System.Windows.Forms.RadioButton()
        Me.optSize50 = New System.Windows.Forms.RadioButton()
        Me.optSize100 = New System.Windows.Forms.RadioButton()
        Me.optSize200 = New System.Windows.Forms.RadioButton()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.optStyle1 = New System.Windows.Forms.RadioButton()
        Me.optStyle0 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.picTex1 = New System.Windows.Forms.PictureBox()
        Me.picTex0 = New System.Windows.Forms.PictureBox()
        Me.lblColor0 = New System.Windows.Forms.Label()
        Me.lblColor1 = New System.Windows.Forms.Label()
        Me.GroupBoxCurveType = New System.Windows.Forms.GroupBox()
        Me.radProposal = New System.Windows.Forms.RadioButton()
        Me.radWork = New System.Windows.Forms.RadioButton()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.sdlgTextFile = New System.Windows.Forms.SaveFileDialog()
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog()
        Me.SavePicture = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.picCompass = New System.Windows.Forms.PictureBox()
        Me.chkDirectionalCompass = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picTex1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTex0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxCurveType.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCompass, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.Color.Transparent
        Me.Frame2.Controls.Add(Me.optSize500)
        Me.Frame2.Controls.Add(Me.optSize10)
        Me.Frame2.Controls.Add(Me.optSize20)
        Me.Frame2.Controls.Add(Me.optSize50)
        Me.Frame2.Controls.Add(Me.optSize100)
        Me.Frame2.Controls.Add(Me.optSize200)
        Me.Frame2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Frame2.Location = New System.Drawing.Point(586, 401)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(132, 108)
        Me.Frame2.TabIndex = 9
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Size"
        Me.ToolTip1.SetToolTip(Me.Frame2, "Select Size of Circle")
        '
        'optSize500
        '
        Me.optSize500.BackColor = System.Drawing.Color.Transparent
        Me.optSize500.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSize500.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSize500.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSize500.Location = New System.Drawing.Point(65, 76)
        Me.optSize500.Name = "optSize500"
        Me.optSize500.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSize500.Size = New System.Drawing.Size(56, 23)
        Me.optSize500.TabIndex = 15
        Me.optSize500.TabStop = True
        Me.optSize500.Text = "500"
        Me.optSize500.UseVisualStyleBackColor = False
        Me.optSize500.Visible = False
        '
        'optSize10
        '
        Me.optSize10.BackColor = System.Drawing.Color.Transparent
        Me.optSize10.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSize10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSize10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSize10.Location = New System.Drawing.Point(8, 20)
        Me.optSize10.Name = "optSize10"
        Me.optSize10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSize10.Size = New System.Drawing.Size(47, 23)
        Me.optSize10.TabIndex = 14
        Me.optSize10.TabStop = True
        Me.optSize10.Tag = ""
        Me.optSize10.Text = "10"
        Me.optSize10.UseVisualStyleBackColor = False
        '
        'optSize20
        '
        Me.optSize20.BackColor = System.Drawing.Color.Transparent
        Me.optSize20.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSize20.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSize20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSize20.Location = New System.Drawing.Point(64, 20)
        Me.optSize20.Name = "optSize20"
        Me.optSize20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSize20.Size = New System.Drawing.Size(53, 23)
        Me.optSize20.TabIndex = 13
        Me.optSize20.TabStop = True
        Me.optSize20.Text = "20"
        Me.optSize20.UseVisualStyleBackColor = False
        '
        'optSize50
        '
        Me.optSize50.BackColor = System.Drawing.Color.Transparent
        Me.optSize50.Checked = True
        Me.optSize50.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSize50.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSize50.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSize50.Location = New System.Drawing.Point(8, 48)
        Me.optSize50.Name = "optSize50"
        Me.optSize50.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSize50.Size = New System.Drawing.Size(47, 23)
        Me.optSize50.TabIndex = 12
        Me.optSize50.TabStop = True
        Me.optSize50.Text = "50"
        Me.optSize50.UseVisualStyleBackColor = False
        '
        'optSize100
        '
        Me.optSize100.BackColor = System.Drawing.Color.Transparent
        Me.optSize100.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSize100.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSize100.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSize100.Location = New System.Drawing.Point(64, 48)
        Me.optSize100.Name = "optSize100"
        Me.optSize100.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSize100.Size = New System.Drawing.Size(53, 23)
        Me.optSize100.TabIndex = 11
        Me.optSize100.TabStop = True
        Me.optSize100.Text = "100"
        Me.optSize100.UseVisualStyleBackColor = False
        '
        'optSize200
        '
        Me.optSize200.BackColor = System.Drawing.Color.Transparent
        Me.optSize200.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSize200.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSize200.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSize200.Location = New System.Drawing.Point(8, 76)
        Me.optSize200.Name = "optSize200"
        Me.optSize200.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSize200.Size = New System.Drawing.Size(56, 23)
        Me.optSize200.TabIndex = 10
        Me.optSize200.TabStop = True
        Me.optSize200.Text = "200"
        Me.optSize200.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.Color.Transparent
        Me.Frame1.Controls.Add(Me.optStyle1)
        Me.Frame1.Controls.Add(Me.optStyle0)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Frame1.Location = New System.Drawing.Point(586, 95)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(132, 75)
        Me.Frame1.TabIndex = 6
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Style"
        Me.ToolTip1.SetToolTip(Me.Frame1, "Select Style of Circle")
        '
        'optStyle1
        '
        Me.optStyle1.BackColor = System.Drawing.Color.Transparent
        Me.optStyle1.Checked = True
        Me.optStyle1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optStyle1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStyle1.Location = New System.Drawing.Point(12, 47)
        Me.optStyle1.Name = "optStyle1"
        Me.optStyle1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optStyle1.Size = New System.Drawing.Size(91, 19)
        Me.optStyle1.TabIndex = 8
        Me.optStyle1.TabStop = True
        Me.optStyle1.Tag = "1"
        Me.optStyle1.Text = "Circular"
        Me.optStyle1.UseVisualStyleBackColor = False
        '
        'optStyle0
        '
        Me.optStyle0.BackColor = System.Drawing.Color.Transparent
        Me.optStyle0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optStyle0.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optStyle0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStyle0.Location = New System.Drawing.Point(12, 19)
        Me.optStyle0.Name = "optStyle0"
        Me.optStyle0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optStyle0.Size = New System.Drawing.Size(97, 22)
        Me.optStyle0.TabIndex = 7
        Me.optStyle0.TabStop = True
        Me.optStyle0.Tag = "0"
        Me.optStyle0.Text = "Staggered"
        Me.optStyle0.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox4)
        Me.GroupBox1.Controls.Add(Me.CheckBox3)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.picTex1)
        Me.GroupBox1.Controls.Add(Me.picTex0)
        Me.GroupBox1.Controls.Add(Me.lblColor0)
        Me.GroupBox1.Controls.Add(Me.lblColor1)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(586, 176)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(132, 160)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Background"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "Colors && Textures for alternating radii")
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(4, 127)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox4.TabIndex = 16
        Me.CheckBox4.Tag = "3"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(4, 94)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox3.TabIndex = 15
        Me.CheckBox3.Tag = "2"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Checked = True
        Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox2.Location = New System.Drawing.Point(4, 61)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox2.TabIndex = 14
        Me.CheckBox2.Tag = "1"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(4, 28)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox1.TabIndex = 10
        Me.CheckBox1.Tag = "0"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'picTex1
        '
        Me.picTex1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTex1.Image = CType(resources.GetObject("picTex1.Image"), System.Drawing.Image)
        Me.picTex1.Location = New System.Drawing.Point(32, 120)
        Me.picTex1.Name = "picTex1"
        Me.picTex1.Size = New System.Drawing.Size(32, 32)
        Me.picTex1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picTex1.TabIndex = 13
        Me.picTex1.TabStop = False
        '
        'picTex0
        '
        Me.picTex0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTex0.Image = CType(resources.GetObject("picTex0.Image"), System.Drawing.Image)
        Me.picTex0.Location = New System.Drawing.Point(32, 84)
        Me.picTex0.Name = "picTex0"
        Me.picTex0.Size = New System.Drawing.Size(32, 32)
        Me.picTex0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picTex0.TabIndex = 12
        Me.picTex0.TabStop = False
        '
        'lblColor0
        '
        Me.lblColor0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblColor0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColor0.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblColor0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColor0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColor0.Location = New System.Drawing.Point(32, 20)
        Me.lblColor0.Name = "lblColor0"
        Me.lblColor0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblColor0.Size = New System.Drawing.Size(68, 28)
        Me.lblColor0.TabIndex = 4
        Me.lblColor0.Tag = "0"
        Me.lblColor0.Text = " "
        '
        'lblColor1
        '
        Me.lblColor1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblColor1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColor1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblColor1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColor1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColor1.Location = New System.Drawing.Point(32, 52)
        Me.lblColor1.Name = "lblColor1"
        Me.lblColor1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblColor1.Size = New System.Drawing.Size(68, 28)
        Me.lblColor1.TabIndex = 5
        Me.lblColor1.Tag = "1"
        Me.lblColor1.Text = " "
        '
        'GroupBoxCurveType
        '
        Me.GroupBoxCurveType.BackColor = System.Drawing.Color.Transparent
        Me.GroupBoxCurveType.Controls.Add(Me.radProposal)
        Me.GroupBoxCurveType.Controls.Add(Me.radWork)
        Me.GroupBoxCurveType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxCurveType.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.GroupBoxCurveType.Location = New System.Drawing.Point(586, 12)
        Me.GroupBoxCurveType.Name = "GroupBoxCurveType"
        Me.GroupBoxCurveType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxCurveType.Size = New System.Drawing.Size(132, 75)
        Me.GroupBoxCurveType.TabIndex = 12
        Me.GroupBoxCurveType.TabStop = False
        Me.GroupBoxCurveType.Text = "Curve Type"
        Me.ToolTip1.SetToolTip(Me.GroupBoxCurveType, "Select Style of Circle")
        '
        'radProposal
        '
        Me.radProposal.BackColor = System.Drawing.Color.Transparent
        Me.radProposal.Cursor = System.Windows.Forms.Cursors.Default
        Me.radProposal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radProposal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.radProposal.Location = New System.Drawing.Point(14, 47)
        Me.radProposal.Name = "radProposal"
        Me.radProposal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.radProposal.Size = New System.Drawing.Size(91, 19)
        Me.radProposal.TabIndex = 8
        Me.radProposal.Tag = "ProposalCurve"
        Me.radProposal.Text = "Proposal"
        Me.radProposal.UseVisualStyleBackColor = False
        '
        'radWork
        '
        Me.radWork.BackColor = System.Drawing.Color.Transparent
        Me.radWork.Checked = True
        Me.radWork.Cursor = System.Windows.Forms.Cursors.Default
        Me.radWork.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radWork.ForeColor = System.Drawing.SystemColors.ControlText
        Me.radWork.Location = New System.Drawing.Point(14, 19)
        Me.radWork.Name = "radWork"
        Me.radWork.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.radWork.Size = New System.Drawing.Size(97, 22)
        Me.radWork.TabIndex = 7
        Me.radWork.TabStop = True
        Me.radWork.Tag = "WorkCurve"
        Me.radWork.Text = "Work"
        Me.radWork.UseVisualStyleBackColor = False
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(618, 546)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(71, 26)
        Me.ComboBox1.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.ComboBox1, "Inclination at which Magnetic Toolface switches to High Side Toolface.")
        '
        'SavePicture
        '
        Me.SavePicture.BackColor = System.Drawing.SystemColors.Control
        Me.SavePicture.Cursor = System.Windows.Forms.Cursors.Default
        Me.SavePicture.Enabled = False
        Me.SavePicture.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SavePicture.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SavePicture.Location = New System.Drawing.Point(707, 581)
        Me.SavePicture.Name = "SavePicture"
        Me.SavePicture.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SavePicture.Size = New System.Drawing.Size(103, 29)
        Me.SavePicture.TabIndex = 3
        Me.SavePicture.Text = "Save It"
        Me.SavePicture.UseVisualStyleBackColor = False
        Me.SavePicture.Visible = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(598, 582)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOK.Size = New System.Drawing.Size(103, 29)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.Color.White
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Location = New System.Drawing.Point(12, 12)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(560, 560)
        Me.Picture1.TabIndex = 0
        Me.Picture1.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(586, 371)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(132, 24)
        Me.Label2.TabIndex = 11
        Me.Label2.Tag = "1"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(597, 521)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Mag. To Highside"
        '
        'picCompass
        '
        Me.picCompass.BackColor = System.Drawing.Color.White
        Me.picCompass.Cursor = System.Windows.Forms.Cursors.Default
        Me.picCompass.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picCompass.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picCompass.Location = New System.Drawing.Point(22, 26)
        Me.picCompass.Name = "picCompass"
        Me.picCompass.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picCompass.Size = New System.Drawing.Size(69, 222)
        Me.picCompass.TabIndex = 16
        Me.picCompass.TabStop = False
        '
        'chkDirectionalCompass
        '
        Me.chkDirectionalCompass.AutoSize = True
        Me.chkDirectionalCompass.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDirectionalCompass.Location = New System.Drawing.Point(186, 586)
        Me.chkDirectionalCompass.Name = "chkDirectionalCompass"
        Me.chkDirectionalCompass.Size = New System.Drawing.Size(212, 20)
        Me.chkDirectionalCompass.TabIndex = 17
        Me.chkDirectionalCompass.Text = "Show Directional Compass"
        Me.chkDirectionalCompass.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(597, 350)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 16)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Text Back Color:"
        '
        'frmSightMaker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(738, 619)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkDirectionalCompass)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBoxCurveType)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.SavePicture)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.picCompass)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSightMaker"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sight Editor"
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.picTex1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTex0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxCurveType.ResumeLayout(False)
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCompass, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents picTex1 As System.Windows.Forms.PictureBox
    Friend WithEvents picTex0 As System.Windows.Forms.PictureBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents GroupBoxCurveType As System.Windows.Forms.GroupBox
    Public WithEvents radProposal As System.Windows.Forms.RadioButton
    Public WithEvents radWork As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Public WithEvents picCompass As System.Windows.Forms.PictureBox
    Friend WithEvents chkDirectionalCompass As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents optSize500 As System.Windows.Forms.RadioButton
#End Region
End Class
