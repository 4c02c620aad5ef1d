Imports Xceed.SmartUI.Controls.TreeView

' Form3D: targets in the project tree, the target check boxes and the first/second target lists.
Partial Public Class Form3D
    Public tbtTargetNameChanged As Boolean

    ''' <summary>
    ''' Puts chkBoxTargets(Index) under ParentNode, among the other targets there in order of TVD
    ''' (hard and lease lines last), first taking it from where it stands (a target changed or resorted), whatever
    ''' blnResort its callers pass.
    ''' </summary>
    Public Sub SortTargetNodes(ByVal ParentNode As Node, ByVal NumTargets As Integer, ByVal Index As Integer, ByVal ParentID As Integer, Optional ByVal blnResort As Boolean = False)
        If ParentNode Is Nothing OrElse Index < 1 OrElse Index > chkBoxTargets.GetUpperBound(0) OrElse chkBoxTargets(Index) Is Nothing Then Exit Sub
        Dim item As Xceed.SmartUI.SmartItem = chkBoxTargets(Index)
        If item.ParentItem IsNot Nothing Then item.ParentItem.Items.Remove(item)
        Dim key As Double = TargetSortKey(Index)
        Dim pos As Integer = ParentNode.Items.Count
        For i As Integer = 0 To ParentNode.Items.Count - 1
            Dim tg As String = TryCast(ParentNode.Items(i).Tag, String) & ""   ' the placeholder of a node not yet opened has no text tag
            If Not (tg.StartsWith("TAR`") OrElse tg.StartsWith("TAL`")) Then Continue For
            Dim other As Integer = CInt(tg.Substring(4))
            If other <> Index AndAlso other <= Math.Min(NumTargets, XTARGETS.Count) AndAlso TargetSortKey(other) > key Then pos = i : Exit For
        Next
        ParentNode.Items.Insert(pos, item)
    End Sub

    Private Function TargetSortKey(ByVal Index As Integer) As Double
        With XTARGETS(Index).TargetInfo
            If .RowState = DataRowState.Deleted OrElse .RowState = DataRowState.Detached Then Return Double.MaxValue
            If .SHAPE = "HARD LINE" OrElse .SHAPE = "LEASE LINE" Then Return Double.MaxValue / 2
            Return .TVD
        End With
    End Function

    ''' <summary>The check box text of a plane or lithology target: name, depth and dip.</summary>
    Public Sub GetContentForTPCheckBox(ByVal Index As Integer, ByVal Row As Dataset_Target.TARGETSRow)
        If chkBoxTargets(Index) Is Nothing Then Exit Sub
        Dim strTVD As String = If(Row.Subsea = 0, strSubseaDepth & Format(Row.TVD, "0.00"), strRKBTVD & Format(Row.TVD + CurProject.RefTVDToMSL, "0.00"))
        chkBoxTargets(Index).Text = Row.NAME & " (" & strTVD & ", " & Format(Row.RKB_DIP, "0.00") & "/" & Format(Row.RKB_DIRECTION, "0.00") & ")"
    End Sub

    ''' <summary>Shows the items of the target menu that fit the target at IndTarget and the user's rights.</summary>
    Public Sub SetContextMenuForTargets()
        Dim row As Dataset_Target.TARGETSRow = XTARGETS(IndTarget).TargetInfo
        Dim isLine As Boolean = row.SHAPE = "HARD LINE" OrElse row.SHAPE = "LEASE LINE"
        Dim isField As Boolean = intViewer = TypeUsage.Field
        For i As Integer = 0 To ContextMenuForTargets.Items.Count - 1
            ContextMenuForTargets.Items(i).Visible = False
        Next
        mnuTarGo.Visible = True : mnuTargetHide.Visible = True : mnuTargetsList.Visible = True : mnuEdit3DTargFont.Visible = True
        mnuTarFirst.Visible = Not isLine : mnuTarSecond.Visible = Not isLine
        mnuOnOffCrossHair.Visible = Not isLine
        mnuSetasHorzTarget.Visible = row.TARGETTYPE = "PLANE"
        mnuAdjustTarget.Visible = isField OrElse If(isLine, User.ModifyHardLeaseLine, User.ModifyTarget)
        mnuTarClone.Visible = Not isLine AndAlso (isField OrElse User.AddTarget)
        mnuTarDelete.Visible = mnuAdjustTarget.Available
        mnuEditHardLeaseLine.Visible = isLine AndAlso (isField OrElse User.ModifyHardLeaseLine)
        mnuAddHardLine.Visible = isField OrElse User.AddHardLeaseLine
        mnuAddLeaseLine.Visible = mnuAddHardLine.Available
    End Sub

    ''' <summary>Turns every target of structure StructID (0: all structures) on or off.</summary>
    Public Sub OnOffAllTargets(ByVal blnVisible As Boolean, ByVal StructID As Integer)
        If XTARGETS Is Nothing Then Exit Sub
        For i As Integer = 1 To XTARGETS.Count
            If XTARGETS(i).IsDeleted OrElse chkBoxTargets(i) Is Nothing OrElse XTARGETS(i).TargetInfo.RowState = DataRowState.Deleted OrElse XTARGETS(i).TargetInfo.RowState = DataRowState.Detached Then Continue For
            If StructID = 0 OrElse XTARGETS(i).TargetInfo.Struct_ID = StructID Then chkBoxTargets(i).Checked = blnVisible
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' The node of target line WellID (key and tag "CUR`id", its id the tool tip, ticked when plotted) under the node of
    ''' the plan it was made from; an existing node is only renamed unless blnNewWell.
    ''' </summary>
    Public Sub CreateTargetLineNode(ByVal RootNode As Node, ByVal SlotID As Integer, ByVal blnChecked As Boolean, ByVal WellID As Integer, ByVal blnNewWell As Boolean)
        If RootNode Is Nothing OrElse Not CurXSurveys.IsContain(CStr(WellID)) Then Exit Sub
        Dim x As XSurv = CurXSurveys(CStr(WellID))
        If Not blnNewWell AndAlso x.CheckBoxCurve IsNot Nothing Then x.CheckBoxCurve.Text = x.Curvename : Exit Sub
        Dim n As New Xceed.SmartUI.Controls.OptionList.CheckBoxNode(x.Curvename)
        n.Key = "CUR`" & WellID : n.Tag = n.Key : n.ToolTipText = CStr(WellID)
        n.ImageIndex = 13
        n.Checked = blnChecked AndAlso x.plotflag
        AddHandler n.CheckedChanged, AddressOf Curve_CheckedChanged
        RootNode.Items.Add(n)
        x.CheckBoxCurve = n
        RootNode.Expanded = True
    End Sub

    ''' <summary>Puts the targets assigned to the slot (PROJECT_ID holds the slot id) under its node.</summary>
    Public Sub CreateSlotTarget(ByVal nodeToFill As Node, ByVal SlotID As Integer)
        If XTARGETS Is Nothing Then Exit Sub
        For i As Integer = 1 To XTARGETS.Count
            If XTARGETS(i).IsDeleted OrElse i > chkBoxTargets.GetUpperBound(0) OrElse chkBoxTargets(i) Is Nothing Then Continue For
            If XTARGETS(i).TargetInfo.SLOT_Assigned <> SlotID Then Continue For
            chkBoxTargets(i).Tag = "TAL`" & i
            SortTargetNodes(nodeToFill, XTARGETS.Count, i, SlotID, True)
        Next
    End Sub

    ''' <summary>Binds the first and second target lists of the ribbon to the live targets (not hard or lease lines).</summary>
    Public Sub FillTargetsComboboxes()
        Dim t As DataTable = ListableTargets()
        blnSetingDataSource = True
        Try
            For Each cmb As ComboBox In {rbFirstTarget, rbSecondTarget}
                cmb.DataSource = t.Copy
                cmb.DisplayMember = "NAME"
                cmb.ValueMember = "TARG_ID"
            Next
            SetTargIDForRbCombobox(1)
            SetTargIDForRbCombobox(2)
        Finally
            blnSetingDataSource = False
        End Try
    End Sub

    Private Function ListableTargets() As DataTable
        Dim t As New DataTable
        t.Columns.Add("TARG_ID", GetType(Integer)) : t.Columns.Add("NAME", GetType(String))
        For i As Integer = 1 To XTARGETS.Count
            With XTARGETS(i)
                If .IsDeleted OrElse .TargetInfo.RowState = DataRowState.Deleted OrElse .TargetInfo.RowState = DataRowState.Detached Then Continue For
                If .TargetInfo.SHAPE = "HARD LINE" OrElse .TargetInfo.SHAPE = "LEASE LINE" Then Continue For
                t.Rows.Add(.TargetInfo.TARG_ID, .TargetInfo.NAME)
            End With
        Next
        Return t
    End Function

    ''' <summary>
    ''' Selects the first (1) or second (2) target of XTARGETS in its ribbon list, without acting on
    ''' it, or shows none (a list bound again empty keeps the name it showed); the lists are bound again first when they
    ''' no longer hold the project's targets.
    ''' </summary>
    Public Sub SetTargIDForRbCombobox(ByVal TargetNo As Integer)
        If XTARGETS Is Nothing Then Exit Sub
        Dim cmb As ComboBox = If(TargetNo = 1, rbFirstTarget, rbSecondTarget)
        Dim bound As DataTable = TryCast(cmb.DataSource, DataTable)
        Dim ids = Function(d As DataTable) String.Join(",", d.Rows.Cast(Of DataRow).Select(Function(r) r("TARG_ID").ToString & "|" & r("NAME").ToString))
        If bound Is Nothing OrElse ids(bound) <> ids(ListableTargets()) Then FillTargetsComboboxes() : Exit Sub
        Dim id As Integer = If(TargetNo = 1, XTARGETS.FirstIndex, XTARGETS.SecondIndex)
        Dim old As Boolean = blnSetingDataSource
        blnSetingDataSource = True
        Try
            If id > 0 AndAlso XTARGETS.IsContain(id) Then cmb.SelectedValue = id Else cmb.SelectedIndex = -1 : cmb.Text = ""
        Finally
            blnSetingDataSource = old
        End Try
    End Sub

    ''' <summary>Marks target TargID as the first (1) or second (2) target: in field mode its tree entry turns bold; the ribbon list follows.</summary>
    Public Sub ChangeTarget1Or2(ByVal TargetNo As Integer, ByVal TargID As Integer)
        If blnFieldMode AndAlso XTARGETS.IsContain(TargID) Then
            Dim ix As Integer = XTARGETS(CStr(TargID)).Index
            If chkBoxTargets(ix) IsNot Nothing Then chkBoxTargets(ix).Font = BoldTreeviewFont
        End If
        SetTargIDForRbCombobox(TargetNo)
    End Sub

    ''' <summary>
    ''' After target 1 or 2 of the projections changed (Changed = 1 or 2), keeps XTARGETS' first and
    ''' second targets and the ribbon lists in step: a way point (negative id) is no listed target.
    ''' </summary>
    Public Sub Reset_Current_Targets(ByVal Target1 As Integer, ByVal Target2 As Integer, ByVal Changed As Integer)
        Dim id As Integer = If(Changed = 1, Target1, Target2)
        If id <= 0 OrElse Not XTARGETS.IsContain(id) Then id = 0
        If Changed = 1 Then XTARGETS.FirstIndex = id Else XTARGETS.SecondIndex = id
        SetTargIDForRbCombobox(Changed)
    End Sub

    ''' <summary>A name for a copy of ParentName: the name with the next free number, e.g. "T1 (2)".</summary>
    Public Function GetTargetName(ByVal ParentName As Object, ByVal Count As Integer) As String
        Dim baseName As String = CStr(ParentName & "").Trim
        Dim m = System.Text.RegularExpressions.Regex.Match(baseName, "^(.*) \((\d+)\)$")
        If m.Success Then baseName = m.Groups(1).Value
        Dim n As Integer = 2
        Do While XTARGETS.SearchByName(baseName & " (" & n & ")") IsNot Nothing AndAlso n <= Count + 2
            n += 1
        Loop
        Dim s As String = baseName & " (" & n & ")"
        If s.Length > 50 Then s = s.Substring(s.Length - 50)
        Return s
    End Function
End Class
