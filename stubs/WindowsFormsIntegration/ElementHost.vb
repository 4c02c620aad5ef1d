' Stand-in for WindowsFormsIntegration's ElementHost, which Mono lacks: a plain control that keeps
' the WPF element it is given as its child (WPF itself does not run here, so nothing is drawn).
Namespace System.Windows.Forms.Integration
    Public Class ElementHost
        Inherits System.Windows.Forms.Control
        Public Property Child As Object
    End Class
End Namespace
