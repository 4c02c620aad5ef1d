<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWidgets
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClientSize = New Size(300, 400)
        Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
        Me.Name = "frmWidgets"
        Me.ShowInTaskbar = False
        Me.Text = "Widgets"
    End Sub
End Class
