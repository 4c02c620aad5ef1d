' Reads the user's saved chart and 3D-scene display preferences with GetSetting under strAppName
' and applies the 2D ones to both TeeChart controls, TChartVSP and TChartTopView, so the two
' charts always get the same grid, wall and zoom settings. The 3D, font, colour and uncertainty
' preferences are only copied into form fields here and are not pushed to any control. Because
' InitChart2D writes to designer controls (TChartVSP, TChartTopView, rbShowCompass,
' txtVSExaggeration), it must run after those controls exist. A failure anywhere is logged and
' swallowed, so every setting after the failing line keeps its previous value.
Imports Steema.TeeChart
Imports Steema.TeeChart.Drawing
Imports Steema.TeeChart.Styles
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Steema.TeeChart.Tools
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Designer"
    ''' <summary>
    ''' Shows the vertical-section exaggeration that InitChart2D loads from the "VSP Settings"
    ''' section at its very end.
    ''' </summary>
    Friend WithEvents txtVSExaggeration As System.Windows.Forms.TextBox
#End Region

    ''' <summary>
    ''' Each GetSetting call returns the stored string, or the given default when the key is absent,
    ''' and Visual Basic then converts it implicitly to the field's type. A stored value that cannot
    ''' be converted throws and ends the load at that line.
    ''' </summary>
    Private Sub InitChart2D()
        Try
            ' Grid mode: 0 hides every grid, 1 shows major grids only, and 2 shows major and minor
            ' grids. Any other stored number matches no case and leaves grid visibility as it was,
            ' because there is no Case Else.
            indexChartGrid = GetSetting(strAppName, "Chart2D", "indexChartGrid", 1)
            Select Case indexChartGrid
                Case 0
                    TChartVSP.Axes.Left.Grid.Visible = False
                    TChartVSP.Axes.Bottom.Grid.Visible = False
                    TChartVSP.Axes.Left.MinorGrid.Visible = False
                    TChartVSP.Axes.Bottom.MinorGrid.Visible = False

                    TChartTopView.Axes.Left.Grid.Visible = False
                    TChartTopView.Axes.Bottom.Grid.Visible = False
                    TChartTopView.Axes.Left.MinorGrid.Visible = False
                    TChartTopView.Axes.Bottom.MinorGrid.Visible = False
                Case 1
                    TChartVSP.Axes.Left.Grid.Visible = True
                    TChartVSP.Axes.Bottom.Grid.Visible = True
                    TChartVSP.Axes.Left.MinorGrid.Visible = False
                    TChartVSP.Axes.Bottom.MinorGrid.Visible = False

                    TChartTopView.Axes.Left.Grid.Visible = True
                    TChartTopView.Axes.Bottom.Grid.Visible = True
                    TChartTopView.Axes.Left.MinorGrid.Visible = False
                    TChartTopView.Axes.Bottom.MinorGrid.Visible = False
                Case 2
                    TChartVSP.Axes.Left.Grid.Visible = True
                    TChartVSP.Axes.Bottom.Grid.Visible = True
                    TChartVSP.Axes.Left.MinorGrid.Visible = True
                    TChartVSP.Axes.Bottom.MinorGrid.Visible = True

                    TChartTopView.Axes.Left.Grid.Visible = True
                    TChartTopView.Axes.Bottom.Grid.Visible = True
                    TChartTopView.Axes.Left.MinorGrid.Visible = True
                    TChartTopView.Axes.Bottom.MinorGrid.Visible = True
            End Select
            ' Clipping keeps series points from being drawn outside the chart's plotting
            ' rectangle.
            TChartVSP.Aspect.ClipPoints = True
            TChartTopView.Aspect.ClipPoints = True

            ' The stored integer is converted implicitly to the TeeChart line style. The default
            ' is 0 for major grid lines and 2 for minor grid lines, and both axes of both charts
            ' get the same value.
            indexMajorLineType = GetSetting(strAppName, "Chart2D", "indexMajorLineType", 0)
            TChartVSP.Axes.Left.Grid.Style = indexMajorLineType
            TChartVSP.Axes.Bottom.Grid.Style = indexMajorLineType

            TChartTopView.Axes.Left.Grid.Style = indexMajorLineType
            TChartTopView.Axes.Bottom.Grid.Style = indexMajorLineType

            indexMinorLineType = GetSetting(strAppName, "Chart2D", "indexMinorLineType", 2)
            TChartVSP.Axes.Left.MinorGrid.Style = indexMinorLineType
            TChartVSP.Axes.Bottom.MinorGrid.Style = indexMinorLineType

            TChartTopView.Axes.Left.MinorGrid.Style = indexMinorLineType
            TChartTopView.Axes.Bottom.MinorGrid.Style = indexMinorLineType

            ' Colours are stored as ARGB integers, converted back with Color.FromArgb, and the
            ' default comes from the named colour's ToArgb.
            MajorColor = GetSetting(strAppName, "Chart2D", "MajorColor", Color.Black.ToArgb)
            TChartVSP.Axes.Left.Grid.Color = Color.FromArgb(MajorColor)
            TChartVSP.Axes.Bottom.Grid.Color = Color.FromArgb(MajorColor)

            TChartTopView.Axes.Left.Grid.Color = Color.FromArgb(MajorColor)
            TChartTopView.Axes.Bottom.Grid.Color = Color.FromArgb(MajorColor)

            MinorColor = GetSetting(strAppName, "Chart2D", "MinorColor", Color.Gray.ToArgb)
            TChartVSP.Axes.Left.MinorGrid.Color = Color.FromArgb(MinorColor)
            TChartVSP.Axes.Bottom.MinorGrid.Color = Color.FromArgb(MinorColor)

            TChartTopView.Axes.Left.MinorGrid.Color = Color.FromArgb(MinorColor)
            TChartTopView.Axes.Bottom.MinorGrid.Color = Color.FromArgb(MinorColor)

            SolidColor = GetSetting(strAppName, "Chart2D", "SolidColor", Color.LemonChiffon.ToArgb)
            TChartVSP.Walls.Back.Color = Color.FromArgb(SolidColor)

            TChartTopView.Walls.Back.Color = Color.FromArgb(SolidColor)

            ' The three gradient colours are loaded unconditionally. Whether the gradient shows at
            ' all, and whether its middle colour is used, is decided further down by blnSolid and
            ' blnUseMiddle.
            GraColor1 = GetSetting(strAppName, "Chart2D", "GraColor1", Color.Yellow.ToArgb)
            TChartVSP.Walls.Back.Gradient.StartColor = Color.FromArgb(GraColor1)

            TChartTopView.Walls.Back.Gradient.StartColor = Color.FromArgb(GraColor1)

            GraColor2 = GetSetting(strAppName, "Chart2D", "GraColor2", Color.Gray.ToArgb)
            TChartVSP.Walls.Back.Gradient.MiddleColor = Color.FromArgb(GraColor2)

            TChartTopView.Walls.Back.Gradient.MiddleColor = Color.FromArgb(GraColor2)

            GraColor3 = GetSetting(strAppName, "Chart2D", "GraColor3", Color.White.ToArgb)
            TChartVSP.Walls.Back.Gradient.EndColor = Color.FromArgb(GraColor3)

            TChartTopView.Walls.Back.Gradient.EndColor = Color.FromArgb(GraColor3)

            MajorThickness = GetSetting(strAppName, "Chart2D", "MajorThickness", 1)
            TChartVSP.Axes.Left.Grid.Width = MajorThickness
            TChartVSP.Axes.Bottom.Grid.Width = MajorThickness

            TChartTopView.Axes.Left.Grid.Width = MajorThickness
            TChartTopView.Axes.Bottom.Grid.Width = MajorThickness

            MinorThickness = GetSetting(strAppName, "Chart2D", "MinorThickness", 1)
            TChartVSP.Axes.Left.MinorGrid.Width = MinorThickness
            TChartVSP.Axes.Bottom.MinorGrid.Width = MinorThickness

            TChartTopView.Axes.Left.MinorGrid.Width = MinorThickness
            TChartTopView.Axes.Bottom.MinorGrid.Width = MinorThickness

            ' When this is True, the back wall is transparent and neither the solid colour nor the
            ' gradient set above appears.
            blnTransparent = GetSetting(strAppName, "Chart2D", "blnTransparent", False)
            TChartVSP.Walls.Back.Transparent = blnTransparent

            TChartTopView.Walls.Back.Transparent = blnTransparent
            ' The gradient's visibility is the inverse of blnSolid. The default True hides the
            ' gradient, which leaves the plain SolidColor wall; a stored False shows the
            ' three-colour gradient instead.
            blnSolid = GetSetting(strAppName, "Chart2D", "blnSolid", True)
            TChartVSP.Walls.Back.Gradient.Visible = Not blnSolid

            TChartTopView.Walls.Back.Gradient.Visible = Not blnSolid
            blnUseMiddle = GetSetting(strAppName, "Chart2D", "blnUseMiddle", False)

            TChartVSP.Walls.Back.Gradient.UseMiddle = blnUseMiddle

            TChartTopView.Walls.Back.Gradient.UseMiddle = blnUseMiddle
            sngGradientAngle = GetSetting(strAppName, "Chart2D", "sngGradientAngle", 0)
            sngGradientAngle = 90
            TChartVSP.Walls.Back.Gradient.Angle = sngGradientAngle

            TChartTopView.Walls.Back.Gradient.Angle = sngGradientAngle
            sngGradientAlpha = GetSetting(strAppName, "Chart2D", "sngGradientAlpha", 90)
            sngGradientAlpha = 50
            TChartVSP.Walls.Back.Gradient.Transparency = sngGradientAlpha

            TChartTopView.Walls.Back.Gradient.Transparency = sngGradientAlpha
            ' The font name, size and colour are all read before SetAxisTitleFont is called, so
            ' that the one call receives the complete set.
            strAxisTitleFontName = GetSetting(strAppName, "Chart2D", "strAxisTitleFontName", "Arial")
            sngAxisTitleFontSize = GetSetting(strAppName, "Chart2D", "sngAxisTitleFontSize", 10)
            intAxisTitleFontColor = GetSetting(strAppName, "Chart2D", "intAxisTitleFontColor", Color.Blue.ToArgb)
            SetAxisTitleFont(strAxisTitleFontName, sngAxisTitleFontSize, intAxisTitleFontColor)
            ' The vertical-section titles default to "TVD" for Y and "Vertical Section" for X. The
            ' plan-view titles default to "North-South" and "East-West".
            strVerY = GetSetting(strAppName, "Chart2D", "strVerY", "TVD")

            strVerX = GetSetting(strAppName, "Chart2D", "strVerX", "Vertical Section")
            strPlanY = GetSetting(strAppName, "Chart2D", "strPlanY", "North-South")

            strPlanX = GetSetting(strAppName, "Chart2D", "strPlanX", "East-West")
            ' This call runs only after all four title strings have been assigned, so it sees the
            ' newly loaded values.
            SetAxisTitleText()
            ' These hex literals have no type suffix and fit in 32 bits, so they are Integer ARGB
            ' values, the same form the ToArgb defaults produce. The 3D colours are only stored
            ' here.
            FloorColor = GetSetting(strAppName, "Chart2D", "FloorColor", &HFFFF8080)
            EWColor = GetSetting(strAppName, "Chart2D", "EWColor", &HFF00FF80)

            NSColor = GetSetting(strAppName, "Chart2D", "NSColor", &HFF0000FF)
            Background3Dcolor = GetSetting(strAppName, "Chart2D", "Background3Dcolor", Color.White.ToArgb)

            TextColor3D = GetSetting(strAppName, "Chart2D", "TextColor3D", Color.White.ToArgb)

            blnShowProjComments = GetSetting(strAppName, "Chart2D", "blnShowProjComments", True)
            ZoomFactor3D = GetSetting(strAppName, "Chart2D", "ZoomFactor3D", 50)
            WellDiameter = GetSetting(strAppName, "Chart2D", "WellDiameter", 7)
            ShowCurvesCriticality = GetSetting(strAppName, "Chart2D", "ShowCurvesCriticality", False)
            ' From here on the 3D scene toggles are read from the "3DSpace" section, while nearby
            ' font and translucency keys still use "Chart2D". Moving a key to another section
            ' loses the user's saved value.
            blnShowRig = GetSetting(strAppName, "3DSpace", "blnShowRig", True)
            blnShowSliding = GetSetting(strAppName, "3DSpace", "blnShowSliding", False)
            blnShowSurveyMarkers = GetSetting(strAppName, "3DSpace", "blnShowSurveyMarkers", True)
            ShowTCOn3D = GetSetting(strAppName, "3DSpace", "ShowTCOn3D", False)
            ShowCurves3DLines = GetSetting(strAppName, "3DSpace", "ShowCurves3DLines", False)
            ShowDirectionalCompass = GetSetting(strAppName, "3DSpace", "ShowDirectionalCompass", True)
            ' The radio button is set to mirror the loaded flag, so the control and the field
            ' agree after loading.
            rbShowCompass.Checked = ShowDirectionalCompass
            Show3DGauges = GetSetting(strAppName, "3DSpace", "Show3DGauges", True)
            ' CasingMinRadius follows the stored well diameter, which defaults to 7.
            CasingMinRadius = WellDiameter
            ' The registry keys here ("ShowInfoFlag", "ShowShadow") differ from the field names.
            ' Renaming a key string makes existing saved choices fall back to the default.
            blnShowInfoFlag = GetSetting(strAppName, "Chart2D", "ShowInfoFlag", True)
            blnShowShadow = GetSetting(strAppName, "Chart2D", "ShowShadow", True)
            blnShowTargetFlag = GetSetting(strAppName, "3DSpace", "blnShowTargetFlag", True)
            ' Texture use is fixed to False and is not read from settings.
            blnUseTexture = False
            blnShow3DTextForCasings = GetSetting(strAppName, "3DSpace", "blnShow3DTextForCasings", True)
            blnShow3DTextForComments = GetSetting(strAppName, "3DSpace", "blnShow3DTextForComments", True)
            blnShow3DTextFor3DAnnotations = GetSetting(strAppName, "3DSpace", "blnShow3DTextFor3DAnnotations", True)
            blnLookAtTheEnd = GetSetting(strAppName, "3DSpace", "blnLookAtTheEnd", False)
            ShowTFPointers = GetSetting(strAppName, "3DSpace", "ShowTFPointers", False)

            blnShowEllipsoidNE = GetSetting(strAppName, "3DSpace", "blnShowEllipsoidNE", False)
            blnShowEllipsoidHL = GetSetting(strAppName, "3DSpace", "blnShowEllipsoidHL", False)
            ' Ellipse drawing on the chart is fixed to False, while the ellipsoid display flags
            ' above come from settings.
            blnDrawEllipsesOnChart = False
            intEllipStep = GetSetting(strAppName, "3DSpace", "intEllipStep", 3)
            StrTargetFontName = GetSetting(strAppName, "Chart2D", "TargetFontName", "Arial")

            StrInfoFontName = GetSetting(strAppName, "Chart2D", "InfoFontName", "Arial")
            sngTargetFontSize = GetSetting(strAppName, "Chart2D", "TargetFontSize", 42)
            sngInfoFontSize = GetSetting(strAppName, "Chart2D", "InfoFontSize", 10)
            intTargetFontColor = GetSetting(strAppName, "Chart2D", "TargetFontColor", Color.Blue.ToArgb)
            intInfoFontColor = GetSetting(strAppName, "Chart2D", "InfoFontColor", Color.Black.ToArgb)
            str3DAxisFontName = GetSetting(strAppName, "Chart2D", "3DAxisFontName", "Arial")
            sng3DFontSize = GetSetting(strAppName, "Chart2D", "3DAxisFontSize", 32)
            int3DAxisFontColor = GetSetting(strAppName, "Chart2D", "3DAxisFontColor", Color.Black.ToArgb)
            WellTranslucency = GetSetting(strAppName, "Chart2D", "WellTranslucency", 1)
            ' Hla translucency is the stored well translucency scaled by dblScaleTrans, so it
            ' depends on whatever value dblScaleTrans holds when this line runs.
            HlaTranslucency = dblScaleTrans * WellTranslucency
            frmGaugeTranslucency = GetSetting(strAppName, "Chart2D", "frmGaugeTranslucency", 0.8)
            ' The single stored sigma (default 2) is copied into both Sigma1D and Sigma2D, so the
            ' two are always equal after loading.
            ISCWSASigma = GetSetting(strAppName, "Chart2D", "ISCWSASigma", 2)
            Sigma1D = ISCWSASigma
            Sigma2D = ISCWSASigma
            blnWallsVisible = GetSetting(strAppName, "Chart2D", "blnWallsVisible", True)
            blnTurnOnVer3DLines = GetSetting(strAppName, "Chart2D", "blnTurnOnVer3DLines", False)
            intWallsTranslucency = GetSetting(strAppName, "Chart2D", "intWallsTranslucency", 40)
            ' The default is the field's current value, so with no stored key strChartsSettings
            ' keeps what it already holds. UnCompressChartsSettings has to run after this read so
            ' that it works on the loaded string.
            strChartsSettings = GetSetting(strAppName, "Chart2D", "strChartsSettings", strChartsSettings)
            UnCompressChartsSettings()
            sngExaggeration = GetSetting(strAppName, "VSP Settings", "sngExaggeration", 1)
            ' The Single exaggeration is converted implicitly to text for the box. With the
            ' default of 1, the box shows "1".
            txtVSExaggeration.Text = sngExaggeration

            ' Animation is turned off and the step count set to 0 on both charts, so a zoom takes
            ' effect immediately.
            TChartVSP.Chart.Zoom.Animated = False
            TChartVSP.Chart.Zoom.AnimatedSteps = 0

            TChartTopView.Chart.Zoom.Animated = False
            TChartTopView.Chart.Zoom.AnimatedSteps = 0


        Catch ef As Exception
            ' The exception is logged and not rethrown. The form carries on with only the settings
            ' applied before the failing line.
            LogException(ef, "", "")

            ' The message and stack trace are shown to the user only when DebugMode is True;
            ' otherwise the failure is silent apart from the log.
            If DebugMode = True Then MessageBox.Show(ef.Message & vbCrLf & vbCrLf & ef.StackTrace, "Error in InitChart2D()")

        End Try
    End Sub

End Class
