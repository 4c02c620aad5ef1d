<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrinter
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPrinter = New Label With {.Name = "lblPrinter", .Location = New Point(12, 12), .Size = New Size(236, 36)}
        Me.btnPrinter = New Button With {.Name = "btnPrinter", .Text = "Printer...", .Location = New Point(12, 56)}
        Me.btnPageSetup = New Button With {.Name = "btnPageSetup", .Text = "Page...", .Location = New Point(93, 56)}
        Me.btnClose = New Button With {.Name = "btnClose", .Text = "Close", .DialogResult = DialogResult.OK, .Location = New Point(174, 56)}
        Me.Controls.AddRange(New Control() {Me.lblPrinter, Me.btnPrinter, Me.btnPageSetup, Me.btnClose})
        Me.AcceptButton = Me.btnClose
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New Size(260, 91)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "frmPrinter"
        Me.StartPosition = FormStartPosition.Manual
        Me.Text = "Printer"
    End Sub
    Friend WithEvents lblPrinter As Label
    Friend WithEvents btnPrinter As Button
    Friend WithEvents btnPageSetup As Button
    Friend WithEvents btnClose As Button
End Class
