Imports System.IO
Imports Surveys

''' <summary>HawkEye NAV's real-time loop reading the work curve's stations from the SurCon QC server, here its stand-in on 127.0.0.1.</summary>
Public Class RealTimeTests
    <Fact>
    Public Sub NavWorkCurveTakesTheSurconStations()
        Dim data As String = Path.GetTempFileName()
        File.WriteAllText(data, "[{""wellboreId"":""WB-7"",""surveys"":[{""md"":0,""inc"":0,""azi"":0},{""md"":1000,""inc"":2.5,""azi"":45},{""md"":1095,""inc"":6,""azi"":50.5}]}]")
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim server = SurConServer.SurConServer.Start(port, data, "dd", "secret")
        Try
            intViewer = TypeUsage.NAV
            Using f As New Form3D
                LT_Viewer.frm3D = f
                NAVSurconWellbore = New NAV_SurconWellbore With {.Url = "http://127.0.0.1:" & port & "/wellbores", .UN = "dd", .PD = "secret", .wellboreId = "WB-7"}
                Dim c As New XSurv With {.SurveyID = "1", .Curvename = "Work", .WellboreUid = "WB-7", .TrajUid = "-1"}
                c.AddRow(0, 0, 0, 0, "")
                CurXSurveys.Clear() : CurXSurveys.Add(c, "1")
                indexWorkCurve = 1
                LT_Viewer.blnUpdateTrajectory = False
                LT_Viewer.CheckTrajChanged()
                Assert.True(LT_Viewer.blnUpdateTrajectory)
                f.UpdateTrajectory()
                Assert.Equal({0, 0, 0, 1000, 2.5, 45, 1095, 6, 50.5}, CurXSurveys(1).XSurvey.Cast(Of Survey).SelectMany(Function(s) {s.MD, s.Inc, s.Azm}))
                Assert.True(CurXSurveys(1).XSurvey(2).TVD > 1090)
            End Using
        Finally
            intViewer = TypeUsage.Field
            server.Close()
            File.Delete(data)
        End Try
    End Sub
End Class
