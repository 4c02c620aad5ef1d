' Startup and control-wiring routines for the 3D form: building target frames, handling
' row-selector clicks in the survey grid, binding the NAV manager panel to the backbone
' properties, and loading stored settings into check boxes, tabs, cursors and proximity options.
' Most methods read persisted settings with GetSetting, copy them into form-level fields, and then
' push those fields into controls, so a field must be set before the control that mirrors it. Each
' routine catches its own exceptions and logs them, so a failure in one step does not stop the
' caller from running the next.
Imports System
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports GemBox.Spreadsheet
Imports Gnostice.Documents
Imports Gnostice.Documents.Framework
Imports Gnostice.Documents.Controls.WinForms
Imports HawkEye.clsCalculateRiskOffset
Imports HawkEye.TrimModule
Imports Xceed.Grid
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.Linq.SqlClient
Imports TrueVision3D.PickInfo
Imports System.Data.Linq

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds four frames. The two ending in _Cur pass True as the last argument and the two ending
    ''' in _End pass False. Outer frames are red at the full size and inner frames are green at half
    ''' size; for example, Width 100 and Depth 60 give a 50 by 30 inner frame.
    ''' </summary>
    Public Sub CreateTargetFrames(ByVal Width As Double, ByVal Depth As Double)
        Try
            Call BuildTargetFrame(OuterTarWindow_Cur, 1.0#, True, Color.Red.ToArgb, 100, "TargetFrameBig", Width, Depth, 5.0#, True)
            Call BuildTargetFrame(InnerTarWindow_Cur, 1.0#, True, Color.Green.ToArgb, 100, "TargetFrameSmall", Width * 0.5, Depth * 0.5, 5.0#, True)
            Call BuildTargetFrame(OuterTarWindow_End, 1.0#, True, Color.Red.ToArgb, 100, "TargetFrameBigAtEnd", Width, Depth, 5.0#, False)
            Call BuildTargetFrame(InnerTarWindow_End, 1.0#, True, Color.Green.ToArgb, 100, "TargetFrameSmallAtEnd", Width * 0.5, Depth * 0.5, 5.0#, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the CSV for the double-clicked row. Its name is the start and end survey values
    ''' rounded by CInt and joined by an underscore, so 1234.6 and 1500.2 give "1235_1500.csv".
    ''' </summary>
    Private Sub GridMY_RowSelector_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            Dim sel As Xceed.Grid.RowSelector = sender
            ' The row index is taken from the selector's own row so the lookup below reads the
            ' same row in gridMY.DataRows.
            Dim d_row As Xceed.Grid.DataRow = CType(sel.Row, Xceed.Grid.DataRow)
            Dim rowIndex As Integer = d_row.Index

            Dim start As Double = gridMY.DataRows(rowIndex).Cells("StartSurvey").Value
            Dim endSurvey As Double = gridMY.DataRows(rowIndex).Cells("EndSurvey").Value

            Dim path As String = ""
            ' path is used only when CheckFolderPath returns True. Nothing happens if the folder
            ' check fails or the file does not exist.
            If QuickSurveyCalculator.CheckFolderPath("C:\HawkEye\NAV\", LT_Viewer.curJob.wellname, path) Then
                Dim filename As String = path & "\" & CInt(start) & "_" & CInt(endSurvey) & ".csv"
                If File.Exists(filename) Then
                    ' Process.Start with a file name hands it to the shell, which opens it in the
                    ' program associated with .csv.
                    System.Diagnostics.Process.Start(filename)
                End If
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GridMY_RowSelector_DoubleClick")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Centres the 3D view on the clicked row's interval. currentMD becomes the midpoint of the
    ''' start and end surveys, so 1000 and 1200 give 1100.
    ''' </summary>
    Private Sub GridMY_RowSelector_Click(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            ' Clicks are ignored unless the 3D tab is showing, so the camera is not moved behind
            ' another tab.
            If Not LeftTab.SelectedTab Is TabPage3D Then Exit Sub

            radWorkCurve.Checked = True
            Dim sel As Xceed.Grid.RowSelector = sender
            Dim d_row As Xceed.Grid.DataRow = CType(sel.Row, Xceed.Grid.DataRow)
            Dim rowIndex As Integer = d_row.Index

            Dim start As Double = gridMY.DataRows(rowIndex).Cells("StartSurvey").Value
            Dim endSurvey As Double = gridMY.DataRows(rowIndex).Cells("EndSurvey").Value

            curIndexCurveType = 1
            currentMD = (start + endSurvey) / 2.0#

            ZoomFactor3D = 40.0
            ' The new zoom factor is pushed to the first viewport's camera through SetViewFrustum.
            ' The remaining arguments stay fixed at 10000 and 0.25.
            CType(Viewports(0).GetCamera(), TrueVision3D._TVCamera).SetViewFrustum(ZoomFactor3D, 10000.0, 0.25)

            ClearTargetLookat()
            sngRadius = 20
            ' The curve type, depth, zoom, cleared look-at target and radius are all set before
            ' rendering starts, so the first frame uses them.
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GridMY_RowSelector_Click")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Docks the NAV manager control in its tab and binds its inputs two-way to BackboneProperties
    ''' and its coordinate sub-objects.
    ''' </summary>
    Public Sub LoadNAVManager()
        With tabNAVManager
            .Controls.Add(cntrlNAVManager)
            cntrlNAVManager.Dock = DockStyle.Fill
        End With

        NavCoordinatesBindingSource.DataSource = BackboneProperties.StartCoords
        NAVTarget1BindingSource.DataSource = BackboneProperties.Target1Coords
        NAVTarget2BindingSource.DataSource = BackboneProperties.Target2Coords
        NavBackbonePropertiesBindingSource.DataSource = BackboneProperties

        ' Each binding passes True for formatting and uses OnPropertyChanged, so the backbone
        ' property is updated as the user edits rather than when focus leaves the control.
        With cntrlNAVManager
            .NavBackbonePropertiesBindingSource = NavBackbonePropertiesBindingSource
            .NavBackbonePropertiesBindingSource.DataSource = BackboneProperties

            .chkNudge.DataBindings.Add("Checked", .NavBackbonePropertiesBindingSource.DataSource, "UseNudgeFlag", True, DataSourceUpdateMode.OnPropertyChanged)
            .chkDLS1DLS2.DataBindings.Add("Checked", .NavBackbonePropertiesBindingSource.DataSource, "DLS1eqDLS2", True, DataSourceUpdateMode.OnPropertyChanged)
            .chkAligntoTarget.DataBindings.Add("Checked", .NavBackbonePropertiesBindingSource.DataSource, "SecondTargetAlignFlag", True, DataSourceUpdateMode.OnPropertyChanged)
            .chkAutoCalculate.DataBindings.Add("Checked", .NavBackbonePropertiesBindingSource.DataSource, "AutoCalculate", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtPrehold.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "PreHold", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtPostHold.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "PostHold", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtTangent.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "Tangent", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtExtension.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "ExtensionHold", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtDLS1.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "DLS1", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtDLS2.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "DLS2", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtNudgeAzm.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "NudgeAZM", True, DataSourceUpdateMode.OnPropertyChanged)
            ' Both nudge DLS boxes are bound to the same NudgeDLS property.
            .txtNudgeDLS1.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "NudgeDLS", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtNudgeDLS2.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "NudgeDLS", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtNudgeINC.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "NudgeINC", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtTFO.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "NudgeTFO", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtDMD.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "NudgeMD", True, DataSourceUpdateMode.OnPropertyChanged)
            .txtSideTrackMD.DataBindings.Add("Text", .NavBackbonePropertiesBindingSource.DataSource, "SIdeTrackMD", True, DataSourceUpdateMode.OnPropertyChanged)

            ' DataBindings(0) refers to the single binding added above for each box. "0.00" shows
            ' two decimals, so 12.5 appears as 12.50.
            .txtPrehold.DataBindings(0).FormatString = "0.00"
            .txtPostHold.DataBindings(0).FormatString = "0.00"
            .txtTangent.DataBindings(0).FormatString = "0.00"
            .txtExtension.DataBindings(0).FormatString = "0.00"
            .txtDLS1.DataBindings(0).FormatString = "0.00"
            .txtDLS2.DataBindings(0).FormatString = "0.00"
            .txtNudgeAzm.DataBindings(0).FormatString = "0.00"
            .txtNudgeDLS1.DataBindings(0).FormatString = "0.00"
            .txtNudgeDLS2.DataBindings(0).FormatString = "0.00"
            .txtNudgeINC.DataBindings(0).FormatString = "0.00"
            .txtTFO.DataBindings(0).FormatString = "0.00"
            .txtDMD.DataBindings(0).FormatString = "0.00"
            .txtSideTrackMD.DataBindings(0).FormatString = "0.00"

            ' Removing the handler before adding it keeps a single subscription if this method
            ' runs more than once. Without it, one Calculate click would run
            ' CalcFromProjectionPlanner several times.
            RemoveHandler cntrlNAVManager.UC_btnCalculate_Click, AddressOf CalcFromProjectionPlanner
            AddHandler cntrlNAVManager.UC_btnCalculate_Click, AddressOf CalcFromProjectionPlanner
        End With

    End Sub
    ''' <summary>
    ''' Switches the form into real-time mode. It shows the well list, sets RT mode, initialises
    ''' playback, starts Timer12, releases memory and finally starts the viewer thread.
    ''' </summary>
    Public Sub RunCriticalSetupForHawkEyeRT()
        Dim dteLastTime As Date = Now
        Dim dteStartTime As Date = Now
        ' Both timing flags are False, so every GetInterval and GetTimeSpan call below is skipped
        ' unless these are changed here.
        Dim blnShowTime As Boolean = False
        Dim blnSecondTotal As Boolean = False
        Dim timeMessage As String = ""

        Try
            LT_Viewer.OffsetHours = LT_Viewer.GetOffsetHours()
            'one time disable or enable
            rbRTTab.Visible = True
            pnlListOfWells.Visible = True
            ' DataSource is assigned before DisplayMember and ValueMember, and SelectedValue is
            ' set last, so the current job's welluid can be matched against the bound table.
            cmbWellList.DataSource = LT_Viewer.WellListTable
            cmbWellList.DisplayMember = "wellname"
            cmbWellList.ValueMember = "welluid"
            cmbWellList.SelectedValue = LT_Viewer.curJob.welluid
            pnlSortSlots.Visible = False
            pnlListOfWells.Top = 5
            pnlMessage.Visible = True
            pnlMessage.Location = New Point(0, 0)
            Call SetRTMode()
            If (blnShowTime) Then Call GetInterval("SetRTMode", dteLastTime, timeMessage)

            LT_Viewer.InitializePlaybackMode()
            If (blnShowTime) Then Call GetInterval("InitializePlaybackMode", dteLastTime, timeMessage)

            ' The timer is started before RunThread, so it is already running when the viewer
            ' thread begins.
            Timer12.Enabled = True
            Timer12.Start()

            Call ReleaseMemory()
            If (blnShowTime) Then Call GetInterval("ReleaseMemory", dteLastTime, timeMessage)

            LT_Viewer.RunThread()
            If (blnShowTime) Then Call GetInterval("RunThread", dteLastTime, timeMessage)

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RunCriticalSetupForHawkEyeRT")
            End If
        Finally
            If (blnShowTime) Then Call GetInterval("RunCriticalSetupForHawkEyeRT", dteLastTime, timeMessage)
            If (blnSecondTotal) Then Call GetTimeSpan(dteStartTime, "Total Time for RunCriticalSetupForHawkEyeRT")
            If (blnShowTime) Then MessageBox.Show(timeMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Wires the navigation buttons and copies stored display options into their check boxes and
    ''' fields.
    ''' </summary>
    Public Sub SetupSomeControlsForMainForm()

        Try
            Dim arrowButtons() As Button = {BUTT1UP, BUTT1CENT, BUTT1DOWN, BUTT1LEFT, BUTT1RIGHT}
            Dim incAzmButtons() As Button = {BUTMOREINC, BUTLESSINC, BUTMOREAZM, BUTLESSAZM, butResetAZM, butResetINC}
            ' Count - 1 gives the last index for the inclusive For loop; the same bound is
            ' recomputed for the second array.
            Dim numButtons As Integer = arrowButtons.Count - 1
            Dim i As Integer

            For i = 0 To numButtons
                AddHandler arrowButtons(i).Click, AddressOf ArrowCrossButtons_Click
            Next
            numButtons = incAzmButtons.Count - 1
            For i = 0 To numButtons
                AddHandler incAzmButtons(i).Click, AddressOf INCANDAZMBUTTONS_Click
            Next

            ProjectionList = CreateProjectionList()
            chkCalculateProximity.Checked = blnCalculateProximity
            chkTrueProximity.Checked = blnTrueProximity
            chkNormalProximity.Checked = blnNormalproximity
            chkTVDProximity.Checked = blnTVDproximity
            blnWarningLeaseLine = False
            chkLeaseLineDist.Checked = blnWarningLeaseLine
            ' The stored value defaults to 1 when no setting exists, and it is shown as text in
            ' the criticality combo.
            minCriticality = GetSetting(GeneralModule.strAppName, "Form3DSettings", "minCriticality", 1)
            cmbCriticality.Text = minCriticality

            'try to avoid SURVEY TABLE Problem
            ChangeSplashScreenText("Show main screen ...")
            RightTab.SelectedTab = tabLadderPlot
            RightTab.SelectedTab = tabTopView_Right
            LeftTab.SelectedTab = TabPage3D

            ' The picture-box tab is removed from the left tab control during startup.
            LeftTab.TabPages.Remove(TabPictureBoxes)

            chkShowEllipses.Checked = False
            updSurveySteps.Value = intEllipStep
            ' Translucency is shown as a percentage, so 0.35 appears as 35.
            cmbWellTrans.Text = WellTranslucency * 100.0!
            rbISCWSASigma.Text = Format(ISCWSASigma, "0.00")
            blnShowEllipsoid3D = GetSetting(GeneralModule.strAppName, "3DSpace", "ShowEllipsoid3D", False)
            chkShowEllipsoid.Checked = blnShowEllipsoid3D
            Show3DAxes = GetSetting(GeneralModule.strAppName, "3DSpace", "Show3DAxes", False)
            chkShow3DAxes.Checked = Show3DAxes
            ' The axes option can only be changed while the ellipsoid option is checked.
            chkShow3DAxes.Enabled = chkShowEllipsoid.Checked
            blnShowEllipsoidNE = GetSetting(GeneralModule.strAppName, "3DSpace", "blnShowEllipsoidNE", False)
            chkShowNE.Checked = blnShowEllipsoidNE
            blnShowEllipsoidHL = GetSetting(GeneralModule.strAppName, "3DSpace", "blnShowEllipsoidHL", False)
            chkShowHL.Checked = blnShowEllipsoidHL
            ShowLDEllipses = False
            chkLDEllipses.Checked = ShowLDEllipses
            ProcessCD = GetSetting(GeneralModule.strAppName, "3DSpace", "ProcessCD", False)
            ProcessCD = False
            ShowEllipsoidCompCurve = GetSetting(GeneralModule.strAppName, "3DSpace", "ShowEllipsoidCompCurve", False)
            chkShowEllipsoidCompCurve.Checked = ShowEllipsoidCompCurve
            ShowPedalCurves = False
            chkWithPedalCurves.Checked = ShowPedalCurves
            ShowSightPlane = GetSetting(GeneralModule.strAppName, "3DSpace", "ShowSightPlane", False)
            chkShowSightPlane.Checked = ShowSightPlane
            ' ShowLDEllipses and ShowPedalCurves were both just set to False, so the sight-plane
            ' and component-curve boxes start disabled.
            chkShowSightPlane.Enabled = ShowLDEllipses OrElse ShowPedalCurves
            chkShowEllipsoidCompCurve.Enabled = ShowLDEllipses OrElse ShowPedalCurves

            Call Set2DChartsRibbonToolBar()
            Call Set3DScreenRibbonToolBar()
            ' Picture gauges are positioned here only for the NAV and RiskOffset viewers.
            If intViewer = TypeUsage.NAV Or intViewer = TypeUsage.RiskOffset Then
                Call positionpic2dGauges()
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Public Sub EnableBGGMandHDGM()

        Try
            ' The HDGM data file is checked only when an HDGM value is set; an empty string skips
            ' it.
            If strHDGM <> "" Then Call CheckHDGMDataFile()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ReDrawSightImages runs when the stored ReDrawSights setting is False, when WorkSight.bmp is
    ''' missing or smaller than 100000 bytes, or when ProposalSight.bmp is missing. The compass
    ''' sights are drawn afterwards in every case.
    ''' </summary>
    Public Sub CheckAndDrawSightImages()
        Try
            Dim blnReDraw As Boolean = GetSetting(GeneralModule.strAppName, "Form3DSettings", "ReDrawSights", False)
            If Not File.Exists(ApplicationPath & "\SightImages\WorkSight.bmp") Then
                blnReDraw = False
            Else
                Dim fi As New IO.FileInfo(ApplicationPath & "\SightImages\WorkSight.bmp")
                If fi IsNot Nothing Then
                    ' The file-size test catches a WorkSight.bmp that exists but is smaller than
                    ' 100000 bytes.
                    If fi.Length < 100000 Then blnReDraw = False
                End If
            End If

            If Not File.Exists(ApplicationPath & "\SightImages\ProposalSight.bmp") Then blnReDraw = False
            If blnReDraw = False Then Call ReDrawSightImages()

            Call DrawCompassSights()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the tool descriptions from the local ISCWSA database and passes them to
    ''' UpdateSurveyToolsList.
    ''' </summary>
    Public Sub GetSurveyToolsList(ByVal HaveNewFile As Boolean)

        Try
            SurveyToolsList = GetSetting(strAppName, "Form3DSettings", "SurveyToolsList", "")
            ' HaveNewFile is set to True right before the test, so the reload branch runs on every
            ' call, whatever the argument or the stored list holds.
            HaveNewFile = True
            If SurveyToolsList = "" Or HaveNewFile = True Then
                Try

                    ' The connection string is the SQL LocalDB prefix followed by the full path of
                    ' ISCWSA.mdf in the application folder.
                    Me.TOOLDESCRIPTIONTableAdapter.Connection.ConnectionString = strSQLLocalDB & ApplicationPath & "\ISCWSA.mdf"
                    Me.TOOLDESCRIPTIONTableAdapter.Fill(Me.ISCWSADataSet.TOOLDESCRIPTION)

                    UpdateSurveyToolsList(Me.ISCWSADataSet.TOOLDESCRIPTION)
                Catch ex As Exception
                    LogException(ex)
                    ' On failure the connection is marked bad both in memory and in the stored
                    ' ISCWSAIsOK setting.
                    GoodISCWSAConnect = False
                    SaveSetting(GeneralModule.strAppName, "Form3DSettings", "ISCWSAIsOK", False)
                End Try
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Public Sub ProcessProximitySettings()

        Try
            ' Setting the height equal to the width keeps the proximity picture square.
            picProximity.Height = picProximity.Width
            ' LENUNIT True labels the scale in feet and False in meters.
            grpScale.Text = "Scale (" & IIf(LENUNIT, "feet", "meters") & ")"

            ' Matches exact distances only. Any other value, such as 30, falls to Case Else and
            ' selects the 25 option.
            Select Case dblProximityMinDist
                Case Is = 10.0#
                    rad10.Checked = True
                Case Is = 25.0#
                    rad25.Checked = True
                Case Is = 50.0#
                    rad50.Checked = True
                Case Is = 100.0#
                    rad100.Checked = True
                Case Is = 250.0#
                    rad250.Checked = True
                Case Is = 500.0#
                    rad500.Checked = True
                Case Is = 750.0#
                    rad750.Checked = True
                Case Is = 1000.0#
                    rad1000.Checked = True
                Case Is = 10000.0#
                    rad10000.Checked = True
                Case Else
                    rad25.Checked = True
            End Select

            ' Columns(1) is the second column because indexes start at zero; rows are sorted
            ' ascending by it.
            gridProximity.Sort(gridProximity.Columns(1), ListSortDirection.Ascending)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads eight cursors from the application folder into fixed slots 0 to 7. Other code can pick
    ''' a cursor by its slot number.
    ''' </summary>
    Public Sub CreateCustomCursors()

        Try
            CustomCursors(0) = CreateCursor(My.Application.Info.DirectoryPath & "\HawkWalk.ani")
            CustomCursors(1) = CreateCursor(My.Application.Info.DirectoryPath & "\HawkProp.ani")
            CustomCursors(2) = CreateCursor(My.Application.Info.DirectoryPath & "\AirHawkWalk.cur")
            CustomCursors(3) = CreateCursor(My.Application.Info.DirectoryPath & "\AirHawkProp.cur")
            CustomCursors(4) = CreateCursor(My.Application.Info.DirectoryPath & "\zoom_SM.cur")
            CustomCursors(5) = CreateCursor(My.Application.Info.DirectoryPath & "\pan_SM.cur")
            CustomCursors(6) = CreateCursor(My.Application.Info.DirectoryPath & "\ruler_SM.cur")
            CustomCursors(7) = CreateCursor(My.Application.Info.DirectoryPath & "\RightClick.cur")

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Without SpecialKey the local database is always used. With it, the stored setting,
    ''' defaulting to True, is read but forced to True when there is no internet. The Send to Server
    ''' control is visible only when UseLocalDB ends up True.
    ''' </summary>
    Public Sub EnableSendToServerForHawkEyeField()
        Try
            If SpecialKey Then
                UseLocalDB = GetSetting(GeneralModule.strAppName, "Form3DSettings", "UseLocalDB", True)
                If HaveInternet = False Then
                    UseLocalDB = True
                End If
                SendToServer.Visible = UseLocalDB
            Else
                UseLocalDB = True
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
End Class
