<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSlotEditor
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblName = New Label With {.Name = "lblName", .Text = "Slot name:", .Location = New Point(12, 15), .Size = New Size(85, 20)}
        Me.txtName = New TextBox With {.Name = "txtName", .Location = New Point(100, 12), .Size = New Size(180, 20)}
        Me.lblEasting = New Label With {.Name = "lblEasting", .Text = "Easting:", .Location = New Point(12, 41), .Size = New Size(85, 20)}
        Me.txtEasting = New TextBox With {.Name = "txtEasting", .Location = New Point(100, 38), .Size = New Size(180, 20)}
        Me.lblNorthing = New Label With {.Name = "lblNorthing", .Text = "Northing:", .Location = New Point(12, 67), .Size = New Size(85, 20)}
        Me.txtNorthing = New TextBox With {.Name = "txtNorthing", .Location = New Point(100, 64), .Size = New Size(180, 20)}
        Me.lblElevation = New Label With {.Name = "lblElevation", .Text = "Elevation:", .Location = New Point(12, 93), .Size = New Size(85, 20)}
        Me.txtElevation = New TextBox With {.Name = "txtElevation", .Location = New Point(100, 90), .Size = New Size(180, 20)}
        Me.chkAddWorkCurve = New CheckBox With {.Name = "chkAddWorkCurve", .Text = "Add survey curve:", .Checked = True, .Location = New Point(12, 120), .Size = New Size(150, 20)}
        Me.txtSurveyCurveName = New TextBox With {.Name = "txtSurveyCurveName", .Text = "Survey", .Location = New Point(165, 119), .Size = New Size(115, 20)}
        Me.chkAddProposalCurve = New CheckBox With {.Name = "chkAddProposalCurve", .Text = "Add proposal curve:", .Checked = True, .Location = New Point(12, 146), .Size = New Size(150, 20)}
        Me.txtPropCurveName = New TextBox With {.Name = "txtPropCurveName", .Text = "Plan", .Location = New Point(165, 145), .Size = New Size(115, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(124, 176)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 176)}
        Me.Controls.AddRange(New Control() {Me.lblName, Me.txtName, Me.lblEasting, Me.txtEasting, Me.lblNorthing, Me.txtNorthing, Me.lblElevation, Me.txtElevation, Me.chkAddWorkCurve, Me.txtSurveyCurveName, Me.chkAddProposalCurve, Me.txtPropCurveName, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(292, 211)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSlotEditor"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Slot"
    End Sub
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblEasting As Label
    Friend WithEvents txtEasting As TextBox
    Friend WithEvents lblNorthing As Label
    Friend WithEvents txtNorthing As TextBox
    Friend WithEvents lblElevation As Label
    Friend WithEvents txtElevation As TextBox
    Friend WithEvents chkAddWorkCurve As CheckBox
    Friend WithEvents txtSurveyCurveName As TextBox
    Friend WithEvents chkAddProposalCurve As CheckBox
    Friend WithEvents txtPropCurveName As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
