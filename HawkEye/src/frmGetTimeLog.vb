''' <summary>
''' Declares the time log form; it adds no members or handlers.
''' </summary>
Public Class frmGetTimeLog

End Class
