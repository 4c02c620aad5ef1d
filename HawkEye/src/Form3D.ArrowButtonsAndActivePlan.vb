' Handles the plan-adjustment controls on the 3D form. Arrow buttons step the first target's
' inclination, azimuth and up/down and left/right offsets, and keep the BackboneProperties values
' and their text boxes in step. The up/down and left/right boxes rebuild the offset curve when
' focus leaves them. Each active-plan box records its text when it gains focus and compares it
' when it loses focus, and any change marks the Create and Send To Viewers buttons red. Other
' handlers reset inclination or azimuth from the proposal curve, show motor yield saved by other
' users, reload the analysis grid, and start the recalculation and survey-analysis threads.
Imports HawkEye.NAV_Module

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Arrows Movement Buttons"

    ''' <summary>
    ''' Check if the NAVMotorYield was updated by another user and show the new values
    ''' </summary>
    Public Sub CheckLatestMotorYield()
        ' Stays empty unless GetDataFromTableNAVMotorYield fills it, so an empty user ID is
        ' treated as another user's update.
        Dim strUserID As String
        Dim LastTimeUpdated As Date
        Try
            strUserID = ""
            ' Snapshots of the current values, compared afterwards with what the table call leaves
            ' in the shared variables, so the boxes change only when a value really moved.
            Dim TempNAVMotorYield = curNAVMotorYield
            Dim TempRSYield = curRS_Yield
            Dim TempIsRSS = IsRSS
            Dim TempRSSNum = curRSTF_VC
            Dim TempLastSurveysNum = curRS_NoOfLastSurveys

            NAV_Module.GetDataFromTableNAVMotorYield(curNAVMotorYield, strUserID, LastTimeUpdated, curRS_Yield, IsRSS, curRSTF_VC, curRS_NoOfLastSurveys)
            ' The first call only seeds the last-seen time with the stored update time, so
            ' LastTimeUpdated > LastTimeGetMY is false and nothing is shown. Later calls show
            ' values only when the stored time is newer than that mark.
            If LastTimeGetMY = LT_Viewer.DefaultDate Then
                LastTimeGetMY = LastTimeUpdated

            End If

            ' Updates saved by this user are never written back into the boxes.
            If strUserID <> UserID Then
                If LastTimeUpdated > LastTimeGetMY Then
                    If IsRSS Then
                        ' In RSS mode a change to either the RS yield or the RSTF_VC value
                        ' refreshes both boxes.
                        If TempRSYield <> curRS_Yield OrElse TempRSSNum <> curRSTF_VC Then
                            txtMYInput.Text = curRS_Yield
                            txtRS_TF_VC.Text = curRSTF_VC

                        End If
                    Else
                        ' A 0.01 tolerance hides float noise, so a change from 1.234 to 1.240
                        ' (difference 0.006) leaves the box as it is.
                        If Math.Abs(TempNAVMotorYield - curNAVMotorYield) > 0.01 Then
                            txtMYInput.Text = curNAVMotorYield
                        End If

                    End If
                    ' The mark moves forward even when no box changed, so the same stored update
                    ' is not checked again.
                    LastTimeGetMY = LastTimeUpdated
                End If
            End If


        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckLatestMotorYield")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclination steps by 0.1 and is clamped to 0 to 120; azimuth steps by 1 and wraps around
    ''' 360. The text boxes are refilled from BackboneProperties, not from what was typed.
    ''' </summary>
    Private Sub INCANDAZMBUTTONS_Click(sender As Object, e As System.EventArgs)

        Dim objbutton As Button = DirectCast(sender, Button)
        Dim fltTemp As Single
        Dim blnReportMenu = True

        Dim fltStepUnit As Single = 1
        Dim fltStepSubUnit As Single = 0.1


        ' Empty boxes are filled with "0.0" before any step, so they never stay blank after a
        ' press.
        If Targ1AZM.Text = "" Then : Targ1AZM.Text = "0.0" : End If
        If targ1INC.Text = "" Then : targ1INC.Text = "0.0" : End If

        Select Case objbutton.Name.ToUpper
            Case "BUTMOREINC"
                fltTemp = BackboneProperties.FirstTargInc
                fltTemp = fltTemp + fltStepSubUnit

                ' For example, 119.95 + 0.1 = 120.05 is clamped to 120, and pressing less at 0.05
                ' gives -0.05, which is clamped to 0.
                If fltTemp > 120 Then : fltTemp = 120 : End If
                If fltTemp < 0 Then : fltTemp = 0 : End If
                BackboneProperties.FirstTargInc = (fltTemp)
                ' The "#.00" format drops the leading zero, so 0.5 shows as ".50" and 0 shows as
                ' ".00".
                targ1INC.Text = Format(BackboneProperties.FirstTargInc, "#.00")

            Case "BUTLESSINC"
                fltTemp = BackboneProperties.FirstTargInc
                fltTemp = fltTemp - fltStepSubUnit

                If fltTemp > 120 Then : fltTemp = 120 : End If
                If fltTemp < 0 Then : fltTemp = 0 : End If
                BackboneProperties.FirstTargInc = (fltTemp)
                targ1INC.Text = Format(BackboneProperties.FirstTargInc, "#.00")

            Case "BUTMOREAZM"
                fltTemp = BackboneProperties.FirstTargAZM
                fltTemp = fltTemp + fltStepUnit
                ' For example, 359.5 + 1 = 360.5 wraps to 0.5. A result of exactly 360 is kept,
                ' because the test is strictly greater.
                If fltTemp > 360 Then : fltTemp = fltTemp - 360 : End If

                BackboneProperties.FirstTargAZM = (fltTemp)
                Targ1AZM.Text = Format(BackboneProperties.FirstTargAZM, "#.00")

            Case "BUTLESSAZM"
                fltTemp = BackboneProperties.FirstTargAZM
                fltTemp = fltTemp - fltStepUnit
                ' For example, 0.5 - 1 = -0.5 wraps to 359.5.
                If fltTemp < 0 Then : fltTemp = fltTemp + 360 : End If
                BackboneProperties.FirstTargAZM = (fltTemp)
                Targ1AZM.Text = Format(BackboneProperties.FirstTargAZM, "#.00")

            Case "BUTRESETINC"

            Case "BUTRESETAZM"

        End Select
    End Sub

    ''' <summary>
    ''' Moves the first target's up/down or left/right offset by a fixed step. A numeric value typed
    ''' in the box is taken as the base first, so "2" in the up/down box becomes 2.5 after Up.
    ''' </summary>
    Private Sub ArrowCrossButtons_Click(sender As Object, e As System.EventArgs)
        Dim objbutton As Button = DirectCast(sender, Button)
        Dim fltTemp As Single
        Dim blnReportMenu = True
        Dim fltStepUnit As Single
        ' Because blnReportMenu is set True just above, the step is always 0.5.
        If blnReportMenu Then : fltStepUnit = 0.5 : End If
        If Not blnReportMenu Then : fltStepUnit = 0.25 : End If


        Select Case objbutton.Name.ToUpper
            Case "BUTT1UP"
                If txtTarg1UpDown.Text <> "" And IsNumeric(txtTarg1UpDown.Text) Then BackboneProperties.FirstTargetUP = CSng(txtTarg1UpDown.Text)
                fltTemp = BackboneProperties.FirstTargetUP
                fltTemp = fltTemp + fltStepUnit
                BackboneProperties.FirstTargetUP = (fltTemp)
                txtTarg1UpDown.Text = fltTemp

            Case "BUTT1LEFT"
                If txtTarg1LeftRight.Text <> "" And IsNumeric(txtTarg1LeftRight.Text) Then BackboneProperties.FirstTargetRight = CSng(txtTarg1LeftRight.Text)
                fltTemp = BackboneProperties.FirstTargetRight
                fltTemp = fltTemp - fltStepUnit
                BackboneProperties.FirstTargetRight = (fltTemp)
                txtTarg1LeftRight.Text = fltTemp

            Case "BUTT1DOWN"
                If txtTarg1UpDown.Text <> "" And IsNumeric(txtTarg1UpDown.Text) Then BackboneProperties.FirstTargetUP = CSng(txtTarg1UpDown.Text)
                fltTemp = BackboneProperties.FirstTargetUP
                fltTemp = fltTemp - fltStepUnit
                BackboneProperties.FirstTargetUP = (fltTemp)
                txtTarg1UpDown.Text = fltTemp

            Case "BUTT1RIGHT"
                If txtTarg1LeftRight.Text <> "" And IsNumeric(txtTarg1LeftRight.Text) Then BackboneProperties.FirstTargetRight = CSng(txtTarg1LeftRight.Text)
                fltTemp = BackboneProperties.FirstTargetRight
                fltTemp = fltTemp + fltStepUnit
                BackboneProperties.FirstTargetRight = (fltTemp)
                ' Validate raises validation events for the control that is losing focus before
                ' the box text is overwritten.
                Me.Validate()
                txtTarg1LeftRight.Text = fltTemp

            Case "BUTT1CENT"
                ' This case resets only the stored offsets. The BUTT1CENT_Click handler below
                ' clears the text boxes.
                BackboneProperties.FirstTargetRight = 0
                BackboneProperties.FirstTargetUP = 0
        End Select
    End Sub

    Private Sub BUTT1CENT_Click(sender As Object, e As System.EventArgs) Handles BUTT1CENT.Click
        ' The integer 0 is converted implicitly to the text "0".
        txtTarg1UpDown.Text = 0
        txtTarg1LeftRight.Text = 0
    End Sub

    ''' <summary>
    ''' This runs alongside ActivePlanControls_LostFocus for the same box. The offset curve is
    ''' rebuilt only when both offset boxes hold numbers, and it is built from the proposal curve at
    ''' indexProposalCurve.
    ''' </summary>
    Private Sub txtTarg1UpDown_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTarg1UpDown.LostFocus
        Try
            If IsNumeric(sender.text) Then
                If IsNumeric(txtTarg1LeftRight.Text) Then
                    ' The text is converted implicitly to the property's type. A conversion
                    ' failure is caught below and only logged.
                    BackboneProperties.FirstTargetUP = sender.text

                    NAV_Module.GenerateOffsetCurveFromExistingOne(txtTarg1UpDown.Text, txtTarg1LeftRight.Text, indexProposalCurve)
                End If
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the up/down handler: it stores the right offset and rebuilds the curve from both
    ''' boxes, and it does nothing unless both boxes are numeric.
    ''' </summary>
    Private Sub txtTarg1LeftRight_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTarg1LeftRight.LostFocus
        Try
            If IsNumeric(sender.text) Then
                If IsNumeric(txtTarg1UpDown.Text) Then
                    BackboneProperties.FirstTargetRight = sender.text
                    NAV_Module.GenerateOffsetCurveFromExistingOne(txtTarg1UpDown.Text, txtTarg1LeftRight.Text, indexProposalCurve)
                End If
            End If
        Catch ex As Exception
            LogException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Highlight the selected display button and show the layout arrows
    ''' </summary>
    Sub OnOffCommentsBoxes(blnvalue As Boolean)
        ' True highlights the comments button and false highlights the layout-arrows button. In
        ' both branches the arrows panel stays visible, and the false branch also fills the panel
        ' to its container.
        If blnvalue Then
            LayoutArrows.Visible = True
            butShowDDComments.BackColor = Color.Green
            butShowDDComments.ForeColor = Color.White

            butShowLayoutArrows.BackColor = Color.LightSlateGray
            butShowLayoutArrows.ForeColor = Color.Black

        Else
            butShowLayoutArrows.BackColor = Color.Green
            butShowLayoutArrows.ForeColor = Color.White

            butShowDDComments.BackColor = Color.LightSlateGray
            butShowDDComments.ForeColor = Color.Black
            LayoutArrows.Visible = True
            LayoutArrows.Dock = DockStyle.Fill

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Both display buttons share this handler. The sender's name decides which one is highlighted.
    ''' </summary>
    Private Sub butShowDDComments_Click(sender As Object, e As EventArgs) Handles butShowDDComments.Click, butShowLayoutArrows.Click
        Dim objButton As Button = DirectCast(sender, Button)

        Select Case objButton.Name

            Case butShowDDComments.Name
                OnOffCommentsBoxes(True)
            Case butShowLayoutArrows.Name
                OnOffCommentsBoxes(False)
        End Select
    End Sub

