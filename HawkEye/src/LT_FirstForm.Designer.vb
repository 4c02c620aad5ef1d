<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LT_FirstForm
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
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label7 As System.Windows.Forms.Label
        Me.btnView = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtPS = New System.Windows.Forms.TextBox()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.cmbJobList = New System.Windows.Forms.ComboBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkListJobs = New System.Windows.Forms.CheckedListBox()
        Me.chkRunDemo = New System.Windows.Forms.CheckBox()
        Me.pnlRunDemoNAV = New System.Windows.Forms.Panel()
        Me.txtStartHD = New System.Windows.Forms.TextBox()
        Me.pnlSQLAddress = New System.Windows.Forms.Panel()
        Me.txtSQLServerAddr = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        Label7 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.pnlRunDemoNAV.SuspendLayout()
        Me.pnlSQLAddress.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.BackColor = System.Drawing.Color.Transparent
        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label1.ForeColor = System.Drawing.Color.White
        Label1.Location = New System.Drawing.Point(9, 53)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(80, 16)
        Label1.TabIndex = 43
        Label1.Text = "Password:"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.BackColor = System.Drawing.Color.Transparent
        Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label2.ForeColor = System.Drawing.Color.White
        Label2.Location = New System.Drawing.Point(9, 15)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(90, 16)
        Label2.TabIndex = 42
        Label2.Text = "User Name:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.BackColor = System.Drawing.Color.Transparent
        Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label3.ForeColor = System.Drawing.Color.White
        Label3.Location = New System.Drawing.Point(5, 4)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(198, 16)
        Label3.TabIndex = 50
        Label3.Text = "Please select a job to view:"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.BackColor = System.Drawing.Color.Transparent
        Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label4.ForeColor = System.Drawing.Color.White
        Label4.Location = New System.Drawing.Point(170, 10)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(126, 16)
        Label4.TabIndex = 53
        Label4.Text = "Start Hole Depth:"
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.BackColor = System.Drawing.Color.Transparent
        Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label5.ForeColor = System.Drawing.Color.White
        Label5.Location = New System.Drawing.Point(380, 10)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(16, 16)
        Label5.TabIndex = 55
        Label5.Text = "ft"
        '
        'Label7
        '
        Label7.AutoSize = True
        Label7.BackColor = System.Drawing.Color.Transparent
        Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label7.ForeColor = System.Drawing.Color.White
        Label7.Location = New System.Drawing.Point(5, 10)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(171, 16)
        Label7.TabIndex = 53
        Label7.Text = "SQL Server IP Address:"
        '
        'btnView
        '
        Me.btnView.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnView.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.Location = New System.Drawing.Point(145, 81)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(121, 30)
        Me.btnView.TabIndex = 0
        Me.btnView.Text = "View Job"
        Me.btnView.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(307, 46)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 30)
        Me.btnCancel.TabIndex = 41
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'txtPS
        '
        Me.txtPS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPS.Location = New System.Drawing.Point(104, 50)
        Me.txtPS.Name = "txtPS"
        Me.txtPS.Size = New System.Drawing.Size(186, 22)
        Me.txtPS.TabIndex = 45
        Me.txtPS.Tag = ""
        Me.txtPS.UseSystemPasswordChar = True
        '
        'txtID
        '
        Me.txtID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtID.Location = New System.Drawing.Point(104, 12)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(186, 22)
        Me.txtID.TabIndex = 44
        Me.txtID.Tag = ""
        '
        'btnLogin
        '
        Me.btnLogin.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLogin.Location = New System.Drawing.Point(307, 8)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(100, 30)
        Me.btnLogin.TabIndex = 46
        Me.btnLogin.Text = "Sign in"
        Me.btnLogin.UseVisualStyleBackColor = False
        '
        'cmbJobList
        '
        Me.cmbJobList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbJobList.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbJobList.FormattingEnabled = True
        Me.cmbJobList.Location = New System.Drawing.Point(8, 36)
        Me.cmbJobList.Name = "cmbJobList"
        Me.cmbJobList.Size = New System.Drawing.Size(395, 26)
        Me.cmbJobList.TabIndex = 49
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.Red
        Me.lblMessage.Location = New System.Drawing.Point(9, 79)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(230, 16)
        Me.lblMessage.TabIndex = 50
        Me.lblMessage.Text = "Invalid User Name or Password."
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Label3)
        Me.Panel1.Controls.Add(Me.cmbJobList)
        Me.Panel1.Controls.Add(Me.btnView)
        Me.Panel1.Location = New System.Drawing.Point(12, 98)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(405, 126)
        Me.Panel1.TabIndex = 51
        Me.Panel1.Visible = False
        '
        'chkListJobs
        '
        Me.chkListJobs.CheckOnClick = True
        Me.chkListJobs.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkListJobs.FormattingEnabled = True
        Me.chkListJobs.Location = New System.Drawing.Point(21, 243)
        Me.chkListJobs.Name = "chkListJobs"
        Me.chkListJobs.Size = New System.Drawing.Size(394, 23)
        Me.chkListJobs.TabIndex = 51
        Me.chkListJobs.ThreeDCheckBoxes = True
        Me.chkListJobs.Visible = False
        '
        'chkRunDemo
        '
        Me.chkRunDemo.AutoSize = True
        Me.chkRunDemo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRunDemo.ForeColor = System.Drawing.Color.White
        Me.chkRunDemo.Location = New System.Drawing.Point(6, 9)
        Me.chkRunDemo.Name = "chkRunDemo"
        Me.chkRunDemo.Size = New System.Drawing.Size(99, 20)
        Me.chkRunDemo.TabIndex = 52
        Me.chkRunDemo.Text = "Run Demo"
        Me.chkRunDemo.UseVisualStyleBackColor = True
        '
        'pnlRunDemoNAV
        '
        Me.pnlRunDemoNAV.Controls.Add(Label5)
        Me.pnlRunDemoNAV.Controls.Add(Me.txtStartHD)
        Me.pnlRunDemoNAV.Controls.Add(Label4)
        Me.pnlRunDemoNAV.Controls.Add(Me.chkRunDemo)
        Me.pnlRunDemoNAV.Location = New System.Drawing.Point(413, 53)
        Me.pnlRunDemoNAV.Name = "pnlRunDemoNAV"
        Me.pnlRunDemoNAV.Size = New System.Drawing.Size(405, 32)
        Me.pnlRunDemoNAV.TabIndex = 53
        Me.pnlRunDemoNAV.Visible = False
        '
        'txtStartHD
        '
        Me.txtStartHD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStartHD.Location = New System.Drawing.Point(302, 7)
        Me.txtStartHD.Name = "txtStartHD"
        Me.txtStartHD.Size = New System.Drawing.Size(72, 22)
        Me.txtStartHD.TabIndex = 54
        Me.txtStartHD.Tag = ""
        Me.txtStartHD.Text = "11140.0"
        Me.txtStartHD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'pnlSQLAddress
        '
        Me.pnlSQLAddress.Controls.Add(Me.txtSQLServerAddr)
        Me.pnlSQLAddress.Controls.Add(Label7)
        Me.pnlSQLAddress.Location = New System.Drawing.Point(413, 8)
        Me.pnlSQLAddress.Name = "pnlSQLAddress"
        Me.pnlSQLAddress.Size = New System.Drawing.Size(405, 32)
        Me.pnlSQLAddress.TabIndex = 54
        Me.pnlSQLAddress.Visible = False
        '
        'txtSQLServerAddr
        '
        Me.txtSQLServerAddr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSQLServerAddr.Location = New System.Drawing.Point(182, 7)
        Me.txtSQLServerAddr.Name = "txtSQLServerAddr"
        Me.txtSQLServerAddr.Size = New System.Drawing.Size(135, 22)
        Me.txtSQLServerAddr.TabIndex = 54
        Me.txtSQLServerAddr.Tag = ""
        Me.txtSQLServerAddr.Text = "169.254.99.38"
        Me.txtSQLServerAddr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'LT_FirstForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(431, 230)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkListJobs)
        Me.Controls.Add(Me.pnlSQLAddress)
        Me.Controls.Add(Me.pnlRunDemoNAV)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnLogin)
        Me.Controls.Add(Me.txtPS)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Label1)
        Me.Controls.Add(Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LT_FirstForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sign in"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlRunDemoNAV.ResumeLayout(False)
        Me.pnlRunDemoNAV.PerformLayout()
        Me.pnlSQLAddress.ResumeLayout(False)
        Me.pnlSQLAddress.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtPS As System.Windows.Forms.TextBox
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents cmbJobList As System.Windows.Forms.ComboBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkRunDemo As System.Windows.Forms.CheckBox
    Friend WithEvents pnlRunDemoNAV As System.Windows.Forms.Panel
    Friend WithEvents txtStartHD As System.Windows.Forms.TextBox
    Friend WithEvents pnlSQLAddress As System.Windows.Forms.Panel
    Friend WithEvents txtSQLServerAddr As System.Windows.Forms.TextBox
    Friend WithEvents chkListJobs As System.Windows.Forms.CheckedListBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
