<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressInfo
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMessage = New Label With {.Name = "lblMessage", .Location = New Point(12, 9), .Size = New Size(356, 48)}
        Me.ProgressBar1 = New ProgressBar With {.Name = "ProgressBar1", .Location = New Point(12, 84), .Size = New Size(356, 20)}
        Me.btnOKProgress = New Button With {.Name = "btnOKProgress", .Text = "OK", .Location = New Point(293, 112), .Visible = False}
        Me.Controls.Add(Me.lblMessage)
        Me.lblSecondContent = New Label With {.Name = "lblSecondContent", .Location = New Point(12, 60), .Size = New Size(356, 20)}
        Me.Controls.Add(Me.lblSecondContent)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnOKProgress)
        Me.ClientSize = New Size(380, 145)
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Name = "ProgressInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "HawkEye"
    End Sub
    Friend WithEvents lblMessage As Label
    Friend WithEvents lblSecondContent As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents btnOKProgress As Button
End Class
