''' <summary>The jobs (tblJOB) and their BHAs (tblBHAINFO) for editing; OK writes both back.</summary>
Public Class BHAInput
    Private ds As New Dataset_Target
    Private taJob As New Dataset_TargetTableAdapters.tblJOBTableAdapter
    Private taBHA As New Dataset_TargetTableAdapters.tblBHAINFOTableAdapter

    Public Property SelectedTabpage As TabPage
        Get
            Return TabControl1.SelectedTab
        End Get
        Set(ByVal value As TabPage)
            TabControl1.SelectedTab = value
        End Set
    End Property

    Private Sub BHAInput_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        taJob.Fill(ds.tblJOB)
        taBHA.Fill(ds.tblBHAINFO)
        gridJob.DataSource = ds.tblJOB
        gridBHA.DataSource = ds.tblBHAINFO
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        gridJob.EndEdit()
        gridBHA.EndEdit()
        taJob.Update(ds.tblJOB)
        taBHA.Update(ds.tblBHAINFO)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
