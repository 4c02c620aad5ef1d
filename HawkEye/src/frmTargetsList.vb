''' <summary>
''' The targets of the current project in a grid (IsFromTargetList is set while it is open); Apply,
''' or ApplyChangesForTargets from Form3D, writes the edits to the TARGETS table.
''' </summary>
Public Class frmTargetsList
    Private ds As New Dataset_Target
    Private ta As New Dataset_TargetTableAdapters.TARGETSTableAdapter

    Private Sub frmTargetsList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        IsFromTargetList = True
        ta.FillByProjectID(ds.TARGETS, CurProject.Project_ID)
        gridAuthor.DataSource = ds.TARGETS
        gridAuthor.Columns("TARG_ID").ReadOnly = True
    End Sub

    Public Sub ApplyChangesForTargets()
        gridAuthor.EndEdit()
        BindingContext(ds.TARGETS).EndCurrentEdit()
        ta.Update(ds.TARGETS)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ApplyChangesForTargets()
    End Sub

    Private Sub frmTargetsList_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        IsFromTargetList = False
    End Sub

End Class
