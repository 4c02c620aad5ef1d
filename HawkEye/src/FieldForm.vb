''' <summary>Chooses a field (WinField). With strCaller "PROJECT" the current project is moved to it.</summary>
Public Class FieldForm
    ''' <summary>
    ''' Picks a field from WinField, bound by name and ID, with NewFieldID as set by the caller
    ''' preselected; OK returns the choice in NewFieldID. For the "PROJECT" caller it also writes
    ''' the choice to the current project's FieldID, both in the database and in CurProject.
    ''' </summary>
    Public NewFieldID As Integer
    Public strCaller As String = ""
    Private ds As New Dataset_Target

    Private Sub FieldForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call New Dataset_TargetTableAdapters.WinFieldTableAdapter().Fill(ds.WinField)
        cmbField.DisplayMember = "Field_Name"
        cmbField.ValueMember = "Field_ID"
        cmbField.DataSource = ds.WinField
        cmbField.SelectedValue = NewFieldID
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If cmbField.SelectedIndex < 0 Then Exit Sub
        NewFieldID = CInt(cmbField.SelectedValue)
        If strCaller = "PROJECT" Then
            Dim ta As New Dataset_TargetTableAdapters.tblProjectsTableAdapter
            ta.FillByProjectID(ds.tblProjects, CurProject.Project_ID)
            If ds.tblProjects.Rows.Count > 0 Then
                ds.tblProjects.Rows(0)("FieldID") = NewFieldID
                ta.Update(ds.tblProjects)
            End If
            ' CurProject is updated even when no project row was found to save.
            CurProject.FieldID = NewFieldID
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
