''' <summary>The quick plot's log track: the curve it follows, its size, and the scale and colour of each log curve.</summary>
Public Class QP_TrackDialog
    Private Items() As QP_clsTrackItem

    Private Sub QP_TrackDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The combo's item order must follow the TrackFollowCurve values, since the index is used
        ' as the enum both here and on OK.
        cmbFollow.SelectedIndex = MyGraphs.TrackFollowcurve
        txtWidth.Text = MyGraphs.TrackWidth.ToString
        txtMargin.Text = MyGraphs.TrackMargin.ToString
        gridTracks.Rows.Clear()
        If MyGraphs.TrackItems Is Nothing OrElse MyGraphs.TrackItems.Count = 0 Then Exit Sub
        ' Only the first element of TrackItems is read, as an array of track items; Nothing
        ' entries in it get no row.
        Items = CType(MyGraphs.TrackItems(0), QP_clsTrackItem())
        For Each item As QP_clsTrackItem In Items
            If item Is Nothing Then Continue For
            Dim i As Integer = gridTracks.Rows.Add(item.Curve.ToString, item.MinValue, item.MaxValue, "")
            gridTracks.Rows(i).Cells("LineColor").Style.BackColor = item.LineColor
            ' The row keeps the item itself, so OK writes the edits straight back to that object.
            gridTracks.Rows(i).Tag = item
        Next
    End Sub

    Private Sub gridTracks_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles gridTracks.CellDoubleClick
        ' Header clicks (RowIndex -1) and every column but LineColor are ignored.
        If e.RowIndex < 0 OrElse gridTracks.Columns(e.ColumnIndex).Name <> "LineColor" Then Exit Sub
        Dim cell As DataGridViewCell = gridTracks.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Using dlg As New ColorDialog With {.Color = cell.Style.BackColor}
            If dlg.ShowDialog(Me) = DialogResult.OK Then cell.Style.BackColor = dlg.Color
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        MyGraphs.TrackFollowcurve = CType(cmbFollow.SelectedIndex, TrackFollowCurve)
        ' Non-numeric text leaves the old width or margin in place; the same holds for each row's
        ' MinValue and MaxValue below.
        If IsNumeric(txtWidth.Text) Then MyGraphs.TrackWidth = CSng(txtWidth.Text)
        If IsNumeric(txtMargin.Text) Then MyGraphs.TrackMargin = CSng(txtMargin.Text)
        For Each row As DataGridViewRow In gridTracks.Rows
            Dim item As QP_clsTrackItem = row.Tag
            If IsNumeric(row.Cells("MinValue").Value) Then item.MinValue = CDbl(row.Cells("MinValue").Value)
            If IsNumeric(row.Cells("MaxValue").Value) Then item.MaxValue = CDbl(row.Cells("MaxValue").Value)
            ' The colour is read from the cell's back colour, which is where the double-click
            ' handler stores the choice.
            item.LineColor = row.Cells("LineColor").Style.BackColor
        Next
    End Sub

End Class
