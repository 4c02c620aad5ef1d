<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QP_frmPlotLabels
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbLabelList = New ComboBox With {.Name = "cmbLabelList", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 12), .Size = New Size(300, 21)}
        Me.TextBox1 = New TextBox With {.Name = "TextBox1", .Multiline = True, .Location = New Point(12, 40), .Size = New Size(300, 60)}
        Me.chkVisible = New CheckBox With {.Name = "chkVisible", .Text = "Visible", .Location = New Point(12, 108), .Size = New Size(100, 20)}
        Me.chkBoxed = New CheckBox With {.Name = "chkBoxed", .Text = "Boxed", .Location = New Point(112, 108), .Size = New Size(100, 20)}
        Me.chkFramed = New CheckBox With {.Name = "chkFramed", .Text = "Framed", .Location = New Point(212, 108), .Size = New Size(100, 20)}
        Me.chkLineto = New CheckBox With {.Name = "chkLineto", .Text = "Line to point", .Location = New Point(12, 132), .Size = New Size(100, 20)}
        Me.chkAnchorType = New CheckBox With {.Name = "chkAnchorType", .Text = "Logical anchor", .Location = New Point(112, 132), .Size = New Size(200, 20)}
        Me.grpDefault = New GroupBox With {.Name = "grpDefault", .Text = "Default anchor", .Location = New Point(12, 156), .Size = New Size(300, 44)}
        Me.radLogical = New RadioButton With {.Name = "radLogical", .Text = "Logical", .Location = New Point(10, 17), .Size = New Size(100, 20)}
        Me.RadGraphical = New RadioButton With {.Name = "RadGraphical", .Text = "Graphical", .Location = New Point(120, 17), .Size = New Size(100, 20)}
        Me.TextColor = New Button With {.Name = "TextColor", .Text = "Text", .Location = New Point(12, 208)}
        Me.Background = New Button With {.Name = "Background", .Text = "Back", .Location = New Point(93, 208)}
        Me.lblFontSize = New Label With {.Name = "lblFontSize", .Text = "Max font size:", .Location = New Point(180, 212), .Size = New Size(80, 20)}
        Me.NumericUpDown1 = New NumericUpDown With {.Name = "NumericUpDown1", .Location = New Point(262, 209), .Size = New Size(50, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(156, 242)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 242)}
        Me.grpDefault.Controls.AddRange(New Control() {Me.radLogical, Me.RadGraphical})
        Me.Controls.AddRange(New Control() {Me.cmbLabelList, Me.TextBox1, Me.chkVisible, Me.chkBoxed, Me.chkFramed, Me.chkLineto, Me.chkAnchorType, Me.grpDefault, Me.TextColor, Me.Background, Me.lblFontSize, Me.NumericUpDown1, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(324, 277)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QP_frmPlotLabels"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Plot Labels"
    End Sub
    Friend WithEvents cmbLabelList As ComboBox
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents chkVisible As CheckBox
    Friend WithEvents chkBoxed As CheckBox
    Friend WithEvents chkFramed As CheckBox
    Friend WithEvents chkLineto As CheckBox
    Friend WithEvents chkAnchorType As CheckBox
    Friend WithEvents grpDefault As GroupBox
    Friend WithEvents radLogical As RadioButton
    Friend WithEvents RadGraphical As RadioButton
    Friend WithEvents TextColor As Button
    Friend WithEvents Background As Button
    Friend WithEvents lblFontSize As Label
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
