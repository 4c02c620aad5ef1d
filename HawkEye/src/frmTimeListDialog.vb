' Dialog that lets the user pick a time, date, depth or whole-job range and a data scope, then
' exports log tables to a report or CSV files, or writes KPI data day by day. The radio-button
' handlers store the choice in shared values (RTDataRange, RTDataScope, intRTPumpLogType) and fill
' the pickers and depth boxes. GenerateReport reads those values, checks the range, then builds
' the tables. Load must clear blnLoading before it checks radToday, so that the range handler runs
' once and sets up the Today state.
Imports System.IO
Imports HawkeyeCommandline
Imports Microsoft.VisualBasic.PowerPacks
Public Class frmTimeListDialog

    ''' <summary>
    ''' Stays True until Load has set the picker limits, so range and log handlers ignore events
    ''' raised while the form is still being built.
    ''' </summary>
    Private blnLoading As Boolean = True

    ''' <summary>
    ''' Both depth boxes share one numeric-key filter, so CheckValidDepthRange normally reads
    ''' numeric text.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress, TextBox1.KeyPress
        numkeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' One handler serves all five range options and chooses its work by the sender's Name.
    ''' </summary>
    Private Sub radToday_CheckedChanged(sender As Object, e As EventArgs) Handles radToday.CheckedChanged, radDepth.CheckedChanged, radDateRange.CheckedChanged, radJob.CheckedChanged, rad24hours.CheckedChanged
        If blnLoading = True Then Exit Sub
        Dim rb As RadioButton
        rb = sender
        ' CheckedChanged also fires on the button being unchecked, so only the newly checked
        ' option does any work.
        If sender.checked = False Then Exit Sub
        Try
            Select Case rb.Name
                Case radToday.Name
                    RTDataRange = DataRange.Today
                    ' Today sets start and end to the latest data date, and only the first picker
                    ' is shown.
                    RTStartTime = curMaxDate.Date
                    RTEndTime = curMaxDate.Date
                    pnlTimeRange.Enabled = True
                    pnlDepths.Enabled = False
                    DateTimePicker1.Visible = True
                    DateTimePicker2.Visible = False
                    DateTimePicker1.Value = curMaxDate.Date
                    DateTimePicker2.Value = curMaxDate.Date
                Case radDepth.Name
                    RTDataRange = DataRange.Depth_Range
                    pnlTimeRange.Enabled = False
                    pnlDepths.Enabled = True
                    ' The depth range runs from the depth at the earliest data time to the
                    ' hole-depth entry of arrTimeLog, with two decimals (1234.5 becomes
                    ' "1234.50").
                    TextBox1.Text = Format(GetMinDepthForTimeLog(curMinDate), "0.00")
                    ' A zero hole depth or a non-numeric entry falls back to "0.00" rather than
                    ' failing on the conversion.
                    If TS.HoleDepth > 0 AndAlso IsNumeric(arrTimeLog(TS.HoleDepth)) Then
                        TextBox2.Text = Format(CDbl(arrTimeLog(TS.HoleDepth)), "0.00")
                    Else
                        TextBox2.Text = "0.00" 'arrTimeLog is not loaded yet
                    End If
                Case radDateRange.Name
                    RTDataRange = DataRange.Date_Range
                    pnlTimeRange.Enabled = True
                    pnlDepths.Enabled = False
                    DateTimePicker1.Visible = True
                    DateTimePicker2.Visible = True
                    DateTimePicker1.Value = curMinDate.Date
                    DateTimePicker2.Value = curMaxDate.Date
                    DateTimePicker1.Refresh()    'not refresh automatically for some reason
                    DateTimePicker2.Refresh()
                ' Job fills both the dates and the depths from the full data extent, but disables
                ' both panels so the user can't edit them.
                Case radJob.Name
                    pnlTimeRange.Enabled = False
                    pnlDepths.Enabled = False
                    RTDataRange = DataRange.Job
                    ' Unlike the Depth option, these values are not formatted to two decimals.
                    TextBox1.Text = GetMinDepthForTimeLog(curMinDate)
                    If TS.HoleDepth > 0 AndAlso IsNumeric(arrTimeLog(TS.HoleDepth)) Then
                        TextBox2.Text = arrTimeLog(TS.HoleDepth)
                    Else
                        TextBox2.Text = "0.00" 'arrTimeLog is not loaded yet
                    End If
                    DateTimePicker1.Visible = True
                    DateTimePicker2.Visible = True
                    DateTimePicker1.Value = curMinDate.Date
                    DateTimePicker2.Value = curMaxDate.Date
                    DateTimePicker1.Refresh()
                    DateTimePicker2.Refresh()
                ' Last 24 hours uses the same picker setup as Today; GenerateReport tells the two
                ' apart by the file-name suffix.
                Case rad24hours.Name
                    RTDataRange = DataRange.Last24hours
                    RTStartTime = curMaxDate.Date
                    RTEndTime = curMaxDate.Date
                    pnlTimeRange.Enabled = True
                    pnlDepths.Enabled = False
                    DateTimePicker1.Visible = True
                    DateTimePicker2.Visible = False
                    DateTimePicker1.Value = curMaxDate.Date
                    DateTimePicker2.Value = curMaxDate.Date
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the chosen range, builds the tables, then either passes them to the report writer or
    ''' writes each one as a CSV file; any failed check ends the method without output.
    ''' </summary>
    Public Sub GenerateReport(outputFormat As String)
        Dim filenameSuffix As String = ""
        Select Case RTDataRange
            Case DataRange.Date_Range
                If Not CheckValidDateRange() Then Exit Sub
            ' Today does no check here and relies on the start and end times set when the option
            ' was chosen.
            Case DataRange.Today
            Case DataRange.Depth_Range
                If Not CheckValidDepthRange() Then Exit Sub
                ' Depth and Job ranges still set the time window to the whole data extent, so the
                ' depth limits decide which rows are kept.
                RTStartTime = curMinDate.Date
                RTEndTime = curMaxDate.Date
            Case DataRange.Job
                If Not CheckValidDateRange() Then Exit Sub
                If Not CheckValidDepthRange() Then Exit Sub
                RTStartTime = curMinDate.Date
                RTEndTime = curMaxDate.Date
            ' Only this option sets a suffix, which is passed on to BuildArrTable.
            Case DataRange.Last24hours
                filenameSuffix = "TimeLog_24hours"
        End Select

        ' A depth log needs a valid depth range whatever range option is chosen, so Job and Depth
        ' Range are checked a second time here.
        If intRTPumpLogType = 1 Then '  'depth Log
            If Not CheckValidDepthRange() Then Exit Sub ' There is requirement for depth range for depth logs
        End If

        Try
            Dim dtStart As Date = Now
            Dim Tables As DataTable() = BuildArrTable(radLWDSmooth.Checked, 0, -1, filenameSuffix, True)
            If outputFormat <> "csv" Then
                Dim outIndex As Integer = 0
                ' The report uses the survey of the current work curve.
                Dim XS = CurXSurveys(indexWorkCurve)
                GEMRTLOGREPORTS(outIndex, Tables, XS, RTDataRange, RTDataScope)
            Else
                ' An empty array has an upper bound of -1, so no CSV is written.
                If Tables.GetUpperBound(0) >= 0 Then
                    For i = 0 To Tables.GetUpperBound(0)
                        WriteHeaderForCSVfile(Tables(i))
                    Next
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the picker dates, time part dropped, into the shared start and end times before
    ''' checking them, so they stay updated even when the check fails.
    ''' </summary>
    Private Function CheckValidDateRange() As Boolean
        RTStartTime = DateTimePicker1.Value.Date
        RTEndTime = DateTimePicker2.Value.Date
        If RTEndTime < RTStartTime Then
            DateTimePicker2.Focus()
            MessageBox.Show("The end date shall be later than the start date.", "Select Date Range")
            Return False
        Else
            ' Equal dates give 0 days; an end 31 days after the start gives Days = 31, which is
            ' over 30 and needs confirmation.
            Dim dateDiff As TimeSpan = RTEndTime - RTStartTime
            If dateDiff.Days > 30 Then
                ' No is the default button, so pressing Enter cancels a long request.
                Dim rc As DialogResult = MessageBox.Show("Do you really want to get data for over 30 days?", "Check Date Range", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If rc = Windows.Forms.DialogResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Stores the text of both depth boxes in the shared depth values and rejects an end depth
    ''' below the start; equal depths pass.
    ''' </summary>
    Private Function CheckValidDepthRange() As Boolean
        RTStartDepth = TextBox1.Text
        RTEndDepth = TextBox2.Text
        If RTEndDepth < RTStartDepth Then
            TextBox2.Focus()
            MessageBox.Show("The end depth shall be greater than the start depth.", "Select Depth Range")
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnSendToExcel.Click
        GenerateReport("excel")
    End Sub

    ''' <summary>
    ''' After the CSV export, opens the job's CSV folder in Explorer, but only if that folder
    ''' exists.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles btnSendToCSV.Click
        GenerateReport("csv")

        Dim strPath2 = FolderRTJob & "\CSV\"
        If Directory.Exists(strPath2) Then
            Try
                Dim p As Process = Process.Start("explorer.exe", strPath2)
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Limits both pickers to the data's date extent before enabling the handlers.
    ''' </summary>
    Private Sub frmTimeListDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            DateTimePicker1.MinDate = curMinDate.Date
            ' Adding just under 24 hours lets the last data day be chosen through its final
            ' moment.
            DateTimePicker1.MaxDate = curMaxDate.Date.AddHours(23.999999)
            DateTimePicker2.MinDate = curMinDate.Date
            DateTimePicker2.MaxDate = curMaxDate.Date.AddHours(23.999999)
            blnLoading = False
            ' Raised after blnLoading is cleared, so the range handler sets up the Today state.
            radToday.Checked = True
            grpLWDFilter.Enabled = False
            btnCreateKPIData.Left = GroupBox2.Left + 8
            btnCreateJobFile.Left = GroupBox2.Left + 8

            ' The KPI option is hidden in the RT viewer mode.
            If intViewer = TypeUsage.RTViewer Then
                radKPI.Visible = False
            End If
            Me.TopMost = True
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' These two scope handlers act only on the button being checked, so each change stores exactly
    ''' one scope.
    ''' </summary>
    Private Sub radAllLogData_CheckedChanged(sender As Object, e As EventArgs) Handles radAllLogData.CheckedChanged
        If radAllLogData.Checked = True Then
            RTDataScope = DataScope.AllRTData
        End If
    End Sub

    Private Sub radLogData_CheckedChanged(sender As Object, e As EventArgs) Handles radLogData.CheckedChanged
        If radLogData.Checked = True Then
            RTDataScope = DataScope.RTLogData
        End If
    End Sub

    ''' <summary>
    ''' Switches between time-log and depth-log output; without a depth log id on the current job,
    ''' the choice is ignored.
    ''' </summary>
    Private Sub radTime_CheckedChanged(sender As Object, e As EventArgs) Handles radTime.CheckedChanged, radLWDDepth.CheckedChanged
        If sender.Checked = False Then Exit Sub
        ' An empty depthloguid ends the handler here, before intRTPumpLogType or any control is
        ' changed.
        If curJob.depthloguid = "" Then Exit Sub
        Select Case sender.name
            Case "radTime"
                intRTPumpLogType = 0 'Time Log
                pnlTimeRange.Enabled = True
                grpLWDFilter.Visible = False
            Case "radLWDDepth"
                intRTPumpLogType = 1 'Depth Log
                pnlTimeRange.Enabled = False
                grpLWDFilter.Visible = True
                pnlDepths.Enabled = True
                TextBox1.Text = Format(GetMinDepthForTimeLog(curMinDate), "0.00")
                If TS.HoleDepth > 0 AndAlso IsNumeric(arrTimeLog(TS.HoleDepth)) Then
                    TextBox2.Text = Format(CDbl(arrTimeLog(TS.HoleDepth)), "0.00")
                Else
                    TextBox2.Text = "0.00" 'arrTimeLog is not loaded yet
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Swaps the dialog between log export and KPI mode by turning groups and buttons on and off.
    ''' </summary>
    Private Sub radLog_CheckedChanged(sender As Object, e As EventArgs) Handles radLog.CheckedChanged
        If blnLoading = True Then Exit Sub
        Try
            Dim IsLog As Boolean = radLog.Checked

            GrpLogType.Enabled = IsLog
            grpLWDFilter.Enabled = IsLog
            pnlDepths.Enabled = IsLog
            ' Outside log mode only a date range (or Today) is allowed, so Date Range is selected
            ' and the other range options are disabled.
            If Not IsLog Then
                radDateRange.Checked = True
                rad24hours.Enabled = False
                radDepth.Enabled = False
                radJob.Enabled = False
            Else
                rad24hours.Enabled = True
                radDepth.Enabled = True
                radJob.Enabled = True
            End If
            GroupBox2.Enabled = IsLog
            btnSendToExcel.Visible = IsLog
            btnSendToCSV.Visible = IsLog
            ' The KPI and job-file buttons are shown only in the mode where the export buttons are
            ' hidden.
            btnCreateKPIData.Visible = Not IsLog
            btnCreateJobFile.Visible = Not IsLog

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "radLog_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Writes KPI data one day at a time, from daily XML files in the job's time-log folder, into a
    ''' CSV named after that day.
    ''' </summary>
    Private Sub btnCreateKPIData_Click(sender As Object, e As EventArgs) Handles btnCreateKPIData.Click
        If blnLoading = True Then Exit Sub
        If radKPI.Checked = False Then Exit Sub

        Try
            ' Today uses the system clock rather than the pickers, with a window of exactly 24
            ' hours from local midnight.
            If radToday.Checked = True Then
                Dim strYear = Now.Year.ToString
                Dim strMonth = Now.Month.ToString.PadLeft(2, "0")
                Dim strDay = Now.Day.ToString.PadLeft(2, "0")
                Dim strPath = FolderRTJob & "\" & curJob.timeloguid & "\" & strYear & "_" & strMonth & "_" & strDay & ".xml"
                Dim strNavFile = strYear & "_" & strMonth & "_" & strDay & ".csv"
                Dim dtStart = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0, DateTimeKind.Local)
                Dim dtEnd = dtStart.AddHours(24)
                NAV_Module.WriteKPIData(strNavFile, strPath, dtStart, dtEnd, False)

                'Now add the data for the next day at midnight to capture today
                Dim dtNext = Now.AddDays(1)
                Dim strNextYear = dtNext.Year.ToString
                Dim strNextMonth = dtNext.Month.ToString.PadLeft(2, "0")
                Dim strNextDay = dtNext.Day.ToString.PadLeft(2, "0")
                Dim strNextPath = FolderRTJob & "\" & curJob.timeloguid & "\" & strNextYear & "_" & strNextMonth & "_" & strNextDay & ".xml"
                ' A second pass reads the next day's XML file into the same CSV with the same
                ' window, with the last argument True, so data written at midnight still counts
                ' for today.
                NAV_Module.WriteKPIData(strNavFile, strNextPath, dtStart, dtEnd, True)
            Else
                ' Any other range is treated as a date range, and both pickers are shown.
                RTDataRange = DataRange.Date_Range
                pnlTimeRange.Enabled = True
                pnlDepths.Enabled = False
                DateTimePicker1.Visible = True
                DateTimePicker2.Visible = True
                Dim dtDate As Date = DateTimePicker1.Value.Date
                ' The loop includes both ends: a start and end on the same date runs once.
                Do Until dtDate > DateTimePicker2.Value.Date
                    Dim strYear = dtDate.Year.ToString
                    Dim strMonth = dtDate.Month.ToString.PadLeft(2, "0")
                    Dim strDay = dtDate.Day.ToString.PadLeft(2, "0")
                    Dim strPath = FolderRTJob & "\" & curJob.timeloguid & "\" & strYear & "_" & strMonth & "_" & strDay & ".xml"
                    Dim strNavFile = strYear & "_" & strMonth & "_" & strDay & ".csv"
                    Dim dtStart = New Date(dtDate.Year, dtDate.Month, dtDate.Day, 0, 0, 0, DateTimeKind.Local)
                    ' Each day's window ends at 23:59:59 rather than the next midnight.
                    Dim dtEnd = New Date(dtDate.Year, dtDate.Month, dtDate.Day, 23, 59, 59, DateTimeKind.Local)
                    NAV_Module.WriteKPIData(strNavFile, strPath, dtStart, dtEnd, False)

                    'Now add the data for the next day at midnight to capture today
                    Dim dtNext = dtDate.AddDays(1)
                    Dim strNextYear = dtNext.Year.ToString
                    Dim strNextMonth = dtNext.Month.ToString.PadLeft(2, "0")
                    Dim strNextDay = dtNext.Day.ToString.PadLeft(2, "0")
                    Dim strNextPath = FolderRTJob & "\" & curJob.timeloguid & "\" & strNextYear & "_" & strNextMonth & "_" & strNextDay & ".xml"
                    NAV_Module.WriteKPIData(strNavFile, strNextPath, dtStart, dtEnd, True)
                    ' The day steps forward only after both passes for that day are done.
                    dtDate = dtDate.AddDays(1)
                Loop

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "radLog_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Starts KPI data collection through NAV_Module; this handler does no range checking of its
    ''' own.
    ''' </summary>
    Private Sub btnCreateJobFile_Click(sender As Object, e As EventArgs) Handles btnCreateJobFile.Click
        NAV_Module.CreateThread_CollectKPIData()
    End Sub
End Class
