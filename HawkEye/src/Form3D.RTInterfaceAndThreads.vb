' Sets up the Form3D interface for the Field, RT viewer and NAV usages, works out NAV flow-rate
' and RPM read-outs, stores and restores chart axis ranges, and starts the background threads that
' pull trajectory, survey-analysis, well-list and time-log data. Each setup routine looks at
' intViewer and, for NAV, User.Role, and then removes, adds or hides tab pages and ribbon
' controls. GetMinMaxForCharts writes eight pipe-separated axis limits into
' CurProject.GridSettings, and SetMinMaxForCharts reads them back in the same order. The thread
' starters share the ConnectedToWITSML and ReadOPCData flags and curJob's uids.
' GetObjWellsFromServer can clear ConnectedToWITSML, and the starters that check that flag then
' return early.
Imports HawkEyeCommandLine
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.Common.Cameras
Imports Ab3d.Cameras
Imports Ab3d.DirectX.Models
Imports System.Math
Imports Ab3d.Visuals
Imports Ab3d.Meshes

Imports Ab3d.Controls
Imports NAVManger

Imports System.Management
Imports EXCEL = Microsoft.Office.Interop.Excel
Imports KMLEncoder
Imports Geo_Hawk
Imports HawkEye.WorkWithWS2
Imports Gnostice.Documents
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Imports System.Data.OleDb
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Media.Color
Imports GemBox.Spreadsheet
Imports <xmlns:ns="http://www.opengis.net/gml/3.2.1">
Imports <xmlns:gml="http://www.opengis.net/gml/3.2.1">
Imports Ab3d.PowerToys


Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs only in NAV usage. It fills the rotate and slide read-outs from the stroke text boxes,
    ''' but only when the first two rotate boxes and the first two slide boxes are non-blank. The
    ''' third box of each set is not tested for blankness. A pump's strokes count only when its
    ''' checkbox is ticked; otherwise that pump contributes 0.
    ''' </summary>
    Public Sub UpdateNavCalcValues()
        If intViewer = TypeUsage.NAV Then
            Dim intStroke1 As Integer
            Dim intStroke2 As Integer
            Dim intStroke3 As Integer
            Dim MRPM As Double
            Dim slideStroke1 As Integer
            Dim slideStroke2 As Integer
            Dim slideStroke3 As Integer
            ' This is set before the blank-box guard, so slide string RPM reads 0 even when the
            ' calculation below is skipped.
            Slide_StringRPM.Text = 0

            If Rotate_Stroke1.Text.Trim() <> "" AndAlso Rotate_Stroke2.Text.TrimEnd() <> "" Then
                If Slide_Stroke1.Text.Trim <> "" AndAlso (Slide_Stroke2.Text.TrimEnd() <> "") Then
                    Try
                        ' IIf evaluates both of its arguments, so each stroke text box is read
                        ' even when its pump is unchecked. Only the chosen value is kept.
                        intStroke1 = IIf(chkStroke1.Checked = True, GetIntergerFromTextbox(Rotate_Stroke1), 0)
                        intStroke2 = IIf(chkStroke2.Checked = True, GetIntergerFromTextbox(Rotate_Stroke2), 0)
                        intStroke3 = IIf(chkStroke3.Checked = True, GetIntergerFromTextbox(Rotate_Stroke3), 0)
                        Rotate_Calc_FlowRate.Text = Format(CalculateFlowRateForNav(intStroke1, intStroke2, intStroke3), "0.00")
                        ' Motor RPM is RevPerGal times the flow rate parsed back from its
                        ' formatted text, so it uses the flow rate rounded to two decimals. For
                        ' example, RevPerGal 0.5 and a flow rate of 400.00 give 200.00.
                        Rotate_Calc_MotorRPM.Text = Format(curDrillingSP.RevPerGal * CDbl(Rotate_Calc_FlowRate.Text), "0.00")
                        ' Rotating bit RPM is string RPM plus motor RPM, so a string RPM of 60
                        ' with the 200.00 above gives 260.00. A blank or non-numeric
                        ' Rotate_StringRPM makes CDbl throw, and the catch below handles it.
                        MRPM = CDbl(Rotate_StringRPM.Text) + CDbl(Rotate_Calc_MotorRPM.Text)
                        Rotate_Calc_BitRPM.Text = Format(MRPM, "0.00")

                        slideStroke1 = IIf(chkStroke1.Checked = True, GetIntergerFromTextbox(Slide_Stroke1), 0)
                        slideStroke2 = IIf(chkStroke2.Checked = True, GetIntergerFromTextbox(Slide_Stroke2), 0)

                        slideStroke3 = IIf(chkStroke3.Checked = True, GetIntergerFromTextbox(Slide_Stroke3), 0)
                        Slide_Calc_FlowRate.Text = Format(CalculateFlowRateForNav(slideStroke1, slideStroke2, slideStroke3), "0.00")
                        Slide_Calc_MotorRPM.Text = Format(curDrillingSP.RevPerGal * CDbl(Slide_Calc_FlowRate.Text), "0.00")
                        ' Slide bit RPM copies motor RPM unchanged, matching the zero slide string
                        ' RPM set at the top.
                        Slide_Calc_BitRPM.Text = Slide_Calc_MotorRPM.Text
                    Catch ex As Exception
                        ' Errors are only logged; a message box appears only when DebugMode is on.
                        LogException(ex, "", "")
                        If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "UpdateNavCalcValues")
                    End Try
                End If
            End If


        End If
    End Sub


    ''' <summary>
    ''' Applies only in Field usage. It strips the real-time, NAV, alert, EDR, set-point and curve
    ''' pages. The well-planning ribbon tab stays only when ThisHawkeye is Wellplanning.
    ''' </summary>
    Public Sub SetupInterfacesForHawkEyeField()
        Try

            If intViewer = TypeUsage.Field Then
                mnuSaveData.BackgroundImage = My.Resources.SaveSurveys48
                c1Ribbon1.TabPages.Remove(rbRTTab)
                If Not ThisHawkeye = TypeHawkeye.Wellplanning Then
                    c1Ribbon1.TabPages.Remove(rbWPTab)
                End If
                RightTab.TabPages.Remove(tabDrillingSetPts1)
                RightTab.TabPages.Remove(tabAlertsRT)
                RightTab.TabPages.Remove(tabEDRData)
                RightTab.TabPages.Remove(tabNAVManager)
                LeftTab.TabPages.Remove(TabSetPoints)
                LeftTab.TabPages.Remove(TabCurves)
                OnOffGradientControls3DTabpage(False)
                ' The three curve radio buttons are hidden just below, so radProjection moves into
                ' the position radVirtualCurve held.
                radProjection.Left = radVirtualCurve.Left
                radVirtualCurve.Visible = False
                radDrillCurve.Visible = False
                radBackboneCurve.Visible = False
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "SetupInterfacesForHawkEyeField")
        End Try
    End Sub
    ''' <summary>
    ''' Shows or hides the gradient-channel label and combo together.
    ''' </summary>
    Public Sub OnOffGradientControls3DTabpage(blnvalue As Boolean)
        lblGradChannel.Visible = blnvalue
        cmbGradientChannel.Visible = blnvalue
        If blnvalue = False Then
            ' chkShowGauges3d is moved only when hiding. Showing the controls again leaves it at
            ' chkShowSlides3d's position.
            chkShowGauges3d.Left = chkShowSlides3d.Left
        End If
    End Sub
    ''' <summary>
    ''' Shows or hides the three target-frame checkboxes together.
    ''' </summary>
    Public Sub OnOffTaretFrameControls(blnvalue As Boolean)
        chkFloatFrame.Visible = blnvalue
        chkStaticFrame.Visible = blnvalue
        chkUseHighSideForFrame.Visible = blnvalue
    End Sub
    ''' <summary>
    ''' Handler that copies a checkbox state into AutoBlockHeighFlag. A sender that is not a
    ''' CheckBox makes CType throw InvalidCastException.
    ''' </summary>
    Public Sub UseAutoBlkFind(Sender As Object, e As System.EventArgs)
        Dim ChkBox As CheckBox = CType(Sender, CheckBox)
        AutoBlockHeighFlag = ChkBox.Checked
    End Sub
    ''' <summary>
    ''' Applies to every usage except Field. It first strips the controls common to all non-field
    ''' usages, then branches on intViewer for RTViewer and NAV. Next it builds the RT/NAV group on
    ''' the home ribbon. For NAV it then applies the tab layout for the user's role, and at the end
    ''' it removes the EDR tab and hides the projection and plot controls.
    ''' </summary>
    Public Sub SetupInterfacesForHawkEyeRT()
        Try

            If intViewer <> TypeUsage.Field Then
                pnlWinSurv3.Visible = False
                c1Ribbon1.TabPages.Remove(rbRTTab)
                btnTVDMenu.Visible = False
                scrMD.Visible = False
                mnuSaveData.BackgroundImage = My.Resources.SendToServer48
                c1Ribbon1.TabPages.Remove(rbWPTab)
                RightTab.TabPages.Remove(tabTF)

                ' Usages other than RTViewer and NAV get only the common removals and the shared
                ' steps after this Select.
                Select Case intViewer


                    Case TypeUsage.RTViewer
                        LeftTab.TabPages.Remove(TabSetPoints)
                        OnOffGradientControls3DTabpage(False)
                        OnOffTaretFrameControls(False)
                        rbRTLog.Visible = True
                    Case TypeUsage.NAV
                        ' NAV loads environment data and drilling set points from the database
                        ' before its gradient and target-frame controls are shown.
                        LoadEnvFromDatabase()
                        LoadDrillingSetPts()
                        OnOffGradientControls3DTabpage(True)
                        OnOffTaretFrameControls(True)
                        rbRTLog.Visible = False
                End Select
                ' A WinForms control has a single parent, so adding the existing ribbon controls
                ' here moves them out of wherever they sat before. The new label has AutoSize off,
                ' so it keeps a fixed 100 by 56 size.
                With FlowLayoutHome.Controls
                    Dim lb As New Label
                    lb.Text = "RT/NAV MGMT>"
                    lb.TextAlign = ContentAlignment.MiddleLeft
                    lb.Font = New Font("Arial", 14, FontStyle.Bold)
                    lb.AutoSize = False
                    lb.Size = New Size(100, 56)
                    .Add(lb)
                    .Add(rbConfig)
                    .Add(rbGetBHA)
                    .Add(rbSimulator)
                    .Add(pnlRTSettings)
                    ' The Nudge button is re-imaged and its group and checkbox are retitled before
                    ' it joins the flow layout.
                    Nudge.BackgroundImage = My.Resources.NudgeCal_48
                    QUIJAPROJECTIONGROUP.Text = "Nudge Calculator"
                    chkQuijaAutoCalc2.Text = "Calculate and Display"
                    Nudge.Visible = True

                    .Add(Nudge)
                End With

                LeftTab.TabPages.Remove(TabCurves)
                If intViewer = TypeUsage.NAV Then
                    LeftTab.TabPages.Remove(TabParameters)
                    HideNotforNAVControls(intViewer)
                End If

                Select Case intViewer
                    Case TypeUsage.NAV
                        LayoutReadings.Dock = DockStyle.Fill
                    Case TypeUsage.RTViewer
                        ' RTViewer places LayoutReadings in cell (0,0) of TableLayoutReadings. NAV
                        ' leaves it in its current parent and only docks it to fill.
                        TableLayoutReadings.Controls.Add(LayoutReadings, 0, 0)
                        LayoutReadings.Dock = DockStyle.Fill
                        radBackboneCurve.Visible = False
                        radVirtualCurve.Visible = False
                        radDrillCurve.Visible = False
                End Select

                Select Case intViewer
                    Case TypeUsage.NAV
                        ' Driller and superintendent users get the set-point page selected, and
                        ' they keep tabDrillerSP only when UpdateDrillerInterface is set.
                        ' Directional drillers get tabDrillerSP selected instead. Every other role
                        ' only loses the alert and NAV-manager pages.
                        Select Case User.Role
                            Case NAVROLE.NAVDrillerUser, NAVROLE.NAVSuperintendant
                                SplitInPnlSetPts.SplitterDistance = 160
                                ' The page is added back only when absent, so calling this setup
                                ' again does not add a duplicate tab.
                                If Not LeftTab.TabPages.Contains(TabSetPoints) Then
                                    LeftTab.TabPages.Add(TabSetPoints)
                                End If
                                LeftTab.SelectedTab = TabSetPoints
                                RightTab.SelectedTab = tabGauges
                                If Not UpdateDrillerInterface Then
                                    With LeftTab.TabPages
                                        .Remove(tabDrillerSP)
                                    End With
                                End If
                                With RightTab.TabPages
                                    .Remove(TabAlert)
                                    .Remove(tabAlertsRT)
                                    .Remove(tabNAVManager)
                                End With
                            Case NAVROLE.NAVDirectionalDriller
                                SplitInPnlSetPts.SplitterDistance = 160
                                LeftTab.TabPages.Remove(tabDrillingSetPts1)
                                If Not LeftTab.TabPages.Contains(tabDrillerSP) Then
                                    LeftTab.TabPages.Add(tabDrillerSP)
                                End If
                                LeftTab.SelectedTab = tabDrillerSP
                                RightTab.SelectedTab = tabGauges
                                ' With UpdateDDInterface False, a directional driller also loses
                                ' TabSetPoints and seven right-hand pages. With it True, those
                                ' pages, including the alert tabs, stay.
                                If Not UpdateDDInterface Then
                                    With LeftTab.TabPages
                                        .Remove(TabSetPoints)
                                    End With
                                    With RightTab.TabPages
                                        .Remove(tabLadderPlot)
                                        .Remove(TabAlert)
                                        .Remove(tabAlertsRT)
                                        .Remove(tabNAVManager)
                                        .Remove(tabDrillingSetPts1)
                                        .Remove(TabMY)
                                        .Remove(tabTF)
                                    End With
                                End If
                            Case Else
                                With RightTab.TabPages
                                    .Remove(TabAlert)
                                    .Remove(tabAlertsRT)
                                    .Remove(tabNAVManager)
                                End With
                        End Select
                        ' Separate from the tab rules: only these roles lose the plan and
                        ' take-control buttons, the roles whose clicks on them are turned away.
                        Select Case User.Role
                            Case NAVROLE.NAVSuperviserUser, NAVROLE.NAVDirectionalDriller, NAVROLE.NAVSalePerson
                                btnActivePlan.Visible = False
                                btnTakeControl.Visible = False

                        End Select

                    ' RTViewer swaps TabMY for the proximity and ladder-plot pages.
                    Case TypeUsage.RTViewer
                        With RightTab.TabPages
                            .Remove(TabMY)
                            .Add(tabProximity)
                            .Add(tabLadderPlot)
                        End With
                End Select
                ' This runs for both RTViewer and NAV, after the role layout.
                RightTab.TabPages.Remove(tabEDRData)
                radProjection.Visible = False
                btnPlot1.Visible = False
                btnPlot2.Visible = False
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "SetupInterfacesForHawkEyeRT")
        End Try
    End Sub

    ''' <summary>
    ''' blnEnabled is False only when TU equals QuijaProjection, and the controls are hidden only
    ''' when intViewer is also NAV. The NAV branch above passes intViewer as TU, so there the
    ''' controls hide only if TypeUsage.NAV equals QuijaProjection.
    ''' </summary>
    Public Sub HideNotforNAVControls(TU As Integer)
        Dim blnEnabled As Boolean = (TU <> TypeUsage.QuijaProjection)
        If intViewer = TypeUsage.NAV Then
            LeftTab.TabPages.Remove(TabParameters)
            grpProjections.Visible = blnEnabled
            pnlRTPlayback.Visible = blnEnabled
            Panel68.Visible = blnEnabled
            rbWellPlanning.Visible = blnEnabled
            pnlFormationMover.Visible = blnEnabled

        End If
        ' rbRTTab is hidden for every usage, outside the NAV check.
        rbRTTab.Visible = False
    End Sub

    ''' <summary>
    ''' Applies axis ranges stored in CurProject.GridSettings, which GetMinMaxForCharts writes. The
    ''' order is VSP left min, left max, bottom min, bottom max, then the same four for the top
    ''' view. For example, "0|5000|-100|2000|-500|500|-500|500" fixes both charts. Automatic scaling
    ''' is switched off first so the fixed limits hold.
    ''' </summary>
    Public Sub SetMinMaxForCharts()
        Try
            ' A blank or all-space setting returns before any axis is changed or any chart is
            ' refreshed.
            If CurProject.GridSettings.Trim = "" Then Exit Sub
            Dim strGrid As String = CurProject.GridSettings
            Dim Grid As String()
            If Not strGrid = "" Then
                Grid = strGrid.Split("|")
                ' An upper bound below 7 means fewer than eight fields, and then no axis changes.
                ' Fields past the eighth are ignored. A non-numeric field throws into the catch
                ' after Automatic has already been switched off, so both refresh calls are
                ' skipped.
                If Not Grid.GetUpperBound(0) < 7 Then
                    TChartVSP.Axes.Left.Automatic = False
                    TChartVSP.Axes.Bottom.Automatic = False
                    TChartTopView.Axes.Left.Automatic = False
                    TChartTopView.Axes.Bottom.Automatic = False

                    TChartVSP.Axes.Left.Minimum = CDbl(Grid(0))
                    TChartVSP.Axes.Left.Maximum = CDbl(Grid(1))
                    TChartVSP.Axes.Bottom.Minimum = CDbl(Grid(2))
                    TChartVSP.Axes.Bottom.Maximum = CDbl(Grid(3))

                    TChartTopView.Axes.Left.Minimum = CDbl(Grid(4))
                    TChartTopView.Axes.Left.Maximum = CDbl(Grid(5))
                    TChartTopView.Axes.Bottom.Minimum = CDbl(Grid(6))
                    TChartTopView.Axes.Bottom.Maximum = CDbl(Grid(7))
                End If
            End If

            ' The refresh still runs when the string has fewer than eight fields.
            TChartTopView.Refresh()
            TChartVSP.Refresh()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the string that SetMinMaxForCharts parses, in the same field order. There is no
    ''' trailing separator, so Split gives exactly eight fields. The &amp; operator turns each
    ''' Double into text using the current culture.
    ''' </summary>
    Public Sub GetMinMaxForCharts()
        Try

            Dim strGrid As String = ""
            strGrid += TChartVSP.Axes.Left.Minimum & "|"
            strGrid += TChartVSP.Axes.Left.Maximum & "|"
            strGrid += TChartVSP.Axes.Bottom.Minimum & "|"
            strGrid += TChartVSP.Axes.Bottom.Maximum & "|"


            strGrid += TChartTopView.Axes.Left.Minimum & "|"
            strGrid += TChartTopView.Axes.Left.Maximum & "|"
            strGrid += TChartTopView.Axes.Bottom.Minimum & "|"
            strGrid += TChartTopView.Axes.Bottom.Maximum
            CurProject.GridSettings = strGrid

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Does nothing when the job has no trajectory uid. The uid is captured into ID before the
    ''' thread starts, so CheckTrajectory receives the value as it was at this call. Each call
    ''' starts a fresh thread and overwrites ThreadTraj. The thread uses the en-US culture and runs
    ''' as a background thread, so it does not keep the process alive.
    ''' </summary>
    Public Sub RunThreadTraj()
        If curJob.trajuid = "" Then Exit Sub
        Dim ID As String = curJob.trajuid
        ThreadTraj = New Threading.Thread(New ParameterizedThreadStart(AddressOf CheckTrajectory))
        ThreadTraj.CurrentCulture = New Globalization.CultureInfo("en-US", True)
        ThreadTraj.SetApartmentState(Threading.ApartmentState.STA)
        ThreadTraj.IsBackground = True
        ThreadTraj.Start(ID)
    End Sub

    Public Sub CreateThread_NewSurveyPosted(StartSurvey As Double, EndSurvey As Double)


        ' The nested If exits only when ReadOPCData and ConnectedToWITSML are both False; either
        ' one being True lets the fetch start.
        If Not ReadOPCData Then If Not ConnectedToWITSML Then Exit Sub
        Try
            ' A thread created in this block is unstarted and therefore not alive, so the next
            ' block replaces it straight away. If the previous thread is still running, neither
            ' block replaces it, and Start on a started thread raises ThreadStateException, which
            ' the catch logs.
            If ThreadNewSurveyPosted Is Nothing Then
                ThreadNewSurveyPosted = New System.Threading.Thread(New ParameterizedThreadStart(AddressOf GetDataAnalysisFromServer))
                ThreadNewSurveyPosted.CurrentCulture = New Globalization.CultureInfo("en-US", True)
                ThreadNewSurveyPosted.SetApartmentState(Threading.ApartmentState.MTA)
            End If
            If Not (ThreadNewSurveyPosted.IsAlive) Then
                ThreadNewSurveyPosted = New System.Threading.Thread(New ParameterizedThreadStart(AddressOf GetDataAnalysisFromServer))
                ThreadNewSurveyPosted.CurrentCulture = New Globalization.CultureInfo("en-US", True)
                ThreadNewSurveyPosted.SetApartmentState(Threading.ApartmentState.MTA)
            End If
            ' The element order must match what GetDataAnalysisFromServer unpacks: start survey,
            ' end survey, wellbore uid, time-log uid.
            Dim arr As Object() = New Object() {StartSurvey, EndSurvey, curJob.wbuid, curJob.timeloguid}
            ThreadNewSurveyPosted.IsBackground = True
            ThreadNewSurveyPosted.Start(arr)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "CreateThread_NewSurveyPosted")
        End Try
    End Sub

    ''' <summary>
    ''' Starts the same worker as CreateThread_NewSurveyPosted with the same argument array, but on
    ''' an STA thread.
    ''' </summary>
    Public Sub CreateThreadToGetSurveysAnalyis(StartSurvey As Double, EndSurvey As Double)
        If Not ReadOPCData Then If Not ConnectedToWITSML Then Exit Sub
        Try
            ' OrElse binds looser than AndAlso, and the bitwise And tests the Unstarted flag. So a
            ' new thread is made when there is none, or when the old one has started and finished.
            ' An existing unstarted thread is reused. For a live thread, SetApartmentState or
            ' Start throws ThreadStateException into the catch.
            If ThreadSurveyAnalysis Is Nothing OrElse (ThreadSurveyAnalysis.ThreadState And Threading.ThreadState.Unstarted) = 0 AndAlso Not ThreadSurveyAnalysis.IsAlive Then
                ThreadSurveyAnalysis = New System.Threading.Thread(New ParameterizedThreadStart(AddressOf GetDataAnalysisFromServer))
            End If
            Dim arr As Object() = New Object() {StartSurvey, EndSurvey, curJob.wbuid, curJob.timeloguid}
            ThreadSurveyAnalysis.CurrentCulture = New Globalization.CultureInfo("en-US", True)
            ThreadSurveyAnalysis.SetApartmentState(Threading.ApartmentState.STA)
            ThreadSurveyAnalysis.IsBackground = True
            ThreadSurveyAnalysis.Start(arr)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "CreateThreadToGetSurveysAnalyis")
        End Try
    End Sub

    ''' <summary>
    ''' Worker entry point. It unpacks the four-element array built by the two starters above. An
    ''' array shorter than four raises IndexOutOfRangeException, which is logged. Only the survey
    ''' range is passed on to BuildSurveysAnalysisData, along with this method's name, True, and two
    ''' dates that start at DefaultDate.
    ''' </summary>
    Public Sub GetDataAnalysisFromServer(arr As Object())
        Try
            Dim StartSurvey As Double = arr(0)
            Dim EndSurvey As Double = arr(1)
            Dim wbuid As String = arr(2)
            Dim timelogDUid As String = arr(3)
            Dim mindate1 As Date = DefaultDate
            Dim maxdate1 As Date = DefaultDate
            BuildSurveysAnalysisData(StartSurvey, EndSurvey, "GetDataAnalysisFromServer", True, mindate1, maxdate1)

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "GetDataAnalysisFromServer")
        End Try
    End Sub 'GetDataAnalysisFromServer

    ''' <summary>
    ''' Returns when not connected. Otherwise every call starts a new well-list thread and replaces
    ''' ThreadObjWells, without checking whether an earlier one is alive.
    ''' </summary>
    Public Sub CreateThreadToGetObjWells()

        If Not ConnectedToWITSML Then Exit Sub
        Try
            ThreadObjWells = New System.Threading.Thread(New Threading.ThreadStart(AddressOf GetObjWellsFromServer))
            ThreadObjWells.CurrentCulture = New Globalization.CultureInfo("en-US", True)
            ThreadObjWells.SetApartmentState(Threading.ApartmentState.STA)
            ThreadObjWells.IsBackground = True
            ThreadObjWells.Start()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "CreateThreadToGetObjWells")
        End Try
    End Sub

    ''' <summary>
    ''' Requests the "wells" object for curJob.welluid. A Nothing result, or one with no wells, sets
    ''' ConnectedToWITSML to False, which makes the starters that test that flag exit early
    ''' afterwards. objWells is replaced only by a non-empty result and otherwise keeps its earlier
    ''' value.
    ''' </summary>
    Public Sub GetObjWellsFromServer()

        If Not ConnectedToWITSML Then Exit Sub
        Dim allwells As WITSML_1_3_1_1.obj_wells = Nothing
        Try
            allwells = GetDataFromServer(curJob.welluid, "", "", "", "wells", "")

            If allwells Is Nothing OrElse allwells.well Is Nothing OrElse allwells.well.Count = 0 Then
                ConnectedToWITSML = False
            Else

                objWells = allwells
            End If
            ' Runs whether or not wells came back, but is skipped if GetDataFromServer throws.
            QueryCriticalDataForTimeLog()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace, "GetObjWellsFromServer")
        End Try


    End Sub
    ''' <summary>
    ''' Needs both curMinDate and curMaxDate set, meaning neither is Date.MinValue. Data goes into a
    ''' folder under FolderRTJob named from the time-log uid after CheckValidFileName. If the folder
    ''' still does not exist after CreateDirectory, nothing starts. Each call starts a new thread
    ''' without checking whether ThreadTime is still running.
    ''' </summary>
    Public Sub CreateThreadForTimeLog()
        If curMinDate = Date.MinValue OrElse curMaxDate = Date.MinValue Then Exit Sub
        Dim uidname As String = CheckValidFileName(curJob.timeloguid)
        Dim FolderADTTemp As String = FolderRTJob & "\" & uidname
        Try
            If Not IO.Directory.Exists(FolderADTTemp) Then
                IO.Directory.CreateDirectory(FolderADTTemp)
            End If
            If Not IO.Directory.Exists(FolderADTTemp) Then Exit Sub
            ' Both dates are cut to midnight of their day, so 14:35 on a given day becomes 00:00
            ' that same day.
            Dim mindate As Date = New Date(curMinDate.Year, curMinDate.Month, curMinDate.Day)
            Dim maxdate As Date = New Date(curMaxDate.Year, curMaxDate.Month, curMaxDate.Day)
            Dim bln As Boolean = False
            ' CheckAllTblLogDetail receives the start date, end date, wellbore uid, time-log uid
            ' and a False flag, in that order.
            Dim arr As Object() = New Object() {mindate, maxdate, curJob.wbuid, curJob.timeloguid, bln}
            ThreadTime = New System.Threading.Thread(New ParameterizedThreadStart(AddressOf CheckAllTblLogDetail))
            ThreadTime.CurrentCulture = New Globalization.CultureInfo("en-US", True)
            ThreadTime.SetApartmentState(Threading.ApartmentState.STA)
            ThreadTime.IsBackground = True
            ThreadTime.Start(arr)
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors CreateThreadForTimeLog for the second time log. It uses curMinDate2, curMaxDate2,
    ''' timelog2uid and its own folder, with the same midnight truncation and the same five-element
    ''' argument array.
    ''' </summary>
    Public Sub CreateThreadForSecondTimeLog()


        If curMinDate2 = Date.MinValue OrElse curMaxDate2 = Date.MinValue Then Exit Sub
        Dim uidname As String = CheckValidFileName(curJob.timelog2uid)

        Dim FolderADTTemp2 As String = FolderRTJob & "\" & uidname
        Try

            If Not IO.Directory.Exists(FolderADTTemp2) Then
                IO.Directory.CreateDirectory(FolderADTTemp2)
            End If
            If Not IO.Directory.Exists(FolderADTTemp2) Then Exit Sub
            Dim mindate As Date = New Date(curMinDate2.Year, curMinDate2.Month, curMinDate2.Day)
            Dim maxdate As Date = New Date(curMaxDate2.Year, curMaxDate2.Month, curMaxDate2.Day)
            Dim bln As Boolean = False
            Dim arr As Object() = New Object() {mindate, maxdate, curJob.wbuid, curJob.timelog2uid, bln}
            ' While the previous fetch is still alive, the new request is skipped.
            If ThreadTime2 Is Nothing OrElse Not ThreadTime2.IsAlive Then
                ThreadTime2 = New System.Threading.Thread(New ParameterizedThreadStart(AddressOf CheckAllTblLogDetail))
                ThreadTime2.CurrentCulture = New Globalization.CultureInfo("en-US", True)
                ThreadTime2.SetApartmentState(Threading.ApartmentState.STA)
                ThreadTime2.IsBackground = True
                ThreadTime2.Start(arr)
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try


    End Sub

End Class
