Option Explicit On
Imports System
Imports System.IO
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Threading.Thread
Imports System.Windows.Forms.DataVisualization.Charting
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Security.Cryptography
Imports System.Web
Imports Ab3d.Utilities
Imports System.Runtime.Serialization.Formatters.Binary
Imports NAVmanager

Partial Module LT_Viewer

    ''' <summary>
    ''' Creates a well on the server given by Url, username and PS. Only uid and name are filled in.
    ''' Any exception is logged and reported as False rather than thrown.
    ''' </summary>
    Public Function AddWellToServer(welluid As String, wellname As String, Url As String, username As String, PS As String) As Boolean
        Try
            Dim wmlsClient As New WMLS(Url, username, PS)
            ' WITSML stores take a plural container element, so the single well is wrapped in an
            ' obj_wells whose well array has exactly one entry.
            Dim wells As New WITSML_1_3_1_1.obj_wells()
            Dim wellArray(0) As WITSML_1_3_1_1.obj_well
            wellArray(0) = New WITSML_1_3_1_1.obj_well()
            Dim xmlIn, suppMsgOut As String
            Dim result As Short
            With wellArray(0)
                .uid = welluid
                .name = wellname
            End With
            wells.well = wellArray
            xmlIn = Program.SerializeObject(wells, GetType(WITSML_1_3_1_1.obj_wells))
            suppMsgOut = ""
            ' A return value of 1 is the WITSML success code. Any other code, including warnings,
            ' counts as failure, and suppMsgOut is not inspected.
            result = wmlsClient.WMLS_AddToStore("Well", xmlIn, "", "", suppMsgOut)
            If result = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            ' The message box only appears in debug mode, so normal users see only the False
            ' result.
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in AddWellToServer")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as the overload above, but it always targets CurrentServer's URL and credentials.
    ''' </summary>
    Public Function AddWellToServer(welluid As String, wellname As String) As Boolean
        Try
            Dim wmlsClient As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
            Dim wells As New WITSML_1_3_1_1.obj_wells()
            Dim wellArray(0) As WITSML_1_3_1_1.obj_well
            wellArray(0) = New WITSML_1_3_1_1.obj_well()
            Dim xmlIn, suppMsgOut As String
            Dim result As Short
            With wellArray(0)
                .uid = welluid
                .name = wellname
            End With
            wells.well = wellArray
            xmlIn = Program.SerializeObject(wells, GetType(WITSML_1_3_1_1.obj_wells))
            suppMsgOut = ""
            result = wmlsClient.WMLS_AddToStore("Well", xmlIn, "", "", suppMsgOut)
            If result = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in AddWellToServer")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the wellbore under curJob.welluid, not under any well passed by the caller. Exactly
    ''' one match means it exists. Zero matches, several matches, a Nothing result or an exception
    ''' all give False.
    ''' </summary>
    Public Function CheckWellboreExist(wellboreuid As String) As Boolean
        Try
            Dim wellbores As WITSML_1_3_1_1.obj_wellbores = CType(GetDataFromServer(curJob.welluid, wellboreuid, "", "", "wellbores", ""), WITSML_1_3_1_1.obj_wellbores)
            If wellbores IsNot Nothing AndAlso wellbores.wellbore IsNot Nothing AndAlso wellbores.wellbore.Count() = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a wellbore under a well. When the current job's wellbore already exists on the
    ''' current server, it returns True without adding anything.
    ''' </summary>
    Public Function AddWellboreToServer(welluid As String, wellname As String, wellboreuid As String, wellborename As String, Optional strURL As String = "", Optional strUsername As String = "", Optional strPS As String = "") As Boolean
        Try
            ' If any one of the three connection values is empty, all three are replaced from
            ' CurrentServer. A caller cannot mix its own URL with the current server's password.
            If strURL = "" OrElse strUsername = "" OrElse strPS = "" Then
                strURL = CurrentServer.URL
                strUsername = CurrentServer.Username
                strPS = CurrentServer.Password
            End If
            Dim wmlsClient As New WMLS(strURL, strUsername, strPS)
            ' CheckWellboreExist always queries curJob.welluid, so the short-circuit only calls it
            ' when the target well is the current job's well on the current server URL and user.
            ' In every other case the add is attempted directly, and the password is not compared.
            Dim exists As Boolean = welluid = curJob.welluid AndAlso strURL = CurrentServer.URL AndAlso strUsername = CurrentServer.Username AndAlso CheckWellboreExist(wellboreuid)
            If exists Then
                Return True
            End If
            Dim wellbores As New WITSML_1_3_1_1.obj_wellbores()
            Dim wellboreArray(0) As WITSML_1_3_1_1.obj_wellbore
            wellboreArray(0) = New WITSML_1_3_1_1.obj_wellbore()
            Dim xmlIn, suppMsgOut As String
            Dim result As Short
            ' The wellbore record carries its parent well's uid and name as well as its own, so
            ' the server can attach it to that well.
            With wellboreArray(0)
                .uidWell = welluid
                .nameWell = wellname
                .uid = wellboreuid
                .name = wellborename
            End With
            wellbores.wellbore = wellboreArray
            xmlIn = Program.SerializeObject(wellbores, GetType(WITSML_1_3_1_1.obj_wellbores))
            suppMsgOut = ""
            result = wmlsClient.WMLS_AddToStore("wellbore", xmlIn, "", "", suppMsgOut)
            If result = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in AddWellboreToServer")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates an empty trajectory under an existing well and wellbore. Connection handling matches
    ''' AddWellboreToServer, but no existence check is made first, so a duplicate uid is reported by
    ''' the server as a non-1 result.
    ''' </summary>
    Public Function AddTrajectoryToServer(welluid As String, wellname As String, wellboreuid As String, wellborename As String, trajuid As String, trajName As String, Optional strURL As String = "", Optional strUsername As String = "", Optional strPS As String = "") As Boolean
        Try
            If strURL = "" OrElse strUsername = "" OrElse strPS = "" Then
                strURL = CurrentServer.URL
                strUsername = CurrentServer.Username
                strPS = CurrentServer.Password
            End If
            Dim wmlsClient As New WMLS(strURL, strUsername, strPS)
            Dim trajectories As New WITSML_1_3_1_1.obj_trajectorys()
            Dim trajArray(0) As WITSML_1_3_1_1.obj_trajectory
            trajArray(0) = New WITSML_1_3_1_1.obj_trajectory()
            Dim xmlIn, suppMsgOut As String
            Dim result As Short
            With trajArray(0)
                .uidWell = welluid
                .nameWell = wellname
                .uidWellbore = wellboreuid
                .nameWellbore = wellborename
                .uid = trajuid
                .name = trajName
                ' The trajectory is marked with itemState actual in its commonData. This is the
                ' only non-identity field set on any object this file creates.
                Dim trajCommonData As New WITSML_1_3_1_1.cs_commonData()
                trajCommonData.itemState = WITSML_1_3_1_1.ItemState.actual
                .commonData = trajCommonData
            End With
            trajectories.trajectory = trajArray
            xmlIn = Program.SerializeObject(trajectories, GetType(WITSML_1_3_1_1.obj_trajectorys))
            suppMsgOut = ""
            result = wmlsClient.WMLS_AddToStore("trajectory", xmlIn, "", "", suppMsgOut)
            If result = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the user whether to create the missing current well on the server. When not connected
    ''' to WITSML it returns False without prompting.
    ''' </summary>
    Public Function ProcessNoWellData() As Boolean
        If Not ConnectedToWITSML Then
            Return False
        Else
            Dim wellName As String = curJob.wellname
            Dim answer As DialogResult
            Dim msg As String = "The well """ & wellName & """ does not exist on the WITSML server." & vbCrLf & "Do you want to initialize this well on the WITSML server?"
            answer = MessageBox.Show(msg, "No Well Data", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If answer = DialogResult.Yes Then
                ' The well must be added before the wellbore, because the wellbore call references
                ' curJob.welluid as its parent.
                Dim success As Boolean = AddWellToServer(curJob.welluid, wellName)
                If success Then
                    ' The empty connection strings make AddWellboreToServer fall back to
                    ' CurrentServer. The wellbore uses the default wellbore uid and name.
                    success = AddWellboreToServer(curJob.welluid, wellName, DefaultWellboreUid, DefaultWellboreName, "", "", "")
                    If success Then
                        Return True
                    Else
                        MessageBox.Show("Failed to initialize a wellbore on the server." & vbCrLf & "Please check this issue with your server's administator.", "Failed To Add New Wellbore", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Return False
                    End If
                Else
                    MessageBox.Show("Failed to initialize the well """ & wellName & """ on the server." & vbCrLf & "Please check this issue with your server's administator.", "Failed To Add New Well", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Prepares the local HawkEye database file for use and points the SQL connection string at the
    ''' resulting .mdf. Constraint checks on the target dataset are switched off before any data is
    ''' loaded.
    ''' </summary>
    Public Sub CheckAndConvertDB()
        Try
            frm3D.DataSet_Target.EnforceConstraints = False
            Dim mdfPath As String
            ' Clearing the file attributes, for example read-only, is best effort. A failure is
            ' logged but does not stop the attach and convert steps.
            Try
                File.SetAttributes(GeneralModule.HawkEyeFilePath, FileAttributes.Normal)
            Catch attrEx As Exception
                GeneralModule.LogException(attrEx, "", "")
            End Try
            GeneralModule.DetachDatabase(GeneralModule.HawkEyeFilePath)
            ' A .hawkeye file is converted into a companion .mdf once. Later runs find the
            ' existing .mdf and skip the copy.
            If GeneralModule.HawkEyeFilePath.ToLower().EndsWith(".hawkeye") Then
                If Not File.Exists(GeneralModule.HawkEyeFilePath & ".mdf") Then frm3D.CopyDataToSQLServerLocalDB()
            End If
            ' Normalizes the path to end in .mdf. For example, "job.hawkeye" becomes
            ' "job.hawkeye.mdf", and "job.mdf" becomes "job" and then "job.mdf" again.
            mdfPath = GeneralModule.HawkEyeFilePath.Replace(".mdf", "") & ".mdf"
            If Not File.Exists(mdfPath) Then
                ' If no database file can be found, the message is shown and End terminates the
                ' whole application.
                MessageBox.Show("HawkEye could not locate the file: " & GeneralModule.HawkEyeFilePath & " in your system.")
                End
            End If
            ' The module-wide path is updated to the .mdf form, so later code and the connection
            ' string below both use the attached file.
            If Not GeneralModule.HawkEyeFilePath.EndsWith(".mdf") Then
                GeneralModule.HawkEyeFilePath &= ".mdf"
            End If
            GeneralModule.ConnectString = GeneralModule.strSQLLocalDB & GeneralModule.HawkEyeFilePath
            frm3D.SetConnectString(GeneralModule.ConnectString)
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the UniqueJob row for the customer and well uid, or creates it, and stores its ID in
    ''' curJob.pdtID, and the row's Job (the well uid) in curJob.JobNo, the job of the work curve. In the NAV
    ''' viewer it also fills in missing job, rig, client and middle-company names and writes them back.
    ''' </summary>
    Public Sub GetPdtUid()
        ' The connection is opened and closed through the GeneralModule helpers. The Finally block
        ' closes it on every path.
        Dim conn As New SqlConnection(GeneralModule.RTConnect)
        ' JobNo is set before the query, so it holds the well uid even if the database lookup
        ' fails.
        curJob.JobNo = curJob.welluid
        Try
            Dim sql As String = "SELECT * FROM UniqueJob WHERE Company = @Company AND JOB = @Job"
            GeneralModule.OpenSQL_Connection(conn)
            Dim cmd As New SqlCommand(sql, conn)
            ' The If(x, "") forms turn a Nothing value into an empty parameter, so the query still
            ' runs and matches empty keys instead of failing.
            cmd.Parameters.AddWithValue("@Company", If(CStr(curJob.pdtCustomerID), ""))
            cmd.Parameters.AddWithValue("@Job", If(curJob.welluid, ""))
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            Dim noJobName As Boolean = False
            Dim noClientName As Boolean = False
            Dim noRigName As Boolean = False
            Dim noMiddleCompany As Boolean = False
            Dim updateFields As String = ""
            Dim needUpdate As Boolean = False
            If reader.HasRows Then
                reader.Read()
                Dim idValue As Object = reader("ID")
                ' A DBNull ID is not Nothing, so it takes this branch. Its ToString yields an
                ' empty string.
                If idValue IsNot Nothing Then
                    curJob.pdtID = idValue.ToString()
                Else
                    curJob.pdtID = ""
                End If
                ' Outside the NAV viewer only the ID is read. The name fields and the back-fill
                ' update are skipped.
                If GeneralModule.intViewer = TypeUsage.NAV Then
                    If Not IsDBNull(reader("ClientName")) Then curJob.ClientName = CStr(reader("ClientName"))
                    If curJob.ClientName = "" Then noClientName = True
                    If Not IsDBNull(reader("AFE")) Then curJob.AFE = CStr(reader("AFE"))
                    If Not IsDBNull(reader("RigName")) Then curJob.RigName = CStr(reader("RigName"))
                    If curJob.RigName = "" Then noRigName = True
                    If Not IsDBNull(reader("MiddleCompanyName")) Then curJob.MiddleCompanyName = CStr(reader("MiddleCompanyName"))
                    If curJob.MiddleCompanyName = "" Then noMiddleCompany = True
                    ' An empty or null JobName in the row triggers a default derived from the well
                    ' name below.
                    If IsDBNull(reader("JobName")) OrElse reader("JobName") = "" Then
                        noJobName = True
                    Else
                        curJob.JobName = CStr(reader("JobName"))
                    End If
                    If noJobName OrElse noClientName OrElse noRigName OrElse noMiddleCompany Then
                        Dim jobName As String = ""
                        Dim rigName As String = ""
                        If noJobName Then
                            ' Splits a name of the form "Well A (Rig 7)". With "(" at position 8
                            ' and ")" at 14 (1-based), jobName is the trimmed first 7 characters,
                            ' "Well A", and rigName is the 5 characters from index 8, "Rig 7". A
                            ' ")" must follow the "(", otherwise Substring throws and the catch
                            ' logs it.
                            If curJob.wellname.Contains("(") Then
                                Dim openPos As Integer = InStr(curJob.wellname, "(")
                                Dim closePos As Integer = InStr(curJob.wellname, ")")
                                jobName = curJob.wellname.Substring(0, openPos - 1).Trim()
                                rigName = curJob.wellname.Substring(openPos, closePos - openPos - 1)
                            Else
                                jobName = curJob.wellname.Trim()
                            End If
                            curJob.JobName = jobName
                            updateFields = updateFields & " JobName = @JobName, "
                        End If
                        ' rigName is only parsed when the job name was also missing. If JobName
                        ' was present, a missing rig name always becomes "No Data".
                        If noRigName Then
                            If rigName <> "" Then
                                ' Replaces the "HP" abbreviation inside a parsed rig name with its
                                ' expanded form before it is stored.
                                If rigName.Contains("HP") Then rigName = rigName.Replace("HP", "H&P")
                            Else
                                rigName = "No Data"
                            End If
                            curJob.RigName = rigName
                            updateFields = updateFields & " RigName = @RigName, "
                        End If
                        ' A missing client name is filled with one of two fixed names, chosen by
                        ' whether the well name contains a parenthesis.
                        If noClientName Then
                            If curJob.wellname.Contains("(") Then
                                curJob.ClientName = "Northwind Petroleum"
                            Else
                                curJob.ClientName = "Contoso Operating"
                            End If
                            updateFields = updateFields & " ClientName = @ClientName, "
                        End If
                        ' The middle company default depends on the client name, including one
                        ' just filled in above, so this step must come after the client step.
                        If noMiddleCompany Then
                            If curJob.ClientName = "Northwind Petroleum" Then
                                curJob.MiddleCompanyName = "No Data"
                            Else
                                curJob.MiddleCompanyName = "Fabrikam Rigs"
                            End If
                            updateFields = updateFields & " MiddleCompanyName = @MiddleCompanyName, "
                        End If
                        ' Each missing field appends its own "Field = @Param, " fragment. The
                        ' update below sets only those columns and leaves the others as they are.
                        needUpdate = True
                    End If
                End If
            Else
                ' Closing and reopening the connection discards the open, empty reader, so the
                ' insert can run on the same connection.
                GeneralModule.CloseSQL_Connection(conn)
                GeneralModule.OpenSQL_Connection(conn)
                ' The database generates the ID with newid(). The original SELECT is then rerun to
                ' read the generated value back into curJob.pdtID.
                Dim insertSql As String = "INSERT INTO UniqueJob (ID, Company, Job) Values (newid(), @Company, @Job)"
                Dim insertCmd As New SqlCommand(insertSql, conn)
                insertCmd.Parameters.AddWithValue("@Company", If(CStr(curJob.pdtCustomerID), ""))
                insertCmd.Parameters.AddWithValue("@Job", If(curJob.welluid, ""))
                insertCmd.ExecuteNonQuery()
                reader = cmd.ExecuteReader()
                If reader.HasRows Then
                    reader.Read()
                    Dim newId As Object = reader("ID")
                    If newId IsNot Nothing Then
                        curJob.pdtID = newId.ToString()
                    Else
                        curJob.pdtID = ""
                    End If
                End If
            End If
            ' needUpdate is only set on the existing-row NAV path, so new rows are never
            ' back-filled here. The reader must be closed before another command runs on this
            ' connection.
            If needUpdate AndAlso updateFields <> "" Then
                reader.Close()
                ' Removes the trailing ", " left by the last appended fragment. For example, "
                ' JobName = @JobName,  RigName = @RigName, " ends with "@RigName" after both
                ' trims.
                updateFields = updateFields.TrimEnd(" "c)
                updateFields = updateFields.TrimEnd(","c)
                Dim updateSql As String = "Update Uniquejob Set " & updateFields & " Where ID = @ID"
                cmd = New SqlCommand(updateSql, conn)
                ' Parameters are added only for the columns that appear in the SET clause,
                ' matching the flags that built updateFields.
                If noJobName Then cmd.Parameters.AddWithValue("@JobName", If(curJob.JobName, ""))
                If noRigName Then cmd.Parameters.AddWithValue("@RigName", If(curJob.RigName, ""))
                If noClientName Then cmd.Parameters.AddWithValue("@ClientName", If(curJob.ClientName, ""))
                If noMiddleCompany Then cmd.Parameters.AddWithValue("@MiddleCompanyName", If(curJob.MiddleCompanyName, ""))
                cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            GeneralModule.CloseSQL_Connection(conn)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetPdtUid")
        Finally
            GeneralModule.CloseSQL_Connection(conn)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cached log-list XML for the current job and the given wellbore. If the row is
    ''' missing or its XML is null, it delegates to UpdateAzureTblLogList with ForceQuery set, which
    ''' creates or refreshes the row and fills strXML.
    ''' </summary>
    Public Sub GetDataFromTblLogList(WbUID As String, ByRef strXML As String)
        Dim conn As New SqlConnection(GeneralModule.RTConnect)
        Try
            Dim sql As String = "SELECT strXML FROM tblLogList WHERE ID = @ID AND wbUID = @wbUID"
            GeneralModule.OpenSQL_Connection(conn)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            cmd.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                If IsDBNull(reader("strXML")) Then
                    ' The connection is closed before delegating, because UpdateAzureTblLogList
                    ' opens its own connection to the same database.
                    GeneralModule.CloseSQL_Connection(conn)
                    UpdateAzureTblLogList(WbUID, strXML, True)
                Else
                    strXML = CStr(reader("strXML"))
                End If
            Else
                GeneralModule.CloseSQL_Connection(conn)
                UpdateAzureTblLogList(WbUID, strXML, True)
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            GeneralModule.CloseSQL_Connection(conn)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDataFromTblLogList")
            Exit Sub
        Finally
            GeneralModule.CloseSQL_Connection(conn)
        End Try
    End Sub

    ''' <summary>
    ''' Works in two phases. The first reads the tblLogList row for curJob.pdtID and WbUID, or
    ''' inserts an empty one. The second, when forced and connected, fetches the log list from the
    ''' WITSML server and writes its XML into the row. ForceQuery is passed ByVal, so setting it
    ''' here only affects this call.
    ''' </summary>
    Public Sub UpdateAzureTblLogList(WbUID As String, ByRef outXML As String, ForceQuery As Boolean)
        Dim xmlValue As String = ""
        Dim conn As New SqlConnection(GeneralModule.RTConnect)
        Try
            Dim sql As String = "SELECT ID, strXML FROM tblLogList WHERE ID = @ID AND wbUID = @wbUID"
            GeneralModule.OpenSQL_Connection(conn)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            cmd.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                ' A row with null XML is treated like a new row and forces a server query.
                If IsDBNull(reader("strXML")) Then
                    ForceQuery = True
                Else
                    xmlValue = CStr(reader("strXML"))
                End If
                ' Existing XML is returned at once. It is also kept in xmlValue, so the second
                ' phase writes the same value back even when no query is made.
                outXML = xmlValue
            Else
                GeneralModule.CloseSQL_Connection(conn)
                GeneralModule.OpenSQL_Connection(conn)
                ' The new row gets only its keys. Its strXML stays null until the second phase
                ' stores a server result.
                Dim insertSql As String = "INSERT INTO tblLogList (ID, wbUID) Values (@ID, @wbUID)"
                Dim insertCmd As New SqlCommand(insertSql, conn)
                insertCmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                insertCmd.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
                insertCmd.ExecuteNonQuery()
                ForceQuery = True
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            GeneralModule.CloseSQL_Connection(conn)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in UpdateAzureTblLogList")
            ' Exit Sub skips the server phase after a database failure. The Finally block below
            ' still runs and closes the connection.
            Exit Sub
        Finally
            GeneralModule.CloseSQL_Connection(conn)
        End Try
        Try
            Dim setFields As String = ""
            Dim updateSql As String
            Dim updateCmd As SqlCommand
            ' The log list is only fetched when forced and connected. When not connected, a new
            ' row keeps null XML, outXML is left unchanged, and the update is skipped because
            ' setFields ends up empty.
            If ForceQuery AndAlso ConnectedToWITSML Then
                Dim logs As WITSML_1_3_1_1.obj_logs = CType(GetDataFromServer(curJob.welluid, WbUID, "", "", "GetLog_List", ""), WITSML_1_3_1_1.obj_logs)
                outXML = Program.SerializeObject(logs, GetType(WITSML_1_3_1_1.obj_logs))
                xmlValue = outXML
            End If
            If xmlValue <> "" Then
                setFields = setFields & "strXML = @strXML, "
            End If
            setFields = setFields.TrimEnd(" "c)
            setFields = setFields.TrimEnd(","c)
            If setFields = "" Then Exit Sub
            updateSql = "UPDATE tblLogList SET " & setFields & " WHERE ID = @ID AND wbUID = @wbUID"
            ' The first phase ended by calling CloseSQL_Connection, so the connection is opened
            ' again for the update.
            GeneralModule.OpenSQL_Connection(conn)
            updateCmd = New SqlCommand(updateSql, conn)
            If xmlValue <> "" Then updateCmd.Parameters.AddWithValue("@strXML", xmlValue)
            updateCmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            updateCmd.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            updateCmd.ExecuteNonQuery()
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            GeneralModule.CloseSQL_Connection(conn)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Update Current Row in UpdateAzureTblLogList")
        Finally
            GeneralModule.CloseSQL_Connection(conn)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the UniqueJob ID for the customer and the given well uid without creating a row or
    ''' touching curJob. It then reads curve settings from the Time-based tblLogMaster rows. If no
    ''' job row exists, both ByRef outputs are left exactly as the caller passed them.
    ''' </summary>
    Public Sub GetstrCurveInfosFromWellUID(welluid As String, ByRef usingUID As Boolean, ByRef strCurveInfos As String)
        Dim jobId As String = ""
        Dim conn As New SqlConnection(GeneralModule.RTConnect)
        Try
            Dim sql As String = ""
            sql = "SELECT * FROM UniqueJob WHERE Company = @Company AND Job = @Job"
            GeneralModule.OpenSQL_Connection(conn)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.Parameters.AddWithValue("@Company", If(CStr(curJob.pdtCustomerID), ""))
            cmd.Parameters.AddWithValue("@Job", If(welluid, ""))
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                Dim idValue As Object = reader("ID")
                If idValue IsNot Nothing Then
                    jobId = idValue.ToString()
                Else
                    jobId = ""
                End If
                GeneralModule.CloseSQL_Connection(conn)
                ' An ID that reads as empty, such as a DBNull one, ends the lookup with the
                ' outputs untouched.
                If jobId = "" Then Exit Sub
            End If
            If jobId <> "" Then
                sql = "SELECT * FROM tblLogMaster WHERE ID = @ID AND strStart = 'Time'"
                GeneralModule.OpenSQL_Connection(conn)
                cmd = New SqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@ID", jobId)
                reader = cmd.ExecuteReader()
                If reader.HasRows Then
                    ' Rows are scanned in reader order, and the first non-empty strCurveInfos
                    ' wins. If every row is empty, the outputs hold the last row's values. For
                    ' example, rows (True, "") and (False, "") leave usingUID False and
                    ' strCurveInfos "".
                    While reader.Read()
                        usingUID = CBool(IIf(IsDBNull(reader("usingUID")), False, reader("usingUID")))
                        strCurveInfos = CStr(IIf(IsDBNull(reader("strCurveInfos")), "", reader("strCurveInfos")))
                        If strCurveInfos <> "" Then Exit Sub
                    End While
                End If
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            GeneralModule.CloseSQL_Connection(conn)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetstrCurveInfosFromWellUID")
        Finally
            GeneralModule.CloseSQL_Connection(conn)
        End Try
    End Sub

    ''' <summary>
    ''' Reads curve settings from a named template of a given log type. The template is scoped by
    ''' GeneralModule.RT_CustomerID rather than by the current job's customer. Only the first
    ''' matching row is used, and with no match the ByRef outputs stay unchanged.
    ''' </summary>
    Public Sub GetstrCurveInfosFrmTblLogTemplates(TemplateName As String, LogType As String, ByRef usingUID As Boolean, ByRef strCurveInfos As String)
        Dim conn As New SqlConnection(GeneralModule.RTConnect)
        Try
            Dim sql As String = ""
            sql = "SELECT usingUID, strCurveInfos FROM tblLogTemplates WHERE Company = @Company AND Name = @Name AND LogType = @LogType"
            GeneralModule.OpenSQL_Connection(conn)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.Parameters.AddWithValue("@Company", If(CStr(GeneralModule.RT_CustomerID), ""))
            cmd.Parameters.AddWithValue("@Name", If(TemplateName, ""))
            cmd.Parameters.AddWithValue("@LogType", If(LogType, ""))
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                ' A null usingUID is read as False and a null strCurveInfos as an empty string.
                ' IIf evaluates both branches, but CBool and CStr only see the value it chooses.
                usingUID = CBool(IIf(IsDBNull(reader("usingUID")), False, reader("usingUID")))
                strCurveInfos = CStr(IIf(IsDBNull(reader("strCurveInfos")), "", reader("strCurveInfos")))
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            GeneralModule.CloseSQL_Connection(conn)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetstrCurveInfosFrmTblLogTemplates")
        Finally
            GeneralModule.CloseSQL_Connection(conn)
        End Try
    End Sub
End Module
