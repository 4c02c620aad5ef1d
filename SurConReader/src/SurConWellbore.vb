''' <summary>
''' A wellbore as the SurCon survey-QC service returns it in JSON: its id, its name and the
''' QC'd (MIA) surveys connected to it.
''' </summary>
<Serializable()>
Public Class SurConWellbore
    Public Property wellboreId As String
    Public Property name As String
    Public Property surveys As New List(Of SurConMIASurvey)
End Class

''' <summary>
''' One QC'd survey station of a SurCon wellbore.
''' </summary>
<Serializable()>
Public Class SurConMIASurvey
    Public Property md As Double
    Public Property inc As Double
    Public Property azi As Double
    Public Property timeStamp As DateTime
End Class
