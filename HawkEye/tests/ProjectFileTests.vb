Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.TreeView

''' <summary>
''' The desktop planner's project files on the SQL Server stand-in: open, new, backup, export, merge, send to a server,
''' the project tree and its menus, save and exit, the geodetic database kept at start.
''' </summary>
Public Class ProjectFileTests

    ''' <summary>
    ''' Answers the modal windows of a TestProject as the user would: each window that a queued answer fits gets that
    ''' answer (fields typed in, a button clicked, a file name chosen); any other is kept in Shown and closed, or answered
    ''' with the fixture's Answer button. It takes over from the fixture's own closer while it is in use.
    ''' </summary>
    Private NotInheritable Class Answers
        Implements IDisposable
        Private ReadOnly P As TestProject
        Private ReadOnly Closer As Timer
        Private ReadOnly Queue As New List(Of Func(Of Form, Boolean))
        Private ReadOnly Done As New HashSet(Of Form)
        Private WithEvents Tick As New Timer With {.Interval = 100}

        Public Sub New(ByVal Project As TestProject)
            P = Project
            Closer = CType(GetType(TestProject).GetField("_Closer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P), Timer)
            Closer.Stop()
            Tick.Start()
        End Sub

        ''' <summary>The next file dialog gets FileName.</summary>
        Public Sub File(ByVal FileName As String)
            Queue.Add(Function(f)
                          Dim d As Object = f.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
                          If TypeOf d IsNot FileDialog Then Return False
                          Dim fd = GetType(FileDialog)
                          CType(fd.GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d), ComboBox).Text = FileName
                          Dim b As Button = CType(fd.GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d), Button)
                          f.BeginInvoke(Sub() b.PerformClick())
                          Return True
                      End Function)
        End Sub

        ''' <summary>The next window of type FormName gets the texts (control name, text pairs), then its button Click is clicked.</summary>
        Public Sub Fill(ByVal FormName As String, ByVal Click As String, ByVal ParamArray Texts() As String)
            Queue.Add(Function(f)
                          If f.Name <> FormName AndAlso f.GetType.Name <> FormName Then Return False
                          For i As Integer = 0 To Texts.Length - 1 Step 2
                              Dim c As Control = f.Controls.Find(Texts(i), True).Single
                              If TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton Then CallByName(c, "Checked", CallType.Let, CBool(Texts(i + 1))) Else c.Text = Texts(i + 1)
                          Next
                          Dim b As Button = CType(f.Controls.Find(Click, True).Single, Button)
                          f.BeginInvoke(Sub() b.PerformClick())
                          Return True
                      End Function)
        End Sub

        ''' <summary>The next window titled Title is answered by Answer.</summary>
        Public Sub [Do](ByVal Title As String, ByVal Answer As Action(Of Form))
            Queue.Add(Function(f)
                          If f.Text <> Title Then Return False
                          Answer(f)
                          Return True
                      End Function)
        End Sub

        Private Sub Tick_Tick(sender As Object, e As EventArgs) Handles Tick.Tick
            For Each o As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible AndAlso Not Done.Contains(x)).ToArray
                Done.Add(o)
                Dim a = Queue.FirstOrDefault(Function(q) q(o))
                If a IsNot Nothing Then Queue.Remove(a) : Continue For
                Dim fi = o.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                P.Shown.Add(o.Text & If(fi Is Nothing, "", ": " & CStr(fi.GetValue(o))))
                Dim b As Button = If(P.Answer Is Nothing, Nothing, o.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = P.Answer))
                If b IsNot Nothing Then o.BeginInvoke(Sub() b.PerformClick()) Else o.BeginInvoke(Sub() o.Close())
            Next
        End Sub

        ''' <summary>True when every queued answer was used.</summary>
        Public ReadOnly Property AllUsed As Boolean
            Get
                Return Queue.Count = 0
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Tick.Stop()
            Closer.Start()
        End Sub
    End Class

    ''' <summary>The tree under Node, one line a node, indented by depth.</summary>
    Private Shared Function Tree(ByVal Node As SmartItem, Optional ByVal Depth As Integer = 0) As String
        Dim s As String = New String(" "c, Depth * 2) & Node.Text & " [" & Convert.ToString(Node.Tag) & "]" & vbLf
        For Each c As SmartItem In Node.Items
            s &= Tree(c, Depth + 1)
        Next
        Return s
    End Function

    ''' <summary>The fixture's Open, on a form whose 3D scene also holds the rig that the program's start makes.</summary>
    Private Shared Function Open(ByVal p As TestProject, ByVal Name As String) As String
        ' A new main window has no project open yet, as at the program's start (not the one of the test before).
        If p.Form.SmartTreeView1.Items.Count = 0 Then CurProject = Nothing
        Return p.Open(Name)
    End Function

    ''' <summary>A private member of the main form, as its menus and start reach it.</summary>
    Private Shared Function Run(ByVal f As Form3D, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        Return GetType(Form3D).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).Invoke(f, Args)
    End Function

    ''' <summary>
    ''' New from the File menu: the template copied to the name the user gives (the extension added), and opened with its
    ''' field and project; the section keeps no label or projection of the file open before (Alpha's casing, the MD
    ''' projection of its work curve, gone from the legend).
    ''' </summary>
    <Fact>
    Public Sub NewProjectFileFromTheTemplate()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("INSERT INTO tblWellPathCasing (Well_ID, Size, [Top Depth], [Set Depth]) VALUES (1, @s, 0, @d)", con)
                cmd.Parameters.AddWithValue("@s", "20") : cmd.Parameters.AddWithValue("@d", 600)
                con.Open() : cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO SURVEYS (Well_ID, MD, Inc, AZIMUTH) VALUES (1, 0, 0, 0), (1, @d, 0, 0)" : cmd.ExecuteNonQuery()
            End Using
            p.Form.OpenHawkEyeFile(alpha)
            p.Form.chkMDAutoCalc2.Checked = True
            Dim mdProjection = Function() p.Form.TChartVSP.Chart.Series.Cast(Of Steema.TeeChart.Styles.Series).Count(Function(s) s.Visible AndAlso s.Title = "MD Projection")
            Assert.Equal(1, mdProjection())
            Dim casingLabels = Function() p.Form.TChartVSP.Chart.Tools.OfType(Of Steema.TeeChart.Tools.Annotation).Count(Function(t) t.Text.StartsWith("CSG."))
            Assert.Equal(1, casingLabels())
            a.File(Path.Combine(p.Folder, "Beta"))
            p.Form.NewDatabase.PerformClick()
            Assert.Equal(0, casingLabels())
            Assert.Equal(0, mdProjection())
            Dim beta As String = Path.Combine(p.Folder, "Beta.HawkEye.mdf")
            Assert.True(File.Exists(beta))
            Assert.Equal(beta, HawkEyeFilePath)
            Assert.Equal("Beta.HawkEye.mdf", p.Root.Text)
            Assert.Equal("Beta", p.Root.Items(0).Text)
            Assert.True(a.AllUsed AndAlso p.Shown.Count = 0, String.Join(vbLf, p.Shown))
        End Using
    End Sub

    ''' <summary>
    ''' Open from the ribbon (twice, the file listed once), then from the recent files list and the recent projects list:
    ''' each opens its file, and the lists show the newest file and project on top; Alpha's target is read from Alpha, not
    ''' from the file open before, and the edit panel left open on Beta's target is closed. The ribbon's first target is
    ''' the open file's: none once Beta has no target.
    ''' </summary>
    <Fact>
    Public Sub OpenFromTheRibbonAndTheRecentLists()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha"), beta As String = Open(p, "Beta")
            IndTarget = 1
            p.Form.mnuAdjustTarget.PerformClick()                  ' Beta's target in its edit panel, left open, clear of the ribbon's menus
            Assert.False(p.Form.EDITTARGETGROUP.Bounds.IntersectsWith(p.Form.c1Ribbon1.Bounds))
            For Each k In {1, 2}
                a.File(alpha)
                p.Form.OpenHawkDB.PerformClick()
            Next
            Assert.Equal("Alpha.HawkEye.mdf", p.Root.Text)
            Assert.False(CBool(GetType(Control).GetField("is_visible", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(p.Form.EDITTARGETGROUP)))
            Assert.Equal("Alpha Target", p.Form.XTARGETS(1).TargetInfo.NAME)
            Assert.Equal("Alpha Target", p.Form.rbFirstTarget.Text)
            Using con As New Data.SqlClient.SqlConnection(strSQLLocalDB & beta), cmd As New Data.SqlClient.SqlCommand("DELETE FROM TARGETS", con)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            Dim files = p.Form.rbRecentFiles.DropDownItems.Cast(Of ToolStripItem).ToArray
            Assert.Equal({alpha, beta}, files.Take(2).Select(Function(i) i.Text).ToArray)
            files(1).PerformClick()
            Assert.Equal("Beta.HawkEye.mdf", p.Root.Text)
            Assert.Equal("", p.Form.rbFirstTarget.Text)
            Assert.Equal(beta, p.Form.rbRecentFiles.DropDownItems(0).Text)
            Dim projects = p.Form.rbRecentProjects.DropDownItems.Cast(Of ToolStripItem).ToArray
            Assert.Equal({"Beta", "Alpha"}, projects.Take(2).Select(Function(i) i.Text).ToArray)
            projects(1).PerformClick()
            Assert.Equal(alpha, HawkEyeFilePath)
            Assert.Equal("Alpha.HawkEye.mdf", p.Root.Text)
            Assert.Equal("Alpha", CurProject.Project_Name)
            Assert.True(a.AllUsed AndAlso p.Shown.Count = 0, String.Join(vbLf, p.Shown))
        End Using
    End Sub

    ''' <summary>The first column of Query's rows in the project file FileName, read through the stand-in.</summary>
    Private Shared Function Column(ByVal FileName As String, ByVal Query As String) As String()
        Using con As New Data.SqlClient.SqlConnection(strSQLLocalDB & FileName), cmd As New Data.SqlClient.SqlCommand(Query, con)
            con.Open()
            Dim l As New List(Of String)
            Using r = cmd.ExecuteReader
                While r.Read
                    l.Add(Convert.ToString(r(0)))
                End While
            End Using
            Return l.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Merge from the File menu: the fields and projects of a second file are added to the open one and shown; the merged
    ''' project, never opened, offers only Delete This Project on its menu, which takes it out of the file. Merged again, it
    ''' opens from the tree on its own structure and slot (their IDs in the second file are the open project's), with the
    ''' formations of its well and structure, its well's casing, and its target line and target on its own plan; a third
    ''' merge leaves it open.
    ''' </summary>
    <Fact>
    Public Sub MergeASecondProjectFile()
        Using p As New TestProject, a As New Answers(p)
            Dim beta As String = Open(p, "Beta")
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("INSERT INTO tblWellpathFormation (Struct_ID, Name, [Top], Bottom) SELECT MIN(Well_ID), 'Chalk', 100, 200 FROM survinfo", con)
                con.Open() : cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO tblStructFormation (Struct_ID, Name, [Top], Bottom) SELECT MIN(Struct_ID), 'Clay', 0, 100 FROM Struct" : cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO tblWellPathCasing (Well_ID, Size, [Top Depth], [Set Depth]) SELECT MIN(Well_ID), '13 3/8', 0, 600 FROM survinfo" : cmd.ExecuteNonQuery()
            End Using
            Dim alpha As String = Open(p, "Alpha")
            Using con As New Data.SqlClient.SqlConnection(strSQLLocalDB & beta), cmd As New Data.SqlClient.SqlCommand("INSERT INTO survinfo (Slot_ID, Wellpath_NAME, SurveyType, AutoCadColor, parent_well_id, int2) SELECT Slot_ID, 'GC-0 Original', 'GCURVE', AutoCadColor, Well_ID, Well_ID FROM survinfo WHERE SurveyType = 'PROPOSAL'; UPDATE TARGETS SET Field10 = (SELECT Well_ID FROM survinfo WHERE SurveyType = 'PROPOSAL')", con)
                con.Open() : cmd.ExecuteNonQuery()
                ' The casing of a deleted curve stays behind, not on the merged well that takes its old ID.
                cmd.CommandText = "INSERT INTO tblWellPathCasing (Well_ID, Size, [Top Depth], [Set Depth]) SELECT MAX(Well_ID) + 1, '7', 0, 900 FROM survinfo" : cmd.ExecuteNonQuery()
            End Using
            a.File(beta)
            p.Form.MergeHawkeyeDatabases.PerformClick()
            Assert.Equal({"1 project(s) merged into the current file."}, p.Shown.Select(Function(s) s.Substring(s.IndexOf(":") + 2)).ToArray)
            Assert.Equal({"Alpha", "Beta"}, Column(alpha, "SELECT Project_Name FROM tblProjects ORDER BY Project_Name"))
            Assert.Equal({"Alpha", "Beta"}, Column(alpha, "SELECT Field_Name FROM WinField ORDER BY Field_Name"))
            Assert.Equal({"13 3/8"}, Column(alpha, "SELECT Size FROM tblWellPathCasing"))
            Assert.Equal({"Alpha", "Beta"}, p.Root.Items.Cast(Of SmartItem).Select(Function(n) n.Text).OrderBy(Function(t) t).ToArray)
            p.Answer = "Yes"
            Expand(Find(p, "Beta", "FIE"))
            Menu(p, Find(p, "Beta", "PRO"), "mnuDeleteThisProject")
            Assert.Equal({"mnuDeleteThisProject"}, p.Form.ContextMenuForProject.Items.Cast(Of ToolStripItem).Where(Function(i) i.Available).Select(Function(i) i.Name).ToArray)
            Assert.Equal({"Alpha"}, Column(alpha, "SELECT Project_Name FROM tblProjects"))
            a.File(beta)
            p.Form.MergeHawkeyeDatabases.PerformClick()
            Expand(All(p.Root).Last(Function(n) n.Text = "Beta"))
            Expand(Find(p, "Beta", "PRO"))
            Assert.Equal("Beta", CurProject.Project_Name)
            Dim slot As String = Column(alpha, "SELECT l.Slot_ID FROM Slots l JOIN tblprojectitems i ON i.StructID = l.Struct_ID JOIN tblProjects p ON p.ProjectID = i.ProjectID WHERE p.Project_Name = 'Beta'").Single
            Assert.Equal({slot, slot}, {CStr(CurProject.LastDrillingSite), Column(alpha, "SELECT s.Slot_Reference FROM Struct s JOIN tblProjects p ON p.LastStructure = s.Struct_ID WHERE p.Project_Name = 'Beta'").Single})
            Assert.Equal({"Clay"}, Column(alpha, "SELECT f.Name FROM tblStructFormation f JOIN tblProjects p ON p.LastStructure = f.Struct_ID WHERE p.Project_Name = 'Beta'"))
            Assert.Equal("Chalk", Lithology_Data.GetFormation(150, 0, 0))
            Assert.Equal({"13 3/8"}, Enumerable.Range(1, curXCasings.Count).Select(Function(i) curXCasings(i).CasingSizes).Where(Function(c) c <> "").ToArray)
            Assert.Equal({"0", "0"}, Column(alpha, "SELECT w.int2 - w.parent_well_id FROM survinfo w JOIN tblProjects p ON p.LastDrillingSite = w.Slot_ID WHERE p.Project_Name = 'Beta' AND w.SurveyType = 'GCURVE' UNION ALL " &
                                           "SELECT t.Field10 - w.Well_ID FROM TARGETS t JOIN survinfo w ON w.Slot_ID = t.SLOT_Assigned JOIN tblProjects p ON p.LastDrillingSite = w.Slot_ID WHERE p.Project_Name = 'Beta' AND w.SurveyType = 'PROPOSAL'"))
            Dim projectID As Integer = CurProject.Project_ID
            a.File(beta)
            p.Form.MergeHawkeyeDatabases.PerformClick()
            Assert.Equal(projectID, CurProject.Project_ID)             ' the merge reopens the project open from the tree
            Assert.True(a.AllUsed)
        End Using
    End Sub

    ''' <summary>
    ''' Back up, save as and export from the File menu, on a file that holds two projects (merged in): the backup and the
    ''' new file hold both, the export only the open one; the open file stays open.
    ''' </summary>
    <Fact>
    Public Sub BackUpSaveAsAndExport()
        Using p As New TestProject, a As New Answers(p)
            Dim beta As String = Open(p, "Beta"), alpha As String = Open(p, "Alpha")
            a.File(beta)
            p.Form.MergeHawkeyeDatabases.PerformClick()
            p.Form.rbBackupDB.PerformClick()
            Dim backup As String = Directory.GetFiles(p.Folder, "Alpha_*.HawkEye.mdf").Single
            Assert.Matches("Alpha_\d{8}_\d{4}\.HawkEye\.mdf$", backup)
            Dim copy As String = Path.Combine(p.Folder, "Copy.HawkEye.mdf"), export As String = Path.Combine(p.Folder, "Export.HawkEye.mdf")
            a.File(copy)
            p.Form.rbSaveAsNewFile.PerformClick()
            a.File(export)
            p.Form.SaveCurrentProject.PerformClick()
            Assert.Equal({"Alpha", "Beta"}, Column(backup, "SELECT Project_Name FROM tblProjects ORDER BY Project_Name"))
            Assert.Equal({"Alpha", "Beta"}, Column(copy, "SELECT Project_Name FROM tblProjects ORDER BY Project_Name"))
            Assert.Equal({"Alpha"}, Column(export, "SELECT Project_Name FROM tblProjects"))
            Assert.Equal({"Alpha"}, Column(export, "SELECT Field_Name FROM WinField"))
            Assert.Equal({"Alpha"}, Column(export, "SELECT Structure_Name FROM Struct"))
            Assert.Equal(alpha, HawkEyeFilePath)
            Assert.True(a.AllUsed)
            Assert.Equal({"Successfully back up current database file to " & backup, "Successfully saved current data file to " & copy,
                          "Successfully exported current project to " & export}, p.Shown.Skip(1).Select(Function(s) s.Substring(s.IndexOf(":") + 2)).ToArray)
        End Using
    End Sub

    ''' <summary>Node and every node under it.</summary>
    Friend Shared Iterator Function All(ByVal Node As SmartItem) As IEnumerable(Of SmartItem)
        Yield Node
        For Each c As SmartItem In Node.Items
            For Each d In All(c)
                Yield d
            Next
        Next
    End Function

    ''' <summary>The user opens Node (its + clicked): the program fills it, then it shows its items.</summary>
    Private Shared Sub Expand(ByVal Node As SmartItem)
        GetType(SmartItem).GetMethod("OnExpandedChanging", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Node, Nothing)
        Node.Expanded = True
    End Sub

    ''' <summary>The user right-clicks Node and picks the menu item Item of the menu the program gives it.</summary>
    Private Shared Sub Menu(ByVal p As TestProject, ByVal Node As SmartItem, ByVal Item As String)
        p.Form.SmartTreeView1.ContextMenuStrip = Nothing
        Run(p.Form, "SmartTreeView1_ItemMouseDown", p.Form.SmartTreeView1, New SmartItemMouseEventArgs(Node, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
        CType(p.Form.SmartTreeView1.ContextMenuStrip.Items(Item), ToolStripMenuItem).PerformClick()
    End Sub

    ''' <summary>The node of the tree whose text is Text (and, with Kind, whose tag starts so).</summary>
    Private Shared Function Find(ByVal p As TestProject, ByVal Text As String, Optional ByVal Kind As String = "") As SmartItem
        Return All(p.Root).First(Function(n) n.Text = Text AndAlso Convert.ToString(n.Tag).StartsWith(Kind))
    End Function

    ''' <summary>
    ''' The open file gets structure Pad B (E 1000, N 2000) from the project's menu, then slot B-1 (E 1010, N 2020) in it from
    ''' the structure's menu, with a survey curve and a plan.
    ''' </summary>
    Private Shared Sub AddPadB(ByVal p As TestProject, ByVal a As Answers)
        a.Fill("frmStructEditor", "btnOK", "txtName", "Pad B", "txtEasting", "1000", "txtNorthing", "2000", "txtElevation", "10")
        Menu(p, Find(p, "Alpha", "PRO"), "mnuProCreateNewStruct")
        Expand(Find(p, "Pad B", "STR"))
        a.Fill("frmSlotEditor", "btnOK", "txtName", "B-1", "txtEasting", "1010", "txtNorthing", "2020", "txtSurveyCurveName", "B-1 Survey", "txtPropCurveName", "B-1 Plan")
        Menu(p, Find(p, "Pad B", "STR"), "mnuAddNewSlot")
    End Sub

    ''' <summary>The user opens every closed node of the tree that has not been filled, the new ones too.</summary>
    Private Shared Sub ExpandAll(ByVal p As TestProject)
        Do
            Dim closed = All(p.Root).Where(Function(n) Not n.Expanded AndAlso n.Items.Count = 1 AndAlso n.Items(0).Text = "" AndAlso n.Items(0).Items.Count = 0).ToArray
            If closed.Length = 0 Then Exit Do
            For Each n In closed
                Expand(n)
            Next
        Loop
    End Sub

    ''' <summary>The tree as the user reads it: one line a node, "kind name", indented by depth.</summary>
    Private Shared Function Outline(ByVal p As TestProject) As String
        Return String.Join(vbLf, From n In All(p.Root) Let d = Depth(n) Select New String(" "c, d * 2) & Convert.ToString(n.Tag).Split("`"c)(0) & " " & n.Text)
    End Function

    Private Shared Function Depth(ByVal n As SmartItem) As Integer
        Return If(n.ParentItem Is Nothing, 0, 1 + Depth(n.ParentItem))
    End Function

    ''' <summary>
    ''' The project tree filled from the file: a structure and a slot with its curves made through the tree's menus, and a
    ''' curve made from a list on Alpha's curve menu into that other structure's slot (checked there, Alpha's curves left on
    ''' their nodes), then the file opened again: the field, project, structures, slots, curves and targets come back from it,
    ''' and a right click on each kind of node gives that kind's menu. The open project's node is the one ticked and bold.
    ''' </summary>
    <Fact>
    Public Sub TheTreeShowsTheFile()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            Clipboard.SetText(String.Join(vbCr, "0" & vbTab & "0" & vbTab & "0", "1000" & vbTab & "10" & vbTab & "45"))
            a.Fill("AddNewWellPath", "btnOK", "txtName", "B-1 Listed", "cmbSlot", "B-1")
            Dim actual As SmartItem = Find(p, "Actual", "CUR")
            Menu(p, actual, "mnuCreateCurveFromList")
            Assert.True(CurXSurveys(CStr(CurveID(p, "B-1 Listed"))).CheckBoxCurve.Checked)
            Assert.Same(actual, Find(p, "Actual", "CUR"))
            p.Form.OpenHawkEyeFile(alpha)
            ExpandAll(p)
            Assert.Equal(String.Join(vbLf, "ROO Alpha.HawkEye.mdf", "  FIE Alpha", "    PRO Alpha", "      STR Alpha", "        SLO Alpha",
                                     "          CUR Actual", "          CUR Plan", "          TAL Alpha Target (5000.00)", "      STR Pad B",
                                     "        SLO B-1", "          CUR B-1 Survey", "          CUR B-1 Plan", "          CUR B-1 Listed", "        SLO Default Slot",
                                     "          CUR Actual", "          CUR Plan"), Outline(p))
            Assert.Equal({"1010"}, Column(alpha, "SELECT Easting FROM Slots WHERE Slot_Name = 'B-1' AND Northing = 2020"))
            For Each k In {New With {.Node = Find(p, "Alpha", "PRO"), .Menu = p.Form.ContextMenuForProject}, New With {.Node = Find(p, "Pad B", "STR"), .Menu = p.Form.ContextMenuForStruct},
                           New With {.Node = Find(p, "B-1", "SLO"), .Menu = p.Form.ContextMenuSlotNode}, New With {.Node = Find(p, "B-1 Survey", "CUR"), .Menu = p.Form.ContextMenuForWorkCurve}}
                Run(p.Form, "SmartTreeView1_ItemMouseDown", p.Form.SmartTreeView1, New SmartItemMouseEventArgs(k.Node, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
                Assert.Same(k.Menu, p.Form.SmartTreeView1.ContextMenuStrip)
            Next
            ' A second project of the field and one of a second field: the open project is the one ticked and bold, after the file's open and after each open from the tree.
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("INSERT INTO WinField (Field_Name, DatabaseID) VALUES ('Beta', 2); " &
                    "INSERT INTO tblProjects (FieldID, Project_Name, NorthRef, LenUnit, GEOMAGNETICS) SELECT FieldID, 'Alpha South', NorthRef, LenUnit, GEOMAGNETICS FROM tblProjects UNION ALL SELECT (SELECT MAX(Field_ID) FROM WinField), 'Beta', NorthRef, LenUnit, GEOMAGNETICS FROM tblProjects", con)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            p.Form.NormalTreeviewFont = p.Form.SmartTreeView1.Font : p.Form.BoldTreeviewFont = New Drawing.Font(p.Form.SmartTreeView1.Font, Drawing.FontStyle.Bold)     ' as the start sets them
            p.Form.OpenHawkEyeFile(alpha)
            Expand(Find(p, "Beta", "FIE"))
            For Each name In {"Alpha", "Alpha South", "Beta", "Alpha"}
                If name <> CurProject.Project_Name Then Expand(Find(p, name, "PRO"))
                Assert.Equal({name & " True True"}, All(p.Root).Where(Function(n) Convert.ToString(n.Tag).StartsWith("PRO") AndAlso (n.Checked OrElse n.Font IsNot Nothing AndAlso n.Font.Bold)).Select(Function(n) n.Text & " " & n.Checked & " " & n.Font.Bold).ToArray)
            Next
            Assert.True(a.AllUsed AndAlso p.Shown.Count = 0, String.Join(vbLf, p.Shown))
        End Using
    End Sub

    ''' <summary>
    ''' Edit project from the project's menu, to true north keeping the curves' azimuths: the project and every curve of it
    ''' that is loaded take the new north reference in the file, and the project is opened again with it; a new name alone
    ''' shows in the tree at once.
    ''' </summary>
    <Fact>
    Public Sub EditProjectRewritesTheNorthReference()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            Dim loaded As String = String.Join(",", Enumerable.Range(1, CurXSurveys.Count).Select(Function(i) CurXSurveys(i).Well_ID))
            Assert.Contains(CStr(Find(p, "B-1 Plan", "CUR").Tag).Split("`"c)(1), loaded.Split(","c))
            a.Fill("AddNewProject", "btnOK", "txtName", "Alpha East", "chkTrueNorth", "True", "chkKeepCurAzms", "True")
            Menu(p, Find(p, "Alpha", "PRO"), "mnuEditProject")
            Assert.Equal({"-1"}, Column(alpha, "SELECT NorthRef FROM tblProjects WHERE Project_Name = 'Alpha East'"))
            Assert.Equal({"-1"}, Column(alpha, "SELECT DISTINCT NorthReference FROM survinfo WHERE Well_ID IN (" & loaded & ")"))
            Assert.Equal(-1, CurProject.NorthRef)
            a.Fill("AddNewProject", "btnOK", "txtName", "Alpha West")
            Menu(p, Find(p, "Alpha East", "PRO"), "mnuEditProject")
            Assert.Equal("Alpha West", Find(p, "Alpha West", "PRO").Text)
            Assert.True(a.AllUsed AndAlso p.Shown.Count = 0, String.Join(vbLf, p.Shown))
        End Using
    End Sub

    ''' <summary>
    ''' Edit a structure, then take it out of the project from its menu: the file keeps the new name and position, the
    ''' structure leaves the project (not the field) and its node the tree; the reference structure can not be taken out.
    ''' Toggle Lithology on its menu turns the lithologies on or off as the ribbon's Show Lithologies does.
    ''' </summary>
    <Fact>
    Public Sub EditAndRemoveAStructure()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            a.Fill("frmStructEditor", "btnOK", "txtName", "Pad C", "txtEasting", "1500")
            Menu(p, Find(p, "Pad B", "STR"), "mnuEditStruct")
            Assert.Equal({"1500"}, Column(alpha, "SELECT Struct_Easting FROM Struct WHERE Structure_Name = 'Pad C'"))
            Dim shown As Boolean = p.Form.rbShowLithologies.Checked
            Menu(p, Find(p, "Pad C", "STR"), "mnuToggleLithilogy")
            Assert.Equal({Not shown, Not shown}, {p.Form.rbShowLithologies.Checked, p.Form.mnuShowLithology.Checked})
            Menu(p, Find(p, "Alpha", "STR"), "mnuRemoveStructure")
            p.Answer = "Yes"
            Menu(p, Find(p, "Pad C", "STR"), "mnuRemoveStructure")
            Assert.Equal({"Alpha"}, Column(alpha, "SELECT Structure_Name FROM Struct s JOIN tblprojectitems i ON i.StructID = s.Struct_ID"))
            Assert.Equal({"Alpha", "Pad C"}, Column(alpha, "SELECT Structure_Name FROM Struct ORDER BY Structure_Name"))
            Assert.Equal({"Alpha"}, All(p.Root).Where(Function(n) CStr(n.Tag).StartsWith("STR")).Select(Function(n) n.Text).ToArray)
            Assert.Equal(2, p.Shown.Count)
            Assert.StartsWith("Remove Platform/Pad From Project: This Platform/Pad has the referenced Slot/Wellhead.", p.Shown(0))
            Assert.True(a.AllUsed)
        End Using
    End Sub

    ''' <summary>The Well_ID of the curve node named Name.</summary>
    Private Shared Function CurveID(ByVal p As TestProject, ByVal Name As String) As Integer
        Return CInt(CStr(Find(p, Name, "CUR").Tag).Split("`"c)(1))
    End Function

    ''' <summary>
    ''' A slot's menu: edit the slot, add a survey and a plan to it, make it the reference slot (stations added to its new
    ''' work curve start at the slot), paste a copied curve into it (and append it to a plan from the plan's menu), delete
    ''' another slot with its curves: each change is in the file and in the tree; the plan view labels each slot at its place.
    ''' </summary>
    <Fact>
    Public Sub SlotMenu()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            a.Fill("frmSlotEditor", "btnOK", "txtName", "B-1A", "txtEasting", "1030")
            Menu(p, Find(p, "B-1", "SLO"), "mnuEditSlotData")
            Assert.Equal({"B-1A"}, Column(alpha, "SELECT Slot_Name FROM Slots WHERE Easting = 1030 AND Northing = 2020"))
            ExpandAll(p)
            a.Fill("AddNewWellPath", "btnOK", "txtName", "B-1A ST")
            Menu(p, Find(p, "B-1A", "SLO"), "mnuAddNewWell")
            a.Fill("AddNewWellPath", "btnOK", "txtName", "B-1A Plan 2", "radProposal", "True")
            Menu(p, Find(p, "B-1A", "SLO"), "mnuAddNewWell")
            Assert.Equal({"SURVEY", "PROPOSAL"}, Column(alpha, "SELECT SurveyType FROM survinfo WHERE Wellpath_NAME IN ('B-1A ST', 'B-1A Plan 2') ORDER BY Well_ID"))
            Assert.Equal(1, CurProject.CurSlotReference)
            Menu(p, Find(p, "B-1A", "SLO"), "mnuSetReferenceSlot")
            Assert.Equal(3, CurProject.CurSlotReference)
            Assert.Equal(CurveID(p, "B-1 Survey"), indexWorkCurve)
            ' Stations added from the ribbon to the slot's new survey, made the work curve from its menu, start at the slot, 1030/2020
            ' from the origin, also when the surface station is added last, above the first one.
            Menu(p, Find(p, "B-1A ST", "CUR"), "mnuWorkSet")
            For Each st In {({"800", "5", "270"}), ({"0", "0", "0"})}
                a.Fill("AddSurvey", "btnOK", "txtMD", st(0), "txtInc", st(1), "txtAzm", st(2))
                Run(p.Form, "rbAddSurvey_Click", p.Form.rbAddSurvey, EventArgs.Empty)
            Next
            Assert.Equal({1030, 995.12, 2020, 2020}, CurXSurveys(CStr(indexWorkCurve)).XSurvey.Select(Function(s) Math.Round(s.EW, 2)).Concat(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Select(Function(s) Math.Round(s.NS, 2))))
            Dim say As String = Path.Combine(p.Folder, "b1.say")
            File.WriteAllLines(say, {"B-1 MWD", "1 0 0 0", "2 500 3.5 45", "3 1000 12.25 47.5"})
            SaveSetting(strAppName, "Form3DSettings", "SVYFolder", say)
            a.File(say)
            p.Form.ImportSAYfile.PerformClick()
            Assert.Equal(CStr(CurveID(p, "B-1 MWD")), CStr(p.Form.GridWellData.Tag))
            Menu(p, Find(p, "B-1 MWD", "CUR"), "mnuWorkTreeCopy")
            a.Fill("AddNewWellPath", "btnOK", "txtName", "B-1 MWD Copy")
            Menu(p, Find(p, "Default Slot", "SLO"), "mnuPasteCopiedCurve")
            Assert.Equal({"0", "500", "1000"}, Column(alpha, "SELECT MD FROM SURVEYS s JOIN survinfo i ON i.Well_ID = s.Well_ID WHERE i.Wellpath_NAME = 'B-1 MWD Copy' ORDER BY MD"))
            Assert.Equal({"B-1 MWD Copy"}, Find(p, "Default Slot", "SLO").Items.Cast(Of SmartItem).Select(Function(n) n.Text).Where(Function(t) t.Contains("Copy")).ToArray)
            Menu(p, Find(p, "B-1 Plan", "CUR"), "mnuPropAppend")
            Assert.Equal({"0", "500", "1000"}, Column(alpha, "SELECT MD FROM SURVEYS s JOIN survinfo i ON i.Well_ID = s.Well_ID WHERE i.Wellpath_NAME = 'B-1 Plan' ORDER BY MD"))
            p.Answer = "Yes"
            Menu(p, Find(p, "Default Slot", "SLO"), "mnuDeleteThisSlot")
            Assert.Equal({"Delete Selected Slot"}, p.Shown.Select(Function(t) t.Split(":"c)(0)).ToArray)
            Assert.Empty(Column(alpha, "SELECT Slot_ID FROM Slots WHERE Slot_Name = 'Default Slot'"))
            Assert.Empty(Column(alpha, "SELECT Well_ID FROM SURVEYS WHERE Well_ID NOT IN (SELECT Well_ID FROM survinfo) UNION SELECT Well_ID FROM survinfo WHERE Wellpath_NAME = 'B-1 MWD Copy'"))
            Assert.False(Find(p, "Default Slot", "SLO").Visible)
            ' Two slots added after the delete: the plan view, drawn, labels each slot with its name, with no error box,
            ' and links only the labels it shows (inside the plot).
            p.Form.blnShowSlotNames = True : p.Form.blnShowLinks = True
            For Each name In {"B-2", "B-3"}
                a.Fill("frmSlotEditor", "btnOK", "txtName", name)
                Menu(p, Find(p, "Pad B", "STR"), "mnuAddNewSlot")
            Next
            ' A third add cancelled takes out only the slot it made.
            a.Fill("frmSlotEditor", "btnCancel")
            Menu(p, Find(p, "Pad B", "STR"), "mnuAddNewSlot")
            Assert.Equal({"Alpha", "B-1A", "B-2", "B-3"}, Column(alpha, "SELECT Slot_Name FROM Slots ORDER BY Slot_Name"))
            p.Form.TChartTopView.Dock = DockStyle.None : p.Form.TChartTopView.Size = New Drawing.Size(600, 500)
            Using bm As New Drawing.Bitmap(600, 500)
                p.Form.TChartTopView.DrawToBitmap(bm, New Drawing.Rectangle(0, 0, 600, 500))
            End Using
            Dim labels = p.Form.TChartTopView.Chart.Tools.OfType(Of Steema.TeeChart.Tools.Annotation).Where(Function(l) l.Active AndAlso l.Callout.ZPosition = -3)
            Assert.Equal(Column(alpha, "SELECT Slot_Name FROM Slots ORDER BY Slot_Name"), labels.Select(Function(l) l.Text).OrderBy(Function(t) t))
            Assert.All(labels, Sub(l) Assert.Equal(Not l.Shape.Transparent, l.Callout.Arrow.Visible))
            Dim ax = p.Form.TChartTopView.Axes, slots = p.Form.SlotTable.Rows.Cast(Of Data.DataRow)
            Assert.All(labels, Sub(l) Assert.Equal(slots.Where(Function(r) CStr(r("Slot_Name")) = l.Text).Select(Function(r) {ax.Bottom.CalcXPosValue(r("Easting") - CurProject.OriginEasting), ax.Left.CalcYPosValue(r("Northing") - CurProject.OriginNorthing)}).Single, {l.Callout.XPosition, l.Callout.YPosition}))
            Assert.Single(p.Shown)
            Assert.True(a.AllUsed)
        End Using
    End Sub

    ''' <summary>
    ''' In the file opened again, nodes never opened: Set Reference Slot on Pad B's Default Slot makes it the one bold slot,
    ''' and Pad B the structure that can't be removed; a slot added to Pad B closed is listed with the others, at the
    ''' elevation typed.
    ''' </summary>
    <Fact>
    Public Sub ReferenceSlotAndNewSlotInNodesNeverOpened()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            p.Form.NormalTreeviewFont = p.Form.SmartTreeView1.Font : p.Form.BoldTreeviewFont = New Drawing.Font(p.Form.SmartTreeView1.Font, Drawing.FontStyle.Bold)     ' as the start sets them
            p.Form.OpenHawkEyeFile(alpha)
            Expand(Find(p, "Pad B", "STR"))
            ' Opening Pad B leaves its reference among its own slots, not the project's last drilling site on another structure.
            Assert.Equal({"0"}, Column(alpha, "SELECT COUNT(*) FROM Struct s JOIN Slots l ON l.Slot_ID = s.Slot_Reference WHERE s.Structure_Name = 'Pad B' AND l.Struct_ID <> s.Struct_ID"))
            Menu(p, Find(p, "Default Slot", "SLO"), "mnuSetReferenceSlot")
            Assert.Equal({"Default Slot"}, All(p.Root).Where(Function(n) CStr(n.Tag).StartsWith("SLO") AndAlso n.Font IsNot Nothing AndAlso n.Font.Bold).Select(Function(n) n.Text).ToArray)
            Menu(p, Find(p, "Pad B", "STR"), "mnuRemoveStructure")
            Assert.StartsWith("Remove Platform/Pad From Project: This Platform/Pad has the referenced Slot/Wellhead.", p.Shown.Single)
            p.Form.OpenHawkEyeFile(alpha)
            a.Fill("frmSlotEditor", "btnOK", "txtName", "B-2")
            Menu(p, Find(p, "Pad B", "STR"), "mnuAddNewSlot")
            Expand(Find(p, "Pad B", "STR"))
            Assert.Equal({"B-1", "B-2", "Default Slot"}, Find(p, "Pad B", "STR").Items.Cast(Of SmartItem).Select(Function(n) n.Text).OrderBy(Function(t) t).ToArray)
            a.Fill("frmSlotEditor", "btnOK", "txtName", "B-3", "txtElevation", "25")
            Menu(p, Find(p, "Pad B", "STR"), "mnuAddNewSlot")
            Assert.Equal({"25"}, Column(alpha, "SELECT dbl1 FROM Slots WHERE Slot_Name = 'B-3'"))
        End Using
    End Sub

    ''' <summary>
    ''' Tree Paste on the field: a sheet on the clipboard (a structure, its slot and a well path with its stations) goes
    ''' into the open file and the tree.
    ''' </summary>
    <Fact>
    Public Sub TreePasteOfASheet()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            Clipboard.SetText(String.Join(vbCrLf, "[STRUCTURE]" & vbTab & "[Pads]", "Structure Name" & vbTab & "Pad Y", "Elevation" & vbTab & "50",
                                          "[SLOT/SITE]" & vbTab & "[Pads]", "Slot Name" & vbTab & "Y-1", "Easting" & vbTab & "3010", "Northing" & vbTab & "4010",
                                          "[WELLPATH]" & vbTab & "[Pads]", "Wellpath Name" & vbTab & "Y-1 MWD", "Survey Type" & vbTab & "Survey", "Job" & vbTab & "J-1", "Tie TVD" & vbTab & "0", "VS" & vbTab & "0",
                                          "0" & vbTab & "0" & vbTab & "0", "1000" & vbTab & "5" & vbTab & "30", "2000" & vbTab & "15" & vbTab & "35"))
            Menu(p, Find(p, "Alpha", "FIE"), "mnuTreePaste")
            Assert.Equal({"0", "1000", "2000"}, Column(alpha, "SELECT MD FROM SURVEYS s JOIN survinfo i ON i.Well_ID = s.Well_ID JOIN Slots l ON l.Slot_ID = i.Slot_ID WHERE i.Wellpath_NAME = 'Y-1 MWD' AND l.Slot_Name = 'Y-1' AND l.Easting = 3010 ORDER BY MD"))
            Assert.Equal("Y-1 MWD", Find(p, "Y-1", "SLO").Items(0).Text)
            Assert.Equal({"Successfully pasted data from scratch pad."}, p.Shown.Select(Function(t) t.Substring(t.IndexOf(":") + 2)).ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Sort slots by name, then by distance: the slots of each structure are ordered by their names, then by their
    ''' distance from the project origin (Pad B: B-1 at 1010/2020 lies farther out than Default Slot at 1000/2000).
    ''' </summary>
    <Fact>
    Public Sub SortSlotsByNameAndByDistance()
        Using p As New TestProject, a As New Answers(p)
            Open(p, "Alpha")
            AddPadB(p, a)
            ExpandAll(p)
            p.Form.CreateSlot_Sort_Table()
            Dim loading As Boolean = blnForm3DLoading
            blnForm3DLoading = False
            Try
                Dim slots = Function() Find(p, "Pad B", "STR").Items.Cast(Of SmartItem).Select(Function(n) n.Text).ToArray
                p.Form.radName.PerformClick()
                Assert.Equal({"B-1", "Default Slot"}, slots())
                p.Form.radDistance.PerformClick()
                Assert.Equal({"Default Slot", "B-1"}, slots())
                Assert.Equal("Distance", GetSetting(strAppName, "Form3DSettings", "strSortSlot", ""))
                p.Form.radName.PerformClick()
                Assert.Equal({"B-1", "Default Slot"}, slots())
            Finally
                blnForm3DLoading = loading
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Send to server from the File menu, with the server's address in the settings (Database/AzureConnect): the server's
    ''' database, made from the real-time section of the schema, gets the file's projects with their structures, slots and
    ''' curves, each under the new numbers of its parent.
    ''' </summary>
    <Fact>
    Public Sub SendTheProjectToAServer()
        Using p As New TestProject, a As New Answers(p)
            Open(p, "Alpha")
            AddPadB(p, a)
            Assert.Equal(0, SqlServer.Server.Make(Path.Combine(p.Folder, "HawkEyeServer.mdf"), Path.Combine(GeneralModule.ApplicationPath, "Database", "HawkEyeSchema.sql"), "realtime"))
            Dim server As String = "Data Source=127.0.0.1," & p.Server.Port & ";User ID=hawkeye;Password=hawkeye;Initial Catalog=HawkEyeServer"
            Dim saved As String = GetSetting(strAppName, "Database", "AzureConnect", "")
            SaveSetting(strAppName, "Database", "AzureConnect", server)
            Try
                p.Form.SendToServer.PerformClick()
                Dim rows = Function(q As String)
                               Using con As New Data.SqlClient.SqlConnection(server), cmd As New Data.SqlClient.SqlCommand(q, con)
                                   con.Open()
                                   Dim l As New List(Of String)
                                   Using r = cmd.ExecuteReader
                                       While r.Read
                                           l.Add(Convert.ToString(r(0)))
                                       End While
                                   End Using
                                   Return l.ToArray
                               End Using
                           End Function
                Assert.Equal({"Alpha"}, rows("SELECT Project_Name FROM tblProjects"))
                Assert.Equal({"Alpha", "Pad B"}, rows("SELECT Structure_Name FROM Struct ORDER BY Structure_Name"))
                Assert.Equal({"Alpha", "B-1", "Default Slot"}, rows("SELECT Slot_Name FROM Slots ORDER BY Slot_Name"))
                Assert.Equal({"Actual", "Actual", "B-1 Plan", "B-1 Survey", "Plan", "Plan"}, rows("SELECT Wellpath_NAME FROM survinfo ORDER BY Wellpath_NAME"))
                Assert.Equal({"Pad B"}, rows("SELECT s.Structure_Name FROM Struct s JOIN Slots l ON l.Struct_ID = s.Struct_ID WHERE l.Slot_Name = 'B-1'"))
                Assert.Equal({"Successfully sent data to Azure SQL Server."}, p.Shown.Select(Function(t) t.Substring(t.IndexOf(":") + 2)).ToArray)
            Finally
                SaveSetting(strAppName, "Database", "AzureConnect", saved)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Save and exit from the File menu: the settings and the open project's view are kept, and the next start reads them
    ''' back: the file to open and the project open in it (Beta, merged in), the recent files and projects, the autosave
    ''' interval; the file keeps the reference slot. A name left unvalidated in the edit panel of the file open before is
    ''' written into no target of this one.
    ''' </summary>
    <Fact>
    Public Sub SaveAndExitThenStartAgain()
        Using p As New TestProject, a As New Answers(p)
            Dim beta As String = Open(p, "Beta")
            IndTarget = 1
            p.Form.mnuAdjustTarget.PerformClick()
            p.Form.tbtTargetName.Text = "Foxtrot Target"                ' typed into Beta's edit panel, which the next open hides
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            ExpandAll(p)
            Menu(p, Find(p, "B-1", "SLO"), "mnuSetReferenceSlot")
            a.File(beta)
            p.Form.MergeHawkeyeDatabases.PerformClick()
            Expand(Find(p, "Beta", "FIE"))
            Expand(Find(p, "Beta", "PRO"))
            p.Form.AutoSaveMinutes = 20
            Assert.NotEqual(IntPtr.Zero, p.Form.Handle)                 ' the main window is up, and its sort read, as after the start
            p.Form.strSortSlot = GetSetting(strAppName, "Form3DSettings", "strSortSlot", "Name")
            Dim closing As Boolean
            ' The test host stays: the close stops once the program's closing has run (its FormClosed ends the process).
            AddHandler p.Form.FormClosing, Sub(o, e)
                                               closing = Not e.Cancel
                                               e.Cancel = True
                                           End Sub
            p.Form.Saveandexit.PerformClick()
            Assert.True(closing)
            Assert.Equal("Beta Target", p.Form.XTARGETS(1).TargetInfo.NAME)  ' Mono's close validates every box, not the hidden panel's
            HawkEyeFilePath = ""
            Using f As New Form3D
                Run(f, "GetSavedSettings")
                Run(f, "GetRecentFilesAndProjects")
                Run(f, "GetGeneralSettings")
                Assert.Equal(alpha, HawkEyeFilePath)
                Assert.Equal({alpha, beta}, f.rbRecentFiles.DropDownItems.Cast(Of ToolStripItem).Take(2).Select(Function(i) i.Text).ToArray)
                Assert.Equal({"Beta", "Alpha"}, f.rbRecentProjects.DropDownItems.Cast(Of ToolStripItem).Take(2).Select(Function(i) i.Text).ToArray)
                Assert.Equal(20, f.AutoSaveMinutes)
                p.Form.WinSURV3DOpenNode = f.WinSURV3DOpenNode
            End Using
            p.Form.ProcessInputFormatChanged(True, "")                  ' the start opens the file on the project read
            Assert.Equal("Beta", CurProject.Project_Name)
            SaveSetting(strAppName, "Form3DSettings", "WinSURV3DOpenNode", "~|~")   ' as never saved, for the starts of the next tests
            Assert.Equal({"3"}, Column(alpha, "SELECT LastDrillingSite FROM tblProjects WHERE Project_Name = 'Alpha'"))
        End Using
    End Sub

    ''' <summary>
    ''' Autosave: the interval picked in the 3D Screen ribbon and autosave ticked set the timer and the setting; a curve
    ''' renamed from its menu reaches the file at the timer's tick, not before.
    ''' </summary>
    <Fact>
    Public Sub AutosaveAtTheIntervalPicked()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha")
            AddPadB(p, a)
            ExpandAll(p)
            p.Form.Set3DScreenRibbonToolBar()
            Dim loading As Boolean = blnForm3DLoading
            blnForm3DLoading = False
            Try
                p.Form.cmbAutoSaveMinutes.SelectedItem = "2"
                p.Form.chkAutoSave.Checked = True
            Finally
                blnForm3DLoading = loading
            End Try
            Assert.Equal("2", GetSetting(strAppName, "Form3DSettings", "AutosaveMinutes", ""))
            Assert.Equal(120000, p.Form.Timer17.Interval)
            Assert.True(p.Form.Timer17.Enabled)
            a.Fill("AddNewWellPath", "btnOK", "txtName", "B-1 Survey Renamed")
            Dim id As Integer = CurveID(p, "B-1 Survey")
            Menu(p, Find(p, "B-1 Survey", "CUR"), "mnuEditWorkCurve")
            Dim named = Function() Column(alpha, "SELECT Wellpath_NAME FROM survinfo WHERE Well_ID = " & id)
            Assert.Equal({"B-1 Survey"}, named())
            Run(p.Form, "Timer17_Tick", p.Form.Timer17, EventArgs.Empty)
            Assert.Equal({"B-1 Survey Renamed"}, named())
            p.Form.Timer17.Stop()
        End Using
    End Sub

    ''' <summary>The geodetic database at its default place (C:\HawkEye\UTM_HAWKEYE.mdf), this test's folder standing for the drive, made as the start makes it.</summary>
    Private Shared Function GeodeticDatabase(ByVal p As TestProject) As String
        DriveName = p.Folder & "/"
        Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath = "C:\HawkEye\UTM_HAWKEYE.mdf"
        Run(p.Form, "CheckUTM_HawkEye")
        Return Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath
    End Function

    ''' <summary>
    ''' The geodetic database's upkeep at start: a missing UTM_HawkEye file is copied from InstallFiles, then the rows the
    ''' program keeps there itself (the Magna-Sirgas datum and group, the five Colombian zones) are added, once.
    ''' </summary>
    <Fact>
    Public Sub GeodeticDatabaseKeptAtStart()
        Dim saved As String = Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath
        Using p As New TestProject
            Try
                Dim utm As String = GeodeticDatabase(p)
                Run(p.Form, "TestConnectionToUTM_HawkEye", DriveName)
                Run(p.Form, "CheckUTM_HawkEye")
                Dim count = Function(q As String) Column(utm, q).Single
                Assert.Equal("5", count("SELECT COUNT(*) FROM TBKSYSTEM WHERE GROUP_ID = 'Magna-Sirgas'"))
                Assert.Equal("-74.0775079166667", count("SELECT TM_CentralMeridian FROM TBKSYSTEM WHERE GEO_SYSTEMID = 'ColombiaBogotaZone'"))
                Assert.Equal("(MARCO_GEOCENTRICO_NACIONAL_DE_REFERENCIA)", count("SELECT Datum FROM TBKGROUP WHERE GroupID = 'MAGNA-SIRGAS'"))
                Assert.Equal("HARN", count("SELECT CALCULATION FROM tbkDATUMS WHERE DATUMID = 'MARCO_GEOCENTRICO_NACIONAL_DE_REFERENCIA'"))
                Assert.True(CInt(count("SELECT COUNT(*) FROM TBKSYSTEM")) > 100)
            Finally
                Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath = saved : DriveName = Path.GetPathRoot(GeneralModule.ApplicationPath)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The project's geodetics from its menu: the dialog lists the coordinate systems of the geodetic database; a point
    ''' given by latitude and longitude in UTM zone 31N and in Utah North (Lambert, its longitude given West by the letter
    ''' the seconds carry) gets the easting and northing of the IOGP GIGS tests 5101 and 5103 (metres), kept in the
    ''' project's US feet as its origin.
    ''' </summary>
    <Fact>
    Public Sub GeodeticsListTheSystemsAndConvert()
        Dim saved As String = Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath
        Dim savedGeodetics As String = GetSetting(strAppName, "Form3DSettings", "DefaultGeodetcis", "")   ' the program keeps the last geodetics for new projects
        Using p As New TestProject, a As New Answers(p)
            Try
                Dim alpha As String = Open(p, "Alpha")
                GeodeticDatabase(p)
                Dim listed As String() = Nothing
                Assert.True(LENUNIT)
                For Each k In {New With {.System = "WGS84-UTM-31N", .Lat = "60", .Lon = "5", .Sec = "0", .E = 611544.042 * 3937 / 1200, .N = 6653097.436 * 3937 / 1200},
                               New With {.System = "NAD83-SPCS-4301", .Lat = "41", .Lon = "110", .Sec = "0W", .E = 626192.266 * 3937 / 1200, .N = 1075121.871 * 3937 / 1200}}
                    a.Do("Project geodetics", Sub(f)
                                                  Dim g As DataGridView = f.Controls.OfType(Of DataGridView).Single
                                                  Dim cell = Function(i As Integer) g.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Tag) = i).Cells(1)
                                                  Dim systems As ComboBox = f.Controls.OfType(Of ComboBox).Single
                                                  listed = systems.Items.Cast(Of String).ToArray
                                                  systems.SelectedItem = k.System
                                                  For Each v In {({7, k.Lat}), ({8, "0"}), ({9, "0"}), ({10, k.Lon}), ({11, "0"}), ({12, k.Sec}), ({14, "1"})}
                                                      cell(CInt(v(0))).Value = v(1)
                                                  Next
                                                  Dim ok As Button = f.Controls.OfType(Of Button).Single
                                                  f.BeginInvoke(Sub() ok.PerformClick())
                                              End Sub)
                    Menu(p, Find(p, "Alpha", "PRO"), "mnuCallGeoDetics")
                    Assert.Contains("WGS84-UTM-31N", listed)
                    Assert.Contains("NAD83-SPCS-4301", listed)
                    Assert.Contains("ColombiaBogotaZone", listed)
                    Dim geo() As String = Column(alpha, "SELECT GEOMAGNETICS FROM tblProjects").Single.Split("|"c)
                    Assert.Equal(k.System, geo(2))
                    Assert.Equal(k.E, Val(geo(5)), 2)
                    Assert.Equal(k.N, Val(geo(6)), 2)
                    Assert.Equal(k.E, CurProject.OriginEasting, 2)
                    Assert.Equal(k.N, CurProject.OriginNorthing, 2)
                Next
                Assert.True(a.AllUsed AndAlso p.Shown.Count = 0, String.Join(vbLf, p.Shown))
            Finally
                Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath = saved : DriveName = Path.GetPathRoot(GeneralModule.ApplicationPath)
                If savedGeodetics <> "" Then SaveSetting(strAppName, "Form3DSettings", "DefaultGeodetcis", savedGeodetics) Else DeleteSetting(strAppName, "Form3DSettings", "DefaultGeodetcis")
            End Try
        End Using
    End Sub

    ''' <summary>A project's survey blob is read back as the program's own curve; a blob that holds another type (here a file's details) is refused.</summary>
    <Fact>
    Public Sub SurveyBlobOfAnotherTypeIsRefused()
        Dim c As New Surveys.XSurv : c.AddRow(0, 0, 0, 0, "") : c.AddRow(100, 10, 45, 0, "")
        Dim read As Object = Nothing
        For Each blob In {c, CObj(New FileInfo("a.txt"))}
            Using ms As New MemoryStream
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(ms, blob)
                Assert.Equal(blob Is c, DeserializeObject(ms.ToArray, read))
            End Using
        Next
        Assert.Equal(100, CType(read, Surveys.XSurv).XSurvey(1).MD)
    End Sub

    ''' <summary>A recent file gone from disk is dropped from the list when clicked; the newer file above it still opens from the list.</summary>
    <Fact>
    Public Sub RecentFileGoneThenNewerOneOpened()
        Using p As New TestProject, a As New Answers(p)
            Dim alpha As String = Open(p, "Alpha"), gamma As String = Open(p, "Gamma"), beta As String = Open(p, "Beta")
            File.Delete(gamma)
            p.Form.rbRecentFiles.DropDownItems(1).PerformClick()
            p.Form.rbRecentFiles.DropDownItems(0).PerformClick()
            Assert.Equal({beta, alpha}, p.Form.rbRecentFiles.DropDownItems.Cast(Of ToolStripItem).Take(2).Select(Function(i) i.Text).ToArray)
        End Using
    End Sub
End Class
