''' <summary>
''' Edits the current project's row of tblProjects: name, north reference, units, reference TVD to MSL
''' and geodetics, with the values stored as ProjectWizard stores them. On OK the new values are in the
''' public fields, for Form3D.EditProject to reprocess the project.
''' </summary>
Public Class AddNewProject
    ''' <summary>
    ''' Lets the user edit the current project's stored settings and hands them back to the caller.
    ''' Load fills ds with the project's row and turns its stored codes into control states. OK
    ''' turns the controls back into those codes, writes them into the same row, saves it through ta
    ''' and closes with OK. The geodetics string and origin easting and northing are read at load,
    ''' passed to CallGeoHawk by the geodetics button, and written back by OK. Without a project
    ''' row, Load leaves the controls as designed and OK refuses to save.
    ''' </summary>
    Public ProjectID As Integer
    Public ProjectNorthRef As Integer
    Public NewProjectLenUnit As Integer
    Public NewGeodeticUnit As String = ""
    Public NewCasingUnit As Integer
    Public NewProjectGeoDetics As String = ""
    Public BeforeProjectRefTVDToMSL As Double
    Public AfterProjectRefTVDToMSL As Double
    Public InputRefSlotEasting As Double
    Public InputRefSlotNorthing As Double
    Public blnKeepCurAzms As Boolean
    Public NeedToRecalculateISCWSA As Boolean
    Private ds As New Dataset_Target
    Private ta As New Dataset_TargetTableAdapters.tblProjectsTableAdapter

    ''' <summary>
    ''' Returns def for a DBNull column, so a null NorthRef loads as 0 (grid north) and a null
    ''' Field2 loads as "USFEET".
    ''' </summary>
    Private Shared Function Value(ByVal row As DataRow, ByVal col As String, ByVal def As Object) As Object
        Return If(IsDBNull(row(col)), def, row(col))
    End Function

    Private Sub AddNewProject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ProjectID = CurProject.Project_ID
        ta.FillByProjectID(ds.tblProjects, ProjectID)
        If ds.tblProjects.Rows.Count = 0 Then Exit Sub
        Dim row As DataRow = ds.tblProjects.Rows(0)
        txtName.Text = Value(row, "Project_Name", "").ToString
        ProjectNorthRef = CInt(Value(row, "NorthRef", 0))
        chkTrueNorth.Checked = (ProjectNorthRef = -1)
        chkGridNorth.Checked = Not chkTrueNorth.Checked
        ' A LenUnit of -1 selects the first unit and any other value selects the second; OK writes
        ' the first back as -1 and the second as 0.
        cmbLinearUnit.SelectedIndex = IIf(CInt(Value(row, "LenUnit", -1)) = -1, 0, 1)
        Dim geoUnit As String = Value(row, "Field2", "USFEET").ToString
        cmbGeodeticUnit.Text = IIf(geoUnit = "USFEET", "US FEET", geoUnit)
        cmbCasingUnit.SelectedIndex = IIf(CInt(Value(row, "Field4", 1)) = 1, 0, 1)
        BeforeProjectRefTVDToMSL = CDbl(Value(row, "RefTVDToMSL", 0.0))
        txtRefTVD.Text = BeforeProjectRefTVDToMSL.ToString
        NewProjectGeoDetics = Value(row, "GEOMAGNETICS", "").ToString
        InputRefSlotEasting = CDbl(Value(row, "OriginEasting", 0.0))
        InputRefSlotNorthing = CDbl(Value(row, "OriginNorthing", 0.0))
    End Sub

    Private Sub btnSetProjectGeodetics_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetProjectGeodetics.Click
        CallGeoHawk(NewProjectGeoDetics, True, True, InputRefSlotEasting, InputRefSlotNorthing, False, True, "")
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Refuses when there is no project row or the TVD text is not numeric, since CDbl below
        ' would throw.
        If ds.tblProjects.Rows.Count = 0 OrElse txtName.Text.Trim = "" OrElse Not IsNumeric(txtRefTVD.Text) Then
            MessageBox.Show("Please input a project name and a numeric reference TVD.", Me.Text)
            Exit Sub
        End If
        Dim row As DataRow = ds.tblProjects.Rows(0)
        ' The old north reference and length unit are kept before the fields are overwritten, for
        ' the comparison below.
        Dim oldNorthRef As Integer = ProjectNorthRef
        Dim oldLenUnit As Integer = CInt(Value(row, "LenUnit", -1))
        ProjectNorthRef = IIf(chkTrueNorth.Checked, -1, 0)
        NewProjectLenUnit = IIf(cmbLinearUnit.SelectedIndex = 0, -1, 0)
        NewGeodeticUnit = IIf(cmbGeodeticUnit.Text = "US FEET", "USFEET", cmbGeodeticUnit.Text)
        NewCasingUnit = IIf(cmbCasingUnit.SelectedIndex = 0, 1, 0)
        AfterProjectRefTVDToMSL = CDbl(txtRefTVD.Text)
        blnKeepCurAzms = chkKeepCurAzms.Checked
        ' Changing true north (-1) to grid (0), or changing the length unit, sets the flag; a new
        ' name or TVD alone leaves it False.
        NeedToRecalculateISCWSA = (oldNorthRef <> ProjectNorthRef) OrElse (oldLenUnit <> NewProjectLenUnit)
        row("Project_Name") = txtName.Text.Trim
        row("NorthRef") = ProjectNorthRef
        row("LenUnit") = NewProjectLenUnit
        row("Field2") = NewGeodeticUnit
        row("Field4") = NewCasingUnit
        row("RefTVDToMSL") = AfterProjectRefTVDToMSL
        row("GEOMAGNETICS") = NewProjectGeoDetics
        row("OriginEasting") = InputRefSlotEasting
        row("OriginNorthing") = InputRefSlotNorthing
        ta.Update(ds.tblProjects)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
