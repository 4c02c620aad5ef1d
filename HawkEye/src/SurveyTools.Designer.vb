<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurveyTools
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gridTools = New DataGridView With {.Name = "gridTools", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        Me.pnlButtons = New Panel With {.Name = "pnlButtons", .Dock = DockStyle.Bottom, .Size = New Size(624, 36)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(456, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Close", .DialogResult = DialogResult.Cancel, .Location = New Point(537, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.pnlButtons.Controls.AddRange(New Control() {Me.btnOK, Me.btnCancel})
        Me.Controls.Add(Me.gridTools)
        Me.Controls.Add(Me.pnlButtons)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(624, 361)
        Me.Name = "SurveyTools"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Survey Tool Models"
    End Sub
    Friend WithEvents gridTools As DataGridView
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
