<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BHAInput
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New TabControl With {.Name = "TabControl1", .Dock = DockStyle.Fill}
        Me.tabJobInfo = New TabPage With {.Name = "tabJobInfo", .Text = "Job"}
        Me.tabBHA = New TabPage With {.Name = "tabBHA", .Text = "BHA"}
        Me.gridJob = New DataGridView With {.Name = "gridJob", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        Me.gridBHA = New DataGridView With {.Name = "gridBHA", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        Me.pnlButtons = New Panel With {.Name = "pnlButtons", .Dock = DockStyle.Bottom, .Size = New Size(624, 36)}
        Me.btnAdd = New Button With {.Name = "btnAdd", .Text = "Add", .Location = New Point(375, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(456, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(537, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.tabJobInfo.Controls.Add(Me.gridJob)
        Me.tabBHA.Controls.Add(Me.gridBHA)
        Me.TabControl1.TabPages.AddRange(New TabPage() {Me.tabJobInfo, Me.tabBHA})
        Me.pnlButtons.Controls.AddRange(New Control() {Me.btnAdd, Me.btnOK, Me.btnCancel})
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.pnlButtons)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(624, 401)
        Me.Name = "BHAInput"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "BHA Input"
    End Sub
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents tabJobInfo As TabPage
    Friend WithEvents tabBHA As TabPage
    Friend WithEvents gridJob As DataGridView
    Friend WithEvents gridBHA As DataGridView
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
