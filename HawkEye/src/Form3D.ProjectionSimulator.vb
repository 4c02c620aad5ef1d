' Applies an edit from one of the projection controls to the well plan. It first finds the block
' of tblWellPlanning rows that holds the selected row, where a block starts at a row whose
' IndexRow is 1. It then rebuilds ClassProjection from the block's first row, changes the setting
' named by the sender's Tag, and writes the re-serialized settings to every row of the block
' before saving through TblWellPlanningTableAdapter. Unless blnThereIsAlign is set it then runs
' ModifyPlanning, and in every case it reloads ClassProjection and the projection view from the
' saved row. All of this works on the form-level state ClassProjection, IndRowInGridPlanning and
' DataSet_Target, in the order read, edit, serialize, save, reload.
Partial Class Form3D
    Inherits Form

    ''' <summary>
    ''' Returns False in field mode, with no selected row, or when a slant edit does not apply to
    ''' the current SlantSolveMode. Returns True for an unchanged text box, an out-of-range row, a
    ''' KOP-mode slant edit, a completed save, or a logged exception.
    ''' </summary>
    Private Function ProcessPlanCurveChanged(ByVal sender As Object) As Boolean
        Dim IsHandled As Boolean = False
        Dim SenderTag As String = ""
        Dim blnAllOk = False
        Dim blnShowMsg As Boolean = False
        ' These timing values are passed to GetInterval and shown in a message box only when
        ' blnShowMsg is True.
        Dim dtmStartMark As Date = Now
        Dim strResultMsg = ""
        Try

            ' IndRowInGridPlanning is below zero when no planning row is selected, so there is
            ' nothing to update.
            If GeneralModule.blnFieldMode OrElse IndRowInGridPlanning < 0 Then Return False


            ' sender is a late-bound Object, so Tag, Text and Checked are resolved at run time.
            ' The Tag strings differ from the field names, for example the tag "tbtAddedMD" while
            ' the value is read from tbtAddedMD2.
            SenderTag = sender.tag.ToString

            If SenderTag.StartsWith("tbt") Then
                ' A text box whose text still equals curControlFocusValue has not changed, so the
                ' database write and reload are skipped.
                If sender.text = curControlFocusValue Then
                    IsHandled = True
                    Return IsHandled
                End If
            End If

            ' An index past the last row cannot be read, so it is reported as handled with no
            ' change.
            If IndRowInGridPlanning > DataSet_Target.tblWellPlanning.Rows.Count - 1 Then
                IsHandled = True
                Return IsHandled

            End If
            ' ProjBias is the row just before the block start, and its MD and TVD are the values
            ' the projection extends from. Example: rows 3 to 6 have IndexRow 1 to 4 and row 5 is
            ' selected; the backward scan stops at row 3, so IniIndexPlanning is 3 and ProjBias is
            ' 2.
            Dim ProjBias = -1
            Dim LastIndexRow As Integer = DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning).Item("IndexRow")
            Dim IniIndexPlanning = -1
            Dim LastIndexPlanning = -1
            Dim I As Integer
            If LastIndexRow = 1 Then
                IniIndexPlanning = IndRowInGridPlanning
                ProjBias = IniIndexPlanning - 1
            Else
                For I = IndRowInGridPlanning - 1 To 0 Step -1
                    If DataSet_Target.tblWellPlanning.Rows(I).Item("IndexRow") = 1 Then
                        IniIndexPlanning = I
                        ProjBias = IniIndexPlanning - 1
                        Exit For
                    End If
                Next
            End If

            ' Finds the block end, which is one row before the next row whose IndexRow is 1, or
            ' the last table row. Example: if row 7 has IndexRow 1, LastIndexPlanning is 6; with
            ' seven rows and no later start, the loop ends with LastIndexPlanning at 6.
            If IniIndexPlanning = DataSet_Target.tblWellPlanning.Rows.Count - 1 Then
                LastIndexPlanning = IniIndexPlanning
            Else
                For I = IniIndexPlanning + 1 To DataSet_Target.tblWellPlanning.Rows.Count - 1
                    LastIndexPlanning = I
                    If DataSet_Target.tblWellPlanning.Rows(I).Item("IndexRow") = 1 Then
                        LastIndexPlanning = I - 1
                        Exit For
                    End If

                Next

            End If


            ' Turning auto-calc on writes the current ClassProjection settings to the whole block
            ' and saves them, so the rebuild on the next step starts from that state.
            If SenderTag = "chkHorizontalAutoCalc" Then
                If sender.Checked = True Then

                    Dim HorzRKBTVDProj_BAK = ClassProjection.HorzRKBTVDProj
                    Dim HorzMaxDipProj_BAK = ClassProjection.HorzMaxDipProj
                    Dim HorzMaxDipDir_BAK = ClassProjection.HorzMaxDipDir
                    Dim strSettings As String = GetProjectionSettings()
                    For I = IniIndexPlanning To LastIndexPlanning
                        DataSet_Target.tblWellPlanning.Rows(I).Item("ProjectionData") = strSettings
                    Next
                    TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)

                End If
            End If
            ' Every case below edits settings freshly parsed from the block's first row, using "@"
            ' as the argument to the constructor, not whatever ClassProjection held before.
            ClassProjection = New clsProjection(DataSet_Target.tblWellPlanning.Rows(IniIndexPlanning).Item("ProjectionData"), "@")

            Select Case SenderTag
                Case "tbtAddedMD"
                    ' An empty or non-positive added MD becomes 0.01. The total is the added MD
                    ' plus the MD of the ProjBias row. Example: target MD 1500 and entry 250.456
                    ' give added 250.46 and total 1750.46.
                    Dim TotalMDTarget As Double = DataSet_Target.tblWellPlanning.Rows(ProjBias).Item("MD")
                    If tbtAddedMD2.Text = "" Then
                        tbtAddedMD2.Text = 0.01
                    ElseIf tbtAddedMD2.Text <= 0.0 Then
                        tbtAddedMD2.Text = 0.01
                    End If
                    ClassProjection.StraightAddedProj = Math.Round(CDbl(tbtAddedMD2.Text), 2)
                    tbtAddedMD2.Text = Format(ClassProjection.StraightAddedProj, "0.00")
                    tbtTotalMD2.Text = Format(Math.Round((ClassProjection.StraightAddedProj + TotalMDTarget), 2), "0.00")
                    ClassProjection.StraightTotalProj = CDbl(tbtTotalMD2.Text)

                Case "tbtTotalMD"
                    ' This method sets blnChangingTotalMD but never clears it.
                    blnChangingTotalMD = True
                    Dim TotalMDTarget As Double = DataSet_Target.tblWellPlanning.Rows(ProjBias).Item("MD")
                    ' The total must exceed the target MD, so an entry at or below it becomes
                    ' target + 0.01, which keeps the added MD at least 0.01. Example: target 1500
                    ' and entry 1400 give total 1500.01 and added 0.01.
                    If CDbl(sender.text) <= TotalMDTarget Then
                        sender.text = TotalMDTarget + 0.01
                    End If
                    sender.text = Math.Round(CDbl(sender.text), 2)
                    ClassProjection.StraightAddedProj = Math.Round(CDbl(sender.text) - TotalMDTarget, 2)
                    tbtAddedMD2.Text = Format(ClassProjection.StraightAddedProj, "0.00")
                    tbtTotalMD2.Text = Format(CDbl(sender.text), "0.00")
                    ClassProjection.StraightTotalProj = Math.Round(CDbl(tbtTotalMD2.Text), 2)


                    'Added MD = Total MD - Total MD of Target

                Case "tbtAddedTVD"
                    ' The total TVD is the ProjBias row's TVD plus the added value. This path has
                    ' no lower bound, unlike the total-TVD path.
                    ClassProjection.TVDADDEDProj = sender.text
                    ClassProjection.TVDTotalProj = CDbl(DataSet_Target.tblWellPlanning.Rows(ProjBias).Item("TVD") + ClassProjection.TVDADDEDProj)
                    tbtTotalTVD2.Text = Format(ClassProjection.TVDTotalProj, "0.00")

                Case "tbtTotalTVD"
                    ' The target is rounded to two decimals before the comparison. Example: target
                    ' 2000.004 becomes 2000.00, so an entry of 1990 becomes 2000.01 and the added
                    ' TVD is 0.01.
                    Dim TVDTarget = Math.Round(CDbl(DataSet_Target.tblWellPlanning.Rows(ProjBias).Item("TVD")), 2)
                    If CDbl(sender.text) <= TVDTarget Then
                        sender.text = TVDTarget + 0.01
                    End If
                    sender.text = Math.Round(CDbl(sender.text), 2)
                    ClassProjection.TVDADDEDProj = CDbl(sender.text) - TVDTarget
                    tbtAddedTVD2.Text = Format(ClassProjection.TVDADDEDProj, "0.00")
                    ClassProjection.TVDTotalProj = sender.text

                Case "radDlsTfoMd", "radDlsIncAzm", "radIncAzmTVD"
                    ' The Quija option is only applied when the selected row's ProjectionType is
                    ' "Quija".
                    If DataSet_Target.tblWellPlanning.Rows(IndRowInGridPlanning).Item("ProjectionType") = "Quija" Then
                        SetQuijaOption2(sender.tag)
                    End If

                Case "tbtQ1DMD"
                    ' Q1 MD is kept between 0.01 and 10000. Only the over-maximum case shows a
                    ' message.
                    Dim MaxMD As Double = 10000
                    If sender.text = "" Then
                        sender.text = 0.01
                    ElseIf sender.Text <= 0 Then
                        sender.Text = 0.01
                    ElseIf sender.Text > MaxMD Then
                        MessageBox.Show("The max MD is " & CStr(MaxMD) & "!", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        sender.Text = Format(MaxMD, "0.00")
                    End If
                    ClassProjection.Q1MD = sender.Text

                Case "tbtQ1DLS"
                    Dim MaxDLS As Double = 100
                    ' The Q1 MD box is also silently clamped to 0.01 to 10000 here, before the DLS
                    ' value is checked.
                    If tbtQ1MD2.Text = "" Then
                        tbtQ1MD2.Text = 0.01
                    ElseIf tbtQ1MD2.Text < 0.01 Then
                        tbtQ1MD2.Text = 0.01
                    ElseIf tbtQ1MD2.Text > 10000.0 Then
                        tbtQ1MD2.Text = 10000

                    End If
                    ' A DLS at or below 0.01 becomes 0.01. A value above 100 is capped, with a
                    ' message, only while radDlsTfoMd2 is checked; otherwise it is kept.
                    If sender.text = "" Then
                        sender.text = 0.01
                    ElseIf sender.Text <= 0.01 Then
                        sender.Text = 0.01
                    ElseIf sender.Text > MaxDLS Then
                        If radDlsTfoMd2.Checked Then
                            MessageBox.Show("The max DLS is " & CStr(MaxDLS) & "!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            sender.Text = Format(MaxDLS, "0.00")
                        End If
                    End If
                    ' The stored DLS changes only when it differs by more than 0.005, so
                    ' redisplaying a rounded value does not overwrite it.
                    If Math.Abs(sender.text - ClassProjection.Q1DLS) > 0.005 Then ClassProjection.Q1DLS = sender.Text
                    If blnShowMsg Then GetInterval("Get Value", dtmStartMark, strResultMsg)


                Case "tbtQ1TFO"

                    ' Empty text stores 0. IIf evaluates both of its branches, which is harmless
                    ' for these plain values.
                    ClassProjection.Q1TFO = IIf(sender.Text = "", 0, sender.Text)


                Case "tbtQ1TVD"
                    ' Each of these tags writes to the property named on its line, and empty text
                    ' stores 0.
                    ClassProjection.Q3TVD = IIf(sender.Text = "", 0, sender.Text)

                Case "tbtQ1INC"
                    ClassProjection.Q2INC = IIf(sender.Text = "", 0, sender.Text)

                Case "tbtQ1AZM"
                    ClassProjection.Q2AZM = IIf(sender.Text = "", 0, sender.Text)

                Case "radSlantDLS"
                    ' Slant options apply only when Target_1 is not -1. Choosing DLS mode also
                    ' clears hold-inclination and restores the normal colours of the DLS box.
                    If ClassProjection.Target_1 <> -1 Then
                        If radSlantDLS2.Checked Then
                            ClassProjection.SlantChkHoldInc = False
                            tbtSlantDLS2.BackColor = Color.White
                            tbtSlantDLS2.ForeColor = Color.Black
                        End If
                        ClassProjection.SlantSolveMode = IIf(radSlantDLS2.Checked, 0, 1) '0 = Slant DLS, 1 = Slant Angle
                        sender.refresh()
                    End If

                Case "chkHoldIncOnTurn"
                    If ClassProjection.Target_1 <> -1 Then

                        ClassProjection.SlantChkHoldInc = chkHoldIncOnturn2.Checked
                        sender.refresh()
                    End If

                Case "radShorter"
                    If ClassProjection.Target_1 <> -1 Then
                        ClassProjection.SlantShorterPath = radShorter2.Checked
                        sender.refresh()
                    End If

                Case "tbtSlantDLS"
                    ' In KOP mode a DLS edit goes to the KOP search, running CalculateKOP then
                    ' LoadKOPFunction, and returns before the block is saved or reloaded. Empty
                    ' text means 1.
                    If blnFindKOP Then
                        If sender.text = "" Then
                            ClassProjection.SlantDLSProj = 1
                        Else
                            If Math.Abs(sender.text - ClassProjection.SlantDLSProj) > 0.005 Then ClassProjection.SlantDLSProj = CDbl(sender.text)
                        End If
                        CalculateKOP()
                        LoadKOPFunction()
                        blnAllOk = True
                        Return blnAllOk
                    Else
                        ' Outside KOP mode, a DLS edit is dropped without saving while
                        ' SlantSolveMode is 0.
                        If ClassProjection.SlantSolveMode = 0 Then
                            Return blnAllOk
                        End If
                        If sender.text = "" Then
                            ClassProjection.SlantDLSProj = 1
                        Else
                            If Math.Abs(sender.text - ClassProjection.SlantDLSProj) > 0.005 Then ClassProjection.SlantDLSProj = CDbl(sender.text)
                        End If
                    End If

                Case "tbtSlantAngle"
                    If blnFindKOP Then
                        ' In KOP mode the angle goes to KOPSlantInc, defaulting to 30, rather than
                        ' to ClassProjection.
                        KOPSlantInc = IIf(sender.Text = "", 30, sender.Text)
                        CalculateKOP()
                        LoadKOPFunction()
                        blnAllOk = True
                        Return blnAllOk
                    Else
                        ' An angle edit is dropped without saving while SlantSolveMode is 1.
                        If ClassProjection.SlantSolveMode = 1 Then
                            Return blnAllOk
                        End If
                        ClassProjection.SlantAngleProj = IIf(sender.Text = "", 30, sender.Text)
                    End If

                Case "chkAlignTarget"
                    ProcessChkAlignToTarget2(sender)

                Case "chkAlignExtensionNextTarget"
                    ' The flag is stored as 1 or 0, not as a Boolean.
                    ClassProjection.AlignExtensionNextTargetFlag = IIf(chkAlignExtensionNextTarget2.Checked, 1, 0)
                    sender.refresh()


                Case "tbtAlignDLS1"
                    Dim AlignDLS1Flag As Boolean
                    AlignDLS1Flag = IIf(sender.text <> ClassProjection.AlignDLS1Proj, True, False)
                    ' Empty align fields fall back to fixed defaults: 1 for each DLS, 5 for
                    ' inclination, and 0 for azimuth and both extensions.
                    ClassProjection.AlignDLS1Proj = IIf(sender.Text = "", 1, sender.Text)
                Case "tbtAlignDLS2"
                    Dim AlignDLS2Flag As Boolean
                    AlignDLS2Flag = IIf(sender.text <> ClassProjection.AlignDLS2Proj, True, False)
                    ClassProjection.AlignDLS2Proj = IIf(sender.Text = "", 1, sender.Text)


                Case "tbtAlignINC"
                    Dim AlignIncFlag As Boolean
                    AlignIncFlag = IIf(sender.text <> ClassProjection.AlignIncProj, True, False)
                    ClassProjection.AlignIncProj = IIf(sender.Text = "", 5, sender.Text)


                Case "tbtAlignAZM"
                    Dim AlignAzmFlag As Boolean
                    AlignAzmFlag = IIf(sender.text <> ClassProjection.AlignAZMProj, True, False)
                    ClassProjection.AlignAZMProj = IIf(sender.Text = "", 0, sender.Text)

                Case "tbtAlignExtensionBefore"
                    Dim AlignExtensionBeforeFlag As Boolean
                    AlignExtensionBeforeFlag = IIf(sender.text <> ClassProjection.AlignExtensionBefore, True, False)
                    ClassProjection.AlignExtensionBefore = IIf(sender.Text = "", 0, sender.Text)

                Case "tbtAlignExtensionAfter"
                    Dim AlignExtensionAfterFlag As Boolean
                    AlignExtensionAfterFlag = IIf(sender.text <> ClassProjection.AlignExtensionAfter, True, False)
                    ClassProjection.AlignExtensionAfter = IIf(sender.Text = "", 0, sender.Text)
                Case "radHorStrikeInc", "radHorStrikeAzm"
                    ' The two strike modes exclude each other. Exactly one of the two flags is 1,
                    ' and the other mode's box becomes read-only and LightSteelBlue.
                    If radHorStrikeInc2.Checked Then
                        ClassProjection.HorStrikeIncFlag = 1
                        ClassProjection.HorStrikeAzmFlag = 0
                        With tbtHorStrikeDir2
                            .ReadOnly = True
                            .BackColor = Color.LightSteelBlue
                        End With
                        With tbtHorStrikeInc2
                            .ReadOnly = False
                            .BackColor = Color.White
                        End With
                    Else
                        ClassProjection.HorStrikeAzmFlag = 1
                        ClassProjection.HorStrikeIncFlag = 0
                        With tbtHorStrikeInc2
                            .ReadOnly = True
                            .BackColor = Color.LightSteelBlue
                        End With
                        With tbtHorStrikeDir2
                            .ReadOnly = False
                            .BackColor = Color.White
                        End With
                    End If
                Case "tbtHorRKBTVD"


                    ' The TVD limit depends on LENUNIT, and any entry above it is replaced by the
                    ' limit.
                    Dim MaxTVD As Double = IIf(LENUNIT, 45000, 13719.512195121952)

                    If sender.Text > MaxTVD Then
                        sender.Text = Format(MaxTVD, "0.00")
                    End If

                    ' The value stored is relative to the RefTVDtosubsea of curXProjections("8").
                    ' Example: an entry of 8000 with a reference of 100 stores 7900.
                    ClassProjection.HorzRKBTVDProj = sender.text - curXProjections(CStr(8)).RefTVDtosubsea
                Case "tbtHorRKBDip"
                    ' These horizontal values are stored as typed, with no range check.
                    ClassProjection.HorzMaxDipProj = sender.text
                Case "tbtHorRKBAzm"
                    ClassProjection.HorzMaxDipDir = sender.text
                Case "tbtHorStrikeDir"
                    ClassProjection.HorzStrikeDir = sender.text
                Case "tbtHorStrikeInc"
                    ClassProjection.HorzStrikeInc = sender.text
                Case "tbtHorExtension"
                    ClassProjection.HorExtension = sender.TEXT
            End Select

            ' Every case that did not return earlier reaches this point. The one serialized string
            ' goes to each row of the block, EndEdit commits each row, and a single Update saves
            ' them all.
            Dim strProjectionSettings As String = GetProjectionSettings()

            For I = IniIndexPlanning To LastIndexPlanning
                DataSet_Target.tblWellPlanning.Rows(I).Item("ProjectionData") = strProjectionSettings
                DataSet_Target.tblWellPlanning.Rows(I).EndEdit()
            Next
            TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
            If blnShowMsg Then GetInterval("Updated tblWellPlanning", dtmStartMark, strResultMsg)

            ' ModifyPlanning is skipped while blnThereIsAlign is set.
            If Not blnThereIsAlign Then
                ModifyPlanning()
                If blnShowMsg Then GetInterval("ModifyPlanning", dtmStartMark, strResultMsg)
            End If

            ' The reload parses the saved row again, so ClassProjection and the view match what
            ' was stored.
            With DataSet_Target.tblWellPlanning.Rows(IniIndexPlanning)
                ClassProjection = New clsProjection(.Item("ProjectionData"), "@")
                LoadCurrentProjection(.Item("ProjectionType"))
            End With

            If blnShowMsg Then GetInterval("LoadCurrentProjection", dtmStartMark, strResultMsg)

            If blnShowMsg Then MessageBox.Show(strResultMsg)

            blnAllOk = True
        Catch ex As Exception
            ' An exception is logged and the method still returns True, the same result as a
            ' completed save.
            LogException(ex, "", "")
            blnAllOk = True
        End Try

        Return blnAllOk
    End Function

End Class
