' Event handlers that let the user restyle two TeeChart charts, TChartVSP and TChartTopView: grid
' line width and color, the back wall's solid or gradient fill and transparency, and the fonts for
' 2D axis titles and for 3D axis, info and target text. Each handler reads the sending control's
' Tag string to pick a case, stores the choice in a form-level field, and then applies it to both
' charts or hands it to one of the font setters. Colors are kept as ARGB integers and converted
' with Color.FromArgb and ToArgb. Every color button goes through GetNewColor. Errors are passed
' to LogException rather than raised to the caller.
Imports Steema.TeeChart
Imports Steema.TeeChart.Drawing

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Single dialog reused by GetNewColor for every color button; its Color is reset from the
    ''' caller's current value before each show, so nothing carries over between buttons.
    ''' </summary>
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog

    ''' <summary>
    ''' Shared by the major and minor thickness up-down controls; the Tag "major" or "minor" selects
    ''' which grid lines change, and any other Tag does nothing. Members are reached through the
    ''' untyped sender by late binding.
    ''' </summary>
    Private Sub updMajorThickness_ValueChanged(sender As Object, e As EventArgs) Handles updMinorThickness.ValueChanged, updMajorThickness.ValueChanged
        ' Ignored while the form is loading, so that setting the controls' initial values does not
        ' re-save settings or restyle the charts.
        If blnForm3DLoading Then Return
        Try
            Select Case sender.tag
                Case "major"
                    'Major
                    Me.TChartVSP.Axes.Left.Grid.Width = CInt(sender.value)
                    Me.TChartVSP.Axes.Bottom.Grid.Width = CInt(sender.value)
                    Me.TChartTopView.Axes.Left.Grid.Width = CInt(sender.value)
                    Me.TChartTopView.Axes.Bottom.Grid.Width = CInt(sender.value)
                    ' The field and the saved setting keep the raw control value, while the major
                    ' grid widths above get it rounded by CInt (banker's rounding, so 2.5 becomes
                    ' 2).
                    MajorThickness = sender.value
                    SaveSetting(strAppName, "Chart2D", "MajorThickness", MajorThickness)
                Case "minor"
                    'MinorThickness
                    TChartVSP.Axes.Left.MinorGrid.Width = sender.value
                    TChartVSP.Axes.Bottom.MinorGrid.Width = sender.value
                    TChartTopView.Axes.Left.MinorGrid.Width = sender.value
                    TChartTopView.Axes.Bottom.MinorGrid.Width = sender.value
                    MinorThickness = sender.value
                    SaveSetting(strAppName, "Chart2D", "MinorThickness", MinorThickness)
            End Select

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and fills outColor only when the user clicks OK; on Cancel it returns False and
    ''' leaves outColor as it was. Pass Nothing as sender to skip painting a button.
    ''' </summary>
    Public Function GetNewColor(ByRef sender As Object, currentColor As System.Drawing.Color, ByRef outColor As Color) As Boolean
        ColorDialog1.Color = currentColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            outColor = ColorDialog1.Color
            ' Late-bound: sender must have a BackColor property, or the exception reaches the
            ' caller's Try block.
            If Not sender Is Nothing Then sender.backcolor = outColor
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Grid color buttons. The Tag picks major or minor. A cancelled dialog exits before anything
    ''' is stored, saved or applied.
    ''' </summary>
    Private Sub rbMajorColor_Click(sender As Object, e As EventArgs) Handles btnMinorColor.Click, btnMajorColor.Click
        If blnForm3DLoading Then Return
        Try
            Dim MyColor As New System.Drawing.Color
            Select Case sender.tag
                Case "major"
                    'Major Grid
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(MajorColor), MyColor) = False Then Exit Sub
                    ' The color is kept as an ARGB integer so that SaveSetting can store it and
                    ' FromArgb can restore it.
                    MajorColor = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "MajorColor", MajorColor)
                    Me.TChartVSP.Axes.Left.Grid.Color = MyColor
                    Me.TChartVSP.Axes.Bottom.Grid.Color = MyColor
                    Me.TChartTopView.Axes.Left.Grid.Color = MyColor
                    Me.TChartTopView.Axes.Bottom.Grid.Color = MyColor
                Case "minor"
                    'MinorGrid
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(MinorColor), MyColor) = False Then Exit Sub
                    MinorColor = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "MinorColor", MinorColor)
                    TChartVSP.Axes.Left.MinorGrid.Color = MyColor
                    TChartVSP.Axes.Bottom.MinorGrid.Color = MyColor
                    TChartTopView.Axes.Left.MinorGrid.Color = MyColor
                    TChartTopView.Axes.Bottom.MinorGrid.Color = MyColor
            End Select

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for four font-name lists. The Tag decides which text group gets the selected
    ''' name in sender.Text.
    ''' </summary>
    Private Sub rbFontName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles btnTargetFont.SelectedIndexChanged, btnInfoFont.SelectedIndexChanged, btn3DAxisFont.SelectedIndexChanged, rbFontName.SelectedIndexChanged
        If blnForm3DLoading Then Return
        Try
            Dim fontname As String = sender.Text
            Select Case sender.tag
                Case "2daxesfontname"
                    '2d ChartAXES
                    strAxisTitleFontName = fontname
                    SetAxisTitleFont(strAxisTitleFontName, sngAxisTitleFontSize, intAxisTitleFontColor)

                Case "3daxesfontname"
                    '3d ChartAXES
                    Dim oldFontname As String = str3DAxisFontName
                    str3DAxisFontName = fontname
                    Set3DAxesFont(oldFontname, sng3DFontSize, int3DAxisFontColor)

                Case "3dinfofontname"
                    '3d Info
                    StrInfoFontName = fontname
                    Set3DInfoFont()
                Case "3dtargetfontname"
                    '3d Target
                    StrTargetFontName = fontname
                    Set3DTargetFont()
            End Select

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub updFontSize_ValueChanged(sender As Object, e As EventArgs) Handles updownTargetSize.ValueChanged, updownInfoSize.ValueChanged, up3DFontSize.ValueChanged, updFontSize.ValueChanged
        If blnForm3DLoading Then Return
        Try
            ' The up-down value is converted to Single once and used for whichever font group the
            ' Tag names.
            Dim fontsize As Single = CSng(sender.value)
            Select Case sender.tag
                Case "2daxesfontsize"
                    '2d ChartAXES
                    sngAxisTitleFontSize = fontsize
                    SetAxisTitleFont(strAxisTitleFontName, sngAxisTitleFontSize, intAxisTitleFontColor)

                Case "3daxesfontsize"
                    '3d ChartAXES
                    Dim oldsize = sng3DFontSize
                    sng3DFontSize = fontsize
                    Set3DAxesFont(str3DAxisFontName, oldsize, int3DAxisFontColor)

                Case "3dinfofontsize"
                    '3d Info
                    sngInfoFontSize = fontsize
                    Set3DInfoFont()

                Case "3dtargetfontsize"
                    '3d Target
                    sngTargetFontSize = fontsize
                    Set3DTargetFont()

            End Select

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fills FontDialog1 from the caller's values. Only on OK does it write the chosen name, size
    ''' and color back through the ByRef parameters and apply them for the group named by tag. For
    ''' the info and target groups, the setters read form fields, so the change shows only if the
    ''' caller passed those fields ByRef. On Cancel the arguments are left unchanged.
    ''' </summary>
    Public Sub ShowFontDialog(tag As String, ByRef fontname As String, ByRef fontsize As Single, ByRef fontcolor As Integer, minsize As Integer, maxsize As Integer)
        Dim oldfontname = fontname
        Dim oldfontsize = fontsize
        Dim oldfontcolor = fontcolor
        Try
            With FontDialog1
                ' fontsize must be positive, or the Font constructor throws. The exception is
                ' caught below, so the dialog is never shown.
                .Font = New System.Drawing.Font(fontname, fontsize)
                .Color = Color.FromArgb(fontcolor)
                ' MinSize and MaxSize limit the sizes the user can pick in the dialog.
                .MinSize = minsize
                .MaxSize = maxsize
                .FontMustExist = True
                .ShowEffects = True
                .ShowColor = True
            End With
            If FontDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                fontname = FontDialog1.Font.Name
                ' The size is rounded to whole points with banker's rounding, so 10.5 becomes 10
                ' and 11.5 becomes 12.
                fontsize = CInt(FontDialog1.Font.SizeInPoints)
                fontcolor = FontDialog1.Color.ToArgb

                Select Case tag
                    Case "grp2daxesfont"
                        '2d ChartAXES
                        SetAxisTitleFont(fontname, fontsize, fontcolor)

                    Case "grp3daxesfont"
                        '3d ChartAXES
                        Set3DAxesFont(oldfontname, oldfontsize, oldfontcolor)

                    Case "grp3dinfofont"
                        '3d Info
                        Set3DInfoFont()

                    Case "grp3dtargetfont"
                        '3d Target
                        Set3DTargetFont()

                End Select
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Font color buttons. The Tag names the text group. Each case stops without changes if the
    ''' dialog is cancelled.
    ''' </summary>
    Private Sub btn2DAxesColor_Click(sender As Object, e As EventArgs) Handles btn3Dtargetcolor.Click, btnTextColor.Click, btnInfoColor.Click, btn3DFontColor.Click, btn2DAxesColor.Click
        If blnForm3DLoading Then Return
        Try
            Dim MyColor As New System.Drawing.Color
            Select Case sender.tag
                Case "2daxesfontcolor"
                    '2d ChartAXES
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(intAxisTitleFontColor), MyColor) = False Then Exit Sub
                    intAxisTitleFontColor = MyColor.ToArgb
                    SetAxisTitleFont(strAxisTitleFontName, sngAxisTitleFontSize, intAxisTitleFontColor)

                Case "3daxesfontcolor"
                    '3d ChartAXES
                    Dim oldcolor = int3DAxisFontColor
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(int3DAxisFontColor), MyColor) = False Then Exit Sub
                    int3DAxisFontColor = MyColor.ToArgb
                    Set3DAxesFont(str3DAxisFontName, sng3DFontSize, oldcolor)

                Case "3dinfofontcolor"
                    '3d Info
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(intInfoFontColor), MyColor) = False Then Exit Sub
                    intInfoFontColor = MyColor.ToArgb
                    Set3DInfoFont()

                ' Unlike the other font colors, the shadow color is saved directly under
                ' "Chart2D", painted onto btnTextColor, and followed by ActivateRenderTV.
                Case "3dinfoshadowcolor"
                    '3d Info
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(TextColor3D), MyColor) = False Then Exit Sub
                    btnTextColor.BackColor = MyColor
                    TextColor3D = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "TextColor3D", TextColor3D)

                    ActivateRenderTV()
                Case "3dtargetfontcolor"
                    '3d Target
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(intTargetFontColor), MyColor) = False Then Exit Sub
                    intTargetFontColor = MyColor.ToArgb
                    Set3DTargetFont()

            End Select

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both radio buttons when the selection moves. The handler has no
    ''' loading guard, so it also runs during form load.
    ''' </summary>
    Private Sub radBackground_CheckedChanged(sender As Object, e As EventArgs) Handles radGradient.CheckedChanged, radSolid.CheckedChanged
        Try
            ' The button being unchecked exits here, so the work runs once, for the newly checked
            ' button.
            If sender.checked = False Then Exit Sub

            ' Any Tag other than "solid" counts as gradient.
            blnSolid = IIf(sender.tag = "solid", True, False)
            SaveSetting(strAppName, "Chart2D", "blnSolid", blnSolid)
            ' The gradient is shown only when the solid fill is not chosen. The solid color is the
            ' wall color set in btnSolidColor_Click.
            Me.TChartVSP.Walls.Back.Gradient.Visible = Not blnSolid
            Me.TChartTopView.Walls.Back.Gradient.Visible = Not blnSolid

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Back wall colors. "solidcolor" sets the wall color, and "gracolor1", "gracolor2" and
    ''' "gracolor3" set the gradient's start, middle and end colors on both charts.
    ''' </summary>
    Private Sub btnSolidColor_Click(sender As Object, e As EventArgs) Handles btnGraColor3.Click, btnGraColor2.Click, btnGraColor1.Click, btnSolidColor.Click
        If blnForm3DLoading Then Return
        Try
            Dim MyColor As New System.Drawing.Color
            Select Case sender.tag
                Case "solidcolor"
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(SolidColor), MyColor) = False Then Exit Sub
                    SolidColor = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "SolidColor", SolidColor)
                    Me.TChartVSP.Walls.Back.Color = MyColor
                    Me.TChartTopView.Walls.Back.Color = MyColor

                Case "gracolor1"
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(GraColor1), MyColor) = False Then Exit Sub
                    GraColor1 = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "GraColor1", GraColor1)
                    Me.TChartVSP.Walls.Back.Gradient.StartColor = MyColor
                    Me.TChartTopView.Walls.Back.Gradient.StartColor = MyColor

                Case "gracolor2"
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(GraColor2), MyColor) = False Then Exit Sub
                    GraColor2 = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "GraColor2", GraColor2)
                    ' The middle color affects the gradient only while UseMiddle is on, which
                    ' chkUseMiddle_CheckedChanged controls.
                    Me.TChartVSP.Walls.Back.Gradient.MiddleColor = MyColor
                    Me.TChartTopView.Walls.Back.Gradient.MiddleColor = MyColor

                Case "gracolor3"
                    If GetNewColor(sender, System.Drawing.Color.FromArgb(GraColor3), MyColor) = False Then Exit Sub
                    GraColor3 = MyColor.ToArgb
                    SaveSetting(strAppName, "Chart2D", "GraColor3", GraColor3)
                    Me.TChartVSP.Walls.Back.Gradient.EndColor = MyColor
                    Me.TChartTopView.Walls.Back.Gradient.EndColor = MyColor

            End Select

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles whether the gradient passes through the middle color, and saves the choice.
    ''' </summary>
    Private Sub chkUseMiddle_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseMiddle.CheckedChanged
        If blnForm3DLoading Then Return
        Try
            blnUseMiddle = sender.checked
            SaveSetting(strAppName, "Chart2D", "blnUseMiddle", blnUseMiddle)
            Me.TChartVSP.Walls.Back.Gradient.UseMiddle = sender.checked
            Me.TChartTopView.Walls.Back.Gradient.UseMiddle = sender.checked

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Tag "angle" or "alpha" picks whether the gradient angle or its transparency is updated
    ''' on both charts.
    ''' </summary>
    Private Sub updAngle_ValueChanged(sender As Object, e As EventArgs) Handles updAngle.ValueChanged, updAlpha.ValueChanged
        If blnForm3DLoading Then Return
        Try

            Select Case sender.tag
                Case "angle"
                    'Angle
                    sngGradientAngle = IIf(sender.value <= 0, 1, sender.value)
                    sngGradientAngle = 90
                    SaveSetting(strAppName, "Chart2D", "sngGradientAngle", sngGradientAngle)
                    Me.TChartVSP.Walls.Back.Gradient.Angle = sngGradientAngle
                    Me.TChartTopView.Walls.Back.Gradient.Angle = sngGradientAngle


                Case "alpha"
                    'Transparency
                    sngGradientAlpha = CSng(sender.value)
                    sngGradientAlpha = 50
                    SaveSetting(strAppName, "Chart2D", "sngGradientAlpha", sngGradientAlpha)
                    Me.TChartVSP.Walls.Back.Gradient.Transparency = sngGradientAlpha
                    Me.TChartTopView.Walls.Back.Gradient.Transparency = sngGradientAlpha

            End Select

        Catch ex As Exception
            LogException(ex)
            ' Only this handler also shows the message and stack trace when DebugMode is set.
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the checkbox state and makes the back wall of both charts transparent, or opaque
    ''' again, to match it.
    ''' </summary>
    Private Sub chkTransparent_CheckedChanged(sender As Object, e As EventArgs) Handles chkTransparent.CheckedChanged
        If blnForm3DLoading Then Return
        Try

            blnTransparent = sender.checked
            SaveSetting(strAppName, "Chart2D", "blnTransparent", blnTransparent)
            Me.TChartVSP.Walls.Back.Transparent = blnTransparent
            Me.TChartTopView.Walls.Back.Transparent = blnTransparent

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

End Class
