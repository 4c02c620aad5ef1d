''' <summary>Screen region of one point drawn on the traveling cylinder and the distance record it shows.</summary>
Public Class QP_clsPTRegion
    Public LDIndx As Integer
    Public LabelRegion As Region
End Class
