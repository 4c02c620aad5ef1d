Partial Public Class LeaseLineEditor
    ''' <summary>True while the editor is open.</summary>
    Public Shared frmEditHardLineIsOpening As Boolean
    ''' <summary>True once a line's points were edited.</summary>
    Dim blnUpdateHardLine As Boolean = False
    ''' <summary>Set by the plot form that lent its picture: the projection group then goes back there on closing.</summary>
    Public ParentOfPicture0 As Control

    ''' <summary>The visible columns and rows of a grid as tab separated text, for the clipboard.</summary>
    Private Function CreateDataObject(ByVal G As Xceed.Grid.GridControl) As DataObject
        Dim cols = G.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(String.Join(vbTab, cols.Select(Function(c) c.Title)))
        For i As Integer = 0 To G.DataRows.Count - 1
            Dim r As Xceed.Grid.DataRow = G.DataRows(i)
            sb.AppendLine(String.Join(vbTab, cols.Select(Function(c) Convert.ToString(r.Cells(c.FieldName).Value))))
        Next
        Return New DataObject(DataFormats.Text, sb.ToString)
    End Function
End Class
