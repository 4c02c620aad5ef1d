<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogTemplateDesigner
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbTemplates = New ComboBox With {.Name = "cmbTemplates", .DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
        Me.PropertyGrid1 = New PropertyGrid With {.Name = "PropertyGrid1", .Dock = DockStyle.Fill}
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Controls.Add(Me.cmbTemplates)
        Me.ClientSize = New Size(400, 500)
        Me.Name = "LogTemplateDesigner"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Log Templates"
    End Sub
    Friend WithEvents cmbTemplates As ComboBox
    Friend WithEvents PropertyGrid1 As PropertyGrid
End Class
