' Form3D: survey tools, BHA numbers and the saving of a curve's surveys.
Partial Public Class Form3D
    ''' <summary>SurveyToolsList from the ISCWSA tools: "ToolName`Description" entries joined by "|", kept in the settings.</summary>
    Public Sub UpdateSurveyToolsList(ByVal Tools As ISCWSADataSet.TOOLDESCRIPTIONDataTable)
        Dim items As New List(Of String)
        For Each r As DataRow In Tools.Rows
            items.Add(CStr(r("ToolName")) & If(IsDBNull(r("Description")) OrElse CStr(r("Description")) = "", "", "`" & CStr(r("Description"))))
        Next
        SurveyToolsList = String.Join("|", items)
        SaveSetting(strAppName, "Form3DSettings", "SurveyToolsList", SurveyToolsList)
    End Sub

    ''' <summary>Falls back to strDefault when the saved default tool is not in the tool list.</summary>
    Private Sub CheckDefaultTool(ByVal strDefault As String)
        If SurveyToolsList Is Nothing OrElse SurveyToolsList = "" Then Exit Sub
        Dim tools As New List(Of String)
        For Each t As String In SurveyToolsList.Split("|"c)
            tools.Add(t.Replace("`", ", ").ToUpper)
        Next
        If DefaultSurveyTool Is Nothing OrElse Not tools.Contains(DefaultSurveyTool.ToUpper) Then
            DefaultSurveyTool = strDefault
            SaveSetting(strAppName, "Form3DSettings", "DefaultSurveyTool", DefaultSurveyTool)
        End If
    End Sub

    ''' <summary>A station without a tool takes ToolName, the tool of the station before; one with a tool passes it on.</summary>
    Private Sub GetToolType(ByVal sur As Surveys.Survey, ByRef ToolName As String)
        If sur.Type Is Nothing OrElse sur.Type.Trim = "" Then
            sur.Type = ToolName
        Else
            ToolName = sur.Type
        End If
    End Sub

    ''' <summary>The stations of projection index take the tool of the curve they are projected from.</summary>
    Private Sub GetToolForProjections(ByVal index As Integer)
        Dim tool As String = DefaultSurveyTool
        If CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then
            Dim xs As Surveys.SurveyCollection = CurXSurveys(CStr(indexCurrentCurve)).XSurvey
            If xs IsNot Nothing Then
                For i As Integer = 0 To xs.Count - 1
                    GetToolType(xs(i), tool)
                Next
            End If
        End If
        With curXProjections(index).XSurvey
            For i As Integer = 0 To .Count - 1
                GetToolType(.Item(i), tool)
            Next
        End With
    End Sub

    ''' <summary>For each job of JobList ("`job1`job2`"): row 0 the job, row 1 its BHA numbers (from the WinSERV2 file when WithWinserv2).</summary>
    Private Sub GetBHANoForXSurvs(ByRef arr(,) As String, ByVal JobList As String, ByVal WithWinserv2 As Boolean)
        Dim jobs() As String = JobList.Split(New Char() {"`"c}, StringSplitOptions.RemoveEmptyEntries)
        ReDim arr(1, jobs.Length - 1)
        For j As Integer = 0 To jobs.Length - 1
            arr(0, j) = jobs(j)
            arr(1, j) = If(WithWinserv2, WorkWithWS2.GetListBHANo_WithWinserv2(jobs(j)), GetListBHANo(jobs(j)))
        Next
    End Sub

    ''' <summary>Writes the stations of the curve (filled from a projection) to the SURVEYS table.</summary>
    Private Sub SaveSurveysForCurve(ByVal indexCrv As Integer)
        CurXSurveys(CStr(indexCrv)).IsModified = True
        ReadAndUpdateSurvey(indexCrv, -1)
    End Sub
End Class
