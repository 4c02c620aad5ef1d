''' <summary>
''' Creates a structure (Struct row) in the current field, edits structure StructID, or, with
''' blnLoadStructureList, adds an existing structure to the current project. StructID holds the
''' structure on OK.
''' </summary>
Public Class frmStructEditor
    ''' <summary>
    ''' Stays -1 until chosen. With blnAddNewStructure False and a positive value, Load reads this
    ''' structure. OK sets it to the chosen or saved structure's id.
    ''' </summary>
    Public StructID As Integer = -1
    Public blnAddNewStructure As Boolean = True
    ''' <summary>
    ''' List mode takes precedence over the other flags: the text boxes become read-only and only
    ''' show the chosen row.
    ''' </summary>
    Public blnLoadStructureList As Boolean = False
    Public blnDeleteStructure As Boolean = False
    Private ds As New Dataset_Target
    Private ta As New Dataset_TargetTableAdapters.StructTableAdapter

    Private Sub frmStructEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If blnLoadStructureList Then
            ' Fills every Struct row, so the combo's index is also the row index that
            ' cmbStructures_SelectedIndexChanged reads.
            ta.Fill(ds.Struct)
            cmbStructures.Visible = True
            cmbStructures.DisplayMember = "Structure_Name"
            cmbStructures.ValueMember = "Struct_ID"
            cmbStructures.DataSource = ds.Struct
            txtName.ReadOnly = True : txtEasting.ReadOnly = True : txtNorthing.ReadOnly = True : txtElevation.ReadOnly = True
        ElseIf Not blnAddNewStructure AndAlso StructID > 0 Then
            ta.FillByStruct_ID(ds.Struct, StructID)
            If ds.Struct.Rows.Count > 0 Then ShowRow(ds.Struct.Rows(0))
        Else
            ' Every other case starts from an empty row set, so OK inserts a new structure.
            txtName.Text = "New Structure"
        End If
    End Sub

    Private Sub ShowRow(ByVal row As DataRow)
        txtName.Text = row("Structure_Name").ToString
        ' A null coordinate shows "0", so the numeric check in OK still passes.
        txtEasting.Text = If(IsDBNull(row("EASTING")), "0", row("EASTING").ToString)
        txtNorthing.Text = If(IsDBNull(row("NORTHING")), "0", row("NORTHING").ToString)
        txtElevation.Text = If(IsDBNull(row("Elevation")), "0", row("Elevation").ToString)
    End Sub

    Private Sub cmbStructures_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStructures.SelectedIndexChanged
        If cmbStructures.SelectedIndex >= 0 Then ShowRow(ds.Struct.Rows(cmbStructures.SelectedIndex))
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If blnLoadStructureList Then
                If cmbStructures.SelectedIndex < 0 Then Exit Sub
                ' SelectedValue is the Struct_ID column, through ValueMember.
                StructID = CInt(cmbStructures.SelectedValue)
                Dim items As New Dataset_TargetTableAdapters.tblprojectitemsTableAdapter
                ' The whole link table is filled so the Select below can see whether this project
                ' already holds the structure; a repeated OK adds no duplicate.
                items.Fill(ds.tblprojectitems)
                If ds.tblprojectitems.Select("ProjectID = " & CurProject.Project_ID & " AND StructID = " & StructID).Length = 0 Then
                    ds.tblprojectitems.Rows.Add(Nothing, CurProject.Project_ID, StructID, CurProject.FieldID, txtName.Text)
                    items.Update(ds.tblprojectitems)
                End If
            Else
                If Not (IsNumeric(txtEasting.Text) AndAlso IsNumeric(txtNorthing.Text) AndAlso IsNumeric(txtElevation.Text)) OrElse txtName.Text.Trim = "" Then
                    MessageBox.Show("Please input a name and numeric coordinates.", Me.Text)
                    Exit Sub
                End If
                Dim row As DataRow
                ' No loaded row means a new structure, which is tied to the current project's
                ' field.
                If ds.Struct.Rows.Count = 0 Then
                    row = ds.Struct.NewRow
                    row("Field_ID") = CurProject.FieldID
                Else
                    row = ds.Struct.Rows(0)
                End If
                row("Structure_Name") = txtName.Text.Trim
                ' Easting and northing are each written to two columns with the same value.
                row("EASTING") = CDbl(txtEasting.Text) : row("Struct_Easting") = CDbl(txtEasting.Text)
                row("NORTHING") = CDbl(txtNorthing.Text) : row("Struct_Northing") = CDbl(txtNorthing.Text)
                row("Elevation") = CDbl(txtElevation.Text)
                ' Only a new, detached row is added; a loaded row is updated in place.
                If row.RowState = DataRowState.Detached Then ds.Struct.Rows.Add(row)
                ta.Update(ds.Struct)
                ' Read back after Update so the caller gets the saved row's id.
                StructID = CInt(row("Struct_ID"))
            End If
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show(ex.Message, Me.Text)
        End Try
    End Sub

End Class
