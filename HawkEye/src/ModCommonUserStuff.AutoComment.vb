Partial Public Module ModCommonUserStuff
    ''' <summary>
    ''' Labels the stations of S from StartIndex on where the path changes: "Begin Curve @" where a
    ''' hold turns into a curve, "Begin Hold @" where a curve turns into a hold, and "PBHL @" on the
    ''' last station, each with its MD and subsea TVD (TVD less RefTVDtosubsea). With blnClear the
    ''' old comments of those stations go first; else only empty ones are written.
    ''' </summary>
    Public Sub AutoComment(ByVal S As Surveys.SurveyCollection, ByVal blnClear As Boolean, ByVal Rkb As Double, ByVal RefTVDtosubsea As Double,
                           ByVal IndexCurveType As Integer, ByVal blnSkipTieIn As Boolean, ByVal StartIndex As Integer)
        If S Is Nothing OrElse S.Count < 2 Then Exit Sub
        If blnSkipTieIn Then StartIndex = Math.Max(StartIndex, 1)
        Dim Curving = Function(i As Integer) Dogleg(S(i - 1).Inc, S(i - 1).Azm, S(i).Inc, S(i).Azm) > 0.0001
        For i As Integer = Math.Max(StartIndex, 0) To S.Count - 1
            Dim text As String = ""
            If i = S.Count - 1 Then
                text = "PBHL"
            ElseIf i > 0 Then
                Dim before As Boolean = Curving(i), after As Boolean = Curving(i + 1)
                If after AndAlso Not before Then text = "Begin Curve"
                If before AndAlso Not after Then text = "Begin Hold"
            ElseIf Curving(1) Then
                text = "Begin Curve"
            End If
            If blnClear Then S(i).Comment = ""
            If text <> "" AndAlso (IsDBNull(S(i).Comment) OrElse Trim(S(i).Comment) = "") Then
                S(i).Comment = text & " @ " & Format(S(i).MD, "0.00") & " MD, " & Format(S(i).TVD - RefTVDtosubsea, "0.00") & " TVDSS"
            End If
        Next
    End Sub

    ''' <summary>The dogleg angle in degrees between two directions given by inclination and azimuth in degrees.</summary>
    Private Function Dogleg(ByVal Inc1 As Double, ByVal Azm1 As Double, ByVal Inc2 As Double, ByVal Azm2 As Double) As Double
        Dim r As Double = Math.PI / 180
        Dim c As Double = Math.Cos((Inc2 - Inc1) * r) - Math.Sin(Inc1 * r) * Math.Sin(Inc2 * r) * (1 - Math.Cos((Azm2 - Azm1) * r))
        Return Math.Acos(Math.Max(-1, Math.Min(1, c))) / r
    End Function
End Module
