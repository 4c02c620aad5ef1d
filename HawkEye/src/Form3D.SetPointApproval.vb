' Takes the directional driller's set-point entries for the current and next interval, checks
' them, stores them in CurApprovedSP or NextApprovedSP and hands them to save routines. An
' accepted current set point is then assigned to CurDrillerSP and shown in the DD panel's driller
' fields. Set points received for the driller (Driller_CurSP, Driller_NextSP) are written into the
' driller panel only while UpdateDrillerInterface is set, and the driller's confirmation is
' written back to the NavSetPts table. A separate handler captures rotate and slide drilling
' parameters. Handlers log any exception and show its details only in DebugMode.
Imports HawkEye.CommonModule
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.Constants
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports Xceed.Grid
Imports System.Drawing
Imports HawkEye.NAV_Module
Imports HawkEye.GeneralModule


Partial Public Class Form3D
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The alert box is cleared even when AcceptCurSetPoint stops on a validation message, because
	''' that method does not report whether it succeeded.
	''' </summary>
	Private Sub btnAcceptCurSP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAcceptCurSP.Click

		AcceptCurSetPoint()

		rtbAlertsForDD.Text = ""
	End Sub 'btnAcceptCurSP_Click

	''' <summary>
	''' Checks the inputs in a fixed order and writes each value into CurApprovedSP as soon as it
	''' passes. On the first missing required value it focuses that box, shows a message and exits.
	''' Fields assigned before that point stay changed, but nothing is saved. Required: end depth,
	''' activity, WOB, differential pressure, RPM, motor yield, and strokes for pump 1 or pump 2.
	''' Target TF is required only for Slide. The auto-approve checkbox also calls this method.
	''' </summary>
	Public Sub AcceptCurSetPoint()

		Try

			With CurApprovedSP

				If IsNumeric(txtEndMDInput.Text) Then
					.EndDepth = txtEndMDInput.Text
				Else
					txtEndMDInput.Focus()
					MessageBox.Show("Please input the end depth for this set point.")
					Exit Sub
				End If

				If cmbActInput.Text = "" Then
					cmbActInput.Focus()
					MessageBox.Show("Please select the current activity for this set point.")
					Exit Sub
				Else
					.Activity = cmbActInput.Text
				End If

				If IsNumeric(txtTargetTFInput.Text) Then
					.TargetTF = txtTargetTFInput.Text
					' Keeps a one-decimal text copy of the target toolface, e.g. a target of 45 is
					' kept as 45.0.
					InTargetTF = Strings.Format(.TargetTF, "0.0")
				Else
					' The match is exact and case-sensitive, so only "Slide" makes target TF
					' mandatory; any other activity stores 0 when the box is blank.
					If .Activity = "Slide" Then
						txtTargetTFInput.Focus()
						MessageBox.Show("Please input the target TF for Sliding.")
						Exit Sub
					Else
						.TargetTF = 0
					End If
				End If

				' Off-bottom TF is optional and falls back to 0.
				If IsNumeric(txtOffBotTFInput.Text) Then
					.OffBottomTF = txtOffBotTFInput.Text
				Else
					.OffBottomTF = 0
				End If

				If IsNumeric(txtWOBInput.Text) Then
					.WOB = txtWOBInput.Text
				Else
					txtWOBInput.Focus()
					MessageBox.Show("Please input the WOB for this set point.")
					Exit Sub
				End If

				If IsNumeric(txtDiffPressInput.Text) Then
					.DiffPress = txtDiffPressInput.Text
				Else
					txtDiffPressInput.Focus()
					MessageBox.Show("Please input the differential pressure for this set point.")
					Exit Sub
				End If

				If IsNumeric(txtRPMInput.Text) Then
					.StringRPM = txtRPMInput.Text
				Else
					txtRPMInput.Focus()
					MessageBox.Show("Please input the RPM for this set point.")
					Exit Sub
				End If

				' Each pump's strokes fall back to 0 when the box is not numeric.
				If IsNumeric(txtSPM1Input.Text) Then
					.Stroke1 = txtSPM1Input.Text
				Else
					.Stroke1 = 0
				End If
				If IsNumeric(txtSPM2Input.Text) Then
					.Stroke2 = txtSPM2Input.Text
				Else
					.Stroke2 = 0
				End If
				If IsNumeric(txtSPM3Input.Text) Then
					.Stroke3 = txtSPM3Input.Text
				Else
					.Stroke3 = 0
				End If

				' This runs after the stroke assignments, so Stroke1 and Stroke2 are already 0
				' when it rejects. Pump 3 alone does not pass, while an entered "0" counts as
				' numeric and does pass.
				If Not IsNumeric(txtSPM1Input.Text) AndAlso Not IsNumeric(txtSPM2Input.Text) Then
					txtSPM1Input.Focus()
					MessageBox.Show("Please input the stroke number for Pump 1 and/or Pump 2.")
					Exit Sub
				End If

				' Start depth and hole depth are optional; a non-numeric box leaves the previous
				' value in place rather than resetting it.
				If IsNumeric(txtStartMDCur.Text) Then
					.StartDepth = txtStartMDCur.Text
				End If

				If IsNumeric(txtHoleDepthDD.Text) Then
					.HoleDepthWhenAccept = txtHoleDepthDD.Text
				End If

				' Motor yield is required and is also copied to curNAVMotorYield. WR and BR below
				' are optional and update their curNAV copies only when numeric.
				If IsNumeric(txtMYInput.Text) Then
					.MotorYield = txtMYInput.Text
					curNAVMotorYield = .MotorYield
				Else
					txtMYInput.Focus()
					MessageBox.Show("Please input the current motor yield for this set point.")
					Exit Sub
				End If

				If IsNumeric(txtWRInput.Text) Then
					.WR = txtWRInput.Text
					curNAVWR = .WR
				End If

				If IsNumeric(txtBRInput.Text) Then
					.BR = txtBRInput.Text
					curNAVBR = .BR
				End If

				' Reached only after every check has passed: save first, then flip the accept
				' button to green and the acknowledge indicator to red, then refresh the DD view.
				SaveApprovedSetPointToServer()

				ChangeButtonProperties(btnAcceptCurSP, "Accepted", Color.Green)
				ChangeButtonProperties(txtDrillerACK, "Waiting To Acknowledge", Color.Red)

				CurDrillerSP = CurApprovedSP

				UpdateDDInterface_CurDrillerSP()
			End With
		Catch ex As Exception
			LogException(ex)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "btnAcceptCurSP")
		Finally

		End Try

	End Sub 'AcceptCurSetPoint

	Private Sub btnAcceptNextSP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAcceptNextSP.Click

		AcceptNEXTSetPoint()

	End Sub 'btnAcceptNextSP_Click


	''' <summary>
	''' Same pattern as AcceptCurSetPoint, but for NextApprovedSP. Start depth is required here,
	''' there is no motor yield, WR, BR or pump check, and InTargetTF is not set. CurDrillerSP and
	''' the acknowledge indicator are not touched.
	''' </summary>
	Public Sub AcceptNEXTSetPoint()

		Try

			With NextApprovedSP

				If IsNumeric(txtEndMDNextInput.Text) Then
					.EndDepth = txtEndMDNextInput.Text
				Else
					txtEndMDNextInput.Focus()
					MessageBox.Show("Please input the end depth for the next set point.")
					Exit Sub
				End If

				If IsNumeric(txtStartMDNextInput.Text) Then
					.StartDepth = txtStartMDNextInput.Text
				Else
					txtStartMDNextInput.Focus()
					MessageBox.Show("Please input the start depth for the next set point.")
					Exit Sub
				End If

				If cmbActNextInput.Text = "" Then
					cmbActNextInput.Focus()
					MessageBox.Show("Please select the activity for the next set point.")
					Exit Sub
				Else
					.Activity = cmbActNextInput.Text
				End If

				If IsNumeric(txtTargetTFNextInput.Text) Then
					.TargetTF = txtTargetTFNextInput.Text
				Else
					If .Activity = "Slide" Then
						txtTargetTFNextInput.Focus()
						MessageBox.Show("Please input the target TF for the next set point.")
						Exit Sub
					Else
						.TargetTF = 0
					End If
				End If

				If IsNumeric(txtOffBotTFNextInput.Text) Then
					.OffBottomTF = txtOffBotTFNextInput.Text
				Else
					.OffBottomTF = 0
				End If

				If IsNumeric(txtWOBNextInput.Text) Then
					.WOB = txtWOBNextInput.Text
				Else
					txtWOBNextInput.Focus()
					MessageBox.Show("Please input the WOB for the next set point.")
					Exit Sub
				End If

				If IsNumeric(txtDiffPressNextInput.Text) Then
					.DiffPress = txtDiffPressNextInput.Text
				Else
					txtDiffPressNextInput.Focus()
					MessageBox.Show("Please input the differential pressure for the next set point.")
					Exit Sub
				End If

				If IsNumeric(txtRPMNextInput.Text) Then
					.StringRPM = txtRPMNextInput.Text
				Else
					txtRPMNextInput.Focus()
					MessageBox.Show("Please input the RPM for the next set point.")
					Exit Sub
				End If

				If IsNumeric(txtSPM1NextInput.Text) Then
					.Stroke1 = txtSPM1NextInput.Text
				Else
					.Stroke1 = 0
				End If
				If IsNumeric(txtSPM2NextInput.Text) Then
					.Stroke2 = txtSPM2NextInput.Text
				Else
					.Stroke2 = 0
				End If
				If IsNumeric(txtSPM3NextInput.Text) Then
					.Stroke3 = txtSPM3NextInput.Text
				Else
					.Stroke3 = 0
				End If

				SaveApprovedNextSP()

				ChangeButtonProperties(btnAcceptNextSP, "Accepted", Color.Green)

			End With
		Catch ex As Exception
			LogException(ex)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "AcceptNEXTSetPoint")
		Finally

		End Try

	End Sub 'AcceptNEXTSetPoint

	''' <summary>
	''' The loading flag stops this from approving while the form sets the checkbox during load.
	''' Only checking the box approves; unchecking does nothing.
	''' </summary>
	Private Sub chkAutoApproveCur_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoApproveCur.CheckedChanged
		If blnForm3DLoading Then Exit Sub
		Try
			If chkAutoApproveCur.Checked Then
				AcceptCurSetPoint()
			End If
		Catch ex As Exception
			LogException(ex)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Auto Approve Current Set Point")
		End Try
	End Sub 'chkAutoApproveCur_CheckedChanged

	''' <summary>
	''' Writes CurDrillerSP into the DD panel's driller fields only when UpdateDDInterface is set.
	''' There is no exception handler here, so errors propagate to the caller.
	''' </summary>
	Public Sub UpdateDDInterface_CurDrillerSP()
		If UpdateDDInterface Then

			With CurDrillerSP

				txtActDriller.Text = .Activity
				txtStartMDDriller.Text = .StartDepth
				txtEndMDDriller.Text = .EndDepth
				txtTargetTFDriller.Text = .TargetTF
				txtOffBotTFDriller.Text = .OffBottomTF
				txtWOBDriller.Text = .WOB
				txtDiffPressDriller.Text = .DiffPress
				txtRPMDriller.Text = .StringRPM
				txtSPM1Driller.Text = .Stroke1
				txtSPM2Driller.Text = .Stroke2
				txtSPM3Driller.Text = .Stroke3
			End With
		End If

	End Sub 'UpdateDDInterface_CurDrillerSP

	''' <summary>
	''' Moves the displayed next set point into the driller's current fields and blanks the next
	''' fields and the DD comment. Only the display changes: Driller_CurSP and the received-time
	''' label are left as they were.
	''' </summary>
	Public Sub LoadNextSPtoCurrent_Driller()
		If UpdateDrillerInterface = False Then Exit Sub

		Try

			With Driller_NextSP
				DCurActivity.Text = .Activity
				DCurStartMD.Text = .StartDepth
				DCurEndMD.Text = .EndDepth
				DCurTargetTF.Text = .TargetTF
				DCurOffBotTF.Text = .OffBottomTF
				DCurWOB.Text = .WOB
				DCurDiffPress.Text = .DiffPress
				DCurStringRPM.Text = .StringRPM
				DCurPump1.Text = .Stroke1
				DCurPump2.Text = .Stroke2
				DCurPump3.Text = .Stroke3
				DCurTFEfficiency.Text = .TFEfficiency

				txtDDComment.Text = ""
				DNextActivity.Text = ""
				DNextStartMD.Text = ""
				DNextEndMD.Text = ""
				DNextTargetTF.Text = ""
				DNextOFfBOtTF.Text = ""
				DNextWOB.Text = ""
				DNextDiffPress.Text = ""
				DNextStringRPM.Text = ""
				DNextPump1.Text = ""
				DNextPump2.Text = ""
				DNextPump3.Text = ""

			End With
		Catch ex As Exception
			LogException(ex)
		Finally

		End Try

	End Sub 'LoadNextSPtoCurrent_Driller

	''' <summary>
	''' Shows Driller_CurSP to the driller, with its time stamp converted to local 24-hour time,
	''' e.g. 14:05:09. The confirm button is reset to red "Confirm" so the new values need
	''' acknowledging.
	''' </summary>
	Public Sub GetCurDrillerSP()
		Try
			If UpdateDrillerInterface Then
				With Driller_CurSP
					TimeReceivedFromDD.Text = Strings.Format(.TimeStamp.ToLocalTime, "HH:mm:ss")

					DCurActivity.Text = .Activity
					DCurStartMD.Text = .StartDepth
					DCurEndMD.Text = .EndDepth
					DCurTargetTF.Text = .TargetTF
					DCurOffBotTF.Text = .OffBottomTF
					DCurWOB.Text = .WOB
					DCurDiffPress.Text = .DiffPress
					DCurStringRPM.Text = .StringRPM
					DCurPump1.Text = .Stroke1
					DCurPump2.Text = .Stroke2
					DCurPump3.Text = .Stroke3
					DCurTFEfficiency.Text = .TFEfficiency

					txtDDComment.Text = .Comment

					ChangeButtonProperties(btnDrillerConfirm, "Confirm", Color.Red)
				End With
			End If
		Catch ex As Exception
			LogException(ex)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetCurrentDrillerSP")
		Finally

		End Try
	End Sub 'GetCurDrillerSP

	''' <summary>
	''' Fills the driller's next fields from Driller_NextSP and, like GetCurDrillerSP, resets the
	''' confirm button so the driller must confirm again.
	''' </summary>
	Public Sub GetNextDrillerSP()
		Try
			If UpdateDrillerInterface Then

				With Driller_NextSP
					DNextActivity.Text = .Activity
					DNextStartMD.Text = .StartDepth
					DNextEndMD.Text = .EndDepth
					DNextTargetTF.Text = .TargetTF
					DNextOFfBOtTF.Text = .OffBottomTF
					DNextWOB.Text = .WOB
					DNextDiffPress.Text = .DiffPress
					DNextStringRPM.Text = .StringRPM
					DNextPump1.Text = .Stroke1
					DNextPump2.Text = .Stroke2
					DNextPump3.Text = .Stroke3

					ChangeButtonProperties(btnDrillerConfirm, "Confirm", Color.Red)
				End With
			End If
		Catch ex As Exception
			LogException(ex)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetCurrentDrillerSP")
		Finally

		End Try
	End Sub 'GetNextDrillerSP

	Private Sub btnDrillerConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDrillerConfirm.Click

		If UpdateDrillerInterface Then
			ConfirmedFromDriller()
		End If

	End Sub 'btnDrillerConfirm_Click

	''' <summary>
	''' Records the driller's acknowledgement on the matching NavSetPts row. Field-type viewers
	''' return without writing anything.
	''' </summary>
	Public Sub ConfirmedFromDriller()

		If intViewer = TypeUsage.Field Then
			Exit Sub
		End If

		Dim sqlconn As New SqlConnection(GeneralModule.RTConnect)

		Try
			Dim strCmd As String = ""
			Dim strDateTime As String

			strCmd &= "Acknowledge = " & 1 & ", "
			' The acknowledgement time is stored in UTC with milliseconds, in the same text
			' pattern used for the time stamp match below.
			strDateTime = Strings.Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff")
			strCmd &= "TimeAcknowledge = '" & strDateTime & "', "
			strCmd &= "DrillerAcct = @DrillerAcct, "

			' Trims the space and then the comma, in that order, so "..., DrillerAcct =
			' @DrillerAcct, " ends cleanly before WHERE.
			strCmd = strCmd.TrimEnd(" ")
			strCmd = strCmd.TrimEnd(",")

			If strCmd = "" Then
				Exit Sub
			End If

			' The row is chosen by job ID and by a time stamp exactly equal to
			' DrillerMaxCurSPTime. If no row carries that exact stamp, nothing is updated.
			Dim strSqlcmd As String = "UPDATE NavSetPts" & " SET " & strCmd &
				" WHERE ID = @ID" &
				" AND TimeStamp = '" & Strings.Format(DrillerMaxCurSPTime, "yyyy-MM-ddTHH:mm:ss.fff") & "'"

			Dim intRowsAffected As Integer

			OpenSQL_Connection(sqlconn)

			Dim sqlcommand As New SqlCommand(strSqlcmd, sqlconn)
			' A Nothing user ID or job ID is sent as an empty string, so the parameter always has
			' a value.
			sqlcommand.Parameters.AddWithValue("@DrillerAcct", If(UserID, ""))
			sqlcommand.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))

			intRowsAffected = sqlcommand.ExecuteNonQuery()

			' The button turns green only when at least one row changed; otherwise it keeps its
			' "Confirm" state.
			If intRowsAffected > 0 Then
				ChangeButtonProperties(btnDrillerConfirm, "Confirmed", Color.Green)
			End If

		Catch ex As Exception 'Modifications to the database did not succeed
			LogException(ex)
			CloseSQL_Connection(sqlconn)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ConfirmedFromDriller")
		Finally

			CloseSQL_Connection(sqlconn)
		End Try

	End Sub 'ConfirmedFromDriller

	''' <summary>
	''' Copies the rotate and slide parameters into curDrillingSP, storing 0 for any non-numeric
	''' box. Each chkStroke box controls both the rotate and slide strokes for that pump; an
	''' unticked pump stores 0 in both.
	''' </summary>
	Private Sub btnAccept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAccept.Click
		Try
			With curDrillingSP
				If IsNumeric(Rotate_WOB.Text) Then
					.Rotate_WOB = Rotate_WOB.Text
				Else
					.Rotate_WOB = 0
				End If

				If IsNumeric(Rotate_DiffPress.Text) Then
					.Rotate_DiffPress = Rotate_DiffPress.Text
				Else
					.Rotate_DiffPress = 0
				End If

				If IsNumeric(Rotate_StringRPM.Text) Then
					.Rotate_StringRPM = Rotate_StringRPM.Text
				Else
					.Rotate_StringRPM = 0
				End If

				If chkStroke1.Checked Then
					' IIf evaluates both branches, which is harmless here because neither branch
					' has side effects.
					.Rotate_Stroke1 = IIf(IsNumeric(Rotate_Stroke1.Text), Rotate_Stroke1.Text, 0)
				Else
					.Rotate_Stroke1 = 0
				End If

				If chkStroke2.Checked Then
					.Rotate_Stroke2 = IIf(IsNumeric(Rotate_Stroke2.Text), Rotate_Stroke2.Text, 0)
				Else
					.Rotate_Stroke2 = 0
				End If

				If chkStroke3.Checked Then
					.Rotate_Stroke3 = IIf(IsNumeric(Rotate_Stroke3.Text), Rotate_Stroke3.Text, 0)
				Else
					.Rotate_Stroke3 = 0
				End If

				If IsNumeric(Slide_WOB.Text) Then
					.Slide_WOB = Slide_WOB.Text
				Else
					.Slide_WOB = 0
				End If

				If IsNumeric(Slide_DiffPress.Text) Then
					.Slide_DiffPress = Slide_DiffPress.Text
				Else
					.Slide_DiffPress = 0
				End If


				' Slide RPM is always stored as 0 and has no input box.
				.Slide_StringRPM = 0


				If chkStroke1.Checked Then
					.Slide_Stroke1 = IIf(IsNumeric(Slide_Stroke1.Text), Slide_Stroke1.Text, 0)
				Else
					.Slide_Stroke1 = 0
				End If

				If chkStroke2.Checked Then
					.Slide_Stroke2 = IIf(IsNumeric(Slide_Stroke2.Text), Slide_Stroke2.Text, 0)
				Else
					.Slide_Stroke2 = 0
				End If

				If chkStroke3.Checked Then
					.Slide_Stroke3 = IIf(IsNumeric(Slide_Stroke3.Text), Slide_Stroke3.Text, 0)
				Else
					.Slide_Stroke3 = 0
				End If

				' Values are written to tags before being sent to the server.
				SaveCurValuesToTags()
				SaveDrillingStPtsToServer()

				If CallingFromProjectWard Then
					ProjectWizard.BringToFront()
				End If

			End With
		Catch ex As Exception
			LogException(ex)
			If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
		Finally
			' Resetting in Finally means later accepts do not bring the project wizard forward,
			' even after an exception.
			CallingFromProjectWard = False
		End Try

	End Sub 'btnAccept_Click

End Class 'Form3D
