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
        ' A row added in the grids is for the work curve's job, under which GetBHAData reads the BHA.
        Dim job As String = If(indexWorkCurve = -1, Nothing, CurXSurveys(CStr(indexWorkCurve)).Jobno)
        ds.tblJOB.Columns("Job ID").DefaultValue = job
        ds.tblBHAINFO.Columns("job no id").DefaultValue = job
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
