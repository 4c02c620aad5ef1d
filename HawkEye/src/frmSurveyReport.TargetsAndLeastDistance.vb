' Labels targets with their nearest point on the current curve, builds the least-distance data for
' the survey report, and handles the input controls that drive both. ProcessInterpolatedTargets
' turns each target on the curve's slot into an "MD,|# label" entry and hands the list to
' InterPolateSurveysFromList. The increment and cut-off boxes store their text in Tag on focus. On
' leave they clamp and save the value with SaveSetting, and they rerun processing only when the
' text has changed. GenerateLeastDistanceReport has GetCheckedCurves fill strCurveChecked, loads
' the reference survey into CurCurveAndProj, runs the proximity calculation and filters its
' ladder-plot rows into CompRows for CheckValidData. Curve, OriginalSurvey, RefCurveID and
' maxTVDInc are shared across these members.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Math
Imports Ruler
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports gembox.spreadsheet
Imports DxVBLib
Imports Microsoft.Office.Interop.Excel
Imports word = Microsoft.Office.Interop.Word
Imports System.Data.SqlClient.SqlException
Imports Dataset_SurLoc
Imports Microsoft.Reporting.WinForms
Imports Dataset_Target
Imports Surveys.Survey
Imports System.Threading.Thread
Imports Gnostice.Documents
Imports System.Windows.Forms.DataVisualization.Charting
Imports Excel



