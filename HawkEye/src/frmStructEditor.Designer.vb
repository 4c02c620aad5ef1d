<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStructEditor
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbStructures = New ComboBox With {.Name = "cmbStructures", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 12), .Size = New Size(180, 21), .Visible = False}
        Me.lblName = New Label With {.Name = "lblName", .Text = "Name:", .Location = New Point(12, 41), .Size = New Size(85, 20)}
        Me.txtName = New TextBox With {.Name = "txtName", .Location = New Point(100, 38), .Size = New Size(180, 20)}
        Me.lblEasting = New Label With {.Name = "lblEasting", .Text = "Easting:", .Location = New Point(12, 67), .Size = New Size(85, 20)}
        Me.txtEasting = New TextBox With {.Name = "txtEasting", .Text = "0", .Location = New Point(100, 64), .Size = New Size(180, 20)}
        Me.lblNorthing = New Label With {.Name = "lblNorthing", .Text = "Northing:", .Location = New Point(12, 93), .Size = New Size(85, 20)}
        Me.txtNorthing = New TextBox With {.Name = "txtNorthing", .Text = "0", .Location = New Point(100, 90), .Size = New Size(180, 20)}
        Me.lblElevation = New Label With {.Name = "lblElevation", .Text = "Elevation:", .Location = New Point(12, 119), .Size = New Size(85, 20)}
        Me.txtElevation = New TextBox With {.Name = "txtElevation", .Text = "0", .Location = New Point(100, 116), .Size = New Size(180, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(124, 148)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 148)}
        Me.Controls.AddRange(New Control() {Me.cmbStructures, Me.lblName, Me.txtName, Me.lblEasting, Me.txtEasting, Me.lblNorthing, Me.txtNorthing, Me.lblElevation, Me.txtElevation, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(292, 183)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStructEditor"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Structure"
    End Sub
    Friend WithEvents cmbStructures As ComboBox
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblEasting As Label
    Friend WithEvents txtEasting As TextBox
    Friend WithEvents lblNorthing As Label
    Friend WithEvents txtNorthing As TextBox
    Friend WithEvents lblElevation As Label
    Friend WithEvents txtElevation As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
