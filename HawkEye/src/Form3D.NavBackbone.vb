' These Form3D members manage the NAV viewer's active plan ("Backbone") curve and a few related
' controls. The Create and Undo buttons drive it: ShootNewBackbone picks a start point and inputs
' from text boxes and passes them to clsLimits.ShootActivePlan. When TargetCurve holds more than
' one point, it records the plan in curBackbone. GetNavBackboneData reloads the newest saved plan
' as JSON from the NavBackbone SQL table, writes it back into the same boxes and rebuilds the
' target and virtual curves. The state that ties these together is curBackbone, TargetCurve,
' VirtualCurve, indexWorkCurve, LastBackboneTime and the ProcessingBackboneData guard.
Imports System.Data.OleDb
Imports System.Xml.Serialization
Imports Surveys
Imports NAVManager
Imports System.Threading.Thread
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Math
Imports Newtonsoft.Json
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the job's casing rows with the well path's rows. Nothing is touched when the well
    ''' path has no casing rows. CInt(WellID) throws on a non-numeric id, and that exception is only
    ''' logged.
    ''' </summary>
    Public Sub CopyDataFromTblWellpathCasingToTblJobcasing(ByVal WellID As String, ByVal jobno As String)
        Try
            Me.TbljobcasingTableAdapter.Connection.ConnectionString = ConnectString
            Me.TbljobcasingTableAdapter.ClearBeforeFill = True
            Me.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            Me.TblWellPathCasingTableAdapter.ClearBeforeFill = True
            Me.TblWellPathCasingTableAdapter.FillByWellID(Me.DataSet_Target.tblWellPathCasing, CInt(WellID))
            If Me.DataSet_Target.tblWellPathCasing.Rows.Count > 0 Then
                Me.TbljobcasingTableAdapter.FillByJobID(Me.DataSet_Target.tbljobcasing, jobno)
                Dim i As Integer
                'First: delete casing rows of current job#
                If Me.DataSet_Target.tbljobcasing.Count > 0 Then
                    ' Walking backwards keeps the remaining indexes valid. Delete removes newly
                    ' added rows from the collection outright, while it only marks loaded rows as
                    ' deleted.
                    For i = Me.DataSet_Target.tbljobcasing.Count - 1 To 0 Step -1
                        Me.DataSet_Target.tbljobcasing.Rows(i).Delete()
                    Next i
                    ' The deletions are written before any inserts. If a later step throws, the
                    ' job's old casing is already gone from the database.
                    Me.TbljobcasingTableAdapter.Update(Me.DataSet_Target.tbljobcasing)
                    ' With ClearBeforeFill set, this refill leaves only the rows still stored for
                    ' the job, so the rows that were marked deleted do not linger beside the new
                    ' ones.
                    Me.TbljobcasingTableAdapter.FillByJobID(Me.DataSet_Target.tbljobcasing, jobno)
                End If
                'copy casing rows from tblWellPathCasing to tbljobcasing
                For i = 0 To Me.DataSet_Target.tblWellPathCasing.Rows.Count - 1
                    ' NewRow gives a row with the table's schema. It is not part of the table
                    ' until Rows.Add below.
                    Dim drj As DataRow = Me.DataSet_Target.tbljobcasing.NewRow()
                    With Me.DataSet_Target.tblWellPathCasing.Rows(i)
                        drj("Job ID") = jobno
                        drj("Size") = .Item("Size")
                        drj("Weight") = .Item("Weight")
                        drj("ID") = .Item("ID")
                        drj("OD") = .Item("OD")
                        drj("Top Depth") = .Item("Top Depth")
                        drj("Set Depth") = .Item("Set Depth")
                    End With
                    Me.DataSet_Target.tbljobcasing.Rows.Add(drj)
                Next
                ' One Update call inserts every copied row.
                Me.TbljobcasingTableAdapter.Update(Me.DataSet_Target.tbljobcasing)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "CopyDataFromTblWellpathCasingToTblJobcasing")
        End Try
    End Sub
    ''' <summary>
    ''' CheckedChanged also fires when the button is unchecked, so only the newly checked button
    ''' refreshes the grid. The grid is not filled outside the NAV viewer or when the curve is
    ''' empty.
    ''' </summary>
    Private Sub radVirtualCurve_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radVirtualCurve.CheckedChanged
        If radVirtualCurve.Checked Then
            If intViewer <> TypeUsage.NAV Then Exit Sub
            If VirtualCurve Is Nothing OrElse VirtualCurve.XSurvey.Count = 0 Then Exit Sub
            FillGridForTestCurve(3, 0)
        End If
    End Sub

    ''' <summary>
    ''' The job sent is the one on the current work curve picked by indexWorkCurve. Any failure is
    ''' logged, and it is shown only in DebugMode.
    ''' </summary>
    Private Sub btnSendJobToServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendJobToServer.Click
        Try
            Dim jobname As String = WinSurv3_Module.SendSelectedJobToRemoteServer("", CurXSurveys.Item(indexWorkCurve).Jobno)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "btnSendJobToServer")
        End Try
    End Sub

    Private Sub radBackboneCurve_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radBackboneCurve.CheckedChanged
        If radBackboneCurve.Checked Then
            If intViewer <> TypeUsage.NAV Then Exit Sub
            If TargetCurve Is Nothing OrElse TargetCurve.XSurvey.Count = 0 Then Exit Sub
            FillGridForTestCurve(0, 0)
        End If
    End Sub
    Private Sub radDrillCurve_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radDrillCurve.CheckedChanged
        If radDrillCurve.Checked Then
            If intViewer <> TypeUsage.NAV Then Exit Sub
            If DrillCurve Is Nothing OrElse DrillCurve.XSurvey.Count = 0 Then Exit Sub
            FillGridForTestCurve(1, 0)
        End If
    End Sub
    ''' <summary>
    ''' Skipped until the form has finished loading, so the tab's fonts are resized only for a user
    ''' resize.
    ''' </summary>
    Private Sub Form3D_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If Not Form3DLoaded Then Exit Sub
        ResizefontsforTabSetPoints(TabSetPoints)
    End Sub
    Private Sub chkShowSlides3d_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowSlides3d.CheckedChanged, _
        chkShowCompass3d.CheckedChanged, _
        chkShowGauges3d.CheckedChanged
        ' One handler serves three checkboxes and mirrors each onto its matching control. While
        ' blnForm3DLoading is set, nothing is copied, so restoring the saved state at load does
        ' not ripple onward.
        Dim chk As CheckBox = CType(sender, CheckBox)
        If blnForm3DLoading Then Exit Sub
        Select Case chk.Name
            Case chkShowCompass3d.Name
                rbShowCompass.Checked = chk.Checked
            Case chkShowSlides3d.Name
                chkShowRTSliding.Checked = chk.Checked
            Case chkShowGauges3d.Name
                chkShowGauges.Checked = chk.Checked
        End Select
    End Sub

    ''' <summary>
    ''' Shoot new Active plan (Backbone) curve
    ''' </summary>
    ''' <param name="UseBackboneTarget">use target from Backbone data, not from Input data</param>
    ''' <param name="UseEndPtOfVirtualCurve">use the end point from the current Virtual Curve</param>
    ''' <param name="UseLastSurveyPoint">use the last survey point except last Virtual Point where UseEndPtOfVirtualCurve=True</param>
    Public Sub ShootNewBackbone(ByVal UseBackboneTarget As Boolean, _
                                     ByVal UseEndPtOfVirtualCurve As Boolean, _
                                     ByVal UseLastSurveyPoint As Boolean)
        Try
            ' Without a proposal curve there is nothing to shoot against.
            If indexProposalCurve = -1 Then Exit Sub
            Dim dls1_Lat As Double
            Dim dls2_Lat As Double
            ' A single DLS box feeds both values. A non-numeric entry leaves both at 0.
            If IsNumeric(txtActivePlanDLS.Text) Then
                dls1_Lat = CDbl(txtActivePlanDLS.Text)
                dls2_Lat = dls1_Lat
            End If
            Dim pre As Double = 0
            ' Pre-hold and tangent take only positive entries; zero, negative or non-numeric text
            ' gives 0.
            If IsNumeric(txtNavPreHold.Text) AndAlso CDbl(txtNavPreHold.Text) > 0 Then
                pre = CDbl(txtNavPreHold.Text)
            End If
            Dim tan As Double = 0
            If IsNumeric(txtNavTangent.Text) AndAlso CDbl(txtNavTangent.Text) > 0 Then
                tan = CDbl(txtNavTangent.Text)
            End If
            Dim uD As Double = 0
            ' Up/down and left/right offsets keep their sign, so -20 stays -20; only zero or
            ' non-numeric text gives 0.
            If IsNumeric(txtTarg1UpDown.Text) AndAlso Math.Abs(CDbl(txtTarg1UpDown.Text)) <> 0 Then
                uD = CDbl(txtTarg1UpDown.Text)
            End If
            Dim lR As Double = 0
            If IsNumeric(txtTarg1LeftRight.Text) AndAlso Math.Abs(CDbl(txtTarg1LeftRight.Text)) > 0 Then
                lR = CDbl(txtTarg1LeftRight.Text)
            End If

            ' A virtual curve of at least two points is needed even when the start comes from the
            ' last survey.
            If VirtualCurve Is Nothing OrElse VirtualCurve.XSurvey.Count < 2 Then Exit Sub
            Dim sumMD As Double, sumInc As Double, sumAzm As Double, sumTVD As Double, sumNS As Double, sumEW As Double
            ' The start point is chosen by priority. The last survey of the work curve comes
            ' first. The end of the virtual curve comes next. Otherwise the backbone tie point is
            ' used if a target is stored, and failing that the virtual curve's end.
            If UseLastSurveyPoint Then
                If indexWorkCurve = -1 OrElse CurXSurveys.IsContain(indexWorkCurve) = False OrElse CurXSurveys.Item(indexWorkCurve).XSurvey.Count < 2 Then Exit Sub
                Dim tmpSur As Survey
                tmpSur = CurXSurveys.Item(indexWorkCurve).XSurvey.Item(CurXSurveys.Item(indexWorkCurve).XSurvey.Count - 1)
                sumMD = tmpSur.MD
                sumInc = tmpSur.Inc
                sumAzm = tmpSur.Azm
                sumTVD = tmpSur.TVD
                sumNS = tmpSur.NS
                sumEW = tmpSur.EW
            Else
                If UseEndPtOfVirtualCurve Then
                    Dim tmpSur As Survey = VirtualCurve.XSurvey.Item(VirtualCurve.XSurvey.Count - 1)
                    sumMD = tmpSur.MD
                    sumInc = tmpSur.Inc
                    sumAzm = tmpSur.Azm
                    sumTVD = tmpSur.TVD
                    sumNS = tmpSur.NS
                    sumEW = tmpSur.EW
                Else
                    ' -9999.95 marks "no value" for MD and TVD fields throughout this code. Here
                    ' it means no backbone target has been stored yet.
                    If curBackbone.TargetTVD <> -9999.95 Then
                        With curBackbone
                            sumMD = .MD
                            sumInc = .Inc
                            sumAzm = .Azm
                            sumTVD = .TieTVD
                            sumNS = .TieNS
                            sumEW = .TieEW
                        End With
                    Else
                        Dim tmpSur As Survey = VirtualCurve.XSurvey.Item(VirtualCurve.XSurvey.Count - 1)
                        sumMD = tmpSur.MD
                        sumInc = tmpSur.Inc
                        sumAzm = tmpSur.Azm
                        sumTVD = tmpSur.TVD
                        sumNS = tmpSur.NS
                        sumEW = tmpSur.EW
                    End If
                End If
            End If


            ' A typed MD on plan counts only beyond the start MD. With a start at 5000, an entry
            ' of 5090 is used, while 4900 leaves the -9999.95 marker.
            Dim nextSurveyMDonPath As Double = -9999.95
            If IsNumeric(txtMDonPlan.Text) Then
                If CDbl(txtMDonPlan.Text) > sumMD Then
                    nextSurveyMDonPath = CDbl(txtMDonPlan.Text)
                End If
            End If
            ' Shooting to the backbone target ignores any MD on plan.
            If UseBackboneTarget Then nextSurveyMDonPath = -9999.95
            ' UseInputTangent applies to one shot only and is reset here; without it the hold is
            ' the one that reaches the target, not the box's last one.
            If UseInputTangent Then
                UseInputTangent = False
                nextSurveyMDonPath = -9999.95
            Else
                tan = 0
            End If

            ' The shot's result is read from TargetCurve right after this call.
            clsLimits.ShootActivePlan(clsLimits.BackboneProj.TargetLineAlign, dls1_Lat, dls2_Lat, pre, tan, sumMD, sumInc, sumAzm, sumTVD, sumNS, sumEW, _
                        uD, lR, UseBackboneTarget, nextSurveyMDonPath)

            ' A missing target curve, or one of a single point, triggers a second shot toward the
            ' input target. That shot uses no MD on plan and no tangent.
            If TargetCurve Is Nothing OrElse TargetCurve.XSurvey.Count() = 1 Then
                UseBackboneTarget = False
                nextSurveyMDonPath = -9999.95
                tan = 0
                ' This raises a tiny offset to +0.01 whatever its sign: 0 and -0.005 both become
                ' 0.01, while -0.5 is kept.
                If Math.Abs(uD) < 0.01 Then uD = 0.01

                clsLimits.ShootActivePlan(clsLimits.BackboneProj.TargetLineAlign, dls1_Lat, dls2_Lat, pre, tan, sumMD, sumInc, sumAzm, sumTVD, sumNS, sumEW, _
                                    uD, lR, UseBackboneTarget, nextSurveyMDonPath)
            End If

            ' curBackbone and the boxes change only in the NAV viewer and only when the shot gave
            ' a target curve of more than one point.
            If intViewer <> TypeUsage.NAV Then Exit Sub
            If TargetCurve Is Nothing OrElse TargetCurve.XSurvey.Count() = 1 Then Exit Sub

            ' The tie point comes from the target curve's first point and the target fields from
            ' its last point.
            With curBackbone
                .MD = TargetCurve.XSurvey.Item(0).MD
                .Inc = TargetCurve.XSurvey.Item(0).Inc
                .Azm = TargetCurve.XSurvey.Item(0).Azm
                .TieTVD = TargetCurve.XSurvey.Item(0).TVD
                .TieNS = TargetCurve.XSurvey.Item(0).NS
                .TieEW = TargetCurve.XSurvey.Item(0).EW
                .DLS1 = dls1_Lat
                .DLS2 = dls2_Lat
                .PreHold = pre
                ' The stored tangent is the plan's hold (BackboneTangent) rounded to two decimals.
                .Tangent = Format(BackboneTangent, "0.00")
                .UpDown = uD
                .LeftRight = lR
                ' This key uses the same work-curve index and job guid format that
                ' GetNavBackboneData sends as @objid.
                .ObjID = indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid
                .ProposalID = indexProposalCurve
                ' Stored in UTC.
                .AppliedTime = Now.ToUniversalTime
                .AppliedUser = UserID
                'add targetTVD, targetSubsea, targetNS, targetEW, targetInc and targetAzm at new Target's point
                Dim iLastPt As Integer = TargetCurve.XSurvey.Count - 1
                .TargetTVD = TargetCurve.XSurvey.Item(iLastPt).TVD
                .TargetSubsea = TargetCurve.XSurvey.Item(iLastPt).SubSea
                .TargetNS = TargetCurve.XSurvey.Item(iLastPt).NS
                .TargetEW = TargetCurve.XSurvey.Item(iLastPt).EW
                ' Inclination and azimuth are rounded to two decimals before they are stored.
                .TargetInc = Format(TargetCurve.XSurvey.Item(iLastPt).Inc, "0.00")
                .TargetAzm = Format(TargetCurve.XSurvey.Item(iLastPt).Azm, "0.00")
                'added next survey MD on Active Plan (Milepost.MD)
                .MDonPlan = nextSurveyMDonPath

                ' Writing the values back means the next shot starts from them. A -9999.95 MD on
                ' plan shown here is numeric but never above a start MD, so the next shot again
                ' treats it as unset.
                txtNavTangent.Text = .Tangent
                txtActivePlanDLS.Text = Format(dls1_Lat, "0.00")
                txtMDonPlan.Text = .MDonPlan
                Targ1AZM.Text = Format(.TargetAzm, "0.0")
                targ1INC.Text = Format(.TargetInc, "0.0")
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "ShootNewBackbone")
        End Try
    End Sub

    ''' <summary>
    ''' ShootNewBackbone runs first, starting from the virtual curve's end or, when the box is
    ''' checked, from the last survey. The drill curve is then reshot from the last survey MD, or
    ''' the virtual curve from its earlier start point.
    ''' </summary>
    Private Sub btnActivePlanApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAPCreate.Click
        Try
            OnOffCommentsBoxes(True)
            ShootNewBackbone(False, True, chkActivePlanFromLastSurvey.Checked)
            ChangeButtonProperties(btnAPCreate, "Created", Color.Green, Nothing)
            If chkActivePlanFromLastSurvey.Checked Then
                If indexWorkCurve = -1 OrElse CurXSurveys.IsContain(indexWorkCurve) = False OrElse CurXSurveys.Item(indexWorkCurve).XSurvey.Count < 2 Then Exit Sub
                Dim tmpSur As Survey = CurXSurveys.Item(indexWorkCurve).XSurvey.Item(CurXSurveys.Item(indexWorkCurve).XSurvey.Count - 1)
                clsLimits.ShootNewBackBoneCurve_NAV(tmpSur.MD, BackboneandDrillCurveMessage)
            Else
                If Not QuickSurveyCalculator.HistoryVirtSurveys Is Nothing AndAlso QuickSurveyCalculator.HistoryVirtSurveys.Count > 1 Then
                    ' With five history points this takes item 3, the second to last, as the start
                    ' MD.
                    Dim curStPtMD As Double = QuickSurveyCalculator.HistoryVirtSurveys.Item(QuickSurveyCalculator.HistoryVirtSurveys.Count - 2).MD
                    clsLimits.CheckAndShootNewProj_NAV(False, curStPtMD, True, False)  '   - shoot new Virtual from old start point
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "btnActivePlanApply_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Undo reloads the stored plan with IsLaunching True, so the timestamp check cannot skip it.
    ''' Both buttons then show their done state, and the same follow-up shot as Create runs. When
    ''' the reload finds data it has already reshot the virtual curve once.
    ''' </summary>
    Private Sub btnAPUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAPUndo.Click
        Try
            OnOffCommentsBoxes(True)
            GetNavBackboneData(True)
            ChangeButtonProperties(btnAPCreate, "Created", Color.Green, Nothing)
            ChangeButtonProperties(btnAPSave, "Sent", Color.Green, Nothing)
            If chkActivePlanFromLastSurvey.Checked Then
                If indexWorkCurve = -1 OrElse CurXSurveys.IsContain(indexWorkCurve) = False OrElse CurXSurveys.Item(indexWorkCurve).XSurvey.Count < 2 Then Exit Sub
                Dim tmpSur As Survey = CurXSurveys.Item(indexWorkCurve).XSurvey.Item(CurXSurveys.Item(indexWorkCurve).XSurvey.Count - 1)
                clsLimits.ShootNewBackBoneCurve_NAV(tmpSur.MD, BackboneandDrillCurveMessage)
            Else
                If Not QuickSurveyCalculator.HistoryVirtSurveys Is Nothing AndAlso QuickSurveyCalculator.HistoryVirtSurveys.Count > 1 Then
                    Dim curStPtMD As Double = QuickSurveyCalculator.HistoryVirtSurveys.Item(QuickSurveyCalculator.HistoryVirtSurveys.Count - 2).MD
                    clsLimits.CheckAndShootNewProj_NAV(False, curStPtMD, True, False)  '   - shoot new Virtual from old start point
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "btnAPUndo_Click")
        End Try
    End Sub

    Private Sub btnSaveBackbone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAPSave.Click
        Try
            ' Saving sets only the Save button's state; Create keeps its own.
            SaveBackboneToDB()
            ChangeButtonProperties(btnAPSave, "Sent", Color.Green, Nothing)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "btnSaveBackbone_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the newest stored backbone for this job and work curve. When IsLaunching is False, the
    ''' call returns early unless the driller interface is being updated, and it applies only a row
    ''' newer than LastBackboneTime.
    ''' </summary>
    Public Sub GetNavBackboneData(ByVal IsLaunching As Boolean)
        If intViewer <> TypeUsage.NAV Then Exit Sub
        If IsLaunching = False Then
            If UpdateDrillerInterface = False Then Exit Sub
        End If
        ' The flag blocks overlapping calls. Each exit after this point clears it, either in the
        ' first Catch or in the final Finally.
        If ProcessingBackboneData Then Exit Sub
        ProcessingBackboneData = True
        Dim dtpickerT As Date = Now
        Dim IsNewDataPresent As Boolean = False
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As SqlClient.SqlCommand
        Dim MyConnection As New SqlClient.SqlConnection(RTConnect)
        Dim strSQL As String
        Dim sBefore As Integer = -1
        Dim dtp As Date = Nothing
        Dim tmpstr As String = ""

        Try
            ' Sorting newest first and reading one row means only the latest saved plan is seen.
            strSQL = "SELECT TimeStamp, Properties FROM NavBackbone WHERE ID = @ID AND objid = @objid ORDER BY TimeStamp DESC"
            OpenSQL_Connection(MyConnection)
            cmd = New SqlClient.SqlCommand(strSQL, MyConnection)
            ' Concatenating with "" turns the job id into a string parameter.
            cmd.Parameters.AddWithValue("@ID", "" & LT_Viewer.curJob.pdtID)
            cmd.Parameters.AddWithValue("@objid", indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid)
            dr = cmd.ExecuteReader()
            If dr.HasRows Then
                dr.Read()
                If Convert.IsDBNull(dr("TimeStamp")) = True Then
                    'no data available
                Else
                    dtp = dr("TimeStamp")
                    tmpstr = dr("Properties")
                    If IsLaunching Then
                        IsNewDataPresent = True
                    Else
                        ' A launch load does not move LastBackboneTime forward. A later polling
                        ' call can therefore apply that same row again if it is newer than the
                        ' stored time.
                        If dtp > LastBackboneTime Then
                            LastBackboneTime = dtp
                            IsNewDataPresent = True
                        End If
                    End If
                End If
                dr.Close()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(MyConnection)
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "GetNavBackboneData")
            ProcessingBackboneData = False
            ' The Finally below still runs before the method leaves.
            Exit Sub
        Finally
            CloseSQL_Connection(MyConnection)
        End Try
        Try
            If IsNewDataPresent AndAlso tmpstr <> "" Then
                ' The whole curBackbone object is replaced by the stored one, so fields absent
                ' from the JSON are not kept from the old object.
                curBackbone = JsonConvert.DeserializeObject(Of BackboneProperties)(tmpstr)
                ' The boxes are filled only when a positive tie MD was stored. The target curve
                ' below is rebuilt either way.
                If curBackbone.MD > 0 Then
                    txtMDonPlan.Text = curBackbone.MDonPlan
                    txtActivePlanDLS.Text = curBackbone.DLS1
                    txtNavPreHold.Text = curBackbone.PreHold
                    txtNavTangent.Text = curBackbone.Tangent
                    txtTarg1UpDown.Text = curBackbone.UpDown
                    txtTarg1LeftRight.Text = curBackbone.LeftRight

                    Dim TargetTVD As Double = curBackbone.TargetTVD
                    Dim TargetSubsea As Double = curBackbone.TargetSubsea
                    Dim TargetNS As Double = curBackbone.TargetNS
                    Dim TargetEW As Double = curBackbone.TargetEW
                    Dim TargetInc As Double = curBackbone.TargetInc
                    Dim TargetAzm As Double = curBackbone.TargetAzm
                    Dim msgg As String = ""
                End If
                ' The target curve is rebuilt from the stored tie point: MD, inclination, azimuth,
                ' TVD, NS and EW.
                NAV_Module.GetTargetCurve(curBackbone.MD, _
                                          curBackbone.Inc, _
                                          curBackbone.Azm, _
                                          curBackbone.TieTVD, _
                                          curBackbone.TieNS, _
                                          curBackbone.TieEW, _
                                          True)
                ' Reshoots the virtual curve from the second-to-last history point, as the Create
                ' and Undo buttons do.
                If Not QuickSurveyCalculator.HistoryVirtSurveys Is Nothing AndAlso QuickSurveyCalculator.HistoryVirtSurveys.Count > 1 Then
                    Dim curStPtMD As Double = QuickSurveyCalculator.HistoryVirtSurveys.Item(QuickSurveyCalculator.HistoryVirtSurveys.Count - 2).MD
                    clsLimits.CheckAndShootNewProj_NAV(False, curStPtMD, True, False)  '   - shoot new Virtual from old start point
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Processing data for Backbone's Properties")
        Finally
            ' Runs after the first try block succeeds, whether or not new data was applied.
            ProcessingBackboneData = False
        End Try
    End Sub
    
End Class
