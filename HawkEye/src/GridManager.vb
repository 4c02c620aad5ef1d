''' <summary>Chooses which columns of Form3D's survey grid are shown.</summary>
Public Class GridManager

    ''' <summary>
    ''' Adds one entry per grid column in column order, showing the title, or the field name when
    ''' the title is empty, checked when visible.
    ''' </summary>
    Private Sub GridManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        For Each col As Xceed.Grid.Column In LT_Viewer.frm3D.GridWellData.Columns
            lstColumns.Items.Add(If(String.IsNullOrEmpty(col.Title), col.FieldName, col.Title), col.Visible)
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim cols = LT_Viewer.frm3D.GridWellData.Columns
        For i As Integer = 0 To lstColumns.Items.Count - 1
            ' Entry i must match column i, as the Load handler added them.
            cols(i).Visible = lstColumns.GetItemChecked(i)
        Next
        ' Saved only after every visibility is set.
        LT_Viewer.frm3D.SaveGridSettings()
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
