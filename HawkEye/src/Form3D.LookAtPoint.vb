' Decides which curve the 3D look-at point sits on, and where on it, after the current measured
' depth (currentMD) has moved. The routine reads curIndexCurveType as a state code. 0 resets the
' point, 1 is the work curve and 2 the proposal curve. 11 and codes from 12 upward are
' projections, coded as the projection index plus 10; 30, 31 and 33 are codes of 30 plus an index,
' used with VirtualCurve. Each branch compares currentMD with the first or last station MD of the
' active curve, then rewrites the shared fields curIndexCurveType, IndexOfLookAtProjection,
' currentMD and indexCurrentStation, so the next call starts from the new state; blnFieldMode and
' intViewer pick which rules apply, and station counts read on the way are returned through the
' two ByRef arguments.
#Region "Imports"

Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports Surveys
Imports Ab3d.DirectX
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports GemBox.Spreadsheet
Imports System.Drawing.Drawing2D
Imports GemBox.Spreadsheet.Drawing
Imports HawkEye.GeoModule
Imports HawkEye.CasingModule
Imports Microsoft.Office.Interop

#End Region

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Subs"

#Region "General"


    ''' <summary>
    ''' Moves the current MD onto the next curve or projection when it passes the end of the current curve
    ''' </summary>
    Private Sub ProcessLookAtPoint(ByRef WorkCurveTotStations As Long, ByRef ProposalCurveTotStations As Long)
        ' An exception inside the Select, including one from reading a key that is not in a
        ' collection, is caught by the outer handler, which logs it and falls back to a curve from
        ' CurXSurveys.
        Try
            ' i is the loop counter for the projection searches in several branches.
            Dim i As Integer

            ' Code 0 resets, 1 and 2 are the work and proposal curves, 11 is projection 1, and 30,
            ' 31 and 33 go with VirtualCurve; every other code falls to Case Else.
            Select Case curIndexCurveType
                Case 0

                    ' Code 0 is handed entirely to ResetCurPoint; none of the state fields are set
                    ' in this branch.
                    ResetCurPoint()

                Case 1

                    ' Field mode applies the hand-off rules below; outside field mode the work
                    ' curve is only clamped to its own MD range.
                    If blnFieldMode Then

                        ' Returning here leaves every state field, and the caller's
                        ' WorkCurveTotStations, unchanged when the work curve key is absent.
                        If Not CurXSurveys.IsContain(indexWorkCurve) Then Exit Sub

                        With CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey

                            'Total stations of work curve
                            WorkCurveTotStations = .Count

                            ' With an empty work curve there is no last station to compare with,
                            ' so the state is left as it is.
                            If .Count > 0 Then

                                ' The hand-off triggers only once currentMD reaches or passes the
                                ' last station's MD; smaller depths stay on the work curve
                                ' untouched.
                                If currentMD >= .Item(WorkCurveTotStations - 1).MD Then

                                    ' Viewers other than NAV choose among the plotted projections;
                                    ' the NAV viewer uses VirtualCurve and projections 6 or 8 in
                                    ' the Else branch.
                                    If intViewer <> TypeUsage.NAV Then

                                        ' Without a ClassProjection there is nothing to hand off
                                        ' to, so the point is parked at the end of the work curve
                                        ' in the Else branch.
                                        If ClassProjection IsNot Nothing Then

                                            ' Automatic projection mode continues onto projection
                                            ' 1, code 11.
                                            If ClassProjection.BitProjAutoFlag = 1 Then

                                                IndexOfLookAtProjection = 1
                                                curIndexCurveType = 11
                                                ' Adding 0.00001 puts currentMD just past the work
                                                ' curve's last MD, for example 2500 becomes
                                                ' 2500.00001. The code 11 branch therefore does not
                                                ' see it as below the work curve's end and send it
                                                ' back on the next call.
                                                currentMD = .Item(WorkCurveTotStations - 1).MD + 0.00001
                                                ' Station 0 starts the first interval of the newly
                                                ' entered curve.
                                                indexCurrentStation = 0

                                            Else

                                                ' When projection 10 is switched on in the viewer it
                                                ' takes precedence over the search below; its code
                                                ' is 10 + 10 = 20.
                                                If LT_Viewer.TurnOnProjection10 Then

                                                    IndexOfLookAtProjection = 10
                                                    curIndexCurveType = 20
                                                    currentMD = .Item(WorkCurveTotStations - 1).MD + 0.00001
                                                    indexCurrentStation = 0

                                                Else

                                                    ' A value below 2 means no projection has been
                                                    ' chosen yet, so one is searched for; a value of 2
                                                    ' or more is kept and checked below.
                                                    If IndexOfLookAtProjection < 2 Then

                                                        'If latest bot sses projection present set to it
                                                        If Not curXProjections.Item(CStr(7)).plotflag AndAlso latest_BOT_SSES > 0 AndAlso curXProjections.IsContain(latest_BOT_SSES) AndAlso curXProjections.Item(CStr(latest_BOT_SSES)).plotflag AndAlso curXProjections.Item(CStr(latest_BOT_SSES)).XSurvey IsNot Nothing AndAlso curXProjections.Item(CStr(latest_BOT_SSES)).XSurvey.Count > 1 Then
                                                            ' latest_BOT_SSES is taken only while projection 7
                                                            ' is not plotted, latest_BOT_SSES is positive, and
                                                            ' its projection exists, is plotted and has at least
                                                            ' two stations.
                                                            IndexOfLookAtProjection = latest_BOT_SSES
                                                        Else
                                                            ' Fallback search in ascending key order from 2 to
                                                            ' curXProjections.Count; the first key that exists,
                                                            ' is plotted and has two or more stations wins. With
                                                            ' Count = 14 the keys tried are 2 to 10 and then 14.
                                                            For i = 2 To curXProjections.Count
                                                                Select Case i
                                                                    ' Keys 11 to 13 are never chosen by this search.
                                                                    Case 11 To 13 'DD proj
                                                                        Continue For
                                                                    Case Else
                                                                End Select

                                                                ' IsContain is checked first so that absent keys are
                                                                ' skipped rather than read.
                                                                If curXProjections.IsContain(i) Then
                                                                    If curXProjections.Item(CStr(i)).plotflag AndAlso curXProjections.Item(CStr(i)).XSurvey IsNot Nothing Then
                                                                        If curXProjections.Item(CStr(i)).XSurvey.Count > 1 Then
                                                                            IndexOfLookAtProjection = i 'any projection
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If

                                                    ' A projection is entered only when it is plotted;
                                                    ' if nothing was found, IndexOfLookAtProjection
                                                    ' stays below 2 and the Else branch keeps the point
                                                    ' on the work curve.
                                                    If IndexOfLookAtProjection >= 2 AndAlso curXProjections.Item(CStr(IndexOfLookAtProjection)).plotflag Then
                                                        ' Projection codes are the index plus 10, so
                                                        ' projection 4 becomes code 14.
                                                        curIndexCurveType = IndexOfLookAtProjection + 10
                                                        ' Unlike the automatic branch, the new MD comes from
                                                        ' the projection's own first station, nudged 0.00001
                                                        ' forward so it lies inside that projection's first
                                                        ' interval.
                                                        currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD + 0.00001
                                                        indexCurrentStation = 0

                                                    Else
                                                        ' Parking at the end: 0.00001 below the last MD
                                                        ' keeps currentMD inside the last interval, which
                                                        ' starts at station Count - 2. With 40 stations and
                                                        ' a last MD of 2500 this gives 2499.99999 and
                                                        ' station 38.
                                                        curIndexCurveType = 1
                                                        currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                                        indexCurrentStation = WorkCurveTotStations - 2
                                                    End If

                                                End If

                                            End If

                                        Else
                                            ' Same end-of-curve parking as above, used when no
                                            ' ClassProjection exists.
                                            curIndexCurveType = 1
                                            currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                            indexCurrentStation = WorkCurveTotStations - 2
                                        End If

                                    Else
                                        ' Errors in the NAV hand-off are logged here and leave the
                                        ' state as far as it had been updated; the outer fallback
                                        ' does not run for them.
                                        Try
                                            ' VirtualCurve is followed only when it has at least
                                            ' two stations; otherwise the Else branch decides.
                                            If VirtualCurve IsNot Nothing AndAlso VirtualCurve.XSurvey.Count > 1 Then

                                                ' Outside DD projection work the point moves
                                                ' straight to the start of VirtualCurve, code 30 + 3
                                                ' = 33.
                                                If Not NAV_Module.WorkingOnDDProjection Then

                                                    IndexOfLookAtProjection = 3
                                                    curIndexCurveType = 30 + IndexOfLookAtProjection
                                                    currentMD = VirtualCurve.XSurvey.Item(0).MD + 0.00001
                                                    indexCurrentStation = 0

                                                Else

                                                    ' Only with APShootFromLastSurvey set may DD work
                                                    ' hand off to projection 6 or 8 here; otherwise the
                                                    ' point goes to VirtualCurve.
                                                    If NAV_Module.APShootFromLastSurvey Then

                                                        If Not NAV_Module.UseNBRProj Then
                                                            ' These projections need at least three stations,
                                                            ' not two. With UseNBRProj clear, projection 6 is
                                                            ' used; otherwise projection 8. If that projection
                                                            ' is not usable, the view goes to the target curve.
                                                            If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(6)) AndAlso curXProjections.Item(CStr(6)).XSurvey.Count > 2 Then
                                                                ' The new MD continues from the work curve's end,
                                                                ' not from projection 6's first station as in the
                                                                ' branch without a VirtualCurve.
                                                                IndexOfLookAtProjection = 6
                                                                curIndexCurveType = 16
                                                                currentMD = .Item(WorkCurveTotStations - 1).MD + 0.00001
                                                                indexCurrentStation = 0
                                                            Else
                                                                IndexOfLookAtProjection = 3
                                                                curIndexCurveType = 30 + IndexOfLookAtProjection
                                                                currentMD = VirtualCurve.XSurvey.Item(0).MD + 0.00001
                                                                indexCurrentStation = 0
                                                            End If
                                                        Else
                                                            ' Counterpart of the projection 6 case for
                                                            ' projection 8, code 18, with the same VirtualCurve
                                                            ' fallback.
                                                            If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(8)) AndAlso curXProjections.Item(CStr(8)).XSurvey.Count > 2 Then
                                                                IndexOfLookAtProjection = 8
                                                                curIndexCurveType = 18
                                                                currentMD = .Item(WorkCurveTotStations - 1).MD + 0.00001
                                                                indexCurrentStation = 0
                                                            Else
                                                                IndexOfLookAtProjection = 3
                                                                curIndexCurveType = 30 + IndexOfLookAtProjection
                                                                currentMD = VirtualCurve.XSurvey.Item(0).MD + 0.00001
                                                                indexCurrentStation = 0
                                                            End If
                                                        End If

                                                    Else
                                                        ' DD work without APShootFromLastSurvey follows
                                                        ' VirtualCurve from its first station.
                                                        IndexOfLookAtProjection = 3
                                                        curIndexCurveType = 30 + IndexOfLookAtProjection
                                                        currentMD = VirtualCurve.XSurvey.Item(0).MD + 0.00001
                                                        indexCurrentStation = 0
                                                    End If

                                                End If


                                            Else

                                                ' With no usable VirtualCurve and no DD work, the
                                                ' point stays parked at the work curve's end.
                                                If Not NAV_Module.WorkingOnDDProjection Then
                                                    curIndexCurveType = 1
                                                    currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                                    indexCurrentStation = WorkCurveTotStations - 2
                                                Else
                                                    ' In DD work, projection 6 or 8 is chosen by
                                                    ' UseNBRProj, again needing more than two stations,
                                                    ' and entered at that projection's first MD +
                                                    ' 0.00001; failing that, the point parks on the work
                                                    ' curve.
                                                    If NAV_Module.UseNBRProj = False Then
                                                        If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(6)) AndAlso curXProjections.Item(CStr(6)).XSurvey.Count > 2 Then
                                                            IndexOfLookAtProjection = 6
                                                            curIndexCurveType = 6 + 10
                                                            currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD + 0.00001
                                                            indexCurrentStation = 0
                                                        Else
                                                            curIndexCurveType = 1
                                                            currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                                            indexCurrentStation = WorkCurveTotStations - 2
                                                        End If
                                                    Else
                                                        If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(8)) AndAlso curXProjections.Item(CStr(8)).XSurvey.Count > 2 Then
                                                            IndexOfLookAtProjection = 8
                                                            curIndexCurveType = 8 + 10
                                                            currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD + 0.00001
                                                            indexCurrentStation = 0
                                                        Else
                                                            curIndexCurveType = 1
                                                            currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                                            indexCurrentStation = WorkCurveTotStations - 2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' The failure is only logged; the state fields keep
                                            ' whatever values were set before the exception.
                                            LogException(ex, "", "")
                                        End Try

                                    End If

                                End If
                            End If

                        End With

                    Else

                        ' Outside field mode no hand-off happens: the code is forced to 1 and
                        ' currentMD is clamped to the work curve's MD range.
                        With CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey

                            'Total stations of work curve

                            WorkCurveTotStations = .Count

                            ' Past the end, the point parks 0.00001 below the last MD in the final
                            ' interval, station Count - 2.
                            If currentMD >= .Item(WorkCurveTotStations - 1).MD Then
                                curIndexCurveType = 1
                                currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                indexCurrentStation = WorkCurveTotStations - 2

                            ElseIf currentMD < .Item(0).MD Then
                                ' Before the start, the point snaps exactly to the first station's
                                ' MD, interval 0.
                                curIndexCurveType = 1
                                currentMD = .Item(0).MD
                                indexCurrentStation = 0

                            End If

                        End With

                    End If

                ' Proposal curve.
                Case 2

                    If blnFieldMode Then

                        ' In field mode the proposal curve is the entry keyed by
                        ' indexCurrentCurve, not indexProposalCurve.
                        With GeneralModule.CurXSurveys.Item(CStr(indexCurrentCurve)).XSurvey
                            If .Count > 0 Then
                                ProposalCurveTotStations = .Count

                                ' As on the work curve, the hand-off starts only once currentMD
                                ' reaches the last station's MD.
                                If currentMD >= .Item(ProposalCurveTotStations - 1).MD Then

                                    If ClassProjection IsNot Nothing Then

                                        ' Automatic mode jumps to projection 1 at its first
                                        ' station's MD exactly, with no 0.00001 offset.
                                        If ClassProjection.BitProjAutoFlag = 1 Then

                                            IndexOfLookAtProjection = 1
                                            curIndexCurveType = 11
                                            currentMD = GeneralModule.curXProjections.Item(CStr(1)).XSurvey.Item(0).MD
                                            indexCurrentStation = 0
                                        Else
                                            If IndexOfLookAtProjection < 2 Then

                                                ' Takes the first plotted projection among keys 2 to
                                                ' Count. Unlike the work curve search, keys 11 to 13
                                                ' are not skipped, and neither key presence nor
                                                ' station count is checked.
                                                For i = 2 To curXProjections.Count
                                                    If curXProjections.Item(CStr(i)).plotflag Then
                                                        IndexOfLookAtProjection = i 'any projection
                                                        Exit For
                                                    End If
                                                Next

                                                ' A result of 9 is discarded; 0 then makes the check
                                                ' below keep the point on the proposal curve.
                                                If IndexOfLookAtProjection = 9 Then IndexOfLookAtProjection = 0
                                            End If

                                            If IndexOfLookAtProjection >= 2 Then
                                                ' The point stays on the proposal curve when the
                                                ' chosen projection is 7, or Target_1 is -2, or
                                                ' Target_2 is -2. For example, projection 5 with
                                                ' Target_1 = 0 and Target_2 = 0 gives Not(True)
                                                ' OrElse False = False, so it moves on to code 15.
                                                If Not (IndexOfLookAtProjection <> 7 AndAlso ClassProjection.Target_1 <> -2) OrElse ClassProjection.Target_2 = -2 Then
                                                    curIndexCurveType = 2
                                                    currentMD = .Item(ProposalCurveTotStations - 1).MD - 0.00001
                                                    indexCurrentStation = ProposalCurveTotStations - 2
                                                Else
                                                    curIndexCurveType = IndexOfLookAtProjection + 10
                                                    ' The projection is entered at its first MD exactly.
                                                    currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD
                                                    indexCurrentStation = 0
                                                End If
                                            Else
                                                ' No projection chosen: the point is parked 0.00001
                                                ' before the proposal curve's end.
                                                curIndexCurveType = 2
                                                currentMD = .Item(ProposalCurveTotStations - 1).MD - 0.00001
                                                indexCurrentStation = ProposalCurveTotStations - 2
                                            End If
                                        End If
                                    Else
                                        ' Without a ClassProjection the point is parked at the
                                        ' proposal curve's end.
                                        curIndexCurveType = 2
                                        currentMD = .Item(ProposalCurveTotStations - 1).MD - 0.00001
                                        indexCurrentStation = ProposalCurveTotStations - 2
                                    End If
                                End If
                            End If
                        End With
                    Else

                        ' Outside field mode PlansCurve is only clamped, and curIndexCurveType
                        ' stays 2.
                        With PlansCurve

                            If .Count > 0 Then

                                ProposalCurveTotStations = .Count

                                ' This uses > rather than >= and parks exactly on the last MD, so
                                ' a point equal to the last MD is left as it is.
                                If currentMD > .Item(ProposalCurveTotStations - 1).MD Then
                                    currentMD = .Item(ProposalCurveTotStations - 1).MD
                                    indexCurrentStation = ProposalCurveTotStations - 2
                                ElseIf currentMD < .Item(0).MD Then
                                    currentMD = PlansCurve.Item(0).MD
                                    indexCurrentStation = 0
                                End If

                            End If

                        End With

                    End If

                ' Projection 1.
                Case 11
                    'Projection 1
                    IndexOfLookAtProjection = 1

                    ' First the backward check: when currentMD has dropped below the work curve's
                    ' last MD, the point returns to the work curve's end and indexCurrentCurve is
                    ' reset to the work curve.
                    With CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey

                        'Total stations of work curve
                        WorkCurveTotStations = .Count

                        If currentMD < .Item(WorkCurveTotStations - 1).MD Then

                            indexCurrentCurve = indexWorkCurve

                            curIndexCurveType = 1
                            currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                            indexCurrentStation = WorkCurveTotStations - 2

                        End If

                    End With

                    ' This forward check runs after the backward check above, on the possibly
                    ' updated currentMD, and compares it with projection 1's last station.
                    With curXProjections.Item(CStr(1)).XSurvey

                        Dim ProjectionTotStation = .Count

                        If currentMD >= .Item(ProjectionTotStation - 1).MD Then
                            ' IndexOfLookAtProjection was set to 1 at the top of this case, so the
                            ' search below always runs when this point is reached.
                            If IndexOfLookAtProjection < 2 Then

                                'If latest bot sses projection present set to it
                                If Not curXProjections.Item(CStr(7)).plotflag AndAlso latest_BOT_SSES > 0 AndAlso curXProjections.IsContain(latest_BOT_SSES) AndAlso curXProjections.Item(CStr(latest_BOT_SSES)).plotflag AndAlso curXProjections.Item(CStr(latest_BOT_SSES)).XSurvey IsNot Nothing AndAlso curXProjections.Item(CStr(latest_BOT_SSES)).XSurvey.Count > 1 Then
                                    IndexOfLookAtProjection = latest_BOT_SSES
                                Else
                                    ' Same preference for latest_BOT_SSES and same skip of keys 11
                                    ' to 13 as in the work curve branch, but this loop checks only
                                    ' plotflag, not key presence or station count.
                                    For i = 2 To curXProjections.Count
                                        Select Case i
                                            Case 11 To 13 'DD proj
                                                Continue For
                                            Case Else
                                        End Select

                                        If curXProjections.Item(CStr(i)).plotflag Then
                                            IndexOfLookAtProjection = i 'any projection
                                            Exit For
                                        End If
                                    Next

                                End If

                            End If
                            If IndexOfLookAtProjection >= 2 Then
                                ' A projection without an XSurvey list cannot be entered, so the
                                ' point is parked at the end of projection 1 and stays code 11.
                                If curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey IsNot Nothing Then
                                    curIndexCurveType = IndexOfLookAtProjection + 10
                                    currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD
                                    indexCurrentStation = 0
                                Else
                                    curIndexCurveType = 11

                                    IndexOfLookAtProjection = 1
                                    ' The point sits 0.00001 before projection 1's last MD, in the
                                    ' interval that starts at ProjectionTotStation - 2.
                                    currentMD = curXProjections.Item(CStr(1)).XSurvey.Item(ProjectionTotStation - 1).MD - 0.00001
                                    indexCurrentStation = ProjectionTotStation - 2

                                End If
                            End If

                        End If

                    End With

                ' Code 33 uses VirtualCurve; IndexOfLookAtProjection is set to 3.
                Case 33
                    'Target curve
                    IndexOfLookAtProjection = 3

                    ' Backward check against the work curve uses <= here, where code 11 uses <, so
                    ' a point exactly at the work curve's last MD also returns to it.
                    With CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey

                        'Total stations of work curve
                        WorkCurveTotStations = .Count

                        If currentMD <= .Item(WorkCurveTotStations - 1).MD Then

                            indexCurrentCurve = indexWorkCurve

                            curIndexCurveType = 1
                            currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                            indexCurrentStation = WorkCurveTotStations - 2

                        End If

                    End With

                    With VirtualCurve.XSurvey
                        'Total stations of target curve
                        Dim TargetCurveTotStations = .Count

                        ' The end MD of VirtualCurve is read once and reused for every comparison
                        ' and offset below.
                        Dim TargetCurveTotStationsEndMD As Double = .Item(TargetCurveTotStations - 1).MD
                        If currentMD >= TargetCurveTotStationsEndMD Then

                            If Not NAV_Module.WorkingOnDDProjection Then

                                ' A TargetCurve with two or more stations that starts at or after
                                ' VirtualCurve's end takes over as code 30 with
                                ' IndexOfLookAtProjection 0; otherwise the point stays parked at
                                ' VirtualCurve's end as code 33.
                                If TargetCurve IsNot Nothing AndAlso TargetCurve.XSurvey.Count > 1 AndAlso TargetCurve.XSurvey.Item(0).MD >= TargetCurveTotStationsEndMD Then
                                    curIndexCurveType = 0 + 30
                                    IndexOfLookAtProjection = 0
                                    currentMD = TargetCurveTotStationsEndMD + 0.00001
                                    indexCurrentStation = 0

                                Else
                                    curIndexCurveType = 33
                                    IndexOfLookAtProjection = 3
                                    currentMD = TargetCurveTotStationsEndMD - 0.00001
                                    indexCurrentStation = TargetCurveTotStations - 2
                                End If

                            Else

                                ' In DD work, projection 6 or 8 is chosen by UseNBRProj, each
                                ' needing more than two stations, and entered at its first MD +
                                ' 0.00001; failing that, the point parks at VirtualCurve's end.
                                If NAV_Module.UseNBRProj = False Then
                                    If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(6)) AndAlso curXProjections.Item(CStr(6)).XSurvey.Count > 2 Then
                                        IndexOfLookAtProjection = 6
                                        curIndexCurveType = 6 + 10
                                        currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD + 0.00001
                                        indexCurrentStation = 0
                                    Else
                                        curIndexCurveType = 33
                                        IndexOfLookAtProjection = 3
                                        currentMD = TargetCurveTotStationsEndMD - 0.00001
                                        indexCurrentStation = TargetCurveTotStations - 2
                                    End If

                                Else
                                    If curXProjections IsNot Nothing AndAlso curXProjections.IsContain(CStr(8)) AndAlso curXProjections.Item(CStr(8)).XSurvey.Count > 2 Then
                                        IndexOfLookAtProjection = 8
                                        curIndexCurveType = 8 + 10
                                        currentMD = curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Item(0).MD + 0.00001
                                        indexCurrentStation = 0
                                    Else
                                        curIndexCurveType = 33
                                        IndexOfLookAtProjection = 3
                                        currentMD = TargetCurveTotStationsEndMD - 0.00001
                                        indexCurrentStation = TargetCurveTotStations - 2
                                    End If
                                End If
                            End If

                        End If

                    End With

                ' Code 30 handles only stepping back: once currentMD is at or below VirtualCurve's
                ' last MD, the point returns to code 33 at that end, 0.00001 below it.
                Case 30

                    IndexOfLookAtProjection = 0

                    With VirtualCurve.XSurvey

                        If currentMD <= .Item(.Count - 1).MD Then

                            IndexOfLookAtProjection = 3
                            curIndexCurveType = 30 + IndexOfLookAtProjection
                            currentMD = .Item(.Count - 1).MD - 0.00001
                            indexCurrentStation = .Count - 2

                        End If

                    End With

                ' Code 31 uses the same backward rule as code 30, but IndexOfLookAtProjection is
                ' first set to 1 and becomes 3 only when the point steps back.
                Case 31

                    'Projection 1

                    IndexOfLookAtProjection = 1

                    With VirtualCurve.XSurvey

                        If currentMD <= .Item(.Count - 1).MD Then

                            IndexOfLookAtProjection = 3
                            curIndexCurveType = 30 + IndexOfLookAtProjection
                            currentMD = .Item(.Count - 1).MD - 0.00001
                            indexCurrentStation = .Count - 2

                        End If

                    End With


                ' Every other code lands here, including projection codes 12 and up such as 16, 18
                ' and 20; the branch handles the point moving back from a projection.
                Case Else

                    ' When projection 1 is in use, through automatic mode or its plotflag,
                    ' stepping below its last MD returns the point to code 11 at its end.
                    If ClassProjection.BitProjAutoFlag = 1 OrElse curXProjections.Item(CStr(1)).plotflag Then

                        With GeneralModule.curXProjections.Item(CStr(1)).XSurvey

                            Dim ProjectionTotStation = .Count
                            If currentMD < .Item(ProjectionTotStation - 1).MD Then

                                curIndexCurveType = 11
                                currentMD = .Item(ProjectionTotStation - 1).MD - 0.00001
                                indexCurrentStation = ProjectionTotStation - 2

                            End If
                        End With

                    ElseIf ClassProjection.BitProjAutoFlag = 0 Then

                        ' In manual mode the curve the point returns to depends on whether it came
                        ' from the work curve or the proposal curve.
                        If indexCurrentCurve = indexWorkCurve Then

                            If intViewer <> TypeUsage.NAV Then

                                With CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey

                                    'Total stations of work curve
                                    WorkCurveTotStations = .Count

                                    ' Below the work curve's last MD the point returns to the work
                                    ' curve, and the projection choice is cleared to 0.
                                    If currentMD < .Item(WorkCurveTotStations - 1).MD Then
                                        curIndexCurveType = 1
                                        currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                        indexCurrentStation = WorkCurveTotStations - 2
                                        IndexOfLookAtProjection = 0

                                    Else

                                        ' Beyond the end, a projection with one or no stations
                                        ' cannot be followed, so the point is parked on the work
                                        ' curve; IndexOfLookAtProjection keeps its value here.
                                        If curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Count <= 1 Then
                                            curIndexCurveType = 1
                                            currentMD = .Item(WorkCurveTotStations - 1).MD - 0.00001
                                            indexCurrentStation = WorkCurveTotStations - 2
                                        End If

                                    End If

                                End With

                            Else

                                Try

                                    WorkCurveTotStations = CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey.Count

                                    ' En is the work curve's last MD, the boundary for every check
                                    ' in this NAV branch.
                                    Dim curE = CurXSurveys.Item(CStr(indexWorkCurve)).XSurvey.Item(WorkCurveTotStations - 1)
                                    Dim En As Double = curE.MD

                                    If NAV_Module.WorkingOnDDProjection Then

                                        ' DD work without APShootFromLastSurvey may also step back
                                        ' from a projection onto VirtualCurve.
                                        If Not NAV_Module.APShootFromLastSurvey Then

                                            ' At or below En the point returns to the work curve's
                                            ' end and the projection choice is cleared.
                                            If currentMD <= En Then

                                                curIndexCurveType = 1
                                                currentMD = En - 0.00001

                                                indexCurrentStation = WorkCurveTotStations - 2
                                                IndexOfLookAtProjection = 0

                                            Else

                                                ' Between En and VirtualCurve's last MD the point is
                                                ' placed at VirtualCurve's end as code 33; past both
                                                ' ends the state is left unchanged.
                                                If VirtualCurve IsNot Nothing AndAlso VirtualCurve.XSurvey.Count > 1 Then
                                                    If currentMD <= VirtualCurve.XSurvey.Item(VirtualCurve.XSurvey.Count - 1).MD Then

                                                        IndexOfLookAtProjection = 3
                                                        curIndexCurveType = 30 + IndexOfLookAtProjection
                                                        currentMD = VirtualCurve.XSurvey.Item(VirtualCurve.XSurvey.Count - 1).MD - 0.00001

                                                        indexCurrentStation = VirtualCurve.XSurvey.Count - 2

                                                    End If
                                                End If

                                            End If

                                        Else

                                            ' With APShootFromLastSurvey set, only the return to
                                            ' the work curve is checked; deeper points keep their
                                            ' projection.
                                            If currentMD <= En Then

                                                curIndexCurveType = 1
                                                currentMD = En - 0.00001

                                                indexCurrentStation = WorkCurveTotStations - 2
                                                IndexOfLookAtProjection = 0

                                            End If


                                        End If

                                    Else

                                        ' Outside DD work the NAV viewer sends the point back to
                                        ' the work curve's end whatever currentMD is.
                                        curIndexCurveType = 1
                                        currentMD = En - 0.00001
                                        indexCurrentStation = WorkCurveTotStations - 2
                                        IndexOfLookAtProjection = 0

                                    End If

                                Catch ex As Exception
                                    ' The failure is only logged; fields set before the exception
                                    ' keep their new values.
                                    LogException(ex, "", "")
                                End Try

                            End If

                        ElseIf indexCurrentCurve = indexProposalCurve Then

                            ' Proposal-curve counterpart of the work curve rules above, reading
                            ' the curve keyed by indexProposalCurve.
                            With CurXSurveys.Item(CStr(indexProposalCurve)).XSurvey

                                'Total stations of proposal curve
                                ProposalCurveTotStations = .Count

                                If currentMD < .Item(ProposalCurveTotStations - 1).MD Then
                                    curIndexCurveType = 2
                                    currentMD = .Item(ProposalCurveTotStations - 1).MD - 0.00001
                                    indexCurrentStation = ProposalCurveTotStations - 2
                                    IndexOfLookAtProjection = 0

                                Else

                                    ' The point stays on the proposal curve when no projection is
                                    ' chosen (0), its key is absent, or it has one or no stations.
                                    If IndexOfLookAtProjection = 0 OrElse Not curXProjections.IsContain(IndexOfLookAtProjection) OrElse curXProjections.Item(CStr(IndexOfLookAtProjection)).XSurvey.Count <= 1 Then
                                        curIndexCurveType = 2
                                        currentMD = .Item(ProposalCurveTotStations - 1).MD - 0.00001
                                        indexCurrentStation = ProposalCurveTotStations - 2
                                    End If

                                End If

                            End With

                        End If

                    End If

            End Select

        Catch ex As Exception

            ' Fallback after any failure: the error is logged, then, when CurXSurveys has more
            ' than one entry, the point moves to the end of the entry at Item(1) and takes that
            ' entry's IndexCurveType.
            LogException(ex, "", "")

            If CurXSurveys.Count > 1 Then

                ' The entry's SurveyID becomes indexCurrentCurve and is then used as the key to
                ' read the same survey back.
                indexCurrentCurve = CInt(CurXSurveys.Item(1).SurveyID)

                With CurXSurveys.Item(CStr(indexCurrentCurve)).XSurvey
                    If .Count > 0 Then
                        ' LastMD holds the last station's index, not a depth; the depth is read
                        ' from that station and the interval starts one station before it.
                        Dim LastMD = .Count - 1
                        curIndexCurveType = CurXSurveys.Item(CStr(indexCurrentCurve)).IndexCurveType
                        currentMD = .Item(LastMD).MD
                        indexCurrentStation = LastMD - 1
                    Else
                        ' An empty survey sets depth and station to 0 but still takes the entry's
                        ' curve type.
                        curIndexCurveType = CurXSurveys.Item(CStr(indexCurrentCurve)).IndexCurveType
                        currentMD = 0
                        indexCurrentStation = 0
                    End If
                End With

            End If

        End Try

    End Sub

#End Region


#End Region

End Class
