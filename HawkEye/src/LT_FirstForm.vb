' Runs the sign-in step: it checks the typed credentials, fills a job combo box, and, when a job
' is viewed, sets up the viewer's current job, connection flags and working file before closing.
' Login handles a few built-in account IDs directly. Any other ID goes through two RTWebForm
' dialogs that pass replies back in the shared outString: the first returns customer and role, the
' second returns the job list. ButtonViewClick reads the chosen job's row from
' LT_Viewer.WellListTable, asks the WITSML server for its version, checks that the SQL Server can
' be reached and reads the job status. Load fills TBoxes before the first Activated event attaches
' the key handlers, and a timer collapses the job checklist once the cursor leaves it.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Net
Public Class LT_FirstForm

    Dim arrLogin(20, 5) As String
    Dim blnLoading As Boolean = True
    Dim HaveValidArray As Boolean = False
    ''' <summary>
    ''' Index into TBoxes of the box that TEXTBOXES_KEYDOWN last focused; it is kept between key
    ''' presses, so each move continues from it rather than from the box that sent the key.
    ''' </summary>
    Dim txtpntr As Integer = 0
    ''' <summary>
    ''' Tab order for TEXTBOXES_KEYDOWN, filled in FirstForm_Load; index 2 is the start-depth box,
    ''' whose selection triggers Login.
    ''' </summary>
    Dim TBoxes() As TextBox
    Dim Buttons() As Button = {btnLogin, btnCancel}
    ''' <summary>
    ''' Activated fires every time the form regains focus, so each handler is removed before it is
    ''' added; this keeps one KeyDown handler per box, and one key press moves focus only once.
    ''' </summary>
    Private Sub LT_FirstForm_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        Dim intCount As Integer = 0

        For intCount = 0 To TBoxes.Count - 1
            RemoveHandler TBoxes(intCount).KeyDown, AddressOf Me.TEXTBOXES_KEYDOWN
            AddHandler TBoxes(intCount).KeyDown, AddressOf Me.TEXTBOXES_KEYDOWN
        Next
        txtID.Focus()
        txtID.SelectAll()
    End Sub
    Private Sub FirstForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            If DebugMode Then
                Me.BackColor = Color.DarkGreen
            End If

            lblMessage.Text = ""
            ' The SQL Server of the user-... sign-ins: the setting the job presets read, by default the address the form holds.
            txtSQLServerAddr.Text = GetSetting(strAppName, "Database", "RTServerAddress", txtSQLServerAddr.Text)
            ' The order matters: TEXTBOXES_KEYDOWN signs in when its pointer lands on index 2, so
            ' tabbing past the password box starts Login.
            TBoxes = {txtID, txtPS, txtStartHD}
            ' The form opens collapsed with the job panel hidden; Login shows the panel only after
            ' a sign-in succeeds.
            OnOffPanel1(False)
            blnLoading = False
            If DebuggingRT Then
                ' In RT debugging the ID that txtID_Validated saved is restored and the password
                ' box is cleared.
                txtID.Text = GetSetting(strAppName, "RT", "LastUser", "HawkeyeRT")
                txtPS.Text = ""
            End If
            chkListJobsLocation = chkListJobs.Location
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Handles Tab or Enter. It scans TBoxes from txtpntr for the next enabled, visible box that is
    ''' not the sender, wrapping at either end, and Shift reverses the direction.
    ''' </summary>
    Public Sub TEXTBOXES_KEYDOWN(ByVal SENDER As Object, ByVal e As KeyEventArgs)
        Dim CurTBox As TextBox = DirectCast(SENDER, TextBox)
        'handle and trap enter or tab push
        If (e.KeyCode = Keys.Tab Or e.KeyCode = Keys.Enter) And Not e.Shift Then
            'if this is last visible set focus to first tbox
            If txtpntr = TBoxes.Count Then
                ' The scan below wraps past the last index, so this reset covers only a pointer
                ' left one past the end.
                txtpntr = 0
            End If
            '                  if pointed to textbox enabled and visible  and not same tbox as curbox then set focus to pointed box
            While Not (TBoxes(txtpntr).Enabled = True And TBoxes(txtpntr).Visible = True And TBoxes(txtpntr).Name <> CurTBox.Name)
                'increment lstcntr
                txtpntr += 1
                '                               if lstcntrer past last tbox then check again from first tbox
                If txtpntr > TBoxes.Count - 1 Then txtpntr = 0

            End While
            ' Example: in the ID box with txtpntr at 0, the scan skips index 0 because it is the
            ' sender and stops at 1, the password box.
            TBoxes(txtpntr).Focus()
            ' Reaching the start-depth box counts as finishing the credentials, so a sign-in runs
            ' automatically.
            If txtpntr = 2 Then
                Login()
            End If
            'push backwards
        ElseIf (e.KeyCode = Keys.Tab Or e.KeyCode = Keys.Enter) And e.Shift Then
            'if this is first visible set focus to last tbox
            If txtpntr = -1 Then txtpntr = TBoxes.Count - 1
            '                  if pointed is enabled and visible  and not same tbox as curbox then set focus to pointed box
            '
            While Not (TBoxes(txtpntr).Enabled = True And TBoxes(txtpntr).Visible = True And TBoxes(txtpntr).Name <> CurTBox.Name)
                txtpntr -= 1
                ' Moving backwards from index 0 wraps to the last box.
                If txtpntr < 0 Then txtpntr = TBoxes.Count - 1
            End While
            TBoxes(txtpntr).Focus()
        End If

    End Sub
    ''' <summary>
    ''' Finds the first demo record whose depth field is greater than the requested start depth and
    ''' stores its index in IndDemoNAV. Nothing happens unless the demo flag is set and the start
    ''' depth differs from -9999.95.
    ''' </summary>
    Public Sub LoadDemoDataNAV()
        If Not RunDemoHawkEyeNAV Then Exit Sub
        If StartHoleDepthDemoNAV = -9999.95 Then Exit Sub
        Try
            Dim Start As Date = Now
            Dim varContents As Object = ReadTextFile(ApplicationPath & "/Demo/DemoWITS0Data.txt")

            If varContents IsNot Nothing Then
                ' The file contents are used as a string array, one record per element.
                ArrDemo = CType(varContents, String())

                Dim UpBound As Integer = ArrDemo.GetUpperBound(0)
                ' Files whose upper bound is below 20, that is with fewer than 21 entries, are
                ' ignored and IndDemoNAV is left unchanged.
                If UpBound < 20 Then Exit Sub
                ' The loop starts at 1, so element 0 is never searched.
                For I = 1 To UpBound
                    If ArrDemo(I) Is Nothing Then
                    ElseIf ArrDemo(I) = "" Then
                    Else
                        ' Only the part before the first pipe is used, split on commas; a record
                        ' needs at least 11 fields, so that field 10 exists.
                        Dim arrSrvryRT() As String = ArrDemo(I).Split("|")
                        If arrSrvryRT(0) Is Nothing Then
                        Else
                            Dim arrVariables() As String = arrSrvryRT(0).Split(",")
                            If arrVariables.GetUpperBound(0) >= 10 Then
                                ' The text field is compared with the number through Visual
                                ' Basic's implicit conversion. Example: with a start depth of
                                ' 1500, a record holding 1500.5 is chosen and one holding 1500 is
                                ' not.
                                If arrVariables(10) > StartHoleDepthDemoNAV Then
                                    IndDemoNAV = I
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    Private Sub btnView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnView.Click
        ButtonViewClick()
    End Sub
    ''' <summary>
    ''' Returns early if no job is selected or the selected uid has no row. Otherwise it probes
    ''' WITSML, checks SQL reachability and job status, fills LT_Viewer's current job and sets
    ''' WorkingRTFile, and closes the form only if the SQL address answered on port 1433.
    ''' </summary>
    Public Sub ButtonViewClick()
        If cmbJobList.SelectedIndex = -1 Then 'If Combo box is not selected
            MessageBox.Show("Please select a job to view.")
            Return
        End If

        Dim wellguid As String = cmbJobList.SelectedValue
        Dim url As String, User As String, PS As String
        ' Rows.Find searches the table's primary key with the combo's value, the well uid; if no
        ' row matches, the method ends and the form stays open.
        Dim rowIndex As DataRow = LT_Viewer.WellListTable.Rows.Find(wellguid)
        If Not rowIndex Is Nothing Then
            url = rowIndex("url")
            User = rowIndex("username")
            PS = rowIndex("password")

        Else
            Exit Sub
        End If

        ' For the local server account no WITSML check runs, so ConnectedToWITSML keeps whatever
        ' value it already had.
        If UseLocalServer_RT Then

        Else
            Dim ws As New WMLS(url, User, PS)
            If ws.Url Is Nothing OrElse ws.Url = "" Then
                LT_Viewer.ConnectedToWITSML = False
            Else
                Dim start As Date = Now
                Dim temstr As String = ""
                Try
                    'get the wmls version from the server.
                    'If there is not any information on the rig some servers will return a soap error.  Check that here
                    If UserID = "local" And UserPS = "local" And wellguid = "bafbb90d-e03b-4378-8100-8a40ebe85156" Then
                        ' The local demo job skips the version call and instead places the demo
                        ' data at the requested start depth.
                        temstr = ""
                        LoadDemoDataNAV()
                    Else

                        If UserID.StartsWith("user-") Then
                            ' For the user- accounts the version call is skipped and temstr stays
                            ' empty.
                            temstr = ""
                        Else
                            temstr = ws.WMLS_GetVersion
                        End If
                    End If
                Catch ex As WebException
                    LogException(ex, "", "")
                    ' A 401 reply gets a message to the user; other web errors are only logged.
                    If ex.Message.Contains("HTTP status 401") Then
                        MessageBox.Show("The credentials to access to WITSML Server are invalid, please check that information with your WITSML Provider.", "Unauthorized Access")
                    ElseIf ex.Message.Contains("HTTP status 404") Then
                    End If
                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.Source & vbCrLf & vbCrLf & ex.StackTrace)
                Finally
                    LT_Viewer.MyMAC = GetMacAddress()
                    ' This runs after success or failure. A non-empty version other than -1002
                    ' counts as connected, so the demo and user- paths, which leave temstr empty,
                    ' end up with ConnectedToWITSML set to False.
                    If temstr <> "" AndAlso temstr <> "-1002" Then
                        LT_Viewer.ConnectedToWITSML = True
                    Else
                        LT_Viewer.ConnectedToWITSML = False
                    End If

                End Try
            End If
        End If
        ' url, User and PS come from the selected row even when local server mode skipped the
        ' WITSML probe.
        With LT_Viewer.frm3D
            .frmURL = url
            .frmUsername = User
            .frmPassword = PS
            LT_Viewer.curJob.Initialize()
            LT_Viewer.curJob.welluid = wellguid  'Gets Wellguid from the combobox
            LT_Viewer.curJob.wellname = cmbJobList.Text
            LT_Viewer.curJob.wellname = LT_Viewer.curJob.wellname.Trim

            ' The customer values from sign-in are copied first; some well uids below replace them
            ' both globally and on the current job.
            LT_Viewer.curJob.pdtCustomerName = RT_CustomerName
            LT_Viewer.curJob.pdtCustomerID = RT_CustomerID

            ' The other cases set second well, wellbore, trajectory and log identifiers on
            ' LT_Viewer. Two cases do not set SecondTrajuid, so it keeps any earlier value.
            Select Case LT_Viewer.curJob.welluid
                Case "PRIRIREX-Test1", "PRIRIREX-Test2", "PRIRIREX-Test3"

                    RT_CustomerName = "BRATAFEN"
                    RT_CustomerID = 1

                    LT_Viewer.curJob.pdtCustomerName = RT_CustomerName
                    LT_Viewer.curJob.pdtCustomerID = RT_CustomerID
                Case "bafbb90d-e03b-4378-8100-8a40ebe85156"
                    RT_CustomerName = "BRATAFEN"
                    RT_CustomerID = 1

                    LT_Viewer.curJob.pdtCustomerName = RT_CustomerName
                    LT_Viewer.curJob.pdtCustomerID = RT_CustomerID
                Case "645a44e7-e4ac-4a23-91e2-1f98e462ea05"
                    LT_Viewer.SecondWelluid = "W-7334077"
                    LT_Viewer.SecondWellboreuid = "B-7334077"
                    LT_Viewer.SecondTrajuid = "T-7371205-1"
                    LT_Viewer.SecondLoguid = "L-7371205-MD"

                Case "0fd92ca4-9dd6-452b-9861-ab32a2438105"
                    LT_Viewer.SecondWelluid = "W-7334078"
                    LT_Viewer.SecondWellboreuid = "B-7334078"
                    LT_Viewer.SecondTrajuid = "T-7434431-1"
                    LT_Viewer.SecondLoguid = "L-7434431-MD"
                Case "1859e397-f97d-4449-a26a-0b7e008ef3a3"
                    LT_Viewer.SecondWelluid = "W-7334077"
                    LT_Viewer.SecondWellboreuid = "B-7334077"
                    LT_Viewer.SecondLoguid = "L-7371205-MD"
                Case "6663d805-b8b3-43a5-a00d-04a514ef0be9"
                    LT_Viewer.SecondWelluid = "W-7564950"
                    LT_Viewer.SecondWellboreuid = "B-7564950"
                    LT_Viewer.SecondLoguid = "L-7568904-MD"

                Case "448f4714-bb45-473e-82a1-dca5b9a086d8"
                    LT_Viewer.SecondWelluid = "W-7724418"
                    LT_Viewer.SecondWellboreuid = "B-7724418"
                    LT_Viewer.SecondTrajuid = "T-7818752-1"
                    LT_Viewer.SecondLoguid = "L-7794039-MD"

            End Select

            'here we test the rigs and suitecase availability
            Dim Address As String = ""

            Dim r As DataRow = rowIndex
            Address = r("Address")
            Dim blnResult As Boolean = GiveMsg.CalculateWeight(r("Address"), r("SQLUS"), r("SQLPS"), r("DatabaseID"))

            'Check to see if we can connect to SQL Server
            If Not TestForServer(r("Address"), 1433) Then
                ' Port 1433 is SQL Server's default port. If the row's address does not answer
                ' there, the method exits before closing and the user stays on this form.
                MessageBox.Show("Failed to connect to SQL Server, please check your network connection.")
                Exit Sub
            End If
            r = Nothing
            ' The connection uses RTConnect, while the row's address is used only for the
            ' reachability test and the error text.
            Dim SqlConnect As New SqlConnection(RTConnect)
            Try
                Dim setstring As String = "SELECT * FROM UniqueJob WHERE Company = @Company AND JOB = @Job"

                If OpenSQL_Connection(SqlConnect) Then
                    LT_Viewer.ConnectedToSQL = True
                Else
                    LT_Viewer.ConnectedToSQL = False
                End If

                If Not LT_Viewer.ConnectedToSQL Then
                    ' If the first open fails, one more attempt is made before the job is treated
                    ' as having no SQL connection.
                    If OpenSQL_Connection(SqlConnect) Then
                        LT_Viewer.ConnectedToSQL = True

                    Else
                        LT_Viewer.ConnectedToSQL = False

                    End If
                End If

                If LT_Viewer.ConnectedToSQL Then
                    Dim sqlComm As New SqlCommand(setstring, SqlConnect)
                    ' Company is passed as the customer id in string form, and a null well uid
                    ' becomes an empty string.
                    sqlComm.Parameters.AddWithValue("@Company", CStr(LT_Viewer.curJob.pdtCustomerID))
                    sqlComm.Parameters.AddWithValue("@Job", If(LT_Viewer.curJob.welluid, ""))

                    Dim sqlRead As SqlDataReader = sqlComm.ExecuteReader
                    If sqlRead.HasRows Then
                        sqlRead.Read()
                        ' JobStatus is read only when the reader has more than three columns. A
                        ' Completed job sets ConnectedToWITSML to False even if the version probe
                        ' succeeded.
                        If sqlRead.FieldCount > 3 Then
                            If Not IsDBNull(sqlRead("JobStatus")) Then
                                LT_Viewer.JobStatus = sqlRead("JobStatus")
                                If LT_Viewer.JobStatus = "Completed" Then
                                    LT_Viewer.ConnectedToWITSML = False
                                End If
                            End If
                        End If
                    End If

                End If
            Catch ex As Exception
                LogException(ex, "", "")
                MessageBox.Show("Failed to connect to SQL Server at address: " & Address & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Failed To Connect To SQL Server")
                CloseSQL_Connection(SqlConnect)
                LT_Viewer.ConnectedToSQL = False
            Finally
                CloseSQL_Connection(SqlConnect)
            End Try

            ' Local server mode always uses one fixed database file name. Otherwise the file is
            ' named after the well uid, for example uid.hawkeye.mdf in the application folder.
            If UseLocalServer_RT Then
                'hawkeye is set up to run off a standard database.
                WorkingRTFile = My.Application.Info.DirectoryPath & "\" & "2b7aede5-4ee5-48a4-bbeb-f44daa00e4bb" & ".hawkeye.mdf"
            Else
                WorkingRTFile = My.Application.Info.DirectoryPath & "\" & LT_Viewer.curJob.welluid & ".hawkeye.mdf"
            End If

        End With
        ' The form is closed only here, after every check above has passed.
        Me.Close()

    End Sub

    ''' <summary>
    ''' End stops the whole application, not just this form.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        End
    End Sub

    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        lblMessage.Text = ""
        Login()
    End Sub

    ''' <summary>
    ''' Resolves the typed ID and password into a role, update flags and a job list. Built-in IDs
    ''' are handled first and exit early; other IDs go through two RTWebForm dialogs, and each
    ''' failure path shows a message and collapses the panel.
    ''' </summary>
    Public Sub Login()
        Dim outstr As String = ""
        Dim blnDebugTemp As Boolean = False
        Try
            ' The combo is unbound and emptied first, so a failed sign-in leaves no jobs from an
            ' earlier one.
            cmbJobList.DataSource = Nothing
            cmbJobList.Items.Clear()

            If txtID.Text = "" Then
                OnOffPanel1(False)
                lblMessage.Text = "Please enter a valid username."
                Exit Sub
            End If

            If txtPS.Text = "" Then
                OnOffPanel1(False)
                lblMessage.Text = "Please enter a valid password."
                Exit Sub
            End If

            UserID = txtID.Text.Trim
            UserPS = txtPS.Text.Trim
            MachineName = InsertDelimeter(My.Computer.Name)

            If UserID = "localserver" And UserPS = "localserver" Then
                ' The localserver account works only when the static data folder exists on
                ' DriveName.
                Dim LocalServerDirectory As String = DriveName & "HawkEye\StaticData"

                If Directory.Exists(LocalServerDirectory) Then
                    LT_Viewer.FillWellList("DemoJob", "")
                    cmbJobList.DataSource = LT_Viewer.WellListTable
                    cmbJobList.DisplayMember = "wellname"
                    cmbJobList.ValueMember = "welluid"

                    UseLocalServer_RT = True
                    lblMessage.Text = ""
                    OnOffPanel1(True)
                    Exit Sub

                Else
                    UseLocalServer_RT = False
                    ' Without that folder, the message is set and execution carries on past the If
                    ' chain into the web sign-in below.
                    lblMessage.Text = "Invalid username or password."
                    OnOffPanel1(False)
                End If
            ElseIf UserID = "local" And UserPS = "local" Then
                If chkRunDemo.Checked Then
                    RunDemoHawkEyeNAV = True

                    ' IsNumeric guards the implicit conversion of the typed start depth.
                    If IsNumeric(txtStartHD.Text) Then
                        StartHoleDepthDemoNAV = txtStartHD.Text
                    Else
                        OnOffPanel1(False)
                        lblMessage.Text = "Please enter a valid start hole depth for Demo job."
                        Exit Sub
                    End If
                Else
                    RunDemoHawkEyeNAV = False
                End If

                LT_Viewer.FillWellList("RTLocalDB", "")
                cmbJobList.DataSource = LT_Viewer.WellListTable
                cmbJobList.DisplayMember = "wellname"
                cmbJobList.ValueMember = "welluid"
                lblMessage.Text = ""
                ' The local account always gets admin rights, with both interfaces updated.
                RT_UserRole = "Admin"
                User.Role = UserRightsEnum.Admin
                UpdateDDInterface = True
                UpdateDrillerInterface = True
                OnOffPanel1(True)
                Exit Sub

            ElseIf UserID = "user-admin" OrElse UserID = "user-dd" OrElse UserID = "user-driller" OrElse UserID = "user-both" Then

                RunDemoHawkEyeNAV = False
                ' The user- accounts need the SQL Server address that pnlSQLAddress shows for
                ' these IDs.
                If txtSQLServerAddr.Text = "" Then
                    lblMessage.Text = "Please enter IP address of SQL Server."
                    Exit Sub
                End If
                ' The well list is filled from a fixed job key together with the typed SQL
                ' address.
                LT_Viewer.FillWellList("PRIRIREX-Test1", txtSQLServerAddr.Text)
                cmbJobList.DataSource = LT_Viewer.WellListTable
                cmbJobList.DisplayMember = "wellname"
                cmbJobList.ValueMember = "welluid"

                lblMessage.Text = ""

                ' Each user- ID maps to one role; the DD and Driller roles each turn off the other
                ' interface's updates.
                Select Case UserID
                    Case "user-admin"
                        RT_UserRole = "Admin"
                        User.Role = UserRightsEnum.Admin
                        UpdateDDInterface = True
                        UpdateDrillerInterface = True
                    Case "user-both"
                        RT_UserRole = "DD&Driller"
                        User.Role = UserRightsEnum.DD_Driller
                        UpdateDDInterface = True
                        UpdateDrillerInterface = True
                    Case "user-dd"
                        User.Role = UserRightsEnum.DD
                        RT_UserRole = "DD"
                        UpdateDDInterface = True
                        UpdateDrillerInterface = False

                    Case "user-driller"
                        RT_UserRole = "Driller"
                        User.Role = UserRightsEnum.Driller
                        UpdateDDInterface = False
                        UpdateDrillerInterface = True
                End Select

                OnOffPanel1(True)
                Exit Sub

            End If

            ' outString is shared with RTWebForm: it is cleared here, filled by the dialog with
            ' intCode 3 and read after the dialog closes.
            outString = ""

            Dim UF As New RTWebForm
            UF.intCode = 3
            If blnDebugTemp Then outstr += "Before intCode = 3" & vbCrLf
            UF.ShowDialog()
            If blnDebugTemp Then outstr += "After ShowDialog  intCode = 3" & vbCrLf
            UF.WebBrowser1.Refresh()
            If blnDebugTemp Then outstr += "After Refresh  intCode = 3" & vbCrLf
            UF.Dispose()
            If outString.Trim <> "" Then
                lblMessage.Text = ""
                ' Fields are split on the delimiter `~!}. Field 0 is the customer id, field 1 the
                ' trimmed customer name and field 3 the role. A reply with fewer than four fields
                ' falls back to the Viewer role.
                Dim arrSplit() As String = Split(outString, "`~!}")

                'pull in the rth user and customer info
                If arrSplit.GetUpperBound(0) >= 1 Then
                    RT_CustomerID = arrSplit(0)
                    RT_CustomerName = arrSplit(1).Trim
                End If

                If arrSplit.GetUpperBound(0) >= 3 Then
                    ' A role value that matches no case below still sets User.Role but leaves
                    ' RT_UserRole and the update flags unchanged.
                    User.Role = arrSplit(3)
                    Select Case User.Role
                        Case UserRightsEnum.Admin
                            RT_UserRole = "Admin"
                            UpdateDDInterface = True
                            UpdateDrillerInterface = True
                        Case UserRightsEnum.WellPlanner
                            RT_UserRole = "Well Planner"
                            UpdateDDInterface = False
                            UpdateDrillerInterface = False
                        Case UserRightsEnum.DD
                            RT_UserRole = "DD"
                            UpdateDDInterface = True
                            UpdateDrillerInterface = False
                        Case UserRightsEnum.Driller
                            RT_UserRole = "Driller"
                            UpdateDDInterface = False
                            UpdateDrillerInterface = True
                        Case UserRightsEnum.Viewer
                            RT_UserRole = "Viewer"
                            UpdateDDInterface = False
                            UpdateDrillerInterface = False
                        Case UserRightsEnum.DD_Driller
                            RT_UserRole = "DD&Driller"
                            UpdateDDInterface = True
                            UpdateDrillerInterface = True

                    End Select
                Else
                    User.Role = UserRightsEnum.Viewer
                    UpdateDDInterface = False
                    UpdateDrillerInterface = False
                End If

                Dim UF2 As New RTWebForm
                UF2.Timer1.Interval = 10
                ' The second dialog, intCode 4, replaces outString with the job list that
                ' FillWellList reads; an empty reply means no jobs are assigned.
                UF2.intCode = 4
                If blnDebugTemp Then outstr += "Before intCode = 4" & vbCrLf
                UF2.ShowDialog()
                If blnDebugTemp Then outstr += "After ShowDialog  intCode = 4" & vbCrLf
                UF2.Dispose()
                If outString.Trim <> "" Then

                    OnOffPanel1(True)
                    LT_Viewer.FillWellList(outString, "")

                    cmbJobList.DataSource = LT_Viewer.WellListTable
                    cmbJobList.DisplayMember = "wellname"
                    cmbJobList.ValueMember = "welluid"

                Else
                    lblMessage.Text = "No jobs have been assigned for this user name."
                    OnOffPanel1(False)
                    Exit Sub

                End If

            Else
                ' An empty reply from the first dialog is treated as rejected credentials.
                lblMessage.Text = "Invalid username or password."
                OnOffPanel1(False)

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Sign in")
        Finally
            ' The trace of dialog steps is shown only when blnDebugTemp is set.
            If blnDebugTemp Then
                MessageBox.Show(outstr)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Showing the job panel grows the form to 50 pixels below the panel; hiding it sets the form
    ''' to a fixed height of 180.
    ''' </summary>
    Private Sub OnOffPanel1(ByVal blnValue As Boolean)
        If blnValue Then
            Panel1.Visible = True
            Me.Height = Panel1.Bottom + 50
        Else
            Panel1.Visible = False
            Me.Height = 180
        End If
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs)
        lblMessage.Text = ""
        txtID.Text = ""
        txtPS.Text = ""
    End Sub

    ''' <summary>
    ''' Shared by both boxes. It shows the demo panel only for the exact ID local and the SQL
    ''' address panel for IDs starting with user-, matching the branches in Login.
    ''' </summary>
    Private Sub txtPS_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtID.GotFocus, txtPS.GotFocus
        Dim txt As TextBox = sender
        If txtID.Text = "local" Then
            pnlRunDemoNAV.Visible = True
        Else
            pnlRunDemoNAV.Visible = False
        End If

        If txtID.Text.StartsWith("user-") Then
            pnlSQLAddress.Visible = True
        Else
            pnlSQLAddress.Visible = False
        End If

        txt.SelectAll()
    End Sub

    Private Sub txtID_TextChanged(sender As Object, e As EventArgs) Handles txtID.TextChanged
        Dim txt As TextBox = sender
        ' Any edit to the ID hides the job list, so jobs from the last sign-in are not shown next
        ' to a different ID.
        Panel1.Visible = False
    End Sub

    Private Sub txtID_Validated(sender As Object, e As EventArgs) Handles txtID.Validated
        ' The saved ID is what FirstForm_Load restores in RT debugging.
        SaveSetting(strAppName, "RT", "LastUser", txtID.Text)
    End Sub

    Private Sub txtID_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtID.Validating
        Dim txt As TextBox = sender

        If txt.Text = "" Then
            ' Cancelling validation keeps focus in the ID box while it is empty.
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Trimmed password as it was when the password box last lost focus; Login runs again only when
    ''' the password has changed and is not empty.
    ''' </summary>
    Private PreviousPS As String = ""
    Private Sub txtPS_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtID.LostFocus, txtPS.LostFocus
        Dim txt As TextBox = sender
        Select Case txt.Name
            Case txtPS.Name 'if we leave the txtPS we try to login
                Try
                    If PreviousPS <> txtPS.Text.Trim AndAlso txtPS.Text.Trim <> "" Then
                        Login()
                    End If
                    ' The job list is focused and dropped open even when Login did not run.
                    cmbJobList.Focus()
                    cmbJobList.DropDownStyle = ComboBoxStyle.DropDownList
                    cmbJobList.DroppedDown = True
                Catch ex As Exception
                    LogException(ex, "", "")
                Finally
                    PreviousPS = txtPS.Text.Trim
                End Try

            Case txtID.Name
                Select Case txtID.Text.Trim.ToLower
                    Case "john.doe"
                        txtPS.Text = "PLACEHOLDER_PASSWORD_1"
                    Case "jane.roe"
                        txtPS.Text = "PLACEHOLDER_PASSWORD_2"
                    Case Else
                        ' For other IDs, an empty password box is filled with the ID text.
                        If txtPS.Text = "" Then txtPS.Text = txtID.Text
                End Select
                txtPS.SelectAll()
        End Select
    End Sub
    Private Sub cmbJobList_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbJobList.KeyDown
        Dim cmb As ComboBox = sender
        If e.KeyCode = Keys.Enter Then
            ' Enter in the job list works like the View button.
            ButtonViewClick()
        End If
    End Sub
    Dim chkListJobsLocation As Point
    Dim blnExtend As Boolean = False
    ''' <summary>
    ''' Expanded height of the job checklist; DealWithCheckListBox collapses it to 26.
    ''' </summary>
    Dim chkListJobsHeight As Integer = 260
    Private Sub chkListJobs_MouseEnter(ByVal sender As Object, e As EventArgs) Handles chkListJobs.MouseEnter
        blnExtend = True
        ' The height is set through late binding on the sender.
        sender.height = chkListJobsHeight
    End Sub

    Private Sub chkListJobs_MouseHover(ByVal sender As Object, e As EventArgs) Handles chkListJobs.MouseHover
        blnExtend = True

    End Sub

    Private Sub chkListJobs_MouseLeave(ByVal sender As Object, e As EventArgs) Handles chkListJobs.MouseLeave
        blnExtend = False
        ' Leaving does not collapse the list at once; the timer checks the cursor on each tick.
        Timer1.Enabled = True
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        DealWithCheckListBox(chkListJobs, Timer1)
    End Sub

    ''' <summary>
    ''' While blnExtend is set, each tick keeps the list at the expanded height. Otherwise it
    ''' converts the control's corners to screen points and, once the cursor is not strictly inside
    ''' them, collapses the list to 26 and stops the timer. A cursor exactly on an edge counts as
    ''' outside.
    ''' </summary>
    Public Sub DealWithCheckListBox(ByVal curChlb As CheckedListBox, ByVal Timer1 As Timer)
        If blnExtend Then
            curChlb.Height = chkListJobsHeight
        Else
            Dim ptTopLeft As New Point(0, 0)
            Dim ptBottomRight As New Point(curChlb.Width, curChlb.Height)
            Dim PointTL As Point = curChlb.PointToScreen(ptTopLeft)
            Dim PointBR As Point = curChlb.PointToScreen(ptBottomRight)

            If (Cursor.Position.X > PointTL.X AndAlso Cursor.Position.Y > PointTL.Y) _
            And (Cursor.Position.X < PointBR.X AndAlso Cursor.Position.Y < PointBR.Y) Then
            Else
                curChlb.Height = 26
                Timer1.Stop()
                Timer1.Enabled = False
            End If

        End If
    End Sub
    Private Sub LT_FirstForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' The timer is stopped and released so no tick runs after the form closes.
        Timer1.Enabled = False
        Timer1.Dispose()
        Timer1 = Nothing
    End Sub

    Private Sub cmbJobList_SelectedIndexChanged(ByVal sender As Object, e As EventArgs) Handles cmbJobList.SelectedIndexChanged
    End Sub
End Class
