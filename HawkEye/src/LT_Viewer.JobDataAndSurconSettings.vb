' Stores and reads per-job records in two SQL tables, both keyed by curJob.pdtID. JobData holds
' one row per job with the working wellbore, trajectory and log UIDs, the wellbore list and large
' serialized strings. TblTrajectory holds rows keyed by ID, wbUID and trajUID: some carry
' trajectory XML, and the row whose trajUID is "-1" carries the Surcon wellbore settings as JSON.
' Each routine builds its own connection, from RTConnect except for one overload that takes a
' connection string, and runs parameterized commands. Most writers first check whether the target
' row exists and insert a bare keyed row when it is missing, then update it. Every catch logs the
' exception and shows a message box only in DebugMode, without rethrowing.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.PowerPacks
Imports WITSML_1_3_1_1
Imports System.Deployment.Application
Imports Ab3d.DXEngine.Wpf

Imports Newtonsoft.Json

Imports System.Data.OleDb
Imports System.Net.NetworkInformation
Imports Ab3d.DXEngine.Wpf.Models
Imports System.Security.Policy
Imports System.Net.Mail

Partial Module LT_Viewer


#Region "SURCON_SERVER_SETTINGS"

    ' ref: SurveyCorrectionsTask ONLY!
    Public Sub ReadTblTrajecotryToGetSurconData(WbUID As String, TrajUID As String)
        ' Looks up the TblTrajectory row for the current job and the given WbUID and TrajUID. A
        ' non-null wellboreIdOnSurcon is copied to curJob.wellboreIdOnSurcon. Only when that ID is
        ' non-blank after trimming and wellboreSurcon is non-null is the JSON deserialized into
        ' the shared NAVSurconWellbore. With no row, a null ID or a blank ID, NAVSurconWellbore
        ' keeps whatever it held before.
        Dim result As Integer = -1
        Dim strJson As String

        Try
            Using Conn As SqlConnection = New SqlConnection(RTConnect)
                Dim str As String
                str = "SELECT wellboreIdOnSurcon, wellboreSurcon FROM TblTrajectory WHERE ID = @ID AND wbUID = @wbUID AND trajUID = @trajUID"

                Dim comm As SqlCommand
                Dim reader As SqlDataReader

                OpenSQL_Connection(Conn)

                comm = New SqlCommand(str, Conn)
                ' Nothing values are sent as empty strings, because AddWithValue with Nothing
                ' leaves the parameter without a value and the command would fail for a missing
                ' parameter.
                comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                comm.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
                comm.Parameters.AddWithValue("@trajUID", If(TrajUID, ""))
                reader = comm.ExecuteReader()
                If reader.HasRows = True Then

                    ' Only the first matching row is read, so any further rows with the same key
                    ' are ignored.
                    reader.Read()
                    If Not IsDBNull(reader("wellboreIdOnSurcon")) Then
                        curJob.wellboreIdOnSurcon = reader("wellboreIdOnSurcon")
                        If curJob.wellboreIdOnSurcon.Trim <> "" Then
                            If Not IsDBNull(reader("wellboreSurcon")) Then
                                strJson = reader("wellboreSurcon")
                                ' Malformed JSON throws here and lands in the catch below, leaving
                                ' NAVSurconWellbore unchanged.
                                NAVSurconWellbore = JsonConvert.DeserializeObject(Of NAV_SurconWellbore)(strJson)
                            End If
                        End If
                    End If

                End If

            End Using
        Catch ex As Exception
            ' The error is logged and swallowed, so the caller cannot tell a failed read from a
            ' missing row.
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadTblTrajecotryToGetSurconData")
            End If
        Finally

        End Try

    End Sub


    '
    ' one Surcon wellbore per PDT ID
    ' 
    Public Sub WriteToSurconServerSettings(wellboreIdOnSurcon As String, strJson As String)
        ' Only the NAV viewer keeps Surcon settings, so every other viewer type returns before
        ' touching the database.
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If

        Dim result As Integer = -1
        Dim HasRows As Boolean = False

        ' CStr(-1) gives "-1", the trajUID of the settings row that ReadFromSurconServerSettings
        ' also looks up, keeping it apart from rows stored under a real trajectory UID.
        Dim TrajUID As String = CStr(-1)

        Try
            Using Conn As SqlConnection = New SqlConnection(RTConnect)

                Dim str As String = "SELECT trajuid FROM TblTrajectory WHERE ID = @ID AND wbUID = @wbUID AND trajUID = @trajUID "

                Dim comm As SqlCommand
                Dim reader As SqlDataReader

                OpenSQL_Connection(Conn)

                comm = New SqlCommand(str, Conn)
                comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                comm.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
                comm.Parameters.AddWithValue("@trajUID", TrajUID)
                reader = comm.ExecuteReader()
                ' Only the existence of the row matters here; its trajuid value is not used.
                If reader.HasRows = True Then
                    reader.Read()
                    HasRows = True
                End If
                ' The reader is closed and the connection cycled before the second command, since
                ' a connection cannot run another command while a reader is open on it.
                reader.Close()

                CloseSQL_Connection(Conn)

                OpenSQL_Connection(Conn)

                ' An existing settings row is overwritten in place and a missing one is inserted,
                ' so repeated calls keep a single "-1" row per ID and wbUID.
                If HasRows Then
                    str = "UPDATE TblTrajectory " &
                            "SET wellboreSurcon = @wellboreSurcon, " &
                            "wellboreIdOnSurcon = @wellboreIdOnSurcon " &
                            "WHERE ID = @ID AND wbUID = @wbUID AND trajUID = @trajUID "

                    comm = New SqlCommand(str, Conn)
                    comm.Parameters.AddWithValue("@wellboreSurcon", If(strJson, ""))
                    comm.Parameters.AddWithValue("@wellboreIdOnSurcon", If(wellboreIdOnSurcon, ""))
                    comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    comm.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
                    comm.Parameters.AddWithValue("@trajUID", TrajUID)
                    result = comm.ExecuteNonQuery()
                Else
                    str = "INSERT INTO TblTrajectory (" &
                        "ID, wbUID, trajUID, wellboreIdOnSurcon, wellboreSurcon) " &
                        "Values (" &
                        "@ID, @wbUID, @trajUID, " &
                        "@wellboreIdOnSurcon, @wellboreSurcon)"

                    comm = New SqlCommand(str, Conn)
                    comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    ' The trailing space added to wbUID does not stop the lookups in this module
                    ' from matching, because SQL Server ignores trailing spaces when comparing
                    ' strings with =. When curJob.wbuid is Nothing, the stored value is a single
                    ' space.
                    comm.Parameters.AddWithValue("@wbUID", curJob.wbuid & " ")
                    comm.Parameters.AddWithValue("@trajUID", TrajUID)
                    comm.Parameters.AddWithValue("@wellboreIdOnSurcon", If(wellboreIdOnSurcon, ""))
                    comm.Parameters.AddWithValue("@wellboreSurcon", If(strJson, ""))
                    result = comm.ExecuteNonQuery()
                End If

            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckAndSaveSurconServerSettings")
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Loads into outObject the Surcon settings JSON saved by WriteToSurconServerSettings for the
    ''' current job, curJob.wbuid and the given Surcon wellbore ID. With a non-NAV viewer, no match,
    ''' a null column or any error, outObject is left as the caller passed it.
    ''' </summary>
    Public Sub ReadFromSurconServerSettings(wellboreIdOnSurcon As String, ByRef outObject As NAV_SurconWellbore)

        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If

        Dim result As Integer = -1
        Dim HasRows As Boolean = False
        Dim TrajUID As String = CStr(-1)

        Try
            Using Conn As SqlConnection = New SqlConnection(RTConnect)

                Dim str As String
                str = "SELECT wellboreSurcon FROM TblTrajectory WHERE ID = @ID AND wbUID = @wbUID AND trajUID = @trajUID AND wellboreIdOnSurcon = @wellboreIdOnSurcon"

                Dim comm As SqlCommand
                Dim reader As SqlDataReader

                OpenSQL_Connection(Conn)

                comm = New SqlCommand(str, Conn)
                comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                comm.Parameters.AddWithValue("@wbUID", If(curJob.wbuid, ""))
                ' Matches the reserved "-1" settings row and also requires wellboreIdOnSurcon to
                ' equal the argument, so a row saved under another Surcon ID returns nothing.
                comm.Parameters.AddWithValue("@trajUID", TrajUID)
                comm.Parameters.AddWithValue("@wellboreIdOnSurcon", If(wellboreIdOnSurcon, ""))
                reader = comm.ExecuteReader()

                Dim strJson As String = ""

                If reader.HasRows = True Then
                    reader.Read()

                    If Not IsDBNull(reader("wellboreSurcon")) Then
                        strJson = reader("wellboreSurcon")

                        ' Deserialization finishes before the assignment, so malformed JSON throws
                        ' without changing outObject.
                        outObject = JsonConvert.DeserializeObject(Of NAV_SurconWellbore)(strJson)

                    End If

                End If

                reader.Close()

            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadSurconServerSettings")
            End If
        Finally

        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Returns the trajectory XML for WbUID and TrajUID through strTrajectorys in two phases. First
    ''' it reads the cached strXML from TblTrajectory, inserting a bare row when none exists. Then,
    ''' if forced or nothing was cached, it fetches a fresh copy from the WITSML server and writes
    ''' it to the row and to strTrajectorys. ForceQuery is passed by value, so setting it here does
    ''' not reach the caller.
    ''' </summary>
    Public Sub UpdateAzureTblTrajectory(WbUID As String, TrajUID As String, ByRef strTrajectorys As String, ForceQuery As Boolean)

        Dim result As Integer = -1

        ' One connection object serves both phases; each phase opens it through OpenSQL_Connection
        ' and hands it to CloseSQL_Connection in its Finally.
        Dim Conn As SqlConnection = New SqlConnection(RTConnect)

        Try

            Dim str As String
            str = "SELECT strXML " &
                "FROM TblTrajectory " &
                "WHERE ID = @ID AND wbUID = @wbUID AND trajUID = @trajUID"

            OpenSQL_Connection(Conn)

            Dim comm As SqlCommand = New SqlCommand(str, Conn)
            comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            comm.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            comm.Parameters.AddWithValue("@trajUID", If(TrajUID, ""))
            Dim reader As SqlDataReader = comm.ExecuteReader()

            If reader.HasRows = True Then
                reader.Read()
                ' A null strXML leaves strTrajectorys as the caller passed it.
                If Not IsDBNull(reader("strXML")) Then strTrajectorys = reader("strXML")
            Else
                ' The SELECT's reader is still open, so the connection is cycled before inserting
                ' a row that holds only the key columns, which the second phase can later update.
                CloseSQL_Connection(Conn)

                OpenSQL_Connection(Conn)
                Dim str2 As String
                str2 = "INSERT INTO TblTrajectory (" &
                    "ID, wbUID, trajUID) " &
                    "Values (" &
                    "@ID, @wbUID, @trajUID)"

                Dim comm2 As SqlCommand = New SqlCommand(str2, Conn)
                comm2.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                comm2.Parameters.AddWithValue("@wbUID", WbUID & " ")
                comm2.Parameters.AddWithValue("@trajUID", If(TrajUID, ""))

                result = comm2.ExecuteNonQuery()

            End If

        Catch ex As Exception
            ' A failure in this phase is logged and does not stop the server fetch below.
            LogException(ex)
            CloseSQL_Connection(Conn)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in UpdateAzureJobData")
            End If
        Finally
            CloseSQL_Connection(Conn)
        End Try

        Try
            ' In VB a Nothing string also compares equal to "", so both an empty and a missing
            ' cache force the server query.
            If strTrajectorys = "" Then
                ForceQuery = True
            End If

            Dim strXML As String = ""

            If Not String.IsNullOrEmpty(TrajUID) Then
                ' TrajUID is known to be non-empty here, so the parenthesized test reduces to
                ' TrajUID <> "0". For example, "0" never reaches the server, while any other UID
                ' does when forced and ConnectedToWITSML is set.
                If ForceQuery AndAlso ConnectedToWITSML AndAlso (TrajUID <> "0" Or TrajUID = "") Then

                    Dim obj_trajectorys As obj_trajectorys = GetDataFromServer(curJob.welluid, WbUID, TrajUID, "", "one_trajectory", "")



                    If obj_trajectorys IsNot Nothing Then
                        If obj_trajectorys IsNot Nothing Then
                            If obj_trajectorys.trajectory IsNot Nothing Then
                                ' Only a response with at least one trajectory replaces the cache;
                                ' an empty or missing response leaves strXML as "" and
                                ' strTrajectorys unchanged.
                                If obj_trajectorys.trajectory.Count > 0 Then
                                    strXML = SerializeObject(obj_trajectorys, GetType(obj_trajectorys))
                                    strTrajectorys = strXML
                                End If
                            End If
                        End If


                    End If


                End If
            End If

            Dim str1 As String = ""
            str1 = ""

            If strXML <> "" Then
                str1 = str1 & "strXML = @strXML, "

            End If

            ' The SET list is trimmed of its trailing separator: "strXML = @strXML, " loses the
            ' space and then the comma, giving "strXML = @strXML".
            str1 = str1.TrimEnd(" ")
            str1 = str1.TrimEnd(",")

            ' Without fresh XML there is nothing to write, so the sub returns here; the Finally
            ' still passes the connection to CloseSQL_Connection.
            If str1 = "" Then
                Exit Sub
            End If

            Dim str As String = "UPDATE tblTrajectory " &
                "SET " & str1 &
                " WHERE ID = @ID AND wbUID = @wbUID AND trajUID = @trajUID"


            OpenSQL_Connection(Conn)

            Dim comm As SqlCommand = New SqlCommand(str, Conn)
            comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            comm.Parameters.AddWithValue("@wbUID", If(WbUID, ""))
            comm.Parameters.AddWithValue("@trajUID", If(TrajUID, ""))
            comm.Parameters.AddWithValue("@strXML", strXML)

            result = comm.ExecuteNonQuery()

        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(Conn)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Update Current Row in UpdateAzureTblTrajectory")
            End If
        Finally
            CloseSQL_Connection(Conn)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the current job's JobData row into the ByRef arguments: working wellbore and
    ''' trajectory UIDs, time and depth log UIDs, wellbore list, time offset, and the str1 column as
    ''' SecondTimeLogUID. It also copies UserCreated into curJob.surfdepthloguid. Null columns
    ''' become "" or 0, and with no row every argument keeps its incoming value.
    ''' </summary>
    Public Sub GetAzureJobData_NoDataset(ByRef WbUID As String, ByRef TrajUID As String, ByRef TimeUID As String, ByRef DepthUID As String, ByRef strWbList As String, ByRef TimeOffset As Double, ByRef SecondTimeLogUID As String)
        Dim result As Integer = -1

        Dim Conn As SqlConnection = New SqlConnection(RTConnect)

        Try

            Dim str As String
            str = "SELECT workingWbUID, workingTrajUID, WorkingTimeLog, WorkingDepthLog, strWbList, TimeOffset, UserCreated, str1 " &
                "FROM JobData " &
                "WHERE ID = @ID"

            OpenSQL_Connection(Conn)

            Dim comm As SqlCommand = New SqlCommand(str, Conn)
            comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            Dim reader As SqlDataReader = comm.ExecuteReader()

            If reader.HasRows = True Then
                reader.Read()
                ' IIf evaluates both branches, which is harmless here because reading a null
                ' column returns DBNull rather than throwing; the Object result is converted to
                ' the target type on assignment.
                WbUID = IIf(IsDBNull(reader("workingWbUID")), "", reader("workingWbUID"))
                TrajUID = IIf(IsDBNull(reader("workingTrajUID")), "", reader("workingTrajUID"))
                TimeUID = IIf(IsDBNull(reader("WorkingTimeLog")), "", reader("WorkingTimeLog"))
                DepthUID = IIf(IsDBNull(reader("WorkingDepthLog")), "", reader("WorkingDepthLog"))

                strWbList = IIf(IsDBNull(reader("strWbList")), "", reader("strWbList"))

                ' A null TimeOffset yields 0, so a stored zero offset and a missing one look the
                ' same to the caller.
                TimeOffset = IIf(IsDBNull(reader("TimeOffset")), 0, reader("TimeOffset"))
                curJob.surfdepthloguid = IIf(IsDBNull(reader("UserCreated")), "", reader("UserCreated"))
                SecondTimeLogUID = IIf(IsDBNull(reader("str1")), "", reader("str1"))

            End If

        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(Conn)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in GetAzureJobData")
            End If
            ' Exit Sub inside Catch still runs the Finally below.
            Exit Sub
        Finally
            CloseSQL_Connection(Conn)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the same JobData fields as GetAzureJobData_NoDataset, plus BigStr and the NAVJob JSON.
    ''' NAVJob is copied to strJobData only when it is non-null, so with no row or a null column
    ''' strJobData keeps its incoming value.
    ''' </summary>
    Public Sub GetAzureJobData(ByRef WbUID As String, ByRef TrajUID As String, ByRef BigStr As String, ByRef TimeUID As String,
                               ByRef DepthUID As String, ByRef strWbList As String, ByRef TimeOffset As Double, ByRef SecondTimeLogUID As String,
                               ByRef strJobData As String)


        Dim result As Integer = -1

        Dim Conn As SqlConnection = New SqlConnection(RTConnect)

        Try

            Dim str As String

            If BigStr = "~" Then ''Getting the first json with a '~' entered as a place holder to be used in the verification of Json size to reduce the size query on SQL database

                ' do not get BigStr from JobData because it will load some other wellbore 
                str = "SELECT workingWbUID, workingTrajUID,  WorkingTimeLog, WorkingDepthLog, strWbList, TimeOffset, UserCreated, str1, NAVJob " &
                 "FROM JobData " &
                 "WHERE ID = @ID"
            Else

                ' Any other incoming BigStr, including "", selects the column and is replaced by
                ' its stored value, or by "" when it is null. A "~" argument comes back still
                ' holding "~".
                str = "SELECT workingWbUID, workingTrajUID, BigStr, WorkingTimeLog, WorkingDepthLog, strWbList, TimeOffset, UserCreated, str1, NAVJob " &
               "FROM JobData " &
               "WHERE ID = @ID"
            End If


            OpenSQL_Connection(Conn)

            Dim comm As SqlCommand = New SqlCommand(str, Conn)
            comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            Dim reader As SqlDataReader = comm.ExecuteReader()

            If reader.HasRows = True Then
                reader.Read()
                WbUID = IIf(IsDBNull(reader("workingWbUID")), "", reader("workingWbUID"))
                TrajUID = IIf(IsDBNull(reader("workingTrajUID")), "", reader("workingTrajUID"))

                If BigStr <> "~" Then ''Getting the first json with a '~' entered as a place holder to be used in the verification of Json size to reduce the size query on SQL database
                    BigStr = IIf(IsDBNull(reader("BigStr")), "", reader("BigStr"))
                End If

                TimeUID = IIf(IsDBNull(reader("WorkingTimeLog")), "", reader("WorkingTimeLog"))
                DepthUID = IIf(IsDBNull(reader("WorkingDepthLog")), "", reader("WorkingDepthLog"))

                strWbList = IIf(IsDBNull(reader("strWbList")), "", reader("strWbList"))

                TimeOffset = IIf(IsDBNull(reader("TimeOffset")), 0, reader("TimeOffset"))
                curJob.surfdepthloguid = IIf(IsDBNull(reader("UserCreated")), "", reader("UserCreated"))
                SecondTimeLogUID = IIf(IsDBNull(reader("str1")), "", reader("str1"))

                ' strJobData is untouched when NAVJob is null.
                If Not IsDBNull(reader("NAVJob")) Then
                    strJobData = reader("NAVJob")
                End If

            End If

        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(Conn)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in GetAzureJobData")
            End If
            Exit Sub
        Finally
            CloseSQL_Connection(Conn)
        End Try

    End Sub

    ''' <summary>
    ''' Writes only the BigStr column of the JobData row whose ID is curJob.pdtID, on the database
    ''' named by strConnect. It never inserts a row, so when none exists the UPDATE affects nothing.
    ''' An empty or Nothing BigStr returns before any command runs.
    ''' </summary>
    Public Sub UpdateAzureJobData(strConnect As String, strPDTID As String, BigStr As String)
        Dim result As Integer = -1

        Try
            Using Conn As SqlConnection = New SqlConnection(strConnect)

                Try

                    Dim str1 As String = ""
                    If BigStr <> "" Then str1 = str1 & "BigStr = @BigStr, "

                    str1 = str1.TrimEnd(" ")
                    str1 = str1.TrimEnd(",")

                    If str1 = "" Then
                        ' Exit Sub inside Using still disposes the connection.
                        Exit Sub
                    End If

                    Dim str As String = "UPDATE JobData " &
                        "SET " & str1 &
                        " WHERE ID = @ID"

                    OpenSQL_Connection(Conn)

                    result = -1

                    Dim comm3 As SqlCommand = New SqlCommand(str, Conn)
                    comm3.Parameters.AddWithValue("@BigStr", BigStr)
                    comm3.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))

                    result = comm3.ExecuteNonQuery()
                Catch ex As Exception
                    LogException(ex)
                    If DebugMode Then
                        MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Update Current Row in UpdateAzureJobData")
                    End If
                Finally
                End Try

            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateAzureJobData")
            End If
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Makes sure the current job's JobData row exists, then writes in one UPDATE the working UIDs,
    ''' the log UIDs, curJob.surfdepthloguid, curJob.timelog2uid and, when requested, a refreshed
    ''' wellbore list. BigStr and BackupStr are written only when non-empty, so passing "" keeps
    ''' their stored values.
    ''' </summary>
    Public Sub UpdateAzureJobData(WbUID As String, TrajUID As String, BigStr As String, BackupStr As String, TimeUID As String, DepthUID As String, NeedUpdateWbList As Boolean, GetFromLocal As Boolean)
        Dim result As Integer = -1

        Try
            Using Conn As SqlConnection = New SqlConnection(RTConnect)

                Try
                    Dim str As String
                    str = "SELECT ID " &
                        "FROM JobData " &
                        "WHERE ID = @ID"

                    OpenSQL_Connection(Conn)

                    Dim comm As SqlCommand = New SqlCommand(str, Conn)
                    comm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    Dim reader As SqlDataReader = comm.ExecuteReader()

                    If reader.HasRows = True Then
                        'Record found. No need to insert new row

                    Else
                        ' The SELECT's reader is still open, so the connection is cycled before
                        ' inserting a row that holds only the ID.
                        CloseSQL_Connection(Conn)
                        OpenSQL_Connection(Conn)
                        Dim str2 As String
                        'Insert Job Data for PT did not exist in table            
                        str2 = "INSERT INTO JobData (" &
                            "ID) " &
                            "Values (" &
                            "@ID)"


                        Dim comm2 As SqlCommand = New SqlCommand(str2, Conn)
                        comm2.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))

                        result = comm2.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    LogException(ex)
                    CloseSQL_Connection(Conn)
                    If DebugMode Then
                        MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in UpdateAzureJobData")
                    End If
                    ' If the row check or insert fails, no update is attempted.
                    Exit Sub
                Finally
                    CloseSQL_Connection(Conn)
                End Try
                Try

                    Dim str1 As String = ""
                    ' Both working columns depend on curJob.wbuid rather than on the WbUID and
                    ' TrajUID arguments. While curJob.wbuid is empty, neither column is written,
                    ' whatever the arguments hold.
                    If curJob.wbuid <> "" Then str1 = str1 & "workingWbUID = @workingWbUID, "
                    If curJob.wbuid <> "" Then str1 = str1 & "workingTrajUID = @workingTrajUID, "
                    If BigStr <> "" Then str1 = str1 & "BigStr = @BigStr, "
                    If BackupStr <> "" Then str1 = str1 & "BackupStr = @BackupStr, "

                    ' The log UIDs, UserCreated and str1 are always assigned, so a Nothing
                    ' argument or field stores "" over the previous value.
                    str1 = str1 & "WorkingTimeLog = @WorkingTimeLog, "
                    str1 = str1 & "WorkingDepthLog = @WorkingDepthLog, "

                    str1 = str1 & "UserCreated = @UserCreated, "
                    str1 = str1 & "str1 = @str1, "

                    Dim strWbList As String = ""
                    ' The wellbore list comes from GetWellbore_List.xml under FolderRTJob when
                    ' GetFromLocal is set, otherwise from the WITSML server. A missing local file
                    ' leaves strWbList empty, so the stored list is kept.
                    If NeedUpdateWbList Then
                        If GetFromLocal Then
                            Dim xmlWbList As String = FolderRTJob & "\Wellbores\GetWellbore_List.xml"
                            If IO.File.Exists(xmlWbList) Then
                                Using reader As StreamReader = New StreamReader(xmlWbList)
                                    strWbList = reader.ReadToEnd()
                                    reader.Close()
                                End Using
                            End If
                        Else

                            Dim Wbs As obj_wellbores = GetDataFromServer(curJob.welluid, "", "", "", "GetWellbore_List", "")
                            strWbList = SerializeObject(Wbs, GetType(obj_wellbores))
                        End If
                    End If

                    If strWbList <> "" Then
                        str1 = str1 & "strWbList = @strWbList, "
                    End If

                    str1 = str1.TrimEnd(" ")
                    str1 = str1.TrimEnd(",")

                    If str1 = "" Then
                        Exit Sub
                    End If

                    Dim str As String = "UPDATE JobData " &
                        "SET " & str1 &
                        " WHERE ID = @ID"

                    OpenSQL_Connection(Conn)

                    result = -1

                    ' Every parameter is supplied regardless of which assignments made it into the
                    ' SET clause, so adding or dropping an optional column only changes the string
                    ' built above.
                    Dim comm3 As SqlCommand = New SqlCommand(str, Conn)
                    comm3.Parameters.AddWithValue("@workingWbUID", If(WbUID, ""))
                    comm3.Parameters.AddWithValue("@workingTrajUID", If(TrajUID, ""))
                    comm3.Parameters.AddWithValue("@WorkingTimeLog", If(TimeUID, ""))
                    comm3.Parameters.AddWithValue("@WorkingDepthLog", If(DepthUID, ""))
                    comm3.Parameters.AddWithValue("@UserCreated", If(curJob.surfdepthloguid, ""))
                    comm3.Parameters.AddWithValue("@str1", If(curJob.timelog2uid, ""))
                    comm3.Parameters.AddWithValue("@BigStr", If(BigStr, ""))
                    comm3.Parameters.AddWithValue("@BackupStr", If(BackupStr, ""))
                    comm3.Parameters.AddWithValue("@strWbList", If(strWbList, ""))
                    comm3.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))

                    result = comm3.ExecuteNonQuery()
                Catch ex As Exception
                    ' An update failure is logged only; a row inserted in the first step stays
                    ' with just its ID.
                    LogException(ex)
                    If DebugMode Then
                        MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Update Current Row in UpdateAzureJobData")
                    End If
                Finally
                End Try

            End Using
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateAzureJobData")
            End If
        Finally
        End Try

    End Sub

End Module
