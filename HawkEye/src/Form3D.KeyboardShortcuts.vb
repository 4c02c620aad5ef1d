' Maps keyboard shortcut names to actions in the 3D form. The single handler takes a key name,
' uppercases it and branches on it. Its branches flip display checkboxes, open editors and forms,
' reload time-log data, cycle the sight planes or run timing tests on file reading and
' serialization. Many branches leave through Exit Sub when the viewer runs in field usage, which
' skips the closing refresh. Every branch that instead falls out of the Select ends with a forced
' proximity update and a render call.
#Region "Imports"

Imports System.IO

#End Region

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public XSurv As System.Array

    Friend WithEvents GTF As System.Windows.Forms.GroupBox
    Friend WithEvents RPM As System.Windows.Forms.GroupBox
    Friend WithEvents lblMainStatus As System.Windows.Forms.Label
    ''' <summary>
    ''' This group holds the two text boxes below, and the minus shortcut pops it up.
    ''' </summary>
    Friend WithEvents TLGroup As System.Windows.Forms.GroupBox
    Friend WithEvents tbtTLDLS2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtTLDLS1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The Tag of this checkbox holds the position in the four-step sight cycle driven by the space
    ''' shortcut.
    ''' </summary>
    Friend WithEvents rbWorkSight As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' A is a key name such as "OEMD6", "ALTE", "CTRLN" or "F9". Matching ignores case because A is
    ''' uppercased before the Select.
    ''' </summary>
    Public Sub ToggleEllipticalElement(ByVal A As String)
        Dim tmpStr As String
        Dim imgFile As String

        Select Case A.ToUpper
            Case "OEMD5"
                Dim tmpDT As DataTable = Nothing
                Dim blnRsl As Boolean = ReadTableDataFromFastSerializedData("winfield", tmpDT)
                Dim tmpstring As String = ""

            Case "OEMD6"
                Try
                    ' If the test file is missing, a message is shown and the handler returns
                    ' without rendering.
                    imgFile = "C:\HawkEye\Data\TestBigFile.xml"
                    If Not File.Exists(imgFile) Then
                        MessageBox.Show("Please drop the test file named ""TestBigFile.xml"" to the folder C:\HawkEye\Data\""")
                        Exit Sub
                    End If

                    ' With this flag False, no per-stage timings are logged; only the total
                    ' elapsed time appears in the final message.
                    Dim blnTimeIt As Boolean = False
                    ' The collections between stages are meant to leave less garbage from the
                    ' previous stage to be collected during the next one.
                    GC.Collect()
                    Dim dtTest As Date = Now
                    ' The XML file is read whole and deserialized into a log collection, which is
                    ' the input for the serializer round trip.
                    Dim xLogs = DirectCast(Program.DeserializeObject(ReadFile(imgFile), GetType(WITSML_1_3_1_1.obj_logs)), WITSML_1_3_1_1.obj_logs)
                    If blnTimeIt Then GetTimeSpan(dtTest, "DeserializeObject")

                    GC.Collect()
                    GC.Collect()
                    ' The logs are serialized to a byte array, and the next steps read that array
                    ' back into log2 to show the round trip works.
                    Dim arrData As Byte() = WriteFastSerializer(xLogs, "", "", "", True, False)
                    If blnTimeIt Then GetTimeSpan(dtTest, "WriteFastSerializer")

                    Dim log2 As WITSML_1_3_1_1.obj_logs = Nothing
                    GC.Collect()
                    Dim blnOK As Boolean = ReadFastSerializer(arrData, log2, True)
                    If blnTimeIt Then GetTimeSpan(dtTest, "ReadFastSerializer")

                    ' Success needs both the returned flag and a non-null result. The reported
                    ' seconds run from dtTest, so they include the XML deserialization. If log2
                    ' holds no logs, indexing log(0) throws and the Catch below handles it.
                    If blnOK AndAlso Not log2 Is Nothing Then
                        MessageBox.Show("*** Using FastSerializer *** " & vbCrLf & vbCrLf & _
                                        "It took " & (Now - dtTest).TotalSeconds & " seconds for testing." & vbCrLf & _
                                        "Length of array = " & arrData.Length & vbCrLf & _
                                        log2.log(0).logData.Count)
                    Else
                        MessageBox.Show("Failed to Deserialized xml file.")
                    End If
                    GC.Collect()

                Catch ex As Exception
                    ' Outside debug mode the exception is dropped silently, and the refresh after
                    ' the Select still runs.
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                End Try

            Case "OEMD7"
                Dim dblXEast As Double = Nothing
                Dim dblYNorth As Double = Nothing
                tmpStr = ""
                Dim blnRsl As Boolean = BuildCustomProjection(1, 0, True, 2, 6, 0, 0, 45, 320, 0, True, 0.0, 0, -1, 0, 0, False, 0, 0, False, -1, 0, 0, 0, dblXEast, dblYNorth, tmpStr)

                Try
                    Dim tmpstring As String = ""

                Catch ex As Exception
                    LogException(ex, "", "")
                End Try

            Case "OEMD9"
                ' This does nothing when no custom projection curve exists. Otherwise the curve's
                ' plot flag is flipped and passed to mesh slot 4.
                If Not CustomProjCurve Is Nothing Then
                    CustomProjCurve.plotflag = Not CustomProjCurve.plotflag
                    OnOffTestMeshes(4, CustomProjCurve.plotflag, 0)
                End If

            Case "OEMD8"
                Try
                    WriteHistoryVirSurveys()
                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                End Try
                Exit Select

            Case "OEMMINUS"
                ' In field usage this returns without showing the group or rendering.
                If intViewer = TypeUsage.Field Then Exit Sub
                ' Empty step boxes are filled with 10 before the group is shown, so the popup
                ' never opens with blank values.
                If tbtTLDLS1.Text = "" Then tbtTLDLS1.Text = CStr(10)
                If tbtTLDLS2.Text = "" Then tbtTLDLS2.Text = CStr(10)
                PopupGroup(TLGroup, TLGroup)
                Exit Select

            Case "OEMF12"
                ' This times a full DataSet.ReadXml of one fixed file. The stream is opened before
                ' the Try, so an open failure is not caught by this Catch.
                Dim dtStart As Date = Now
                Dim filePath As String = "C:\HawkEye\Data\Time_5Sec\2016_07_19.xml"
                Dim ds As New DataSet
                Using fs As New FileStream(filePath, FileMode.Open)
                    Try
                        ds.ReadXml(fs)

                    Catch ex As Exception
                        LogException(ex, "", "")
                        If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                    Finally

                        fs.Close()
                        ' The Finally logs the elapsed time whether or not the read succeeded.
                        GetTimeSpan(dtStart, "Read XML File")
                    End Try
                End Using


            Case "OEMD1"
                If intViewer = TypeUsage.Field Then Exit Sub
                OnTargetCurve = Not OnTargetCurve
                ' The flag is flipped first and then pushed to mesh slot 0; the drill curve below
                ' uses slot 1.
                OnOffTestMeshes(0, OnTargetCurve, 0)
                Exit Select

            Case "OEMD2"
                If intViewer = TypeUsage.Field Then Exit Sub
                OnDrillCurve = Not OnDrillCurve
                OnOffTestMeshes(1, OnDrillCurve, 0)
                Exit Select

            Case "OEMQUESTION"
                Dim strTooltip As String = ""

                strTooltip &= "Hole Depth = " & LT_Viewer.TS.HoleDepth & vbCrLf
                strTooltip &= "Bit Depth = " & LT_Viewer.TS.BitDepth & vbCrLf
                strTooltip &= "GTF = " & LT_Viewer.TS.GTF & vbCrLf
                strTooltip &= "MTF = " & LT_Viewer.TS.MTF & vbCrLf
                strTooltip &= "WOB = " & LT_Viewer.TS.WOB & vbCrLf
                strTooltip &= "Diff Press = " & LT_Viewer.TS.DiffPressure & vbCrLf
                strTooltip &= "RPM = " & LT_Viewer.TS.RPM & vbCrLf
                strTooltip &= "Torque = " & LT_Viewer.TS.Torque & vbCrLf

                ' This loads time-log points at the current navigation hole depth, then shows how
                ' many history virtual surveys exist, if that list is set.
                GetDataPointsFromTimeLog(curNavHoleDepth)
                If Not HistoryVirtSurveys Is Nothing Then MessageBox.Show(HistoryVirtSurveys.Count)

            Case "OEMTILDE"
                If intViewer = TypeUsage.Field Then Exit Sub
                ' The drilling object is created on first use and reused on later presses.
                If objDrilling Is Nothing Then objDrilling = New DD_Drilling
                objDrilling.ShowfrmMain(-1)

            Case "OEMPLUS"
                If intViewer = TypeUsage.Field Then Exit Sub
                If newCls IsNot Nothing Then newCls.ShowGaugeEditor()
                Exit Select

            Case "OEMPERIOD"
                If intViewer = TypeUsage.Field Then Exit Sub
                TestCodeWhenPressingPeriod()
                Exit Select

            Case "OEM1"
                If intViewer = TypeUsage.Field Then Exit Sub
                ' Passing today as both bounds limits the reload to the current day's log.
                Dim dtToday As Date = Today
                Me.lblMainStatus.Text = "Reloading Data For Today ..."
                ReloadLogDataForDates(dtToday, dtToday, LT_Viewer.curJob.timeloguid)
                Exit Select

            Case "OEMCOMMA"
                rbShowCompass.Checked = Not rbShowCompass.Checked
                Exit Select

            Case "OEM7"
                If intViewer = TypeUsage.Field Then Exit Sub
                Dim dr As DialogResult = DialogResult.None
                ' No is the default button, because requerying every day from the server can be
                ' long.
                dr = MessageBox.Show("Are you sure you want to requery all time log data from WITSML Server?", _
                                     "Query Time Log Data", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If dr = DialogResult.Yes Then
                    Me.lblMainStatus.Text = "Reloading Data For All Days ..."

                    ' The reload spans the full range from curMinDate to curMaxDate for the
                    ' current job's time log.
                    ReloadLogDataForDates(curMinDate, curMaxDate, LT_Viewer.curJob.timeloguid)
                End If

            Case "SPACE"
                ' The space key cycles Tag through 1, 2, 3, 0. Starting from Nothing, the first
                ' press sets Tag to 1 and shows only the proposal sight. The next presses give
                ' both sights, then neither, then 4, which wraps to 0 and shows only the work
                ' sight.
                If rbWorkSight.Tag Is Nothing Then rbWorkSight.Tag = 0
                rbWorkSight.Tag += 1
                If rbWorkSight.Tag >= 4 Then rbWorkSight.Tag = 0
                Select Case rbWorkSight.Tag
                    Case 0
                        rbWorkSight.Checked = True
                        rbProposalSight.Checked = False
                    Case 1
                        rbWorkSight.Checked = False
                        rbProposalSight.Checked = True
                    Case 2
                        rbWorkSight.Checked = True
                        rbProposalSight.Checked = True
                    Case 3
                        rbWorkSight.Checked = False
                        rbProposalSight.Checked = False
                End Select
                Exit Select

            Case "CTRLN"
                ShowTheSightMaker(blnProposalSightClicked)

            Case "K"
                ShowHardLineEditor()

            Case "J"
                CurContextCurve = -1
                ShowJobForm()

            Case "G"
                Exit Select

            Case "T"
                ShowTargetsList(CurProject.CurSlotReference, "", 0, False)

            Case "RETURN"
                LoadSurveyAdder(True)

            Case "HOME"
                ' Pressing HOME while view 7 is active returns at once, so the view is not set up
                ' again and no render happens.
                If CaseView = 7 Then Exit Sub
                CaseView = 7
                SetCaseView7("")
                RelocatePnlProximity(True)

            Case "R"
                RunReportViewer(0)

            Case "B"
                ' Only a field-usage well-planning viewer accepts this key. The toggled
                ' EnableCommand value is saved under Form3DSettings and view 7 is rebuilt.
                If intViewer = TypeUsage.Field AndAlso ThisHawkeye = TypeHawkeye.Wellplanning Then
                    Toggle(EnableCommand)
                    SaveSetting(strAppName, "Form3DSettings", "EnableCommand", EnableCommand)
                    CaseView = 7
                    SetCaseView7("")
                End If

            Case "Q"
                ShowQP_frmPlot()


            Case "C"
                CurContextCurve = -1
                Dim blnResult As Boolean = False
                ShowCasingForm(blnResult)

            Case "OEMOPENBRACKETS"
                ' This steps the moving-step list one entry forward and returns, without
                ' rendering, once the last entry is selected.
                If Not (cmbMovingStep.SelectedIndex < cmbMovingStep.Items.Count - 1) Then Exit Sub
                cmbMovingStep.SelectedIndex += 1

            Case "OEM6"
                ' This steps the list back one entry and returns at index 0.
                If Not (cmbMovingStep.SelectedIndex > 0) Then Exit Sub
                cmbMovingStep.SelectedIndex -= 1

            Case "CTRLC"
                ToggleShowCasing()

            Case "mnuEditCasing"

            Case "CTRLL"
                CurContextCurve = -1
                ShowLithologyForm("CUR")

            Case "L"
                ToggleShowLithologies()

            Case "F2", "F3", "F4", "F5", "F6", "F7", "F8"
                ' The digit after F becomes a zero-based index: "F2" gives 2 - 1 = 1, and "F8"
                ' gives 7.
                ProcessISCWSAStatusButton(CInt(Mid(A, 2, 1)) - 1)

            Case "F9"
                ' CurXSurveys is walked from 1 to Count. Error models are recalculated only for
                ' plotted surveys that have more than one station, are not the current curve and
                ' have Ellipse_Flag 0.
                For ctr As Integer = 1 To CurXSurveys.Count
                    If Not CurXSurveys(ctr) Is Nothing AndAlso Not CurXSurveys(ctr).XSurvey Is Nothing Then

                        If CurXSurveys(ctr).plotflag AndAlso CurXSurveys(ctr).XSurvey.Count > 1 AndAlso _
                            CurXSurveys(ctr).SurveyID <> indexCurrentCurve AndAlso CurXSurveys(ctr).Ellipse_Flag = 0 Then
                            CalculateErrorModel(CurXSurveys(ctr))
                        End If
                    End If
                Next
                Exit Select

            Case "I"
                chkShow3DInfo.Checked = Not chkShow3DInfo.Checked

            Case "Z"
                SwitchCurve(True)

            Case "F"
                Toggle(blnShowFPS)
                ' The setting is stored under the variable's own name through NameOf and applied
                ' to TV8's frame-rate display.
                SaveSetting(strAppName, "Form3DSettings", NameOf(blnShowFPS), blnShowFPS)
                TV8.DisplayFPS = blnShowFPS
                Exit Select

            Case "ALTE"
                ' Each Alt combination here flips exactly one display checkbox.
                chkLDEllipses.Checked = Not chkLDEllipses.Checked

            Case "ALTP"
                chkWithPedalCurves.Checked = Not chkWithPedalCurves.Checked

            Case "ALTV"
                chkShowSightPlane.Checked = Not chkShowSightPlane.Checked

            Case "ALTX"
                chkShow3DAxes.Checked = Not chkShow3DAxes.Checked

            Case "ALTM"
                chkShowEllipsoid.Checked = Not chkShowEllipsoid.Checked

            Case "ALTO"
                chkShowEllipsoidCompCurve.Checked = Not chkShowEllipsoidCompCurve.Checked

            Case "ALTN"
                chkShowNE.Checked = Not chkShowNE.Checked

            Case "ALTH"
                chkShowHL.Checked = Not chkShowHL.Checked

            Case "["

            Case Else

        End Select

        ' This is reached by every branch that did not use Exit Sub, including unmatched keys. It
        ' forces the proximity data to recompute before the view is rendered again.
        blnForceUpdateProximity = True
        ActivateRenderTV()
    End Sub

End Class
