''' <summary>
''' Dialog that collects a new project's name, field, units, geodetic string, north reference, job
''' and elevation/RKB defaults, and saves them as one row of tblProjects. Load empties tblProjects,
''' adds one unsaved row and fills the field list, with blnLoading holding off the change handlers
''' while controls are set in code. The controls then change that row and the public fields. OK runs
''' UpdateNewProject, which finds or creates the field, completes and saves the row, and reads back
''' the new ID; the public values then go to frm3D. After a successful OK the geodetic string is
''' stored as a user setting, and the next wizard starts from it.
''' </summary>
Public Class ProjectWizard
    Public NewProjectName As String
    Public NewProjectID As Long = -1
    Public NewProjectGeoDetics As String = "|US State Plane 1927 (Exact solution)|Texas Central 4203|CLARKE 1866|USFEET|" & _
            "3455231.48|810940.54|31|48|43.5024N|-95|38|50.7876W|2.41351°|False|Texas|Anderson|NAD27|LAMBERT|" & _
            "294.9786982|6378206.4|30.1166666667|31.8833333333|29.6666666667|-100.3333333333|0|3.28083333333333|30.5|-85.8333333333|2000000|0|0.9999"
    Public NewProjectLenUnit As Integer
    ''' <summary>
    ''' "~" means no job was chosen. It is passed as is to ProcessAddNewProject when no usable job
    ''' number comes back from the job dialog.
    ''' </summary>
    Public NewJobID As String = "~"
    Public DefaultElevation As Double = 0
    Public DefaultRKB As Double = 0
    Private intNorthReference As Short
    ''' <summary>
    ''' Stays True until Load's Finally, so handlers ignore the combo and checkbox changes that Load
    ''' makes in code.
    ''' </summary>
    Private blnLoading As Boolean = True
    ''' <summary>
    ''' The only row in tblProjects while the wizard is open. Because Load clears the table before
    ''' adding it, chkReference_CheckedChanged can reach the same row as Rows(0).
    ''' </summary>
    Private NewRow As DataRow
    Private Sub ProjectWizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    Private Sub ProjectWizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Turned off so the table can be cleared and a row added that is not yet complete
            ' without the dataset checking constraints.
            DataSet_Target.EnforceConstraints = False
            blnLoading = True
            ' Outside the NAV viewer the navigation panel is hidden, and the OK/Cancel panel moves
            ' up to 10 pixels below the geodetics button.
            If intViewer <> TypeUsage.NAV Then
                pnlNav.Visible = False
                pnlOKCancel.Top = btnSetProjectGeodetics.Top + btnSetProjectGeodetics.Height + 10
            End If
            Me.Validate()

            ' The key spelling "DefaultGeodetcis" must match the one btnOK_Click writes. The
            ' fallback begins with "|None|None|", which btnSetProjectGeodetics_Click treats as no
            ' geodetic system chosen.
            NewProjectGeoDetics = GetSetting(strAppName, "Form3DSettings", "DefaultGeodetcis", "|None|None|CLARKE 1866|USFEET|" & _
                        "0|0|0|0|00N|0|0|0W|0°|False|Texas|Anderson||LAMBERT|294.9786982|6378206.4|30.1166666667|31.8833333333|" & _
                        "29.6666666667|-100.3333333333|0|0|0|0|2000000|0|0")
            WinFieldTableAdapter.Connection.ConnectionString = ConnectString
            TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
            WinFieldTableAdapter.Fill(DataSet_Target.WinField)
            cmbField.SelectedValue = NewFieldID
            With cmbLinearUnit
                ' Index 0 is the feet entry. cmbUnit_TextChanged relies on the same ordering, but
                ' it skips this change because blnLoading is still True.
                .SelectedIndex = IIf(LENUNIT = True, 0, 1)
            End With

            cmbGeodeticUnit.Text = cmbLinearUnit.Text
            cmbCasingUnit.SelectedIndex = IIf(LENUNIT = True, 0, 1)

            DataSet_Target.tblProjects.Rows.Clear()
            NewRow = DataSet_Target.tblProjects.NewRow
            With NewRow
                .Item("Project_Name") = "New Project"
                .Item("FieldID") = NewFieldID
                .Item("Date_Initiated") = Now
                .Item("GEOMAGNETICS") = NewProjectGeoDetics
                If chkTrueNorth.Checked = True Then
                    .Item("NorthRef") = -1
                Else
                    .Item("NorthRef") = 0
                End If
                If cmbLinearUnit.Text = "US FEET" Then
                    .Item("LenUnit") = -1
                Else
                    .Item("LenUnit") = 0
                End If
                ComboBox1.Text = "Default"
            End With

            ' Load writes its values to the row first; UpdateNewProject overwrites them at save
            ' time, since the user may change them in the meantime.
            DataSet_Target.tblProjects.Rows.Add(NewRow)
            ' Called directly because the unit change handler was skipped while loading.
            SetDLSUnit(cmbLinearUnit.Text)
        Catch ex As Exception
            ' Errors are only logged. Finally still clears blnLoading, so the form stays usable.
            LogException(ex, "", "")
        Finally
            blnLoading = False
        End Try
    End Sub
    ''' <summary>
    ''' Returns False, saving nothing, when the name is empty. Otherwise it saves and returns True.
    ''' LenUnit is -1 for US FEET and 0 otherwise. A DLS interval is written to Field5 and to the
    ''' settings only for non-feet units. A blank or non-numeric entry becomes 30; for example "abc"
    ''' is saved as 30.
    ''' </summary>
    Private Function UpdateNewProject() As Boolean
        If Project_NameTextBox.Text = "" Or Project_NameTextBox.Text Is Nothing Then
            Return False
        End If
        'Save Field in table winField
        Dim row() As DataRow
        ' Single quotes are doubled for the DataTable.Select filter, so O'Neil becomes 'O''Neil'
        ' and does not break the expression.
        row = DataSet_Target.WinField.Select("Field_Name ='" & cmbField.Text.Replace("'", "''") & "'")
        ' An upper bound of -1 means no field with this name exists yet.
        If row.GetUpperBound(0) = -1 Then
            'Add a new field into winField table
            Dim fieldRow As DataRow = DataSet_Target.WinField.NewRow
            With fieldRow
                .Item("Field_Name") = cmbField.Text
                .Item("Linear_Unit1") = IIf(cmbLinearUnit.Text = "US FEET", "USFEET", "METERS")
                .Item("GEOMAGNETICS") = "`0"
                .Item("DatabaseID") = 2
            End With
            DataSet_Target.WinField.Rows.Add(fieldRow)
            WinFieldTableAdapter.Update(DataSet_Target.WinField)
            ' The new field's ID is read as the table's maximum after the insert. The refill then
            ' brings the saved row back into the dataset.
            NewFieldID = WinFieldTableAdapter.GetMaxID
            WinFieldTableAdapter.Fill(DataSet_Target.WinField)
        Else
            ' If several fields share the name, the first match is used.
            NewFieldID = row(0).Item("Field_ID")
        End If
        NewProjectName = Project_NameTextBox.Text
        With NewRow
            .Item("Project_Name") = Project_NameTextBox.Text
            .Item("FieldID") = NewFieldID
            .Item("Date_Initiated") = Now
            .Item("GEOMAGNETICS") = NewProjectGeoDetics
            If chkTrueNorth.Checked = True Then
                .Item("NorthRef") = -1
            Else
                .Item("NorthRef") = 0
            End If
            If cmbLinearUnit.Text = "US FEET" Then
                .Item("LenUnit") = -1
                NewProjectLenUnit = -1
            Else
                .Item("LenUnit") = 0
                NewProjectLenUnit = 0
                If cmbDLS.Text = "" Then
                    cmbDLS.Text = 30
                End If
                If IsNumeric(cmbDLS.Text) = False Then cmbDLS.Text = 30
                .Item("Field5") = cmbDLS.Text
                SaveSetting(strAppName, "3DSpace", "DLSLengthInteval", cmbDLS.Text)
            End If
            ' Only "US FEET" is rewritten, as "USFEET"; any other unit text is stored unchanged.
            ' This is the same mapping btnSetProjectGeodetics_Click uses.
            If cmbGeodeticUnit.Text = "US FEET" Then
                .Item("Field2") = "USFEET"
            Else
                .Item("Field2") = cmbGeodeticUnit.Text
            End If
            If cmbCasingUnit.Text = "API" Then
                .Item("Field4") = 1
            Else
                .Item("Field4") = 0
            End If
            ' A blank or "Default" ruleset is replaced by one fixed ruleset name.
            If ComboBox1.Text = "" Or ComboBox1.Text = "Default" Then
                .Item("RulesetName") = "ConocoPhillips"
            Else
                .Item("RulesetName") = ComboBox1.Text
            End If
        End With
        TblProjectsTableAdapter.Update(DataSet_Target.tblProjects)
        ' The project ID is read as the table's maximum after the save. NewProjectID stays -1
        ' until this line runs.
        NewProjectID = TblProjectsTableAdapter.GetMaxID

        Return True
    End Function
    Private Sub btnSetProjectGeodetics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetProjectGeodetics.Click
        ' LENUNIT and CurProject.InputUnitFromUser are set from the wizard's choices only for the
        ' geodetics call. Both are restored at the end, so project-wide settings are left as they
        ' were.
        Dim CurLengthUnit As Boolean = LENUNIT
        Dim CurInputUnit As String = CurProject.InputUnitFromUser
        If cmbLinearUnit.Text = "US FEET" Then
            LENUNIT = True
        Else
            LENUNIT = False
        End If
        CurProject.InputUnitFromUser = IIf(cmbGeodeticUnit.Text = "US FEET", "USFEET", cmbGeodeticUnit.Text)
        CallGeoHawk(NewProjectGeoDetics, True, False, 0, 0, False, True, "")

        ' Until a system is chosen the string still holds "None|None|". In that case grid north is
        ' forced and both north checkboxes are locked.
        If NewProjectGeoDetics.Contains("None|None|") Then
            chkGridNorth.Checked = True
            chkGridNorth.Enabled = False
            chkTrueNorth.Enabled = False
        Else
            chkGridNorth.Enabled = True
            chkTrueNorth.Enabled = True
        End If
        ' Redraws the 3D view after the dialog closes; the Move handler does the same while the
        ' wizard is dragged.
        My.Forms.Form3D.RenderTV(0, True)
        LENUNIT = CurLengthUnit
        CurProject.InputUnitFromUser = CurInputUnit
    End Sub
    Private Sub ProjectWizard_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        My.Forms.Form3D.RenderTV(0, True)
    End Sub
    Private Sub chkReference_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTrueNorth.CheckedChanged, chkGridNorth.CheckedChanged
        ' Both checkboxes share this handler. The row gets -1 when true north is checked and 0
        ' otherwise, including when grid north is checked.
        If blnLoading = True Then Exit Sub
        With DataSet_Target.tblProjects.Rows(0)
            If chkTrueNorth.Checked = True Then
                .Item("NorthRef") = -1
            Else
                .Item("NorthRef") = 0
            End If
        End With
    End Sub
    Private Sub Project_NameTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Project_NameTextBox.Leave
    End Sub

    Private Sub btnJobInformation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJobInformation.Click
        Dim dlg As JobInformation = New JobInformation
        dlg.FromProjectWizard = True
        dlg.blnEnterNewJob = True
        dlg.CurrentJobNo = strNewJobID
        If dlg.ShowDialog() = DialogResult.OK Then
            ' A returned number equal to strNewJobID or strCreateNewJobID, or a blank one, resets
            ' NewJobID to "~". Any other number is kept. Cancelling the dialog leaves NewJobID
            ' unchanged.
            If Not (dlg.CurrentJobNo <> strNewJobID AndAlso dlg.CurrentJobNo <> strCreateNewJobID) OrElse dlg.CurrentJobNo.Trim = "" Then
                NewJobID = "~"
            Else
                NewJobID = dlg.CurrentJobNo
            End If
        End If
        dlg.Dispose()
        My.Forms.Form3D.RenderTV(0, True)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Try
            ' An empty name stops here silently and the wizard stays open.
            If UpdateNewProject() = False Then Exit Sub
            frm3D.ProcessAddNewProject(NewProjectID, NewProjectName, NewProjectGeoDetics, NewProjectLenUnit, NewJobID, DefaultElevation, DefaultRKB)
            frm3D.CheckAddSectionForLeaseLine()
            ' The geodetic string becomes the next default only after frm3D has accepted the
            ' project.
            SaveSetting(strAppName, "Form3DSettings", "DefaultGeodetcis", NewProjectGeoDetics)
            Me.Close()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode = True Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnOK_Click")
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The name is cleared before closing.
        Project_NameTextBox.Text = ""
        Me.Close()
    End Sub
    Private Sub cmbUnit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLinearUnit.TextChanged
        If blnLoading Then Exit Sub

        cmbGeodeticUnit.Text = cmbLinearUnit.Text

        ' Index 0 is feet, so feet gives API casing and ft labels; any other choice gives SI and
        ' m.
        If cmbLinearUnit.SelectedIndex = 0 Then
            cmbCasingUnit.Text = "API"
            lblElevation.Text = "Elevation (ft):"
            lblRKB.Text = "RKB (ft):"
        Else
            cmbCasingUnit.Text = "SI"
            lblElevation.Text = "Elevation (m):"
            lblRKB.Text = "RKB (m):"
        End If
        SetDLSUnit(cmbLinearUnit.Text)
    End Sub

    Private Sub txtElevation_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtElevation.LostFocus
        If IsNumeric(txtElevation.Text) Then
            ' The numeric text is converted to Double. Non-numeric text is reset to "0" and focus
            ' returns to the box, while DefaultElevation keeps its previous value.
            DefaultElevation = txtElevation.Text
        Else
            txtElevation.Text = "0"
            txtElevation.SelectAll()
            txtElevation.Focus()
        End If
    End Sub

    Private Sub txtRKB_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRKB.LostFocus
        If IsNumeric(txtRKB.Text) Then
            ' Same rule as elevation: only numeric text reaches DefaultRKB.
            DefaultRKB = txtRKB.Text
        Else
            txtRKB.Text = "0"
            txtRKB.SelectAll()
            txtRKB.Focus()
        End If
    End Sub
    Public Sub SetDLSUnit(strLinearUnit As String)
        ' Only the exact text "METERS" gets the metric choices (10 or 30, starting at
        ' CurProject.DLSLengthInteval). Any other text, including "US FEET", gets a fixed 100 ft
        ' interval.
        If strLinearUnit = "METERS" Then
            lblDLS.Text = "DLS = " & Chr(176) & "/"
            cmbDLS.Items.Clear()
            cmbDLS.Items.Add(10)
            cmbDLS.Items.Add(30)
            cmbDLS.Text = CurProject.DLSLengthInteval
            lblDLSUnit.Text = " m"
        Else
            lblDLS.Text = "DLS = " & Chr(176) & "/"
            cmbDLS.Items.Clear()
            cmbDLS.Items.Add(100)
            cmbDLS.Text = 100
            lblDLSUnit.Text = " Ft"
        End If
    End Sub
    Private Sub btnEnvelope_Click(sender As Object, e As EventArgs) Handles btnEnvelope.Click
        ' In the Field viewer the envelope, drilling set point and BHA buttons do nothing.
        If intViewer = TypeUsage.Field Then Exit Sub
        frm3D.ShowEnvelope(0)
    End Sub

    Private Sub btnDrillingSP_Click(sender As Object, e As EventArgs) Handles btnDrillingSP.Click
        If intViewer = TypeUsage.Field Then Exit Sub
        Try
            ' The flag is set before the tab switch so frm3D can tell the switch came from the
            ' wizard.
            CallingFromProjectWard = True
            frm3D.RightTab.SelectedTab = frm3D.tabDrillingSetPts1
            frm3D.BringToFront()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub btnBHA_Click(sender As Object, e As EventArgs) Handles btnBHA.Click
        If intViewer = TypeUsage.Field Then Exit Sub
        Try
            My.Forms.BHAInput.ShowDialog()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

End Class
