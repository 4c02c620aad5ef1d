' Refreshes the live readout boxes on frm3D and the drilling animation control frm3D.RHD from the
' newest time-log sample, when blnUpdateTimeLog is set. When ReadOPCData is False, values come
' from the arrTimeLog row, located through the TS column indexes, with arrTimeNull and arrTimeUnit
' giving each column's null marker and unit. Otherwise they come from comma-separated fields of
' Wits0(1) and the last station of the work curve. Module state carries over between calls:
' LatestValidDateTime rejects samples that are not newer, PreInc and PreAzm keep the last accepted
' angles, and LastValidTF keeps the last sliding tool face. Any exit after the Try begins still
' runs the Finally block, which re-enables and runs the proximity calculation.
Partial Module LT_Viewer

    Public Sub UpdateTimeLog()
        ' This runs before the blnUpdateTimeLog check, so the proposed depth is kept current even
        ' when the log update is off. With no proposal curve, or one without stations yet, it
        ' defaults to 10000.
        If indexProposalCurve = -1 OrElse CurXSurveys(indexProposalCurve).XSurvey.Count = 0 Then frm3D.RHD.ProposedDepth = 10000 Else frm3D.RHD.ProposedDepth = CurXSurveys(indexProposalCurve).XSurvey.Last.MD
        ' Exiting here, before the Try, is the only exit that skips the proximity update in the
        ' Finally block.
        If Not blnUpdateTimeLog Then Exit Sub
        Dim dtCurRead As Date
        Dim dtCurDisp As Date
        Dim dtCurDisp3 As Date
        ' Creates the WITS0 activity holder on first use, so later code never finds it empty.
        If WitsActivities Is Nothing Then WitsActivities = New WITS0Activities
        Try
            ' ReadOPCData False means the readouts come from the arrTimeLog row; True means they
            ' come from the WITS0 record further down.
            If Not ReadOPCData Then
                ' Only the hole depth index is checked against the row here, so a row too short to
                ' hold that column is dropped. The Finally block still runs after this exit.
                If TS.HoleDepth > arrTimeLog.GetUpperBound(0) Then Exit Sub
                With frm3D
                    'current time
                    If IsStrDate(arrTimeLog(TS.DateTime)) Then
                        ' The stamp is read as UTC and then shifted twice: first by OffsetHours,
                        ' then by DeltaHours for display. For example, 12:00 UTC with an offset of
                        ' -6 and a delta of 1 shows as 07:00.
                        dtCurRead = GetUtcTime(arrTimeLog(TS.DateTime))
                        dtCurRead = dtCurRead.AddHours(OffsetHours)
                        dtCurDisp = dtCurRead.AddHours(DeltaHours)

                        ' Only a sample newer than any shown before is used. An equal or older
                        ' stamp leaves through the Exit Sub below, so none of the readouts change
                        ' for it.
                        If dtCurDisp > LatestValidDateTime Then
                            LatestValidDateTime = dtCurDisp
                            ' Rebuilding the value from its parts drops the milliseconds and marks
                            ' the Kind as Local. dtCurDisp3 keeps this copy as the "now" that the
                            ' activity spans below are measured against.
                            Dim dtCurDisp2 As New Date(dtCurDisp.Year, dtCurDisp.Month, dtCurDisp.Day, dtCurDisp.Hour, dtCurDisp.Minute, dtCurDisp.Second, DateTimeKind.Local)
                            dtCurDisp3 = dtCurDisp2
                            .txtDate2.Text = dtCurDisp2.ToShortDateString
                            .txtTime2.Text = dtCurDisp.ToLongTimeString
                            If Not IsPlaybackMode Then
                                Try
                                    ' curMaxDate is shifted by the same two offsets so both dates
                                    ' are compared in display time. Only a sample that falls on a
                                    ' later calendar day than the known range reloads the date
                                    ' range.
                                    If dtCurDisp.Date > curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours).Date Then
                                        Dim boolRefreshMinMax As Boolean = False
                                        ' The flag is handed to GetDateRange. Only when it comes
                                        ' back True is the master job record rewritten with the
                                        ' job's start and end dates.
                                        GetDateRange(boolRefreshMinMax)
                                        'range set for master job information
                                        If boolRefreshMinMax Then UpdateAzureTblLogMaster(curJob.wbuid, curJob.timeloguid, False, "", False, False, "", "Time", 0, JobStartDate, JobEndDate)
                                        If LoggerScreen IsNot Nothing Then
                                            If HawkeyeLog IsNot Nothing Then
                                                HawkeyeLog.MinDate = curMinDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                                                HawkeyeLog.MaxDate = curMaxDate.AddHours(OffsetHours).AddHours(DeltaHours).Date
                                                ' The logger is moved to the new last day, and its
                                                ' bitmap count is reset to 0 before the refresh, so
                                                ' it redraws over the widened range.
                                                HawkeyeLog.CurDate = HawkeyeLog.MaxDate
                                                NumBitmaps = 0
                                                HawkeyeLog.RefreshTimeLog()
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A failure while widening the date range is only logged, so
                                    ' the readouts below still update.
                                    LogException(ex)
                                End Try
                            End If
                        Else
                            Exit Sub
                        End If

                    Else
                        ' An unparsable stamp shows dashes but does not stop the method, unlike a
                        ' stale stamp. In that case dtCurDisp3 keeps its default value.
                        .txtDate2.Text = "-"
                        .txtTime2.Text = "-"
                    End If
                    ' In the real-time viewer the activity depends only on the on-bottom flag and
                    ' the RPM value. When on bottom, RPM above 15 counts as rotating, for example
                    ' 20, and 0 to 15 counts as sliding, for example 10. A missing or negative RPM
                    ' leaves "Drilling".
                    If intViewer = TypeUsage.RTViewer Then
                        .txtActivity2.Text = "-"
                        If Not OPC_OnBottom Then
                            .txtActivity2.Text = "Off Bottom"
                        Else
                            .txtActivity2.Text = "Drilling"
                            ' TS.RPM is a column index, so this checks that the RPM column exists
                            ' before its value is read.
                            If TS.RPM > 0 AndAlso IsNumeric(arrTimeLog(TS.RPM)) AndAlso arrTimeLog(TS.RPM) >= 0 Then
                                If arrTimeLog(TS.RPM) > 15 Then .txtActivity2.Text = "Rotating" Else .txtActivity2.Text = "Sliding"
                            End If
                        End If
                    Else
                        'Start 5/3/2018
                        If Not OPC_OnBottom Then
                            .txtActivity2.Text = "Off Bottom"
                            Try
                                If HistoryVirtSurveys IsNot Nothing AndAlso HistoryVirtSurveys.Count > 10 Then
                                    ' Off bottom, the span runs from the last history record's
                                    ' stamp to the sample time. That stamp gets the same offset
                                    ' shift and second truncation as the current time, so the two
                                    ' values can be subtracted.
                                    dtCurRead = HistoryVirtSurveys(HistoryVirtSurveys.Count - 1).TimeStamp
                                    dtCurRead = dtCurRead.AddHours(OffsetHours)
                                    Dim dtCurDispTemp As Date = dtCurRead.AddHours(DeltaHours)
                                    Dim dtCurDispTemp2 As New Date(dtCurDispTemp.Year, dtCurDispTemp.Month, dtCurDispTemp.Day, dtCurDispTemp.Hour, dtCurDispTemp.Minute, dtCurDispTemp.Second, DateTimeKind.Local)
                                    dtCurDisp = dtCurDispTemp2

                                    Dim tsActivity As TimeSpan = dtCurDisp3 - dtCurDisp
                                    ' Zero parts are left out. For example, a span of 1 h 5 m 0 s
                                    ' shows as "1 h 5 m ", and a span under one second shows an
                                    ' empty string.
                                    .txtTimeSpanActivity.Text = IIf(tsActivity.Days > 0, tsActivity.Days & " d ", "") & IIf(tsActivity.Hours > 0, tsActivity.Hours & " h ", "") & IIf(tsActivity.Minutes > 0, tsActivity.Minutes & " m ", "") & IIf(tsActivity.Seconds > 0, tsActivity.Seconds & " s ", "")
                                End If
                            Catch ex As Exception
                                LogException(ex)
                                .txtTimeSpanActivity.Text = ""
                                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Get Time Span for current activity")
                            End Try
                        Else
                            ' When on bottom, intDrillMode 1 means sliding and any other value
                            ' means rotating.
                            .txtActivity2.Text = IIf(intDrillMode = 1, "Sliding", "Rotating")
                            Try
                                If (HistoryVirtSurveys IsNot Nothing) AndAlso (HistoryVirtSurveys.Count > 10) Then
                                    Dim idx As Integer = -1
                                    ' The sliding span starts at the latest point where a slide
                                    ' run began. Walking back from the newest record, the search
                                    ' stops at the first pair of consecutive slide records more
                                    ' than 240 s apart, or at a record whose predecessor was
                                    ' rotating. In either case the later record of the pair marks
                                    ' the start.
                                    If intDrillMode = 1 Then
                                        Dim lastIdx As Integer = HistoryVirtSurveys.Count - 1
                                        For i = HistoryVirtSurveys.Count - 1 To 1 Step -1
                                            If (i <= lastIdx) AndAlso (i >= 1) Then
                                                If HistoryVirtSurveys(i).SurveyMode = clsQuickSurvey.Survgenmode.Slide AndAlso HistoryVirtSurveys(i - 1).SurveyMode = clsQuickSurvey.Survgenmode.Slide Then
                                                    If (HistoryVirtSurveys(i).TimeStamp - HistoryVirtSurveys(i - 1).TimeStamp).TotalSeconds > 240.0 Then
                                                        idx = i
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                            ' This check also runs after a slide pair with a short
                                            ' gap, so the search stops at the first slide record
                                            ' that follows a rotate record.
                                            If HistoryVirtSurveys(i - 1).SurveyMode = clsQuickSurvey.Survgenmode.Rotate Then
                                                idx = i
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        ' When rotating, the span starts after the latest gap of
                                        ' more than 120 s between consecutive history records,
                                        ' whatever their mode.
                                        Dim lastIdx As Integer = HistoryVirtSurveys.Count - 1
                                        For i = HistoryVirtSurveys.Count - 1 To 1 Step -1
                                            If (i <= lastIdx) AndAlso (i >= 1) Then
                                                If (HistoryVirtSurveys(i).TimeStamp - HistoryVirtSurveys(i - 1).TimeStamp).TotalSeconds > 120.0 Then
                                                    idx = i
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    ' idx stays -1 when no break was found. Both loops stop at 1,
                                    ' so a found start is always at least 1 and the index i - 1
                                    ' stays inside the list.
                                    If idx > 0 Then
                                        dtCurRead = HistoryVirtSurveys(idx).TimeStamp
                                        dtCurRead = dtCurRead.AddHours(OffsetHours)
                                        Dim dtCurDispTemp As Date = dtCurRead.AddHours(DeltaHours)
                                        Dim dtCurDispTemp2 As New Date(dtCurDispTemp.Year, dtCurDispTemp.Month, dtCurDispTemp.Day, dtCurDispTemp.Hour, dtCurDispTemp.Minute, dtCurDispTemp.Second, DateTimeKind.Local)
                                        dtCurDisp = dtCurDispTemp2

                                        ' The span runs from the sample's display time back to the
                                        ' start record. For example, a sample at 10:30:00 and a
                                        ' start record at 10:12:30 give "17 m 30 s ".
                                        Dim tsActivity As TimeSpan = dtCurDisp3 - dtCurDisp
                                        .txtTimeSpanActivity.Text = IIf(tsActivity.Days > 0, tsActivity.Days & " d ", "") & IIf(tsActivity.Hours > 0, tsActivity.Hours & " h ", "") & IIf(tsActivity.Minutes > 0, tsActivity.Minutes & " m ", "") & IIf(tsActivity.Seconds > 0, tsActivity.Seconds & " s ", "")
                                    Else
                                        .txtTimeSpanActivity.Text = ""
                                    End If
                                End If
                            Catch ex As Exception
                                LogException(ex)
                                ' Any failure while finding the span clears the box rather than
                                ' leaving a span from an earlier sample.
                                .txtTimeSpanActivity.Text = ""
                                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Get Time Span for current activity")
                            End Try

                        End If
                        'End 5/3/2018
                    End If

                    ' A negative index in TS means the column is not in the log. The same pattern
                    ' is repeated below: index present, then the null marker or empty text shows
                    ' "-", otherwise the value is formatted and its unit label is set.
                    If TS.HoleDepth >= 0 Then
                        If arrTimeLog(TS.HoleDepth) = arrTimeNull(TS.HoleDepth) Then
                            .txtHoleDepth2.Text = "-"
                        ElseIf arrTimeLog(TS.HoleDepth) = "" Then
                            .txtHoleDepth2.Text = "-"
                        Else
                            ' The cell is converted to Double by implicit conversion. The depth is
                            ' also pushed to RHD, and both drawing zones are repainted so the
                            ' animation follows the new depth.
                            Dim dblHoleDepth As Double = arrTimeLog(TS.HoleDepth)
                            .txtHoleDepth2.Text = Format(dblHoleDepth, "0.00")
                            .RHD.HoleDepth = dblHoleDepth
                            .RHD.PicDrillZone.Invalidate()
                            .RHD.PicHoleZone.Invalidate()
                        End If
                        If arrTimeUnit(TS.HoleDepth) IsNot Nothing Then
                            .lblHoleDepthUnit.Text = arrTimeUnit(TS.HoleDepth)
                        End If
                    Else
                        .txtHoleDepth2.Text = "-"
                    End If

                    'Survey data
                    Dim incStar As Double = -9999.95
                    ' These are fallbacks of -9999.95 when there is no work curve or it has no
                    ' station yet. Otherwise they hold the last station of the work curve.
                    Dim azmStar As Double = -9999.95
                    ' IsContain is checked as well as the -1 index, so a stale work-curve index
                    ' cannot reach a missing entry.
                    If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                        incStar = CurXSurveys(indexWorkCurve).XSurvey.Item(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Inc
                        azmStar = CurXSurveys(indexWorkCurve).XSurvey.Item(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Azm
                    End If

                    'inc
                    If TS.Inc >= 0 Then
                        ' When the sample has no inclination, the last accepted reading is shown.
                        ' -9999.9999 marks that none exists yet, and in that case the work-curve
                        ' fallback is shown with two decimals.
                        If arrTimeLog(TS.Inc) = arrTimeNull(TS.Inc) Then
                            If PreInc <> -9999.9999 Then
                                .txtInc2.Text = Format(PreInc, "0.0")
                            Else
                                .txtInc2.Text = Format(incStar, "0.00")
                            End If
                        ElseIf arrTimeLog(TS.Inc) = "" Then
                            If PreInc <> -9999.9999 Then
                                .txtInc2.Text = Format(PreInc, "0.0")
                            Else
                                .txtInc2.Text = Format(incStar, "0.00")
                            End If
                        Else
                            .lblIncParameter.Text = "INC"
                            Dim dblInc As Double = arrTimeLog(TS.Inc)
                            .txtInc2.Text = Format(dblInc, "0.0")
                            ' Every parsed value is shown, but only values of 180 or less are kept
                            ' as the fallback for later empty samples.
                            If dblInc <= 180 Then PreInc = dblInc
                        End If
                        If arrTimeUnit(TS.Inc) IsNot Nothing Then
                            .lblIncUnit.Text = arrTimeUnit(TS.Inc)
                        End If
                    Else
                        .txtInc2.Text = Format(incStar, "0.00")
                    End If
                    ' This block runs after the plain INC column and writes to the same box. For
                    ' RSS tools with a near-bit column, the near-bit value wins and the label
                    ' changes to "NB INC".
                    If IsRSS AndAlso TS.NB_Inc <> -1 Then
                        If arrTimeLog(TS.NB_Inc) = arrTimeNull(TS.NB_Inc) Then
                            If PreInc <> -9999.9999 Then
                                .txtInc2.Text = Format(PreInc, "0.0")
                            Else
                                .txtInc2.Text = Format(incStar, "0.00")
                            End If
                        ElseIf arrTimeLog(TS.NB_Inc) = "" Then
                            If PreInc <> -9999.9999 Then
                                .txtInc2.Text = Format(PreInc, "0.0")
                            Else
                                .txtInc2.Text = Format(incStar, "0.00")
                            End If
                        Else
                            .lblIncParameter.Text = "NB INC"
                            Dim dblInc As Double = arrTimeLog(TS.NB_Inc)
                            .txtInc2.Text = Format(dblInc, "0.0")
                            If dblInc <= 180 Then PreInc = dblInc
                        End If
                    End If

                    'azm
                    If TS.Azm >= 0 Then
                        ' Azimuth follows the same rules as inclination, using PreAzm and the
                        ' work-curve azimuth as fallbacks.
                        If arrTimeLog(TS.Azm) = arrTimeNull(TS.Azm) Then
                            If PreAzm <> -9999.9999 Then
                                .txtAzm2.Text = Format(PreAzm, "0.0")
                            Else
                                .txtAzm2.Text = Format(azmStar, "0.00")
                            End If
                        ElseIf arrTimeLog(TS.Azm) = "" Then
                            If PreAzm <> -9999.9999 Then
                                .txtAzm2.Text = Format(PreAzm, "0.0")
                            Else
                                .txtAzm2.Text = Format(azmStar, "0.00")
                            End If
                        Else
                            .lblAzmParameter.Text = "AZM"
                            Dim dblAzm As Double = arrTimeLog(TS.Azm)
                            .txtAzm2.Text = Format(dblAzm, "0.0")
                            ' Only azimuths of 360 or less become the fallback, although larger
                            ' values are still displayed.
                            If dblAzm <= 360 Then PreAzm = dblAzm
                        End If
                        If arrTimeUnit(TS.Azm) IsNot Nothing Then
                            .lblAzmUnit.Text = arrTimeUnit(TS.Azm)
                        End If
                    Else
                        .txtAzm2.Text = Format(azmStar, "0.00")
                    End If
                    ' For RSS tools the near-bit azimuth column writes last, so it overrides the
                    ' plain AZM value and relabels the readout.
                    If IsRSS AndAlso TS.NB_Azm <> -1 Then
                        If arrTimeLog(TS.NB_Azm) = arrTimeNull(TS.NB_Azm) Then
                            If PreAzm <> -9999.9999 Then
                                .txtAzm2.Text = Format(PreAzm, "0.0")
                            Else
                                .txtAzm2.Text = Format(azmStar, "0.00")
                            End If
                        ElseIf arrTimeLog(TS.NB_Azm) = "" Then
                            If PreAzm <> -9999.9999 Then
                                .txtAzm2.Text = Format(PreAzm, "0.0")
                            Else
                                .txtAzm2.Text = Format(azmStar, "0.00")
                            End If
                        Else
                            .lblAzmParameter.Text = "NB AZM"
                            Dim dblAzm As Double = arrTimeLog(TS.NB_Azm)
                            .txtAzm2.Text = Format(dblAzm, "0.0")
                            If dblAzm <= 360 Then PreAzm = dblAzm
                        End If
                    End If

                    If TS.FlowRate >= 0 Then
                        If arrTimeLog(TS.FlowRate) = arrTimeNull(TS.FlowRate) Then
                            .txtFlowRate2.Text = "-"
                        ElseIf arrTimeLog(TS.FlowRate) = "" Then
                            .txtFlowRate2.Text = "-"
                        Else
                            .txtFlowRate2.Text = Format(CDbl(arrTimeLog(TS.FlowRate)), "0.0")
                            ' The flow rate in RHD only changes with a real reading. Null or empty
                            ' cells leave RHD's previous value in place.
                            .RHD.Flowrate = CDbl(arrTimeLog(TS.FlowRate))
                        End If
                        If arrTimeUnit(TS.FlowRate) IsNot Nothing Then
                            .lblFlowRateUnit.Text = arrTimeUnit(TS.FlowRate)
                        End If
                    Else
                        ' With no flow-rate column, CalculateFlowRate supplies both the readout
                        ' and the RHD value, and it is called once for each.
                        .txtFlowRate2.Text = Format(CalculateFlowRate(), "0.00")
                        .RHD.Flowrate = CalculateFlowRate()
                    End If

                    If TS.BitDepth >= 0 Then
                        If arrTimeLog(TS.BitDepth) = arrTimeNull(TS.BitDepth) Then
                            .txtBitDepth2.Text = "-"
                        ElseIf arrTimeLog(TS.BitDepth) = "" Then
                            .txtBitDepth2.Text = "-"
                        Else
                            .txtBitDepth2.Text = Format(CDbl(arrTimeLog(TS.BitDepth)), "0.00")
                            Try
                                ' In VB, True negates to 1, so this test is the same as bit depth
                                ' < hole depth - DRILLZONEHEIGHT, meaning the bit is further off
                                ' bottom than the drill zone shows. Both cells are converted by
                                ' implicit conversion, and that conversion can throw, which is why
                                ' the block is wrapped in Try.
                                If -(arrTimeLog(TS.BitDepth) < arrTimeLog(TS.HoleDepth) - .RHD.DRILLZONEHEIGHT) <> False Then
                                    ' The zone height is 200 when LENUNIT is True and 200 / 3.28 ≈
                                    ' 60.98 otherwise.
                                    .RHD.DRILLZONEHEIGHT = (200 / If(LENUNIT, 1, 3.28))
                                    ' Far off bottom, row 0 stays at a fixed 50 and rows 1 to 3
                                    ' are set to 20, 79 and 0 percent, which hides the bottom row.
                                    Dim lblSizes() As Integer = {50, 20, 79, 0} 'top to bottom
                                    .RHD.TableLayoutPanel1.RowStyles.Item(0).SizeType = System.Windows.Forms.SizeType.Absolute
                                    .RHD.TableLayoutPanel1.RowStyles.Item(0).Height = lblSizes(0)
                                    For i = 1 To 3
                                        .RHD.TableLayoutPanel1.RowStyles.Item(i).SizeType = System.Windows.Forms.SizeType.Percent
                                        .RHD.TableLayoutPanel1.RowStyles.Item(i).Height = lblSizes(i)
                                    Next
                                Else
                                    ' Near bottom, the drill zone background shows shale when the
                                    ' bit is exactly at hole depth and warning stripes otherwise.
                                    ' The rows then go to 50 fixed and 20, 35 and 45 percent.
                                    If arrTimeLog(TS.BitDepth) = arrTimeLog(TS.HoleDepth) Then
                                        .RHD.PicDrillZone.BackgroundImage = My.Resources.LaminatedShale
                                    Else
                                        .RHD.PicDrillZone.BackgroundImage = My.Resources.YellowBlackStripes
                                    End If

                                    .RHD.DRILLZONEHEIGHT = (200 / If(LENUNIT, 1, 3.28))
                                    .RHD.TableLayoutPanel1.RowStyles.Item(0).SizeType = System.Windows.Forms.SizeType.Absolute
                                    .RHD.TableLayoutPanel1.RowStyles.Item(0).Height = 50
                                    .RHD.TableLayoutPanel1.RowStyles.Item(1).SizeType = System.Windows.Forms.SizeType.Percent
                                    .RHD.TableLayoutPanel1.RowStyles.Item(1).Height = 20
                                    .RHD.TableLayoutPanel1.RowStyles.Item(2).SizeType = System.Windows.Forms.SizeType.Percent
                                    .RHD.TableLayoutPanel1.RowStyles.Item(2).Height = 35
                                    .RHD.TableLayoutPanel1.RowStyles.Item(3).SizeType = System.Windows.Forms.SizeType.Percent
                                    .RHD.TableLayoutPanel1.RowStyles.Item(3).Height = 45
                                End If

                                ' The bit depth reaches RHD only when this block runs without an
                                ' exception. The repaint makes the animation show the new layout.
                                .RHD.BitDepth = arrTimeLog(TS.BitDepth)
                                .RHD.PicDrillZone.Invalidate()
                                .RHD.PicHoleZone.Invalidate()
                            Catch ex As Exception
                                LogException(ex)
                            End Try
                        End If
                        If arrTimeUnit(TS.BitDepth) IsNot Nothing Then
                            .lblBitDepthUnit.Text = arrTimeUnit(TS.BitDepth)
                        End If
                    Else
                        .txtBitDepth2.Text = "-"
                    End If

                    ' Pipe pressure also checks its index against the row length, so a short row
                    ' shows "-" instead of failing.
                    If TS.PipePress >= 0 AndAlso Not TS.PipePress > arrTimeLog.GetUpperBound(0) Then
                        If arrTimeLog(TS.PipePress) = arrTimeNull(TS.PipePress) Then
                            .txtPipePress2.Text = "-"
                        ElseIf arrTimeLog(TS.PipePress) = "" Then
                            .txtPipePress2.Text = "-"
                        Else
                            .txtPipePress2.Text = Format(CDbl(arrTimeLog(TS.PipePress)), "0.0")
                        End If
                        If arrTimeUnit(TS.PipePress) IsNot Nothing Then
                            .lblPipePressUnit.Text = arrTimeUnit(TS.PipePress)
                        End If
                    Else
                        .txtPipePress2.Text = "-"
                    End If
                    If TS.HookLoad >= 0 Then
                        If arrTimeLog(TS.HookLoad) = arrTimeNull(TS.HookLoad) Then
                            .txtHookLoad2.Text = "-"
                        ElseIf arrTimeLog(TS.HookLoad) = "" Then
                            .txtHookLoad2.Text = "-"
                        Else
                            .txtHookLoad2.Text = Format(CDbl(arrTimeLog(TS.HookLoad)), "0.0")
                            Dim dblHl As Double = arrTimeLog(TS.HookLoad)
                            'start 4/12/2018
                            If dblHl < .RHD.BlockWeight * 1.5 Then
                                .RHD.Slipson = True
                            Else
                                .RHD.Slipson = False
                            End If
                            'end 4/12/2018

                        End If
                        If arrTimeUnit(TS.HookLoad) IsNot Nothing Then .lblHookLoadUnit.Text = arrTimeUnit(TS.HookLoad)

                    Else
                        .txtHookLoad2.Text = "-"
                        ' With no hook-load column, the unit label is also cleared.
                        .lblHookLoadUnit.Text = ""
                    End If

                    If TS.WOB >= 0 Then
                        If arrTimeLog(TS.WOB) = arrTimeNull(TS.WOB) Then
                            .txtWOB2.Text = "-"
                        ElseIf arrTimeLog(TS.WOB) = "" Then
                            .txtWOB2.Text = "-"
                        Else
                            .txtWOB2.Text = Format(CDbl(arrTimeLog(TS.WOB)), "0.0")
                            .RHD.WOB = CDbl(arrTimeLog(TS.WOB))
                        End If
                        If arrTimeUnit(TS.WOB) IsNot Nothing Then
                            .lblWOBUnit.Text = arrTimeUnit(TS.WOB)
                        End If
                    Else
                        .txtWOB2.Text = "-"
                    End If

                    If TS.RPM >= 0 Then
                        If arrTimeLog(TS.RPM) = arrTimeNull(TS.RPM) Then
                            .txtRPM2.Text = "-"
                        ElseIf arrTimeLog(TS.RPM) = "" Then
                            .txtRPM2.Text = "-"
                        Else
                            .txtRPM2.Text = Format(CDbl(arrTimeLog(TS.RPM)), "0.0")
                            .RHD.RPM = CDbl(arrTimeLog(TS.RPM))
                        End If
                        If arrTimeUnit(TS.RPM) IsNot Nothing Then
                            .lblRPMUnit.Text = arrTimeUnit(TS.RPM)
                        End If
                    Else
                        .txtRPM2.Text = "-"
                    End If

                    If TS.ROP >= 0 Then
                        If arrTimeLog(TS.ROP) = arrTimeNull(TS.ROP) Then
                            .txtROP2.Text = "-"
                        ElseIf arrTimeLog(TS.ROP) = "" Then
                            .txtROP2.Text = "-"
                        Else
                            .txtROP2.Text = Format(CDbl(arrTimeLog(TS.ROP)), "0.0")
                            .RHD.ROP = CDbl(arrTimeLog(TS.ROP))
                        End If
                        If arrTimeUnit(TS.ROP) IsNot Nothing Then
                            ' A unit of "m/min", in any letter case, is shown as "Min/m". Any
                            ' other unit is shown as it is.
                            If arrTimeUnit(TS.ROP).ToLower = "m/min" Then
                                .lblROPUnit.Text = "Min/m"
                            Else
                                .lblROPUnit.Text = arrTimeUnit(TS.ROP)
                            End If
                        End If
                    Else
                        .txtROP2.Text = "-"
                    End If

                    ' When the block-height cell holds the null marker, this branch writes "-" to
                    ' the torque box, and the block-height box keeps its old text.
                    If TS.BlockHeight >= 0 AndAlso arrTimeLog(TS.BlockHeight) = arrTimeNull(TS.BlockHeight) Then
                        .txtTorque2.Text = "-"
                    Else
                        If TS.BlockHeight >= 0 Then
                            Dim HoleDepth As Object = If(TS.HoleDepth >= 0, arrTimeLog(TS.HoleDepth), Nothing)
                            Dim BitDepth As Object = If(TS.BitDepth >= 0, arrTimeLog(TS.BitDepth), Nothing)
                            ' RHD receives the block height after correction by CalcBheight, while
                            ' the text box below shows the raw logged value.
                            .RHD.BlockHeight = .RHD.CalcBheight.GetCorrectedHeight(arrTimeLog(TS.BlockHeight))

                            .RHD.picFloorZone.Invalidate()

                            ' The torque unit label is set from the bit-depth column's unit here.
                            ' The torque block below sets it again.
                            If TS.BitDepth >= 0 Then .lblTorqueUnit.Text = arrTimeUnit(TS.BitDepth)
                            .txtBlockHeight.Text = Format(CDbl(arrTimeLog(TS.BlockHeight)), "0.0")

                        Else
                            .txtTorque2.Text = "-"

                        End If

                    End If


                    ' The torque block also sets the delta-pressure unit and RHD.Pressure. These
                    ' are skipped entirely when the torque cell holds the null marker.
                    If TS.Torque >= 0 AndAlso arrTimeLog(TS.Torque) = arrTimeNull(TS.Torque) Then
                        .txtTorque2.Text = "-"
                    Else
                        If TS.Torque >= 0 Then
                            If arrTimeLog(TS.Torque) = "" Then
                                .txtTorque2.Text = "-"
                            Else
                                .txtTorque2.Text = Format(CDbl(arrTimeLog(TS.Torque)), "0.0")
                                .RHD.Torque = CDbl(arrTimeLog(TS.Torque))
                            End If
                        Else
                            .txtTorque2.Text = "-"
                        End If
                        If TS.Torque >= 0 AndAlso arrTimeUnit(TS.Torque) IsNot Nothing Then
                            .lblTorqueUnit.Text = arrTimeUnit(TS.Torque)
                        Else
                            .lblTorqueUnit.Text = ""
                        End If
                        If TS.PipePress >= 0 AndAlso Not String.IsNullOrEmpty(arrTimeUnit(TS.PipePress)) Then
                            .lblDeltaPressUnit.Text = arrTimeUnit(TS.PipePress)
                            ' Only a numeric, non-negative pipe pressure is pushed to RHD.
                            If IsNumeric(arrTimeLog(TS.PipePress)) AndAlso arrTimeLog(TS.PipePress) >= 0 Then .RHD.Pressure = CDbl(arrTimeLog(TS.PipePress))
                        Else
                            .lblDeltaPressUnit.Text = ""
                        End If
                    End If

                    ' The differential pressure column is checked against the row length, and it
                    ' must hold a non-negative number. Otherwise the readout shows "-", although
                    ' the pipe-minus-bottom calculation near the end can still replace it.
                    If TS.DiffPressure <> -1 AndAlso TS.DiffPressure <= arrTimeLog.GetUpperBound(0) AndAlso IsNumeric(arrTimeLog(TS.DiffPressure)) AndAlso arrTimeLog(TS.DiffPressure) >= 0 Then
                        .txtDeltaPess2.Text = Format(CSng(arrTimeLog(TS.DiffPressure)), "0.0")
                        If TS.PipePress >= 0 Then .lblDeltaPressUnit.Text = arrTimeUnit(TS.PipePress)
                    Else
                        .txtDeltaPess2.Text = "-"
                    End If

                    ' The tool face unit comes from GTF when that column exists and falls back to
                    ' MTF.
                    If TS.GTF >= 0 Then
                        .lblToolFaceUnit.Text = arrTimeUnit(TS.GTF)
                    ElseIf TS.MTF >= 0 Then
                        .lblToolFaceUnit.Text = arrTimeUnit(TS.MTF)
                    End If

                    ' UsingMagneticTF decides which tool face is shown and relabels both controls.
                    ' In the magnetic branch a null MTF leaves the previous tool face text in
                    ' place. In the gravity branch it shows "-".
                    If UsingMagneticTF Then
                        .GTF.Text = "MTF"
                        .lblToolFace.Text = "MTF"
                        If TS.MTF >= 0 Then
                            If arrTimeLog(TS.MTF) <> arrTimeNull(TS.MTF) Then
                                If TS.MTF >= 0 Then
                                    If arrTimeLog(TS.MTF) = arrTimeNull(TS.MTF) Then
                                        .txtToolFace2.Text = "-"
                                    ElseIf arrTimeLog(TS.MTF) = "" Then
                                        .txtToolFace2.Text = "-"
                                    Else
                                        Dim inGTF As Double = arrTimeLog(TS.MTF)

                                        ' The raw value passes through NormalizeAzm before it is
                                        ' displayed.
                                        NormalizeAzm(inGTF)
                                        .txtToolFace2.Text = Format(inGTF, "0.0")
                                    End If
                                Else
                                    .txtToolFace2.Text = "-"

                                End If
                            End If
                        End If
                    Else
                        .GTF.Text = "GTF"
                        .lblToolFace.Text = "GTF"
                        If TS.GTF >= 0 AndAlso arrTimeLog(TS.GTF) <> arrTimeNull(TS.GTF) Then
                            If arrTimeLog(TS.GTF) = arrTimeNull(TS.GTF) Then
                                .txtToolFace2.Text = "-"
                            ElseIf arrTimeLog(TS.GTF) = "" Then
                                .txtToolFace2.Text = "-"
                            Else
                                Dim inGTF As Double = arrTimeLog(TS.GTF)

                                NormalizeAzm(inGTF)
                                .txtToolFace2.Text = Format(inGTF, "0.0")
                            End If

                        Else
                            .txtToolFace2.Text = "-"

                        End If
                    End If
                    ' LastValidTF keeps the last tool face text seen while sliding. A dash never
                    ' replaces it, and it does not change while rotating or off bottom.
                    If .txtActivity2.Text = "Sliding" Then
                        If .txtToolFace2.Text = "-" Then
                        Else
                            LastValidTF = .txtToolFace2.Text
                        End If
                    End If

                    If TS.Gamma >= 0 Then
                        If arrTimeLog(TS.Gamma) = arrTimeNull(TS.Gamma) Then
                            .txtGamma2.Text = "-"
                        ElseIf arrTimeLog(TS.Gamma) = "" Then
                            .txtGamma2.Text = "-"
                        Else
                            ' Gamma is shown as a whole number after CInt rounding, which rounds
                            ' halves to even. For example, 45.6 shows 46 and 44.5 shows 44.
                            ' Negative or non-numeric values show "-".
                            If IsNumeric(arrTimeLog(TS.Gamma)) AndAlso arrTimeLog(TS.Gamma) >= 0 Then .txtGamma2.Text = CInt(arrTimeLog(TS.Gamma)) Else .txtGamma2.Text = "-"

                        End If
                        If arrTimeUnit(TS.Gamma) IsNot Nothing Then
                            .lblGammaUnit.Text = arrTimeUnit(TS.Gamma)
                        End If
                    Else
                        .txtGamma2.Text = "-"
                    End If

                    If TS.PipePress >= 0 Then
                        .lblOffBottomPressUnit.Text = arrTimeUnit(TS.PipePress)
                    End If
                    'Start 3/4/2018
                    If IsNumeric(.txtPipePress2.Text) AndAlso IsNumeric(.txtBottomPress.Text) Then
                        ' When both boxes hold numbers, this replaces any differential pressure
                        ' shown above with pipe pressure minus off-bottom pressure. For example,
                        ' 2500 - 2300 gives "200.0", and a negative difference shows "-". The text
                        ' is converted to Double implicitly.
                        Dim dblDifference As Double = .txtPipePress2.Text - .txtBottomPress.Text
                        .txtDeltaPess2.Text = IIf(dblDifference >= 0, Format(dblDifference, "0.0"), "-")
                    End If
                    'End 3/4/2018

                End With
            Else
                ' Values of -360 or below mean no current tool face.
                If InCurrentTF > -360 Then frm3D.txtToolFace2.Text = InCurrentTF Else frm3D.txtToolFace2.Text = "-"
                ' In this mode, inclination and azimuth come only from the last station of the
                ' work curve, not from the feed.
                If indexWorkCurve <> -1 Then

                    If CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                        With CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1)

                            frm3D.txtInc2.Text = Format(.Inc, "0.00")
                            frm3D.txtAzm2.Text = Format(.Azm, "0.00")

                        End With

                    End If
                End If
                ' The WITS0 record is split on commas and each readout is taken from a fixed field
                ' position. Each field is shown only when it exists and is numeric, so a record
                ' with 15 fields (maxIndex 14) fills hole depth through hook load and shows "-"
                ' from WOB onward.
                If Wits0(1) IsNot Nothing AndAlso Wits0(1) <> "" Then
                    Dim strArr() As String = Wits0(1).Split(",")
                    Dim maxIndex As Integer = strArr.GetUpperBound(0)

                    With frm3D
                        If maxIndex >= 10 AndAlso IsNumeric(strArr(10)) Then
                            .txtHoleDepth2.Text = Format(CDbl(strArr(10)), "0.00")
                        Else
                            .txtHoleDepth2.Text = "-"
                        End If
                        If maxIndex >= 8 AndAlso IsNumeric(strArr(8)) Then
                            .txtBitDepth2.Text = Format(CDbl(strArr(8)), "0.00")
                        Else
                            .txtBitDepth2.Text = "-"
                        End If
                        If maxIndex >= 12 AndAlso IsNumeric(strArr(12)) Then
                            .txtBlockHeight.Text = Format(CDbl(strArr(12)), "0.00")
                        Else
                            .txtBlockHeight.Text = "-"
                        End If
                        If maxIndex >= 13 AndAlso IsNumeric(strArr(13)) Then
                            .txtROP2.Text = Format(CDbl(strArr(13)), "0.00")
                        Else
                            .txtROP2.Text = "-"
                        End If
                        If maxIndex >= 14 AndAlso IsNumeric(strArr(14)) Then
                            .txtHookLoad2.Text = Format(CDbl(strArr(14)), "0.00")
                        Else
                            .txtHookLoad2.Text = "-"
                        End If
                        If maxIndex >= 16 AndAlso IsNumeric(strArr(16)) Then
                            .txtWOB2.Text = Format(CDbl(strArr(16)), "0.00")
                        Else
                            .txtWOB2.Text = "-"
                        End If
                        If maxIndex >= 18 AndAlso IsNumeric(strArr(18)) Then
                            .txtTorque2.Text = Format(CDbl(strArr(18)), "0.00")
                        Else
                            .txtTorque2.Text = "-"
                        End If
                        If maxIndex >= 20 AndAlso IsNumeric(strArr(20)) Then
                            .txtRPM2.Text = Format(CDbl(strArr(20)), "0.00")
                        Else
                            .txtRPM2.Text = "-"
                        End If
                        If maxIndex >= 21 AndAlso IsNumeric(strArr(21)) Then
                            .txtPipePress2.Text = Format(CDbl(strArr(21)), "0.00")
                        Else
                            .txtPipePress2.Text = "-"
                        End If

                        If maxIndex >= 30 AndAlso IsNumeric(strArr(30)) Then
                            .txtFlowRate2.Text = Format(CDbl(strArr(30)), "0.00")
                        Else
                            ' A missing or non-numeric flow-rate field falls back to
                            ' CalculateFlowRate, the same as the log path does.
                            .txtFlowRate2.Text = Format(CalculateFlowRate(), "0.00")
                        End If

                        If maxIndex >= 43 AndAlso IsNumeric(strArr(43)) Then
                            .txtDeltaPess2.Text = Format(CDbl(strArr(43)), "0.00")
                        Else
                            .txtDeltaPess2.Text = "-"
                        End If

                    End With
                End If
            End If
            Try
                ' When the hydraulics form is open and auto-calculation is on, it re-reads its
                ' inputs after the readouts are refreshed. It has its own Try, so a failure there
                ' is only logged.
                If Hydform IsNot Nothing AndAlso TDInputs.AutoCalc Then
                    Hydform.UpdateInputs()
                End If
            Catch ex As Exception
                LogException(ex)
            End Try
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateTimeLog")
        Finally
            ' The Finally block also runs after the early Exit Sub calls inside the Try. It sets
            ' the proximity flag to True and recalculates proximity after every update that gets
            ' this far.
            If Not blnCalculateProximity Then blnCalculateProximity = True
            frm3D.UpdateProximity()
        End Try
    End Sub

End Module
