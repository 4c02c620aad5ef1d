' Lets the NAV viewer publish approved set points and drilling parameters to a SQL Server database
' and poll it for what other users have written. Each save method flattens a set-point structure
' into a "Label`value|" string stamped with the current UTC time, which acts as the row key
' together with the job ID. The current and next set points go to UpdateTableNavSetPts as slot 1
' and slot 2; drilling parameters go to UpdateAzureNavDDSetPoints, which inserts a row if none
' exists and then updates it. Two timers drive the polling: TimerDD checks driller acknowledgement
' and motor yield, and TimerDriller checks new set points and backbone changes.
' LastTimeDrillerConfirmed and DrillerMaxBackboneTime carry state between ticks so the same server
' row is not acted on twice.
Option Explicit On
Imports Surveys
Imports System.Math
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports Xceed.Grid
Imports Newtonsoft.Json.JsonConvert
Imports System.Random
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only in the NAV viewer with UpdateDDInterface on. Depths are written with three
    ''' decimals and tool face, yield, WOB, pressure and RPM with two. Strokes, TF bias, efficiency
    ''' and rates use default string conversion. The record is sent as slot 1.
    ''' </summary>
    Public Sub SaveApprovedSetPointToServer()
        Dim strCurID, strIdentity As String
        Dim TimeStamp As DateTime
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDDInterface = False Then Exit Sub
        strCurID = LT_Viewer.curJob.pdtID
        ' Local time is converted to UTC and its ticks re-wrapped so Kind is explicitly Utc; this
        ' value becomes both the server row key and the struct's TimeStamp.
        TimeStamp = (Now).ToUniversalTime
        TimeStamp = New DateTime(TimeStamp.Ticks, DateTimeKind.Utc)
        strIdentity = ""
        Try
            With CurApprovedSP
                ' Each entry is label, backtick, value, pipe, so the string ends with a trailing
                ' pipe; e.g. StartDepth 1234.5 becomes "Start Depth`1234.500|".
                strIdentity = strIdentity & "Start Depth`" & Format(.StartDepth, "0.000") & "|"
                strIdentity = strIdentity & "Hole Depth`" & Format(.HoleDepthWhenAccept, "0.000") & "|"
                strIdentity = strIdentity & "End Depth`" & Format(.EndDepth, "0.000") & "|"
                strIdentity = strIdentity & "Activity`" & .Activity & "|"
                strIdentity = strIdentity & "Target TF`" & Format(.TargetTF, "0.00") & "|"
                strIdentity = strIdentity & "Off Bottom TF`" & Format(.OffBottomTF, "0.00") & "|"
                strIdentity = strIdentity & "Motor Yield`" & Format(.MotorYield, "0.00") & "|"
                strIdentity = strIdentity & "WOB`" & Format(.WOB, "0.00") & "|"
                strIdentity = strIdentity & "Differential Pressure`" & Format(.DiffPress, "0.00") & "|"
                strIdentity = strIdentity & "String RPM`" & Format(.StringRPM, "0.00") & "|"
                strIdentity = strIdentity & "Stroke 1`" & .Stroke1 & "|"
                strIdentity = strIdentity & "Stroke 2`" & .Stroke2 & "|"
                strIdentity = strIdentity & "TF Bias`" & .TFBias & "|"
                strIdentity = strIdentity & "TF Effi`" & .TFEfficiency & "|"
                strIdentity = strIdentity & "Walk Rate`" & .WR & "|"
                strIdentity = strIdentity & "Build Rate`" & .BR & "|"
                strIdentity = strIdentity & "Stroke 3`" & .Stroke3 & "|"
                ' Stamping the struct with the same value used for the server row lets the local
                ' copy be matched to that row later.
                .TimeStamp = TimeStamp

                ' Acknowledge starts at 0; CheckConfirmationFromDriller treats only 1 as
                ' acknowledged.
                Dim Acknowledge As Integer = 0
                Dim DDAcct As String = UserID
                Dim Comment As String = ""
                ' The DD comment is sent only when the rich text box holds text; otherwise an
                ' empty string goes out.
                If rtbDDComment.Text IsNot Nothing AndAlso rtbDDComment.Text <> "" Then Comment = rtbDDComment.Text

                ' The final 1 marks the current set point; SaveApprovedNextSP sends 2, the same
                ' slot number the driller-side check methods take as their argument.
                UpdateTableNavSetPts(TimeStamp, strIdentity, Acknowledge, DDAcct, Comment, 1)
            End With
        Catch ex As Exception
            ' Failures are only logged, plus a message box in debug mode, so callers get no
            ' indication that nothing was saved.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "SaveApprovedSetPointToServer")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors SaveApprovedSetPointToServer for NextApprovedSP, sent as slot 2 with no comment. It
    ''' keeps all 17 labels in the same order, so one parser reads both records.
    ''' </summary>
    Public Sub SaveApprovedNextSP()
        Dim strNextID, strIdentity As String
        Dim TimeStamp As DateTime
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDDInterface = False Then Exit Sub
        strNextID = LT_Viewer.curJob.pdtID
        TimeStamp = (Now).ToUniversalTime
        TimeStamp = New DateTime(TimeStamp.Ticks, DateTimeKind.Utc)
        strIdentity = ""
        Try
            With NextApprovedSP
                strIdentity = strIdentity & "Start Depth`" & Format(.StartDepth, "0.000") & "|"
                strIdentity = strIdentity & "Hole Depth`" & Format(.HoleDepthWhenAccept, "0.000") & "|"
                strIdentity = strIdentity & "End Depth`" & Format(.EndDepth, "0.000") & "|"
                strIdentity = strIdentity & "Activity`" & .Activity & "|"
                strIdentity = strIdentity & "Target TF`" & Format(.TargetTF, "0.00") & "|"
                strIdentity = strIdentity & "Off Bottom TF`" & Format(.OffBottomTF, "0.00") & "|"
                ' Motor Yield, TF Bias, TF Effi, Walk Rate and Build Rate are sent as empty
                ' values, e.g. "Motor Yield`|", to keep the field positions aligned with the
                ' current set point.
                strIdentity = strIdentity & "Motor Yield`" & "" & "|"
                strIdentity = strIdentity & "WOB`" & Format(.WOB, "0.00") & "|"
                strIdentity = strIdentity & "Differential Pressure`" & Format(.DiffPress, "0.00") & "|"
                strIdentity = strIdentity & "String RPM`" & Format(.StringRPM, "0.00") & "|"
                strIdentity = strIdentity & "Stroke 1`" & .Stroke1 & "|"
                strIdentity = strIdentity & "Stroke 2`" & .Stroke2 & "|"
                strIdentity = strIdentity & "TF Bias`" & "" & "|"
                strIdentity = strIdentity & "TF Effi`" & "" & "|"
                strIdentity = strIdentity & "Walk Rate`" & "" & "|"
                strIdentity = strIdentity & "Build Rate`" & "" & "|"
                strIdentity = strIdentity & "Stroke 3`" & .Stroke3 & "|"
                .TimeStamp = TimeStamp

                Dim Acknowledge As Integer = 0
                Dim DDAcct As String = UserID

                UpdateTableNavSetPts(TimeStamp, strIdentity, Acknowledge, DDAcct, "", 2)
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "SaveApprovedNextSP")
        End Try
    End Sub

    ''' <summary>
    ''' Sends the 13 rotate and slide drilling parameters to NavDDSetPoints rather than the
    ''' set-point table. Unlike the set-point saves, the timestamp is not written back into
    ''' curDrillingSP.
    ''' </summary>
    Public Sub SaveDrillingStPtsToServer()
        Dim strCurID, strIdentity As String
        Dim TimeStamp As DateTime
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDDInterface = False Then Exit Sub
        strCurID = LT_Viewer.curJob.pdtID
        TimeStamp = (Now).ToUniversalTime
        TimeStamp = New DateTime(TimeStamp.Ticks, DateTimeKind.Utc)
        strIdentity = ""
        Try
            With curDrillingSP
                ' Uses the same backtick/pipe layout as the set points, so
                ' GetDrillingStPtsFromServer returns a string in this exact form.
                strIdentity = strIdentity & "Revolutions Per Gallon`" & Format(.RevPerGal, "0.00") & "|"
                strIdentity = strIdentity & "Rotate WOB`" & Format(.Rotate_WOB, "0.00") & "|"
                strIdentity = strIdentity & "Rotate Differential Pressure`" & Format(.Rotate_DiffPress, "0.00") & "|"
                strIdentity = strIdentity & "Rotate String RPM`" & Format(.Rotate_StringRPM, "0.00") & "|"
                strIdentity = strIdentity & "Rotate Stroke 1`" & .Rotate_Stroke1 & "|"
                strIdentity = strIdentity & "Rotate Stroke 2`" & .Rotate_Stroke2 & "|"
                strIdentity = strIdentity & "Rotate Stroke 3`" & .Rotate_Stroke3 & "|"
                strIdentity = strIdentity & "Slide WOB`" & Format(.Slide_WOB, "0.00") & "|"
                strIdentity = strIdentity & "Slide Differential Pressure`" & Format(.Slide_DiffPress, "0.00") & "|"
                strIdentity = strIdentity & "Slide String RPM`" & Format(.Slide_StringRPM, "0.00") & "|"
                strIdentity = strIdentity & "Slide Stroke 1`" & .Slide_Stroke1 & "|"
                strIdentity = strIdentity & "Slide Stroke 2`" & .Slide_Stroke2 & "|"
                strIdentity = strIdentity & "Slide Stroke 3`" & .Slide_Stroke3 & "|"

                Dim Acknowledge As Integer = 0
                Dim DDAcct As String = UserID
                UpdateAzureNavDDSetPoints(TimeStamp, strIdentity, Acknowledge, DDAcct)
            End With

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "SaveDrillingStPtsToServer")
        End Try
    End Sub

    ''' <summary>
    ''' Uses two queries: the newest TimeStamp for the job, then the row at that exact time. The
    ''' ByRef TimeStamp receives that newest time. Returns "" when not NAV, when the DD interface is
    ''' off, when no row exists, or on any error.
    ''' </summary>
    Public Function GetDrillingStPtsFromServer(ByRef TimeStamp As DateTime) As String

        If intViewer <> TypeUsage.NAV Then Return ""
        If UpdateDDInterface = False Then Return ""
        Dim intRows As Integer = -1
        Dim sqlConn As New SqlConnection(RTConnect)
        Dim dtmMaxTime As DateTime
        Dim strMaxTime As String = ""
        Try
            Dim sql As String = "SELECT MAX(TimeStamp) as MaxTime FROM NavDDSetPoints " _
                    & " WHERE ID = @ID"
            OpenSQL_Connection(sqlConn)

            Dim CountR As Integer = 0
            Dim command As New SqlCommand(sql, sqlConn)
            ' If(pdtID, "") gives the parameter an empty string instead of Nothing when the job
            ' has no ID.
            command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.HasRows Then
                    While reader.Read()
                        ' MAX over zero matching rows still returns one row holding NULL, so this
                        ' is the normal no-data exit.
                        If Convert.IsDBNull(reader("MaxTime")) Then
                            Return ""
                        End If
                        CountR = CountR + 1
                        dtmMaxTime = reader("MaxTime")
                        ' Millisecond precision is kept so the second query's exact-equality match
                        ' can find the same row.
                        strMaxTime = Format$(dtmMaxTime, "yyyy-MM-ddTHH:mm:ss.fff")
                        TimeStamp = dtmMaxTime
                    End While
                End If
            End Using
            CloseSQL_Connection(sqlConn)

            ' CountR stays 0 only if the reader returned no rows at all.
            If CountR = 0 Then Return ""


            OpenSQL_Connection(sqlConn)
            ' The row is selected by job ID and exact timestamp; only the Parameters column feeds
            ' the return value.
            Dim strSQL As String = "SELECT TimeStamp, Parameters, Acknowledge, TimeAcknowledge, DDAcct FROM NavDDSetPoints " _
                    & " WHERE ID = @ID AND TimeStamp = '" _
                    & Format$(dtmMaxTime, "yyyy-MM-ddTHH:mm:ss.fff") & "'"
            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            Dim strParameters As String = ""

            Using sqlRdr As SqlDataReader = sqlCmd.ExecuteReader
                If sqlRdr.HasRows Then
                    sqlRdr.Read()

                    Dim dtmTimeStamp As DateTime = CDate(IIf(Convert.IsDBNull(sqlRdr("TimeStamp")), Nothing, sqlRdr("TimeStamp")))
                    ' A NULL Parameters column yields "", which the caller cannot tell apart from
                    ' a missing row.
                    strParameters = IIf(Convert.IsDBNull(sqlRdr("Parameters")), "", sqlRdr("Parameters"))
                    Dim intAcknowledge As Integer = IIf(Convert.IsDBNull(sqlRdr("Acknowledge")), 0, sqlRdr("Acknowledge"))
                    Dim dtmTimeAcknowledge As DateTime = CDate(IIf(Convert.IsDBNull(sqlRdr("TimeAcknowledge")), Nothing, sqlRdr("TimeAcknowledge")))
                    Dim strDDAcct As String = IIf(Convert.IsDBNull(sqlRdr("DDAcct")), "", sqlRdr("DDAcct"))
                End If
            End Using
            Return strParameters

        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConn)
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "GetDrillingStPtsToServer")
            Return ""
        Finally
            ' Runs on every exit, including the Return inside the Try and the one in the Catch.
            CloseSQL_Connection(sqlConn)
        End Try
    End Function

    ''' <summary>
    ''' Works as an upsert in two phases on one connection. First it checks for a row with this job
    ''' ID and timestamp and inserts a row holding only those two columns if none exists. Then it
    ''' updates the other columns. An error in the first phase returns before any update is
    ''' attempted.
    ''' </summary>
    Public Sub UpdateAzureNavDDSetPoints(TimeStamp As DateTime, strParameters As String, Acknowledge As Integer, DDAcct As String)

        If intViewer <> TypeUsage.NAV Then Exit Sub
        Dim intRows As Integer = -1
        Using sqlConn As New SqlConnection(RTConnect)
            Dim sql As String
            Try
                sql = "SELECT [TimeStamp] FROM NavDDSetPoints " _
                    & "WHERE ID = @ID AND [TimeStamp] = '" _
                                    & Format$(TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") & "'"
                OpenSQL_Connection(sqlConn)
                Using command As New SqlCommand(sql, sqlConn)
                    command.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))

                    Using reader As SqlDataReader = command.ExecuteReader()
                        ' An existing row needs no insert; control falls through to the update
                        ' phase.
                        If reader.HasRows Then

                        Else
                            'Insert Row
                            CloseSQL_Connection(sqlConn)
                            OpenSQL_Connection(sqlConn)

                            Dim sqlINS As String = "INSERT INTO NavDDSetPoints (ID, TimeStamp) " _
                                & "Values (@ID" _
                                & ", '" & Format$(TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") & "')"
                            Dim SqlInsCmd As New SqlCommand(sqlINS, sqlConn)
                            SqlInsCmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
                            intRows = SqlInsCmd.ExecuteNonQuery()

                        End If
                    End Using
                End Using

            Catch ex As Exception
                LogException(ex, "", "")
                CloseSQL_Connection(sqlConn)
                If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "Failed to Insert New Row in NavDDSetPoints")
                Return
            Finally
                CloseSQL_Connection(sqlConn)
            End Try
            Try
                Dim SQLSet As String = ""
                ' The SET list includes only non-empty text fields, while Acknowledge is always
                ' included as a literal. E.g. parameters "a`1|", Acknowledge 0 and an empty DDAcct
                ' give "Parameters = @Parameters, Acknowledge = 0".
                If strParameters <> "" Then SQLSet = SQLSet & "Parameters = @Parameters, "
                SQLSet = SQLSet & "Acknowledge = " & Acknowledge & ", "
                If DDAcct <> "" Then SQLSet = SQLSet & "DDAcct = @DDAcct, "
                ' The space must be trimmed before the comma: trimming the comma first would stop
                ' at the trailing space and leave ", " in the SQL.
                SQLSet = SQLSet.TrimEnd(" "c)
                SQLSet = SQLSet.TrimEnd(","c)
                If SQLSet = "" Then Exit Sub
                Dim sqlUpdate As String = "UPDATE NavDDSetPoints SET " & SQLSet & " WHERE ID = @ID" _
                    & " AND TimeStamp = '" & Format$(TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") _
                    & "'"
                OpenSQL_Connection(sqlConn)
                Dim SqlUpdateCmd As New SqlCommand(sqlUpdate, sqlConn)
                ' Parameters are added under the same conditions as their placeholders, so the
                ' command never has an unused or missing parameter.
                If strParameters <> "" Then SqlUpdateCmd.Parameters.AddWithValue("@Parameters", strParameters)
                If DDAcct <> "" Then SqlUpdateCmd.Parameters.AddWithValue("@DDAcct", DDAcct)
                SqlUpdateCmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))

                intRows = SqlUpdateCmd.ExecuteNonQuery()

            Catch ex As Exception
                LogException(ex, "", "")
                CloseSQL_Connection(sqlConn)
                If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "NavDDSetPoints")
                Return
            Finally
                CloseSQL_Connection(sqlConn)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Skips while the form is loading or when the driller interface is off. It polls both
    ''' set-point slots, then checks the backbone only when the target curve has at least two survey
    ''' points.
    ''' </summary>
    Private Sub TimerDriller_Tick(sender As Object, e As EventArgs) Handles TimerDriller.Tick
        If blnForm3DLoading Then Exit Sub
        If UpdateDrillerInterface = False Then Exit Sub
        Try
            CheckNewSetPointsForDriller(1)
            CheckNewSetPointsForDriller(2)
            If TargetCurve IsNot Nothing AndAlso TargetCurve.XSurvey.Count > 1 Then
                CheckNewBackboneForDriller()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "TimerDriller_Tick")
        End Try
    End Sub

    ''' <summary>
    ''' Only the NAV viewer polls: the driller's confirmation of the current set point, and a motor
    ''' yield another DD approved.
    ''' </summary>
    Private Sub TimerDD_Tick(sender As Object, e As EventArgs) Handles TimerDD.Tick
        ' The loading guard stops queries from running before the form state they read has been
        ' set up.
        If blnForm3DLoading Then Exit Sub
        Try
            If intViewer = TypeUsage.NAV Then
                If UpdateDDInterface = False Then Exit Sub
                CheckConfirmationFromDriller(1)
                CheckLatestMotorYield()
            Else
                Exit Sub
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "TimerDD_Tick")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the NavSetPts row whose timestamp equals CurDrillerSP.TimeStamp for the given slot.
    ''' It copies the acknowledgement fields into CurDrillerSP and turns the acknowledge control
    ''' green once the driller has acknowledged.
    ''' </summary>
    Public Sub CheckConfirmationFromDriller(intCurOrNext As Integer)
        Dim dtmSystem As Date
        Dim intRows As Integer = -1
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDDInterface = False Then Exit Sub
        ' Once a timestamp has been confirmed, polling stops until CurDrillerSP carries a new
        ' timestamp.
        If CurDrillerSP.TimeStamp = LastTimeDrillerConfirmed Then Exit Sub

        dtmSystem = Now
        intRows = -1
        Dim sqlConn As New SqlConnection(RTConnect)
        Dim strSQL As String = ""
        Try
            strSQL = "SELECT * FROM NavSetPts " _
                & "WHERE ID = @ID AND [TimeStamp] = '" _
                & Format$(CurDrillerSP.TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") _
                & "' AND smallint1 = " & intCurOrNext & ""
            OpenSQL_Connection(sqlConn)
            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            Dim Acknowledge As Integer
            Using sqlRdr As SqlDataReader = sqlCmd.ExecuteReader
                If sqlRdr.HasRows Then
                    sqlRdr.Read()
                    Acknowledge = IIf(Convert.IsDBNull(sqlRdr("Acknowledge")), 0, sqlRdr("Acknowledge"))
                    ' A NULL TimeAcknowledge becomes Nothing, which CDate turns into the default
                    ' Date value.
                    Dim dtmTimeAcknowledge As DateTime = CDate(IIf(Convert.IsDBNull(sqlRdr("TimeAcknowledge")), Nothing, sqlRdr("TimeAcknowledge")))
                    Dim strDrillerAcct As String = IIf(Convert.IsDBNull(sqlRdr("DrillerAcct")), "", sqlRdr("DrillerAcct"))
                    CurDrillerSP.TimeAcknowledge = dtmTimeAcknowledge
                    CurDrillerSP.Acknowledge = Acknowledge
                    CurDrillerSP.DrillerAcct = strDrillerAcct
                    ' Only 1 marks an acknowledgement; any other value is stored in CurDrillerSP
                    ' but leaves the display unchanged.
                    If CurDrillerSP.Acknowledge = 1 Then

                        ' Recording the timestamp here is what makes the early exit at the top of
                        ' the method skip later ticks.
                        LastTimeDrillerConfirmed = CurDrillerSP.TimeStamp

                        ChangeButtonProperties(txtDrillerACK, "Acknowledged", Color.Green, Nothing)
                    End If


                End If
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConn)
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "CheckConfirmationFromDriller")
            Return
        Finally
            CloseSQL_Connection(sqlConn)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the newest NavBackbone row for this job and work curve. It reloads the backbone
    ''' through GetNavBackboneData only when that row is newer than the last one seen and was
    ''' written by a different account.
    ''' </summary>
    Public Sub CheckNewBackboneForDriller()

        Dim dtmSystem As Date
        Dim blnRead As Boolean = False
        Dim intRows As Integer = -1
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDrillerInterface = False Then Exit Sub

        dtmSystem = Now
        intRows = -1
        Dim sqlConn As New SqlConnection(RTConnect)
        Dim strSQL As String = ""
        Try
            strSQL = "SELECT TOP(1) [TimeStamp], DDAcct FROM NavBackbone " _
                & "WHERE ID = @ID AND objid =  @ObjID ORDER BY [TimeStamp] DESC"

            OpenSQL_Connection(sqlConn)
            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            ' The object ID joins the work-curve index and the job's time-log ID with an
            ' underscore; e.g. index 3 and "abc" give "3_abc".
            sqlCmd.Parameters.AddWithValue("@ObjID", indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid)
            Dim dtmMaxTime As DateTime = Nothing
            Using sqlRdr As SqlDataReader = sqlCmd.ExecuteReader
                If sqlRdr.HasRows Then
                    sqlRdr.Read()

                    If Convert.IsDBNull(sqlRdr("TimeStamp")) Then
                        'No Records
                    Else
                        dtmMaxTime = CDate(sqlRdr("TimeStamp"))
                        Dim strDDAcct As String = sqlRdr("DDAcct")

                        ' The account comparison stops a user's own backbone saves from triggering
                        ' a reload on their screen. DrillerMaxBackboneTime advances before the
                        ' load runs, so a failed load is not retried until a newer row appears.
                        If dtmMaxTime > DrillerMaxBackboneTime AndAlso UserID <> strDDAcct Then
                            DrillerMaxBackboneTime = dtmMaxTime
                            blnRead = True
                        End If
                    End If
                    ' Closing the reader here, with the connection closed in Finally, ensures no
                    ' database resources are held while GetNavBackboneData runs below.
                    sqlRdr.Close()
                End If
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConn)
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "CheckNewSetPointsForDriller: Check Max Time")
            Return
        Finally
            CloseSQL_Connection(sqlConn)
        End Try
        Try
            ' The reload runs in its own Try, so an error while loading is logged separately from
            ' an error in the time check.
            If blnRead Then
                GetNavBackboneData(False)

            End If


        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, "CheckNewSetPointsForDriller: Read Database")
        Finally
        End Try

    End Sub

End Class
