<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgBoxExitHawkeye
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMessage = New Label With {.Name = "lblMessage", .Text = "Do you want to exit HawkEye?", .Location = New Point(12, 15), .Size = New Size(300, 20)}
        Me.chkDontShow = New CheckBox With {.Name = "chkDontShow", .Text = "Do not show this message again", .Location = New Point(12, 45), .Size = New Size(300, 20)}
        Me.btnYes = New Button With {.Name = "btnYes", .Text = "&Yes", .DialogResult = DialogResult.Yes, .Location = New Point(156, 78)}
        Me.btnNo = New Button With {.Name = "btnNo", .Text = "&No", .DialogResult = DialogResult.No, .Location = New Point(237, 78)}
        Me.Controls.AddRange(New Control() {Me.lblMessage, Me.chkDontShow, Me.btnYes, Me.btnNo})
        Me.AcceptButton = Me.btnYes
        Me.CancelButton = Me.btnNo
        Me.ClientSize = New Size(324, 113)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MsgBoxExitHawkeye"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Exit HawkEye"
    End Sub
    Friend WithEvents lblMessage As Label
    Friend WithEvents chkDontShow As CheckBox
    Friend WithEvents btnYes As Button
    Friend WithEvents btnNo As Button
End Class
