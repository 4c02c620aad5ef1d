Option Strict Off

''' <summary>Helpers of the input boxes and of the grid settings that several forms share.</summary>
Public Module ModCommonUserStuff
    ''' <summary>A font kept as "Name|Size|Style" (Style a FontStyle number).</summary>
    Public Function GetFontData(ByVal Data As String) As Font
        Dim p() As String = Data.Split("|"c)
        Dim size As Single = If(p.Length > 1, CSng(Val(p(1))), 0)
        Return New Font(p(0), If(size > 0, size, 9.0F), If(p.Length > 2, CType(CInt(Val(p(2))), FontStyle), FontStyle.Regular))
    End Function

    ''' <summary>A colour kept as an ARGB number or a colour name.</summary>
    Public Function GetColorData(ByVal Data As String) As Color
        If IsNumeric(Data) Then Return Color.FromArgb(CInt(Data))
        Return Color.FromName(Data.Trim)
    End Function

    ''' <summary>Selects the whole text of the clicked box, so typing replaces it.</summary>
    Public Sub SelectWhenClicked(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf sender Is TextBoxBase Then CType(sender, TextBoxBase).SelectAll()
    End Sub

    ''' <summary>Lets only a signed decimal number be typed: digits, one decimal point and a leading minus.</summary>
    Public Sub numkeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return
        Dim box As TextBoxBase = TryCast(sender, TextBoxBase)
        Dim text As String = If(box Is Nothing, "", box.Text)
        Dim sep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If e.KeyChar.ToString = sep AndAlso Not text.Contains(sep) Then Return
        If e.KeyChar = "-"c AndAlso (box Is Nothing OrElse box.SelectionStart = 0) AndAlso Not text.Contains("-") Then Return
        e.Handled = True
    End Sub
End Module
