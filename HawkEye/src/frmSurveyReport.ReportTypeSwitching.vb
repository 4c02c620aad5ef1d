' Switches the survey report form between report types and rebuilds the curve and preview to
' match. The report radio buttons and option checkboxes route through EnableControls and the
' per-type CheckedChanged handlers. These reorder the tabs and set which controls show, call
' OriginalSurvey.Copy with Curve.XSurvey, and optionally merge projection stations before a report
' routine runs. The handlers share the form-level state Curve, OriginalSurvey, INITSURV,
' RefCurveID and the blnLoading and DataBinding flags. The blnLoading flag makes most handlers do
' nothing while it is set.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports SmartPropertyGrid
Imports ComDialogCtrl
Imports GemBox.Spreadsheet
Imports System.IO
Imports Microsoft.Office.Interop
Imports HawkEye.ReportingServices
Imports Gnostice.Documents
Imports Surveys
Imports WorkWithWS2

Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The template is saved first so that the copy made into default.fmt holds the current edits,
    ''' and the copy overwrites any existing default.
    ''' </summary>
    Private Sub btnMakeDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMakeDefault.Click
        SaveTemplateToFile(workingTemplate)
        System.IO.File.Copy(workingTemplate, ApplicationPath & "\Default Templates\default.fmt", True)
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal Args As EventArgs) Handles btnExport.Click, mnuExportCSV.Click
        Dim LASFILE As New clsLASGenerator
        Dim strExportFileName As String = SaveDialog("CSV", "EXPORTS", "CSV", "", True, True, "", "")
        ' The column array has one slot per entry in ListBox2, so an empty ListBox2 gives an empty
        ' array, and GetArrayofColumns fills it with column indices.
        Dim tmparr(0 To ListBox2.Items.Count - 1) As Integer
        GetArrayofColumns(tmparr)
        If strExportFileName = "" Then Exit Sub
        ' The anticollision report exports its rows, as the preview shows them; the other reports the curve's stations.
        If radLeastDist.Checked Then
            ' The first line is a header built by looking up each chosen column index in HEADINGS,
            ' followed by the rows LeastDistanceRows returns for the same columns.
            File.WriteAllLines(strExportFileName, {String.Join(",", tmparr.Select(Function(c) HEADINGS(c)))}.Concat(LeastDistanceRows(tmparr)))
        Else
            LASFILE.ExportColumns(Curve, strExportFileName, tmparr, HEADINGS, True)
        End If

        Dim ShowLasFile As New frmTextViewer
        Dim SR As StreamReader
        With My.Computer.FileSystem
            ' If no file was written at the chosen path, the viewer is not shown.
            If .FileExists(strExportFileName) Then
                SR = .OpenTextFileReader(strExportFileName)
            Else
                Exit Sub
            End If
        End With
        ' The viewer opens with its import, open and save buttons hidden, and ShowDialog blocks,
        ' so the reader is closed only after the user closes the viewer.
        With ShowLasFile
            .LASDATA.Text = SR.ReadToEnd
            .btnImport.Visible = False
            .btnOpen.Visible = False
            .btnSave.Visible = False
            .ShowDialog()
        End With
        SR.Close()
        SR = Nothing
        ShowLasFile = Nothing

        LASFILE = Nothing
    End Sub

    Private Sub cmbMD_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMD.SelectedIndexChanged
        ' While blnProcessChangecmbMD is False, changes to the MD selection are ignored.
        If blnProcessChangecmbMD = False Then Exit Sub
        Dim strHold As String
        strHold = sender.TEXT
        ' An empty selection falls back to the MD of the first station of the curve.
        If sender.TEXT = "" Then strHold = Curve.XSurvey.Item(0).MD

        ' INITSURV becomes the start index that GETSTARTINDEX returns for the chosen MD.
        INITSURV = GETSTARTINDEX(CDbl(strHold))

        EnableControls()


    End Sub

    Private Sub EnableControls()
        Call ShowAvailableFields()
        Me.chkComments.Enabled = True
        Me.btnKeepCurve.Visible = False

        If Me.radSurveyReport.Checked = True Or Me.radProjectionOnly.Checked = True Then
            Me.ListBox1.Enabled = True
            Me.ListBox2.Enabled = True

            Me.chkCoverPage.Visible = True
            Me.chkSnapShot.Visible = True

            Me.chkComments.Visible = True
            Me.chkComments.Enabled = True
        ElseIf Me.radInterpolateSurvey.Checked = True Then
            ' The keep-curve button is offered only when an interpolated report is built on a
            ' proposal.
            Me.btnKeepCurve.Visible = IIf(Curve.SurveyType = "PROPOSAL", True, False)
            Me.ListBox1.Enabled = True
            Me.ListBox2.Enabled = True

            Me.chkCoverPage.Visible = True
            Me.chkSnapShot.Visible = True

            Me.chkComments.Visible = True
            Me.chkComments.Enabled = True
        ElseIf Me.radCriticalPoints.Checked = True Then
            Me.grpInterpolate.Enabled = True
            Me.ListBox1.Enabled = True
            Me.ListBox2.Enabled = True

            Me.chkCoverPage.Visible = True
            Me.chkSnapShot.Visible = True

            ' Critical-point reports force comments on and lock the checkbox so that it cannot be
            ' turned off.
            Me.chkComments.Checked = True
            Me.chkComments.Visible = True
            Me.chkComments.Enabled = False
        ElseIf Me.radLeastDist.Checked = True OrElse Me.radDistanceReport.Checked = True Then
            ' Both proximity reports show the interpolation increment controls, but only the
            ' least-distance report shows the forward-only option.
            If Me.radLeastDist.Checked Then
                AdjustControls(True, True)
            Else
                AdjustControls(True, False)
            End If
            Me.ListBox1.Enabled = False
            Me.ListBox2.Enabled = False
            blnNeedToDrawLadderPlot = True

            ' The cover page and snapshot are forced on before their checkboxes are hidden, so
            ' these reports always include them.
            Me.chkCoverPage.Checked = True
            Me.chkSnapShot.Checked = True

            Me.chkCoverPage.Visible = False
            Me.chkSnapShot.Visible = False

            Me.chkComments.Visible = False
            ' The survey info for the current project is reloaded on the shared 3D form's adapter
            ' using the current connection string.
            LT_Viewer.frm3D.SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            LT_Viewer.frm3D.SurvinfoTableAdapter.FillByProjectID(LT_Viewer.frm3D.DataSet_Target.survinfo, CurProject.Project_ID)


            ' The renaming below works on a copy, so the dataset on the 3D form keeps its original
            ' wellpath names. For example, slot "A1" and wellpath "WP2" give "A1 - WP2", and a
            ' wellpath with no matching slot keeps its bare name.
            RefTable = LT_Viewer.frm3D.DataSet_Target.survinfo.Copy
            Dim tmpStr As String
            Dim SlotID As Integer

            For intLoop As Integer = 0 To RefTable.Rows.Count - 1
                tmpStr = RefTable.Rows(intLoop).Item("Wellpath_NAME")
                SlotID = RefTable.Rows(intLoop).Item("Slot_ID")
                Dim slot As Object = LT_Viewer.frm3D.DataSet_Target.Slots.FindBySLOT_ID(SlotID)
                If slot IsNot Nothing Then tmpStr = slot.Slot_Name & " - " & tmpStr
                RefTable.Rows(intLoop).Item("Wellpath_NAME") = tmpStr
            Next
            ' DataBinding is True only while the combo is being rebound, and the Finally block
            ' below also resets it.
            DataBinding = True
            cmbRefCurve.DataSource = RefTable
            cmbRefCurve.DisplayMember = "Wellpath_NAME"
            cmbRefCurve.ValueMember = "WELL_ID"
            DataBinding = False

            ' On first use the separation-factor dataset is cloned from the proximity dataset,
            ' which gives it the schema without the rows. Later calls only empty its ladder-plot
            ' table.
            If LT_Viewer.frm3D.DatasetSeparationFactor Is Nothing Then
                LT_Viewer.frm3D.DatasetSeparationFactor = LT_Viewer.frm3D.DataSetProximity.Clone
            Else
                LT_Viewer.frm3D.DatasetSeparationFactor.Tables("tblLadderPlot").Rows.Clear()
            End If

            ' A reference curve chosen earlier is kept. Otherwise the current curve becomes the
            ' reference and is stored in RefCurveID.
            If RefCurveID > 0 Then
                cmbRefCurve.SelectedValue = RefCurveID
            Else
                cmbRefCurve.SelectedValue = CInt(indexCurrentCurve)
                RefCurveID = indexCurrentCurve
            End If

            FillCompareList()

            ' INITSURV is reset to the first station before the reference curve is loaded.
            INITSURV = 0
            GetRightCurve(CInt(RefCurveID))

            ' cmbMD.Text must parse as a number. When generation returns False the method returns
            ' at once, so RefreshReport and the flag resets below are skipped.
            If GenerateLeastDistanceReport(CDbl(cmbMD.Text)) = False Then Exit Sub
        End If
        ' Exceptions from RefreshReport are shown to the user. The flags are still cleared.
        Try

            RefreshReport()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            blnCreatingLeastDist = False
            DataBinding = False
        End Try


    End Sub

    ''' <summary>
    ''' bln1 controls the interpolation increment controls and bln2 controls the forward-only
    ''' checkbox.
    ''' </summary>
    Private Sub AdjustControls(ByVal bln1 As Boolean, ByVal bln2 As Boolean)
        Me.chkAntiCol_InterpolatedSurveys.Visible = bln1
        Me.txtAntiCol_Increment.Visible = bln1
        Me.lblAntiCol_Unit.Visible = bln1
        Me.chkShowForwardOnly.Visible = bln2

    End Sub

    ''' <summary>
    ''' Every report radio button and each of these option checkboxes re-runs EnableControls on
    ''' click.
    ''' </summary>
    Private Sub radReports_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles radDistanceReport.Click, radSurveyReport.Click, radLeastDist.Click, chkLeaseLines.Click, chkHardLines.Click, radCriticalPoints.Click, radInterpolateSurvey.Click, chkWithLith.Click, chkWithTarget.Click, chkWithCasing.Click, radProjectionOnly.Click
        EnableControls()


    End Sub


    Private Sub radProjectionOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radProjectionOnly.CheckedChanged

        If blnLoading = True Then Exit Sub
        If sender.Checked = True Then
            EnableTabs()
        End If
        ' The interpolation group is enabled for survey, projection-only and interpolated reports.
        Dim blnEnable As Boolean = IIf(radSurveyReport.Checked = True Or radProjectionOnly.Checked = True, True, False)
        blnEnable = IIf(radInterpolateSurvey.Checked = True, True, blnEnable)
        grpInterpolate.Enabled = blnEnable

        ' The radio button losing its check only saves the template. The newly checked one does
        ' the rebuild.
        If sender.checked = False Then
            SaveTemplateToFile(workingTemplate)
            Exit Sub
        End If
        OriginalSurvey.Copy(Curve.XSurvey)
        ' Clearing the stations means only the merged projection stations reach the
        ' projection-only report.
        Curve.XSurvey.Clear()
        AddProjectionToCurve()


    End Sub

    Private Sub AddProjectionToCurve()
        ' N is the index of the last station before any merge, and an empty survey gives 0. For
        ' example, 10 stations give N=9, and merging 5 projection stations makes the count 15, so
        ' auto-comments start at index 10.
        Dim N As Integer = Curve.XSurvey.Count - 1
        If N = -1 Then N = 0
        Dim BitProjIndex, TurnOnProjIndex, TurnOnProjEndIndex As Integer
        BitProjIndex = -1
        TurnOnProjIndex = -1
        TurnOnProjEndIndex = -1
        ' When projections are neither requested nor included, the report is built from the
        ' current stations without merging.
        If (radProjectionOnly.Checked) OrElse (chkIncludeProjection.Enabled And chkIncludeProjection.Checked) Then
        Else
            SurveyReportWithOptions()
            Exit Sub
        End If
        ' When the bit projection is automatic, projection 1 is appended first.
        If ClassProjection.BitProjAutoFlag = 1 Then
            Curve.XSurvey.Merge(curXProjections.Item(1).XSurvey)
            BitProjIndex = Curve.XSurvey.Count - 1
        End If
        If curTurnOnProjection > 1 Then
            ' TurnOnProjIndex is the last index before this merge. If the survey was empty it is
            ' still -1 and is set to 0 once stations have been added.
            TurnOnProjIndex = Curve.XSurvey.Count - 1 'the projection starts at +1 from here
            Curve.XSurvey.Merge(curXProjections.Item(curTurnOnProjection).XSurvey)
            TurnOnProjEndIndex = Curve.XSurvey.Count - 1
            If TurnOnProjEndIndex > 0 And TurnOnProjIndex = -1 Then TurnOnProjIndex = 0
        End If
        With Curve
            ' Comments are rewritten only when the merges actually added stations.
            If (.XSurvey.Count - 1) > N Then
                ModCommonUserStuff.AutoComment(.XSurvey, True, .Rkb, .RefTVDtosubsea, .IndexCurveType, False, N + 1)
                ' The final station's "PBHL @" text is relabelled "EOP @".
                .XSurvey.Item(.XSurvey.Count - 1).Comment = .XSurvey.Item(.XSurvey.Count - 1).Comment.Replace("PBHL @", "EOP @")
                If BitProjIndex <> -1 Then
                    ' The bit projection label goes on station N, the last station before the
                    ' merges, and its tie-in text becomes the start-of-projection text.
                    With .XSurvey.Item(N)
                        Dim strHold As String = .Comment.Replace("Tie In @ ", "Start of proj. @ ")
                        .Comment = "BIT PROJECTION - " & strHold
                    End With
                End If
                If TurnOnProjIndex <> -1 Then
                    Dim strType As String = ""
                    With .XSurvey.Item(TurnOnProjIndex)
                        ' Values of curTurnOnProjection not listed here leave strType empty, so
                        ' the comment then starts with " - ".
                        Select Case curTurnOnProjection
                            Case 2 : strType = "MD PROJECTION"
                            Case 3 : strType = "TVD PROJECTION"
                            Case 4 : strType = "QUIJA PROJECTION"
                            Case 5 : strType = "SLANT PROJECTION"
                            Case 6 : strType = "ALIGNED PROJECTION"
                            Case 7, 11, 12, 13 : strType = "BOT PROJECTION"
                            Case 8 : strType = "HORIZONTAL PROJECTION"
                        End Select
                        Dim strHold As String = .Comment.Replace("Tie In @ ", "Start of proj. @ ")
                        .Comment = strType & " - " & strHold
                    End With
                End If
            End If
        End With
        SurveyReportWithOptions()
    End Sub

    Public Sub EnableTabs()

        ' All five tabs are removed and the ones for the chosen report are added back. This keeps
        ' their order fixed and never adds a page twice.
        With TabControl1.TabPages
            .Remove(tabCoverPage)
            .Remove(tabHeader)
            .Remove(tabListOfCurves)
            .Remove(tabExtraData)
            .Remove(tabProximity)

            If radDistanceReport.Checked = True OrElse radLeastDist.Checked Then
                .Add(tabProximity)
                TabControl1.SelectedTab = tabProximity
            Else
                .Add(tabListOfCurves)
                .Add(tabCoverPage)
                .Add(tabHeader)
                .Add(tabExtraData)
                TabControl1.SelectedTab = tabListOfCurves
            End If
        End With
    End Sub


    Private Sub radSurveyReport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radSurveyReport.CheckedChanged
        If blnLoading = True Then Exit Sub
        If sender.Checked = True Then
            EnableTabs()
        End If

        ' Unlike the projection-only handler, this test leaves projection-only out of the
        ' interpolation group's enabled state.
        Dim blnEnable As Boolean = IIf(radSurveyReport.Checked = True Or radInterpolateSurvey.Checked = True, True, False)

        grpInterpolate.Enabled = blnEnable
        If sender.checked = False Then
            SaveTemplateToFile(workingTemplate)
            Exit Sub
        End If
        OriginalSurvey.Copy(Curve.XSurvey)
        ' The MD selector is reset and INITSURV is set to 0, so the survey report starts from the
        ' first station.
        ResetCmbMD()
        INITSURV = 0
        AddProjectionToCurve()

    End Sub
    Private Sub chkIncludeProjection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeProjection.CheckedChanged
        If blnLoading = True Then Exit Sub
        ' Toggling the projection option rebuilds the report only when the survey report is
        ' active.
        If radSurveyReport.Checked = False Then Exit Sub
        OriginalSurvey.Copy(Curve.XSurvey)
        AddProjectionToCurve()

    End Sub

    Private Sub radInterpolateSurvey_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterpolateSurvey.CheckedChanged
        If blnLoading = True Then Exit Sub
        If sender.Checked = True Then
            EnableTabs()
        End If
        ' This runs on both check and uncheck, with True passed for every survey type except
        ' "SURVEY".
        ProcessInterpolateWithCP(IIf(Curve.SurveyType = "SURVEY", False, True))
        Dim blnEnable As Boolean = IIf(radSurveyReport.Checked = True Or radInterpolateSurvey.Checked = True, True, False)
        grpInterpolate.Enabled = blnEnable
        If Curve.SurveyType = "PROPOSAL" AndAlso Me.radInterpolateSurvey.Checked = True Then Me.btnKeepCurve.Visible = True Else Me.btnKeepCurve.Visible = False
        If sender.checked = False Then
            Exit Sub
        End If

        ProcessInterpolateReport(True)

    End Sub

    Private Sub chkWithOptions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWithLith.CheckedChanged, chkWithTarget.CheckedChanged, chkWithCasing.CheckedChanged, chkWith3DAnno.CheckedChanged
        If blnLoading = True Then Exit Sub

        ' Survey and projection-only reports rebuild with projections, critical points rebuild
        ' without them, and interpolated reports are reprocessed.
        If radSurveyReport.Checked = True Then
            SaveTemplateToFile(workingTemplate)
            OriginalSurvey.Copy(Curve.XSurvey)
            AddProjectionToCurve()

        ElseIf radProjectionOnly.Checked = True Then
            SaveTemplateToFile(workingTemplate)
            OriginalSurvey.Copy(Curve.XSurvey)
            Curve.XSurvey.Clear()
            AddProjectionToCurve()

        ElseIf radCriticalPoints.Checked = True Then

            OriginalSurvey.Copy(Curve.XSurvey)
            SurveyReportWithOptions()

        ElseIf radInterpolateSurvey.Checked = True Then
            ProcessInterpolateReport(True)
        End If

    End Sub


    Public Sub GetInterpolatedCov(ByRef newrow As Surveys.Survey, ByVal ind As Integer, ByVal Curve As XSurv, ByVal MD As Double)

        With Curve.XSurvey

            ' Each of the six covariance terms is found by passing GetComponent the MDs of
            ' stations ind and ind+1, the target MD, and the two stations' values. For this to
            ' work, ind+1 must be a valid index.
            newrow.Covar11 = GetComponent(.Item(ind).MD, .Item(ind + 1).MD, MD, .Item(ind).Covar11, .Item(ind + 1).Covar11)
            newrow.Covar22 = GetComponent(.Item(ind).MD, .Item(ind + 1).MD, MD, .Item(ind).Covar22, .Item(ind + 1).Covar22)
            newrow.Covar33 = GetComponent(.Item(ind).MD, .Item(ind + 1).MD, MD, .Item(ind).Covar33, .Item(ind + 1).Covar33)
            newrow.Covar13 = GetComponent(.Item(ind).MD, .Item(ind + 1).MD, MD, .Item(ind).Covar13, .Item(ind + 1).Covar13)
            newrow.Covar23 = GetComponent(.Item(ind).MD, .Item(ind + 1).MD, MD, .Item(ind).Covar23, .Item(ind + 1).Covar23)
            newrow.Covar12 = GetComponent(.Item(ind).MD, .Item(ind + 1).MD, MD, .Item(ind).Covar12, .Item(ind + 1).Covar12)

            ' The new row takes its type from the lower bracketing station.
            newrow.Type = .Item(ind).Type

        End With


    End Sub



End Class
