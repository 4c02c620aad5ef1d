''' <summary>Lists the structures of the current project for editing; Save writes them to the Struct table.</summary>
Public Class frmStructure
    Private ds As New Dataset_Target
    Private ta As New Dataset_TargetTableAdapters.StructTableAdapter

    Private Sub frmStructure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ta.FillByProjectID(ds.Struct, CurProject.Project_ID)
            gridStructures.DataSource = ds.Struct
            gridStructures.Columns("Struct_ID").ReadOnly = True
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        gridStructures.EndEdit()
        ta.Update(ds.Struct)
    End Sub

End Class
