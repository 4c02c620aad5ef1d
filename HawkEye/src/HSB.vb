''' <summary>A colour as hue, saturation and brightness (RGBtoHSB, HSBtoColor).</summary>
Public Class HSB
    Public Hue, Saturation, Brightness As Double
End Class
