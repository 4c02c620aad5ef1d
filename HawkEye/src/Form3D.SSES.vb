Imports System.IO
Imports Surveys

Partial Public Class Form3D
    ''' <summary>
    ''' Reads an SSES file: a CSV whose header names MD and one or more of TOT, TCL and BOT, each row giving the TVD of that
    ''' boundary at that MD of the working curve (else the proposal). Each boundary becomes the curve with RootPlanID -1 (TOT),
    ''' -2 (TCL) or -3 (BOT) under the reference curve, in place of the one before. False when the file is not of this form.
    ''' </summary>
    Public Function ReadSSES(ByVal FileName As String, ByVal blnShowMessage As Boolean) As Boolean
        Dim lines() As String = File.ReadAllLines(FileName)
        Dim head() As String = If(lines.Length > 0, lines(0).ToUpper.Split(","c).Select(Function(h) h.Trim(" "c, """"c)).ToArray, New String() {})
        Dim names() As String = {"TOT", "TCL", "BOT"}, colors() As Color = {Color.Goldenrod, Color.Green, Color.SaddleBrown}
        Dim colMD As Integer = Array.FindIndex(head, Function(h) h = "MD" OrElse h.StartsWith("MD "))
        Dim cols() As Integer = names.Select(Function(n) Array.FindIndex(head, Function(h) h.StartsWith(n))).ToArray
        Dim ref As Integer = If(indexWorkCurve > 0, indexWorkCurve, indexProposalCurve)
        If colMD < 0 OrElse cols.Max < 0 OrElse ref <= 0 OrElse Not CurXSurveys.IsContain(ref) OrElse CurXSurveys(CStr(ref)).XSurvey.Count < 2 Then
            If blnShowMessage Then MessageBox.Show("The file is not an SSES file (MD with TOT, TCL or BOT columns), or there is no curve to place it under.", "SSES")
            Return False
        End If
        Dim refCurve As XSurv = CurXSurveys(CStr(ref)), ids() As Integer = Search_SSES_Curves()
        For k As Integer = 0 To 2
            If cols(k) < 0 Then Continue For
            ' The boundary's points (MD, NS, EW, TVD) under the reference curve.
            Dim pts As New List(Of Double())
            For Each l As String In lines.Skip(1)
                Dim f() As String = l.Split(","c)
                If f.Length <= Math.Max(colMD, cols(k)) OrElse Not IsNumeric(f(colMD)) OrElse Not IsNumeric(f(cols(k))) Then Continue For
                Dim idx As Integer = 0, st As InfoStation = Nothing
                CalculateCurrentNED(False, CDbl(f(colMD)), idx, st, refCurve.XSurvey, refCurve, True)
                pts.Add({CDbl(f(colMD)), st.NS, st.EW, CDbl(f(cols(k)))})
            Next
            If pts.Count < 2 Then Continue For
            ' Each station takes the direction of the chord that reaches it, the first that of the first chord.
            Dim sv As New List(Of Double())
            For i As Integer = 1 To pts.Count - 1
                Dim md, inc, azm As Double
                CaclMdIncAzm(pts(i - 1)(3), pts(i - 1)(1), pts(i - 1)(2), pts(i)(3), pts(i)(1), pts(i)(2), md, inc, azm)
                If i = 1 Then sv.Add({pts(0)(0), inc, azm})
                sv.Add({sv(sv.Count - 1)(0) + md, inc, azm})
            Next
            If ids(k) > 0 Then
                With CurXSurveys(CStr(ids(k)))
                    .IsDeleted = True
                    If .CheckBoxCurve IsNot Nothing Then .CheckBoxCurve.Checked = False : .CheckBoxCurve.Visible = False
                End With
                DeleteCurveFromDB(ids(k), False)
            End If
            ParentWellID = 0
            Dim id As Integer = AddNewWellPath(pts(0)(1), pts(0)(2), pts(0)(3), refCurve.SlotID, CurProject.GeoMagnetics, "Proposal", False, names(k), -colors(k).ToArgb,
                                               refCurve.Jobno, False, -9999.9999, 0, 0, " ", refCurve.VSP, -9999.9999, 0, 0, -(k + 1), True, True)
            If id <= 0 Then Continue For
            GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, id, True, True, False, True, False)
            If Not CurXSurveys.IsContain(id) Then Continue For
            With CurXSurveys(CStr(id))
                For Each s() As Double In sv
                    .AddRow(s(0), s(1), s(2), 0, "", "", "")
                Next
                .IsModified = True
            End With
            ReadAndUpdateSurvey(id, -1)
            GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, id, False, True, False, True, False)
        Next
        ID_SSES = Search_SSES_Curves()
        ShowSSESProj(HaveSSESCurves)
        ActivateBOT_SSES()
        Return True
    End Function

    ''' <summary>
    ''' Projection Proj from its tie onto the target line that starts at ParentNS/EW/TVD and runs along StartInc/StartAzm,
    ''' arriving along the line with at most DLS1 and DLS2: the shortest distance along the line that can be reached is
    ''' searched (doubled, then halved). The solution's DLS, hold and distance go to ClassProjection.TLDLS1, TLDLS2,
    ''' TLTangent and TLDist.
    ''' </summary>
    Public Function BOTProjection_Searching(ByVal Proj As XSurv, ByVal DLS1 As String, ByVal DLS2 As String, ByVal StartMD As Double, ByVal StartInc As Double,
                                            ByVal StartAzm As Double, ByVal ParentNS As Double, ByVal ParentEW As Double, ByVal ParentTVD As Double) As Boolean
        If Proj Is Nothing OrElse Proj.XSurvey Is Nothing OrElse Proj.XSurvey.Count = 0 Then Return False
        Dim d1 As Double = Math.Max(0.01, Val(DLS1)), d2 As Double = Math.Max(0.01, Val(DLS2))
        Dim reach = Function(dist As Double) As Boolean
                        Dim dT, dE, dN As Double
                        LineDeltas(dist, StartInc, StartAzm, dT, dE, dN)
                        Return AlignedProjection_DD(Proj, d1, d2, ParentTVD + dT, ParentNS + dN, ParentEW + dE, StartInc, StartAzm, 0, 0)
                    End Function
        Dim lo As Double = 0, hi As Double = 0
        If Not reach(0) Then
            hi = 1
            Do Until reach(hi)
                lo = hi : hi *= 2
                If hi > 100000 Then Return False
            Loop
            For i As Integer = 1 To 20
                Dim m As Double = (lo + hi) / 2
                If reach(m) Then hi = m Else lo = m
            Next
            reach(hi)
        End If
        ' Stations: tie, end of the first curve, end of the hold where there is one, end of the second curve.
        Dim s As SurveyCollection = Proj.XSurvey
        If s.Count < 3 Then Return False
        Dim hold As Boolean = s.Count > 3 AndAlso Math.Abs(s(2).Inc - s(1).Inc) < 0.000001 AndAlso Math.Abs(s(2).Azm - s(1).Azm) < 0.000001
        ClassProjection.TLDist = hi
        ClassProjection.TLDLS1 = s(1).DLS
        ClassProjection.TLDLS2 = s(If(hold, 3, 2)).DLS
        ClassProjection.TLTangent = If(hold, s(2).MD - s(1).MD, 0)
        Return True
    End Function
End Class
