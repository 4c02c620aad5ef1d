<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetTimeLog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtLogList = New TextBox With {.Name = "txtLogList", .Multiline = True, .ScrollBars = ScrollBars.Vertical, .ReadOnly = True, .Dock = DockStyle.Left, .Width = 140}
        Me.txtLogContent = New TextBox With {.Name = "txtLogContent", .Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .ReadOnly = True, .Dock = DockStyle.Fill}
        Me.Controls.Add(Me.txtLogContent)
        Me.Controls.Add(Me.txtLogList)
        Me.ClientSize = New Size(640, 400)
        Me.Name = "frmGetTimeLog"
        Me.Text = "Time Log"
    End Sub
    Friend WithEvents txtLogList As TextBox
    Friend WithEvents txtLogContent As TextBox
End Class
