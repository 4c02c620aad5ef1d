<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Interpolate
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlInput = New Panel With {.Name = "pnlInput", .Dock = DockStyle.Top, .Height = 62}
        Me.lblCurve = New Label With {.Name = "lblCurve", .Location = New Point(12, 8), .Size = New Size(500, 18)}
        Me.lblFrom = New Label With {.Name = "lblFrom", .Text = "From MD:", .Location = New Point(12, 34), .Size = New Size(60, 20)}
        Me.txtFrom = New TextBox With {.Name = "txtFrom", .Location = New Point(75, 31), .Size = New Size(80, 20)}
        Me.lblTo = New Label With {.Name = "lblTo", .Text = "To MD:", .Location = New Point(165, 34), .Size = New Size(50, 20)}
        Me.txtTo = New TextBox With {.Name = "txtTo", .Location = New Point(218, 31), .Size = New Size(80, 20)}
        Me.lblStep = New Label With {.Name = "lblStep", .Text = "Step:", .Location = New Point(308, 34), .Size = New Size(40, 20)}
        Me.txtStep = New TextBox With {.Name = "txtStep", .Text = "100", .Location = New Point(350, 31), .Size = New Size(60, 20)}
        Me.btnCalculate = New Button With {.Name = "btnCalculate", .Text = "Calculate", .Location = New Point(420, 29)}
        Me.gridResult = New DataGridView With {.Name = "gridResult", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        Me.pnlInput.Controls.AddRange(New Control() {Me.lblCurve, Me.lblFrom, Me.txtFrom, Me.lblTo, Me.txtTo, Me.lblStep, Me.txtStep, Me.btnCalculate})
        Me.Controls.Add(Me.gridResult)
        Me.Controls.Add(Me.pnlInput)
        Me.AcceptButton = Me.btnCalculate
        Me.ClientSize = New Size(624, 401)
        Me.Name = "Interpolate"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Interpolation"
    End Sub
    Friend WithEvents pnlInput As Panel
    Friend WithEvents lblCurve As Label
    Friend WithEvents lblFrom As Label
    Friend WithEvents txtFrom As TextBox
    Friend WithEvents lblTo As Label
    Friend WithEvents txtTo As TextBox
    Friend WithEvents lblStep As Label
    Friend WithEvents txtStep As TextBox
    Friend WithEvents btnCalculate As Button
    Friend WithEvents gridResult As DataGridView
End Class
