<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSideTrack
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblParent = New Label With {.Name = "lblParent", .Location = New Point(12, 9), .Size = New Size(268, 20)}
        Me.lblName = New Label With {.Name = "lblName", .Text = "Side-track name:", .Location = New Point(12, 35), .Size = New Size(95, 20)}
        Me.txtName = New TextBox With {.Name = "txtName", .Location = New Point(110, 32), .Size = New Size(170, 20)}
        Me.lblMD = New Label With {.Name = "lblMD", .Text = "Kick-off MD:", .Location = New Point(12, 61), .Size = New Size(95, 20)}
        Me.txtMD = New TextBox With {.Name = "txtMD", .Location = New Point(110, 58), .Size = New Size(170, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(124, 88)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .Location = New Point(205, 88)}
        Me.Controls.AddRange(New Control() {Me.lblParent, Me.lblName, Me.txtName, Me.lblMD, Me.txtMD, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(292, 123)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "AddSideTrack"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Add Side-Track"
        Me.TopMost = True
    End Sub
    Friend WithEvents lblParent As Label
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblMD As Label
    Friend WithEvents txtMD As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
