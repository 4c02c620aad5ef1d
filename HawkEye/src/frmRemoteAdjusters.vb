''' <summary>Moves the 3D camera around its look-at point: distance sngRadius, azimuth sngAngle and elevation sngVerAngle.</summary>
Public Class frmRemoteAdjusters
    Private blnLoading As Boolean

    Private Sub frmRemoteAdjusters_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        blnLoading = True
        trkRadius.Value = Math.Max(trkRadius.Minimum, Math.Min(trkRadius.Maximum, CInt(sngRadius)))
        trkAngle.Value = CInt(sngAngle * 180 / Math.PI) Mod 360
        trkVerAngle.Value = Math.Max(trkVerAngle.Minimum, Math.Min(trkVerAngle.Maximum, CInt(-sngVerAngle * 180 / Math.PI)))
        blnLoading = False
    End Sub

    ' sngVerAngle is kept negative, as Form3D keeps it.
    Private Sub Adjuster_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkRadius.Scroll, trkAngle.Scroll, trkVerAngle.Scroll
        If blnLoading Then Exit Sub
        sngRadius = trkRadius.Value
        sngAngle = CSng(trkAngle.Value * Math.PI / 180)
        sngVerAngle = CSng(-trkVerAngle.Value * Math.PI / 180)
        LT_Viewer.frm3D.RenderTV(0, True)
    End Sub

End Class
