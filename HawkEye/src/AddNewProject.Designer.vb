<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewProject
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblName = New Label With {.Name = "lblName", .Text = "Project name:", .Location = New Point(12, 15), .Size = New Size(110, 20)}
        Me.txtName = New TextBox With {.Name = "txtName", .Location = New Point(125, 12), .Size = New Size(190, 20)}
        Me.chkTrueNorth = New RadioButton With {.Name = "chkTrueNorth", .Text = "True north", .Location = New Point(125, 40), .Size = New Size(90, 20)}
        Me.chkGridNorth = New RadioButton With {.Name = "chkGridNorth", .Text = "Grid north", .Location = New Point(220, 40), .Size = New Size(95, 20)}
        Me.chkKeepCurAzms = New CheckBox With {.Name = "chkKeepCurAzms", .Text = "Keep the azimuths of the curves", .Location = New Point(12, 62), .Size = New Size(303, 20)}
        Me.lblLinearUnit = New Label With {.Name = "lblLinearUnit", .Text = "Linear unit:", .Location = New Point(12, 91), .Size = New Size(110, 20)}
        Me.cmbLinearUnit = New ComboBox With {.Name = "cmbLinearUnit", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(125, 88), .Size = New Size(190, 21)}
        Me.lblGeodeticUnit = New Label With {.Name = "lblGeodeticUnit", .Text = "Geodetic unit:", .Location = New Point(12, 118), .Size = New Size(110, 20)}
        Me.cmbGeodeticUnit = New ComboBox With {.Name = "cmbGeodeticUnit", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(125, 115), .Size = New Size(190, 21)}
        Me.lblCasingUnit = New Label With {.Name = "lblCasingUnit", .Text = "Casing unit:", .Location = New Point(12, 145), .Size = New Size(110, 20)}
        Me.cmbCasingUnit = New ComboBox With {.Name = "cmbCasingUnit", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(125, 142), .Size = New Size(190, 21)}
        Me.lblRefTVD = New Label With {.Name = "lblRefTVD", .Text = "Reference TVD to MSL:", .Location = New Point(12, 165), .Size = New Size(110, 30)}
        Me.txtRefTVD = New TextBox With {.Name = "txtRefTVD", .Location = New Point(125, 169), .Size = New Size(190, 20)}
        Me.btnSetProjectGeodetics = New Button With {.Name = "btnSetProjectGeodetics", .Text = "Geodetics...", .Location = New Point(12, 200), .Size = New Size(100, 23)}
        Me.btnOK = New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(159, 200)}
        Me.btnCancel = New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(240, 200)}
        Me.cmbLinearUnit.Items.AddRange(New Object() {"US FEET", "METERS"})
        Me.cmbGeodeticUnit.Items.AddRange(New Object() {"US FEET", "FEET", "METERS"})
        Me.cmbCasingUnit.Items.AddRange(New Object() {"API", "SI"})
        Me.Controls.AddRange(New Control() {Me.lblName, Me.txtName, Me.chkTrueNorth, Me.chkGridNorth, Me.chkKeepCurAzms, Me.lblLinearUnit, Me.cmbLinearUnit, Me.lblGeodeticUnit, Me.cmbGeodeticUnit, Me.lblCasingUnit, Me.cmbCasingUnit, Me.lblRefTVD, Me.txtRefTVD, Me.btnSetProjectGeodetics, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(327, 235)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddNewProject"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Project"
    End Sub
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents chkTrueNorth As RadioButton
    Friend WithEvents chkGridNorth As RadioButton
    Friend WithEvents chkKeepCurAzms As CheckBox
    Friend WithEvents lblLinearUnit As Label
    Friend WithEvents cmbLinearUnit As ComboBox
    Friend WithEvents lblGeodeticUnit As Label
    Friend WithEvents cmbGeodeticUnit As ComboBox
    Friend WithEvents lblCasingUnit As Label
    Friend WithEvents cmbCasingUnit As ComboBox
    Friend WithEvents lblRefTVD As Label
    Friend WithEvents txtRefTVD As TextBox
    Friend WithEvents btnSetProjectGeodetics As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
End Class
