<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridManager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblInfo = New Label With {.Name = "lblInfo", .Text = "Columns shown in the survey grid:", .Location = New Point(12, 9), .Size = New Size(240, 20)}
        Me.lstColumns = New CheckedListBox With {.Name = "lstColumns", .CheckOnClick = True, .Location = New Point(12, 30), .Size = New Size(240, 260)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(96, 298)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(177, 298)}
        Me.Controls.AddRange(New Control() {Me.lblInfo, Me.lstColumns, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(264, 333)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GridManager"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Grid Manager"
    End Sub
    Friend WithEvents lblInfo As Label
    Friend WithEvents lstColumns As CheckedListBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
