Imports Surveys

Partial Public Class Form3D
    ''' <summary>Computes the error model of the curve SurveyID.</summary>
    Public Sub CheckISCWSA(ByVal SurveyID As String)
        If Not CurXSurveys.IsContain(SurveyID) Then Exit Sub
        Dim c As XSurv = CurXSurveys(SurveyID)
        If c.XSurvey Is Nothing OrElse c.XSurvey.Count < 2 Then Exit Sub
        CalculateErrorModel(c)
    End Sub

    ''' <summary>Gives the combined curve and projection an error model before collision detection when it lacks one.</summary>
    Public Sub CheckErrorsForCurveAndProj()
        If CurCurveAndProj Is Nothing OrElse CurCurveAndProj.XSurvey Is Nothing OrElse CurCurveAndProj.XSurvey.Count < 2 Then Exit Sub
        If CurCurveAndProj.XSurvey(CurCurveAndProj.XSurvey.Count - 1).Covar11 < 0.0001 Then CalculateErrorModel(CurCurveAndProj)
    End Sub

    ''' <summary>Vertical section of the casing stations of well IndexCurve along its curve's plane, then redraws its section line.</summary>
    Public Sub CalculateVSForCasing(ByVal IndexCurve As Integer)
        Dim xc As XSurv = curXCasings(IndexCurve)
        If xc Is Nothing OrElse xc.XSurvey Is Nothing Then Exit Sub
        If IndexCurve <= CurXSurveys.Count AndAlso CurXSurveys(IndexCurve) IsNot Nothing Then xc.VSP = CurXSurveys(IndexCurve).VSP : xc.VsRef = CurXSurveys(IndexCurve).VsRef
        CalculateVS(xc)
        If CasingLinesVSP IsNot Nothing AndAlso IndexCurve <= CasingLinesVSP.GetUpperBound(0) AndAlso CasingLinesVSP(IndexCurve) IsNot Nothing Then CasingLinesVSP(IndexCurve).CheckDataSource()
    End Sub
End Class
