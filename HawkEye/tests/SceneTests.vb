Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.TreeView
Imports Surveys
Imports TrueVision3D

Public Class SceneTests
    Implements IDisposable
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>The program's start is not over for the next test, as before this one.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        blnForm3DLoading = True
    End Sub

    ''' <summary>
    ''' The project of these tests: a new file, on the main form with the 3-D scene and display settings as its Load leaves
    ''' them (its start then over). Two wells come from survey
    ''' lists on the clipboard through the 3-D view's menu (a right click on empty space): the first pasted over the work
    ''' curve (current in a new file), the second as a new curve in a new slot; then (curve DeletedCurve gone from the file, where
    ''' one is given) the file is opened again and its slots opened in the tree.
    ''' </summary>
    Private Shared Function OpenTwoWells(Optional ByVal DeletedCurve As Integer = 0) As TestProject
        Dim p As New TestProject
        ' The 3-D view at the size the shown window gives it (the form is not shown here).
        p.Form.Picture0.Dock = DockStyle.None : p.Form.Picture0.Size = New Drawing.Size(800, 600)
        p.Form.CreateSceneObjects()
        GetType(Form3D).GetMethod("InitChart2D", Flags).Invoke(p.Form, Nothing)
        Dim file As String = p.Open("Scene")
        p.Form.Form3DLoaded = True : blnForm3DLoading = False
        For Each w In {New With {.List = "0 0 0|1000 0 0|2000 20 45|3000 40 45", .Item = p.Form.mnuPasteList, .Answer = "Yes"},
                       New With {.List = "0 0 0|1500 0 0|2500 30 225|3500 50 225", .Item = p.Form.mnuAddNewCurveInNewSlot, .Answer = "OK"}}
            PasteFromTheViewMenu(p, w.List, w.Item, w.Answer)
        Next
        If DeletedCurve > 0 Then
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("DELETE FROM survinfo WHERE WELL_ID = @w", con)
                cmd.Parameters.AddWithValue("@w", DeletedCurve)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
        End If
        p.Answer = "OK"
        p.Form.OpenHawkEyeFile(file)
        For Each n As SmartItem In {p.Root, p.Root.Items(0), p.Root.Items(0).Items(0), p.Root.Items(0).Items(0).Items(0)}
            If n.Items.Count = 1 AndAlso Not TypeOf n.Items(0).Tag Is String Then UserExpands(n)
        Next
        For Each slot As SmartItem In p.Root.Items(0).Items(0).Items(0).Items.Cast(Of SmartItem).ToArray
            If slot.Items.Count = 1 AndAlso Not TypeOf slot.Items(0).Tag Is String Then UserExpands(slot)
            For Each c As SmartItem In slot.Items.Cast(Of SmartItem).Where(Function(n) CStr(n.Tag).StartsWith("CUR`") AndAlso CurXSurveys(CStr(n.Tag).Substring(4)).XSurvey.Count > 1)
                TreeNodeOf(c).Checked = True
            Next
        Next
        Return p
    End Function

    ''' <summary>A survey list ("MD Inc Azm|...") on the clipboard, pasted through Item of the 3-D view's menu (a right click on empty space), the question answered Answer.</summary>
    Private Shared Sub PasteFromTheViewMenu(ByVal p As TestProject, ByVal List As String, ByVal Item As ToolStripItem, ByVal Answer As String)
        Clipboard.SetText(List.Replace(" ", vbTab).Replace("|", vbCrLf))
        Mouse(p.Form, "Down", MouseButtons.Right, 5, 5)
        p.Answer = Answer
        Item.PerformClick()
    End Sub

    Private Shared Function TreeNodeOf(ByVal Item As SmartItem) As TreeNode
        Return CType(GetType(SmartItem).GetField("TN", Flags).GetValue(Item), TreeNode)
    End Function

    ''' <summary>A click on the node's plus sign.</summary>
    Private Shared Sub UserExpands(ByVal Item As SmartItem)
        TreeNodeOf(Item).Expand()
    End Sub

    ''' <summary>
    ''' The mouse over the 3-D view, as Windows Forms delivers it: the message that the input engine reads first, then the
    ''' control's event. Down and Up press and release Button at (X, Y), Move goes to (X, Y), Wheel turns Delta there.
    ''' </summary>
    Friend Shared Sub Mouse(ByVal f As Form3D, ByVal Kind As String, ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Delta As Integer = 0)
        Dim b As Integer = If(Button = MouseButtons.Left, 0, If(Button = MouseButtons.Right, 3, 6))
        If Kind <> "Move" Then Filter(f, &H200, 0, X, Y)
        Filter(f, If(Kind = "Down", &H201 + b, If(Kind = "Up", &H202 + b, If(Kind = "Wheel", &H20A, &H200))), Delta << 16, X, Y)
        Dim target As Control = If(Kind = "Wheel", CType(f, Control), f.Picture0)
        GetType(Control).GetMethod("OnMouse" & Kind, Flags).Invoke(target, {New MouseEventArgs(Button, 1, X, Y, Delta)})
    End Sub

    ''' <summary>A click as the user's, on a control of the form that is not shown here (PerformClick needs it shown).</summary>
    Private Shared Sub Click(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", Flags).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Sub Filter(ByVal f As Form3D, ByVal Msg As Integer, ByVal WParam As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim m As Message = Message.Create(f.Picture0.Handle, Msg, New IntPtr(WParam), New IntPtr((Y << 16) Or X))
        CType(InputEngine, IMessageFilter).PreFilterMessage(m)
    End Sub

    ''' <summary>Where the 3-D view shows a point of the scene, as the user sees it: the camera of the last frame drawn, its field of view and roll.</summary>
    Friend Shared Function ScreenOf(ByVal f As Form3D, ByVal W As DxVBLibA.D3DVECTOR) As Drawing.Point
        Dim cam As _TVCamera = Viewports(0).GetCamera, m As New TVMathLibrary
        Dim fov As Single = CSng(GetType(_TVCamera).GetField("fieldOfView", Flags).GetValue(cam)), roll As Single = CSng(GetType(_TVCamera).GetField("roll", Flags).GetValue(cam))
        Dim fw, r As DxVBLibA.D3DVECTOR, d As DxVBLibA.D3DVECTOR = m.VSubtract(W, cam.GetPosition)
        m.TVVec3Normalize(fw, m.VSubtract(cam.GetLookAt, cam.GetPosition))
        Dim up As DxVBLibA.D3DVECTOR = TVGlobalsForForm3D.Vector(CSng(-Math.Sin(roll * Math.PI / 180)), CSng(Math.Cos(roll * Math.PI / 180)), 0)
        m.TVVec3Normalize(r, Cross(up, fw))
        Dim u As DxVBLibA.D3DVECTOR = Cross(fw, r), t As Double = Math.Tan(fov * Math.PI / 360), z As Double = m.VDotProduct(d, fw)
        Dim size As Drawing.Size = f.Picture0.ClientSize
        Return New Drawing.Point(CInt((m.VDotProduct(d, r) / z / (t * size.Width / size.Height) + 1) * size.Width / 2), CInt((1 - m.VDotProduct(d, u) / z / t) * size.Height / 2))
    End Function

    Private Shared Function Cross(ByVal a As DxVBLibA.D3DVECTOR, ByVal b As DxVBLibA.D3DVECTOR) As DxVBLibA.D3DVECTOR
        Return TVGlobalsForForm3D.Vector(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x)
    End Function

    Private Shared Function Distance(ByVal a As DxVBLibA.D3DVECTOR, ByVal b As DxVBLibA.D3DVECTOR) As Double
        Return Math.Sqrt((a.x - b.x) ^ 2 + (a.y - b.y) ^ 2 + (a.z - b.z) ^ 2)
    End Function

    ''' <summary>The MDs of a well's stations as the file holds them.</summary>
    Private Shared Function StationsInFile(ByVal WellID As Integer) As Double()
        Dim mds As New List(Of Double)
        Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("SELECT MD FROM SURVEYS WHERE Well_ID = @id ORDER BY MD", con)
            cmd.Parameters.AddWithValue("@id", WellID)
            con.Open()
            Using r = cmd.ExecuteReader
                While r.Read
                    mds.Add(CDbl(r(0)))
                End While
            End Using
        End Using
        Return mds.ToArray
    End Function

    ''' <summary>
    ''' The scene holds a tube for each course of both wells, where the course lies (a twentieth of the feet, TVD up, EW
    ''' towards -z). The wheel zooms out, and in when turned toward the user; a drag with the left button turns the view
    ''' round the look-at point; the view is kept in the file and comes back when it is opened again.
    ''' </summary>
    <Fact>
    Public Sub SceneOfTheWellsIsNavigatedAndTheViewKeptWithTheProject()
        Using p As TestProject = OpenTwoWells()
            Dim f As Form3D = p.Form
            For Each id As String In {"1", "3"}
                Dim c As XSurv = CurXSurveys(id), a As Survey = c.XSurvey(1), b As Survey = c.XSurvey(2), tube As TVMesh = StationMesh(1, c.IndexCurve)
                Assert.True(tube.IsMeshEnabled)
                Assert.Equal(0, Distance(tube.GetPosition, TVGlobalsForForm3D.Vector(CSng((a.NS + b.NS) / 40), CSng(-(a.TVD + b.TVD) / 40), CSng(-(a.EW + b.EW) / 40))), 3)
            Next
            f.RenderTV(0, True)
            Dim cam = Viewports(0).GetCamera, radius As Single = sngRadius
            Mouse(f, "Wheel", MouseButtons.None, 200, 200, 120)
            f.RenderTV(0, True)
            Assert.True(sngRadius > radius)
            radius = sngRadius
            Mouse(f, "Wheel", MouseButtons.None, 200, 200, -120)
            f.RenderTV(0, True)
            Assert.True(sngRadius < radius)
            Assert.Equal(sngRadius, Distance(cam.GetPosition, cam.GetLookAt), 2)
            Dim angle As Single = sngAngle, verAngle As Single = sngVerAngle, look As DxVBLibA.D3DVECTOR = cam.GetLookAt
            Mouse(f, "Down", MouseButtons.Left, 200, 200)
            Mouse(f, "Move", MouseButtons.Left, 260, 200)
            Mouse(f, "Up", MouseButtons.Left, 260, 200)
            Assert.True(sngAngle > angle)
            Assert.Equal(verAngle, sngVerAngle)
            Assert.Equal(0, Distance(look, cam.GetLookAt), 3)
            Assert.Equal(sngRadius, Distance(cam.GetPosition, cam.GetLookAt), 2)
            Dim kept() As Single = {sngRadius, sngAngle}
            p.Open("Other")
            sngRadius = 50 : sngAngle = 0
            f.OpenHawkEyeFile(Path.Combine(p.Folder, "Scene.HawkEye.mdf"))
            Assert.InRange(sngRadius, kept(0) - 0.001F, kept(0) + 0.001F)
            Assert.Equal(kept(1), sngAngle, 5)
        End Using
    End Sub

    ''' <summary>
    ''' A right click on empty space with nothing on the clipboard opens the view's own menu. A right click on a well in the
    ''' 3-D view opens that curve's menu: on the other well it turns the well off (its tubes
    ''' go), on the work curve "Cut From Here" (answered Yes) cuts it at the point clicked, on its second course, and the file
    ''' keeps the stations above that point and the point itself, at the MD the program found there.
    ''' </summary>
    <Fact>
    Public Sub RightClickOnAWellOpensItsMenu()
        Using p As TestProject = OpenTwoWells()
            Dim f As Form3D = p.Form
            ' The file opens on the well heads close up (the work curve's saved view): the user zooms out to see both wells.
            sngRadius = 500
            f.RenderTV(0, True)
            Clipboard.Clear()
            Mouse(f, "Down", MouseButtons.Right, 5, 5)
            Assert.Same(f.ContextMenu3DProperties, f.Picture0.ContextMenuStrip)
            Dim other As XSurv = CurXSurveys("3"), pt As Drawing.Point = ScreenOf(f, StationMesh(1, other.IndexCurve).GetPosition)
            Mouse(f, "Down", MouseButtons.Right, pt.X, pt.Y)
            Assert.Same(f.ContextMenuForWorkCurve, f.Picture0.ContextMenuStrip)
            Assert.Equal(3, CurContextCurve)
            Assert.Equal("Turn Off This Curve", f.mnu2Hide.Text)
            f.mnu2Hide.PerformClick()
            Assert.False(other.plotflag)
            Assert.False(StationMesh(1, other.IndexCurve).IsMeshEnabled)
            pt = ScreenOf(f, StationMesh(1, CurXSurveys("1").IndexCurve).GetPosition)
            Mouse(f, "Down", MouseButtons.Right, pt.X, pt.Y)
            Assert.Equal(1, CurContextCurve)
            Assert.False(f.mnu2Hide.Visible)
            Dim picked As Double = f.GetMDFromCollidedMesh()
            p.Answer = "Yes"
            f.mnu2CutFromHere.PerformClick()
            Dim mds() As Double = StationsInFile(1)
            Assert.Equal(3, mds.Length)
            Assert.Equal({0.0, 1000.0}, mds.Take(2))
            Assert.InRange(mds(2), 1000, 2000)
            Assert.Equal(picked, mds(2), 3)
        End Using
    End Sub

    ''' <summary>
    ''' Job 26: two casings of the work curve (13 3/8 in from the surface to 2000 ft, saved in the file, and a layer below it
    ''' added with Home > Casing, Add Layer, OK) are drawn, a shoe and a top piece each, the deeper shoe deeper in the scene,
    ''' and the layer's label on the section stands on the curve at its top, also after the section is turned (Quick Plots'
    ''' VSP); Home > Show Casings hides and shows them; the labels go with the curve unticked in the tree and come back ticked.
    ''' </summary>
    <Fact>
    Public Sub CasingsOfTheFileAreShownAndHidden()
        Using p As TestProject = OpenTwoWells()
            Dim f As Form3D = p.Form
            Using con As New Data.SqlClient.SqlConnection(ConnectString)
                con.Open()
                Call New Data.SqlClient.SqlCommand("INSERT INTO tblWellPathCasing (Well_ID, Size, [Top Depth], [Set Depth], Depth_Flag) VALUES (1, '13 3/8', 0, 2000, 0)", con).ExecuteNonQuery()
            End Using
            f.OpenHawkEyeFile(Path.Combine(p.Folder, "Scene.HawkEye.mdf"))
            ImportTests.WithDialogs(p, Function(d)
                                           If TypeOf d IsNot Casing Then Return False
                                           CType(d, Casing).btnAddLayer.PerformClick() : CType(d, Casing).btnOK.PerformClick()
                                           Return True
                                       End Function, Sub() RTJobFixture.Click(f.rbCasing))
            Dim k As Integer = Enumerable.Range(1, curXCasings.Count).Single(Function(i) curXCasings(i).Well_ID = 1)
            Dim pieces() As TVMesh = {f.CasingMesh(0, k), f.CasingMesh(2, k), f.CasingMesh(4, k), f.CasingMesh(6, k)}
            Assert.DoesNotContain(Nothing, pieces)
            Assert.True(pieces(2).GetPosition.y < pieces(0).GetPosition.y)
            f.TChartVSP.Dock = DockStyle.None : f.TChartVSP.Size = New Drawing.Size(600, 500)
            Dim layer As Steema.TeeChart.Tools.Annotation = f.VSPCasingAnno(6, k), well As Steema.TeeChart.Styles.FastLine = f.FastLinesVSP(CurXSurveys("1").IndexCurve)
            Assert.EndsWith(" @ 2000.00", layer.Text)
            Dim onTheCurve = Sub()
                                 Using bm As New Drawing.Bitmap(600, 500)
                                     f.TChartVSP.DrawToBitmap(bm, New Drawing.Rectangle(0, 0, bm.Width, bm.Height))   ' drawn, the section places its labels
                                 End Using
                                 Assert.Equal({well.CalcXPos(2), well.CalcYPos(2)}, {layer.Callout.XPosition, layer.Callout.YPosition})
                             End Sub
            onTheCurve()
            f.ProcessVSPAngleChanged(180)   ' as Quick Plots' VSP box turns it
            onTheCurve()
            ' Turned each way once, from the state the settings left (other tests may have saved it off).
            For i As Integer = 1 To 2
                f.rbShowCasings.Checked = Not f.rbShowCasings.Checked
                Assert.All(pieces, Sub(m) Assert.Equal(f.rbShowCasings.Checked, m.IsMeshEnabled))
            Next
            ' Opened hidden, the curve shows its casing labels once ticked in the tree.
            TreeNodeOf(CurXSurveys("1").CheckBoxCurve).Checked = False
            f.OpenHawkEyeFile(Path.Combine(p.Folder, "Scene.HawkEye.mdf"))
            TreeNodeOf(CurXSurveys("1").CheckBoxCurve).Checked = True
            layer = f.VSPCasingAnno(6, k) : well = f.FastLinesVSP(CurXSurveys("1").IndexCurve)
            onTheCurve()
            Assert.True(layer.Active)
            TreeNodeOf(CurXSurveys("1").CheckBoxCurve).Checked = False   ' unticked, the curve's casing labels go
            Assert.False(layer.Active)
        End Using
    End Sub

    ''' <summary>
    ''' Job 26: Casing's Create Casings From Lithology on the proposal (Switch Curve) makes a casing from the surface to where
    ''' the proposal crosses each formation typed into Lithology that gives a casing size (TVD 1000 and 2000 ft; a third with no top is left out), labelled at its top on the section;
    ''' in a file whose first curve was deleted, so that the proposal's ID is not its load position. A new slot's plan made the
    ''' proposal while it has no stations is refused by Casing with a message, and the program goes on.
    ''' </summary>
    <Fact>
    Public Sub CasingsFromTheLithologiesOfTheProposal()
        Using p As TestProject = OpenTwoWells(DeletedCurve:=1)
            Dim f As Form3D = p.Form
            RTJobFixture.Click(f.rbSwitchCurve)
            PasteFromTheViewMenu(p, "0 0 0|800 0 0|1600 40 270|2400 60 270", f.mnuPasteList, "Yes")
            ImportTests.WithDialogs(p, Function(d)          ' the formations typed into the Lithology editor's grid, then saved
                                           If TypeOf d IsNot Lithology Then Return False
                                           Dim g As DataGridView = d.Controls.OfType(Of DataGridView).Single
                                           For Each l In {({"F", "1000", "1500", "9.625"}), ({"F", "2000", "2500", "7"}), ({"G", Nothing, "2600", "5"})}
                                               Dim row As Integer = g.NewRowIndex
                                               For i As Integer = 0 To 3
                                                   If l(i) Is Nothing Then Continue For
                                                   g.CurrentCell = g.Rows(row).Cells({"Name", "Top", "Bottom", "CasingSize"}(i)) : g.BeginEdit(True) : g.EditingControl.Text = l(i)
                                               Next
                                           Next
                                           d.Controls.OfType(Of Button).Single.PerformClick()
                                           Return True
                                       End Function, Sub() RTJobFixture.Click(f.rbLithology))
            Dim asked As Boolean = False   ' its question (Yes) comes up over the editor, then OK
            ImportTests.WithDialogs(p, Function(d)
                                           If TypeOf d IsNot Casing Then Return False
                                           Dim c As Casing = CType(d, Casing)
                                           If Not asked Then
                                               asked = True : c.BeginInvoke(Sub() c.btnCreateCasingsFromLith.PerformClick())
                                           ElseIf p.Shown.Count > 0 AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(x) x.Modal AndAlso x.Visible AndAlso x IsNot c) Then
                                               c.btnOK.PerformClick()
                                           End If
                                           Return True
                                       End Function, Sub() RTJobFixture.Click(f.rbCasing))
            Dim casings() As DataRow = ImportTests.Rows("tblWellPathCasing").OrderBy(Function(r) CDbl(r("Set Depth"))).ToArray
            Assert.Equal({indexProposalCurve & "|9.625|0", indexProposalCurve & "|7|0"}, casings.Select(Function(r) r("Well_ID") & "|" & CStr(r("Size")) & "|" & CStr(r("Top Depth"))))
            Assert.InRange(CDbl(casings(0)("Set Depth")), 1000, 1010)
            Assert.InRange(CDbl(casings(1)("Set Depth")), 2300, 2320)   ' on the proposal (the other slot's well reaches TVD 2000 at MD 2006)
            Assert.Contains("CSG., 9.625 @ 0.00", f.TChartVSP.Chart.Tools.OfType(Of Steema.TeeChart.Tools.Annotation).Select(Function(a) a.Text))
            ' A new slot with only its plan, made the proposal while it has no stations: Casing refuses it with a message.
            TargetPlanTests.RightClick(p, p.Root.Items(0).Items(0).Items(0))
            ImportTests.WithDialogs(p, Function(d)
                                           If TypeOf d IsNot frmSlotEditor Then Return False
                                           CType(d, frmSlotEditor).chkAddWorkCurve.Checked = False : CType(d, frmSlotEditor).btnOK.PerformClick()
                                           Return True
                                       End Function, Sub() f.mnuAddNewSlot.PerformClick())
            TargetPlanTests.RightClick(p, CurXSurveys(CurXSurveys.Count).CheckBoxCurve)
            f.mnuProposalSet.PerformClick()
            Assert.Equal(0, CurXSurveys(CStr(indexCurrentCurve)).XSurvey.Count)
            p.Shown.Clear()
            Dim errors As New List(Of Exception)
            Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
            AddHandler Application.ThreadException, onError
            Try
                ImportTests.WithDialogs(p, Function(d) TypeOf d Is Casing AndAlso errors.Count = 0, Sub() RTJobFixture.Click(f.rbCasing))   ' the editor left to close itself
            Finally
                RemoveHandler Application.ThreadException, onError
            End Try
            Assert.Empty(errors)
            Assert.Equal({"No Survey"}, p.Shown)
        End Using
    End Sub

    ''' <summary>
    ''' Display options of the 3-D Screen tab change the scene and are kept in the settings: the walls and the compass off,
    ''' the rig off (its pointer at the rig floor instead), a narrower field of view (zoom), which draws a station deep in
    ''' the other well further from the middle of the view and is read back as the charts are set up, and a target, 2-D axis and info font picked from their lists.
    ''' </summary>
    <Fact>
    Public Sub DisplayOptionsChangeTheSceneAndAreKept()
        Dim kept = {"Chart2D|blnWallsVisible", "3DSpace|ShowDirectionalCompass", "3DSpace|blnShowRig", "Chart2D|ZoomFactor3D", "Chart2D|TargetFontName", "Chart2D|strAxisTitleFontName", "Chart2D|InfoFontName"}.Select(Function(k) New With {.Key = k.Split("|"c), .Value = GetSetting(strAppName, k.Split("|"c)(0), k.Split("|"c)(1), "")}).ToArray
        Try
            Using p As TestProject = OpenTwoWells()
                Dim f As Form3D = p.Form
                f.RenderTV(0, True)
                Dim deep As DxVBLibA.D3DVECTOR = StationMesh(2, CurXSurveys("3").IndexCurve).GetPosition, before As Drawing.Point = ScreenOf(f, deep)
                For Each box As CheckBox In {f.chkVisibleWalls, f.rbShowCompass, f.chkShowRig}
                    box.Checked = True : box.Checked = False
                Next
                f.trbZoomFactor.Value = 30
                GetType(TrackBar).GetMethod("OnScroll", Flags).Invoke(f.trbZoomFactor, {EventArgs.Empty})
                f.RenderTV(0, True)
                For Each wall As String In {"Floor", "NSWall", "SNwall", "EWWall", "WEwall"}
                    Assert.False(TVGlobalsForForm3D.GetMesh(wall).IsMeshEnabled, wall)
                Next
                Assert.False(Plane(10).IsMeshEnabled)
                Assert.False(f.RigMesh.IsMeshEnabled)
                Assert.True(f.RigPointer.IsMeshEnabled)
                Assert.Equal((CurProject.RefTVDToMSL + 10) * 0.05, f.RigPointer.GetPosition.y, 3)
                Dim after As Drawing.Point = ScreenOf(f, deep), middle As New Drawing.Point(f.Picture0.Width \ 2, f.Picture0.Height \ 2)
                Assert.True(Math.Abs(after.Y - middle.Y) > 1.8 * Math.Abs(before.Y - middle.Y))
                Assert.True({f.rbFontName, f.updFontSize, f.btn2DAxesColor}.All(Function(c) f.rbViewTab.Contains(c)))   ' the 2-D axis font, size and colour on the View page
                Dim boxes As ComboBox() = {f.btnTargetFont, f.rbFontName, f.btnInfoFont}, was As String() = {f.StrTargetFontName, f.strAxisTitleFontName, StrInfoFontName}
                Dim fonts As String() = boxes.Select(Function(b, i) b.Items.Cast(Of String).First(Function(n) n <> was(i))).ToArray
                For i As Integer = 0 To 2
                    boxes(i).SelectedIndex = boxes(i).Items.IndexOf(fonts(i))
                Next
                f.ZoomFactor3D = 50
                GetType(Form3D).GetMethod("InitChart2D", Flags).Invoke(f, Nothing)
                Assert.Equal(30, f.ZoomFactor3D)
                Assert.Equal({"False", "False", "False", "30"}.Concat(fonts), kept.Select(Function(k) GetSetting(strAppName, k.Key(0), k.Key(1), "")))
            End Using
        Finally
            For Each k In kept
                If k.Value <> "" Then SaveSetting(strAppName, k.Key(0), k.Key(1), k.Value) Else If GetSetting(strAppName, k.Key(0), k.Key(1)) <> "" Then DeleteSetting(strAppName, k.Key(0), k.Key(1))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The sights as the program's start draws them when their images are missing or not yet redrawn: the work and proposal
    ''' sight images saved, the compass picture of the project's north made. The ribbon's Work Sight box then hides the work
    ''' curve's sight, the look-at marker showing in its place, and the curve keeps its sight hidden in the file.
    ''' </summary>
    <Fact>
    Public Sub SightsAreDrawnAndTheWorkSightHiddenWithItsCurve()
        Using p As TestProject = OpenTwoWells()
            Dim f As Form3D = p.Form, dir As String = Path.Combine(GeneralModule.ApplicationPath, "SightImages")
            SaveSetting(strAppName, "Form3DSettings", "ReDrawSights", "False")
            For Each old As String In {"WorkSight.bmp", "ProposalSight.bmp"}
                File.Delete(Path.Combine(dir, old))
            Next
            f.CheckAndDrawSightImages()
            Assert.Equal("True", GetSetting(strAppName, "Form3DSettings", "ReDrawSights", ""))
            For Each drawn As String In {"WorkSight.bmp", "ProposalSight.bmp", "CompassSight" & If(CurProject.NorthRef <> 0, "TN", "GN") & ".bmp"}
                Assert.True(File.Exists(Path.Combine(dir, drawn)), drawn)
            Next
            f.rbWorkSight.Checked = True : f.rbWorkSight.Checked = False
            f.RenderTV(0, True)
            Assert.False(Plane(0).IsMeshEnabled)
            Assert.True(f.LookAtStation.IsMeshEnabled)
            Assert.Equal(0, Distance(Plane(0).GetPosition, f.LookAtStation.GetPosition), 3)
            p.Open("Other")
            f.OpenHawkEyeFile(Path.Combine(p.Folder, "Scene.HawkEye.mdf"))
            Assert.Equal(0, CurXSurveys("1").ShowSight)
            Assert.False(f.PlaneEnable(0))
        End Using
    End Sub

    ''' <summary>
    ''' The texture of a target: with its edit panel open (Adjust Target), a click on the texture opens the picker on the
    ''' Textures folder; softblue.bmp's thumbnail chosen and OK, the target's row and the panel take it.
    ''' </summary>
    <Fact>
    Public Sub TargetTakesATextureFromThePicker()
        Using p As TestProject = OpenTwoWells()
            Dim f As Form3D = p.Form
            IndTarget = 1
            f.mnuAdjustTarget.PerformClick()
            Assert.True(f.EDITTARGETGROUP.Contains(f.TextureLabel))                ' the texture on the edit panel, beside the colour
            ' The picker is answered here, not by the fixture, which would close it.
            CType(GetType(TestProject).GetProperty("Closer", Flags).GetValue(p), Timer).Stop()
            Dim user As New Timer With {.Interval = 100}
            AddHandler user.Tick, Sub()
                                      Dim t As Textures = Application.OpenForms.OfType(Of Textures).FirstOrDefault
                                      If t Is Nothing Then Exit Sub
                                      user.Stop()
                                      Dim thumb As PictureBox = Enumerable.Range(0, 16).Select(Function(i) t.Image1(CShort(i))).First(Function(x) CStr(x.Tag) = "softblue.bmp")
                                      Click(thumb)
                                      t.btnOK.PerformClick()
                                  End Sub
            user.Start()
            Click(f.TextureLabel)
            user.Dispose()
            Assert.Equal("softblue.bmp", f.XTARGETS(1).TargetInfo.Texture_Name)
            Assert.NotNull(f.TextureLabel.Image)
            Assert.True(CBool(f.EDITTARGETGROUP.Tag))
        End Using
    End Sub

    ''' <summary>
    ''' Reset Drillers' View, after the user turned and zoomed the view: the work curve current again, seen from its end in
    ''' the high-side view (a 40° field of view, 90° right of the well's azimuth and 5° above its inclination). Split View
    ''' puts the survey sheet beside the view, with the proximity panel in its tab.
    ''' </summary>
    <Fact>
    Public Sub DrillersViewIsResetAndTheViewSplit()
        Using p As TestProject = OpenTwoWells()
            Dim f As Form3D = p.Form
            f.RenderTV(0, True)
            sngAngle = 0.1 : sngRadius = 500
            Click(f.rbDrillersViewReset)
            f.RenderTV(0, True)
            Assert.True(f.blnHighSide)
            Assert.Equal(indexWorkCurve, indexCurrentCurve)
            Dim last As Survey = CurXSurveys(CStr(indexWorkCurve)).XSurvey(3)
            Assert.Equal(last.MD, f.curPoint.MD, 0)
            Assert.Equal((f.curPoint.Azm + 90) * Math.PI / 180, sngAngle, 3)
            Assert.Equal(-(f.curPoint.Inc - 5) * Math.PI / 180, sngVerAngle, 3)
            Assert.Equal(40.0F, CSng(GetType(_TVCamera).GetField("fieldOfView", Flags).GetValue(Viewports(0).GetCamera)))
            Click(f.rbSplitView)
            Assert.Equal(7, f.CaseView)
            Assert.Same(f.tabProximity, f.splitProximity.Parent)
        End Using
    End Sub

    ''' <summary>
    ''' Help, About and the update check go to the download site of the settings, empty or a plain HTTP server on this machine.
    ''' Empty: Quickstart (its download agreed to) and the hot-key map bring nothing, the flags are not downloaded, and Check
    ''' for Updates finds no connection (the hosts it pings set empty too). With the site here: each file comes from it into
    ''' the program's folder (the flags unpacked), Check for Updates pings this machine and ends, the program not being
    ''' deployed by ClickOnce, before it asks for a version, and About shows the program's name. Every request went to that
    ''' site's download folder.
    ''' </summary>
    <Fact>
    Public Sub HelpAndUpdatesUseTheDownloadSiteOfTheSettings()
        Dim keys() As String = {"Server", "Hosts", "QuickstartGuideLink"}
        Dim saved() As String = keys.Select(Function(k) GetSetting(strAppName, "Download", k, "")).ToArray, drive As String = DriveName
        ' The guide's file name as the program ships it (Mono's settings Save, as after a magnetics edit, empties it).
        Dim guide As String = Global.HawkEye.My.MySettings.Default.QuickStart
        Global.HawkEye.My.MySettings.Default.QuickStart = "QuickstartGuide.pdf"
        Dim root As String = Path.Combine(Path.GetTempPath, "HawkEyeHelp" & Guid.NewGuid.ToString("N")), site As String = Path.Combine(root, "site", "HawkEye_Download")
        Directory.CreateDirectory(Path.Combine(site, "Startup"))
        File.WriteAllText(Path.Combine(site, "QuickstartGuide.pdf"), "%PDF-1.4")
        File.WriteAllBytes(Path.Combine(site, "TestFile.dat"), New Byte(4095) {})
        Using bmp As New Drawing.Bitmap(8, 8)
            bmp.Save(Path.Combine(site, "Startup", "HotKeyMap.bmp"))
        End Using
        Using zip = IO.Compression.ZipFile.Open(Path.Combine(site, "Flags.zip"), IO.Compression.ZipArchiveMode.Create), w As New StreamWriter(zip.CreateEntry("Flags/Flag_of_the_United_States.svg").Open)
            w.Write("<svg/>")
        End Using
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim server As New Net.HttpListener, requests As New Concurrent.ConcurrentQueue(Of String)
        server.Prefixes.Add("http://127.0.0.1:" & port & "/") : server.Start()
        Dim serving As New Threading.Thread(Sub()
                                                Do While server.IsListening
                                                    Try
                                                        Dim c = server.GetContext, f As String = Path.Combine(root, "site", c.Request.Url.AbsolutePath.TrimStart("/"c))
                                                        requests.Enqueue(c.Request.Url.AbsolutePath)
                                                        If File.Exists(f) Then c.Response.OutputStream.Write(File.ReadAllBytes(f), 0, CInt(New FileInfo(f).Length)) Else c.Response.StatusCode = 404
                                                        c.Response.Close()
                                                    Catch ex As Net.HttpListenerException
                                                    End Try
                                                Loop
                                            End Sub) With {.IsBackground = True}
        serving.Start()
        Try
            Using p As New TestProject With {.Answer = "Yes"}
                Dim f As Form3D = p.Form, shown As Func(Of String, Boolean) = Function(s) File.Exists(Path.Combine(root, "HawkEye", s))
                DriveName = root & Path.DirectorySeparatorChar
                f.frmSplashScreen = New SplashScreen2
                SaveSetting(strAppName, "Download", "Server", "") : SaveSetting(strAppName, "Download", "Hosts", "")
                For Each b As Control In {f.Quickstart, f.ShowHotKeyMap, f.DownloadFlagsFolder, f.CheckforUpdates}
                    Click(b)
                Next
                Assert.False(shown("Quickstart/QuickstartGuide.pdf") OrElse shown("Images/Startup/HotKeyMap.bmp") OrElse Directory.Exists(Path.Combine(root, "HawkEye", "Flags")))
                Assert.Contains(p.Shown, Function(s) s.StartsWith("Check For Updates: No Internet connection"))
                Assert.Empty(requests)
                SaveSetting(strAppName, "Download", "Server", "http://127.0.0.1:" & port & "/") : SaveSetting(strAppName, "Download", "Hosts", "127.0.0.1")
                SaveSetting(strAppName, "Download", "QuickstartGuideLink", "http://127.0.0.1:" & port & "/HawkEye_Download/QuickstartGuide.pdf")
                Try
                    Click(f.Quickstart)
                Catch ex As TargetInvocationException When TypeOf ex.InnerException Is System.ComponentModel.Win32Exception
                    ' This machine has no program to show the guide and no browser for its link: the download is what is checked.
                End Try
                Click(f.ShowHotKeyMap)
                Click(f.DownloadFlagsFolder)
                Click(f.CheckforUpdates)
                Click(f.AboutHawkEye)
                Assert.True(shown("Quickstart/QuickstartGuide.pdf") AndAlso shown("Images/Startup/HotKeyMap.bmp") AndAlso shown("Flags/Flag_of_the_United_States.svg"))
                Assert.Equal(Today.ToString("yyyyMMdd"), GetSetting(strAppName, "Form3DSettings", "LastMaintenance", ""))
                Assert.Contains("About HawkEye", p.Shown)
                Assert.All(requests, Sub(r) Assert.StartsWith("/HawkEye_Download/", r))
                Assert.Equal({"/HawkEye_Download/Flags.zip", "/HawkEye_Download/QuickstartGuide.pdf", "/HawkEye_Download/Startup/HotKeyMap.bmp", "/HawkEye_Download/TestFile.dat"}, requests.Distinct.OrderBy(Function(r) r))
            End Using
        Finally
            DriveName = drive
            Global.HawkEye.My.MySettings.Default.QuickStart = guide
            server.Close()
            For i As Integer = 0 To keys.Length - 1
                SaveSetting(strAppName, "Download", keys(i), saved(i))
            Next
            Directory.Delete(root, True)
        End Try
    End Sub
End Class
