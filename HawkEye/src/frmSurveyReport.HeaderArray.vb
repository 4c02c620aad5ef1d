Partial Public Class frmSurveyReport
    ''' <summary>The survey report's header and unit rows of S and the column headings, as the report form builds them.</summary>
    Friend Shared Sub GetHeaderArray(ByVal S As XSurv, ByRef Display() As MylistItems, ByRef Selected() As MylistItems, ByRef Headings() As String)
        Using F As New frmSurveyReport
            F.blnLoading = True
            F.radSurveyReport.Checked = True
            F.FillHeader(S, Display, Selected)
            Headings = F.HEADINGS
        End Using
    End Sub
End Class
