' Stand-in for Microsoft's ReportViewer control, a report renderer that is not here: a plain control.
Namespace Microsoft.Reporting.WinForms
    Public Class ReportViewer
        Inherits Control
    End Class
End Namespace
