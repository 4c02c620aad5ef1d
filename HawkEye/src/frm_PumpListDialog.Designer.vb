<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_PumpListDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gridPumps = New DataGridView With {.Name = "gridPumps", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        Me.pnlButtons = New Panel With {.Name = "pnlButtons", .Dock = DockStyle.Bottom, .Size = New Size(624, 36)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "Save", .Location = New Point(456, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Close", .DialogResult = DialogResult.Cancel, .Location = New Point(537, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.pnlButtons.Controls.AddRange(New Control() {Me.btnOK, Me.btnCancel})
        Me.Controls.Add(Me.gridPumps)
        Me.Controls.Add(Me.pnlButtons)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(624, 361)
        Me.Name = "frm_PumpListDialog"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Pumps"
    End Sub
    Friend WithEvents gridPumps As DataGridView
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
