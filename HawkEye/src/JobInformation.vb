' Lets the user pick, create or edit a job's descriptive fields and save them to the Hawkeye job
' table, and can import a job from a Winsurv2 database or copy the fields out to one. Load fills
' the job combo from Hawkeye, and each selection copies the matching tblJOB row into the text
' boxes and BHA list. OK writes the boxes back into that row, or in Winsurv2 mode into a Hawkeye
' row rebuilt from the imported values, then pushes the table onward. The selection handler sets
' selectedRow and selectedJobID, and OK reads them. blnLoading, blnSaving and blnReadingWinsurv2
' stop event handlers that fire during refills from undoing each other's work.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports WorkWithWS2

Public Class JobInformation

    Public AssignedWellID As Integer = -1
    ''' <summary>
    ''' Only affects the caption shown at load: when True, txtCurveName reads "All curves in new
    ''' project" instead of CurveName.
    ''' </summary>
    Public FromProjectWizard As Boolean = False
    Public CurveName As String = ""
    ''' <summary>
    ''' Job to preselect when the Hawkeye list is filled; the selection handler and a successful OK
    ''' keep it equal to the chosen job's ID.
    ''' </summary>
    Public CurrentJobNo As String = ""
    ''' <summary>
    ''' Row of DataSet_Target.tblJOB for the selected job, found by FindByJob_ID; it stays Nothing
    ''' when the ID has no row.
    ''' </summary>
    Dim selectedRow As DataRow
    ''' <summary>
    ''' Text of the combo's SelectedValue, which can be the placeholder IDs strCreateNewJobID or
    ''' strNewJobID as well as real job IDs.
    ''' </summary>
    Dim selectedJobID As String
    ''' <summary>
    ''' True while OK is refilling and saving, so the selection handler skips reloading the text
    ''' boxes and does not overwrite the user's edits.
    ''' </summary>
    Dim blnSaving As Boolean = False
    ''' <summary>
    ''' Starts True so chkGetFromWinsurv2 changes raised while the form is being set up are ignored;
    ''' Load clears it last.
    ''' </summary>
    Dim blnLoading As Boolean = True
    ''' <summary>
    ''' Set by the Winsurv2 checkbox; makes OK take the import path instead of saving the Hawkeye
    ''' row in place.
    ''' </summary>
    Dim blnReadingWinsurv2 As Boolean = False
    ''' <summary>
    ''' When True, the Hawkeye fill adds a strNewJobID row and selects it instead of CurrentJobNo.
    ''' </summary>
    Public blnEnterNewJob As Boolean = False
    Public listBHANo As String 'contains the list of Bottom hole assembly numbers assigned for this well.
    Private Sub JobInformation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        blnLoading = True
        ' Constraints are switched off before any fill, so placeholder rows that hold only a Job
        ' ID can sit in tblJOB beside rows loaded from the database.
        DataSet_Target.EnforceConstraints = False
        frm3D.RenderTV(0, True)
        Label1.Visible = True
        txtCurveName.Visible = True
        If EditJobFromCommand Then
            Label1.Visible = False
            txtCurveName.Visible = False
        Else
            If FromProjectWizard Then
                txtCurveName.Text = "All curves in new project"
            Else
                txtCurveName.Text = CurveName
            End If
        End If
        ' The Winsurv2 import checkbox and copy button are only usable when a Winsurv2 file path
        ' is set.
        If Winsurv2FilePath = "" Then
            chkGetFromWinsurv2.Enabled = False
            btnCopyToWinsurv2.Visible = False
        Else
            chkGetFromWinsurv2.Enabled = True
            btnCopyToWinsurv2.Visible = True
        End If
        FillcmbJobIDsWithHawkeye(ConnectString)
        ' The logo group exists only in the RT edition; the two labels show whatever LoadLogos
        ' leaves in the two path variables.
        If ThisHawkeye = TypeHawkeye.RT Then
            GroupBox1.Visible = True
            Dim LogoFile1 As String = ""
            Dim LogoFile2 As String = ""
            LoadLogos(LogoFile1, LogoFile2)
            Label4.Text = LogoFile1
            Label5.Text = LogoFile2
        Else
            GroupBox1.Visible = False
        End If
        frm3D.RenderTV(0, True)
        ' Cleared only after the combo is filled, so the checkbox handler stays inert for the
        ' whole load.
        blnLoading = False
    End Sub
    ''' <summary>
    ''' Rebinds the combo to the jobs read from Winsurv2 and keeps the job that was showing if it is
    ''' among them. A current curve is required because its job number is handed to WorkWS2.
    ''' </summary>
    Private Sub FillcmbJobIDsWithWinsurv2()
        Dim wsws2 As WorkWS2
        ' Captured before rebinding, which changes the combo's text.
        Dim strJobIDCombo As String = Job_IDComboBox.Text
        Try


            If indexCurrentCurve = -1 OrElse Not GeneralModule.CurXSurveys.IsContain(indexCurrentCurve) Then
                MessageBox.Show("Please set the current curve.")
                Exit Sub
            End If
            wsws2 = New WorkWS2(HawkEyeFilePath, Winsurv2FilePath, GeneralModule.CurXSurveys(CStr(indexCurrentCurve)).Jobno, "")
            Dim dtblJOB As DataTable = wsws2.GetAllJobs()

            If dtblJOB Is Nothing Then
                MessageBox.Show("Winsurv2 database has no job.")
                Exit Sub
            End If
            TblJOBTableAdapter.Connection.ConnectionString = ConnectString
            TblJOBTableAdapter.ClearBeforeFill = True
            ' The adapter fill is followed straight away by Clear, so tblJOB ends up holding only
            ' the rows copied from Winsurv2.
            TblJOBTableAdapter.Fill(DataSet_Target.tblJOB)
            DataSet_Target.tblJOB.Clear()
            If dtblJOB.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To dtblJOB.Rows.Count - 1
                    ' Copies by position, so Winsurv2's column order has to line up with tblJOB's.
                    DataSet_Target.tblJOB.Rows.Add(dtblJOB.Rows(i).ItemArray)
                Next
            End If

            Job_IDComboBox.DataSource = DataSet_Target.tblJOB
            Job_IDComboBox.DisplayMember = "Job ID"
            Job_IDComboBox.ValueMember = "Job ID"
            Dim intFound As Integer = -1
            For i As Integer = 0 To DataSet_Target.tblJOB.Rows.Count - 1
                Dim drwJOB As DataRow = DataSet_Target.tblJOB.Rows(i)
                ' Matches the previous text against the first column of each row.
                If drwJOB(0) = strJobIDCombo Then
                    intFound = i
                    Exit For
                End If
            Next
            ' Resetting to -1 first makes the following assignment a real change, so
            ' SelectedIndexChanged fires and reloads the fields even if the index is the same.
            ' With no rows, assigning index 0 throws and lands in the Catch.
            Job_IDComboBox.SelectedIndex = -1
            If intFound >= 0 Then
                Job_IDComboBox.SelectedIndex = intFound
            Else
                Job_IDComboBox.SelectedIndex = 0
            End If
            ' selectedJobID was just set by the selection handler that the index assignment
            ' raised.
            selectedRow = DataSet_Target.tblJOB.FindByJob_ID(selectedJobID)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "FillcmbJobIDsWithWinsurv2")
        Finally
            wsws2 = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Builds the Hawkeye list: the create-new placeholder first, then the new-job placeholder if
    ''' one is being entered, then every database row appended after them. Finally it selects either
    ''' the new job or CurrentJobNo.
    ''' </summary>
    Private Sub FillcmbJobIDsWithHawkeye(ByVal strConnect As String)
        Try
            TblJOBTableAdapter.Connection.ConnectionString = strConnect
            DataSet_Target.tblJOB.Rows.Clear()
            Dim drNewRow As DataRow = DataSet_Target.tblJOB.NewRow
            drNewRow("Job ID") = strCreateNewJobID
            DataSet_Target.tblJOB.Rows.Add(drNewRow)
            If blnEnterNewJob Then
                Dim drwnewjob As DataRow = DataSet_Target.tblJOB.NewRow
                drwnewjob("Job ID") = strNewJobID
                DataSet_Target.tblJOB.Rows.Add(drwnewjob)
            End If

            ' False so the fill appends to the placeholder rows instead of wiping them; the
            ' Finally restores True for the other fills.
            TblJOBTableAdapter.ClearBeforeFill = False
            TblJOBTableAdapter.Fill(DataSet_Target.tblJOB)
            Job_IDComboBox.DataSource = DataSet_Target.tblJOB
            Job_IDComboBox.DisplayMember = "Job ID"
            Job_IDComboBox.ValueMember = "Job ID"
            Job_IDComboBox.SelectedIndex = -1
            ' If CurrentJobNo has no database row, a row is built from the current text boxes so
            ' the selection below can still land on it.
            Dim DRW As DataRow = DataSet_Target.tblJOB.FindByJob_ID(CurrentJobNo)
            If DRW Is Nothing Then
                DRW = (DataSet_Target.tblJOB.NewRow())
                With DRW
                    .Item("Job ID") = CurrentJobNo
                    .Item("Company") = CompanyTextBox.Text
                    .Item("Location") = LocationTextBox.Text
                    .Item("API JOB #") = API_JOB__TextBox.Text
                    .Item("Rig Name") = Rig_NameTextBox.Text
                    .Item("State/Province") = State_ProvinceTextBox.Text
                    .Item("County/Parish") = County_ParishTextBox.Text
                    .Item("Country") = CountryTextBox.Text
                    .Item("Comment") = CommentTextBox.Text
                    .Item("UNUSEDSTR2") = LEASEWELLTEXTBOX.Text
                End With
                DataSet_Target.tblJOB.Rows.Add(DRW)
            End If
            ' Assigning SelectedValue raises SelectedIndexChanged, which sets selectedJobID and
            ' loads the fields before selectedRow is looked up below.
            If blnEnterNewJob Then
                Job_IDComboBox.SelectedValue = strNewJobID
            Else
                Job_IDComboBox.SelectedValue = CurrentJobNo
            End If
            selectedRow = DataSet_Target.tblJOB.FindByJob_ID(selectedJobID)
        Catch ex As Exception
            LogException(ex)
        Finally
            TblJOBTableAdapter.ClearBeforeFill = True
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub
    ''' <summary>
    ''' Validates the job ID, saves through one of two paths, then closes the dialog with OK. The
    ''' only way out without closing after validation is answering No to the overwrite prompt.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Job_IDComboBox.Text.Trim = "" Then
            System.Windows.Forms.MessageBox.Show("Please enter or select a job id.", "Enter Job ID", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Job_IDComboBox.Select()
            Job_IDComboBox.Focus()
            Exit Sub
        End If
        ' The limit is 255 characters of the untrimmed text, so for example a 256-character ID is
        ' rejected even if it ends in spaces.
        If Job_IDComboBox.Text.Length > 255 Then
            System.Windows.Forms.MessageBox.Show("The max length of job id is 255 characters.", "Enter Job ID", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Job_IDComboBox.SelectAll()
            Job_IDComboBox.Focus()
            Exit Sub
        End If
        Dim myResult As DialogResult
        ' When SelectedValue is read before ValueMember applies, it is the bound DataRowView,
        ' whose string is its type name; nothing is saved then, but the dialog still returns OK.
        If selectedJobID <> "System.Data.DataRowView" Then
            blnSaving = True
            If blnReadingWinsurv2 Then
                ' The imported values are snapshotted before tblJOB is cleared below, because
                ' clearing removes selectedRow from the table.
                Dim ori As Object() = selectedRow.ItemArray()
                ' Refill data table with current Job combo box value 
                TblJOBTableAdapter.Connection.ConnectionString = ConnectString
                TblJOBTableAdapter.ClearBeforeFill = True
                DataSet_Target.tblJOB.Rows.Clear()
                ' Looks for a Hawkeye job with the same ID as the Winsurv2 job being imported.
                TblJOBTableAdapter.FillByJobID(DataSet_Target.tblJOB, selectedJobID)
                If DataSet_Target.tblJOB.Rows.Count = 0 Then
                    Dim drwJOB As DataRow = DataSet_Target.tblJOB.NewRow
                    drwJOB("Job ID") = selectedJobID
                    DataSet_Target.tblJOB.Rows.Add(drwJOB)
                Else
                    myResult = MessageBox.Show("Hawkeye database currently has a job which has the same name" & vbCrLf & _
                                                        "with the job  you want to import from Winsurv2 database." & vbCrLf & _
                                                        "Do you want to overwrite existing job in Hawkeye database with imported data?", "Import Job Data From Winsurv2 Database", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    ' On No, the Winsurv2 list is restored and the dialog stays open.
                    If myResult = Windows.Forms.DialogResult.No Then
                        blnSaving = False
                        FillcmbJobIDsWithWinsurv2()
                        Exit Sub
                    End If
                    ' Existing Hawkeye rows for this ID are deleted directly, so the refill
                    ' normally comes back empty and the adapter inserts a fresh row. If the delete
                    ' fails, the refill returns the old row and the import overwrites it instead.
                    Dim sqlConnect As SqlConnection = Nothing
                    Try
                        sqlConnect = New SqlConnection(TblJOBTableAdapter.Connection.ConnectionString)
                        OpenSQL_Connection(sqlConnect)
                        Dim strDelete As String = "Delete From tblJob WHERE [Job ID] = @JobID"
                        Dim sqlCme As New SqlCommand(strDelete, sqlConnect)
                        sqlCme.Parameters.AddWithValue("@JobID", selectedJobID)
                        Dim i As Integer
                        i = sqlCme.ExecuteNonQuery()
                    Catch ex As Exception
                        LogException(ex)
                        If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Deleting existing records in PerformImportToSql")
                    Finally
                        CloseSQL_Connection(sqlConnect)
                    End Try
                    TblJOBTableAdapter.FillByJobID(DataSet_Target.tblJOB, selectedJobID)
                    If DataSet_Target.tblJOB.Rows.Count = 0 Then
                        Dim drwJOB As DataRow = DataSet_Target.tblJOB.NewRow
                        drwJOB("Job ID") = selectedJobID
                        DataSet_Target.tblJOB.Rows.Add(drwJOB)
                    End If
                End If
                With DataSet_Target.tblJOB.Rows(0)
                    ' Copies only the columns both sides have. For example, a 12-value snapshot
                    ' (upper bound 11) into a 10-column table gives Min(11, 9) = 9, so indexes 0
                    ' to 9 are copied.
                    Dim iCopyColumns As Integer = Math.Min(ori.GetUpperBound(0), DataSet_Target.tblJOB.Columns.Count - 1)
                    Dim i As Integer
                    For i = 0 To iCopyColumns
                        .Item(i) = ori(i)
                    Next
                    ' The text boxes override the copied text columns; in Winsurv2 mode they are
                    ' read-only and hold what the selection loaded from the imported row.
                    .Item("Job ID") = selectedJobID
                    ' A blank company becomes "Not Assigned" in both the box and the saved row.
                    If CompanyTextBox.Text.Trim = "" Then CompanyTextBox.Text = "Not Assigned"
                    .Item("Company") = CompanyTextBox.Text
                    .Item("Location") = LocationTextBox.Text
                    .Item("API JOB #") = API_JOB__TextBox.Text
                    .Item("Rig Name") = Rig_NameTextBox.Text
                    .Item("State/Province") = State_ProvinceTextBox.Text
                    .Item("County/Parish") = County_ParishTextBox.Text
                    .Item("Country") = CountryTextBox.Text
                    .Item("Comment") = CommentTextBox.Text
                    .Item("UNUSEDSTR2") = LEASEWELLTEXTBOX.Text
                End With
                TblJOBTableAdapter.Update(DataSet_Target.tblJOB)

                Dim blnSuccess As Boolean = False
                Dim wsws2 As WorkWS2 = Nothing
                Try
                    wsws2 = New WorkWS2(HawkEyeFilePath, Winsurv2FilePath, selectedJobID, "")
                    ' Reads the Winsurv2 data for the job once the job row is saved in Hawkeye.
                    blnSuccess = wsws2.ReadWS2()
                    Try

                        ' Any exception from the pump read is caught by the inner empty Catch, so
                        ' it neither logs nor stops the import.
                        Dim PumpsData As List(Of CommonHawkeyeClasses.LT_PumpInfo) = mod_Hydraulics.GetPumpsDataFromWinSurv2(selectedJobID)
                        If PumpsData IsNot Nothing AndAlso PumpsData.Count > 0 Then
                        End If

                    Catch ex As Exception

                    End Try
                Catch ex As Exception
                    LogException(ex)
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadWS2")
                Finally
                    wsws2 = Nothing
                End Try
            Else
                ' Hawkeye path: the edited fields are written into the selected row, and the
                ' combo's text becomes the row's Job ID.
                With selectedRow
                    .Item("Job ID") = Job_IDComboBox.Text
                    If CompanyTextBox.Text.Trim = "" Then CompanyTextBox.Text = "Not Assigned"
                    .Item("Company") = CompanyTextBox.Text
                    .Item("Location") = LocationTextBox.Text
                    .Item("API JOB #") = API_JOB__TextBox.Text
                    .Item("Rig Name") = Rig_NameTextBox.Text
                    .Item("State/Province") = State_ProvinceTextBox.Text
                    .Item("County/Parish") = County_ParishTextBox.Text
                    .Item("Country") = CountryTextBox.Text
                    .Item("Comment") = CommentTextBox.Text
                    .Item("UNUSEDSTR2") = LEASEWELLTEXTBOX.Text
                End With
                ' Rows whose ID is a placeholder are never written to the database, and an
                ' unchanged row is not sent to the adapter.
                If Job_IDComboBox.Text <> strNewJobID AndAlso Job_IDComboBox.Text <> strCreateNewJobID Then
                    If selectedRow.RowState <> DataRowState.Unchanged Then
                        TblJOBTableAdapter.Update(selectedRow)
                    End If
                    ' CurrentJobNo and selectedJobID follow the saved ID, so the ws3 update and
                    ' the caller see the job as it now stands.
                    CurrentJobNo = selectedRow("Job ID")
                    selectedJobID = CurrentJobNo
                End If

            End If
            Try

                ' Only the Field viewer pushes tbljob to ws3.
                If intViewer = TypeUsage.Field Then

                    frm3D.ws3.UpdateWS3("tbljob", selectedJobID)
                End If
            Catch ex As Exception
                LogException(ex)
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateWS3")
            End Try

            ' Runs after both save paths.
            SaveJobTablesToRemoteSQLServer()
            blnSaving = False
        End If
        ' Setting DialogResult closes the modal form.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Job_IDComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Job_IDComboBox.SelectedIndexChanged
        If Job_IDComboBox.SelectedIndex >= 0 Then
            selectedJobID = Job_IDComboBox.SelectedValue.ToString
            If selectedJobID <> "System.Data.DataRowView" Then
                ' Choosing the create-new entry refills the list with blnEnterNewJob set, which
                ' adds and selects the strNewJobID row. Exit here so the placeholder row is never
                ' loaded into the fields. The refill itself selects the entry again on the way
                ' (Mono raises this event while the bound table is cleared and refilled): once the
                ' new job is being entered, that is not a new choice.
                If selectedJobID = strCreateNewJobID Then
                    If blnEnterNewJob Then Exit Sub
                    blnEnterNewJob = True
                    FillcmbJobIDsWithHawkeye(ConnectString)
                    Exit Sub
                End If
                ' A real job was chosen: its row becomes selectedRow and its ID becomes
                ' CurrentJobNo even while saving.
                selectedRow = DataSet_Target.tblJOB.FindByJob_ID(selectedJobID)
                CurrentJobNo = selectedJobID
                If Not blnSaving Then
                    With selectedRow
                        Job_IDComboBox.Text = selectedRow("Job ID")
                        ' A DBNull column shows as an empty box.
                        CompanyTextBox.Text = IIf(IsDBNull(.Item("Company")), "", .Item("Company"))
                        LocationTextBox.Text = IIf(IsDBNull(.Item("Location")), "", .Item("Location"))
                        LEASEWELLTEXTBOX.Text = IIf(IsDBNull(.Item("UNUSEDSTR2")), "", .Item("UNUSEDSTR2"))
                        API_JOB__TextBox.Text = IIf(IsDBNull(.Item("API JOB #")), "", .Item("API JOB #"))
                        Rig_NameTextBox.Text = IIf(IsDBNull(.Item("Rig Name")), "", .Item("Rig Name"))
                        State_ProvinceTextBox.Text = IIf(IsDBNull(.Item("State/Province")), "", .Item("State/Province"))
                        County_ParishTextBox.Text = IIf(IsDBNull(.Item("County/Parish")), "", .Item("County/Parish"))
                        CountryTextBox.Text = IIf(IsDBNull(.Item("Country")), "", .Item("Country"))
                        CommentTextBox.Text = IIf(IsDBNull(.Item("Comment")), "", .Item("Comment"))
                        ' The BHA numbers come from Winsurv2 or Hawkeye, matching the source of
                        ' the job list.
                        If chkGetFromWinsurv2.Checked Then
                            listBHANo = GetListBHANo_WithWinserv2(selectedJobID)
                        Else
                            listBHANo = GetListBHANo(selectedJobID)
                        End If
                        Dim empty As Integer = 0
                        cmbBHA.Items.Clear()
                        ' listBHANo is comma-separated. For example, "1,2,5" adds items 1, 2 and
                        ' 5, and the box text becomes 5, the last one. An empty list gives the
                        ' single item 0 and the text "0".
                        If listBHANo.Length > 0 Then
                            Dim aBHA As String() = listBHANo.Split(CChar(","))
                            For i As Integer = 0 To aBHA.GetUpperBound(0)
                                cmbBHA.Items.Add(aBHA(i))
                            Next
                            empty = CInt(aBHA(aBHA.GetUpperBound(0)))
                        Else
                            cmbBHA.Items.Add(0)
                        End If
                        cmbBHA.Text = empty
                    End With
                End If
            End If
        End If
    End Sub

    Private Sub JobInformation_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        Form3D.RenderTV(0, True)
    End Sub

    ''' <summary>
    ''' Switches the job list between the two databases. In Winsurv2 mode the fields are read-only
    ''' and copying out is disabled, because they show imported data. Both directions clear
    ''' blnEnterNewJob, so no new-job row is added to either list.
    ''' </summary>
    Private Sub chkGetFromWinsurv2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGetFromWinsurv2.CheckedChanged

        If blnLoading Then Exit Sub
        If chkGetFromWinsurv2.Checked Then
            blnReadingWinsurv2 = True
            blnEnterNewJob = False
            FillcmbJobIDsWithWinsurv2()
            btnCopyToWinsurv2.Enabled = False
            CompanyTextBox.ReadOnly = True
            LocationTextBox.ReadOnly = True
            LEASEWELLTEXTBOX.ReadOnly = True
            API_JOB__TextBox.ReadOnly = True
            Rig_NameTextBox.ReadOnly = True
            State_ProvinceTextBox.ReadOnly = True
            County_ParishTextBox.ReadOnly = True
            CountryTextBox.ReadOnly = True
            CommentTextBox.ReadOnly = True
        Else
            blnReadingWinsurv2 = False
            blnEnterNewJob = False
            FillcmbJobIDsWithHawkeye(ConnectString)
            btnCopyToWinsurv2.Enabled = True
            CompanyTextBox.ReadOnly = False
            LocationTextBox.ReadOnly = False
            LEASEWELLTEXTBOX.ReadOnly = False
            API_JOB__TextBox.ReadOnly = False
            Rig_NameTextBox.ReadOnly = False
            State_ProvinceTextBox.ReadOnly = False
            County_ParishTextBox.ReadOnly = False
            CountryTextBox.ReadOnly = False
            CommentTextBox.ReadOnly = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the current fields to Winsurv2 over ODBC: it first checks whether the job ID exists,
    ''' asks before overwriting, then runs an INSERT or an UPDATE.
    ''' </summary>
    Private Sub btnCopyToWinsurv2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyToWinsurv2.Click
        Dim strQuery As String
        Dim isOverWrite As Boolean = False
        ' The connection string is connToWS2 followed by the Winsurv2 file path.
        Dim strConnectionString As String = connToWS2 & Winsurv2FilePath
        ' Backquotes delimit the column name with a space in this ODBC query.
        Dim strCommandText As String = "Select * from tbljob where `Job ID` = ?"
        Dim conObject As New OdbcConnection(strConnectionString)
        Dim comObject As New OdbcCommand(strCommandText, conObject)
        ' The job ID is taken from the text in the job combo box.
        comObject.Parameters.AddWithValue("@JobID", Job_IDComboBox.Text)

        Dim readerRow As OdbcDataReader = Nothing
        ' If the connection or read fails, the error is shown and nothing is written.
        Try
            OpenOLEDB_Connection(conObject)
            readerRow = comObject.ExecuteReader()
        Catch ex As Exception
            LogException(ex)
            CloseOLEDB_Connection(conObject)
            MessageBox.Show(ex.Message, strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If readerRow.HasRows Then

            ' The connection is closed before the prompt, so it is not held open while the dialog
            ' waits.
            CloseOLEDB_Connection(conObject)
            Dim result As DialogResult = MessageBox.Show("Winsurv2 database currently has a job which has the same name" & vbCrLf & _
                                                        "with the job you want to export to Winsurv2 database." & vbCrLf & _
                                                        "Do you want to overwrite the current job in Winsurv2 database?", "Copy To Winsurv2 Database", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = Windows.Forms.DialogResult.No Then
                Exit Sub

            Else
                isOverWrite = True
            End If
        Else
            CloseOLEDB_Connection(conObject)
        End If
        strQuery = ""
        If Not isOverWrite Then
            strQuery = "INSERT INTO [tblJOB] ([Job ID], [Company], [Location], [API JOB #], [Rig Name], [State/Province], [County/Parish], [Country], [Comment], [UNUSEDSTR2]) VALUES(?,?,?,?,?,?,?,?,?,?)"
        Else
            strQuery = "UPDATE [tblJOB] SET [Company] = ?" & _
            ",[Location] = ?" & _
            ",[API JOB #] = ?" & _
            ",[Rig Name] = ?" & _
            ",[State/Province] = ?" & _
            ",[County/Parish] = ?" & _
            ",[Country] = ?" & _
            ",[Comment] = ?" & _
            ",[UNUSEDSTR2] = ?" & _
            " WHERE [Job ID] = ?"

        End If
        ' ODBC binds ? markers by position and ignores the parameter names, so the job ID must be
        ' added first for the INSERT and last for the UPDATE to match its place in each statement.
        comObject = New System.Data.Odbc.OdbcCommand(strQuery, conObject)
        If Not isOverWrite Then
            comObject.Parameters.AddWithValue("@JobID", Job_IDComboBox.Text)
        End If
        comObject.Parameters.AddWithValue("@Company", CompanyTextBox.Text)
        comObject.Parameters.AddWithValue("@Location", LocationTextBox.Text)
        comObject.Parameters.AddWithValue("@APIJob", API_JOB__TextBox.Text)
        comObject.Parameters.AddWithValue("@RigName", Rig_NameTextBox.Text)
        comObject.Parameters.AddWithValue("@StateProvince", State_ProvinceTextBox.Text)
        comObject.Parameters.AddWithValue("@CountyParish", County_ParishTextBox.Text)
        comObject.Parameters.AddWithValue("@Country", CountryTextBox.Text)
        comObject.Parameters.AddWithValue("@Comment", CommentTextBox.Text)
        comObject.Parameters.AddWithValue("@LeaseWell", LEASEWELLTEXTBOX.Text)
        If isOverWrite Then
            comObject.Parameters.AddWithValue("@JobID", Job_IDComboBox.Text)
        End If

        Try
            OpenOLEDB_Connection(conObject)
            comObject.ExecuteNonQuery()
            ' The success message follows ExecuteNonQuery whatever number of rows it reports.
            MessageBox.Show("Successfully copied the selected job to Winsurv2 database", strProgramName, MessageBoxButtons.OK)
        Catch ex As Exception
            Dim strMessage As String
            LogException(ex)
            strMessage = ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(If(DebugMode, strMessage, ex.Message), strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            CloseOLEDB_Connection(conObject)
        End Try
    End Sub

    Private Sub CompanyTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompanyTextBox.TextChanged

    End Sub

    ''' <summary>
    ''' One handler serves both logo labels, told apart by Name: Label4 sets the 200 x 200 logo
    ''' (slot 1) and Label5 the 40 pixel logo (slot 2). A chosen path is saved in the settings and
    ''' shown on the label.
    ''' </summary>
    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click, Label5.Click
        Dim btn As Label = CType(sender, Label)
        Select Case btn.Name
            Case Label4.Name
                Dim st As String = Getfilename("200 x 200 pixel logo", "Rtlogo1")
                If st <> "" Then
                    btn.Text = st
                    SaveSetting(FolderRTJob, "RTLogos", "RTlogo1", st)
                End If
                Dim b As Byte()
                b = ReadImageFile(CStr(st))
                If Not b Is Nothing Then
                    ' An upper bound above 0 means at least two bytes were read before the image
                    ' is stored.
                    If b.GetUpperBound(0) > 0 Then
                        SaveImageToSQLServer("File1", "Image1", st, b)
                    End If
                End If
            Case Label5.Name
                Dim st As String = Getfilename("40 pixel logo", "Rtlogo2")
                If st <> "" Then
                    btn.Text = st
                    SaveSetting(FolderRTJob, "RTLogos", "RTlogo2", st)
                End If
                Dim b As Byte()
                b = ReadImageFile(CStr(st))
                If Not b Is Nothing Then
                    If b.GetUpperBound(0) > 0 Then
                        SaveImageToSQLServer("File2", "Image2", st, b)
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns the chosen file path, or "" on Cancel. If an exception occurs, the return value is
    ''' left at Nothing, which VB's &lt;&gt; "" comparison treats like "", so callers take it as no
    ''' choice.
    ''' </summary>
    Function Getfilename(ByVal TItle As String, ByVal LogoType As String) As String
        Dim op As OpenFileDialog = New OpenFileDialog
        Try
            With op
                .InitialDirectory = "c:\Hawkeye\logos"
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .Filter = "Bitmap Files|*.bmp|PNG Files|*.png"
                ' Index 1 selects the Bitmap entry of the filter.
                .FilterIndex = 1
                ' The dialog starts at the last saved logo for this slot, or at ALRORO.bmp in
                ' the application's logos folder.
                .FileName = GetSetting(FolderRTJob, "RTLogos", LogoType, ApplicationPath & "\logos\ALRORO.bmp")
                .ShowHelp = True
                .Multiselect = False
                .CheckFileExists = True
                .CheckPathExists = True
                .DefaultExt = "bmp"
                .Title = TItle
                .ValidateNames = True
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Getfilename = .FileName
                Else
                    Getfilename = ""
                End If
            End With
        Catch ex As Exception
            LogException(ex)
            MsgBox(ex.Message)
        Finally
            ' The dialog is disposed whether or not a file was chosen or an error occurred.
            op.Dispose()
            op = Nothing
        End Try


    End Function
End Class
