Imports System.Data.SqlClient
Imports Steema.TeeChart.Styles
Imports Xceed.SmartUI.Controls.TreeView

' Form3D: targets in the database, the rebuild of the project's targets and their outlines on the 2D charts.
Partial Public Class Form3D
    Private ReadOnly TargetLinesVSP As New Dictionary(Of Integer, FastLine), TargetLinesTopView As New Dictionary(Of Integer, FastLine)

    ''' <summary>Deletes from the database the targets (and their points) whose positions strDeleteTargets lists.</summary>
    Public Sub DeleteMarkedTargets()
        Dim con As SqlConnection = TARGETSTableAdapter1.Connection
        Dim wasClosed As Boolean = con.State = ConnectionState.Closed
        If wasClosed Then con.Open()
        Try
            For Each s As String In strDeleteTargets.Split(","c)
                If Not IsNumeric(s) Then Continue For
                Dim x As XTarget = XTARGETS(CInt(s))
                If x Is Nothing OrElse x.TargetInfo.RowState = DataRowState.Deleted OrElse x.TargetInfo.RowState = DataRowState.Detached Then Continue For
                Using cmd As New SqlCommand("DELETE FROM TARGPOLY WHERE [TARG ID] = @id", con)
                    cmd.Parameters.AddWithValue("@id", x.TargID)
                    cmd.ExecuteNonQuery()
                End Using
                For Each r As DataRow In DataSet_Target.TARGPOLY.Select("[TARG ID] = " & x.TargID)
                    r.Delete()
                Next
                DataSet_Target.TARGPOLY.AcceptChanges()
                x.TargetInfo.Delete()
            Next
        Finally
            If wasClosed Then con.Close()
        End Try
        TARGETSTableAdapter1.Update(DataSet_Target.TARGETS)
    End Sub

    ''' <summary>Writes the pending target deletions and changes to the database, so the tables sent on hold what the scene shows.</summary>
    Public Sub RefreshTargetsData()
        TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
        If strDeleteTargets.Length > 1 Then
            DeleteMarkedTargets()
            strDeleteTargets = ""
        End If
        TARGETSTableAdapter1.Update(DataSet_Target.TARGETS)
    End Sub

    ''' <summary>Takes every target out of the scene, the tree and the charts.</summary>
    Public Sub CleanUpTargetsForHawkEye()
        If XTARGETS Is Nothing Then Exit Sub
        For i As Integer = 1 To XTARGETS.Count
            If i <= chkBoxTargets.GetUpperBound(0) AndAlso chkBoxTargets(i) IsNot Nothing Then
                RemoveHandler chkBoxTargets(i).CheckedChanged, AddressOf Target_CheckedChanged
                If chkBoxTargets(i).ParentItem IsNot Nothing Then chkBoxTargets(i).ParentItem.Items.Remove(chkBoxTargets(i))
            End If
            Dim h As TrueVision3D.TVMesh = GetMesh("Handle" & i)
            If h IsNot Nothing Then h.Destroy()
        Next
        For Each l As FastLine In TargetLinesVSP.Values.Concat(TargetLinesTopView.Values)
            l.Chart.Series.Remove(l)
        Next
        TargetLinesVSP.Clear() : TargetLinesTopView.Clear()
        XTARGETS.ClearTargets()
        ReDim chkBoxTargets(0)
    End Sub

    ''' <summary>Loads the project's targets again and puts them in the scene, the tree, the lists and the charts.</summary>
    Public Sub RebuiltTargetsForProject()
        BuildXTargets(CurProject.Project_ID)
        CreateCheckBoxTargets()
        For i As Integer = 1 To XTARGETS.Count
            If currentFillNode Is Nothing Then Exit For
            Dim row As Dataset_Target.TARGETSRow = XTARGETS(i).TargetInfo
            Dim node As Node = CType(currentFillNode.Items("STR" & row.Struct_ID), Node)
            If node Is Nothing Then Continue For
            Dim slotNode As Node = If(row.SLOT_Assigned <> 0, CType(node.Items("SLO" & row.SLOT_Assigned), Node), Nothing)
            If slotNode IsNot Nothing Then
                SortTargetNodes(slotNode, XTARGETS.Count, i, row.SLOT_Assigned)
            Else
                chkBoxTargets(i).Tag = "TAR`" & i
                SortTargetNodes(node, XTARGETS.Count, i, row.Struct_ID)
            End If
        Next
        FillTargetsComboboxes()
        indexTargetNeedProcessed = 0
        DrawAllTargetsOnCharts(False)
        GetCenterSpace(Floorscale)
        ActivateRenderTV()
    End Sub

    ''' <summary>The table of COMPASS target/site links, keyed on project, target and site.</summary>
    Public Function CreateTableTarget_Site() As DataTable
        Dim t As New DataTable("TargetSite")
        For Each c As String In {"project_id", "project_target_id", "site_id", "well_id"}
            t.Columns.Add(c, GetType(String))
        Next
        t.PrimaryKey = {t.Columns(0), t.Columns(1), t.Columns(2)}
        Return t
    End Function

    ''' <summary>
    ''' Draws target x (top and bottom outlines, moved by the offsets) on the vertical section (VS
    ''' against TVD) and the plan view (EW against NS), as the series of position Index.
    ''' </summary>
    Public Sub DrawTargetOnTCharts(ByVal x As XTarget, ByVal Top() As DxVBLibA.D3DVECTOR, ByVal Bottom() As DxVBLibA.D3DVECTOR, ByVal OffsetNS As Double, ByVal OffsetTVD As Double,
                                   ByVal OffsetEW As Double, ByVal blnShow As Boolean, ByVal Index As Integer)
        If Top Is Nothing OrElse Top.Length = 0 Then Exit Sub
        Dim vsp As FastLine = TargetLine(TargetLinesVSP, TChartVSP, Index), plan As FastLine = TargetLine(TargetLinesTopView, TChartTopView, Index)
        Dim a As Double = updVSPAngle.Value * Math.PI / 180
        Dim c As Color = Color.FromArgb(255, Color.FromArgb(CInt(-x.TargetInfo.Color)))
        vsp.Clear() : plan.Clear()
        For Each outline As DxVBLibA.D3DVECTOR() In {Top, Bottom}
            If outline Is Nothing Then Continue For
            For k As Integer = 0 To outline.Length
                Dim v As DxVBLibA.D3DVECTOR = outline(k Mod outline.Length)
                Dim ns As Double = v.x + OffsetNS, ew As Double = v.z + OffsetEW
                vsp.Add(ns * Math.Cos(a) + ew * Math.Sin(a), v.y + OffsetTVD)
                If outline Is Top Then plan.Add(ew, ns)
            Next
        Next
        For Each l As FastLine In {vsp, plan}
            l.Title = x.TargetInfo.NAME
            l.Color = c
            l.Visible = blnShow AndAlso x.TargetInfo.Visible
        Next
    End Sub

    Private Function TargetLine(ByVal lines As Dictionary(Of Integer, FastLine), ByVal chart As Steema.TeeChart.TChart, ByVal Index As Integer) As FastLine
        Dim l As FastLine = Nothing
        If Not lines.TryGetValue(Index, l) Then
            l = New FastLine(chart.Chart)
            l.XValues.Order = ValueListOrder.None
            l.YValues.Order = ValueListOrder.None
            lines(Index) = l
        End If
        Return l
    End Function
End Class
