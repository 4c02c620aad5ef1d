<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilterCompass
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkUSFeet = New CheckBox With {.Name = "chkUSFeet", .Text = "Depths in US feet", .Checked = True, .Location = New Point(12, 12), .Size = New Size(250, 20)}
        Me.grpGeo = New GroupBox With {.Name = "grpGeo", .Text = "Geodetic unit", .Location = New Point(12, 38), .Size = New Size(250, 72)}
        Me.chkGeoUSFt = New RadioButton With {.Name = "chkGeoUSFt", .Text = "US feet", .Checked = True, .Location = New Point(10, 18), .Size = New Size(110, 20)}
        Me.chkGeoIntlFt = New RadioButton With {.Name = "chkGeoIntlFt", .Text = "International feet", .Location = New Point(120, 18), .Size = New Size(125, 20)}
        Me.chkGeoMeters = New RadioButton With {.Name = "chkGeoMeters", .Text = "Meters", .Location = New Point(10, 44), .Size = New Size(110, 20)}
        Me.grpNorth = New GroupBox With {.Name = "grpNorth", .Text = "North reference", .Location = New Point(12, 116), .Size = New Size(250, 46)}
        Me.radGridNorth = New RadioButton With {.Name = "radGridNorth", .Text = "Grid north", .Checked = True, .Location = New Point(10, 18), .Size = New Size(110, 20)}
        Me.radTrueNorth = New RadioButton With {.Name = "radTrueNorth", .Text = "True north", .Location = New Point(120, 18), .Size = New Size(110, 20)}
        Me.lblMaxDist = New Label With {.Name = "lblMaxDist", .Text = "Max. distance to wells:", .Location = New Point(12, 173), .Size = New Size(150, 20)}
        Me.cmbMaxDist = New ComboBox With {.Name = "cmbMaxDist", .Text = "20000", .Location = New Point(165, 170), .Size = New Size(97, 21)}
        Me.lblSP = New Label With {.Name = "lblSP", .Text = "Max. separation factor:", .Location = New Point(12, 202), .Size = New Size(150, 20)}
        Me.txtSP = New TextBox With {.Name = "txtSP", .Text = "2.5", .Location = New Point(165, 199), .Size = New Size(97, 20)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(106, 232)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(187, 232)}
        Me.cmbMaxDist.Items.AddRange(New Object() {"200", "500", "1000", "2000", "5000", "20000"})
        Me.grpGeo.Controls.AddRange(New Control() {Me.chkGeoUSFt, Me.chkGeoIntlFt, Me.chkGeoMeters})
        Me.grpNorth.Controls.AddRange(New Control() {Me.radGridNorth, Me.radTrueNorth})
        Me.Controls.AddRange(New Control() {Me.chkUSFeet, Me.grpGeo, Me.grpNorth, Me.lblMaxDist, Me.cmbMaxDist, Me.lblSP, Me.txtSP, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(274, 267)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFilterCompass"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Import Transfer File"
    End Sub
    Friend WithEvents chkUSFeet As CheckBox
    Friend WithEvents grpGeo As GroupBox
    Friend WithEvents chkGeoUSFt As RadioButton
    Friend WithEvents chkGeoIntlFt As RadioButton
    Friend WithEvents chkGeoMeters As RadioButton
    Friend WithEvents grpNorth As GroupBox
    Friend WithEvents radGridNorth As RadioButton
    Friend WithEvents radTrueNorth As RadioButton
    Friend WithEvents lblMaxDist As Label
    Friend WithEvents cmbMaxDist As ComboBox
    Friend WithEvents lblSP As Label
    Friend WithEvents txtSP As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
