' Handles the grid track control's menu and toolbar events: picking a time or depth log template,
' changing the vertical scale, opening the pump list and widget windows, and starting the
' hydraulics load. A template pick sets shared state first: the data file slot, the template
' index, the log definition, the pixel density and the date or page range. It then loads data
' through LoadRTDataforDate, discards the cached bitmap and stream, and invalidates the picture
' box so the next paint starts clean. RedoCurrentLog and InitMainBitMap repeat that teardown of
' MyBMP, MStream and NumBitmaps. The overlay is disposed on mouse leave, on toolbar hover and on a
' template change, so it is built again on its next use.
Imports System.Windows.Forms.DataVisualization.Charting
Imports TeeChart
Imports Microsoft.ReportingServices
Imports System.Data.SqlClient
Imports Microsoft.Reporting.WinForms
Imports System.Data.DataTableExtensions
Imports HawkEye.DrillingRigs.WestemRig.HydraulicSektionsControl
Imports GemBox.Spreadsheet
Imports Newtonsoft.Json.Linq
Imports HawkEye.Surveys.ControlFaceTypes
Imports GemBox.Spreadsheet.Tables
Imports GemBox.Spreadsheet.XlsxCompliantExporter
Imports Surveys


Partial Public Class cntrl_GridTrackControl
    Inherits UserControl

    ''' <summary>
    ''' Each menu item name picks a data file slot and a template index: slot 0 for the time
    ''' templates, 1 for surface depth, 2 for depth and 4 for the second time log. The log
    ''' definition is read from that slot's LogList only after LoadRTDataforDate has run with the
    ''' matching key ("Time", "Depth", "SurfaceDepth" or "Time2"). Any exception is logged and the
    ''' rest of the reset below is skipped.
    ''' </summary>
    Private Sub mnuTemplate_Click(sender As Object, e As EventArgs)
        Try
            ' sender is late-bound here, so this line needs Option Strict Off and a sender that
            ' exposes a Name member. The designer item returns before any log state is touched, so
            ' the current view stays as it is.
            If (sender.name.ToString = "mnuConfigCustomTemplates") Then

                LogTemplateDesigner.Show()
                Return
            End If
            DIsposeOverlay()
            LogSize = -999
            ' This is an implicit narrowing conversion. A sender that is not a ToolStripMenuItem
            ' throws InvalidCastException, which the Catch below handles.
            Dim selecteditem As ToolStripMenuItem = sender
            ' currenty is never changed, so Origin below is always reset to the top of the log.
            Dim currenty As Integer = 0
            ' Ranges are switched off first. Every depth case except mnuTemplate5 switches them
            ' back on, and the time cases leave them off.
            OnOffRanges(False)
            ' ToUpper on both sides makes the match case-insensitive. A name that matches no case
            ' changes no template but still runs the bitmap reset below.
            Select Case selecteditem.Name.ToUpper
                Case "mnuTemplate1".ToUpper
                    currentfilepntr = 0
                    LOG_TEMPLATE = RT_Template.RealTimeTemplate1
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Time")
                    ' The pointer is assigned again after the load, so the LogList lookup uses
                    ' LOG_TEMPLATE whatever value the load left in it.
                    CurrentLogListPntr = LOG_TEMPLATE
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(0).LogList(CurrentLogListPntr)
                    ' Time templates use a fixed 81.7 pixels per inch, while most depth templates
                    ' take PixelsperCM.
                    HawkeyeLog.PixelsperInch = 81.7
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    ' Both range ends are shifted by OffsetHours and then DeltaHours before being
                    ' cut to midnight. For example, a last reading at 22:00 with +3 total hours
                    ' gives the following day as MaxDate.
                    HawkeyeLog.MinDate = curMinDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                    HawkeyeLog.MaxDate = curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                Case "mnuTemplate2".ToUpper
                    currentfilepntr = 0
                    LOG_TEMPLATE = RT_Template.RealtimeTemplate2
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Time")
                    CurrentLogListPntr = LOG_TEMPLATE
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(0).LogList(CurrentLogListPntr)
                    HawkeyeLog.PixelsperInch = 81.7
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)

                    HawkeyeLog.MinDate = curMinDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                    HawkeyeLog.MaxDate = curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                Case "mnuTemplate3".ToUpper
                    ' Every depth template reads data file slot 2, and the time templates read
                    ' slot 0.
                    currentfilepntr = 2
                    LOG_TEMPLATE = RT_Template.RealTimeTemplate1
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Depth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    ' Every depth case that sets a scale uses the same logical scale and LOG_200F.
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    HawkeyeLog.PixelsperInch = PixelsperCM

                    ' The page count is taken from the depth bounds just copied from the list
                    ' entry, so it matches the selected template.
                    GetMaxPage(CurrentLogDefinition.MAXDEPTH)
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    OnOffRanges(True)

                Case "mnuTemplate3_1".ToUpper
                    currentfilepntr = 2
                    LOG_TEMPLATE = RT_Template.RealtimeTemplate2
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Depth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    Dim llogdefminimumunitview As Double = CurrentLogDefinition.MinDepth
                    Dim llogdefmaximumunitview As Single = CurrentLogDefinition.MAXDEPTH
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    HawkeyeLog.PixelsperInch = PixelsperCM

                    GetMaxPage(CurrentLogDefinition.MAXDEPTH)
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    OnOffRanges(True)
                Case "mnuTemplate3_2".ToUpper
                    currentfilepntr = 2
                    LOG_TEMPLATE = RT_Template.RealtimeTemplate3
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Depth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    HawkeyeLog.PixelsperInch = PixelsperCM

                    GetMaxPage(CurrentLogDefinition.MAXDEPTH)
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    OnOffRanges(True)
                Case "mnuTemplate5".ToUpper
                    ' Unlike the other depth cases, this one leaves PixelsperInch, DepthPageCount
                    ' and the ranges as the previous template set them.
                    currentfilepntr = 2
                    LOG_TEMPLATE = RT_Template.RealTimeTemplate4
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Depth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                Case "mnuTemplate4".ToUpper
                    ' An unassigned surface depth log ends the handler here. The overlay is
                    ' already gone and the ranges are already off, but the bitmap reset and
                    ' repaint below do not run.
                    If curJob.surfdepthloguid = "" Then
                        MessageBox.Show("Please assign a Depth Log of Surface Data.")
                        Exit Sub
                    End If
                    currentfilepntr = 1
                    LOG_TEMPLATE = RT_Template.RealTimeTemplate1
                    CurrentLogListPntr = LOG_TEMPLATE
                    ' The surface depth view uses slot 1 and the "SurfaceDepth" load key.
                    LoadRTDataforDate(CurDate, "SurfaceDepth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    OnOffRanges(True)
                Case "mnuTemplateGeoBalance".ToUpper
                    ' The same guard applies as for the surface log: without the second time log,
                    ' the handler exits before any load or redraw.
                    If curJob.timelog2uid = "" Then
                        MessageBox.Show("This job was not assigned the Geo Balance time log.")
                        Exit Sub
                    End If
                    currentfilepntr = 4
                    LOG_TEMPLATE = RT_Template.RealTimeTemplate1
                    CurrentLogListPntr = LOG_TEMPLATE
                    ' CurDate is clamped to the last day of the second time log, and the clamp
                    ' stays in CurDate after this view is left. This keeps the load from asking
                    ' for a day past that log's end.
                    If CurDate.Date > curMaxDate2.Date Then
                        CurDate = curMaxDate2.Date
                    End If

                    LoadRTDataforDate(CurDate, "Time2")
                    CurrentLogListPntr = LOG_TEMPLATE

                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(CurrentLogListPntr)
                    HawkeyeLog.PixelsperInch = 81.7
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    ' The range uses the second log's own min, max and DeltaHours2, together with
                    ' the shared OffsetHours.
                    HawkeyeLog.MinDate = curMinDate2.AddHours(OffsetHours).AddHours(DeltaHours2).Date
                    HawkeyeLog.MaxDate = curMaxDate2.AddHours(OffsetHours).AddHours(DeltaHours2).Date
                ' The custom time logs reuse data file 0 with template indexes 3 and 4, and
                ' otherwise follow the same path as mnuTemplate1.
                Case "mnuCustomTimeLog1".ToUpper
                    currentfilepntr = 0
                    LOG_TEMPLATE = RT_Template.RealtimeTemplate3
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Time")
                    CurrentLogListPntr = LOG_TEMPLATE
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(CurrentLogListPntr)

                    HawkeyeLog.PixelsperInch = 81.7
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    HawkeyeLog.MinDate = curMinDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                    HawkeyeLog.MaxDate = curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                Case "mnuCustomTimeLog2".ToUpper
                    currentfilepntr = 0

                    LOG_TEMPLATE = RT_Template.RealTimeTemplate4
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Time")
                    CurrentLogListPntr = LOG_TEMPLATE

                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(CurrentLogListPntr)

                    HawkeyeLog.PixelsperInch = 81.7
                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    HawkeyeLog.MinDate = curMinDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                    HawkeyeLog.MaxDate = curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                ' The custom depth logs use template indexes 5 and 6 on slot 2, with the same
                ' scale and page setup as the other depth templates.
                Case "mnuCustomDepthLog1".ToUpper
                    currentfilepntr = 2
                    LOG_TEMPLATE = RT_Template.RealtimeTemplate5
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Depth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    Dim llogdefminimumunitview As Double = CurrentLogDefinition.MinDepth
                    Dim llogdefmaximumunitview As Single = CurrentLogDefinition.MAXDEPTH
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    HawkeyeLog.PixelsperInch = PixelsperCM

                    GetMaxPage(CurrentLogDefinition.MAXDEPTH)

                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    OnOffRanges(True)

                Case "mnuCustomDepthLog2".ToUpper
                    currentfilepntr = 2
                    LOG_TEMPLATE = RT_Template.RealtimeTemplate6
                    CurrentLogListPntr = LOG_TEMPLATE
                    LoadRTDataforDate(CurDate, "Depth")
                    CurrentLogDefinition = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE)
                    CurrentLogDefinition.MinDepth = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MinDepth
                    CurrentLogDefinition.MAXDEPTH = CurrentLASProject.ProjectDataFiles(currentfilepntr).LogList(LOG_TEMPLATE).MAXDEPTH
                    Dim llogdefminimumunitview As Double = CurrentLogDefinition.MinDepth
                    Dim llogdefmaximumunitview As Single = CurrentLogDefinition.MAXDEPTH
                    CurrentLogDefinition.LogLogicalScale = 50000
                    CurrentLogDefinition.LogScale = LT_LogDefinition.LT_EnumLogScale.LOG_200F
                    HawkeyeLog.PixelsperInch = PixelsperCM


                    GetMaxPage(CurrentLogDefinition.MAXDEPTH)

                    CurrentDataFile = CurrentLASProject.ProjectDataFiles(currentfilepntr)
                    OnOffRanges(True)

            End Select
            ' Whatever template was chosen, the view scrolls to the top, forgets its cached
            ' bitmaps and flags the header and grid for redrawing.
            CurrentLogViewPB.Location = New Point(0, 0)
            NumBitmaps = 0
            EraseLogHeaderFlag = True
            IsNotUpdateable = False
            Drawgridflag = True
            ' The bitmap is released before its stream. A GDI+ bitmap built from a stream needs
            ' that stream to stay open for as long as the bitmap exists.
            If Not MyBMP Is Nothing Then
                MyBMP.Dispose()
                MyBMP = Nothing
            End If
            If Not MStream Is Nothing Then
                MStream.Dispose()
                MStream = Nothing
            End If
            Origin = New Point(0, currenty)
            ReleaseMemory()
            ' Invalidate only queues a repaint, so the new template is drawn on the next paint
            ' pass from the state set above.
            CurrentLogViewPB.Invalidate()
        Catch ex As Exception
            Call LogException(ex)
            ' The stack trace is shown only in DebugMode. Otherwise the error is only logged.
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "mnuTemplate_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The \ operator rounds maxDepth to a whole number and then divides as integers. With a page
    ''' interval of 1000, a depth of 2500 gives 2 + 1 = 3 pages, and exactly 3000 gives 4.
    ''' </summary>
    Sub GetMaxPage(maxDepth As Single)
        DepthPageCount = (maxDepth) \ DepthIntervalPerPage + 1
    End Sub

    ''' <summary>
    ''' The pump list dialog is created only when the field is empty and is disposed after it closes
    ''' modally. The field is then cleared, so each click opens a new instance.
    ''' </summary>
    Private Sub butSmoother_Click(sender As Object, e As EventArgs)
        If PumpinfoForm Is Nothing Then PumpinfoForm = New frm_PumpListDialog()
        With PumpinfoForm
            .BringToFront()
            ' TopMost is held only while ShowDialog blocks, and is dropped before the form is
            ' disposed.
            .TopMost = True
            .StartPosition = FormStartPosition.CenterScreen
            .ShowDialog()
            .TopMost = False
            .Dispose()
        End With
        PumpinfoForm = Nothing
    End Sub

    ''' <summary>
    ''' One handler serves two toolbar buttons, told apart by the upper-cased control name. Any
    ''' other name does nothing.
    ''' </summary>
    Private Sub ToolStripButton9_Click(sender As Object, e As EventArgs)
        Dim selectedtoolbutton As ToolStripButton = sender
        Select Case selectedtoolbutton.Name.ToUpper
            Case "TOOLSTRIPBUTTON9"

                ' A new widgets window is opened on each click, with this control as its owner.
                ' Both refresh flags are raised before Refresh, so the first redraw includes them.
                Widgets = New frmWidgets
                Widgets.Show(Me)
                TopDriveRefreshFlag = True
                HoleRefreshFlag = True
                Widgets.Refresh()

            Case "TOOLHYDRAULICS"
                Try

                    ' The overlay is dropped before the hydraulics work starts, as in
                    ' DIsposeOverlay.
                    If Not Overlay Is Nothing Then
                        Overlay.Dispose()
                        Overlay = Nothing
                    End If

                    Dim mydeb As Boolean = False
                    ' The elapsed time since mystamp is logged only when mydeb is set to True.
                    Dim mystamp As DateTime = Now
                    ' frmHydraulicsLoading is False during the parameter update and True only
                    ' while the BHA data is fetched. The Finally block resets it even if either
                    ' call throws.
                    frmHydraulicsLoading = False
                    UpdateParameterDictionary(True)
                    frmHydraulicsLoading = True
                    Hydraulics.GetBHADataFromHawkEye(True, 0, 0)
                    If mydeb Then Call GetTimeSpan(mystamp, "GetBHADataFromHawkEye")


                Catch ex As Exception
                    Call LogException(ex)

                Finally
                    frmHydraulicsLoading = False
                End Try
        End Select

    End Sub
    ''' <summary>
    ''' This does the same bitmap and stream teardown as RedoCurrentLog, but without ReleaseMemory
    ''' or a repaint. The caller must invalidate the view itself.
    ''' </summary>
    Sub InitMainBitMap()
        If Not MyBMP Is Nothing Then
            MyBMP.Dispose()
            MyBMP = Nothing
        End If
        If Not MStream Is Nothing Then
            MStream.Close()
            MStream.Dispose()
            MStream = Nothing
        End If
        NumBitmaps = 0
    End Sub
    ''' <summary>
    ''' Entering the log view raises the overlay refresh flag, so the overlay is rebuilt after the
    ''' mouse-leave handler disposed it.
    ''' </summary>
    Private Sub CurrentLogView_MouseEnter(sender As Object, e As EventArgs)
        OverLayRefreshFlag = True
    End Sub
    Private Sub cntrl_GridTrackControl_MouseDown(sender As Object, e As MouseEventArgs)
        ' The press position is kept in m_startpoint for use by later mouse handling.
        m_startpoint = e.Location
    End Sub
    Private Sub cntrl_GridTrackControl_MouseLeave(sender As Object, e As EventArgs)
        DIsposeOverlay()
    End Sub
    ''' <summary>
    ''' In a single-line If, every colon-separated statement depends on the condition. Both the
    ''' Dispose and the clearing run only when an overlay exists, so repeated calls are harmless.
    ''' </summary>
    Sub DIsposeOverlay()
        If Overlay IsNot Nothing Then Overlay.Dispose() : Overlay = Nothing
    End Sub
    Private Sub ToolStripButton1_MouseHover(sender As Object, e As EventArgs)
        DIsposeOverlay()
    End Sub

    ''' <summary>
    ''' The clicked text sets SecondsperInch. For time logs it is the span per inch, so "15 min"
    ''' gives 15 × 60 = 900 seconds. For depth logs the same field gets 900, 600 or 300 for 1, 2 or
    ''' 5 inch. The texts must match the items added in the hover handler.
    ''' </summary>
    Private Sub ToolStripDropDownButton1_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs)
        Dim selecttool As ToolStripDropDownButton = sender
        Select Case selecttool.Name.ToUpper
            Case "ToolStripDropDownButton1".ToUpper

                If Me.CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Time Then


                    Select Case e.ClickedItem.Text
                        Case "5 min"
                            SecondsperInch = 300
                        Case "10 min"
                            SecondsperInch = 600
                        Case "15 min"
                            SecondsperInch = 900
                        Case "20 min"
                            SecondsperInch = 1200
                        Case "30 min"
                            SecondsperInch = 1800
                        Case "60 min"
                            SecondsperInch = 3600
                        Case "2 Hour"
                            SecondsperInch = 7200

                    End Select

                ElseIf Me.CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Depth Then
                    ' Text that matches no case leaves SecondsperInch unchanged.
                    Select Case e.ClickedItem.Text
                        Case "1 Inch"
                            SecondsperInch = 900
                        Case "2 Inch"
                            SecondsperInch = 600
                        Case "5 Inch"
                            SecondsperInch = 300

                    End Select

                End If

                ' The redraw runs for every click on this button, even when the log type is
                ' neither time nor depth or the text matched nothing.
                RedoCurrentLog()


        End Select

    End Sub
    ''' <summary>
    ''' Throws away the rendered bitmap and its stream so the next paint renders the whole current
    ''' log again with the present scale. The log definition and data file are left untouched.
    ''' </summary>
    Sub RedoCurrentLog()


        ' The stream is closed and disposed in separate guarded steps. A stream that is already
        ' Nothing is skipped by both.
        If Not MStream Is Nothing Then MStream.Close()
        If Not MStream Is Nothing Then
            MStream.Dispose()
            MStream = Nothing
        End If
        If Not MyBMP Is Nothing Then
            MyBMP.Dispose()
            MyBMP = Nothing
        End If
        ReleaseMemory()

        NumBitmaps = 0
        ' As in the template switch, the view is marked updateable and NumBitmaps is reset before
        ' the repaint is queued.
        IsNotUpdateable = False
        CurrentLogViewPB.Invalidate()

    End Sub
    ''' <summary>
    ''' The scale items are rebuilt on every hover to match the current log type, so the click
    ''' handler only ever sees texts valid for that type.
    ''' </summary>
    Private Sub ToolStripDropDownButton1_MouseHover(sender As Object, e As EventArgs)
        DIsposeOverlay()
        Dim selecttool As ToolStripDropDownButton = sender
        Select Case selecttool.Name.ToUpper
            Case "ToolStripDropDownButton1".ToUpper
                If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Time Then
                    ' The list is cleared first, so repeated hovers do not pile up duplicate
                    ' items. Any other log type keeps the previous items.
                    selecttool.DropDownItems.Clear()
                    selecttool.DropDownItems.Add("5 min")
                    selecttool.DropDownItems.Add("10 min")
                    selecttool.DropDownItems.Add("15 min")
                    selecttool.DropDownItems.Add("20 min")
                    selecttool.DropDownItems.Add("30 min")
                    selecttool.DropDownItems.Add("60 min")
                    selecttool.DropDownItems.Add("2 Hour")

                ElseIf CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Depth Then
                    selecttool.DropDownItems.Clear()
                    selecttool.DropDownItems.Add("1 Inch")
                    selecttool.DropDownItems.Add("2 Inch")
                    selecttool.DropDownItems.Add("5 Inch")

                End If
        End Select
    End Sub

End Class
