''' <summary>RTF header for the quick plot's text boxes: Arial and a colour table of every known colour.</summary>
Public Module RTFer
    Private ReadOnly TableColors As Color() = [Enum].GetValues(GetType(KnownColor)).Cast(Of KnownColor).Select(Function(k) Color.FromKnownColor(k)).ToArray()

    Public ReadOnly RTFCOLORSTRING As String = "{\rtf1\ansi\deff0{\fonttbl{\f0\fswiss Arial;}}{\colortbl ;" &
        String.Concat(TableColors.Select(Function(c) "\red" & c.R & "\green" & c.G & "\blue" & c.B & ";")) & "}"

    ''' <summary>Index of a colour in RTFCOLORSTRING's table, for \cf and \highlight (0 is the default colour).</summary>
    Public Function GetRTFColor(ByVal C As Color) As String
        For i As Integer = 0 To TableColors.Length - 1
            If TableColors(i).ToArgb = C.ToArgb Then Return CStr(i + 1)
        Next
        Return "0"
    End Function
End Module
