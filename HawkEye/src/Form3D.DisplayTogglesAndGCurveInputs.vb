' Handles the 3D view's display toggles and the G-Curve input panel. Each checkbox or radio
' handler returns at once while blnForm3DLoading is set. Otherwise it copies the control's state
' into a shared flag, stores it with SaveSetting and calls the routine that applies it. Most
' handlers end with ActivateRenderTV in a Finally, so the view refreshes even after a logged
' exception. The G-Curve code fills two dropdowns from the surveys that share the proposal curve's
' root plan, with parallel ID arrays whose positions match the dropdown items, and DONTDoAnything
' suppresses re-entrant selection events.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "Check Changes"

    ''' <summary>
    ''' Several checkboxes share this handler, which dispatches on the late-bound sender's Name
    ''' string; there is no Case Else, so a control whose name matches no case does nothing.
    ''' </summary>
    Private Sub chkShowRig_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkShowRig.CheckedChanged, chkShowSliding.CheckedChanged, chkShowSurveyMarkers.CheckedChanged, _
                chkShowTC.CheckedChanged, chkVisibleWalls.CheckedChanged, chkShowProjAnno.CheckedChanged, _
                chkShowGauges.CheckedChanged
        ' Changes made while blnForm3DLoading is set are ignored, so setting the boxes in code
        ' then neither writes settings nor touches the scene.
        If blnForm3DLoading Then Return
        Try
            Select Case sender.name.ToString
                Case "chkVisibleWalls"
                    blnWallsVisible = sender.checked
                    ' This value is stored under the "Chart2D" section, not "3DSpace", so any code
                    ' reading it back must use the same section.
                    SaveSetting(strAppName, "Chart2D", "blnWallsVisible", blnWallsVisible)
                    ' The floor and the four walls all follow one flag.
                    Floor.Enable(blnWallsVisible)
                    EWWall.Enable(blnWallsVisible)
                    NSWall.Enable(blnWallsVisible)
                    WEwall.Enable(blnWallsVisible)
                    SNwall.Enable(blnWallsVisible)

                Case "chkShowSliding"
                    blnShowSliding = sender.Checked
                    SaveSetting(strAppName, "3DSpace", "blnShowSliding", blnShowSliding)

                    OnOffSlidingMesh()


                Case "chkShowSurveyMarkers"
                    blnShowSurveyMarkers = sender.Checked
                    SaveSetting(strAppName, "3DSpace", "blnShowSurveyMarkers", blnShowSurveyMarkers)

                    CreateSurveyMarkers()

                Case "chkShowRig"
                    ' No flag is set and SaveSetting is not called here; the checked state goes
                    ' straight to ProcessShowRig.
                    ProcessShowRig(chkShowRig.Checked)
                Case "chkShowProjAnno"
                    blnShowProjComments = sender.checked
                    SaveSetting(strAppName, "Chart2D", "blnShowProjComments", blnShowProjComments)
                    OnOff3DProjectionComments(blnShowProjComments)
                Case "chkShowTC"

                    ShowTCOn3D = sender.checked
                    SaveSetting(strAppName, "3DSpace", "ShowTCOn3D", ShowTCOn3D)
                    ' The flag and the setting are updated even when TCMesh has not been built;
                    ' only the mesh toggle is skipped.
                    If TCMesh IsNot Nothing Then TCMesh.Enable(ShowTCOn3D)

                Case "chkShowGauges"
                    Show3DGauges = chkShowGauges.Checked
                    ' Only the flag and the setting change here; apart from the Finally's
                    ' ActivateRenderTV, nothing is redrawn.
                    SaveSetting(strAppName, "3DSpace", "Show3DGauges", Show3DGauges)
            End Select
        Catch ex As Exception
            LogException(ex)
        Finally
            ActivateRenderTV()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other toggle groups, this handler has no Finally that calls ActivateRenderTV.
    ''' </summary>
    Private Sub chkCurvesCriticality_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkCurvesCriticality.CheckedChanged, chkShowUpdateTip.CheckedChanged, chkAutoSave.CheckedChanged, _
                chkShowQAT.CheckedChanged
        If blnForm3DLoading Then Return
        Try
            Select Case sender.name.ToString
                Case "chkAutoSave"
                    blnAutoSave = chkAutoSave.Checked
                    SaveSetting(strAppName, "3DSpace", "blnAutoSave", blnAutoSave)
                    If blnAutoSave Then
                        ' The interval is in milliseconds, so AutoSaveMinutes = 5 gives 300000. A
                        ' value above 35791 overflows Integer, and the exception is caught and
                        ' logged.
                        Timer17.Interval = AutoSaveMinutes * 60000  'AutoSaveMinutes * 60 * 1000
                        Timer17.Enabled = True
                        Timer17.Start()
                    Else
                        Timer17.Stop()
                        Timer17.Enabled = False
                    End If
                Case "chkCurvesCriticality"
                    ShowCurvesCriticality = chkCurvesCriticality.Checked
                    SaveSetting(strAppName, "Chart2D", "ShowCurvesCriticality", ShowCurvesCriticality)
                Case "chkShowUpdateTip"
                    SaveSetting(strAppName, "Form3DSettings", "ShowUpdateTip", chkShowUpdateTip.Checked)
                Case "chkShowQAT"
                    SaveSetting(strAppName, "Form3DSettings", "ShowQAT", chkShowQAT.Checked)
                    ' After the QAT setting is saved, SetCaseView7 is called with an empty string.
                    SetCaseView7("")
            End Select
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub chkShow3DTextsForTargets_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkShow3DTextsForTargets.CheckedChanged, chkShow3DTextsForCasings.CheckedChanged, _
                chkShowComments.CheckedChanged, _
                chkShowAnnotations.CheckedChanged
        If blnForm3DLoading Then Return
        Try
            Select Case sender.name.ToString
                Case "chkShow3DTextsForTargets"
                    blnShowTargetFlag = chkShow3DTextsForTargets.Checked
                    SaveSetting(strAppName, "3DSpace", "blnShowTargetFlag", blnShowTargetFlag)
                    Set3DTextVisibilityForTargets()
                Case "chkShow3DTextsForCasings"
                    blnShow3DTextForCasings = chkShow3DTextsForCasings.Checked
                    SaveSetting(strAppName, "3DSpace", "blnShow3DTextForCasings", blnShow3DTextForCasings)
                    Set3DTextVisibilityForCasings()
                Case "chkShowComments"
                    blnShow3DTextForComments = chkShowComments.Checked
                    SaveSetting(strAppName, "3DSpace", "blnShow3DTextForComments", blnShow3DTextForComments)
                    ' Comments and annotations both re-run the same visibility routine with False.
                    Set3DTextVisibilityForComments(False)
                Case "chkShowAnnotations"
                    blnShow3DTextFor3DAnnotations = chkShowAnnotations.Checked
                    SaveSetting(strAppName, "3DSpace", "blnShow3DTextFor3DAnnotations", blnShow3DTextFor3DAnnotations)
                    Set3DTextVisibilityForComments(False)
            End Select
        Catch ex As Exception
            LogException(ex)
        Finally
            ActivateRenderTV()
        End Try
    End Sub

    Private Sub radTargetsCasings_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles radAllSlots.CheckedChanged, radCurSlot.CheckedChanged
        If blnForm3DLoading Then Return
        Try
            ' Switching between two radio buttons raises CheckedChanged on both, so the handler
            ' acts only for the one becoming checked and the work runs once.
            If sender.Checked = False Then Return
            ' Any sender other than radAllSlots (here, radCurSlot) gives True. IIf returns Object,
            ' which is converted implicitly.
            JustForCurSlot_Targets = IIf(sender.name.ToString = "radAllSlots", False, True)


            SaveSetting(strAppName, "3DSpace", "JustForCurSlot_Targets", JustForCurSlot_Targets)

            ' Target and casing labels both depend on this flag, so both are refreshed.
            Set3DTextVisibilityForTargets()
            Set3DTextVisibilityForCasings()
        Catch ex As Exception
            LogException(ex)
        Finally
            ActivateRenderTV()
        End Try
    End Sub
    Private Sub radAllCurves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles radAllCurves.CheckedChanged, radJustThisCurve.CheckedChanged
        If blnForm3DLoading Then Return
        Try
            If sender.Checked = False Then Return
            ' Same pattern as the slot radios: radJustThisCurve gives True and radAllCurves gives
            ' False.
            JustThisCurve = IIf(sender.name.ToString = "radAllCurves", False, True)
            SaveSetting(strAppName, "3DSpace", "JustThisCurve", JustThisCurve)
            Set3DTextVisibilityForComments(False)
        Catch ex As Exception
            LogException(ex)
        Finally
            ActivateRenderTV()
        End Try
    End Sub

    Private Sub rbShowCompass_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbShowCompass.CheckedChanged
        If blnForm3DLoading Then Return
        Try
            ShowDirectionalCompass = rbShowCompass.Checked
            SaveSetting(strAppName, "3DSpace", "ShowDirectionalCompass", ShowDirectionalCompass)

            ' This call sits inside the Try, so an exception from SaveSetting skips the refresh.
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

#Region "G Curve"
    ''' <summary>
    ''' Checks run in a fixed order, and the first failure shows its message and returns False. An
    ''' empty or non-numeric text fails IsNumeric. rbGCurve is not checked.
    ''' </summary>
    Public Function CheckValidDataForGCurve() As Boolean
        Try
            If rbGFromCurve.Text.Trim = "" Then
                MessageBox.Show("Please select a ""From Curve"" for G-Curve.")
                Return False
            End If
            If Not IsNumeric(rbGStartMD.Text) Then
                MessageBox.Show("Please enter a valid Start MD for G-Curve.")
                Return False
            End If
            If Not IsNumeric(rbGUpDown.Text) Then
                MessageBox.Show("Please enter a valid Up-Down for G-Curve.")
                Return False
            End If

            If Not IsNumeric(rbGDip.Text) Then
                MessageBox.Show("Please enter a valid Inc for G-Curve.")
                Return False
            End If

            If Not IsNumeric(rbGDirection.Text) Then
                MessageBox.Show("Please enter a valid Azm for G-Curve.")
                Return False
            End If

            Return True
        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function

    Public Sub FillFromCurveForGCurve()
        Dim idx As Integer = 0
        Dim toCurveInx As Integer = -1

        Dim OtherCasingSystemStr As String = ""
        Try
            rbGFromCurve.Text = ""
            rbGCurve.Text = ""

            rbGStartMD.Text = ""
            rbGUpDown.Text = ""
            rbGDip.Text = ""
            rbGDirection.Text = ""
            ' Create is hidden, and Update and Delete are shown but disabled until a valid
            ' selection exists.
            OnOffGButtons(False, False, True, False, True, False)


            rbGFromCurve.Items.Clear()
            ' Each array has 101 slots (0 to 100). If more entries are needed, an
            ' IndexOutOfRangeException is logged and the Finally trims what was filled.
            arrGFromCurveID = New Integer(100) {}

            rbGCurve.Items.Clear()
            arrGCurveID = New Integer(100) {}

            ' With no proposal curve both lists stay empty. The Finally then leaves each ID array
            ' with one element, since idx = 0 and toCurveInx = -1.
            If indexProposalCurve = -1 Then Return

            Dim blnFound As Boolean = CurXSurveys.IsContain(indexProposalCurve)
            If blnFound Then
                If CurXSurveys(indexProposalCurve).IsDeleted Then Return


                Dim _toRootCurveID As Integer
                ' A RootPlanID of zero or less makes the proposal curve itself the root of the
                ' tree.
                If CurXSurveys(indexProposalCurve).RootPlanID <= 0 Then
                    _toRootCurveID = indexProposalCurve
                Else
                    _toRootCurveID = CurXSurveys(indexProposalCurve).RootPlanID
                End If

                rbGFromCurve.Items.Add("- Select Curve -")
                idx = 0
                arrGFromCurveID(idx) = 0

                arrGTemp = New List(Of GCurve)
                arrGCurve = New List(Of GCurve)

                Dim i As Integer
                For i = 1 To CurXSurveys.Count
                    ' This test does not depend on i, so a root of -1, -2 or -3 adds no curves and
                    ' the Else branch below runs.
                    If _toRootCurveID = -1 OrElse _toRootCurveID = -2 OrElse _toRootCurveID = -3 Then Continue For

                    ' A curve is kept only if it is in the current slot, is not deleted and has
                    ' this root plan.
                    If CurXSurveys(i).SlotID = CurProject.CurSlotReference AndAlso Not CurXSurveys(i).IsDeleted AndAlso _
                        (CurXSurveys(i).RootPlanID = _toRootCurveID) Then

                        ' The sort key drops the first three characters and keeps the text up to
                        ' and including the first space. For example, "ABC12 x" gives "12 x", then
                        ' "12 ", which converts to 12. Names shorter than three characters, or a
                        ' non-numeric key, throw, and the exception is logged.
                        Dim newSTR As String = CurXSurveys(i).Curvename.Substring(3)
                        Dim idxOfSpace As Integer = newSTR.IndexOf(" ")
                        Dim newcurvename As Integer = IIf(idxOfSpace = -1, newSTR, newSTR.Substring(0, (idxOfSpace + 1)))

                        Dim tmpGCurve As GCurve = New GCurve
                        tmpGCurve.CurveName = CurXSurveys(i).Curvename
                        tmpGCurve.WellID = CurXSurveys(i).Well_ID
                        tmpGCurve.Index = newcurvename
                        arrGTemp.Add(tmpGCurve)
                    End If
                Next

                ' The sort is ascending by the numeric Index.
                Dim sortedArray = From GCurve In arrGTemp Order By GCurve.Index
                arrGCurve.Clear()
                For Each tmpGCurve In sortedArray
                    arrGCurve.Add(tmpGCurve)
                Next
                If arrGCurve.Count > 0 Then
                    ' The loop walks backwards, so both dropdowns list the highest index first.
                    ' rbGFromCurve has its placeholder at item 0, so arrGFromCurveID runs one
                    ' ahead of arrGCurveID, whose position k matches rbGCurve item k.
                    For i = arrGCurve.Count - 1 To 0 Step -1
                        idx += 1
                        toCurveInx += 1

                        rbGFromCurve.Items.Add(arrGCurve(i).CurveName)
                        arrGFromCurveID(idx) = arrGCurve(i).WellID

                        rbGCurve.Items.Add(arrGCurve(i).CurveName)
                        arrGCurveID(toCurveInx) = arrGCurve(i).WellID

                    Next
                    ' arrGCurve(0) has the lowest index. If its ParentWellID names an existing
                    ' survey, that survey is appended as a last choice in the From list only.
                    Dim firstCurveInTreeID As Integer = arrGCurve(0).WellID
                    Dim otherCasingSystemID As Object = CurXSurveys(CStr(firstCurveInTreeID)).ParentWellID
                    If otherCasingSystemID IsNot Nothing AndAlso CurXSurveys.IsContain(otherCasingSystemID) Then
                        idx += 1

                        rbGFromCurve.Items.Add(CurXSurveys(CStr(otherCasingSystemID)).Curvename)
                        arrGFromCurveID(idx) = CurXSurveys(CStr(otherCasingSystemID)).Well_ID
                    End If

                Else
                    ' When no curve matched, the proposal curve itself is the only From choice
                    ' after the placeholder.
                    If indexProposalCurve <> -1 Then
                        idx += 1

                        rbGFromCurve.Items.Add(CurXSurveys(indexProposalCurve).Curvename)
                        arrGFromCurveID(idx) = CurXSurveys(indexProposalCurve).Well_ID
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' The Finally trims both arrays to the filled length even after an exception, so their
            ' upper bounds match the last dropdown item. arrGCurveID keeps at least one element.
            ReDim Preserve arrGFromCurveID(idx)
            If toCurveInx = -1 Then
                ReDim Preserve arrGCurveID(0)
            Else
                ReDim Preserve arrGCurveID(toCurveInx)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The three buttons take their visibility and enabled state pairwise from the six flags.
    ''' </summary>
    Public Sub OnOffGButtons(ByVal CreateVisible As Boolean, ByVal CreateEnable As Boolean, _
                             ByVal UpdateVisible As Boolean, ByVal UpdateEnable As Boolean, _
                             ByVal DeleteVisible As Boolean, ByVal DeleteEnable As Boolean)
        rbGCreate.Visible = CreateVisible
        rbGCreate.Enabled = CreateEnable
        rbGUpdate.Visible = UpdateVisible
        rbGUpdate.Enabled = UpdateEnable
        rbGDelete.Visible = DeleteVisible
        rbGDelete.Enabled = DeleteEnable
    End Sub

    Private Sub rbGCurve_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbGCurve.SelectedIndexChanged
        ' While another handler is changing selections in code, this one does nothing.
        If DONTDoAnything = True Then Return
        Try

            If rbGCurve.SelectedIndex < 0 Then
                rbGCurve.Text = ""
                Return
            End If

            ' rbGCurve has no placeholder, so SelectedIndex indexes arrGCurveID directly.
            Dim CurID As Integer = arrGCurveID(rbGCurve.SelectedIndex)

            Dim blnAvailable As Boolean = CurXSurveys.IsContain(CurID)
            If Not blnAvailable Then Return

            If CurXSurveys(CStr(CurID)).IsDeleted Then Return
            Dim parentCurveID As Integer = CurXSurveys(CStr(CurID)).ParentWellID

            ' A parent ID of zero or less leaves the From selection unchanged.
            If parentCurveID > 0 Then
                Dim i As Integer
                For i = 0 To arrGFromCurveID.GetUpperBound(0)
                    If arrGFromCurveID(i) = parentCurveID Then

                        ' The flag is raised so that any handler checking DONTDoAnything ignores
                        ' this change made in code.
                        DONTDoAnything = True

                        rbGFromCurve.SelectedIndex = i

                        DONTDoAnything = False

                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            ' The flag is always cleared, even after an early Return or an exception inside the
            ' Try.
            DONTDoAnything = False

        End Try
    End Sub
#End Region
#End Region
End Class
