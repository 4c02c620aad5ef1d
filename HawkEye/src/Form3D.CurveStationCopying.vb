' Form3D: copying stations between curves, overwriting and cutting a curve.
Imports System.IO
Partial Public Class Form3D
    ''' <summary>The stations of curve CurveID become Stations (MD, Inc, Azm, tool); they are saved and the curve reloaded.</summary>
    Private Sub ReplaceCurveStations(ByVal CurveID As Integer, ByVal Stations As Surveys.SurveyCollection)
        With CurXSurveys(CStr(CurveID))
            .XSurvey.Clear()
            For Each s As Surveys.Survey In Stations
                .AddRow(s.MD, s.Inc, s.Azm, s.BHAno, s.Type, s.Comment)
            Next
            .IsModified = True
        End With
        ReadAndUpdateSurvey(CurveID, -1)
        GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, CurveID, False, True, False, False)
        If CStr(GridWellData.Tag) = CStr(CurveID) Then FillGrids(CurveID)
        RenderTV(0, True)
    End Sub

    ''' <summary>The stations of the copied curve replace those of curve CurveID, once the user agrees.</summary>
    Private Sub PasteDataFromCopiedCurve(ByVal CurveID As Integer)
        If CopiedCurveID <= 0 OrElse CopiedCurveID = CurveID OrElse Not CurXSurveys.IsContain(CStr(CopiedCurveID)) OrElse Not CurXSurveys.IsContain(CStr(CurveID)) Then Exit Sub
        If MessageBox.Show("Replace the surveys of """ & CurXSurveys(CStr(CurveID)).Curvename & """ with those of """ & CurXSurveys(CStr(CopiedCurveID)).Curvename & """?",
                           strProgramName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Dim c As New Surveys.SurveyCollection
        CurXSurveys(CStr(CopiedCurveID)).XSurvey.Copy(c)
        ReplaceCurveStations(CurveID, c)
    End Sub

    ''' <summary>The copied curve's stations deeper than the last one of curve CurveID are added to it.</summary>
    Private Sub AppendDataFromCopiedCurve(ByVal CurveID As Integer)
        If CopiedCurveID <= 0 OrElse CopiedCurveID = CurveID OrElse Not CurXSurveys.IsContain(CStr(CopiedCurveID)) OrElse Not CurXSurveys.IsContain(CStr(CurveID)) Then Exit Sub
        Dim all As New Surveys.SurveyCollection
        CurXSurveys(CStr(CurveID)).XSurvey.Copy(all)
        Dim n As Integer = all.Count
        all.Merge(CurXSurveys(CStr(CopiedCurveID)).XSurvey)
        If all.Count = n Then
            MessageBox.Show("The copied curve has no survey below the last one of this curve.", strProgramName)
            Exit Sub
        End If
        ReplaceCurveStations(CurveID, all)
    End Sub

    ''' <summary>blnAsk: the user agrees first (False when not); blnFromClipboard: the survey list on the clipboard replaces the curve's stations.</summary>
    Private Function OverwriteDataToThisCurve(ByVal CurveID As Integer, ByVal blnAsk As Boolean, ByVal blnFromClipboard As Boolean) As Boolean
        If Not CurXSurveys.IsContain(CStr(CurveID)) Then Return False
        If blnAsk AndAlso MessageBox.Show("Overwrite the surveys of """ & CurXSurveys(CStr(CurveID)).Curvename & """?", strProgramName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
        If Not blnFromClipboard Then Return True
        Dim text As String = CStr(Clipboard.GetDataObject.GetData(DataFormats.Text))
        If text = "" Then Return False
        Dim x As New XSurv, tie As Boolean
        SearchTieInAndFillData(text.Split(Chr(13), Chr(10)), x, tie, True, 1000000)
        If x.XSurvey.Count = 0 Then Return False
        ReplaceCurveStations(CurveID, x.XSurvey)
        Return True
    End Function

    ''' <summary>The stations of a survey list file, down to MaxMD, replace those of curve CurveID.</summary>
    Private Function OverwriteDataToThisCurve(ByVal CurveID As Object, ByVal FilePath As String, ByVal MaxMD As Double) As Boolean
        If Not CurXSurveys.IsContain(CStr(CurveID)) OrElse Not File.Exists(FilePath) Then Return False
        Dim x As New XSurv, tie As Boolean
        SearchTieInAndFillData(File.ReadAllLines(FilePath), x, tie, True, 1000000)
        x.XSurvey.RemoveAll(Function(s) s.MD > MaxMD)
        If x.XSurvey.Count = 0 Then Return False
        ReplaceCurveStations(CurveID, x.XSurvey)
        Return True
    End Function

    ''' <summary>The stations arr(0..2, i) (MD, Inc, Azm) replace those of curve CurveID; blnSave keeps them in the file.</summary>
    Private Function OverwriteDataToThisCurve(ByVal CurveID As Integer, ByVal arr(,) As Double, ByVal blnSave As Boolean) As Boolean
        If Not CurXSurveys.IsContain(CStr(CurveID)) OrElse arr Is Nothing Then Return False
        Dim c As New Surveys.SurveyCollection
        For i As Integer = 0 To arr.GetUpperBound(1)
            c.Add(New Surveys.Survey(arr(0, i), arr(1, i), arr(2, i), "", DefaultSurveyTool))
        Next
        If blnSave Then
            ReplaceCurveStations(CurveID, c)
        Else
            CurXSurveys(CStr(CurveID)).XSurvey.Clear()
            CurXSurveys(CStr(CurveID)).XSurvey.AddRange(c)
        End If
        Return True
    End Function

    ''' <summary>Curve CurveID ends at Station: the stations below it go, the station itself is the last one.</summary>
    Private Sub CutFromHere(ByVal CurveID As Integer, ByVal Station As InfoStation)
        If Not CurXSurveys.IsContain(CStr(CurveID)) Then Exit Sub
        Dim c As New Surveys.SurveyCollection
        CurXSurveys(CStr(CurveID)).XSurvey.Copy(c)
        c.RemoveAll(Function(s) s.MD >= Station.MD)
        c.Add(New Surveys.Survey(Station.MD, Station.Inc, Station.Azm, "", If(c.Count > 0, c(c.Count - 1).Type, DefaultSurveyTool)))
        ReplaceCurveStations(CurveID, c)
    End Sub
End Class
