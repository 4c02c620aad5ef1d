Partial Class Textures
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents VScroll1 As System.Windows.Forms.VScrollBar
    Public WithEvents Shape2 As System.Windows.Forms.Label
    Public WithEvents Image2 As System.Windows.Forms.PictureBox
    Public WithEvents _Image1_15 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_15 As System.Windows.Forms.Label
    Public WithEvents _Image1_14 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_14 As System.Windows.Forms.Label
    Public WithEvents _Image1_13 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_13 As System.Windows.Forms.Label
    Public WithEvents _Image1_12 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_12 As System.Windows.Forms.Label
    Public WithEvents _Image1_11 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_11 As System.Windows.Forms.Label
    Public WithEvents _Image1_10 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_10 As System.Windows.Forms.Label
    Public WithEvents _Image1_9 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_9 As System.Windows.Forms.Label
    Public WithEvents _Image1_8 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_8 As System.Windows.Forms.Label
    Public WithEvents _Image1_7 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_7 As System.Windows.Forms.Label
    Public WithEvents _Image1_6 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_6 As System.Windows.Forms.Label
    Public WithEvents _Image1_5 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_5 As System.Windows.Forms.Label
    Public WithEvents _Image1_4 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_4 As System.Windows.Forms.Label
    Public WithEvents _Image1_3 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_3 As System.Windows.Forms.Label
    Public WithEvents _Image1_2 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_2 As System.Windows.Forms.Label
    Public WithEvents _Image1_1 As System.Windows.Forms.PictureBox
    Public WithEvents _Shape1_1 As System.Windows.Forms.Label
    Public WithEvents _Shape1_0 As System.Windows.Forms.Label
    Public WithEvents _Image1_0 As System.Windows.Forms.PictureBox
    Public WithEvents Dir1 As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Public WithEvents Drive1 As Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
    Public WithEvents File1 As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Public WithEvents Image1 As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
    Public WithEvents Shape1 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnView As System.Windows.Forms.Button
    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Public WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Public WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Public WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Public WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents ImgFrame As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Textures))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.VScroll1 = New System.Windows.Forms.VScrollBar
        Me.ImgFrame = New System.Windows.Forms.Panel
        Me._Image1_0 = New System.Windows.Forms.PictureBox
        Me.lblFileName = New System.Windows.Forms.Label
        Me.Image2 = New System.Windows.Forms.PictureBox
        Me._Image1_15 = New System.Windows.Forms.PictureBox
        Me._Shape1_15 = New System.Windows.Forms.Label
        Me._Image1_14 = New System.Windows.Forms.PictureBox
        Me._Shape1_14 = New System.Windows.Forms.Label
        Me._Image1_13 = New System.Windows.Forms.PictureBox
        Me._Shape1_13 = New System.Windows.Forms.Label
        Me._Image1_12 = New System.Windows.Forms.PictureBox
        Me._Shape1_12 = New System.Windows.Forms.Label
        Me._Image1_11 = New System.Windows.Forms.PictureBox
        Me._Shape1_11 = New System.Windows.Forms.Label
        Me._Image1_10 = New System.Windows.Forms.PictureBox
        Me._Shape1_10 = New System.Windows.Forms.Label
        Me._Image1_9 = New System.Windows.Forms.PictureBox
        Me._Shape1_9 = New System.Windows.Forms.Label
        Me._Image1_8 = New System.Windows.Forms.PictureBox
        Me._Shape1_8 = New System.Windows.Forms.Label
        Me._Image1_7 = New System.Windows.Forms.PictureBox
        Me._Shape1_7 = New System.Windows.Forms.Label
        Me._Image1_6 = New System.Windows.Forms.PictureBox
        Me._Shape1_6 = New System.Windows.Forms.Label
        Me._Image1_5 = New System.Windows.Forms.PictureBox
        Me._Shape1_5 = New System.Windows.Forms.Label
        Me._Image1_4 = New System.Windows.Forms.PictureBox
        Me._Shape1_4 = New System.Windows.Forms.Label
        Me._Image1_3 = New System.Windows.Forms.PictureBox
        Me._Shape1_3 = New System.Windows.Forms.Label
        Me._Image1_2 = New System.Windows.Forms.PictureBox
        Me._Shape1_2 = New System.Windows.Forms.Label
        Me._Image1_1 = New System.Windows.Forms.PictureBox
        Me._Shape1_1 = New System.Windows.Forms.Label
        Me._Shape1_0 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.Shape2 = New System.Windows.Forms.Label
        Me.Dir1 = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox
        Me.Drive1 = New Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
        Me.File1 = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
        Me.Image1 = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        Me.Shape1 = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnView = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.ImgFrame.SuspendLayout()
        CType(Me._Image1_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._Image1_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Shape1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VScroll1
        '
        Me.VScroll1.Cursor = System.Windows.Forms.Cursors.Default
        Me.VScroll1.LargeChange = 16
        Me.VScroll1.Location = New System.Drawing.Point(495, 35)
        Me.VScroll1.Maximum = 32782
        Me.VScroll1.Name = "VScroll1"
        Me.VScroll1.Size = New System.Drawing.Size(19, 275)
        Me.VScroll1.SmallChange = 4
        Me.VScroll1.TabIndex = 7
        Me.VScroll1.TabStop = True
        '
        'ImgFrame
        '
        Me.ImgFrame.BackColor = System.Drawing.SystemColors.Control
        Me.ImgFrame.Controls.Add(Me._Image1_0)
        Me.ImgFrame.Controls.Add(Me.lblFileName)
        Me.ImgFrame.Controls.Add(Me.Image2)
        Me.ImgFrame.Controls.Add(Me._Image1_15)
        Me.ImgFrame.Controls.Add(Me._Shape1_15)
        Me.ImgFrame.Controls.Add(Me._Image1_14)
        Me.ImgFrame.Controls.Add(Me._Shape1_14)
        Me.ImgFrame.Controls.Add(Me._Image1_13)
        Me.ImgFrame.Controls.Add(Me._Shape1_13)
        Me.ImgFrame.Controls.Add(Me._Image1_12)
        Me.ImgFrame.Controls.Add(Me._Shape1_12)
        Me.ImgFrame.Controls.Add(Me._Image1_11)
        Me.ImgFrame.Controls.Add(Me._Shape1_11)
        Me.ImgFrame.Controls.Add(Me._Image1_10)
        Me.ImgFrame.Controls.Add(Me._Shape1_10)
        Me.ImgFrame.Controls.Add(Me._Image1_9)
        Me.ImgFrame.Controls.Add(Me._Shape1_9)
        Me.ImgFrame.Controls.Add(Me._Image1_8)
        Me.ImgFrame.Controls.Add(Me._Shape1_8)
        Me.ImgFrame.Controls.Add(Me._Image1_7)
        Me.ImgFrame.Controls.Add(Me._Shape1_7)
        Me.ImgFrame.Controls.Add(Me._Image1_6)
        Me.ImgFrame.Controls.Add(Me._Shape1_6)
        Me.ImgFrame.Controls.Add(Me._Image1_5)
        Me.ImgFrame.Controls.Add(Me._Shape1_5)
        Me.ImgFrame.Controls.Add(Me._Image1_4)
        Me.ImgFrame.Controls.Add(Me._Shape1_4)
        Me.ImgFrame.Controls.Add(Me._Image1_3)
        Me.ImgFrame.Controls.Add(Me._Shape1_3)
        Me.ImgFrame.Controls.Add(Me._Image1_2)
        Me.ImgFrame.Controls.Add(Me._Shape1_2)
        Me.ImgFrame.Controls.Add(Me._Image1_1)
        Me.ImgFrame.Controls.Add(Me._Shape1_1)
        Me.ImgFrame.Controls.Add(Me._Shape1_0)
        Me.ImgFrame.Controls.Add(Me.PictureBox1)
        Me.ImgFrame.Controls.Add(Me.PictureBox2)
        Me.ImgFrame.Controls.Add(Me.PictureBox3)
        Me.ImgFrame.Controls.Add(Me.PictureBox4)
        Me.ImgFrame.Controls.Add(Me.PictureBox5)
        Me.ImgFrame.Controls.Add(Me.Shape2)
        Me.ImgFrame.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImgFrame.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ImgFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ImgFrame.Location = New System.Drawing.Point(155, 36)
        Me.ImgFrame.Name = "ImgFrame"
        Me.ImgFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ImgFrame.Size = New System.Drawing.Size(340, 304)
        Me.ImgFrame.TabIndex = 3
        '
        '_Image1_0
        '
        Me._Image1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_0, CType(0, Short))
        Me._Image1_0.Location = New System.Drawing.Point(10, 10)
        Me._Image1_0.Name = "_Image1_0"
        Me._Image1_0.Size = New System.Drawing.Size(65, 50)
        Me._Image1_0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_0.TabIndex = 33
        Me._Image1_0.TabStop = False
        '
        'lblFileName
        '
        Me.lblFileName.BackColor = System.Drawing.Color.White
        Me.lblFileName.Location = New System.Drawing.Point(5, 280)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(330, 20)
        Me.lblFileName.TabIndex = 34
        Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Image2
        '
        Me.Image2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image2.Location = New System.Drawing.Point(282, 278)
        Me.Image2.Name = "Image2"
        Me.Image2.Size = New System.Drawing.Size(11, 23)
        Me.Image2.TabIndex = 1
        Me.Image2.TabStop = False
        Me.Image2.Visible = False
        '
        '_Image1_15
        '
        Me._Image1_15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_15, CType(15, Short))
        Me._Image1_15.Location = New System.Drawing.Point(265, 220)
        Me._Image1_15.Name = "_Image1_15"
        Me._Image1_15.Size = New System.Drawing.Size(65, 50)
        Me._Image1_15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_15.TabIndex = 2
        Me._Image1_15.TabStop = False
        '
        '_Shape1_15
        '
        Me._Shape1_15.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_15, CType(15, Short))
        Me._Shape1_15.Location = New System.Drawing.Point(260, 215)
        Me._Shape1_15.Name = "_Shape1_15"
        Me._Shape1_15.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_15.TabIndex = 3
        Me._Shape1_15.Visible = False
        '
        '_Image1_14
        '
        Me._Image1_14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_14, CType(14, Short))
        Me._Image1_14.Location = New System.Drawing.Point(180, 220)
        Me._Image1_14.Name = "_Image1_14"
        Me._Image1_14.Size = New System.Drawing.Size(65, 50)
        Me._Image1_14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_14.TabIndex = 4
        Me._Image1_14.TabStop = False
        '
        '_Shape1_14
        '
        Me._Shape1_14.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_14, CType(14, Short))
        Me._Shape1_14.Location = New System.Drawing.Point(175, 215)
        Me._Shape1_14.Name = "_Shape1_14"
        Me._Shape1_14.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_14.TabIndex = 5
        Me._Shape1_14.Visible = False
        '
        '_Image1_13
        '
        Me._Image1_13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_13, CType(13, Short))
        Me._Image1_13.Location = New System.Drawing.Point(95, 220)
        Me._Image1_13.Name = "_Image1_13"
        Me._Image1_13.Size = New System.Drawing.Size(65, 50)
        Me._Image1_13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_13.TabIndex = 6
        Me._Image1_13.TabStop = False
        '
        '_Shape1_13
        '
        Me._Shape1_13.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_13, CType(13, Short))
        Me._Shape1_13.Location = New System.Drawing.Point(90, 215)
        Me._Shape1_13.Name = "_Shape1_13"
        Me._Shape1_13.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_13.TabIndex = 7
        Me._Shape1_13.Visible = False
        '
        '_Image1_12
        '
        Me._Image1_12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_12, CType(12, Short))
        Me._Image1_12.Location = New System.Drawing.Point(10, 220)
        Me._Image1_12.Name = "_Image1_12"
        Me._Image1_12.Size = New System.Drawing.Size(65, 50)
        Me._Image1_12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_12.TabIndex = 8
        Me._Image1_12.TabStop = False
        '
        '_Shape1_12
        '
        Me._Shape1_12.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_12, CType(12, Short))
        Me._Shape1_12.Location = New System.Drawing.Point(5, 215)
        Me._Shape1_12.Name = "_Shape1_12"
        Me._Shape1_12.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_12.TabIndex = 9
        Me._Shape1_12.Visible = False
        '
        '_Image1_11
        '
        Me._Image1_11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_11, CType(11, Short))
        Me._Image1_11.Location = New System.Drawing.Point(265, 150)
        Me._Image1_11.Name = "_Image1_11"
        Me._Image1_11.Size = New System.Drawing.Size(65, 50)
        Me._Image1_11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_11.TabIndex = 10
        Me._Image1_11.TabStop = False
        '
        '_Shape1_11
        '
        Me._Shape1_11.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_11, CType(11, Short))
        Me._Shape1_11.Location = New System.Drawing.Point(260, 145)
        Me._Shape1_11.Name = "_Shape1_11"
        Me._Shape1_11.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_11.TabIndex = 11
        Me._Shape1_11.Visible = False
        '
        '_Image1_10
        '
        Me._Image1_10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_10, CType(10, Short))
        Me._Image1_10.Location = New System.Drawing.Point(180, 150)
        Me._Image1_10.Name = "_Image1_10"
        Me._Image1_10.Size = New System.Drawing.Size(65, 50)
        Me._Image1_10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_10.TabIndex = 12
        Me._Image1_10.TabStop = False
        '
        '_Shape1_10
        '
        Me._Shape1_10.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_10, CType(10, Short))
        Me._Shape1_10.Location = New System.Drawing.Point(175, 145)
        Me._Shape1_10.Name = "_Shape1_10"
        Me._Shape1_10.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_10.TabIndex = 13
        Me._Shape1_10.Visible = False
        '
        '_Image1_9
        '
        Me._Image1_9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_9, CType(9, Short))
        Me._Image1_9.Location = New System.Drawing.Point(95, 150)
        Me._Image1_9.Name = "_Image1_9"
        Me._Image1_9.Size = New System.Drawing.Size(65, 50)
        Me._Image1_9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_9.TabIndex = 14
        Me._Image1_9.TabStop = False
        '
        '_Shape1_9
        '
        Me._Shape1_9.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_9, CType(9, Short))
        Me._Shape1_9.Location = New System.Drawing.Point(90, 145)
        Me._Shape1_9.Name = "_Shape1_9"
        Me._Shape1_9.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_9.TabIndex = 15
        Me._Shape1_9.Visible = False
        '
        '_Image1_8
        '
        Me._Image1_8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_8, CType(8, Short))
        Me._Image1_8.Location = New System.Drawing.Point(10, 150)
        Me._Image1_8.Name = "_Image1_8"
        Me._Image1_8.Size = New System.Drawing.Size(65, 50)
        Me._Image1_8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_8.TabIndex = 16
        Me._Image1_8.TabStop = False
        '
        '_Shape1_8
        '
        Me._Shape1_8.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_8, CType(8, Short))
        Me._Shape1_8.Location = New System.Drawing.Point(5, 145)
        Me._Shape1_8.Name = "_Shape1_8"
        Me._Shape1_8.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_8.TabIndex = 17
        Me._Shape1_8.Visible = False
        '
        '_Image1_7
        '
        Me._Image1_7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_7, CType(7, Short))
        Me._Image1_7.Location = New System.Drawing.Point(265, 80)
        Me._Image1_7.Name = "_Image1_7"
        Me._Image1_7.Size = New System.Drawing.Size(65, 50)
        Me._Image1_7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_7.TabIndex = 18
        Me._Image1_7.TabStop = False
        '
        '_Shape1_7
        '
        Me._Shape1_7.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_7, CType(7, Short))
        Me._Shape1_7.Location = New System.Drawing.Point(260, 75)
        Me._Shape1_7.Name = "_Shape1_7"
        Me._Shape1_7.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_7.TabIndex = 19
        Me._Shape1_7.Visible = False
        '
        '_Image1_6
        '
        Me._Image1_6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_6, CType(6, Short))
        Me._Image1_6.Location = New System.Drawing.Point(180, 80)
        Me._Image1_6.Name = "_Image1_6"
        Me._Image1_6.Size = New System.Drawing.Size(65, 50)
        Me._Image1_6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_6.TabIndex = 20
        Me._Image1_6.TabStop = False
        '
        '_Shape1_6
        '
        Me._Shape1_6.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_6, CType(6, Short))
        Me._Shape1_6.Location = New System.Drawing.Point(175, 75)
        Me._Shape1_6.Name = "_Shape1_6"
        Me._Shape1_6.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_6.TabIndex = 21
        Me._Shape1_6.Visible = False
        '
        '_Image1_5
        '
        Me._Image1_5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_5, CType(5, Short))
        Me._Image1_5.Location = New System.Drawing.Point(95, 80)
        Me._Image1_5.Name = "_Image1_5"
        Me._Image1_5.Size = New System.Drawing.Size(65, 50)
        Me._Image1_5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_5.TabIndex = 22
        Me._Image1_5.TabStop = False
        '
        '_Shape1_5
        '
        Me._Shape1_5.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_5, CType(5, Short))
        Me._Shape1_5.Location = New System.Drawing.Point(90, 75)
        Me._Shape1_5.Name = "_Shape1_5"
        Me._Shape1_5.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_5.TabIndex = 23
        Me._Shape1_5.Visible = False
        '
        '_Image1_4
        '
        Me._Image1_4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_4, CType(4, Short))
        Me._Image1_4.Location = New System.Drawing.Point(10, 80)
        Me._Image1_4.Name = "_Image1_4"
        Me._Image1_4.Size = New System.Drawing.Size(65, 50)
        Me._Image1_4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_4.TabIndex = 24
        Me._Image1_4.TabStop = False
        '
        '_Shape1_4
        '
        Me._Shape1_4.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_4, CType(4, Short))
        Me._Shape1_4.Location = New System.Drawing.Point(5, 75)
        Me._Shape1_4.Name = "_Shape1_4"
        Me._Shape1_4.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_4.TabIndex = 25
        Me._Shape1_4.Visible = False
        '
        '_Image1_3
        '
        Me._Image1_3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_3, CType(3, Short))
        Me._Image1_3.Location = New System.Drawing.Point(265, 10)
        Me._Image1_3.Name = "_Image1_3"
        Me._Image1_3.Size = New System.Drawing.Size(65, 50)
        Me._Image1_3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_3.TabIndex = 26
        Me._Image1_3.TabStop = False
        '
        '_Shape1_3
        '
        Me._Shape1_3.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_3, CType(3, Short))
        Me._Shape1_3.Location = New System.Drawing.Point(260, 5)
        Me._Shape1_3.Name = "_Shape1_3"
        Me._Shape1_3.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_3.TabIndex = 27
        Me._Shape1_3.Visible = False
        '
        '_Image1_2
        '
        Me._Image1_2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_2, CType(2, Short))
        Me._Image1_2.Location = New System.Drawing.Point(180, 10)
        Me._Image1_2.Name = "_Image1_2"
        Me._Image1_2.Size = New System.Drawing.Size(65, 50)
        Me._Image1_2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_2.TabIndex = 28
        Me._Image1_2.TabStop = False
        '
        '_Shape1_2
        '
        Me._Shape1_2.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_2, CType(2, Short))
        Me._Shape1_2.Location = New System.Drawing.Point(175, 5)
        Me._Shape1_2.Name = "_Shape1_2"
        Me._Shape1_2.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_2.TabIndex = 29
        Me._Shape1_2.Visible = False
        '
        '_Image1_1
        '
        Me._Image1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SetIndex(Me._Image1_1, CType(1, Short))
        Me._Image1_1.Location = New System.Drawing.Point(95, 10)
        Me._Image1_1.Name = "_Image1_1"
        Me._Image1_1.Size = New System.Drawing.Size(65, 50)
        Me._Image1_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._Image1_1.TabIndex = 30
        Me._Image1_1.TabStop = False
        '
        '_Shape1_1
        '
        Me._Shape1_1.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_1, CType(1, Short))
        Me._Shape1_1.Location = New System.Drawing.Point(90, 5)
        Me._Shape1_1.Name = "_Shape1_1"
        Me._Shape1_1.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_1.TabIndex = 31
        Me._Shape1_1.Visible = False
        '
        '_Shape1_0
        '
        Me._Shape1_0.BackColor = System.Drawing.Color.Transparent
        Me._Shape1_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape1.SetIndex(Me._Shape1_0, CType(0, Short))
        Me._Shape1_0.Location = New System.Drawing.Point(5, 5)
        Me._Shape1_0.Name = "_Shape1_0"
        Me._Shape1_0.Size = New System.Drawing.Size(75, 60)
        Me._Shape1_0.TabIndex = 32
        Me._Shape1_0.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox1.Location = New System.Drawing.Point(55, 220)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(65, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 16
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox2.Location = New System.Drawing.Point(140, 220)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(65, 50)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 14
        Me.PictureBox2.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox3.Location = New System.Drawing.Point(90, 210)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(65, 50)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 6
        Me.PictureBox3.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox4.Location = New System.Drawing.Point(255, 210)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(65, 50)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 2
        Me.PictureBox4.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox5.Location = New System.Drawing.Point(15, 210)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(65, 50)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 8
        Me.PictureBox5.TabStop = False
        '
        'Shape2
        '
        Me.Shape2.BackColor = System.Drawing.Color.Transparent
        Me.Shape2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Shape2.Location = New System.Drawing.Point(5, 5)
        Me.Shape2.Name = "Shape2"
        Me.Shape2.Size = New System.Drawing.Size(330, 270)
        Me.Shape2.TabIndex = 0
        Me.Shape2.Visible = False
        '
        'Dir1
        '
        Me.Dir1.BackColor = System.Drawing.SystemColors.Window
        Me.Dir1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Dir1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dir1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Dir1.FormattingEnabled = True
        Me.Dir1.IntegralHeight = False
        Me.Dir1.Location = New System.Drawing.Point(5, 35)
        Me.Dir1.Name = "Dir1"
        Me.Dir1.Size = New System.Drawing.Size(150, 185)
        Me.Dir1.TabIndex = 2
        '
        'Drive1
        '
        Me.Drive1.BackColor = System.Drawing.SystemColors.Window
        Me.Drive1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Drive1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Drive1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Drive1.FormattingEnabled = True
        Me.Drive1.Location = New System.Drawing.Point(5, 5)
        Me.Drive1.Name = "Drive1"
        Me.Drive1.Size = New System.Drawing.Size(150, 21)
        Me.Drive1.TabIndex = 1
        '
        'File1
        '
        Me.File1.BackColor = System.Drawing.SystemColors.Window
        Me.File1.Cursor = System.Windows.Forms.Cursors.Default
        Me.File1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.File1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.File1.FormattingEnabled = True
        Me.File1.Location = New System.Drawing.Point(5, 230)
        Me.File1.Name = "File1"
        Me.File1.Pattern = "*.bmp"
        Me.File1.Size = New System.Drawing.Size(150, 158)
        Me.File1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(190, 350)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(130, 35)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Tag = "0"
        Me.btnOK.Text = "&OK"
        '
        'btnView
        '
        Me.btnView.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.Location = New System.Drawing.Point(345, 350)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(130, 35)
        Me.btnView.TabIndex = 13
        Me.btnView.Tag = "1"
        Me.btnView.Text = "&View Unscaled"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(176, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 15)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Textures
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(519, 398)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnView)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.VScroll1)
        Me.Controls.Add(Me.ImgFrame)
        Me.Controls.Add(Me.Dir1)
        Me.Controls.Add(Me.Drive1)
        Me.Controls.Add(Me.File1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Textures"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Tag = ""
        Me.Text = "Texture Selector "
        Me.ImgFrame.ResumeLayout(False)
        CType(Me._Image1_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._Image1_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Shape1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
