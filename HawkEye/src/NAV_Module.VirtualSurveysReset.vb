' Rebuilds the navigation view's virtual surveys. The work curve's latest survey becomes the
' tie-in, motor yield and related steering parameters can be re-fitted, and then each recorded
' history point deeper than the tie-in is projected into VirtualCurve, which is recalculated and
' plotted. ResetVirtualSurveys works on shared state in QuickSurveyCalculator (DictofSurveys,
' VirtualSurveys, HistoryVirtSurveys, ArrSurvey and the LastVS_ values) and on GeneralModule
' flags. Those flags let it run once per tie-in and keep it from starting again while a run is in
' progress. SaveSurveyChangedToServer writes a manually added survey to the SurvInfo and Surveys
' tables, logs the change and, for the work curve, shoots a new projection.
' IsNAVDatapointsUpToDate checks one depth bucket of NavDataPoints on the server against the
' current hole depth.
Imports System.Data.SqlClient
Imports System.Reflection
Imports CustomDialogs
Imports System.Linq
Imports Surveys
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json

Partial Module NAV_Module
    ''' <summary>
    ''' Set True once ResetVirtualSurveys gets past its entry checks, and reset to False in that
    ''' routine's outer Finally, so other code can tell that a rebuild is under way.
    ''' </summary>
    Public BuildingVirtualSurveys As Boolean

    ''' <summary>
    ''' SearchMY allows the motor-yield re-fit, which runs only when the history also holds more
    ''' than five points shallower than the previous tie-in. The routine returns nothing; its
    ''' results are the rebuilt calculator collections, VirtualCurve and the shared flags.
    ''' </summary>
    Public Sub ResetVirtualSurveys(SearchMY As Boolean)
        ' The Par0_ values start at zero and go into GetSurveyAnalysis_FastMode. Afterwards they
        ' drive the yield clamp and the HasNewMY_WR_BR_FromNAV call, so they stay zero unless that
        ' call fills them.
        Dim Par0_MY As Double
        Dim Par0_TF As Double
        Dim Par0_BitBias As Double
        Dim Par0_BiasDir As Double
        Dim Par0_PertSlide As Double

        ' Only the NAV viewer mode rebuilds virtual surveys; every other mode returns before any
        ' state is touched.
        If Not GeneralModule.intViewer = TypeUsage.NAV Then Exit Sub

        Try
            ' HadTieInForVirtualSurveys is set at the end of a completed run, so later calls
            ' return here until other code clears it. Whatever ReadOPCData says, nothing continues
            ' until DoneToLoadVirtualPts is True.
            If GeneralModule.HadTieInForVirtualSurveys Then Exit Sub
            If Not GeneralModule.ReadOPCData Then
                If Not GeneralModule.DoneToLoadVirtualPts Then Exit Sub
            Else
                If Not GeneralModule.DoneToLoadVirtualPts Then Exit Sub
            End If

            ' ProcessingTieInNAV is set just below and cleared in the outer Finally, which keeps
            ' two rebuilds from running at once.
            If GeneralModule.ProcessingTieInNAV Then Exit Sub

            BuildingVirtualSurveys = True

            GeneralModule.ProcessingTieInNAV = True

            Dim GoodToModelVirtualSurveys As Boolean = False

            ' Only the dictionary and the virtual list are emptied, so the tie-in becomes their
            ' first entry. HistoryVirtSurveys keeps the recorded points that are projected later.
            QuickSurveyCalculator.DictofSurveys.Clear()

            QuickSurveyCalculator.VirtualSurveys.Clear()

            If QuickSurveyCalculator.HistoryVirtSurveys.Count > 0 Then
                Dim iCount As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count
                Dim DeBut As Double = QuickSurveyCalculator.HistoryVirtSurveys(iCount - 1).MD
                Dim DeSon As Double = QuickSurveyCalculator.HistoryVirtSurveys(0).MD
            End If

            ' qs is the tie-in station: a copy of the work curve's last survey, marked TieOn.
            Dim qs As New clsQuickSurvey

            ' The rebuild needs a work curve with at least one survey. Without one, nothing is
            ' rebuilt, yet HadTieInForVirtualSurveys is still set at the end.
            If GeneralModule.CurXSurveys.IsContain(CStr(GeneralModule.indexWorkCurve)) Then
                If GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count > 0 Then
                    Dim BHANO As String
                    Dim SurvType As String

                    ' Each value of the last survey goes to three places: the simulator's tie-in,
                    ' qs, and the LastVS_ fields that hold the latest virtual station.
                    With GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count - 1)
                        Drill_Simulator.TieInSurvey.MD = .MD
                        qs.MD = .MD
                        QuickSurveyCalculator.LastVS_MD = .MD

                        Drill_Simulator.TieInSurvey.INC = .Inc
                        qs.INC = .Inc
                        QuickSurveyCalculator.LastVS_Inc = .Inc

                        Drill_Simulator.TieInSurvey.AZM = .Azm
                        qs.AZM = .Azm
                        QuickSurveyCalculator.LastVS_Azm = .Azm

                        Drill_Simulator.TieInSurvey.TVD = .TVD
                        qs.TVD = .TVD
                        QuickSurveyCalculator.LastVS_TVD = .TVD

                        Drill_Simulator.TieInSurvey.NS = .NS
                        qs.NS = .NS
                        QuickSurveyCalculator.LastVS_NS = .NS

                        Drill_Simulator.TieInSurvey.EW = .EW
                        qs.EW = .EW
                        QuickSurveyCalculator.LastVS_EW = .EW

                        Drill_Simulator.TieInSurvey.DLS = .DLS
                        qs.DLS = .DLS
                        QuickSurveyCalculator.LastVS_Dls = .DLS

                        ' BHA number and survey type label the first VirtualCurve row. BHANO is
                        ' later converted with CInt, so a non-numeric value throws into the outer
                        ' Catch.
                        BHANO = .BHAno
                        SurvType = .Type

                    End With

                    ' The plan's critical points are loaded and the NAV calculator is initialised
                    ' before the tie-in is recorded.
                    QuickSurveyCalculator.GetCriticalPtsFromPlan()
                    QuickSurveyCalculator.InitSurvey_NAV()
                    qs.SurveyMode = clsQuickSurvey.Survgenmode.TieOn
                    QuickSurveyCalculator.VirtualSurveys.Add(qs)
                    ' The key is MD rounded to two decimals. The dictionary was cleared above, so
                    ' this Add cannot hit an existing key.
                    QuickSurveyCalculator.DictofSurveys.Add(Math.Round(qs.MD, 2), qs)

                    If QuickSurveyCalculator.ArrSurvey.GetUpperBound(1) < 0 Then

                    End If

                    ' ArrSurvey holds one column per tie-in, with rows for a 1-based sequence
                    ' number, MD, Inc and Azm. An indArrSurvey of -1 means the array is empty, so
                    ' the first tie-in goes to column 0 with number 1.
                    If QuickSurveyCalculator.indArrSurvey = -1 Then
                        QuickSurveyCalculator.indArrSurvey += 1
                        QuickSurveyCalculator.ArrSurvey(0, QuickSurveyCalculator.indArrSurvey) = QuickSurveyCalculator.indArrSurvey + 1
                        QuickSurveyCalculator.ArrSurvey(1, QuickSurveyCalculator.indArrSurvey) = qs.MD
                        QuickSurveyCalculator.ArrSurvey(2, QuickSurveyCalculator.indArrSurvey) = qs.INC
                        QuickSurveyCalculator.ArrSurvey(3, QuickSurveyCalculator.indArrSurvey) = qs.AZM

                    Else
                        ' A column is appended only when the tie-in is deeper than the last stored
                        ' one, so repeating a reset at the same depth adds none. For example, a
                        ' last column at MD 1500 and a tie-in at 1530 make a new column.
                        If CDbl(QuickSurveyCalculator.ArrSurvey(1, QuickSurveyCalculator.indArrSurvey)) < qs.MD Then
                            QuickSurveyCalculator.indArrSurvey += 1
                            QuickSurveyCalculator.ArrSurvey(0, QuickSurveyCalculator.indArrSurvey) = QuickSurveyCalculator.indArrSurvey + 1
                            QuickSurveyCalculator.ArrSurvey(1, QuickSurveyCalculator.indArrSurvey) = qs.MD
                            QuickSurveyCalculator.ArrSurvey(2, QuickSurveyCalculator.indArrSurvey) = qs.INC
                            QuickSurveyCalculator.ArrSurvey(3, QuickSurveyCalculator.indArrSurvey) = qs.AZM

                        End If
                    End If

                    Dim NeedSearchMotorYield As Boolean = False

                    ' The yield search needs at least three tie-in columns and more than one
                    ' history point. It counts history points shallower than the previous tie-in's
                    ' MD, and the sixth such point sets NeedSearchMotorYield. For example, a
                    ' previous tie-in at 1500 with history every 10 from 1400 sets the flag at
                    ' 1450. The sixth non-numeric MD ends the loop.
                    If QuickSurveyCalculator.indArrSurvey >= 2 Then
                        If QuickSurveyCalculator.HistoryVirtSurveys.Count > 1 Then
                            Dim HasDepthValue As Integer = 0
                            Dim NoDepthValue As Integer = 0
                            For i As Integer = 0 To QuickSurveyCalculator.HistoryVirtSurveys.Count - 1
                                If IsNumeric(QuickSurveyCalculator.HistoryVirtSurveys(i).MD) Then
                                    If QuickSurveyCalculator.HistoryVirtSurveys(i).MD < QuickSurveyCalculator.ArrSurvey(1, QuickSurveyCalculator.indArrSurvey - 1) Then
                                        NoDepthValue = NoDepthValue + 1

                                    End If

                                    If NoDepthValue > 5 Then
                                        NeedSearchMotorYield = True
                                    End If

                                Else
                                    HasDepthValue = HasDepthValue + 1
                                    If HasDepthValue > 5 Then
                                        Exit For
                                    End If
                                End If
                            Next

                        End If
                    End If 'QuickSurveyCalculator.indArrSurvey

                    ' With no history, the tie-in is stored as the first history point and only
                    ' the yield is fetched. GoodToModelVirtualSurveys stays False, so no
                    ' projection is done this time.
                    If QuickSurveyCalculator.HistoryVirtSurveys.Count = 0 Then
                        qs.SurveyMode = clsQuickSurvey.Survgenmode.TieOn
                        QuickSurveyCalculator.HistoryVirtSurveys.Add(qs)

                        CheckAndGetMotorYield()
                    Else
                        GoodToModelVirtualSurveys = True

                        Dim FirstMD As Double
                        Dim FirstInc As Double
                        Dim FirstAzm As Double
                        Dim FirstTVD As Double
                        Dim Firstns As Double
                        Dim Firstew As Double
                        Dim FirstDLS As Double

                        ' First is the second-to-last work-curve survey. Math.Max clamps the index
                        ' to 0 when there is only one survey, which makes First and Second the
                        ' same station. Second is the last survey, the same one as the tie-in.
                        With GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey(Math.Max(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count - 2, 0))
                            FirstMD = .MD
                            FirstInc = .Inc
                            FirstAzm = .Azm
                            FirstTVD = .TVD
                            Firstns = .NS
                            Firstew = .EW
                            FirstDLS = .DLS

                        End With

                        Dim SecondMD As Double
                        Dim SecondInc As Double
                        Dim SecondAzm As Double
                        Dim SecondTVD As Double
                        Dim Secondns As Double
                        Dim Secondew As Double
                        Dim SecondDLS As Double
                        With GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count - 1)
                            SecondMD = .MD
                            SecondInc = .Inc
                            SecondAzm = .Azm
                            SecondTVD = .TVD
                            Secondns = .NS
                            Secondew = .EW
                            SecondDLS = .DLS

                        End With

                        Dim CurCurveFirstMD As Double = QuickSurveyCalculator.HistoryVirtSurveys(QuickSurveyCalculator.HistoryVirtSurveys.Count - 1).MD

                        ' With SearchMY False the fitted parameters are left alone. With SearchMY
                        ' True, the full fit runs when NeedSearchMotorYield is set; otherwise only
                        ' CheckAndGetMotorYield runs.
                        If SearchMY = False Then
                        Else
                            If NeedSearchMotorYield = True Then

                                Dim MyDepth As Double

                                CheckAndGetMotorYield()

                                ' CInt uses banker's rounding, so a yield of 10 gives 10/4 = 2.5,
                                ' which becomes 2. Negative yields are floored to 0.
                                MyDepth = CInt(GeneralModule.curNAVMotorYield / 4)
                                If MyDepth < 0 Then
                                    MyDepth = 0
                                End If

                                ' These start at -9999.95, or -1 for the integer, as not-set
                                ' values before they are passed to both analysis calls.
                                Dim coalesceCrntMotor As Double = -9999.95
                                Dim coalescePrevMotor As Double = -9999.95
                                Dim coalesceCrntTf As Double = -9999.95
                                Dim coalescePrevTf As Double = -9999.95
                                Dim coalcesetTfBias As Double = -9999.95
                                Dim coalesceSeedPressure As Double = -9999.95
                                Dim coaleseMyUsed As Integer = -1
                                Dim coalesceFlowrate As Double = -9999.95
                                Dim coalesceAverageLoad As Double = -9999.95
                                Dim coalesceWOBSens As Double = -9999.95
                                Dim coalesceBurst As Double = -9999.95
                                Dim coalesceBiasDirStar As Double = -9999.95

                                Dim CountVirtualHistorySize As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count
                                Dim futureDepth As Double = QuickSurveyCalculator.HistoryVirtSurveys(CountVirtualHistorySize - 1).MD
                                Dim minDepth As Double = QuickSurveyCalculator.HistoryVirtSurveys(0).MD
                                Dim surveyLIst As New List(Of clsQuickSurvey)
                                ' The fast-mode fit between the last two surveys is tried only
                                ' when saved analysis exists for FirstMD to SecondMD. If the fast
                                ' fit returns False, the analysis data is rebuilt from the server
                                ' with default start and end times.
                                If QuickSurveyCalculator.GetSavedDataFromNAVSurveysAnalysis(FirstMD, SecondMD, surveyLIst, coalesceCrntMotor, coalescePrevMotor,
                                                                                             coalescePrevTf, coalcesetTfBias, coalesceCrntTf,
                                                                                             coalesceSeedPressure, coaleseMyUsed,
                                                                                             coalesceFlowrate, coalesceAverageLoad, coalesceWOBSens,
                                                                                             coalesceBurst, coalesceBiasDirStar) Then
                                    If QuickSurveyCalculator.GetSurveyAnalysis_FastMode(FirstMD, FirstInc, FirstAzm, SecondMD, SecondInc, SecondAzm, QuickSurveyCalculator.HistoryVirtSurveys,
                                                                                        Par0_MY, Par0_TF, Par0_BitBias, Par0_BiasDir, Par0_PertSlide, 0, 1, "", False,
                                                                                        FirstTVD, Firstns, Firstew, SecondTVD, Secondns, Secondew,
                                                                                        True, coalescePrevTf, coalcesetTfBias, coalesceCrntTf, coalesceCrntMotor, coalescePrevMotor,
                                                                                        coalesceSeedPressure, coaleseMyUsed, coalesceFlowrate, coalesceAverageLoad, coalesceWOBSens,
                                                                                        coalesceBurst, coalesceBiasDirStar) Then
                                    Else

                                        Dim FirstNAVTime As DateTime = DefaultDate
                                        Dim LastNAVTime As DateTime = DefaultDate
                                        BuildSurveysAnalysisData(FirstMD, SecondMD, "GetDataAnalysisFromServer", False, FirstNAVTime, LastNAVTime)

                                    End If
                                End If

                                ' If the fitted slide proportion is below PertSlideToTotal, the
                                ' fitted yield is dropped and both curNAVMotorYield and Par0_MY go
                                ' back to PreviousGoodMY. Otherwise the fitted yield is only
                                ' capped at MaxMotorYield. If no fit ran, Par0_PertSlide is still
                                ' 0, so any positive threshold takes the fallback path.
                                If Par0_PertSlide < GeneralModule.PertSlideToTotal Then
                                    GeneralModule.curNAVMotorYield = GeneralModule.PreviousGoodMY
                                    Par0_MY = GeneralModule.curNAVMotorYield
                                Else
                                    If Par0_MY > GeneralModule.MaxMotorYield Then
                                        Par0_MY = GeneralModule.MaxMotorYield
                                    End If

                                End If

                                ' Passes the chosen yield, bit bias, bias direction and current
                                ' toolface bias to the 3D form.
                                frm3D.HasNewMY_WR_BR_FromNAV(Par0_MY, Par0_BitBias, Par0_BiasDir, GeneralModule.curNAVTFBias)

                            Else
                                CheckAndGetMotorYield()

                            End If

                        End If

                    End If

                    ' The well data grid is emptied when it is showing the ant curve type.
                    If GeneralModule.indexCurveTypeInDataGrid = CurveType.ant Then
                        LT_Viewer.frm3D.GridWellData.DataRows.Clear()

                    End If

                    ' VirtualCurve is restarted with the tie-in as its only row; projected points
                    ' are appended to it in the loop below.
                    VirtualCurve.XSurvey.Clear()
                    VirtualCurve.AddRow(qs.MD, qs.INC, qs.AZM, CInt(BHANO), SurvType)

                    With GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count - 1)
                        ' The virtual curve takes its start position from the last survey's
                        ' Easting, Northing, TVD and local coordinates, plus the work curve's
                        ' reference frame and datums. It is drawn in orange.
                        InitiliazeXCurve(VirtualCurve, .Easting, .Northing, CurXSurveys(indexWorkCurve).ReferenceEasting(), CurXSurveys(indexWorkCurve).ReferenceNorthing(), CurXSurveys(indexWorkCurve).NORTHREFERENCE, .TVD, -Color.Orange.ToArgb(),
                     CurXSurveys(indexWorkCurve).Rkb, CurXSurveys(indexWorkCurve).RKBTVD, .MD, .Inc, .Azm, .NS, .EW, .TVD, CurXSurveys(indexWorkCurve).RefTVDtosubsea, "Virtual Curve", CurXSurveys(indexWorkCurve).Subsea)
                    End With

                    ' Projection runs only when history already existed on entry, which is the
                    ' case that set GoodToModelVirtualSurveys.
                    If GoodToModelVirtualSurveys = True Then

                        Try

                            ' Each step length below is measured from LastVS_MD, which starts here
                            ' at the tie-in MD.
                            QuickSurveyCalculator.LastVS_MD = qs.MD

                            Dim LastHistoryIndex As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count - 1
                            Dim CountVirtualHistorySize As Integer = QuickSurveyCalculator.HistoryVirtSurveys.Count
                            Dim futureDepth As Double = QuickSurveyCalculator.HistoryVirtSurveys(CountVirtualHistorySize - 1).MD
                            Dim minDepth As Double = QuickSurveyCalculator.HistoryVirtSurveys(0).MD
                            ' History is walked in stored order. The loop stops at the first point
                            ' deeper than MaxDepthOfVC, and points at or above the tie-in MD are
                            ' skipped.
                            For i As Integer = 0 To LastHistoryIndex
                                Dim curHistMD As Double = QuickSurveyCalculator.HistoryVirtSurveys(i).MD

                                If curHistMD > GeneralModule.MaxDepthOfVC Then
                                    Exit For
                                Else
                                    If curHistMD > qs.MD Then
                                        ' For example, LastVS_MD 1530 and a history point at 1560
                                        ' give a step of 30.
                                        Dim tfstep As Double = curHistMD - QuickSurveyCalculator.LastVS_MD

                                        ' A yield of zero or less is replaced by the motor yield
                                        ' configured in the DD envelope.
                                        If curNAVMotorYield <= 0 Then curNAVMotorYield = frmmodDD.DDEnvelope.DDMotor.Motor_Yield

                                        Dim myield As Double = curNAVMotorYield
                                        Dim tf As Double = QuickSurveyCalculator.HistoryVirtSurveys(i).TFO

                                        Dim flowrate As Double
                                        Dim ropAvg As Double
                                        Dim wobAvg As Double
                                        Dim rpmAvg As Double
                                        Dim diffPress As Double
                                        Dim torq As Double
                                        Dim hkLoad As Double
                                        Dim pressure As Double
                                        Dim tfOrient As Boolean = True
                                        Dim surveyuse As Boolean = True
                                        Dim surveyTime As DateTime
                                        With QuickSurveyCalculator.HistoryVirtSurveys(i)
                                            flowrate = .FlowRate
                                            ropAvg = .ROP
                                            wobAvg = .WOB
                                            rpmAvg = .RPM
                                            diffPress = .DiffPress
                                            torq = .Torque
                                            hkLoad = .Hookload
                                            pressure = .Pressure
                                            tfOrient = CBool(.TFDir)
                                            surveyuse = .UseThis
                                            surveyTime = .TimeStamp
                                        End With

                                        Dim modeType As Integer = 0

                                        ' The inclination of the last work-curve survey, or
                                        ' -9999.95 when that curve is unavailable, is passed to
                                        ' SearchDrillMode.
                                        Dim prevInc As Double = -9999.95
                                        If Not GeneralModule.indexWorkCurve = -1 AndAlso GeneralModule.CurXSurveys.IsContain(GeneralModule.indexWorkCurve) AndAlso GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count > 0 Then
                                            prevInc = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count - 1).Inc
                                        End If

                                        'find mode
                                        If QuickSurveyCalculator.HistoryVirtSurveys(i).SurveyMode = clsQuickSurvey.Survgenmode.Notset Then
                                            ' A point without a stored mode has it inferred by
                                            ' SearchDrillMode from its RPM, torque and ROP against
                                            ' the running VC_ averages. A stored Slide maps to 1,
                                            ' and any other stored mode leaves 0 (rotate).
                                            QuickSurveyCalculator.SearchDrillMode(QuickSurveyCalculator.HistoryVirtSurveys, modeType, i, curHistMD, rpmAvg, torq, ropAvg, GeneralModule.VC_AverageRPM, GeneralModule.VC_AverageTorque, GeneralModule.VC_AverageROP, GeneralModule.VC_intLastMode,
                                                                                 GeneralModule.VC_PreAvgRotRPM, GeneralModule.VC_PreAvgRotTorque, GeneralModule.VC_PreAvgRotROP,
                                                                              GeneralModule.VC_PreAvgSlideRPM, GeneralModule.VC_PreAvgSlideTorque, GeneralModule.VC_PreAvgSlideROP, prevInc,
                                                                              GeneralModule.VC_DeltaHLConnection, GeneralModule.VC_DeltaHLRotToSlide)
                                        Else
                                            If QuickSurveyCalculator.HistoryVirtSurveys(i).SurveyMode = clsQuickSurvey.Survgenmode.Slide Then
                                                modeType = 1
                                            ElseIf QuickSurveyCalculator.HistoryVirtSurveys(i).SurveyMode = clsQuickSurvey.Survgenmode.Rotate Then
                                                modeType = 0
                                            End If
                                        End If

                                        Dim cumPert As Double = -9999.95
                                        Dim cumDogLeg As Double = -9999.95
                                        Dim cumTFO As Double = -9999.95
                                        Dim numberOfPert As Integer = 0
                                        Dim comment As String = ""
                                        ' Without RSS, the point's own toolface and the motor
                                        ' yield are projected as Rotate or Slide. With RSS, the
                                        ' toolface comes from the text box (0 if it is not
                                        ' numeric), the yield from curRS_Yield, and the mode
                                        ' argument is 5.
                                        If GeneralModule.IsRSS = False Then

                                            QuickSurveyCalculator.QuijaProjectionForRandom_NAV(tfstep, 1, tf,
                                                 CSng(myield), 1, IIf(modeType = 0, clsQuickSurvey.Survgenmode.Rotate, clsQuickSurvey.Survgenmode.Slide),
                                                 True, cumPert, cumDogLeg, cumTFO, numberOfPert, comment, tfOrient, surveyuse, surveyTime)

                                        Else
                                            If IsNumeric(frm3D.txtRS_TF_VC.Text) Then
                                                tf = CType(frm3D.txtRS_TF_VC.Text, Double)
                                            Else
                                                tf = 0.0
                                            End If

                                            modeType = 0
                                            myield = curRS_Yield
                                            QuickSurveyCalculator.QuijaProjectionForRandom_NAV(tfstep, 1, tf,
                                                  CSng(myield), 1, 5, True, cumPert, cumDogLeg, cumTFO, numberOfPert, comment, tfOrient,
                                                  surveyuse, surveyTime)

                                        End If

                                        ' The flag is cleared before the row is added, so each
                                        ' time it is set adds at most one row. Steps of 0.005 or
                                        ' less add nothing. A non-numeric VirtBHA is stored as 0
                                        ' so that CInt succeeds.
                                        If GeneralModule.NeedAddVirtPt Then

                                            GeneralModule.NeedAddVirtPt = False

                                            If Not IsNumeric(GeneralModule.VirtBHA) Then
                                                GeneralModule.VirtBHA = 0
                                            End If

                                            If tfstep > 0.005 Then
                                                ' The row comment is comma-separated: four empty
                                                ' fields, then flow rate, ROP and WOB, an empty
                                                ' field, then RPM, differential pressure and torque.
                                                Dim comt As String = ",,,," & flowrate & "," & ropAvg & "," & wobAvg & ","
                                                comt &= "," & rpmAvg & "," & diffPress & "," & torq

                                                VirtualCurve.AddRow(GeneralModule.VirtMD, GeneralModule.VirtInc, GeneralModule.VirtAzm, CInt(GeneralModule.VirtBHA), GeneralModule.VirtToolType, "", comt)
                                            Else
                                                Dim comt As String = ""

                                            End If

                                        End If

                                    End If
                                End If
                            Next

                            ' Positions are calculated and the curve plotted only when at least
                            ' one projected row was added after the tie-in row.
                            Dim NumMDsToBeProcessed As Integer = GeneralModule.VirtualCurve.XSurvey.Count
                            If NumMDsToBeProcessed >= 2 Then
                                GeneralModule.Xsurveycalculation(0, GeneralModule.VirtualCurve, NumMDsToBeProcessed - 1)

                                GeneralModule.VirtualCurve.plotflag = True
                                CreateTestPaths("waterfall_color.bmp", 0, 0, 0, True, 3, GeneralModule.VirtualCurve, 0)
                            End If

                            Dim crntQS As clsQuickSurvey = QuickSurveyCalculator.VirtualSurveys(QuickSurveyCalculator.VirtualSurveys.Count - 1)
                            Dim cuMD As Double = crntQS.MD
                            Dim qsComment As String = ""

                        Catch ex As Exception
                            ' An error here leaves the routine without setting
                            ' HadTieInForVirtualSurveys, so the next call tries the rebuild again.
                            ' The outer Finally still clears the processing flags.
                            LogException(ex)
                            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Readd data points to VirtualSurveys")
                            Exit Sub
                        Finally
                            ' LoadedVirtualCurve is reset whether projection succeeded or failed.
                            GeneralModule.LoadedVirtualCurve = False
                        End Try
                    End If

                End If
            End If

            ' Marks the tie-in as done, which makes the guard at the top skip later calls.
            HadTieInForVirtualSurveys = True

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ResetVirtualSurveys")
        Finally
            ' Both flags are cleared on every path out of the outer Try, including after errors.
            GeneralModule.ProcessingTieInNAV = False
            BuildingVirtualSurveys = False
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when JustAddedSurvey is set and NAV_WellIDHasChange holds a well index. Both are
    ''' reset in Finally, so each added survey is handled once, even if saving fails.
    ''' </summary>
    Public Sub SaveSurveyChangedToServer()
        Try
            If GeneralModule.JustAddedSurvey Then
                If Not GeneralModule.NAV_WellIDHasChange = -1 Then
                    ' The curve is flagged as modified before per-curve settings are saved.
                    CurXSurveys(CStr(GeneralModule.NAV_WellIDHasChange)).IsModified = True

                    frm3D.SaveSettingForEachCurve()

                    ' Both tables are saved through one connection, which is disposed when the
                    ' Using block ends.
                    Using SQLConn As New SqlConnection(GeneralModule.RTConnect)
                        LT_Viewer.SaveDataTableToTablesTrack(SQLConn, "SurvInfo")
                        LT_Viewer.SaveDataTableToTablesTrack(SQLConn, "Surveys")
                    End Using


                    ' One change record is logged per saved table, with the current time and the
                    ' well's curve name.
                    RT_LogChange("SurvInfo", Now(), GeneralModule.NAV_WellIDHasChange, CurXSurveys(CStr(GeneralModule.NAV_WellIDHasChange)).Curvename, 1, "Manually added new survey")
                    RT_LogChange("Surveys", Now(), GeneralModule.NAV_WellIDHasChange, CurXSurveys(CStr(GeneralModule.NAV_WellIDHasChange)).Curvename, 1, "Manually added new survey")

                    ' For the work curve only, a new projection is shot from the second-to-last
                    ' virtual-curve MD when that curve has at least two rows, and from the current
                    ' hole depth otherwise. A motor-yield tab row is then added.
                    If GeneralModule.NAV_WellIDHasChange = GeneralModule.indexWorkCurve Then
                        If Not VirtualCurve Is Nothing AndAlso VirtualCurve.XSurvey.Count > 1 Then
                            clsLimits.CheckAndShootNewProj_NAV(True, VirtualCurve.XSurvey(VirtualCurve.XSurvey.Count - 2).MD, True, False)
                        Else
                            clsLimits.CheckAndShootNewProj_NAV(True, GeneralModule.curNavHoleDepth, True, False)
                        End If

                        LT_Viewer.frm3D.CheckAndAddNewRowToMotorYieldTabPage()

                    End If

                End If
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SaveSurveyChangedToServer")
        Finally
            NAV_WellIDHasChange = -1
            JustAddedSurvey = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the server row for InputDepth's bucket is close enough to current.
    ''' curMaxDepth receives the row's Dbl1 value, but only when that value is not null.
    ''' </summary>
    Public Function IsNAVDatapointsUpToDate(ObjID As String, InputDepth As Double, DepthInterval As Integer, GapLimit As Double,
                                            ByRef curMaxDepth As Double) As Boolean
        Dim ConnectionString As String = ""
        Dim SqlQueryString As String = ""
        Dim bGetSqlTimeInfo As Boolean = False
        Dim sqlStartTime As DateTime = Now

        Try

            ' CLng rounds the depth before the integer division. For example, 1234.6 with an
            ' interval of 100 gives 1235 \ 100 = 12, so the bucket is 1200 to 1299.99. An interval
            ' of 0 throws, and the Catch then returns False.
            Dim StartDepth As Double = CLng(InputDepth) \ DepthInterval * DepthInterval
            Dim EndDepth As Double = StartDepth + DepthInterval - 0.01
            ' The query matches the exact bucket bounds, which are sent as strings. A null job or
            ' object ID is sent as an empty string.
            SqlQueryString = "SELECT Dbl1, EndDepth FROM NavDataPoints WHERE ID = @ID AND objID = @objID AND StartDepth = @StartDepth AND EndDepth = @EndDepth "

            Using RTconnection As New SqlClient.SqlConnection(RTConnect)
                RTconnection.Open()
                Using command As New SqlClient.SqlCommand(SqlQueryString, RTconnection)
                    command.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    command.Parameters.AddWithValue("@objID", If(ObjID, ""))
                    command.Parameters.AddWithValue("@StartDepth", CStr(StartDepth))
                    command.Parameters.AddWithValue("@EndDepth", CStr(EndDepth))
                    Dim adr As SqlDataReader = command.ExecuteReader()
                    ' Only the first matching row is read. No row, or a null Dbl1, means not up to
                    ' date.
                    If adr.HasRows Then
                        adr.Read()
                        Dim curEndDepth As Double = adr("EndDepth")
                        If Not IsDBNull(adr("dbl1")) Then
                            Dim serverCumPert As Double = adr("dbl1")

                            curMaxDepth = serverCumPert
                            ' When the bucket ends beyond the hole depth, the bit is inside it, so
                            ' the gap to Dbl1 must be under GapLimit. For example, hole 1250, Dbl1
                            ' 1240 and limit 20 give a gap of 10, which returns True. A bucket
                            ' that is fully drilled needs Dbl1 within 5 of its end; for example,
                            ' 1296 against 1299.99 passes.
                            If curEndDepth > curNavHoleDepth Then
                                Dim gap As Double = curNavHoleDepth - serverCumPert
                                If gap < GapLimit Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                If Math.Abs(curEndDepth - serverCumPert) < 5 Then
                                    Return True
                                Else
                                    Return False
                                End If

                            End If

                        Else
                            Return False
                        End If


                    Else
                        Return False

                    End If

                End Using


            End Using

        Catch ex As Exception
            ' Any failure, including connection errors, returns False, so the caller treats the
            ' bucket as not up to date.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckNAVDatapoints")
            Return False

        Finally
            If bGetSqlTimeInfo Then
                GetTimeSpan(sqlStartTime, "CheckNAVDatapoints")
            End If

        End Try

    End Function



End Module
