''' <summary>The SVG plot window that Form3D closes on exit: the toolface diagram view.</summary>
Public Class frmSVGPlot
    Inherits frmSVGTFDiagram
End Class
