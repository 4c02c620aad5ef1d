<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewWellPath
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblName = New Label With {.Name = "lblName", .Text = "Curve name:", .Location = New Point(12, 15), .Size = New Size(85, 20)}
        Me.txtName = New TextBox With {.Name = "txtName", .Location = New Point(100, 12), .Size = New Size(180, 20)}
        Me.lblSlot = New Label With {.Name = "lblSlot", .Text = "Slot:", .Location = New Point(12, 41), .Size = New Size(85, 20)}
        Me.cmbSlot = New ComboBox With {.Name = "cmbSlot", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 38), .Size = New Size(180, 21)}
        Me.radSurvey = New RadioButton With {.Name = "radSurvey", .Text = "Survey", .Checked = True, .Location = New Point(100, 65), .Size = New Size(80, 20)}
        Me.radProposal = New RadioButton With {.Name = "radProposal", .Text = "Proposal", .Location = New Point(185, 65), .Size = New Size(95, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(124, 94)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 94)}
        Me.Controls.AddRange(New Control() {Me.lblName, Me.txtName, Me.lblSlot, Me.cmbSlot, Me.radSurvey, Me.radProposal, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(292, 129)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddNewWellPath"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Curve"
    End Sub
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblSlot As Label
    Friend WithEvents cmbSlot As ComboBox
    Friend WithEvents radSurvey As RadioButton
    Friend WithEvents radProposal As RadioButton
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
