Imports TrueVision3D
Imports DxVBLibA
Imports Surveys

' Form3D: the way point as a projection target, and the room (floor and walls) around what is shown.
Partial Public Class Form3D

    Public Sub SetWayPointAsTarget1(ByVal blnNoRebuild As Boolean)
        SetWayPointAsTarget(1, blnNoRebuild)
    End Sub

    Public Sub SetWayPointAsTarget2(ByVal blnNoRebuild As Boolean)
        SetWayPointAsTarget(2, blnNoRebuild)
    End Sub

    ''' <summary>
    ''' Target 1 or 2 of the projections becomes the way point (-2) at the handle's place: NS = x,
    ''' EW = -z, TVD = -y (scene units of 0.05) plus RefTVDToMSL. The projection shown is built again
    ''' unless blnNoRebuild.
    ''' </summary>
    Private Sub SetWayPointAsTarget(ByVal TargetNo As Integer, ByVal blnNoRebuild As Boolean)
        If ClassProjection Is Nothing Then Exit Sub
        Dim p As D3DVECTOR
        If Not GetTPHandlePosition(p) Then p = Plane(1).GetWorldPosition(ProHandle.GetPosition())
        Dim ns As Double = Math.Round(p.x / 0.05, 2), ew As Double = Math.Round(-p.z / 0.05, 2), tvd As Double = Math.Round(-p.y / 0.05 + CurProject.RefTVDToMSL, 2)
        With ClassProjection
            If TargetNo = 1 Then
                .Target_1 = -2 : .Tar1NS = ns : .Tar1EW = ew : .Tar1TVD = tvd
            Else
                .Target_2 = -2 : .Tar2NS = ns : .Tar2EW = ew : .Tar2TVD = tvd
            End If
        End With
        If Not blnNoRebuild AndAlso curTurnOnProjection > 0 Then CreateXProjections(CShort(curTurnOnProjection), True)
    End Sub

    ''' <summary>
    ''' Fits the room to the plotted curves and the targets: Scale is the width of the floor (the largest
    ''' of the NS and EW spans and the depth, plus a fifth); floor and walls are placed round them. The
    ''' room itself stays where the scene's world is (its world position of a point is the point).
    ''' </summary>
    Public Sub GetCenterSpace(ByRef Scale As Single)
        Dim minN, maxN, minE, maxE, maxT As Double
        For i As Integer = 1 To CurXSurveys.Count
            If Not CurXSurveys(i).plotflag OrElse CurXSurveys(i).XSurvey Is Nothing Then Continue For
            For Each st As Survey In CurXSurveys(i).XSurvey
                minN = Math.Min(minN, st.NS) : maxN = Math.Max(maxN, st.NS)
                minE = Math.Min(minE, st.EW) : maxE = Math.Max(maxE, st.EW)
                maxT = Math.Max(maxT, st.TVD)
            Next
        Next
        If XTARGETS IsNot Nothing Then
            For i As Integer = 1 To XTARGETS.Count
                If XTARGETS(i).IsDeleted Then Continue For
                With XTARGETS(i).TargetInfo
                    minN = Math.Min(minN, .NS) : maxN = Math.Max(maxN, .NS)
                    minE = Math.Min(minE, .EW) : maxE = Math.Max(maxE, .EW)
                    maxT = Math.Max(maxT, .TVD)
                End With
            Next
        End If
        Scale = CSng(Math.Max(Math.Max(maxN - minN, maxE - minE), maxT) * 1.2)
        If Scale <= 0 Then Exit Sub
        Dim cN As Single = CSng((minN + maxN) / 2 * 0.05), cE As Single = CSng(-(minE + maxE) / 2 * 0.05)
        Dim half As Single = Scale / 2 * 0.05F, depth As Single = CSng(maxT * 1.1 * 0.05)
        If Room Is Nothing Then Exit Sub
        Floor.SetPosition(cN, -depth, cE) : Floor.ScaleMesh(half * 2, 0.01, half * 2)
        NSWall.SetPosition(cN + half, -depth / 2, cE) : NSWall.ScaleMesh(0.01, depth, half * 2)
        SNwall.SetPosition(cN - half, -depth / 2, cE) : SNwall.ScaleMesh(0.01, depth, half * 2)
        EWWall.SetPosition(cN, -depth / 2, cE - half) : EWWall.ScaleMesh(half * 2, depth, 0.01)
        WEwall.SetPosition(cN, -depth / 2, cE + half) : WEwall.ScaleMesh(half * 2, depth, 0.01)
    End Sub

End Class
