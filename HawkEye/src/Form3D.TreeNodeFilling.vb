Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms.ListView
Imports Ab3d.DXEngine.Utilities
Imports Ab3d.Meshes
Imports Newtonsoft.Json
Imports Xceed.SmartUI.Controls.ButtonPanel.ButtonPanel
Imports Xceed.SmartUI.Controls.Ribbon
Imports Xceed.SmartUI.Controls.TreeView.Node
Imports Xceed.SmartUI.Controls.TreeView.TreeView
Imports Xceed.SmartUI.SmartItem

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills nodeToFill with its children, replacing what it held, and for a project node opens
    ''' that project into the form. The second Tag part, read into PROJECT_ID, is the ID of the
    ''' node's own record, so it is a field, project, structure or slot ID depending on the level;
    ''' it is a project ID only in the PRO case. The wait cursor set here is reset in Finally.
    ''' </summary>
    Public Sub FillNode_WinSURV3D(ByVal nodeToFill As Xceed.SmartUI.Controls.TreeView.Node, Optional ByVal FilesList As String = "")
        Dim Key_Plugin As String

        Dim PROJECT_ID As Long

        Me.Cursor = Cursors.WaitCursor
        Dim strNodeName As String = ""
        Dim wellNode As Xceed.SmartUI.Controls.TreeView.Node = Nothing

        Dim DummyNode As Xceed.SmartUI.Controls.TreeView.Node = Nothing
        Dim StructID As Integer
        Dim DrillingSiteID As Integer
        Dim North As Double
        Dim East As Double

        ' Tag is split late-bound. A Tag with no backtick gives one part and leaves PROJECT_ID at
        ' 0; e.g. STR`12`40 gives key STR and PROJECT_ID 12.
        Dim arrStr() As String = nodeToFill.Tag.split("`")
        Key_Plugin = arrStr(0)
        If arrStr.GetUpperBound(0) >= 1 Then
            PROJECT_ID = arrStr(1)
        End If
        Dim strSQLQuery As String = ""

        Dim sqlCMD As SqlCommand
        Dim dtr As SqlDataReader
        Dim sqlConn As New SqlClient.SqlConnection(ConnectString)
        Try
            ' Clearing first removes the placeholder child and any earlier children, so filling
            ' the same node again does not duplicate entries.
            nodeToFill.Items.Clear()
            sqlConn.Open()

            Select Case Key_Plugin
                Case "ROO" 'Root Node (list wells - in this case Structures)
                    ' An empty strWinFieldQuery selects fields with DatabaseID 2 in Field_ID
                    ' order; otherwise the stored query is used as is, and its rows must still
                    ' supply Field_Name, Field_ID and NorthRef for the loop below.
                    If strWinFieldQuery = "" Then
                        strSQLQuery = "SELECT Field_ID, Field_Name, GeoMagnetics, NorthRef" & _
                        " FROM WinField WHERE DatabaseID = 2 ORDER BY Field_ID"
                    Else
                        strSQLQuery = strWinFieldQuery
                    End If


                    sqlCMD = New SqlClient.SqlCommand(strSQLQuery, sqlConn)

                    'load structures of the selected sourceDB
                    dtr = sqlCMD.ExecuteReader()
                    ' With no field rows, one default field and project are created and named
                    ' after the HawkEye file name up to its first dot, e.g. Gulf.hwk gives Gulf;
                    ' the value FillDefaultWinFieldAndProject returns becomes the node's ID and
                    ' the extra Tag part is 0.
                    If Not dtr.HasRows Then
                        Dim strCurFilePath As String = Path.GetFileName(HawkEyeFilePath)
                        Dim seperate As Integer = InStr(strCurFilePath, ".")
                        Dim Field_Name As String = strCurFilePath.Substring(0, seperate - 1)
                        Dim index1 As Integer = 0

                        Dim PROJECT_ID_local As Integer = FillDefaultWinFieldAndProject(Field_Name, True, index1)
                        strNodeName = Field_Name
                        wellNode = New Xceed.SmartUI.Controls.TreeView.Node(strNodeName)
                        wellNode.UseMnemonic = False
                        wellNode.Expanded = False

                        Dim intFIELD_ID_Local As Integer
                        intFIELD_ID_Local = 0

                        wellNode.Tag = ("FIE" & "`" & (PROJECT_ID_local) & "`" & (intFIELD_ID_Local))

                        wellNode.ImageIndex = 14
                        AddHandler wellNode.ExpandedChanging, AddressOf node_ExpandedChanging

                        ' The placeholder makes the field expandable without querying its projects
                        ' now; its Tag is compared by reference with DummyNodeTag, as at the
                        ' project level below.
                        DummyNode = New Xceed.SmartUI.Controls.TreeView.Node("")

                        DummyNode.Tag = DummyNodeTag
                        wellNode.Items.Add(DummyNode)
                        nodeToFill.Items.Add(wellNode)


                    Else

                        ' Rows with an empty Field_Name are skipped and get no node.
                        Do While dtr.Read()
                            strNodeName = dtr("Field_Name")

                            If strNodeName <> "" Then
                                wellNode = New Xceed.SmartUI.Controls.TreeView.Node(strNodeName)
                                wellNode.UseMnemonic = False
                                wellNode.Expanded = False
                                Dim intGMFIELD As Integer = 0

                                ' A null or blank NorthRef becomes 0, so a field Tag always has
                                ' three parts, e.g. FIE`5`0; the project level reads the second
                                ' and third parts as FieldOpen and FieldNorthRef.
                                If IsDBNull(dtr("NorthRef")) OrElse dtr("NorthRef").ToString.Trim = "" Then
                                    intGMFIELD = 0
                                Else
                                    intGMFIELD = dtr("NorthRef")
                                End If


                                wellNode.Tag = ("FIE" & "`" & (dtr("Field_ID")) & "`" & (intGMFIELD))

                                wellNode.ImageIndex = 14
                                AddHandler wellNode.ExpandedChanging, AddressOf node_ExpandedChanging
                                DummyNode = New Xceed.SmartUI.Controls.TreeView.Node("")

                                DummyNode.Tag = DummyNodeTag
                                wellNode.Items.Add(DummyNode)
                                nodeToFill.Items.Add(wellNode)
                            End If
                        Loop

                    End If

                ' Here PROJECT_ID holds the field ID from the FIE Tag, so the query lists that
                ' field's projects in ProjectID order; rows with an empty Project_Name get no
                ' node.
                Case "FIE" 'Project Node (list wells - in this case Structures)


                    strSQLQuery = "SELECT ProjectID, Project_Name, GeoMagnetics" & _
                    " FROM tblProjects WHERE FieldID = " & PROJECT_ID & " ORDER BY ProjectID "

                    sqlCMD = New SqlClient.SqlCommand(strSQLQuery, sqlConn)

                    'load structures of the selected sourceDB
                    dtr = sqlCMD.ExecuteReader()
                    If dtr.HasRows() Then
                        Do While dtr.Read()
                            strNodeName = dtr("Project_Name")

                            If strNodeName <> "" Then

                                wellNode = New Xceed.SmartUI.Controls.TreeView.Node(strNodeName)
                                wellNode.UseMnemonic = False
                                wellNode.Expanded = False
                                Dim strGMPROJECT As String = ""

                                ' A project without stored geomagnetics gets a fixed default
                                ' string, which is carried as the third Tag part.
                                If IsDBNull(dtr("GEOMAGNETICS")) OrElse dtr("GEOMAGNETICS").ToString.Trim = "" Then
                                    strGMPROJECT = "|None|None|CLARKE 1866|USFEET|0|0|0|0|00N|0|0|0W|0°|False|Texas|Anderson||LAMBERT|294.9786982|6378206.4|30.1166666667|31.8833333333|29.6666666667|-100.3333333333|0|0|0|0|2000000|0|0"
                                Else
                                    strGMPROJECT = dtr("GEOMAGNETICS")
                                End If


                                wellNode.Tag = ("PRO" & "`" & (dtr("ProjectID")) & "`" & (strGMPROJECT))
                                ' The tooltip shows the project ID, and the ID and geomagnetics
                                ' string travel in the Tag, e.g. PRO`9` followed by that string.
                                wellNode.ToolTipText = dtr("ProjectID")
                                wellNode.ImageIndex = 18
                                AddHandler wellNode.ExpandedChanging, AddressOf node_ExpandedChanging
                                DummyNode = New Xceed.SmartUI.Controls.TreeView.Node("")

                                DummyNode.Tag = DummyNodeTag
                                wellNode.Items.Add(DummyNode)
                                nodeToFill.Items.Add(wellNode)
                            End If
                        Loop

                    End If


                ' Everything to the end of this case rebuilds the form's state for PROJECT_ID.
                ' blnLoadingProjectNode stays True until the grid is formatted, and both Catch
                ' blocks reset it and hide the progress form if a step throws.
                Case "PRO" 'If the node is a Project or Wellpath node
                    blnLoadingProjectNode = True
                    OpenfrmProgress("Please wait while HawkEye is processing data ...", True)

                    ' Ellipses and proximity are switched off and earlier plan lists are emptied
                    ' so nothing from the previously open project stays in the view.
                    chkShowEllipses.Checked = False
                    CollapseProjectNode()

                    chkCalculateProximity.Checked = False
                    blnCalculateProximity = False

                    ResetTargetPlaneHandle()

                    If curXPlans.Count > 0 Then curXPlans.Clear()
                    If PlansCurve.Count > 0 Then PlansCurve.Clear()

                    If nodeToFill.Items.Count > 0 Then
                        If nodeToFill.Items(0).Tag Is DummyNodeTag Then
                            nodeToFill.Items.Remove(nodeToFill.Items(0))
                        End If
                    End If

                    GetDefaultSpaceLimit()

                    ' The four default IDs start at -1; DefaultSlotID is used further down only
                    ' when positive, and DefaultWorkID and DefaultProposalID are set only when an
                    ' empty project gets its default wellpaths.
                    DefaultStructID = -1
                    DefaultSlotID = -1

                    DefaultWorkID = -1
                    DefaultProposalID = -1

                    Dim nodeTag As String()
                    ' The parent field node's Tag supplies the field ID and NorthRef; e.g. parent
                    ' Tag FIE`5`1 gives FieldOpen 5 and FieldNorthRef 1.
                    nodeTag = (nodeToFill.ParentItem.Tag).ToString.Split("`"c)
                    FieldOpen = nodeTag(1)
                    FieldNorthRef = nodeTag(2)
                    ProjectOpen = PROJECT_ID

                    ' The recent-project entry joins node text, project ID, field ID and the
                    ' HawkEye file path with backticks, e.g. Alpha`9`5` followed by the path.
                    Dim strFile As String = nodeToFill.Text & "`" & ProjectOpen & "`" & FieldOpen & "`" & HawkEyeFilePath
                    AddRecentProject(strFile)

                    ' The comma-delimited lists of opened structure, slot and curve nodes start
                    ' empty; the structure and slot levels append ,ID, entries to the first two
                    ' through SearchAndAdd.
                    strStructureNodes = ""
                    strSlotNodes = ""
                    strCurveNodes = ""

                    ' After FillInforForCurProject loads CurProject, the field and project IDs are
                    ' taken from it rather than from the Tags, and WinSURV3DOpenNode records them
                    ' as field|project, e.g. 5|9.
                    FillInforForCurProject(PROJECT_ID)

                    FieldOpen = CurProject.FieldID
                    ProjectOpen = CurProject.Project_ID
                    WinSURV3DOpenNode = FieldOpen & "|" & ProjectOpen


                    curContextMenuTarget = -1

                    ProjectField = New clsField
                    ProjectField.Field_ID = CurProject.FieldID
                    ProjectField.NorthRef = CurProject.NorthRef

                    ' LinearUnit 0 selects meters; any other value selects US feet, and LENUNIT
                    ' True means feet for the rest of the form.
                    If CurProject.LinearUnit = 0 Then
                        ProjectField.Linear_Unit1 = "METERS"
                        LENUNIT = False
                    Else
                        ProjectField.Linear_Unit1 = "USFEET"
                        LENUNIT = True
                    End If

                    ' Geodetics are initialised from the project's geomagnetics string before the
                    ' output unit is set, because the unit settings below are applied to the
                    ' initialised Geo.
                    Geo.InitGeodetics(CurProject.GeoMagnetics, strMagFile, CalculateTRS)



                    ' Output conversion is 3.2808333333333333 per meter for USFEET and 1 for
                    ' METERS; GetConversion then relates that output unit to the unit the user
                    ' enters data in. The same unit settings are applied again before the origin
                    ' calculation.
                    Select Case LENUNIT
                        Case True
                            Geo.Output_LinearUnit = "USFEET"
                            Geo.Output_LinearConversion = 3.2808333333333333
                        Case Else
                            Geo.Output_LinearUnit = "METERS"
                            Geo.Output_LinearConversion = 1.0#
                    End Select

                    Geo.InputUnitFromUser = CurProject.InputUnitFromUser
                    Geo.GetConversion(Geo.Output_LinearUnit, Geo.InputUnitFromUser)

                    ' Lists the project's structures through tblProjectItems joined to Struct, in
                    ' StructID order, with each structure's reference slot and grid position.
                    strSQLQuery =
                                "SELECT T.StructID,  S.Structure_Name, S.Slot_Reference, S.Struct_Easting, S.Struct_Northing" & _
                                " FROM tblProjectItems T, Struct S" & _
                                " WHERE T.StructID = S.Struct_ID AND ProjectID = " & PROJECT_ID & _
                                " ORDER BY StructID "

                    sqlCMD = New SqlClient.SqlCommand(strSQLQuery, sqlConn)

                    'load structures of the selected sourceDB

                    dtr = sqlCMD.ExecuteReader()
                    ' Unnamed structures are counted from 0, and UpdateStructName gets the 1-based
                    ' ordinal, so the first and second unnamed structures get 1 and 2.
                    ' arrStructEmpty has room for 201 structure IDs.
                    Dim arrStructEmpty(200) As String
                    Dim intCountStructEmpty As Integer
                    intCountStructEmpty = -1
                    Dim dbStructEasting, dbStructNorthing As Double
                    If dtr.HasRows Then
                        Do While dtr.Read()
                            StructID = dtr("StructID")
                            ' A structure without a reference slot falls back to the project's
                            ' LastDrillingSite; null coordinates become 0 before they reach
                            ' CheckHawkEyeSlotData.
                            If IsDBNull(dtr("Slot_Reference")) OrElse dtr("Slot_Reference").ToString.Trim = "" Then
                                DrillingSiteID = CurProject.LastDrillingSite
                            Else
                                DrillingSiteID = dtr("Slot_Reference")
                            End If

                            If IsDBNull(dtr("Struct_Easting")) Then
                                dbStructEasting = 0
                            Else
                                dbStructEasting = dtr("Struct_Easting")
                            End If

                            If IsDBNull(dtr("Struct_Northing")) Then
                                dbStructNorthing = 0
                            Else
                                dbStructNorthing = dtr("Struct_Northing")
                            End If

                            If IsDBNull(dtr("Structure_Name")) OrElse dtr("Structure_Name") = ("") Then
                                intCountStructEmpty = intCountStructEmpty + 1
                                strNodeName = UpdateStructName(dtr("StructID"), intCountStructEmpty + 1)
                            Else
                                strNodeName = dtr("Structure_Name")
                            End If


                            ' A name still empty after UpdateStructName records the structure ID
                            ' in arrStructEmpty, and that structure gets no node.
                            If strNodeName = "" Then
                                arrStructEmpty(intCountStructEmpty) = dtr("StructID")
                            End If

                            If strNodeName <> "" Then
                                wellNode = New Xceed.SmartUI.Controls.TreeView.Node(strNodeName)
                                wellNode.UseMnemonic = False
                                wellNode.Expanded = False
                                ' Structure Tags carry the structure ID and its reference slot,
                                ' e.g. STR`12`40, with tooltip 12 | 40 and Key STR12.
                                wellNode.Tag = ("STR" & "`" & (StructID) & "`" & (DrillingSiteID))
                                wellNode.ToolTipText = StructID & " | " & DrillingSiteID
                                wellNode.ImageIndex = 32
                                wellNode.Key = "STR" + StructID.ToString
                                AddHandler wellNode.ExpandedChanging, AddressOf node_ExpandedChanging
                                DummyNode = New Xceed.SmartUI.Controls.TreeView.Node("")

                                DummyNode.Tag = DummyNodeTag
                                wellNode.Items.Add(DummyNode)
                                nodeToFill.Items.Add(wellNode)

                                ' Each listed structure is passed to CheckHawkEyeSlotData with its
                                ' name plus " _ Slot" and its easting and northing.
                                CheckHawkEyeSlotData(strNodeName & " _ Slot", StructID, CurProject.GeoMagnetics, dbStructEasting, dbStructNorthing)

                            End If
                        Loop

                        ' After the loop StructID and DrillingSiteID hold the last row read. With
                        ' no remembered drilling site, or one whose slot row no longer exists, the
                        ' project adopts that last structure and slot; otherwise only
                        ' LastStructure is set to the structure owning the remembered slot.
                        ' Example: structures 3 and 7 with LastDrillingSite 0 leave LastStructure
                        ' 7.
                        If CurProject.LastDrillingSite = 0 Then
                            CurProject.CurSlotReference = DrillingSiteID
                            CurProject.LastDrillingSite = DrillingSiteID
                            CurProject.LastStructure = StructID
                        Else
                            SlotsTableAdapter.Connection.ConnectionString = ConnectString
                            SlotsTableAdapter.FillBySlot_ID(DataSet_Target.Slots, CurProject.LastDrillingSite)
                            If DataSet_Target.Slots.Rows.Count = 0 Then
                                CurProject.CurSlotReference = DrillingSiteID
                                CurProject.LastDrillingSite = DrillingSiteID
                                CurProject.LastStructure = StructID
                            Else
                                CurProject.LastStructure = DataSet_Target.Slots.Rows(0)("Struct_ID")
                            End If

                        End If


                    Else

                        ' A project with no structures gets one structure and one slot created at
                        ' once, named after the project, or in a well view after the checked-in
                        ' well when curJob has a well name.
                        Dim StrucKeyLocal As Integer
                        Dim slotKeyLocal As Integer

                        StrucKeyLocal = 0
                        slotKeyLocal = 0
                        If intViewer = TypeUsage.Field Then
                            StrucKeyLocal = CreateNewStruct(CurProject.Project_Name, CurProject.FieldID, CurProject.Project_ID, 0)
                            slotKeyLocal = CreateNewHawkeyeSlot(CurProject.Project_Name, StrucKeyLocal, CurProject.GeoMagnetics, " ", 0)
                        Else
                            If LT_Viewer.curJob.wellname = "" Then 'Well view and well is not checked in
                                StrucKeyLocal = CreateNewStruct(CurProject.Project_Name, CurProject.FieldID, CurProject.Project_ID, 0)
                                slotKeyLocal = CreateNewHawkeyeSlot(CurProject.Project_Name, StrucKeyLocal, CurProject.GeoMagnetics, " ", 0)
                            Else 'well view and well is checked in
                                StrucKeyLocal = CreateNewStruct(LT_Viewer.curJob.wellname, CurProject.FieldID, CurProject.Project_ID, 0)
                                slotKeyLocal = CreateNewHawkeyeSlot(LT_Viewer.curJob.wellname, StrucKeyLocal, CurProject.GeoMagnetics, " ", 0)
                            End If
                        End If

                        ' Two empty wellpaths are created on the new slot, an Actual survey drawn
                        ' in red and a Plan proposal drawn in blue, both given as negated ARGB
                        ' values; their returned IDs become DefaultWorkID and DefaultProposalID.
                        DefaultWorkID = AddNewWellPath(0.0, 0.0, 0.0, slotKeyLocal, CurProject.GeoMagnetics, "Survey", False, "Actual", -(Color.Red.ToArgb), " ", 0, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0.0, 0.0, 0, True, True)
                        DefaultProposalID = AddNewWellPath(0.0, 0.0, 0.0, slotKeyLocal, CurProject.GeoMagnetics, "Proposal", False, "Plan", -(Color.Blue.ToArgb), " ", 0, -9999.9999, 0, 0, " ", 0.0000001, -9999.9999, 0.0, 0.0, 0, True, True)

                        'Add Default Target
                        If intViewer = TypeUsage.Field Then
                            ' Only the field view gets a default cylinder target; its reference
                            ' string joins DEFAULT, structure ID, slot ID and project ID with
                            ' pipes, e.g. DEFAULT|12|40|9.
                            Dim tmpSTRING As String
                            tmpSTRING = "DEFAULT|" & CStr(StrucKeyLocal) & "|" & CStr(slotKeyLocal) & "|" & CurProject.Project_ID
                            CreateNewTargetForProposal(CurProject.Project_Name & " Target", "CYLINDER", tmpSTRING, -1, -1, -1, -1, -1, 0, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
                        End If
                        ' The new structure and slot become the project's current ones, and one
                        ' structure node is added for them in the same form the query branch uses.
                        CurProject.LastStructure = StrucKeyLocal
                        CurProject.CurSlotReference = slotKeyLocal
                        CurProject.LastDrillingSite = slotKeyLocal

                        strNodeName = CurProject.Project_Name
                        wellNode = New Xceed.SmartUI.Controls.TreeView.Node(strNodeName)
                        wellNode.UseMnemonic = False
                        wellNode.Expanded = False

                        wellNode.Tag = ("STR" & "`" & (StrucKeyLocal) & "`" & (slotKeyLocal))
                        wellNode.ToolTipText = StrucKeyLocal & " | " & slotKeyLocal
                        wellNode.ImageIndex = 32
                        wellNode.Key = "STR" + StrucKeyLocal.ToString
                        AddHandler wellNode.ExpandedChanging, AddressOf node_ExpandedChanging
                        DummyNode = New Xceed.SmartUI.Controls.TreeView.Node("")

                        DummyNode.Tag = DummyNodeTag
                        wellNode.Items.Add(DummyNode)
                        nodeToFill.Items.Add(wellNode)


                    End If


                    ' The typed Struct and Slots tables are refilled for the project; the STR
                    ' level looks up structure rows in this Struct table.
                    StructTableAdapter.Connection.ConnectionString = ConnectString
                    StructTableAdapter.FillByProjectID(DataSet_Target.Struct, PROJECT_ID)
                    CurProject.NumOfStructs = DataSet_Target.Struct.Count

                    SlotsTableAdapter.Connection.ConnectionString = ConnectString

                    SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, PROJECT_ID)

                    ' The first loop only detects whether any slot has bln1 null or False; the
                    ' second marks each such slot True and copies its structure's Elevation into
                    ' dbl1 formatted to two decimals, e.g. 12.3 becomes 12.30. The table is
                    ' written back only when a row changed.
                    If DataSet_Target.Slots.Count > 0 Then

                        Dim blnExisted As Boolean = False

                        For i As Integer = 0 To DataSet_Target.Slots.Rows.Count - 1
                            Dim drSpecificSlot As DataRow = DataSet_Target.Slots.Rows(i)
                            If IsDBNull(drSpecificSlot("bln1")) OrElse drSpecificSlot("bln1") = False Then
                                blnExisted = True
                                Exit For
                            End If
                            drSpecificSlot = Nothing
                        Next

                        If blnExisted Then
                            Dim blnUpdated As Boolean = False
                            For i As Integer = 0 To DataSet_Target.Slots.Rows.Count - 1
                                Dim drSpecificSlot As DataRow = DataSet_Target.Slots.Rows(i)
                                Dim drStruct As DataRow


                                If IsDBNull(drSpecificSlot("bln1")) OrElse drSpecificSlot("bln1") = False Then
                                    drStruct = DataSet_Target.Struct.FindByStruct_ID(drSpecificSlot("Struct_ID"))
                                    blnUpdated = True
                                    drSpecificSlot("bln1") = True
                                    drSpecificSlot("dbl1") = Format(drStruct("Elevation"), "0.00")
                                End If
                                drSpecificSlot = Nothing
                            Next
                            If blnUpdated Then
                                SlotsTableAdapter.Update(DataSet_Target.Slots)
                            End If
                        End If
                    End If

                    GetProjectSettings()

                    Dim rowTarget As DataRow
                    TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
                    ' Row 0 of tblProjects is this project's row; its origin, RefTVDToMSL and
                    ' blnUsingRefSlot columns are read below.
                    TblProjectsTableAdapter.FillByProjectID(DataSet_Target.tblProjects, PROJECT_ID)
                    Dim rowLocalProject As DataRow = DataSet_Target.tblProjects.Rows(0)

                    ' With no current slot, the slot DefaultSlotID names is used when positive and
                    ' present, else the first slot row; its structure becomes the only opened
                    ' structure, also written to settings row 0. Otherwise rowTarget is the
                    ' remembered slot, or Nothing if that slot is not in the table.
                    If CurProject.LastDrillingSite = 0 Then
                        If DefaultSlotID > 0 Then
                            rowTarget = DataSet_Target.Slots.FindBySLOT_ID(DefaultSlotID)
                            If rowTarget Is Nothing Then
                                rowTarget = DataSet_Target.Slots.Rows(0)
                            End If
                        Else
                            rowTarget = DataSet_Target.Slots.Rows(0)
                        End If
                        CurProject.LastDrillingSite = rowTarget("Slot_ID")
                        CurProject.CurSlotReference = rowTarget("Slot_ID")
                        CurProject.LastStructure = rowTarget("Struct_ID")
                        CurProject.OpenedStructures = CurProject.LastStructure
                        DataSet_Target.WinSURV3DSettings.Rows(0)("OpenedStructures") = CurProject.OpenedStructures
                        CurProject.OpenedSlots = CurProject.LastDrillingSite
                    Else
                        rowTarget = DataSet_Target.Slots.FindBySLOT_ID(CurProject.LastDrillingSite)
                    End If


                    ' A TurnOnStructures value of ~ is replaced by a list holding only the current
                    ' slot's structure, e.g. ,12, for structure 12.
                    If CurProject.TurnOnStructures = "~" AndAlso Not rowTarget Is Nothing Then
                        CurProject.TurnOnStructures = "," & rowTarget("Struct_ID") & ","
                    End If


                    ' If either stored origin column is null, the current slot's Northing and
                    ' Easting are used, or 0,0 when there is no slot or its Northing is null. If
                    ' both are stored as 0,0 and the slot's Northing exceeds 1000, the slot
                    ' position is used; otherwise the stored origin stands. Example: stored 0,0
                    ' and slot Northing 2500000 gives the slot position.
                    If IsDBNull(rowLocalProject("OriginEasting")) Or IsDBNull(rowLocalProject("OriginNorthing")) Then
                        If rowTarget Is Nothing Then
                            CurProject.OriginNorthing = 0.0#
                            CurProject.OriginEasting = 0.0#
                        Else
                            If IsDBNull(rowTarget("Northing")) Then
                                CurProject.OriginNorthing = 0.0#
                                CurProject.OriginEasting = 0.0#
                            Else
                                CurProject.OriginNorthing = rowTarget("Northing")
                                CurProject.OriginEasting = rowTarget("Easting")
                            End If
                        End If
                    Else
                        If rowLocalProject("OriginNorthing") = 0 AndAlso rowLocalProject("OriginEasting") = 0 AndAlso (Not rowTarget Is Nothing) AndAlso rowTarget("Northing") > 1000 Then
                            CurProject.OriginNorthing = rowTarget("Northing")
                            CurProject.OriginEasting = rowTarget("Easting")
                        Else
                            CurProject.OriginNorthing = rowLocalProject("OriginNorthing")
                            CurProject.OriginEasting = rowLocalProject("OriginEasting")
                        End If
                    End If


                    '*******************************************************************************************
                    With Geo
                        ' Geo is set from the project before computing at the origin: a nonzero
                        ' NorthRef makes ProjectReference True, and the unit settings repeat those
                        ' chosen above. The convergence computed at the origin is stored in
                        ' CurProject.
                        .ProjectReference = CBool(CurProject.NorthRef)
                        .UTM_HawkEyeConnectionString = strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath
                        .strMagneticsFile = strMagFile
                        If LENUNIT Then
                            .Output_LinearConversion = 3.2808333333333333
                            .Output_LinearUnit = "USFEET"
                        Else
                            .Output_LinearConversion = 1.0#
                            .Output_LinearUnit = "METERS"
                        End If

                        .Grid_Easting_X = CurProject.OriginEasting
                        .Grid_Northing_Y = CurProject.OriginNorthing

                        .DoGeodeticCalculations(False)

                        CurProject.Convergence = .Convergence
                    End With


                    rowLocalProject("RefTVDToMSL") = 0
                    ' StructAndSlotToMSL is computed from the current structure and slot before
                    ' the TVD reference type is chosen.
                    StructAndSlotToMSL = CalculateStructAndSlotElevation(CurProject.LastStructure, CurProject.CurSlotReference)
                    If IsDBNull(rowLocalProject("RefTVDToMSL")) Then
                        rowLocalProject("RefTVDToMSL") = 1
                        CurProject.RefTVDType = 1
                        CurProject.RefTVDToMSL = 0
                    Else
                        If rowLocalProject("RefTVDToMSL") = 0 Then
                            CurProject.RefTVDType = 0
                            CurProject.RefTVDToMSL = StructAndSlotToMSL

                        Else
                            CurProject.RefTVDType = 1
                            CurProject.RefTVDToMSL = 0
                        End If
                    End If

                    ' A null blnUsingRefSlot becomes -1, the number VB gives True when converted.
                    If IsDBNull(rowLocalProject("blnUsingRefSlot")) Then
                        CurProject.blnUsingRefSlot = -1
                    Else
                        CurProject.blnUsingRefSlot = rowLocalProject("blnUsingRefSlot")
                    End If
                    rowLocalProject = Nothing

                    ' ClearBeforeFill makes this refill replace the slot rows rather than add to
                    ' them, so the offsets below are computed on the rows as stored now.
                    SlotsTableAdapter.ClearBeforeFill = True
                    SlotsTableAdapter.Connection.ConnectionString = ConnectString
                    SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, PROJECT_ID)

                    ' Geo is recomputed at the project origin so Geo.Convergence matches it;
                    ' NorthRefXY then turns each slot's Easting and Northing into East and North
                    ' offsets from that origin, which are saved to East_Offset and North_Offset
                    ' and written back in one Update.
                    If DataSet_Target.Slots.Rows.Count > 0 Then
                        With Geo
                            .Grid_Easting_X = CurProject.OriginEasting
                            .Grid_Northing_Y = CurProject.OriginNorthing
                            .DoGeodeticCalculations(False)
                        End With

                        For i As Integer = 0 To DataSet_Target.Slots.Rows.Count - 1
                            Dim rowSlot As DataRow = DataSet_Target.Slots.Rows(i)

                            NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting, CurProject.OriginNorthing, rowSlot("Easting"), rowSlot("Northing"), Geo.Convergence, 0.0#, 0.0#, East, North)

                            rowSlot("East_Offset") = East
                            rowSlot("North_Offset") = North
                            rowSlot = Nothing
                        Next i
                        SlotsTableAdapter.Update(DataSet_Target.Slots)
                    End If
                    '*******************************************************************************************

                    UpdateContentfrmProgress("Loading curve data ...", 0)


                    ' Curve data for the project is loaded before the target combos, grid curves
                    ' and lithology are set up.
                    GetInputFromWinsurv3D_UsingXSurv_Vu(PROJECT_ID, -999, True, True, False, True)


                    SearchProjectRecord(nodeToFill)


                    SetTargIDForRbCombobox(1)
                    SetTargIDForRbCombobox(2)
                    FillFromCurveForGCurve()

                    Set3DTextVisibilityForComments(False)
                    LoadLithologyOfWorkOrProposalCurve()


                    ' VSPAngle is clamped to 0 to 360, e.g. 400 becomes 360, and
                    ' IsLoadingProjectNode is True only while the up-down control receives it.
                    IsLoadingProjectNode = True
                    If CurProject.VSPAngle < 0 Then CurProject.VSPAngle = 0
                    If CurProject.VSPAngle > 360 Then CurProject.VSPAngle = 360
                    updVSPAngle.Value = IIf(CurProject.VSPAngle Is Nothing Or CurProject.VSPAngle = "", 0, CurProject.VSPAngle)
                    IsLoadingProjectNode = False

                    nodeToFill.Expanded = True
                    ' The opened field and project nodes are kept in form fields for later use.
                    currentFillNode = nodeToFill
                    OpenedFieldNode = nodeToFill.ParentItem
                    OpenedProjectNode = nodeToFill
                    'Make sure project node check box is checked in
                    CheckProjetNode()

                    'Expand the slot nodes of plotted wells
                    Dim intNumOfXSurv As Integer = curXSurveys.Count
                    ' curXSurveys is indexed from 1 to its count. Each plotted curve without a
                    ' CheckBoxCurve has its slot node searched for; when the search leaves
                    ' selectedNode set and collapsed, a recursive call fills it through the slot
                    ' level and it is expanded, so plotted wells show under their slots.
                    For j As Integer = 1 To intNumOfXSurv
                        If curXSurveys.Item(j).CheckBoxCurve Is Nothing Then
                            If curXSurveys.Item(j).plotflag = True Then
                                Dim XS_SURV As XSurv = curXSurveys.Item(j)
                                SearchSlotNode(XS_SURV.STRUCTID, XS_SURV.SlotID)

                                If Not selectedNode Is Nothing Then
                                    If Not selectedNode.Expanded Then
                                        FillNode_WinSURV3D(selectedNode, "")
                                        selectedNode.Expanded = True

                                    End If
                                End If
                                XS_SURV = Nothing
                            End If
                        End If
                    Next

                    UpdateContentfrmProgress("Calculating data for ladder plot ...", 0)
                    ' Ladder and alert data are filled twice, once for each pair of reference
                    ' combo and compared-curve list.
                    FillDataForLadder_Alerts(cmbReferencedCurve, chlProComparedCurves)
                    FillDataForLadder_Alerts(cmbRefCurveForSepFactor, chlCompared_Alerts)

                    ' The tree is scrolled relative to the project node's position, then the
                    ' project node and its field node are made visible.
                    SmartTreeView1.ScrollVertical(nodeToFill.DisplayRectangle.Location.Y - 100)
                    nodeToFill.EnsureVisible()
                    nodeToFill.ParentItem.EnsureVisible()


                    FormatGrid(False, "")
                    ' blnLoadingProjectNode is cleared once the grid is formatted; the display
                    ' steps after it run with the flag False.
                    blnLoadingProjectNode = False

                    ToggleProjectObjects(True)

                    SetMinMaxForScroll(scrDiameter)

                    ChangeWellDiameter(WellDiameter)

                    Set3DTextVisibilityForTargets()
                    Set3DTextVisibilityForCasings()
                    ' The scale label follows LENUNIT, e.g. Scale (feet).
                    grpScale.Text = "Scale (" & IIf(LENUNIT, "feet", "meters") & ")"
                    SetMinMaxForCharts()
                    SetInvisiblefrmProgress()

                Case "STR" 'If a STRUCTURE or DRILLING SITE node is selected the following are adjusted:
                    ' Here PROJECT_ID is the structure ID from the STR Tag; its slots are listed
                    ' in Slot_Name order.
                    strSQLQuery = "SELECT Slot_ID,  Slot_Name, Easting, Northing, GeoMagnetics FROM Slots WHERE Struct_ID = " & PROJECT_ID & _
                                    " ORDER BY Slot_Name"

                    sqlCMD = New SqlClient.SqlCommand(strSQLQuery, sqlConn)

                    'load structures of the selected sourceDB

                    dtr = sqlCMD.ExecuteReader()
                    If dtr.HasRows Then
                        ' currentStructRow comes from the Struct table filled when the project was
                        ' opened; a structure without Slot_Reference starts with -1 as reference.
                        Dim currentStructRow As DataRow = DataSet_Target.Struct.FindByStruct_ID(PROJECT_ID)
                        Dim intSlotRef As Integer = IIf(IsDBNull(currentStructRow("Slot_Reference")), -1, currentStructRow("Slot_Reference"))
                        Dim dbStructRefEastig_Hold As Double = -1.0#
                        Dim dbStructRefNorthing_Hold As Double = -1.0#

                        Do While dtr.Read()
                            strNodeName = dtr("Slot_Name")

                            If strNodeName <> "" Then
                                ' When the structure's reference slot differs from the project's
                                ' last drilling site and that slot belongs to this structure, it
                                ' becomes the reference. This
                                ' updates the node tag, tooltip and key, and saves the structure's
                                ' reference and coordinates.
                                If Not intSlotRef = CurProject.LastDrillingSite Then
                                    Dim rowSlot As DataRow = DataSet_Target.Slots.FindBySLOT_ID(CurProject.LastDrillingSite)

                                    If Not rowSlot Is Nothing AndAlso rowSlot("Struct_ID") = PROJECT_ID Then
                                        With rowSlot
                                            intSlotRef = rowSlot("Slot_ID")
                                            nodeToFill.Tag = "STR" & "`" & PROJECT_ID & "`" & rowSlot("Slot_ID")
                                            nodeToFill.ToolTipText = PROJECT_ID & " | " & rowSlot("Slot_ID")
                                            nodeToFill.Key = "STR" + PROJECT_ID.ToString

                                            currentStructRow("Slot_Reference") = rowSlot("Slot_ID")
                                            currentStructRow("Reference") = rowSlot("Slot_ID") & "," & rowSlot("Slot_Name")

                                            currentStructRow("EASTING") = rowSlot("Easting")
                                            currentStructRow("NORTHING") = rowSlot("Northing")
                                            StructTableAdapter.Update(currentStructRow)
                                        End With
                                    End If

                                End If
                                ' Each named slot is added under the structure with the current
                                ' reference slot, so a reference changed just above applies to
                                ' this and the later slots.
                                AddSlotNodeToStructure(nodeToFill, intSlotRef, dtr("SLOT_ID"), dtr("Easting"), dtr("Northing"), dtr("GEOMAGNETICS"), dtr("Slot_Name"))
                            End If
                        Loop

                        If Not dbStructRefEastig_Hold = -1.0# And Not dbStructRefNorthing_Hold = -1.0# Then
                            CheckStructureGrid(PROJECT_ID, dbStructRefEastig_Hold, dbStructRefNorthing_Hold)
                        End If

                    Else
                        ' With no slots, the grid X and Y from the project's geomagnetics input
                        ' are passed to CheckStructureGrid for this structure.
                        Dim slotGeo As clsGEOInput = FillGEOCLASS(CurProject.GeoMagnetics)
                        'add the dummy slot data
                        CheckStructureGrid(PROJECT_ID, slotGeo.P05_InputGridX, slotGeo.P06_InputGridY)
                    End If
                    dtr.Close()
                    ' The structure is recorded in strStructureNodes as ,ID,, e.g. ,12, for
                    ' structure 12.
                    Call SearchAndAdd(strStructureNodes, "," & CStr(PROJECT_ID) & ",", True, ","c)

                    'fill Check Box that belong to structure nodes
                    AddCheckBoxesForStrucTargets(nodeToFill, PROJECT_ID)


                ' Here PROJECT_ID is the slot ID; the slot is recorded in strSlotNodes as ,ID,
                ' before its curve nodes are created.
                Case "SLO" 'SLOT NOde is selected the surveys below are displayed in the grid:
                    Call SearchAndAdd(strSlotNodes, "," & CStr(PROJECT_ID) & ",", True, ","c)
                    CreateCurveNode(nodeToFill, PROJECT_ID, True, -999, False)

                    'then refresh target by get easting and northing from Slot Database

                    CreateSlotTarget(nodeToFill, PROJECT_ID)
                Case Else
            End Select


            sqlConn.Close()
        Catch ex As SqlException
            ' For a project load the loading flag and progress form are reset; SQL errors are
            ' shown only in DebugMode and are not logged.
            If Key_Plugin = "PRO" Then
                blnLoadingProjectNode = False
                SetInvisiblefrmProgress()
            End If

            If DebugMode Then
                MessageBox.Show(arrStr(0) & vbCrLf & ex.Message & vbCrLf & ex.Source, "Fillnode_WinSurv3D")

            End If
        Catch ex As Exception

            ' Other errors are logged, shown only in DebugMode, and get the same project-load
            ' cleanup.
            LogException(ex, "", "") : If DebugMode Then MessageBox.Show(arrStr(0) & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in loading data")
            sqlConn.Close()
            If Key_Plugin = "PRO" Then
                blnLoadingProjectNode = False
                SetInvisiblefrmProgress()
            End If

        Finally

            ' CloseSQL_Connection runs on every outcome, and the cursor returns to default.
            CloseSQL_Connection(sqlConn)
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>The lithology of the work curve, else of the proposal curve, loaded and drawn (at the open, after Work Set and Proposal Set).</summary>
    Public Sub LoadLithologyOfWorkOrProposalCurve()
        ' Lithology_Data is created on first use and reused on later calls.
        If Lithology_Data Is Nothing = True Then
            Lithology_Data = New clsLithology
        End If

        ' The work curve index wins when set; with both indexes at -1, WellID becomes 0, which
        ' skips loading below.
        If indexWorkCurve > -1 Then
            Lithology_Data.WellID = indexWorkCurve
        ElseIf indexProposalCurve > -1 Then
            Lithology_Data.WellID = indexProposalCurve
        ElseIf indexWorkCurve = -1 And indexProposalCurve = -1 Then
            Lithology_Data.WellID = 0
        End If


        ' The form's table adapters are handed to Lithology_Data before any loading.
        Lithology_Data.TblLithologyTableAdapter = TblLithologyTableAdapter
        Lithology_Data.TblStructFormationTableAdapter = TblStructFormationTableAdapter
        Lithology_Data.TblWellpathFormationTableAdapter = TblWellpathFormationTableAdapter
        ' A lithology failure is logged and does not stop the open, Work Set or Proposal Set.
        Try
            ' Only a positive WellID is loaded and then drawn by UpdateLithologyDynamic.
            If Lithology_Data.WellID > 0 Then
                Lithology_Data.LoadUpLithology()
                UpdateLithologyDynamic()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

End Class
