<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QP_TrackDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFollow = New Label With {.Name = "lblFollow", .Text = "Track follows:", .Location = New Point(12, 15), .Size = New Size(90, 20)}
        Me.cmbFollow = New ComboBox With {.Name = "cmbFollow", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(105, 12), .Size = New Size(130, 21)}
        Me.lblWidth = New Label With {.Name = "lblWidth", .Text = "Width:", .Location = New Point(250, 15), .Size = New Size(45, 20)}
        Me.txtWidth = New TextBox With {.Name = "txtWidth", .Location = New Point(298, 12), .Size = New Size(50, 20)}
        Me.lblMargin = New Label With {.Name = "lblMargin", .Text = "Margin:", .Location = New Point(355, 15), .Size = New Size(50, 20)}
        Me.txtMargin = New TextBox With {.Name = "txtMargin", .Location = New Point(408, 12), .Size = New Size(50, 20)}
        Me.gridTracks = New DataGridView With {.Name = "gridTracks", .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .Location = New Point(12, 40), .Size = New Size(446, 180)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(302, 228)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(383, 228)}
        Me.cmbFollow.Items.AddRange(New Object() {"Work curve", "Proposal curve", "Vertical"})
        Me.gridTracks.Columns.Add("Curve", "Curve")
        Me.gridTracks.Columns.Add("MinValue", "Minimum")
        Me.gridTracks.Columns.Add("MaxValue", "Maximum")
        Me.gridTracks.Columns.Add("LineColor", "Colour (double-click)")
        Me.gridTracks.Columns("Curve").ReadOnly = True
        Me.gridTracks.Columns("LineColor").ReadOnly = True
        Me.Controls.AddRange(New Control() {Me.lblFollow, Me.cmbFollow, Me.lblWidth, Me.txtWidth, Me.lblMargin, Me.txtMargin, Me.gridTracks, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(470, 263)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QP_TrackDialog"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Log Track"
    End Sub
    Friend WithEvents lblFollow As Label
    Friend WithEvents cmbFollow As ComboBox
    Friend WithEvents lblWidth As Label
    Friend WithEvents txtWidth As TextBox
    Friend WithEvents lblMargin As Label
    Friend WithEvents txtMargin As TextBox
    Friend WithEvents gridTracks As DataGridView
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
