''' <summary>
''' Declares the frmWidgets class with no members or handlers in its body.
''' </summary>
Public Class frmWidgets

End Class
