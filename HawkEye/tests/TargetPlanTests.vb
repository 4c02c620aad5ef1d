Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xceed.SmartUI.Controls.TreeView

Partial Public Class TargetPlanTests
    Implements IDisposable

    ''' <summary>The project file each test opened is gone with its server: the program's globals go back to no project open.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CurProject = Nothing
        ConnectString = ""
        CurXSurveys.Clear() : curXProjections.Clear() : ClassProjection = New clsProjection
    End Sub

    ''' <summary>The user clicks Button, as the button raises it (the form is not shown, so PerformClick would not).</summary>
    Private Shared Sub Click(ByVal Button As Object)
        Button.GetType.GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Button, {EventArgs.Empty})
    End Sub

    ''' <summary>The user right-clicks the tree node Item, as the tree raises it.</summary>
    Friend Shared Sub RightClick(ByVal p As TestProject, ByVal Item As Xceed.SmartUI.SmartItem)
        GetType(Form3D).GetMethod("SmartTreeView1_ItemMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p.Form,
            {p.Form.SmartTreeView1, New Xceed.SmartUI.SmartItemMouseEventArgs(Item, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))})
    End Sub

    Friend Shared Function Find(ByVal n As Xceed.SmartUI.SmartItem, ByVal Tag As String) As Xceed.SmartUI.SmartItem
        If n.Tag IsNot Nothing AndAlso n.Tag.ToString = Tag Then Return n
        For Each c As Xceed.SmartUI.SmartItem In n.Items
            Dim f = Find(c, Tag)
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A project file with two wells of our own surveys, made as the user makes them: the list of Alpha's surveys copied
    ''' and pasted over its work curve from the curve's menu, then Beta's list pasted into a new curve in a new slot 200 ft
    ''' east of Alpha's.
    ''' </summary>
    Private Shared Function OpenTwoWells(ByVal p As TestProject) As String
        CurProject = Nothing            ' as at the program's start: no project open yet, none of an earlier test
        p.Form.CreateSceneObjects()
        Dim file As String = p.Open("Alpha")
        Clipboard.SetText(String.Join(vbCr, "0" & vbTab & "0" & vbTab & "0", "1000" & vbTab & "0" & vbTab & "0", "2000" & vbTab & "20" & vbTab & "45", "3000" & vbTab & "40" & vbTab & "45"))
        RightClick(p, Find(p.Root, "CUR`1"))
        p.Answer = "Yes"
        ImportTests.WithDialogs(p, Function(f) False, Sub() p.Form.mnuPasteList.PerformClick())
        Clipboard.SetText(String.Join(vbCr, "0" & vbTab & "0" & vbTab & "0", "1500" & vbTab & "0" & vbTab & "0", "2500" & vbTab & "15" & vbTab & "90"))
        RightClick(p, Find(p.Root, "CUR`1"))
        ImportTests.WithDialogs(p, Function(f)
                           If TypeOf f Is frmSlotEditor Then
                               Dim s As frmSlotEditor = CType(f, frmSlotEditor)
                               s.txtName.Text = "Beta" : s.txtEasting.Text = "200" : s.txtNorthing.Text = "0"
                               s.btnOK.PerformClick()
                           ElseIf TypeOf f Is AddNewWellPath Then
                               Dim w As AddNewWellPath = CType(f, AddNewWellPath)
                               w.txtName.Text = "Beta Actual" : w.radSurvey.Checked = True
                               w.btnOK.PerformClick()
                           Else
                               Return False
                           End If
                           Return True
                       End Function, Sub() p.Form.mnuAddNewCurveInNewSlot.PerformClick())
        p.Answer = Nothing
        Return file
    End Function


    ''' <summary>Add Lease Line on the ribbon, the line named Name where the program asks for it; returns the editor it opens.</summary>
    Private Shared Function AddLeaseLine(ByVal p As TestProject, ByVal Name As String) As LeaseLineEditor
        ImportTests.WithDialogs(p, Function(f)
                           Dim t As TextBox = ImportTests.Parts(f).OfType(Of TextBox).FirstOrDefault
                           If t Is Nothing Then Return False
                           t.Text = Name
                           ImportTests.Parts(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                           Return True
                       End Function, Sub() Click(p.Form.rbAddLeaseLine))
        Return Application.OpenForms.OfType(Of LeaseLineEditor).Single
    End Function

    ''' <summary>
    ''' The lease line editor: a lease line added from the ribbon opens in it with its default segment; three legs pasted
    ''' as direction and distance give three points; four corners
    ''' copied as east-north offsets are pasted over it, the line is closed and updated. Reopened, the file holds the
    ''' closed outline, its last point back on the first.
    ''' </summary>
    <Fact>
    Public Sub LeaseLineEditedIsSavedToTheFile()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            Dim ed As LeaseLineEditor = AddLeaseLine(p, "North lease")
            Assert.Equal("Lease Line Editor", ed.Text)
            Assert.Equal(2, ed.Grid.DataRows.Count)
            ' Two equal direction-distance legs in a row are two legs, not one repeated.
            Clipboard.SetText(String.Join(vbCr, "0" & vbTab & "500", "90" & vbTab & "1000", "90" & vbTab & "1000"))
            Click(ed.PasteByDirDist)
            Assert.Equal(3, ed.Grid.DataRows.Count)
            Clipboard.SetText(String.Join(vbCr, "-500" & vbTab & "-500", "1500" & vbTab & "-500", "1500" & vbTab & "1500", "-500" & vbTab & "1500"))
            Click(ed.PasteByEW_NS)
            ed.chkClosedLine.Checked = True
            Click(ed.btnUpdate)
            ed.Close()
            p.Form.OpenHawkEyeFile(file)
            Dim line As DataRow = ImportTests.Rows("TARGETS").Single(Function(r) CStr(r("NAME")) = "North lease")
            Assert.Equal("LEASE LINE", line("SHAPE"))
            Dim pts = ImportTests.Rows("TARGPOLY").Where(Function(r) r("TARG ID").Equals(line("TARG_ID"))).OrderBy(Function(r) CInt(r("ORDER"))).Select(Function(r) CDbl(r("X Point")) & "," & CDbl(r("Y Point")))
            Assert.Equal({"-500,-500", "1500,-500", "1500,1500", "-500,1500", "-500,-500"}, pts)
        End Using
    End Sub

    ''' <summary>
    ''' A lease line hidden from its menu in the tree (Hide) leaves the scene, and the picking that turns lines off and
    ''' on again leaves it off; reopened, it is still hidden and unticked; ticked, it shows again.
    ''' </summary>
    <Fact>
    Public Sub LeaseLineHiddenStaysHidden()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            AddLeaseLine(p, "North lease").Close()
            Dim x As XTarget = p.Form.XTARGETS(2)
            Assert.True(x.TargetMesh.IsMeshEnabled)
            RightClick(p, p.Form.chkBoxTargets(2))
            p.Form.mnuTargetHide.PerformClick()
            Assert.False(x.TargetMesh.IsMeshEnabled)
            p.Form.OnOffHardLeaseLines(False)
            Assert.False(x.TargetMesh.IsMeshEnabled)
            p.Form.OpenHawkEyeFile(file)
            x = p.Form.XTARGETS(2)
            Assert.Equal("North lease", x.TargetInfo.NAME)
            Assert.False(p.Form.chkBoxTargets(2).Checked)
            Assert.False(x.TargetMesh.IsMeshEnabled)
            p.Form.chkBoxTargets(2).Checked = True
            Assert.True(x.TargetMesh.IsMeshEnabled)
            Assert.True(x.TargetInfo.Visible)
        End Using
    End Sub

    ''' <summary>The user opens the tree node whose tag starts with Tag (its +), as the tree raises it.</summary>
    Friend Shared Sub Expand(ByVal p As TestProject, ByVal Tag As String)
        Dim stack As New Stack(Of TreeNode)(p.Form.SmartTreeView1.Nodes.Cast(Of TreeNode))
        While stack.Count > 0
            Dim n As TreeNode = stack.Pop
            Dim t As Object = If(TypeOf n.Tag Is Xceed.SmartUI.SmartItem, CType(n.Tag, Xceed.SmartUI.SmartItem).Tag, Nothing)
            If TypeOf t Is String AndAlso (CStr(t) = Tag OrElse CStr(t).StartsWith(Tag & "`")) Then n.Expand() : Return
            For Each c As TreeNode In n.Nodes
                stack.Push(c)
            Next
        End While
    End Sub

    ''' <summary>
    ''' The vertical-section and plan charts of the project's curves, reopened: each well is a line through its stations,
    ''' the section in vertical section against TVD (Alpha's ending where its build to 40° at 45° azimuth puts it) and the
    ''' plan in east against north (Beta's starting at its slot 200 ft east of Alpha's, its turn to 15° east ending 130 ft
    ''' further); unticking Beta in the tree takes its lines off both charts.
    ''' </summary>
    <Fact>
    Public Sub ChartsShowTheProjectsCurves()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            p.Form.OpenHawkEyeFile(file)
            Dim alpha As Surveys.XSurv = CurXSurveys("1"), beta As Surveys.XSurv = CurXSurveys("3")
            Dim r As Double = 1000 / (20 * Math.PI / 180), s As Double = 1000 / (15 * Math.PI / 180)
            Dim section As Steema.TeeChart.Styles.FastLine = p.Form.FastLinesVSP(alpha.IndexCurve), plan As Steema.TeeChart.Styles.FastLine = p.Form.FastLinesTopView(beta.IndexCurve)
            Assert.Equal(4, section.Count)
            Assert.Equal(r * (1 - Math.Cos(40 * Math.PI / 180)) * Math.Cos(Math.PI / 4), section.XValues(3), 2)
            Assert.Equal(1000 + r * Math.Sin(40 * Math.PI / 180), section.YValues(3), 2)
            Assert.Equal({200.0, 0}, {plan.XValues(0), plan.YValues(0)})
            Assert.Equal(200 + s * (1 - Math.Cos(15 * Math.PI / 180)), plan.XValues(2), 2)
            Assert.True(section.Visible AndAlso plan.Visible)
            ' Turned to 90° (as Quick Plots' VSP box turns it), the section measures from the reference, as the survey report's
            ' VS does from each row's NS and EW: Beta's report exports VS = EW, and once it closes (its stations calculated
            ' again) Beta's grid and section still start at its slot, 200 ft east.
            p.Form.ProcessVSPAngleChanged(90) : p.Form.updVSPAngle.Value = 90
            Dim csv As String = Path.Combine(p.Folder, "Beta.csv")
            SurveyReportTests.OnReport(p, Function() csv, Sub(report) report.btnExport.PerformClick())
            Assert.All(SurveyReportTests.CsvRows(csv, 7), Sub(row) Assert.Equal(row(5), row(6)))
            Assert.Equal(beta.XSurvey.Select(Function(x) Math.Round(x.EW, 6)), beta.XSurvey.Select(Function(x) Math.Round(x.VS, 6)))
            p.Form.FastLinesVSP(beta.IndexCurve).CheckDataSource()
            Assert.Equal(200, p.Form.FastLinesVSP(beta.IndexCurve).XValues(0), 6)
            Expand(p, "SLO`2")
            Find(p.Root, "CUR`3").Checked = False
            Assert.False(plan.Visible)
            Assert.False(p.Form.FastLinesVSP(beta.IndexCurve).Visible)
        End Using
    End Sub

    ''' <summary>The MD projection tool of the work curve (current in a new file): Length ft added, auto.</summary>
    Private Shared Sub ProjectMD(ByVal p As TestProject, ByVal Length As Double)
        Click(p.Form.rbMDProjection)
        p.Form.tbtAddedMD2.Text = CStr(Length)
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p.Form.tbtAddedMD2, {EventArgs.Empty})
        p.Form.chkMDAutoCalc2.Checked = True
    End Sub

    ''' <summary>
    ''' The MD projection on the work curve (the MD tool, 500 ft added, auto): it runs from the last
    ''' survey at 40° for 500 ft, in the grid's curve list and on the section chart; reopened, the work curve keeps the
    ''' 500 ft in its projection settings, and auto again projects from the file's last survey.
    ''' </summary>
    <Fact>
    Public Sub MDProjectionOnTheWorkCurveKeepsItsSettings()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            Dim last As Double = 1000 + 1000 / (20 * Math.PI / 180) * Math.Sin(40 * Math.PI / 180), ends As Double = last + 500 * Math.Cos(40 * Math.PI / 180)
            ProjectMD(p, 500)
            Dim md As Surveys.XSurv = curXProjections(2)
            Assert.True(md.plotflag)
            Assert.Equal({3000.0, 3500}, md.XSurvey.Select(Function(s) s.MD))
            Assert.Equal(ends, md.XSurvey(1).TVD, 2)
            Assert.Equal(ends, p.Form.ProjectionVSP(2).YValues(1), 2)
            p.Form.OpenHawkEyeFile(file)
            Assert.Equal(indexWorkCurve, indexCurrentCurve)
            Assert.Equal("500.00", p.Form.tbtAddedMD2.Text)
            p.Form.chkMDAutoCalc2.Checked = False
            p.Form.chkMDAutoCalc2.Checked = True
            Assert.Equal(ends, curXProjections(2).XSurvey(1).TVD, 2)
        End Using
    End Sub

    ''' <summary>
    ''' A projection saved from its menu in the scene (a right click on the MD projection): as a target plane at its
    ''' end, and as a new proposal, named MD plan on Alpha's slot in the curve dialog, whose stations are the projection's. Reopened,
    ''' the file holds both where the projection put them.
    ''' </summary>
    <Fact>
    Public Sub ProjectionSavedAsProposalAndTargetPlane()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            ProjectMD(p, 500)
            Dim ends As Surveys.Survey = curXProjections(2).XSurvey(1)
            GetType(Form3D).GetField("tmpMouseB2", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(p.Form, CShort(1))           ' the right button down, as the input engine reads it
            p.Form.ProcessCollidedMesh(TVGlobalsForForm3D.GetMesh("Proj,0,2"), New DxVBLibA.D3DVECTOR)
            Assert.Same(p.Form.ContextMenuForProjections, p.Form.Picture0.ContextMenuStrip)
            p.Form.mnuProjMakeTargetPlane.PerformClick()
            ImportTests.WithDialogs(p, Function(f)
                               If TypeOf f IsNot AddNewWellPath Then Return False
                               Dim w As AddNewWellPath = CType(f, AddNewWellPath)
                               ' The slot list starts on the slot selected in the tree (Beta's, pasted last): the user picks Alpha's, the projection's well.
                               w.txtName.Text = "MD plan" : w.radProposal.Checked = True : w.cmbSlot.SelectedValue = CurXSurveys(CStr(indexWorkCurve)).SlotID
                               w.btnOK.PerformClick()
                               Return True
                           End Function, Sub() p.Form.tolSetAsNewProposal.PerformClick())
            p.Form.OpenHawkEyeFile(file)
            Dim plane As DataRow = ImportTests.Rows("TARGETS").Single(Function(r) CStr(r("TargetType")) = "PLANE")
            Assert.Equal({ends.EW, ends.NS, ends.TVD}, {CDbl(plane("Easting")), CDbl(plane("Northing")), CDbl(plane("TVD"))})
            Dim plan As Surveys.XSurv = Enumerable.Range(1, CurXSurveys.Count).Select(Function(i) CurXSurveys(i)).Single(Function(c) c.Curvename = "MD plan")
            Assert.Equal("PROPOSAL", plan.SurveyType)
            Assert.Equal({3000.0, 3500}, plan.XSurvey.Select(Function(s) s.MD))
            Assert.Equal({ends.NS, ends.EW, ends.TVD}, {plan.XSurvey(1).NS, plan.XSurvey(1).EW, plan.XSurvey(1).TVD}, New RoundedTo(2))
        End Using
    End Sub

    ''' <summary>
    ''' The MD projection saved from the work curve's menu in the tree, in a file whose curve IDs are not their load
    ''' positions (Alpha's plan, curve 2, deleted; Beta's curve 3, loaded second, set as the work curve): the new
    ''' proposal holds the projection's stations.
    ''' </summary>
    <Fact>
    Public Sub ProjectionSavedAsProposalFromTheTree()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            RightClick(p, Find(p.Root, "CUR`2"))
            p.Answer = "Yes"
            p.Form.mnuDeleteProposalCurve.PerformClick()
            p.Answer = Nothing
            p.Form.OpenHawkEyeFile(file)
            Expand(p, "SLO`2")
            RightClick(p, Find(p.Root, "CUR`3"))
            p.Form.mnuWorkSet.PerformClick()
            ProjectMD(p, 500)
            RightClick(p, Find(p.Root, "CUR`3"))
            ImportTests.WithDialogs(p, Function(f)
                               If TypeOf f IsNot AddNewWellPath Then Return False
                               Dim w As AddNewWellPath = CType(f, AddNewWellPath)
                               w.txtName.Text = "Tree plan" : w.radProposal.Checked = True : w.cmbSlot.SelectedValue = CurXSurveys(CStr(indexWorkCurve)).SlotID
                               w.btnOK.PerformClick()
                               Return True
                           End Function, Sub() p.Form.mnuWorkSaveProjection.PerformClick())
            Dim plan As Surveys.XSurv = Enumerable.Range(1, CurXSurveys.Count).Select(Function(i) CurXSurveys(i)).Single(Function(c) c.Curvename = "Tree plan")
            Assert.Equal({2500.0, 3000}, plan.XSurvey.Select(Function(s) s.MD))
        End Using
    End Sub

    ''' <summary>
    ''' Home's curve buttons: a list pasted over the work curve from its menu, renamed in the dialog, shows at once in the
    ''' tree and the grid; Copy This Curve on it, then Switch Curve to the plan, offers Paste and Append To This Curve, and
    ''' Append gives the plan the copied stations below its own.
    ''' </summary>
    <Fact>
    Public Sub ListPastedThenCurveCopiedAndAppended()
        Using p As New TestProject
            OpenTwoWells(p)
            Clipboard.SetText(String.Join(vbCr, "0" & vbTab & "0" & vbTab & "0", "1000" & vbTab & "0" & vbTab & "0", "2000" & vbTab & "10" & vbTab & "90"))
            RightClick(p, Find(p.Root, "CUR`1"))
            p.Answer = "Yes"
            ImportTests.WithDialogs(p, Function(f)
                               If TypeOf f IsNot AddNewWellPath Then Return False
                               CType(f, AddNewWellPath).txtName.Text = "Alpha MWD" : CType(f, AddNewWellPath).btnOK.PerformClick()
                               Return True
                           End Function, Sub() p.Form.mnuPasteList.PerformClick())
            Assert.Equal("Alpha MWD", Find(p.Root, "CUR`1").Text)
            Assert.Equal(3, p.Form.GridWellData.DataRows.Count)
            Click(p.Form.rbCopyThisCurve)
            Click(p.Form.rbSwitchCurve)
            Assert.True(p.Form.rbPasteToThisCurve.Enabled AndAlso p.Form.rbAppendtoThisCurve.Enabled)
            ImportTests.WithDialogs(p, Function(f) False, Sub() Click(p.Form.rbAppendtoThisCurve))
            Assert.Equal({0.0, 1000, 2000}, CurXSurveys(CStr(indexProposalCurve)).XSurvey.Select(Function(s) s.MD))
            Assert.Equal(3, p.Form.GridWellData.DataRows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Switching the work and proposal curve: the new file opens on Alpha's work curve; a list made a second survey curve
    ''' in Alpha's slot (Create Curve From List) and set as work curve from its menu in the tree is the current curve (the
    ''' MD projection's total on it), and Switch Curve goes to the slot's plan and back to it (the grid follows);
    ''' Beta's curve set as work curve from its menu in the tree makes Beta's slot the reference slot; after Save Data, a
    ''' COMPASS import (which opens its own project) and a reopen, Alpha opened again in the tree gives back Beta's curve
    ''' as work and current curve on its slot, in the grid and as its slot's current (bold) curve.
    ''' </summary>
    <Fact>
    Public Sub WorkCurveSwitchedAndSetIsKept()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            Assert.Equal(1, CInt(indexCurrentCurve))
            ImportTests.WithDialogs(p, Function(f)
                               If TypeOf f IsNot AddNewWellPath Then Return False
                               Dim w As AddNewWellPath = CType(f, AddNewWellPath)
                               w.txtName.Text = "A-List" : w.radSurvey.Checked = True : w.cmbSlot.SelectedValue = CurXSurveys("1").SlotID
                               w.btnOK.PerformClick()
                               Return True
                           End Function, Sub() p.Form.mnuCreateCurveFromList.PerformClick())
            Expand(p, "SLO`1")
            RightClick(p, Find(p.Root, "CUR`4"))
            p.Form.mnuWorkSet.PerformClick()
            Assert.Equal({4, 4, 2}, {CInt(indexWorkCurve), CInt(indexCurrentCurve), CInt(indexProposalCurve)})
            Assert.Equal("2500.00", p.Form.tbtTotalMD2.Text)                 ' the MD projection's total on its last station
            Click(p.Form.rbSwitchCurve)
            Assert.Equal(2, CInt(indexCurrentCurve))
            Click(p.Form.rbSwitchCurve)
            Assert.Equal(4, CInt(indexCurrentCurve))
            Assert.Equal(4, CInt(p.Form.GridWellData.Tag))
            Expand(p, "SLO`2")
            RightClick(p, Find(p.Root, "CUR`3"))
            p.Form.mnuWorkSet.PerformClick()
            Assert.Equal({3, 3, 2}, {CInt(indexWorkCurve), CInt(indexCurrentCurve), CurProject.CurSlotReference})
            Click(p.Form.mnuSaveData)
            ImportTests.ImportTransferFile(p)
            p.Form.OpenHawkEyeFile(file)
            Expand(p, "FIE`1") : Expand(p, "PRO`1")
            Assert.Equal({3, 3, 2}, {CInt(indexWorkCurve), CInt(indexCurrentCurve), CurProject.CurSlotReference})
            Assert.Equal({"Beta Actual", "3"}, {CurXSurveys(CStr(indexWorkCurve)).Curvename, CStr(p.Form.GridWellData.Tag)})
            Assert.True(CurXSurveys("3").IsCurrent)                           ' bold in the tree
            CurProject.LastDrillingSite = 1
            p.Form.ProcessSetWorkCurve(-1)                                    ' no context curve: the last drilling site's work curve
            Assert.Equal({4, 1}, {CInt(indexWorkCurve), CurProject.CurSlotReference})
        End Using
    End Sub

    ''' <summary>
    ''' A side-track from Beta's work curve (set from its menu in the tree, Add Side Track, kicked off at 2000 ft): a
    ''' proposal under Beta's curve, tied in at Beta's point at 2000 ft (east of Beta's slot); reopened (Beta's slot now the
    ''' reference), the file holds it there.
    ''' </summary>
    <Fact>
    Public Sub SideTrackStartsOnItsParent()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            Expand(p, "SLO`2")
            RightClick(p, Find(p.Root, "CUR`3"))
            p.Form.mnuWorkSet.PerformClick()
            Click(p.Form.rbAddSideTrack)
            Dim st As AddSideTrack = Application.OpenForms.OfType(Of AddSideTrack).Single
            st.txtName.Text = "Beta ST"
            st.txtMD.Text = "2000"
            st.btnOK.PerformClick()
            Assert.Same(CurXSurveys("3").CheckBoxCurve, CurXSurveys("4").CheckBoxCurve.ParentItem)     ' in the tree under Beta's curve, as reopened
            p.Form.OpenHawkEyeFile(file)
            Dim side As Surveys.XSurv = CurXSurveys("4"), beta As Surveys.XSurv = CurXSurveys("3"), kick As New InfoStation
            CalculateCurrentNED(True, 2000, 0, kick, beta.XSurvey, Nothing, True)
            Assert.Equal({"Beta ST", "PROPOSAL"}, {side.Curvename, side.SurveyType})
            Assert.Equal(3, side.RootPlanID)
            Assert.Equal({2000.0, kick.Inc}, {side.XSurvey(0).MD, side.XSurvey(0).Inc})
            Assert.Equal({kick.NS, kick.EW, kick.TVD}, {side.XSurvey(0).NS, side.XSurvey(0).EW, side.XSurvey(0).TVD}, New RoundedTo(2))
            Assert.True(kick.EW - beta.XSurvey(0).EW > 30)
        End Using
    End Sub

    ''' <summary>Doubles compared to Digits decimals.</summary>
    Private Class RoundedTo
        Implements IEqualityComparer(Of Double)
        Private ReadOnly Digits As Integer
        Public Sub New(ByVal Digits As Integer)
            Me.Digits = Digits
        End Sub
        Public Overloads Function Equals(ByVal x As Double, ByVal y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Round(x, Digits) = Math.Round(y, Digits)
        End Function
        Public Overloads Function GetHashCode(ByVal obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            Return Math.Round(obj, Digits).GetHashCode
        End Function
    End Class

    ''' <summary>The user leaves the text box Box, as it raises it.</summary>
    Private Shared Sub Validated(ByVal Box As Control)
        GetType(Control).GetMethod("OnValidated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Box, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Targets saved to the project file, made after Create Curve From List (the grid's menu) has shown the slots' nodes
    ''' anew, not yet opened: a quick target at the work curve's last station (the work curve current and in
    ''' the grid, Add Quick Target), named in the target panel (the plan view names it at the render loop's next pass),
    ''' made the first target there (the ribbon shows it), cloned and gone to; the clone made the first target and deleted
    ''' from its menu in the tree (which offers Tar Delete and Add Lease Line), the file's own target then the first, as a
    ''' reopen picks it; a target plane (Add Target Plane, its edit panel opened on it)
    ''' made 600 ft across (Side A) and dipped 30° toward 225° there and moved to 2500 ft in the target list, where the
    ''' file's own target is deleted: the tree, its boxes (one unticked hides its target), the legend, the labels and the first target then
    ''' show what a reopen shows. Reopened, the file holds them so, and the plan view draws the plane turned and tilted as
    ''' the scene does, 1037 ft both ways; the scene turns the plane and the quick target, tilted 20° south and made
    ''' 300 ft wide and 500 ft long in the panel, toward their directions and sizes them as the panel did.
    ''' </summary>
    <Fact>
    Public Sub TargetsEditedAreSavedToTheFile()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            ImportTests.WithDialogs(p, Function(f)
                               If TypeOf f IsNot AddNewWellPath Then Return False
                               CType(f, AddNewWellPath).btnOK.PerformClick()
                               Return True
                           End Function, Sub() p.Form.mnuCreateCurveFromList.PerformClick())
            p.Form.radProposalCurve.Checked = True : p.Form.radWorkCurve.Checked = True   ' the grid on the work curve
            p.Form.GoToMD(1, 3000)                                  ' the view moved to the work curve's last station
            p.Form.RenderTV(0, True)
            Click(p.Form.rbAddQuickTarget)
            Dim tick As MethodInfo = GetType(Windows.Forms.Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance)
            tick.Invoke(p.Form.Timer12, {EventArgs.Empty})                   ' the render loop's pass, the pointer off the 3-D view
            p.Form.tbtTargetName.Text = "Entry"
            Validated(p.Form.tbtTargetName)
            p.Form.DipUpDown.Value = 20 : p.Form.DirDiPUpDown.Value = 180 : p.Form.DiameterUpDown.Value = 300 : p.Form.ThicknessUpDown.Value = 500
            tick.Invoke(p.Form.Timer12, {EventArgs.Empty})
            Assert.Equal("Entry", p.Form.TargetAnnoTopView(p.Form.XTARGETS.Count).Text)   ' the plan view names it at once
            Click(p.Form.toolSetAsTarget1)
            Assert.Equal("Entry", p.Form.rbFirstTarget.Text)                ' the ribbon's first target follows the panel
            Click(p.Form.toolCloneTarget)
            Dim clone As XTarget = p.Form.XTARGETS(p.Form.XTARGETS.Count)
            Click(p.Form.toolGoToTarget)
            Assert.Equal(CSng(-clone.TargetInfo.TVD), p.Form.CurTarCoor.y)
            Click(p.Form.toolSetAsTarget1)
            RightClick(p, p.Form.chkBoxTargets(clone.Index))
            Assert.Equal({True, True}, {p.Form.mnuTarDelete.Available, p.Form.mnuAddLeaseLine.Available})   ' the menu shows them
            p.Answer = "Yes"
            p.Form.mnuTarDelete.PerformClick()
            Assert.Equal({"Alpha Target", CStr(p.Form.XTARGETS(1).TargetInfo.TARG_ID)}, {p.Form.rbFirstTarget.Text, CStr(ClassProjection.Target_1)})
            Click(p.Form.rbAddTargetPlane)
            Assert.Equal("Target Plane 4", p.Form.tbtTargetName.Text)              ' the edit panel on the new plane
            p.Form.SideAUpDown.Value = 600 : p.Form.DipUpDown.Value = 30 : p.Form.DirDiPUpDown.Value = 225 : p.Form.SideBUpDown.Value = 1200 : p.Form.XoffUpDown.Value = 100
            ImportTests.WithDialogs(p, Function(f)
                               If TypeOf f IsNot frmTargetsList Then Return False
                               Dim g As DataGridView = CType(f, frmTargetsList).gridAuthor
                               g.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("NAME").Value).StartsWith("Target Plane")).Cells("TVD").Value = 2500
                               CType(g.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("NAME").Value) = "Alpha Target").DataBoundItem, DataRowView).Delete()   ' its row deleted
                               CType(f, frmTargetsList).btnOK.PerformClick()
                               f.Close()
                               Return True
                           End Function, Sub() Click(p.Form.rbTargetList_2))
            ' The tree, its boxes, the legend, the labels and the ribbon's first target hold the list's targets, as a reopen shows them.
            Dim shown = Function() String.Join("|", ProjectFileTests.All(p.Root).Where(Function(n) Convert.ToString(n.Tag) Like "TA[RL]`*").Select(Function(n) n.Text)) & "|" &
                            String.Join("|", p.Form.TChartTopView.Series.Cast(Of Steema.TeeChart.Styles.Series).Select(Function(s) s.Title)) & "|" &
                            String.Join("|", p.Form.TChartTopView.Chart.Tools.OfType(Of Steema.TeeChart.Tools.Annotation).Select(Function(a) a.Text)) & "|" & p.Form.rbFirstTarget.Text
            p.Form.RenderTV(0, True)
            Dim listed As String = shown()
            Dim entryBox = ProjectFileTests.All(p.Root).OfType(Of Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem).Single(Function(n) n.Text.StartsWith("Entry"))
            entryBox.Checked = False
            Assert.False(p.Form.XTARGETS.SearchByName("Entry").TargetMesh.IsMeshEnabled)
            entryBox.Checked = True
            p.Form.OpenHawkEyeFile(file)
            Dim saved = ImportTests.Rows("TARGETS").Select(Function(r) CStr(r("NAME")) & "|" & CStr(r("SHAPE")) & "|" & Math.Round(CDbl(r("TVD")), 2) & "|" & Math.Round(CDbl(r("Northing")), 2)).ToArray
            Dim last As Surveys.Survey = CurXSurveys("1").XSurvey(3)
            Assert.Equal({"Entry|CYLINDER|" & Math.Round(last.TVD, 2) & "|" & Math.Round(last.NS, 2), "Target Plane 4|LITH|2500|" & Math.Round(last.NS, 2)}, saved)
            Assert.Equal({"Entry", "Target Plane 4"}, Enumerable.Range(1, p.Form.XTARGETS.Count).Select(Function(i) p.Form.XTARGETS(i).TargetInfo.NAME))
            p.Form.RenderTV(0, True)
            Assert.Equal(listed, shown())
            Dim plan As Steema.TeeChart.Styles.FastLine = p.Form.TargetTopFaceTopView(2)
            Dim span = Function(v As Steema.TeeChart.Styles.ValueList) Enumerable.Range(0, v.Count).Max(Function(i) v(i)) - Enumerable.Range(0, v.Count).Min(Function(i) v(i))
            Assert.Equal({1159.0, 1159.0}, {span(plan.XValues), span(plan.YValues)}, New RoundedTo(0))
            ' Side B's change moved the plane half of it down the dip, as the panel places it: 600 ft within the plane toward 225,
            ' and the X offset 100 ft across it toward 315 (the top face drawn on the plan view half the thickness up the axis).
            Dim mid = Function(v As Steema.TeeChart.Styles.ValueList) (Enumerable.Range(0, v.Count).Max(Function(i) v(i)) + Enumerable.Range(0, v.Count).Min(Function(i) v(i))) / 2
            Dim at As DxVBLibA.D3DVECTOR = p.Form.XTARGETS(2).TargetMesh.GetPosition
            Assert.Equal({-439.0, -298.0, -297.0, 2800.0}, {mid(plan.XValues) - last.EW, mid(plan.YValues) - last.NS, at.x / 0.05 - last.NS, -at.y / 0.05}, New RoundedTo(0))
            Assert.Equal({180.0, 225.0}, {1, 2}.Select(Function(i) CDbl(p.Form.XTARGETS(i).TargetMesh.GetRotation.y)), New RoundedTo(2))
            Assert.Equal({15.0, 25.0, 15.0, 60.0, 0.25, 30.0}, {1, 2}.SelectMany(Function(i) {CDbl(p.Form.XTARGETS(i).TargetMesh.GetMeshScale.x), CDbl(p.Form.XTARGETS(i).TargetMesh.GetMeshScale.y), CDbl(p.Form.XTARGETS(i).TargetMesh.GetMeshScale.z)}), New RoundedTo(2))
        End Using
    End Sub

    ''' <summary>
    ''' A second file made with File > New while the first, with a quick target of its own, is open: the plan view draws
    ''' only the second file's target. There a quick target and a target plane from the work curve's menu in the scene
    ''' get their outlines and labels on the plan view, whose labels are then placed without an error, and their names on
    ''' the vertical section.
    ''' </summary>
    <Fact>
    Public Sub NewFileShowsItsOwnTargetsAndLabelsTheNewOnes()
        Using p As New TestProject
            CurProject = Nothing
            p.Form.CreateSceneObjects()
            p.Open("Alpha")
            p.Form.radProposalCurve.Checked = True : p.Form.radWorkCurve.Checked = True
            Click(p.Form.rbAddQuickTarget)
            p.Form.RenderTV(0, True)
            p.Open("Beta")
            p.Form.RenderTV(0, True)
            Dim series = p.Form.TChartTopView.Series.Cast(Of Steema.TeeChart.Styles.Series)
            Assert.Equal({"Actual", "Plan", "Beta Target", "Beta Target"}, series.Select(Function(s) s.Title))
            p.Form.radProposalCurve.Checked = True : p.Form.radWorkCurve.Checked = True
            Click(p.Form.rbAddQuickTarget)
            p.Form.RenderTV(0, True)
            p.Form.mnu2CreateTargetPlane.PerformClick()
            p.Form.RenderTV(0, True)
            p.Form.TChartTopViewSetAnnoPositions()
            Assert.Empty(p.Shown)
            Assert.Equal({"Beta Target", "Default Target", "Target Plane 3"}, Enumerable.Range(1, 3).Select(Function(i) p.Form.TargetAnnoTopView(i).Text))
            ' Drawn, the plan view shows the quick target's label (its black-edged box) at its place.
            p.Form.TChartTopView.Dock = DockStyle.None : p.Form.TChartTopView.Size = New Drawing.Size(600, 500)
            Using bm As New Drawing.Bitmap(600, 500)
                p.Form.TChartTopView.DrawToBitmap(bm, New Drawing.Rectangle(0, 0, 600, 500))
                Assert.Equal(Drawing.Color.Black.ToArgb, bm.GetPixel(p.Form.TargetAnnoTopView(2).Left, p.Form.TargetAnnoTopView(2).Top).ToArgb)
            End Using
            Assert.All(series, Sub(s) Assert.True(s.Count > 0, s.Title))
            ' Drawn at the start's exaggeration, the vertical section names each target once, by the mark of its outline's first point.
            Dim marks As New List(Of String)
            For Each s As Steema.TeeChart.Styles.Series In p.Form.TChartVSP.Series
                AddHandler s.GetSeriesMark, Sub(l, e) If e.MarkText <> "" Then marks.Add(e.MarkText)
            Next
            p.Form.sngExaggeration = 1
            p.Form.TChartVSP.Dock = DockStyle.None : p.Form.TChartVSP.Size = New Drawing.Size(600, 500)
            Using bm As New Drawing.Bitmap(600, 500)
                p.Form.TChartVSP.DrawToBitmap(bm, New Drawing.Rectangle(0, 0, 600, 500))
            End Using
            Assert.Equal({"Beta Target", "Default Target", "Target Plane 3"}, marks)
        End Using
    End Sub

    ''' <summary>
    ''' Quick Plots on the ribbon, the main window being the program's main form; Job acts on the open quick plot, which
    ''' is then closed with its Close button. Both wait, as a user does, for the plot to be shown: it is visible to the
    ''' program through its Load, whose drawing lets timers run. Dialogs that come up meanwhile go to Answer. Loaded acts
    ''' on the plot at the end of its Load, before it is drawn, as a pointer resting where the plot opens does.
    ''' </summary>
    Private Shared Sub QuickPlot(ByVal p As TestProject, ByVal Answer As Func(Of Form, Boolean), ByVal Job As Action(Of QP_frmPlot), Optional ByVal Loaded As Action(Of QP_frmPlot) = Nothing)
        Dim forms As Object = GetType(Form3D).Assembly.GetType("HawkEye.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).GetValue(Nothing)
        Dim main As FieldInfo = forms.GetType.GetField("m_Form3D", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance), before As Object = main.GetValue(forms)
        main.SetValue(forms, p.Form)
        Dim seen As QP_frmPlot = CType(forms.GetType.GetProperty("QP_frmPlot").GetValue(forms), QP_frmPlot), shown As Boolean, failed As Exception = Nothing
        If Loaded IsNot Nothing Then AddHandler seen.Load, Sub() Loaded(seen)
        AddHandler seen.Shown, Sub()
                                   shown = True
                                   Dim t As New Timer With {.Interval = 50}
                                   AddHandler t.Tick, Sub()
                                                          t.Dispose()
                                                          Try
                                                              Job(seen)
                                                          Catch ex As Exception
                                                              failed = ex
                                                          End Try
                                                          seen.Button2.PerformClick()
                                                      End Sub
                                   t.Start()
                               End Sub
        ImportTests.WithDialogs(p, Function(f) TypeOf f Is QP_frmPlot OrElse Answer(f), Sub() Click(p.Form.QuickPlots))
        main.SetValue(forms, before)
        Assert.True(shown)
        If failed IsNot Nothing Then Throw New Exception("In the quick plot", failed)
    End Sub

    ''' <summary>
    ''' The quick plot, once the work curve's MD projection is calculated: it opens on the work curve with its
    ''' projection plotted; Lithology ticked, the formations then typed into its Lithology editor (right click), Sand
    ''' 800-1400 and Shale 1400-2000 ft below sea level, are drawn on the section at Max TVD 1500 (Shale's top at TVD 1450 with
    ''' the structure 50 ft above sea level, as the lithology list gives it) and listed in the lithology list; its vertical scale set one step finer; its VSP set to 210 turns the section and the targets; all
    ''' saved as the project's template and to a template file, which opens again in the open plot. Reopened, the project's quick plot opens at that scale, its lithology list
    ''' shown and ticked, its VSP box at the angle the section is drawn at.
    ''' </summary>
    <Fact>
    Public Sub QuickPlotKeepsItsScaleInTheProject()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("UPDATE Struct SET Elevation = 50", con)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            p.Form.OpenHawkEyeFile(file)
            ProjectMD(p, 500)
            Dim finer() As Double = Nothing
            QuickPlot(p, Function(f)
                             If TypeOf f IsNot Lithology Then Return ImportTests.FileDialog(f, "", Path.Combine(p.Folder, "Plot.hawkplot"))
                             Dim g As DataGridView = f.Controls.OfType(Of DataGridView).Single
                             For Each l In {("Sand", 800, 1400), ("Shale", 1400, 2000)}
                                 Dim r As DataGridViewRow = g.Rows(g.Rows.Add())
                                 r.Cells("Name").Value = l.Item1 : r.Cells("Top").Value = l.Item2 : r.Cells("Bottom").Value = l.Item3
                             Next
                             f.Controls.OfType(Of Button).Single.PerformClick()
                             Return True
                         End Function, Sub(qp)
                                           Assert.Equal("Actual", Form3DTests.Part(qp, "LEASE_WELL"))
                                           Assert.True(curXProjections(2).plotflag)
                                           qp.chkLithology.Checked = True
                                           GetType(QP_frmPlot).GetMethod("chkCasing_MouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(qp, {qp.chkLithology, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
                                           qp.ActiveControl = qp.MaxTVD : qp.MaxTVD.Text = "1500" : qp.ActiveControl = qp.TXTVSP
                                           Dim vs As PictureBox = qp.VertsecPic, y As Integer = CInt(vs.Height * MyGraphs.VertOffPt.Y - 50 * MyGraphs.Vscaler)
                                           Using bm As New Drawing.Bitmap(vs.Width, vs.Height)
                                               vs.DrawToBitmap(bm, New Drawing.Rectangle(0, 0, vs.Width, vs.Height))
                                               Dim brown As Integer = (From x In Enumerable.Range(0, vs.Width) From dy In Enumerable.Range(-2, 5) Let c = bm.GetPixel(x, y + dy)
                                                                       Where Math.Abs(c.R - 139) + Math.Abs(c.G - 69) + Math.Abs(c.B - 19) < 60).Count
                                               Assert.True(brown > vs.Width \ 4, brown & " points of Shale's top")
                                           End Using
                                           qp.chkLithologyList.Checked = True
                                           Assert.Equal({"Sand", "Shale"}, QP_QuickPlotComponents.PBList(2).tblData.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
                                           Dim was As Double = MyGraphs.VScale
                                           qp.numericupdown1.Value -= 1
                                           finer = {MyGraphs.VScale, qp.numericupdown1.Value}
                                           Assert.True(finer(0) < was)
                                           ' VSP 210 + Tab turns the section, and the targets with it.
                                           qp.TXTVSP.Focus() : qp.TXTVSP.Text = "210" : qp.MaxTVD.Focus()
                                           Dim t As XTarget = p.Form.XTARGETS(1), a As Double = 210 * Math.PI / 180
                                           Assert.Equal(210D, p.Form.updVSPAngle.Value)
                                           Assert.Equal(t.TargetInfo.NS * Math.Cos(a) + t.TargetInfo.EW * Math.Sin(a), t.TargetInfo.VS, 6)
                                           qp.btnSaveTemplate.PerformClick()
                                           ' The template file opened again in the open plot reads back its scale.
                                           qp.btnGetTemplate.PerformClick()
                                           Assert.Equal(finer, {MyGraphs.VScale, qp.numericupdown1.Value})
                                       End Sub)
            p.Form.OpenHawkEyeFile(file)
            MyGraphs.VScale = 0
            QuickPlot(p, Function(f) False, Sub(qp)
                                                Assert.Equal(finer, {MyGraphs.VScale, qp.numericupdown1.Value})
                                                Assert.True(qp.chkLithologyList.Checked AndAlso QP_QuickPlotComponents.PBList(2).Visible)
                                                Assert.Equal(p.Form.updVSPAngle.Value, CDec(qp.TXTVSP.Text))
                                            End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' The quick plot's print preview: one A4 page (at a hundredth of an inch a pixel) on which the plan shows Alpha's
    ''' work curve in its colour; the preview's Print button prints the page (here to a file); the 3-D view is back in
    ''' the main window after the plot closes.
    ''' </summary>
    <Fact>
    Public Sub QuickPlotPrintPreviewDrawsThePage()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            ProjectMD(p, 500)
            Dim page As Drawing.Bitmap = Nothing, printed As String = Path.Combine(p.Folder, "QuickPlot.ps")
            QuickPlot(p, Function(f)
                             If TypeOf f IsNot PrintPreviewDialog Then Return False
                             Dim d As PrintPreviewDialog = CType(f, PrintPreviewDialog)
                             Dim pages = CType(GetType(PrintPreviewControl).GetField("page_infos", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d.PrintPreviewControl), Drawing.Printing.PreviewPageInfo())
                             If pages Is Nothing OrElse pages.Length = 0 Then Return True
                             Assert.Single(pages)
                             page = New Drawing.Bitmap(pages(0).Image)
                             d.Document.PrinterSettings.PrintToFile = True
                             d.Document.PrinterSettings.PrintFileName = printed
                             Dim bar As ToolBar = d.Controls.OfType(Of ToolBar)().First()
                             GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {New ToolBarButtonClickEventArgs(bar.Buttons(0))})
                             d.DialogResult = DialogResult.Cancel
                             Return True
                         End Function, Sub(qp) qp.Button6.PerformClick())
            Assert.Equal(New Drawing.Size(827, 1169), page.Size)
            Assert.StartsWith("%!PS", IO.File.ReadAllText(printed))
            Dim colour As Drawing.Color = Drawing.Color.FromArgb(-CurXSurveys("1").LineColor)
            Dim near As Integer = 0
            For x = 0 To page.Width - 1 Step 2
                For y = 0 To page.Height - 1 Step 2
                    Dim c As Drawing.Color = page.GetPixel(x, y)
                    If Math.Abs(CInt(c.R) - colour.R) + Math.Abs(CInt(c.G) - colour.G) + Math.Abs(CInt(c.B) - colour.B) < 60 Then near += 1
                Next
            Next
            Assert.True(near > 20, near & " points of the curve's colour " & colour.ToString)
            ' The section's depth axis runs down the page's lower part, at its left (the plan was drawn over the section).
            Assert.Contains(True, From x In Enumerable.Range(0, page.Width \ 4) Select Enumerable.Range(page.Height * 6 \ 10, page.Height \ 10).All(Function(y) page.GetPixel(x, y).GetBrightness < 0.3))
            Assert.Equal("TabPage3D", p.Form.Picture0.Parent.Name)
        End Using
    End Sub

    ''' <summary>
    ''' The quick plot's casing overlay: a right click on Casing opens the casing editor of the work curve, a casing
    ''' added there is kept in the file; ticked, the casing list on the plot shows it. Quick Plot closed and opened again,
    ''' Casing ticked draws the casing with its shoe mark.
    ''' </summary>
    <Fact>
    Public Sub QuickPlotCasingListShowsTheWorkCurvesCasing()
        Using p As New TestProject
            Dim file As String = OpenTwoWells(p)
            ProjectMD(p, 500)
            Dim title As String = Nothing
            QuickPlot(p, Function(f)
                             If TypeOf f IsNot Casing Then Return False
                             title = f.Text
                             CType(f, Casing).AddCasing.PerformClick()
                             f.DialogResult = DialogResult.OK
                             Return True
                         End Function, Sub(qp)
                                           GetType(QP_frmPlot).GetMethod("chkCasing_MouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(qp, {qp.chkCasing, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
                                           qp.chkCasingList.Checked = True
                                           Dim list As PBPrintCtrl = QP_QuickPlotComponents.PBList(1)
                                           Assert.True(list.Visible)
                                           Assert.Equal({"20", "0", "30"}, list.tblData.Rows(0).ItemArray.Take(3).Select(Function(v) CStr(v)))
                                       End Sub)
            Assert.Equal("Casing Editor For Curve ""Actual""", title)
            Dim row As DataRow = ImportTests.Rows("tblWellPathCasing").Single
            Assert.Equal({1.0, 30}, {CDbl(row("Well_ID")), CDbl(row("Set Depth"))})
            ' Its close set the casings' own flags to the chart's casing-label switch (off); the well's tick decides. Then the
            ' section's and the plan's Auto; the plan's border caption is drawn anew with the plan's new scale.
            Dim fit, planFit As Drawing.PointF, captions As Integer
            QuickPlot(p, Function(f) False, Sub(qp)
                                                qp.chkCasing.Checked = True : qp.ActiveControl = qp.MaxTVD : qp.MaxTVD.Text = "100" : qp.ActiveControl = qp.TXTVSP
                                                Using vs As Drawing.Bitmap = PlotTests.Snap(qp.VertsecPic)
                                                    Dim ys As Integer = CInt(vs.Height * MyGraphs.VertOffPt.Y + (30 - MyGraphs.MaxTVD) * MyGraphs.Vscaler)
                                                    Assert.True(vs.GetPixel(CInt(vs.Width * MyGraphs.VertOffPt.X) - 5, ys - 2).GetBrightness < 0.2)
                                                End Using
                                                qp.btnVertAuto.PerformClick() : fit = MyGraphs.VertOffPt
                                                AddHandler qp.XYBorder.Invalidated, Sub() captions += 1
                                                qp.btnHorzAuto.PerformClick() : planFit = MyGraphs.XYOFFPT
                                            End Sub)
            Assert.NotEqual(0, captions)
            ' Opened again under the pointer, the section and the plan are as Auto left them (the section's axis below the
            ' picture): Alpha's station at 2000 ft where Auto drew it.
            QuickPlot(p, Function(f) False, Sub(qp)
                                                Dim px = Function(f As Drawing.PointF) New Drawing.Point(CInt(qp.XYPLOTPic.Width * f.X), CInt(qp.XYPLOTPic.Height * f.Y))
                                                Assert.Equal(fit, MyGraphs.VertOffPt) : Assert.Equal(px(planFit), px(MyGraphs.XYOFFPT))
                                                Using vs As Drawing.Bitmap = PlotTests.Snap(qp.VertsecPic)
                                                    Dim s As Surveys.Survey = CurXSurveys("1").XSurvey(2), k As Single = MyGraphs.Vscaler
                                                    Dim x As Integer = CInt(vs.Width * fit.X + s.VS * k), y As Integer = CInt(vs.Height * fit.Y + (s.TVD - MyGraphs.MaxTVD) * k)
                                                    Assert.Contains(True, From dx In Enumerable.Range(-2, 5) From dy In Enumerable.Range(-2, 5) Let c = vs.GetPixel(x + dx, y + dy) Select c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80)
                                                End Using
                                            End Sub, Sub(qp) GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(qp.XYPLOTPic, {New MouseEventArgs(MouseButtons.None, 0, 100, 100, 0)}))
        End Using
    End Sub

    ''' <summary>The quick plot's magnetics panel with no current curve: filled, for today, at the project's origin.</summary>
    <Fact>
    Public Sub QuickPlotMagneticsWithoutACurrentCurve()
        Using p As New TestProject
            OpenTwoWells(p)
            QuickPlot(p, Function(f) False, Sub(qp)
                                                indexCurrentCurve = -1 : qp.chkMagnetics.Checked = True
                                                Assert.StartsWith("---MAGNETICS INFORMATION---", QP_QuickPlotComponents.RTBList(1).Text)
                                            End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' The quick plot's traveling cylinder on the screen: TC draws its rings centred in its box, which spans the plot's
    ''' pane, and the outer ring's foot is seen there (the main window's navigator, docked at the box's foot, hid it). P-VH
    ''' then shows the plan and section as the plot opened with them (the TC view had taken the section's plot away).
    ''' </summary>
    <Fact>
    Public Sub QuickPlotTravelingCylinderShowsItsRings()
        Using p As New TestProject
            OpenTwoWells(p)
            QuickPlot(p, Function(f) False, Sub(qp)
                                                Dim opened() As Drawing.Rectangle = {qp.XYBorder.Bounds, qp.VertBorder.Bounds}
                                                qp.ButTC.PerformClick()
                                                Application.DoEvents()
                                                Dim tc As PictureBox = qp.TCPic, r As Integer = CInt(0.85 * Math.Min(tc.Width, tc.Height) / 2)
                                                Assert.Equal(qp.VertsecPic.Height, tc.Height)
                                                Using bmp As New Drawing.Bitmap(tc.Width, tc.Height), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                                                    g.CopyFromScreen(tc.PointToScreen(Drawing.Point.Empty), Drawing.Point.Empty, bmp.Size)
                                                    Assert.Contains(True, From dy In Enumerable.Range(-3, 7) Let c = bmp.GetPixel(tc.Width \ 2 - 10, tc.Height \ 2 + r + dy) Select c.B > 200 AndAlso c.B - c.R > 60)
                                                End Using
                                                ' The pointer within the rings, up and right of their centre, brings up the pop-up.
                                                GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tc, {New MouseEventArgs(MouseButtons.None, 0, tc.Width \ 2 + r * 2 \ 3, tc.Height \ 2 - r * 2 \ 3, 0)})
                                                Dim popup As QP_frmLogData = Application.OpenForms.OfType(Of QP_frmLogData).SingleOrDefault
                                                Assert.True(popup IsNot Nothing AndAlso popup.Visible, tc.Size.ToString)
                                                popup.Hide()
                                                ' Stepped up past the curve's top (As drilled: stations from 0), the window keeps a full step; on the plan, with none, a step does nothing.
                                                Dim s As Double = CDbl(qp.lblStep.Text)
                                                qp.radAsDrilled.Checked = True : qp.txtfromMD.Text = CStr(s / 2) : qp.txtToMD.Text = CStr(s * 1.5)
                                                qp.Button12.PerformClick()
                                                Assert.Equal({"0", CStr(s)}, {qp.txtfromMD.Text, qp.txtToMD.Text})
                                                Dim plan As Integer = indexProposalCurve : indexProposalCurve = -1
                                                qp.radRefPlan.Checked = True : qp.Button7.PerformClick() : indexProposalCurve = plan
                                                ' Proximity pressed again while its window is open, with more pages than eleven (as the real-time start leaves): once it closes, the main window has all its tabs back.
                                                Dim tabs As Integer = p.Form.RightTab.TabPages.Count
                                                qp.Button13.PerformClick() : qp.Button13.PerformClick()
                                                p.Form.RightTab.FindForm.Close()
                                                Assert.Equal(tabs, p.Form.RightTab.TabPages.Count)
                                                ' Circular clips the 3-D box to the ring, the box rebuilt with its move buttons.
                                                qp.radCircular.Checked = True
                                                Assert.True(QP_QuickPlotComponents.PBList(3).Region.IsVisible(tc.Width \ 2, tc.Height \ 2))
                                                qp.butPVH.PerformClick()
                                                Assert.Same(qp.VertBorder, qp.VertsecPic.Parent)
                                                Assert.Equal(opened, {qp.XYBorder.Bounds, qp.VertBorder.Bounds})
                                            End Sub)
        End Using
    End Sub
End Class
