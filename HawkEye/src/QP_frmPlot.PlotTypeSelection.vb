' Switches the plot form between seven layouts (portrait and landscape composite, horizontal-only,
' vertical-only, and the traveling-cylinder view) and keeps the plot settings in step with the
' form's input fields. DisplayPlotType is the hub. It rebuilds the 3D host and runs StandardView
' to reset shared drawing state. It then applies the layout chosen by the button key and
' re-arranges the picture boxes, the tab panel, the floating projection forms and the navigation
' bar. The key of the last layout is kept in gk, so the next switch knows whether it is leaving
' the traveling-cylinder view. The click handler raises StartForm while a switch runs, and the
' MaxTVD and VSP Validated handlers skip their work while it is set.
Imports System.Runtime.CompilerServices
Imports System.Math
Imports HawkEye.ExtensionMethods
Imports HawkeyeSurvey
Imports Ab3d.PowerToys.Primitives
Imports Ab3d.PowerToys
Imports TeeChart
Imports TeeChart.Constants
Imports TeeChart.Commands
Imports TeeChart.Annotation
Imports TeeChart.Drawing
Imports TeeChart.Tools
Imports TeeChart.Styler
Imports TeeChart.Import
Imports TeeChart.TeeFunctions
Imports TeeChart.Chart
Imports TeeChart.Database.ADO

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Paints the button whose uppercase name equals N lime green and the other six blue; a key
    ''' that matches none of them leaves all seven blue.
    ''' </summary>
    Public Sub SETBUTCOLOR(ByRef N As String)
        ButHH.BackColor = IIf(N <> "BUTHH", Color.Blue, Color.LimeGreen)
        butHV.BackColor = IIf(N <> "BUTHV", Color.Blue, Color.LimeGreen)
        butHVH.BackColor = IIf(N <> "BUTHVH", Color.Blue, Color.LimeGreen)
        butPH.BackColor = IIf(N <> "BUTPH", Color.Blue, Color.LimeGreen)
        butPV.BackColor = IIf(N <> "BUTPV", Color.Blue, Color.LimeGreen)
        butPVH.BackColor = IIf(N <> "BUTPVH", Color.Blue, Color.LimeGreen)
        ButTC.BackColor = IIf(N <> "BUTTC", Color.Blue, Color.LimeGreen)
    End Sub

    ''' <summary>
    ''' Resets shared plot state to the portrait composite layout before a case in DisplayPlotType
    ''' specialises it. Coming back from the traveling-cylinder view (LastView "BUTTC") forces RESET
    ''' to False, so the current offsets are kept.
    ''' </summary>
    Public Sub StandardView(N As String, LastView As String, RESET As Boolean)

        If LastView = "BUTTC" Then
            RESET = False
        End If
        With MyGraphs
            .PlotDisplayType = PlotDisplay.Composite_Portrait
        End With

        ' ResetArrays and hResetArrays are each called with both True and False, so both variants
        ' are reset whatever layout came before.
        ResetArrays(True)
        hResetArrays(False)
        hResetArrays(True)
        ResetArrays(False)
        MyGraphs.Landscape = False
        ' Default offset points are written only on a reset, so a switch with RESET False keeps
        ' the current XY and vertical offsets.
        If RESET Then
            With MyGraphs
                .XYOFFPT = New PointF(0.5, 0.5)
                .VertOffPt = New PointF(0.1, 0.9)
            End With
        End If
        If RESET Then ResetDrawing(RESET, False)

        ' When leaving the traveling-cylinder view RESET is already False here, so ResetDrawing
        ' still runs once but the default offsets above are not written.
        If LastView = "BUTTC" Then ResetDrawing(RESET, False)


        VertBorder.Visible = True
        XYBorder.Visible = True
        Button1.Visible = True
        CheckBox1.Checked = False
        SetXYReference(mc, RESET)

        VertPlotGroup.Enabled = True
        HorzGroup.Enabled = True
        ' Pending window messages are processed before the vertical plot is redrawn with the new
        ' visibility settings.
        Application.DoEvents()
        UpdateVertPlot()
    End Sub

    ''' <summary>
    ''' Swaps the content of the first tab: the traveling-cylinder view shows tcPanel under the
    ''' caption "3D", and every other layout shows Panel4 under "Plot Options". The panel being
    ''' replaced is removed first, so only one of the two fills the page.
    ''' </summary>
    Public Sub ArrangeTabPanel()
        If MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder Then
            With TabPage1
                .Left = Panel1.Left
                If .Contains(tcPanel) Then
                    .Controls.Remove(tcPanel)
                End If
                .Controls.Add(Panel4)
                .Text = "Plot Options"
                Panel4.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                Panel4.Dock = DockStyle.Fill
                Panel4.Visible = True
                Panel4.BringToFront()
            End With
        Else
            With Me.TabPage1
                If .Contains(Panel4) Then
                    .Controls.Remove(Panel4)
                End If
                .Controls.Add(Me.tcPanel)

                .Text = "3D"
                Panel4.Visible = False
                tcPanel.Visible = True

                tcPanel.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                tcPanel.Dock = DockStyle.Fill
                tcPanel.Visible = True

                tcPanel.Visible = True
                tcPanel.BringToFront()

            End With
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the host for the 3D picture on every call: the old TC3DREGION and PBList(3) are
    ''' disposed, then a fresh PBPrintCtrl receives frm3D's Picture0.
    ''' </summary>
    Public Sub InitializeGraphic()
        If TC3DREGION IsNot Nothing Then
            TC3DREGION.Dispose()
            TC3DREGION = Nothing
        End If
        If PBList(3) IsNot Nothing Then
            ' The buttons and Picture0 are detached before PBList(3) is disposed, because
            ' disposing a WinForms control also disposes its child controls and Picture0 is reused
            ' in the new host.
            PBList(3).Controls.Remove(btn3DMove)
            PBList(3).Controls.Remove(btn3DResize)
            PBList(3).Controls.Remove(btn3dX)
            PBList(3).Controls.Remove(LT_Viewer.frm3D.Picture0)
            PBList(3).Dispose()
            PBList(3) = Nothing
        End If

        ' After the teardown above PBList(3) is always Nothing here, so a new host is created on
        ' every call.
        If PBList(3) Is Nothing Then
            PBList(3) = New PBPrintCtrl(3, "PICTURE0")
            If PBList(3).Controls.Contains(LT_Viewer.frm3D.Picture0) = False Then

                With LT_Viewer.frm3D.Picture0
                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
                    ' Picture0 is inset by 4 pixels on every side. A 400x300 host gives a 392x292
                    ' picture, and the four-way anchor keeps that margin when the host is resized.
                    .Location = New Point(4, 4)
                    .Size = New Size(PBList(3).Width - 8, PBList(3).Height - 8)
                    PBList(3).Controls.Add(LT_Viewer.frm3D.Picture0)
                    ActivateRenderTV()
                    .BringToFront()
                    PBList(3).BringToFront()
                    PBList(3).Visible = True

                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Positions the floating projection forms next to the plot form and records each position as
    ''' an offset from this form's Location in ProjFormStart, QP_TC.MNudgeStart and
    ''' BITPROJFORMSTART.
    ''' </summary>
    Public Sub arrangeProjectionForms()
        ' Height of the last of ProjForm or frmCompoundProjection placed in landscape. It stays 0
        ' if neither is placed, so BitProjForm then sits directly above the footer and navigation
        ' bar.
        Dim NewTop As Single
        If MyGraphs.PlotDisplayType = PlotDisplay.Composite_Landscape Or MyGraphs.PlotDisplayType = PlotDisplay.Horizontal_Landscape Or MyGraphs.PlotDisplayType = PlotDisplay.Vertical_LandScape Then
            If ProjForm IsNot Nothing Then
                With ProjForm
                    ' Landscape places the form bottom-aligned just left of Panel1, above
                    ' FooterPic and pnlNav. With Height 900, footer 30, nav 40 and a 200-high
                    ' form, the top is 900-30-40-200 = 630.
                    .Location = New Point(Panel1.Left - .Width, Height - FooterPic.Height - pnlNav.Height - .Height)
                    ProjFormStart = ProjForm.Location - Location
                    NewTop = .Height
                End With
            End If
            If frmCompoundProjection.Visible Then
                With frmCompoundProjection
                    .Location = New Point(Panel1.Left - .Width, Height - FooterPic.Height - pnlNav.Height - .Height)
                    QP_TC.MNudgeStart = frmCompoundProjection.Location - Location
                    NewTop = .Height
                End With
            End If
            If BitProjForm IsNot Nothing Then
                With BitProjForm
                    ' BitProjForm is stacked above with a 10-pixel gap. Continuing the example, a
                    ' 150-high BitProjForm gets top 900-30-40-200-150-10 = 470.
                    BitProjForm.Location = New Point(Panel1.Left - .Width, Height - FooterPic.Height - pnlNav.Height - NewTop - .Height - 10)
                End With
                BITPROJFORMSTART = BitProjForm.Location - Location
            End If

        Else  'for portrait right align proj forms 
            If ProjForm IsNot Nothing Then
                With ProjForm
                    ' Portrait places the form against the right edge of this form. Height minus
                    ' ClientRectangle.Height adds the non-client height (title bar and borders),
                    ' so the top lines up with TabControl1 on screen.
                    ProjForm.Left = Width + Left
                    ProjForm.Top = Top + TabControl1.Location.Y + Height - ClientRectangle.Height

                    ProjFormStart = ProjForm.Location - Location
                End With

            End If
            ' In portrait, frmCompoundProjection takes the same spot as ProjForm.
            If frmCompoundProjection.Visible Then
                With frmCompoundProjection
                    .Left = Width + Left
                    .Top = Top + TabControl1.Location.Y + Height - ClientRectangle.Height
                    QP_TC.MNudgeStart = .Location - Location
                End With
            End If
            If BitProjForm IsNot Nothing Then
                BitProjForm.Left = Width + Left
                ' BitProjForm's bottom edge ends 8 pixels above the top used for the other
                ' projection forms.
                BitProjForm.Top = Top + TabControl1.Location.Y + Height - ClientRectangle.Height - BitProjForm.Height - 8
                BITPROJFORMSTART = BitProjForm.Location - Location
            End If
        End If
    End Sub

    Public Sub DisplayPlotType(N As String, RESET As Boolean) '// displays plot configuration selected from menu information
        ' Records the layout key, clears the 3D flag and hides the traveling-cylinder picture
        ' before any case runs. TC3DisON is set back to True only by the BUTTC case.
        MyGraphs.PlotDisplayString = N
        TC3DisON = False
        '1) hide all plots, 3D, etc 

        TCPic.Visible = False
        InitializeGraphic()
        ' The key is matched in upper case, and a key matching no case goes straight to the shared
        ' tail below. Each case except BUTTC starts from StandardView with the previous key gk and
        ' then overrides the layout.
        Select Case N.ToUpper
            Case "BUTPVH"
                StandardView(N, gk, RESET)
                XYBorder.Visible = True
                VertBorder.Visible = True

                VertsecPic.Visible = True
                XYPLOTPic.Visible = True
                ArrangeTabPanel()
                arrangeProjectionForms()
            Case "BUTHVH"
                StandardView(N, gk, RESET)
                XYBorder.Visible = True
                VertBorder.Visible = True
                VertsecPic.Visible = True
                XYPLOTPic.Visible = True
                With MyGraphs
                    .PlotDisplayType = PlotDisplay.Composite_Landscape
                End With
                ResetArrays(True)
                ResetArrays(False)
                hResetArrays(True)
                ResetArrays(False)
                MyGraphs.Landscape = True
                ' TL starts at 0x0. Its Width and Height go to SETORIENTATION, and the values it
                ' holds afterwards size the picture boxes.
                Dim TL As New Size
                With TL
                    SETORIENTATION(.Width, .Height)
                End With
                ArrangePicBoxes(TL.Width, TL.Height, RESET)
                SetXYReference(mc, RESET)
                ' In the landscape layouts Panel1 is pinned to the right edge with an 8-pixel
                ' margin.
                Panel1.Left = Width - Panel1.Width - 8
                XYBorder.Visible = True
                VertBorder.Visible = True
                Button1.Visible = True
                UpdateXYPlot()
                UpdateVertPlot()
                VertPlotGroup.Enabled = True
                HorzGroup.Enabled = True
                HorzGroup.BackColor = Color.DarkGray
                ArrangeTabPanel()
                arrangeProjectionForms()

            Case "BUTHH"
                StandardView(N, gk, RESET)
                With MyGraphs
                    .PlotDisplayType = PlotDisplay.Horizontal_Landscape
                End With
                CheckBox1.Checked = True
                MyGraphs.Landscape = True
                Dim TL As New Size
                With TL
                    SETORIENTATION(.Width, .Height)
                End With
                ArrangePicBoxes(TL.Width, TL.Height, RESET)

                Panel1.Left = Width - Panel1.Width - 8
                ' The horizontal plot takes over the vertical section's space. XYBorder is moved
                ' onto the form and given VertBorder's size, and XYPLOTPic gets VertsecPic's size,
                ' which these hidden controls still hold.
                VertBorder.Controls.Clear()
                VertBorder.Visible = False
                Me.Controls.Add(XYBorder)
                XYBorder.Visible = True
                XYBorder.Left = 0
                XYBorder.Top = HeaderPic.Height
                Button1.Visible = False
                XYBorder.Width = VertBorder.Width
                XYBorder.Height = VertBorder.Height
                XYPLOTPic.Width = VertsecPic.Width
                XYPLOTPic.Height = VertsecPic.Height
                XYPLOTPic.Visible = True
                SetXYReference(mc, RESET)
                OverXYPLOT = True
                VertPlotGroup.Enabled = False
                HorzGroup.Enabled = True
                HorzGroup.BackColor = Color.DarkGray
                ArrangeTabPanel()
                UpdateXYPlot()
                arrangeProjectionForms()
            Case "BUTPH"
                StandardView(N, gk, RESET)
                MyGraphs.PlotDisplayType = PlotDisplay.Horizontal_Portrait
                CheckBox1.Checked = False
                MyGraphs.Landscape = False
                ' Same takeover as BUTHH, but in portrait and without calling SETORIENTATION or
                ' ArrangePicBoxes inside the case.
                VertBorder.Controls.Clear()
                VertBorder.Visible = False
                TCPic.Visible = False

                Me.Controls.Add(XYBorder)
                XYBorder.Visible = True

                XYBorder.Left = 0
                XYBorder.Top = HeaderPic.Height
                XYPLOTPic.Visible = True
                Button1.Visible = False
                XYBorder.Width = VertBorder.Width
                XYBorder.Height = VertBorder.Height
                XYPLOTPic.Width = VertsecPic.Width
                XYPLOTPic.Height = VertsecPic.Height
                SetXYReference(mc, RESET)
                OverXYPLOT = True
                VertPlotGroup.Enabled = False
                HorzGroup.Enabled = True
                HorzGroup.BackColor = Color.DarkGray
                ArrangeTabPanel()
                arrangeProjectionForms()
                UpdateXYPlot()
            Case "BUTHV"
                StandardView(N, gk, RESET)
                With MyGraphs
                    .PlotDisplayType = PlotDisplay.Vertical_LandScape
                End With
                ResetArrays(True)
                ResetArrays(False)
                MyGraphs.Landscape = True
                Dim TL As New Size
                With TL
                    SETORIENTATION(.Width, .Height)
                End With

                ArrangePicBoxes(TL.Width, TL.Height, RESET)
                Panel1.Left = Width - Panel1.Width - 8
                XYBorder.Visible = False
                Button1.Visible = False
                VertBorder.Visible = True
                VertsecPic.Visible = True
                UpdateVertPlot()
                VertPlotGroup.Enabled = True
                HorzGroup.Enabled = False
                HorzGroup.BackColor = Color.LightGray
                ArrangeTabPanel()
                arrangeProjectionForms()
                Refresh()
            Case "BUTPV"
                StandardView(N, gk, RESET)
                With MyGraphs
                    .PlotDisplayType = PlotDisplay.Vertical_Portrait
                End With

                ResetArrays(True)
                ResetArrays(False)
                MyGraphs.Landscape = False
                CheckBox1.Checked = False

                XYBorder.Visible = False
                Button1.Visible = False
                VertBorder.Visible = True
                VertsecPic.Visible = True
                VertPlotGroup.Enabled = True
                HorzGroup.Enabled = False
                HorzGroup.BackColor = Color.LightGray
                ArrangeTabPanel()
                arrangeProjectionForms()
                UpdateVertPlot()
            ' BUTTC does not call StandardView, so gk still holds the earlier key until the tail
            ' stores "BUTTC". The next switch then sees LastView "BUTTC".
            Case "BUTTC"
                ' Traveling-cylinder data is computed only on the first visit here. The MD and
                ' switch-over fields recalculate it on their own.
                If TCHasBeenCalculated = False Then
                    DO_TCCALCULATIONS()
                    TCHasBeenCalculated = True
                End If
                With MyGraphs
                    .PlotDisplayType = PlotDisplay.Traveling_Cylinder
                End With
                Load_TC()
                MyGraphs.Landscape = False
                VertBorder.Controls.Clear()
                VertBorder.Visible = False
                XYPLOTPic.Visible = False
                XYBorder.Visible = False
                VertsecPic.Visible = False
                XYBorder.Visible = False
                Button1.Visible = False
                TCPic.Left = 0
                TCPic.Top = HeaderPic.Height
                TCPic.Width = HeaderPic.Width
                TCPic.Visible = True
                VertPlotGroup.Enabled = False
                HorzGroup.Enabled = False
                HorzGroup.BackColor = Color.LightGray

                Dim TL As New Size
                With TL
                    SETORIENTATION(.Width, .Height)
                End With

                ArrangePicBoxes(TL.Width, TL.Height, RESET)
                ' TCPic's height is matched to VertsecPic only after ArrangePicBoxes has sized it.
                TCPic.Height = VertsecPic.Height
                CheckBox1.Checked = False
                TC3DisON = True

                ArrangeTabPanel()

                ' Panel1 sits 3 pixels right of the plot-area width that SETORIENTATION left in
                ' TL.
                Panel1.Left = TL.Width + 3
                arrangeProjectionForms()
                SetTC3Dposition(MyGraphs.TC3dPos, TC3DPosition.TCpanel)
        End Select
        ' Shared tail: the picture boxes are arranged again for the final display type, even when
        ' a case already did so.
        Dim PlotArea As New Size
        SETORIENTATION(PlotArea.Width, PlotArea.Height)
        ArrangePicBoxes(PlotArea.Width, PlotArea.Height, RESET)

        ' TCGroup takes over the space of both VertPlotGroup and HorzGroup. Groups 200 and 150
        ' high give a 350-high TCGroup.
        If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
            MyGraphs.TC3dPos = GraphSettings.TC3DPosition.TCpanel
            TCGroup.Left = VertPlotGroup.Left
            TCGroup.Top = VertPlotGroup.Top
            TCGroup.Width = VertPlotGroup.Width
            TCGroup.Height = VertPlotGroup.Height + HorzGroup.Height
            VertPlotGroup.Visible = False
            HorzGroup.Visible = False
            HorzGroup.BackColor = Color.LightGray
            TCGroup.Visible = True
            pnlTC.BringToFront()
        Else
            VertPlotGroup.Visible = True
            HorzGroup.Visible = True
            HorzGroup.BackColor = Color.DarkGray
            TCGroup.Visible = False
        End If

        ' The navigation bar is shown for every layout except the traveling cylinder.
        blnShowNavonHV = (MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder)
        ResetNavigationBar(blnShowNavonHV)

        ' gk is updated only now, so each StandardView call above saw the key of the layout being
        ' left.
        gk = N
        SETBUTCOLOR(N)
        PBList(3).BringToFront()
        System.GC.Collect()
        HeaderPic.Refresh()
    End Sub

    ''' <summary>
    ''' Handles ButTC.Click. A click arriving while StartForm is already set is ignored. The layout
    ''' key is the sender's name in upper case, and RESET True restores the default offsets unless
    ''' the previous layout was the traveling cylinder.
    ''' </summary>
    Private Sub butPVH_Click(sender As System.Object, e As System.EventArgs) Handles ButTC.Click

        If StartForm Then Exit Sub
        TC3DDisplayFlag = False
        Counts.Width = 0
        Counts.Height = 0
        ' StartForm stays set until the 3D view has been reset, so the Validated handlers ignore
        ' field changes made during the switch.
        StartForm = True
        PassArraystoList()

        DisplayPlotType(sender.name.ToString.ToUpper, True)

        ActivateRenderTV()
        PrepareXSurveyEvery()
        EnableCHeckboxes()
        ActivatePBControls()
        RESET3DView()
        StartForm = False
    End Sub

    Private Sub VertPlotGroup_EnabledChanged(sender As Object, e As System.EventArgs)
        ' Disabled groups turn light grey. Enabled ones get a grey whose alpha is 1 of 255.
        If Not sender.enabled Then  'test for entry current state
            sender.backcolor = Color.LightGray
        Else
            sender.backcolor = Color.FromArgb(1, 170, 170, 170)
        End If
    End Sub

    Private Sub HorzGroup_EnabledChanged(sender As Object, e As System.EventArgs)
        If Not sender.enabled Then  'test for entry current state
            sender.backcolor = Color.LightGray
        Else
            ' Same pattern as VertPlotGroup, with 135 instead of 170 for each colour channel.
            sender.backcolor = Color.FromArgb(1, 135, 135, 135)
        End If
    End Sub

    ''' <summary>
    ''' The same numeric-only keystroke filter is used by Max TVD and the three 3D range fields.
    ''' </summary>
    Private Sub MaxTVD_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MaxTVD.KeyPress, txtToMD.KeyPress, txtfromMD.KeyPress, txtMagtoHS.KeyPress
        numkeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Skipped while StartForm is set. The new maximum TVD goes into MyGraphs, both array variants
    ''' are rebuilt, and the plots are redrawn before PassArraystoList copies the arrays into the
    ''' list.
    ''' </summary>
    Private Sub MaxTVD_Validated(sender As Object, e As System.EventArgs)
        If StartForm Then Exit Sub
        MyGraphs.MaxTVD = sender.Text
        ResetArrays(True)
        ResetArrays(False)
        ResetVerticalPlot()
        UpdateXYPlot()
        PassArraystoList()
    End Sub

    Private Sub TXTVSP_GotFocus(sender As Object, e As System.EventArgs)
        ' The current value, formatted to two decimals, is kept in Tag so LostFocus can tell
        ' whether it changed and restore it after bad input.
        sender.tag = Format(CSng(sender.Text), "0.00")
    End Sub

    Private Sub TXTVSP_LostFocus(sender As Object, e As System.EventArgs)
        Try
            ForceUsingGraphical = True
            ' Numeric input is clamped to 0–360 and shown with two decimals: 400 becomes "360.00"
            ' and -5 becomes "0.00".
            If IsNumeric(sender.text) Then
                Dim VSP As Single = sender.text
                If VSP > 360 Then VSP = 360
                If VSP < 0 Then VSP = 0
                TXTVSP.Text = Format(VSP, "0.00")
                CurProject.VSPAngle = TXTVSP.Text
            Else
                ' Non-numeric input reverts to the value saved on focus.
                TXTVSP.Text = TXTVSP.Tag

            End If

            ' The comparison is of formatted strings, so typing 45 over 45.00 counts as no change
            ' and nothing is recalculated.
            If TXTVSP.Tag <> TXTVSP.Text Then
                With LT_Viewer.frm3D
                    .ProcessVSPAngleChanged(TXTVSP.Text)
                    Form3D.updVSPAngle.Value = Val(TXTVSP.Text)
                    ' XTARGETS is walked from 1 to Count. Targets whose data row is detached or
                    ' deleted are skipped before CalculateVS is called.
                    For I As Integer = 1 To .XTARGETS.Count
                        If (.XTARGETS(I).TargetInfo.RowState = DataRowState.Detached) OrElse (.XTARGETS(I).TargetInfo.RowState = DataRowState.Deleted) Then Continue For


                        .XTARGETS(I).CalculateVS()
                    Next

                    UpdateVertPlot()
                End With
            End If
        Catch ex As Exception
            ' Any failure during the update is logged, and the field keeps whatever text it holds
            ' by then.
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub TXTVSP_Validated(sender As Object, e As System.EventArgs)
        If StartForm Then Exit Sub
        ' Val reads the leading number of the text and gives 0 if there is none. Comments are
        ' reset for all scopes before both plots are redrawn; unlike MaxTVD_Validated, this
        ' handler copies the list back into the arrays.
        MyGraphs.VSP = Val(sender.text)
        CurProject.VSPAngle = MyGraphs.VSP
        ResetCommentArrays(CommScope.All)
        UpdateVertPlot()
        UpdateXYPlot()
        PassListToArray()
    End Sub

    Private Sub txtfromMD_Validated(sender As Object, e As System.EventArgs) Handles txtToMD.Validated, txtfromMD.Validated, txtMagtoHS.Validated
        ' The sender's name routes the value to TCStartMD, TCEndMD or TCSwitchOverInc. The
        ' traveling-cylinder data is then recalculated on every edit, regardless of
        ' TCHasBeenCalculated, and redrawn.
        Select Case sender.name
            Case "txtfromMD"
                MyGraphs.TCStartMD = sender.text
            Case "txtToMD"
                MyGraphs.TCEndMD = sender.text
            Case "txtMagtoHS"
                MyGraphs.TCSwitchOverInc = sender.text
        End Select
        DO_TCCALCULATIONS()
        UpdateTCPlot()
        ActivateRenderTV()
    End Sub
End Class
