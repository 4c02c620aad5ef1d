' Same members as NAVTarget1 but a distinct type, used as NavBackboneProperties.Target2Coords;
' setting its properties raises no change events.
Imports System.Runtime.CompilerServices
Imports SmartPropertyGrid
Public Class NAVTarget2
    Public Property MD As Double
    Public Property INC As Double
    Public Property AZM As Double
    Public Property TVD As Double
    Public Property NS As Double
    Public Property EW As Double
    Public Property Closure As String
End Class
