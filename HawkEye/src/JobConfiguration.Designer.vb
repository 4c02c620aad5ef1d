<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JobConfiguration
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DataSet1 = New DataSet("JobConfiguration")
        Dim p As DataTable = Me.DataSet1.Tables.Add("tblParameter")
        For Each c As String In {"Parameter", "Mnemonic", "Unit", "Description", "Type", "Factor", "Null Value", "Minimum", "Maximum"}
            p.Columns.Add(c)
        Next
        Dim l As DataTable = Me.DataSet1.Tables.Add("tblLogCurveInfo")
        For Each c As String In {"Mnemonic", "Unit", "Description"}
            l.Columns.Add(c)
        Next
        Me.cmbLogType = New ComboBox With {.Name = "cmbLogType", .Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.cmbLogType.Items.AddRange(New Object() {"Time", "Time2", "Depth", "Surface Depth"})
        Me.gridParameter = New DataGridView With {.Name = "gridParameter", .Dock = DockStyle.Fill, .DataSource = p, .AllowUserToAddRows = False}
        Me.gridLogCurveInfo = New DataGridView With {.Name = "gridLogCurveInfo", .Dock = DockStyle.Right, .Width = 300, .DataSource = l, .ReadOnly = True, .AllowUserToAddRows = False}
        Me.Controls.AddRange(New Control() {Me.gridParameter, Me.gridLogCurveInfo, Me.cmbLogType})
        Me.ClientSize = New Size(1000, 600)
        Me.Name = "JobConfiguration"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Job Configuration"
    End Sub
    Friend DataSet1 As DataSet
    Friend WithEvents cmbLogType As ComboBox
    Friend WithEvents gridParameter As DataGridView
    Friend WithEvents gridLogCurveInfo As DataGridView
End Class
