Imports System.Windows.Forms

' The tests share the program's global state (the loaded curves, the main form), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    ''' <summary>
    ''' The start as MyApplication makes it, beside the tests, where the build makes the setup folders too: Form3D created and shown, so its Load runs through. The
    ''' messages that the start shows here (no LocalDB) are closed as a user would, and after two
    ''' minutes every other window too, so the test cannot hang.
    ''' </summary>
    <Fact>
    Public Sub MainWindowComesUp()
        GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        Dim f As New Form3D
        Dim deadline As Date = Now.AddMinutes(2)
        Dim closer As New Timer With {.Interval = 500}
        AddHandler closer.Tick, Sub()
                                    For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray
                                        If o IsNot f AndAlso (o.Modal OrElse Now > deadline) Then o.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            f.Show()
            Application.DoEvents()
            Assert.True(Now < deadline)
            Assert.Equal(TypeUsage.Field, CType(GeneralModule.intViewer, TypeUsage))
            Assert.Same(f, LT_Viewer.frm3D)
            For Each name As String In {"c1Ribbon1", "Picture0"}
                Assert.True(f.Controls.Find(name, True).Single.Visible, name)
            Next
            Assert.Single(f.Controls.Find("SmartTreeView1", True))
            ' The plan view on the right beside the 3-D view, as the start selects them.
            Assert.Same(f.tabTopView_Right, f.RightTab.SelectedTab)
            Assert.True(f.TChartTopView.Visible)
            ' The desktop planner's display, autosave, help and WinSurv3 controls: each on a ribbon tab that the planner keeps
            ' (or over the ribbon), shown there with its caption.
            For Each c As Control In {f.chkAutoSave, f.cmbAutoSaveMinutes, f.MinimizeButton, f.btnDisplaySettings, f.btnAdvancedDisplay, f.ErrorDisplayMode, f.CheckforUpdates, f.DownloadUSshapeFiles, f.DownloadFlagsFolder, f.ShowHotKeyMap,
                                      f.btnSendJobToServer, f.chkShowRig, f.trbZoomFactor, f.trbTranslucency, f.cmbDistance, f.radGradient, f.radSolid, f.btnBackColor, f.btnFloorColor, f.btnTargetFont, f.btnInfoFont, f.btn3DAxisFont, f.btnGraColor1, f.btnSolidColor}
                Dim page As Control = c
                Do Until page Is Nothing OrElse TypeOf page Is TabPage
                    page = page.Parent
                Loop
                If page IsNot Nothing Then
                    Assert.Contains(CType(page, TabPage), f.c1Ribbon1.TabPages.Cast(Of TabPage))
                    f.c1Ribbon1.SelectedTab = CType(page, TabPage)
                End If
                Assert.True(c.Visible, c.Name)
                If TypeOf c Is ButtonBase Then Assert.NotEqual("", c.Text)
            Next
            ' The minimize button folds the ribbon to its tabs, the views moving up under them, and opens it again at full height.
            f.c1Ribbon1.SelectedTab = f.rbEditTab
            f.MinimizeButton.PerformClick()
            Assert.Equal({f.intMinSizeOfc1Ribbon1, f.c1Ribbon1.Bottom}, {f.c1Ribbon1.Height, f.SplitContainer1.Top})
            f.MinimizeButton.PerformClick()
            Assert.Equal(f.intMaxSizeOfc1Ribbon1, f.c1Ribbon1.Height)
            RTJobFixture.AssertShownOnRibbon(f, f.btnSendJobToServer)
        Finally
            closer.Stop()
            f.Hide()
            f.Dispose()
        End Try
    End Sub
End Class
