Imports Surveys

''' <summary>HawkEye NAV's survey analysis (motor yield) and virtual curve, on a work curve from 30° to 40° inclination north over 1000-1100 ft.</summary>
Public Class NavTests
    Private Shared Function Dogleg(ByVal a As Survey, ByVal b As Survey) As Double
        Dim r As Double = Math.PI / 180
        Return Math.Acos(Math.Min(1, Math.Cos(a.Inc * r) * Math.Cos(b.Inc * r) + Math.Sin(a.Inc * r) * Math.Sin(b.Inc * r) * Math.Cos((b.Azm - a.Azm) * r))) / r
    End Function

    ''' <summary>
    ''' The course's time-log points, 50 ft slid high side then 50 ft rotated, give the motor yield 10° / 50 ft = 20°/100 ft;
    ''' at that yield the virtual curve tied to the last survey turns 6° over a 30 ft slide at toolface 90 and holds while rotating.
    ''' </summary>
    <Fact>
    Public Sub MotorYieldFromTheCourseDrivesTheVirtualCurve()
        GeneralModule.LENUNIT = True
        intViewer = TypeUsage.NAV
        Try
            Using f As New Form3D
                LT_Viewer.frm3D = f
                Dim c As New XSurv With {.Curvename = "Work"}
                c.AddRow(1000, 30, 0, 0, "") : c.AddRow(1100, 40, 0, 0, "")
                Xsurveycalculation(0, c, 1, False, False)
                CurXSurveys.Clear() : CurXSurveys.Add(c, "1") : indexWorkCurve = 1 : indexCurrentCurve = 1
                curNAVBR = 0 : curNAVWR = 0
                Dim pts = Enumerable.Range(1, 10).Select(Function(k) New clsQuickSurvey With {.MD = 1000 + 10 * k, .RPM = If(k <= 5, 0, 120)}).ToList
                Dim my, tf, wr, br, frac As Double
                QuickSurveyCalculator.GetSurveyAnalysis(1000, 30, 0, 1100, 40, 0, pts, my, tf, wr, br, frac, 0, 1, "", False, c.XSurvey(0).TVD, 0, 0, True, 0, 0)
                Assert.Equal(20, my, 6)
                Assert.Equal(0, tf, 6)
                Assert.Equal(0.5, frac, 9)
                Assert.Equal(40, pts.Last.INC, 6)

                curNAVMotorYield = my : DoneToLoadVirtualPts = True : HadTieInForVirtualSurveys = False
                QuickSurveyCalculator.HistoryVirtSurveys.Clear()
                ResetVirtualSurveys(False)
                Assert.True(f.LoadNewPointForVirtualSurveys(True, 1130, 90, 0, 0, 0, "2024-01-01T10:00:00", True))
                Assert.True(f.LoadNewPointForVirtualSurveys(True, 1160, 90, 120, 5, 50, "2024-01-01T10:30:00", True))
                HadTieInForVirtualSurveys = False
                ResetVirtualSurveys(False)
                Dim v As SurveyCollection = VirtualCurve.XSurvey
                Assert.Equal({1100.0, 1130, 1160}, v.Cast(Of Survey).Select(Function(s) s.MD))
                Assert.Equal(6, Dogleg(v(0), v(1)), 6)
                Assert.True(v(1).Azm > 0)
                Assert.Equal(0, Dogleg(v(1), v(2)), 6)
            End Using
        Finally
            intViewer = TypeUsage.Field
            CurXSurveys.Clear()
        End Try
    End Sub
End Class
