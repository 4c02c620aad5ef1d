Imports System.IO

Partial Module GeneralModule
    ''' <summary>The drilling simulator's data file and the surveys file of the OPC test, beside the demo data.</summary>
    Public ReadOnly Property SimulatorFilePath As String
        Get
            Return Path.Combine(ApplicationPath, "Demo", "SimulatorData.txt")
        End Get
    End Property
    Public ReadOnly Property TestSurveysFileOPCTest As String
        Get
            Return Path.Combine(ApplicationPath, "Demo", "SurveysOPCTest.txt")
        End Get
    End Property

    ''' <summary>Makes the folder DirPath when it is missing.</summary>
    Public Sub CheckDirExist(ByVal DirPath As String)
        If Not Directory.Exists(DirPath) Then Directory.CreateDirectory(DirPath)
    End Sub

    ''' <summary>Writes one demo WITS0 reading as the feed file: line 0 the header, line 1 the record.</summary>
    Public Sub WriteWITSDataForDemo(ByVal FilePath As String, ByVal Record As String, ByVal Header As String)
        CheckDirExist(Path.GetDirectoryName(FilePath))
        File.WriteAllLines(FilePath, {Header, Record})
    End Sub
    ''' <summary>The connection string of the Azure SQL server that SendToServer merges the project into, as the user saved it.</summary>
    Public ReadOnly Property AzureConnect As String
        Get
            Return GetSetting(strAppName, "Database", "AzureConnect", "")
        End Get
    End Property
End Module
