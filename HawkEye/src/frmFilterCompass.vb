''' <summary>
''' Declares the filter compass form; it adds no members or handlers.
''' </summary>
Public Class frmFilterCompass

End Class
