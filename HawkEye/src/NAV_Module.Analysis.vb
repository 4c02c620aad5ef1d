Imports System.Data.SqlClient
Imports System.IO

Partial Module NAV_Module
    ''' <summary>Shoots the active plan (TargetCurve) again from the tie point given, on the saved backbone's settings.</summary>
    Public Sub GetTargetCurve(ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal TVD As Double, ByVal NS As Double, ByVal EW As Double, ByVal UseBackboneTarget As Boolean)
        With frm3D.curBackbone
            clsLimits.ShootActivePlan(clsLimits.BackboneProj.TargetLineAlign, .DLS1, .DLS2, .PreHold, .Tangent, MD, Inc, Azm, TVD, NS, EW, .UpDown, .LeftRight, UseBackboneTarget, .MDonPlan)
        End With
    End Sub

    ''' <summary>True for a data point at or past the work curve's last survey: where the drilling reaches it.</summary>
    Public Function GetLastKathyDepth(ByVal Point As clsQuickSurvey) As Boolean
        With CurXSurveys(indexWorkCurve).XSurvey
            Return Point.MD >= .Item(.Count - 1).MD
        End With
    End Function
End Module

''' <summary>The survey analysis of the navigation and the simulator's drill curve, on the NAV tables and forms.</summary>
Partial Public Class QuickSurveyCalculator
    ''' <summary>
    ''' The analysis saved for the course MD1 to MD2 (NavSurveysAnalysis row of the work curve): its
    ''' data points in List and its averages; False when there is no row with data points.
    ''' </summary>
    Public Shared Function GetSavedDataFromNAVSurveysAnalysis(ByVal MD1 As Double, ByVal MD2 As Double, ByRef List As List(Of clsQuickSurvey),
                                                              ByRef SlideRPM As Double, ByRef SlideTorque As Double, ByRef SlideWOB As Double,
                                                              ByRef RotateRPM As Double, ByRef RotateTorque As Double, ByRef RotateWOB As Double, ByRef DataCount As Integer,
                                                              ByRef SlideROP As Double, ByRef RotateROP As Double, ByRef FlowRate As Double,
                                                              ByRef DeltaHLConnection As Double, ByRef DeltaHLRotToSlide As Double) As Boolean
        Dim connection As New SqlConnection(RTConnect)
        Try
            OpenSQL_Connection(connection)
            Using command As New SqlCommand("SELECT * FROM NavSurveysAnalysis WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey AND EndSurvey = @EndSurvey", connection)
                LT_Viewer.frm3D.AddNavSurveysAnalysisKeys(command, indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, MD1, MD2)
                Using r As SqlDataReader = command.ExecuteReader()
                    If Not r.Read() OrElse Convert.IsDBNull(r("FastSerializedData")) Then Return False
                    Dim v = Function(c As String) If(Convert.IsDBNull(r(c)), -9999.95, CDbl(r(c)))
                    Dim saved As List(Of clsQuickSurvey) = Nothing
                    If Not ReadFastSerializer(r("FastSerializedData"), saved, True) OrElse saved Is Nothing OrElse saved.Count = 0 Then Return False
                    List = saved : DataCount = saved.Count
                    SlideRPM = v("SlideRPM") : SlideTorque = v("SlideTorque") : SlideWOB = v("SlideWOB") : SlideROP = v("SlideROP")
                    RotateRPM = v("RotateRPM") : RotateTorque = v("RotateTorque") : RotateWOB = v("RotateWOB") : RotateROP = v("RotateROP")
                    FlowRate = If(v("SlideFlowRate") <> -9999.95, v("SlideFlowRate"), v("RotateFlowRate"))
                    DeltaHLConnection = v("DeltaHLConnection") : DeltaHLRotToSlide = v("DeltaHLRotToSlide")
                    Return True
                End Using
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetSavedDataFromNAVSurveysAnalysis")
            Return False
        Finally
            CloseSQL_Connection(connection)
        End Try
    End Function

    ''' <summary>
    ''' Analyses the course between the surveys at MD1 and MD2 from the drilling data points of List
    ''' in it, and saves it (SaveResult) to NavSurveysAnalysis; see Analyse. True when it was done.
    ''' </summary>
    Public Shared Function GetSurveyAnalysis(ByVal MD1 As Double, ByVal Inc1 As Double, ByVal Azm1 As Double, ByVal MD2 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double,
                                             ByVal List As List(Of clsQuickSurvey), ByRef MotorYield As Double, ByRef TargetTF As Double, ByRef RotateWR As Double,
                                             ByRef RotateBR As Double, ByRef SlideFraction As Double, ByVal PreviousMY As Double, ByVal Steps As Integer,
                                             ByVal DrillProfile As String, ByVal ShowResult As Boolean, ByVal TVD1 As Double, ByVal NS1 As Double, ByVal EW1 As Double,
                                             ByVal SaveResult As Boolean, ByVal DeltaHLConnection As Double, ByVal DeltaHLRotToSlide As Double) As Boolean
        Dim TVD2, NS2, EW2, dls As Double
        FastSurvey(Inc1, Inc2, Azm1, Azm2, NormalizeAzmSim(Azm2 - Azm1 + 180) - 180, MD2 - MD1, TVD1, EW1, NS1, TVD2, EW2, NS2, dls)
        Return Analyse(MD1, Inc1, Azm1, MD2, Inc2, Azm2, List, MotorYield, TargetTF, RotateWR, RotateBR, SlideFraction, PreviousMY, Steps, DrillProfile, ShowResult,
                       TVD1, NS1, EW1, TVD2, NS2, EW2, SaveResult, Nothing, 0, DeltaHLConnection, DeltaHLRotToSlide)
    End Function

    ''' <summary>
    ''' The analysis on data already at hand (the saved points and averages, or those since the last
    ''' survey): False when List holds fewer points in the course than DataCount, so the caller rebuilds.
    ''' </summary>
    Public Shared Function GetSurveyAnalysis_FastMode(ByVal MD1 As Double, ByVal Inc1 As Double, ByVal Azm1 As Double, ByVal MD2 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double,
                                                      ByVal List As List(Of clsQuickSurvey), ByRef MotorYield As Double, ByRef TargetTF As Double, ByRef RotateWR As Double,
                                                      ByRef RotateBR As Double, ByRef SlideFraction As Double, ByVal PreviousMY As Double, ByVal Steps As Integer,
                                                      ByVal DrillProfile As String, ByVal ShowResult As Boolean, ByVal TVD1 As Double, ByVal NS1 As Double, ByVal EW1 As Double,
                                                      ByVal TVD2 As Double, ByVal NS2 As Double, ByVal EW2 As Double, ByVal SaveResult As Boolean,
                                                      ByVal SlideRPM As Double, ByVal SlideTorque As Double, ByVal SlideWOB As Double,
                                                      ByVal RotateRPM As Double, ByVal RotateTorque As Double, ByVal RotateWOB As Double, ByVal DataCount As Integer,
                                                      ByVal SlideROP As Double, ByVal RotateROP As Double, ByVal FlowRate As Double,
                                                      ByVal DeltaHLConnection As Double, ByVal DeltaHLRotToSlide As Double) As Boolean
        Return Analyse(MD1, Inc1, Azm1, MD2, Inc2, Azm2, List, MotorYield, TargetTF, RotateWR, RotateBR, SlideFraction, PreviousMY, Steps, DrillProfile, ShowResult,
                       TVD1, NS1, EW1, TVD2, NS2, EW2, SaveResult, {SlideRPM, SlideTorque, SlideWOB, RotateRPM, RotateTorque, RotateWOB, SlideROP, RotateROP, FlowRate},
                       DataCount, DeltaHLConnection, DeltaHLRotToSlide)
    End Function

    ''' <summary>
    ''' The course MD1 to MD2 from the points of List in it: a point not yet marked slides when its
    ''' RPM is at most half the rotating one (Given: slide RPM, torque, WOB, rotate RPM, torque, WOB,
    ''' slide ROP, rotate ROP, flow rate, for modes without points). Rotating alone gives the rotate
    ''' build and walk rates; else the current ones are taken off and the rest of the dogleg over the
    ''' slid length is the motor yield; without a slide it is PreviousMY (none given: the one saved with
    ''' the course, else the current yield). The stations are then projected from MD1 (Steps parts a point)
    ''' and MinDistance is their miss of the station at MD2. Without SaveResult (no survey at MD2) the
    ''' current yield and rates stay; with it the points take the projected stations and the course
    ''' is saved with its slides and profile.
    ''' </summary>
    Private Shared Function Analyse(ByVal MD1 As Double, ByVal Inc1 As Double, ByVal Azm1 As Double, ByVal MD2 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double,
                                    ByVal List As List(Of clsQuickSurvey), ByRef MotorYield As Double, ByRef TargetTF As Double, ByRef RotateWR As Double,
                                    ByRef RotateBR As Double, ByRef SlideFraction As Double, ByVal PreviousMY As Double, ByVal Steps As Integer,
                                    ByVal DrillProfile As String, ByVal ShowResult As Boolean, ByVal TVD1 As Double, ByVal NS1 As Double, ByVal EW1 As Double,
                                    ByVal TVD2 As Double, ByVal NS2 As Double, ByVal EW2 As Double, ByVal SaveResult As Boolean, ByVal Given() As Double,
                                    ByVal DataCount As Integer, ByVal DeltaHLConnection As Double, ByVal DeltaHLRotToSlide As Double) As Boolean
        Try
            If List Is Nothing OrElse MD2 <= MD1 Then Return False
            Dim pts = List.Where(Function(p) p.MD > MD1 AndAlso p.MD <= MD2 + 0.01).OrderBy(Function(p) p.MD).ToList
            If pts.Count = 0 OrElse pts.Count < DataCount Then Return False
            If Given Is Nothing Then Given = Enumerable.Repeat(-9999.95, 9).ToArray
            Dim rotRPM As Double = If(Given(3) > 0, Given(3), pts.Max(Function(p) p.RPM))
            For Each p In pts.Where(Function(x) x.SurveyMode <> clsQuickSurvey.Survgenmode.Slide AndAlso x.SurveyMode <> clsQuickSurvey.Survgenmode.Rotate)
                p.SurveyMode = If(p.RPM <= 0.5 * rotRPM, clsQuickSurvey.Survgenmode.Slide, clsQuickSurvey.Survgenmode.Rotate)
            Next
            If PreviousMY <= 0 AndAlso SaveResult Then PreviousMY = StoredPreviousMY(MD1, MD2)
            If PreviousMY <= 0 Then PreviousMY = curNAVMotorYield
            Dim CL As Double = MD2 - MD1, slideLen, rotLen, sumSin, sumCos As Double, prevMD As Double = MD1
            Dim course As New Dictionary(Of clsQuickSurvey, Double), Slides As New List(Of RTSlideStation), run As New List(Of clsQuickSurvey), profile As String = ""
            For k As Integer = 0 To pts.Count
                Dim p As clsQuickSurvey = If(k < pts.Count, pts(k), Nothing)
                Dim isSlide As Boolean = p IsNot Nothing AndAlso p.SurveyMode = clsQuickSurvey.Survgenmode.Slide
                If run.Count > 0 AndAlso (p Is Nothing OrElse isSlide <> (run(0).SurveyMode = clsQuickSurvey.Survgenmode.Slide)) Then
                    ' a run of one mode ends: it goes on the profile, and a slide on the slide list
                    Dim runLen As Double = run.Sum(Function(x) course(x)), runSlide As Boolean = run(0).SurveyMode = clsQuickSurvey.Survgenmode.Slide
                    profile &= If(runSlide, "S", "R") & Format(runLen, "0.0") & " "
                    If runSlide Then
                        Slides.Add(New RTSlideStation With {.MD = run(0).MD - course(run(0)), .Length = runLen, .IsGTF = run(0).TFDir, .SlideTime = run(0).TimeStamp,
                                   .TF = NormalizeAzmSim(Math.Atan2(run.Sum(Function(x) Math.Sin(x.TFO * DTR)), run.Sum(Function(x) Math.Cos(x.TFO * DTR))) / DTR),
                                   .RPM = Mean(run, Function(x) x.RPM), .WOB = Mean(run, Function(x) x.WOB), .DiffPress = Mean(run, Function(x) x.DiffPress),
                                   .FlowRate = Mean(run, Function(x) x.FlowRate), .ROP = Mean(run, Function(x) x.ROP), .SPP = Mean(run, Function(x) x.Pressure),
                                   .Torque = Mean(run, Function(x) x.Torque), .Hookload = Mean(run, Function(x) x.Hookload)})
                    End If
                    run.Clear()
                End If
                If p Is Nothing Then Exit For
                course(p) = p.MD - prevMD
                If isSlide Then
                    slideLen += course(p) : sumSin += course(p) * Math.Sin(p.TFO * DTR) : sumCos += course(p) * Math.Cos(p.TFO * DTR)
                Else
                    rotLen += course(p)
                End If
                run.Add(p)
                prevMD = p.MD
            Next
            rotLen += MD2 - prevMD
            SlideFraction = slideLen / CL
            TargetTF = If(slideLen > 0, NormalizeAzmSim(Math.Atan2(sumSin, sumCos) / DTR), -9999.95)
            Dim dInc As Double = Inc2 - Inc1, dAzm As Double = NormalizeAzmSim(Azm2 - Azm1 + 180) - 180
            Dim tvd, ew, ns, dls, dl As Double
            FastSurvey(Inc1, Inc2, Azm1, Azm2, dAzm, CL, TVD1, EW1, NS1, tvd, ew, ns, dls)
            Dim SurveysTF As Double = CourseTF(Inc1, Azm1, Inc2, Azm2)
            MotorYield = PreviousMY : RotateBR = curNAVBR : RotateWR = curNAVWR
            If SaveResult Then
                If slideLen = 0 Then
                    RotateBR = dInc / CL * Whatunit() : RotateWR = dAzm / CL * Whatunit()
                Else
                    Dim incSlide As Double = dInc - RotateBR * rotLen / Whatunit(), azmSlide As Double = dAzm - RotateWR * rotLen / Whatunit()
                    FastSurvey(Inc1, Inc1 + incSlide, Azm1, Azm1 + azmSlide, azmSlide, slideLen, 0, 0, 0, tvd, ew, ns, MotorYield)
                End If
            End If
            ' the projected stations: a slide turns at the motor yield towards its toolface, rotating keeps the rates
            Dim n As Integer = Math.Max(1, Steps), inc As Double = Inc1, azm As Double = Azm1
            tvd = TVD1 : ns = NS1 : ew = EW1
            For Each p In pts
                Dim stepMD As Double = course(p) / n
                For j As Integer = 1 To n
                    Dim i2 As Double = inc + RotateBR * stepMD / Whatunit(), a2 As Double = azm + RotateWR * stepMD / Whatunit()
                    If p.SurveyMode = clsQuickSurvey.Survgenmode.Slide Then QuickQuija(p.TFO, MotorYield, stepMD, inc, azm, i2, a2, dl)
                    FastSurvey(inc, i2, azm, a2, NormalizeAzmSim(a2 - azm + 180) - 180, stepMD, tvd, ew, ns, tvd, ew, ns, dl)
                    inc = i2 : azm = NormalizeAzmSim(a2)
                Next
                If SaveResult Then
                    p.INC = inc : p.AZM = azm : p.TVD = tvd : p.NS = ns : p.EW = ew : p.DLS = dl
                    p.SurveyMD = MD1 : p.SurveyInc = Inc1 : p.SurveyAzm = Azm1 : p.SurveyTVD = TVD1 : p.SurveyDLS = dls : p.SurveyTF = SurveysTF
                    If p.SurveyMode = clsQuickSurvey.Survgenmode.Slide Then p.MotorYield = MotorYield
                End If
            Next
            Dim MinDistance As Double = Math.Sqrt((tvd - TVD2) ^ 2 + (ns - NS2) ^ 2 + (ew - EW2) ^ 2)
            If DrillProfile = "" Then DrillProfile = profile.Trim
            Dim sl = pts.Where(Function(p) p.SurveyMode = clsQuickSurvey.Survgenmode.Slide).ToList, rt = pts.Except(sl).ToList
            Dim TFBias As Double = If(slideLen > 0, NormalizeAzmSim(SurveysTF - TargetTF + 180) - 180, -9999.95)
            Dim TFEfficiency As Double = If(slideLen > 0, Math.Max(0, Math.Cos(TFBias * DTR)), -9999.95)
            If ShowResult Then MessageBox.Show("Course " & Format(MD1, "0.00") & " - " & Format(MD2, "0.00") & ": " & DrillProfile & vbNewLine & "Motor yield " & Format(MotorYield, "0.00") &
                                               ", slide " & Format(SlideFraction * 100, "0") & "%, TF " & Format(TargetTF, "0") & ", BR " & Format(RotateBR, "0.00") &
                                               ", WR " & Format(RotateWR, "0.00") & ", miss " & Format(MinDistance, "0.00"), "Survey analysis")
            If Not SaveResult Then Return True
            Return LT_Viewer.frm3D.SaveDataToNavSurveysAnalysis(MD1, MD2, SurveysTF, dls, pts, DrillProfile, slideLen, SlideFraction, MotorYield, MinDistance, RotateWR, RotateBR,
                        TFBias, TargetTF, TFEfficiency, PreviousMY, Mean(sl, Function(p) p.RPM, Given(0)), Mean(sl, Function(p) p.Torque, Given(1)), Mean(sl, Function(p) p.WOB, Given(2)),
                        Mean(sl, Function(p) p.FlowRate, Given(8)), Mean(sl, Function(p) p.DiffPress), Mean(rt, Function(p) p.RPM, Given(3)), Mean(rt, Function(p) p.Torque, Given(4)),
                        Mean(rt, Function(p) p.WOB, Given(5)), Mean(rt, Function(p) p.FlowRate, Given(8)), Mean(rt, Function(p) p.DiffPress), Inc1, Inc2, Azm1, Slides,
                        Mean(sl, Function(p) p.ROP, Given(6)), Mean(rt, Function(p) p.ROP, Given(7)), Azm2, DeltaHLConnection, DeltaHLRotToSlide, True, TVD1) > 0
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetSurveyAnalysis")
            Return False
        End Try
    End Function

    ''' <summary>The PreviousMY saved with the course MD1 to MD2 (its NavSurveysAnalysis row), 0 without one: a course analysed again keeps the yield it was drilled with.</summary>
    Private Shared Function StoredPreviousMY(ByVal MD1 As Double, ByVal MD2 As Double) As Double
        Try
            Using connection As New SqlConnection(RTConnect), command As New SqlCommand("SELECT PreviousMY FROM NavSurveysAnalysis WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey AND EndSurvey = @EndSurvey", connection)
                LT_Viewer.frm3D.AddNavSurveysAnalysisKeys(command, indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid, MD1, MD2)
                OpenSQL_Connection(connection)
                Dim v As Object = command.ExecuteScalar()
                Return If(v Is Nothing OrElse Convert.IsDBNull(v), 0, CDbl(v))
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Loads the drilling simulator's drill curve from FilePath: one station a line, "MD, Inc, Azm"
    ''' (the first the tie-in, optionally followed by its TVD, NS, EW). The positions, DLS and the
    ''' toolface of each course are worked out by minimum curvature into Drill_Simulator.InDrillCurve.
    ''' </summary>
    Public Shared Sub LoadSimulatorData(ByVal FilePath As String)
        Try
            If Not File.Exists(FilePath) Then Exit Sub
            Dim rows As New List(Of Double())
            For Each line As String In File.ReadAllLines(FilePath)
                Dim f() As String = line.Split(New Char() {","c, ";"c, vbTab(0), " "c}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length >= 3 AndAlso f.Take(3).All(Function(x) IsNumeric(x)) Then rows.Add(f.Where(Function(x) IsNumeric(x)).Select(Function(x) CDbl(x)).ToArray)
            Next
            If rows.Count = 0 Then Exit Sub
            Dim c(7, rows.Count - 1) As Double
            For i As Integer = 0 To rows.Count - 1
                c(0, i) = rows(i)(0) : c(1, i) = rows(i)(1) : c(2, i) = rows(i)(2)
                If i = 0 Then
                    If rows(0).Length >= 6 Then c(3, 0) = rows(0)(3) : c(4, 0) = rows(0)(4) : c(5, 0) = rows(0)(5)
                Else
                    FastSurvey(c(1, i - 1), c(1, i), c(2, i - 1), c(2, i), NormalizeAzmSim(c(2, i) - c(2, i - 1) + 180) - 180, c(0, i) - c(0, i - 1),
                               c(3, i - 1), c(5, i - 1), c(4, i - 1), c(3, i), c(5, i), c(4, i), c(6, i))
                    c(7, i) = CourseTF(c(1, i - 1), c(2, i - 1), c(1, i), c(2, i))
                End If
            Next
            Drill_Simulator.InDrillCurve = c
            Drill_Simulator.TieInSurvey = New Drill_Simulator.Station With {.MD = c(0, 0), .INC = c(1, 0), .AZM = c(2, 0), .TVD = c(3, 0), .NS = c(4, 0), .EW = c(5, 0)}
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
End Class
