Imports TrueVision3D
Imports DxVBLibA
Imports Surveys
Imports Steema.TeeChart

' Form3D: the ladder (proximity) chart, the curves it compares, and the proximity lines in 3D.
Partial Public Class Form3D
    ''' <summary>The ladder rows of each compared curve, by curve index.</summary>
    Public arrLadderProximity As DataRow()()

    ''' <summary>Lists the curves in the reference combo box and the compared-curves list, the plotted ones checked.</summary>
    Public Sub FillDataForLadder_Alerts(ByVal cmb As ComboBox, ByVal chl As CheckedListBox)
        Dim sel As Integer = cmb.SelectedIndex
        cmb.Items.Clear() : chl.Items.Clear()
        For c As Integer = 1 To CurXSurveys.Count
            cmb.Items.Add(CurXSurveys(c).Curvename)
            chl.Items.Add(CurXSurveys(c).Curvename, CurXSurveys(c).plotflag)
        Next
        If sel < cmb.Items.Count Then cmb.SelectedIndex = sel
    End Sub

    ''' <summary>Puts the well ids of the curves checked in chlCompared_Alerts in strCurveChecked_Alerts; True when any is.</summary>
    Public Function GetstrCheckedCurves_Alerts() As Boolean
        strCurveChecked_Alerts = String.Join(",", chlCompared_Alerts.CheckedIndices.Cast(Of Integer).Select(Function(i) CStr(CurXSurveys(i + 1).Well_ID)))
        Return strCurveChecked_Alerts <> ""
    End Function

    ''' <summary>Draws the separation factor against MD of each curve compared with CompID (only those of strCurveList when given), in the curve's colour.</summary>
    Public Sub RefreshTChartProximity(ByVal CompID As Integer, ByVal strCurveList As String)
        For Each s In TChartProximity.Chart.Series.ToList
            TChartProximity.Chart.Series.Remove(s)
        Next
        Dim only As String = If(strCurveList = "", "", " AND CurveID IN (" & strCurveList.Trim(","c) & ")")
        Dim t As DataTable = DatasetSeparationFactor.Tables("tblLadderPlot")
        For c As Integer = 1 To CurXSurveys.Count
            If CurXSurveys(c).Well_ID = CompID Then Continue For
            arrLadderProximity(c) = t.Select("CurveID = " & CurXSurveys(c).Well_ID & only, "MD ASC")
            If arrLadderProximity(c).Length = 0 Then Continue For
            FastlinesProximity(c) = New Styles.FastLine(TChartProximity.Chart) With {.Title = CurXSurveys(c).Curvename, .Color = Color.FromArgb(CInt(arrLadderProximity(c)(0)("CurveColor")))}
            For Each r As DataRow In arrLadderProximity(c)
                FastlinesProximity(c).Add(CDbl(r("MD")), CDbl(r("SepFactor")))
            Next
        Next
        TChartProximity.Invalidate()
    End Sub

    ''' <summary>Draws a line from each least-distance point to the point it measures to: the kinds shown (true, normal, TVD), or all with blnAll.</summary>
    Public Sub DrawProximityLines(ByVal blnAll As Boolean)
        If Not blnCalcProximityIsOK Then Exit Sub
        For Each kind In {New With {.Recs = Proximity.TrueDistRecs, .Show = blnTrueProximity}, New With {.Recs = Proximity.NormalDistRecs, .Show = blnNormalproximity}, New With {.Recs = Proximity.TVDDistRecs, .Show = blnTVDproximity}}
            If kind.Recs Is Nothing OrElse Not (blnAll OrElse kind.Show) Then Continue For
            For Each r As Proximity.DistRec In kind.Recs
                If r.Info Is Nothing OrElse r.Info.ToCurve = 0 Then Continue For
                With r.Info
                    Scr.DRAW_Line3D(CSng(.From.x * 0.05), CSng(.From.y * 0.05), CSng(.From.z * 0.05), CSng(.ToVector.x * 0.05), CSng(.ToVector.y * 0.05), CSng(.ToVector.z * 0.05), .intColor, -2)
                End With
            Next
        Next
    End Sub

    ''' <summary>Puts the look-at point on the station a proximity tube starts from (its tag "curve|MD|..."), and the info board on it with blnShowInfo.</summary>
    Public Sub LoadProximityData(ByVal Tag As String, ByVal blnShowInfo As Boolean)
        If String.IsNullOrEmpty(Tag) Then Exit Sub
        Dim f() As String = Tag.Split("|"c)
        If f.Length < 2 OrElse Not CurXSurveys.IsContain(f(0)) Then Exit Sub
        indexCurrentCurve = CInt(f(0))
        GoToMD(0, Val(f(1)))
        InfoTrackOn = blnShowInfo
        blnForceUpdateProximity = True
        RenderTV(0, False)
    End Sub

    ''' <summary>Up/down and left/right of the work curve's last survey from the proposal curve; blnStore keeps them in the survey.</summary>
    Public Sub GetProximityForLastSurvey(ByRef UD As Double, ByRef LR As Double, ByVal blnStore As Boolean)
        If Not CurXSurveys.IsContain(CStr(indexWorkCurve)) OrElse Not CurXSurveys.IsContain(CStr(indexProposalCurve)) Then Exit Sub
        Dim work As SurveyCollection = CurXSurveys(CStr(indexWorkCurve)).XSurvey
        If work.Count = 0 OrElse CurXSurveys(CStr(indexProposalCurve)).XSurvey.Count = 0 Then Exit Sub
        Dim s As Survey = work(work.Count - 1)
        Dim m As Proximity.mindist = Proximity.NearestOnStations(CurXSurveys(CStr(indexProposalCurve)).XSurvey, s.NS, s.EW, s.TVD)
        UD = -m.ud : LR = -m.lr
        If blnStore Then s.Upordown = UD : s.LeftorRight = LR
    End Sub
End Class
