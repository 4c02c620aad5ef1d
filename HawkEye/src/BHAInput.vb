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
        ' A row added (Add) is for the work curve's job, under which GetBHAData reads the BHA.
        Dim job As String = If(indexWorkCurve = -1, Nothing, CurXSurveys(CStr(indexWorkCurve)).Jobno)
        ds.tblJOB.Columns("Job ID").DefaultValue = job
        ds.tblBHAINFO.Columns("job no id").DefaultValue = job
        gridJob.DataSource = ds.tblJOB
        gridBHA.DataSource = ds.tblBHAINFO
    End Sub

    ''' <summary>A new row in the shown grid's table, under the job; the user fills it in the grid.</summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim t As DataTable = If(TabControl1.SelectedTab Is tabJobInfo, CType(ds.tblJOB, DataTable), ds.tblBHAINFO)
        Try
            t.Rows.Add(t.NewRow())
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        gridJob.EndEdit()
        gridBHA.EndEdit()
        taJob.Update(ds.tblJOB)
        taBHA.Update(ds.tblBHAINFO)
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>Home's BHA Input shows the form without a dialog loop, where a DialogResult alone closes nothing.</summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

End Class
