Option Explicit On

Partial Public Class QuickSurveyCalculator
    ''' <summary>
    ''' The drill mode at point Index of List (1 slide, 0 rotate) from the surface RPM, torque and ROP
    ''' of the points up to it and the current values: the averages come back, and the rotating or
    ''' sliding averages of the mode found; the hookload changes over the window and at a change of mode.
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
        Mode = If(AvgRPM <= 0.5 * Math.Max(PreAvgRotRPM, maxRPM), 1, 0)
        If Mode = 1 Then
            PreAvgSlideRPM = AvgRPM : PreAvgSlideTorque = AvgTorque : PreAvgSlideROP = AvgROP
        Else
            PreAvgRotRPM = AvgRPM : PreAvgRotTorque = AvgTorque : PreAvgRotROP = AvgROP
        End If
        If Mode <> LastMode AndAlso List IsNot Nothing AndAlso Index > 0 AndAlso Index < List.Count Then DeltaHLRotToSlide = List(Index).Hookload - List(Index - 1).Hookload
        LastMode = Mode
    End Sub
End Class
