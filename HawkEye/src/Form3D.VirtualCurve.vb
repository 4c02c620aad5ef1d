Imports TrueVision3D

' Form3D: the colours of the virtual curve.
Partial Public Class Form3D
    ''' <summary>
    ''' Colours the virtual curve's segments (TestMesh curve 3) as its slide markers (the work
    ''' curve's Slide3D under -9999.95): under a gradient channel a segment takes the colour of the
    ''' value of the marker within its depths, over the range the markers span; else, and where no
    ''' marker lies, the curve's own material.
    ''' </summary>
    Public Sub ChangeMaterialsForVirtualCurve()
        If intViewer = TypeUsage.Field OrElse indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) Then Exit Sub
        Dim field As Integer = If(intChannelGradient >= 0 AndAlso intChannelGradient <= 5, {-1, 6, 9, 5, -1, 10}(intChannelGradient), -1)
        Dim marks As New List(Of Double())
        If field > 0 AndAlso CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(-9999.95) AndAlso CurXSurveys(indexWorkCurve).Slide3D(-9999.95) IsNot Nothing Then
            For Each m As TVMesh In CurXSurveys(indexWorkCurve).Slide3D(-9999.95)
                If m Is Nothing Then Continue For
                Dim t() As String = m.Tag.Split("|"c)
                If t.GetUpperBound(0) >= field AndAlso IsNumeric(t(1)) AndAlso IsNumeric(t(field)) AndAlso CDbl(t(field)) > -999.95 Then marks.Add({CDbl(t(1)), CDbl(t(field))})
            Next
        End If
        Dim minV As Double = If(marks.Count > 0, marks.Min(Function(x) x(1)), 0), maxV As Double = If(marks.Count > 0, marks.Max(Function(x) x(1)), 0)
        For j As Integer = 0 To TestMesh.GetUpperBound(0)
            Dim mesh As TVMesh = TestMesh(j, 3)
            If mesh Is Nothing Then Continue For
            ' Tag field 4 is the station's MD, field 10 the next station's.
            Dim t() As String = If(mesh.Tag, "").Split("|"c)
            Dim mat As Integer = TVGlobalsForForm3D.GetMat("TestCurve3")
            If marks.Count > 0 AndAlso t.GetUpperBound(0) >= 10 AndAlso IsNumeric(t(4)) AndAlso IsNumeric(t(10)) Then
                Dim mk() As Double = marks.FirstOrDefault(Function(x) x(0) >= CDbl(t(4)) AndAlso x(0) < CDbl(t(10)))
                If mk IsNot Nothing Then
                    Dim c As Color = GetColorFromRange(Nothing, minV, maxV, mk(1))
                    mat = SetColorMaterial("SlideTF_" & c.ToArgb(), c, -1, -1, -1)
                End If
            End If
            mesh.SetMaterial(mat, -1)
        Next
    End Sub
End Class
