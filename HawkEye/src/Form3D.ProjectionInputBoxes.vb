' Handles leaving any of the projection input text boxes, turning the typed value into a
' projection setting and rebuilding the affected projection. Each event first normalizes empty or
' lone-minus text. ProcessPlanCurveChanged then gets a chance to consume it. Otherwise the box's
' Tag picks a case that clamps or derives the value, stores it in a ClassProjection property and
' calls CreateXProjections with that case's projection index (1, 2, 3, 4, 5, 6, 7, 8 or 14). The
' added and total MD boxes, and the added and total TVD boxes, keep each other consistent through
' a shared base depth taken from the current survey curve or the auto bit projection.
Imports Surveys

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves many boxes, so everything is read through sender with late binding, and
    ''' the text is implicitly converted to numbers in comparisons and assignments.
    ''' </summary>
    Private Sub Textboxes_Leave(sender As Object, e As EventArgs)
        ' Empty text becomes "0.00", so the numeric conversions further down start from a number
        ' rather than an empty string.
        If sender.TEXT.GetType().ToString = "System.DBnull" OrElse sender.TEXT = "" Then
            sender.TEXT = "0.00"
        End If

        ' A lone minus sign is also treated as no value and replaced with "0.00".
        If sender.text = "-" Then
            sender.text = "0.00"

        End If

        Dim CurBox As TextBox = sender
        Dim CurBoxName As String = CurBox.Name
        ' When ProcessPlanCurveChanged returns True the event counts as handled, and none of the
        ' per-box updates below run.
        If ProcessPlanCurveChanged(sender) Then
            Exit Sub
        End If
        Dim bolPlanHorUpdateMD As Boolean = True
        ' Dispatch uses the Tag string, not the control name; a Tag that matches no case leaves
        ' every projection unchanged.
        Select Case CurBox.Tag.ToString
            Case "tbtBitDLS"
                ' The bit and bit-extension cases share a pattern: store the value, flag the
                ' viewer to refresh the bit and extension projection when intViewer is nonzero,
                ' then rebuild projection 1.
                ClassProjection.BitDLSProj = IIf(sender.Text = "", 0, sender.Text)
                If intViewer <> 0 Then
                    LT_Viewer.UpdateBitAndExtensionProj = True
                End If
                CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtBitTFO"
                ClassProjection.BitTFOProj = IIf(sender.Text = "", 0, sender.Text)
                If intViewer <> 0 Then
                    LT_Viewer.UpdateBitAndExtensionProj = True
                End If
                CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtBitExtDLS"
                ClassProjection.BitExtensionDLS = IIf(sender.Text = "", 0, sender.Text)
                If intViewer <> 0 Then
                    LT_Viewer.UpdateBitAndExtensionProj = True
                End If
                CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtBitExtTFO"
                ClassProjection.BitExtensionTFO = IIf(sender.Text = "", 0, sender.Text)
                If intViewer <> 0 Then
                    LT_Viewer.UpdateBitAndExtensionProj = True
                End If
                CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtBitToSensor"
                ' The upper limit depends on the DLS box: 180 * Whatunit() / DLS - 0.01, rounded
                ' to two decimals through Format. For example, Whatunit() = 100 and DLS = 3 give
                ' 6000 - 0.01 = 5999.99.
                Dim maxlen1 As Double = Format((180 * Whatunit()) / tbtBitDLS2.Text - 0.01, "0.00")
                ' Values below 0.01 are raised to 0.01 without a message; values above the limit
                ' are capped to it after an information message.
                If sender.Text < 0.01 Then
                    sender.Text = 0.01
                ElseIf sender.Text > maxlen1 Then

                    MessageBox.Show("The max Bit To Sensor is " + maxlen1.ToString + "!", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    sender.Text = maxlen1
                End If
                ClassProjection.BittoSensorProj = sender.text
                If intViewer <> 0 Then
                    LT_Viewer.UpdateBitAndExtensionProj = True
                End If
                CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtAddedMD"
                ' The base MD defaults to the MD of the last station of the current curve, or 0
                ' when that curve has no stations.
                Dim maxmd As Integer = CurXSurveys(indexCurrentCurve).XSurvey.Count
                Dim maxtmd As Double = 0
                If maxmd > 0 Then
                    maxtmd = CurXSurveys(indexCurrentCurve).XSurvey(maxmd - 1).MD

                End If
                ' Added MD must be positive, so a blank, zero or negative entry becomes 0.01.
                If tbtAddedMD2.Text = "" Then
                    tbtAddedMD2.Text = 0.01
                ElseIf tbtAddedMD2.Text <= 0 Then
                    tbtAddedMD2.Text = 0.01
                End If

                ' Rounding to two decimals and writing the formatted value back makes the box show
                ' exactly what was stored.
                ClassProjection.StraightAddedProj = Math.Round(CDbl(tbtAddedMD2.Text), 2)
                tbtAddedMD2.Text = Format(ClassProjection.StraightAddedProj, "0.00")
                ' With auto bit projection on, and projection 1 present with more than one
                ' station, the base becomes the last MD of that projection, so the added length is
                ' measured from its end instead of the last survey.
                If ClassProjection.BitProjAutoFlag = 1 AndAlso curXProjections.IsContain(1) AndAlso curXProjections(1) IsNot Nothing Then
                    If curXProjections(1).XSurvey.Count > 1 Then
                        maxtmd = curXProjections(1).XSurvey(curXProjections(1).XSurvey.Count - 1).MD


                    End If
                End If
                ' Total = added + base; for example, base 1500.00 with added 30.5 shows 1530.50.
                ' Refresh repaints the total before the slower rebuild of projection 2.
                tbtTotalMD2.Text = Format(Math.Round(ClassProjection.StraightAddedProj + maxtmd, 2), "0.00")
                tbtTotalMD2.Refresh()
                CreateXProjections(2, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtTotalMD"

                Dim maxmd As Integer = CurXSurveys(indexCurrentCurve).XSurvey.Count
                Dim maxtmd As Double = 0

                ' The base is chosen as in the added-MD case: the last MD of the auto bit
                ' projection when it applies, otherwise the last survey station.
                If (ClassProjection.BitProjAutoFlag = 1 AndAlso curXProjections.IsContain(1) AndAlso curXProjections(1) IsNot Nothing) AndAlso curXProjections(1).XSurvey.Count > 1 Then

                    maxtmd = curXProjections(1).XSurvey(curXProjections(1).XSurvey.Count - 1).MD


                ElseIf maxmd > 0 Then
                    maxtmd = CurXSurveys(indexCurrentCurve).XSurvey(maxmd - 1).MD


                End If
                ' Total must lie beyond the base. A total at or below it becomes base + 0.01, so
                ' typing 1490 against a base of 1500 gives 1500.01 and an added length of 0.01.
                If CDbl(sender.text) <= maxtmd Then
                    sender.text = maxtmd + 0.01
                End If
                sender.text = Math.Round(CDbl(sender.text), 2)
                ' Here the added length is derived from the total, the reverse of the tbtAddedMD
                ' case, and both boxes are rewritten so they agree.
                ClassProjection.StraightAddedProj = Math.Round(CDbl(sender.text) - maxtmd, 2)
                tbtAddedMD2.Text = Format(ClassProjection.StraightAddedProj, "0.00")
                tbtTotalMD2.Text = Format(CDbl(sender.text), "0.00")
                CreateXProjections(2, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtAddedTVD"
                ' The TVD pair mirrors the MD pair step for step, using the TVD of the same base
                ' stations and rebuilding projection 3.
                Dim maxmd As Integer = CurXSurveys(indexCurrentCurve).XSurvey.Count
                Dim maxtmd As Double = 0
                If maxmd > 0 Then
                    maxtmd = CurXSurveys(indexCurrentCurve).XSurvey(maxmd - 1).TVD

                End If
                If tbtAddedTVD2.Text = "" Then
                    tbtAddedTVD2.Text = 0.01
                ElseIf tbtAddedTVD2.Text <= 0 Then
                    tbtAddedTVD2.Text = 0.01
                End If

                ClassProjection.TVDADDEDProj = Math.Round(CDbl(tbtAddedTVD2.Text), 2)
                tbtAddedTVD2.Text = Format(ClassProjection.TVDADDEDProj, "0.00")
                If ClassProjection.BitProjAutoFlag = 1 AndAlso curXProjections.IsContain(1) AndAlso curXProjections(1) IsNot Nothing Then
                    If curXProjections(1).XSurvey.Count > 1 Then
                        maxtmd = curXProjections(1).XSurvey(curXProjections(1).XSurvey.Count - 1).TVD


                    End If
                End If

                tbtTotalTVD2.Text = Format(Math.Round(ClassProjection.TVDADDEDProj + maxtmd, 2), "0.00")
                tbtTotalTVD2.Refresh()
                CreateXProjections(3, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtTotalTVD"
                Dim maxmd As Integer = CurXSurveys(indexCurrentCurve).XSurvey.Count
                Dim maxtmd As Double = 0
                ' When projection 1 applies, the base is its last TVD; otherwise it is the last
                ' survey TVD, or 0 when the curve is empty.
                If (ClassProjection.BitProjAutoFlag = 1 AndAlso curXProjections.IsContain(1) AndAlso curXProjections(1) IsNot Nothing) AndAlso curXProjections(1).XSurvey.Count > 1 Then

                    maxtmd = curXProjections(1).XSurvey(curXProjections(1).XSurvey.Count - 1).TVD
                ElseIf maxmd > 0 Then
                    maxtmd = CurXSurveys(indexCurrentCurve).XSurvey(maxmd - 1).TVD


                End If
                ' As with total MD, a total TVD at or below the base becomes base + 0.01 before
                ' the added TVD is derived.
                If CDbl(sender.text) <= maxtmd Then
                    sender.text = maxtmd + 0.01
                End If
                sender.text = Math.Round(CDbl(sender.text), 2)

                ClassProjection.TVDADDEDProj = Math.Round(CDbl(sender.text) - maxtmd, 2)
                tbtAddedTVD2.Text = Format(ClassProjection.TVDADDEDProj, "0.00")
                tbtTotalTVD2.Text = Format(CDbl(sender.text), "0.00")
                CreateXProjections(3, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtQ1DMD"
                ' The MD here is kept within 0.01..10000, and a message appears only when the
                ' upper bound is hit.
                Dim maxmd As Double = 10000
                If sender.text = "" Then
                    sender.text = 0.01
                ElseIf sender.Text <= 0 Then
                    sender.Text = 0.01
                ElseIf sender.Text > maxmd Then


                    MessageBox.Show("The max MD is " + maxmd.ToString + "!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    sender.Text = Format(maxmd, "0.00")

                End If
                ClassProjection.Q1MD = (sender.Text)
                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtQ1DLS"
                Dim maxmd As Double = 100
                ' Before the DLS is handled, the MD box is silently clamped to that same
                ' 0.01..10000 range.
                If tbtQ1MD2.Text = "" Then
                    tbtQ1MD2.Text = 0.01
                ElseIf CDbl(tbtQ1MD2.Text) < 0.01 Then
                    tbtQ1MD2.Text = 0.01
                ElseIf CDbl(tbtQ1MD2.Text) > 10000 Then
                    tbtQ1MD2.Text = 10000

                End If
                ' Non-numeric DLS becomes "0.0" and negative DLS becomes 0. Values above 100 are
                ' capped, with a message, only while radDlsTfoMd2 is checked; otherwise they pass
                ' through unchanged.
                If Not IsNumeric(sender.text) Then
                    sender.text = "0.0"
                Else
                    If sender.text = "" Then
                        sender.text = 0.0

                    ElseIf sender.Text < 0 Then
                        sender.Text = 0.0

                    ElseIf sender.Text > maxmd Then
                        If radDlsTfoMd2.Checked Then
                            MessageBox.Show("The max DLS is " + maxmd.ToString + "!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            sender.Text = Format(maxmd, "0.00")
                        End If

                    End If

                End If

                ' The stored DLS changes only when the box differs by more than 0.005, yet
                ' projection 4 is rebuilt either way.
                If Math.Abs(sender.text - ClassProjection.Q1DLS) > 0.005 Then
                    ClassProjection.Q1DLS = (sender.Text)
                End If

                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)

            Case "tbtQ1TFO"
                ' The remaining Q1 boxes store their value as is, with blank treated as 0, and
                ' rebuild projection 4.
                ClassProjection.Q1TFO = IIf(sender.Text = "", 0, sender.Text)
                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtQ1TVD"
                ClassProjection.Q3TVD = IIf(sender.Text = "", 0, sender.Text)
                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtQ1INC"
                ClassProjection.Q2INC = IIf(sender.Text = "", 0, sender.Text)
                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtQ1AZM"
                ClassProjection.Q2AZM = IIf(sender.Text = "", 0, sender.Text)
                CreateXProjections(4, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtSlantDLS"
                ' A blank slant DLS defaults to 1, while a blank slant angle defaults to 0; both
                ' rebuild projection 5.
                ClassProjection.SlantDLSProj = IIf(sender.Text = "", 1, sender.Text)
                CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtSlantAngle"
                ClassProjection.SlantAngleProj = IIf(sender.Text = "", 0, sender.Text)
                CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtAlignDLS1"
                bolPlanHorUpdateMD = IIf(sender.text <> ClassProjection.AlignDLS1Proj, True, False)
                ' In the align cases, non-numeric text is ignored. The property and projection 6
                ' update only when the value moves beyond a tolerance (0.001 for DLS, 0.01 for the
                ' others), so leaving a box unedited causes no rebuild.
                If IsNumeric(sender.text) Then
                    If Math.Abs(sender.text - ClassProjection.AlignDLS1Proj) > 0.001 Then
                        ClassProjection.AlignDLS1Proj = IIf(sender.Text = "", 1, sender.Text)
                        CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                    End If
                End If
            Case "tbtAlignDLS2"
                bolPlanHorUpdateMD = IIf(sender.text <> ClassProjection.AlignDLS2Proj, True, False)
                If IsNumeric(sender.text) Then
                    If Math.Abs(sender.text - ClassProjection.AlignDLS2Proj) > 0.001 Then
                        ClassProjection.AlignDLS2Proj = IIf(sender.Text = "", 1, sender.Text)
                        CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                    End If
                End If
            Case "tbtAlignINC"
                bolPlanHorUpdateMD = IIf(sender.text <> ClassProjection.AlignIncProj, True, False)
                If IsNumeric(sender.text) Then
                    If Math.Abs(sender.text - ClassProjection.AlignIncProj) > 0.01 Then

                        ClassProjection.AlignIncProj = IIf(sender.Text = "", 0, sender.Text)
                        CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                    End If
                End If
            Case "tbtAlignAZM"
                bolPlanHorUpdateMD = IIf(sender.text <> ClassProjection.AlignAZMProj, True, False)
                If IsNumeric(sender.text) Then
                    If Math.Abs(sender.text - ClassProjection.AlignAZMProj) > 0.01 Then

                        ClassProjection.AlignAZMProj = IIf(sender.Text = "", 0, sender.Text)
                        CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                    End If
                End If
            Case "tbtAlignExtensionBefore"
                bolPlanHorUpdateMD = IIf(sender.text <> ClassProjection.AlignExtensionBefore, True, False)
                If IsNumeric(sender.text) Then
                    If Math.Abs(sender.text - ClassProjection.AlignExtensionBefore) > 0.01 Then

                        ClassProjection.AlignExtensionBefore = IIf(sender.Text = "", 0, sender.Text)
                        CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
                    End If
                End If
            Case "tbtAlignExtensionAfter"
                bolPlanHorUpdateMD = IIf(sender.text <> ClassProjection.AlignExtensionAfter, True, False)
                If IsNumeric(sender.text) Then
                    If Math.Abs(sender.text - ClassProjection.AlignExtensionAfter) > 0.01 Then
                        ClassProjection.AlignExtensionAfter = IIf(sender.Text = "", 0, sender.Text)
                        CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)

                    End If
                End If
            ' This tag is matched on purpose but triggers no update.
            Case "txtRKBValue"
            Case "tbtBOTMinDist"
                ' The BOT distance is stored, projection 7 is rebuilt, and only then is
                ' ActivateBOT_SSES called; the tangent box follows the same order but stores
                ' nothing here.
                ClassProjection.BOTDistanceProj = CDbl(sender.text)
                CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
                ActivateBOT_SSES()
            Case "txtBOTTangent"
                CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
                ActivateBOT_SSES()
            Case "tbtTLDLS1"
                Dim bolPlanTl As Boolean = True
                ' The check runs before the sender's value is stored, comparing the old stored
                ' pair with both boxes. For example, stored 2.0/3.0 with the first box now at 2.5
                ' differs, so projection 14 is rebuilt; if both match within 0.0001, it is not.
                If Math.Abs(ClassProjection.TLDLS1 - CDbl(tbtTLDLS1.Text)) < 0.0001 AndAlso Math.Abs(ClassProjection.TLDLS2 - CDbl(tbtTLDLS2.Text)) < 0.0001 Then
                    bolPlanTl = False
                End If


                ClassProjection.TLDLS1 = CDbl(sender.text)
                If bolPlanTl Then


                    CreateXProjections(14, False, -1000, 0, 0, 0, 0, 0, False, True)

                End If

            Case "tbtTLDLS2"
                Dim bolPlanTl As Boolean = True
                ' The same before-store comparison guards the second TL DLS box.
                If Math.Abs(ClassProjection.TLDLS1 - CDbl(tbtTLDLS1.Text)) < 0.0001 AndAlso Math.Abs(ClassProjection.TLDLS2 - CDbl(tbtTLDLS2.Text)) < 0.0001 Then
                    bolPlanTl = False
                End If


                ClassProjection.TLDLS2 = CDbl(sender.text)
                If bolPlanTl Then
                    CreateXProjections(14, False, -1000, 0, 0, 0, 0, 0, False, True)

                End If
            Case "tbtHorRKBTVD"
                ' The entered TVD is shifted by projection 8's RefTVDtosubsea before storing, so
                ' 8000 with an offset of 50 stores 7950; projection 8 must already exist for this
                ' lookup.
                ClassProjection.HorzRKBTVDProj = sender.text - curXProjections(8).RefTVDtosubsea
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)

            Case "tbtHorRKBDip"
                ' The other horizontal settings are stored as entered, converted with CDbl, and
                ' each rebuilds projection 8.
                ClassProjection.HorzMaxDipProj = CDbl(sender.text)
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtHorRKBAzm"
                ClassProjection.HorzMaxDipDir = CDbl(sender.text)
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtHorStrikeDir"
                ClassProjection.HorzStrikeDir = CDbl(sender.text)
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtHorStrikeInc"
                ClassProjection.HorzStrikeInc = CDbl(sender.text)
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
            Case "tbtHorExtension"
                ClassProjection.HorExtension = CDbl(sender.text)
                CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
        End Select
    End Sub

End Class
