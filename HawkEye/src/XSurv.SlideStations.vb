Option Explicit On

Namespace Global.Surveys
    Partial Public Class XSurv
        ''' <summary>Slide stations by the MD of the survey they end at (-9999.95 holds those past the last survey).</summary>
        Public Property SlideStuff As New Dictionary(Of Double, List(Of Global.HawkEye.RTSlideStation))
    End Class

    ''' <summary>Report column numbers of the station fields that Survey.GetProperty reads.</summary>
    Public Enum Svy
        SEU = 25
        SNU = 26
        LATITUDE = 40
        LONGITUDE = 41
    End Enum
End Namespace

Partial Public Class InfoStation
    ''' <summary>Closure distance and direction of the point.</summary>
    Public Property CLDist As Double
    Public Property CLDir As Double
End Class
