Imports Xceed.Grid

' Form3D: the well-planning grid, bound to the plan rows of the proposal curve as FormatGrid sets up the survey grid.
Partial Public Class Form3D

    ''' <summary>Loads the plan rows of proposal curve WellID into the planning grid and draws its plan curve.</summary>
    Public Sub LoadWellPlanning(ByVal WellID As Integer)
        FormatGridPlanning()
        Try
            TblWellPlanningTableAdapter.FillByWellID(DataSet_Target.tblWellPlanning, WellID)
            BuildXPlans(WellID)
        Catch ex As Exception
            LogException(ex, "LoadWellPlanning", CStr(WellID))
        End Try
        FormatAllXceedCells()
    End Sub

    ''' <summary>Binds the planning grid to tblWellPlanning (its cells joined to the planning handlers once) and lays out its columns from the plan template.</summary>
    Public Sub FormatGridPlanning()
        Try
            If GridControl1.DataSource Is Nothing Then
                TblWellPlanningBindingSource.DataSource = DataSet_Target
                TblWellPlanningBindingSource.DataMember = "tblWellPlanning"
                GridControl1.DataSource = TblWellPlanningBindingSource
                For Each dataCell As DataCell In GridControl1.DataRowTemplate.Cells
                    AddHandler dataCell.EnteringEdit, AddressOf Cell_Planning_EnteringEdit
                    AddHandler dataCell.MouseDown, AddressOf Cell_Planning_MouseDown
                    AddHandler dataCell.ValidationError, AddressOf Cell_Planning_ValidationError
                    AddHandler dataCell.EditLeft, AddressOf Cell_Planning_EditLeft
                    AddHandler dataCell.ValueChanged, AddressOf Cell_Planning_ValueChanged
                Next
                Dim targets As New Editors.ComboBoxEditor(TargetPlanDataset, "TARGETS", "TARG_ID", "%NAME%")
                AddHandler targets.ActivatingControl, Sub(s, e) AddHandler CType(e.Control, ComboBox).SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
                AddHandler targets.DeactivatingControl, Sub(s, e) RemoveHandler CType(e.Control, ComboBox).SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
                GridControl1.Columns("TargetID").CellEditorManager = targets
            End If
            If XTARGETS IsNot Nothing Then SetTargetList()
            GridControl1.Columns("TargetID").CellViewerManager = New Viewers.ComboBoxViewer(TargetPlanDataset, "TARGETS", "TARG_ID", "%NAME%")

            GridHeader_Planning("")
            For i As Integer = 0 To Math.Min(HeadCol_Planning.GetUpperBound(0), GridControl1.Columns.Count - 1)
                If String.IsNullOrEmpty(HeadCol_Planning(i)) Then Continue For
                Dim iHead() As String = HeadCol_Planning(i).Split("|"c)
                If iHead.Length < 8 Then Continue For
                With GridControl1.Columns(i)
                    If iHead(1) <> "" Then .Title = iHead(1).Split("%"c)(0)
                    .VisibleIndex = CInt(iHead(3)) : .Visible = CBool(iHead(4)) : .Width = CInt(iHead(6)) : .Fixed = CBool(iHead(7))
                End With
            Next
        Catch ex As Exception
            LogException(ex, "FormatGridPlanning", "")
        End Try
    End Sub
End Class
