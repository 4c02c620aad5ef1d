Imports System.Data.SqlClient
Imports Steema.TeeChart.Styles
Imports Xceed.SmartUI.Controls.TreeView

' Form3D: targets in the database, the rebuild of the project's targets and their outlines on the 2D charts.
Partial Public Class Form3D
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
        For Each faces As FastLine() In {TargetTopFaceVSP, TargetBotFaceVSP, TargetTopFaceTopView, TargetBotFaceTopView}
            For i As Integer = 0 To faces.GetUpperBound(0)
                If faces(i) IsNot Nothing Then faces(i).Chart.Series.Remove(faces(i)) : faces(i) = Nothing
            Next
        Next
        For Each a As Steema.TeeChart.Tools.Annotation In If(TargetAnnoVSP, {}).Concat(If(TargetAnnoTopView, {}))
            If a IsNot Nothing Then TChartVSP.Chart.Tools.Remove(a) : TChartTopView.Chart.Tools.Remove(a)
        Next
        TargetAnnoVSP = Nothing : TargetAnnoTopView = Nothing
        XTARGETS.ClearTargets()
        ReDim chkBoxTargets(0)
    End Sub

    ''' <summary>Loads the project's targets again and puts them in the scene, the tree, the lists and the charts; the first target is picked as an open picks it.</summary>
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
        ResetTarget1(0, True)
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
    ''' against TVD) and the plan view (EW against NS), as the face lines of position Index, with
    ''' its name as their label.
    ''' </summary>
    Public Sub DrawTargetOnTCharts(ByVal x As XTarget, ByVal Top() As DxVBLibA.D3DVECTOR, ByVal Bottom() As DxVBLibA.D3DVECTOR, ByVal OffsetNS As Double, ByVal OffsetTVD As Double,
                                   ByVal OffsetEW As Double, ByVal blnShow As Boolean, ByVal Index As Integer)
        If Top Is Nothing OrElse Top.Length = 0 Then Exit Sub
        Dim a As Double = updVSPAngle.Value * Math.PI / 180
        Dim c As Color = Color.FromArgb(255, Color.FromArgb(-x.TargetInfo.Color))
        Dim show As Boolean = blnShow AndAlso x.TargetInfo.Visible
        For Each face In {New With {.Outline = Top, .VSP = TargetTopFaceVSP, .Plan = TargetTopFaceTopView}, New With {.Outline = Bottom, .VSP = TargetBotFaceVSP, .Plan = TargetBotFaceTopView}}
            Dim vsp As FastLine = TargetLine(face.VSP, TChartVSP, Index), plan As FastLine = TargetLine(face.Plan, TChartTopView, Index)
            vsp.Clear() : plan.Clear()
            If face.Outline IsNot Nothing Then
                For k As Integer = 0 To face.Outline.Length
                    Dim v As DxVBLibA.D3DVECTOR = face.Outline(k Mod face.Outline.Length)
                    Dim ns As Double = v.x + OffsetNS, ew As Double = v.z + OffsetEW
                    vsp.Add(ns * Math.Cos(a) + ew * Math.Sin(a), v.y + OffsetTVD)
                    plan.Add(ew, ns)
                Next
            End If
            For Each l As FastLine In {vsp, plan}
                l.Title = x.TargetInfo.NAME
                l.Color = c
                l.Visible = show
            Next
        Next
        If TargetAnnoVSP Is Nothing OrElse TargetAnnoVSP.GetUpperBound(0) < Index Then
            ReDim Preserve TargetAnnoVSP(Math.Max(Index, XTARGETS.Count))
            ReDim Preserve TargetAnnoTopView(Math.Max(Index, XTARGETS.Count))
        End If
        ' On the section view only hard and lease lines take a label; the other targets carry their name as the mark of their top face's first point.
        Dim isLine As Boolean = x.TargetInfo.SHAPE = "HARD LINE" OrElse x.TargetInfo.SHAPE = "LEASE LINE"
        TargetTopFaceVSP(Index).Marks.Visible = Not isLine
        For Each label In {New With {.Annos = TargetAnnoVSP, .Chart = TChartVSP, .Kind = -1}, New With {.Annos = TargetAnnoTopView, .Chart = TChartTopView, .Kind = -2}}
            If label.Kind = -1 AndAlso Not isLine Then Continue For
            If label.Annos(Index) Is Nothing Then
                label.Annos(Index) = New Steema.TeeChart.Tools.Annotation(label.Chart.Chart)
                AddHandler label.Annos(Index).Click, AddressOf Anno_Click
            End If
            label.Annos(Index).Text = x.TargetInfo.NAME
            SetAnnoProperties(label.Annos(Index), Index, label.Kind, -x.TargetInfo.Color, PointerStyles.Rectangle)
            label.Annos(Index).Active = show
        Next
    End Sub

    Private Function TargetLine(ByVal Lines() As FastLine, ByVal chart As Steema.TeeChart.TChart, ByVal Index As Integer) As FastLine
        If Lines(Index) Is Nothing Then
            Lines(Index) = New FastLine(chart.Chart)
            Lines(Index).XValues.Order = ValueListOrder.None
            Lines(Index).YValues.Order = ValueListOrder.None
            If Lines Is TargetTopFaceVSP Then AddHandler Lines(Index).GetSeriesMark, AddressOf TargetTopFace_GetSeriesMark
        End If
        Return Lines(Index)
    End Function
End Class
