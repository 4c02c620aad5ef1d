' Keeps chart annotations aligned with their data on the VSP and top-view TeeChart charts while
' the user scrolls, drags, zooms or resets them. Scroll and mouse events only set the
' ChartIsScrolling and ChartIsDragging flags. TCharts_MouseMove then picks the sending chart's
' annotation arrays and either moves the dragged annotation or calls ProcessChartScrolling.
' ProcessChartScrolling shifts the survey, target, projection and supplied slot annotations, plus
' casing annotations on the VSP chart, by the pixel distance the axis minima moved since its
' previous call. MouseUp and MouseLeave clear the flags, and indexChart, set in MouseMove, tells
' MouseUp and ResetAnnotationsPositions which chart was last used. ResetAnnotationsPositions
' recomputes positions through SetAnnotationsPosition and saves target and slot data through their
' table adapters.
Imports System.Drawing.Drawing2D
Imports Geodesy
Imports GemBox
Imports GemBox.Spreadsheet
Imports LicenseKey
Imports HawkEye.My.Resources
Imports ProLatLib
Imports Surveys.ErrorModels.ISCWSA
Imports Steema.TeeChart
Imports Steema.TeeChart.Functions
Imports System.Management
Imports SMARTREAD
Imports Excel = Microsoft.Office.Interop.Excel
Imports SurveyTypes = Surveys.SurveyTools

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Line series of the VSP and top-view charts. MouseMove passes the matching array to
    ''' MoveAnnotation together with that chart's annotation arrays.
    ''' </summary>
    Public FastLinesVSP() As Steema.TeeChart.Styles.FastLine
    Public FastLinesTopView() As Steema.TeeChart.Styles.FastLine


    ''' <summary>
    ''' HOffset and VOffset use -99999 as a "not yet computed" marker, and callers normally leave
    ''' them out. Each offset is the pixel distance between where the current axis minimum falls and
    ''' where the stored previous minimum (VSPMinX0/VSPMinY0) now falls. Subtracting it from an
    ''' annotation's Left/Top makes the annotation follow its data. Example: if the bottom minimum
    ''' went from 100 to 120 and value 100 now lies 40 pixels left of the axis start, HOffset is 40
    ''' and each annotation moves 40 pixels left.
    ''' </summary>
    Public Sub ProcessChartScrolling(ByVal curChart As TChart, ByVal curChartAnnotations(,) As Steema.TeeChart.Tools.Annotation, ByVal curFastLines As Steema.TeeChart.Styles.FastLine(), ByVal curTargetAnno() As Steema.TeeChart.Tools.Annotation, Optional ByVal HOffset As Integer = -99999, Optional ByVal VOffset As Integer = -99999, Optional ByVal curSlotAnno() As Steema.TeeChart.Tools.Annotation = Nothing,
                            Optional ByVal curProjAnno() As Steema.TeeChart.Tools.Annotation = Nothing)

        ' This subroutine determines the change of origin on both axes following a scroll

        Try

            ' Survey collections are indexed from 1, and column K of the annotation array belongs
            ' to survey K.
            For K = 1 To CurXSurveys.Count
                If CurXSurveys(K).XSurvey IsNot Nothing Then
                    If CurXSurveys(K).plotflag = True Then
                        ' Determine Offset for current object
                        Dim J As Integer = CurXSurveys(K).XSurvey.Count
                        Dim curAnnotation As Steema.TeeChart.Tools.Annotation
                        ' The range runs to Count inclusive, one index past the last survey point,
                        ' matching SetAnnotationsPosition. Empty entries are skipped by the
                        ' Nothing test.
                        For I = 0 To J

                            curAnnotation = curChartAnnotations(I, K)
                            If curAnnotation IsNot Nothing Then


                                If HOffset = -99999 Then ' Calculate HOffset only at the first occurence. It cannot be nothing so the test above is impossible to implement
                                    HOffset = curChart.Axes.Bottom.CalcXPosValue(curChart.Axes.Bottom.Minimum) - curChart.Axes.Bottom.CalcXPosValue(VSPMinX0)
                                    VOffset = curChart.Axes.Left.CalcYPosValue(curChart.Axes.Left.Minimum) - curChart.Axes.Left.CalcYPosValue(VSPMinY0)
                                End If

                                ' False marks this as a survey annotation rather than a casing
                                ' one. The new top-left corner is the old one minus the scroll
                                ' offset.
                                MoveAnnotation(curChart, curFastLines, curAnnotation, I, curAnnotation.Shape.Left - HOffset, curAnnotation.Shape.Top - VOffset, K, False, 0)

                            End If

                        Next

                        ' Casings share the survey index K but may be fewer, hence the bound
                        ' check. Only the VSP chart has casing annotations, so top-view scrolls
                        ' skip them.
                        If K <= curXCasings.Count Then
                            If curXCasings(K) IsNot Nothing Then
                                If curChart Is TChartVSP Then
                                    Dim I As Integer = 0
                                    ' Casing points are walked from 0 to Count-1, unlike the
                                    ' survey annotations above.
                                    J = curXCasings(K).XSurvey.Count - 1
                                    Do Until I > J
                                        curAnnotation = VSPCasingAnno(I, K)
                                        If curAnnotation IsNot Nothing Then

                                            If HOffset = -99999 Then ' Calculate HOffset only at the first occurence. It cannot be nothing so the test above is impossible to implement
                                                HOffset = curChart.Axes.Bottom.CalcXPosValue(curChart.Axes.Bottom.Minimum) - curChart.Axes.Bottom.CalcXPosValue(VSPMinX0)
                                                VOffset = curChart.Axes.Left.CalcYPosValue(curChart.Axes.Left.Minimum) - curChart.Axes.Left.CalcYPosValue(VSPMinY0)
                                            End If

                                            MoveAnnotation(curChart, CasingLinesVSP, curAnnotation, I, curAnnotation.Shape.Left - HOffset, curAnnotation.Shape.Top - VOffset, K, True, 0)


                                        End If
                                        I += 1
                                    Loop
                                End If
                            End If
                        End If
                    End If
                End If
            Next K

            Dim curIndex As Integer
            Dim I1 As Integer
            Dim J1 As Integer

            ' No pixel offsets are passed for targets. The target index goes where the curve
            ' position would go, and visibility is checked per target.
            If XTARGETS IsNot Nothing Then
                J1 = XTARGETS.Count
                For curIndex = 1 To J1
                    If XTARGETS(curIndex) IsNot Nothing Then
                        If XTARGETS(curIndex).TargetInfo.Visible Then
                            MoveAnnotation(curChart, curFastLines, curTargetAnno(curIndex), 0, curIndex, True, False, True, False, False, 0)

                        End If
                    End If
                Next
            End If

            ' Moving projection lines

            curIndex = curTurnOnProjection
            ' Only the projection selected by curTurnOnProjection, keyed by its number as a
            ' string, is handled. Only its points with a non-empty Comment are moved.
            If curIndex > 0 AndAlso curXProjections(curIndex.ToString).XSurvey IsNot Nothing Then
                For I1 = 0 To curXProjections(curIndex.ToString).XSurvey.Count - 1
                    If curXProjections(curIndex.ToString).XSurvey(I1) IsNot Nothing AndAlso curXProjections(curIndex.ToString).XSurvey(I1).Comment <> "" Then

                        MoveAnnotation(curChart, curFastLines, curProjAnno(I1), I1, 0, True, False, True, False, False, curIndex)

                    End If
                Next
            End If


            ' Slot annotations are supplied only for the top-view chart, one per SlotTable row.
            ' blnShowSlotNames drives their visibility arguments.
            If curSlotAnno IsNot Nothing Then
                If SlotTable IsNot Nothing AndAlso SlotTable.Rows.Count > 0 Then
                    For I1 = 0 To SlotTable.Rows.Count - 1
                        MoveAnnotation(curChart, curFastLines, curSlotAnno(I1), I1, 0, blnShowSlotNames, False, blnShowSlotNames, False, False, 0)
                    Next
                End If
            End If

            ' Storing the current minima makes the next call measure only the movement since this
            ' one. Both charts write to these same two fields.
            VSPMinX0 = curChart.Axes.Bottom.Minimum
            VSPMinY0 = curChart.Axes.Left.Minimum


        Catch ex As Exception
            ' A failure is logged and the scroll step is abandoned without rethrowing.
            LogException(ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Clearing both flags stops MouseMove from continuing a drag or scroll once the pointer leaves
    ''' the chart.
    ''' </summary>
    Private Sub TCharts_MouseLeave(sender As Object, e As System.EventArgs)

        ' Determine when charts mouse up or mouse leave is finished

        ChartIsDragging = False
        ChartIsScrolling = False

    End Sub

    Private Sub TCharts_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        'Main Procedure called when Scrolling or moving an annotation

        If ChartIsDragging = True OrElse ChartIsScrolling = True Then
        Else
            ' Work is done only between a scroll or drag start and the MouseUp or MouseLeave that
            ' clears the flags.
            Exit Sub
        End If

        Dim curChart As TChart = Nothing
        Dim curChartLines As Steema.TeeChart.Styles.FastLine() = Nothing
        Dim curAnno As Steema.TeeChart.Tools.Annotation(,) = Nothing
        Dim curTargetAnno As Steema.TeeChart.Tools.Annotation() = Nothing
        Dim curSlotAnno As Steema.TeeChart.Tools.Annotation() = Nothing
        Dim curProjAnno As Steema.TeeChart.Tools.Annotation() = Nothing ' Required for ProcessChartScrolling

        ' The sender's control name selects the chart-specific arrays. indexChart records the
        ' choice for MouseUp and ResetAnnotationsPositions, and any other name leaves every array
        ' Nothing.
        Select Case sender.name.ToString
            Case "TChartVSP"
                curChart = TChartVSP
                curAnno = VSPAnnotations
                curChartLines = Me.FastLinesVSP
                curTargetAnno = TargetAnnoVSP
                curSlotAnno = Nothing
                curProjAnno = VSPProjAnno
                indexChart = 0
            Case "TChartTopView"
                curChart = TChartTopView
                curAnno = TopViewAnnotations
                curChartLines = Me.FastLinesTopView
                curTargetAnno = TargetAnnoTopView
                curSlotAnno = SlotAnnoTopView
                curProjAnno = TopViewProjAnno ' Required for ProcessChartScrolling
                indexChart = 1
        End Select

        ' Processing Target Movement in Normal way: TopView or VSP

        If ChartIsDragging = True Then


            ' Right-button movement does not drag annotations.
            If Not e.Button = MouseButtons.Right Then
                ' Updating Casing Lines or Object Lines following annotation movement
                If clickedAnnotation.Text.Contains("CSG., ") Then
                    ' Casing annotations are recognised by their text and moved against the VSP
                    ' casing lines. The callout's ZPosition and its pointer's gradient angle are
                    ' passed where MoveAnnotation takes the point index and curve index.
                    MoveAnnotation(curChart, CasingLinesVSP, clickedAnnotation, clickedAnnotation.Callout.ZPosition, e.X, e.Y, CType(CType(clickedAnnotation.Callout, Steema.TeeChart.Styles.SeriesPointer).Gradient.Angle, Integer), True, 0)
                Else
                    MoveAnnotation(curChart, curChartLines, clickedAnnotation, clickedAnnotation.Callout.ZPosition, e.X, e.Y, CType(CType(clickedAnnotation.Callout, Steema.TeeChart.Styles.SeriesPointer).Gradient.Angle, Integer), False, 0)
                End If

            End If
        Else

            ' Both offsets are omitted, so ProcessChartScrolling computes them from the axis
            ' movement. On VSP, curSlotAnno is Nothing and the slot step is skipped.
            If ChartIsScrolling = True Then

                ' Add surveying object movement corresponding on the current Object for TopView
                ' Therefore it is automatic for VSP


                ProcessChartScrolling(curChart, curAnno, curChartLines, curTargetAnno, , , curSlotAnno, curProjAnno)

            End If


        End If

    End Sub

    Private Sub TCharts_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        Try

            Dim curChart As Steema.TeeChart.TChart = Nothing

            ' indexChart comes from the last MouseMove. Any value other than 0 or 1 leaves
            ' curChart as Nothing, and the resulting exception is caught and logged.
            Select Case indexChart
                Case 0
                    curChart = TChartVSP
                Case 1
                    curChart = TChartTopView

            End Select
            ChartIsDragging = False
            ChartIsScrolling = False
            curChart.Zoom.Allow = True
        Catch ex As Exception
            LogException(ex, "", "")
            If debugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally

        End Try

    End Sub




    Private Sub TChartVSP_Scroll(sender As Object, e As System.EventArgs)

        ' Only raises the flag. MouseMove does the actual annotation movement while the flag stays
        ' set.
        ChartIsScrolling = True


    End Sub

    Private Sub TCharts_MouseHover(sender As Object, e As System.EventArgs)
        'Determine which Chart mouse is over
        Try
            ' The recorded chart name decides which chart accepts wheel zooming in
            ' TCharts_MouseWheel.
            Hoverover = WhereIsTheMouse(sender)
        Catch ex As Exception
            LogException(ex, "", "")
            If debugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    Private Sub TCharts_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        ' Handle Mouse Wheel Zoom-in or Zoom-out on both charts 

        Try


            ' Only the chart last reported under the mouse reacts to the wheel. sender is
            ' late-bound, so its Zoom members are resolved at run time.
            If Hoverover = sender.name Then

                With sender
                    .Zoom.Allow = True
                    .Zoom.Animated = False
                    ' A positive delta zooms to 105 percent and a negative one to 95 percent. A
                    ' zero delta changes nothing.
                    If e.Delta > 0 Then
                        .Zoom.ZoomPercent(105)
                    ElseIf e.Delta < 0 Then
                        .Zoom.ZoomPercent(95)
                    End If

                End With
            End If




        Catch ex As Exception
            LogException(ex, "", "")
            If debugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes the annotation positions of each plotted survey on the chart chosen by
    ''' indexChart, then targets and slots. It then writes target and slot data back through the
    ''' table adapters.
    ''' </summary>
    Public Sub ResetAnnotationsPositions()

        Dim I As Integer
        Dim K As Integer

        'Reduce curve annotations movement here by passing curve annotations list to this generic function 
        I = CurXSurveys.Count

        For K = 1 To I

            If CurXSurveys(K).XSurvey IsNot Nothing Then
                If CurXSurveys(K).plotflag = True Then

                    Select Case indexChart
                        Case 0

                            SetAnnotationsPosition(TChartVSP, VSPAnnotations, FastLinesVSP, K, CurXSurveys(K).plotflag, True)

                            ' On the VSP chart, critical-point annotations are reset too, with the
                            ' critical-point argument set. Invalidate forces a repaint of the
                            ' updated positions.
                            SetAnnotationsPosition(TChartVSP, VSPCriticalAnno, FastLinesVSP, K, CurXSurveys(K).plotflag, True, True)

                            TChartVSP.Invalidate()

                        Case 1

                            SetAnnotationsPosition(TChartTopView, TopViewAnnotations, FastLinesTopView, K, CurXSurveys(K).plotflag, True)

                            TChartTopView.Invalidate()
                    End Select

                End If
            End If
        Next

        If XTARGETS IsNot Nothing Then

            K = XTARGETS.Count
            For I = 1 To K
                If XTARGETS(I) IsNot Nothing Then
                    If XTARGETS(I).TargetInfo.Visible Then
                        Select Case indexChart
                            Case 0
                                ' Unlike the scroll path, the reset argument is True here.
                                MoveAnnotation(TChartVSP, FastLinesVSP, TargetAnnoVSP(I), 0, I, XTARGETS(I).TargetInfo.Visible, True, True, False, False, 0)
                            Case 1
                                MoveAnnotation(TChartTopView, FastLinesTopView, TargetAnnoTopView(I), 0, I, XTARGETS(I).TargetInfo.Visible, True, True, False, False, 0)
                        End Select

                        With XTARGETS(I)
                            ' The four mark coordinates are joined with pipes into Field1. For
                            ' example, marks 10, 20, 30 and 40 give "10|20|30|40", which the
                            ' TARGETS update below saves.
                            .TargetInfo.Field1 = .XVSPMarks & "|" & .YVSPMarks & "|" & .XTopViewMarks & "|" & .YTopViewMarks
                        End With
                    End If
                End If
            Next I
        End If

        TARGETSTableAdapter1.Update(DataSet_Target.TARGETS)

        If SlotTable IsNot Nothing Then
            For I = 0 To SlotTable.Rows.Count - 1
                ' Slots exist only on the top-view chart, so they are reset there whatever
                ' indexChart says, then saved through SlotsTableAdapter.
                MoveAnnotation(TChartTopView, FastLinesTopView, SlotAnnoTopView(I), I, 0, blnShowSlotNames, True, blnShowSlotNames, False, False, 0)
            Next

            SlotsTableAdapter.Update(SlotTable)
        End If
    End Sub

    ''' <summary>
    ''' The array's identity, not its contents, picks the branch: passing VSPCasingAnno takes the
    ''' casing path. Each index is checked against both array bounds before use, so points beyond
    ''' the array are skipped instead of throwing.
    ''' </summary>
    Public Sub SetAnnotationsPosition(ByVal curChart As TChart, ByVal curChartAnnotations(,) As Steema.TeeChart.Tools.Annotation, ByVal curFastLines() As Steema.TeeChart.Styles.FastLine, ByVal IndexCurve As Integer, Optional ByVal blnCurveEnable As Boolean = True, Optional ByVal blnResetPosition As Boolean = False, Optional ByVal IsCriticalPointLines As Boolean = False)
        Try

            If curChartAnnotations Is VSPCasingAnno Then
                If IndexCurve <= curXCasings.Count Then
                    ' Casing points run from 0 to Count-1 and are moved with the casing argument
                    ' True.
                    For I = 0 To curXCasings(IndexCurve).XSurvey.Count - 1
                        If I <= curChartAnnotations.GetUpperBound(0) AndAlso IndexCurve <= curChartAnnotations.GetUpperBound(1) AndAlso curChartAnnotations(I, IndexCurve) IsNot Nothing Then
                            MoveAnnotation(curChart, curFastLines, curChartAnnotations(I, IndexCurve), I, IndexCurve, blnCurveEnable, blnResetPosition, True, IsCriticalPointLines, True, 0)
                        End If

                    Next
                End If
            Else
                ' Survey points run to Count inclusive, the same range ProcessChartScrolling
                ' walks.
                For I = 0 To CurXSurveys(IndexCurve).XSurvey.Count

                    If I <= curChartAnnotations.GetUpperBound(0) AndAlso IndexCurve <= curChartAnnotations.GetUpperBound(1) AndAlso curChartAnnotations(I, IndexCurve) IsNot Nothing Then
                        MoveAnnotation(curChart, curFastLines, curChartAnnotations(I, IndexCurve), I, IndexCurve, blnCurveEnable, blnResetPosition, True, IsCriticalPointLines, False, 0)
                    End If

                Next

                ' Projection annotations are moved only for the working curve while it is plotted.
                ' The selected projection must exist in curXProjections before it is indexed, and
                ' the chart decides between VSPProjAnno and TopViewProjAnno.
                If CurXSurveys(IndexCurve).SurveyID = indexWorkCurve AndAlso CurXSurveys(IndexCurve).plotflag Then
                    Dim Turnon As Integer = curTurnOnProjection
                    If Turnon > 0 AndAlso curXProjections.IsContain(Turnon) AndAlso curXProjections(Turnon.ToString).XSurvey IsNot Nothing Then

                        For K = 0 To curXProjections(Turnon.ToString).XSurvey.Count - 1
                            If curXProjections(Turnon.ToString).XSurvey(K) IsNot Nothing AndAlso curXProjections(Turnon.ToString).XSurvey(K).Comment <> "" Then
                                ' Programation here for projection line creation in both chart VSP and TopView

                                If curChart Is TChartVSP Then
                                    MoveAnnotation(curChart, curFastLines, VSPProjAnno(K), K, 0, True, False, True, False, False, Turnon)

                                Else
                                    MoveAnnotation(curChart, curFastLines, TopViewProjAnno(K), K, 0, True, False, True, False, False, Turnon)
                                End If
                            End If
                        Next
                    End If
                End If
                ' A reset marks the survey as modified. The casing branch above never sets this
                ' flag.
                If blnResetPosition = True Then
                    CurXSurveys(IndexCurve).IsModified = True
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

End Class