Imports System.IO.File
Imports DevExpress.XtraEditors.Repository
Imports Gembox.Spreadsheet.Drawing

Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one label per target on the current curve's slot, keyed by the measured depth of its
    ''' closest point, and passes the list to InterPolateSurveysFromList. Proximity.TrueDistTargets
    ''' is sized to Count + 1 so the 1-based target index i can be used directly as its slot.
    ''' </summary>
    Public Sub ProcessInterpolatedTargets()
        If LT_Viewer.frm3D.XTARGETS.Count = 0 Then Exit Sub
        ReDim Proximity.TrueDistTargets(LT_Viewer.frm3D.XTARGETS.Count)
        ' Entries take the form "MD,|# label". Slots 0 to 1000 are available, and after the loop
        ' the array is cut to the used count, leaving it empty when intArrCount stays -1.
        Dim arrTarget(1000) As String
        Dim intArrCount As Integer = -1

        Dim strUnit As String = IIf(LENUNIT = True, " ft ", " m ")
        ' Distance threshold in the current length unit: 1 when LENUNIT is True (feet, per
        ' strUnit), 0.3048 otherwise. At or below it a target is listed by name only.
        Dim intMultNum As Double = IIf(LENUNIT = True, 1, 0.3048)

        For i = 1 To LT_Viewer.frm3D.XTARGETS.Count
            Dim row As Dataset_Target.TARGETSRow = LT_Viewer.frm3D.XTARGETS.Item(i).TargetInfo
            Dim eeww As Double = row.EW
            Dim nnss As Double = row.NS
            Dim tvdd As Double = row.TVD
            Dim blnProcess As Boolean = True
            ' The condition reduces to SHAPE being "OTHER", "LITH" or "WAYPOINT3D". Those targets
            ' are skipped, as are targets assigned to another slot.
            If Not (row.SHAPE <> "OTHER" AndAlso row.SHAPE <> "LITH") OrElse row.SHAPE = "WAYPOINT3D" Then
                blnProcess = False
            End If
            Dim Dist As Proximity.NormalDist
            Dim verDist As Double = -999

            If row.SLOT_Assigned <> Curve.SlotID Then Continue For
            If Not blnProcess Then Continue For

            ' verDist keeps its -999 sentinel unless the call sets it. A set verDist below
            ' maxTVDInc (taken from the cut-off box) selects the TVD-intersection result;
            ' otherwise the closest-point search in the Else branch is used.
            Call Proximity.GetTVDIntersectFromPoint(Curve.Well_ID, Dist, row.EW, row.NS, row.TVD, verDist)

            If verDist <> -999 AndAlso verDist < maxTVDInc Then

                Dim mindist1 As New Proximity.mindist
                mindist1.ud = Dist.ud
                mindist1.lr = Dist.lr
                mindist1.distance = Dist.distance
                mindist1.MDTo = Dist.ToMD
                Proximity.TrueDistTargets(i).Info = mindist1

                Proximity.TrueDistTargets(i).Typedist = "TVD"
                Proximity.TrueDistTargets(i).FromName = row.NAME
                Proximity.TrueDistTargets(i).ToName = Curve.Curvename
                Dim x As String = LT_Viewer.frm3D.XTARGETS.Item(i).TargetInfo.NAME
                ' The offsets are negated before wording. With ud = -12.5 and lr = 3, d1 = 12.5
                ' gives "12.50 ft north" and d2 = -3 gives "3.00 ft west". A distance below 0.001
                ' leaves only the name.
                Dim d1 As Double = -Proximity.TrueDistTargets(i).Info.ud
                Dim d2 As Double = -Proximity.TrueDistTargets(i).Info.lr
                If Proximity.TrueDistTargets(i).Info.distance < 0.001 Then
                Else
                    x = x & ", Dist. " & Format(Proximity.TrueDistTargets(i).Info.distance, "0.00") & strUnit & ", target is " & Format(Abs(d1), "0.00") & strUnit & IIf(d1 >= 0, "north, ", "south, ") & Format(Math.Abs(d2), "0.00") & strUnit & IIf(d2 >= 0, "east", "west")
                End If
                intArrCount += 1
                arrTarget(intArrCount) = Proximity.TrueDistTargets(i).Info.MDTo & ",|# " & x

            Else
                ' The target point is passed as x = EW, y = TVD shifted by RefTVDtosubsea, and z =
                ' NS.
                Dim curvePoint As DxVBLibA.D3DVECTOR
                curvePoint.x = CSng(row.EW)
                curvePoint.y = CSng(row.TVD + Curve.RefTVDtosubsea)
                curvePoint.z = CSng(row.NS)
                Dim THDist As Double, THNorth As Double, THEast As Double
                Proximity.TargetToCurve(Curve.SurveyID, curvePoint, LT_Viewer.frm3D.XTARGETS.Item(i).Index, THDist, THNorth, THEast)
                If Not Proximity.TrueDistTargets Is Nothing Then
                    ' Only entries whose ToName is set after TargetToCurve are labelled and
                    ' listed; others add nothing to arrTarget.
                    If Not Proximity.TrueDistTargets(i).ToName Is Nothing Then

                        Dim x As String = LT_Viewer.frm3D.XTARGETS.Item(i).TargetInfo.NAME

                        If Proximity.TrueDistTargets(i).Info.distance > intMultNum Then
                            Dim d1 As Double = -Proximity.TrueDistTargets(i).Info.ud
                            Dim d2 As Double = -Proximity.TrueDistTargets(i).Info.lr
                            ' With THDist above 0.01, the offsets are worded as above/below and
                            ' left/right. Otherwise the label gives the horizontal distance and
                            ' azimuth from (THNorth, THEast) to the target's NS/EW, with both
                            ' depths passed as 0, and gives no distance when that is 0.01 or less.
                            If THDist > 0.01 Then
                                x = x & ", Dist. " & Format(Proximity.TrueDistTargets(i).Info.distance, "0.00") & strUnit & ", target is " & Format(Abs(d1), "0.00") & strUnit & IIf(d1 >= 0, "above, ", "below, ") & Format(Math.Abs(d2), "0.00") & strUnit & IIf(d2 >= 0, "left", "right")
                            Else
                                Dim dist1 As Double, azm1 As Double, vec1 As Double
                                Call CalcDirDist(CSng(THNorth), 0!, CSng(THEast), CSng(LT_Viewer.frm3D.XTARGETS.Item(i).TargetInfo.NS), 0!, CSng(LT_Viewer.frm3D.XTARGETS.Item(i).TargetInfo.EW), dist1, azm1, vec1)
                                If dist1 > 0.01 Then
                                    x = x & ", Dist. " & Format(dist1, "0.00") & IIf(LENUNIT = True, " ft @", " m @ ") & Format(azm1, "0.00") & Chr(176) & " Azm"
                                End If
                            End If

                            ' A target whose closest point is the last survey station (MD within
                            ' 0.001), and whose TVD plus RefTVDToMSL is greater than that
                            ' station's TVD, is left out of the list.
                            If Math.Abs(Proximity.TrueDistTargets(i).Info.MDTo - Curve.xsurvey.Item(Curve.xsurvey.Count - 1).MD) < 0.001 AndAlso row.TVD + CurProject.RefTVDToMSL > Curve.xsurvey.Item(Curve.xsurvey.Count - 1).TVD Then
                            Else
                                intArrCount += 1
                                arrTarget(intArrCount) = Proximity.TrueDistTargets(i).Info.MDTo & ",|# " & x

                            End If

                        Else
                            intArrCount += 1
                            arrTarget(intArrCount) = Proximity.TrueDistTargets(i).Info.MDTo & ",|# " & x
                        End If

                    End If
                End If
            End If
            row = Nothing
        Next

        ' Keeps entries 0 to intArrCount before the list is interpolated by MD.
        ReDim Preserve arrTarget(intArrCount)
        Call InterPolateSurveysFromList(arrTarget, "MD", Curve, True)

    End Sub

    ''' <summary>
    ''' Remembers the text on entry so LostFocus reruns the report only when the value has actually
    ''' changed. The other GotFocus handlers do the same for their boxes.
    ''' </summary>
    Private Sub txtAntiCol_Increment_GotFocus(sender As Object, e As EventArgs) Handles txtAntiCol_Increment.GotFocus
        txtAntiCol_Increment.Tag = txtAntiCol_Increment.Text
    End Sub
    ''' <summary>
    ''' Non-numeric text becomes the unit's maximum; numeric text is rounded to one decimal and then
    ''' clamped to the range for LENUNIT. For example, with a 1 to 200 ft range, "abc" becomes 200,
    ''' and "250.46" becomes 250.5 and then 200. The comparisons convert Text back to a number.
    ''' </summary>
    Public Sub CheckInputForTextBox(ByVal sender As System.Windows.Forms.TextBox, ByVal minFtValue As Double, ByVal maxFtValue As Double, ByVal minMeterValue As Double, ByVal maxMeterValue As Double)
        If Not IsNumeric(sender.Text) Then

            sender.Text = IIf(LENUNIT, maxFtValue, maxMeterValue)
        Else
            sender.Text = Math.Round(CSng(sender.Text), 1)
        End If

        If LENUNIT = True Then
            If sender.Text < minFtValue Then sender.Text = minFtValue
            If sender.Text > maxFtValue Then sender.Text = maxFtValue
        Else
            If sender.Text < minMeterValue Then sender.Text = minMeterValue
            If sender.Text > maxMeterValue Then sender.Text = maxMeterValue
        End If

    End Sub
    ''' <summary>
    ''' Clamps to 1 to 200 ft or 0.3 to 60 m, caps the value at the last station's MD, then raises
    ''' it back to the unit minimum, since a short survey can bring the cap below it. The saved
    ''' value is rounded to two decimals. Any exception ends the handler without a message.
    ''' </summary>
    Private Sub txtAntiCol_Increment_LostFocus(sender As Object, e As EventArgs) Handles txtAntiCol_Increment.LostFocus
        Try
            CheckInputForTextBox(sender, 1, 200, 0.3, 60)

            If CDbl(txtAntiCol_Increment.Text) > Curve.xsurvey(Curve.xsurvey.Count - 1).MD Then txtAntiCol_Increment.Text = Curve.xsurvey(Curve.xsurvey.Count - 1).MD

            If LENUNIT Then
                If CDbl(txtAntiCol_Increment.Text) < 1 Then txtAntiCol_Increment.Text = 1
            Else
                If CDbl(txtAntiCol_Increment.Text) < 0.3 Then txtAntiCol_Increment.Text = 0.3
            End If
            Call SaveSetting(strAppName, "Survey Report", "AntiCol_Increment", Math.Round(CDbl(txtAntiCol_Increment.Text), 2))
            If txtAntiCol_Increment.Text <> txtAntiCol_Increment.Tag Then
                ProcessInterpolateReport(True)
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub txtIncrement_GotFocus(sender As Object, e As EventArgs) Handles txtIncrement.GotFocus
        txtIncrement.Tag = txtIncrement.Text
    End Sub
    ''' <summary>
    ''' The allowed range depends on the curve type: 1 to 1000 ft or 0.3 to 300 m for SurveyType
    ''' "SURVEY", ten times those maxima otherwise. Capping and saving follow the anti-collision
    ''' box, but this setting is rounded to one decimal.
    ''' </summary>
    Private Sub txtIncrement_LostFocus(sender As Object, e As EventArgs) Handles txtIncrement.LostFocus
        Try
            If Curve.SurveyType = "SURVEY" Then
                CheckInputForTextBox(sender, 1, 1000, 0.3, 300)
            Else
                CheckInputForTextBox(sender, 1, 10000, 0.3, 3000)
            End If
            If CDbl(txtIncrement.Text) > Curve.xsurvey(Curve.xsurvey.Count - 1).MD Then txtIncrement.Text = Curve.xsurvey(Curve.xsurvey.Count - 1).MD

            If LENUNIT Then
                If CDbl(txtIncrement.Text) < 1 Then txtIncrement.Text = 1
            Else
                If CDbl(txtIncrement.Text) < 0.3 Then txtIncrement.Text = 0.3
            End If
            Call SaveSetting(strAppName, "Survey Report", "IncrementStraight", Math.Round(CDbl(txtIncrement.Text), 1))
            If txtIncrement.Text <> txtIncrement.Tag Then
                ProcessInterpolateReport(True)
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub txtCutOffValue_GotFocus(sender As Object, e As EventArgs) Handles txtCutOffValue.GotFocus
        txtCutOffValue.Tag = txtCutOffValue.Text
    End Sub
    ''' <summary>
    ''' The 0 to 89 range is the same in both units. maxTVDInc is updated and saved on every leave,
    ''' and unlike the other handlers there is no Try. The survey report is rebuilt only when the
    ''' text changed and the survey report option is selected.
    ''' </summary>
    Private Sub txtCutOffValue_LostFocus(sender As Object, e As EventArgs) Handles txtCutOffValue.LostFocus
        CheckInputForTextBox(sender, 0, 89, 0, 89)
        maxTVDInc = Math.Round(CDbl(txtCutOffValue.Text), 2)
        Call SaveSetting(strAppName, "Survey Report", "MaxIncCutOff", maxTVDInc)
        If txtCutOffValue.Text <> txtCutOffValue.Tag Then
            If Me.radSurveyReport.Checked = True Then

                Call SaveTemplateToFile(workingTemplate)
                OriginalSurvey.Copy(Curve.xsurvey)
                Call AddProjectionToCurve()
            End If
        End If
    End Sub
    Private Sub txtIncrementCurve_GotFocus(sender As Object, e As EventArgs) Handles txtIncrementCurve.GotFocus
        txtIncrementCurve.Tag = txtIncrementCurve.Text
    End Sub
    ''' <summary>
    ''' The range is 1 to 100 ft or 0.3 to 30 m, saved as IncrementCurve rounded to two decimals.
    ''' </summary>
    Private Sub txtIncrementCurve_LostFocus(sender As Object, e As EventArgs) Handles txtIncrementCurve.LostFocus
        Try
            CheckInputForTextBox(sender, 1, 100, 0.3, 30)
            If CDbl(txtIncrementCurve.Text) > Curve.xsurvey(Curve.xsurvey.Count - 1).MD Then txtIncrementCurve.Text = Curve.xsurvey(Curve.xsurvey.Count - 1).MD

            If LENUNIT Then
                If CDbl(txtIncrementCurve.Text) < 1 Then txtIncrementCurve.Text = 1
            Else
                If CDbl(txtIncrementCurve.Text) < 0.3 Then txtIncrementCurve.Text = 0.3
            End If

            Call SaveSetting(strAppName, "Survey Report", "IncrementCurve", Math.Round(CDbl(txtIncrementCurve.Text), 2))
            If txtIncrementCurve.Text <> txtIncrementCurve.Tag Then
                ProcessInterpolateReport(True)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Builds strCurveChecked as a comma list of the arr values for checked items, never looking at
    ''' item 0, so it can go straight into the "CurveID in (...)" filter. With items 2 and 4
    ''' checked, arr(2) = "7" and arr(4) = "12", the result is "7,12". It warns and returns False
    ''' when nothing is checked.
    ''' </summary>
    Private Function GetCheckedCurves() As Boolean
        Dim chk As Integer
        strCurveChecked = ""
        chk = 0
        For i = 1 To chlProComparedCurves.Items.Count - 1
            If chlProComparedCurves.GetItemChecked(i) = True Then
                chk = chk + 1
                strCurveChecked &= arr(i) & ","
            End If
        Next
        If chk <= 0 Then

            MessageBox.Show("Please select a compared curve.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

        Else
            strCurveChecked = strCurveChecked.TrimEnd(","c)
            If strCurveChecked = "" Then
                Return False
            End If
        End If
        Return True
    End Function
    Private Sub PrintPreviewControl1_Click(sender As Object, e As EventArgs) Handles PrintPreviewControl1.Click
    End Sub
    ''' <summary>
    ''' A Yes answer regenerates the data, and the default No keeps the existing rows. When
    ''' BLNPROXIMITYGENERATED is False, nothing is generated here and the report is only refreshed.
    ''' cmbMD.Text is converted to the Double start MD on the call.
    ''' </summary>
    Private Sub btnCreateReport_Click(sender As Object, e As EventArgs) Handles btnCreateReport.Click
        RefCurveID = cmbRefCurve.SelectedValue
        Dim Result As Integer
        If BLNPROXIMITYGENERATED = True Then

            Result = MsgBox("Do you want to regenerate the proximity data?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            ' Display message box with Yes and No (default) buttons.
            If Result = vbYes Then   ' User chose Yes.
                If Not GenerateLeastDistanceReport(cmbMD.Text) Then Exit Sub
            End If
        End If
        Try
            Call RefreshReport()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Cleared even when RefreshReport throws; the error message is shown first.
            blnCreatingLeastDist = False
        End Try

    End Sub
    ''' <summary>
    ''' Makes the curve for WellID, looked up by its string key in CurXSurveys, the current Curve.
    ''' The Copy with OriginalSurvey runs on the outgoing survey before the switch and on the
    ''' incoming one after it. Magnetics errors are ignored.
    ''' </summary>
    Public Sub GetRightCurve(ByVal WellID As Integer)

        OriginalSurvey.Copy(Curve.xsurvey)
        Curve = CurXSurveys(CStr(WellID))
        Try
            LT_Viewer.frm3D.CalculateMagneticsForCurve(Curve.SurveyID)
        Catch ex As Exception

        End Try
        Curve.xsurvey.Copy(OriginalSurvey)


    End Sub

    ''' <summary>
    ''' Returns True only when the ladder-plot table yields valid rows for the checked curves from
    ''' StartMD down. Exceptions leave the default False and are shown only in DebugMode.
    ''' </summary>
    Public Function GenerateLeastDistanceReport(ByVal StartMD As Double) As Boolean
        Dim originalCurveAndProjection As New Surveys.SurveyCollection
        Try
            ' The Finally block runs the reverse Copy between the same two collections on every
            ' exit, including early returns and exceptions. It also hides the progress form and
            ' sets BLNPROXIMITYGENERATED even when the result is False.
            CurCurveAndProj.xsurvey.Copy(originalCurveAndProjection)

            If cmbRefCurve.SelectedValue <= 0 Then

                MessageBox.Show("Please select a referenced curve.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' With one item or fewer there is nothing to compare, since GetCheckedCurves starts at
            ' item 1.
            If chlProComparedCurves.Items.Count <= 1 Then
                Return False
            Else
                If Not GetCheckedCurves() Then
                    Return False
                End If
            End If


            RefCurveID = CInt(cmbRefCurve.SelectedValue)
            LT_Viewer.frm3D.OpenfrmProgress("Please wait while HawkEye is processing data ...", True)

            ' This flag is cleared in the Finally of btnCreateReport_Click, not here.
            blnCreatingLeastDist = True
            ' Loads the reference survey into CurCurveAndProj. When the reference is the current
            ' curve, its projection is kept only if blnShowProjOnLeastDist is set; otherwise the
            ' survey comes from OriginalSurvey, or from the reference curve's entry in
            ' CurXSurveys.
            If RefCurveID = indexCurrentCurve Then
                If blnShowProjOnLeastDist Then

                Else
                    OriginalSurvey.Copy(CurCurveAndProj.xsurvey)
                End If
            Else
                CurXSurveys(CStr(RefCurveID)).xsurvey.Copy(CurCurveAndProj.xsurvey)
            End If


            ' Both report types interpolate the reference survey first. They use the
            ' anti-collision increment when that option is checked; otherwise they use 100 ft or
            ' 30 m, and only when there are at least two stations.
            If radLeastDist.Checked = True OrElse radDistanceReport.Checked = True Then

                If chkAntiCol_InterpolatedSurveys.Checked = True Then
                    ' A non-numeric or non-positive increment falls back to 100 ft or 30 m, used
                    ' for both step arguments.
                    Dim Antic_Increment As Single = If(IsNumeric(txtAntiCol_Increment.Text) AndAlso Math.Round(CSng(txtAntiCol_Increment.Text), 2) > 0, Math.Round(CSng(txtAntiCol_Increment.Text), 2), If(LENUNIT, 100, 30))

                    BuildInterpolateSurvey(Antic_Increment, Antic_Increment, CurCurveAndProj.xsurvey, True, True)
                    Curve.xsurvey.Copy(CurCurveAndProj.xsurvey)
                Else
                    If CurCurveAndProj.xsurvey.Count > 1 Then
                        Dim ROCE As Single = IIf(LENUNIT = True, 100, 30), ROPE As Single = IIf(LENUNIT = True, 100, 30)
                        BuildInterpolateSurvey(ROCE, ROPE, CurCurveAndProj.xsurvey, True, False)
                        Curve.xsurvey.Copy(CurCurveAndProj.xsurvey)
                    End If

                End If

            End If


            ' Fills tblLadderPlot in DatasetSeparationFactor for the reference curve against
            ' strCurveChecked. A missing or empty table ends with False.
            Call LT_Viewer.frm3D.ProximityCompCurveChanged_Modified(RefCurveID, 0, 5, 1, 0, strCurveChecked, False)

            If LT_Viewer.frm3D.DatasetSeparationFactor.Tables("tblLadderPlot") Is Nothing Then
                Return False
            End If
            If LT_Viewer.frm3D.DatasetSeparationFactor.Tables("tblLadderPlot").Rows.Count = 0 Then
                Return False
            End If

            ' Keeps rows for the checked curves from StartMD - 0.01 down, so a station at StartMD
            ' that is off by rounding is kept; StartMD 1500 filters on MD >= 1499.99.
            ' InvariantCulture keeps the decimal point a dot in the filter text in any locale.
            ' Rows are ordered by curve, then by MD.
            CompRows = LT_Viewer.frm3D.DatasetSeparationFactor.Tables("tblLadderPlot").Select("CurveID in (" & strCurveChecked & ") AND MD >= " & (StartMD - 0.01).ToString(System.Globalization.CultureInfo.InvariantCulture), "CurveID ASC, MD ASC")

            If Not CheckValidData() Then Return False
            PageNo = 0

            Return True

        Catch ex As Exception
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            originalCurveAndProjection.Copy(CurCurveAndProj.xsurvey)
            LT_Viewer.frm3D.SetInvisiblefrmProgress()
            BLNPROXIMITYGENERATED = True
        End Try
    End Function
    ''' <summary>
    ''' Requires at least two rows, since a single row has an upper bound of 0. The first row must
    ''' be neither detached nor deleted.
    ''' </summary>
    Private Function CheckValidData() As Boolean
        If CompRows Is Nothing Then Return False
        If CompRows.GetUpperBound(0) <= 0 Then Return False
        If CompRows(0).RowState = DataRowState.Detached OrElse CompRows(0).RowState = DataRowState.Deleted Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Each toggle of any of these options rebuilds the report.
    ''' </summary>
    Private Sub CheckBoxExtraData_CheckedChanged_1(sender As Object, e As EventArgs) Handles chkLeaseLines.CheckedChanged, chkLithology.CheckedChanged, chkMiningMode.CheckedChanged, CheckBox4.CheckedChanged, CheckBox3.CheckedChanged, CheckBox2.CheckedChanged, CheckBox1.CheckedChanged, chkHardLines.CheckedChanged
        Call RefreshReport()
    End Sub
    ''' <summary>
    ''' PaperSize dimensions are in hundredths of an inch, so index 0 picks 8.5 x 11 in (850 x 1100)
    ''' and index 1 picks 827 x 1169, the A4 size. The first matching printer size is applied and
    ''' the report is refreshed; with no match nothing changes.
    ''' </summary>
    Private Sub cmbPaperSizes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPaperSizes.SelectedIndexChanged
        If cmbPaperSizes.SelectedIndex = -1 Then Exit Sub

        For xx As Integer = 0 To pd.PrinterSettings.PaperSizes.Count - 1
            Dim s As PaperSize = pd.PrinterSettings.PaperSizes(xx)
            If ((sender.SELECTEDINDEX = 0 And s.Height = 1100 And s.Width = 850) OrElse (sender.SELECTEDINDEX = 1 And s.Height = 1169 And s.Width = 827)) Then

                pd.DefaultPageSettings.PaperSize = s
                pd.PrinterSettings.DefaultPageSettings.PaperSize = s
                Call RefreshReport()

                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Marks wheel events as handled so scrolling over these combo boxes does not change their
    ''' selection.
    ''' </summary>
    Private Sub ComboBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles cmbPaperSizes.MouseWheel, cmbMD.MouseWheel, cmbRefCurve.MouseWheel, cmbCriticality.MouseWheel

        Dim handle As HandledMouseEventArgs = e

        handle.Handled = True
    End Sub

    Private Sub txtCoverPage_Leave(sender As Object, e As EventArgs) Handles txtCoverPage.Leave, lblCentered.Leave
        Call RefreshReport()
    End Sub
    ''' <summary>
    ''' Ignores changes raised during loading or binding, including a value whose text is
    ''' "System.Data.DataRowView". Otherwise it refills the compare list and switches Curve to the
    ''' new reference.
    ''' </summary>
    Private Sub cmbRefCurve_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbRefCurve.SelectedValueChanged
        If blnLoading Then Exit Sub
        If cmbRefCurve.SelectedValue Is Nothing Then Exit Sub
        If cmbRefCurve.SelectedValue.ToString = "System.Data.DataRowView" Then Exit Sub
        If DataBinding Then Exit Sub
        Call FillCompareList()
        RefCurveID = cmbRefCurve.SelectedValue
        Call GetRightCurve(RefCurveID)

    End Sub


End Class
