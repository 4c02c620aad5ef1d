<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSurvey
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMD = New Label With {.Name = "lblMD", .Text = "MD:", .Location = New Point(12, 15), .Size = New Size(80, 20)}
        Me.txtMD = New TextBox With {.Name = "txtMD", .Location = New Point(95, 12), .Size = New Size(120, 20)}
        Me.lblInc = New Label With {.Name = "lblInc", .Text = "Inclination:", .Location = New Point(12, 41), .Size = New Size(80, 20)}
        Me.txtInc = New TextBox With {.Name = "txtInc", .Location = New Point(95, 38), .Size = New Size(120, 20)}
        Me.lblAzm = New Label With {.Name = "lblAzm", .Text = "Azimuth:", .Location = New Point(12, 67), .Size = New Size(80, 20)}
        Me.txtAzm = New TextBox With {.Name = "txtAzm", .Location = New Point(95, 64), .Size = New Size(120, 20)}
        Me.lblType = New Label With {.Name = "lblType", .Text = "Tool:", .Location = New Point(12, 93), .Size = New Size(80, 20)}
        Me.cmbType = New ComboBox With {.Name = "cmbType", .Location = New Point(95, 90), .Size = New Size(120, 21)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(59, 122)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(140, 122)}
        Me.Controls.AddRange(New Control() {Me.lblMD, Me.txtMD, Me.lblInc, Me.txtInc, Me.lblAzm, Me.txtAzm, Me.lblType, Me.cmbType, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(227, 157)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddSurvey"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Add Survey"
    End Sub
    Friend WithEvents lblMD As Label
    Friend WithEvents txtMD As TextBox
    Friend WithEvents lblInc As Label
    Friend WithEvents txtInc As TextBox
    Friend WithEvents lblAzm As Label
    Friend WithEvents txtAzm As TextBox
    Friend WithEvents lblType As Label
    Friend WithEvents cmbType As ComboBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
