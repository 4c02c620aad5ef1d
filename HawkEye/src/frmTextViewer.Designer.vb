<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTextViewer
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LASDATA = New TextBox With {.Name = "LASDATA", .Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Font("Courier New", 9.0!)}
        Me.pnlButtons = New Panel With {.Name = "pnlButtons", .Dock = DockStyle.Bottom, .Size = New Size(624, 36)}
        Me.CSVPANEL = New Panel With {.Name = "CSVPANEL", .Location = New Point(0, 0), .Size = New Size(260, 36)}
        Me.lblHeaderLines = New Label With {.Name = "lblHeaderLines", .Text = "Header lines to skip:", .Location = New Point(8, 10), .Size = New Size(120, 20)}
        Me.txtHeaderLines = New TextBox With {.Name = "txtHeaderLines", .Text = "0", .Location = New Point(130, 7), .Size = New Size(40, 20)}
        Me.btnOpen = New Button With {.Name = "btnOpen", .Text = "&Open...", .Location = New Point(300, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnImport = New Button With {.Name = "btnImport", .Text = "&Import", .Location = New Point(381, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnSave = New Button With {.Name = "btnSave", .Text = "&Save...", .Location = New Point(462, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btnClose = New Button With {.Name = "btnClose", .Text = "&Close", .DialogResult = DialogResult.Cancel, .Location = New Point(543, 6), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.CSVPANEL.Controls.AddRange(New Control() {Me.lblHeaderLines, Me.txtHeaderLines})
        Me.pnlButtons.Controls.AddRange(New Control() {Me.CSVPANEL, Me.btnOpen, Me.btnImport, Me.btnSave, Me.btnClose})
        Me.Controls.Add(Me.LASDATA)
        Me.Controls.Add(Me.pnlButtons)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New Size(624, 441)
        Me.Name = "frmTextViewer"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Viewer"
    End Sub
    Friend WithEvents LASDATA As TextBox
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents CSVPANEL As Panel
    Friend WithEvents lblHeaderLines As Label
    Friend WithEvents txtHeaderLines As TextBox
    Friend WithEvents btnOpen As Button
    Friend WithEvents btnImport As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnClose As Button
End Class
