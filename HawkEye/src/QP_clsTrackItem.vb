''' <summary>One log curve of the quick plot's log track: which value, its colour and its scale.</summary>
<Serializable()>
Public Class QP_clsTrackItem
    Public Curve As QP_frmPlot.CrvTypes
    Public LineColor As Color
    Public MinValue As Double
    Public MaxValue As Double
    Public Sub New(ByVal Curve As QP_frmPlot.CrvTypes, ByVal LineColor As Color, ByVal MinValue As Double, ByVal MaxValue As Double)
        Me.Curve = Curve : Me.LineColor = LineColor : Me.MinValue = MinValue : Me.MaxValue = MaxValue
    End Sub
End Class
