' Handlers in this part of the form take user settings for the ISCWSA sigma, for which 3D
' ellipsoids, ellipses and planes are shown, and for the 2D chart grids and axis titles. Each
' handler stores the value in a shared field and saves it with SaveSetting under strAppName, in
' the "3DSpace" or "Chart2D" section. It then applies the value to the scene objects or to both
' TeeChart charts, and 3D changes end by asking for a redraw. Set2DChartsRibbonToolBar works the
' other way: it copies the stored fields back into the ribbon controls. The checkbox and text
' handlers return early while blnForm3DLoading is set, but the radio handlers do not, so loading
' the ribbon also re-saves and re-applies the grid settings.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms.DataVisualization.Charting

Imports Ab3d.DirectX
Imports Ab3d.Models
Imports Ab3d.Visuals
Imports Ab3d.Utilities
Imports Ab3d
Imports Ab3d.DXEngine
Imports Ab3d.DirectX.Controls

Imports System.Windows.Media.Media3D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Ab3d.FileConverters
Imports Ab3d.DirectX.Materials
Imports Gnostice.Documents
Imports System.Math
Imports Newtonsoft.Json
Imports System.Resources

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Private Sub rbISCWSASigma_LostFocus(sender As Object, e As EventArgs) Handles rbISCWSASigma.LostFocus
        Try
            ' Text that is not numeric falls back to the standard value of 2 before anything else
            ' is checked.
            If Not IsNumeric(rbISCWSASigma.Text) Then rbISCWSASigma.Text = 2

            Dim strPrompt As String
            Dim vbResult As DialogResult = DialogResult.None
            strPrompt = "The common standard ISCWSA sigma is 2.00, are you sure you want to change this sigma value?"
            ' Format returns a string, which Option Strict Off converts back to Single, so the
            ' value is rounded to two decimals: "2.004" becomes 2 and raises no prompt, while
            ' "2.5" prompts.
            Dim sngSigma As Single = Format(CSng(sender.text), "0.00")
            If sngSigma <> 2 Then
                vbResult = MessageBox.Show(strPrompt, "Change ISCWSA Sigma", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If vbResult = Windows.Forms.DialogResult.Yes Then
                    sender.text = sngSigma
                Else
                    ' Answering No, which is the default button, puts the standard sigma back.
                    sender.text = 2
                End If
            End If

            ' Val reads the text as a number, and only values from 1 to 4 inclusive pass without a
            ' message.
            If val(sender.text) >= 1 And val(sender.text) <= 4 Then

            Else
                MessageBox.Show("Sigma value must be between 1 and 4.", "ISCWSA Sigma Value", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The text is compared to numbers by late binding, so an entry of 5 is clamped to
                ' 4 and 0.5 is clamped to 1.
                If sender.text < 1 Then sender.text = 1
                If sender.text > 4 Then sender.text = 4
            End If

            ' The stored text is always two decimals, so an entry of 3 is shown and saved as
            ' "3.00".
            sender.text = Format(CSng(sender.text), "0.00")
            ISCWSASigma = sender.text

            SaveSetting(strAppName, "Chart2D", "ISCWSASigma", ISCWSASigma)
            ' Both sigma fields must hold the new value before RecalculateISCWSA runs, or the
            ' recalculation would use the old sigma.
            Sigma1D = ISCWSASigma : Sigma2D = ISCWSASigma
            RecalculateISCWSA()

            ' Sets the redraw request flag directly, where the other handlers call
            ' ActivateRenderTV.
            blnActivateRenderTV = True
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub chkShowNEEllipsoid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowNE.CheckedChanged
        ' Skipped during form load, so that putting saved values into the checkbox neither saves
        ' them again nor redraws.
        If blnForm3DLoading Then Exit Sub
        blnShowEllipsoidNE = sender.checked
        SaveSetting(strAppName, "3DSpace", "blnShowEllipsoidNE", blnShowEllipsoidNE)
        ' The ellipsoid may not exist yet; the saved flag still records the choice when it
        ' doesn't.
        If EllipsoidNE(0) IsNot Nothing Then EllipsoidNE(0).Enable(blnShowEllipsoidNE)
        ActivateRenderTV()
    End Sub

    Private Sub chkShowHLEllipsoid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowHL.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        blnShowEllipsoidHL = sender.checked
        SaveSetting(strAppName, "3DSpace", "blnShowEllipsoidHL", blnShowEllipsoidHL)
        If EllipsoidHL(0) IsNot Nothing Then EllipsoidHL(0).Enable(blnShowEllipsoidHL)
        ActivateRenderTV()
    End Sub

    Private Sub chkLDEllipses_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLDEllipses.CheckedChanged
        If blnForm3DLoading Then Exit Sub

        ' LD ellipses need proximity data, so turning them on also checks the proximity box, which
        ' raises that checkbox's own CheckedChanged handler.
        If chkLDEllipses.Checked AndAlso Not chkCalculateProximity.Checked Then chkCalculateProximity.Checked = True

        ShowLDEllipses = sender.checked
        SaveSetting(strAppName, "3DSpace", "ShowLDEllipses", ShowLDEllipses)
        ' All three sight-plane ellipsoid slots are toggled together, and each one is checked for
        ' Nothing on its own.
        If EllipsoidSP(0) IsNot Nothing Then EllipsoidSP(0).Enable(ShowLDEllipses)
        If EllipsoidSP(1) IsNot Nothing Then EllipsoidSP(1).Enable(ShowLDEllipses)
        If EllipsoidSP(2) IsNot Nothing Then EllipsoidSP(2).Enable(ShowLDEllipses)

        ' Sight plane and composite curve options stay enabled while either LD ellipses or pedal
        ' curves are shown. The pedal-curve handler uses the same expression, so the order of
        ' toggling does not matter.
        chkShowSightPlane.Enabled = ShowLDEllipses OrElse ShowPedalCurves
        chkShowEllipsoidCompCurve.Enabled = ShowLDEllipses OrElse ShowPedalCurves

        ' Raised before the redraw request so that the proximity data is refreshed with the new
        ' display choice.
        blnForceUpdateProximity = True
        ActivateRenderTV()
    End Sub

    Private Sub chkWithPedalCurves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWithPedalCurves.CheckedChanged
        If blnForm3DLoading Then Exit Sub

        ' Same rule as for LD ellipses: pedal curves need the proximity calculation switched on.
        If chkWithPedalCurves.Checked AndAlso Not chkCalculateProximity.Checked Then chkCalculateProximity.Checked = True

        ShowPedalCurves = sender.checked
        SaveSetting(strAppName, "3DSpace", "ShowPedalCurves", ShowPedalCurves)
        If EllipsePD(0) IsNot Nothing Then EllipsePD(0).Enable(ShowPedalCurves)
        If EllipsePD(1) IsNot Nothing Then EllipsePD(1).Enable(ShowPedalCurves)

        chkShowSightPlane.Enabled = ShowLDEllipses OrElse ShowPedalCurves
        chkShowEllipsoidCompCurve.Enabled = ShowLDEllipses OrElse ShowPedalCurves

        blnForceUpdateProximity = True
        ActivateRenderTV()
    End Sub

    Private Sub chkShowSightPlane_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowSightPlane.CheckedChanged
        If blnForm3DLoading Then Exit Sub

        ShowSightPlane = sender.Checked
        SaveSetting(strAppName, "3DSpace", "ShowSightPlane", ShowSightPlane)
        ' SPPlane is created elsewhere and may still be Nothing, in which case only the saved flag
        ' changes.
        If SPPlane IsNot Nothing Then SPPlane.Enable(ShowSightPlane)
        ActivateRenderTV()
    End Sub

    Private Sub chkShow3DAxes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShow3DAxes.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        ' No scene object is toggled here; the flag is only stored and a redraw is requested.
        Show3DAxes = sender.checked
        SaveSetting(strAppName, "3DSpace", "Show3DAxes", Show3DAxes)
        ActivateRenderTV()
    End Sub

    Private Sub chkShowEllipsoid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowEllipsoid.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        blnShowEllipsoid3D = sender.checked
        SaveSetting(strAppName, "3DSpace", "ShowEllipsoid3D", blnShowEllipsoid3D)
        ' Slot 0 of Ellipsoid3D holds the ellipsoid itself, and slot 1 holds the composite curve
        ' toggled below.
        If Ellipsoid3D(0) IsNot Nothing Then Ellipsoid3D(0).Enable(blnShowEllipsoid3D)

        ' The 3D axes option is enabled only while the ellipsoid is shown.
        chkShow3DAxes.Enabled = chkShowEllipsoid.checked
        ActivateRenderTV()
    End Sub

    Private Sub chkShowEllipsoidCompCurve_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowEllipsoidCompCurve.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        ShowEllipsoidCompCurve = sender.checked
        SaveSetting(strAppName, "3DSpace", "ShowEllipsoidCompCurve", ShowEllipsoidCompCurve)
        If Ellipsoid3D(1) IsNot Nothing Then Ellipsoid3D(1).Enable(ShowEllipsoidCompCurve)
        ActivateRenderTV()
    End Sub

    Public Sub Set2DChartsRibbonToolBar()
        Try
            ' Each stored index selects one radio button; an index outside the listed cases leaves
            ' the radios as they are.
            Select Case indexChartGrid
                Case 0 : radGrid_No.Checked = True
                Case 1 : radGrid_Major.Checked = True
                Case 2 : radGrid_Major_minor.Checked = True
            End Select
            Select Case indexMajorLineType
                Case 0 : radMajor_Solid.Checked = True
                Case 1 : radMajor_Dash.Checked = True
                ' Line types 2 and 3 both show as the Dot button, so reloading type 3 checks Dot,
                ' whose Tag then replaces the stored index.
                Case 2, 3 : radMajor_Dot.Checked = True
            End Select
            Select Case indexMinorLineType
                Case 0 : radMinor_Solid.Checked = True
                Case 1 : radMinor_Dash.Checked = True
                Case 2, 3 : radMinor_Dot.Checked = True
            End Select
            ' A NumericUpDown throws if the value is outside its range; the exception is caught
            ' below, and the assignments after it are skipped.
            updMajorThickness.Value = MajorThickness : updMinorThickness.Value = MinorThickness
            ' Colors are stored as ARGB integers and shown as button backgrounds.
            btnMajorColor.BackColor = System.Drawing.Color.FromArgb(MajorColor) : btnMinorColor.BackColor = System.Drawing.Color.FromArgb(MinorColor)
            ' Solid and gradient are mutually exclusive, so exactly one of the two radios is
            ' checked.
            radSolid.Checked = IIf(blnSolid, True, False) : radGradient.Checked = IIf(blnSolid, False, True)
            btnSolidColor.BackColor = System.Drawing.Color.FromArgb(SolidColor)
            btnGraColor1.BackColor = System.Drawing.Color.FromArgb(GraColor1)
            btnGraColor2.BackColor = System.Drawing.Color.FromArgb(GraColor2)
            btnGraColor3.BackColor = System.Drawing.Color.FromArgb(GraColor3)
            chkUseMiddle.Checked = blnUseMiddle
            updAngle.Value = sngGradientAngle
            updAlpha.Value = sngGradientAlpha
            chkTransparent.Checked = blnTransparent

            ' The text handlers skip these assignments while blnForm3DLoading is set, so the
            ' stored titles are not saved again.
            txtVerPlotY.Text = strVerY
            txtVerPlotX.Text = strVerX
            txtPlanViewY.Text = strPlanY
            txtPlanViewX.Text = strPlanX
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Set2DChartsRibbonToolBar")
        End Try
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles txtVerPlotX.TextChanged, txtVerPlotY.TextChanged, txtPlanViewX.TextChanged, txtPlanViewY.TextChanged
        If blnForm3DLoading Then Exit Sub
        Try
            Dim txttext As String = CStr(sender.text)
            ' The control's Tag, in lowercase, chooses which axis title field is updated; an
            ' unknown tag saves nothing but still refreshes the titles, and a missing Tag throws
            ' and is logged.
            Dim axis_type As String = sender.tag.ToString().ToLower()
            Select Case axis_type
                Case "very"
                    strVerY = txttext
                    SaveSetting(strAppName, "Chart2D", "strVerY", strVerY)
                Case "verx"
                    strVerX = txttext
                    SaveSetting(strAppName, "Chart2D", "strVerX", strVerX)
                Case "plany"
                    strPlanY = txttext
                    SaveSetting(strAppName, "Chart2D", "strPlanY", strPlanY)
                Case "planx"
                    strPlanX = txttext
                    SaveSetting(strAppName, "Chart2D", "strPlanX", strPlanX)
            End Select
            SetAxisTitleText()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub radGrid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radGrid_Major_minor.CheckedChanged, radGrid_Major.CheckedChanged, radGrid_No.CheckedChanged
        Try
            ' CheckedChanged fires for the button losing the check as well as the one gaining it;
            ' only the newly checked button continues.
            If sender.checked = False Then Exit Sub
            ' The Tag holds the grid index: 0 for no grid, 1 for major lines only, 2 for major and
            ' minor lines.
            indexChartGrid = sender.tag
            SaveSetting(strAppName, "Chart2D", "indexChartGrid", indexChartGrid)

            Select Case indexChartGrid
                Case 0, 2
                    ' The one flag drives both major and minor grids: index 0 hides both, and
                    ' index 2 shows both.
                    Dim blnShowMinorLine As Boolean = IIf(indexChartGrid = 0, False, True)
                    CType((TChartVSP.Axes.Left.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = blnShowMinorLine
                    CType((TChartVSP.Axes.Bottom.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = blnShowMinorLine
                    TChartVSP.Axes.Left.MinorGrid.Visible = blnShowMinorLine
                    TChartVSP.Axes.Bottom.MinorGrid.Visible = blnShowMinorLine

                    ' The top-view chart receives the same settings, so both charts stay in step.
                    CType((TChartTopView.Axes.Left.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = blnShowMinorLine
                    CType((TChartTopView.Axes.Bottom.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = blnShowMinorLine
                    TChartTopView.Axes.Left.MinorGrid.Visible = blnShowMinorLine
                    TChartTopView.Axes.Bottom.MinorGrid.Visible = blnShowMinorLine
                ' Major lines only: the major grid is shown and the minor grid is hidden on both
                ' charts.
                Case 1
                    CType((TChartVSP.Axes.Left.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = True
                    CType((TChartVSP.Axes.Bottom.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = True
                    TChartVSP.Axes.Left.MinorGrid.Visible = False
                    TChartVSP.Axes.Bottom.MinorGrid.Visible = False

                    CType((TChartTopView.Axes.Left.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = True
                    CType((TChartTopView.Axes.Bottom.Grid), Steema.TeeChart.Drawing.ChartPen).Visible = True
                    TChartTopView.Axes.Left.MinorGrid.Visible = False
                    TChartTopView.Axes.Bottom.MinorGrid.Visible = False
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub radMajor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radMajor_Dot.CheckedChanged, radMajor_Dash.CheckedChanged, radMajor_Solid.CheckedChanged
        Try
            If sender.Checked = False Then Exit Sub
            ' The Tag serves as both the saved index and the grid pen Style, which converts it to
            ' that style's enumeration value.
            indexMajorLineType = sender.tag
            SaveSetting(strAppName, "Chart2D", "indexMajorLineType", indexMajorLineType)
            ' Applies the same style to the left and bottom axes of both charts.
            TChartVSP.Axes.Left.Grid.Style = sender.tag
            TChartVSP.Axes.Bottom.Grid.Style = sender.tag
            TChartTopView.Axes.Left.Grid.Style = sender.tag
            TChartTopView.Axes.Bottom.Grid.Style = sender.tag
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub radMinor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radMinor_Dot.CheckedChanged, radMinor_Dash.CheckedChanged, radMinor_Solid.CheckedChanged
        Try
            If sender.Checked = False Then Exit Sub
            ' Minor grid lines follow the same scheme as the major lines, but they set the
            ' MinorGrid pens.
            indexMinorLineType = sender.tag
            SaveSetting(strAppName, "Chart2D", "indexMinorLineType", indexMinorLineType)
            TChartVSP.Axes.Left.MinorGrid.Style = sender.tag
            TChartVSP.Axes.Bottom.MinorGrid.Style = sender.tag
            TChartTopView.Axes.Left.MinorGrid.Style = sender.tag
            TChartTopView.Axes.Bottom.MinorGrid.Style = sender.tag
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

End Class
