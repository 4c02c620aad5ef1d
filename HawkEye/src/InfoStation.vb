Imports Surveys

''' <summary>A point on a curve: its measured depth, direction and position, and the curve it lies on.</summary>
Public Class InfoStation
    Public Property Surv As XSurv
    Public Property MD As Double
    Public Property Inc As Double
    Public Property Azm As Double
    Public Property TVD As Double
    Public Property NS As Double
    Public Property EW As Double
    Public Property DLS As Double
    Public Property TFO As Double
    Public Property Subsea As Double
End Class
