<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDDProjection
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpActivePlan = New GroupBox With {.Name = "grpActivePlan", .Text = "Active plan", .Location = New Point(4, 4), .Size = New Size(390, 286)}
        Me.lblMDonPlan = New Label With {.Name = "lblMDonPlan", .Text = "MD on plan:", .Location = New Point(10, 23), .Size = New Size(100, 20)}
        Me.txtMDonPlan = New TextBox With {.Name = "txtMDonPlan", .Location = New Point(112, 20), .Size = New Size(75, 20)}
        Me.lblMDofTarPt = New Label With {.Name = "lblMDofTarPt", .Text = "MD of target point:", .Location = New Point(200, 23), .Size = New Size(100, 20)}
        Me.txtMDofTarPt = New TextBox With {.Name = "txtMDofTarPt", .Location = New Point(302, 20), .Size = New Size(75, 20)}
        Me.lblTVD_Plane = New Label With {.Name = "lblTVD_Plane", .Text = "TVD of plane:", .Location = New Point(10, 49), .Size = New Size(100, 20)}
        Me.txtTVD_Plane = New TextBox With {.Name = "txtTVD_Plane", .Location = New Point(112, 46), .Size = New Size(75, 20)}
        Me.lblUp = New Label With {.Name = "lblUp", .Text = "Up:", .Location = New Point(200, 49), .Size = New Size(100, 20)}
        Me.txtUp = New TextBox With {.Name = "txtUp", .Location = New Point(302, 46), .Size = New Size(75, 20)}
        Me.lblDown = New Label With {.Name = "lblDown", .Text = "Down:", .Location = New Point(10, 75), .Size = New Size(100, 20)}
        Me.txtDown = New TextBox With {.Name = "txtDown", .Location = New Point(112, 72), .Size = New Size(75, 20)}
        Me.lblLeft = New Label With {.Name = "lblLeft", .Text = "Left:", .Location = New Point(200, 75), .Size = New Size(100, 20)}
        Me.txtLeft = New TextBox With {.Name = "txtLeft", .Location = New Point(302, 72), .Size = New Size(75, 20)}
        Me.lblRight = New Label With {.Name = "lblRight", .Text = "Right:", .Location = New Point(10, 101), .Size = New Size(100, 20)}
        Me.txtRight = New TextBox With {.Name = "txtRight", .Location = New Point(112, 98), .Size = New Size(75, 20)}
        Me.lblAPInc = New Label With {.Name = "lblAPInc", .Text = "Inclination:", .Location = New Point(200, 101), .Size = New Size(100, 20)}
        Me.txtAPInc = New TextBox With {.Name = "txtAPInc", .Location = New Point(302, 98), .Size = New Size(75, 20)}
        Me.lblAPAzm = New Label With {.Name = "lblAPAzm", .Text = "Azimuth:", .Location = New Point(10, 127), .Size = New Size(100, 20)}
        Me.txtAPAzm = New TextBox With {.Name = "txtAPAzm", .Location = New Point(112, 124), .Size = New Size(75, 20)}
        Me.lblAPDLS1 = New Label With {.Name = "lblAPDLS1", .Text = "DLS 1:", .Location = New Point(200, 127), .Size = New Size(100, 20)}
        Me.txtAPDLS1 = New TextBox With {.Name = "txtAPDLS1", .Location = New Point(302, 124), .Size = New Size(75, 20)}
        Me.lblAPDLS2 = New Label With {.Name = "lblAPDLS2", .Text = "DLS 2:", .Location = New Point(10, 153), .Size = New Size(100, 20)}
        Me.txtAPDLS2 = New TextBox With {.Name = "txtAPDLS2", .Location = New Point(112, 150), .Size = New Size(75, 20)}
        Me.lblAPTangent = New Label With {.Name = "lblAPTangent", .Text = "Tangent:", .Location = New Point(200, 153), .Size = New Size(100, 20)}
        Me.txtAPTangent = New TextBox With {.Name = "txtAPTangent", .Location = New Point(302, 150), .Size = New Size(75, 20)}
        Me.lblAPExtendBefore = New Label With {.Name = "lblAPExtendBefore", .Text = "Extend before:", .Location = New Point(10, 179), .Size = New Size(100, 20)}
        Me.txtAPExtendBefore = New TextBox With {.Name = "txtAPExtendBefore", .Location = New Point(112, 176), .Size = New Size(75, 20)}
        Me.lblAPExtendAfter = New Label With {.Name = "lblAPExtendAfter", .Text = "Extend after:", .Location = New Point(200, 179), .Size = New Size(100, 20)}
        Me.txtAPExtendAfter = New TextBox With {.Name = "txtAPExtendAfter", .Location = New Point(302, 176), .Size = New Size(75, 20)}
        Me.lblMYInput = New Label With {.Name = "lblMYInput", .Text = "Motor yield:", .Location = New Point(10, 205), .Size = New Size(100, 20)}
        Me.txtMYInput = New TextBox With {.Name = "txtMYInput", .Location = New Point(112, 202), .Size = New Size(75, 20)}
        Me.radUseWayPointOnPlan = New RadioButton With {.Name = "radUseWayPointOnPlan", .Text = "Use way point on plan", .Location = New Point(10, 228), .Size = New Size(170, 20)}
        Me.radUseMDOnPlan = New RadioButton With {.Name = "radUseMDOnPlan", .Text = "Use MD on plan", .Checked = True, .Location = New Point(200, 228), .Size = New Size(170, 20)}
        Me.btnDDApply = New Button With {.Name = "btnDDApply", .Text = "Apply", .Location = New Point(302, 254)}
        Me.grpActivePlan.Controls.AddRange(New Control() {Me.lblMDonPlan, Me.txtMDonPlan, Me.lblMDofTarPt, Me.txtMDofTarPt, Me.lblTVD_Plane, Me.txtTVD_Plane, Me.lblUp, Me.txtUp, Me.lblDown, Me.txtDown, Me.lblLeft, Me.txtLeft, Me.lblRight, Me.txtRight, Me.lblAPInc, Me.txtAPInc, Me.lblAPAzm, Me.txtAPAzm, Me.lblAPDLS1, Me.txtAPDLS1, Me.lblAPDLS2, Me.txtAPDLS2, Me.lblAPTangent, Me.txtAPTangent, Me.lblAPExtendBefore, Me.txtAPExtendBefore, Me.lblAPExtendAfter, Me.txtAPExtendAfter, Me.lblMYInput, Me.txtMYInput, Me.radUseWayPointOnPlan, Me.radUseMDOnPlan, Me.btnDDApply})
        Me.Controls.Add(Me.grpActivePlan)
        Me.ClientSize = New Size(398, 294)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Name = "frmDDProjection"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Text = "DD Projection"
    End Sub
    Friend WithEvents grpActivePlan As GroupBox
    Friend WithEvents lblMDonPlan As Label
    Friend WithEvents txtMDonPlan As TextBox
    Friend WithEvents lblMDofTarPt As Label
    Friend WithEvents txtMDofTarPt As TextBox
    Friend WithEvents lblTVD_Plane As Label
    Friend WithEvents txtTVD_Plane As TextBox
    Friend WithEvents lblUp As Label
    Friend WithEvents txtUp As TextBox
    Friend WithEvents lblDown As Label
    Friend WithEvents txtDown As TextBox
    Friend WithEvents lblLeft As Label
    Friend WithEvents txtLeft As TextBox
    Friend WithEvents lblRight As Label
    Friend WithEvents txtRight As TextBox
    Friend WithEvents lblAPInc As Label
    Friend WithEvents txtAPInc As TextBox
    Friend WithEvents lblAPAzm As Label
    Friend WithEvents txtAPAzm As TextBox
    Friend WithEvents lblAPDLS1 As Label
    Friend WithEvents txtAPDLS1 As TextBox
    Friend WithEvents lblAPDLS2 As Label
    Friend WithEvents txtAPDLS2 As TextBox
    Friend WithEvents lblAPTangent As Label
    Friend WithEvents txtAPTangent As TextBox
    Friend WithEvents lblAPExtendBefore As Label
    Friend WithEvents txtAPExtendBefore As TextBox
    Friend WithEvents lblAPExtendAfter As Label
    Friend WithEvents txtAPExtendAfter As TextBox
    Friend WithEvents lblMYInput As Label
    Friend WithEvents txtMYInput As TextBox
    Friend WithEvents radUseWayPointOnPlan As RadioButton
    Friend WithEvents radUseMDOnPlan As RadioButton
    Friend WithEvents btnDDApply As Button
End Class
