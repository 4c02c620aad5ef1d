''' <summary>The channels of the current job's logs: what each of HawkEye's parameters reads from the log (tblParameter) and the log's curves.</summary>
Public Class JobConfiguration
    Private Sub JobConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        cmbLogType.SelectedIndex = 0
    End Sub

    Private Sub cmbLogType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbLogType.SelectedIndexChanged
        LT_Viewer.ResetGrids()
        Dim LogType As String = {"Time", "Time2", "Depth", "SurfaceDepth"}(cmbLogType.SelectedIndex)
        Dim LogUID As String = {LT_Viewer.curJob.timeloguid, LT_Viewer.curJob.timelog2uid, LT_Viewer.curJob.depthloguid, LT_Viewer.curJob.surfdepthloguid}(cmbLogType.SelectedIndex)
        Dim LogInfos(8, 114) As String, usingUID As Boolean
        LT_Viewer.FillDataFortblParameter(usingUID, LogInfos, LogUID, LogType)
        For i As Integer = 0 To LogInfos.GetUpperBound(1)
            If LogInfos(0, i) <> "" Then DataSet1.Tables("tblLogCurveInfo").Rows.Add(LogInfos(0, i), LogInfos(1, i), LogInfos(2, i))
        Next
    End Sub
End Class
