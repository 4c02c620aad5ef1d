Partial Module LT_Viewer
    ''' <summary>
    ''' Appends to the time log file of Mode ("Time": WF(0), "Time2": WF(4)) the rows of log4 after LastTime,
    ''' up to EndTime (DefaultDate: no end); returns the number of rows added.
    ''' </summary>
    Public Function FillTimeDataForLASFile(ByVal log4 As WITSML_1_3_1_1.obj_logs, ByVal LastTime As Date, ByVal curDate As Date, ByVal EndTime As Date, ByVal Mode As String) As Integer
        If log4 Is Nothing Then Return 0
        Dim curFile As LT_LASFile = WF(If(Mode = "Time2", 4, 0))
        Return FillDataForDetailsFile_TIME(curFile, log4, -9999.95, -9999.95, curDate, LastTime.AddTicks(1), If(EndTime = DefaultDate, Date.MaxValue, EndTime))
    End Function
End Module

''' <summary>The WITS level 0 rig activity codes and their names, read from WITS0Activities.txt ("code|activity" lines) beside the program.</summary>
Public Class WITS0Activities
    Public Class WITSActivity
        Public Code As Integer
        Public Activity As String
    End Class

    Public ReadOnly WITSACTIVITYDICT As New Dictionary(Of Integer, WITSActivity)

    Public Sub New()
        Dim FilePath As String = ApplicationPath & "\WITS0Activities.txt"
        If Not IO.File.Exists(FilePath) Then Exit Sub
        For Each L As String In IO.File.ReadAllLines(FilePath)
            Dim p() As String = L.Split("|"c)
            If p.Length > 1 AndAlso IsNumeric(p(0)) Then WITSACTIVITYDICT(CInt(p(0))) = New WITSActivity With {.Code = CInt(p(0)), .Activity = p(1).Trim}
        Next
    End Sub
End Class
