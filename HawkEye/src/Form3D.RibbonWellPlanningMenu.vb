' Ribbon handlers for Form3D's reporting and well-planning menu: they open the report viewer and
' the quick-plot dialog, switch the displayed curve between the work and proposal curves, reset
' the driller's view, append a projection to a curve, and open the projection input groups. Most
' paths share the curve indexes indexCurrentCurve, indexWorkCurve and indexProposalCurve, and
' DotheAPPEND and EnableWellPlanningControls clear the eight ClassProjection auto flags and their
' eight matching chkXxxAutoCalc2 boxes together. Quick-plot and report paths first hide
' frmCompoundProjection. After the quick-plot dialog closes, the chart settings string is copied
' back and AfterWorkWithGraphicProperties rebuilds the annotations before the charts are redrawn.
Partial Public Class Form3D

  Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Unchecked by EnableWellPlanningControls whenever field mode is switched on.
    ''' </summary>
    Friend WithEvents chkFindKOP As System.Windows.Forms.CheckBox
    Friend WithEvents mnuStructureManager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnFieldMode As System.Windows.Forms.Button
    Friend WithEvents rbMDProjection As System.Windows.Forms.Button
    Friend WithEvents rbAppend As System.Windows.Forms.Button
    Friend WithEvents Multinudge As System.Windows.Forms.Button
    Friend WithEvents Nudge As System.Windows.Forms.Button
    ''' <summary>
    ''' BittoSensor and Multinudge are shown by SwitchCurve only while the work curve is current,
    ''' and hidden when the proposal curve becomes current.
    ''' </summary>
    Friend WithEvents BittoSensor As System.Windows.Forms.Button
    Friend WithEvents BOT As System.Windows.Forms.Button

#Region "REPORTING"

#Region "old reporting"

    ''' <summary>
    ''' Hides the compound projection form. It also hides RICHINFO while the report is shown,
    ''' then restores that form's earlier visibility.
    ''' </summary>
    Public Sub RunReportViewer(Optional ByVal CurveID As Int32 = 0)

        Try

            If Not frmCompoundProjection Is Nothing Then
                frmCompoundProjection.Visible = False
            End If

            Dim frmRICHINFOvisible As Boolean = RICHINFO.Visible
            RICHINFO.Visible = False
            ShowReportForm(CurveID)
            RICHINFO.Visible = frmRICHINFOvisible

        Catch ex As Exception
            LogException(ex, "", "")
        End Try

    End Sub

    Private Sub Reports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Reports.Click
        RunReportViewer()
    End Sub

#End Region
  ''' <summary>
  ''' Rebuilds chart annotations after the graphic settings may have changed, then redraws the VSP
  ''' and top-view charts; ShowQP_frmPlot calls it after the quick-plot dialog closes.
  ''' </summary>
  Public Sub AfterWorkWithGraphicProperties()

    UnCompressChartsSettings()
    Dim intCrvCount As Int32 = CurXSurveys.Count

    ' CurXSurveys is walked from index 1, and the same index addresses curXCasings, so survey and
    ' casing slots line up by position.
    For intCrv As Int32 = 1 To intCrvCount

      If Not CurXSurveys(intCrv).XSurvey Is Nothing Then
        If CurXSurveys(intCrv).plotflag = True Then CreateSeriesAnnotations(intCrv, 0)
      End If

      ' A casing is handled only when its index is at most Count - 1: with three casings, curves 1
      ' and 2 get casing annotations and curve 3 does not.
      If intCrv <= curXCasings.Count - 1 Then
        If Not curXCasings(intCrv) Is Nothing Then
          ' The casing label flag follows the global blnShowCasingsLabels setting before the
          ' annotation is recreated from it.
          curXCasings(intCrv).plotflag = blnShowCasingsLabels
          CreateVSPCasingAnno(intCrv, 0)
        End If
      End If

    Next

    ' These counters are reset so the next render pass starts target processing and timing from
    ' zero.
    indexTargetNeedProcessed = 0
    LoopTime = 0

    RefreshCharts()
    TChartVSP.Invalidate()
    TChartTopView.Invalidate()
  End Sub

  ''' <summary>
  ''' Enables or disables every sliding mesh segment per curve; each curve is checked for a survey
  ''' and a sliding entry first, because curXSlidings can be shorter than CurXSurveys.
  ''' </summary>
  Public Sub OnOffSlidingMesh()
    '// switch current sliding mesh. flag showsliding here only;( casing is based on test in create mesh
    Try

      Dim showSliding As Boolean = False
      Dim intCrvCount As Int32 = CurXSurveys.Count

      For crv As Int32 = 1 To intCrvCount

        If Not CurXSurveys(crv) Is Nothing AndAlso crv <= curXSlidings.Count AndAlso Not curXSlidings(crv) Is Nothing Then

          ' Only the work curve can show sliding, because this flag is ANDed into showSliding
          ' below.
          Dim bolModeCurve As Boolean = IIf(CurXSurveys(crv).Well_ID = indexWorkCurve, True, False)
          ' The loop visits Count - 1 mesh indexes: a sliding survey with 5 stations gives mtr 0
          ' to 3.
          Dim MeterageCount As Int32 = curXSlidings(crv).XSurvey.Count - 2

          For mtr As Int32 = 0 To MeterageCount
            If SlidingMesh(mtr, crv) IsNot Nothing Then
              ' Sliding is shown only when the global switch, the curve's plot flag and the
              ' work-curve test are all True; otherwise the mesh is disabled.
              showSliding = blnShowSliding And CurXSurveys(crv).plotflag And bolModeCurve
              SlidingMesh(mtr, crv).Enable(showSliding)
            End If
          Next
        End If

      Next


    Catch ex As Exception
      LogException(ex, "", "")
      If debugmode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "OnOffSlidingMesh")
    End Try

  End Sub

    ''' <summary>
    ''' Opens the quick-plot form modally and restores the chart state afterwards; nothing happens
    ''' if the form is missing or already visible.
    ''' </summary>
    Public Sub ShowQP_frmPlot()

        If Not frmCompoundProjection Is Nothing Then
            frmCompoundProjection.Visible = False
        End If

        If QP_frmPlot Is Nothing Then Exit Sub
        If Not QP_frmPlot Is Nothing AndAlso QP_frmPlot.Visible = True Then Exit Sub

        ' Quick plots switch view case 3 to case 7 before the dialog opens, and the proximity
        ' panel is relocated to match.
        If CaseView = 3 Then
            CaseView = 7
            SetCaseView7("")
            RelocatePnlProximity(True)
        End If

        Try
            ' The current chart settings are handed to the dialog through curSteemaChartSettings,
            ' and the Finally block copies them back whether the dialog ends normally or throws.
            curSteemaChartSettings = strChartsSettings
            QP_frmPlot.ShowDialog()

        Catch ex As Exception
            LogException(ex, "", "")
            If debugmode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ShowQP_frmPlot")
        Finally

            strChartsSettings = curSteemaChartSettings
            ' Runs after the settings are copied back so the rebuilt annotations use the settings
            ' left by the dialog.
            frm3D.AfterWorkWithGraphicProperties()

            If Not QP_frmPlot Is Nothing Then
                QP_frmPlot.Close()
            End If
        End Try

    End Sub


    Private Sub QuickPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuickPlots.Click
        ShowQP_frmPlot()
    End Sub

#Region "WELL PLANNING MENU"


    Private Sub rbAddSurvey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAddSurvey.Click
        LoadSurveyAdder(True)
    End Sub

    ''' <summary>
    ''' Shared by the ribbon button and the bottom work/plan button.
    ''' </summary>
    Private Sub rbSwitchCurve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSwitchCurve.Click, btnWorkPlanBottom.Click


        SwitchCurve(True)


        ' In the NAV viewer, with the DD projection form open, the waypoint option follows the
        ' switch: cleared when the work curve is now current, set otherwise.
        If intViewer = TypeUsage.NAV AndAlso WorkingOnDDProjection AndAlso Not frmDDProjection Is Nothing AndAlso frmDDProjection.Visible Then

            If indexCurrentCurve = indexWorkCurve Then
                frmDDProjection.radUseWayPointOnPlan.Checked = False
            Else
                frmDDProjection.radUseWayPointOnPlan.Checked = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Toggles the current curve between the work and proposal curves; if the current curve is
    ''' neither, nothing changes.
    ''' </summary>
    Public Sub SwitchCurve(ByVal FromMainform As Boolean)

        Try

            ' An index of -1 means no curve of that kind is set, and the user is asked to set one
            ' instead of switching.
            If indexCurrentCurve = indexWorkCurve Then

                Dim booIsContain As Boolean = If(indexProposalCurve <> -1,
                                                             CurXSurveys.IsContain(indexProposalCurve),
                                                             False)

                If booIsContain Then

                    ' A curve with no survey stations is refused before any state changes, so the
                    ' view stays on the current curve.
                    If CurXSurveys.Item(CStr(indexProposalCurve)).XSurvey.Count = 0 Then
                        MessageBox.Show("The plan curve you want to view has no survey. Please add survey(s) to that plan before selecting it as current curve.", "No Survey", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Projections are turned off and the look-at projection index is reset before
                    ' ChangeCurCurve, so no projection from the previous curve carries over.
                    indexMode = 0
                    TurnOffProjections()
                    IndexOfLookAtProjection = 0

                    ChangeCurCurve("PROPOSAL", False, True, True)

                    rbSwitchCurve.BackgroundImage = My.Resources._48x48ModeP
                    btnWorkPlanBottom.BackgroundImage = My.Resources._32x32_Proposal

                    ' When FromMainform is False, the quick-plot form's PControls(1) image is also
                    ' updated to show the new mode.
                    If FromMainform = False Then
                        QP_frmPlot.PControls(1).Image = My.Resources._48x48ModeP
                    End If

                    BittoSensor.Visible = False
                    Multinudge.Visible = False

                Else
                    MessageBox.Show("Please set a current proposal curve.")
                    Exit Sub
                End If

            ElseIf indexCurrentCurve = indexProposalCurve Then
                Dim booIsContain As Boolean = If(indexWorkCurve <> -1,
                                                            CurXSurveys.IsContain(indexWorkCurve),
                                                            False)

                If booIsContain Then

                    If CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey.Count = 0 Then
                        MessageBox.Show("The survey curve you want to view has no survey. Please add survey(s) to that curve before selecting it as current curve.", "No Survey", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    indexMode = 0

                    TurnOffProjections()
                    IndexOfLookAtProjection = 0

                    ChangeCurCurve("SURVEY", False, True, True)

                    rbSwitchCurve.BackgroundImage = My.Resources._48x48ModeW
                    btnWorkPlanBottom.BackgroundImage = My.Resources._32x32_Work

                    If FromMainform = False Then
                        QP_frmPlot.PControls(1).Image = My.Resources._48x48ModeW
                    End If

                    BittoSensor.Visible = True
                    Multinudge.Visible = True

                Else
                    MessageBox.Show("Please set a current work curve.")
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try


    End Sub


    ''' <summary>
    ''' Restores the driller's camera: ZoomFactor3D is set to 40 and the frustum is built from it,
    ''' look-at targets are cleared, and high-side mode is checked before SetWorkView.
    ''' </summary>
    Public Sub ResetDrillersView()

        ZoomFactor3D = 40
        CType(Viewports(0).GetCamera, TrueVision3D._TVCamera).SetViewFrustum(ZoomFactor3D, 10000, 0.25)
        ClearTargetLookat()

        rbHighSIdeToggle.Checked = True
        SetWorkView()


    End Sub

    Private Sub rbDrillersViewReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDrillersViewReset.Click, btnDrillerViewBottom.Click
        ResetDrillersView()

    End Sub

    ''' <summary>
    ''' Writes the active projection into a curve's surveys, saves them and reloads the curve; the
    ''' ribbon Append button calls it with UseSurveyTable False.
    ''' </summary>
    Public Sub DotheAPPEND(Optional UseSurveyTable As Boolean = True, Optional RefillGrid As Boolean = True)


        Dim strInterval As String = ""
        Dim intervalStart As DateTime = Now
        Dim timeEnd As DateTime = Now
        Dim blnShowmsg As Boolean = False

        Dim bolDontUseSurvey As Boolean = False
        Dim RewriteSurv As Boolean = False
        Dim indexCrv As Int32 = 0

        ' The work curve is used when the look-at projection is 7, Target_1 is -2 or Target_2 is
        ' -2; otherwise the currently displayed curve is used.
        If Not (IndexOfLookAtProjection <> 7 AndAlso ClassProjection.Target_1 <> -2) OrElse ClassProjection.Target_2 = -2 Then
            indexCrv = indexWorkCurve
        Else
            indexCrv = indexCurrentCurve
        End If

        ' Nothing is appended when no projection is on (0) or when projection 7 is on.
        If curTurnOnProjection = 0 Then Exit Sub
        If curTurnOnProjection = 7 Then Exit Sub

        If CurXSurveys.IsContain(indexCrv) Then


            ' The curve is marked modified and its ellipse flag is cleared before its surveys
            ' change.
            CurXSurveys.Item(CStr(indexCrv)).Ellipse_Flag = 0
            CurXSurveys.Item(CStr(indexCrv)).IsModified = True


            ' With UseSurveyTable, the curve is first reread from the survey table, saved, and
            ' then the proposal is filled from the projection; without it, the curve is filled
            ' from the projection before saving.
            If UseSurveyTable Then

                ReadAndUpdateSurvey(indexCrv, -1)
                ' Each stage is followed by a GetInterval call guarded by RewriteSurv, and the
                ' collected strInterval text is shown at the end under the same flag.
                If RewriteSurv Then
                    GetInterval("ReadAndUpdateSurvey", intervalStart, strInterval)
                End If

            End If

            Try

                'save survry to table if going from proposal to the other using proposal table
                If UseSurveyTable = False Then

                    FillCurveFromProjDontUseSurvey(indexCrv, curTurnOnProjection, False, False, False)
                    If RewriteSurv Then
                        GetInterval("FillCurveFromProjDontUseSurvey", intervalStart, strInterval)
                    End If

                End If

                SaveSurveysForCurve(indexCrv)
                If RewriteSurv Then
                    GetInterval("SaveSurveysForCurve", intervalStart, strInterval)
                End If

                If UseSurveyTable Then

                    FillProposalCurveFromProjection(indexCrv, curTurnOnProjection, False, False, False, True)
                    If RewriteSurv Then
                        GetInterval("FillProposalCurveFromProjection", intervalStart, strInterval)
                    End If

                End If

            Catch ex As Exception
                ' Errors while filling or saving are logged, and the reset and reload steps below
                ' still run.
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)

            Finally

            End Try

            ' Every auto-calc checkbox and its matching ClassProjection flag are cleared together
            ' after an append, so no projection recalculates automatically on the new curve.
            chkBitAutoCalc2.Checked = False
            chkMDAutoCalc2.Checked = False
            chkTVDAutoCalc2.Checked = False
            chkQuijaAutoCalc2.Checked = False
            chkSlantAutoCalc2.Checked = False
            chkAlignedAutoCalc2.Checked = False
            chkHorizontalAutoCalc2.Checked = False
            chkBOTAutoCalc2.Checked = False

            ClassProjection.BitProjAutoFlag = 0
            ClassProjection.StraightAutoFlag = 0
            ClassProjection.TVDAutoFlag = 0
            ClassProjection.QuijaAutoFlag = 0
            ClassProjection.SlantAutoFlag = 0
            ClassProjection.AlignAutoFlag = 0
            ClassProjection.HorzAutoFlag = 0
            ClassProjection.BOTAutoFlag = 0

            TurnOffMultiNudge()
            If RewriteSurv Then
                GetInterval("TurnOffMultiNudge", intervalStart, strInterval)
            End If

            ' The curve is reloaded from the saved project data, the scene is recentred for the
            ' floor scale, and the grids are refilled only when RefillGrid is True.
            GetInputFromWinsurv3D_UsingXSurv(CInt(CurProject.Project_ID), indexCrv, False, True, False, True, True)
            If RewriteSurv Then
                GetInterval("GetInputFromWinsurv3D_UsingXSurv", intervalStart, strInterval)
            End If

            GetCenterSpace(Floorscale)

            If RefillGrid Then
                FillGrids(indexCrv)
                If RewriteSurv Then
                    GetInterval("FillGrids", intervalStart, strInterval)
                End If
            End If

            If RewriteSurv Then
                MessageBox.Show(strInterval)
            End If

        End If

    End Sub

#End Region

#Region "SIGHT MENU"

    Private Sub BittoSensor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PopupGroup(sender, BittoSensorGroup)
        ActivateRenderTV()

    End Sub

    ''' <summary>
    ''' When the work curve is current, the bit-to-sensor group is toggled off before the
    ''' multi-nudge form opens.
    ''' </summary>
    Private Sub Multinudge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor

        ShowMultiNudgeForm()
        ActivateRenderTV()

    End Sub

    ''' <summary>
    ''' Dispatches on the sender's Name: each projection button opens its own input group with
    ''' PopupGroup, and ActivateRenderTV runs after every branch.
    ''' </summary>
    Private Sub ProjectionTools_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbWellPlanning.Click

        Dim btnName As String = sender.name.ToString
        Dim blnSimulationsOFF As Boolean = True

        Select Case btnName

            Case "BittoSensor"
                PopupGroup(sender, BittoSensorGroup)

            Case "rbMDProjection"
                If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                PopupGroup(sender, MDPROJECTIONGROUP)

            Case "TVD"
                If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                PopupGroup(sender, TVDPROJECTIONGROUP)

            Case "Nudge"
                ' In the NAV viewer, Nudge leaves the bit-to-sensor group alone even on the work
                ' curve.
                If indexCurrentCurve = indexWorkCurve AndAlso intViewer <> TypeUsage.NAV Then
                    PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                End If

                PopupGroup(sender, QUIJAPROJECTIONGROUP)

            Case "Multinudge"

                If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                ShowMultiNudgeForm()

            Case "Slant"

                If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                PopupGroup(sender, SlantProjectionGroup)
                ' The slant inputs are reset with -999.9999999 for both values each time the slant
                ' group opens.
                ResetProjectionInputControls(-999.9999999, -999.9999999)

            Case "Aligned"
                If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                PopupGroup(sender, ALIGNEDPROJECTIONGROUP)

            Case "Horizontal"
                If indexCurrentCurve = indexWorkCurve Then PopupGroup(BittoSensor, BittoSensorGroup) ' Turn OFF Bit2Sensor
                PopupGroup(sender, HORIZONTALPROJECTIONGROUP)

            Case "BOT"
                ' BOT toggles the bit-to-sensor group on the proposal curve as well as on the work
                ' curve.
                If indexCurrentCurve = indexWorkCurve OrElse indexCurrentCurve = indexProposalCurve Then
                    PopupGroup(BittoSensor, BittoSensorGroup)
                End If
                PopupGroup(sender, BOTPROJECTIONGROUP)

            Case "rbAppend"
                ' The ribbon Append fills the curve from the projection without rereading the
                ' survey table first.
                DotheAPPEND(False)


            ' These names are accepted here but do nothing beyond the render activation below.
            Case "rbWellPlanning", "btnFieldMode"


            Case Else


        End Select

        ActivateRenderTV()

    End Sub

    ''' <summary>
    ''' Sets field mode from blnValue after resetting all projection automation and hiding the
    ''' compound projection form; it returns without changes when CheckSecurity(3) sets its flag.
    ''' </summary>
    Public Sub EnableWellPlanningControls(ByVal blnValue As Boolean)
        Try

            Dim bolSecurity As Boolean = False
            CheckSecurity(3, bolSecurity)
            If bolSecurity Then Exit Sub

            mnuStructureManager.Visible = True

            chkBitAutoCalc2.Checked = False
            chkMDAutoCalc2.Checked = False
            chkTVDAutoCalc2.Checked = False
            chkQuijaAutoCalc2.Checked = False
            chkSlantAutoCalc2.Checked = False
            chkAlignedAutoCalc2.Checked = False
            chkHorizontalAutoCalc2.Checked = False
            chkBOTAutoCalc2.Checked = False

            If frmCompoundProjection.Visible = True Then
                ' The compound form's CheckBox1 is cleared before the form is hidden, so it is not
                ' left checked.
                If frmCompoundProjection.CheckBox1.Checked = True Then frmCompoundProjection.CheckBox1.Checked = False
                frmCompoundProjection.Visible = False
            End If

            ClassProjection.BitProjAutoFlag = 0
            ClassProjection.StraightAutoFlag = 0
            ClassProjection.TVDAutoFlag = 0
            ClassProjection.QuijaAutoFlag = 0
            ClassProjection.SlantAutoFlag = 0
            ClassProjection.AlignAutoFlag = 0
            ClassProjection.HorzAutoFlag = 0
            ClassProjection.BOTAutoFlag = 0

            blnFieldMode = blnValue

            ' View case 7 is applied on every call, whether field mode is being turned on or off.
            CaseView = 7
            SetCaseView7("")

            If blnFieldMode Then
                'remove auto calc for KOP proposal
                chkFindKOP.Checked = False

                'show field mode buttons
                grpWellDisplay.Visible = True
            Else
                'hide field mode buttons
                grpWellDisplay.Visible = False

            End If

        Catch ex As Exception

            LogException(ex, "", "")
            If debugmode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Activate Well Planning Feature")
        End Try

    End Sub

    Private Sub HighsideToggle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbHighSIdeToggle.CheckedChanged

        ' Changes raised while the form loads are ignored, so loading does not overwrite
        ' blnHighSide.
        If blnForm3DLoading Then Exit Sub

        blnHighSide = rbHighSIdeToggle.Checked
    End Sub

    ''' <summary>
    ''' Code 1 shows the add-survey and switch-curve buttons and code 2 hides them; any other code
    ''' leaves them unchanged.
    ''' </summary>
    Private Sub ConfigureGrpReporting(ByVal intCode As Integer)
        Select Case intCode

            Case 1
                rbAddSurvey.Visible = True
                rbSwitchCurve.Visible = True

            Case 2
                rbAddSurvey.Visible = False
                rbSwitchCurve.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Code 1 shows the driller's-view reset and high-side toggle and code 2 hides them; any other
    ''' code leaves them unchanged.
    ''' </summary>
    Private Sub ConfigureGrpLookAtPosition(ByVal intCode As Integer)
        Select Case intCode

            Case 1
                rbDrillersViewReset.Visible = True
                rbHighSIdeToggle.Visible = True
            Case 2
                rbDrillersViewReset.Visible = False
                rbHighSIdeToggle.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Code 1 shows the work and proposal sight buttons and code 2 hides them; any other code
    ''' leaves them unchanged.
    ''' </summary>
    Private Sub ConfigureGrpWellDisplay(ByVal intCode As Integer)
        Select Case intCode

            Case 1
                rbWorkSight.Visible = True
                rbProposalSight.Visible = True

            Case 2
                rbWorkSight.Visible = False
                rbProposalSight.Visible = False
        End Select

    End Sub


#End Region

    Private Sub rbSplitView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSplitView.Click

        ' The button's Tag is read late-bound and passed to ClickedOnViewMenu.
        ClickedOnViewMenu(sender.tag)

    End Sub
#End Region


End Class
