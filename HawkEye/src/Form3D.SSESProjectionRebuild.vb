Partial Public Class Form3D
    ''' <summary>Rebuilds the SSES projections (11 TOT, 12 TCL, 13 BOT) that are switched on and have their curve, after projection 7 changed.</summary>
    Public Sub ActivateBOT_SSES()
        If ClassProjection Is Nothing OrElse ID_SSES Is Nothing Then Exit Sub
        Dim flags() As Boolean = {CBool(ClassProjection.BOT_TOT_Flag), CBool(ClassProjection.BOT_TCL_Flag), CBool(ClassProjection.BOT_BOT_Flag)}
        For i As Integer = 0 To Math.Min(2, ID_SSES.GetUpperBound(0))
            If flags(i) AndAlso ID_SSES(i) > 0 Then CreateXProjections(11 + i, False, -1000, 0, 0, 0, 0, 0, False, True)
        Next
    End Sub
End Class
