' Stand-in for CoolSoft's NumericUpDownEx control: the code uses only what NumericUpDown has.
Namespace CoolSoft.UI
    Public Class NumericUpDownEx
        Inherits NumericUpDown
    End Class
End Namespace
