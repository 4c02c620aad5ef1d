Partial Public Class Casing
    ''' <summary>A size in inches as whole inches and sixteenths, reduced: 6.435 gives "6 7/16", 9.625 "9 5/8".</summary>
    Function ConvertToFraction(ByVal Inches As Double) As String
        Dim n As Integer = CInt(Math.Round(Inches * 16))
        Dim whole As Integer = n \ 16, num As Integer = n Mod 16, den As Integer = 16
        Do While num > 0 AndAlso num Mod 2 = 0
            num \= 2 : den \= 2
        Loop
        If num = 0 Then Return whole.ToString
        Return If(whole = 0, "", whole & " ") & num & "/" & den
    End Function
End Class
