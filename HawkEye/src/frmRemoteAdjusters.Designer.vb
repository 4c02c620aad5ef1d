<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRemoteAdjusters
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblRadius = New Label With {.Name = "lblRadius", .Text = "Distance:", .Location = New Point(12, 18), .Size = New Size(80, 20)}
        Me.trkRadius = New TrackBar With {.Name = "trkRadius", .Minimum = 10, .Maximum = 5000, .TickFrequency = 250, .Location = New Point(95, 12), .Size = New Size(250, 45)}
        Me.lblAngle = New Label With {.Name = "lblAngle", .Text = "Azimuth:", .Location = New Point(12, 66), .Size = New Size(80, 20)}
        Me.trkAngle = New TrackBar With {.Name = "trkAngle", .Minimum = 0, .Maximum = 360, .TickFrequency = 30, .Location = New Point(95, 60), .Size = New Size(250, 45)}
        Me.lblVerAngle = New Label With {.Name = "lblVerAngle", .Text = "Elevation:", .Location = New Point(12, 114), .Size = New Size(80, 20)}
        Me.trkVerAngle = New TrackBar With {.Name = "trkVerAngle", .Minimum = 1, .Maximum = 179, .TickFrequency = 15, .Location = New Point(95, 108), .Size = New Size(250, 45)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "Close", .DialogResult = DialogResult.OK, .Location = New Point(270, 158)}
        Me.Controls.AddRange(New Control() {Me.lblRadius, Me.trkRadius, Me.lblAngle, Me.trkAngle, Me.lblVerAngle, Me.trkVerAngle, Me.btnOK})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New Size(357, 193)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "frmRemoteAdjusters"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Remote View"
    End Sub
    Friend WithEvents lblRadius As Label
    Friend WithEvents trkRadius As TrackBar
    Friend WithEvents lblAngle As Label
    Friend WithEvents trkAngle As TrackBar
    Friend WithEvents lblVerAngle As Label
    Friend WithEvents trkVerAngle As TrackBar
    Friend WithEvents btnOK As Button
End Class
