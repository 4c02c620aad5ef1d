<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QP_MDTracking
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.radWork = New RadioButton With {.Name = "radWork", .Text = "Track the MD of the work curve", .Location = New Point(12, 12), .Size = New Size(240, 20)}
        Me.radProposal = New RadioButton With {.Name = "radProposal", .Text = "Track the MD of the proposal curve", .Location = New Point(12, 36), .Size = New Size(240, 20)}
        Me.radVertical = New RadioButton With {.Name = "radVertical", .Text = "Vertical depth scale", .Location = New Point(12, 60), .Size = New Size(240, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(96, 90)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(177, 90)}
        Me.Controls.AddRange(New Control() {Me.radWork, Me.radProposal, Me.radVertical, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(264, 125)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QP_MDTracking"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "MD Tracking"
    End Sub
    Friend WithEvents radWork As RadioButton
    Friend WithEvents radProposal As RadioButton
    Friend WithEvents radVertical As RadioButton
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
