<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form123
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClientSize = New Size(300, 60)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "Form123"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "HawkEye"
    End Sub
End Class
