Imports TrueVision3D
Imports DxVBLibA
Imports Surveys
Imports Steema.TeeChart

' Form3D: annotations and station comments, in 3D and on the charts. A row of AnnotationForCurves sits at
' the position of its annotation meshes; its GeneralData is "text offset x|y|z|text shown|".
Partial Public Class Form3D
    Public strAnnotationFontName As String = "Arial"
    Public sngAnnotationFontSize As Single = 10

    ''' <summary>Asks for an annotation's text: a new one at the current point (Index -1) or annotation Index's.</summary>
    Public Sub ShowAnnotationTextEditor(Optional ByVal mnu As Object = Nothing, Optional ByVal Index As Integer = -1, Optional ByVal Text As String = "")
        Dim s As String = InputBox("Annotation text:", "Annotation", Text)
        If s.Trim = "" Then Exit Sub
        With DataSet_Target.AnnotationForCurves
            If Index = -1 Then
                If Not CurXSurveys.IsContain(CStr(indexCurrentCurve)) Then Exit Sub
                Dim xs As XSurv = CurXSurveys(CStr(indexCurrentCurve)), p As InfoStation = Nothing, i As Integer
                Dim md As Double = If(currentMD > 0, currentMD, curPoint.MD)
                CalculateCurrentNED(True, md, i, p, xs.XSurvey, xs, True)
                Index = AddAnnotationRow(CInt(xs.SurveyID), md, s, 1, p.NS, p.TVD, p.EW)
            Else
                .Rows(Index)("Content") = s
                If CInt(.Rows(Index)("RealAnnotation")) = 0 AndAlso CurXSurveys.IsContain(CStr(.Rows(Index)("WellID"))) Then
                    With CurXSurveys(CStr(.Rows(Index)("WellID")))
                        For Each st As Survey In .XSurvey.Where(Function(x) CInt(x.IndexOfAnno) = Index)
                            st.Comment = s
                        Next
                        .IsModified = True
                    End With
                End If
            End If
        End With
        Create3DTextForAnnoOrComment(Index, True, 0)
        ActivateRenderTV()
    End Sub

    Private Function AddAnnotationRow(ByVal WellID As Integer, ByVal MD As Double, ByVal Content As String, ByVal Real As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Integer
        With DataSet_Target.AnnotationForCurves
            Dim r As DataRow = .NewRow
            r("WellID") = WellID : r("MD") = MD : r("Content") = Content : r("GeneralData") = "10|10|0|True|"
            r("RealAnnotation") = Real : r("X") = X : r("Y") = Y : r("Z") = Z
            .Rows.Add(r)
            Return .Rows.Count - 1
        End With
    End Function

    ''' <summary>Gives the commented station of curve IndexCurve an annotation row (RealAnnotation 0).</summary>
    Public Sub AddOneCommentToAnnotationTable(ByVal IndexCurve As Integer, ByVal Station As Integer)
        Dim xs As XSurv = CurXSurveys(IndexCurve)
        With xs.XSurvey(Station)
            .IndexOfAnno = AddAnnotationRow(CInt(xs.SurveyID), .MD, .Comment, 0, .NS, .TVD, .EW)
        End With
    End Sub

    ''' <summary>Removes every comment of the curve's stations and their annotations.</summary>
    Public Sub ClearComment(ByVal WellID As Integer, ByVal Stations As SurveyCollection)
        For Each st As Survey In Stations
            If CInt(st.IndexOfAnno) <> -1 Then ProcessDeleteAnno(CInt(st.IndexOfAnno), WellID, st.MD)
            st.IndexOfAnno = -1
            st.Comment = ""
        Next
        OnOfCurveCommentMeshes(WellID, True, True)
    End Sub

    ''' <summary>Makes the mark and the text meshes of annotation row Index, shown with blnShow, the annotations and the row's own flag.</summary>
    Public Sub Create3DTextForAnnoOrComment(ByVal Index As Integer, ByVal blnShow As Boolean, ByVal Mode As Integer)
        If Index < 0 OrElse Index > AnnotationText.GetUpperBound(0) Then Exit Sub
        Dim r As DataRow = DataSet_Target.AnnotationForCurves.Rows(Index)
        TVGlobalsForForm3D.DestroyMesh(AnnotationText(Index)) : TVGlobalsForForm3D.DestroyMesh(AnnotationMark(Index))
        AnnotationText(Index) = Nothing : AnnotationMark(Index) = Nothing
        If IsDBNull(r("Content")) OrElse CStr(r("Content")).Trim = "" OrElse Not CurXSurveys.IsContain(CStr(r("WellID"))) Then Exit Sub
        Dim xs As XSurv = CurXSurveys(CStr(r("WellID")))
        Dim g() As String = (If(IsDBNull(r("GeneralData")), "", CStr(r("GeneralData"))) & "|||").Split("|"c)
        Dim x As Single = CSng(r("X") * 0.05), y As Single = CSng((-r("Y") + xs.RefTVDtosubsea) * 0.05), z As Single = CSng(-r("Z") * 0.05)
        AnnotationMark(Index) = Scene.CreateMeshBuilder("AnnoMark" & Index)
        AnnotationMark(Index).SetPosition(x, y, z)
        AnnotationText(Index) = Scene.CreateMeshBuilder("AnnoText" & Index)
        AnnotationText(Index).SetPosition(x + CSng(Val(g(0)) * 0.05), y + CSng(Val(g(1)) * 0.05), z + CSng(Val(g(2)) * 0.05))
        AnnotationText(Index).Tag = "AnnoMark" & Index & "|AnnoText" & Index & "|" & CStr(r("Content"))
        AnnotationText(Index).ScaleMesh(1, 1, 1)
        Dim show As Boolean = blnShow AndAlso blnShow3DTextFor3DAnnotations AndAlso xs.plotflag AndAlso g(3) <> "False"
        AnnotationText(Index).Enable(show) : AnnotationMark(Index).Enable(show)
    End Sub

    ''' <summary>Reads the annotations of the project's curves, links the comment rows to their stations and makes their meshes.</summary>
    Public Sub LoadAnnotationsForProject()
        For i As Integer = 0 To AnnotationText.GetUpperBound(0)
            TVGlobalsForForm3D.DestroyMesh(AnnotationText(i)) : TVGlobalsForForm3D.DestroyMesh(AnnotationMark(i))
            AnnotationText(i) = Nothing : AnnotationMark(i) = Nothing
        Next
        AnnotationForCurvesTableAdapter.Connection.ConnectionString = ConnectString
        AnnotationForCurvesTableAdapter.Fill(DataSet_Target.AnnotationForCurves)
        For c As Integer = 1 To CurXSurveys.Count
            For Each st As Survey In CurXSurveys(c).XSurvey
                st.IndexOfAnno = -1
            Next
        Next
        With DataSet_Target.AnnotationForCurves
            For i As Integer = 0 To .Rows.Count - 1
                If Not CurXSurveys.IsContain(CStr(.Rows(i)("WellID"))) Then Continue For
                If CInt(.Rows(i)("RealAnnotation")) = 0 Then
                    For Each st As Survey In CurXSurveys(CStr(.Rows(i)("WellID"))).XSurvey
                        If Math.Abs(st.MD - CDbl(.Rows(i)("MD"))) < 0.0001 Then st.IndexOfAnno = i : Exit For
                    Next
                End If
                Create3DTextForAnnoOrComment(i, True, 0)
            Next
        End With
    End Sub

    ''' <summary>Writes the annotations to the project database; rows flagged "Delete" are removed, and then the annotations are read again.</summary>
    Public Sub UpdateAnnotationForCurves()
        Dim deleted As Boolean = False
        For Each r As DataRow In DataSet_Target.AnnotationForCurves.Rows.Cast(Of DataRow).ToList
            If r.RowState <> DataRowState.Deleted AndAlso r.GetColumnError(0) = "Delete" Then r.Delete() : deleted = True
        Next
        AnnotationForCurvesTableAdapter.Connection.ConnectionString = ConnectString
        AnnotationForCurvesTableAdapter.Update(DataSet_Target.AnnotationForCurves)
        If deleted Then LoadAnnotationsForProject()
    End Sub

    ''' <summary>Brings the comment rows in line with the curves' station comments, then saves them.</summary>
    Public Sub SaveAnnotationForCurvesTable()
        For c As Integer = 1 To CurXSurveys.Count
            With CurXSurveys(c).XSurvey
                For i As Integer = 0 To .Count - 1
                    Dim st As Survey = .Item(i), a As Integer = CInt(st.IndexOfAnno), txt As String = If(st.Comment, "").Trim
                    If a = -1 Then
                        If txt <> "" Then AddOneCommentToAnnotationTable(c, i)
                    ElseIf a < DataSet_Target.AnnotationForCurves.Rows.Count Then
                        Dim r As DataRow = DataSet_Target.AnnotationForCurves.Rows(a)
                        r("Content") = txt : r("MD") = st.MD : r("X") = st.NS : r("Y") = st.TVD : r("Z") = st.EW
                        If txt = "" Then r.SetColumnError(0, "Delete")
                    End If
                Next
            End With
        Next
        UpdateAnnotationForCurves()
    End Sub

    ''' <summary>Turns the context curve's comments on or off, in 3D and on the charts.</summary>
    Public Sub TurnOnOffComment(ByVal mnuItem As Object)
        If Not CurXSurveys.IsContain(CStr(CurContextCurve)) Then Exit Sub
        With CurXSurveys(CStr(CurContextCurve))
            .TurnOnComments = If(.TurnOnComments = 0, 1, 0)
            mnuItem.Checked = .TurnOnComments <> 0
            OnOfCurveCommentMeshes(CurContextCurve, True, False)
            CreateSeriesAnnotations(.IndexCurve, 0)
        End With
    End Sub

    ''' <summary>Shows or hides the projection's comment texts in 3D.</summary>
    Public Sub OnOff3DProjectionComments(ByVal blnShow As Boolean)
        For i As Integer = 0 To AnnoProjText.GetUpperBound(0)
            If AnnoProjText(i) IsNot Nothing Then AnnoProjText(i).Enable(blnShow)
            If AnnoProjMark(i) IsNot Nothing Then AnnoProjMark(i).Enable(blnShow)
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>The Index-th comment text of the projection, at its station (NS, subsea TVD, EW).</summary>
    Public Sub Create3DTextForProj(ByVal Index As Integer, ByVal IndexCurve As Integer, ByVal MD As Double, ByVal Text As String, ByVal NS As Double, ByVal TVD As Double, ByVal EW As Double, ByVal blnShow As Boolean)
        If Index > AnnoProjText.GetUpperBound(0) Then Exit Sub
        TVGlobalsForForm3D.DestroyMesh(AnnoProjText(Index)) : TVGlobalsForForm3D.DestroyMesh(AnnoProjMark(Index))
        AnnoProjMark(Index) = Scene.CreateMeshBuilder("AnnoProjMark" & Index)
        AnnoProjMark(Index).SetPosition(CSng(NS * 0.05), CSng(-TVD * 0.05), CSng(-EW * 0.05))
        AnnoProjText(Index) = Scene.CreateMeshBuilder("AnnoProjText" & Index)
        AnnoProjText(Index).SetPosition(CSng(NS * 0.05 + 0.5), CSng(-TVD * 0.05 + 0.5), CSng(-EW * 0.05))
        AnnoProjText(Index).Tag = IndexCurve & "|" & MD & "|" & Text
        AnnoProjText(Index).Enable(blnShow AndAlso blnShowProjComments)
        AnnoProjMark(Index).Enable(blnShow AndAlso blnShowProjComments)
    End Sub

    ''' <summary>Styles a chart label: the annotation font, the curve's colour and pointer; the callout keeps its point (ZPosition) and curve (gradient angle).</summary>
    Public Sub SetAnnoProperties(ByVal Anno As Tools.Annotation, ByVal IndexCurve As Integer, ByVal Index As Integer, ByVal LineColor As Integer, ByVal Style As Styles.PointerStyles)
        With Anno
            .Shape.Font.Name = strAnnotationFontName
            .Shape.Font.Size = sngAnnotationFontSize
            .Shape.Font.Color = Color.FromArgb(intAnnotationFontColor)
            .Callout.Style = Style
            .Callout.Color = Color.FromArgb(LineColor)
            .Callout.ZPosition = Index
            .Callout.Gradient.Angle = IndexCurve
            .Callout.Arrow.Visible = blnShowLinks
            .Callout.Arrow.Color = Color.FromArgb(LineColor)
        End With
    End Sub

    ''' <summary>A click on a chart label picks it up to be dragged.</summary>
    Private Sub Anno_Click(ByVal sender As Object, ByVal e As MouseEventArgs)
        clickedAnnotation = sender
        ChartIsDragging = True
    End Sub

    ''' <summary>Labels the commented stations of curve intCrv on both charts (Mode 1 puts them back at their default offsets).</summary>
    Public Sub CreateSeriesAnnotations(ByVal intCrv As Integer, ByVal Mode As Integer)
        If VSPAnnotations Is Nothing Then
            ReDim VSPAnnotations(CasingMesh.GetUpperBound(0), MaxNoCurves) : ReDim TopViewAnnotations(CasingMesh.GetUpperBound(0), MaxNoCurves)
        End If
        Dim xs As XSurv = CurXSurveys(intCrv)
        Dim show As Boolean = xs.plotflag AndAlso xs.TurnOnComments <> 0
        For i As Integer = 0 To Math.Min(xs.XSurvey.Count - 1, VSPAnnotations.GetUpperBound(0))
            For Each pair In {New With {.Chart = TChartVSP, .Annos = VSPAnnotations, .Lines = FastLinesVSP}, New With {.Chart = TChartTopView, .Annos = TopViewAnnotations, .Lines = FastLinesTopView}}
                If pair.Annos(i, intCrv) IsNot Nothing Then pair.Chart.Chart.Tools.Remove(pair.Annos(i, intCrv)) : pair.Annos(i, intCrv) = Nothing
                Dim txt As String = If(xs.XSurvey(i).Comment, "").Trim
                If txt = "" Then Continue For
                Dim a As New Tools.Annotation(pair.Chart.Chart) With {.Text = txt}
                AddHandler a.Click, AddressOf Anno_Click
                a.Shape.Color = Color.FromArgb(intBackColorMarks)
                SetAnnoProperties(a, intCrv, i, -xs.LineColor, Styles.PointerStyles.Sphere)
                pair.Annos(i, intCrv) = a
                MoveAnnotation(pair.Chart, pair.Lines, a, i, intCrv, show, Mode = 1, True, False, False, 0)
            Next
        Next
    End Sub

    ''' <summary>Takes every curve, casing, projection and target label off both charts.</summary>
    Public Sub ClearSeriesAnnotationsOnCharts()
        For Each arr As Array In {VSPAnnotations, TopViewAnnotations, VSPCasingAnno, VSPCriticalAnno, VSPProjAnno, TopViewProjAnno, TargetAnnoVSP, TargetAnnoTopView}
            If arr Is Nothing Then Continue For
            For Each a As Tools.Annotation In arr
                If a IsNot Nothing Then TChartVSP.Chart.Tools.Remove(a) : TChartTopView.Chart.Tools.Remove(a)
            Next
            Array.Clear(arr, 0, arr.Length)
        Next
    End Sub

    Private _slotAnnoTopView() As Tools.Annotation

    ''' <summary>The plan view's slot labels, one a row of SlotTable: labelled again (ResetSlotAnnotations) once the slots read are others, more, fewer or renamed.</summary>
    Public ReadOnly Property SlotAnnoTopView As Tools.Annotation()
        Get
            If SlotTable IsNot Nothing AndAlso (_slotAnnoTopView Is Nothing OrElse _slotAnnoTopView.Length <> SlotTable.Rows.Count + 1 OrElse
                Enumerable.Range(0, SlotTable.Rows.Count).Any(Function(i) _slotAnnoTopView(i) IsNot Nothing AndAlso _slotAnnoTopView(i).Text <> CStr(SlotTable.Rows(i)("Slot_Name")))) Then ResetSlotAnnotations()
            Return _slotAnnoTopView
        End Get
    End Property

    ''' <summary>Labels every slot of SlotTable on the plan view, at its saved offset.</summary>
    Public Sub ResetSlotAnnotations()
        If _slotAnnoTopView IsNot Nothing Then
            For Each a As Tools.Annotation In _slotAnnoTopView
                If a IsNot Nothing Then TChartTopView.Chart.Tools.Remove(a)
            Next
        End If
        If SlotTable Is Nothing Then Exit Sub
        ReDim _slotAnnoTopView(SlotTable.Rows.Count)
        For i As Integer = 0 To SlotTable.Rows.Count - 1
            Dim a As New Tools.Annotation(TChartTopView.Chart) With {.Text = CStr(SlotTable.Rows(i)("Slot_Name"))}
            AddHandler a.Click, AddressOf Anno_Click
            SetAnnoProperties(a, i, -3, Color.Black.ToArgb, Styles.PointerStyles.Rectangle)
            _slotAnnoTopView(i) = a
            MoveAnnotation(TChartTopView, FastLinesTopView, a, i, i, blnShowSlotNames, False, True, False, False, 0)
        Next
    End Sub
End Class
