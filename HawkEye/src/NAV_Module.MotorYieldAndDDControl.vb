' Stores and reads per-job log viewer templates as JSON, keeps motor-yield and rotary-steerable
' settings in NAVMotorYield, and decides which DD account has control through NAVActiveDD.
' Template writes are a two-step upsert: a row for the current job and template ID is inserted if
' missing, then updated. Motor-yield rows are only ever appended, and the newest one for the job
' and work curve is read back. Control is taken by inserting a NAVActiveDD row; ReadActiveDD polls
' for the row with the newest TimeStamp and updates the 3D form through the thread-marshalling
' setters, sharing LastDDAcct, HasNewActiveDD and ReadActiveDDSkip across calls. A single
' background thread is started for survey analysis.
Imports System.Threading
Imports Surveys
Imports Newtonsoft.Json
Imports TeeChart.Tee
Imports System.Data.SqlClient
Imports TeeChart.Styles
Imports System.Math
Imports HawkEye.CustomStructure
Imports FastSerializer
Imports System.Globalization

Partial Module NAV_Module
    ''' <summary>
    ''' Holder of control as last seen by ReadActiveDD. While it is empty, the next successful read
    ''' takes the first-time branch that sets buttons both ways.
    ''' </summary>
    Public LastDDAcct As String
    ''' <summary>
    ''' Set True by ReadActiveDD whenever it sees a first or changed holder. Nothing in this module
    ''' sets it back to False.
    ''' </summary>
    Public HasNewActiveDD As Boolean
    ''' <summary>
    ''' Counts ReadActiveDD calls that got past the skip check. It is only incremented here.
    ''' </summary>
    Dim intLoopRadActiveDD As Integer
    ''' <summary>
    ''' Number of upcoming ReadActiveDD calls to return early. It is set to 5 after a failed read
    ''' and reset to 0 after a successful one.
    ''' </summary>
    Private ReadActiveDDSkip As Integer

    ''' <summary>
    ''' Viewers of Field usage never write. Null TemplateID or strJson values are stored as empty
    ''' strings, so a null and an empty template ID address the same row. If the existence check or
    ''' insert fails, the method returns before the update step.
    ''' </summary>
    Public Sub UpdatetblLogViewerTemplates(ByVal TemplateID As String, ByVal strJson As String)
        If intViewer = TypeUsage.Field Then
            Exit Sub
        End If
        Dim RowsAffected As Integer = -1
        Dim sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Try
            '   Insert New Row If The Record Is Not Exists In The Table
            Dim strQuery As String = "SELECT ID FROM tblLogViewerTemplates " & _
                                      "WHERE ID = @ID AND [TemplateID] = @TemplateID "

            OpenSQL_Connection(sqlConn)
            Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strQuery, sqlConn)
            Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
            Command.Parameters.AddWithValue("@TemplateID", If(TemplateID, ""))
            Dim reader As SqlClient.SqlDataReader = Command.ExecuteReader()
            If reader.HasRows Then '   If Record Is Exists
            Else
                ' The SELECT's reader is still open on this connection, and ADO.NET refuses a
                ' second command on a connection with an open reader. Closing and reopening frees
                ' it for the INSERT.
                CloseSQL_Connection(sqlConn)
                OpenSQL_Connection(sqlConn)
                Dim strInsert As String = "INSERT INTO tblLogViewerTemplates " & _
                                          "(ID, TemplateID, DateCreated, UserCreated) " & _
                                          "Values " & _
                                          "(@ID, " & _
                                          "@TemplateID, " & _
                                          "@DateCreated, " & _
                                          "@UserCreated)"
                Dim CommandInsert As SqlClient.SqlCommand = New SqlClient.SqlCommand(strInsert, sqlConn)
                CommandInsert.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                CommandInsert.Parameters.AddWithValue("@TemplateID", If(TemplateID, ""))
                ' Timestamps are UTC, written as fixed-width text with milliseconds, so text order
                ' matches time order.
                CommandInsert.Parameters.AddWithValue("@DateCreated", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
                CommandInsert.Parameters.AddWithValue("@UserCreated", UserID)
                RowsAffected = CommandInsert.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(sqlConn)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in tblLogViewerTemplates")
            Return
        Finally
            CloseSQL_Connection(sqlConn)
        End Try

        ' The row for this ID and TemplateID now exists, either from before or from the insert
        ' above, so a plain UPDATE is enough to store the JSON.
        Try
            Dim lstColumnValue As String = ""
            lstColumnValue &= "strJson = @strJson, "
            lstColumnValue &= "DateModified = @DateModified, "
            lstColumnValue &= "UserModified = @UserModified "

            Dim strQuery As String = "UPDATE tblLogViewerTemplates SET " & lstColumnValue & _
                                     " WHERE ID = @ID AND TemplateID = @TemplateID"

            OpenSQL_Connection(sqlConn)
            Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strQuery, sqlConn)
            Command.Parameters.AddWithValue("@strJson", If(strJson, ""))
            Command.Parameters.AddWithValue("@DateModified", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
            Command.Parameters.AddWithValue("@UserModified", UserID)
            Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
            Command.Parameters.AddWithValue("@TemplateID", If(TemplateID, ""))
            RowsAffected = Command.ExecuteNonQuery()
        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(sqlConn)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdatetblLogViewerTemplates")
            Return
        Finally
            CloseSQL_Connection(sqlConn)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the deserialized definition for the current job and template. It returns Nothing
    ''' when there is no row, the stored JSON is DB null or empty, or any exception is raised;
    ''' exceptions are logged.
    ''' </summary>
    Public Function ReadTblLogViewerTemplates(ByVal TemplateID As String) As LT_LogDefinition
        Dim BasicLogDef As LT_LogDefinition = Nothing
        Dim strQuery As String = ""
        Dim SQLCommand As SqlClient.SqlCommand = Nothing
        Dim sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Dim strIntervalMessage As String = ""
        Dim dtStart As DateTime = Now
        Dim bMessageIntervalActive As Boolean = False

        Dim dtInTime As DateTime = Now
        Dim bTotalTimeInFunctionActive As Boolean = False

        Try
            Dim lastID As String = ""
            Dim strJson As String = ""
            sqlConn.Open()
            strQuery = "SELECT strJson " & _
                       "FROM tblLogViewerTemplates " & _
                       "WHERE ID = @ID AND templateID = @TemplateID "
            SQLCommand = New SqlClient.SqlCommand(strQuery, sqlConn)
            SQLCommand.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
            SQLCommand.Parameters.AddWithValue("@TemplateID", If(TemplateID, ""))
            Dim reader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader()
            If reader.HasRows Then
                ' Only the first row is read. Because the writer inserts only when no row exists,
                ' one row per ID and TemplateID is expected.
                reader.Read()
                If bMessageIntervalActive Then GetInterval("ExecuteReader", dtStart, strIntervalMessage)
                If IsDBNull(reader.Item("strJson")) Then
                    Return Nothing
                Else
                    strJson = reader.Item("strJson")
                End If
            Else '   Record Is Not Exist
                Return Nothing
            End If

            If strJson <> "" Then
                ' Surrounding whitespace is trimmed before Json.NET deserializes the text into
                ' LT_LogDefinition.
                strJson = strJson.Trim
                BasicLogDef = JsonConvert.DeserializeObject(Of LT_LogDefinition)(strJson)
            Else '   Record Is Not Exist
                Return Nothing
            End If

            Return BasicLogDef
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadTblLogViewerTemplates")
        Finally
            ' Finally also runs on the early Return Nothing paths, so the command is disposed and
            ' the connection closed on every exit.
            If SQLCommand IsNot Nothing Then SQLCommand.Dispose()
            sqlConn.Close()
            sqlConn = Nothing

            If bMessageIntervalActive Then GetInterval("End Function", dtStart, strIntervalMessage)
            If DebugMode AndAlso bTotalTimeInFunctionActive Then
                Dim t As TimeSpan = Now - dtInTime
                MessageBox.Show(strIntervalMessage, "Total time: " & t.TotalSeconds & " s.")
            End If
        End Try
    End Function

    ''' <summary>
    ''' When called from a non-UI thread, the setter re-posts itself to the control's thread with
    ''' BeginInvoke and returns at once, so the change lands later and asynchronously. On the UI
    ''' thread it sets the property directly. The three setters below follow the same pattern.
    ''' </summary>
    Public Sub SetControlEnabled(ByVal ctl As Control, ByVal enabled As Boolean)
        If ctl.InvokeRequired Then
            ctl.BeginInvoke(New Action(Of Control, Boolean)(AddressOf SetControlEnabled), New Object() {ctl, enabled})
        Else
            ctl.Enabled = enabled
        End If
    End Sub

    Public Sub SetControlBackcolor(ByVal ctl As Control, ByVal inputBackColor As Color)
        If ctl.InvokeRequired Then
            ctl.BeginInvoke(New Action(Of Control, Color)(AddressOf SetControlBackcolor), New Object() {ctl, inputBackColor})
        Else
            ctl.BackColor = inputBackColor
        End If
    End Sub

    Public Sub SetControlText(ByVal ctl As Control, ByVal strText As String)
        If ctl.InvokeRequired Then
            ctl.BeginInvoke(New Action(Of Control, String)(AddressOf SetControlText), New Object() {ctl, strText})
        Else
            ctl.Text = strText
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling pattern for a ProgressBar value. Setting a value outside Minimum..Maximum
    ''' throws on the UI thread, not in the caller.
    ''' </summary>
    Public Sub SetControlIntegerValue(ByVal ctl As ProgressBar, ByVal intValue As Integer)
        If ctl.InvokeRequired Then
            ctl.BeginInvoke(New Action(Of ProgressBar, Integer)(AddressOf SetControlIntegerValue), New Object() {ctl, intValue})
        Else
            ctl.Value = intValue
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the six editing buttons on frm3D together. It restyles the take-control
    ''' button green with "You Have Control" when True, and red with "Take Control" when False.
    ''' </summary>
    Public Sub TakeControlEvent(ByVal IsControl As Boolean)
        Try
            SetControlEnabled(LT_Viewer.frm3D.btnAcceptCurSP, IsControl)
            SetControlEnabled(LT_Viewer.frm3D.btnAcceptNextSP, IsControl)
            SetControlEnabled(LT_Viewer.frm3D.btnDDApply, IsControl)
            SetControlEnabled(LT_Viewer.frm3D.btnAPCreate, IsControl)
            SetControlEnabled(LT_Viewer.frm3D.btnAPSave, IsControl)
            SetControlEnabled(LT_Viewer.frm3D.btnAPUndo, IsControl)

            SetControlBackcolor(LT_Viewer.frm3D.btnTakeControl, IIf(IsControl, Color.Green, Color.Red))
            SetControlText(LT_Viewer.frm3D.btnTakeControl, IIf(IsControl, "You Have Control", "Take Control"))
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TakeControlEvent")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the SerialNumber of the first Win32_BaseBoard instance through WMI and drops its first
    ''' two characters, so "XY12345" becomes "12345". The result is "" when there are no instances.
    ''' It is also "" when the serial is null or one character long, because the exception is
    ''' caught.
    ''' </summary>
    Private Function SystemSerialNumber() As String
        Try
            Dim serialNumber As String = ""
            Dim mgtClass As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_BaseBoard")
            Dim blobCollection As System.Management.ManagementObjectCollection = mgtClass.GetInstances
            If blobCollection.Count > 0 Then
                serialNumber = blobCollection(0)("SerialNumber")
                If serialNumber.Length > 0 Then
                    serialNumber = serialNumber.Substring(2)
                End If
            End If

            Return serialNumber
        Catch ex As Exception
            LogException(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The table is queried only while curNAVMotorYield is zero or negative, so a positive yield is
    ''' kept and not re-read. The ByRef call writes straight into the module fields. The issued
    ''' account and time are read into locals and not used.
    ''' </summary>
    Public Sub CheckAndGetMotorYield()
        Dim strLastDDAccount As String
        Dim dtIssuedTime As DateTime

        Try
            '   Check And Get Motor Yield
            If curNAVMotorYield <= 0 Then
                strLastDDAccount = ""
                ' Outside NAV usage, GetDataFromTableNAVMotorYield returns without touching its
                ' arguments. The yield then stays at or below zero and falls back to the motor
                ' setting below.
                GetDataFromTableNAVMotorYield(curNAVMotorYield, strLastDDAccount, dtIssuedTime, curRS_Yield, IsRSS, curRSTF_VC, curRS_NoOfLastSurveys)
            End If

            If Not IsRSS Then
                ' For a motor, a yield still at or below zero falls back to the motor's own
                ' setting. It is then clamped to 0.5 through MaxMotorYield, so 0.2 becomes 0.5.
                ' RSS values are not clamped. The yield in force (approved, or the motor's) is the
                ' last good one that an estimate from too little slide falls back to.
                If curNAVMotorYield <= 0 Then curNAVMotorYield = frmmodDD.DDEnvelope.DDMotor.Motor_Yield
                If curNAVMotorYield < 0.5 Then curNAVMotorYield = 0.5
                If curNAVMotorYield > MaxMotorYield Then curNAVMotorYield = MaxMotorYield
                PreviousGoodMY = curNAVMotorYield
            Else
            End If
            ' This sets the checkbox directly rather than through the marshalling setters, so the
            ' method expects to run on the UI thread.
            LT_Viewer.frm3D.chkRotarySteerable.Checked = IsRSS
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckAndGetMotorYield")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the newest NAVMotorYield row for the job and current work curve. When no row exists,
    ''' every ByRef argument keeps its incoming value. When a column is present, its argument is
    ''' overwritten; null columns either leave the argument as is or apply the defaults below.
    ''' </summary>
    Public Sub GetDataFromTableNAVMotorYield(ByRef OutputMY As Double, ByRef IssuedDDAcct As String, ByRef IssuedTime As DateTime, ByRef RSYield As Double, ByRef IsRSSystem As Boolean, ByRef RSTF_VC As Double, ByRef RS_NoOfLastSurveys As Integer)
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If
        Dim strQuery As String
        Dim Command As SqlClient.SqlCommand = Nothing
        Dim reader As SqlClient.SqlDataReader = Nothing

        Try
            Using sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
                strQuery = "SELECT TOP(1) DDAcct, DateTimeCreated, MotorYield, ResFloat1, ResFloat2, SmallInt1, SmallInt2 " & _
                           "FROM NAVMotorYield WHERE ID = @ID " & _
                                                 "AND ObjID = @ObjID " & _
                                               "ORDER BY DateTimeCreated DESC"

                sqlConn.Open()

                Command = New SqlClient.SqlCommand(strQuery, sqlConn)
                Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                ' ObjID is the work-curve index, an underscore, then the time-log GUID; curve 3
                ' gives "3_" followed by the GUID. It must match the key built in
                ' SaveDataToTableNAVMotorYield, so each curve and time log has its own yield
                ' history.
                Command.Parameters.AddWithValue("@ObjID", indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid)
                reader = Command.ExecuteReader()

                If reader.HasRows Then
                    reader.Read()

                    If Not IsDBNull(reader.Item("MotorYield")) Then
                        OutputMY = reader.Item("MOtorYield")
                    End If

                    If Not IsDBNull(reader.Item("DDAcct")) Then
                        IssuedDDAcct = reader.Item("DDAcct")
                    End If


                    If Not IsDBNull(reader.Item("DateTimeCreated")) Then
                        IssuedTime = reader.Item("DateTimeCreated")
                    End If


                    If Not IsDBNull(reader.Item("ResFloat1")) Then
                        RSYield = reader.Item("ResFloat1")
                    Else
                        If indexWorkCurve <> -1 AndAlso CurXSurveys(indexWorkCurve) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                            ' A missing RS yield falls back to the last survey's DLS, rounded to
                            ' two decimals through Format and converted back to Double; 3.456
                            ' becomes 3.46.
                            RSYield = Format(CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).DLS, "0.00")
                        Else
                            '   This value will be used to hide ResFloat1 in the Dropdown Items
                            RSYield = -9999.95
                        End If
                    End If
                    If Not IsDBNull(reader.Item("ResFloat2")) Then
                        RSTF_VC = reader.Item("ResFloat2")
                    Else
                        If indexWorkCurve <> -1 AndAlso CurXSurveys(indexWorkCurve) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                            RSTF_VC = Format(CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).DLS, "0.00")
                        Else
                            '   This value will be used to hide ResFloat2 in the Dropdown Items
                            RSTF_VC = -9999.95
                        End If
                    End If
                    If Not IsDBNull(reader.Item("SmallInt1")) Then
                        ' Any nonzero SmallInt1 reads back as True. The saver stores CInt(True),
                        ' which is -1.
                        IsRSSystem = reader.Item("SmallInt1")
                    Else
                        IsRSSystem = False
                    End If
                    If Not IsDBNull(reader.Item("SmallInt2")) Then
                        RS_NoOfLastSurveys = reader.Item("SmallInt2")
                    Else
                        ' With no stored count, RS estimates default to using just the last
                        ' survey.
                        RS_NoOfLastSurveys = 1
                    End If
                End If

                ' The reader is closed before the Using block disposes the connection.
                reader.Close()

                Dim strclosereader As String = ""
            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetDataFromTableNAVMotorYield")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Appends a new row instead of updating one, so history is kept and the reader picks the
    ''' newest by DateTimeCreated. DDAcct is always the current UserID. Calls outside NAV usage
    ''' write nothing. Failures are logged and not rethrown.
    ''' </summary>
    Public Sub SaveDataToTableNAVMotorYield(ByVal InputMY As Double, ByVal HoleDepth As Double, ByVal BitDepth As Double, ByVal InputRSYield As Double, ByVal IsRSSystem As Boolean, ByVal InputRSTF_VC As Double, ByVal NumberOfLastSurveys As Integer)
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If

        Try
            Using sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
                Dim strColumnValue As String = ""
                strColumnValue &= "@ID, "
                strColumnValue &= "@ObjID, "
                strColumnValue &= "@DateTimeCreated, "
                strColumnValue &= "@DDAcct, "
                strColumnValue &= "@MotorYield, "
                strColumnValue &= "@HoleDepth, "
                strColumnValue &= "@BitDepth, "
                strColumnValue &= "@ResFloat1, "
                strColumnValue &= "@ResFloat2, "
                strColumnValue &= "@SmallInt1, "
                strColumnValue &= "@SmallInt2, "

                ' Strips the trailing ", " so the list ends with "@SmallInt2" and matches the
                ' eleven column names.
                strColumnValue = strColumnValue.TrimEnd(" ")
                strColumnValue = strColumnValue.TrimEnd(",")

                If strColumnValue = "" Then Return

                Dim strQuery As String = "INSERT INTO NAVMotorYield (ID, ObjID, DateTimeCreated, DDAcct, MotorYield, HoleDepth, BitDepth, ResFloat1, ResFloat2, SmallInt1, SmallInt2) VALUES (" & strColumnValue & ")"
                sqlConn.Open()
                Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strQuery, sqlConn)
                Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                Command.Parameters.AddWithValue("@ObjID", indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid)
                Command.Parameters.AddWithValue("@DateTimeCreated", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
                Command.Parameters.AddWithValue("@DDAcct", UserID)
                Command.Parameters.AddWithValue("@MotorYield", InputMY)
                Command.Parameters.AddWithValue("@HoleDepth", HoleDepth)
                Command.Parameters.AddWithValue("@BitDepth", BitDepth)
                Command.Parameters.AddWithValue("@ResFloat1", InputRSYield)
                Command.Parameters.AddWithValue("@ResFloat2", InputRSTF_VC)
                ' VB converts True to -1, so an RSS setting is stored as -1 and a motor setting as
                ' 0.
                Command.Parameters.AddWithValue("@SmallInt1", CInt(IsRSSystem))
                Command.Parameters.AddWithValue("@SmallInt2", NumberOfLastSurveys)
                Dim RowsAffected As Integer = Command.ExecuteNonQuery

                Dim strclosereader As String = ""
            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveDataToTableNAVMotorYield")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Claims control by inserting a NAVActiveDD row with this user, a UTC timestamp and the board
    ''' serial. The row with the newest TimeStamp is the holder for ReadActiveDD. The buttons are
    ''' enabled at once instead of waiting for the poll. On the next poll, LastDDAcct still differs
    ''' from UserID, so only the alert text and HasNewActiveDD change.
    ''' </summary>
    Public Sub DDTakeControl()
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If
        Try
            Using sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
                Dim strColumnValue As String = ""
                strColumnValue &= "@ID, "
                strColumnValue &= "@DDAccount, "
                strColumnValue &= "@TimeStamp, "
                strColumnValue &= "@HardwareID "

                strColumnValue = strColumnValue.TrimEnd(" ")
                strColumnValue = strColumnValue.TrimEnd(",")

                If strColumnValue = "" Then Return

                Dim strQuery As String = "INSERT INTO NAVActiveDD (ID, DDAccount, TimeStamp, HardwareID) VALUES (" & strColumnValue & ")"
                sqlConn.Open()

                Using Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strQuery, sqlConn)
                    Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                    Command.Parameters.AddWithValue("@DDAccount", UserID)
                    Command.Parameters.AddWithValue("@TimeStamp", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
                    Command.Parameters.AddWithValue("@HardwareID", SystemSerialNumber())
                    Dim RowsAffected As Integer = Command.ExecuteNonQuery
                    ' The UI is switched only when exactly one row was inserted. On failure the
                    ' exception path leaves the buttons as they were.
                    If RowsAffected = 1 Then
                        TakeControlEvent(True)
                        SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, "You have control since " & Now.ToLongTimeString)
                    End If

                    Dim strclosereader As String = ""
                    Command.Dispose()
                End Using
            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "DDTakeControl")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Inserts the same kind of row as DDTakeControl, but under a fixed literal account and without
    ''' any UI change. Every polling instance, this one included, then sees that account as holder
    ''' and disables its editing buttons on the next read.
    ''' </summary>
    Public Sub DDTakeControlTest()
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If
        Try
            Using sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
                Dim strColumnValue As String = ""
                strColumnValue &= "@ID, "
                strColumnValue &= "@DDAccount, "
                strColumnValue &= "@TimeStamp, "
                strColumnValue &= "@HardwareID "

                strColumnValue = strColumnValue.TrimEnd(" ")
                strColumnValue = strColumnValue.TrimEnd(",")

                If strColumnValue = "" Then Return

                Dim strQuery As String = "INSERT INTO NAVActiveDD (ID, DDAccount, TimeStamp, HardwareID) VALUES (" & strColumnValue & ")"
                sqlConn.Open()

                Using Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strQuery, sqlConn)
                    Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                    Command.Parameters.AddWithValue("@DDAccount", "demo-user")
                    Command.Parameters.AddWithValue("@TimeStamp", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
                    Command.Parameters.AddWithValue("@HardwareID", SystemSerialNumber())
                    Dim RowsAffected As Integer = Command.ExecuteNonQuery
                    If RowsAffected = 1 Then

                    End If

                    Dim strclosereader As String = ""
                    Command.Dispose()
                End Using
            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "DDTakeControl")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Polls for the current holder and updates the buttons and alert text only when the holder is
    ''' first seen or has changed. After an exception, the next five calls return immediately.
    ''' </summary>
    Public Sub ReadActiveDD()
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If
        '   Because Of Latency, Reading The Table When Checking Active DD Can Select The Wrong Values,
        '   The Correct One Can Appear In Just Some Seconds After
        If ReadActiveDDSkip > 0 Then
            ReadActiveDDSkip -= 1
            ' The decrement above only runs when the counter is positive, so this clamp keeps it
            ' from going negative.
            If ReadActiveDDSkip < 0 Then ReadActiveDDSkip = 0
            Exit Sub
        End If

        Try
            Using sqlConn As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
                intLoopRadActiveDD = intLoopRadActiveDD + 1

                ' The holder is the DDAccount on the row with the highest TimeStamp for the job.
                ' If several rows share that timestamp, only the first returned is read.
                Dim QueryActiveDD = "SELECT DDAccount FROM NAVActiveDD WHERE ID = @ID And TimeStamp = (SELECT MAX(TimeStamp) from NAVActiveDD WHERE ID = @ID)"
                sqlConn.Open()

                Using Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(QueryActiveDD, sqlConn)
                    Command.Parameters.AddWithValue("@ID", LT_Viewer.curJob.pdtID)
                    Dim reader As SqlClient.SqlDataReader = Command.ExecuteReader
                    Dim UserActiveDD As String = ""
                    If reader.HasRows Then
                        reader.Read()
                        ' A DB-null account cannot be converted to String. It throws, lands in the
                        ' Catch, and triggers the five-call skip.
                        UserActiveDD = reader.Item("DDAccount")
                        reader.Close()
                        sqlConn.Close()

                        ReadActiveDDSkip = 0

                        ' On the first read, LastDDAcct is set here, so the change check below is
                        ' false and only this branch acts. If the stored account is empty,
                        ' LastDDAcct stays empty and this branch repeats on every poll.
                        If LastDDAcct = "" Then
                            LastDDAcct = UserActiveDD
                            If UserActiveDD <> UserID Then
                                TakeControlEvent(False)
                                SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, "User """ & UserActiveDD & """ has control.")
                            Else
                                TakeControlEvent(True)
                                SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, "You have control since " & Now.ToLongTimeString)
                            End If
                            HasNewActiveDD = True
                        End If

                        ' When the new holder is this user, only the alert text changes here. The
                        ' buttons were already enabled by DDTakeControl when it inserted the row.
                        If LastDDAcct <> UserActiveDD Then
                            If UserActiveDD <> UserID Then
                                TakeControlEvent(False)
                                SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, "User """ & UserActiveDD & """ has control.")
                            Else
                                SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, "You have control since " & Now.ToLongTimeString)
                            End If

                            LastDDAcct = UserActiveDD
                            HasNewActiveDD = True
                        End If
                    End If

                End Using
            End Using
        Catch ex As Exception
            LogException(ex)
            ' The failed read is not retried on the next five calls, which spaces out retries
            ' after errors.
            ReadActiveDDSkip = 5
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "DDTakeControl")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Holds the one background thread that runs WhenNewSurveyAdded.
    ''' </summary>
    Public ThreadDoSurveysAnalysis As Thread
    ''' <summary>
    ''' A thread that is missing or has finished is replaced by a new one, because a finished Thread
    ''' cannot be started again. The new thread uses en-US culture for number formatting, STA
    ''' apartment state, and background mode so it does not keep the process alive. A thread that is
    ''' still running is left alone, so only one analysis runs at a time.
    ''' </summary>
    Public Sub CreateThread_DoSurveysAnalysis()
        Try
            If ThreadDoSurveysAnalysis Is Nothing Then
                ThreadDoSurveysAnalysis = New Thread(AddressOf WhenNewSurveyAdded)
                ThreadDoSurveysAnalysis.CurrentCulture = New CultureInfo("en-US", True)
                ThreadDoSurveysAnalysis.SetApartmentState(ApartmentState.STA)
                ThreadDoSurveysAnalysis.IsBackground = True
            End If
            If Not ThreadDoSurveysAnalysis.IsAlive Then
                ThreadDoSurveysAnalysis = New Thread(AddressOf WhenNewSurveyAdded)
                ThreadDoSurveysAnalysis.CurrentCulture = New CultureInfo("en-US", True)
                ThreadDoSurveysAnalysis.SetApartmentState(ApartmentState.STA)
                ThreadDoSurveysAnalysis.IsBackground = True
            End If
            If Not ThreadDoSurveysAnalysis.IsAlive Then
                ThreadDoSurveysAnalysis.Start()
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateThread_DoSurveysAnalysis")
        End Try
    End Sub
End Module
