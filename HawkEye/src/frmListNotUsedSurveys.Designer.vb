<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListNotUsedSurveys
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblInfo = New Label With {.Name = "lblInfo", .Text = "Check the surveys to use again:", .Location = New Point(12, 9), .Size = New Size(300, 20)}
        Me.lstSurveys = New CheckedListBox With {.Name = "lstSurveys", .CheckOnClick = True, .Location = New Point(12, 30), .Size = New Size(300, 200)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(156, 238)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 238)}
        Me.Controls.AddRange(New Control() {Me.lblInfo, Me.lstSurveys, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(324, 273)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmListNotUsedSurveys"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Not Used Surveys"
    End Sub
    Friend WithEvents lblInfo As Label
    Friend WithEvents lstSurveys As CheckedListBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
