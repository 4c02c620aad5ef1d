<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QP_frmLogData
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New RichTextBox With {.Name = "Label1", .Dock = DockStyle.Fill, .ReadOnly = True, .BorderStyle = BorderStyle.None}
        Me.Controls.Add(Me.Label1)
        Me.ClientSize = New Size(220, 120)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "QP_frmLogData"
        Me.ShowInTaskbar = False
        Me.Text = "Log Data"
    End Sub
    Friend WithEvents Label1 As RichTextBox
End Class
