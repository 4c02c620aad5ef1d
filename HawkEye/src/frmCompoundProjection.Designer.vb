<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompoundProjection
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Text = "Show multi-nudge projections", .Location = New Point(12, 12), .Size = New Size(220, 20)}
        Me.Controls.Add(Me.CheckBox1)
        Me.ClientSize = New Size(244, 44)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "frmCompoundProjection"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Text = "Multi-Nudge"
    End Sub
    Friend WithEvents CheckBox1 As CheckBox
End Class
