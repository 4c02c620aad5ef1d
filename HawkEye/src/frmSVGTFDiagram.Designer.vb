<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSVGTFDiagram
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WebBrowser1 = New WebBrowser With {.Name = "WebBrowser1", .Dock = DockStyle.Fill, .ScrollBarsEnabled = False}
        Me.Controls.Add(Me.WebBrowser1)
        Me.ClientSize = New Size(760, 160)
        Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
        Me.Name = "frmSVGTFDiagram"
        Me.ShowInTaskbar = False
        Me.Text = "Slide Toolface Diagram"
    End Sub
    Friend WithEvents WebBrowser1 As WebBrowser
End Class
