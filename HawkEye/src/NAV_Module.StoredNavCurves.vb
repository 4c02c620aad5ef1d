' Reads and writes navigation curves in SQL Server through RTConnect and drives a progress form on
' frm3D's thread. The virtual curve lives in NavVirtualCurve in one row per job, keyed by pdtID,
' an objID of indexWorkCurve & "_" & timeloguid, and the fixed StartDepth -9999.95. The update
' path inserts that row if it is missing before it updates it, and the history read looks for the
' same key. Both virtual-curve readers load the VC_ module globals from the row, and the update
' writes those globals back, so they carry the running averages between saves. The drill curve is
' only ever appended to NavDrillCurve, and the newest TimeStamp is read back.
Imports Ab3d.Utilities
Imports Newtonsoft.Json
Imports System.Data.Linq.SqlClient
Imports SurveyNavMode
Imports System.Data.SqlClient
Imports SmartControls
Imports Ab3d


Partial Module NAV_Module

#Region "Navigation"
    ''' <summary>
    ''' A new progress form, made on frm3D's thread when called from another: Mono drives every window through one
    ''' X connection, and a form made on a second thread locks it with frm3D's. The thread is asked of frm3D's right pane,
    ''' whose handle is made before frm3D's Load: while Load runs, frm3D itself answers InvokeRequired False on every thread.
    ''' </summary>
    Public Function NewFormProgress() As ProgressInfo
        ' Invoke runs this same function again on RightTab's thread, where InvokeRequired is
        ' False, so the second pass builds the form there; Invoke returns Object, which is
        ' converted back to ProgressInfo on return.
        If LT_Viewer.frm3D.RightTab.InvokeRequired Then Return LT_Viewer.frm3D.RightTab.Invoke(New Func(Of ProgressInfo)(AddressOf NewFormProgress))
        Return New ProgressInfo
    End Function

    ''' <summary>
    ''' Shows the progress form with an empty bar and the first message. Left and Top are
    ''' applied only for FormStartPosition.Manual. Any other style except CenterScreen falls
    ''' back to CenterParent. From another thread the form is set up and shown on frm3D's thread.
    ''' </summary>
    Public Sub SetupFormProgress(ByRef frmProgress As ProgressInfo, startPositionStyle As FormStartPosition, intLeft As Integer,
                           intTop As Integer, strFirstMessage As String)
        Try
            If LT_Viewer.frm3D.RightTab.InvokeRequired Then
                ' VB does not allow a ByRef parameter inside a lambda, so the reference is copied
                ' to a local before it is captured.
                Dim frm As ProgressInfo = frmProgress
                ' Invoke is synchronous, so the form is already set up and shown when this
                ' returns; the Return stops the body from running a second time on the worker
                ' thread.
                LT_Viewer.frm3D.RightTab.Invoke(New MethodInvoker(Sub() SetupFormProgress(frm, startPositionStyle, intLeft, intTop, strFirstMessage)))
                Return
            End If
            SetControlText(frmProgress.lblMessage, strFirstMessage)

            ' StartPosition must be Manual before Show, or Windows Forms ignores the Left and Top
            ' that follow.
            If startPositionStyle = FormStartPosition.Manual Then
                frmProgress.StartPosition = FormStartPosition.Manual
                frmProgress.Left = intLeft
                frmProgress.Top = intTop
            ElseIf startPositionStyle = FormStartPosition.CenterParent Then
                frmProgress.StartPosition = FormStartPosition.CenterParent
            ElseIf startPositionStyle = FormStartPosition.CenterScreen Then
                frmProgress.StartPosition = FormStartPosition.CenterScreen
            Else
                frmProgress.StartPosition = FormStartPosition.CenterParent
            End If

            SetControlIntegerValue(frmProgress.ProgressBar1, 0)

            ' Show is modeless. DoEvents lets the form paint now, before the caller goes back to
            ' its long-running work on this thread.
            frmProgress.Show()

            Application.DoEvents()
        Catch ex As Exception
            ' Failures are logged and swallowed, so the caller cannot tell whether the form
            ' appeared; the message box appears only in DebugMode.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SetupFromProgress")
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the progress form and pumps the message loop. An empty first message leaves
    ''' the current label text as it is, but the second label is always overwritten, so passing
    ''' "" clears it. From another thread the changes are passed to the form's thread, which paints them.
    ''' </summary>
    Public Sub UpdateContentFromProgress(ByRef frmProgress As ProgressInfo, strFirstMessage As String,
                                    strSecondMessage As String, percent As Integer)
        Try
            If strFirstMessage <> "" Then SetControlText(frmProgress.lblMessage, strFirstMessage)
            SetControlText(frmProgress.lblSecondContent, strSecondMessage)
            SetControlIntegerValue(frmProgress.ProgressBar1, percent)

            ' Application.DoEvents pumps only the calling thread's queue, so it is skipped off the
            ' form's thread, where it would not repaint the form.
            If Not frmProgress.InvokeRequired Then Application.DoEvents()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateContentFromProgress")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one audit row to ChangesLog and returns True on success. It returns False without
    ''' writing in Field usage and while LT_Viewer is applying changes from the server. The stored
    ''' time comes from the server clock in UTC through GETUTCDATE.
    ''' </summary>
    Public Function RT_LogChange(TableChange As String, TimeChange As Date, ObjectID As Object, ObjectName As String, CodeChange As Integer, Comment As String) As Boolean
        If intViewer = TypeUsage.Field Then Return False
        If LT_Viewer.UpdatingChangesFromServer Then Return False

        Dim SafeTime As Date = Now
        Dim rtConnection As New SqlClient.SqlConnection(RTConnect)

        Try
            OpenSQL_Connection(rtConnection)
            ' CodeChange is an Integer, so it is spliced into the text as plain digits, while
            ' every other value goes in as a parameter.
            Dim strCommand As String = "INSERT INTO ChangesLog (Id, TableChange, TimeChange, ObjectID, ObjectName, UsernameChange, MachineChange, CodeChange, Comment) " &
                                    "Values (@Id, @TableChange, GETUTCDATE(), @ObjectID, @ObjectName, @UsernameChange, @MachineChange, " & CodeChange & ", @Comment)"

            Dim command As New SqlClient.SqlCommand(strCommand, rtConnection)
            ' Each nullable string is turned into "" by If(), but ObjectID.ToString throws on
            ' Nothing; the Catch logs that and the function returns False.
            command.Parameters.AddWithValue("@Id", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@TableChange", TableChange.ToLower)
            command.Parameters.AddWithValue("@ObjectID", ObjectID.ToString)
            command.Parameters.AddWithValue("@ObjectName", If(ObjectName, ""))
            command.Parameters.AddWithValue("@UsernameChange", If(UserID, ""))
            command.Parameters.AddWithValue("@MachineChange", If(MachineName, ""))
            command.Parameters.AddWithValue("@Comment", If(Comment, ""))
            command.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RTLogChange")

            Return False
        Finally
            ' Finally closes the connection on every path, including the early Return True.
            CloseSQL_Connection(rtConnection)
        End Try
    End Function

    ''' <summary>
    ''' Loads the newest NavVirtualCurve row for the current work curve, restores the VC_ globals
    ''' from it and deserializes its binary blob. OutList is set, with True returned, only when the
    ''' stored list reaches deeper than the last real survey of the working hole; on every other
    ''' path OutList is left unchanged and False is returned.
    ''' </summary>
    Public Function GetHistoryVirtList_FastSerializedData(IsCompressData As Boolean, ByRef OutList As List(Of clsQuickSurvey)) As Boolean
        Dim command As SqlCommand = Nothing
        Dim rtConnection As New SqlConnection(RTConnect)

        Try
            Dim SafeTime As Date = Now
            Dim ObjID As String = indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid
            Dim StartDepth As Double = -9999.95
            Dim sqlString As String = ""

            rtConnection.Open()

            ' The key (pdtID, objID, StartDepth -9999.95) is the same one
            ' UpdateNAVVirtualCurve_FastSerializedData writes, and ORDER BY DateTimeModified DESC
            ' picks the latest row if there are several.
            sqlString = "SELECT top(1) * FROM NavVirtualCurve WHERE ID = @ID AND objID = @ObjID AND StartDepth = @StartDepth ORDER BY DateTimeModified DESC"
            command = New SqlCommand(sqlString, rtConnection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@ObjID", ObjID)
            command.Parameters.AddWithValue("@StartDepth", -9999.95)
            Dim reader As SqlDataReader = command.ExecuteReader()
            If reader.HasRows Then
                reader.Read()

                ' The WHERE clause already fixes StartDepth at -9999.95, so this just reads back
                ' that value.
                If Not IsDBNull(reader.Item("StartDepth")) Then StartDepth = reader.Item("StartDepth")

                ' The VC_ globals are overwritten here, before the blob is checked, so they change
                ' even when the function later returns False.
                If Not IsDBNull(reader.Item("PreAvgRotRPM")) Then VC_PreAvgRotRPM = reader.Item("PreAvgRotRPM")
                If Not IsDBNull(reader.Item("PreAvgRotTorque")) Then VC_PreAvgRotTorque = reader.Item("PreAvgRotTorque")
                If Not IsDBNull(reader.Item("PreAvgRotROP")) Then VC_PreAvgRotROP = reader.Item("PreAvgRotROP")
                If Not IsDBNull(reader.Item("PreAvgSlideRPM")) Then VC_PreAvgSlideRPM = reader.Item("PreAvgSlideRPM")
                If Not IsDBNull(reader.Item("PreAvgSlideTorque")) Then VC_PreAvgSlideTorque = reader.Item("PreAvgSlideTorque")
                If Not IsDBNull(reader.Item("PreAvgSlideROP")) Then VC_PreAvgSlideROP = reader.Item("PreAvgSlideROP")
                If Not IsDBNull(reader.Item("AvgRPM")) Then VC_AverageRPM = reader.Item("AvgRPM")
                If Not IsDBNull(reader.Item("AvgTorque")) Then VC_AverageTorque = reader.Item("AvgTorque")
                If Not IsDBNull(reader.Item("AvgROP")) Then VC_AverageROP = reader.Item("AvgROP")
                If Not IsDBNull(reader.Item("intLastMode")) Then VC_intLastMode = reader.Item("intLastMode")

                ' A row that exists with a NULL blob, such as the bare row the update path
                ' inserts, counts as no history.
                If IsDBNull(reader.Item("FastSerializedData")) Then
                    Return False
                End If

                Dim DataPoints As Byte() = reader.Item("FastSerializedData")
                If DataPoints Is Nothing OrElse DataPoints.GetUpperBound(0) < 0 Then Return False

                Dim VirtList As List(Of clsQuickSurvey) = New List(Of clsQuickSurvey)
                ' IsCompressData is passed straight to ReadFastSerializer, which fills VirtList; a
                ' False result stops here with OutList untouched.
                Dim isSuccess As Boolean = ReadFastSerializer(DataPoints, VirtList, IsCompressData)
                If Not isSuccess Then Return False

                If VirtList.Count > 0 Then
                    ' The hole counts as existing only when indexWorkCurve is not -1, CurXSurveys
                    ' holds that index and the survey has at least one station; the
                    ' If(...,True,False) is the same as the condition itself.
                    Dim isExistingHole As Boolean = (If(indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0, True, False))
                    If isExistingHole Then
                        Dim latestSurveyMD As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD

                        Dim latestVirtMD As Double = VirtList(VirtList.Count - 1).MD
                        ' The comparison is strict. If the last survey MD is 2500, a stored list
                        ' ending at 2530 is returned, but one ending at 2500 is rejected.
                        If latestVirtMD > latestSurveyMD Then
                            OutList = VirtList
                            Return True
                        Else
                            Return False
                        End If

                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetHistoryVirtList_FastSerializedData")

            Return False
        Finally
            ' Closing the connection also ends the open reader, which is never closed on its own.
            If command IsNot Nothing Then command.Dispose()
            If rtConnection IsNot Nothing Then
                rtConnection.Close()
                rtConnection = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Saves the binary virtual curve together with EndDepth and the current VC_ globals into the
    ''' job's keyed NavVirtualCurve row. It first inserts a bare row if none exists, then updates
    ''' it, so the UPDATE always has a target. An empty or Nothing array shows a message box in
    ''' every mode, not just DebugMode.
    ''' </summary>
    Public Sub UpdateNAVVirtualCurve_FastSerializedData(arrByte As Byte(), CompressData As Boolean, EndDepth As Double)
        If arrByte Is Nothing OrElse arrByte.GetUpperBound(0) < 0 Then
            MessageBox.Show("No valid data.")
            Return
        End If

        Dim allDetails As String = ""
        Dim startTime As Date = Now
        ' showInterval and showTotal are fixed at False here, so the GetInterval calls and the
        ' total-time message box never run.
        Dim showInterval As Boolean = False

        Dim startTimeAll As Date = Now
        Dim showTotal As Boolean = False

        Dim strCommand As String = ""
        Dim strInsert As String = ""
        Dim command As SqlCommand = Nothing
        Dim rtConnection As New SqlConnection(RTConnect)

        Try
            rtConnection.Open()
            If showInterval Then GetInterval("Open Connection", startTime, allDetails)

            Dim ObjID As String = indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid

            strCommand = "SELECT TOP(1) StartDepth FROM NavVirtualCurve WHERE ID = @ID AND objID = @ObjID AND StartDepth = @StartDepth ORDER BY DateTimeModified DESC"
            command = New SqlCommand(strCommand, rtConnection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@ObjID", ObjID)
            command.Parameters.AddWithValue("@StartDepth", -9999.95)
            Dim reader As SqlDataReader = command.ExecuteReader()

            ' A SqlConnection allows only one open reader, so the reader is closed on both
            ' branches before another command runs on the connection.
            If reader.HasRows Then
                reader.Close()
            Else
                reader.Close()

                ' DateTimeCreated is written as a UTC ISO-8601 text literal with milliseconds,
                ' built on the client rather than taken from the server clock.
                strInsert = "INSERT INTO NavVirtualCurve (ID, objID, StartDepth, DateTimeCreated) VALUES (@ID, @ObjID, @StartDepth, '" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") & "' )"
                command = New SqlCommand(strInsert, rtConnection)
                command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
                command.Parameters.AddWithValue("@ObjID", ObjID)
                command.Parameters.AddWithValue("@StartDepth", -9999.95)
                Dim numRowAll As Integer = command.ExecuteNonQuery()
            End If

            Dim sqlTime As Date = Now

            ' Update failures are logged by this inner Catch and go no further, so they never
            ' reach the outer DebugMode message box.
            Try
                ' Setting DateTimeModified to UTC now makes this row come first in the DESC
                ' ordering that both readers use.
                Dim strUpdate As String = "UPDATE NavVirtualCurve SET FastSerializedData = @ArrByte, DateTimeModified = '" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") &
                    "', EndDepth = @EndDepth, PreAvgRotRPM = @PreAvgRotRPM, PreAvgRotTorque = @PreAvgRotTorque, PreAvgRotROP = @PreAvgRotROP" &
                    ", PreAvgSlideRPM = @PreAvgSlideRPM, PreAvgSlideTorque = @PreAvgSlideTorque, PreAvgSlideROP = @PreAvgSlideROP" &
                    ", AvgRPM = @AvgRPM, AvgTorque = @AvgTorque, AvgROP = @AvgROP, intLastMode = @intLastMode" &
                    " WHERE ID = @ID AND objID = @ObjID AND StartDepth = @StartDepth "


                Dim updateCommand As New SqlCommand(strUpdate, rtConnection)
                ' The byte array goes in through an explicit SqlParameter, whose type is inferred
                ' as VarBinary from the value.
                updateCommand.Parameters.Add(New SqlParameter("@ArrByte", arrByte))
                updateCommand.Parameters.AddWithValue("@EndDepth", EndDepth)
                updateCommand.Parameters.AddWithValue("@PreAvgRotRPM", VC_PreAvgRotRPM)
                updateCommand.Parameters.AddWithValue("@PreAvgRotTorque", VC_PreAvgRotTorque)
                updateCommand.Parameters.AddWithValue("@PreAvgRotROP", VC_PreAvgRotROP)
                updateCommand.Parameters.AddWithValue("@PreAvgSlideRPM", VC_PreAvgSlideRPM)
                updateCommand.Parameters.AddWithValue("@PreAvgSlideTorque", VC_PreAvgSlideTorque)
                updateCommand.Parameters.AddWithValue("@PreAvgSlideROP", VC_PreAvgSlideROP)
                updateCommand.Parameters.AddWithValue("@AvgRPM", VC_AverageRPM)
                updateCommand.Parameters.AddWithValue("@AvgTorque", VC_AverageTorque)
                updateCommand.Parameters.AddWithValue("@AvgROP", VC_AverageROP)
                updateCommand.Parameters.AddWithValue("@intLastMode", VC_intLastMode)
                updateCommand.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
                updateCommand.Parameters.AddWithValue("@ObjID", ObjID)
                ' Every row matching the key is updated; since the insert above runs only when
                ' none exists, there is normally just one.
                updateCommand.Parameters.AddWithValue("@StartDepth", -9999.95)
                Dim numRow As Integer = updateCommand.ExecuteNonQuery()

                Dim abc As String = ""
            Catch ex As Exception
                LogException(ex, "", "")
            Finally
            End Try

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateNAVVirtualCurve")
        Finally
            If command IsNot Nothing Then command.Dispose()

            rtConnection.Close()
            rtConnection = Nothing

            If showTotal Then
                Dim totalTime = Now - startTimeAll
                MessageBox.Show(allDetails, "Total time: " & totalTime.TotalSeconds & " s.")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest stored drill curve for the current work curve, only in NAV usage. It
    ''' returns Nothing when there is no row, the blob is NULL or empty, deserialization fails or
    ''' the curve has fewer than two stations. The early Returns inside Try still pass through
    ''' Finally, which closes the connection.
    ''' </summary>
    Public Function ReadNAVDrillCurve() As XSurv
        If intViewer <> TypeUsage.NAV Then Return Nothing
        Dim startTime As Date = Now
        Dim showInterval As Boolean = False
        Dim nRestoreTurnCount As Integer = -1

        Dim rtConnection As New SqlConnection(RTConnect)
        Dim command As SqlClient.SqlCommand
        Dim reader As SqlClient.SqlDataReader
        Dim sql As String
        Dim lastSurveyTime As Date = New Date

        Dim sHeaderString As String = ""

        Try
            ' objID has the same form as in the virtual-curve table, and the newest TimeStamp wins
            ' because SaveDataToNavDrillCurve only ever appends rows.
            sql = "SELECT TOP(1) SerializedData FROM NavDrillCurve WHERE ID = @ID AND objid = @ObjID ORDER BY TimeStamp DESC"

            OpenSQL_Connection(rtConnection)
            command = New SqlClient.SqlCommand(sql, rtConnection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@ObjID", indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid)
            reader = command.ExecuteReader()

            If reader.HasRows Then
                reader.Read()

                If Not IsDBNull(reader.Item("SerializedData")) Then
                    Dim arrByte As Byte() = reader.Item("SerializedData")
                    If arrByte Is Nothing OrElse arrByte.GetUpperBound(0) < 0 Then Return Nothing

                    Dim DrillCurve As New XSurv
                    ' This overload fills an XSurv and is always told to read compressed data
                    ' (True).
                    Dim isSuccess As Boolean = ReadFastSerializer(arrByte, DrillCurve, True)
                    If Not isSuccess Then Return Nothing

                    ' A curve needs at least two stations to be returned, which matches the Count
                    ' <= 1 guard in SaveDataToNavDrillCurve.
                    If DrillCurve IsNot Nothing AndAlso DrillCurve.XSurvey.Count > 1 Then
                        Return DrillCurve
                    Else
                        Return Nothing
                    End If
                End If
                reader.Close()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(rtConnection)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadNavDrillCurve")
            Return Nothing
        Finally
            CloseSQL_Connection(rtConnection)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Appends a snapshot of the module-level DrillCurve to NavDrillCurve, only in NAV usage and
    ''' only when the curve has at least two stations. Each call inserts a new row with a UTC
    ''' timestamp and never updates an old one, so ReadNAVDrillCurve always gets the latest.
    ''' </summary>
    Public Sub SaveDataToNavDrillCurve()
        If intViewer <> TypeUsage.NAV Then Return
        If DrillCurve Is Nothing OrElse DrillCurve.XSurvey.Count <= 1 Then Return

        Dim allDetails As String = ""
        Dim startTime As Date = Now
        Dim showInterval As Boolean = False

        Dim startTimeAll As Date = Now
        Dim showTotal As Boolean = False

        ' The curve is serialized before any connection is opened, so an empty result returns
        ' without touching the database.
        Dim arrByte As Byte() = WriteFastSerializer(DrillCurve, LT_Viewer.curJob.welluid, "Vcurve", "", True, False)
        If arrByte Is Nothing OrElse arrByte.GetUpperBound(0) < 0 Then
            If DebugMode Then MessageBox.Show("No valid data.")
            Return
        End If

        If showInterval Then GetInterval("WriteFastSerializer", startTime, allDetails)

        Dim strCommand As String = ""
        Dim strInsert As String = ""
        Dim command As SqlCommand = Nothing
        Dim rtConnection As New SqlConnection(RTConnect)

        Try
            rtConnection.Open()

            If showInterval Then GetInterval("Open Connection", startTime, allDetails)

            Dim ObjID As String = indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid

            ' TimeStamp is a UTC literal with millisecond precision; two saves within the same
            ' millisecond would tie in ReadNAVDrillCurve's ordering.
            strCommand = "INSERT INTO NavDrillCurve (ID, objID, TimeStamp, SerializedData) VALUES (@ID, @ObjID, '" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") & "', @ArrByte)"
            command = New SqlCommand(strCommand, rtConnection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@ObjID", ObjID)
            command.Parameters.Add(New SqlParameter("@ArrByte", arrByte))
            Dim numRow As Integer = command.ExecuteNonQuery()

            If showInterval Then GetInterval("ExecuteCommand", startTime, allDetails)

        Catch ex As Exception
            LogException(ex, "", "")
            ' Insert errors are logged and swallowed, so the caller cannot tell whether the
            ' snapshot was stored.
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveDataToNavDrillCurve")
        Finally
            If command IsNot Nothing Then command.Dispose()

            rtConnection.Close()
            rtConnection = Nothing

            ' showTotal is False here, so the timing summary is not shown in normal
            ' operation.
            If showTotal Then
                Dim totalTime = Now - startTimeAll
                MessageBox.Show(allDetails, "Total time: " & totalTime.TotalSeconds & " s.")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the newest NavVirtualCurve row for the given ObjID from the text column DataPoints,
    ''' decompresses it and parses it as JSON into a survey list. Unlike the binary reader, it does
    ''' not filter by StartDepth, so it takes the latest row of any start depth and passes that
    ''' depth back through the ByRef dblStartDepth. dblStartDepth is left unchanged when there is no
    ''' row or the column is NULL. The VC_ globals are loaded on the way, as in the binary reader.
    ''' </summary>
    Public Function ReadNAVVirtualCurve(ObjID As String, ByRef dblStartDepth As Double) As List(Of clsQuickSurvey)
        Dim VirtList As List(Of clsQuickSurvey) = Nothing

        Dim strCommand As String = ""
        Dim command As SqlCommand = Nothing
        Dim rtConnection As New SqlConnection(RTConnect)

        Dim allDetails As String = ""
        Dim startTime As Date = Now
        Dim showInterval As Boolean = False

        Dim startTimeAll As Date = Now
        Dim showTotal As Boolean = False

        Try
            Dim DataPoints As String = ""
            Dim str As String = ""

            rtConnection.Open()

            strCommand = "SELECT TOP(1) * FROM NavVirtualCurve WHERE ID = @ID AND objID = @ObjID ORDER BY DateTimeModified DESC"
            command = New SqlCommand(strCommand, rtConnection)
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            command.Parameters.AddWithValue("@ObjID", If(ObjID, ""))
            Dim reader As SqlDataReader = command.ExecuteReader()

            If reader.HasRows Then
                reader.Read()
                If showInterval Then GetInterval("ExecuteReader", startTime, allDetails)

                If Not IsDBNull(reader.Item("StartDepth")) Then dblStartDepth = reader.Item("StartDepth")

                If Not IsDBNull(reader.Item("PreAvgRotRPM")) Then VC_PreAvgRotRPM = reader.Item("PreAvgRotRPM")
                If Not IsDBNull(reader.Item("PreAvgRotTorque")) Then VC_PreAvgRotTorque = reader.Item("PreAvgRotTorque")
                If Not IsDBNull(reader.Item("PreAvgRotROP")) Then VC_PreAvgRotROP = reader.Item("PreAvgRotROP")
                If Not IsDBNull(reader.Item("PreAvgSlideRPM")) Then VC_PreAvgSlideRPM = reader.Item("PreAvgSlideRPM")
                If Not IsDBNull(reader.Item("PreAvgSlideTorque")) Then VC_PreAvgSlideTorque = reader.Item("PreAvgSlideTorque")
                If Not IsDBNull(reader.Item("PreAvgSlideROP")) Then VC_PreAvgSlideROP = reader.Item("PreAvgSlideROP")
                If Not IsDBNull(reader.Item("AvgRPM")) Then VC_AverageRPM = reader.Item("AvgRPM")
                If Not IsDBNull(reader.Item("AvgTorque")) Then VC_AverageTorque = reader.Item("AvgTorque")
                If Not IsDBNull(reader.Item("AvgROP")) Then VC_AverageROP = reader.Item("AvgROP")
                If Not IsDBNull(reader.Item("intLastMode")) Then VC_intLastMode = reader.Item("intLastMode")

                ' A NULL DataPoints returns Nothing at once. An empty string leaves str empty and
                ' skips parsing, so Nothing is returned at the end of the Try.
                If IsDBNull(reader.Item("DataPoints")) Then
                    Return Nothing
                Else
                    DataPoints = reader.Item("DataPoints")
                End If
            Else
                Return Nothing
            End If

            If DataPoints <> "" Then
                ' DeCompressData is called with False and yields the JSON text that the next step
                ' parses.
                str = DeCompressData(DataPoints, False)
                If showInterval Then GetInterval("DeCompressData", startTime, allDetails)
            End If

            If str <> "" Then
                str = str.Trim
                ' JsonConvert returns Nothing for the JSON literal null, so callers must handle
                ' Nothing even when text was present.
                VirtList = JsonConvert.DeserializeObject(Of List(Of clsQuickSurvey))(str)
                If showInterval Then GetInterval("DeserializeObject, count = " & IIf(VirtList IsNot Nothing AndAlso VirtList.Count > 0, VirtList.Count & " ; " & VirtList(0).MD, "0"), startTime, allDetails)
            End If

            Return VirtList
        Catch ex As Exception
            ' After logging, control falls out of the Try to the final Return Nothing, so the
            ' caller gets Nothing on any failure.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadNAVVirtualCurve")
        Finally
            ' The connection is closed here on every path, including the early Returns inside the
            ' Try.
            If command IsNot Nothing Then command.Dispose()
            rtConnection.Close()
            rtConnection = Nothing
            If showInterval Then GetInterval("End Function", startTime, allDetails)

            If showTotal Then
                Dim totalTime = Now - startTimeAll
                MessageBox.Show(allDetails, "Total time: " & totalTime.TotalSeconds & " s. with Start Depth = " & dblStartDepth)
            End If
        End Try

        Return Nothing
    End Function

#End Region


End Module
