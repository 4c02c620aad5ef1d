' Fills the form's drilling setpoint panels from the critical points of the drill curve, and feeds
' the gauge with the latest comma-separated data record. Consecutive points in
' CritPtsDrillCurve.XSurvey bound a section, which runs from one point's MD to the next. A section
' is a slide when the DLS at its end point is above 0.04, with its target toolface taken from the
' TFA at its start point; otherwise it is a rotate. UpdateSetPoints_NAV finds the section the bit
' is in from the last virtual survey, stores its index in IndexOfCurSP and fills the current and
' next setpoint boxes. LoadNextSPToCurrent_DD reads that index and shifts the display one section
' deeper, using NextApprovedSP as the current input defaults. GetDataForGauge parses one record,
' read from Wits0.txt or built from the simulator, into a Single array and stores the result of
' newCls.ReloadData in LT_Viewer.GaugeImage.
Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Shifts the display one section deeper. Using IndexOfCurSP as left by UpdateSetPoints_NAV, it
    ''' shows section IndexOfCurSP+1 as current and copies NextApprovedSP into the current input
    ''' boxes. When the curve has a point past it, it also loads section IndexOfCurSP+2 as the next
    ''' setpoint.
    ''' </summary>
    Public Sub LoadNextSPToCurrent_DD(ByVal InputDepth As Double)
        Dim intIndex As Integer 'intIndex: the setpoint which active just before adding next survey

        Dim dblCurSPStartMD As Double
        Dim dblCurSPEndMD As Double
        Dim dblCurSPTargetTF As Double

        Try
            ' Needs a current section; -1 is what UpdateSetPoints_NAV stores when no critical
            ' point lies above the last virtual survey.
            If IndexOfCurSP = -1 Then Exit Sub
            If CritPtsDrillCurve.XSurvey.Count = 1 Then Exit Sub
            ' The section that becomes current ends at point IndexOfCurSP+2, so that point must
            ' exist. Example: with four points (indices 0 to 3) and IndexOfCurSP = 1, the test 3 >
            ' 3 is false and the method goes on; with IndexOfCurSP = 2 it exits.
            If IndexOfCurSP + 2 > CritPtsDrillCurve.XSurvey.Count - 1 Then Exit Sub

            ' intIndex is the start point of the section that becomes current; the guard above
            ' makes intIndex+1 a valid index.
            intIndex = IndexOfCurSP + 1
            Dim strCurSPActivity As String = "n/a"
            Dim dblNextSPStartMD As Double = -99999.5
            Dim dblNextSPEndMD As Double = -99999.5
            Dim dblNextSPTargetTF As Double = 0.0
            Dim strNextSPRotSld As String = "n/a"
            Dim isApprovedNextSP As Boolean = False
            Dim NextSPRoationMode As Integer = -1

            If intIndex = -1 Then
                Exit Sub
            Else
                dblCurSPStartMD = CritPtsDrillCurve.XSurvey(intIndex).MD
                dblCurSPEndMD = CritPtsDrillCurve.XSurvey(intIndex + 1).MD

                ' The mode comes from the DLS at the section's end point, while the toolface comes
                ' from the TFA at its start point. Unlike UpdateSetPoints_NAV, this path does not
                ' pass the toolface through GetTFBasedOnInc.
                If CritPtsDrillCurve.XSurvey(intIndex + 1).DLS > 0.04 Then
                    strCurSPActivity = "Slide"
                    Dim TFA = CritPtsDrillCurve.XSurvey(intIndex).TFA
                    dblCurSPTargetTF = QuickSurveyCalculator.NormalizeAzmSim(TFA)
                    NormalizeAzm(dblCurSPTargetTF)
                Else
                    strCurSPActivity = "Rotate"
                End If

                ' IIf returns Object, converted here to 1 for slide and 0 for rotate; this integer
                ' selects the slide or rotate values of curDrillingSP below.
                Dim intCurDrillMode As Integer = IIf(strCurSPActivity = "Slide", 1, 0)

                txtStartMDCur.Text = Format(dblCurSPStartMD, "0.00")
                txtEndMDCur.Text = Format(dblCurSPEndMD, "0.00")

                cmbActCur.Text = strCurSPActivity
                If intCurDrillMode = 1 Then
                    txtTargetTFCur.Text = Format(dblCurSPTargetTF, "0.0")
                Else
                    txtTargetTFCur.Text = "n/a"
                End If

                txtMYCur.Text = Format(curNAVMotorYield, "0.0")
                ' IIf evaluates both value arguments before choosing one, so both the rotate and
                ' slide properties of curDrillingSP are read on every line of this block.
                txtWOBCur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)

                txtDiffPressCur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
                txtRPMCur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
                txtSPM1Cur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
                txtSPM2Cur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
                txtSPM3Cur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)

                ' Set before cmbActInput and the other input boxes are written in the block below.
                CurDrillModeChangedByNAV = True

                ' The current input boxes take the stored NextApprovedSP values, not the plan
                ' values shown above; only the motor yield comes from curNAVMotorYield.
                With NextApprovedSP
                    'update default value for current nav setpoint
                    cmbActInput.Text = .Activity
                    txtEndMDInput.Text = .EndDepth
                    txtTargetTFInput.Text = .TargetTF
                    txtMYInput.Text = curNAVMotorYield
                    txtWOBInput.Text = .WOB
                    txtDiffPressInput.Text = .DiffPress
                    txtRPMInput.Text = .StringRPM
                    txtSPM1Input.Text = .Stroke1
                    txtSPM2Input.Text = .Stroke2
                    ' Resets the current setpoint's accept button to a red "Accept" state;
                    ' btnAcceptNextSP gets the same call when a next setpoint is loaded.
                    ChangeButtonProperties(btnAcceptCurSP, "Accept", Color.Red, Nothing)
                    Try
                        'load next setpoint from the next drill plan if existing
                        If Not intIndex + 2 > CritPtsDrillCurve.XSurvey.Count - 1 Then
                            ' The next section runs from point intIndex+1 to intIndex+2, that is
                            ' IndexOfCurSP+2 to IndexOfCurSP+3. When that point does not exist,
                            ' the next-setpoint boxes keep their previous contents.
                            isApprovedNextSP = True

                            'Set the next SP from the new drill plan
                            dblNextSPStartMD = CritPtsDrillCurve.XSurvey(intIndex + 1).MD
                            dblNextSPEndMD = CritPtsDrillCurve.XSurvey(intIndex + 2).MD

                            ' The next setpoint is slide when the DLS at its own end point is above
                            ' 0.04. Otherwise it is rotate.
                            If CritPtsDrillCurve.XSurvey(intIndex + 2).DLS > 0.04 Then
                                NextSPRoationMode = 1
                            Else
                                NextSPRoationMode = 0
                            End If

                            If NextSPRoationMode = 1 Then
                                Dim TFA = CritPtsDrillCurve.XSurvey(intIndex + 1).TFA
                                dblNextSPTargetTF = QuickSurveyCalculator.NormalizeAzmSim(TFA)
                                NormalizeAzm(dblNextSPTargetTF)
                            End If
                        End If

                        'Fill Next SP From Plan
                        If isApprovedNextSP Then
                            ' The NAV boxes and the input boxes for the next setpoint receive
                            ' identical plan values, with slide or rotate choosing the
                            ' curDrillingSP set.
                            NextDrillModeChangedByNAV = True

                            cmbActNextNAV.Text = IIf(NextSPRoationMode = 0, "Rotate", "Slide")
                            txtStartMDNextNAV.Text = Format(dblNextSPStartMD, "0.00")
                            txtEndMDNextNAV.Text = Format(dblNextSPEndMD, "0.00")
                            If NextSPRoationMode = 1 Then
                                txtTargetTFNextNAV.Text = Format(dblNextSPTargetTF, "0.00")
                            Else
                                txtTargetTFNextNAV.Text = "n/a"
                            End If

                            txtWOBNextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)
                            txtDiffPressNextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
                            txtRPMNextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
                            txtSPM1NextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
                            txtSPM2NextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
                            txtSPM3NextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)

                            cmbActNextInput.Text = IIf(NextSPRoationMode = 0, "Rotate", "Slide")
                            txtStartMDNextInput.Text = Format(dblNextSPStartMD, "0.00")
                            txtEndMDNextInput.Text = Format(dblNextSPEndMD, "0.00")
                            If NextSPRoationMode = 1 Then
                                txtTargetTFNextInput.Text = Format(dblNextSPTargetTF, "0.00")
                            Else
                                txtTargetTFNextInput.Text = "n/a"
                            End If

                            txtWOBNextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)
                            txtDiffPressNextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
                            txtRPMNextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
                            txtSPM1NextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
                            txtSPM2NextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
                            txtSPM3NextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)

                            ChangeButtonProperties(btnAcceptNextSP, "Accept", Color.Red, Nothing)
                        End If
                    Catch ee As Exception
                        ' A failure while filling the next setpoint is logged here, so the current
                        ' setpoint stays loaded and HasNewSetPoint is still cleared below.
                        LogException(ee, "", "")
                        If DebugMode Then MessageBox.Show(ee.Message & vbCrLf & ee.StackTrace, "Fill Next SP Data")
                    End Try

                    'Release the approbal sp flag to avoid it reload silently
                    HasNewSetPoint = False
                End With
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateSetPoints_NAV")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Locates the section the bit is in and fills the current and next setpoint panels from the
    ''' plan. The index found is stored in IndexOfCurSP, which LoadNextSPToCurrent_DD later uses to
    ''' step one section deeper.
    ''' </summary>
    Public Sub UpdateSetPoints_NAV(ByVal InputDepth As Double)
        Dim intIndex As Integer
        Dim dblCurSPStartMD As Double
        Dim dblCurSPEndMD As Double
        Dim dblCurSPTargetTF As Double

        Try
            ' A single critical point cannot bound a section. This exit comes before IndexOfCurSP
            ' is assigned, so the earlier value stays.
            If CritPtsDrillCurve IsNot Nothing AndAlso CritPtsDrillCurve.XSurvey.Count = 1 Then Exit Sub

            ' Stays -1 when the curve is Nothing or empty, or when there are fewer than two
            ' virtual surveys. The method then stores -1 in IndexOfCurSP and exits.
            intIndex = -1

            If Not CritPtsDrillCurve Is Nothing AndAlso CritPtsDrillCurve.XSurvey.Count > 0 Then
                Dim endIndex = CritPtsDrillCurve.XSurvey.Count - 1
                If QuickSurveyCalculator.VirtualSurveys IsNot Nothing AndAlso QuickSurveyCalculator.VirtualSurveys.Count > 1 Then
                    ' This picks the deepest critical point whose MD is shallower than the last
                    ' virtual survey, the start of the section the bit is in. It needs at least two
                    ' virtual surveys. If none match, intIndex stays -1.
                    For i = endIndex To 0 Step -1
                        ' Example: point MDs 1000, 1200, 1500 and 1800, with a last virtual survey
                        ' MD of 1350. The checks at i = 3 and i = 2 fail and i = 1 matches, so the
                        ' current section is 1200 to 1500 and the next is 1500 to 1800.
                        Dim dblLastSurvey_MD = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1).MD
                        Dim drillpointMD As Double = CritPtsDrillCurve.XSurvey(i).MD

                        ' The comparison is strict, so a point at exactly the survey MD is not
                        ' picked: a survey at 1500 in the example above still selects i = 1.
                        If dblLastSurvey_MD > drillpointMD Then
                            intIndex = i
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Stored before the -1 exit, so callers of LoadNextSPToCurrent_DD see -1 whenever no
            ' section was found.
            IndexOfCurSP = intIndex

            Dim strCurSPActivity As String = "n/a"
            Dim dblNextSPStartMD As Double = -99999.5
            Dim dblNextSPEndMD As Double = -99999.5
            Dim dblNextSPTargetTF As Double = 0.0
            Dim strCurSPRotSld As String = "n/a"
            Dim isApprovedCurSP As Boolean = False
            Dim NextSPRoationMode As Integer = -1

            If intIndex = -1 Then
                Exit Sub
            Else
                dblCurSPStartMD = CritPtsDrillCurve.XSurvey(intIndex).MD
                dblCurSPEndMD = CritPtsDrillCurve.XSurvey(intIndex + 1).MD

                ' Uses the same slide rule as LoadNextSPToCurrent_DD, but here the normalized
                ' toolface is also passed to GetTFBasedOnInc together with the start point's
                ' azimuth.
                If CritPtsDrillCurve.XSurvey(intIndex + 1).DLS > 0.04 Then
                    strCurSPActivity = "Slide"
                    Dim TFA = CritPtsDrillCurve.XSurvey(intIndex).TFA
                    dblCurSPTargetTF = QuickSurveyCalculator.NormalizeAzmSim(TFA)
                    NormalizeAzm(dblCurSPTargetTF)

                    Dim dblCurSPA2 = CritPtsDrillCurve.XSurvey(intIndex).Azm
                    Dim isA2Change = True
                    dblCurSPTargetTF = GetTFBasedOnInc(dblCurSPTargetTF, isA2Change, dblCurSPA2, True)
                Else
                    strCurSPActivity = "Rotate"
                End If

                ' IIf yields Object, converted to 1 for slide and 0 for rotate; this integer picks
                ' between the Slide_ and Rotate_ members of curDrillingSP.
                Dim intCurDrillMode As Integer = IIf(strCurSPActivity = "Slide", 1, 0)

                txtStartMDCur.Text = Format(dblCurSPStartMD, "0.00")
                txtEndMDCur.Text = Format(dblCurSPEndMD, "0.00")

                cmbActCur.Text = strCurSPActivity
                If intCurDrillMode = 1 Then
                    txtTargetTFCur.Text = Format(dblCurSPTargetTF, "0.0")
                Else
                    txtTargetTFCur.Text = "n/a"
                End If

                txtMYCur.Text = Format(curNAVMotorYield, "0.0")
                txtWOBCur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)

                txtDiffPressCur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
                txtRPMCur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
                txtSPM1Cur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
                txtSPM2Cur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
                txtSPM3Cur.Text = IIf(intCurDrillMode = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)

                'update current setpoint end depth to connection time depth
                txtEndMDInput.Text = txtEndMDCur.Text

                CurDrillModeChangedByNAV = True

                'update default value for current nav setpoint
                cmbActInput.Text = strCurSPActivity
                ' The input boxes copy the formatted text just written to the current boxes. They
                ' therefore start equal to the plan values, including "n/a" as the toolface of a
                ' rotate.
                txtTargetTFInput.Text = txtTargetTFCur.Text
                txtWOBInput.Text = txtWOBCur.Text
                txtDiffPressInput.Text = txtDiffPressCur.Text
                txtRPMInput.Text = txtRPMCur.Text
                txtSPM1Input.Text = txtSPM1Cur.Text
                txtSPM2Input.Text = txtSPM2Cur.Text
                txtSPM3Input.Text = txtSPM3Cur.Text

                ' Resets the current setpoint's accept button to its red "Accept" state after new
                ' defaults are loaded.
                ChangeButtonProperties(btnAcceptCurSP, "Accept", Color.Red, Nothing)

                Try
                    'load next setpoint from the next drill plan if existing
                    If Not intIndex + 2 > CritPtsDrillCurve.XSurvey.Count - 1 Then
                        ' The next section needs point intIndex+2. In the example above (index 1,
                        ' four points), 3 > 3 is false, so the 1500 to 1800 section loads.
                        isApprovedCurSP = True

                        'Set the next SP from the new drill plan
                        dblNextSPStartMD = CritPtsDrillCurve.XSurvey(intIndex + 1).MD
                        dblNextSPEndMD = CritPtsDrillCurve.XSurvey(intIndex + 2).MD

                        ' Same rule as the current section: slide when the DLS at this section's
                        ' end point is above 0.04. The toolface comes from the TFA at its start
                        ' point, intIndex+1.
                        If CritPtsDrillCurve.XSurvey(intIndex + 2).DLS > 0.04 Then
                            NextSPRoationMode = 1
                        Else
                            NextSPRoationMode = 0
                        End If

                        If NextSPRoationMode = 1 Then
                            ' The next toolface gets the same normalization applied to the
                            ' current one.
                            Dim TFA = CritPtsDrillCurve.XSurvey(intIndex + 1).TFA
                            dblNextSPTargetTF = QuickSurveyCalculator.NormalizeAzmSim(TFA)
                            NormalizeAzm(dblNextSPTargetTF)
                        End If
                    End If

                    'Fill Next SP From Plan
                    If isApprovedCurSP Then
                        ' The NAV boxes and the input boxes for the next setpoint are filled with
                        ' the same values.
                        NextDrillModeChangedByNAV = True

                        cmbActNextNAV.Text = IIf(NextSPRoationMode = 0, "Rotate", "Slide")
                        txtStartMDNextNAV.Text = Format(dblNextSPStartMD, "0.00")
                        txtEndMDNextNAV.Text = Format(dblNextSPEndMD, "0.00")
                        If NextSPRoationMode = 1 Then
                            txtTargetTFNextNAV.Text = Format(dblNextSPTargetTF, "0.0")
                        Else
                            txtTargetTFNextNAV.Text = "n/a"
                        End If

                        txtWOBNextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)
                        txtDiffPressNextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
                        txtRPMNextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
                        txtSPM1NextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
                        txtSPM2NextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
                        txtSPM3NextNAV.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)

                        cmbActNextInput.Text = IIf(NextSPRoationMode = 0, "Rotate", "Slide")
                        txtStartMDNextInput.Text = Format(dblNextSPStartMD, "0.00")
                        txtEndMDNextInput.Text = Format(dblNextSPEndMD, "0.00")
                        If NextSPRoationMode = 1 Then
                            txtTargetTFNextInput.Text = Format(dblNextSPTargetTF, "0.0")
                        Else
                            txtTargetTFNextInput.Text = "n/a"
                        End If

                        txtWOBNextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)
                        txtDiffPressNextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
                        txtRPMNextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
                        txtSPM1NextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
                        txtSPM2NextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
                        txtSPM3NextInput.Text = IIf(NextSPRoationMode = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)

                        ' The next setpoint's accept button is reset only when a next section
                        ' exists.
                        ChangeButtonProperties(btnAcceptNextSP, "Accept", Color.Red, Nothing)
                    End If
                Catch ee As Exception
                    ' Errors here are logged, and HasNewSetPoint is still cleared below, while the
                    ' current setpoint already shown stays in place.
                    LogException(ee, "", "")
                    If DebugMode Then MessageBox.Show(ee.Message & vbCrLf & ee.StackTrace, "Fill Next SP Data")
                End Try

                'Release the approbal sp flag to avoid it reload silently
                HasNewSetPoint = False
            End If

        Catch ex As Exception
            ' Outer failures are logged; the message box appears only in DebugMode.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateSetPoints_NAV")
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' Builds the value array for the gauge from one comma-separated record and passes it to
    ''' newCls.ReloadData, whose returned image is stored in LT_Viewer.GaugeImage.
    ''' </summary>
    Public Sub GetDataForGauge()
        Try
            ' The initial size follows LT_Viewer.arrTimeLog. A parsed record replaces this array
            ' with one sized to its field count; otherwise these zero values are passed on.
            Dim arr(LT_Viewer.arrTimeLog.GetUpperBound(0)) As Single
            ' Only element 1 is used below, as the record line.
            Dim WitsRec(12) As String

            If Not SimulatorRunning Then
                ' Outside the simulator, the record comes from Wits0.txt in the application
                ' folder. If ReadTextFile returns Nothing, WitsRec keeps its unset elements.
                Dim objWits0 = ReadTextFile(ApplicationPath + "/Wits0.txt")
                If objWits0 IsNot Nothing Then WitsRec = DirectCast(objWits0, String())
            Else
                ' The leading comma leaves field 0 empty. The simulator values land at field 8
                ' (MD), 16 (WOB), 20 (RPM), 37 (strokes), and 44 and 45 (TFO). The other fields
                ' are constants. The values are joined using the invariant culture, so they do not
                ' format with a comma.
                WitsRec(1) = "," & "Well Identifier_ 79,2076,3076,4076,5076,6076,7076," & Convert.ToString(Drill_Simulator.MDout, System.Globalization.CultureInfo.InvariantCulture) & ",907.6,1007.6,1107.6,,1307.6,1407.6,1507.6," & Convert.ToString(Drill_Simulator.WOBout, System.Globalization.CultureInfo.InvariantCulture) & ",1707.6,1807.6,1907.6," & Convert.ToString(Drill_Simulator.RPMTotal, System.Globalization.CultureInfo.InvariantCulture) & ",2107.6,2207.6,23076,24076,25076,2607.6,2707.6,28076,2907.6,3007.6,3107.6,3207.6,3307.6,3407.6,3507.6,3607.6," & Convert.ToString(Drill_Simulator.Strokesout, System.Globalization.CultureInfo.InvariantCulture) & ",0,3907.6,4007.6,4107.6,4207.6,4307.6," & Convert.ToString(QuickSurveyCalculator.dblTFO, System.Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(QuickSurveyCalculator.dblTFO, System.Globalization.CultureInfo.InvariantCulture) & ","

            End If

            ' VB string comparison treats Nothing as equal to "", so an unset element 1 skips
            ' parsing just as an empty one does.
            If WitsRec(1) <> "" Then
                Dim arrFlds1 As String() = WitsRec(1).Split(","c)
                ' ReDim without Preserve gives a fresh array with one slot per field, so field k
                ' maps to arr(k). With the simulator record, arr(0) gets -999.25 from the leading
                ' comma and the MD lands in arr(8).
                ReDim arr(arrFlds1.GetUpperBound(0))

                For k = 0 To arrFlds1.GetUpperBound(0)
                    ' Missing or blank fields get -999.25, the placeholder this method uses for
                    ' any value it cannot read.
                    If arrFlds1(k) Is Nothing OrElse arrFlds1(k).Trim = "" Then
                        arr(k) = -999.25
                    ElseIf k = LT_Viewer.TS.DateTime AndAlso IsDate(arrFlds1(k)) Then
                        arr(k) = CDate(arrFlds1(k)).ToOADate
                    ElseIf IsNumeric(arrFlds1(k).Trim) Then
                        ' Numeric text is converted to Single. Anything else, such as the "Well
                        ' Identifier_ 79" field of the simulator record, falls to the -999.25
                        ' branch.
                        arr(k) = CType(arrFlds1(k), Single)
                    Else
                        arr(k) = -999.25
                    End If
                Next
            End If

            ' These locals are passed to ReloadData while still holding -999.25.
            Dim curDepth As Single = -999.25
            Dim curWOBPercent As Single = -999.25
            Dim curFlow As Single = -999.25
            Dim curDiffPress As Single = -999.25
            Dim curTargetTF As Single = -999.25

            If SimulatorRunning Then
                ' intDrillMode becomes 1 only for "Slide Drill". Any other simulator mode leaves
                ' the field's previous value, while the non-simulator call below passes a literal
                ' 0.
                If Drill_Simulator.curDrillMode = "Slide Drill" Then intDrillMode = 1
                LT_Viewer.GaugeImage = newCls.ReloadData(arr, False,
                                                       curDepth,
                                                       curFlow,
                                                       curTargetTF,
                                                       curDiffPress,
                                                       curWOBPercent,
                                                       intDrillMode,
                                                       0, 0, True, -999.25)

            Else
                LT_Viewer.GaugeImage = newCls.ReloadData(arr, False,
                                                       curDepth,
                                                       curFlow,
                                                       curTargetTF,
                                                       curDiffPress,
                                                       curWOBPercent,
                                                       0,
                                                       0, 0, True, -999.25)
            End If

        Catch ex As Exception
            ' Errors are only logged here; unlike the setpoint methods, no message box is shown
            ' even in DebugMode.
            LogException(ex, "", "")
        End Try

    End Sub
End Class
