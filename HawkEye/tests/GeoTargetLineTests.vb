Imports System.Reflection
Imports System.Windows.Forms

Public Class GeoTargetLineTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CurProject = Nothing : ConnectString = ""
        CurXSurveys.Clear() : curXProjections.Clear() : ClassProjection = New clsProjection
    End Sub

    Private Shared Sub Raise(ByVal Control As Control, ByVal Method As String)
        Control.GetType.GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' The geological target lines: Work Set on a well made from the list in a new slot, with no proposal, empties the From
    ''' Curve list; Work Set on one made under the plan's slot makes the plan the proposal again, listed as Proposal Set lists it.
    ''' The plan gets its stations pasted from its tree menu; the From Curve list offers it,
    ''' Start MD 2000 is typed, Create copies the plan as "GC-0 Original" and branches "GC-1 Target Line" from it at
    ''' 2000 with the plan's Inc and Azm there, its end cylinder the first target. Reopened, the file holds both and the list
    ''' offers them from the start, picking the target line picks its parent, the target line starting at the branch point
    ''' of the plan's slot, 400 ft north and 300 ft east of the project's origin, with its target plane and end cylinder
    ''' beside a target that names no curve, as a .svy or COMPASS import leaves it. The file's first curve was deleted and its
    ''' target renumbered (both changed while another file is open), so an ID is not a place among the loaded curves or targets.
    ''' Update, at dip 25, turns the target line on its branch point and moves its plane and end cylinder to its new end, making no other. Create draws the plane on the section
    ''' with the end cylinder, which spans the line's last step as its mesh is placed. Delete from the target line's tree
    ''' menu, the current proposal (after a line made from it and G Delete of the middle line, another made from that and the middle line deleted from the tree while a plan made from the list in its slot was the proposal, reopened), makes "GC-0 Original" the proposal, and G Delete of that last line (all lines of the plan) the plan; each stands in the tree in its colour.
    ''' </summary>
    <Fact>
    Public Sub TargetLineCreatedFromThePlanIsSavedToTheFile()
        Using p As New TestProject
            CurProject = Nothing
            p.Form.CreateSceneObjects()
            Dim file As String = p.Open("Alpha")
            p.Open("Beta")
            Using con As New Data.SqlClient.SqlConnection(strSQLLocalDB & file), cmd As New Data.SqlClient.SqlCommand("UPDATE Slots SET Easting = 300, Northing = 400; UPDATE tblProjects SET OriginEasting = 0, OriginNorthing = 0; UPDATE TARGETS SET Field10 = NULL, TARG_ID = TARG_ID + 10; DELETE FROM survinfo WHERE Well_ID = 1", con)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            p.Form.OpenHawkEyeFile(file)
            Dim f As Form3D = p.Form
            Assert.Equal({"- Select Curve -", "Plan"}, f.rbGFromCurve.Items.Cast(Of String).ToArray)
            Clipboard.SetText(String.Join(vbCr, "0" & vbTab & "0" & vbTab & "0", "1000" & vbTab & "0" & vbTab & "0", "2000" & vbTab & "20" & vbTab & "45", "3000" & vbTab & "40" & vbTab & "45"))
            For Each well As String In {"Alpha Actual", "Beta Actual"}
                TargetPlanTests.RightClick(p, CurXSurveys("2").CheckBoxCurve)
                ImportTests.WithDialogs(p, Function(d)
                                               If TypeOf d Is frmSlotEditor Then
                                                   Dim s As frmSlotEditor = CType(d, frmSlotEditor)
                                                   s.txtName.Text = "Beta" : s.txtEasting.Text = "200"
                                                   s.btnOK.PerformClick()
                                               ElseIf TypeOf d Is AddNewWellPath Then
                                                   Dim w As AddNewWellPath = CType(d, AddNewWellPath)
                                                   w.txtName.Text = well : w.radSurvey.Checked = True
                                                   If well = "Alpha Actual" Then w.cmbSlot.SelectedValue = CurXSurveys("2").SlotID
                                                   w.btnOK.PerformClick()
                                               Else
                                                   Return False
                                               End If
                                               Return True
                                           End Function, Sub() If well = "Beta Actual" Then f.mnuAddNewCurveInNewSlot.PerformClick() Else f.mnuCreateCurveFromList.PerformClick())
            Next
            TargetPlanTests.Expand(p, "SLO`" & CurXSurveys("2").SlotID)
            For Each well As String In {"Beta Actual", "Alpha Actual"}
                Dim curve As Surveys.XSurv = Enumerable.Range(1, CurXSurveys.Count).Select(Function(i) CurXSurveys(i)).Single(Function(c) c.Curvename = well)
                TargetPlanTests.Expand(p, "SLO`" & curve.SlotID)
                TargetPlanTests.RightClick(p, TargetPlanTests.Find(p.Root, "CUR`" & curve.Well_ID))
                f.mnuWorkSet.PerformClick()
                Assert.Equal(If(well = "Beta Actual", {}, {"- Select Curve -", "Plan"}), f.rbGFromCurve.Items.Cast(Of String).ToArray)
            Next
            GetType(Form3D).GetMethod("SmartTreeView1_ItemMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f,
                {f.SmartTreeView1, New Xceed.SmartUI.SmartItemMouseEventArgs(CurXSurveys("2").CheckBoxCurve, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))})
            p.Answer = "Yes"
            f.mnuPasteList.PerformClick()
            f.rbGFromCurve.SelectedIndex = 1
            Assert.True(f.rbGCreate.Enabled)
            f.rbGStartMD.Text = "2000"
            Raise(f.rbGStartMD, "OnLostFocus")
            Assert.Equal("20.00", f.rbGDip.Text)
            Raise(f.rbGCreate, "OnClick")
            f.RenderTV(0, True)   ' the next frame draws the end cylinder
            Dim pbhl As String = f.XTARGETS(CStr(f.XTARGETS.FirstIndex)).TargetInfo.NAME
            Assert.Equal("PBHL Target", pbhl)
            ' The end cylinder spans the target line's last step: its faces' centres on the section (VS, TVD) and the plan (EW, NS)
            ' stand at the line's last station and the one before.
            Dim line = CurXSurveys(indexProposalCurve).XSurvey, vsp As Double = f.updVSPAngle.Value * Math.PI / 180
            Dim mid = Function(c As Steema.TeeChart.TChart) c.Series.Cast(Of Steema.TeeChart.Styles.Series).Where(Function(l) l.Title = pbhl).SelectMany(
                          Function(l) {l.XValues, l.YValues}.Select(Function(v) (Enumerable.Range(0, v.Count).Max(Function(i) v(i)) + Enumerable.Range(0, v.Count).Min(Function(i) v(i))) / 2)).ToArray
            Dim section() As Double = mid(f.TChartVSP), plan() As Double = mid(f.TChartTopView)
            For k As Integer = 0 To 1
                Dim st = line(line.Count - 1 - k), expected() As Double = {st.NS * Math.Cos(vsp) + st.EW * Math.Sin(vsp), st.TVD, st.EW, st.NS}
                For j As Integer = 0 To 3
                    Assert.Equal(expected(j), If(j < 2, section, plan)(2 * k + j Mod 2), 1)
                Next
            Next
            Dim plane As XTarget = Enumerable.Range(1, f.XTARGETS.Count).Select(Function(i) f.XTARGETS(i)).Single(Function(x) CStr(x.TargetInfo("TARGETTYPE")) = "PLANE" AndAlso Val(x.TargetInfo("Field10") & "") = indexProposalCurve)
            Assert.Contains(f.TChartVSP.Series.Cast(Of Steema.TeeChart.Styles.Series), Function(s) s.Title = plane.TargetInfo.NAME AndAlso s.Count > 0)
            f.OpenHawkEyeFile(file)
            Assert.Equal({"- Select Curve -", "GC-1 Target Line", "GC-0 Original", "Plan"}, f.rbGFromCurve.Items.Cast(Of String).ToArray)
            f.rbGCurve.SelectedIndex = 0
            Assert.Equal("GC-0 Original", f.rbGFromCurve.Text)
            ' minimum curvature from vertical at 1000 ft to 20° toward 45° at 2000 ft
            Dim dl As Double = 20 * Math.PI / 180, across As Double = 500 * Math.Sin(dl) * Math.Cos(Math.PI / 4) * 2 / dl * Math.Tan(dl / 2)
            With CurXSurveys(CStr(f.arrGCurveID(0))).XSurvey(0)
                Assert.Equal({2000.0, 20, 45}, {Math.Round(.MD, 2), Math.Round(.Inc, 2), Math.Round(.Azm, 2)})
                Assert.Equal(400 + across, .NS, 1)
                Assert.Equal(300 + across, .EW, 1)
            End With
            Assert.Equal(2000.0, CurXSurveys(CStr(f.arrGCurveID(1))).XSurvey.Last.MD, 2)
            Assert.Contains(ImportTests.Rows("TARGETS"), Function(r) CStr(r("TARGETTYPE")) = "PLANE" AndAlso Val(r("Field10") & "") = f.arrGCurveID(0))
            Assert.Contains(ImportTests.Rows("TARGETS"), Function(r) CStr(r("NAME")) = "PBHL Target" AndAlso CStr(r("SHAPE")) = "CYLINDER")
            f.rbGDip.Text = "25"
            Raise(f.rbGUpdate, "OnClick")
            Assert.Single(ImportTests.Rows("TARGETS").Where(Function(r) CStr(r("TARGETTYPE")) = "PLANE" AndAlso Val(r("Field10") & "") = f.arrGCurveID(0)))
            ' It stays on the branch point of the plan's slot, off the project's origin, its plane and end cylinder at its end 1000 ft on at 25° toward 45°.
            Dim reach As Double = 1000 * Math.Sin(25 * Math.PI / 180) * Math.Cos(Math.PI / 4)
            With CurXSurveys(CStr(f.arrGCurveID(0))).XSurvey(0)
                Assert.Equal(25.0, .Inc, 2)
                Assert.Equal(400 + across, .NS, 0.1)
                Assert.Equal(300 + across, .EW, 0.1)
            End With
            For Each t In ImportTests.Rows("TARGETS").Where(Function(r) Val(r("Field10") & "") = f.arrGCurveID(0) OrElse CStr(r("NAME")) = "PBHL Target")
                Assert.Equal(400 + across + reach, CDbl(t("Northing")), 0.1)
                Assert.Equal(300 + across + reach, CDbl(t("Easting")), 0.1)
            Next
            ' A line made from the target line at 2500, then G Delete of the middle one: the new line branches from
            ' "GC-0 Original" now. A line made from that at 2750, then Delete TL of the middle one from the tree while a plan
            ' made from the list in the plan's slot is the proposal: the last line branches from "GC-0 Original" too, and so it
            ' is read back. Proposal Set back on the plan and on the last line lists the plan's lines in From Curve.
            For Each md As String In {"2500", "2750"}
                f.rbGFromCurve.SelectedIndex = 1
                f.rbGStartMD.Text = md
                Raise(f.rbGStartMD, "OnLostFocus")
                Raise(f.rbGCreate, "OnClick")
                If md = "2500" Then f.rbGCurve.SelectedIndex = 1 : Raise(f.rbGDelete, "OnClick")
            Next
            Dim middle As Integer = f.arrGCurveID(1), last As Integer = f.arrGCurveID(0)
            TargetPlanTests.RightClick(p, CurXSurveys("2").CheckBoxCurve)
            ImportTests.WithDialogs(p, Function(d)
                                           Dim w As AddNewWellPath = TryCast(d, AddNewWellPath)
                                           If w Is Nothing Then Return False
                                           w.txtName.Text = "Gamma" : w.radProposal.Checked = True : w.cmbSlot.SelectedValue = CurXSurveys("2").SlotID : w.btnOK.PerformClick()
                                           Return True
                                       End Function, Sub() f.mnuCreateCurveFromList.PerformClick())
            Dim gamma As Integer = Enumerable.Range(1, CurXSurveys.Count).Select(Function(i) CurXSurveys(i)).Single(Function(c) c.Curvename = "Gamma").Well_ID
            For Each pick In {(gamma, f.mnuProposalSet), (middle, f.mnuDeleteTL), (2, f.mnuProposalSet), (last, f.mnuProposalSetTL)}
                TargetPlanTests.RightClick(p, CurXSurveys(CStr(pick.Item1)).CheckBoxCurve)
                pick.Item2.PerformClick()
            Next
            Assert.Equal({"- Select Curve -", "GC-3 Target Line", "GC-0 Original", "Plan"}, f.rbGFromCurve.Items.Cast(Of String).ToArray)
            f.OpenHawkEyeFile(file)
            f.rbGCurve.SelectedIndex = 0
            Assert.Equal({"GC-3 Target Line", "GC-0 Original"}, {f.rbGCurve.Text, f.rbGFromCurve.Text})
            GetType(Form3D).GetMethod("GetGeneralSettings", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)   ' as the start's Load reads them
            For Each proposal As String In {"GC-0 Original", "Plan"}
                f.rbGCurve.SelectedIndex = 0
                If proposal = "Plan" Then
                    Raise(f.rbGDelete, "OnClick")
                Else
                    TargetPlanTests.RightClick(p, CurXSurveys(CStr(f.arrGCurveID(0))).CheckBoxCurve)
                    Assert.Same(f.ContextMenuForTL, f.SmartTreeView1.ContextMenuStrip)
                    f.mnuDeleteTL.PerformClick()
                End If
                Assert.Equal(proposal, CurXSurveys(indexProposalCurve).Curvename)
                Assert.Equal(f.SmartTreeView1.ForeColor.ToArgb, CurXSurveys(indexProposalCurve).CheckBoxCurve.ForeColor.ToArgb)
            Next
        End Using
    End Sub
End Class
