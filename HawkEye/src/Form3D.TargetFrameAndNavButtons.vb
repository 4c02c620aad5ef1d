' Event handlers and helpers for Form3D's navigation panel. They fill the "next input" boxes from
' the approved plan and drilling parameters, and pick which curve or projection fills the grid.
' They persist and apply the target-frame options on the 3D end windows, refresh virtual-control
' data, and hand a job and BHA to WinSurv3 or copy job casing rows into the wellpath casing table.
' Everything runs on form-level state: the curve indexes (indexWorkCurve, indexProposalCurve, -1
' when unset), CurXSurveys keyed by the curve index as a string, and flags such as
' blnForm3DLoading and SettingRadCurves that make handlers return early while controls are set in
' code.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Math
Imports Ab3d.Common.Cameras
Imports Ab3d.DXEngine
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.Visuals
Imports System.Drawing.Drawing2D
Imports Ab3d
Imports Surveys
Imports Surveys.Survey
Imports OuelletConvexHull
Imports System.Windows.Media.Media3D
Imports SVGToolFace
Imports Microsoft.Ink
Imports System.Drawing.Imaging
Imports Gnostice.Documents
Imports Gnostice.Documents.Controls.WinForms
Imports SVGToolFace.clsSVG
Imports WinSurvWPF
Imports EARTHLib
Imports SD_TDragPlugin
Imports System.Windows.Threading
Imports ProLat
Imports Surveys.TransferType
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Integration
Imports Excel = Microsoft.Office.Interop.Excel
Imports WorkWithWS2
Imports System.ServiceModel
Imports ClassGyro
Imports GemBox.Spreadsheet.WinFormsUtilities
Imports System.Web.Services
Imports HawkEye.NAV_Module
Imports System.Security.Permissions
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only a DrillMode of exactly "Slide" selects the slide set (idx 1); any other value uses the
    ''' rotate set. Target TF has three outcomes: slide mode with a slide plan step shows TargetTF
    ''' to one decimal, slide mode with a non-slide step shows blank, and rotate mode shows "n/a".
    ''' For example, DrillMode "Rotate" gives TF "n/a" and WOB from Rotate_WOB.
    ''' </summary>
    Public Sub UpdateNextInputControls(DrillMode As String)
        Try
            Dim idx As Integer = IIf(DrillMode = "Slide", 1, 0)
            Me.txtEndMDNextInput.Text = Format(NextApprovedSP.EndDepth, "0.00")

            If idx = 1 Then
                If NextApprovedSP.Activity = "Slide" Then
                    Me.txtTargetTFNextInput.Text = Format(NextApprovedSP.TargetTF, "0.0")
                Else
                    Me.txtTargetTFNextInput.Text = ""
                End If
            Else
                Me.txtTargetTFNextInput.Text = "n/a"
            End If

            ' IIf returns an Object, so each parameter reaches the text box through implicit
            ' string conversion and keeps no fixed format, unlike EndDepth above.
            Me.txtWOBNextInput.Text = IIf(idx = 0, curDrillingSP.Rotate_WOB, curDrillingSP.Slide_WOB)
            Me.txtDiffPressNextInput.Text = IIf(idx = 0, curDrillingSP.Rotate_DiffPress, curDrillingSP.Slide_DiffPress)
            Me.txtRPMNextInput.Text = IIf(idx = 0, curDrillingSP.Rotate_StringRPM, curDrillingSP.Slide_StringRPM)
            Me.txtSPM1NextInput.Text = IIf(idx = 0, curDrillingSP.Rotate_Stroke1, curDrillingSP.Slide_Stroke1)
            Me.txtSPM2NextInput.Text = IIf(idx = 0, curDrillingSP.Rotate_Stroke2, curDrillingSP.Slide_Stroke2)
            Me.txtSPM3NextInput.Text = IIf(idx = 0, curDrillingSP.Rotate_Stroke3, curDrillingSP.Slide_Stroke3)
        Catch ex As Exception
            ' Errors are logged, and the stack trace is shown only in DebugMode, so a failure part
            ' way leaves the earlier boxes updated and the rest unchanged.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateCurInputControls")
        End Try
    End Sub

    Private Sub btnDDApply_Click(sender As Object, e As EventArgs) Handles btnDDApply.Click
        Call NAV_Module.ChangeMotorYield("FORM3D")
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both the button being cleared and the one being set, so only the
    ''' newly checked event with a known work curve refills the grid; SettingRadCurves suppresses it
    ''' while the buttons are set in code.
    ''' </summary>
    Private Sub radWorkCurve_CheckedChanged(sender As Object, e As EventArgs) Handles radWorkCurve.CheckedChanged
        If SettingRadCurves Then Exit Sub
        If Not radWorkCurve.Checked Then Exit Sub
        If indexWorkCurve = -1 Then Exit Sub

        Call FillGrids(indexWorkCurve)
    End Sub

    ''' <summary>
    ''' Active only in the Field viewer.
    ''' </summary>
    Private Sub radProjection_CheckedChanged(sender As Object, e As EventArgs) Handles radProjection.CheckedChanged
        Try
            If Not radProjection.Checked Then Exit Sub
            If Not intViewer = TypeUsage.Field Then Exit Sub

            ' With no projection turned on, the selection falls back to the work-curve button,
            ' which raises that button's own handler and refills the grid with the work curve
            ' unless SettingRadCurves is set.
            If curTurnOnProjection = 0 Then
                radWorkCurve.Checked = True
                MessageBox.Show("No active projection.")
                Exit Sub
            End If
            ' Projections are looked up by the projection number as a string; a missing or empty
            ' projection leaves the grid as it was.
            If curXProjections(CStr(curTurnOnProjection)) Is Nothing Then Exit Sub
            If curXProjections(CStr(curTurnOnProjection)).XSurvey.Count = 0 Then Exit Sub
            Call FillGridForProjection(curTurnOnProjection)
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The grid's Tag must hold the numeric index of the curve it shows, and only curve types up to
    ''' 2 accept extra surveys.
    ''' </summary>
    Private Sub btnLoadNotUsedSurveys_Click(sender As Object, e As EventArgs) Handles btnLoadNotUsedSurveys.Click
        Try
            If indexCurveTypeInDataGrid > 2 Then Exit Sub
            If GridWellData.Tag Is Nothing Then Exit Sub
            If IsNumeric(GridWellData.Tag) = False Then Exit Sub

            Dim index As Integer = GridWellData.Tag
            Dim dlg As New frmListNotUsedSurveys
            dlg.indexCurve = index
            ' Each chosen survey is inserted into the curve's collection first, and the curve is
            ' reloaded once after the loop, ordered by "MD", instead of once per survey.
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim newList As List(Of Survey) = dlg.outList
                If newList.Count > 0 Then
                    For I As Integer = 0 To newList.Count - 1
                        Dim md As Double = newList(I).MD
                        With newList(I)
                            CurXSurveys(CStr(index)).InsertRowWithoutIndex(.MD, .Inc, .Azm, .BHAno, .Type, " ")
                        End With
                    Next
                    '--- reload curve
                    Call ReloadSpecificCurve(index, 0, -1, "MD", True, True)
                End If
            End If
            ' outList is read before Dispose, so the dialog's result must be taken inside the OK
            ' branch.
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnLoadNotUsedSurveys_Click")
        End Try
    End Sub

    Private Sub bntSaveVCBCDDCurves_Click(sender As Object, e As EventArgs) Handles bntSaveVCBCDDCurves.Click
        SaveSpecialNAVCurves()
    End Sub

    Private Sub radProposalCurve_CheckedChanged(sender As Object, e As EventArgs) Handles radProposalCurve.CheckedChanged
        Try
            If SettingRadCurves Then Exit Sub
            If Not radProposalCurve.Checked Then Exit Sub
            If indexProposalCurve = -1 Then Exit Sub

            Call FillGrids(indexProposalCurve)
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub

    Private Sub btnTakeControl_Click(sender As Object, e As EventArgs) Handles btnTakeControl.Click
        ' Roles 2, 4 and 5 are refused with a message; every other role proceeds to take control.
        Select Case User.Role
            Case 2, 4, 5
                MessageBox.Show("You can not take control.")
                Exit Sub
        End Select
        Call DDTakeControl()
    End Sub

    Private Sub chkShowDrillHole_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowDrillHole.CheckedChanged
        Try
            ' Ignored in the Field viewer. Otherwise the choice collapses or shows Panel1 and is
            ' saved under "3DSpace" so it persists between sessions.
            If intViewer = TypeUsage.Field Then Exit Sub
            ShowDrillHole = chkShowDrillHole.Checked
            SplitContainer1.Panel1Collapsed = Not ShowDrillHole
            SaveSetting(strAppName, "3DSpace", "ShowDrillHole", CStr(ShowDrillHole))
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub


    Private Sub btnReloadVC_Click(sender As Object, e As EventArgs) Handles btnReloadVC.Click
        Try
            Call GetDrillModeForVC()
        Catch ex As Exception
            Call LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnReloadVC_Click")
        End Try

    End Sub
    ''' <summary>
    ''' While blnForm3DLoading is set the handler does nothing, so assigning Checked from stored
    ''' settings does not write them back or re-render.
    ''' </summary>
    Private Sub chkFloatFrame_CheckedChanged(sender As Object, e As EventArgs) Handles chkFloatFrame.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        Try
            blnFloatFrame = chkFloatFrame.Checked
            SaveSetting(strAppName, "Form3DSettings", "blnFloatFrame", CStr(blnFloatFrame))
            ActivateRenderTV()
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub

    Private Sub chkStaticFrame_CheckedChanged(sender As Object, e As EventArgs) Handles chkStaticFrame.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        Try
            blnStaticFrame = chkStaticFrame.Checked

            SaveSetting(strAppName, "Form3DSettings", "blnStaticFrame", CStr(blnStaticFrame))
            ' The static-frame flag switches both end target windows on or off; either window may
            ' not exist yet, hence the Nothing checks.
            If OuterTarWindow_End IsNot Nothing Then OuterTarWindow_End.Enable(blnStaticFrame)
            If InnerTarWindow_End IsNot Nothing Then InnerTarWindow_End.Enable(blnStaticFrame)

            ActivateRenderTV()
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The frame is oriented with the last active-plan inclination and an azimuth. With high side
    ''' on, that azimuth is the last active-plan point's. With it off, the azimuth comes from the
    ''' proposal curve's final straight part.
    ''' </summary>
    Private Sub chkUseHighSideForFrame_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseHighSideForFrame.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        Try
            blnUseHighSideForFrame = chkUseHighSideForFrame.Checked

            SaveSetting(strAppName, "Form3DSettings", "blnUseHighSideForFrame", CStr(blnUseHighSideForFrame))

            Dim Azm As Double = AzmAtLastPointOnActivePlan

            '--- static
            If Not blnUseHighSideForFrame Then
                ' The backward scan starts at the second-to-last station and stops at the first
                ' station with DLS above 3, then takes the azimuth of the station after it. With
                ' 10 stations, if station 6 has DLS 4 and stations 7 and 8 do not, index becomes 7
                ' and station 7's azimuth is used. If no station exceeds 3, index stays 0 and the
                ' active-plan azimuth is kept. Proposals with two or fewer stations are not
                ' scanned.
                If indexProposalCurve <> -1 AndAlso CurXSurveys(CStr(indexProposalCurve)).XSurvey.Count > 2 Then
                    Dim index As Integer = 0
                    For I As Integer = CurXSurveys(CStr(indexProposalCurve)).XSurvey.Count - 2 To 0 Step -1
                        Dim s As Survey = CurXSurveys(CStr(indexProposalCurve)).XSurvey.Item(I)
                        If s.DLS > 3 Then
                            index = I + 1
                            Exit For
                        End If
                    Next

                    If index > 0 Then Azm = CurXSurveys(CStr(indexProposalCurve)).XSurvey.Item(index).Azm
                End If
            End If

            '--- activate inner and outer windows on 3D
            If OuterTarWindow_End IsNot Nothing Then
                ' Rotation is set before Enable so a newly enabled window already faces the chosen
                ' direction; inclination always comes from the active plan.
                OuterTarWindow_End.SetRotation(0, Azm, IncAtLastPointOnActivePlan)
                OuterTarWindow_End.Enable(blnStaticFrame)
            End If
            If InnerTarWindow_End IsNot Nothing Then
                InnerTarWindow_End.SetRotation(0, Azm, IncAtLastPointOnActivePlan)
                InnerTarWindow_End.Enable(blnStaticFrame)
            End If
            ActivateRenderTV()
        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Applies only to the NAV viewer. Each option defaults to True when nothing is stored, and the
    ''' stored strings are converted back with CBool.
    ''' </summary>
    Public Sub LoadTargetFrameControls()
        If Not intViewer = TypeUsage.NAV Then Exit Sub
        blnFloatFrame = CBool(GetSetting(strAppName, "Form3DSettings", "blnFloatFrame", CStr(True)))
        blnStaticFrame = CBool(GetSetting(strAppName, "Form3DSettings", "blnStaticFrame", CStr(True)))
        blnUseHighSideForFrame = CBool(GetSetting(strAppName, "Form3DSettings", "blnUseHighSideForFrame", CStr(True)))

        ' Setting Checked raises the check-box handlers, which return early only if
        ' blnForm3DLoading is set at this point.
        chkFloatFrame.Checked = blnFloatFrame
        chkStaticFrame.Checked = blnStaticFrame
        chkUseHighSideForFrame.Checked = blnUseHighSideForFrame
    End Sub
    Private Sub btnRefreshVC_Click(sender As Object, e As EventArgs) Handles btnRefreshVC.Click
        Try
            ' The timing calls below run only when Test is True, and it is set False here.
            Dim Test As Boolean = False
            Dim st As DateTime = Now

            Call GetDrillModeForVC()                                           'VC
            If Test Then GetTimeSpan(st, "GetDrillModeForVC")

            ' The sequence is to read the drill mode, clear the tie-in flag, reset the virtual
            ' surveys, and rebuild the slide tag. Then AlreadyLoadedSlidesForVC is cleared so the
            ' slides are loaded again, and the scene is re-rendered last.
            HadTieInForVirtualSurveys = False
            Call ResetVirtualSurveys(False)
            Call BuildSlideTagForVC()
            AlreadyLoadedSlidesForVC = False

            If Test Then GetTimeSpan(st, "ResetVirtualSurveys")

            Call ActivateRenderTV()
        Catch ex As Exception
            Call LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnRefreshVC_Click")
        End Try
    End Sub

    Private Sub chkRotarySteerable_CheckedChanged(sender As Object, e As EventArgs) Handles chkRotarySteerable.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        Try
            ' Showing the rotary-steerable toolface layout and setting IsRSS both follow the check
            ' box, and the VC toolface box is reset to "0.00" before either branch fills it.
            tblLayout_RS_TF.Visible = chkRotarySteerable.Checked

            IsRSS = chkRotarySteerable.Checked
            txtRS_TF_VC.Text = "0.00"

            If chkRotarySteerable.Checked Then
                ' The label unit comes from the project DLS interval and LENUNIT: "ft" when it is
                ' True, otherwise "m".
                lblMotorYield.Text = "RS Yield(" & Chr(176) & "/" & CurProject.DLSLengthInteval & IIf(LENUNIT, "ft", "m") & ")"
                ' A yield of 0 or -9999.95 is replaced by the DLS of the work curve's last
                ' station, rounded to two decimals.
                If curRS_Yield = 0 OrElse curRS_Yield = -9999.95 Then
                    curRS_Yield = Format(CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).DLS, "0.00")
                End If
                txtMYInput.Text = curRS_Yield

                If curRSTF_VC = -9999.95 Then curRSTF_VC = 0
                txtRS_TF_VC.Text = curRSTF_VC
            Else
                lblMotorYield.Text = "Mot. Yield(" & Chr(176) & "/" & CurProject.DLSLengthInteval & IIf(LENUNIT, "ft", "m") & ")"
                ' Unchecking restores the motor yield instead of the RS yield.
                txtMYInput.Text = Format(curNAVMotorYield, "0.00")
            End If

        Catch ex As Exception
            Call LogException(ex, "", "")
        End Try
    End Sub

    Private Sub txtRS_TF_VC_Lostfocus(sender As Object, e As EventArgs) Handles txtRS_TF_VC.LostFocus
        ' Non-numeric text is ignored, so curRSTF_VC keeps its previous value while the box still
        ' shows what was typed.
        If IsNumeric(txtRS_TF_VC.Text) Then curRSTF_VC = txtRS_TF_VC.Text
    End Sub

    Private Sub btnAddMessage_Click(sender As Object, e As EventArgs) Handles btnAddMessage.Click
        Try
            AddComment.TopMost = True
            AddComment.Show()
        Catch ex As Exception
            Call LogException(ex, "", "")
            Exit Sub
        End Try
    End Sub


    Private Sub btnactiveplan_Click(sender As Object, e As EventArgs) Handles btnActivePlan.Click
        Try
            ' Roles 2, 4 and 5 return silently here, unlike the take-control button, which shows a
            ' message.
            Select Case User.Role
                Case 2, 4, 5
                    Exit Sub
            End Select
            ' The window's top is placed so the active-plan group sits just above the navigator at
            ' the bottom of tab3D_Right, converted to screen coordinates. For example, a height of
            ' 800 with a 200 navigator and a 150 group puts it at client y 450.
            Dim loc As System.Drawing.Point = tab3D_Right.PointToScreen(New System.Drawing.Point(0, tab3D_Right.Height - PnlNavigator.Height - frmDDProjection.grpActivePlan.Height))

            frmDDProjection.Location = loc
            frmDDProjection.Show()
        Catch ex As Exception
            Call LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnactiveplan_Click")
            Exit Sub
        End Try

    End Sub

    Private Sub LayoutReadings_Paint(sender As Object, e As PaintEventArgs) Handles LayoutReadings.Paint

    End Sub


    Private Sub chkFromLastSurvey_CheckedChanged(sender As Object, e As EventArgs) Handles chkFromLastSurvey.CheckedChanged
        Try
            ' Projections are rebuilt from the last survey on both checking and unchecking, since
            ' the check state is not read here.
            Call CreateXProjections(TypeSurvey.LastSurvey, False, -1000, 0, 0, 0, 0, 0, False, True)
        Catch ex As Exception
            LogException(ex, "", "")
            Exit Sub
        End Try
    End Sub

    Private Sub btnHydraulics_Click(sender As Object, e As EventArgs) Handles btnHydraulics.Click
        Try
            ' frmHydraulicsLoading is False only while the parameter dictionary is updated, and it
            ' is True again before BHA data is pulled.
            frmHydraulicsLoading = False
            Call UpdateParameterDictionary(True)
            frmHydraulicsLoading = True

            Hydraulics.GetBHADataFromHawkEye(True, 0, 0)

        Catch ex As Exception
            Call LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnHydraulics_Click")
            Exit Sub
        End Try
    End Sub

    Private Sub btnCallWinSurv3_Click(sender As Object, e As EventArgs) Handles btnCallWinSurv3.Click
        Try
            ' WinSurv3 is treated as installed only if its DLL exists at the resolved local path;
            ' the component is created lazily once and reused afterwards.
            Dim Path As String = LocalPath("C:\ElleNex\WinSurv3\WinSurvWPF.dll")
            If Not File.Exists(Path) Then
                MessageBox.Show("Please install WinSurv3.")
                Exit Sub
            End If
            If ws3 Is Nothing Then InitWS3()
            If ws3 Is Nothing Then
                MessageBox.Show("Program failed to initialize WinSurv3.")
                Exit Sub
            End If

            Dim index As Integer = -1
            Dim jobno As String
            Dim bhano As Integer
            ' The work curve is preferred when set and present in CurXSurveys; otherwise the
            ' current curve supplies the job number, and the last station's BHA number is used.
            If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) Then
                index = indexWorkCurve
            Else
                index = indexCurrentCurve
            End If
            jobno = CurXSurveys(CStr(index)).Jobno
            bhano = CurXSurveys(CStr(index)).XSurvey(CurXSurveys(CStr(index)).XSurvey.Count - 1).BHAno

            ' Casing is copied into the job table before the window opens, and WinSurv3 is pointed
            ' at the same database file, so it reads the wellpath's current casing.
            Call CopyDataFromTblWellpathCasingToTblJobcasing(index, jobno)

            ws3.DBFilePath = HawkEyeFilePath
            ws3.SelJobID = jobno
            ws3.SelBHANo = bhano
            ws3.OpenWindow()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnCallWinSurv3_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the copy for the work curve. The wellpath's casing rows are replaced with the job's
    ''' casing rows, and existing colours are kept by position.
    ''' </summary>
    Public Sub CopyDataFromTblJobCasingToTblWellpathcasing(jobno As String)
        Try
            If indexWorkCurve = -1 Then Exit Sub
            TbljobcasingTableAdapter.Connection.ConnectionString = ConnectString
            ' ClearBeforeFill makes each fill replace the table's rows instead of appending to
            ' them.
            TbljobcasingTableAdapter.ClearBeforeFill = True

            TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            TblWellPathCasingTableAdapter.ClearBeforeFill = True

            TbljobcasingTableAdapter.FillByJobID(DataSet_Target.tbljobcasing, jobno)
            Dim arr As Integer() = Nothing
            ' If the job has no casing rows, the wellpath casing is left untouched.
            If DataSet_Target.tbljobcasing.Rows.Count > 0 Then
                TblWellPathCasingTableAdapter.FillByWellID(DataSet_Target.tblWellPathCasing, indexWorkCurve)

                If DataSet_Target.tblWellPathCasing.Count > 0 Then
                    ' Colours are saved by row position before deletion. For example, two old rows
                    ' coloured A and B and three job rows give new rows A, B, and the green
                    ' default.
                    ReDim arr(DataSet_Target.tblWellPathCasing.Count - 1)
                    For I As Integer = 0 To DataSet_Target.tblWellPathCasing.Count - 1
                        arr(I) = DataSet_Target.tblWellPathCasing.Rows(I)("Color")
                    Next

                    '--- remove all on tblwellpathcasing
                    For I As Integer = DataSet_Target.tblWellPathCasing.Count - 1 To 0 Step -1
                        ' Deleting from the end keeps the remaining indexes valid. Update sends
                        ' the deletions, and the refill leaves an empty table of the right shape
                        ' for the new rows.
                        DataSet_Target.tblWellPathCasing.Rows(I).Delete()
                    Next
                    TblWellPathCasingTableAdapter.Update(DataSet_Target.tblWellPathCasing)
                    TblWellPathCasingTableAdapter.FillByWellID(DataSet_Target.tblWellPathCasing, indexWorkCurve)
                End If
                For I As Integer = 0 To DataSet_Target.tbljobcasing.Rows.Count - 1
                    Dim drTarget As DataRow = DataSet_Target.tblWellPathCasing.NewRow
                    Dim drSource As DataRow = DataSet_Target.tbljobcasing.Rows(I)

                    drTarget("Well_ID") = indexWorkCurve
                    drTarget("Size") = drSource("Size")
                    drTarget("Weight") = drSource("Weight")
                    drTarget("ID") = drSource("ID")
                    drTarget("OD") = drSource("OD")
                    drTarget("Top Depth") = drSource("Top Depth")
                    drTarget("Set Depth") = drSource("Set Depth")
                    drTarget("Depth_Flag") = 0
                    ' Positions beyond the saved colours get the negated ARGB value of green.
                    If arr IsNot Nothing AndAlso arr.GetUpperBound(0) >= 0 AndAlso I <= arr.GetUpperBound(0) Then
                        drTarget("Color") = arr(I)
                    Else
                        drTarget("Color") = -System.Drawing.Color.Green.ToArgb
                    End If
                    drTarget("JobID") = jobno
                    drTarget("Run_After_BHA_No") = drSource("Run_After_BHA_No")
                    drSource = Nothing
                    DataSet_Target.tblWellPathCasing.Rows.Add(drTarget)
                Next
                ' One Update inserts all of the new rows together.
                TblWellPathCasingTableAdapter.Update(DataSet_Target.tblWellPathCasing)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CopyDataFromTblJobCasingToTblWellpathcasing")
        End Try
    End Sub
End Class
