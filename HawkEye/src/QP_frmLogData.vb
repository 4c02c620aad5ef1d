''' <summary>
''' Declares the log data form class, which holds no members or code of its own.
''' </summary>
Public Class QP_frmLogData

End Class
