<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGraphicProperties
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gridProperties = New DataGridView With {.Name = "gridProperties", .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .Dock = DockStyle.Fill}
        Me.pnlButtons = New Panel With {.Name = "pnlButtons", .Dock = DockStyle.Bottom, .Size = New Size(364, 36)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(196, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(277, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.gridProperties.Columns.Add("Property", "Property")
        Me.gridProperties.Columns.Add("Value", "Value (double-click a colour)")
        Me.gridProperties.Columns("Property").ReadOnly = True
        Me.gridProperties.Columns("Property").Width = 160
        Me.gridProperties.Columns("Value").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.pnlButtons.Controls.AddRange(New Control() {Me.btnOK, Me.btnCancel})
        Me.Controls.Add(Me.gridProperties)
        Me.Controls.Add(Me.pnlButtons)
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(364, 441)
        Me.Name = "frmGraphicProperties"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Graphic Properties"
    End Sub
    Friend WithEvents gridProperties As DataGridView
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
