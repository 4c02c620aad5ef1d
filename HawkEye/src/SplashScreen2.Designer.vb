<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen2
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New Label With {.Name = "lblTitle", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Microsoft Sans Serif", 20.0!, FontStyle.Bold)}
        Me.lblForm3DStatus = New Label With {.Name = "lblForm3DStatus", .Dock = DockStyle.Bottom, .Height = 40, .TextAlign = ContentAlignment.MiddleLeft}
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblForm3DStatus)
        Me.BackColor = Color.White
        Me.ClientSize = New Size(440, 220)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.Name = "SplashScreen2"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblForm3DStatus As Label
End Class
