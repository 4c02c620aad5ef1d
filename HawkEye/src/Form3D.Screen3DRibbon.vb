' Keeps the 3D view's ribbon controls and the shared display settings in step, in both directions.
' Set3DScreenRibbonToolBar copies the global values into the controls. The event handlers copy
' each user change back into its global, persist it with SaveSetting, reapply it to the scene and
' call ActivateRenderTV to redraw. Two flags stop loops: blnForm3DLoading makes handlers ignore
' changes while the form loads, and SettingControlValue makes the font setters ignore calls made
' while they write their own results back into the controls.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Autosave timer; cmbAutoSaveMinutes_SelectedIndexChanged sets its Interval from the chosen
    ''' minutes.
    ''' </summary>
    Friend WithEvents Timer17 As System.Windows.Forms.Timer

    '***>ACTIVATED ON LANG CHANGED
    Public Sub Set3DScreenRibbonToolBar()

        ' Any exception is logged and the remaining controls keep whatever values they already
        ' had, so one bad stored value can leave later controls unset.
        Try
            'Setting Default Values
            Me.trbTranslucency.Value = intWallsTranslucency


            Me.trbZoomFactor.Value = ZoomFactor3D

            ' Colours are stored as packed ARGB integers and turned back into Color values for the
            ' button faces.
            Me.btnFloorColor.BackColor = Color.FromArgb(FloorColor)
            Me.btnEWColor.BackColor = Color.FromArgb(EWColor)
            Me.btnNSColor.BackColor = Color.FromArgb(NSColor)
            Me.btnBackColor.BackColor = Color.FromArgb(Background3Dcolor)

            '// information texts

            'Target
            Me.btnTargetFont.Text = StrTargetFontName
            Me.btn3Dtargetcolor.BackColor = Color.FromArgb(intTargetFontColor)
            ' CheckMinMaxValue is given the control's own Minimum and Maximum, because a
            ' NumericUpDown throws if Value is set outside that range.
            Me.updownTargetSize.Value = CheckMinMaxValue(sngTargetFontSize, Convert.ToDouble(Me.updownTargetSize.Minimum), Convert.ToDouble(Me.updownTargetSize.Maximum))

            '3D Axis/Grades/Ticks Font
            Me.btn3DAxisFont.Text = str3DAxisFontName
            Me.btn3DFontColor.BackColor = Color.FromArgb(int3DAxisFontColor)
            Me.up3DFontSize.Value = CheckMinMaxValue(sng3DFontSize, Convert.ToDouble(Me.up3DFontSize.Minimum), Convert.ToDouble(Me.up3DFontSize.Maximum))

            'Info Board
            Me.btnInfoFont.Text = StrInfoFontName
            Me.btnInfoColor.BackColor = Color.FromArgb(intInfoFontColor)
            Me.updownInfoSize.Value = CheckMinMaxValue(sngInfoFontSize, Convert.ToDouble(Me.updownInfoSize.Minimum), Convert.ToDouble(Me.updownInfoSize.Maximum))

            Me.chkShow3DInfo.Checked = blnShowInfoFlag
            Me.chkTextShadow.Checked = blnShowShadow
            Me.btnTextColor.BackColor = Color.FromArgb(TextColor3D)

            '* Other Objects
            Me.chkVisibleWalls.Checked = blnWallsVisible
            Me.chkShowSurveyMarkers.Checked = blnShowSurveyMarkers
            Me.chkShowSliding.Checked = blnShowSliding
            Me.chkShowRig.Checked = blnShowRig
            Me.chkShowTC.Checked = ShowTCOn3D
            Me.chkShowGauges.Checked = Show3DGauges
            Me.chkShowProjAnno.Checked = blnShowProjComments
            Me.chkCurvesCriticality.Checked = ShowCurvesCriticality
            Me.chkAutoSave.Checked = blnAutoSave
            ' Defaults to 5 minutes when nothing is stored, and the text is parsed straight into
            ' AutoSaveMinutes on the next line.
            Me.cmbAutoSaveMinutes.Text = GetSetting(strAppName, "Form3DSettings", "AutosaveMinutes", 5)
            AutoSaveMinutes = CInt(Me.cmbAutoSaveMinutes.Text)
            'Cage
            If LENUNIT Then

                ' With LENUNIT set, distances are in miles and intervals in feet; each unit keeps
                ' its own interval setting key, so switching units does not overwrite the other's
                ' value.
                Me.lblUnit.Text = "miles."
                With cmbDistance.Items
                    .Clear()
                    .Add("5")
                    .Add("10")
                    .Add("15")
                End With
                ' In miles the stored LimitRange is shown directly as item text, for example 10
                ' matches the item "10".
                Me.cmbDistance.Text = LimitRange
                Me.lblIntervalUnit.Text = "ft"
                With cmbIntervalLength.Items
                    .Clear()
                    .Add(10)
                    .Add(20)
                    .Add(30)
                    .Add(50)
                    .Add(100)
                End With
                ' Defaults to 30 ft when no setting exists, and the value is parsed into
                ' IntervalLength_Ft so the global matches what the box shows.
                Me.cmbIntervalLength.Text = GetSetting(strAppName, "Form3DSettings", "IntervalLength_Ft", 30)
                IntervalLength_Ft = CDbl(Me.cmbIntervalLength.Text)
            Else
                Me.lblUnit.Text = "km."
                With cmbDistance.Items
                    .Clear()
                    .Add("8")
                    .Add("16")
                    .Add("24")
                End With
                ' The km items sit at the same positions as the mile items, so LimitRange is
                ' mapped to an index: 10 / 5 - 1 = 1 selects "16", and
                ' cmbDistance_SelectedIndexChanged maps index 1 back to 10.
                Me.cmbDistance.SelectedIndex = LimitRange / 5 - 1
                Me.lblIntervalUnit.Text = "m"
                With cmbIntervalLength.Items
                    .Clear()
                    .Add(3)
                    .Add(5)
                    .Add(10)
                    .Add(20)
                    .Add(30)
                End With
                ' Defaults to 10 m; stored separately from the feet value.
                Me.cmbIntervalLength.Text = GetSetting(strAppName, "Form3DSettings", "IntervalLength_M", 10)
                IntervalLength_M = CDbl(Me.cmbIntervalLength.Text)
            End If

            With cmbAutoSaveMinutes.Items
                .Clear()
                .Add("1")
                .Add("2")
                .Add("5")
                .Add("10")
                .Add("15")
                .Add("20")
                .Add("25")
                .Add("30")
            End With

            'General

            Me.chkShowUpdateTip.Checked = GetSetting(strAppName, "Form3DSettings", "ShowUpdateTip", True)
            Me.radCurSlot.Checked = IIf(JustForCurSlot_Targets = True, True, False)
            Me.chkShow3DTextsForTargets.Checked = blnShowTargetFlag
            Me.chkShow3DTextsForCasings.Checked = blnShow3DTextForCasings
            Me.radJustThisCurve.Checked = IIf(JustThisCurve = True, True, False)
            Me.chkShowComments.Checked = blnShow3DTextForComments
            Me.chkShowAnnotations.Checked = blnShow3DTextFor3DAnnotations


        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub


    Private Sub cmbDistance_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDistance.SelectedIndexChanged
        ' Ignores index changes fired while the form loads, so filling the controls does not write
        ' settings back or toggle objects.
        If blnForm3DLoading Then Exit Sub
        ' Inverse of the mapping in Set3DScreenRibbonToolBar: index 0, 1, 2 gives 5, 10, 15 in
        ' either unit, for example index 2 gives 15.
        LimitRange = (Me.cmbDistance.SelectedIndex + 1) * 5
        SaveSetting(strAppName, "Chart2D", "LimitRange", LimitRange)
        blnChangeLimitRange = True
        ToggleProjectObjects(True)
    End Sub

    ''' <summary>
    ''' Saves under the key for the active unit, so feet and metres values survive independently.
    ''' </summary>
    Private Sub cmbIntervalLength_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbIntervalLength.SelectedIndexChanged
        If blnForm3DLoading Then Exit Sub
        If LENUNIT Then
            SaveSetting(strAppName, "Form3DSettings", "IntervalLength_Ft", Me.cmbIntervalLength.Text)
            IntervalLength_Ft = CDbl(Me.cmbIntervalLength.Text)
        Else
            SaveSetting(strAppName, "Form3DSettings", "IntervalLength_M", Me.cmbIntervalLength.Text)
            IntervalLength_M = CDbl(Me.cmbIntervalLength.Text)
        End If
    End Sub

    Private Sub cmbAutoSaveMinutes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAutoSaveMinutes.SelectedIndexChanged
        If blnForm3DLoading Then Exit Sub
        SaveSetting(strAppName, "Form3DSettings", "AutosaveMinutes", cmbAutoSaveMinutes.Text)
        AutoSaveMinutes = CInt(Me.cmbAutoSaveMinutes.Text)
        ' The timer counts in milliseconds, so 5 minutes gives 5 * 60000 = 300000.
        Me.Timer17.Interval = AutoSaveMinutes * 60000 '60k due to minutes
    End Sub

    Private Sub trbTranslucency_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trbTranslucency.Scroll
        Try
            ' The new value is stored in the global first, because each SetWallColor call reads
            ' its surface settings only after the change.
            intWallsTranslucency = Me.trbTranslucency.Value
            SaveSetting(strAppName, "Chart2D", "intWallsTranslucency", intWallsTranslucency)
            ' Every wall side and the floor are reapplied, so the new translucency reaches all
            ' five surfaces before the single redraw.
            SetWallColor("NS")
            SetWallColor("SN")
            SetWallColor("EW")
            SetWallColor("WE")
            SetWallColor("FLOOR")
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub trbZoomFactor_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trbZoomFactor.Scroll
        Try
            ZoomFactor3D = Me.trbZoomFactor.Value
            SaveSetting(strAppName, "Chart2D", "ZoomFactor3D", ZoomFactor3D)
            ' The slider value is passed as the first frustum argument on the camera of the first
            ' viewport, with the other two arguments fixed at 10000 and 0.25.
            CType(Viewports(0).GetCamera(), TrueVision3D._TVCamera).SetViewFrustum(ZoomFactor3D, 10000, 0.25)
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all four colour buttons and picks the target by the sender's Tag. If
    ''' GetNewColor returns False, it exits before saving or redrawing anything.
    ''' </summary>
    Private Sub btnFloorColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFloorColor.Click, btnEWColor.Click, btnNSColor.Click, btnBackColor.Click
        If blnForm3DLoading Then Exit Sub
        Try
            Dim newColor As New Color
            Select Case sender.tag
                Case "floorcolor"
                    If GetNewColor(sender, Color.FromArgb(FloorColor), newColor) = False Then Exit Sub
                    FloorColor = newColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "FloorColor", FloorColor)
                    SetWallColor("FLOOR")
                Case "ewcolor"
                    If GetNewColor(sender, Color.FromArgb(EWColor), newColor) = False Then Exit Sub
                    EWColor = newColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "EWColor", EWColor)
                    ' East-west and north-south walls each have two faces, so both faces are
                    ' recoloured.
                    SetWallColor("EW")
                    SetWallColor("WE")
                Case "nscolor"
                    If GetNewColor(sender, Color.FromArgb(NSColor), newColor) = False Then Exit Sub
                    NSColor = newColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "NSColor", NSColor)
                    SetWallColor("NS")
                    SetWallColor("SN")
                Case "background"
                    If GetNewColor(sender, Color.FromArgb(Background3Dcolor), newColor) = False Then Exit Sub
                    Background3Dcolor = newColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "Background3Dcolor", Background3Dcolor)
                    ' The background is set on the viewport directly instead of through
                    ' SetWallColor.
                    Viewports(0).SetBackgroundColor(Background3Dcolor)
            End Select
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Public Sub Set3DTargetFont()
        ' While SettingControlValue is True, any call here returns at once. The flag is raised
        ' only around the writes into the controls and cleared in Finally, so an exception cannot
        ' leave it stuck on.
        If SettingControlValue Then Exit Sub
        Try
            ' The texts are updated from the globals before they are saved and shown, so the
            ' globals must already hold the new font values when this is called.
            ChangeCasingAndTargets3DTexts()
            SaveSetting(strAppName, "Chart2D", "TargetFontName", StrTargetFontName)
            SaveSetting(strAppName, "Chart2D", "TargetFontSize", sngTargetFontSize)
            SaveSetting(strAppName, "Chart2D", "TargetFontColor", intTargetFontColor)
            SettingControlValue = True
            Me.btnTargetFont.Text = StrTargetFontName
            Me.btn3Dtargetcolor.BackColor = Color.FromArgb(intTargetFontColor)
            Me.updownTargetSize.Value = CheckMinMaxValue(sngTargetFontSize, Convert.ToDouble(Me.updownTargetSize.Minimum), Convert.ToDouble(Me.updownTargetSize.Maximum))
        Catch ex As Exception
            LogException(ex)
        Finally
            SettingControlValue = False
        End Try

    End Sub
    Private Sub Set3DAxesFont(ByVal curFontName As String, ByVal curFontSize As Single, ByVal curFontColor As Integer)
        If SettingControlValue Then Exit Sub
        Try
            ' The axis font is always recreated from curFontName. The parameters are then compared
            ' with the current globals to choose how much of the scene to rebuild.
            TEXTFONT3DAXIS = CType(ScrT, TrueVision3D._TVScreen2DText).TextureFont_Create("FontVu", curFontName, curFontSize, True, False, False, False)
            If Not curFontName = str3DAxisFontName Then 'regenerate grades
                ' A different font name needs every cage text regenerated. A colour or size
                ' difference alone is handled in place in the Else branch.
                Reset3DTexts()
                CreateTextsForCage(True)
            Else
                If Not curFontColor = int3DAxisFontColor Then Change3DTextsColor()
                ' The size is scaled by the grid scale as a percentage, for example 12 * (50 /
                ' 100) = 6.
                If Not curFontSize = sng3DFontSize Then Change3DTextSize(sng3DFontSize * (sngGridScale / 100))
            End If
            SaveSetting(strAppName, "Chart2D", "3DAxisFontName", str3DAxisFontName)
            SaveSetting(strAppName, "Chart2D", "3DAxisFontSize", sng3DFontSize)
            SaveSetting(strAppName, "Chart2D", "3DAxisFontColor", int3DAxisFontColor)
            SettingControlValue = True
            Me.btn3DAxisFont.Text = str3DAxisFontName
            Me.btn3DFontColor.BackColor = Color.FromArgb(int3DAxisFontColor)
            Me.up3DFontSize.Value = CheckMinMaxValue(sng3DFontSize, Convert.ToDouble(Me.up3DFontSize.Minimum), Convert.ToDouble(Me.up3DFontSize.Maximum))
        Catch ex As Exception
            LogException(ex)
        Finally
            SettingControlValue = False
            ' The redraw sits in Finally, so the scene is refreshed even if font creation or
            ' saving fails.
            ActivateRenderTV()
        End Try
    End Sub
    Public Sub Set3DInfoFont()
        If SettingControlValue Then Exit Sub
        Try
            TextFontInfoBoard = CType(ScrT, TrueVision3D._TVScreen2DText).TextureFont_Create("FontKevin", StrInfoFontName, sngInfoFontSize, False, False, False, False)
            ' The bottom message font shares the info font's name, but uses sngMessageFontSize, or
            ' 10 when that size is zero or negative.
            TextFontBottom3DScreen = CType(ScrT, TrueVision3D._TVScreen2DText).TextureFont_Create("MessageFont", StrInfoFontName, If(sngMessageFontSize > 0, sngMessageFontSize, 10), False, False, False, False)
            SaveSetting(strAppName, "Chart2D", "InfoFontName", StrInfoFontName)
            SaveSetting(strAppName, "Chart2D", "InfoFontSize", sngInfoFontSize)
            SaveSetting(strAppName, "Chart2D", "InfoFontColor", intInfoFontColor)
            SettingControlValue = True
            Me.btnInfoFont.Text = StrInfoFontName
            Me.btnInfoColor.BackColor = Color.FromArgb(intInfoFontColor)
            Me.updownInfoSize.Value = CheckMinMaxValue(sngInfoFontSize, Convert.ToDouble(Me.updownInfoSize.Minimum), Convert.ToDouble(Me.updownInfoSize.Maximum))
        Catch ex As Exception
            LogException(ex)
        Finally
            SettingControlValue = False
            ActivateRenderTV()
        End Try
    End Sub
    ''' <summary>
    ''' Limits later drawing on BufGR to a circle centred in P whose diameter is P's shorter side.
    ''' For a 200 x 100 box the centre is (100, 50) and the ellipse rectangle is (50, 0, 100, 100).
    ''' </summary>
    Public Sub CreateClippedCircle(ByRef BufGR As System.Drawing.Graphics, ByRef P As PictureBox)

        Dim x, y, radius As Integer
        x = P.Width / 2
        y = P.Height / 2
        radius = IIf(P.Size.Width <= P.Size.Height, P.Size.Width, P.Size.Height)
        Dim gp As New System.Drawing.Drawing2D.GraphicsPath()
        Dim Recta As New RectangleF(CInt(x - radius / 2), CInt(y - radius / 2), radius, radius)
        gp.AddEllipse(Recta)

        Dim r As New Region(gp)
        ' Replace discards any earlier clip. The region and path are disposed once the clip has
        ' been set.
        BufGR.SetClip(r, Drawing2D.CombineMode.Replace)
        r.Dispose()
        gp.Dispose()

    End Sub

    ''' <summary>
    ''' One handler serves both check boxes and tells them apart by control name. It returns before
    ''' the redraw while the form is loading; otherwise Finally redraws even if saving fails.
    ''' </summary>
    Private Sub chkShow3DInfo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTextShadow.CheckedChanged, chkShow3DInfo.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        Try
            Select Case sender.name.ToString
                Case "chkTextShadow"
                    blnShowShadow = sender.checked
                    SaveSetting(strAppName, "Chart2D", "ShowShadow", blnShowShadow)
                Case "chkShow3DInfo"
                    blnShowInfoFlag = sender.checked
                    SaveSetting(strAppName, "Chart2D", "ShowInfoFlag", blnShowInfoFlag)
            End Select
        Catch ex As Exception
            LogException(ex)
        Finally
            ActivateRenderTV()
        End Try
    End Sub

End Class
