' Stand-in for Xceed.Editors (WinTextBox, WinComboBox), built on the WinForms ComboBox.
Namespace Xceed.Editors
    ''' <summary>
    ''' Here it is built on the WinForms ComboBox, unlike the real Xceed WinTextBox, which is a text
    ''' box editor.
    ''' </summary>
    Public Class WinTextBox
        Inherits ComboBox
        Public Property DropDownSize As Size
            Get
                Return New Size(DropDownWidth, DropDownHeight)
            End Get
            Set(value As Size)
                DropDownWidth = Math.Max(1, value.Width) : DropDownHeight = Math.Max(1, value.Height)
            End Set
        End Property
    End Class

    Public Class WinComboBox
        Inherits WinTextBox
    End Class
End Namespace
