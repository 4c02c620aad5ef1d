' Builds a drill curve that follows the target curve: it picks a split station on the target curve
' by dogleg severity, fills each section with aligned arcs, and can then draw the result as a 3D
' mesh. CreateTargetPointsFromTargetCurve seeds DrillCurve and InterpolateCurve from VirtualCurve,
' chooses the split MD by projection mode, and calls CreateSeriesOfAligned again and again. Each
' new call uses the arc count the previous call returned, and the stations added by the previous
' call are removed first. The other members convert grid offsets to project coordinates, copy a
' curve's critical points into Drill_Simulator.InDrillCurve, overwrite the working curve, show
' ribbon and pop-up menus, and split a backtick-delimited string.
Imports HawkEye.FormForward
Imports HawkEye.StructModule
Imports HawkEye.UnitsManagement
Imports NAV_Module.NAV_Module
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports Surveys
Imports system.math
Imports HawkEye.Proximity
Imports HawkEye.DataModule
Imports HawkEye.FormFunction
Imports HawkEye.DD_Drilling

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "RDS Globals"
    ''' <summary>
    ''' GetTargetCoor has a ByRef parameter with the same name, so that method writes to its
    ''' caller's variable and not to this field.
    ''' </summary>
    Private EASTREFERENCE As Double
#End Region

    ''' <summary>
    ''' Receives the fixed RTF alert text from UpdateAlertsOnPnlSetPts; each call replaces the whole
    ''' content.
    ''' </summary>
    Friend WithEvents rtbAlerts As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' c1Ribbon1_Selecting compares the tab being selected with this page, shows mnuPrimary
    ''' instead, and cancels the tab change.
    ''' </summary>
    Friend WithEvents appMenu As System.Windows.Forms.TabPage

