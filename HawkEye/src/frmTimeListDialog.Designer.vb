<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimeListDialog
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
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbalb = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.pnlDepths = New System.Windows.Forms.Panel()
        Me.radToday = New System.Windows.Forms.RadioButton()
        Me.radDepth = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rad24hours = New System.Windows.Forms.RadioButton()
        Me.radDateRange = New System.Windows.Forms.RadioButton()
        Me.radJob = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.radAllLogData = New System.Windows.Forms.RadioButton()
        Me.radLogData = New System.Windows.Forms.RadioButton()
        Me.pnlTimeRange = New System.Windows.Forms.Panel()
        Me.DateTimePicker2 = New System.Windows.Forms.DateTimePicker()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSendToExcel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GrpLogType = New System.Windows.Forms.GroupBox()
        Me.radLWDDepth = New System.Windows.Forms.RadioButton()
        Me.radTime = New System.Windows.Forms.RadioButton()
        Me.grpLWDFilter = New System.Windows.Forms.GroupBox()
        Me.radLWDSmooth = New System.Windows.Forms.RadioButton()
        Me.radLWDRaw = New System.Windows.Forms.RadioButton()
        Me.btnSendToCSV = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.radKPI = New System.Windows.Forms.RadioButton()
        Me.radLog = New System.Windows.Forms.RadioButton()
        Me.btnCreateKPIData = New System.Windows.Forms.Button()
        Me.btnCreateJobFile = New System.Windows.Forms.Button()
        Me.pnlDepths.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlTimeRange.SuspendLayout()
        Me.GrpLogType.SuspendLayout()
        Me.grpLWDFilter.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(97, 10)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(93, 24)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 18)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Start Depth:"
        '
        'lbalb
        '
        Me.lbalb.AutoSize = True
        Me.lbalb.Location = New System.Drawing.Point(5, 48)
        Me.lbalb.Name = "lbalb"
        Me.lbalb.Size = New System.Drawing.Size(81, 18)
        Me.lbalb.TabIndex = 3
        Me.lbalb.Text = "End Depth:"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(97, 45)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(93, 24)
        Me.TextBox2.TabIndex = 2
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'pnlDepths
        '
        Me.pnlDepths.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDepths.Controls.Add(Me.lbalb)
        Me.pnlDepths.Controls.Add(Me.TextBox2)
        Me.pnlDepths.Controls.Add(Me.Label1)
        Me.pnlDepths.Controls.Add(Me.TextBox1)
        Me.pnlDepths.Enabled = False
        Me.pnlDepths.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlDepths.Location = New System.Drawing.Point(13, 300)
        Me.pnlDepths.Name = "pnlDepths"
        Me.pnlDepths.Size = New System.Drawing.Size(208, 79)
        Me.pnlDepths.TabIndex = 4
        '
        'radToday
        '
        Me.radToday.AutoSize = True
        Me.radToday.Location = New System.Drawing.Point(12, 21)
        Me.radToday.Name = "radToday"
        Me.radToday.Size = New System.Drawing.Size(124, 22)
        Me.radToday.TabIndex = 6
        Me.radToday.Text = "Data for Today"
        Me.ToolTip1.SetToolTip(Me.radToday, "Output all the RT data for the selected day to a single worksheet in Excel")
        Me.radToday.UseVisualStyleBackColor = True
        '
        'radDepth
        '
        Me.radDepth.AutoSize = True
        Me.radDepth.Location = New System.Drawing.Point(12, 161)
        Me.radDepth.Name = "radDepth"
        Me.radDepth.Size = New System.Drawing.Size(124, 22)
        Me.radDepth.TabIndex = 7
        Me.radDepth.Text = "RT Depth Data"
        Me.ToolTip1.SetToolTip(Me.radDepth, "Outputs all RT data over an inputed hole depth range.")
        Me.radDepth.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rad24hours)
        Me.GroupBox1.Controls.Add(Me.radDateRange)
        Me.GroupBox1.Controls.Add(Me.radJob)
        Me.GroupBox1.Controls.Add(Me.radDepth)
        Me.GroupBox1.Controls.Add(Me.radToday)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(165, 86)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(206, 194)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Range (Rows)"
        '
        'rad24hours
        '
        Me.rad24hours.AutoSize = True
        Me.rad24hours.Location = New System.Drawing.Point(12, 93)
        Me.rad24hours.Name = "rad24hours"
        Me.rad24hours.Size = New System.Drawing.Size(192, 22)
        Me.rad24hours.TabIndex = 10
        Me.rad24hours.Text = "Data for the last 24 hours"
        Me.ToolTip1.SetToolTip(Me.rad24hours, "Output all the RT data for the selected day to a single worksheet in Excel")
        Me.rad24hours.UseVisualStyleBackColor = True
        '
        'radDateRange
        '
        Me.radDateRange.AutoSize = True
        Me.radDateRange.Location = New System.Drawing.Point(12, 56)
        Me.radDateRange.Name = "radDateRange"
        Me.radDateRange.Size = New System.Drawing.Size(104, 22)
        Me.radDateRange.TabIndex = 9
        Me.radDateRange.Text = "Date Range"
        Me.ToolTip1.SetToolTip(Me.radDateRange, "Outputs a worksheet for each date in a date range.")
        Me.radDateRange.UseVisualStyleBackColor = True
        '
        'radJob
        '
        Me.radJob.AutoSize = True
        Me.radJob.Location = New System.Drawing.Point(12, 129)
        Me.radJob.Name = "radJob"
        Me.radJob.Size = New System.Drawing.Size(108, 22)
        Me.radJob.TabIndex = 8
        Me.radJob.Text = "Data for Job"
        Me.ToolTip1.SetToolTip(Me.radJob, "Outputs all RT data to mulitiple worksheets in an Excel Spreadsheet")
        Me.radJob.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.radAllLogData)
        Me.GroupBox2.Controls.Add(Me.radLogData)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(378, 86)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(176, 84)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Data Scope (Columns)"
        '
        'radAllLogData
        '
        Me.radAllLogData.AutoSize = True
        Me.radAllLogData.Location = New System.Drawing.Point(12, 56)
        Me.radAllLogData.Name = "radAllLogData"
        Me.radAllLogData.Size = New System.Drawing.Size(100, 22)
        Me.radAllLogData.TabIndex = 7
        Me.radAllLogData.Text = "All RT Data"
        Me.radAllLogData.UseVisualStyleBackColor = True
        '
        'radLogData
        '
        Me.radLogData.AutoSize = True
        Me.radLogData.Checked = True
        Me.radLogData.Location = New System.Drawing.Point(12, 21)
        Me.radLogData.Name = "radLogData"
        Me.radLogData.Size = New System.Drawing.Size(142, 22)
        Me.radLogData.TabIndex = 6
        Me.radLogData.TabStop = True
        Me.radLogData.Text = "Just RT Log Data"
        Me.radLogData.UseVisualStyleBackColor = True
        '
        'pnlTimeRange
        '
        Me.pnlTimeRange.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTimeRange.Controls.Add(Me.DateTimePicker2)
        Me.pnlTimeRange.Controls.Add(Me.DateTimePicker1)
        Me.pnlTimeRange.Controls.Add(Me.Label2)
        Me.pnlTimeRange.Controls.Add(Me.Label3)
        Me.pnlTimeRange.Enabled = False
        Me.pnlTimeRange.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlTimeRange.Location = New System.Drawing.Point(249, 300)
        Me.pnlTimeRange.Name = "pnlTimeRange"
        Me.pnlTimeRange.Size = New System.Drawing.Size(306, 79)
        Me.pnlTimeRange.TabIndex = 10
        '
        'DateTimePicker2
        '
        Me.DateTimePicker2.Location = New System.Drawing.Point(89, 45)
        Me.DateTimePicker2.Name = "DateTimePicker2"
        Me.DateTimePicker2.Size = New System.Drawing.Size(205, 24)
        Me.DateTimePicker2.TabIndex = 5
        Me.DateTimePicker2.Value = New Date(2015, 10, 14, 0, 0, 0, 0)
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Location = New System.Drawing.Point(89, 10)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(205, 24)
        Me.DateTimePicker1.TabIndex = 4
        Me.DateTimePicker1.Value = New Date(2015, 10, 14, 0, 0, 0, 0)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 18)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "End Date:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 18)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Start Date:"
        '
        'btnSendToExcel
        '
        Me.btnSendToExcel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSendToExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSendToExcel.Location = New System.Drawing.Point(404, 193)
        Me.btnSendToExcel.Name = "btnSendToExcel"
        Me.btnSendToExcel.Size = New System.Drawing.Size(128, 27)
        Me.btnSendToExcel.TabIndex = 11
        Me.btnSendToExcel.Text = "Send To Excel"
        Me.btnSendToExcel.UseVisualStyleBackColor = False
        '
        'GrpLogType
        '
        Me.GrpLogType.Controls.Add(Me.radLWDDepth)
        Me.GrpLogType.Controls.Add(Me.radTime)
        Me.GrpLogType.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpLogType.Location = New System.Drawing.Point(12, 86)
        Me.GrpLogType.Name = "GrpLogType"
        Me.GrpLogType.Size = New System.Drawing.Size(144, 84)
        Me.GrpLogType.TabIndex = 12
        Me.GrpLogType.TabStop = False
        Me.GrpLogType.Text = "Log Type"
        '
        'radLWDDepth
        '
        Me.radLWDDepth.AutoSize = True
        Me.radLWDDepth.Location = New System.Drawing.Point(9, 56)
        Me.radLWDDepth.Name = "radLWDDepth"
        Me.radLWDDepth.Size = New System.Drawing.Size(103, 22)
        Me.radLWDDepth.TabIndex = 7
        Me.radLWDDepth.Text = "LWD Depth"
        Me.radLWDDepth.UseVisualStyleBackColor = True
        '
        'radTime
        '
        Me.radTime.AutoSize = True
        Me.radTime.Checked = True
        Me.radTime.Location = New System.Drawing.Point(9, 23)
        Me.radTime.Name = "radTime"
        Me.radTime.Size = New System.Drawing.Size(59, 22)
        Me.radTime.TabIndex = 6
        Me.radTime.TabStop = True
        Me.radTime.Text = "Time"
        Me.radTime.UseVisualStyleBackColor = True
        '
        'grpLWDFilter
        '
        Me.grpLWDFilter.Controls.Add(Me.radLWDSmooth)
        Me.grpLWDFilter.Controls.Add(Me.radLWDRaw)
        Me.grpLWDFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpLWDFilter.Location = New System.Drawing.Point(13, 189)
        Me.grpLWDFilter.Name = "grpLWDFilter"
        Me.grpLWDFilter.Size = New System.Drawing.Size(143, 91)
        Me.grpLWDFilter.TabIndex = 13
        Me.grpLWDFilter.TabStop = False
        Me.grpLWDFilter.Text = "LWD Depth Filter"
        '
        'radLWDSmooth
        '
        Me.radLWDSmooth.AutoSize = True
        Me.radLWDSmooth.Checked = True
        Me.radLWDSmooth.Location = New System.Drawing.Point(8, 28)
        Me.radLWDSmooth.Name = "radLWDSmooth"
        Me.radLWDSmooth.Size = New System.Drawing.Size(114, 22)
        Me.radLWDSmooth.TabIndex = 7
        Me.radLWDSmooth.TabStop = True
        Me.radLWDSmooth.Text = "Smooth Data"
        Me.radLWDSmooth.UseVisualStyleBackColor = True
        '
        'radLWDRaw
        '
        Me.radLWDRaw.AutoSize = True
        Me.radLWDRaw.Location = New System.Drawing.Point(8, 60)
        Me.radLWDRaw.Name = "radLWDRaw"
        Me.radLWDRaw.Size = New System.Drawing.Size(91, 22)
        Me.radLWDRaw.TabIndex = 6
        Me.radLWDRaw.Text = "Raw Data"
        Me.radLWDRaw.UseVisualStyleBackColor = True
        '
        'btnSendToCSV
        '
        Me.btnSendToCSV.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSendToCSV.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSendToCSV.Location = New System.Drawing.Point(404, 245)
        Me.btnSendToCSV.Name = "btnSendToCSV"
        Me.btnSendToCSV.Size = New System.Drawing.Size(128, 27)
        Me.btnSendToCSV.TabIndex = 14
        Me.btnSendToCSV.Text = "Send To CSV"
        Me.btnSendToCSV.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.radKPI)
        Me.GroupBox3.Controls.Add(Me.radLog)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(539, 57)
        Me.GroupBox3.TabIndex = 15
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Data Type"
        '
        'radKPI
        '
        Me.radKPI.AutoSize = True
        Me.radKPI.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radKPI.Location = New System.Drawing.Point(294, 23)
        Me.radKPI.Name = "radKPI"
        Me.radKPI.Size = New System.Drawing.Size(92, 22)
        Me.radKPI.TabIndex = 7
        Me.radKPI.Text = "KPI Data"
        Me.radKPI.UseVisualStyleBackColor = True
        '
        'radLog
        '
        Me.radLog.AutoSize = True
        Me.radLog.Checked = True
        Me.radLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radLog.Location = New System.Drawing.Point(105, 23)
        Me.radLog.Name = "radLog"
        Me.radLog.Size = New System.Drawing.Size(94, 22)
        Me.radLog.TabIndex = 6
        Me.radLog.TabStop = True
        Me.radLog.Text = "Log Data"
        Me.radLog.UseVisualStyleBackColor = True
        '
        'btnCreateKPIData
        '
        Me.btnCreateKPIData.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnCreateKPIData.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateKPIData.Location = New System.Drawing.Point(538, 191)
        Me.btnCreateKPIData.Name = "btnCreateKPIData"
        Me.btnCreateKPIData.Size = New System.Drawing.Size(161, 31)
        Me.btnCreateKPIData.TabIndex = 16
        Me.btnCreateKPIData.Text = "Generate KPI Data"
        Me.btnCreateKPIData.UseVisualStyleBackColor = False
        Me.btnCreateKPIData.Visible = False
        '
        'btnCreateJobFile
        '
        Me.btnCreateJobFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnCreateJobFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateJobFile.Location = New System.Drawing.Point(538, 243)
        Me.btnCreateJobFile.Name = "btnCreateJobFile"
        Me.btnCreateJobFile.Size = New System.Drawing.Size(161, 31)
        Me.btnCreateJobFile.TabIndex = 17
        Me.btnCreateJobFile.Text = "Generate Job File"
        Me.btnCreateJobFile.UseVisualStyleBackColor = False
        Me.btnCreateJobFile.Visible = False
        '
        'frmTimeListDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 395)
        Me.Controls.Add(Me.btnCreateJobFile)
        Me.Controls.Add(Me.btnCreateKPIData)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnSendToCSV)
        Me.Controls.Add(Me.grpLWDFilter)
        Me.Controls.Add(Me.GrpLogType)
        Me.Controls.Add(Me.btnSendToExcel)
        Me.Controls.Add(Me.pnlTimeRange)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pnlDepths)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTimeListDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RT Data List Report Dialog"
        Me.pnlDepths.ResumeLayout(False)
        Me.pnlDepths.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.pnlTimeRange.ResumeLayout(False)
        Me.pnlTimeRange.PerformLayout()
        Me.GrpLogType.ResumeLayout(False)
        Me.GrpLogType.PerformLayout()
        Me.grpLWDFilter.ResumeLayout(False)
        Me.grpLWDFilter.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents lbalb As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents pnlDepths As Panel
    Friend WithEvents radToday As RadioButton
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents radDepth As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents radDateRange As RadioButton
    Friend WithEvents radJob As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents radAllLogData As RadioButton
    Friend WithEvents radLogData As RadioButton
    Friend WithEvents pnlTimeRange As Panel
    Friend WithEvents DateTimePicker2 As DateTimePicker
    Friend WithEvents DateTimePicker1 As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents btnSendToExcel As Button
    Friend WithEvents GrpLogType As GroupBox
    Friend WithEvents radLWDDepth As RadioButton
    Friend WithEvents radTime As RadioButton
    Friend WithEvents grpLWDFilter As GroupBox
    Friend WithEvents radLWDSmooth As RadioButton
    Friend WithEvents radLWDRaw As RadioButton
    Friend WithEvents btnSendToCSV As Button
    Friend WithEvents rad24hours As RadioButton
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents radKPI As RadioButton
    Friend WithEvents radLog As RadioButton
    Friend WithEvents btnCreateKPIData As Button
    Friend WithEvents btnCreateJobFile As Button
End Class
