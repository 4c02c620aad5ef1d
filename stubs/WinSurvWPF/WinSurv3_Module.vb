' Stand-in for WinSurv3's job module. WinSurv3 and its remote job server are outside programs and
' are not rebuilt: the job goes as a file into the outbox folder ServerPath (WinSurv3\Outbox under
' the local application data when empty), and the name it was sent under is returned.
Public Module WinSurv3_Module
    Public Function SendSelectedJobToRemoteServer(ByVal ServerPath As String, ByVal JobNo As String) As String
        Dim dir As String = If(ServerPath = "", IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "WinSurv3", "Outbox"), ServerPath)
        IO.Directory.CreateDirectory(dir)
        Dim name As String = "Job_" & JobNo
        IO.File.WriteAllText(IO.Path.Combine(dir, name & ".job"), JobNo)
        Return name
    End Function
End Module
