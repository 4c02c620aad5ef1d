' Keeps the form's driller set points in step with the NavSetPts table and drives the rotate/slide
' parameter boxes. CheckNewSetPointsForDriller polls for the newest row of one kind, marked by
' smallint1 (1 for current, anything else for next). It remembers the newest time seen in
' DrillerMaxCurSPTime or DrillerMaxNextSPTime so each row is parsed once, then hands the parsed SP
' to GetCurDrillerSP or GetNextDrillerSP. UpdateTableNavSetPts writes the other way by inserting a
' row keyed by ID and timestamp and then updating its columns. The control handlers change the
' textbox values and then call UpdateNavCalcValues; blnForm3DLoading and the ChangedByNAV flags
' stop them from reacting to programmatic changes.
Imports PowerPacks.Printing.Compatibility.VB6
Imports System.Net.NetworkInformation
Imports ivp.cSharp.Utilities.MathPlus
Imports FastSerialization
Imports Ab3d
Imports Ab3d.Common
Imports Ab3d.Common.Cameras
Imports Ab3d.DXEngine
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.Common.Models
Imports Gnostice.Documents
Imports Gnostice.Documents.Controls.WinForms
Imports Gnostice.Schemas
Imports System.Xml.Serialization
Imports System.Deployment.Application
Imports Xceed.Chart.Core
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Private Sub cellDataRow2dbl3_ValidationError(sender As Object, e As Xceed.Grid.CellValidationErrorEventArgs)

    End Sub
