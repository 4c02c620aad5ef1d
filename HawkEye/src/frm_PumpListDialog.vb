''' <summary>The rig pumps of the jobs (tblJobPumpsHydraulics) for editing; Save writes them back.</summary>
Public Class frm_PumpListDialog
    Private tblPumps As New DataTable("tblJobPumpsHydraulics")
    Private ta As New Dataset_TargetTableAdapters.tblJobPumpsHydraulicsTableAdapter

    Private Sub frm_PumpListDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gridPumps.AllowUserToAddRows = True
        ta.Fill(tblPumps)
        gridPumps.DataSource = tblPumps
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        gridPumps.EndEdit()
        ta.Update(tblPumps)
    End Sub

End Class
