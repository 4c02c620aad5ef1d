' Interpolation form for the curve that indexCurrentCurve selects in CurXSurveys: on load it fills
' the depth range with the curve's first and last MD. Calculate steps MD from From to To, and for
' each depth finds the pair of stations around it. It adds a station whose direction comes from
' DirectionAt to a copy of the curve. It then recomputes the whole copy and shows only its rows in
' the range.
Imports Surveys

''' <summary>
''' Interpolates the current curve every Step of MD between two depths. Each new station takes the
''' direction on the minimum-curvature arc between its neighbours; a copy of the curve with the new
''' stations is computed with the curve's own settings, and its stations in the range are listed.
''' </summary>
Public Class Interpolate

    Private Sub Interpolate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then Exit Sub
        With CurXSurveys(CStr(indexCurrentCurve))
            lblCurve.Text = .Curvename
            If .XSurvey.Count = 0 Then Exit Sub
            txtFrom.Text = .XSurvey(0).MD.ToString
            txtTo.Text = .XSurvey(.XSurvey.Count - 1).MD.ToString
        End With
    End Sub

    ''' <summary>
    ''' Unit direction vector from degrees: x and y carry the azimuth, z is the cosine of the
    ''' inclination.
    ''' </summary>
    Private Shared Function Direction(ByVal Inc As Double, ByVal Azm As Double) As Double()
        Dim i As Double = Inc * Math.PI / 180, a As Double = Azm * Math.PI / 180
        Return New Double() {Math.Sin(i) * Math.Cos(a), Math.Sin(i) * Math.Sin(a), Math.Cos(i)}
    End Function

    ''' <summary>Inclination and azimuth at MD between stations s1 and s2 on the circular arc joining them.</summary>
    Private Shared Function DirectionAt(ByVal s1 As Survey, ByVal s2 As Survey, ByVal MD As Double) As Double()
        Dim t1 = Direction(s1.Inc, s1.Azm), t2 = Direction(s2.Inc, s2.Azm)
        Dim f As Double = (MD - s1.MD) / (s2.MD - s1.MD)
        ' Beta is the dogleg angle between the two directions; the dot product is clamped so
        ' rounding can't push Acos outside its domain.
        Dim beta As Double = Math.Acos(Math.Max(-1.0, Math.Min(1.0, t1(0) * t2(0) + t1(1) * t2(1) + t1(2) * t2(2))))
        Dim w1 As Double = 1 - f, w2 As Double = f
        ' Spherical weights, e.g. vertical to horizontal (beta 90°) at f 0.5 gives 0.707 each and
        ' inclination 45; near-parallel directions keep linear weights because sin(beta) is near
        ' zero.
        If beta > 0.000000001 Then
            w1 = Math.Sin((1 - f) * beta) / Math.Sin(beta)
            w2 = Math.Sin(f * beta) / Math.Sin(beta)
        End If
        Dim t() As Double = {w1 * t1(0) + w2 * t2(0), w1 * t1(1) + w2 * t2(1), w1 * t1(2) + w2 * t2(2)}
        Dim inc As Double = Math.Atan2(Math.Sqrt(t(0) * t(0) + t(1) * t(1)), t(2)) * 180 / Math.PI
        Dim azm As Double = Math.Atan2(t(1), t(0)) * 180 / Math.PI
        If azm < 0 Then azm += 360
        ' A vertical vector has no defined azimuth, so the first station's azimuth is kept.
        If inc < 0.0000001 Then azm = s1.Azm
        Return New Double() {inc, azm}
    End Function

    Private Sub btnCalculate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalculate.Click
        If Not CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then Exit Sub
        If Not (IsNumeric(txtFrom.Text) AndAlso IsNumeric(txtTo.Text) AndAlso IsNumeric(txtStep.Text)) OrElse CDbl(txtStep.Text) <= 0 Then Exit Sub
        Dim curve As XSurv = CurXSurveys(CStr(indexCurrentCurve))
        If curve.XSurvey.Count < 2 Then Exit Sub
        Dim result As XSurv = Nothing
        curve.CopyProperties(result, True)
        Dim s As SurveyCollection = curve.XSurvey
        Dim fromMD As Double = CDbl(txtFrom.Text), toMD As Double = CDbl(txtTo.Text)
        Dim i As Integer = 0
        Dim md As Double = fromMD
        ' The small tolerance lets To itself be reached after a sum of inexact steps.
        Do While md <= toMD + 0.0000001
            ' md only grows, so i only moves forward; stopping at Count-2 keeps s(i+1) valid.
            Do While i < s.Count - 2 AndAlso s(i + 1).MD < md
                i += 1
            Loop
            ' Depths outside the curve or equal to a station add nothing; the copy already holds
            ' those stations.
            If md > s(0).MD AndAlso md < s(s.Count - 1).MD AndAlso md <> s(i).MD AndAlso md <> s(i + 1).MD Then
                Dim dir() As Double = DirectionAt(s(i), s(i + 1), md)
                result.InsertRowWithoutIndex(md, dir(0), dir(1), s(i).BHAno, "Interpolated")
            End If
            md += CDbl(txtStep.Text)
        Loop
        ' Recomputing the whole copy gives positions to the inserted stations.
        Xsurveycalculation(0, result, result.XSurvey.Count - 1, False, True)
        result.GetDataFortbldata()
        Dim view As New DataView(result.tbldata)
        ' Invariant culture keeps a decimal point in the filter under any locale.
        view.RowFilter = "MD >= " & fromMD.ToString(Globalization.CultureInfo.InvariantCulture) & " AND MD <= " & toMD.ToString(Globalization.CultureInfo.InvariantCulture)
        gridResult.DataSource = view
    End Sub

End Class
