''' <summary>A numbered branch curve (G-curve) of the proposal's root plan, as listed in rbGFromCurve; Index is its number.</summary>
Public Class GCurve
    Public CurveName As String
    Public WellID As Integer
    Public Index As Integer
End Class
