Option Explicit On

Partial Public Class QuickSurveyCalculator
    ''' <summary>
    ''' The drill mode at point Index of List (1 slide, 0 rotate): sliding when the current RPM is at most
    ''' half the rotating one. The averages of the surface RPM, torque and ROP of the points up to it and
    ''' the current values come back, and the rotating or sliding averages of the mode found; the
    ''' hookload changes over the window and at a change of mode.
    ''' </summary>
    Public Shared Sub SearchDrillMode(ByVal List As List(Of clsQuickSurvey), ByRef Mode As Integer, ByVal Index As Integer, ByVal MD As Double,
                                      ByVal RPM As Double, ByVal Torque As Double, ByVal ROP As Double, ByRef AvgRPM As Double, ByRef AvgTorque As Double,
                                      ByRef AvgROP As Double, ByRef LastMode As Integer, ByRef PreAvgRotRPM As Double, ByRef PreAvgRotTorque As Double,
                                      ByRef PreAvgRotROP As Double, ByRef PreAvgSlideRPM As Double, ByRef PreAvgSlideTorque As Double,
                                      ByRef PreAvgSlideROP As Double, ByVal Inc As Double, ByRef DeltaHLConnection As Double, ByRef DeltaHLRotToSlide As Double)
        Dim n As Integer = 1, maxRPM As Double = RPM
        AvgRPM = RPM : AvgTorque = Torque : AvgROP = ROP
        Dim first As Integer = Math.Max(0, Index - 4)
        If List IsNot Nothing AndAlso Index >= 0 AndAlso Index < List.Count Then
            For i As Integer = first To Index
                If List(i).MD > MD Then Exit For
                AvgRPM += List(i).RPM : AvgTorque += List(i).Torque : AvgROP += List(i).ROP : n += 1
                maxRPM = Math.Max(maxRPM, List(i).RPM)
            Next
            DeltaHLConnection = List(Index).Hookload - List(first).Hookload
        End If
        AvgRPM /= n : AvgTorque /= n : AvgROP /= n
        Mode = If(RPM <= 0.5 * Math.Max(PreAvgRotRPM, maxRPM), 1, 0)
        If Mode = 1 Then
            PreAvgSlideRPM = AvgRPM : PreAvgSlideTorque = AvgTorque : PreAvgSlideROP = AvgROP
        Else
            PreAvgRotRPM = AvgRPM : PreAvgRotTorque = AvgTorque : PreAvgRotROP = AvgROP
        End If
        If Mode <> LastMode AndAlso List IsNot Nothing AndAlso Index > 0 AndAlso Index < List.Count Then DeltaHLRotToSlide = List(Index).Hookload - List(Index - 1).Hookload
        LastMode = Mode
    End Sub

    ''' <summary>The toolface (0..360) of the turn from (Inc1, Azm1) to (Inc2, Azm2): 0 builds, 90 turns right.</summary>
    Public Shared Function CourseTF(ByVal Inc1 As Double, ByVal Azm1 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double) As Double
        Dim i1 As Double = Inc1 * DTR, i2 As Double = Inc2 * DTR, dA As Double = (Azm2 - Azm1) * DTR
        Return NormalizeAzmSim(Math.Atan2(Math.Sin(i2) * Math.Sin(dA), Math.Sin(i2) * Math.Cos(i1) * Math.Cos(dA) - Math.Cos(i2) * Math.Sin(i1)) / DTR)
    End Function

    ''' <summary>The mean of the values present (above -999) of the points, else Given.</summary>
    Private Shared Function Mean(ByVal Points As IEnumerable(Of clsQuickSurvey), ByVal Value As Func(Of clsQuickSurvey, Double), Optional ByVal Given As Double = -9999.95) As Double
        Dim v = Points.Select(Value).Where(Function(x) x > -999).ToList
        Return If(v.Count > 0, v.Average, Given)
    End Function

    ''' <summary>
    ''' The averages of the drilling data logged since the last survey at MD (the history points
    ''' deeper than MD), sliding and rotating apart; False when there is none.
    ''' </summary>
    Public Shared Function GetAvgValuesForSurveysAnalysis(ByVal MD As Double, ByRef SlideRPM As Double, ByRef SlideTorque As Double, ByRef SlideWOB As Double,
                                                          ByRef RotateRPM As Double, ByRef RotateTorque As Double, ByRef RotateWOB As Double, ByRef DataCount As Integer,
                                                          ByRef SlideROP As Double, ByRef RotateROP As Double, ByRef FlowRate As Double,
                                                          ByRef DeltaHLConnection As Double, ByRef DeltaHLRotToSlide As Double) As Boolean
        Dim pts = HistoryVirtSurveys.Where(Function(p) p.MD > MD).ToList
        DataCount = pts.Count
        If DataCount = 0 Then Return False
        Dim sl = pts.Where(Function(p) p.SurveyMode = clsQuickSurvey.Survgenmode.Slide).ToList, rt = pts.Except(sl).ToList
        SlideRPM = Mean(sl, Function(p) p.RPM) : SlideTorque = Mean(sl, Function(p) p.Torque) : SlideWOB = Mean(sl, Function(p) p.WOB) : SlideROP = Mean(sl, Function(p) p.ROP)
        RotateRPM = Mean(rt, Function(p) p.RPM) : RotateTorque = Mean(rt, Function(p) p.Torque) : RotateWOB = Mean(rt, Function(p) p.WOB) : RotateROP = Mean(rt, Function(p) p.ROP)
        FlowRate = Mean(pts, Function(p) p.FlowRate)
        DeltaHLConnection = VC_DeltaHLConnection : DeltaHLRotToSlide = VC_DeltaHLRotToSlide
        Return True
    End Function
End Class
