<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblField = New Label With {.Name = "lblField", .Text = "Field:", .Location = New Point(12, 15), .Size = New Size(50, 20)}
        Me.cmbField = New ComboBox With {.Name = "cmbField", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(65, 12), .Size = New Size(215, 21)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(124, 44)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 44)}
        Me.Controls.AddRange(New Control() {Me.lblField, Me.cmbField, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(292, 79)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FieldForm"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Move To Field"
    End Sub
    Friend WithEvents lblField As Label
    Friend WithEvents cmbField As ComboBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