#Region "CreateTargetPointsFromTargetCurve"


    ''' <summary>
    ''' indProj picks the rule for the split station. Cases 1 to 5 are handled, and only case 1
    ''' builds a second section. Any other value leaves MDCheck at 0, so the method returns before
    ''' building anything unless IsSpecialCase is set. DLS1 and DLS2 scale the arc counts of the
    ''' first and second sections and are passed to CreateSeriesOfAligned. IsSpecialCase copies the
    ''' target stations into DrillCurve directly and skips arc building.
    ''' </summary>
    Public Sub CreateTargetPointsFromTargetCurve(indProj As Integer, DLS1 As Double, DLS2 As Double, Show3DMeshes As Boolean, Optional IsSpecialCase As Boolean = False)

        Dim oTime As Date = Now
        Dim LogText As String = ""
        Dim ShowTimes As Boolean = False
        Try
            ' Runs before any guard, so it takes effect even when the method returns without
            ' building anything.
            OnOffTestMeshes(1, True, 0)

            ' VirtualCurve needs at least two stations, because the next calls read the station at
            ' Count - 2.
            If VirtualCurve Is Nothing OrElse VirtualCurve.XSurvey Is Nothing OrElse VirtualCurve.XSurvey.Count < 2 Then Exit Sub

            With VirtualCurve
                ' Both curves get the same tie-in: MD, Inc, Azm, NS, EW and TVD from
                ' VirtualCurve's second-to-last station. The later clearing loops stop at index 1,
                ' so they keep the station at index 0.
                InitiliazeXCurve(DrillCurve, .Easting, .Northing, .ReferenceEasting, .ReferenceNorthing, .NORTHREFERENCE, .XSurvey(.XSurvey.Count - 2).TVD, -Color.Green.ToArgb, .Rkb, .RKBTVD, .XSurvey(.XSurvey.Count - 2).MD, .XSurvey(.XSurvey.Count - 2).Inc, .XSurvey(.XSurvey.Count - 2).Azm, .XSurvey(.XSurvey.Count - 2).NS, .XSurvey(.XSurvey.Count - 2).EW, .XSurvey(.XSurvey.Count - 2).TVD, .RefTVDtosubsea, "Drill Curve", VirtualCurve.Subsea)
                InitiliazeXCurve(InterpolateCurve, .Easting, .Northing, .ReferenceEasting, .ReferenceNorthing, .NORTHREFERENCE, .XSurvey(.XSurvey.Count - 2).TVD, -Color.Green.ToArgb, .Rkb, .RKBTVD, .XSurvey(.XSurvey.Count - 2).MD, .XSurvey(.XSurvey.Count - 2).Inc, .XSurvey(.XSurvey.Count - 2).Azm, .XSurvey(.XSurvey.Count - 2).NS, .XSurvey(.XSurvey.Count - 2).EW, .XSurvey(.XSurvey.Count - 2).TVD, .RefTVDtosubsea, "Interpolate Curve", VirtualCurve.Subsea)
            End With

            ' Holds the last index, not the count. For example, five stations give 4. At least
            ' three stations are needed, because the loop below reads index 2.
            Dim CountOfTCSurveys As Integer = TargetCurve.XSurvey.Count - 1

            If CountOfTCSurveys < 2 Then Exit Sub


            If CountOfTCSurveys = 2 Then
                Dim Temp As String = ""
            End If

            Dim DLS As Double
            Dim tempDLS As Double
            Dim MDofLastPoint As Double
            Dim MDofLastPoint1 As Double
            Dim MDofLastPoint2 As Double

            MDofLastPoint = 0
            MDofLastPoint1 = 0
            MDofLastPoint2 = 0

            ' Measures the first two MD intervals of the target curve. If they agree within 0.01,
            ' the second one is kept, otherwise the first. For example, MDs 1000, 1030, 1060 give
            ' 30; MDs 1000, 1025, 1060 give 25. Case 1 uses this spacing to find the first
            ' interval that breaks the pattern.
            For i As Integer = 0 To 1
                If i = 0 Then
                    MDofLastPoint1 = TargetCurve.XSurvey(i + 1).MD - TargetCurve.XSurvey(i).MD
                ElseIf i = 1 Then
                    MDofLastPoint2 = TargetCurve.XSurvey(i + 1).MD - TargetCurve.XSurvey(i).MD
                End If
            Next i
            If Math.Abs(MDofLastPoint2 - MDofLastPoint1) < 0.01 Then
                MDofLastPoint = MDofLastPoint2
            Else
                MDofLastPoint = MDofLastPoint1
            End If

            Dim MDCheck As Double = 0
            Dim DLSIndex As Integer = 0

            Select Case indProj
                Case 1
                    'use last DLS 0 point
                    For i As Integer = 1 To CountOfTCSurveys
                        DLS = TargetCurve.XSurvey(i).DLS
                        If Math.Abs(DLS) < 0.0001 Then
                            DLSIndex = i - 1
                            MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                            tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                            Exit For
                        End If
                    Next

                    'use last DLS1 point
                    If DLSIndex = 0 Then
                        ' Looks from index 2 for the first interval whose length differs from
                        ' MDofLastPoint by more than 0.01, and splits at the station that ends it.
                        ' For example, MDs 0, 30, 60, 90, 107 have a 17 ft last interval, so
                        ' DLSIndex becomes 4. With no match, DLSIndex and MDCheck stay 0 and the
                        ' method exits below.
                        For i As Integer = 2 To CountOfTCSurveys - 1
                            If Math.Abs(TargetCurve.XSurvey(i + 1).MD - TargetCurve.XSurvey(i).MD - MDofLastPoint) > 0.01 Then
                                DLSIndex = i + 1
                                MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                                tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                                Exit For
                            End If
                        Next
                    End If
                Case 2
                    'use first DLS 0 point
                    For i As Integer = 1 To CountOfTCSurveys
                        ' Unlike the other cases, DLS is compared without Math.Abs, and the split
                        ' is the matching station itself, not the one before it. With no match,
                        ' the split falls back to the last station.
                        If TargetCurve.XSurvey(i).DLS < 0.01 Then
                            DLSIndex = i
                            MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                            tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                            Exit For
                        End If
                    Next
                    If DLSIndex = 0 Then
                        DLSIndex = CountOfTCSurveys
                        MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                        tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                    End If
                Case 3
                    'use last DLS 0 point
                    For i As Integer = CountOfTCSurveys - 1 To 1 Step -1
                        If Math.Abs(TargetCurve.XSurvey(i).DLS) < 0.01 Then
                            DLSIndex = i - 1
                            MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                            tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                            Exit For
                        End If
                    Next
                    If DLSIndex = 0 Then
                        DLSIndex = CountOfTCSurveys
                        MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                        tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                    End If
                Case 4, 5
                    'use last or  DLS 0 point

                    For i As Integer = CountOfTCSurveys To 1 Step -1
                        If Math.Abs(TargetCurve.XSurvey(i).DLS) < 0.01 Then
                            DLSIndex = i - 1
                            MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                            tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                            Exit For
                        End If
                    Next
                    If DLSIndex = 0 Then
                        DLSIndex = CountOfTCSurveys
                        MDCheck = TargetCurve.XSurvey(DLSIndex).MD
                        tempDLS = TargetCurve.XSurvey(DLSIndex).DLS
                    End If
            End Select

            ' Replaces every DrillCurve station after the tie-in with target stations 1 to the
            ' end, using only MD, Inc and Azm. It then jumps to the plotting step and skips both
            ' the MDCheck exit and the arc building.
            If IsSpecialCase Then
                If TargetCurve.XSurvey.Count > 2 Then
                    For i As Integer = DrillCurve.XSurvey.Count - 1 To 1 Step -1
                        DrillCurve.XSurvey.RemoveAt(i)
                    Next
                    For i As Integer = 1 To TargetCurve.XSurvey.Count - 1

                        With TargetCurve.XSurvey(i)
                            DrillCurve.AddRow(.MD, .Inc, .Azm, 0, "", "", "")
                        End With
                    Next
                    ' Run after the rows are added; BuildCPForDrillCurve makes the same call after
                    ' building its curve.
                    Call Xsurveycalculation(0, DrillCurve, DrillCurve.XSurvey.Count - 1, False, True)
                    GoTo NewVirtualCurve
                End If
            End If

            ' An MDCheck of 0 means no split station was set, so DrillCurve keeps only its tie-in
            ' and nothing is plotted.
            If MDCheck = 0 Then Exit Sub

            Dim CustomInfoStation1 As New InfoStation
            Dim CustomInfoStation2 As New InfoStation
            Dim TempInfoStation1 As New InfoStation
            Dim TempInfoStation2 As New InfoStation
            Dim CurveInfoStation1 As New InfoStation
            Dim CurveInfoStation2 As New InfoStation

            Dim TempDLS1 As Double
            Dim TempDLS2 As Double

            Dim TempSurIndex1 As Integer
            Dim TempSurIndex2 As Integer
            Dim CustomMDAbove As Double
            Dim CustomMDBelow As Double
            Dim LastTargetMD As Double
            Dim IndexOfCustomSurveyAbove As Integer
            Dim IndexOfCustomSurveyBelow As Integer

            Dim TempMD3 As Double

            'Build section 1

            CustomMDAbove = TargetCurve.XSurvey(0).MD

            ' Fills CustomInfoStation1 at the first target MD; it is the start station for the
            ' section 1 angle.
            GetInterpolatedSSES(CustomMDAbove, TempSurIndex1, CustomInfoStation1, TargetCurve.XSurvey, Nothing, True)

            'is the next DLS less than 0.1?
            If DLSIndex + 1 <= TargetCurve.XSurvey.Count - 1 AndAlso
                    TargetCurve.XSurvey(DLSIndex + 1).DLS < 0.1 Then
                ' TempDLS2 holds an MD, not a DLS. When the station after the split has DLS below
                ' 0.1, section 1 gets an extra length to that station and section 2 starts there.
                ' For example, a split at 1500 with a near-zero-DLS station at 1530 adds 30 and
                ' sets TempMD3 to 1530.
                TempDLS2 = TargetCurve.XSurvey(DLSIndex + 1).MD
                TempSurIndex2 = DLSIndex + 1
            End If

            CustomMDBelow = MDCheck
            ' TempInfoStation1 at the split MD ends section 1, and it is also the start station
            ' for the section 2 angle in case 1.
            GetInterpolatedSSES(CustomMDBelow, IndexOfCustomSurveyAbove, TempInfoStation1, TargetCurve.XSurvey, Nothing, True)
            If TempDLS2 > 0 Then
                TempMD3 = TempDLS2
            Else
                TempMD3 = CustomMDBelow
            End If

            Dim Angle As Double = GetAngleFrom2Vectors(CustomInfoStation1, TempInfoStation1)
            ' Arc count is the angle between the start and split stations, scaled by DLS1 over the
            ' split DLS, divided by 20 and rounded up. Example: Angle 30, DLS1 2, tempDLS 1 gives
            ' 60 / 20 = 3 arcs. A tempDLS below 0.01 leaves the angle unscaled.
            Dim AngleFactor As Double = If(Math.Abs(tempDLS) < 0.01, Angle, Angle * (DLS1 / tempDLS))
            ' An angle of 0 gives 0 arcs, and Math.Ceiling turns 2.1 into 3.
            Dim NumberArcs As Double = AngleFactor / 20
            Dim NumberArcs2 As Integer = Math.Ceiling(NumberArcs)

            ' Stations are appended to DrillCurve, and the return value is compared with the
            ' requested arc count. The first retry happens when the return is less than or equal
            ' to the request. Later retries happen only when it is strictly less. Each retry
            ' clears back to the tie-in and rebuilds with the returned count, for at most five
            ' calls. For example, a request of 4 that returns 3 is rebuilt with 3, and stops if
            ' that returns 3 again.
            Dim RetVal1 As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs2, CustomMDAbove, CustomMDBelow, IIf(TempDLS2 > 0, TempDLS2 - CustomMDBelow, 0), DLS1, DLS2)
            Dim RetVal2 As Integer

            If RetVal1 <= NumberArcs2 Then
                For i As Integer = DrillCurve.XSurvey.Count - 1 To 1 Step -1 'need to remove the added ones
                    DrillCurve.XSurvey.RemoveAt(i)
                Next

                NumberArcs2 = RetVal1
                RetVal2 = CreateSeriesOfAligned(TargetCurve, NumberArcs2, CustomMDAbove, CustomMDBelow, IIf(TempDLS2 > 0, TempDLS2 - CustomMDBelow, 0), DLS1, DLS2)
                If RetVal2 < NumberArcs2 Then
                    For i As Integer = DrillCurve.XSurvey.Count - 1 To 1 Step -1 'need to remove the added ones
                        DrillCurve.XSurvey.RemoveAt(i)
                    Next

                    NumberArcs2 = RetVal2
                    Dim RetVal3 As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs2, CustomMDAbove, CustomMDBelow, IIf(TempDLS2 > 0, TempDLS2 - CustomMDBelow, 0), DLS1, DLS2)

                    If RetVal3 < NumberArcs2 Then
                        For i As Integer = DrillCurve.XSurvey.Count - 1 To 1 Step -1 'need to remove the added ones
                            DrillCurve.XSurvey.RemoveAt(i)
                        Next

                        NumberArcs2 = RetVal3
                        Dim RetVal4 As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs2, CustomMDAbove, CustomMDBelow, IIf(TempDLS2 > 0, TempDLS2 - CustomMDBelow, 0), DLS1, DLS2)

                        If RetVal4 < NumberArcs2 Then
                            For i As Integer = DrillCurve.XSurvey.Count - 1 To 1 Step -1 'need to remove the added ones
                                DrillCurve.XSurvey.RemoveAt(i)
                            Next

                            NumberArcs2 = RetVal4
                            Dim RetVal5 As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs2, CustomMDAbove, CustomMDBelow, IIf(TempDLS2 > 0, TempDLS2 - CustomMDBelow, 0), DLS1, DLS2)
                        End If
                    End If
                End If
            End If

            ' Only case 1 builds a second section, from TempMD3 to the last target MD; the other
            ' modes end with section 1.
            Select Case indProj
                Case 1

                    If CountOfTCSurveys > 0 Then
                        LastTargetMD = TargetCurve.XSurvey(CountOfTCSurveys).MD
                        ' CurveInfoStation1 at the last target MD is the end station for the
                        ' section 2 angle.
                        GetInterpolatedSSES(LastTargetMD, IndexOfCustomSurveyBelow, CurveInfoStation1, TargetCurve.XSurvey, Nothing, True)

                        TempDLS1 = TargetCurve.XSurvey(CountOfTCSurveys).DLS

                        Dim Angle3 As Double = GetAngleFrom2Vectors(TempInfoStation1, CurveInfoStation1)
                        ' Uses the same scaling as section 1, but with DLS2 and the last station's
                        ' DLS. For example, Angle3 45, DLS2 3 and TempDLS1 1.5 give 90 / 20 = 4.5,
                        ' so 5 arcs.
                        Dim AngleFactor3 As Double = If(Math.Abs(TempDLS1) < 0.01, Angle3, Angle3 * (DLS2 / TempDLS1))
                        Dim NumberArcs3 As Double = AngleFactor3 / 20
                        Dim NumberArcs4 As Integer = Math.Ceiling(NumberArcs3)

                        Dim RetValA As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs4, TempMD3, LastTargetMD, 0, DLS1, DLS2)

                        If RetValA < NumberArcs4 Then
                            ' Retries here pass the section's start MD to
                            ' RemoveSurveyFromDrillCurve instead of clearing DrillCurve to index 0
                            ' as section 1 does. They use strict less-than and allow at most five
                            ' calls.
                            Call RemoveSurveyFromDrillCurve(TempMD3)

                            NumberArcs4 = RetValA
                            Dim RetValB As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs4, TempMD3, LastTargetMD, 0, DLS1, DLS2)

                            If RetValB < NumberArcs4 Then
                                Call RemoveSurveyFromDrillCurve(TempMD3)

                                NumberArcs4 = RetValB
                                Dim RetValC As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs4, TempMD3, LastTargetMD, 0, DLS1, DLS2)

                                If RetValC < NumberArcs4 Then
                                    Call RemoveSurveyFromDrillCurve(TempMD3)

                                    NumberArcs4 = RetValC
                                    Dim RetValD As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs4, TempMD3, LastTargetMD, 0, DLS1, DLS2)

                                    If RetValD < NumberArcs4 Then
                                        Call RemoveSurveyFromDrillCurve(TempMD3)

                                        NumberArcs4 = RetValD
                                        Dim RetValE As Integer = CreateSeriesOfAligned(TargetCurve, NumberArcs4, TempMD3, LastTargetMD, 0, DLS1, DLS2)


                                    End If
                                End If
                            End If
                        End If
                    End If

                Case 2

                Case Else


            End Select


' Target of the GoTo from the IsSpecialCase branch.
NewVirtualCurve:
            If Show3DMeshes Then


                ' With fewer than two stations, plotflag is cleared and the method returns before
                ' the MD comparison below.
                If DrillCurve.XSurvey.Count < 2 Then
                    DrillCurve.plotflag = False
                    Exit Sub
                End If

                DrillCurve.plotflag = True

                ' Builds the mesh for DrillCurve with the named bitmap. It runs only when
                ' Show3DMeshes is set.
                Call CreateTestPaths("waterfall_color.bmp", 0, 0, 0, True, 1, DrillCurve, 0)

                If ShowTimes Then
                    Call GetInterval("Create Drill Curve Path", oTime, LogText)

                End If

            End If


            ' Compares the final MD of the target curve with that of the drill curve.
            Dim TCTDMD As Double = TargetCurve.XSurvey(TargetCurve.XSurvey.Count - 1).MD
            Dim DCTDMD As Double = DrillCurve.XSurvey(DrillCurve.XSurvey.Count - 1).MD

            Dim Delta As Double = Math.Abs(DCTDMD - TCTDMD)

            If Delta > 1 Then
                Dim Temp As String = ""
            End If

        Catch ex As Exception
            ' Every exception is logged, a message box appears only in DebugMode, and the Finally
            ' block runs either way.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CreateTargetPointsFromTargetCurve")


        Finally
            If ShowTimes Then
                MessageBox.Show(LogText)
            End If


            If DrillCurve.XSurvey.Count > 1 Then
            Else
            End If


        End Try
    End Sub

#End Region

#Region "CreateTargetPointsFromTargetCurve"

    ''' <summary>
    ''' Rotates the local grid offset to grid north with the project's north reference and
    ''' convergence, then adds the project origin. For example, a rotated easting of 120 with
    ''' OriginEasting 500000 returns 500120. The results come back only through the ByRef arguments.
    ''' </summary>
    Public Sub GetTargetCoor(ByVal GridEW As Double, ByVal GridNS As Double, ByRef EASTREFERENCE As Double, ByRef NORTHREFERENCE As Double)
        Dim FinalEasting As Double
        Dim FinalNorthing As Double

        Call ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, GridEW, GridNS, _
                                CurProject.Convergence, 0, 0, FinalEasting, FinalNorthing)

        EASTREFERENCE = FinalEasting + CurProject.OriginEasting
        NORTHREFERENCE = FinalNorthing + CurProject.OriginNorthing
    End Sub

