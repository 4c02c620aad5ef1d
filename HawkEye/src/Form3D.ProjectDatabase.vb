Option Strict Off

Imports System.IO
Imports System.Data.SqlClient
Imports Xceed.SmartUI.Controls.TreeView

''' <summary>The project database: opening a file into the tree, and new fields, projects, structures, slots and well paths.</summary>
Partial Public Class Form3D
    Public OpenedHawkeyeFiles As New Collection
    Public OpenedProjects As New Collection
    Public OpenedFieldNode As Node
    Public strRecentFiles As String = "", strRecentProjects As String = ""
    Public WinSURV3DOpenNode As String = "~|~", HawkeyeOpenedFieldAndProject As String = ""
    Public DefaultStructID, DefaultSlotID, DefaultWorkID, DefaultProposalID As Integer
    Public NormalTreeviewFont, BoldTreeviewFont As Font

    ''' <summary>The slots of the open project as last read (DataSet_Target.Slots): the plan view labels them.</summary>
    Public ReadOnly Property SlotTable As DataTable
        Get
            Return DataSet_Target.Slots
        End Get
    End Property

    ''' <summary>
    ''' Connects to the project file of ConnectString and rebuilds the tree: the fields, then the field
    ''' and project last open in the file (blnGetFieldIDProjectIDFormDB) or given as "fieldID|projectID".
    ''' </summary>
    Public Sub ProcessInputFormatChanged(ByVal blnGetFieldIDProjectIDFormDB As Boolean, ByVal strOpenedFieldIDProjectID As String)
        If ConnectString = "" Then ConnectString = strAccess97 & HawkEyeFilePath
        Using con As New SqlConnection(ConnectString)
            If Not OpenSQL_Connection(con) Then
                MessageBox.Show("HawkEye can not open the data file """ & HawkEyeFilePath & """." & vbCrLf & "SQL Server LocalDB is needed to open it.",
                                strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End Using
        Dim strOpen As String = strOpenedFieldIDProjectID
        If blnGetFieldIDProjectIDFormDB Then
            Dim t As New Dataset_Target.tblDatabaseVersionDataTable
            Call New Dataset_TargetTableAdapters.tblDatabaseVersionTableAdapter().Fill(t)
            If t.Rows.Count > 0 AndAlso Not IsDBNull(t.Rows(0)("Field1")) Then strOpen = CStr(t.Rows(0)("Field1"))
        End If
        If strOpen = "" Then strOpen = WinSURV3DOpenNode
        Dim ids() As String = (strOpen & "|").Split("|"c)
        If OpenedProjectNode IsNot Nothing Then DropProjectObjects()
        OpenedProjectNode = Nothing
        OpenedFieldNode = Nothing
        SmartTreeView1.Items.Clear()
        Dim root As New Node(Path.GetFileName(HawkEyeFilePath)) With {.Tag = "ROO`0"}
        SmartTreeView1.Items.Add(root)
        FillNode_WinSURV3D(root)
        root.Expanded = True
        Dim fieldNode As Node = PickNode(root, "FIE", ids(0))
        If fieldNode Is Nothing Then Exit Sub
        FillNode_WinSURV3D(fieldNode)
        fieldNode.Expanded = True
        Dim projectNode As Node = PickNode(fieldNode, "PRO", ids(1))
        If projectNode Is Nothing Then Exit Sub
        If CurProject Is Nothing Then CurProject = New clsProject
        FillNode_WinSURV3D(projectNode)
        HawkeyeOpenedFieldAndProject = CurProject.FieldID & "|" & CurProject.Project_ID
        WinSURV3DOpenNode = HawkeyeOpenedFieldAndProject
        If intViewer = TypeUsage.Field Then Me.Text = "HawkEye™ - " & HawkEyeFilePath
    End Sub

    ''' <summary>The child of a KIND node whose tag holds ID, else the first child of that kind.</summary>
    Private Function PickNode(ByVal Parent As Xceed.SmartUI.SmartItem, ByVal Kind As String, ByVal ID As String) As Node
        Dim first As Node = Nothing
        For Each it As Xceed.SmartUI.SmartItem In Parent.Items
            If it.Tag Is Nothing OrElse Not TypeOf it.Tag Is String OrElse Not CStr(it.Tag).StartsWith(Kind & "`") Then Continue For
            If CStr(it.Tag).Split("`"c)(1) = ID Then Return it
            If first Is Nothing Then first = it
        Next
        Return first
    End Function

    ''' <summary>Fills a node's children the first time it opens (its first child is the placeholder, with any node added beside it since).</summary>
    Private Sub node_ExpandedChanging(ByVal sender As Object, ByVal e As EventArgs)
        Dim n As Node = TryCast(sender, Node)
        If n Is Nothing OrElse n.Expanded Then Exit Sub
        If n.Items.Count > 0 AndAlso n.Items(0).Tag Is DummyNodeTag Then FillNode_WinSURV3D(n)
    End Sub

    ''' <summary>Closes the open project before another of the file opens: its settings are kept, its objects dropped.</summary>
    Private Sub CollapseProjectNode()
        If OpenedProjectNode Is Nothing Then Exit Sub
        UpdateSettingsForProjectNode(False)
        DropProjectObjects()
    End Sub

    ''' <summary>Drops the open project's curves (and their 3D meshes, chart lines and chart labels), their projections' lines, its targets and their edit panel, and empties its node.</summary>
    Private Sub DropProjectObjects()
        For i As Integer = CurXSurveys.Count To 1 Step -1
            If CurXSurveys(i).IndexCurve >= 0 Then ClearCurveMeshes(CurXSurveys(i).IndexCurve, 0)
        Next
        For Each l As Steema.TeeChart.Styles.FastLine In If(FastLinesVSP, {}).Concat(If(FastLinesTopView, {}))
            If l IsNot Nothing Then l.Chart.Series.Remove(l)
        Next
        FastLinesVSP = Nothing : FastLinesTopView = Nothing
        For i As Integer = 1 To ProjectionVSP.GetUpperBound(0) : CleanProjection(i) : Next
        ClearSeriesAnnotationsOnCharts()
        EDITTARGETGROUP.Visible = False
        CleanUpTargetsForHawkEye()
        CurXSurveys.Clear()
        indexWorkCurve = -1 : indexProposalCurve = -1 : indexCurrentCurve = -1
        OpenedProjectNode.Items.Clear()
        OpenedProjectNode.Items.Add(New Node("") With {.Tag = DummyNodeTag})
        OpenedProjectNode.Expanded = False
    End Sub

    ''' <summary>Rebuilds the open project's node from the database.</summary>
    Public Sub JustFillProjectNode(ByVal ProjectNode As Node)
        If ProjectNode Is Nothing Then Exit Sub
        FillNode_WinSURV3D(ProjectNode)
    End Sub

    ''' <summary>The open project node is shown checked and bold, the others of every field plain.</summary>
    Private Sub CheckProjetNode()
        If OpenedFieldNode Is Nothing Then Exit Sub
        For Each field As Xceed.SmartUI.SmartItem In OpenedFieldNode.ParentItem.Items
            For Each it As Xceed.SmartUI.SmartItem In field.Items
                it.Checked = it Is OpenedProjectNode
                If it Is OpenedProjectNode Then it.Font = BoldTreeviewFont Else it.Font = NormalTreeviewFont
            Next
        Next
    End Sub

    ''' <summary>
    ''' The open project's saved view: its WinSURV3DSettings row (made with empty lists when missing, the camera on no
    ''' curve; a real-time job's last structure open) alone in DataSet_Target, read into CurProject with the structures shown (OpenTargets).
    ''' </summary>
    Private Sub GetProjectSettings()
        Dim ta As New Dataset_TargetTableAdapters.WinSURV3DSettingsTableAdapter
        Dim t As DataTable = DataSet_Target.WinSURV3DSettings
        ta.Fill(t)
        For i As Integer = t.Rows.Count - 1 To 0 Step -1
            If CInt(t.Rows(i)("ProjectID")) <> CurProject.Project_ID Then t.Rows.RemoveAt(i)
        Next
        t.AcceptChanges()
        If t.Rows.Count = 0 Then
            t.Rows.Add(CurProject.Project_ID, -1, -1, If(intViewer <> TypeUsage.Field AndAlso CurProject.LastStructure > 0, CStr(CurProject.LastStructure), "~"), "~", "~", "0|0|0|0|0|0|0.85|-1.32|200|0|0|0", "")
            ta.Update(t)
        End If
        Dim r As DataRow = t.Rows(0)
        If Not IsDBNull(r("IndexWorkCurve")) Then CurProject.LastWorkCurve = r("IndexWorkCurve")
        If Not IsDBNull(r("IndexProposalCurve")) Then CurProject.LastPropCurve = r("IndexProposalCurve")
        If Not IsDBNull(r("OpenedStructures")) Then CurProject.OpenedStructures = r("OpenedStructures")
        If Not IsDBNull(r("OpenedSlots")) Then CurProject.OpenedSlots = r("OpenedSlots")
        If Not IsDBNull(r("OpenedCurves")) Then CurProject.OpenedCurves = r("OpenedCurves")
        If Not IsDBNull(r("CameraSetup")) Then CurProject.CameraSetup = r("CameraSetup")
        If Not IsDBNull(r("OpenTargets")) AndAlso CStr(r("OpenTargets")) <> "" Then CurProject.TurnOnStructures = r("OpenTargets")
    End Sub

    ''' <summary>The open project's row of tblProjects takes CurProject's last structure, slot, plot and geodetics (its north reference and reference TVD are the edit dialog's).</summary>
    Private Sub UpdateTblProjects()
        If CurProject Is Nothing Then Exit Sub
        Dim ta As New Dataset_TargetTableAdapters.tblProjectsTableAdapter
        Dim t As New Dataset_Target.tblProjectsDataTable
        ta.FillByProjectID(t, CurProject.Project_ID)
        If t.Rows.Count = 0 Then Exit Sub
        With t.Rows(0)
            .Item("LastStructure") = CurProject.LastStructure
            .Item("LastDrillingSite") = CurProject.CurSlotReference
            .Item("LastPlotName") = CurProject.LastPlotName
            .Item("GEOMAGNETICS") = CurProject.GeoMagnetics
            .Item("blnUsingRefSlot") = CurProject.blnUsingRefSlot
        End With
        ta.Update(t)
    End Sub

    ''' <summary>
    ''' The open project's WinSURV3DSettings row takes the work and proposal curves, the open structures, slots and
    ''' curves, the structures shown, and the view as SearchProjectRecord reads it back: camera and look-at point, then angles, radius, MD,
    ''' station and curve.
    ''' </summary>
    Private Sub UpdateWinSURV3DSettings()
        If CurProject Is Nothing OrElse DataSet_Target.WinSURV3DSettings.Rows.Count = 0 Then Exit Sub
        With DataSet_Target.WinSURV3DSettings.Rows(0)
            .Item("IndexWorkCurve") = indexWorkCurve
            .Item("IndexProposalCurve") = indexProposalCurve
            Dim st As String = strStructureNodes, sl As String = strSlotNodes, cu As String = strCurveNodes
            ProcessStringNodes(st) : ProcessStringNodes(sl) : ProcessStringNodes(cu)
            .Item("OpenedStructures") = st
            .Item("OpenedSlots") = sl
            .Item("OpenedCurves") = cu
            CurProject.CameraSetup = String.Join("|", {sngX, sngY, sngZ, lookAtX, lookAtY, lookAtZ, sngAngle, sngVerAngle, sngRadius, currentMD, indexCurrentStation, indexCurrentCurve})
            .Item("CameraSetup") = CurProject.CameraSetup
            .Item("OpenTargets") = CurProject.TurnOnStructures
        End With
        Call New Dataset_TargetTableAdapters.WinSURV3DSettingsTableAdapter().Update(DataSet_Target.WinSURV3DSettings)
    End Sub

    ''' <summary>Keeps each open curve's view settings (as the curve loader reads them back), display flag, colour and name in its survinfo row, and its stations, when changed, in SURVEYS; the projection settings go with the curve they were loaded from (the work curve, else the proposal); the default curve of a project without one (slot 0) has no row.</summary>
    Public Sub SaveSettingForEachCurve()
        If ConnectString = "" Then Exit Sub
        Dim owner As Integer = If(indexWorkCurve <> -1, indexWorkCurve, indexProposalCurve)
        If ClassProjection IsNot Nothing AndAlso CurXSurveys.IsContain(owner) Then CurXSurveys(CStr(owner)).ProjectionString = GetProjectionSettings()
        Using con As New SqlConnection(ConnectString)
            If Not OpenSQL_Connection(con) Then Exit Sub
            For i As Integer = 1 To CurXSurveys.Count
                With CurXSurveys(i)
                    If .IsDeleted OrElse .SlotID = 0 Then Continue For
                    Dim settings As String = String.Join("|", .IndexCurve, .LookAtMD, .LookAtStation, .CamRadius, .CamAngle, .CamVerAngle, .ShowSight, .FreeRotAnnotations, .TurnOnComments) &
                        "`" & .LookAtProjection & "`" & .ProjectionString & "`" & If(.IsCurrent, 1, 0) & "`" & .LithDirection & "`" &
                        String.Join("|", .XVSPMarks, .YVSPMarks, .XTopViewMarks, .YTopViewMarks)
                    Using cmd As New SqlCommand("UPDATE survinfo SET Settings = @s, DisplayFlags = @d, Label_Flags = @l, AutoCadColor = @c, Wellpath_NAME = @n WHERE Well_ID = @id", con)
                        cmd.Parameters.AddWithValue("@s", settings)
                        cmd.Parameters.AddWithValue("@d", If(.plotflag, -1, 0))
                        cmd.Parameters.AddWithValue("@l", .Labelflag)
                        cmd.Parameters.AddWithValue("@c", .LineColor)
                        cmd.Parameters.AddWithValue("@n", .Curvename)
                        cmd.Parameters.AddWithValue("@id", .Well_ID)
                        cmd.ExecuteNonQuery()
                    End Using
                    ReadAndUpdateSurvey(CLng(.Well_ID))
                End With
            Next
        End Using
    End Sub

    ''' <summary>A list of open node IDs as saved: "12,13" from ",12,13,", "~" when empty.</summary>
    Private Sub ProcessStringNodes(ByRef Nodes As String)
        Nodes = If(Nodes, "").Replace("~", "").Trim(","c)
        If Nodes = "" Then Nodes = "~"
    End Sub

    ''' <summary>Keeps the open project's view, its annotations, and its targets' deletions and changes, in the file (blnAsk asks first) before another file or project opens.</summary>
    Public Sub UpdateSettingsForProjectNode(ByVal blnAsk As Boolean)
        If CurProject Is Nothing OrElse CurProject.Project_ID <= 0 Then Exit Sub
        If blnAsk AndAlso MessageBox.Show("Save the settings of the current project?", strProgramName, MessageBoxButtons.YesNo) <> DialogResult.Yes Then Exit Sub
        Try
            UpdateTblProjects()
            UpdateWinSURV3DSettings()
            SaveSettingForEachCurve()
            UpdateAnnotationForCurves()
            RefreshTargetsData()
        Catch ex As Exception
            LogException(ex, "UpdateSettingsForProjectNode", "")
        End Try
    End Sub

    ''' <summary>A new field (WinField) and, with blnCreateProject, a project in it (ProjectID). Returns the field's ID.</summary>
    Public Function FillDefaultWinFieldAndProject(ByVal FieldName As String, ByVal blnCreateProject As Boolean, ByRef ProjectID As Integer) As Integer
        Dim ds As New Dataset_Target
        Dim f As DataRow = ds.WinField.NewRow
        f("Field_Name") = FieldName
        f("Linear_Unit1") = If(LENUNIT, "USFEET", "METERS")
        f("NorthRef") = 0
        f("DatabaseID") = 2
        f("Date_Initiated") = Now
        ds.WinField.Rows.Add(f)
        Call New Dataset_TargetTableAdapters.WinFieldTableAdapter().Update(ds.WinField)
        If blnCreateProject Then
            Dim p As DataRow = ds.tblProjects.NewRow
            p("FieldID") = f("Field_ID")
            p("Project_Name") = FieldName
            p("Date_Initiated") = Now
            p("NorthRef") = 0
            p("LenUnit") = If(LENUNIT, -1, 0)
            p("RefTVDToMSL") = 0
            ds.tblProjects.Rows.Add(p)
            Call New Dataset_TargetTableAdapters.tblProjectsTableAdapter().Update(ds.tblProjects)
            ProjectID = p("ProjectID")
        End If
        Return f("Field_ID")
    End Function

    ''' <summary>A new structure of the project at grid Easting, Northing; returns its ID.</summary>
    Public Function CreateNewStruct(ByVal StructName As String, ByVal FieldID As Integer, ByVal ProjectID As Integer, ByVal Elevation As Double,
                                    Optional ByVal Easting As Double = 0, Optional ByVal Northing As Double = 0) As Integer
        Dim ds As New Dataset_Target
        Dim s As DataRow = ds.Struct.NewRow
        s("Field_ID") = FieldID
        s("Structure_Name") = StructName
        s("Elevation") = Elevation
        s("EASTING") = Easting : s("NORTHING") = Northing
        s("Struct_Easting") = Easting : s("Struct_Northing") = Northing
        ds.Struct.Rows.Add(s)
        Call New Dataset_TargetTableAdapters.StructTableAdapter().Update(ds.Struct)
        Dim it As DataRow = ds.tblprojectitems.NewRow
        it("ProjectID") = ProjectID
        it("StructID") = s("Struct_ID")
        it("FieldID") = FieldID
        it("ItemName") = StructName
        ds.tblprojectitems.Rows.Add(it)
        Call New Dataset_TargetTableAdapters.tblprojectitemsTableAdapter().Update(ds.tblprojectitems)
        Return s("Struct_ID")
    End Function

    ''' <summary>A new slot of the structure, at the structure's origin (grid Easting, Northing); returns its ID.</summary>
    Public Function CreateNewHawkeyeSlot(ByVal SlotName As String, ByVal StructID As Integer, ByVal GeoMagnetics As String, ByVal WellUid As String, ByVal Elevation As Double,
                                         Optional ByVal Easting As Double = 0, Optional ByVal Northing As Double = 0) As Integer
        Dim ds As New Dataset_Target
        Dim s As DataRow = ds.Slots.NewRow
        s("Struct_ID") = StructID
        s("Slot_Name") = SlotName
        s("GEOMAGNETICS") = GeoMagnetics
        s("welluid") = WellUid
        s("ELEVATION") = Elevation
        s("Easting") = Easting : s("Northing") = Northing
        s("North_Offset") = 0 : s("East_Offset") = 0
        ds.Slots.Rows.Add(s)
        Call New Dataset_TargetTableAdapters.SlotsTableAdapter().Update(ds.Slots)
        Return s("Slot_ID")
    End Function

    ''' <summary>The node of a slot under its structure (the reference slot in bold), with the placeholder that fills it on opening.</summary>
    Public Function AddSlotNodeToStructure(ByVal StructNode As Node, ByVal RefSlotID As Integer, ByVal SlotID As Integer, ByVal Easting As Object,
                                           ByVal Northing As Object, ByVal GeoMagnetics As Object, ByVal SlotName As String) As Node
        Dim n As New Node(SlotName)
        n.UseMnemonic = False
        n.Key = "SLO" & SlotID
        ' SLO`id`geodetics`reference slot`easting`northing (the distance sort reads the position)
        n.Tag = "SLO`" & SlotID & "`" & If(IsDBNull(GeoMagnetics), "", CStr(GeoMagnetics)) & "`" & (SlotID = RefSlotID) & "`" & If(IsDBNull(Easting), 0, Easting) & "`" & If(IsDBNull(Northing), 0, Northing)
        n.ToolTipText = SlotID & " | " & Easting.ToString & " | " & Northing.ToString
        n.ImageIndex = 16
        If SlotID = RefSlotID AndAlso BoldTreeviewFont IsNot Nothing Then n.Font = BoldTreeviewFont
        AddHandler n.ExpandedChanging, AddressOf node_ExpandedChanging
        n.Items.Add(New Node("") With {.Tag = DummyNodeTag})
        StructNode.Items.Add(n)
        Return n
    End Function


    ''' <summary>Names an unnamed structure "Structure n" in the file and returns the name.</summary>
    Private Function UpdateStructName(ByVal StructID As Integer, ByVal n As Integer) As String
        Dim name As String = "Structure " & n
        Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("UPDATE Struct SET Structure_Name = @n WHERE Struct_ID = @id", con)
            cmd.Parameters.AddWithValue("@n", name)
            cmd.Parameters.AddWithValue("@id", StructID)
            If Not OpenSQL_Connection(con) Then Return ""
            cmd.ExecuteNonQuery()
        End Using
        Return name
    End Function

    ''' <summary>A structure without slots gets one at its grid position, with an actual and a planned well path (DefaultSlotID, DefaultWorkID, DefaultProposalID).</summary>
    Private Sub CheckHawkEyeSlotData(ByVal SlotName As String, ByVal StructID As Integer, ByVal GeoMagnetics As String, ByVal Easting As Double, ByVal Northing As Double)
        Dim t As New Dataset_Target.SlotsDataTable
        Dim ta As New Dataset_TargetTableAdapters.SlotsTableAdapter
        ta.FillByStruct_ID(t, StructID)
        If t.Rows.Count > 0 Then Exit Sub
        DefaultSlotID = CreateNewHawkeyeSlot(SlotName, StructID, GeoMagnetics, " ", 0)
        ta.FillBySlot_ID(t, DefaultSlotID)
        t.Rows(0)("Easting") = Easting : t.Rows(0)("Northing") = Northing
        ta.Update(t)
        ParentWellID = 0
        DefaultWorkID = AddNewWellPath(0, 0, 0, DefaultSlotID, GeoMagnetics, "Survey", False, "Actual", -Color.Red.ToArgb, " ", False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
        DefaultProposalID = AddNewWellPath(0, 0, 0, DefaultSlotID, GeoMagnetics, "Proposal", False, "Plan", -Color.Blue.ToArgb, " ", False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
    End Sub

    ''' <summary>A structure without a grid position takes Easting, Northing.</summary>
    Private Sub CheckStructureGrid(ByVal StructID As Integer, ByVal Easting As Double, ByVal Northing As Double)
        Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("UPDATE Struct SET Struct_Easting = @e, Struct_Northing = @n WHERE Struct_ID = @id AND " &
                                                                              "(Struct_Easting IS NULL OR Struct_Northing IS NULL OR (Struct_Easting = 0 AND Struct_Northing = 0))", con)
            cmd.Parameters.AddWithValue("@e", Easting)
            cmd.Parameters.AddWithValue("@n", Northing)
            cmd.Parameters.AddWithValue("@id", StructID)
            If OpenSQL_Connection(con) Then cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The height of the slot's depth reference above sea level: the structure's elevation plus the slot's.</summary>
    Private Function CalculateStructAndSlotElevation(ByVal StructID As Integer, ByVal SlotID As Integer) As Double
        Using con As New SqlConnection(ConnectString), cmd As New SqlCommand("SELECT ISNULL((SELECT Elevation FROM Struct WHERE Struct_ID = @s), 0) + " &
                                                                              "ISNULL((SELECT ELEVATION FROM Slots WHERE Slot_ID = @t), 0)", con)
            cmd.Parameters.AddWithValue("@s", StructID)
            cmd.Parameters.AddWithValue("@t", SlotID)
            If Not OpenSQL_Connection(con) Then Return 0
            Return CDbl(cmd.ExecuteScalar)
        End Using
    End Function

    ''' <summary>Links a structure to a project (tblprojectitems).</summary>
    Public Sub AddNewRecordTotblProjectItems(ByVal ItemName As String, ByVal FieldID As Integer, ByVal ProjectID As Integer, ByVal StructID As Integer)
        Dim t As New Dataset_Target.tblprojectitemsDataTable
        t.Rows.Add(Nothing, ProjectID, StructID, FieldID, ItemName)
        Call New Dataset_TargetTableAdapters.tblprojectitemsTableAdapter().Update(t)
    End Sub

    ''' <summary>Unlinks a structure from a project; the structure itself stays in the file.</summary>
    Private Sub DeleteRecordTFromTblProjectItems(ByVal FieldID As Integer, ByVal ProjectID As Integer, ByVal StructID As Integer)
        ExecuteProjectSql("DELETE FROM tblprojectitems WHERE FieldID = @f AND ProjectID = @p AND StructID = @s", FieldID, ProjectID, StructID)
    End Sub

    ''' <summary>Deletes a project (tblProjects row, its saved view and its structure links).</summary>
    Private Sub DeleteRecordTFromTblProjects(ByVal ProjectID As Integer)
        ExecuteProjectSql("DELETE FROM tblprojectitems WHERE ProjectID = @f; DELETE FROM WinSURV3DSettings WHERE ProjectID = @f; DELETE FROM tblProjects WHERE ProjectID = @f", ProjectID)
    End Sub

    ''' <summary>Runs a statement on the project file with the values as @f, @p, @s.</summary>
    Private Sub ExecuteProjectSql(ByVal Sql As String, ByVal ParamArray Values() As Object)
        Using con As New SqlConnection(ConnectString), cmd As New SqlCommand(Sql, con)
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue({"@f", "@p", "@s"}(i), Values(i))
            Next
            If OpenSQL_Connection(con) Then cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Finds the slot node (filling its structure first) and makes it selectedNode; Nothing when the slot is not in the open project.</summary>
    Public Sub SearchSlotNode(ByVal StructID As Integer, ByVal SlotID As Integer)
        selectedNode = Nothing
        If OpenedProjectNode Is Nothing Then Exit Sub
        Dim s As Node = OpenedProjectNode.Items("STR" & StructID)
        If s Is Nothing Then Exit Sub
        If s.Items("SLO" & SlotID) Is Nothing Then FillNode_WinSURV3D(s)
        s.Expanded = True
        selectedNode = s.Items("SLO" & SlotID)
        If selectedNode Is Nothing Then Exit Sub
        selectedNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' A new well path (survinfo) in the slot, tied in at NS, EW, TVD, with a first station (blnFirst)
    ''' and a second one when MD2 is given. Returns its Well_ID (-1 when it could not be made).
    ''' </summary>
    Public Function AddNewWellPath(ByVal TieNS As Double, ByVal TieEW As Double, ByVal TieTVD As Double, ByVal SlotID As Integer, ByVal GeoMagnetics As String,
                                   ByVal SurveyType As String, ByVal blnTargetCurve As Boolean, ByVal CurveName As String, ByVal CurveColor As Integer,
                                   ByVal JobNo As String, ByVal blnFirst As Boolean, ByVal MD1 As Double, ByVal Inc1 As Double, ByVal Azm1 As Double,
                                   ByVal Comment As String, ByVal VSP As Double, ByVal MD2 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double,
                                   ByVal RootPlanID As Integer, ByVal blnPlot As Boolean, ByVal blnLabel As Boolean) As Integer
        Try
            Dim ds As New Dataset_Target
            Dim r As DataRow = ds.survinfo.NewRow
            r("Slot_ID") = SlotID
            r("Wellpath_NAME") = CurveName
            r("SurveyType") = SurveyType.ToUpper
            r("JobNO") = JobNo
            r("Feet/Meters") = If(LENUNIT, -1, 0)
            r("TIE_IN_NS") = TieNS : r("TIE_IN_EW") = TieEW : r("TIE_IN_TVD") = TieTVD
            r("AutoCadColor") = CurveColor
            r("LineType") = 0
            r("DisplayFlags") = If(blnPlot, -1, 0)
            r("Label_Flags") = If(blnLabel, -1, 0)
            r("Method_of_Calculation") = 0
            r("NorthReference") = If(CurProject Is Nothing, 0, CurProject.NorthRef)
            r("VSP") = VSP
            r("MagDate") = Now
            r("parent_well_id") = If(IsNumeric(ParentWellID), CInt(ParentWellID), 0)
            r("int2") = RootPlanID
            r("text2") = If(blnTargetCurve, "TARGET CURVE", "")
            r("Settings") = ""
            ds.survinfo.Rows.Add(r)
            Call New Dataset_TargetTableAdapters.survinfoTableAdapter().Update(ds.survinfo)
            Dim WellID As Integer = r("Well_ID")
            For Each st In {New Double() {If(blnFirst, MD1, -9999.9999), Inc1, Azm1}, New Double() {MD2, Inc2, Azm2}}
                If st(0) <= -9999 Then Continue For
                Dim sr As DataRow = ds.SURVEYS.NewRow
                sr("Well_ID") = WellID : sr("MD") = st(0) : sr("Inc") = st(1) : sr("AZIMUTH") = st(2)
                sr("Type") = DefaultSurveyTool : sr("Comment") = Comment : sr("Date") = Now
                ds.SURVEYS.Rows.Add(sr)
            Next
            ' A pasted curve (ProcessingPasteCurve) is a copy of the copied curve's stations.
            If ProcessingPasteCurve AndAlso CurXSurveys.IsContain(CStr(CopiedCurveID)) Then
                For Each s As Surveys.Survey In CurXSurveys(CStr(CopiedCurveID)).XSurvey
                    ds.SURVEYS.Rows.Add(Nothing, WellID, s.MD, s.Inc, s.Azm, Val(s.BHAno), s.Type, s.Comment, Now)
                Next
            End If
            If ds.SURVEYS.Rows.Count > 0 Then Call New Dataset_TargetTableAdapters.SURVEYSTableAdapter().Update(ds.SURVEYS)
            Return WellID
        Catch ex As Exception
            LogException(ex, "AddNewWellPath", CurveName)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The project made by the project wizard: its tree node under the field, a structure, slot, actual
    ''' and planned well paths, then the project is opened.
    ''' </summary>
    Public Sub ProcessAddNewProject(ByVal ProjectID As Integer, ByVal ProjectName As String, ByVal GeoMagnetics As String, ByVal LenUnit As Integer,
                                    ByVal JobID As String, ByVal Elevation As Double, ByVal RKB As Double)
        Try
            Dim p As New Dataset_Target.tblProjectsDataTable
            Call New Dataset_TargetTableAdapters.tblProjectsTableAdapter().FillByProjectID(p, ProjectID)
            If p.Rows.Count = 0 Then Exit Sub
            Dim FieldID As Integer = p.Rows(0)("FieldID")
            ' The structure and slot stand at the grid position of the project's geodetics.
            Dim Origin As clsGEOInput = FillGEOCLASS(GeoMagnetics)
            Dim StructID As Integer = CreateNewStruct(ProjectName, FieldID, ProjectID, Elevation, Val(Origin.P05_InputGridX), Val(Origin.P06_InputGridY))
            Dim SlotID As Integer = CreateNewHawkeyeSlot(ProjectName, StructID, GeoMagnetics, " ", RKB, Val(Origin.P05_InputGridX), Val(Origin.P06_InputGridY))
            ParentWellID = 0
            AddNewWellPath(0, 0, 0, SlotID, GeoMagnetics, "Survey", False, "Actual", -Color.Red.ToArgb, JobID, False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
            AddNewWellPath(0, 0, 0, SlotID, GeoMagnetics, "Proposal", False, "Plan", -Color.Blue.ToArgb, JobID, False, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0, 0, 0, True, True)
            LENUNIT = (LenUnit <> 0)
            ProcessInputFormat(2, False, FieldID & "|" & ProjectID, True)
        Catch ex As Exception
            LogException(ex, "ProcessAddNewProject", ProjectName)
            MessageBox.Show("The new project could not be created." & vbCrLf & ex.Message, strProgramName)
        End Try
    End Sub

    ''' <summary>
    ''' The [PROJECT] section of a pasted sheet (lines "label TAB value" from FirstLine on) as a new
    ''' project of the field pasted before it (else the open one) in the file of Connect. Returns its ID, -1 on failure.
    ''' </summary>
    Private Function AddNewProject(ByVal Index As Integer, ByVal Lines() As String, ByVal FirstLine As Integer, ByVal Connect As String) As Integer
        Try
            Dim FieldID As Integer = If(CurProject Is Nothing, 0, CurProject.FieldID)
            For k As Integer = Index - 1 To 0 Step -1
                If BigArr(k, 0) = "[FIELD/COMPANY]" AndAlso Val(BigArr(k, 2)) > 0 Then FieldID = BigArr(k, 2) : Exit For
            Next
            Dim ds As New Dataset_Target, p As DataRow = ds.tblProjects.NewRow
            p("FieldID") = FieldID : p("Date_Initiated") = Now : p("NorthRef") = 0 : p("LenUnit") = -1 : p("RefTVDToMSL") = 0
            For l As Integer = FirstLine To Math.Min(FirstLine + 10, Lines.GetUpperBound(0))
                Dim kv() As String = Lines(l).Trim(vbLf, vbCr).Split(vbTab)
                If kv.Length < 2 OrElse kv(0).Trim.StartsWith("[") Then Exit For
                Dim label As String = kv(0).ToUpper, v As String = kv(1).Trim
                Select Case True
                    Case label.Contains("PROJECT") AndAlso label.Contains("NAME") : p("Project_Name") = v
                    Case label.Contains("NORTH") : p("NorthRef") = If(v.ToUpper.StartsWith("T"), -1, 0)
                    Case label.Contains("UNIT") : p("LenUnit") = If(v.ToUpper.StartsWith("M"), 0, -1)
                    Case label.Contains("OPERATOR") : p("Operator_Company_Name") = v
                    Case label.Contains("SERVICE") : p("Service_Company") = v
                    Case label.Contains("TYPE") : p("Project_Type") = v
                    Case label.Contains("COMMENT") : p("Comments") = v
                    Case label.Contains("GEO") : p("GEOMAGNETICS") = v
                    Case label.Contains("TVD") AndAlso IsNumeric(v) : p("RefTVDToMSL") = CDbl(v)
                End Select
            Next
            If IsDBNull(p("Project_Name")) Then BigArr(Index, 6) = "[PROJECT] has no project name." : Return -1
            SaveSheetRow(New Dataset_TargetTableAdapters.tblProjectsTableAdapter, p, Connect)
            Return p("ProjectID")
        Catch ex As Exception
            LogException(ex, "AddNewProject", Connect)
            BigArr(Index, 6) = "[PROJECT]: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>The end of the start: HawkEye Field shows its start-up tips.</summary>
    Private Sub FirstRun()
        If intViewer = TypeUsage.Field Then CheckAndGetUpdateTips()
    End Sub

    ''' <summary>The split (datasheet) view: the main container under the ribbon, the drill-hole panel as Show Drill Hole leaves it, the splitters at their saved distances.</summary>
    Public Sub SetCaseView7(ByVal strView As String)
        AdjustMainContainer()
        Try
            SplitContainer1.Panel1Collapsed = Not ShowDrillHole
            If SplitContainer1Dis > 0 AndAlso SplitContainer1Dis < SplitContainer1.Width Then SplitContainer1.SplitterDistance = SplitContainer1Dis
            Dim d As Integer = If(RightTab.SelectedTab Is tabSurvey, SixthContainerTabSurvey, SixthContainerDis)
            If d > SixthContainer.Panel1MinSize AndAlso d < SixthContainer.Width - SixthContainer.Panel2MinSize Then SixthContainer.SplitterDistance = d
        Catch ex As Exception
            LogException(ex, "SetCaseView7", strView)
        End Try
    End Sub
End Class
