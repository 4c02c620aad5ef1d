<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Start_up_Tips
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PictureBox1 = New PictureBox With {.Name = "PictureBox1", .Location = New Point(0, 0), .Size = New Size(640, 400), .SizeMode = PictureBoxSizeMode.Zoom, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.btnPrevious = New Button With {.Name = "btnPrevious", .Text = "< &Previous", .Location = New Point(390, 410), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Me.btnNext = New Button With {.Name = "btnNext", .Text = "&Next >", .Location = New Point(471, 410), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Me.btnClose = New Button With {.Name = "btnClose", .Text = "&Close", .DialogResult = DialogResult.Cancel, .Location = New Point(555, 410), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Me.ClientSize = New Size(640, 443)
        Me.Controls.AddRange(New Control() {Me.PictureBox1, Me.btnPrevious, Me.btnNext, Me.btnClose})
        Me.CancelButton = Me.btnClose
        Me.Name = "Start_up_Tips"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Start-up Tips"
    End Sub
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents btnPrevious As Button
    Friend WithEvents btnNext As Button
    Friend WithEvents btnClose As Button
End Class