#Region "Driller Interface"
    ''' <summary>
    ''' Works in two phases, each on a fresh open of the same connection. The first finds the newest
    ''' timestamp for this ID and kind, and the second reads and parses that row only if the time is
    ''' later than the stored mark. It does nothing unless the viewer is NAV and
    ''' UpdateDrillerInterface is set.
    ''' </summary>
    Public Sub CheckNewSetPointsForDriller(intCurOrNext As Integer)
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDrillerInterface = False Then Exit Sub

        Dim startTime As DateTime = Now
        Dim blnNewRec As Boolean = False
        Dim Acknowledge As Integer = -1
        Dim cnString As String = RTConnect
        Dim conn As New SqlClient.SqlConnection(cnString)
        Dim strSQL As String
        Dim command As SqlClient.SqlCommand
        Dim MaxTimeStamp As DateTime = Nothing

        ' ***** Find the new time stamp =================================================================================
        Try
            ' MAX over no rows still returns one row holding NULL, so HasRows is true when nothing
            ' matches and the IsDBNull check below is what handles the empty case. intCurOrNext is
            ' an Integer, so only digits are concatenated into the SQL.
            strSQL = "SELECT max(TimeStamp) as MaxTime FROM NavSetPts " _
                   & "WHERE ID = @ID AND smallint1 =  " & intCurOrNext & ""
            OpenSQL_Connection(conn)
            command = New SqlClient.SqlCommand(strSQL, conn)
            ' A missing job ID is sent as an empty string instead of NULL.
            command.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))

            Using readerTS As SqlClient.SqlDataReader = command.ExecuteReader
                If readerTS.HasRows Then
                    readerTS.Read()
                    If Not Convert.IsDBNull(readerTS("MaxTime")) Then
                        MaxTimeStamp = readerTS("MaxTime")
                        If intCurOrNext = 1 Then
                            ' Acts as a high-water mark. For example, with a stored 10:00:00.000
                            ' and a MAX of 10:05:00.000, the mark moves and blnNewRec is set; the
                            ' next poll sees 10:05 again and does nothing. The mark moves before
                            ' the row is read, so if the second phase throws, this timestamp is
                            ' not read again.
                            If MaxTimeStamp > DrillerMaxCurSPTime Then
                                DrillerMaxCurSPTime = MaxTimeStamp
                                blnNewRec = True
                            End If
                        Else
                            If MaxTimeStamp > DrillerMaxNextSPTime Then
                                DrillerMaxNextSPTime = MaxTimeStamp
                                blnNewRec = True
                            End If
                        End If
                    End If
                    readerTS.Close()
                End If
            End Using
        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(conn)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckNewSetPointsForDriller: Check Max Time")
            Exit Sub
        Finally
            CloseSQL_Connection(conn)
        End Try

        ' ====== Get Set Point =================================================================
        Try
            If blnNewRec Then
                ' Matches the exact newest time as a millisecond literal, so the row from the
                ' first phase is fetched again by its timestamp and kind.
                strSQL = "SELECT * FROM NavSetPts " _
                        & "WHERE ID = @ID AND [TimeStamp] = '" & Format(MaxTimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") & "'" _
                        & " AND smallint1 = " & intCurOrNext & ""

                OpenSQL_Connection(conn)
                command = New SqlClient.SqlCommand(strSQL, conn)
                command.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))

                Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                    Dim TimeStamp As DateTime
                    Dim strParameters As String = ""
                    Dim DDAcct As String
                    Dim Comment As String = ""
                    If reader.HasRows Then
                        reader.Read()
                        ' When the column is null, Nothing converted to DateTime gives
                        ' DateTime.MinValue.
                        TimeStamp = IIf(Convert.IsDBNull(reader("TimeStamp")), Nothing, reader("TimeStamp"))
                        strParameters = IIf(Convert.IsDBNull(reader("SetPointData")), "", reader("SetPointData"))
                        DDAcct = IIf(Convert.IsDBNull(reader("DDAcct")), "", reader("DDAcct"))
                        If Not Convert.IsDBNull(reader("Comment")) Then Comment = reader("Comment")

                        If strParameters <> "" Then
                            ' SetPointData holds fields separated by "|", and each field is
                            ' "key`value". Only the value at index 1 after splitting on the
                            ' backtick is used, so "k`1234.5" gives 1234.5. A field without a
                            ' backtick makes datarray(1) throw, which the outer Catch logs before
                            ' exiting the method.
                            Dim paraArray As String() = strParameters.Split("|")
                            Dim curSP As New SP
                            ' At least 12 fields (upper bound 11) are needed, and a shorter string
                            ' is ignored without a message. Fields 1 and 6 are never read. Each
                            ' value string is converted by the type of the SP property it is
                            ' assigned to.
                            If Not paraArray.GetUpperBound(0) < 11 Then
                                Dim datarray As String()
                                datarray = paraArray(0).Split("`")
                                curSP.StartDepth = datarray(1)
                                datarray = paraArray(2).Split("`")
                                curSP.EndDepth = datarray(1)
                                datarray = paraArray(3).Split("`")
                                curSP.Activity = datarray(1)
                                datarray = paraArray(4).Split("`")
                                curSP.TargetTF = datarray(1)
                                datarray = paraArray(5).Split("`")
                                curSP.OffBottomTF = datarray(1)
                                datarray = paraArray(7).Split("`")
                                curSP.WOB = datarray(1)
                                datarray = paraArray(8).Split("`")
                                curSP.DiffPress = datarray(1)
                                datarray = paraArray(9).Split("`")
                                curSP.StringRPM = datarray(1)
                                datarray = paraArray(10).Split("`")
                                curSP.Stroke1 = datarray(1)
                                datarray = paraArray(11).Split("`")
                                curSP.Stroke2 = datarray(1)
                                ' A non-numeric or missing efficiency leaves the SP default in
                                ' place instead of throwing.
                                If paraArray.GetUpperBound(0) >= 13 Then
                                    datarray = paraArray(13).Split("`")
                                    If IsNumeric(datarray(1)) Then curSP.TFEfficiency = datarray(1)
                                End If
                                ' Stroke3 is read only when there are at least 17 fields (upper
                                ' bound 16). Fields 12, 14 and 15 are never read.
                                If paraArray.GetUpperBound(0) >= 16 Then
                                    datarray = paraArray(16).Split("`")
                                    curSP.Stroke3 = datarray(1)
                                End If

                                ' Only the current set point keeps the row's Comment. The next set
                                ' point gets only the timestamp.
                                If intCurOrNext = 1 Then
                                    Driller_CurSP = curSP
                                    Driller_CurSP.TimeStamp = TimeStamp
                                    Driller_CurSP.Comment = Comment
                                    GetCurDrillerSP()
                                Else
                                    Driller_NextSP = curSP
                                    Driller_NextSP.TimeStamp = TimeStamp
                                    GetNextDrillerSP()
                                End If
                            End If
                        End If
                    End If
                End Using
            End If

        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(conn)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckNewSetPointsForDriller: Read Database")
            Exit Sub
        Finally
            CloseSQL_Connection(conn)
        End Try

    End Sub

    ''' <summary>
    ''' Upserts one NavSetPts row keyed by job ID and TimeStamp. It first makes sure the row exists,
    ''' then sets its columns in a separate UPDATE. It is gated on UpdateDDInterface, not on the
    ''' flag the reader uses.
    ''' </summary>
    Sub UpdateTableNavSetPts(TimeStamp As DateTime, strParameters As String, Acknowledge As Integer, DDAcct As String, DDComment As String, intCurOrNext As Integer)
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDDInterface = False Then Exit Sub

        Dim cnString As String = RTConnect
        Dim conn As New SqlClient.SqlConnection(cnString)
        Dim strSQL As String
        Dim command As SqlClient.SqlCommand
        Dim reader2 As SqlClient.SqlDataReader
        Dim rowsAffected As Integer = -1

        ' =========== Insert new record if one doesn't exist ==================================================================
        Try
            ' The existence check does not filter on SmallInt1, so a row with the same ID and
            ' timestamp of either kind counts as existing.
            strSQL = "SELECT [TimeStamp] FROM NavSetPts " _
                    & "WHERE ID = @ID AND [TimeStamp] = '" & Format(TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") & "'"
            OpenSQL_Connection(conn)

            command = New SqlClient.SqlCommand(strSQL, conn)
            command.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            reader2 = command.ExecuteReader
            If reader2.HasRows = True Then
                ' Exit Try still runs the Finally, which closes the connection and with it
                ' reader2, and then the update phase runs.
                Exit Try
            Else
                ' Closing and reopening releases the connection from reader2, which is still open.
                ' An open data reader keeps a SqlConnection from running another command.
                CloseSQL_Connection(conn)
                OpenSQL_Connection(conn)
                strSQL = "INSERT INTO NavSetPts (ID, TimeStamp) " _
                            & "Values (@ID, '" & Format(TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") & "')"
                Dim command2 As New SqlClient.SqlCommand(strSQL, conn)
                command2.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                ' The new row holds only ID and TimeStamp; the update below fills in the rest.
                rowsAffected = command2.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(conn)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to Insert New Row in NavSetPts")
            Exit Sub
        Finally
            CloseSQL_Connection(conn)
        End Try

        ' =========== Update record ====================================================================================
        Try
            Dim strSET As String = ""

            ' SetPointData and DDAcct are set only when non-empty, so blank inputs keep the stored
            ' values. Acknowledge, Comment and SmallInt1 are always written. For example, empty
            ' parameters and DDAcct with Acknowledge 0 and kind 1 give "Acknowledge = 0, Comment =
            ' @Comment, SmallInt1 = 1, " before trimming.
            If strParameters <> "" Then strSET = strSET & "SetPointData = @SetPointData, "
            strSET = strSET & "Acknowledge = " & Acknowledge & ", "
            strSET = strSET & "Comment = @Comment, "
            strSET = strSET & "SmallInt1 = " & intCurOrNext & ", "
            If DDAcct <> "" Then strSET = strSET & "DDAcct = @DDAcct, "
            ' The space is trimmed before the comma because the string ends in ", ". Trimming the
            ' comma first would leave it in place and break the SQL.
            strSET = strSET.TrimEnd(" ")
            strSET = strSET.TrimEnd(",")
            If strSET = "" Then Exit Sub

            strSQL = "UPDATE NavSetPts SET " & strSET & " WHERE ID = @ID AND TimeStamp = '" & Format(TimeStamp, "yyyy-MM-ddTHH:mm:ss.fff") & "'"

            OpenSQL_Connection(conn)
            command = New SqlClient.SqlCommand(strSQL, conn)
            ' Parameters are added on the same conditions that put their placeholders in strSET,
            ' so each placeholder in the SQL has a value.
            If strParameters <> "" Then command.Parameters.AddWithValue("@SetPointData", strParameters)
            ' A null comment is stored as an empty string, which replaces any earlier comment.
            command.Parameters.AddWithValue("@Comment", If(DDComment, ""))
            If DDAcct <> "" Then command.Parameters.AddWithValue("@DDAcct", DDAcct)
            command.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            rowsAffected = command.ExecuteNonQuery()

        Catch ex As Exception
            LogException(ex)
            CloseSQL_Connection(conn)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to update NavSetPts")
        Finally
            CloseSQL_Connection(conn)
        End Try

    End Sub

#End Region

#Region "Controls Features"
    ''' <summary>
    ''' All twelve rotate/slide parameter boxes share the same key handling.
    ''' </summary>
    Private Sub Buttons_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Slide_WOB.KeyPress, Slide_DiffPress.KeyPress, Slide_StringRPM.KeyPress, Rotate_WOB.KeyPress, Rotate_DiffPress.KeyPress, Rotate_StringRPM.KeyPress, Slide_Stroke1.KeyPress, Rotate_Stroke1.KeyPress, Slide_Stroke2.KeyPress, Rotate_Stroke2.KeyPress, Slide_Stroke3.KeyPress, Rotate_Stroke3.KeyPress
        numkeyPress(sender, e)
    End Sub
    Private Sub tab3D_Right_Click(sender As System.Object, e As System.EventArgs) Handles tab3D_Right.Click

    End Sub
    Private Sub Targ1AZM_TextChanged(sender As System.Object, e As System.EventArgs) Handles Targ1AZM.TextChanged

    End Sub
    ''' <summary>
    ''' Deletes exactly one selected survey row from the grid and the database. With no selection it
    ''' does nothing, and with several it asks for a single row.
    ''' </summary>
    Private Sub btnDeleteRow_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteRow.Click
        Try
            Dim selected As Xceed.Grid.Row
            Dim selectedIdx As Integer
            If gridMY.SelectedRows.Count = 0 Then Exit Sub
            If gridMY.SelectedRows.Count > 1 Then
                MessageBox.Show("Please select one row before clicking on ""Delete"" button.")
                Exit Sub
            End If

            selected = gridMY.SelectedRows(0)
            selectedIdx = gridMY.DataRows.IndexOf(gridMY.SelectedRows(0))

            ' The grid is bound through NavSurveysAnalysisBindingSource, so grid data row N is the
            ' binding source's row N, in the grid's sort.
            CType(NavSurveysAnalysisBindingSource(selectedIdx), DataRowView).Row.Delete()
            ' Without this call the row would only be marked deleted in RTDataSet and would return
            ' on the next load.
            NavSurveysAnalysisTableAdapter.Update(RTDataSet.NavSurveysAnalysis)
            gridMY.Invalidate()

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "btnDeleteRow_Click")
        End Try
    End Sub
    Private Sub txtActivity2_Click(sender As Object, e As EventArgs) Handles txtActivity2.Click

    End Sub


    Private Sub txtMessage_TextChanged(sender As Object, e As EventArgs)

    End Sub
    Private Sub txtWRInput_TextChanged(sender As Object, e As System.EventArgs) Handles txtWRInput.TextChanged

    End Sub
    Private Sub txtTarg1UpDown_TextChanged(sender As Object, e As System.EventArgs) Handles txtTarg1UpDown.TextChanged

    End Sub
    Private Sub Buttons_Click(sender As System.Object, e As System.EventArgs) Handles Rotate_WOB.Click, Rotate_DiffPress.Click, Rotate_StringRPM.Click, Rotate_Stroke1.Click, Rotate_Stroke2.Click, Rotate_Stroke3.Click, Slide_WOB.Click, Slide_DiffPress.Click, Slide_StringRPM.Click, Slide_Stroke1.Click, Slide_Stroke2.Click, Slide_Stroke3.Click
        SelectWhenClicked(sender, e)
    End Sub
    ''' <summary>
    ''' Each parameter box's Tag holds the value to restore, and all twelve are copied back before
    ''' the calculated values are refreshed.
    ''' </summary>
    Private Sub btnReset_Click(sender As System.Object, e As System.EventArgs) Handles btnReset.Click
        Try
            Rotate_WOB.Text = Rotate_WOB.Tag
            Rotate_DiffPress.Text = Rotate_DiffPress.Tag
            Rotate_StringRPM.Text = Rotate_StringRPM.Tag
            Rotate_Stroke1.Text = Rotate_Stroke1.Tag
            Rotate_Stroke2.Text = Rotate_Stroke2.Tag
            Rotate_Stroke3.Text = Rotate_Stroke3.Tag
            Slide_WOB.Text = Slide_WOB.Tag
            Slide_DiffPress.Text = Slide_DiffPress.Tag
            Slide_StringRPM.Text = Slide_StringRPM.Tag
            Slide_Stroke1.Text = Slide_Stroke1.Tag
            Slide_Stroke2.Text = Slide_Stroke2.Tag
            Slide_Stroke3.Text = Slide_Stroke3.Tag
            UpdateNavCalcValues()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Works out which pump's checkbox changed from the sender's name. Checking it enables both of
    ''' that pump's boxes and fills them from the Rotate box's Tag. Unchecking disables them and
    ''' sets them to 0. The value passes through DisableTextboxes' Integer parameter, so a Tag of
    ''' "95.6" shows as 96.
    ''' </summary>
    Private Sub chkStrokes_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkStroke1.CheckedChanged, chkStroke2.CheckedChanged, chkStroke3.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        Try
            Select Case sender.name
                Case "chkStroke1"
                    Dim bln As Boolean = sender.Checked
                    DisableTextboxes(Rotate_Stroke1, Slide_Stroke1, bln, Rotate_Stroke1.Tag)
                Case "chkStroke2"
                    Dim bln As Boolean = sender.Checked
                    DisableTextboxes(Rotate_Stroke2, Slide_Stroke2, bln, Rotate_Stroke2.Tag)
                Case "chkStroke3"
                    Dim bln As Boolean = sender.Checked
                    DisableTextboxes(Rotate_Stroke3, Slide_Stroke3, bln, Rotate_Stroke3.Tag)
            End Select

            UpdateNavCalcValues()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' When chkSameStroke is checked, the value just edited in any stroke box is copied to every
    ''' checked pump before recalculating.
    ''' </summary>
    Private Sub Strokes_LostFocus(sender As System.Object, e As System.EventArgs) Handles Rotate_Stroke1.LostFocus, Rotate_Stroke2.LostFocus, Rotate_Stroke3.LostFocus, Slide_Stroke1.LostFocus, Slide_Stroke2.LostFocus, Slide_Stroke3.LostFocus
        Try
            If blnForm3DLoading Then Exit Sub
            If chkSameStroke.Checked Then ApplySameStrokesForPumps(sender)
            UpdateNavCalcValues()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Copies one stroke value to every pump whose checkbox is checked, and zeroes and disables the
    ''' unchecked pumps. Nothing means the source is Rotate_Stroke1. Non-numeric text leaves every
    ''' box unchanged.
    ''' </summary>
    Public Sub ApplySameStrokesForPumps(ByRef sender As System.Windows.Forms.TextBox)
        If sender Is Nothing Then sender = Rotate_Stroke1
        Dim tb As TextBox = sender
        If IsNumeric(tb.Text) = False Then Exit Sub
        Dim dblStrokeVal As Double = tb.Text
        ' dblStrokeVal goes into DisableTextboxes' Integer parameter and is rounded to even there,
        ' so 62.5 becomes 62 and 63.5 becomes 64.
        If chkStroke1.Checked Then
            DisableTextboxes(Rotate_Stroke1, Slide_Stroke1, True, dblStrokeVal)
        Else
            DisableTextboxes(Rotate_Stroke1, Slide_Stroke1, False)
        End If
        If chkStroke2.Checked Then
            DisableTextboxes(Rotate_Stroke2, Slide_Stroke2, True, dblStrokeVal)
        Else
            DisableTextboxes(Rotate_Stroke2, Slide_Stroke2, False)
        End If
        If chkStroke3.Checked Then
            DisableTextboxes(Rotate_Stroke3, Slide_Stroke3, True, dblStrokeVal)
        Else
            DisableTextboxes(Rotate_Stroke3, Slide_Stroke3, False)
        End If

    End Sub
    ''' <summary>
    ''' True enables both boxes and shows intValue, and False disables them and shows 0. Either box
    ''' may be Nothing and is then skipped.
    ''' </summary>
    Public Sub DisableTextboxes(ByRef tb1 As System.Windows.Forms.TextBox, ByRef tb2 As System.Windows.Forms.TextBox, bln As Boolean, Optional ByVal intValue As Integer = 0)
        If tb1 IsNot Nothing Then
            tb1.Enabled = bln
            If bln = False Then
                tb1.Text = 0
            Else
                tb1.Text = intValue
            End If
        End If
        If tb2 IsNot Nothing Then
            tb2.Enabled = bln
            If bln = False Then
                tb2.Text = 0
            Else
                tb2.Text = intValue
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the job info page of the BHA input dialog. The values are recalculated after it
    ''' closes, whatever the dialog result.
    ''' </summary>
    Private Sub btnPumps_Click(sender As Object, e As EventArgs) Handles btnPumps.Click
        Try
            Using BHA As New BHAInput
                BHA.SelectedTabpage = BHA.tabJobInfo
                BHA.ShowDialog()
            End Using
            UpdateNavCalcValues()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only checking the box applies the shared stroke, taking the value from Rotate_Stroke1.
    ''' Unchecking it leaves the current values.
    ''' </summary>
    Private Sub chkSameStroke_CheckedChanged(sender As Object, e As EventArgs) Handles chkSameStroke.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        If chkSameStroke.Checked Then
            ApplySameStrokesForPumps(Nothing)
            UpdateNavCalcValues()
        End If
    End Sub
    ''' <summary>
    ''' The early exit for loading comes before the Try, so CurDrillModeChangedByNAV stays set while
    ''' the form loads. Later, the Finally clears it whether or not it caused an exit, so setting
    ''' the flag before a programmatic change suppresses only the next event.
    ''' </summary>
    Private Sub cmbActInput_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbActInput.SelectedIndexChanged
        If blnForm3DLoading Then Exit Sub
        Try
            If CurDrillModeChangedByNAV Then Exit Sub
            UpdateCurInputControls(cmbActInput.Text)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "cmbActInput_TextChanged")
        Finally
            CurDrillModeChangedByNAV = False
        End Try
    End Sub
    ''' <summary>
    ''' Listens to TextChanged instead of SelectedIndexChanged, so typed text also updates the
    ''' next-activity controls. The flag handling matches cmbActInput.
    ''' </summary>
    Private Sub cmbActNextInput_TextChanged(sender As Object, e As EventArgs) Handles cmbActNextInput.TextChanged
        If blnForm3DLoading Then Exit Sub
        Try
            If NextDrillModeChangedByNAV Then Exit Sub
            UpdateNextInputControls(cmbActNextInput.Text)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "cmbActNextInput_TextChanged")
        Finally
            NextDrillModeChangedByNAV = False
        End Try
    End Sub

    ''' <summary>
    ''' Treats only the exact text "Slide" as slide mode and anything else as rotate. Target
    ''' toolface is shown only when both the mode and the approved activity are Slide. It is blank
    ''' when only the mode is Slide and "n/a" in rotate mode. Only pumps 1 and 2 have boxes here, so
    ''' Stroke3 is not shown.
    ''' </summary>
    Public Sub UpdateCurInputControls(DrillMode As String)
        Try
            Dim intMode As Integer
            If DrillMode = "Slide" Then intMode = 1 Else intMode = 0
            txtEndMDInput.Text = Format(CurApprovedSP.EndDepth, "0.00")
            If intMode = 1 Then
                If CurApprovedSP.Activity = "Slide" Then
                    txtTargetTFInput.Text = Format(CurApprovedSP.TargetTF, "0.0")
                Else
                    txtTargetTFInput.Text = ""
                End If
            Else
                txtTargetTFInput.Text = "n/a"
            End If
            txtMYInput.Text = Format(curNAVMotorYield, "0.0")
            txtWOBInput.Text = IIf(intMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)
            txtDiffPressInput.Text = IIf(intMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
            txtRPMInput.Text = IIf(intMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
            txtSPM1Input.Text = IIf(intMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
            txtSPM2Input.Text = IIf(intMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateCurInputControls")
        End Try

    End Sub

#End Region

End Class
