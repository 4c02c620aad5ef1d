''' <summary>
''' One movable label of the quick plot (comment, curve, target, slot, axis or text box). Logical
''' anchors are in plot units, graphical ones in pixels. Kept in GraphSettings, so serialisable.
''' </summary>
<Serializable()>
Public Class ClsLabels
    Public Text As String = ""
    Public ArrayName As String = ""
    Public ArrayIndex As Integer
    Public ParentID As Integer
    Public AnchorType As TypeAnchor = TypeAnchor.Logical
    Public AnchorPt As PointF
    Public LogicalPt As PointF
    Public GraphicalPT As Point
    Public Location As PointF
    Public width As Single
    Public Height As Single
    Public rtf As String = ""
    Public Font As Font
    Public forecolor As Color = Color.Black
    Public Backcolor As Color = Color.White
    Public ShowBox As Boolean
    Public Framed As Boolean
    Public LineConnect As Boolean = True
    Public Visible As Boolean = True
    <NonSerialized()> Public LabelRegion As Region
End Class
