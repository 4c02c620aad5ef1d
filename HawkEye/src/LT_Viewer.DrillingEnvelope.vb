Imports Newtonsoft.Json

Partial Module LT_Viewer
    ''' <summary>The job's drilling envelope from its NavEnvelope row (EnvData), when it has one; else DDEnvelope stays.</summary>
    Public Sub LoadEnvFromDatabase()
        Try
            Dim strEnv As String = GetTextFromNavEnvelope("EnvData")
            If strEnv <> "" Then DDEnvelope = JsonConvert.DeserializeObject(Of DD_Envelope)(strEnv)
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
End Module
