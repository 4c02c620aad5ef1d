Imports Surveys

Partial Public Class Form3D
    ''' <summary>The BOT projection (7): from its tie onto the proposal curve, MinDist ahead of the tie's MD.</summary>
    Public Function BOTProjection(ByVal blnWorkCurve As Boolean) As Boolean
        Return BOTProjection_SSES(7, indexProposalCurve, blnWorkCurve, 0, 0.01, 0.01, ClassProjection.BOTDistanceProj, tbtBOTDLS12.Text, tbtBOTDLS22.Text, txtBOTTangent.Text)
    End Function

    ''' <summary>
    ''' Projection intProj from its tie to the point of curve IndexCurve at the tie's MD plus MinDist, arriving along that
    ''' curve at DLS1 and DLS2 (at least MinDLS1, MinDLS2) with Tangent held before it and ExtAfter after it.
    ''' </summary>
    Public Function BOTProjection_SSES(ByVal intProj As Integer, ByVal IndexCurve As Integer, ByVal blnWorkCurve As Boolean, ByVal ExtAfter As Double,
                                       ByVal MinDLS1 As Double, ByVal MinDLS2 As Double, ByVal MinDist As String, ByVal DLS1 As String, ByVal DLS2 As String, ByVal Tangent As String) As Boolean
        If IndexCurve <= 0 OrElse curXProjections Is Nothing OrElse Not curXProjections.IsContain(CStr(intProj)) OrElse Not CurXSurveys.IsContain(IndexCurve) Then Return False
        Dim p As XSurv = curXProjections(CStr(intProj)), t As XSurv = CurXSurveys(CStr(IndexCurve))
        If p.XSurvey.Count = 0 OrElse t.XSurvey Is Nothing OrElse t.XSurvey.Count < 2 Then Return False
        Dim idx As Integer = 0, st As InfoStation = Nothing
        CalculateCurrentNED(True, p.XSurvey(0).MD + Val(MinDist), idx, st, t.XSurvey, t, True)
        Return AlignedProjection_DD(p, Math.Max(MinDLS1, Val(DLS1)), Math.Max(MinDLS2, Val(DLS2)), st.TVD, st.NS, st.EW, st.Inc, st.Azm, Val(Tangent), ExtAfter)
    End Function
End Class
