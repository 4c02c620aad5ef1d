' Handles the form's left tab strip and fits its 2D survey charts. Choosing a left tab can move
' the readings layout, rescale fonts, or load a chart into that tab. When the new left tab holds
' the same kind of view the right tab is showing, the right tab is switched to another view. The
' choice then sets the splitter width. Chart draw events keep the vertical and horizontal axes in
' the ratio given by the exaggeration setting, and the zero lines are shown only while zero is
' inside the plot. A failed chart click falls back to Arial axis titles.
Imports SurveyUtils
Imports System.Windows.Forms.DataVisualization.Charting
Imports Steema.TeeChart.Drawing
Imports Steema.TeeChart.Styles
Imports Steema.TeeChart.Tools
Imports Ab3d.Common.Cameras
Imports Newtonsoft.Json.Linq
Imports SurveyUtils.General
Imports Survey = Surveys.Survey

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Host pages for the left-side charts; the tab handler fills them through AddTopViewChart,
    ''' AddVSPChart and Add3DScreen.
    ''' </summary>
    Friend WithEvents TabPageTopView As System.Windows.Forms.TabPage
    Friend WithEvents TabPageVSP As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3D As System.Windows.Forms.TabPage

#Region "Inicializar elemento"
    ''' <summary>
    ''' Fonts are scaled from an 18 pt base designed for an 800 x 1024 container, with the minimum
    ''' ratio taken from TabSetPoints whichever page or panel is passed. With none given, the whole left
    ''' panel of SixthContainer is resized.
    ''' </summary>
    Public Sub ResizefontsforTabSetPoints(Optional curTabPage As Control = Nothing)
        Try
            FontResizer.BaseTextFontSIze = 18.0
            FontResizer.ContainerDesignSize = New Size(800, 1024)
            FontResizer.MinRatio = FontResizer.getFontRatio(TabSetPoints)

            If curTabPage Is Nothing Then
                FontResizer.Resizer(Me.SixthContainer.Panel1)
            Else
                FontResizer.Resizer(curTabPage)
            End If
        Catch ex As Exception
            ' Failures are logged and swallowed, and the details are shown only in debug mode.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ResizefontsforTabSetPoints")
        End Try
    End Sub

#End Region

#Region "Eventos"
    Private Sub LeftTab_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LeftTab.SelectedIndexChanged
        Dim tObj As TabControl = CType(sender, TabControl)
        ' Selection changes fired while the form is still loading are ignored, so no layout or
        ' chart work runs before setup finishes.
        If blnForm3DLoading Then Exit Sub
        If LeftTab.SelectedTab Is Nothing Then Exit Sub
        Try
            ' Page names are upper-cased, so each Case label must be written in capitals.
            Dim CurrentPage As String = LeftTab.SelectedTab.Name.ToString.ToUpper()
            Select Case CurrentPage
                Case "TABSETPOINTS"
                    If (intViewer = TypeUsage.NAV) Then
                        Me.SuspendLayout()
                        With Me.TableLayoutPanel2
                            ' The dock check lets the readings layout be placed in row 1 once, and
                            ' later visits skip the move.
                            If Not LayoutReadings.Dock = DockStyle.Fill Then
                                LayoutReadings.Dock = DockStyle.Fill
                                .SetCellPosition(LayoutReadings, New TableLayoutPanelCellPosition(0, 1))
                            End If
                        End With
                        Me.ResizefontsforTabSetPoints(Me.TabSetPoints)
                        Me.ResumeLayout()
                    End If
                Case "TABDRILLERSP"
                    If intViewer = TypeUsage.RTViewer Then
                        Me.LayoutReadings.Dock = DockStyle.Top
                        ' Adding the control to this page moves it out of its previous container,
                        ' as a WinForms control has only one parent.
                        Me.tabDrillerSP.Controls.Add(Me.LayoutReadings)
                    End If
                    Me.ResizefontsforTabSetPoints(Me.tabDrillerSP)
                Case "TABPAGEVSP"
                    ' indexChart is 0 for the vertical-section chart and 1 for the top view.
                    indexChart = 0
                    ' The right tab leaves the view now opening on the left, so one view never
                    ' shows in both panes.
                    If Me.RightTab.SelectedTab Is Me.tabVSView_Right Then Me.RightTab.SelectedTab = Me.tabTopView_Right
                    AddVSPChart(Me.TabPageVSP)
                Case "TABPAGETOPVIEW" 'Top View tab
                    indexChart = 1
                    If Me.RightTab.SelectedTab Is Me.tabTopView_Right Then Me.RightTab.SelectedTab = Me.tabVSView_Right
                    AddTopViewChart(TabPageTopView)
                Case "TABPAGE3D"
                    If Me.RightTab.SelectedTab Is Me.tab3D_Right Then Me.RightTab.SelectedTab = Me.tabVSView_Right
                    Add3DScreen(Me.TabPage3D)
                Case "TABTREEVIEW"
                    ' The tree view gets the narrowest left panel that the splitter allows.
                    Me.SixthContainer.SplitterDistance = Me.SixthContainer.Panel1MinSize
            End Select

            ' Every other tab resets the splitter, using the survey-specific width while the right
            ' tab shows the survey page.
            If (Not Me.LeftTab.SelectedTab Is Me.tabTreeView) Then
                If Me.RightTab.SelectedTab Is Me.tabSurvey Then
                    Me.SixthContainer.SplitterDistance = SixthContainerTabSurvey
                Else
                    Me.SixthContainer.SplitterDistance = SixthContainerDis
                End If
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Drag and scroll flags are cleared even after an error, so a chart gesture cut off by
            ' the tab switch does not carry over.
            ChartIsDragging = False
            ChartIsScrolling = False
        End Try
    End Sub
#End Region

#Region "NEW CODE 06/01/2017"
    Private Sub ControlColorLines(ByVal Chart As Steema.TeeChart.TChart, ByVal FirstLine As ColorLine, ByVal SecondLine As ColorLine)
        ' Pixel positions of data value 0 on each axis are compared with the plot rectangle, so
        ' each zero line is drawn only while it falls inside the plot.
        Dim CoorXZero As Integer = Chart.Axes.Bottom.CalcXPosValue(0)
        Dim CoorYZero As Integer = Chart.Axes.Left.CalcYPosValue(0)
        If Chart.Chart.ChartRect.Left <= CoorXZero AndAlso CoorXZero <= Chart.Chart.ChartRect.Right Then
            SecondLine.Active = True
        Else
            SecondLine.Active = False
        End If

        If Chart.Chart.ChartRect.Top <= CoorYZero AndAlso CoorYZero <= Chart.Chart.ChartRect.Bottom Then
            FirstLine.Active = True
        Else
            FirstLine.Active = False
        End If
    End Sub
    ''' <summary>
    ''' Makes one vertical unit span as many pixels as scale horizontal units by widening the
    ''' tighter axis. Example with scale 1, xrange 1000 over 500 px (2 units/px) and yrange 400 over
    ''' 400 px (1 unit/px): scaleX is not below scaleY, so offset = 0.5*(400*2/1-400) = 200. The
    ''' vertical maximum grows by 400, giving 800 units over 400 px, or 2 units/px.
    ''' </summary>
    Private Sub MakeIsometric(ByVal vertical As Steema.TeeChart.Axis, ByVal horizontal As Steema.TeeChart.Axis, ByVal scale As Single)

        If vertical.Chart.Width > 0 And vertical.Chart.Height > 0 Then  ' Aqui la logica cuando el chart no haya iniciado

            ' A zero-width range would give zero units per pixel, so it is first opened to 100
            ' units.
            If horizontal.Minimum = horizontal.Maximum Then
                horizontal.Maximum += 100
            End If

            If vertical.Minimum = vertical.Maximum Then
                vertical.Maximum += 100
            End If
            Dim xrange As Double, yrange As Double, scaleX As Double, scaleY As Double
            xrange = horizontal.Maximum - horizontal.Minimum
            yrange = vertical.Maximum - vertical.Minimum
            '//How many units per pixel
            scaleX = 1.0! / scale * xrange / (vertical.Chart.ChartRect.Right - vertical.Chart.ChartRect.Left)
            scaleY = yrange / (vertical.Chart.ChartRect.Bottom - vertical.Chart.ChartRect.Top)
            Dim offset As Double = 0.0#

            ' All the padding (2*offset) goes on the maximum, so the minimum stays in place. A
            ' zero scale on either axis leaves both axes unchanged.
            If (scaleX <> 0 AndAlso scaleX < scaleY) Then
                '//x needs to be bumped out
                offset = 0.5 * (xrange * scaleY / scaleX - xrange)
                horizontal.Minimum = horizontal.Minimum
                horizontal.Maximum = horizontal.Maximum + 2 * offset
            ElseIf (scaleY <> 0) Then
                '//y needs to be bumped out
                offset = 0.5 * (yrange * scaleX / scaleY - yrange)
                vertical.Minimum = vertical.Minimum
                vertical.Maximum = vertical.Maximum + 2 * offset

            End If
        End If

    End Sub

    Private Sub TChart_BeforeDrawAxes(ByVal sender As Object, ByVal g As Graphics3D)

        Try
            Dim chart As Steema.TeeChart.TChart = CType(sender, Steema.TeeChart.TChart)
            If Not chart Is Nothing AndAlso Not chart.Axes.Bottom Is Nothing Then
                ' The check for a positive value also avoids dividing by zero. Example: a bottom
                ' increment of 500 with exaggeration 2 gives left-axis grid steps of 250.
                If sngExaggeration > 0 Then
                    Dim data As Double = chart.Axes.Bottom.CalcIncrement
                    sender.Axes.Left.Increment = data / sngExaggeration
                End If
            End If

        Catch ex As Exception
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TChart_BeforeDrawAxes")
        End Try
    End Sub

    Private Sub TChartVSP_BeforeDraw(ByVal sender As Object, ByVal g As Graphics3D)
        Try
            ' Runs before every draw, so the axes are refitted to the current plot size. The left
            ' axis is passed as vertical and the bottom axis as horizontal.
            MakeIsometric(sender.Axes.Left, sender.Axes.Bottom, sngExaggeration)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
#End Region

    Private Sub TCharts_ClickObjects(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        Try
            ' If the properties dialog fails, both charts' axis titles fall back to 12 pt Arial,
            ' as do the stored title settings.
            ShowFrmGraphicsProperties()
        Catch ex As Exception
            LogException(ex)
            Dim fontsize As Integer = 12
            TChartVSP.Axes.Left.Title.Font.Name = "Arial"
            TChartVSP.Axes.Left.Title.Font.Size = fontsize
            TChartVSP.Axes.Bottom.Title.Font.Name = "Arial"
            TChartVSP.Axes.Bottom.Title.Font.Size = fontsize
            TChartTopView.Axes.Left.Title.Font.Name = "Arial"
            TChartTopView.Axes.Left.Title.Font.Size = fontsize
            TChartTopView.Axes.Bottom.Title.Font.Name = "Arial"
            TChartTopView.Axes.Bottom.Title.Font.Size = fontsize
            strAxisTitleFontName = "Arial"
            sngAxisTitleFontSize = fontsize
            Me.TChartVSP.Refresh()
            Me.TChartTopView.Refresh()
            ' Only a font-style error is written to saved settings, keeping Arial under the
            ' Chart2D section, and it then closes the form. Other errors are shown in debug mode
            ' only.
            If ex.Message.Contains("does not support style") Then
                strAxisTitleFontName = "Arial"
                SaveSetting(strAppName, "Chart2D", "strAxisTitleFontName", strAxisTitleFontName)
                Me.Close()
            Else
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try
    End Sub

End Class
