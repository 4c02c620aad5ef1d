''' <summary>The multi-nudge window of the work curve: CheckBox1 turns its multi-nudge projections on and off.</summary>
Public Class frmCompoundProjection

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        LT_Viewer.TurnOnMultiNudge = CheckBox1.Checked
        LT_Viewer.frm3D.RenderTV(0, True)
    End Sub

End Class
