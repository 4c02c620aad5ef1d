Imports System.IO
Imports System.Net

' GetWellbores / GetWellbore against the SurCon stand-in server on 127.0.0.1.
Public Class SurveyQCConnectorTests
    Implements IDisposable

    Private ReadOnly listener As HttpListener
    Private ReadOnly baseUrl As String
    Private ReadOnly dataFile As String = Path.GetTempFileName()

    Public Sub New()
        ' WB-1 has one survey with azi 45 and WB-2 has none; the asserts read these values.
        File.WriteAllText(dataFile,
            "[{""wellboreId"":""WB-1"",""name"":""Alpha"",""surveys"":[{""md"":100.0,""inc"":1.5,""azi"":45.0}]}," &
            " {""wellboreId"":""WB-2"",""name"":""Beta"",""surveys"":[]}]")
        Dim port = New Random().Next(20000, 40000)
        listener = SurConServer.SurConServer.Start(port, dataFile, "dd", "secret")
        baseUrl = "http://127.0.0.1:" & port & "/wellbores"
    End Sub

    ''' <summary>
    ''' The listener closes before the file it serves is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
        File.Delete(dataFile)
    End Sub

    <Fact>
    Public Sub GetWellboresReturnsAllAndFillsTheLookup()
        Dim c As New Survey_QC_Connector()
        Dim list = c.GetWellbores(baseUrl, "dd", "secret")
        Assert.Equal(2, list.Count)
        ' WellboreList is shared and keyed by id, so the keys are sorted before comparing.
        Assert.Equal({"WB-1", "WB-2"}, Survey_QC_Connector.WellboreList.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal(45.0, Survey_QC_Connector.WellboreList("WB-1").surveys(0).azi)
    End Sub

    <Fact>
    Public Sub WrongPasswordGivesNothing()
        Dim c As New Survey_QC_Connector With {.Url = baseUrl, .UserName = "dd", .Password = "wrong"}
        ' A rejected login gives Nothing rather than an exception, from both calls.
        Assert.Null(c.GetWellbores())
        Assert.Null(c.GetWellbore("WB-1"))
    End Sub

    <Fact>
    Public Sub GetWellboreGivesThatWellboreAndNothingForAnUnknownId()
        Dim c As New Survey_QC_Connector With {.Url = baseUrl, .UserName = "dd", .Password = "secret"}
        Dim w = c.GetWellbore("WB-2")
        Assert.Equal("Beta", w.name)
        ' An id the server lacks also gives Nothing.
        Assert.Null(c.GetWellbore("WB-9"))
    End Sub

    <Fact>
    Public Sub FetchWellboresKeepsTheList()
        Dim c As New Survey_QC_Connector With {.Url = baseUrl, .UserName = "dd", .Password = "secret"}
        c.FetchWellbores()
        Assert.Equal("Alpha", c.SurconWellbores.First(Function(w) w.wellboreId = "WB-1").name)
    End Sub
End Class
