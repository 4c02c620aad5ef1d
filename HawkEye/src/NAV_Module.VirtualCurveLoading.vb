' Rebuilds the stream of drilling data points (MD, toolface, dogleg, parameters and time) from the
' work curve's last survey down to the current hole depth for the NAV viewer, and serializes and
' compresses objects as JSON. LoadSavedDataToVirtualCurve first tries the saved history list. It
' keeps that list, tops it up from WITSML and runs GetDrillModeForVC when the list still joins the
' last survey cleanly. Otherwise it rebuilds depth chunks from the database, falling back to the
' time log, merges them into QuickSurveyCalculator.HistoryVirtSurveys, fills
' QuickSurveyCalculator.ArrSurvey and saves the list. The flags DoneToLoadVirtualPts and
' CheckingNAVDataPts make a finished load, and any call made while a load is running, return at
' once.
Imports Newtonsoft.Json
Imports Surveys

Partial Module NAV_Module

    ''' <summary>
    ''' Set False together with ShowVC when the loader stops for lack of a work-curve survey or for
    ''' a too-large depth gap; nothing in this file sets either flag True.
    ''' </summary>
    Public ProcessVC As Boolean
    Public ShowVC As Boolean


    ''' <summary>
    ''' Loads or rebuilds the virtual-curve point list once per job state. It ends by setting
    ''' DoneToLoadVirtualPts, so later calls return early until that flag is cleared elsewhere. If
    ''' neither the history nor the rebuild yields more than one point, the flag stays False and the
    ''' next call tries again.
    ''' </summary>
    Public Sub LoadSavedDataToVirtualCurve()
        If GeneralModule.intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If

        ' Nothing is loaded while ReadOPCData is True.
        If ReadOPCData = True Then Exit Sub
        ' Set True by both successful paths below, which turns every later call into a no-op.
        If DoneToLoadVirtualPts Then Exit Sub

        ' Re-entry guard: a call arriving while a load is in progress leaves at once instead of
        ' rebuilding the same lists twice.
        If CheckingNAVDataPts Then Exit Sub

        Dim msg As String = ""
        ' Only used when the local bCheckTime switch is True; GetInterval then appends step
        ' timings to msg.
        Dim dInterval As DateTime = Now
        Dim bCheckTime As Boolean = False

        Dim StartTime As DateTime = Now
        ' With this switch False, the Finally block shows no total-time message box.
        Dim bCheckTotalTime As Boolean = False

        Try
            ' Set before any work and cleared in Finally, so early Exit Sub paths and exceptions
            ' also release the guard.
            CheckingNAVDataPts = True
            Dim bLoadHistoryDataPts As Boolean = True

            ' -9999.95 is the "no value" sentinel used throughout; it survives only if there is no
            ' work curve or it has no surveys.
            Dim LastSaveDepth As Double = -9999.95

            If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                LastSaveDepth = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
            End If

            ' No reference survey means nothing can be anchored, so the user is told to pick and
            ' send a work curve, and the advisory curve flags are switched off.
            If LastSaveDepth = -9999.95 Then
                msg = "Please assign a curve as a current work curve and hit the button ""Send To Server""."
                SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, msg)
                ProcessVC = False
                ShowVC = False
                Exit Sub
            End If

            ' Example: last survey at 5000, hole at 5150 and MaxLengthVC of 100 give a gap of 150
            ' > 100, so loading is refused. An unknown hole depth (sentinel) skips this check.
            If GeneralModule.curNavHoleDepth <> -9999.95 AndAlso Math.Abs(GeneralModule.curNavHoleDepth - LastSaveDepth) > MaxLengthVC Then
                msg = "The MD difference between the last survey and the current hole dwithinepth is greater than " & MaxLengthVC & " " & IIf(LENUNIT, "ft", "m") & ". " &
                    "Enter or receive new surveys to reduce the MD difference to  range in order to activate advisement curves."
                SetControlText(LT_Viewer.frm3D.rtbAlertsForDD, msg)
                ProcessVC = False
                ShowVC = False
                Exit Sub
            End If
            Dim Test As String = "Test"

            Dim lstVirtHistorySaved As List(Of clsQuickSurvey) = Nothing
            ' The saved history is used only if it deserializes and holds at least two points.
            If bLoadHistoryDataPts AndAlso GetHistoryVirtList_FastSerializedData(True, lstVirtHistorySaved) AndAlso
                     lstVirtHistorySaved IsNot Nothing AndAlso
                lstVirtHistorySaved.Count > 1 Then
                ' Replaces the shared history list. If this branch does not exit, the list stays
                ' in place for the merge at the end of the method.
                QuickSurveyCalculator.HistoryVirtSurveys = lstVirtHistorySaved
                Dim iCount As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count - 1
                Dim StartDepth As Double = QuickSurveyCalculator.HistoryVirtSurveys(0).MD
                Dim EndDepth As Double = QuickSurveyCalculator.HistoryVirtSurveys(iCount).MD
                Dim TimeStamp As DateTime = QuickSurveyCalculator.HistoryVirtSurveys(iCount).TimeStamp

                ' Recorded before the consistency checks, so it reflects the saved list even if
                ' that list is later cleared.
                LastSavedDepthForHistoryVirt = EndDepth
                ' History ending above the last survey is neither used nor cleared here. It falls
                ' through to the database rebuild, which appends after it.
                If EndDepth < LastSaveDepth Then
                Else

                    'Check whether we have different trouble pipe
                    Dim bTroublePipe As Boolean = False
                    Dim diff As Double = EndDepth - StartDepth
                    ' Positive when the history begins deeper than the last survey. Example:
                    ' survey at 1000 and history starting at 1000.5 give 0.5 > 0.01, so the
                    ' history is treated as not joining the survey and is discarded.
                    Dim end2survey As Double = StartDepth - LastSaveDepth
                    'StartDepth >= lastsavedepth
                    If end2survey > 0.01 Then
                        bTroublePipe = True
                    End If
                    If bTroublePipe = False Then
                        'Maybe it is just at survey
                        For k As Integer = iCount - 1 To 0 Step -1
                            Dim gap As Double = Math.Abs(QuickSurveyCalculator.HistoryVirtSurveys(k + 1).MD - QuickSurveyCalculator.HistoryVirtSurveys(k).MD)
                            If QuickSurveyCalculator.HistoryVirtSurveys(k).MD >= LastSaveDepth Then
                                If gap > 3 Then
                                    bTroublePipe = True
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        Next
                    End If

                    If bTroublePipe Then
                        ' Emptying the list sends control to the database rebuild, and the merge
                        ' then appends the rebuilt points to an empty history.
                        QuickSurveyCalculator.HistoryVirtSurveys.Clear()
                    End If

                    If bTroublePipe = False Then
                        '59291 changes for data missing with history_vsp
                        'This part of code to solve the issue of back fill. VW keep fetching data from the server.
                        Dim gap As Double = Math.Abs(GeneralModule.curNavHoleDepth - EndDepth)
                        ' The history is reused only if its deepest point lies within 0.2 of the
                        ' current hole depth; a larger gap triggers a WITSML top-up first.
                        If gap > 0.2 Then
                            ' iCount > 1 means at least three points, because the fetch starts
                            ' from the second-to-last point's timestamp.
                            If iCount > 1 Then
                                'fetch witsml data
                                Dim mylist As New List(Of clsQuickSurvey)
                                Dim Holedepth As Double = -9999.95
                                Dim Bitdepth As Double = -9999.95

                                ' Fetching from the second-to-last timestamp re-reads some known
                                ' data. The MD filter below drops anything not deeper than
                                ' EndDepth, so the overlap is not added twice.
                                LT_Viewer.frm3D.GetMissingWITSMLData(QuickSurveyCalculator.HistoryVirtSurveys(iCount - 1).TimeStamp, mylist, Holedepth, Bitdepth)
                                If mylist IsNot Nothing AndAlso mylist.Count > 0 Then
                                    'insert into the list

                                    Dim firstMissingDepth As Double = mylist(0).MD
                                    For k As Integer = 0 To mylist.Count - 1
                                        If mylist(k).MD > EndDepth Then
                                            QuickSurveyCalculator.HistoryVirtSurveys.Add(mylist(k))
                                        End If
                                    Next

                                    ' The topped-up history is saved immediately, so a later
                                    ' reload starts from the extended list.
                                    SaveHistoryVirtToFastSerializedCol()

                                    Dim mk As Double = QuickSurveyCalculator.HistoryVirtSurveys.Count
                                    Dim mkk As String = ""
                                End If
                            End If

                        End If

                        '-end-

                        If bCheckTime Then
                            ' Timing hooks like this one run only when bCheckTime is switched on
                            ' above.
                            GetInterval("Before GetSurveyAnalysis", dInterval, msg)
                        End If

                        '-------------SURVEY_ANALYSIS------
                        GetDrillModeForVC()
                        '-------------SURVEY_ANALYSIS------
                        If bCheckTime Then
                            GetInterval("After GetSurveyAnalysis", dInterval, msg)
                        End If

                        ' This path finishes without touching the database, ArrSurvey or the final
                        ' save below.
                        DoneToLoadVirtualPts = True
                        Exit Sub
                    End If
                End If
            End If

            Dim AddDepthBeforeLastSurvey As Double = -9999.95

            Dim lstVirtPointsBeforeSurvey As List(Of clsQuickSurvey) = Nothing
            Dim lstVirtPointsAtDepth As List(Of clsQuickSurvey) = Nothing
            Dim lstVirtPoints As List(Of clsQuickSurvey) = Nothing

            If GeneralModule.intViewer = TypeUsage.NAV Then
                ' Always true on arrival here, since lstVirtPoints has just been declared as
                ' Nothing.
                If lstVirtPoints Is Nothing OrElse lstVirtPoints.Count <= 2 Then
                    '-NAV-
                    Dim bCheckVirtPtsBeforeSurvey As Boolean = False
                    ' Needs a positive hole depth and at least one survey on the work curve;
                    ' otherwise no points are rebuilt and the merge below is skipped.
                    If GeneralModule.curNavHoleDepth > 0 AndAlso indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count >= 1 Then
                        bCheckVirtPtsBeforeSurvey = True
                    End If
                    If bCheckVirtPtsBeforeSurvey Then
                        Dim lastsurveydepth As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).MD
                        'Get Intervals

                        Dim intervals_start As Double = (CLng(lastsurveydepth) \ DepthInterval_NavDataPoints) * DepthInterval_NavDataPoints
                        ' Both ends are rounded down to the chunk grid. Example with
                        ' DepthInterval_NavDataPoints = 100: survey 1234.6 (CLng gives 1235) gives
                        ' 1200 and hole 1530 gives 1500, so the loop visits chunks 1200, 1300 and
                        ' 1400. The rest, from 1500 on, is read separately at the current depth.
                        Dim intervals_end As Double = (CLng(GeneralModule.curNavHoleDepth) \ DepthInterval_NavDataPoints) * DepthInterval_NavDataPoints
                        ' The first chunk starts at the survey itself rather than at its grid
                        ' line, so no points shallower than the survey are requested. Later chunks
                        ' start on the grid.
                        Dim beginDepth As Double = lastsurveydepth
                        While intervals_start < intervals_end
                            If intervals_start > lastsurveydepth Then
                                beginDepth = intervals_start
                            End If
                            '=====Check the database if all data points exist else reload it===='
                            Dim msgTemp As String = ""
                            ' Points are keyed by work-curve index plus the job's time-log uid.
                            ' Missing chunks are regenerated from the time log before being read
                            ' back from the database.
                            Dim DBPointsExists As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, beginDepth, DepthInterval_NavDataPoints)
                            If bCheckTime Then
                                GetInterval("CheckDatPointsExists before the lastsurvey", dInterval, msg)
                            End If

                            If DBPointsExists = False Then
                                GetDataPointsFromTimeLog(beginDepth)
                                If bCheckTime Then
                                    GetInterval("GetDataPointsFromTimeLog before the lastsurvey", dInterval, msg)
                                End If
                            End If

                            lstVirtPointsBeforeSurvey = LT_Viewer.GetDataPointsFromDB(indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, beginDepth, DepthInterval_NavDataPoints)
                            If bCheckTime Then
                                GetInterval("GetDataPointsFromDB before the lastsurvey", dInterval, msg)
                            End If

                            If lstVirtPointsBeforeSurvey IsNot Nothing AndAlso lstVirtPointsBeforeSurvey.Count > 0 Then
                                Dim start2 As Double = lstVirtPointsBeforeSurvey(0).MD
                                Dim end2 As Double = lstVirtPointsBeforeSurvey(lstVirtPointsBeforeSurvey.Count - 1).MD

                                Dim pointcount As Integer = lstVirtPointsBeforeSurvey.Count - 1
                                Dim revindex As Integer = 0
                                Dim count As Integer = 0
                                ' Removes runs where MD goes backwards. At each drop MD(k) >
                                ' MD(k+1) it counts the earlier points deeper than MD(k+1) and
                                ' deletes them together with point k. Example: MDs 10, 28, 30, 25
                                ' become 10, 25. If every earlier point is deeper, nothing is
                                ' removed. The pair at indexes 0 and 1 is never examined.
                                For k As Integer = lstVirtPointsBeforeSurvey.Count - 2 To 1 Step -1

                                    Dim last1 As Double = lstVirtPointsBeforeSurvey(k).MD
                                    Dim last2 As Double = lstVirtPointsBeforeSurvey(k + 1).MD
                                    If lstVirtPointsBeforeSurvey(k).MD > lstVirtPointsBeforeSurvey(k + 1).MD Then
                                        revindex = k
                                        count = 0
                                        For j As Integer = revindex - 1 To 0 Step -1
                                            If lstVirtPointsBeforeSurvey(j).MD > last2 Then
                                                count += 1
                                            Else
                                                Dim lastdepth As Double = lstVirtPointsBeforeSurvey(revindex - count).MD
                                                lstVirtPointsBeforeSurvey.RemoveRange(revindex - count, count + 1)
                                                ' Moves the loop back to the first index after the
                                                ' removed range, so the next pass compares the new
                                                ' neighbours.
                                                k = revindex - count
                                                revindex = -10000
                                                count = 0
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                                If bCheckTime Then
                                    GetInterval("Loop through data points before the lastsurvey", dInterval, msg)
                                End If

                                ' The first non-empty chunk becomes lstVirtPoints itself, not a
                                ' copy; later chunks are appended to it.
                                If lstVirtPoints Is Nothing OrElse lstVirtPoints.Count = 0 Then
                                    lstVirtPoints = lstVirtPointsBeforeSurvey
                                Else
                                    lstVirtPoints.AddRange(lstVirtPointsBeforeSurvey)
                                End If

                                If lstVirtPointsBeforeSurvey IsNot Nothing AndAlso lstVirtPointsBeforeSurvey.Count > 2 Then
                                    Dim strtext As String = ""
                                    For k As Integer = 0 To lstVirtPointsBeforeSurvey.Count - 1
                                        Dim mySurvey As clsQuickSurvey = lstVirtPointsBeforeSurvey(k)
                                        strtext = strtext & mySurvey.MD & "," & mySurvey.TFO & "," & mySurvey.DLS & "," & mySurvey.SurveyMode.ToString() & "," & mySurvey.WOB &
                                          "," & mySurvey.DiffPress & "," & mySurvey.RPM & "," & mySurvey.Torque & "," & mySurvey.FlowRate &
                                          "," & mySurvey.TimeStamp & "," & LT_Viewer.curJob.RunNo & "," & "True" & "," & mySurvey.Hookload & "," & mySurvey.Pressure & vbCrLf
                                        mySurvey = Nothing
                                    Next
                                    ' One CSV line per point, with the run number and a literal
                                    ' True inserted as fields. The file name carries the chunk's
                                    ' grid depth, so each chunk gets its own file.
                                    WriteTextToAFile("C:\HawkEye\Data\DataPoints_" & CInt(intervals_start) & ".txt", strtext)


                                    If bCheckTime Then
                                        GetInterval("Write data to text file before the lastsurvey", dInterval, msg)
                                    End If
                                End If
                            End If
                            ' The grid start advances even when a chunk returned no points, so
                            ' empty chunks are skipped rather than retried.
                            intervals_start += DepthInterval_NavDataPoints
                        End While

                        'Check data at current depth
                        '=====Check the database if all data points exist else reload it===='
                        Dim bCheckDatPointsExists As Boolean = CheckDatPointsExists(indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, GeneralModule.curNavHoleDepth, DepthInterval_NavDataPoints)
                        If bCheckTime Then
                            GetInterval("CheckDatPointsExists at current depth", dInterval, msg)
                        End If


                        ' Same check-then-regenerate step as in the chunk loop, now for the chunk
                        ' starting at the current hole depth.
                        If bCheckDatPointsExists = False Then
                            GetDataPointsFromTimeLog(GeneralModule.curNavHoleDepth)
                            If bCheckTime Then
                                GetInterval("GetDataPointsFromTimeLog at current depth", dInterval, msg)
                            End If
                        End If

                        lstVirtPointsAtDepth = LT_Viewer.GetDataPointsFromDB(indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, GeneralModule.curNavHoleDepth, DepthInterval_NavDataPoints)
                        If bCheckTime Then
                            GetInterval("GetDataPointsFromDB at current depth", dInterval, msg)
                        End If

                        If lstVirtPointsAtDepth IsNot Nothing AndAlso lstVirtPointsAtDepth.Count > 0 Then

                            'Remove hole depth > current depth
                            Dim iCount As Integer = lstVirtPointsAtDepth.Count - 1
                            ' Walks backwards so RemoveAt does not shift indexes still to be
                            ' visited. Points deeper than the hole are dropped.
                            For h As Integer = iCount To 0 Step -1
                                If lstVirtPointsAtDepth(h).MD > GeneralModule.curNavHoleDepth Then
                                    lstVirtPointsAtDepth.RemoveAt(h)
                                End If
                            Next

                            '57141 sometimes same data is re-calculated again and again
                            Dim count1 As Integer = lstVirtPointsAtDepth.Count
                            If count1 > 0 Then
                                ' A gap of more than 1 between the deepest stored point and the
                                ' hole means the database lags behind. The missing span is
                                ' requested from WITSML, starting at that point's timestamp.
                                Dim gap1 As Double = Math.Abs(GeneralModule.curNavHoleDepth - lstVirtPointsAtDepth(count1 - 1).MD)
                                If gap1 > 1 Then
                                    Dim quicksurvey As clsQuickSurvey = lstVirtPointsAtDepth(count1 - 1)
                                    Dim lstMissedData As New List(Of clsQuickSurvey)
                                    Dim HoleDepth1 As Double = -9999.95
                                    Dim BitDepth1 As Double = -9999.95
                                    Dim timestamp As String = quicksurvey.TimeStamp.ToString()
                                    LT_Viewer.frm3D.GetMissingWITSMLData(quicksurvey.TimeStamp, lstMissedData, HoleDepth1, BitDepth1)
                                    If lstMissedData IsNot Nothing AndAlso lstMissedData.Count > 0 Then

                                        Dim enddepth As Double = lstVirtPointsAtDepth(count1 - 1).MD
                                        Dim startdepth As Double = lstMissedData(0).MD
                                        For k As Integer = 0 To lstMissedData.Count - 1
                                            ' Only points deeper than the last stored one are
                                            ' appended, so a fetch that overlaps known data adds
                                            ' no duplicates.
                                            If lstMissedData(k).MD > enddepth Then
                                                lstVirtPointsAtDepth.Add(lstMissedData(k))
                                            End If
                                        Next
                                        Dim kount2 As Double = lstVirtPointsAtDepth.Count
                                        Dim test1 As String = ""
                                    End If
                                    quicksurvey = Nothing
                                End If
                            End If


                            Dim rev_index As Integer = 0
                            Dim j1 As Integer = 0
                            ' Same backwards-MD pruning as the chunk loop above, applied after the
                            ' feed points were appended. j1 is reset at each backward step.
                            For k As Integer = lstVirtPointsAtDepth.Count - 2 To 1 Step -1
                                Dim last1 As Double = lstVirtPointsAtDepth(k).MD
                                Dim last2 As Double = lstVirtPointsAtDepth(k + 1).MD
                                If lstVirtPointsAtDepth(k).MD > lstVirtPointsAtDepth(k + 1).MD Then
                                    rev_index = k
                                    j1 = 0
                                    For j As Integer = rev_index - 1 To 0 Step -1
                                        If lstVirtPointsAtDepth(j).MD > last2 Then
                                            j1 += 1
                                        Else
                                            Dim lastdepth As Double = lstVirtPointsAtDepth(rev_index - j1).MD
                                            ' Deletes the backwards-running block ending at
                                            ' rev_index, exactly as in the chunk loop above.
                                            lstVirtPointsAtDepth.RemoveRange(rev_index - j1, j1 + 1)
                                            k = rev_index - j1
                                            rev_index = -10000
                                            j1 = 0
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next

                            If bCheckTime Then
                                GetInterval("Loop data points at current depth", dInterval, msg)
                            End If

                            If lstVirtPointsAtDepth IsNot Nothing AndAlso lstVirtPointsAtDepth.Count > 0 Then
                                Dim start2 As Double = lstVirtPointsAtDepth(0).MD
                                Dim end2 As Double = lstVirtPointsAtDepth(lstVirtPointsAtDepth.Count - 1).MD
                                Dim count As Integer = lstVirtPointsAtDepth.Count - 1


                                If lstVirtPointsAtDepth IsNot Nothing AndAlso lstVirtPointsAtDepth.Count > 2 Then
                                    Dim strtext As String = ""
                                    For k As Integer = 0 To lstVirtPointsAtDepth.Count - 1
                                        Dim mySurvey As clsQuickSurvey = lstVirtPointsAtDepth(k)
                                        strtext = strtext & mySurvey.MD & "," & mySurvey.TFO & "," & mySurvey.DLS & "," & mySurvey.SurveyMode.ToString() & "," & mySurvey.WOB &
                                              "," & mySurvey.DiffPress & "," & mySurvey.RPM & "," & mySurvey.Torque & "," & mySurvey.FlowRate &
                                              "," & mySurvey.TimeStamp & "," & LT_Viewer.curJob.RunNo & "," & "True" & "," & mySurvey.Hookload & "," & mySurvey.Pressure & vbCrLf
                                        mySurvey = Nothing
                                    Next
                                    ' The per-depth CSV is named after the truncated current hole
                                    ' depth and is written only when more than two points remain.
                                    WriteTextToAFile("C:\HawkEye\Data\DataPoints_" & CInt(GeneralModule.curNavHoleDepth) & ".txt", strtext)

                                    If bCheckTime Then
                                        GetInterval("Write data to text file at current depth", dInterval, msg)
                                    End If
                                End If
                            End If
                        End If

                        If lstVirtPoints Is Nothing Then
                            lstVirtPoints = New List(Of clsQuickSurvey)
                        End If

                        ' A single point at the current depth is not added.
                        If lstVirtPointsAtDepth IsNot Nothing AndAlso lstVirtPointsAtDepth.Count > 1 Then
                            lstVirtPoints.AddRange(lstVirtPointsAtDepth)
                        End If
                    End If
                    '-NAV-

                    If lstVirtPoints IsNot Nothing AndAlso lstVirtPoints.Count > 2 Then
                        Dim strtext As String = ""
                        For k As Integer = 0 To lstVirtPoints.Count - 1
                            Dim mySurvey As clsQuickSurvey = lstVirtPoints(k)
                            strtext = strtext & mySurvey.MD & "," & mySurvey.TFO & "," & mySurvey.DLS & "," & mySurvey.SurveyMode.ToString() & "," & mySurvey.WOB &
                                              "," & mySurvey.DiffPress & "," & mySurvey.RPM & "," & mySurvey.Torque & "," & mySurvey.FlowRate &
                                              "," & mySurvey.TimeStamp & "," & LT_Viewer.curJob.RunNo & "," & "True" & "," & mySurvey.Hookload & "," & mySurvey.Pressure & vbCrLf
                            mySurvey = Nothing
                        Next
                        ' Dumps the whole combined rebuild in the same CSV layout as the per-chunk
                        ' files.
                        WriteTextToAFile("C:\HawkEye\Data\DataPoints.txt", strtext)
                        If bCheckTime Then
                            GetInterval("Write ALL data to text file at current depth", dInterval, msg)
                        End If
                    End If
                End If
            End If

            ' At least two rebuilt points are needed before anything is merged or the load is
            ' marked done.
            If lstVirtPoints IsNot Nothing AndAlso lstVirtPoints.Count > 1 Then
                '-NAV-
                If QuickSurveyCalculator.HistoryVirtSurveys Is Nothing Then
                    QuickSurveyCalculator.HistoryVirtSurveys = New List(Of clsQuickSurvey)
                End If

                Dim MDStart As Double = lstVirtPoints(0).MD
                Dim MDEnd As Double = lstVirtPoints(lstVirtPoints.Count - 1).MD
                Dim k1 As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count
                Dim lastdepth As Double = -9999.95
                If QuickSurveyCalculator.HistoryVirtSurveys.Count > 0 Then
                    lastdepth = QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).MD
                End If

                ' Rebuilt points go after a history that ends above them, otherwise in front of it.
                ' GetDrillModeForVC then runs on the combined list.
                If lastdepth < MDStart Then
                    ' The history's last MD starts as the sentinel, so an empty history always
                    ' takes the append branch.
                    QuickSurveyCalculator.HistoryVirtSurveys.AddRange(lstVirtPoints)
                Else
                    QuickSurveyCalculator.HistoryVirtSurveys.InsertRange(0, lstVirtPoints)
                End If
                GetDrillModeForVC()
                Dim kCount As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count
                ' The work curve is known to exist here, because rebuilt points only come from the
                ' branch that checked it.
                If CurXSurveys(indexWorkCurve).XSurvey.Count > 1 Then
                    ' Copies every survey except the last into the next ArrSurvey columns. Rows 0
                    ' to 3 hold the 1-based column number, MD, Inc and Azm as strings.
                    For m As Integer = 0 To CurXSurveys(indexWorkCurve).XSurvey.Count - 2
                        Dim oSurvey As Survey = CurXSurveys(indexWorkCurve).XSurvey(m)
                        ' indArrSurvey is incremented before each write and is never reset here,
                        ' so repeated loads keep appending columns.
                        QuickSurveyCalculator.indArrSurvey += 1
                        QuickSurveyCalculator.ArrSurvey(0, QuickSurveyCalculator.indArrSurvey) = CStr(QuickSurveyCalculator.indArrSurvey + 1)
                        QuickSurveyCalculator.ArrSurvey(1, QuickSurveyCalculator.indArrSurvey) = CStr(oSurvey.MD)
                        QuickSurveyCalculator.ArrSurvey(2, QuickSurveyCalculator.indArrSurvey) = CStr(oSurvey.Inc)
                        QuickSurveyCalculator.ArrSurvey(3, QuickSurveyCalculator.indArrSurvey) = CStr(oSurvey.Azm)
                        oSurvey = Nothing
                    Next
                    If bCheckTime Then
                        GetInterval("Build ArrSurvey() at current depth", dInterval, msg)
                    End If
                End If
                ' Marks the rebuild done; together with the early return at the top, this prevents
                ' a second rebuild.
                DoneToLoadVirtualPts = True
            End If

            '-NAV-
            'Temp to allow the avg Get for NAV
            Dim LastSavedDepth As Double = -9999.95
            Dim PreAvgRotTorque As Double = VC_PreAvgRotTorque

            If QuickSurveyCalculator.HistoryVirtSurveys.Count > 1 Then
                LastSavedDepth = QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).MD
                LastSavedDepthForHistoryVirt = LastSavedDepth
                ' The deepest point takes the survey mode of the point before it.
                QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).SurveyMode = QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 2).SurveyMode
            End If

            ' Saves the history list on every non-exception path that gets this far, including
            ' after a rebuild.
            SaveHistoryVirtToFastSerializedCol()

        Catch ex As Exception
            ' Errors are logged, and shown in a message box only in DebugMode; the Finally block
            ' still releases the re-entry guard.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CheckAndLoad_NAVDataPoints")
        Finally
            '-NAV-
            Dim PreAvgSlideRPM As Double = VC_PreAvgSlideRPM
            Dim PreAvgSlideTorque As Double = VC_PreAvgSlideTorque
            Dim PreAvgRotRPM As Double = VC_PreAvgRotRPM
            Dim PreAvgRotTorque As Double = VC_PreAvgRotTorque
            '-NAV-
            If bCheckTotalTime Then
                Dim diffim = Now - StartTime
                MessageBox.Show(msg, "Total time: " & diffim.TotalSeconds & " s.")
            End If
            ' Cleared last, so the next call may load again unless DoneToLoadVirtualPts was set.
            CheckingNAVDataPts = False


        End Try


    End Sub


    ''' <summary>
    ''' Serializes any object to JSON with Newtonsoft.Json and passes the text through CompressText.
    ''' A blank JSON result returns "" without compressing. On an exception the error is logged and
    ''' the function ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Public Function SerializeAndCompressObject(InputObject As Object) As String
        Dim strReturn As String = ""

        Try
            Dim strSerialize As String = JsonConvert.SerializeObject(InputObject)

            If strSerialize.Trim() = "" Then
                Return ""
            End If

            strReturn = CompressText(strSerialize)

            Return strReturn
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "SerializeAndCompressObject")
        End Try

    End Function

    ''' <summary>
    ''' Reverses SerializeAndCompressObject. inputclass is used only for its runtime type, which
    ''' sets the JSON target type. Its GetType call sits outside the Try, so a Nothing argument
    ''' raises to the caller instead of being logged.
    ''' </summary>
    Public Function DeCompressAndDeSerializeObject(inputclass As Object, strCompress As String) As Object

        Dim objectConvert As Object = Nothing
        Dim typeOfobject As Type = inputclass.GetType()
        Try
            Dim strUnzip As String = ""
            ' An empty input returns Nothing without calling DeCompressData.
            If strCompress <> "" Then
                strUnzip = DeCompressData(strCompress)
            Else
                Return Nothing
            End If

            If strUnzip <> "" Then
                strUnzip = strUnzip.Trim()
                ' The text is trimmed before parsing. If decompression yields an empty string, the
                ' function falls through and returns Nothing.
                objectConvert = JsonConvert.DeserializeObject(strUnzip, inputclass.GetType())

                Return objectConvert
            End If

        Catch ex As Exception
            LogException(ex)
            ' Any decompression or JSON error is logged and returned as Nothing, the same result
            ' as an empty input.
            Return Nothing
        End Try

    End Function

    Public Sub CheckBoundaryMotorYield()

    End Sub


End Module
