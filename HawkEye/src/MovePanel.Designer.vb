<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MovePanel
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnUp = New Button With {.Name = "btnUp", .Text = "Up", .Location = New Point(50, 8), .Size = New Size(44, 28)}
        Me.btnLeft = New Button With {.Name = "btnLeft", .Text = "Left", .Location = New Point(8, 40), .Size = New Size(44, 28)}
        Me.btnRight = New Button With {.Name = "btnRight", .Text = "Right", .Location = New Point(96, 40), .Size = New Size(44, 28)}
        Me.btnDown = New Button With {.Name = "btnDown", .Text = "Down", .Location = New Point(50, 72), .Size = New Size(44, 28)}
        Me.Controls.AddRange(New Control() {Me.btnUp, Me.btnLeft, Me.btnRight, Me.btnDown})
        Me.ClientSize = New Size(148, 108)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "MovePanel"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Move Panel"
        Me.TopMost = True
    End Sub
    Friend WithEvents btnUp As Button
    Friend WithEvents btnLeft As Button
    Friend WithEvents btnRight As Button
    Friend WithEvents btnDown As Button
End Class
