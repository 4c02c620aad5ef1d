' Runs the context-menu actions for platform/pad (structure) and slot nodes in the project tree of
' Form3D. These actions add slots, remove a structure from the project, and switch structures,
' curves and targets on or off. The click handler picks an action by the sender menu item's Name
' and reads IDs from selectedNode.Tag, a backtick-separated string whose second field is the
' structure ID. Adding a slot reloads the project's slots into DataSet_Target.Slots and takes the
' largest slot ID as the new slot. It then adds a tree node, creates optional well paths, appends
' them to CurveOpenArray and records the slot in strSlotNodes.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports CSDRenderLibrary
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.TreeView
Imports System.Runtime.InteropServices



Partial Public Class Form3D
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' The click handler matches these items by their Name property, so renaming an item makes its
  ''' Select Case branch unreachable.
  ''' </summary>
  Friend WithEvents mnuEditStruct As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuAddNewSlot As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuStructLithology As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuRemoveStructure As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' The three on/off items keep their state in their own Tag as "id|Boolean", and each click flips
  ''' it.
  ''' </summary>
  Friend WithEvents OnOffAllCurvesInSlot As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuToggleAllSlots As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuOnOffAllCurves As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuOnOffAllTargets As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuStructTargetList As System.Windows.Forms.ToolStripMenuItem


  ''' <summary>
  ''' Opens the slot editor in add mode and treats the row with the largest slot ID as the slot the
  ''' dialog saved. OutSlotID receives that ID only when the dialog returns OK; otherwise it keeps
  ''' the caller's value, which defaults to -1.
  ''' </summary>
  Public Sub ProcessAddNewSlot(ByVal blnSetAsRefSlot As Boolean, ByVal SelectedStructID As Integer, _
ByVal TurnOffNewCurves As Boolean, Optional ByRef OutSlotID As Integer = -1)

    PrepareDataForNewSlot(SelectedStructID)

    Dim frmAddSlot As frmSlotEditor
    frmAddSlot = New frmSlotEditor
    frmAddSlot.blnAddNewSlot = True
    frmAddSlot.ForceTurnOffNewCurves = TurnOffNewCurves
    If frmAddSlot.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Dim intSlotID As Integer
      ' The newest slot is identified only by having the maximum ID, not by anything the dialog
      ' returns.
      intSlotID = SlotsTableAdapter.GetMaxID
      OutSlotID = intSlotID
      SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
      Dim dr As Data.DataRow
      dr = DataSet_Target.Slots.FindBySLOT_ID(intSlotID)

      ' If the row is not found after the reload, the method returns before any tree update and
      ' also skips the final SortAllSlotsOnTreeView.
      If dr Is Nothing Then Exit Sub
      ' In this mode the new slot is placed beside the current reference slot, under the same
      ' parent. No curves are created, and the method exits before sorting.
      If TurnOffNewCurves Then
        'Search selected structure that contains this slot
        SearchSlotNode(CurProject.LastStructure, CurProject.CurSlotReference)
        If selectedNode Is Nothing Then Exit Sub
        ' The found node must be a slot node, whose Tag starts with "SLO". Otherwise its
        ' ParentItem would not be the structure.
        If selectedNode.Tag.StartsWith("SLO") = False Then Exit Sub

        Dim newNode As Node
        With dr
          newNode = AddSlotNodeToStructure(selectedNode.ParentItem, _
                    CurProject.CurSlotReference, _
                    .Item("Slot_ID"), _
                    .Item("Easting"), _
                    .Item("Northing"), _
                    .Item("GEOMAGNETICS"), _
                    .Item("Slot_Name"))
        End With
        Exit Sub
      Else
        With dr
          ' If the elevation chosen in the dialog differs from the stored dbl1, it is applied to
          ' all slots. The whole project node is then rebuilt instead of adding one node, so the
          ' curve, reference-slot and sort steps below are skipped.
          If frmAddSlot.curSlotElevation <> .Item("dbl1") Then
            ApplyElevationToAllSlots(intSlotID, dr)
            JustFillProjectNode(OpenedProjectNode)
            Exit Sub
          End If
          Dim nodAdd As Node
          Dim parentNode As Node

          ' This assumes the menu was opened on the structure node, so the new slot becomes its
          ' child.
          parentNode = selectedNode
          'add node
          nodAdd = AddSlotNodeToStructure(parentNode, _
                      CurProject.CurSlotReference, _
                      .Item("Slot_ID"), _
                      .Item("Easting"), _
                      .Item("Northing"), _
                      .Item("GEOMAGNETICS"), _
                      .Item("Slot_Name"))
          If frmAddSlot.chkAddWorkCurve.Checked Then
            Dim intPathID As Integer
            ' Creates a "Survey" well path on the new slot, named from the dialog, and loads it.
            ' Its ID is then appended to CurveOpenArray so the curve is treated as open.
            intPathID = AddNewWellPath(0, 0, 0, .Item("Slot_ID"), CurProject.GeoMagnetics, _
"Survey", False, frmAddSlot.txtSurveyCurveName.Text, -Color.Red.ToArgb, " ", _
False, -9999.9999, 0, 0, " ", 1.0E-07, -9999.9999, 0, 0, 0, True, True)
            GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, intPathID, True, True, False, True, False)
            Dim x As Integer
            ' GetUpperBound needs CurveOpenArray to be allocated already. ReDim Preserve grows the
            ' array by one, for example from upper bound 3 to 4, and puts the new ID at the end.
            x = CurveOpenArray.GetUpperBound(0)
            ReDim Preserve CurveOpenArray(x + 1)
            CurveOpenArray(x + 1) = intPathID
          End If
          If frmAddSlot.chkAddProposalCurve.Checked Then
            Dim intPathID As Integer
            ' Same steps as the survey curve, but for a "Proposal" path named from the proposal
            ' text box.
            intPathID = AddNewWellPath(0, 0, 0, .Item("Slot_ID"), CurProject.GeoMagnetics, _
"Proposal", False, frmAddSlot.txtPropCurveName.Text, -Color.Blue.ToArgb, " ", _
False, -9999.9999, 0, 0, " ", 1.0E-07, -9999.9999, 0, 0, 0, True, True)
            GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, intPathID, True, True, False, True, False)
            Dim x As Integer
            x = CurveOpenArray.GetUpperBound(0)
            ReDim Preserve CurveOpenArray(x + 1)
            CurveOpenArray(x + 1) = intPathID
          End If
          ' strSlotNodes is a comma-delimited ID list, so the ID is wrapped as ",id," to match
          ' whole entries only.
          SearchAndAdd(strSlotNodes, "," & .Item("Slot_ID") & ",", True, ","c)
          ' ProcessSetAsRefSlot works on selectedNode, so selectedNode is pointed at the new node
          ' first.
          If blnSetAsRefSlot AndAlso Not nodAdd Is Nothing Then
            selectedNode = nodAdd
            ProcessSetAsRefSlot()
            selectedNode.Expanded = True
          Else
            If Not nodAdd Is Nothing Then nodAdd.Expanded = True
          End If

          Try
            ' Only the RT viewer and NAV modes push the slots table to the track tables and log
            ' the change. Any exception here is logged and does not stop the add.
            If intViewer = TypeUsage.RTViewer OrElse intViewer = TypeUsage.NAV Then
              Using Connect As New SqlClient.SqlConnection(RTConnect)
                LT_Viewer.SaveDataTableToTablesTrack(Connect, "slots", False)
              End Using
              RT_LogChange("slots", DateAndTime.Now, .Item("Slot_ID"), .Item("Slot_Name"), 0, "")
            End If
          Catch ex As Exception
            LogException(ex, "", "")
          End Try


        End With
      End If
    Else
      'Delete added record
      Dim intSlotID As Integer
      ' On cancel, the record with the largest slot ID is deleted if one exists, then the
      ' project's slots are reloaded.
      intSlotID = SlotsTableAdapter.GetMaxID
      SlotsTableAdapter.FillBySlot_ID(DataSet_Target.Slots, intSlotID)
      ' An empty result means there is no record to delete.
      If DataSet_Target.Slots.Rows.Count < 1 Then
      Else
        DataSet_Target.Slots.Rows(0).Delete()
        SlotsTableAdapter.Update(DataSet_Target.Slots)
      End If
      SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
    End If

    ' Runs after both a completed add and a cancel, but not after the early exits above.
    SortAllSlotsOnTreeView()
  End Sub

  ''' <summary>
  ''' Adds a slot without a dialog. It takes the last row of the reloaded Slots table as the new
  ''' slot, so that table must have at least one row. The row gets the given coordinates, name and
  ''' GroupID as TypeSlot, and a "Proposal Curve" is always created on it.
  ''' </summary>
  Public Sub ProcessAddNewSlotForStruct(ByVal blnSetAsRefSlot As Boolean, _
    ByVal SlotEasting As Double, ByVal SlotNorthing As Double, ByVal SlotName As String, ByVal GroupID As Integer)

    PrepareDataForNewSlot(-1)

    SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
    Dim dr As Data.DataRow
    dr = DataSet_Target.Slots.Rows(DataSet_Target.Slots.Rows.Count - 1)
    dr.Item("Easting") = SlotEasting
    dr.Item("Northing") = SlotNorthing
    dr.Item("Slot_Name") = SlotName
    dr.Item("TypeSlot") = GroupID
    SlotsTableAdapter.Update(DataSet_Target.Slots)

    ' The drilling-site node must be found. Its parent is the structure that receives the new
    ' node, and a Nothing result would fail on ParentItem.
    SearchSlotNode(CurProject.LastStructure, CurProject.LastDrillingSite)
    selectedNode = selectedNode.ParentItem
    Dim newNode As Node
    With dr
      newNode = AddSlotNodeToStructure(selectedNode, _
                CurProject.CurSlotReference, _
                .Item("Slot_ID"), _
                .Item("Easting"), _
                .Item("Northing"), _
                .Item("GEOMAGNETICS"), _
                .Item("Slot_Name"))
    End With
    Dim intPathID As Integer
    intPathID = AddNewWellPath(0, 0, 0, dr.Item("Slot_ID"), CurProject.GeoMagnetics, _
    "Proposal", False, "Proposal Curve", -Color.Blue.ToArgb, " ", _
    False, -9999.9999, 0, 0, " ", 1.0E-07, -9999.9999, 0, 0, 0, True, True)
    GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, intPathID, True, True, False, True, False)
    Dim x As Integer
    x = CurveOpenArray.GetUpperBound(0)
    ReDim Preserve CurveOpenArray(x + 1)
    CurveOpenArray(x + 1) = intPathID

    SearchAndAdd(strSlotNodes, "," & dr.Item("Slot_ID") & ",", True, ","c)
    ' Unlike ProcessAddNewSlot, the new node is expanded only when it becomes the reference slot,
    ' and the tree is not re-sorted.
    If blnSetAsRefSlot AndAlso Not newNode Is Nothing Then
      selectedNode = newNode
      ProcessSetAsRefSlot()
      selectedNode.Expanded = True
    End If

  End Sub

  ''' <summary>
  ''' A structure holding the reference slot (CurProject.LastStructure) cannot be removed. Any other
  ''' structure is removed after a Yes/No prompt that defaults to No, and the project node is then
  ''' rebuilt.
  ''' </summary>
  Public Sub RemoveStructureFromProject()
    Dim strTmp As String
    Dim strParts() As String
    strTmp = selectedNode.Tag.ToString()
    strParts = strTmp.Split("`")
    Dim intStructID As Integer
    Dim intFieldID As Integer
    ' The Tag needs at least three backtick fields. For example, fields [prefix, 12, 3] give
    ' structure 12 and field 3, and a non-numeric field throws on conversion.
    intStructID = strParts(1)
    intFieldID = strParts(2)
    If CurProject.LastStructure = intStructID Then
      MessageBox.Show("This Platform/Pad has the referenced Slot/Wellhead." + vbCrLf + _
        "Program could not remove this Platform/Pad from current project.", _
        "Remove Platform/Pad From Project", _
        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    Else
      Dim DlgResult As Windows.Forms.DialogResult
      DlgResult = MessageBox.Show("Do you really want to remove the selected Platform/Pad from current project?", _
        "Remove Platform/Pad From Project", _
        MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
      If DlgResult = Windows.Forms.DialogResult.No Then
        Exit Sub
      End If
      ' The project's FieldID is passed here, not the field ID read from the Tag.
      DeleteRecordTFromTblProjectItems(CurProject.FieldID, CurProject.Project_ID, intStructID)
      JustFillProjectNode(OpenedProjectNode)
    End If

  End Sub

  Private Sub ItemContextMenuForStruct_Click(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Select Case sender.name.ToString
        ' TurnOnStructures is a comma-delimited list such as ",4,7,". Toggling 4 gives ",7,", and
        ' toggling 9 appends to give ",4,7,9,", which relies on the list ending with a comma. The
        ' reference structure is never toggled.
        Case "mnuToggleAllSlots"
          Dim strTmp As String
          Dim strParts() As String
          strTmp = selectedNode.Tag.ToString()
          strParts = strTmp.Split("`")
          Dim intStructID As Integer
          intStructID = strParts(1)
          If CurProject.LastStructure = intStructID Then
            Exit Sub
          Else
            Dim strStartStruct As String
            strStartStruct = "," + CStr(intStructID) + ","
            If CurProject.TurnOnStructures.Contains("," + CStr(intStructID) + ",") Then
              CurProject.TurnOnStructures = CurProject.TurnOnStructures.Replace("," + CStr(intStructID) + ",", ",")
            Else
              CurProject.TurnOnStructures &= CStr(intStructID) & ","
              ExpandStructureNode(selectedNode)
            End If
            ToggleProjectObjects(True)
          End If
        ' For a slot node, the structure ID comes from the parent node's Tag. The item's Tag holds
        ' "id|visible", so "5|True" hides the curves and the Tag becomes "5|False".
        Case "OnOffAllCurvesInSlot"
          If selectedNode.Tag Is Nothing Then Exit Sub
          Dim strTmp As String
          Dim strParts() As String
          strTmp = selectedNode.Tag.ToString()
          strParts = strTmp.Split("`")
          Dim ParentNode As Node
          ParentNode = selectedNode.ParentItem
          Dim strParentParts() As String
          strTmp = ParentNode.Tag.ToString()
          strParentParts = strTmp.Split("`")
          Dim intStructID As Integer
          intStructID = strParentParts(1)
          Dim strCurveVisibilty() As String
          strCurveVisibilty = sender.tag.ToString().Split("|")
          ' A Tag without a "|" part is ignored.
          If strCurveVisibilty.GetUpperBound(0) < 1 Then
            Exit Sub
          End If
          Dim blnVisible As Boolean
          blnVisible = CBool(strCurveVisibilty(1))
          blnVisible = Not blnVisible
          ProcessOnOffAllCurvesInSlot(blnVisible, CInt(strCurveVisibilty(0)), intStructID)
          sender.tag = strCurveVisibilty(0) + "|" + CStr(blnVisible)
          ActivateRenderTV()
        ' Turns the structure on if it is off and never turns it off, expands it, then flips all
        ' its curves using the same "id|visible" Tag scheme.
        Case "mnuOnOffAllCurves"
          If selectedNode.Tag Is Nothing Then Exit Sub
          Dim strTmp As String
          Dim strParts() As String
          strTmp = selectedNode.Tag.ToString()
          strParts = strTmp.Split("`")
          Dim intStructID As Integer
          intStructID = strParts(1)
          Dim strStartStruct As String
          strStartStruct = "," + CStr(intStructID) + ","
          If CurProject.TurnOnStructures.Contains("," + CStr(intStructID) + ",") Then
          Else
            CurProject.TurnOnStructures &= CStr(intStructID) & ","
          End If
          ExpandStructureNode(selectedNode)
          Dim strCurveVisibilty() As String
          strCurveVisibilty = sender.tag.ToString().Split("|")
          If strCurveVisibilty.GetUpperBound(0) < 1 Then
            Exit Sub
          End If
          Dim blnVisible As Boolean
          blnVisible = CBool(strCurveVisibilty(1))
          blnVisible = Not blnVisible
          OnOffAllCurves(blnVisible, CInt(strCurveVisibilty(0)))
          sender.tag = strCurveVisibilty(0) + "|" + CStr(blnVisible)
          ActivateRenderTV()
        ' Flips target visibility the same way. Unlike the curve branches, it does not call
        ' ActivateRenderTV afterward.
        Case "mnuOnOffAllTargets"
          Dim strCurveVisibilty() As String
          strCurveVisibilty = sender.tag.ToString().Split("|")
          If strCurveVisibilty.GetUpperBound(0) < 1 Then
            Exit Sub
          End If
          Dim blnVisible As Boolean
          blnVisible = CBool(strCurveVisibilty(1))
          blnVisible = Not blnVisible
          OnOffAllTargets(blnVisible, CInt(strCurveVisibilty(0)))
          sender.tag = strCurveVisibilty(0) + "|" + CStr(blnVisible)
        Case "mnuEditStruct"
          Dim strTmp As String
          Dim strParts() As String
          strTmp = selectedNode.Tag.ToString()
          strParts = strTmp.Split("`")
          Dim intStructID As Integer
          Dim intFieldID As Integer
          intStructID = strParts(1)
          intFieldID = strParts(2)
          Dim frmEditStr As frmStructEditor
          frmEditStr = New frmStructEditor
          frmEditStr.blnAddNewStructure = False
          frmEditStr.StructID = intStructID
          ' After the edit is confirmed, only the edited structure row is reloaded before the tree
          ' is rebuilt.
          If frmEditStr.ShowDialog() = Windows.Forms.DialogResult.OK Then
            StructTableAdapter.FillByStruct_ID(DataSet_Target.Struct, intStructID)
            JustFillProjectNode(OpenedProjectNode)
          End If
        Case "mnuStructTargetList"
          ' Lists targets for the current reference slot, whatever node is selected.
          ShowTargetsList(CurProject.CurSlotReference, "", 0, False)
        Case "mnuAddNewSlot"
          Dim strTmp As String
          Dim strParts() As String
          strTmp = selectedNode.Tag.ToString()
          strParts = strTmp.Split("`")
          Dim intStructID As Integer
          intStructID = strParts(1)
          ' Adds a slot under this structure, without making it the reference slot and without
          ' turning off its new curves.
          ProcessAddNewSlot(False, intStructID, False)
        Case "mnuRemoveStructure"
          RemoveStructureFromProject()
        Case "mnuStructLithology"
          ShowLithologyForm("STR")
      End Select

    Catch ex As Exception
      ' Errors from any branch are logged and shown with the stack trace. Sender's Name and Tag
      ' are read late-bound, so every menu item routed here must expose them.
      LogException(ex, "", "")
      MessageBox.Show("Error in " + sender.name.ToString + vbCrLf + _
            ex.Message + vbCrLf + ex.StackTrace, "Error in mnuNode_Click")
    End Try
  End Sub

End Class
