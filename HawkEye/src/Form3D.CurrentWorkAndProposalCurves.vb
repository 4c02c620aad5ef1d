Imports TrueVision3D

''' <summary>The viewport a render is drawn into when it follows a change of the curves.</summary>
Public Enum TypeCallRenderTV
    DeleteCurve = 0
End Enum

' Form3D: the current work and proposal curves, their projection tools, targets in view and the charts' refresh.
Partial Public Class Form3D

    ''' <summary>Both charts take their series again from their data and repaint.</summary>
    Public Sub RefreshCharts()
        For Each ch As Steema.TeeChart.TChart In {TChartVSP, TChartTopView}
            For Each s As Steema.TeeChart.Styles.Series In ch.Series
                s.CheckDataSource()
            Next
            ch.Refresh()
        Next
    End Sub

    ''' <summary>The view turns to the target at IndTarget.</summary>
    Public Sub GoToTarget()
        If XTARGETS Is Nothing OrElse IndTarget < 1 OrElse IndTarget > XTARGETS.Count Then Exit Sub
        With XTARGETS(IndTarget).TargetInfo
            CurTarCoor = TVGlobalsForForm3D.Vector(CSng(.NS), CSng(-.TVD), CSng(-.EW))
        End With
        Collision3CharMN = "Tar"
        blnViewTarget = True
        ActivateRenderTV()
    End Sub

    Public Sub SetAsCurrentWorkCurve(ByVal CurveID As Integer, ByVal IDsInSlot As String)
        SetCurrentCurve(CurveID, IDsInSlot, indexWorkCurve)
    End Sub

    Public Sub SetAsCurrentProposalCurve(ByVal CurveID As Integer, ByVal IDsInSlot As String)
        SetCurrentCurve(CurveID, IDsInSlot, indexProposalCurve)
    End Sub

    ''' <summary>CurveID becomes the current curve of its slot (IsCurrent, bold in the tree) in place of the one at Index.</summary>
    Private Sub SetCurrentCurve(ByVal CurveID As Integer, ByVal IDsInSlot As String, ByRef Index As Integer)
        If Index <> -1 AndAlso Index <> CurveID AndAlso CurXSurveys.IsContain(Index) AndAlso CurXSurveys(CStr(Index)).CheckBoxCurve IsNot Nothing Then
            CurXSurveys(CStr(Index)).CheckBoxCurve.ResetFont()
            CurXSurveys(CStr(Index)).CheckBoxCurve.ResetForeColor()
        End If
        For Each id As String In If(IDsInSlot, "").Split(","c)
            If id.Trim <> "" AndAlso CurXSurveys.IsContain(id.Trim) Then CurXSurveys(id.Trim).IsCurrent = (Val(id) = CurveID)
        Next
        Index = CurveID
        If Not CurXSurveys.IsContain(CurveID) Then Exit Sub
        With CurXSurveys(CStr(CurveID))
            .IsCurrent = True
            If .CheckBoxCurve IsNot Nothing AndAlso BoldTreeviewFont IsNot Nothing Then .CheckBoxCurve.Font = BoldTreeviewFont
        End With
    End Sub

    ''' <summary>Bit-to-sensor and multi-nudge are offered only on the work curve ("SURVEY").</summary>
    Public Sub EnableProjectionTools(ByVal strCurve As String)
        Dim blnWork As Boolean = strCurve = "SURVEY"
        BittoSensor.Visible = blnWork
        Multinudge.Visible = blnWork
        If Not blnWork Then BittoSensorGroup.Visible = False
    End Sub

    ''' <summary>ClassProjection from a curve's saved projection settings ("@"-separated), shown in the projection boxes.</summary>
    Public Sub InitializeClsProjection(ByVal ProjectionString As String)
        ClassProjection = New clsProjection(If(ProjectionString, ""), "@")
        ResetProjectionInputControls(-999.9999999, -999.9999999)
    End Sub

End Class
