''' <summary>
''' The directional driller's projection window of the NAV viewer. While it is open WorkingOnDDProjection
''' is set, Form3D fills the active plan values, and its motor yield box follows Form3D's; Apply
''' approves the yield as Form3D's own Apply does.
''' </summary>
Public Class frmDDProjection

    Private Sub frmDDProjection_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        WorkingOnDDProjection = Me.Visible
        If Me.Visible Then txtMYInput.Text = LT_Viewer.frm3D.txtMYInput.Text
    End Sub

    Private Sub btnDDApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDDApply.Click
        ChangeMotorYield("DDPROJECTION")
    End Sub

End Class
