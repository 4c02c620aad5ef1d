' Drives the survey report form's list of comparison curves and its option controls, and declares
' structures for report options and survey programs. FillCompareList rebuilds the checked list
' behind a leading "Check All" entry and fills arr in parallel, so arr(k) holds the well ID of
' list item k. The ItemCheck handler uses that first entry to check or uncheck every other one.
' The mouse handlers and Timer1 enlarge the list while the pointer is over it and shrink it to 22
' pixels once it leaves. The remaining handlers store settings with SaveSetting and call
' RefreshReport or EnableTabs.
Imports GemBox.Spreadsheet
Imports System.Windows.Forms
Imports System.Drawing


Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One Boolean per report choice, so a full set of options travels as a single value.
    ''' </summary>
    Public Structure ExcelOptions
        Dim radSurveyReport As Boolean
        Dim radProjectiononly As Boolean
        Dim radInterpolateSurvey As Boolean
        Dim radCriticalPoints As Boolean
        Dim chkCOmments As Boolean
        Dim CheckBox1 As Boolean
        Dim CheckBox2 As Boolean
        Dim CheckBox3 As Boolean
        Dim CheckBox4 As Boolean
        Dim ChkLithology As Boolean
        Dim ChkLeaseLines As Boolean
        Dim ChkHardLines As Boolean
        Dim radLeastDistance As Boolean
        Dim RadDistanceReport As Boolean
        Dim chkShowForwardOnly As Boolean
        Dim chkMiningMode As Boolean
        Dim WorkCurve As Boolean
        Dim Proposal As Boolean
    End Structure

    Public Structure MylistItems
        Dim Itemstr As String
        Dim ItemIndex As Integer
        Dim Width As Integer
    End Structure
    ''' <summary>
    ''' One depth interval of a survey program, with the tool used over it and a description.
    ''' </summary>
    Public Structure SurveysProgram
        Dim FromDepth As Double
        Dim ToDepth As Double
        Dim Toolname As String
        Dim Description As String
    End Structure

    Private Sub FillCompareList()

        ' Any exception is swallowed, which can leave the list and arr partly built.
        Try

            Me.chlProComparedCurves.Items.Clear()
            Me.chlProComparedCurves.Items.Add("Check All", False)
            ReDim arr(CurXSurveys.Count)
            Dim n As Integer = 0
            ' Slot 0 lines up with the "Check All" item, so it carries no real well ID.
            arr(0) = 0
            For j As Integer = 1 To CurXSurveys.Count
                ' The reference curve is left out. For example, with 5 surveys, one of them the
                ' reference, n ends at 4: arr holds indices 0 to 4 and the list holds 5 items.
                If CurXSurveys(j).Well_ID = Me.cmbRefCurve.SelectedValue Then
                Else
                    n += 1

                    Dim slot As Object = LT_Viewer.frm3D.DataSet_Target.Slots.FindBySLOT_ID(CurXSurveys(j).SlotID)
                    ' When the slot is not found, the curve name appears without a slot prefix.
                    Dim slotLabel As String = If(slot Is Nothing, "", slot.Slot_Name & " - ")
                    ' Each curve starts checked or unchecked according to its plotflag.
                    Me.chlProComparedCurves.Items.Add(slotLabel & CurXSurveys(j).Curvename, CurXSurveys(j).plotflag)
                    arr(n) = CurXSurveys(j).Well_ID
                End If

            Next
            ReDim Preserve arr(n)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' ItemCheck fires before the change takes effect, so e.CurrentValue is the old state.
    ''' Unchecking "Check All" clears all other items, and checking it ticks them all. Nothing
    ''' passed to SetItemChecked converts to False. An indeterminate old state matches neither
    ''' branch.
    ''' </summary>
    Private Sub chlProComparedCurves_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles chlProComparedCurves.ItemCheck
        If e.Index = 0 Then
            For j As Integer = 1 To Me.chlProComparedCurves.Items.Count - 1
                If e.CurrentValue = CheckState.Checked Then
                    'item was checked. Now Unchecking it
                    Me.chlProComparedCurves.SetItemChecked(j, Nothing)
                ElseIf e.CurrentValue = CheckState.Unchecked Then
                    Me.chlProComparedCurves.SetItemChecked(j, True)
                End If
            Next
        End If

    End Sub

    Private Sub txtMaxDist_lostfocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaxDist.LostFocus
        ' Non-numeric input is replaced by the 3D form's value, and numeric input is copied to it.
        ' Either way the result is then stored and parsed.
        If Not IsNumeric(sender.text) Then
            sender.text = LT_Viewer.frm3D.txtMaxDist.Text
        Else
            LT_Viewer.frm3D.txtMaxDist.Text = sender.text
        End If
        SaveSetting(strAppName, "Form3DSettings", "maxDistProximity", txtMaxDist.Text)
        maxDistProximity = CDbl(txtMaxDist.Text)
        LT_Viewer.frm3D.txtMaxDist.Text = txtMaxDist.Text

    End Sub

    Private Sub chkShowProjection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowProjection.CheckedChanged
        ' Skipped during loading, so setting up the checkbox does not overwrite
        ' blnShowProjOnLeastDist.
        If blnLoading Then Exit Sub
        blnShowProjOnLeastDist = chkShowProjection.Checked
    End Sub

    Private Sub btnKeepCurve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeepCurve.Click
        KeepCurve()
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If intViewer = TypeUsage.NAV Then
            ' The work curve is looked up by indexWorkCurve converted to a string key.
            NAVSpread(CurXSurveys.Item(CStr(indexWorkCurve)), "NAV As Drilled Survey Report", TestFile.SetDefaultExcelOptions(True))
        Else
            GemSpread()
        End If
    End Sub


    Private Sub radGrid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radGrid.CheckedChanged
        RefreshReport()
    End Sub

    Private Sub cmbCriticality_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCriticality.SelectedIndexChanged
        If blnLoading Then Exit Sub

        minCriticality = sender.text
        SaveSetting(strAppName, "frm3dSettings", "minCriticality", CStr(minCriticality))

    End Sub

    Private Sub chkSubseaSwitch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSubseaSwitch.CheckedChanged
        SwitchSubsea = chkSubseaSwitch.Checked
        SaveSetting(strAppName, "SurveyReport", "SwitchSubsea", CStr(SwitchSubsea))

        ' Gives a factor of -1 when subsea is switched and 1 otherwise.
        intSubsea = IIf(SwitchSubsea, -1, 1)
        RefreshReport()
    End Sub

    Private Sub chlProComparedCurves_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chlProComparedCurves.MouseEnter
        ' blnExtend tells Timer1 the pointer is inside the list, so it keeps the full height.
        blnExtend = True
        sender.height = chlProComparedCurvesHeight
    End Sub

    Private Sub chlProComparedCurves_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chlProComparedCurves.MouseHover
        blnExtend = True
    End Sub

    Private Sub chlProComparedCurves_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chlProComparedCurves.MouseLeave
        ' Collapsing is left to Timer1 instead of happening at once; the timer first checks where
        ' the cursor really is.
        blnExtend = False
        Timer1.Enabled = True
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If blnExtend Then
            chlProComparedCurves.Height = chlProComparedCurvesHeight
            Exit Sub
        End If
        ' The list's corners are converted to screen coordinates so they can be compared with
        ' Cursor.Position. The comparisons are strict, so a cursor exactly on an edge counts as
        ' outside.
        Dim Pt As New System.Drawing.Point(0, 0)
        Dim Pt2 As New System.Drawing.Point(chlProComparedCurves.Width, chlProComparedCurves.Height)

        Dim ScreenPt1 As System.Drawing.Point = chlProComparedCurves.PointToScreen(Pt)
        Dim ScreenPt2 As System.Drawing.Point = chlProComparedCurves.PointToScreen(Pt2)

        If Cursor.Position.X > ScreenPt1.X And Cursor.Position.Y > ScreenPt1.Y And Cursor.Position.X < ScreenPt2.X And Cursor.Position.Y < ScreenPt2.Y Then
            Dim strEnter As String = "Test"
        Else
            ' Only when the cursor is outside does the list shrink to 22 pixels and the timer
            ' stop. Otherwise the timer keeps ticking.
            chlProComparedCurves.Height = 22
            Timer1.Stop()
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub Button2_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim DefaultColor As Color = System.Drawing.Color.FromKnownColor(KnownColor.LightBlue)
        ' The stored colour is an ARGB integer kept as text, with LightBlue as the default when
        ' none is saved.
        Dim UserColor As Color = Color.FromArgb(CInt(GetSetting(strAppName, "Colors", "HeadColBackColor", DefaultColor.ToArgb.ToString)))
        ' When the stored value equals the default, the default is written back, so the setting
        ' then exists explicitly.
        If UserColor.ToArgb = DefaultColor.ToArgb Then
            SaveSetting(strAppName, "Colors", "HeadColBackColor", UserColor.ToArgb.ToString)
        End If

        With ColorDialog1
            ' Cancelling leaves the button colour, the setting and the report unchanged.
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
            sender.backcolor = .Color
            SaveSetting(strAppName, "Colors", "HeadColBackColor", .Color.ToArgb.ToString)
            RefreshReport()
        End With
    End Sub

    Private Sub radCriticalPoints_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radCriticalPoints.CheckedChanged
        If blnLoading Then Exit Sub
        If sender.Checked = True Then
            EnableTabs()
        End If

    End Sub


    Private Sub radDistanceReport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radDistanceReport.CheckedChanged
        ' Unlike the critical-points and least-distance handlers, this one does not check
        ' blnLoading, so it also calls EnableTabs during loading.
        If sender.Checked = True Then
            EnableTabs()
        End If

    End Sub

    Private Sub radLeastDist_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radLeastDist.CheckedChanged
        If blnLoading Then Exit Sub
        If sender.Checked = True Then
            EnableTabs()
        End If

    End Sub

    Private Sub MenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

    End Sub

    Private Sub txtIncrement_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIncrement.TextChanged

    End Sub

    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged

    End Sub

    Private Sub txtAntiCol_Increment_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtAntiCol_Increment.TextChanged

    End Sub

    Private Sub chkAntiCol_InterpolatedSurveys_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAntiCol_InterpolatedSurveys.CheckedChanged

    End Sub

End Class
