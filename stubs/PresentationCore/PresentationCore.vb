' Stand-in for the few WPF types (PresentationCore/PresentationFramework) that HawkEye names,
' since Mono has no WPF: gradient stops and their colour, and the text box SpellBox hosts (a plain
' holder of its text and settings; nothing is drawn and no spelling is checked).
Namespace System.Windows
    Public Class UIElement
    End Class
    Public Enum TextWrapping
        WrapWithOverflow
        NoWrap
        Wrap
    End Enum
End Namespace
Namespace System.Windows.Media
    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
    End Structure
    Public Class GradientStop
        Public Property Color As Color
        Public Property Offset As Double
    End Class
    Public Class GradientStopCollection
        Inherits Collections.ObjectModel.Collection(Of GradientStop)
    End Class
End Namespace
Namespace System.Windows.Controls
    Public Enum ScrollBarVisibility
        Disabled
        Auto
        Hidden
        Visible
    End Enum
    Public Delegate Sub TextChangedEventHandler(sender As Object, e As EventArgs)
    Public Class SpellCheck
        Public Property IsEnabled As Boolean
    End Class
    Public Class TextBox
        Inherits UIElement
        Private _text As String = ""
        Public Event TextChanged As TextChangedEventHandler
        Public ReadOnly Property SpellCheck As New SpellCheck
        Public Property AcceptsReturn As Boolean
        Public Property TextWrapping As TextWrapping
        Public Property VerticalScrollBarVisibility As ScrollBarVisibility
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                RaiseEvent TextChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class
End Namespace
