Partial Module NAVmod
    ''' <summary>The number of a size written as a fraction: "9 5/8" gives 9.625, "5/8" 0.625, "7" 7.</summary>
    Function fraconum(ByVal Value As Object) As Double
        If IsDBNull(Value) OrElse Value Is Nothing Then Return 0
        Dim total As Double = 0
        For Each part As String In CStr(Value).Trim.Split({" "c, "-"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim f() As String = part.Split("/"c)
            total += If(f.Length = 2, Val(f(0)) / Val(f(1)), Val(part))
        Next
        Return total
    End Function
End Module
