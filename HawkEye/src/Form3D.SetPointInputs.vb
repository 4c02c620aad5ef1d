' Loads drilling set points from the server into the form's rotate and slide text boxes, and
' watches edits to the current and next set-point inputs so that a changed value turns the
' matching accept or approve button red. LoadDrillingSetPts fills the shared curDrillingSP record,
' shows it, and then calls SaveCurValuesToTags so each box's Tag holds the loaded value. The three
' LostFocus handlers pick the field to compare by the leaving control's name, checking it against
' CurApprovedSP or NextApprovedSP. They rely on Option Strict Off for the late-bound sender.name
' and sender.Text. The current set point's end depth and the next one's start depth are kept equal
' by copying either into the other.
Option Strict Off
Option Explicit On
Imports HawkEye.GeneralModule

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "DD Parameters"
    ''' <summary>
    ''' Fills curDrillingSP from the server's delimited reply, or with zeros when the reply is
    ''' empty, then writes every value to the screen and records it in the Tags. Any exception in
    ''' the server read, the parsing or the display is logged by the outer handler without a message
    ''' box, so a failure can leave curDrillingSP only partly updated and the screen unchanged.
    ''' </summary>
    Public Sub LoadDrillingSetPts()
        ' Set points are refreshed only in the NAV viewer and only while UpdateDDInterface is on;
        ' otherwise the form keeps whatever it last showed.
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If UpdateDDInterface = False Then Exit Sub
        Try
            Dim Timestamp As DateTime = Nothing
            Dim strDDSetPts As String = GetDrillingStPtsFromServer(Timestamp)
            If strDDSetPts <> "" Then
                ' The timestamp's ticks are re-wrapped with Kind Utc so that ToLocalTime below
                ' converts it, instead of treating it as already local.
                curDrillingSP.TimeStamp = New DateTime(Timestamp.Ticks, DateTimeKind.Utc)
                ' Fields 1 through 12 are read in a fixed order and field 0 is skipped, so a reply
                ' needs at least 13 pipe-separated fields. A shorter reply throws
                ' IndexOutOfRangeException partway through the With block, leaving the earlier
                ' fields assigned and the rest unchanged.
                Dim strsDDSetPts As String() = strDDSetPts.Split("|")
                With curDrillingSP
                    ' RevPerGal comes from the motor data held by frmmodDD, not from the server
                    ' string, on both the loaded and the empty path.
                    .RevPerGal = frmmodDD.DDEnvelope.DDMotor.REVPERGAL
                    .Rotate_WOB = GetValue(strsDDSetPts(1))
                    .Rotate_DiffPress = GetValue(strsDDSetPts(2))
                    .Rotate_StringRPM = GetValue(strsDDSetPts(3))
                    .Rotate_Stroke1 = GetValue(strsDDSetPts(4))
                    .Rotate_Stroke2 = GetValue(strsDDSetPts(5))
                    .Rotate_Stroke3 = GetValue(strsDDSetPts(6))
                    .Slide_WOB = GetValue(strsDDSetPts(7))
                    .Slide_DiffPress = GetValue(strsDDSetPts(8))
                    .Slide_StringRPM = GetValue(strsDDSetPts(9))
                    .Slide_Stroke1 = GetValue(strsDDSetPts(10))
                    .Slide_Stroke2 = GetValue(strsDDSetPts(11))
                    .Slide_Stroke3 = GetValue(strsDDSetPts(12))
                End With
            Else
                ' With no reply, every rotate and slide value is zeroed, so the boxes below show 0
                ' rather than stale numbers.
                Try
                    With curDrillingSP
                        ' The timestamp is built from local Now, shifted back 6142 seconds,
                        ' converted to UTC ticks and tagged Utc, so it shows that far before the
                        ' current local time.
                        .TimeStamp = New DateTime(Now.AddSeconds(-6142).ToUniversalTime.Ticks, DateTimeKind.Utc)
                        .RevPerGal = frmmodDD.DDEnvelope.DDMotor.REVPERGAL
                        .Rotate_WOB = 0
                        .Rotate_DiffPress = 0
                        .Rotate_StringRPM = 0
                        .Rotate_Stroke1 = 0
                        .Rotate_Stroke2 = 0
                        .Rotate_Stroke3 = 0
                        .Slide_WOB = 0
                        .Slide_DiffPress = 0
                        .Slide_StringRPM = 0
                        .Slide_Stroke1 = 0
                        .Slide_Stroke2 = 0
                        .Slide_Stroke3 = 0
                    End With
                Catch ex As System.Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
                End Try
            End If
            ' The display runs on both paths. Numeric fields are assigned to Text through implicit
            ' conversion, which Option Strict Off allows.
            With curDrillingSP
                Me.txtSettingTime.Text = Format(.TimeStamp.ToLocalTime, "hh:mm:ss tt MM/dd/yy")
                Me.Rotate_WOB.Text = .Rotate_WOB
                Me.Rotate_DiffPress.Text = .Rotate_DiffPress
                Me.Rotate_StringRPM.Text = .Rotate_StringRPM
                Me.Rotate_Stroke1.Text = .Rotate_Stroke1
                Me.Rotate_Stroke2.Text = .Rotate_Stroke2
                Me.Rotate_Stroke3.Text = .Rotate_Stroke3
                ' Each stroke box is ticked only when its rotate stroke value exceeds 5. For
                ' example, 5 leaves chkStroke1 clear and 5.5 ticks it. A non-numeric Text makes
                ' CDbl throw, and the outer Catch logs it.
                If CDbl(Me.Rotate_Stroke1.Text) > 5 Then Me.chkStroke1.Checked = True Else Me.chkStroke1.Checked = False
                If CDbl(Me.Rotate_Stroke2.Text) > 5 Then Me.chkStroke2.Checked = True Else Me.chkStroke2.Checked = False
                If CDbl(Me.Rotate_Stroke3.Text) > 5 Then Me.chkStroke3.Checked = True Else Me.chkStroke3.Checked = False
                Me.Slide_WOB.Text = .Slide_WOB
                Me.Slide_DiffPress.Text = .Slide_DiffPress
                Me.Slide_StringRPM.Text = .Slide_StringRPM
                Me.Slide_Stroke1.Text = .Slide_Stroke1
                Me.Slide_Stroke2.Text = .Slide_Stroke2
                Me.Slide_Stroke3.Text = .Slide_Stroke3
                ' The Tags are written last, after the boxes hold the same values, so each box's
                ' Tag matches its displayed value.
                SaveCurValuesToTags()
            End With
        Catch ex As System.Exception
            LogException(ex, "", "")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Copies each of the twelve rotate and slide values from curDrillingSP into the Tag of the
    ''' text box of the same name, leaving Text untouched.
    ''' </summary>
    Public Sub SaveCurValuesToTags()
        With curDrillingSP
            Rotate_WOB.Tag = .Rotate_WOB
            Rotate_DiffPress.Tag = .Rotate_DiffPress
            Rotate_StringRPM.Tag = .Rotate_StringRPM
            Rotate_Stroke1.Tag = .Rotate_Stroke1
            Rotate_Stroke2.Tag = .Rotate_Stroke2
            Rotate_Stroke3.Tag = .Rotate_Stroke3
            Slide_WOB.Tag = .Slide_WOB
            Slide_DiffPress.Tag = .Slide_DiffPress
            Slide_StringRPM.Tag = .Slide_StringRPM
            Slide_Stroke1.Tag = .Slide_Stroke1
            Slide_Stroke2.Tag = .Slide_Stroke2
            Slide_Stroke3.Tag = .Slide_Stroke3
        End With
    End Sub
    ''' <summary>
    ''' Runs when motor yield, WR or BR loses focus. A value that differs from CurApprovedSP
    ''' relabels btnDDApply as a red "Approve". Nothing here sets the button back when the text
    ''' returns to the approved value.
    ''' </summary>
    Private Sub DrillingInputControls_LostFocus(sender As Object, e As System.EventArgs) Handles txtMYInput.LostFocus, txtWRInput.LostFocus, txtBRInput.LostFocus
        Try
            ' sender is late bound, so a sender without a name member throws and the Catch logs
            ' it.
            Dim strControlName As String = sender.name.ToString
            Dim blnInputChanged As Boolean = False
            Select Case strControlName
                Case "txtTFBiasInput"
                    If CurApprovedSP.TFBias <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtMYInput"
                    ' The <> compares the approved value with a string, so VB converts between the
                    ' two types. If the text cannot be converted, the comparison throws and the
                    ' button is left as it was.
                    If CurApprovedSP.MotorYield <> sender.Text Then
                        blnInputChanged = True
                        If WorkingOnDDProjection = True Then PreMDWhenMouseStopWheeling = -9999.95 'Reset MD when the DD changed
                    End If
                Case "txtWRInput"
                    If CurApprovedSP.WR <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtBRInput"
                    If CurApprovedSP.BR <> sender.Text Then
                        blnInputChanged = True
                    End If
            End Select
            If blnInputChanged = True Then
                ChangeButtonProperties(btnDDApply, "Approve", Color.Red, Nothing)
            End If
        Catch ex As System.Exception
            LogException(ex, "", "")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Same comparison pattern for the current set-point inputs against CurApprovedSP, flagging
    ''' btnAcceptCurSP.
    ''' </summary>
    Private Sub CurInputControls_LostFocus(sender As Object, e As System.EventArgs) Handles cmbActInput.LostFocus, txtSPM1Input.LostFocus, txtSPM2Input.LostFocus, txtSPM3Input.LostFocus, txtDiffPressInput.LostFocus, txtRPMInput.LostFocus,
      txtWOBInput.LostFocus, txtOffBotTFInput.LostFocus, txtEndMDInput.LostFocus, txtTargetTFInput.LostFocus
        Try
            Dim strControlName As String = sender.name.ToString
            Dim blnInputChanged As Boolean = False
            Select Case strControlName
                Case "cmbActInput"
                    If CurApprovedSP.Activity <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtEndMDInput"
                    ' A new end depth is copied into the next set point's start depth, and
                    ' btnAcceptNextSP is flagged too, so both set points need accepting again.
                    ' Setting Text in code does not move focus, so the copy does not fire
                    ' NextInputControls_LostFocus.
                    If CurApprovedSP.EndDepth <> sender.Text Then
                        Me.txtStartMDNextInput.Text = Me.txtEndMDInput.Text
                        ChangeButtonProperties(btnAcceptNextSP, "Accept", Color.Red, Nothing)
                        blnInputChanged = True
                    End If
                Case "txtTargetTFInput"
                    If CurApprovedSP.TargetTF <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtOffBotTFInput"
                    If CurApprovedSP.OffBottomTF <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtWOBInput"
                    If CurApprovedSP.WOB <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtDiffPressInput"
                    If CurApprovedSP.DiffPress <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtRPMInput"
                    If CurApprovedSP.StringRPM <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtSPM1Input"
                    If CurApprovedSP.Stroke1 <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtSPM2Input"
                    If CurApprovedSP.Stroke2 <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtSPM3Input"
                    If CurApprovedSP.Stroke3 <> sender.Text Then
                        blnInputChanged = True
                    End If
            End Select
            If blnInputChanged = True Then
                ChangeButtonProperties(btnAcceptCurSP, "Accept", Color.Red, Nothing)
            End If
        Catch ex As System.Exception
            LogException(ex, "", "")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of CurInputControls_LostFocus for the next set point, comparing against
    ''' NextApprovedSP and flagging btnAcceptNextSP.
    ''' </summary>
    Private Sub NextInputControls_LostFocus(sender As Object, e As System.EventArgs) Handles cmbActNextInput.LostFocus, txtStartMDNextInput.LostFocus, txtEndMDNextInput.LostFocus, txtTargetTFNextInput.LostFocus,
      txtOffBotTFNextInput.LostFocus, txtWOBNextInput.LostFocus, txtDiffPressNextInput.LostFocus, txtRPMNextInput.LostFocus,
      txtSPM1NextInput.LostFocus, txtSPM2NextInput.LostFocus, txtSPM3NextInput.LostFocus
        Try
            Dim strControlName As String = sender.name.ToString
            Dim blnInputChanged As Boolean = False
            Select Case strControlName
                Case "cmbActNextInput"
                    If NextApprovedSP.Activity <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtStartMDNextInput"
                    ' Editing the next start depth rewrites the current end depth to match and
                    ' flags the current accept button. This is the reverse of the txtEndMDInput
                    ' case, so the two depths stay equal whichever one is edited.
                    If NextApprovedSP.StartDepth <> sender.Text Then
                        Me.txtEndMDInput.Text = Me.txtStartMDNextInput.Text
                        ChangeButtonProperties(btnAcceptCurSP, "Accept", Color.Red, Nothing)
                        blnInputChanged = True
                    End If
                Case "txtEndMDNextInput"
                    If NextApprovedSP.EndDepth <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtTargetTFNextInput"
                    If NextApprovedSP.TargetTF <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtOffBotTFNextInput"
                    If NextApprovedSP.OffBottomTF <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtWOBNextInput"
                    If NextApprovedSP.WOB <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtDiffPressNextInput"
                    If NextApprovedSP.DiffPress <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtRPMNextInput"
                    If NextApprovedSP.StringRPM <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtSPM1NextInput"
                    If NextApprovedSP.Stroke1 <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtSPM2NextInput"
                    If NextApprovedSP.Stroke2 <> sender.Text Then
                        blnInputChanged = True
                    End If
                Case "txtSPM3NextInput"
                    If NextApprovedSP.Stroke3 <> sender.Text Then
                        blnInputChanged = True
                    End If
            End Select
            If blnInputChanged = True Then
                ChangeButtonProperties(btnAcceptNextSP, "Accept", Color.Red, Nothing)
            End If
        Catch ex As System.Exception
            LogException(ex, "", "")
        Finally
        End Try
    End Sub
#End Region
End Class
