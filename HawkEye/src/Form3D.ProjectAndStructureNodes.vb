' Handles the project and structure branches of the form's tree and their context-menu actions:
' editing, deleting and re-georeferencing a project, creating and expanding structure nodes,
' adding slots, and spreading a slot elevation across a structure. Tree node Tags carry
' backtick-separated keys such as "PRO`id`…", "STR`id`slot" and "SLO`id`…", and the methods split
' these keys to find database IDs. Project state is read from and written to CurProject. Slot and
' structure edits go through the DataSet_Target tables and their table adapters, and each table is
' reloaded after its Update. It also closes and types the TARGPOLY point list and adds a "LEASE
' LINE" target for a section key when no target has that key yet.
Imports Ab3d
Imports System.Xml.Serialization
Imports Gnostice.Documents
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.TreeView
Imports Ab3d.Visuals

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Project node currently open in the tree: AddStructureNode appends structure nodes to it, the
    ''' toggle-all action walks its items, and EditProject renames it.
    ''' </summary>
    Public OpenedProjectNode As Node
    ''' <summary>
    ''' Inside ShowGeodeticsForm, locals with the same names hide this field and the next one.
    ''' </summary>
    Private OriginEasting As Double
    Private OriginNorthing As Double
    Friend WithEvents SlotsTableAdapter As Dataset_TargetTableAdapters.SlotsTableAdapter
    Friend WithEvents cmbReferencedCurve As System.Windows.Forms.ComboBox
    Friend WithEvents chlProComparedCurves As System.Windows.Forms.CheckedListBox
    Friend WithEvents mnuProCreateNewStruct As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddCurrentStructure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbRefCurveForSepFactor As System.Windows.Forms.ComboBox
    Friend WithEvents mnuToggleAllStruct As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveThisProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chlCompared_Alerts As System.Windows.Forms.CheckedListBox

    ''' <summary>
    ''' Needs at least two TARGPOLY rows. It treats the points as a closed shape when the first and
    ''' last points match to two decimals, computes point properties, then writes an ENTTYPE value
    ''' for each row from the "Inc" values of that row and the row before it.
    ''' </summary>
    Public Sub GetAllProperties()

        Dim lngTemp As Integer = DataSet_Target.TARGPOLY.Rows.Count
        Dim intCount As Int16 = CShort(lngTemp)
        Dim iPoint As Int16 = 0
        Dim bln_Enttype As Boolean = True
        Dim parameter_arc As String = "", dtl As Dataset_Target.TARGPOLYDataTable

        ' With fewer than two rows there is no distinct first and last point to compare.
        If DataSet_Target.TARGPOLY.Rows.Count < 2 Then
            Exit Sub
        End If

        dtl = DataSet_Target.TARGPOLY

        'ENTTYPE column in TARGPOLY is used to store arc inside N & E . thus , we can check these things in tblLeasehold structure and CSV import and Anadrrill import.
        With dtl
            ' Example: a first point of (100.004, 200.001) and a last point of (100.001, 199.998)
            ' both round to (100.00, 200.00), so the shape counts as closed.
            If Math.Round(.Rows(0)("X Point"), 2) = Math.Round(.Rows(lngTemp - 1)("X Point"), 2) And _
               Math.Round(.Rows(0)("Y Point"), 2) = Math.Round(.Rows(lngTemp - 1)("Y Point"), 2) Then
                ' Both ends get the same rounded values, so after this the first and last points
                ' are exactly equal, not just equal after rounding.
                Dim dblX As Double = Math.Round(.Rows(0)("X Point"), 2)
                Dim dblY As Double = Math.Round(.Rows(0)("Y Point"), 2)
                .Rows(0)("X Point") = dblX
                .Rows(0)("Y Point") = dblY
                .Rows(lngTemp - 1)("X Point") = dblX
                .Rows(lngTemp - 1)("Y Point") = dblY
                bln_Enttype = True
            Else
                bln_Enttype = False
            End If

            ' Runs before the loop, which reads the "Inc" column of each pair of neighbouring
            ' rows.
            Call CalculatePointsProperties(bln_Enttype, DataSet_Target.TARGPOLY)

            Dim Enttype As String
            ' Starts at 1 because each row is paired with the row before it. Row 0 is only ever
            ' set from the last row.
            For i As Integer = 1 To lngTemp - 1
                Enttype = -1
                ' Open shape: the last row and row 0 are both forced to -1 instead of being
                ' computed.
                If Not bln_Enttype Then
                    If i = lngTemp - 1 Then
                        Enttype = -1
                        .Rows(i)("ENTTYPE") = Enttype
                        .Rows(0)("ENTTYPE") = Enttype
                    Else
                        Enttype = -ArcorLine(bln_Enttype, (i = lngTemp - 1), .Rows(i - 1)("Inc"), .Rows(i)("Inc"), False)
                        .Rows(i)("ENTTYPE") = Enttype
                    End If
                Else
                    ' Closed shape: the last row is computed like the others, and its value is
                    ' copied to row 0 because both rows hold the same point.
                    Enttype = -ArcorLine(bln_Enttype, (i = lngTemp - 1), .Rows(i - 1)("Inc"), .Rows(i)("Inc"), False)
                    .Rows(i)("ENTTYPE") = Enttype
                    If i = lngTemp - 1 Then
                        .Rows(0)("ENTTYPE") = .Rows(i)("ENTTYPE")
                    End If
                End If

                ' Counts rows whose ENTTYPE came out as 0. parameter_arc collects every value, one
                ' per line.
                If Enttype = 0 Then
                    iPoint = iPoint + 1
                End If
                parameter_arc = parameter_arc & Enttype & vbNewLine
            Next
        End With
    End Sub

    ''' <summary>
    ''' Adds a "LEASE LINE" target for the given section key unless some target in XTARGETS already
    ''' has that key in Field2. Targets whose Field2 is DBNull never count as a match.
    ''' </summary>
    Public Sub CheckAddSectionForCopyAndPaste(strSectionKey As String)
        Dim curTarget As Dataset_Target.TARGETSRow
        Dim lngCount As Integer
        Dim blnSectionKeyFound As Boolean

        blnSectionKeyFound = False
        ' XTARGETS is indexed from 1. With an empty collection the loop does nothing and the lease
        ' line is always added.
        For lngCount = 1 To XTARGETS.Count
            curTarget = XTARGETS(lngCount).TargetInfo
            If IsDBNull(curTarget("Field2")) Then
                blnSectionKeyFound = False
            Else
                If curTarget("Field2") = strSectionKey Then
                    blnSectionKeyFound = True
                    Exit For
                Else
                    blnSectionKeyFound = False
                End If
            End If

            curTarget = Nothing
        Next

        If blnSectionKeyFound Then Exit Sub

        ' Set just before the add call so that call sees an offset of 20.
        ' CheckAddSectionForLeaseLine does not set it.
        intManyHardLineOffset = 20

        AddNewHardOrLeaseLine("LEASE LINE", strSectionKey, "", -1, True, "", 0, "", False, 0, "softblue.bmp", 70, 0)

    End Sub

    ''' <summary>
    ''' Works like CheckAddSectionForCopyAndPaste, but takes its key from Geo.strSectionKey and does
    ''' nothing unless Geo.blnCreateLeaseLine is set.
    ''' </summary>
    Public Sub CheckAddSectionForLeaseLine()
        Dim curTarget As Dataset_Target.TARGETSRow
        Dim lngCount As Integer
        Dim blnSectionKeyFound As Boolean

        If Geo.blnCreateLeaseLine = False Then Exit Sub

        blnSectionKeyFound = False
        For lngCount = 1 To XTARGETS.Count
            curTarget = XTARGETS(lngCount).TargetInfo
            If IsDBNull(curTarget("Field2")) Then
                blnSectionKeyFound = False
            Else
                If curTarget("Field2") = Geo.strSectionKey Then
                    blnSectionKeyFound = True
                    Exit For
                Else
                    blnSectionKeyFound = False
                End If
            End If

            curTarget = Nothing
        Next

        ' When a match is found, the method returns early, so Geo.blnCreateLeaseLine stays set and
        ' the grid array is left as it is.
        If blnSectionKeyFound Then Exit Sub

        AddNewHardOrLeaseLine("LEASE LINE", Geo.strSectionKey, "", -1, True, "", 0, "", False, 0, "softblue.bmp", 70, 0)

        ' New String(500) makes 501 empty slots, indexes 0 to 500. Clearing the flag makes later
        ' calls do nothing until it is set again.
        Geo.arrGridLeaseLine = New String(500) {}
        Geo.blnCreateLeaseLine = False

    End Sub

    ''' <summary>
    ''' Changes are applied only when the dialog returns OK and it edited the current project. The
    ''' name is copied to CurProject and to the tree node. The final argument to
    ''' ProcessDataAfterCallGeoHawk is True if the north reference, the length, geodetic or casing
    ''' units, or the reference TVD-to-MSL changed.
    ''' </summary>
    Public Sub EditProject()

        Dim dlg As New AddNewProject

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.ProjectID = CurProject.Project_ID Then
                CurProject.Project_Name = dlg.txtName.Text.Trim : OpenedProjectNode.Text = CurProject.Project_Name
                If (dlg.ProjectNorthRef <> CurProject.NorthRef) OrElse _
                    (dlg.NewProjectLenUnit <> CurProject.LinearUnit) OrElse _
                     (dlg.NewGeodeticUnit <> CurProject.InputUnitFromUser) OrElse _
                     (dlg.NewCasingUnit <> CurProject.CasingUnit) OrElse (dlg.BeforeProjectRefTVDToMSL <> dlg.AfterProjectRefTVDToMSL) Then
                    If (dlg.ProjectNorthRef <> CurProject.NorthRef) Then
                        ' When the north reference changed and the user chose to keep the current
                        ' azimuths, the new reference is written to the Survinfo row of every
                        ' survey in CurXSurveys before reprocessing.
                        If dlg.blnKeepCurAzms = True Then
                            Dim SQLString As String
                            Dim oleConnection As SqlClient.SqlConnection
                            Dim Sqlcom As SqlClient.SqlCommand
                            Dim iCount As Integer
                            Dim nr As Integer

                            ' One connection is opened for all the updates and closed after the
                            ' loop. Each UPDATE is parameterized by the survey ID.
                            oleConnection = New SqlClient.SqlConnection(GeneralModule.ConnectString)
                            oleConnection.Open()

                            For iCount = 1 To CurXSurveys.Count
                                SQLString = "UPDATE Survinfo SET NorthReference = @NorthReference WHERE WELL_ID = @WellID"
                                Sqlcom = New SqlClient.SqlCommand(SQLString, oleConnection)
                                Sqlcom.Parameters.AddWithValue("@NorthReference", CInt(dlg.ProjectNorthRef))
                                Sqlcom.Parameters.AddWithValue("@WellID", CurXSurveys.Item(iCount).SurveyID)
                                nr = Sqlcom.ExecuteNonQuery()
                            Next iCount
                            oleConnection.Close()

                        End If
                    End If

                    ProcessDataAfterCallGeoHawk(selectedNode, dlg.NewProjectGeoDetics, dlg.InputRefSlotEasting, dlg.InputRefSlotNorthing, True)
                Else
                    ProcessDataAfterCallGeoHawk(selectedNode, dlg.NewProjectGeoDetics, dlg.InputRefSlotEasting, dlg.InputRefSlotNorthing, False)
                End If

                ' Runs after the geodetic processing, so any lease-line request that is pending at
                ' that point is handled here.
                CheckAddSectionForLeaseLine()

                ' Reloads both curve selectors, one for the ladder comparison and one for the
                ' separation-factor alerts, so they reflect the edited project.
                Call FillDataForLadder_Alerts(cmbReferencedCurve, chlProComparedCurves)
                Call FillDataForLadder_Alerts(cmbRefCurveForSepFactor, chlCompared_Alerts)
                If dlg.NeedToRecalculateISCWSA Then
                    RecalculateISCWSA()
                End If
            End If
            dlg.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The node Tag is split on backticks, and element 1 is the project ID. For example, "PRO`12`…"
    ''' gives 12. The current project cannot be deleted. For any other project the user confirms,
    ''' with No as the default, then the database record is deleted before the node is removed from
    ''' its parent.
    ''' </summary>
    Public Sub DeleteProjectNode()
        Dim strTitle As String = CType(selectedNode, SmartItem).Tag.ToString
        Dim strParts() As String = strTitle.Split("`"c)
        Dim lngCurWellID As Long = CLng(strParts(1))

        If CurProject.Project_ID = lngCurWellID Then
            MessageBox.Show("You can not delete the current project.", "Delete Project", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Else
            Dim dr As DialogResult = MessageBox.Show("Do you really want to delete the selected project from current field?", "Delete Selected Project",
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If dr = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            Call DeleteRecordTFromTblProjects(lngCurWellID)

            Dim parentNode As Node = CType(CType(selectedNode, SmartItem).ParentItem, Node)
            CType(parentNode, SmartItem).Items.Remove(selectedNode)

        End If

    End Sub

    ''' <summary>
    ''' CalledNode is ByRef. If it is missing or is not a project node, the current slot node is
    ''' located and its grandparent (slot, then structure, then project) is written back to the
    ''' caller.
    ''' </summary>
    Public Sub ShowGeodeticsForm(ByRef CalledNode As Node)
        Dim temp As String
        If CalledNode Is Nothing OrElse Not CType(CalledNode, SmartItem).Tag.ToString.StartsWith("PRO") Then
            SearchSlotNode(CInt(CurProject.LastStructure), CInt(CurProject.CurSlotReference))
            CalledNode = CType(CType(selectedNode, SmartItem).ParentItem.ParentItem, Node)
        End If
        If CalledNode IsNot Nothing AndAlso CType(CalledNode, SmartItem).Tag.ToString.StartsWith("PRO") Then
            ' Element 2 of the split Tag holds the geodetics key. Split returns a new array, so
            ' overwriting element 2 does not change the node's Tag.
            Dim strOpenedProjectKey As String() = CType(CalledNode, SmartItem).Tag.ToString.Split("`"c)
            strOpenedProjectKey(2) = CheckGeoDetics(CalledNode)
            ' Keeps the key from before CallGeoHawk. The project data is reprocessed only if array
            ' element 2 differs after that call.
            temp = strOpenedProjectKey(2)

            Dim OriginEasting As Double = CurProject.OriginEasting
            Dim OriginNorthing As Double = CurProject.OriginNorthing

            CallGeoHawk(strOpenedProjectKey(2), True, True, OriginEasting, OriginNorthing, False, True, "")
            ' Saves the chosen key as the default geodetics in the application's VB registry
            ' settings.
            SaveSetting(strAppName, "Form3DSettings", "DefaultGeodetcis", strOpenedProjectKey(2))

            If temp <> strOpenedProjectKey(2) Then

                ProcessDataAfterCallGeoHawk(selectedNode, strOpenedProjectKey(2), OriginEasting, OriginNorthing, False)

            End If
            CheckAddSectionForLeaseLine()


        End If

    End Sub

    ''' <summary>
    ''' Picks the action from the sender's Name, using late binding. The Handles clause lists three
    ''' menu items, so the other cases run only when this handler receives those other items as
    ''' sender. Any exception is logged and shown with its stack trace.
    ''' </summary>
    Private Sub ItemContextMenuForProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCallGeoDetics.Click, _
                                                mnuEditProject.Click, mnuDeleteThisProject.Click
        Dim i As Integer
        Dim strPNode As Node
        Try

            Select Case sender.name.ToString
                ' When the toggle is off, TurnOnStructures becomes every Struct_ID wrapped in
                ' commas (IDs 3 and 7 give ",3,7,") and each structure node is expanded along with
                ' its slots. When it is on, the list shrinks to the last structure only.
                Case "mnuToggleAllStruct"
                    If CurProject.ToggleAllStructs = False Then
                        CurProject.TurnOnStructures = ","
                        For i = 0 To DataSet_Target.Struct.Rows.Count - 1
                            CurProject.TurnOnStructures &= DataSet_Target.Struct.Rows(i)("Struct_ID") & ","
                        Next
                        For i = 0 To OpenedProjectNode.Items.Count - 1
                            If OpenedProjectNode.Items(i).Tag.ToString.StartsWith("STR") Then
                                strPNode = CType(OpenedProjectNode.Items(i), Node)
                                ExpandStructureNode(strPNode)
                            End If
                        Next
                    Else
                        CurProject.TurnOnStructures = "," & CurProject.LastStructure & ","
                    End If

                    ' The flag is flipped only after the list is rebuilt, and then the project
                    ' objects are refreshed and rendered.
                    CurProject.ToggleAllStructs = Not CurProject.ToggleAllStructs
                    Call ToggleProjectObjects(True)

                    Call ActivateRenderTV()

                Case "mnuCallGeoDetics"
                    ShowGeodeticsForm(selectedNode)
                Case "mnuEditProject"
                    EditProject()

                Case "mnuDeleteThisProject"
                    DeleteProjectNode()

                Case "mnuAddCurrentStructure"

                    ' Opens the structure editor in list mode, with no add or delete. The project
                    ' node is refilled only when the dialog returns OK.
                    Dim dlgStruct As frmStructEditor
                    dlgStruct = New frmStructEditor
                    With dlgStruct
                        .blnAddNewStructure = False
                        .blnLoadStructureList = True
                        .blnDeleteStructure = False

                        If .ShowDialog = Windows.Forms.DialogResult.OK Then
                            JustFillProjectNode(OpenedProjectNode)
                        End If

                    End With


                Case "MoveThisProject"

                    Dim fForm As New FieldForm


                    fForm.NewFieldID = CurProject.FieldID
                    fForm.strCaller = "PROJECT"

                    fForm.ShowDialog()

                    ' The form is disposed only on OK. Its key argument is "fieldID|projectID",
                    ' built from CurProject.
                    If fForm.DialogResult = Windows.Forms.DialogResult.OK Then
                        fForm.Dispose()
                        ProcessInputFormat(2, False, CurProject.FieldID & "|" & CurProject.Project_ID, True)
                    End If

                Case "mnuProCreateNewStruct"
                    CreateNewStructure(blnCreateFromField:=False)


            End Select

        Catch ex As Exception
            Call LogException(ex, "", "")
            MessageBox.Show("Error in " & sender.name.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, _
                            "Error in mnuNode_Click")
        End Try
    End Sub

    ''' <summary>
    ''' When called from the field, it stops after the dialog. Otherwise it loads the new structure
    ''' row by ID and reads it as row 0, records it as a project item, and, if the name is not
    ''' empty, adds its tree node and a "Default Slot" and reloads the work and proposal data.
    ''' </summary>
    Public Sub CreateNewStructure(blnCreateFromField As Boolean)
        Dim dlgStruct = New frmStructEditor()
        If dlgStruct.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim strName As String

            If blnCreateFromField Then
                Exit Sub
            End If

            Dim intStructID As Integer = CInt(dlgStruct.StructID)
            ' The current slot reference becomes the new structure node's reference slot.
            Dim intSlotID As Integer = CInt(CurProject.CurSlotReference)

            Call StructTableAdapter.FillByStruct_ID(DataSet_Target.Struct, intStructID)

            With DataSet_Target.Struct.Rows(0)
                strName = .Item("Structure_Name")
                Call AddNewRecordTotblProjectItems(strName, CurProject.FieldID, CurProject.Project_ID, intStructID)

                ' The project-item record is already written before this check, so an empty name
                ' skips only the node, the slot and the reload.
                If strName <> "" Then
                    Call AddStructureNode(strName, intStructID, intSlotID)
                    Call CheckHawkEyeSlotData("Default Slot", intStructID, CurProject.GeoMagnetics, .Item("Struct_Easting"), .Item("Struct_Northing"))
                    Call GetInputFromWinsurv3D_UsingXSurv(CInt(CurProject.Project_ID), DefaultWorkID, True, True, True, False, False)
                    Call GetInputFromWinsurv3D_UsingXSurv(CInt(CurProject.Project_ID), DefaultProposalID, True, True, True, False, False)
                End If
            End With


        End If


    End Sub
    ''' <summary>
    ''' Builds a structure node tagged "STR`id`refslot" and keyed "STR"+id. For example, ID 5 and
    ''' slot 12 give the Tag "STR`5`12", the Key "STR5" and the tooltip "5 | 12". The node goes
    ''' under OpenedProjectNode and is returned through the ByRef Node argument.
    ''' </summary>
    Public Sub AddStructureNode(ByVal StructureName As String, StructID As Integer, RefSlotID As Integer, Optional ByRef Node As Node = Nothing)
        Node = New Node(StructureName)
        With Node
            Node.UseMnemonic = False
            Node.Expanded = False
            Node.Tag = "STR`" & CStr(StructID) & "`" & CStr(RefSlotID)
            Node.ToolTipText = CStr(StructID) & " | " & CStr(RefSlotID)
            Node.ImageIndex = 1
            Node.Key = "STR" & CStr(StructID)
            AddHandler Node.ExpandedChanging, AddressOf node_ExpandedChanging
        End With

        ' The placeholder child tagged DummyNodeTag lets the node be expanded before any slot
        ' nodes are under it.
        Dim subnode As New Node("")
        subnode.Tag = DummyNodeTag
        Node.Items.Add(subnode)

        OpenedProjectNode.Items.Add(Node)
    End Sub

    ''' <summary>
    ''' The structure is expanded before the scan, so the loop works on the children present after
    ''' expansion. Only children whose Tag starts with "SLO" are expanded.
    ''' </summary>
    Private Sub ExpandStructureNode(StructNode As Node)
        If Not StructNode.Expanded Then StructNode.Expanded = True 'Force expand
        For i As Integer = 0 To StructNode.Items.Count - 1
            If StructNode.Items(i).Tag.ToString.StartsWith("SLO") Then
                Dim SlotNode As Node = CType(StructNode.Items(i), Node)
                If Not SlotNode.Expanded Then SlotNode.Expanded = True 'Force expand
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the current slot's position, elevation reference, geomagnetics and elevation into a
    ''' new slot row with zero offsets, saves it and builds strNodeInformation as
    ''' "SLO`id`geomagnetics`False". If the current slot is not found, nothing is added and
    ''' strNodeInformation is left unchanged.
    ''' </summary>
    Private Sub PrepareDataForNewSlot(Optional SelectedStructID As Integer = -1)
        Call SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
        Dim slotexist As DataRow = DataSet_Target.Slots.FindBySLOT_ID(CInt(CurProject.CurSlotReference))

        Dim NewSlotRow As DataRow
        If slotexist IsNot Nothing Then
            NewSlotRow = DataSet_Target.Slots.NewRow
            With NewSlotRow
                If SelectedStructID = -1 Then
                    .Item("STRUCT_ID") = slotexist("STRUCT_ID")
                Else
                    .Item("STRUCT_ID") = SelectedStructID
                End If
                If NewSlotName = "" Then
                    .Item("Slot_Name") = "New Slot Name"
                Else
                    .Item("Slot_Name") = NewSlotName
                End If
                .Item("Easting") = slotexist("Easting")
                .Item("Northing") = slotexist("Northing")
                .Item("North_Offset") = 0
                .Item("East_Offset") = 0
                ' A missing reference is filled with 3 on the source row itself, so the Update
                ' below saves that change along with the new row.
                If IsDBNull(slotexist("Elevation_Referenced_to")) Then slotexist("Elevation_Referenced_to") = 3
                .Item("Elevation_Referenced_to") = slotexist("Elevation_Referenced_to")
                .Item("GEOMAGNETICS") = slotexist("GEOMAGNETICS")
                .Item("ELEVATION") = slotexist("ELEVATION")
                .Item("dbl1") = -9999.9999
            End With

            DataSet_Target.Slots.Rows.Add(NewSlotRow)
            SlotsTableAdapter.Update(DataSet_Target.Slots)

            ' Takes the new slot's ID to be the largest SLOT_ID after the insert, then reloads the
            ' table and reads the row back by that ID.
            Dim NewSlotID As Integer = CInt(SlotsTableAdapter.GetMaxID.Value)

            Call SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
            Dim SlotRow As Dataset_Target.SlotsRow = DataSet_Target.Slots.FindBySLOT_ID(NewSlotID)
            strNodeInformation = "SLO`" & SlotRow("SLOT_ID") & "`" & SlotRow("GEOMAGNETICS") & "`False"
        End If
    End Sub

    ''' <summary>
    ''' After the user confirms, with No as the default, dbl1 from curslot is copied to every slot
    ''' with the same Struct_ID, and each of those slots gets bln1 = True. The matching structure's
    ''' Elevation is then set to the same value. curslot is ByRef and is replaced with the row from
    ''' the reloaded table.
    ''' </summary>
    Public Sub ApplyElevationToAllSlots(SlotID As Integer, ByRef curslot As DataRow)
        Dim intNumberOfRows As Integer
        Dim dlgResult As DialogResult
        Dim CurrentStructID As Integer
        Dim intRows As Integer

        If curslot Is Nothing Then Exit Sub

        intNumberOfRows = DataSet_Target.Slots.Rows.Count

        If intNumberOfRows <= 0 Then Exit Sub

        CurrentStructID = CInt(curslot("Struct_ID"))

        ' The elevation is shown with two decimals. For example, 12.345 is shown as "12.35".
        dlgResult = MessageBox.Show("Do you want to apply this slot's elevation = " & Format(curslot("dbl1"), "0.00") & " to all slots in the same structure?", _
                                                    "Apply Elevation To All Slots", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If dlgResult = Windows.Forms.DialogResult.Yes Then
            For intRows = 0 To DataSet_Target.Slots.Rows.Count - 1
                With DataSet_Target.Slots.Rows(intRows)
                    If .Item("Struct_ID") = curslot("Struct_ID") Then
                        .Item("dbl1") = curslot("dbl1")
                        .Item("bln1") = True
                    End If
                End With
            Next

            SlotsTableAdapter.Update(DataSet_Target.Slots)
            Call SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)

            ' Found again by ID because the table was just refilled, so the caller gets a row from
            ' the reloaded data.
            curslot = DataSet_Target.Slots.FindBySLOT_ID(SlotID)

            ' Only the first structure with a matching Struct_ID is updated, then it is saved and
            ' the Struct table is reloaded for the project.
            For intRows = 0 To DataSet_Target.Struct.Rows.Count - 1
                With DataSet_Target.Struct.Rows(intRows)
                    If .Item("Struct_ID") = curslot("Struct_ID") Then
                        .Item("Elevation") = curslot("dbl1")
                        Call StructTableAdapter.Update(DataSet_Target.Struct)
                        Call StructTableAdapter.FillByProjectID(DataSet_Target.Struct, CurProject.Project_ID)
                        Exit For
                    End If
                End With
            Next

        End If

    End Sub

End Class
