Imports System.IO
Imports System.Windows.Forms
Imports Surveys

''' <summary>The real-time viewer's WITSML store jobs, against the store's stand-in on 127.0.0.1.</summary>
Public Class WitsmlStoreTests

    ''' <summary>
    ''' Job 64: a job whose well the store lacks gets the well and its default wellbore after a Yes,
    ''' a trajectory is added under it, and deleting the other wells removes them with their
    ''' wellbores and trajectories, the job's well staying.
    ''' </summary>
    <Fact>
    Public Sub WellsWellboresAndTrajectoriesAreAddedAndDeleted()
        ' A GUID-named folder gives each run a store of its own, with no files left from other
        ' tests.
        Dim data As String = Path.Combine(Path.GetTempPath(), "witsml-" & Guid.NewGuid().ToString("N"))
        ' Random.Next's upper bound is exclusive, so the port falls in 20000 to 39999.
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim store = WitsmlStore.Store.Start(port, data)
        ' A Windows Forms timer ticks on the UI thread, and a modal message box pumps messages, so
        ' this fires while ProcessNoWellData's question is open and clicks its Yes (or OK),
        ' ampersands removed from the button text.
        Dim answer As New Timer With {.Interval = 50}
        AddHandler answer.Tick, Sub()
                                    For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToArray
                                        box.Controls.OfType(Of Button).First(Function(b) {"Yes", "OK"}.Contains(b.Text.Replace("&", ""))).PerformClick()
                                    Next
                                End Sub
        answer.Start()
        Try
            Using f As New Form3D
                LT_Viewer.frm3D = f
                f.frmURL = "http://127.0.0.1:" & port & "/witsml/wmls.asmx" : f.frmUsername = "dd" : f.frmPassword = "secret"
                ' GetServer comes only after frm3D, the URL and the credentials are set.
                LT_Viewer.GetServer()
                LT_Viewer.ConnectedToWITSML = True
                LT_Viewer.curJob.welluid = "W-64" : LT_Viewer.curJob.wellname = "Well 64"
                ' The store has no W-64 yet, so this is the path that asks before adding the well
                ' and its default wellbore.
                Assert.True(LT_Viewer.ProcessNoWellData())
                ' The default wellbore exists only because the previous call made it.
                Assert.True(LT_Viewer.AddTrajectoryToServer("W-64", "Well 64", LT_Viewer.DefaultWellboreUid, LT_Viewer.DefaultWellboreName, "T-1", "Actual"))
                ' W-OLD, with a wellbore and a trajectory of its own, is the well that DeleteWells
                ' must remove.
                Assert.True(LT_Viewer.AddWellToServer("W-OLD", "Old well"))
                Assert.True(LT_Viewer.AddWellboreToServer("W-OLD", "Old well", "B-OLD", "Old wellbore"))
                Assert.True(LT_Viewer.AddTrajectoryToServer("W-OLD", "Old well", "B-OLD", "Old wellbore", "T-OLD", "Plan"))
                Dim trajectories As WITSML_1_3_1_1.obj_trajectorys = LT_Viewer.GetDataFromServer("W-64", LT_Viewer.DefaultWellboreUid, "", "", "GetTrajectory_List")
                ' "Actual" passed as the item state comes back as an enum whose ToString is
                ' "actual".
                Assert.Equal({"T-1 Actual Well 64 actual"}, trajectories.trajectory.Select(Function(t) t.uid & " " & t.name & " " & t.nameWell & " " & t.commonData.itemState.ToString))

                ' The job's well is W-64, so W-64 is the only well expected to remain.
                LT_Viewer.DeleteWells()
                Dim wells As WITSML_1_3_1_1.obj_wells = LT_Viewer.GetDataFromServer("", "", "", "", "welllist")
                Assert.Equal({"W-64 Well 64"}, wells.well.Select(Function(w) w.uid & " " & w.name))
                ' A wellbore array of Nothing means no wellbore of W-OLD is left.
                Assert.Null(CType(LT_Viewer.GetDataFromServer("W-OLD", "", "", "", "GetWellbore_List"), WITSML_1_3_1_1.obj_wellbores).wellbore)
                Assert.Single(CType(LT_Viewer.GetDataFromServer("W-64", LT_Viewer.DefaultWellboreUid, "", "", "GetTrajectory_List"), WITSML_1_3_1_1.obj_trajectorys).trajectory)
            End Using
        Finally
            ' The answering timer is stopped, and the connected flag is cleared for later tests,
            ' before the store closes and its folder is deleted.
            answer.Dispose()
            LT_Viewer.ConnectedToWITSML = False
            store.Close()
            Directory.Delete(data, True)
        End Try
    End Sub

    ''' <summary>
    ''' Job 56 in the RT viewer: the work curve's trajectory in the store (a file of its data folder)
    ''' has grown by two stations, so the live update loop reads it back and the work curve takes them.
    ''' </summary>
    <Fact>
    Public Sub RtWorkCurveTakesTheStoreTrajectory()
        Dim data As String = Path.Combine(Path.GetTempPath(), "witsml-" & Guid.NewGuid().ToString("N"))
        ' Each tuple is MD, inclination and azimuth, and Select's index k gives the uids S0, S1
        ' and S2. The invariant culture keeps 2.5 from being written as 2,5.
        Dim stations = String.Concat({({0, 0, 0}), ({1000, 2.5, 45}), ({1095, 6, 50.5})}.Select(Function(v, k) String.Format(Globalization.CultureInfo.InvariantCulture,
            "<trajectoryStation uid=""S{3}""><md uom=""ft"">{0}</md><incl uom=""dega"">{1}</incl><azi uom=""dega"">{2}</azi></trajectoryStation>", v(0), v(1), v(2), k)))
        ' The trajectory file goes under trajectory/well/wellbore in the data folder before the
        ' store starts on it.
        Directory.CreateDirectory(Path.Combine(data, "trajectory", "W-56", "B-56"))
        File.WriteAllText(Path.Combine(data, "trajectory", "W-56", "B-56", "T-1.xml"), "<trajectory xmlns=""http://www.witsml.org/schemas/131"" uidWell=""W-56"" uidWellbore=""B-56"" uid=""T-1""><name>MWD</name>" & stations & "</trajectory>")
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim store = WitsmlStore.Store.Start(port, data)
        Try
            ' RTViewer mode is set back to Field in Finally.
            intViewer = TypeUsage.RTViewer
            Using f As New Form3D
                LT_Viewer.frm3D = f : LT_Viewer.FolderRTJob = data
                f.frmURL = "http://127.0.0.1:" & port & "/witsml/wmls.asmx" : f.frmUsername = "dd" : f.frmPassword = "secret"
                LT_Viewer.GetServer()
                LT_Viewer.ConnectedToWITSML = True
                LT_Viewer.curJob.welluid = "W-56" : LT_Viewer.curJob.wbuid = "B-56" : LT_Viewer.curJob.trajuid = "T-1"
                ' The work curve holds only the station at MD 0, while the store holds three.
                Dim c As New XSurv With {.SurveyID = "1", .Curvename = "Work", .WellboreUid = "B-56", .TrajUid = "T-1"}
                c.AddRow(0, 0, 0, 0, "")
                CurXSurveys.Clear() : CurXSurveys.Add(c, "1")
                ' Index 1 is the curve just added, the one read back as CurXSurveys(1).
                indexWorkCurve = 1
                ' Clearing the flag first makes the assert below prove that CheckTrajChanged set
                ' it.
                LT_Viewer.blnUpdateTrajectory = False
                LT_Viewer.CheckTrajChanged()
                Assert.True(LT_Viewer.blnUpdateTrajectory)
                f.UpdateTrajectory()
                ' Three stations in all: the store's S0 at MD 0 does not double the curve's own
                ' row at MD 0.
                Assert.Equal({0, 0, 0, 1000, 2.5, 45, 1095, 6, 50.5}, CurXSurveys(1).XSurvey.Cast(Of Survey).SelectMany(Function(s) {s.MD, s.Inc, s.Azm}))
            End Using
        Finally
            intViewer = TypeUsage.Field
            LT_Viewer.ConnectedToWITSML = False
            store.Close()
            Directory.Delete(data, True)
        End Try
    End Sub

End Class
