' Builds the in-memory well list table, either from fixed presets or from a packed string, and
' adds trajectory XML files to a WITSML store. It also deletes wells and their child objects from
' the current server, and registers the working well's slot in colWells. Deletion runs top-down:
' DeleteWells walks the server's wells, DeleteWellbores clears each wellbore's child objects
' through the per-kind Delete functions, and a well is removed by DeleteOneWell only after every
' wellbore is gone. CurrentServer supplies the URL and credentials for every server call, and
' curJob.welluid marks the well that must never be deleted.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Security.Permissions
Imports Gnostice.Documents
Imports Gnostice.Documents.Framework
Imports Gnostice.Documents.OutputIntents
Imports Microsoft.Reporting.WinForms
Imports WInteract = WinSurvWPF.WinOperations.Interacting
Imports WOper = WinSurvWPF.WinOperations.Operations
Imports WinSurvWPF
Imports CoolSoft.NumericUpDownEx.VB

Partial Module LT_Viewer

    'The well that is being edited.  Only one at a time can be edited.

    Public Function CreateWellListTable() As DataTable

        ' Builds an empty table of twelve string columns keyed on WellUid, so a second row with
        ' the same WellUid is rejected by Rows.Add and rows can be located with Rows.Find.
        Dim tmpWellListTable As New DataTable("WellList")
        Dim tmpKey(0) As DataColumn

        'Create Columns
        tmpWellListTable.Columns.Add("WellUid", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("WellName", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("url", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("username", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("password", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("ServerName", System.Type.GetType("System.String"))

        tmpWellListTable.Columns.Add("SQLName", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("Address", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("DatabaseID", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("SQLUS", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("SQLPS", System.Type.GetType("System.String"))
        tmpWellListTable.Columns.Add("Status", System.Type.GetType("System.String"))

        'Make Primary Key
        tmpKey(0) = tmpWellListTable.Columns("WellUid")
        tmpWellListTable.PrimaryKey = tmpKey

        Return tmpWellListTable

    End Function
    ''' <summary>
    ''' Builds a one-column table keyed on TemplateName, so each template name can appear only once.
    ''' </summary>
    Public Function CreateTableLogTemplates() As DataTable

        ' The table name is spelled as it stands here, and code that looks the table up by name
        ' must use the same spelling.
        Dim tmpWellListTable As New DataTable("LogTempalates")
        Dim tmpKey(0) As DataColumn

        'Create Columns
        tmpWellListTable.Columns.Add("TemplateName", System.Type.GetType("System.String"))

        'Make Primary Key
        tmpKey(0) = tmpWellListTable.Columns("TemplateName")
        tmpWellListTable.PrimaryKey = tmpKey

        Return tmpWellListTable

    End Function

    ''' <summary>
    ''' Fills WellListTable from a named preset ("DemoJob", "RTLocalDB", "PRIRIREX-Test1",
    ''' "HawkEyeRTNav") or, for any other value, from a packed string. The table is created on first
    ''' use.
    ''' </summary>
    Public Function FillWellList(ByVal outString As String, Optional IPAddrOfSQLServerExpress As String = "") As Boolean

        Dim widthsArray() As String
        Dim outerLoopCount As Integer
        Dim rowCount As Integer
        Dim tmpRow As DataRow

        ' The module-level table is created lazily on the first call and reused after that.
        If WellListTable Is Nothing Then
            WellListTable = CreateWellListTable()
        End If
        ' Clearing first makes each call replace the list rather than append to it, so it always
        ' holds either one preset row or the rows of the packed string.
        WellListTable.Rows.Clear()

        If outString = "DemoJob" Then

            tmpRow = WellListTable.NewRow

            With tmpRow
                .Item("WellUid") = "Demo_Operator_Lease_1_1H"
                .Item("WellName") = "Demo_Operator_Lease_1_1H"
                .Item("url") = "http://127.0.0.1"
                .Item("username") = "admin"
                .Item("password") = "<demo-password>"
                ' DataTable column lookup by name ignores case when names are unique, so
                ' "servername" reaches the ServerName column. This preset leaves the SQL columns
                ' as DBNull.
                .Item("servername") = ""
            End With

            WellListTable.Rows.Add(tmpRow)

        ElseIf outString = "RTLocalDB" Then

            tmpRow = WellListTable.NewRow

            With tmpRow
                .Item("WellUid") = "bafbb90d-e03b-4378-8100-8a40ebe85156"
                .Item("WellName") = "Test Job - Simulator"
                ' GetSetting reads the stored StoreURL and falls back to the literal URL when no
                ' setting exists.
                .Item("url") = GetSetting(strAppName, "WITSML", "StoreURL", "https://witsml.welldata.net/witsml/wmls.asmx")
                .Item("username") = "demowitsml"
                .Item("password") = "<witsml-password>"
                .Item("servername") = "DemoServer"
                .Item("SQLName") = "LocalDB"
                ' The LocalDB server of the LocalDB setting, and its file under the drive's HawkEye folder.
                .Item("Address") = strSQLLocalDB
                ' In DebugMode a separate database file under RunningIDE is used, so runs from the
                ' IDE do not touch the normal data file.
                If DebugMode Then
                    .Item("DatabaseID") = DriveName & "HawkEye\Data\RunningIDE\RTLocal.hawkeye.mdf"
                Else
                    .Item("DatabaseID") = DriveName & "HawkEye\Data\RTLocal.hawkeye.mdf"
                End If
                .Item("SQLUS") = "empty"
                .Item("SQLPS") = "empty"
                .Item("Status") = "local"
            End With

            WellListTable.Rows.Add(tmpRow)
        ElseIf outString = "PRIRIREX-Test1" Then

            tmpRow = WellListTable.NewRow

            With tmpRow
                .Item("WellUid") = "PRIRIREX-Test1"
                .Item("WellName") = "PRIRIREX-Test1"
                .Item("url") = GetSetting(strAppName, "WITSML", "StoreURL", "https://witsml.welldata.net/witsml/wmls.asmx")
                .Item("username") = "UserName"
                .Item("password") = "PS"
                .Item("servername") = "ServerName"
                .Item("SQLName") = "SQLServerExpress"
                ' The SQL Server Express address comes only from the optional argument, so
                ' omitting it leaves Address as an empty string.
                .Item("Address") = IPAddrOfSQLServerExpress
                .Item("DatabaseID") = "HawkEyeRTNav"
                .Item("SQLUS") = "sa"
                .Item("SQLPS") = "<sql-password>"
                .Item("Status") = "local"
            End With

            WellListTable.Rows.Add(tmpRow)

        ElseIf outString = "HawkEyeRTNav" Then
            tmpRow = WellListTable.NewRow

            With tmpRow
                ' This preset shares its WellUid with the RTLocalDB preset, which is allowed
                ' because only one preset row exists at a time.
                .Item("WellUid") = "bafbb90d-e03b-4378-8100-8a40ebe85156"
                .Item("WellName") = "Test Job - Simulator"
                .Item("url") = GetSetting(strAppName, "WITSML", "StoreURL", "https://witsml.welldata.net/witsml/wmls.asmx")
                .Item("username") = "demowitsml"
                .Item("password") = "<witsml-password>"
                .Item("servername") = "DemoServer"
                .Item("SQLName") = "SQLServerExpress"
                ' The SQL address is read from the RTServerAddress setting, with the literal
                ' address as the fallback.
                .Item("Address") = GetSetting(strAppName, "Database", "RTServerAddress", "10.0.0.202")
                .Item("DatabaseID") = "HawkEyeRTNav"
                .Item("SQLUS") = "sa"
                .Item("SQLPS") = "<sql-password>"
                .Item("Status") = "local"
            End With

            WellListTable.Rows.Add(tmpRow)
        Else
            ' Rows are separated by "*&^%" and fields by "`~!}". For example,
            ' "u1`~!}n1`~!}...*&^%" yields "u1…" plus an empty trailing segment, and that empty
            ' segment is skipped by the Trim check.
            widthsArray = Split(outString, "*&^%")
            rowCount = -1
            If widthsArray.GetUpperBound(0) >= 0 Then
                For outerLoopCount = 0 To widthsArray.GetUpperBound(0)
                    If widthsArray(outerLoopCount).Trim <> "" Then
                        rowCount += 1
                        ' Each non-blank segment must hold at least twelve fields in the column
                        ' order below; fewer makes rowFields(11) throw IndexOutOfRangeException,
                        ' and a repeated WellUid makes Rows.Add throw because of the primary key.
                        Dim rowFields() As String = Split(widthsArray(outerLoopCount), "`~!}")
                        tmpRow = WellListTable.NewRow

                        With tmpRow
                            .Item("WellUid") = rowFields(0)
                            .Item("WellName") = rowFields(1)
                            .Item("url") = rowFields(2)
                            .Item("username") = rowFields(3)
                            .Item("password") = rowFields(4)
                            .Item("servername") = rowFields(5)

                            .Item("SQLName") = rowFields(6)
                            .Item("Address") = rowFields(7)
                            .Item("DatabaseID") = rowFields(8)
                            .Item("SQLUS") = rowFields(9)
                            .Item("SQLPS") = rowFields(10)
                            .Item("Status") = rowFields(11)

                        End With

                        WellListTable.Rows.Add(tmpRow)

                    End If
                Next
            End If

        End If

        ' True is returned whenever no exception escapes, so callers cannot tell an empty packed
        ' string from a filled list.
        Return True

    End Function

    Public Sub AddTestWell()

        ' The WMLS client is built from CurrentServer's URL and credentials, so CurrentServer must
        ' be set before this is called.
        Dim WITSML As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
        Dim xmlIn As String = ""
        Dim outString As String = ""
        Dim Status As Short = -1
        Dim SR As System.IO.StreamReader

        Dim str As System.IO.StreamWriter = Nothing

        Dim path As String = My.Application.Info.DirectoryPath & "\WITSML\TestWell\"

        Try

            'Delete trajectorys first.
            Call DeleteTrajectorys(curJob.welluid, "Survey_1", "")

            ' The existing trajectories of the current well's "Survey_1" wellbore are deleted just
            ' before this read and the result of that deletion is ignored. A missing file throws
            ' here and lands in the Catch below.
            SR = My.Computer.FileSystem.OpenTextFileReader(path & "GetTrajectory.xml")
            xmlIn = SR.ReadToEnd
            SR.Close()

            ' A Status of 1 is treated as success, and outString carries the server's message that
            ' is shown on failure.
            Status = WITSML.WMLS_AddToStore("trajectory", xmlIn, "", "", outString)
            If Status = 1 Then
                MessageBox.Show("Successfully updated trajectorys to the server.")
            Else
                MessageBox.Show("Status = " & Status & vbCrLf & "Message = " & outString & vbCrLf & "Failed to update trajectorys.")
                ' Exit Sub inside Try still runs the Finally block.
                Exit Sub
            End If

        Catch ex As Exception
            ' Exceptions from file access or the server are logged, and a message box is shown
            ' only in DebugMode, so in normal runs a failure is silent apart from the log.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "AddTestWell")
        Finally
            SR = Nothing
        End Try

    End Sub

    Public Sub AddTrajectorys()

        Dim WITSML As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
        Dim xmlIn As String = ""
        Dim outString As String = ""
        Dim Status As Short = -1
        Dim SR As System.IO.StreamReader
        Dim filename As String
        Dim str As System.IO.StreamWriter = Nothing

        ' The source file is read from this fixed folder rather than from the application folder.
        Dim path As String = "S:\Customers\ClientA\ProjectA\"

        Try

            'Delete trajectorys first.
            Call DeleteTrajectorys(curJob.welluid, "B-7334077", "")

            filename = path & "AddTrajectorys.xml"

            ' The existence check runs after the trajectories of wellbore "B-7334077" have been
            ' deleted, so a missing file still leaves that wellbore without trajectories and shows
            ' no message.
            If Not System.IO.File.Exists(filename) Then Exit Sub

            SR = My.Computer.FileSystem.OpenTextFileReader(filename)
            xmlIn = SR.ReadToEnd
            SR.Close()

            Status = WITSML.WMLS_AddToStore("trajectory", xmlIn, "", "", outString)
            If Status = 1 Then
                MessageBox.Show("Successfully updated trajectorys to the server.")
            Else
                MessageBox.Show("Status = " & Status & vbCrLf & "Message = " & outString & vbCrLf & "Failed to update trajectorys.")
                Exit Sub
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "AddTrajectorys")
        Finally
            SR = Nothing
        End Try

    End Sub

    Public Sub DeleteWells()

        Dim objWells = DirectCast(GetDataFromServer("", "", "", "", "welllist", ""), WITSML_1_3_1_1.obj_wells)
        If objWells.well.Count <= 1 Then Exit Sub

        Dim DbIndex As Integer = -1
        Dim wellUid As String = ""
        Dim wellName As String = ""

        For NextWell As Integer = 0 To objWells.well.Count - 1
            wellUid = objWells.well(NextWell).uid
            wellName = objWells.well(NextWell).name

            ' The current well is skipped, so it survives even when it is the only well that the
            ' list would otherwise clear.
            If wellUid = curJob.welluid Then Continue For

            ' The well itself is deleted only when all of its wellbores were removed.
            ' DeleteOneWell then asks for confirmation once for each well.
            If DeleteWellbores(wellUid) Then
                DeleteOneWell(wellUid, wellName)
            End If

        Next

    End Sub
    Public Sub DeleteOneWell(ByVal deleteWellUid As String, ByVal deleteWellname As String)

        ' This guard also protects callers other than DeleteWells from removing the well that is
        ' open in the job.
        If deleteWellUid = curJob.welluid Then
            MessageBox.Show("The selected well is the current well, so you can not delete it.", "Delete Well")
            Exit Sub
        End If

        ' Button2, which is No, is the default, so pressing Enter cancels the deletion.
        Dim res = MessageBox.Show("Do you really want to delete the well """ & deleteWellname & """ from the server?", "Delete Well", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If res = DialogResult.No Then Exit Sub

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        ' The well is selected by a "key|value" pair, and Status is filled by DeleteObject, with 1
        ' counted as success.
        WITSML.DeleteObject("well", "Delete_Well", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                            GetType(WITSML_1_3_1_1.obj_wells), Status, outString,
                            {"uidWell|" & deleteWellUid}, 1)
        If Status = 1 Then
            MessageBox.Show("Successfully deleted the well """ & deleteWellname & """ from the server.")
        Else
            MessageBox.Show("Failed to delete the well """ & deleteWellname & """ from the server.")
        End If

    End Sub

    Public Function DeleteWellbores(ByVal WellUid As String) As Boolean

        Dim deleteWellBoresOK As Boolean = False

        Dim objWellbores = DirectCast(GetDataFromServer(WellUid, "", "", "", "GetWellbore_List", ""), WITSML_1_3_1_1.obj_wellbores)

        ' A missing or empty wellbore list counts as success, so an empty well can go straight on
        ' to deletion.
        If objWellbores Is Nothing OrElse objWellbores.wellbore Is Nothing OrElse objWellbores.wellbore.Count = 0 Then
            Return True
        End If

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        ' Success requires every wellbore to be deleted. For example, with three wellbores where
        ' one delete fails, Count ends at 2, which is not 3, so the method returns False and
        ' DeleteWells keeps the well.
        Dim Total As Integer = objWellbores.wellbore.Count
        Dim Count As Integer = 0

        For NextBore As Integer = 0 To Total - 1
            Dim deleteWellboreUid As String = objWellbores.wellbore(NextBore).uid
            Dim OK1 As Boolean = DeleteTargets(WellUid, deleteWellboreUid)
            Dim OK2 As Boolean = DeleteTrajectorys(WellUid, deleteWellboreUid, "")
            Dim OK3 As Boolean = DeleteFormationMarkers(WellUid, deleteWellboreUid)
            Dim OK4 As Boolean = DeleteWBGeometrys(WellUid, deleteWellboreUid)
            Dim OK5 As Boolean = DeleteLogs(WellUid, deleteWellboreUid)
            Dim OK6 As Boolean = DeleteMessages(WellUid, deleteWellboreUid)
            ' The wellbore is deleted only when each result combined here is True. Any False skips
            ' the delete, leaves Count short and makes the whole method return False.
            Dim OK As Boolean = (OK1 And OK2 And OK3 And OK4 And OK5)

            If OK Then
                ' The selector takes uidWell from the wellbore object returned by the server
                ' rather than from the WellUid argument.
                WITSML.DeleteObject("wellbore", "Delete_Wellbore", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                                    GetType(WITSML_1_3_1_1.obj_wellbores), Status, outString,
                                    {"uidWell|" & objWellbores.wellbore(NextBore).uidWell, "uidWellbore|" & objWellbores.wellbore(NextBore).uid}, 1)
                If Status = 1 Then
                    Count += 1
                End If
            End If
        Next

        If Total = Count Then
            ' Each child Delete function can also show its own success box, so one wellbore may
            ' produce several messages before this one.
            Call MessageBox.Show("Successfully deleted all wellbores in the well """ & WellUid & """")
            deleteWellBoresOK = True
            Return deleteWellBoresOK
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' With TrajUid empty, every trajectory in the wellbore is deleted and success means all
    ''' deletes returned 1. Otherwise only the first trajectory with a matching uid is deleted and
    ''' its Status decides the result at once.
    ''' </summary>
    Public Function DeleteTrajectorys(ByVal WellUid As String, ByVal WellboreUid As String, Optional ByVal TrajUid As String = "") As Boolean

        Dim deleteTrajectorysOK As Boolean = False
        Dim objTrajectorys = DirectCast(GetDataFromServer(WellUid, WellboreUid, "", "", "GetTrajectory_List", ""), WITSML_1_3_1_1.obj_trajectorys)

        ' An empty or missing list returns True in both modes, even when a particular TrajUid was
        ' asked for.
        If objTrajectorys Is Nothing OrElse objTrajectorys.trajectory Is Nothing OrElse objTrajectorys.trajectory.Count = 0 Then Return True

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1
        Dim Total As Integer = objTrajectorys.trajectory.Count
        Dim Count As Integer = 0

        For nextBore As Integer = 0 To Total - 1

            If TrajUid = "" Then
                With objTrajectorys.trajectory(nextBore)
                    WITSML.DeleteObject("trajectory", "Delete_Trajectory", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), Status, outString, {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uid|" & .uid}, 1)
                End With
                If Status = 1 Then
                    Count += 1
                End If
            ElseIf objTrajectorys.trajectory(nextBore).uid = TrajUid Then
                With objTrajectorys.trajectory(nextBore)
                    WITSML.DeleteObject("trajectory", "Delete_Trajectory", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password, GetType(WITSML_1_3_1_1.obj_trajectorys), Status, outString, {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uid|" & .uid}, 1)
                End With
                If Status = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If

        Next

        ' This point is reached only in delete-all mode or when no uid matched; it returns True
        ' only if all Total deletes succeeded.
        If Total = Count Then
            deleteTrajectorysOK = True
            Return deleteTrajectorysOK
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Follows the same pattern as the other child deletions: list the targets of one wellbore,
    ''' delete each one, and return True only if every delete returned Status 1 or the list was
    ''' empty.
    ''' </summary>
    Public Function DeleteTargets(ByVal WellUid As String, ByVal WellboreUid As String) As Boolean

        Dim deleteTargetsOK As Boolean = False
        Dim objTargets = DirectCast(GetDataFromServer(WellUid, WellboreUid, "", "", "GetTarget_List", ""), WITSML_1_3_1_1.obj_targets)

        If objTargets Is Nothing OrElse objTargets.target Is Nothing OrElse objTargets.target.Count = 0 Then
            Return True
        End If

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        Dim Total As Integer = objTargets.target.Count
        Dim Count As Integer = 0

        For nextBore As Integer = 0 To Total - 1
            With objTargets.target(nextBore)
                ' The target's own uid is sent under the key "uidtarget", while the other object
                ' kinds use "uid".
                WITSML.DeleteObject("target", "Delete_Target", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                                    GetType(WITSML_1_3_1_1.obj_targets), Status, outString,
                                    {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uidtarget|" & .uid}, 1)
            End With
            If Status = 1 Then
                Count += 1
            End If
        Next

        If Total = Count Then
            ' A message box appears for each wellbore whose targets were all deleted, which
            ' includes wellbores that had only one target.
            Call MessageBox.Show("Successfully deleted all targets in the wellbore """ & WellboreUid & """")
            deleteTargetsOK = True
            Return deleteTargetsOK
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Deletes every formation marker of one wellbore. An empty list returns True, and one failed
    ''' delete makes the result False without stopping the remaining deletes.
    ''' </summary>
    Public Function DeleteFormationMarkers(ByVal WellUid As String, ByVal WellboreUid As String) As Boolean

        Dim deleteFormationMarkersOK As Boolean = False
        Dim objFormationMarkers = DirectCast(GetDataFromServer(WellUid, WellboreUid, "", "", "GetFormationMarker_List", ""), WITSML_1_3_1_1.obj_formationMarkers)

        If objFormationMarkers Is Nothing OrElse objFormationMarkers.formationMarker Is Nothing OrElse objFormationMarkers.formationMarker.Count = 0 Then
            Return True
        End If

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        Dim Total As Integer = objFormationMarkers.formationMarker.Count
        Dim Count As Integer = 0

        ' Each marker is deleted on its own with its uidWell, uidWellbore and uid, and the loop
        ' goes on after a failure so that as many markers as possible are removed.
        For nextBore As Integer = 0 To Total - 1
            With objFormationMarkers.formationMarker(nextBore)
                WITSML.DeleteObject("formationMarker", "Delete_FormationMarker", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                                    GetType(WITSML_1_3_1_1.obj_formationMarkers), Status, outString,
                                    {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uid|" & .uid}, 1)
            End With
            If Status = 1 Then
                Count += 1
            End If
        Next

        If Total = Count Then
            Call MessageBox.Show("Successfully deleted all formationMarkers in the wellbore """ & WellboreUid & """")
            deleteFormationMarkersOK = True
            Return deleteFormationMarkersOK
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Deletes every wellbore geometry of one wellbore with the same all-or-nothing result used for
    ''' the other object kinds.
    ''' </summary>
    Public Function DeleteWBGeometrys(ByVal WellUid As String, ByVal WellboreUid As String) As Boolean

        Dim deleteWBGeometrysOK As Boolean = False
        Dim objWBGeometrys = DirectCast(GetDataFromServer(WellUid, WellboreUid, "", "", "GetWBGeometry_List", ""), WITSML_1_3_1_1.obj_wbGeometrys)

        If objWBGeometrys Is Nothing OrElse objWBGeometrys.wbGeometry Is Nothing OrElse objWBGeometrys.wbGeometry.Count = 0 Then
            Return True
        End If

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        Dim Total As Integer = objWBGeometrys.wbGeometry.Count
        Dim Count As Integer = 0

        ' For example, two geometries where the second delete fails leave Count at 1 against a
        ' Total of 2, so False is returned and no message is shown.
        For nextBore As Integer = 0 To Total - 1
            With objWBGeometrys.wbGeometry(nextBore)
                WITSML.DeleteObject("wbGeometry", "Delete_WBGeometry", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                                    GetType(WITSML_1_3_1_1.obj_wbGeometrys), Status, outString,
                                    {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uid|" & .uid}, 1)
            End With
            If Status = 1 Then
                Count += 1
            End If
        Next

        If Total = Count Then
            Call MessageBox.Show("Successfully deleted all wbGeometrys in the wellbore """ & WellboreUid & """")
            deleteWBGeometrysOK = True
            Return deleteWBGeometrysOK
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Deletes every log of one wellbore, counting only deletes that returned Status 1.
    ''' </summary>
    Public Function DeleteLogs(ByVal WellUid As String, ByVal WellboreUid As String) As Boolean

        Dim deleteLogsOK As Boolean = False
        Dim objLogs = DirectCast(GetDataFromServer(WellUid, WellboreUid, "", "", "GetLog_List", ""), WITSML_1_3_1_1.obj_logs)

        If objLogs Is Nothing OrElse objLogs.log Is Nothing OrElse objLogs.log.Count = 0 Then Return True

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        Dim Total As Integer = objLogs.log.Count
        Dim Count As Integer = 0

        For nextBore As Integer = 0 To Total - 1

            With objLogs.log(nextBore)
                ' Logs are selected by well, wellbore and log uid, so the whole log object is
                ' removed rather than a range of its data.
                WITSML.DeleteObject("log", "Delete_log", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                                    GetType(WITSML_1_3_1_1.obj_logs), Status, outString,
                                    {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uid|" & .uid}, 1)
            End With

            If Status = 1 Then
                Count += 1
            End If

        Next

        If Total = Count Then
            Call MessageBox.Show("Successfully deleted all logs in the wellbore """ & WellboreUid & """")
            deleteLogsOK = True
            Return deleteLogsOK
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Deletes every message of one wellbore with the same counting rule as the other object kinds.
    ''' </summary>
    Public Function DeleteMessages(ByVal WellUid As String, ByVal WellboreUid As String) As Boolean

        Dim deleteMessagesOK As Boolean = False
        Dim objMessages = DirectCast(GetDataFromServer(WellUid, WellboreUid, "", "", "GetMessage_List", ""), WITSML_1_3_1_1.obj_messages)

        If objMessages Is Nothing OrElse objMessages.message Is Nothing OrElse objMessages.message.Count = 0 Then Return True

        Dim WITSML As New WITSML()
        Dim outString As String = ""
        Dim Status As Short = -1

        Dim Total As Integer = objMessages.message.Count
        Dim Count As Integer = 0

        For nextBore As Integer = 0 To Total - 1

            With objMessages.message(nextBore)
                WITSML.DeleteObject("message", "Delete_Message", CurrentServer.URL, CurrentServer.Username, CurrentServer.Password,
                                    GetType(WITSML_1_3_1_1.obj_messages), Status, outString,
                                    {"uidWell|" & .uidWell, "uidWellbore|" & .uidWellbore, "uid|" & .uid}, 1)
            End With

            If Status = 1 Then
                Count += 1
            End If

        Next

        ' The success box appears only when the count matches the total, so a partial failure is
        ' silent here.
        If Total = Count Then
            Call MessageBox.Show("Successfully deleted all messages in the wellbore """ & WellboreUid & """")
            deleteMessagesOK = True
            Return deleteMessagesOK
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Loads the field, project, structure and slot tables from the database into frm3D's dataset.
    ''' It then adds one slot, the working well's, to colWells along with its elevation and
    ''' coordinates.
    ''' </summary>
    Public Sub AddWorkingWellToColWells()

        'Make sure that the current "working well" is added to the colWells collection.

        frm3D.WinFieldTableAdapter.Connection.ConnectionString = ConnectString
        ' The connection strings are set before the Fill calls so that all four tables load from
        ' the database named by ConnectString.
        frm3D.TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
        frm3D.StructTableAdapter.Connection.ConnectionString = ConnectString
        frm3D.SlotsTableAdapter.Connection.ConnectionString = ConnectString

        Call frm3D.WinFieldTableAdapter.Fill(frm3D.DataSet_Target.WinField)
        Call frm3D.TblProjectsTableAdapter.Fill(frm3D.DataSet_Target.tblProjects)
        Call frm3D.StructTableAdapter.Fill(frm3D.DataSet_Target.Struct)
        Call frm3D.SlotsTableAdapter.Fill(frm3D.DataSet_Target.Slots)

        Dim CurrentTime As DateTime = Now

        'This is the first place that the colWells collection is getting filled for the application, so lets fill it from the database.
        If frm3D.DataSet_Target.Slots.Rows.Count = 0 Then Exit Sub   ' --------------------------------->

        Dim Found As Boolean = False

        Dim targetSlotRow As DataRow = Nothing

        ' The loop does not stop at a match, so when several slots qualify, the last matching row
        ' is the one used.
        For nextWell As Integer = 0 To frm3D.DataSet_Target.Slots.Rows.Count - 1
            With frm3D.DataSet_Target.Slots.Rows(nextWell)

                If Not IsDBNull(.Item("welluid")) Then
                    ' When UseLocalServer_RT is set, the slot is matched on the demo well uid
                    ' instead of the current job's well uid.
                    If UseLocalServer_RT Then
                        If .Item("welluid") = "Demo_Operator_Lease_1_1H" Then
                            targetSlotRow = frm3D.DataSet_Target.Slots.Rows(nextWell)
                            Found = True
                        Else
                            Dim skippedWell As String = ""
                        End If
                    Else
                        If .Item("welluid") = curJob.welluid Then
                            targetSlotRow = frm3D.DataSet_Target.Slots.Rows(nextWell)
                            Found = True
                        End If
                    End If
                End If

            End With

        Next

        ' Without a matching slot, the first slot row is used.
        If Not Found AndAlso frm3D.DataSet_Target.Slots.Rows.Count > 0 Then
            'We get here when we only want one well in the list.
            targetSlotRow = frm3D.DataSet_Target.Slots.Rows(0)
        End If

        ' The structure that owns the slot supplies the fallback elevation, so a slot without a
        ' structure row is not added.
        If targetSlotRow Is Nothing Then Exit Sub     ' ---------------------------->

        If frm3D.DataSet_Target.Struct.Rows.Count = 0 Then Exit Sub

        ' FindByStruct_ID looks the slot's Struct_ID up by primary key and returns Nothing when
        ' there is no such structure.
        Dim targetStructRow As DataRow = frm3D.DataSet_Target.Struct.FindByStruct_ID(targetSlotRow.Item("Struct_ID"))
        If targetStructRow Is Nothing Then Exit Sub   '-------------------------------------------------------->

        Dim Elev As Double

        ' A non-null dbl1 on the slot overrides the structure's Elevation. For example, if the
        ' structure's Elevation is 100 and dbl1 is 112.5, 112.5 is used.
        If IsDBNull(targetSlotRow.Item("dbl1")) Then
            Elev = targetStructRow.Item("Elevation")
        Else
            Elev = targetSlotRow.Item("dbl1")
        End If

        'This is the first place that the colWells collection is getting filled for the application, so lets fill it from the database.
        With targetSlotRow
            ' The well uid passed is always curJob.welluid, even when the row was matched on the
            ' demo uid or taken as the first slot by the fallback.
            colWells.Add(
                .Item("Slot_ID"), .Item("struct_id"), curJob.welluid, .Item("Slot_Name"), Nothing, True, True, Elev, .Item("easting"), .Item("northing"), "", ""
            )
        End With

    End Sub

End Module
