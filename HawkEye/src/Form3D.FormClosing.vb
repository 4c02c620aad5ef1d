' Starts the background work of the 3D form, fills its tool table, lays out its bit-projection and
' sight controls, and runs the form's two-stage shutdown. CreateThreadForRTSlide and
' RunThreadForDepth start worker threads. SetupBitProjection, ReDrawSightImages and
' DrawCompassSights resize and place controls, or render images to disk, according to
' GeneralModule.intViewer. FormClosing can still cancel the close; otherwise it saves settings,
' shows the splash screen with a status line, clears the loop flags, calls Main_Quit and stops the
' viewer timers. FormClosed then disposes the timers and deletes temp files. It runs either
' CheckSecurity or ReleaseMemory, depending on flagEndProgram, and ends the process.
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports GaugeProject
Imports NAVManager

Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Created by CallShineItDll the first time it runs, then reused; ShowGaugeEditor does nothing
    ''' until this exists.
    ''' </summary>
    Private newCls As OutputGauge

    Friend WithEvents ISCWSADataSet As Global.HawkEye.ISCWSADataSet
    Friend WithEvents TOOLDESCRIPTIONTableAdapter As Global.HawkEye.ISCWSADataSetTableAdapters.TOOLDESCRIPTIONTableAdapter
    Friend WithEvents chkBitAutoCalc2 As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Public WithEvents picCompass As System.Windows.Forms.PictureBox
    Public WithEvents picSight As System.Windows.Forms.PictureBox
    Friend WithEvents grpExtension As System.Windows.Forms.GroupBox
    Friend WithEvents pnlBitProjection As System.Windows.Forms.Panel

    ''' <summary>
    ''' Starts only in NAV mode, with slide retrieval on, valid sliding input, a chosen work curve
    ''' and at least two surveys on it. At most one thread is ever started here: once ThreadRTSlide
    ''' is set, later calls skip the start.
    ''' </summary>
    Public Sub CreateThreadForRTSlide()
        Try
            If GeneralModule.intViewer <> TypeUsage.NAV Then Exit Sub
            If RunGetSlidings = False Then Exit Sub
            If LT_Viewer.CheckValidInputForRTSliding = False Then Exit Sub
            If indexWorkCurve = -1 Then Exit Sub
            ' A curve with zero or one survey has no measured-depth interval to analyse.
            If CurXSurveys.Item(indexWorkCurve).XSurvey.Count <= 1 Then Exit Sub
            ' sMD and eMD are the first and last survey depths of the work curve; surveys at 1000,
            ' 1090 and 1180 give 1000 and 1180.
            Dim sMD = CurXSurveys.Item(indexWorkCurve).XSurvey(0).MD
            Dim eMD = CurXSurveys.Item(indexWorkCurve).XSurvey(CurXSurveys.Item(indexWorkCurve).XSurvey.Count - 1).MD

            Dim objThreadArgs As Object() = {sMD, eMD, maxsurveys}
            If ThreadRTSlide Is Nothing Then
                ' IsBackground is left at its default here, so unlike ThreadDepth this is a
                ' foreground thread.
                ThreadRTSlide = New Thread(
                    Sub()
                        GetSlideDataFromNAVSurveysAnalysis()
                    End Sub
                )

                ' A thread's culture is not copied between threads. It must be set explicitly.
                ThreadRTSlide.CurrentCulture = New CultureInfo("en-US", True)
                ' SetApartmentState has to come before Start; calling it on a started thread
                ' throws.
                ThreadRTSlide.SetApartmentState(ApartmentState.STA)
                ThreadRTSlide.Start() ' the computed Task parameters will be brought from the caller's mem. object.
            End If

        Catch ex As Exception
            ' Errors are only logged; the message box appears only in DebugMode.
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "CreateThreadForRTSlide")
        Finally
        End Try
    End Sub

    Public Sub RunThreadForDepth()
        ' A zero bound counts as "not set", so either bound at 0 means no depth check is started.
        If curMinDepth = 0 OrElse curMaxDepth = 0 Then Exit Sub

        ' The job folder name is the depth log uid passed through CheckValidFileName, placed under
        ' FolderRTJob.
        Dim curSubFolder As String = LT_Viewer.CheckValidFileName(LT_Viewer.curJob.depthloguid)
        Dim strCurrentProjectFolder As String = LT_Viewer.FolderRTJob & "\" & curSubFolder

        Try
            If Not Directory.Exists(strCurrentProjectFolder) Then
                Directory.CreateDirectory(strCurrentProjectFolder)
            End If
            ' Checked again after CreateDirectory; a creation failure throws and lands in the
            ' Catch instead.
            If Directory.Exists(strCurrentProjectFolder) Then
                Dim minD = curMinDepth
                Dim maxD = curMaxDepth
                ' The worker gets one Object array holding min depth, max depth, wellbore uid,
                ' depth log uid and False, in that order. The bounds are copied at this moment, so
                ' later changes to curMinDepth and curMaxDepth don't reach it.
                Dim objThreadArgs As Object() = {minD, maxD, curJob.wbuid, curJob.depthloguid, False}

                ' A new Thread is built on every call and replaces the ThreadDepth reference.
                ThreadDepth = New Thread(New ParameterizedThreadStart(AddressOf LT_Viewer.CheckAllTblLogDetail))

                ' A thread's culture is not copied between threads. It must be set explicitly.
                ThreadDepth.CurrentCulture = New CultureInfo("en-US", True)
                ThreadDepth.SetApartmentState(ApartmentState.STA)
                ' As a background thread it does not keep the process alive once the foreground
                ' threads end.
                ThreadDepth.IsBackground = True
                ThreadDepth.Start(objThreadArgs)
            End If

        Catch ex As Exception
            GeneralModule.LogException(ex)
        End Try
    End Sub

    Public Sub GetToolsData()
        Try
            ' The connection string is the strSQLLocalDB prefix plus the ISCWSA.mdf file in the
            ' application folder. A failure is only logged and leaves the table as it was.
            Me.TOOLDESCRIPTIONTableAdapter.Connection.ConnectionString = strSQLLocalDB & ApplicationPath & "\ISCWSA.mdf"
            Me.TOOLDESCRIPTIONTableAdapter.Fill(Me.ISCWSADataSet.TOOLDESCRIPTION)

        Catch ex As Exception
            GeneralModule.LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when KeyID equals any of the nine listed IDs and False for any other value; the
    ''' optional flag only tests the first three of them earlier.
    ''' </summary>
    Public Function IsSpecialKey(Optional CheckDavidKey As Boolean = False) As Boolean
        If CheckDavidKey Then
            Select Case GeneralModule.KeyID
                Case "1953184514", "1951181560", "311381232"
                    Return True
                Case Else
            End Select
        End If

        Select Case GeneralModule.KeyID
            Case "1953184514", "1951181560", "311381232"
                Return True
            Case "1769690888", "1392968743", "222672311"
                Return True
            Case "1720110094", "891835423", "316117307"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Field mode shows the auto-calc box unchecked, sets the auto flag to 0 and hides the
    ''' extension group. RTViewer forces auto mode on, hides the box and shows the extension group
    ''' under the panel. NAV turns auto off and hides the extension group, leaving the layout alone.
    ''' </summary>
    Public Sub SetupBitProjection()
        Try
            If GeneralModule.intViewer = TypeUsage.Field Then
                chkBitAutoCalc2.Visible = True

                ClassProjection.BitProjAutoFlag = 0
                chkBitAutoCalc2.Checked = False

                grpExtension.Visible = False
                ' The group ends 5 pixels below the projection panel; a panel bottom of 140 gives
                ' a height of 145.
                BittoSensorGroup.Height = pnlBitProjection.Bottom + 5
            Else
                If GeneralModule.intViewer = TypeUsage.RTViewer Then
                    ' In RTViewer mode the flag and checkbox change only when ClassProjection
                    ' exists, but the layout below is applied either way.
                    If Not ClassProjection Is Nothing Then
                        chkBitAutoCalc2.Visible = False

                        ClassProjection.BitProjAutoFlag = 1
                        chkBitAutoCalc2.Checked = True
                    End If

                    ' The panel is pinned at 25 and the extension group is stacked right under it.
                    ' A panel 100 high gives an extension top of 125, and the outer group ends
                    ' where the extension ends.
                    pnlBitProjection.Top = 25
                    grpExtension.Visible = True
                    grpExtension.Top = pnlBitProjection.Bottom
                    BittoSensorGroup.Height = grpExtension.Bottom

                ElseIf GeneralModule.intViewer = TypeUsage.NAV Then
                    If Not ClassProjection Is Nothing Then
                        ClassProjection.BitProjAutoFlag = 0
                    End If
                    grpExtension.Visible = False
                End If

            End If

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "SetupBitProjection")
        End Try
    End Sub

    Public Sub ReDrawSightImages()
        Try
            ' Renders at scale 4 on a 2240-pixel square box. The shared DrawingWorkingSight flag
            ' is set before each SaveSightImage call, so the two passes see True and then False.
            PictureScale = 4
            Dim sz As Size = New Size(2240, 2240)
            picSight.Size = sz

            DrawingWorkingSight = True
            SaveSightImage(picSight, True)
            DrawingWorkingSight = False
            SaveSightImage(picSight, False)

            picSight.Visible = False

            ' Recorded in the application settings through SaveSetting, so other code can see that
            ' the sights were rebuilt.
            SaveSetting(strAppName, "Form3DSettings", "ReDrawSights", True)

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "ReDrawSightImages")
        End Try
    End Sub

    Public Sub DrawCompassSights()
        Try
            If CurProject Is Nothing Then Exit Sub

            ' Redraws only when a project is loaded and the TN or the GN bitmap is missing; with
            ' both present nothing is drawn.
            If File.Exists(ApplicationPath & "\SightImages\CompassSightTN.bmp") = False OrElse
                File.Exists(ApplicationPath & "\SightImages\CompassSightGN.bmp") = False Then

                Dim sz As Size = New Size(2048, 2048)
                picCompass.Size = sz
                ' Any nonzero NorthRef selects TN, and 0 selects GN.
                strNorthRef = If(CurProject.NorthRef <> 0, "TN", "GN")
                SavePicCompass(picCompass)
                picCompass.Visible = False
            End If

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "DrawCompassSights")
        Finally
            ' The compass box is hidden in every case, including errors and the case where nothing
            ' was drawn.
            picCompass.Visible = False
        End Try
    End Sub

    Private Sub SaveQATItems()

    End Sub


    Private Sub Form3D_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Mono validates every control before a close, Windows only the focused one: the target name box
            ' stops the close only while it is being edited.
            If e.Cancel AndAlso Not tbtTargetName.ContainsFocus Then e.Cancel = False
            ' The envelope form is closed and disposed before this form goes. DoEvents lets the
            ' window messages from that close run before shutdown carries on.
            If Not objDrilling Is Nothing Then
                If Not objDrilling.frmEnvelope Is Nothing AndAlso objDrilling.frmEnvelope.IsDisposed = False Then
                    With objDrilling.frmEnvelope
                        .Close()
                        .Dispose()
                        objDrilling.frmEnvelope = Nothing
                    End With
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' Setting a WithEvents field to Nothing also detaches the DiffChanged and limit
                ' handlers below.
                objDrilling = Nothing
            End If

            ' A visible logger screen swallows this close request: it is closed and the form stays
            ' open, so the user has to close again.
            If Not LoggerScreen Is Nothing Then
                If LoggerScreen.Visible Then
                    LoggerScreen.Close()

                    ' The reference is tested again after Close before Dispose and clearing.
                    If Not LoggerScreen Is Nothing Then
                        LoggerScreen.Dispose()
                        LoggerScreen = Nothing
                    End If
                    e.Cancel = True

                    Exit Sub
                End If
            End If

            ' Exit Sub leaves the whole handler, so forceEnd skips the prompt, the settings save,
            ' Main_Quit and the timer-stop block.
            If forceEnd Then Exit Sub

            ' The exit prompt is only offered in Field mode.
            If intViewer <> TypeUsage.Field Then ShowExitMessage = False

            If ShowExitMessage Then
                ' The stored "HAWKEYE EXIT" value defaults to "0"; the dialog shows only while it
                ' is still "0". Answering No cancels the close, and any other answer goes on.
                If GetSetting(strAppName, "DIALOGS", "HAWKEYE EXIT", 0.ToString) = 0.ToString Then
                    Dim result = MsgBoxExitHawkeye.ShowDialog()
                    If result = System.Windows.Forms.DialogResult.No Then
                        e.Cancel = True
                        MsgBoxExitHawkeye.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' Settings are saved before the viewer closes, and ClosingViewer runs only outside
            ' Field mode.
            SaveGeneralSettings(True)
            If intViewer <> TypeUsage.Field Then LT_Viewer.ClosingViewer()
            ' The splash screen is reused as a wait display while shutdown runs.
            If Not frmSplashScreen Is Nothing AndAlso Not frmSplashScreen.IsDisposed Then
                frmSplashScreen.Show()
                frmSplashScreen.UseWaitCursor = True
                frmSplashScreen.Cursor = Cursors.WaitCursor
            End If

            ' Closed only if its handle exists, meaning the plot form was actually created on
            ' screen.
            If frmSVGPlot.IsHandleCreated Then
                frmSVGPlot.Close()
            End If

            ' The status text follows the same flag as FormClosed: False means the Target Editor
            ' comes next, and True means the program ends.
            If flagEndProgram = False Then
                strForm3DStatus = "Launching Target Editor, please wait ..."

            Else
                strForm3DStatus = "Saving current settings for HawkEye, please wait ..."

            End If

            If Not frmSplashScreen Is Nothing Then
                frmSplashScreen.lblForm3DStatus.Text = strForm3DStatus
                frmSplashScreen.Refresh()
            End If

            ' Both loop flags are cleared before Main_Quit runs.
            DoLoopForm3D = False
            blnDoThread = False

            Main_Quit()

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Form3D_FormClosing")
        End Try

        ' A separate Try, so the timers are still stopped when the block above fails. A throw from
        ' one stop call skips the calls after it.
        Try
            LT_Viewer.StopTimer1Thread()
            LT_Viewer.StopTimersForMessages()
            LT_Viewer.StopTimerOPCServerThread()

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Stop Threads")
        End Try

        Try

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Close WITS0Writer")
        End Try

    End Sub

    Private Sub Form3D_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' StartTime is reset to now before the timers are torn down.
            GeneralModule.StartTime = DateAndTime.Now

            ' Each timer is disabled, disposed and cleared in turn; any later use of these fields
            ' finds Nothing.
            Timer1.Enabled = False : Timer1.Dispose() : Timer1 = Nothing
            Timer2.Enabled = False : Timer2.Dispose() : Timer2 = Nothing
            Timer3.Enabled = False : Timer3.Dispose() : Timer3 = Nothing

            GC.Collect()
            Try
                Dim strTempFolder As String = GeneralModule.ApplicationPath & "/Temp"

                If Directory.Exists(strTempFolder) Then
                    Dim di As DirectoryInfo = New DirectoryInfo(strTempFolder)
                    Dim fileList() As FileInfo = di.GetFiles

                    For Each fl In fileList
                        ' Both substrings must appear in the name: "run.edm.xml" is deleted,
                        ' "run.xml" is kept. A delete failure stops the loop, is logged, and does
                        ' not stop the rest of the close.
                        If fl.Name.Contains(".edm") AndAlso fl.Name.Contains(".xml") Then
                            fl.Delete()
                        End If
                    Next
                End If

            Catch ex As Exception
                GeneralModule.LogException(ex)
            End Try

            ' False leads back toward the Target Editor, with a security check and the return flag
            ' set; True releases memory before exit.
            If flagEndProgram = False Then
                CheckSecurity()
                flagGetBackFromTargetEditor = True

            ElseIf flagEndProgram = True Then
                Try
                    ReleaseMemory()

                Catch ex As Exception
                    GeneralModule.LogException(ex)
                    If GeneralModule.DebugMode Then MsgBox(ex.Message + vbNewLine + ex.StackTrace)
                End Try

            End If

            Try
                ' Environment.Exit does not return, so Exit(0) at the end runs only if this call
                ' or an earlier step threw.
                System.Environment.Exit(System.Environment.ExitCode)

            Catch ex As Exception
                GeneralModule.LogException(ex)
                If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Form3D_Closed")
            End Try

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Form3D_Closed")
        Finally
        End Try
        System.Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Owner-draws one tab: the tab rectangle is filled with the page back colour and the text is
    ''' drawn in bold Arial. The font size comes from the control's Tag, so a Tag of "9" gives 9
    ''' point. A Tag CSng cannot convert throws, is logged, and leaves the text undrawn.
    ''' </summary>
    Private Sub TabControlDDSP_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Try
            Dim tabc As System.Windows.Forms.TabControl = DirectCast(sender, System.Windows.Forms.TabControl)

            Dim tempPage As System.Windows.Forms.TabPage = tabc.TabPages(e.Index)

            Using backBrush As New SolidBrush(tempPage.BackColor)
                e.Graphics.FillRectangle(backBrush, e.Bounds)
            End Using
            Dim paddedBounds As Rectangle = e.Bounds
            ' The selected tab's text moves up 2 pixels and the others move down 1; every tab
            ' moves 1 pixel right.
            Dim yOffset As Integer = If(e.State = DrawItemState.Selected, -2, 1)
            paddedBounds.Offset(1, yOffset)
            Using newFont As Font = New Font("Arial", CSng(tabc.Tag), FontStyle.Bold)
                TextRenderer.DrawText(e.Graphics, tempPage.Text, newFont, paddedBounds, tempPage.ForeColor)
            End Using

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "TabControlDDSP_DrawItem")
        End Try
    End Sub


    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Key handling passes straight to the base form.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Public Sub CallShineItDll()
        ' Proceed only for RT and NAV projects...Suppose friend doesn't need this.
        ' Evaluate intViewer 
        If GeneralModule.intViewer = TypeUsage.Field Then
            Exit Sub
        End If

        ' Check if user wants to bypass ShineIt: set a flag to control it.
        If RunShineItDll = False Then
            Exit Sub
        End If

        ' The gauge object is built once; every later call reuses it and activates it again.
        If newCls Is Nothing Then
            newCls = New OutputGauge()
        End If

        ' Templates come from a GaugeTemplates folder under FolderRTJob with the "Default" name,
        ' and the last argument is the inverse of ReadOPCData.
        newCls.ActivateShineIt(LT_Viewer.arrTimeIndex, GaugeImagePath, LT_Viewer.FolderRTJob & "\" & "GaugeTemplates", "Default", RTConnect, LT_Viewer.curJob.pdtID, Not ReadOPCData)

    End Sub

    Public Sub ShowGaugeEditor()
        If newCls Is Nothing Then Exit Sub

        newCls.ShowGaugeEditor()
    End Sub

    ''' <summary>
    ''' Its three events below only show message boxes with the current differential or limit value.
    ''' </summary>
    Public WithEvents objDrilling As DD_Drilling


    Private Sub objDrilling_ThereIsAChange() Handles objDrilling.DiffChanged
        MessageBox.Show("New Diff. value = " & CStr(objDrilling.Differential))
    End Sub

    Private Sub objDrilling_ReachLowerLimit() Handles objDrilling.ReachLowerLimitDiff
        MessageBox.Show("Diff. reaches LOWER Limit = " & CStr(objDrilling.LowerLimitDiff))
    End Sub

    Private Sub objDrilling_ReachUpperLimit() Handles objDrilling.ReachUpperLimitDiff
        MessageBox.Show("Diff. reaches UPPER Limit = " & CStr(objDrilling.UpperLimitDiff))
    End Sub

    Public Sub CalcFromProjectionPlanner()
        Try
            Dim tabcount As Double = 14
            Dim BUR As Double = 14
            Dim POPCode As String = ""
            Dim splashDone As Boolean = False

            Dim sidetrackMD As Double
            Dim UseNudgeFlag As Boolean
            Dim NudgeDLS, NudgeDMD, NudgeTFO, NudgeINC, NudgeAzm As Double
            Dim PreHOLD As Double
            Dim DLS1_DLS2 As Boolean
            Dim Tangent As Double
            Dim PostHold As Double
            Dim Target1 As Integer
            Dim Targ1_UpDown As Double
            Dim Targ1_LeftRight As Double
            Dim Targ1DefinedAs As Boolean
            Dim Targ1DefinedAsIncOnly As Double
            Dim Targ1DefinedAsAzmOnly As Double
            Dim TargAlignTo1 As Boolean
            Dim Target2 As Integer
            Dim Targ2_UpDown As Double
            Dim Targ2_LeftRight As Double
            Dim TotalExtension As Double

            ' Every text box is read with CDbl, so a blank or non-numeric entry throws. The error
            ' is logged and no projection is built.
            With cntrlNAVManager
                sidetrackMD = CDbl(.txtSideTrackMD.Text)
                UseNudgeFlag = .chkNudge.Checked
                ' RadOpt1 checked gives type 1, which reads DLS, DMD and TFO; otherwise type 2
                ' reads DLS, INC and azimuth. The values of the other type stay 0.
                Dim NudgeType As Integer = IIf(.RadOpt1.Checked = True, 1, 2)
                Select Case NudgeType
                    Case 1
                        NudgeDLS = CDbl(.txtNudgeDLS1.Text)
                        NudgeDMD = CDbl(.txtDMD.Text)
                        NudgeTFO = CDbl(.txtTFO.Text)
                    Case 2
                        NudgeDLS = CDbl(.txtNudgeDLS2.Text)
                        NudgeINC = CDbl(.txtNudgeINC.Text)
                        NudgeAzm = CDbl(.txtNudgeAzm.Text)
                End Select
                PreHOLD = CDbl(.txtPrehold.Text)
                DLS1_DLS2 = .chkDLS1DLS2.Checked
                Tangent = CDbl(.txtTangent.Text)
                PostHold = CDbl(.txtPostHold.Text)
                Target1 = .cmbTarget1.SelectedValue       'in Dll is TargetID = -1 in Dll ⇒ Code not defined...
                ' The "Current Proposal" entry is sent as target -1 whatever its SelectedValue is;
                ' "None" does the same for target 2.
                If .cmbTarget1.Text = "Current Proposal" Then Target1 = -1
                Targ1_UpDown = CDbl(.txtTarg1UpDown.Text)
                Targ1_LeftRight = CDbl(.txtTarg1LeftRight.Text)

                'Target1.Inc=n;Target1.Azm=N ⇒ FALSE otherwise TRUE ⇒ Specified Angle in Dll
                Targ1DefinedAs = False

                Targ1DefinedAsIncOnly = CDbl(.targ1INC.Text)
                Targ1DefinedAsAzmOnly = CDbl(.Targ1AZM.Text)

                TargAlignTo1 = .chkAligntoTarget.Checked

                Target2 = .cmbTarget2.SelectedValue
                If .cmbTarget2.Text = "None" Then Target2 = -1

                Targ2_UpDown = CDbl(.txtTarg2UpDown.Text)
                Targ2_LeftRight = CDbl(.txtTarg2lEFTRIGHT.Text)
                TotalExtension = CDbl(.txtExtension.Text)
            End With

            With cntrlNAVManager.BackboneProperties
                ' The tie-in flag, nudge flag and nudge type passed on come from
                ' BackboneProperties, not from the values read above. tabcount and BUR are both
                ' fixed at 14.
                splashDone = BuildCustomProjection(.TieInFlag, sidetrackMD, .UseNudgeFlag, .NudgeType,
                                  NudgeDLS, NudgeDMD, NudgeTFO, NudgeINC, NudgeAzm, PreHOLD,
                                  DLS1_DLS2, Tangent, PostHold, Target1, Targ1_UpDown, Targ1_LeftRight,
                                  Targ1DefinedAs, Targ1DefinedAsIncOnly, Targ1DefinedAsAzmOnly, TargAlignTo1, Target2,
                                  Targ2_UpDown, Targ2_LeftRight, TotalExtension,
                                  tabcount, BUR, POPCode)
            End With

        Catch ex As Exception
            GeneralModule.LogException(ex)
            If GeneralModule.DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "CalcFromProjectionPlanner")
        End Try

    End Sub

End Class
