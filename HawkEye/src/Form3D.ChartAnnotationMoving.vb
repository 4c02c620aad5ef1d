' Keeps chart annotations attached to well-path points, targets and slots on the vertical-section
' and top-view charts, and handles the right-hand tab switching. Before series are drawn, the
' per-chart SetAnnoPositions routines walk the surveys, casings, targets and slot rows and place
' each annotation. MoveAnnotation finds the callout anchor from the callout's ZPosition code, puts
' the label at the given offsets and, while ChartIsDragging is set, writes the label-to-anchor
' offset back into the target, slot row, casing or survey station. It then hides any annotation
' whose label or anchor lies outside the chart rectangle.
Option Strict Off
Option Explicit On

Imports Steema.TeeChart
Imports Steema.TeeChart.Drawing
Imports Steema.TeeChart.Styles
Imports Surveys

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Places one annotation's label at (HOffset, VOffset) and its callout anchor on the point
    ''' chosen by Anno.Callout.ZPosition: -1 is a target on the vertical-section axes, -2 is a
    ''' target on the top view, -3 is a slot, and any other value is a casing, projection or survey
    ''' station. CountCurve selects the target, slot, casing or survey (0 means projection), and
    ''' index selects the point. Any exception is logged and reported with CountCurve and index.
    ''' </summary>
    Public Sub MoveAnnotation(curChart As TChart, curFastLines() As FastLine, Anno As Tools.Annotation, _
                              index As Integer, _
                              HOffset As Integer, _
                              VOffset As Integer, _
                              CountCurve As Integer, _
                              Optional IsCasingAnno As Boolean = False, _
                              Optional indProj As Integer = 0)


        Dim t1 As DateTime = Now()
        If Anno Is Nothing Then Return

        Try
            ' The offsets are absolute pixel positions for the label. The relative offset is only
            ' derived later, during dragging, by subtracting the anchor.
            Anno.Left = HOffset
            Anno.Top = VOffset

            ' An inactive annotation gets a fixed 100 x 15 size so the label rectangle in the
            ' visibility test at the end is not empty.
            If Not Anno.Active Then
                Anno.Width = 100
                Anno.Height = 15
            End If
            Select Case CShort(Anno.Callout.ZPosition)
                Case -1
                    Dim mX As Integer = 0
                    Dim mY As Integer = 0
                    ' Only HARD LINE and LEASE LINE targets get an anchor here, from VS on the
                    ' bottom axis and TVD shifted by RefTVDToMSL on the left axis. Any other shape
                    ' leaves the anchor at pixel (0,0), which the containment test at the end then
                    ' judges.
                    Select Case XTARGETS(CountCurve).TargetInfo.SHAPE
                        Case "HARD LINE", "LEASE LINE"
                            mX = curChart.Axes.Bottom.CalcXPosValue(XTARGETS(CountCurve).TargetInfo.VS)
                            mY = curChart.Axes.Left.CalcYPosValue(XTARGETS(CountCurve).TargetInfo.TVD + CurProject.RefTVDToMSL)
                    End Select
                    Anno.Callout.XPosition = mX
                    Anno.Callout.YPosition = mY

                Case -2
                    Dim mX As Integer = 0
                    Dim mY As Integer = 0
                    Select Case XTARGETS(CountCurve).TargetInfo.SHAPE
                        Case "HARD LINE", "LEASE LINE"
                            ' Line-shaped targets anchor on the first point of their top-face
                            ' series rather than on the EW/NS coordinates used by other shapes.
                            If CountCurve > TargetTopFaceTopView.Count - 1 Then
                                MessageBox.Show("Error in 1")
                            Else
                                mX = TargetTopFaceTopView(CountCurve).CalcXPos(0)
                                mY = TargetTopFaceTopView(CountCurve).CalcYPos(0)
                            End If

                        Case Else
                            mX = curChart.Axes.Bottom.CalcXPosValue(XTARGETS(CountCurve).TargetInfo.EW)
                            mY = curChart.Axes.Left.CalcYPosValue(XTARGETS(CountCurve).TargetInfo.NS)
                    End Select
                    Anno.Callout.XPosition = mX
                    Anno.Callout.YPosition = mY

                Case -3
                    ' Slots anchor on point CountCurve of the SlotCoordinates series, so slot rows
                    ' and series points must share the same order.
                    Anno.Callout.XPosition = SlotCoordinates.CalcXPos(CountCurve)
                    Anno.Callout.YPosition = SlotCoordinates.CalcYPos(CountCurve)


                Case Else
                    If IsCasingAnno Then
                        ' If no line exists for this casing, a message is shown and the anchor
                        ' keeps its previous position.
                        If CountCurve > curFastLines.Count - 1 Then
                            MessageBox.Show("Error in 2")
                        Else
                            Anno.Callout.XPosition = curFastLines(CountCurve).CalcXPos(index)
                            Anno.Callout.YPosition = curFastLines(CountCurve).CalcYPos(index)
                        End If
                    Else
                        If CountCurve = 0 Then
                            ' The passed indProj is replaced by the projection currently turned
                            ' on. The dragging branch below relies on this replaced value, so both
                            ' steps use the same projection.
                            indProj = curTurnOnProjection
                            With curXProjections.Item(indProj).XSurvey.Item(index)
                                ' The chart is compared by reference to pick the projection
                                ' series: the vertical-section series for TChartVSP, and the
                                ' top-view series for every other chart.
                                If curChart Is TChartVSP Then
                                    If indProj > ProjectionVSP.Count - 1 Then
                                        MessageBox.Show("Error in 3")
                                    Else
                                        If index > ProjectionVSP(indProj).XValues.Count - 1 Then
                                            MessageBox.Show("Error in 6")
                                        Else
                                            Anno.Callout.XPosition = ProjectionVSP(indProj).CalcXPos(index)
                                            Anno.Callout.YPosition = ProjectionVSP(indProj).CalcYPos(index)
                                        End If

                                    End If
                                Else
                                    If indProj > ProjectionTopView.Count - 1 Then
                                        MessageBox.Show("Error in 4")
                                    Else
                                        If index > ProjectionTopView(indProj).XValues.Count - 1 Then
                                            MessageBox.Show("Error in 6")
                                        Else
                                            Anno.Callout.XPosition = ProjectionTopView(indProj).CalcXPos(index)
                                            Anno.Callout.YPosition = ProjectionTopView(indProj).CalcYPos(index)
                                        End If

                                    End If
                                End If
                            End With
                        Else
                            ' Survey collections are used 1-based here, so CountCurve may equal
                            ' Count.
                            If CountCurve <= CurXSurveys.Count Then
                                If CountCurve > curFastLines.Count - 1 Then
                                    MessageBox.Show("Error in 5")
                                Else

                                Dim TotCount As Integer = curXSurveys.Item(CountCurve).XSurvey.Count
                                ' An index equal to the station count marks the end-of-survey
                                ' annotation, which anchors on the last point (TotCount - 1). For
                                ' example, with 50 stations, index 50 anchors on point 49. If the
                                ' line has fewer points, the anchor is left unchanged.
                                If index = TotCount Then
                                    If curFastLines(CountCurve).XValues.Count >= TotCount Then
                                        Anno.Callout.XPosition = curFastLines(CountCurve).CalcXPos(TotCount - 1)
                                        Anno.Callout.YPosition = curFastLines(CountCurve).CalcYPos(TotCount - 1)
                                    End If
                                Else
                                    If curFastLines(CountCurve).XValues.Count > index Then
                                        Anno.Callout.XPosition = curFastLines(CountCurve).CalcXPos(index)
                                        Anno.Callout.YPosition = curFastLines(CountCurve).CalcYPos(index)
                                    End If
                                End If
                                End If
                            End If
                        End If
                    End If

            End Select

            ' While dragging, the label's offset from its anchor is stored. For example, an anchor
            ' at x=200 with the label at Left=260 stores 60. The next redraw can then rebuild the
            ' label position from the anchor.
            If ChartIsDragging Then
                Select Case CShort(Anno.Callout.ZPosition)
                    Case -1
                        XTARGETS(CountCurve).XVSPMarks = Anno.Left - Anno.Callout.XPosition
                        XTARGETS(CountCurve).YVSPMarks = Anno.Top - Anno.Callout.YPosition
                        With XTARGETS(CountCurve)
                            ' All four offsets are packed into Field1 as "XVSP|YVSP|XTop|YTop", so
                            ' moving the label in one view keeps the other view's stored pair.
                            .TargetInfo.Field1 = CStr(.XVSPMarks) & "|" & CStr(.YVSPMarks) & "|" & CStr(.XTopViewMarks) & "|" & CStr(.YTopViewMarks)
                        End With

                    Case -2
                        XTARGETS(CountCurve).XTopViewMarks = Anno.Left - Anno.Callout.XPosition
                        XTARGETS(CountCurve).YTopViewMarks = Anno.Top - Anno.Callout.YPosition
                        With XTARGETS(CountCurve)
                            .TargetInfo.Field1 = CStr(.XVSPMarks) & "|" & CStr(.YVSPMarks) & "|" & CStr(.XTopViewMarks) & "|" & CStr(.YTopViewMarks)
                        End With

                    Case -3
                        Dim SlotInfo As Object
                        SlotInfo = SlotTable.Rows(CountCurve).Item("Computers_Slot_Name")
                        ' An empty or null slot cell falls back to a default string so that the
                        ' split below always yields a first element to overwrite.
                        If IsDBNull(SlotInfo) OrElse SlotInfo = "" Then
                            SlotInfo = "-60|-24`"
                        End If
                        ' The slot cell holds backtick-separated parts, and only the first part
                        ' (the label offset "L|T") is replaced. For example, "-60|-24`" with L=30
                        ' and T=-10 splits to {"-60|-24", ""}, rejoins as "30|-10``", and the
                        ' doubled backtick is then collapsed to "30|-10`".
                        Dim s() = SlotInfo.ToString().Split(New Char() {CChar("`")})
                        Dim L As Double = Anno.Left - Anno.Callout.XPosition
                        Dim T As Double = Anno.Top - Anno.Callout.YPosition
                        s(0) = CStr(L) & "|" & CStr(T)
                        Dim Slot As String = ""
                        For i As Integer = 0 To s.GetUpperBound(0)
                            Slot += s(i) & "`"
                        Next
                        If Slot.EndsWith("``") Then
                            ' Replace collapses every "``" in the string, not only the trailing
                            ' one.
                            Slot = Slot.Replace("``", "`")
                        End If
                        SlotTable.Rows(CountCurve).Item("Computers_Slot_Name") = Slot

                    Case Else
                        If IsCasingAnno Then
                            With curXCasings.Item(CountCurve).XSurvey.Item(index)
                                ' indexChart picks which pair of marks is written: 0 writes the
                                ' vertical-section offsets, and 1 writes the top-view offsets. Any
                                ' other value stores nothing, but the casing is still flagged
                                ' modified.
                                Select Case indexChart
                                    Case 0
                                        .XVSPMarks = Anno.Left - Anno.Callout.XPosition
                                        .YVSPMarks = Anno.Top - Anno.Callout.YPosition
                                    Case 1
                                        .XTopViewMarks = Anno.Left - Anno.Callout.XPosition
                                        .YTopViewMarks = Anno.Top - Anno.Callout.YPosition
                                End Select
                            End With
                            curXCasings.Item(CountCurve).IsModified = True

                        Else
                            If CountCurve = 0 Then
                                With curXProjections.Item(indProj).XSurvey.Item(index)
                                    Select Case indexChart
                                        Case 0
                                            .XVSPMarks = Anno.Left - Anno.Callout.XPosition
                                            .YVSPMarks = Anno.Top - Anno.Callout.YPosition
                                        Case 1
                                            .XTopViewMarks = Anno.Left - Anno.Callout.XPosition
                                            .YTopViewMarks = Anno.Top - Anno.Callout.YPosition
                                    End Select
                                End With
                            Else
                                If CountCurve <= CurXSurveys.Count Then
                                    Dim TotCount As Integer = curXSurveys.Item(CountCurve).XSurvey.Count
                                    ' The end-of-survey annotation stores its offsets on the
                                    ' survey object itself, while every other index stores them on
                                    ' the matching station.
                                    If index = TotCount Then
                                        With curXSurveys.Item(CountCurve)
                                            Select Case indexChart
                                                Case 0
                                                    .XVSPMarks = Anno.Left - Anno.Callout.XPosition
                                                    .YVSPMarks = Anno.Top - Anno.Callout.YPosition
                                                Case 1
                                                    .XTopViewMarks = Anno.Left - Anno.Callout.XPosition
                                                    .YTopViewMarks = Anno.Top - Anno.Callout.YPosition
                                            End Select
                                        End With

                                    Else
                                        With curXSurveys.Item(CountCurve).XSurvey.Item(index)
                                            Select Case indexChart
                                                Case 0
                                                    .XVSPMarks = Anno.Left - Anno.Callout.XPosition
                                                    .YVSPMarks = Anno.Top - Anno.Callout.YPosition
                                                Case 1
                                                    .XTopViewMarks = Anno.Left - Anno.Callout.XPosition
                                                    .YTopViewMarks = Anno.Top - Anno.Callout.YPosition
                                            End Select
                                        End With
                                    End If
                                    curXSurveys.Item(CountCurve).IsModified = True
                                End If
                            End If
                        End If
                End Select
            End If
            ' The label rectangle and a 1x1 rectangle at the anchor must both lie inside the plot
            ' area for the annotation to be drawn.
            Dim r4 As New Rectangle(Anno.Shape.Left, Anno.Shape.Top, Anno.Width, Anno.Height)
            Dim r3 As New Rectangle(CInt(Anno.Callout.XPosition), CInt(Anno.Callout.YPosition), 1, 1)
            If curChart.Chart.ChartRect.Contains(r4) AndAlso curChart.Chart.ChartRect.Contains(r3) Then
                ' A visible annotation shows its arrow only when blnShowLinks is set.
                Anno.Shape.Transparent = False
                Anno.Callout.Transparency = 0
                Anno.Callout.Arrow.Visible = blnShowLinks
                Anno.Shape.Font.Color = AnnoFontColor
            Else
                ' An out-of-area annotation is not deactivated; its shape, callout, arrow and font
                ' are all made transparent instead.
                Anno.Shape.Transparent = True
                Anno.Callout.Transparency = 100
                Anno.Callout.Arrow.Visible = False
                Anno.Shape.Font.Color = Color.Transparent
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show(Anno.Text & " ; CountCurve = " & CountCurve & " ; index = " & index & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "MoveAnnotation")

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Repositions every vertical-section annotation. For each plotted survey it calls
    ''' SetAnnotationsPosition twice, once with the general annotation set and once with the
    ''' critical set, and for the casing with the same number it uses the casing set. It then
    ''' handles every target annotation.
    ''' </summary>
    Public Sub TChartVSPSetAnnoPositions()
        Try
            If CurXSurveys IsNot Nothing AndAlso CurXSurveys.Count > 0 Then
                For c As Integer = 1 To CurXSurveys.Count
                    If CurXSurveys.Item(c).XSurvey IsNot Nothing _
                        AndAlso CurXSurveys(c).plotflag Then
                        SetAnnotationsPosition(TChartVSP, VSPAnnotations, FastLinesVSP, c, CurXSurveys(c).plotflag, False, False)
                        SetAnnotationsPosition(TChartVSP, VSPCriticalAnno, FastLinesVSP, c, CurXSurveys(c).plotflag, False, True)
                    End If
                    ' Casings are processed inside the survey loop, so a casing is only handled
                    ' when its number is at most the survey count.
                    If curXCasings.Count >= c Then
                        If curXCasings.Item(c).XSurvey IsNot Nothing _
                           AndAlso CurXCasings(c).plotflag Then
                            SetAnnotationsPosition(TChartVSP, VSPCasingAnno, CasingLinesVSP, c, CurXCasings(c).plotflag, False, False)
                        End If
                    End If
                Next
            End If
            If XTARGETS IsNot Nothing AndAlso XTARGETS.Count > 0 Then
                For c As Integer = 1 To XTARGETS.Count
                    If XTARGETS(c) IsNot Nothing Then
                        Dim K As Boolean = False

                        ' A target whose row is deleted or detached, or whose shape is LITH, is
                        ' passed as not visible. Any other target uses its own Visible flag.
                        If XTARGETS(c).TargetInfo IsNot Nothing AndAlso _
                            XTARGETS(c).TargetInfo.RowState <> DataRowState.Deleted AndAlso _
                            XTARGETS(c).TargetInfo.RowState <> DataRowState.Detached Then
                            K = IIf(XTARGETS(c).TargetInfo.SHAPE = "LITH", False, XTARGETS(c).TargetInfo.Visible)
                        Else
                            K = False
                        End If
                        MoveAnnotation(TChartVSP, FastLinesVSP, TargetAnnoVSP(c), 0, c, K, False, True, False, False, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "TChartVSPSetAnnoPositions")

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds annotation positions on each series draw, so they follow the current axis scaling.
    ''' </summary>
    Private Sub TChartVSP_BeforeDrawSeries(sender As Object, g As Graphics3D)
        TChartVSPSetAnnoPositions()
    End Sub

    Public Sub TChartTopViewSetAnnoPositions()
        ' index is declared outside the Try so the error message can report which target or slot
        ' was being processed.
        Dim index As Integer = 0
        Try
            If CurXSurveys IsNot Nothing AndAlso CurXSurveys.Count > 0 Then
                For c As Integer = 1 To CurXSurveys.Count
                    If CurXSurveys.Item(c).XSurvey IsNot Nothing _
                    AndAlso CurXSurveys(c).plotflag Then
                        ' Unlike the vertical-section routine, the top view repositions only the
                        ' general survey annotations; critical and casing sets are not handled
                        ' here.
                        SetAnnotationsPosition(TChartTopView, TopViewAnnotations, FastLinesTopView, c, CurXSurveys(c).plotflag, False, False)
                    End If
                Next
            End If
            If XTARGETS IsNot Nothing AndAlso XTARGETS.Count > 0 Then
                For index = 1 To XTARGETS.Count
                    If XTARGETS(index) IsNot Nothing Then
                        Dim K As Boolean = False

                        If XTARGETS(index).TargetInfo IsNot Nothing AndAlso _
                            XTARGETS(index).TargetInfo.RowState <> DataRowState.Deleted AndAlso _
                            XTARGETS(index).TargetInfo.RowState <> DataRowState.Detached Then
                            K = IIf(XTARGETS(index).TargetInfo.SHAPE = "LITH", False, XTARGETS(index).TargetInfo.Visible)
                        Else
                            K = False
                        End If
                        MoveAnnotation(TChartTopView, FastLinesTopView, TargetAnnoTopView(index), 0, index, K, False, True, False, False, 0)
                    End If
                Next
            End If
            '----slot
            If SlotTable IsNot Nothing Then
                ' Slot rows are 0-based, and row index matches both SlotAnnoTopView and the
                ' SlotCoordinates point used in MoveAnnotation.
                For index = 0 To SlotTable.Rows.Count - 1
                    ' blnShowSlotNames is passed in two argument positions.
                    MoveAnnotation(TChartTopView, FastLinesTopView, SlotAnnoTopView(index), index, 0, blnShowSlotNames, False, blnShowSlotNames, False, False, 0)
                Next
            End If


        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show("indexTarget = " & index & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "TChartTopViewSetAnnoPositions")
        Finally
        End Try
    End Sub

    Private Sub TChartTopView_BeforeDrawSeries(sender As Object, g As Graphics3D)
        TChartTopViewSetAnnoPositions()
    End Sub

    Private Sub TChartVSP_AfterDraw(sender As Object, g As Graphics3D)
        Try
            ' Runs after each full draw of the vertical-section chart with its own pair of color
            ' lines.
            ControlColorLines(TChartVSP, ColorLine1, ColorLine2)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "TChartVSP_AfterDraw")

        Finally
        End Try
    End Sub

    Private Sub TChartTopView_AfterDraw(sender As Object, g As Graphics3D)
        Try
            ControlColorLines(TChartTopView, ColorLine3, ColorLine4)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "TChartTopView_AfterDraw")

        Finally
        End Try
    End Sub

    Private Sub TChartTopView_BeforeDraw(sender As Object, g As Graphics3D)
        Try
            ' Late binding on sender works here because Option Strict is Off. Both axes are
            ' adjusted before every draw so the top view keeps equal scaling whenever the chart is
            ' resized or zoomed.
            MakeIsometric(sender.Axes.Left, sender.Axes.Bottom, 1.0F)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)

        Finally
        End Try
    End Sub

    Private Sub TChartProximity_AfterDraw(sender As Object, g As Graphics3D)
        Try
            ControlColorLines(TChartProximity, ColorLine5, ColorLine6)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)

        Finally
        End Try
    End Sub

    Private Sub RightTab_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RightTab.SelectedIndexChanged
        ' Tab changes fired while the form is still loading are ignored.
        If blnForm3DLoading Then Exit Sub
        If RightTab.SelectedTab Is Nothing Then Exit Sub
        Try
            ' Tabs are matched on their upper-cased Name, not on their caption.
            Dim SelectedTabText As String = RightTab.SelectedTab.Name.ToString.ToUpper
            rbreset3DEngine.ForeColor = Color.Navy
            Select Case SelectedTabText
                Case "TABGAUGES"
                    positionpic2dGauges()
                Case "TABMY"
                    btnReCalculateMY.ForeColor = Color.Navy
                    btnLoadNewSurveyData.ForeColor = Color.Navy
                    btnOpenCSVFile.ForeColor = Color.Navy
                    btnReloadGridMY.ForeColor = Color.Navy
                    btnDeleteRow.ForeColor = Color.Navy
                    With gridMY
                        ' With no rows there is nothing to select, and Exit Sub also skips the
                        ' splitter adjustment below.
                        If .DataRows.Count = 0 Then Exit Sub
                        .CurrentRow = .DataRows(.DataRows.Count - 1)
                        .CurrentRow.BringIntoView()
                    End With
                Case "TABLADDERPLOT"
                    ' Only when nothing is selected, the combo is set to the survey whose Well_ID
                    ' equals indexWorkCurve. c - 1 converts the 1-based survey number to the
                    ' 0-based combo index, and if several surveys match, the last one wins.
                    If cmbReferencedCurve.SelectedIndex = -1 Then
                        For c As Integer = 1 To CurXSurveys.Count
                            If CDbl(CurXSurveys.Item(c).Well_ID) = indexWorkCurve Then
                                cmbReferencedCurve.SelectedIndex = c - 1
                            End If
                        Next
                    End If
                Case "TABVSVIEW_RIGHT"
                    ' If the left side is showing the same view, it is switched to another page
                    ' before that chart is placed on the right tab, so one chart is not requested
                    ' on both sides.
                    If LeftTab.SelectedTab Is TabPageVSP Then
                        LeftTab.SelectedTab = TabPageTopView
                    End If
                    AddVSPChart(tabVSView_Right)


                Case "TABTOPVIEW_RIGHT"
                    If LeftTab.SelectedTab Is TabPageTopView Then
                        LeftTab.SelectedTab = TabPageVSP
                    End If
                    AddTopViewChart(tabTopView_Right)

                Case "TAB3D_RIGHT"
                    If LeftTab.SelectedTab Is TabPage3D Then
                        LeftTab.SelectedTab = TabPageVSP
                    End If
                    Add3DScreen(tab3D_Right)

                Case "TABPROXIMITY"
                    RelocatePnlProximity(True)
                    picProximity.Invalidate()
                    RenderTV(0, False)

                Case "TABNAVMANAGER"
                    Add3DScreenToSplitContainer(cntrlNAVManager.PictureBox1)

                Case "TABMESSAGES"
                    LoadMessages(cmbMessageSince.Text)
            End Select
            ' The splitter is only resized when the left side is not on the tree view, and the
            ' survey tab uses its own stored distance.
            If LeftTab.SelectedTab IsNot tabTreeView Then
                If RightTab.SelectedTab Is tabSurvey Then
                    SixthContainer.SplitterDistance = SixthContainerTabSurvey
                Else
                    SixthContainer.SplitterDistance = SixthContainerDis
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)

        Finally
        End Try
    End Sub

End Class