#End Region

    Public Sub ShowEnvelope(ByVal intSubform As Integer)
        Try

            ' Creates objDrilling on first use and reuses it later; intSubform chooses what
            ' ShowfrmMain opens.
            If objDrilling Is Nothing Then objDrilling = New DD_Drilling
            objDrilling.ShowfrmMain(intSubform)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ShowEnvelope")
        End Try
    End Sub

    Private Sub rbSimulator_Click(sender As Object, e As EventArgs) Handles rbSimulator.Click
        ' Opens subform 0.
        ShowEnvelope(0)
    End Sub

    ''' <summary>
    ''' Loads the critical points of InCurve into Drill_Simulator.InDrillCurve. Returns False for a
    ''' missing curve, fewer than two stations, or any exception.
    ''' </summary>
    Public Function BuildCPForDrillCurve(ByVal InCurve As XSurv) As Boolean
        Dim ShowTimes As Boolean = False
        Dim LogText As String = ""

        Try
            If InCurve Is Nothing OrElse InCurve.XSurvey.Count < 2 Then
                Return False

            End If


            'add critical points to a curve
            Dim CPCurve As XSurv = Nothing
            ' CPCurve starts as Nothing and is filled by GetCriticalPoints. If it is still
            ' Nothing, the loop below throws and the Catch returns False.
            GetCriticalPoints(InCurve, CPCurve)

            'remove duplicate extra critical points from curve
            Dim PointCurve As New XSurv
            ' Only MD, Inc and Azm are copied into a fresh curve, so TVD, NS, EW, DLS and TFA come
            ' from the Xsurveycalculation call on PointCurve, not from CPCurve.
            For i As Integer = 0 To CPCurve.XSurvey.Count - 1
                With CPCurve.XSurvey(i)
                    PointCurve.AddRow(.MD, .Inc, .Azm, 0, "", "", "")
                End With
            Next
            Call Xsurveycalculation(0, PointCurve, PointCurve.XSurvey.Count - 1, False, True)

            If ShowTimes Then LogText = LogText & "MD" & vbTab & "Inc" & vbTab & "Azm" & vbTab & "DLS" & vbTab & "TFA" & vbTab & "CL" & vbNewLine

            Dim Count As Integer = PointCurve.XSurvey.Count - 1

            ' With a single point, Drill_Simulator.InDrillCurve is left as it was, yet the function
            ' still returns True.
            If Count > 0 Then
                ' ReDim without Preserve drops the earlier contents. Rows 0 to 7 hold MD, Inc,
                ' Azm, TVD, NS, EW, DLS and TFA, and there is one column per point. For example,
                ' five points give (7, 4).
                ReDim Drill_Simulator.InDrillCurve(7, Count)

                For i As Integer = 0 To PointCurve.XSurvey.Count - 1
                    With PointCurve.XSurvey(i)
                        If ShowTimes Then
                            LogText = LogText & Format(.MD, "0.00") & vbTab & Format(.Inc, "0.00") & vbTab & Format(.Azm, "0.00") & vbTab & Format(.DLS, "0.00") & vbTab & Format(.TFA, "0.00")
                            If i > 0 Then
                                ' The last log column is the course length from the previous
                                ' point. For example, 1530 minus 1500 gives 30. The first row has
                                ' none.
                                LogText = LogText & vbTab & Format(.MD - PointCurve.XSurvey(i - 1).MD, "0.00") & vbNewLine
                            Else
                                LogText = LogText & vbNewLine
                            End If
                        End If

                        Drill_Simulator.InDrillCurve(0, i) = .MD
                        Drill_Simulator.InDrillCurve(1, i) = .Inc
                        Drill_Simulator.InDrillCurve(2, i) = .Azm
                        Drill_Simulator.InDrillCurve(3, i) = .TVD
                        Drill_Simulator.InDrillCurve(4, i) = .NS
                        Drill_Simulator.InDrillCurve(5, i) = .EW
                        Drill_Simulator.InDrillCurve(6, i) = .DLS
                        Drill_Simulator.InDrillCurve(7, i) = .TFA
                    End With
                Next

                If ShowTimes Then MessageBox.Show(LogText)

            End If

            'now you have a PointCurve with the number of points, inc, azm to send to dll

            Return True

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "BuildCPForDrillCurve")
            Return False
        End Try

    End Function

    Public Sub HaveNewList(ByVal arr(,) As Double)
        ' Overwrites the curve at indexWorkCurve with arr.
        OverwriteDataToThisCurve(indexWorkCurve, arr, True)
    End Sub

    Public Sub UpdateAlertsOnPnlSetPts()
        ' A fixed RTF document; it ignores all input and replaces the whole box on each call.
        Dim Alerts As String = "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033\deflangfe1033{\fonttbl{\f0\froman\fprq2\fcharset0 Times New Roman;}{\f1\fnil\fcharset0 Times New Roman;}{\f2\fswiss\fprq2\fcharset0 Calibri;}}{\colortbl ;\red255\green0\blue0;\red0\green77\blue187;\red0\green0\blue0;\red192\green0\blue0;}{\*\generator Riched20 6.3.9600}{\*\mmathPr\mdispDef1\mwrapIndent1440 }\viewkind4\uc1 \pard\widctlpar\sa200\sl276\slmult1\cf1\b\f0\fs28 *** ALERTS:\par\cf2\f1 + \cf3\lang9 04/10/17 9:34:27 AM:  \cf2\lang1033 Check OPC Server for GTF and MTF, Navigator does not receive data.\par+ \cf3\lang9 04/10/17 11:05:22 AM: \cf2\lang1033 Check Flow Rate, its value has default value (-999.25) for 40 minutes.\cf4\b0\f2\fs22\par}"
        rtbAlerts.Rtf = Alerts


    End Sub

    Private Sub ErrorDisplayMode_Click(sender As Object, e As EventArgs) Handles ErrorDisplayMode.Click

        ' Show the button menu.

        Try
            ' A failed recalculation is only logged, so the menu still opens.
            RecalculateISCWSA()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try

        ' DirectCast throws if sender is not a Button, so this handler must be wired only to
        ' buttons.
        Dim clickedButton As Button = DirectCast(sender, Button)

        ' X and Y add the panel offset because the button's Location is relative to
        ' grpUncertaintyOptions. The point is in form client coordinates until PointToScreen.
        Dim menuSpot As New Point(grpUncertaintyOptions.Location.X + clickedButton.Location.X + 8, grpUncertaintyOptions.Location.Y + clickedButton.Location.Y + clickedButton.Height + 20)
        Dim screenPoint As Point = Me.PointToScreen(menuSpot)

        ' menuSpot is in form client coordinates, which is what Show expects with Me as the
        ' control.
        mnuEllipsoidMode.Show(Me, menuSpot)


    End Sub

    Private Sub btnAdvancedDisplay_Click(sender As Object, e As EventArgs) Handles btnAdvancedDisplay.Click
        ' Show the button menu.

        Try
            RecalculateISCWSA()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try


        Dim clickedButton As Button = DirectCast(sender, Button)

        ' Same placement rule as ErrorDisplayMode_Click. For example, the group at (10, 300) and a
        ' button at (5, 40) with height 25 give (23, 385).
        Dim menuSpot As New Point(grpUncertaintyOptions.Location.X + clickedButton.Location.X + 8, grpUncertaintyOptions.Location.Y + clickedButton.Location.Y + clickedButton.Height + 20)
        Dim screenPoint As Point = Me.PointToScreen(menuSpot)

        mnuISCWSADisplays.Show(Me, menuSpot)
    End Sub

    Private Sub btnDisplaySettings_Click(sender As Object, e As EventArgs) Handles btnDisplaySettings.Click
        Try
            ' Switches the ribbon to the view tab.
            c1Ribbon1.SelectedTab = rbViewTab
            'show Ribbon 
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub c1Ribbon1_Selecting(sender As Object, e As TabControlCancelEventArgs)
        If e.TabPage Is appMenu Then
            ' Opens mnuPrimary at the ribbon's left edge, 5 pixels above intMinSizeOfc1Ribbon1.
            ' Cancelling keeps the current tab selected.
            mnuPrimary.Show(c1Ribbon1, New Point(0, intMinSizeOfc1Ribbon1 - 5))
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Input is untyped, so Split is late-bound. Only the second field is returned: "a`b`c" gives
    ''' "b", and a string with no backtick gives Nothing.
    ''' </summary>
    Public Function GetValue(Input) As Object
        'return the value after the `

        Dim strArray() As String = Input.split("`")
        If strArray.GetUpperBound(0) < 1 Then
            Return Nothing
        Else
            Return strArray(1)
        End If

    End Function

End Class