#Region "Deal with Active Plan Controls"

    ''' <summary>
    ''' determining if the value of the control is changed
    ''' </summary>
    Private Sub ActivePlanControls_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivePlanDLS.GotFocus, txtNavPreHold.GotFocus, txtNavTangent.GotFocus, txtTarg1LeftRight.GotFocus, targ1INC.GotFocus, Targ1AZM.GotFocus, txtTarg1UpDown.GotFocus, txtMDonPlan.GotFocus
        ' Saves each box's text on entry so the LostFocus handler can detect an edit. Non-numeric
        ' text is not saved, so the previous value stays as the baseline.
        Try
            If IsNumeric(sender.text) Then
                ' targ1INC and Targ1AZM are wired to this handler but match no case, so nothing is
                ' recorded for them.
                Select Case sender.name.ToString
                    Case "txtMDonPlan"
                        curAPMDonPlan = sender.text
                    Case "txtActivePlanDLS"
                        curAPDLS = sender.text
                    Case "txtNavPreHold"
                        curAPPrehold = sender.text
                    Case "txtNavTangent"
                        curAPTangent = sender.text
                    Case "txtTarg1UpDown"
                        curAPTarg1UD = sender.text
                    Case "txtTarg1LeftRight"
                        curAPTarg1LR = sender.text
                End Select

            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show("Control Name: " & sender.name.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "ActivePlanControls_GotFocus")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' determine if the user changed any value of the active plan
    ''' </summary>
    Private Sub ActivePlanControls_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivePlanDLS.LostFocus, txtNavPreHold.LostFocus, txtNavTangent.LostFocus, txtTarg1LeftRight.LostFocus, targ1INC.LostFocus, Targ1AZM.LostFocus, txtTarg1UpDown.LostFocus, txtMDonPlan.LostFocus
        Try
            ' The flag is raised only for a box whose text is numeric on exit and differs from the
            ' value saved on entry.
            Dim blnSomethingIsChanged As Boolean = False

            If IsNumeric(sender.text) Then
                Select Case sender.name.ToString
                    Case "txtMDonPlan"
                        If curAPMDonPlan <> sender.text Then : blnSomethingIsChanged = True : End If
                    Case "txtActivePlanDLS"
                        If curAPDLS <> sender.text Then : blnSomethingIsChanged = True : End If
                    Case "txtNavPreHold"
                        If curAPPrehold <> sender.text Then : blnSomethingIsChanged = True : End If
                    Case "txtNavTangent"
                        ' A changed tangent sets UseInputTangent; an exit with the value unchanged
                        ' leaves it, so the typed tangent stays in use until the next shot.
                        If curAPTangent <> sender.text Then : blnSomethingIsChanged = True : UseInputTangent = True : End If
                    Case "txtTarg1UpDown"
                        If curAPTarg1UD <> sender.text Then : blnSomethingIsChanged = True : End If
                    Case "txtTarg1LeftRight"
                        If curAPTarg1LR <> sender.text Then : blnSomethingIsChanged = True : End If
                End Select


            End If
            ' An edit switches the display to the layout arrows and turns Create and Send To
            ' Viewers red, a sign that the plan must be rebuilt and resent.
            If blnSomethingIsChanged Then
                OnOffCommentsBoxes(False)
                NAV_Module.ChangeButtonProperties(btnAPCreate, "Create", Color.Red)
                NAV_Module.ChangeButtonProperties(btnAPSave, "Send To Viewers", Color.Red)
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show("Control Name: " & sender.name.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "ActivePlanControls_LostFocus")
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Finds the point on the proposal curve at the MD in txtMDonPlan, then copies its azimuth to
    ''' the box and to the backbone target. Non-numeric MD text fails the conversion, and the error
    ''' is only logged.
    ''' </summary>
    Private Sub butResetAZM_Click(sender As Object, e As EventArgs) Handles butResetAZM.Click
        Try
            Dim locPoint As New InfoStation
            Dim blnFindAZM = True
            Dim locMd As Double = txtMDonPlan.Text
            GeneralModule.CalculateCurrentNED(blnFindAZM, locMd, 0, locPoint, CurXSurveys(indexProposalCurve).XSurvey, CurXSurveys(indexProposalCurve))
            ' Writes back whatever MD the calculation leaves in locMd, so the box shows the MD of
            ' the point actually used.
            txtMDonPlan.Text = locMd
            Targ1AZM.Text = locPoint.Azm
            curBackbone.TargetAzm = locPoint.Azm
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show("Control Name: " & sender.name.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "butResetAZM_Click")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Works like the azimuth reset, including passing True for blnFindAZM, but copies the point's
    ''' inclination to targ1INC and curBackbone.TargetInc.
    ''' </summary>
    Private Sub butResetINC_Click(sender As Object, e As EventArgs) Handles butResetINC.Click
        Try
            Dim locPoint As New InfoStation()
            Dim blnFindAZM = True

            Dim locMd As Double = txtMDonPlan.Text

            GeneralModule.CalculateCurrentNED(blnFindAZM, locMd, 0, locPoint, CurXSurveys(indexProposalCurve).XSurvey, CurXSurveys(indexProposalCurve))
            txtMDonPlan.Text = locMd
            targ1INC.Text = locPoint.Inc
            curBackbone.TargetInc = locPoint.Inc

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show("Control Name: " & sender.name.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "butResetINC_Click")
            End If
        End Try
    End Sub

#Region "Recreate the table from the Analysis"

    ''' <summary>
    ''' After the reload the last row is scrolled into view. The index check skips the scroll when
    ''' the grid is empty and Count - 1 is -1.
    ''' </summary>
    Private Sub btnReloadGridMY_Click(sender As Object, e As EventArgs) Handles btnReloadGridMY.Click
        Try
            ReloadTableNAVSurveysAnalysis()
            Dim GridIndex = gridMY.DataRows.Count - 1
            If GridIndex >= 0 Then
                gridMY.DataRows(GridIndex).BringIntoView()
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "btnReloadGridMY_Click")
            End If
        End Try
    End Sub

    Private Sub btnReCalculateMY_Click(sender As Object, e As EventArgs) Handles btnReCalculateMY.Click
        Try
            ' Only exceptions raised while the thread is started on this call reach the Catch
            ' below.
            CreateThread_RecalcualteSurveysAnalysis()

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "btnReCalculateMY_Click")
            End If
        End Try
    End Sub

    Private Sub btnLoadNewSurveyData_Click(sender As Object, e As EventArgs) Handles btnLoadNewSurveyData.Click
        Try
            ' As with recalculation, this Catch sees only failures that happen while starting the
            ' analysis thread.
            CreateThread_DoSurveysAnalysis()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "btnLoadNewSurveyData_Click")
            End If
        End Try
    End Sub

#End Region

End Class
