Option Strict Off

''' <summary>A well of the open job: its slot, structure, WITSML uid, name, elevation and location, and its curves.</summary>
Public Class Well
    Public SlotID, StructID As Integer
    Public WellUid, WellName, WorkCurve, PlanCurve As String
    Public Tag As Object
    Public IsActive, IsVisible As Boolean
    Public StructElevation, Easting, Northing As Double

    ''' <summary>
    ''' Sends the targets (all, or only index indTarget when it is above 0) that are new (no uid yet) or marked
    ''' for add or update to the WITSML store under this well.
    ''' </summary>
    Public Sub AddAndUpdateTargetToServer(ByVal indTarget As Integer, ByVal ShowErrors As Boolean)
        SendTargets(indTarget, False, ShowErrors)
    End Sub

    ''' <summary>Deletes the targets marked for deletion from the WITSML store and drops their uids from the pending list.</summary>
    Public Sub DeleteTargetFromServer(ByVal ShowErrors As Boolean)
        SendTargets(0, True, ShowErrors)
    End Sub

    Private Sub SendTargets(ByVal indTarget As Integer, ByVal Deleting As Boolean, ByVal ShowErrors As Boolean)
        Try
            Dim w As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
            For i As Integer = 1 To frm3D.XTARGETS.Count
                If indTarget > 0 AndAlso i <> indTarget Then Continue For
                Dim T As XTarget = frm3D.XTARGETS(i)
                Dim Act As UpsertAction = T.Action
                If Deleting Then
                    If Act <> UpsertAction.Delete Then Continue For
                    If T.TargetUid <> "" Then strDeletedTargetUids = strDeletedTargetUids.Replace("`" & T.TargetUid & "`", "")
                Else
                    If T.IsDeleted OrElse Act = UpsertAction.Delete Then Continue For
                    If T.TargetUid.Trim = "" Then
                        Act = UpsertAction.Add
                    ElseIf Act = UpsertAction.None AndAlso T.TargetInfo.RowState = DataRowState.Modified Then
                        Act = UpsertAction.Update
                    End If
                    If Act = UpsertAction.None Then Continue For
                End If
                AddUpdateDelete_Target(w, i, WellUid, Act)
                T.Action = UpsertAction.None
            Next
        Catch ex As Exception
            LogException(ex, "Well.SendTargets", "")
            If ShowErrors Then MessageBox.Show(ex.Message, "Targets on server")
        End Try
    End Sub
End Class

''' <summary>The wells of the open job (colWells), 1-based as the callers index them.</summary>
Public Class Wells
    Private List As New List(Of Well)

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Well
        Get
            Return List(Index - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property


    Public Sub Add(ByVal SlotID As Integer, ByVal StructID As Integer, ByVal WellUid As String, ByVal WellName As String, ByVal Tag As Object,
                   ByVal IsActive As Boolean, ByVal IsVisible As Boolean, ByVal StructElevation As Double, ByVal Easting As Double, ByVal Northing As Double,
                   ByVal WorkCurve As String, ByVal PlanCurve As String)
        Dim W As New Well With {.SlotID = SlotID, .StructID = StructID, .WellUid = WellUid, .WellName = WellName, .Tag = Tag, .IsActive = IsActive,
            .IsVisible = IsVisible, .StructElevation = StructElevation, .Easting = Easting, .Northing = Northing, .WorkCurve = WorkCurve, .PlanCurve = PlanCurve}
        List.Add(W)
    End Sub

    Public Sub Clear()
        List.Clear()
    End Sub

    Public Function GetWellWithWellUid(ByVal WellUid As String) As Well
        Return List.Find(Function(x) x.WellUid = WellUid)
    End Function
End Class
