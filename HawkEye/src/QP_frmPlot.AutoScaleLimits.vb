' Handles the plot form's option checkboxes, the editors opened by right-clicking them, the
' factory reset, the print and label dialogs, and auto-scaling of the vertical-section and plan
' plots. Auto-scaling works in three steps. GetLimitForVert or GetLimitForTop resets a bounding
' box and widens it through GetPlotLimit over every plotted survey. The click handler then steps
' through GetClosestScale_Modified until the projected span fills 90% of the picture box, takes
' the larger of the two axis scales, and shifts the plot so its top-left corner sits 5% in.
' StartForm is shared state: it is raised while controls are set in code, and chkCasing_MouseDown
' returns at once while it is set.
Imports System.IO.FileStream
Imports System.IO.File
Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing
Imports System.IO.Path
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime
Imports QuickCurveRoutines
Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ctrl+Z acts only when UndoStack has at least one entry and no undo is already running.
    ''' UndoingFlag stays True while the controls and both plots are rebuilt, so a repeated keypress
    ''' during that time does nothing.
    ''' </summary>
    Private Sub frmPlot_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Z And e.Control Then
            If UndoStack.Count >= 1 And UndoingFlag = False Then
                UndoingFlag = True
                UpdateControls()
                UpdateVertPlot()
                UpdateXYPlot()
                UndoingFlag = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Answering Cancel to the confirmation leaves everything untouched. Otherwise a fresh
    ''' GraphSettings replaces MyGraphs before the checkboxes, master state and lists are reset, so
    ''' later steps see default settings.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim AnswerButton As Integer
        AnswerButton = MsgBox("This will reset all colors and settings to 'factory' defaults, do you want to continue?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.OkCancel + MsgBoxStyle.Question)
        If AnswerButton = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        MyGraphs = New GraphSettings
        OnOffCheckboxes(False)
        MasterReset()
        PassArraystoList()
        ' After these four steps MyGraphs.TrackItems holds exactly one element, and TrackItems
        ' refers to that same element.
        MyGraphs.TrackItems = New ArrayList()
        BuildDefaultTracks()
        MyGraphs.TrackItems.Add(TrackItems)
        TrackItems = MyGraphs.TrackItems(0)

    End Sub

    ''' <summary>
    ''' Sets the ten listed option boxes to one value. chkWhiteout, chkLogTrack and chkLithologyList
    ''' are not touched.
    ''' </summary>
    Sub OnOffCheckboxes(ByVal blnValue As Boolean)
        chkGeoDetics.Checked = blnValue
        chkMagnetics.Checked = blnValue
        chkLeaselines.Checked = blnValue
        chkHardlines.Checked = blnValue
        chkCasing.Checked = blnValue
        chkLithology.Checked = blnValue
        chkTargetList.Checked = blnValue
        chkCasingList.Checked = blnValue
        ChkCRpts.Checked = blnValue
        chkProjection.Checked = blnValue
    End Sub

    ''' <summary>
    ''' On OK, the casings are rebuilt in the 3D view for the chosen well, and the caller gets True
    ''' through blnOK. The job-casing copy after that has its own Try, so a failure there is logged
    ''' but blnOK stays True. On Cancel the form is only disposed and blnOK keeps the caller's
    ''' value, False by default.
    ''' </summary>
    Sub ShowCasingForm(Optional ByRef blnOK As Boolean = False)
        Try
            Dim frm As New Casing
            If frm.ShowDialog = DialogResult.OK Then
                Dim lngJobno As Integer
                ' WellID is read before Dispose, so the value is taken while the dialog object is
                ' still live.
                lngJobno = frm.WellID
                frm.Dispose()
                blnCasingOn = True
                Form3D.CreateXCasings(CurProject.Project_ID, lngJobno, False)
                blnOK = True
                Try
                    ' The copy runs only when a work curve is selected and its Jobno is not blank.
                    ' CurXSurveys is keyed by the curve index converted to a string.
                    If indexWorkCurve <> -1 Then
                        If CurXSurveys.Item(CStr(indexWorkCurve)).Jobno.Trim <> "" Then
                            Dim strJobno As String
                            strJobno = CurXSurveys.Item(CStr(indexWorkCurve)).Jobno
                            LT_Viewer.frm3D.CopyDataFromTblWellpathCasingToTblJobcasing(CStr(indexWorkCurve), strJobno)
                        End If
                    End If
                Catch ex As Exception
                    LogException(ex)
                    If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "UpdateWS3")
                End Try

            Else
                frm.Dispose()
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace)
        End Try
    End Sub
    Private Sub chkCasing_CursorChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub


    ''' <summary>
    ''' A right-click on an option box opens the editor for that option; other buttons are ignored.
    ''' The Select matches on the upper-cased control name, so case does not matter. ChkCRpts,
    ''' chkHardlines and ChkLeaselines match but run nothing.
    ''' </summary>
    Private Sub chkCasing_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


        If StartForm Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Right Then


            Select Case sender.name.ToString.ToUpper

                Case "chkCasingList".ToUpper, "chkCasing".ToUpper

                    ' GetCurrentCurve returns -1 when no curve is current, and then no dialog
                    ' opens.
                    CurContextCurve = LT_Viewer.frm3D.GetCurrentCurve()
                    If CurContextCurve = -1 Then
                        Exit Sub
                    End If
                    ShowCasingForm()

                Case "ChkCRpts".ToUpper

                Case "chkLithology".ToUpper
                    LT_Viewer.frm3D.ShowLithologyForm("CUR")
                    ' The section's tops and the list show the formations as edited.
                    PlotOption_CheckedChanged(chkLithology, e) : If chkLithologyList.Checked Then chkLithologyList_CheckedChanged(chkLithologyList, e)

                Case "chkLogTrack".ToUpper
                    ' The Field build shows the MD tracking dialog and other builds show the track
                    ' dialog; each is disposed once closed.
                    If ThisHawkeye = TypeHawkeye.Field Then
                        QP_MDTracking.ShowDialog()
                        QP_MDTracking.Dispose()
                    Else
                        QP_TrackDialog.ShowDialog(Me)
                        QP_TrackDialog.Dispose()
                    End If

                Case "chkWhiteout".ToUpper
                    QP_ColorChooser1.ShowDialog()
                    QP_ColorChooser1.Dispose()


                Case "chkGeodetics".ToUpper
                    LT_Viewer.frm3D.SearchSlotNode(CurProject.LastStructure, CurProject.CurSlotReference)
                    LT_Viewer.frm3D.ProcessEditSlotData()
                    With chkGeoDetics
                        ' Flipping Checked and then restoring it raises CheckedChanged twice but
                        ' leaves the box as it was, so the attached handlers run again with the
                        ' edited slot data.
                        Dim wasChecked As Boolean = .Checked
                        .Checked = Not wasChecked
                        .Checked = wasChecked
                    End With

                Case "chkMagnetics".ToUpper

                    Dim index As Integer = LT_Viewer.frm3D.GetCurrentCurve()
                    ' The magnetics form opens only for a current curve, but the checkbox flip
                    ' below runs either way.
                    If index <> -1 Then
                        LT_Viewer.frm3D.ShowMagneticFormForCurve(index)
                    End If
                    With chkMagnetics
                        Dim wasChecked As Boolean = .Checked
                        .Checked = Not wasChecked
                        .Checked = wasChecked
                    End With

                Case "chkHardlines".ToUpper
                Case "ChkLeaselines".ToUpper

                Case "chkTargetList".ToUpper
                    LT_Viewer.frm3D.ShowTargetsList(CurProject.CurSlotReference, "", 0, False)

                ' Opens the casing form like the casing boxes. If PBList(1) exists and is visible,
                ' its table data is then reloaded and repainted so it shows the edited casings.
                Case "chklocation".ToUpper
                    CurContextCurve = LT_Viewer.frm3D.GetCurrentCurve()
                    If CurContextCurve = -1 Then
                        Exit Sub
                    End If
                    ShowCasingForm()

                    If Not PBList(1) Is Nothing Then
                        If PBList(1).Visible Then
                            PBList(1).GetTblData()
                            PBList(1).Invalidate()
                        End If

                    End If

                Case "chkProjection".ToUpper
                    MsgBox("Manage your projection from the 3D space")

            End Select
        End If
    End Sub


    Private Sub Button8_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Opening the curve list may change which curves are plotted, so both plots are redrawn
        ' afterwards.
        LT_Viewer.frm3D.ShowCurveList()
        RefreshPlot()

    End Sub

    ''' <summary>
    ''' Redraws the plan (XY) plot first, then the vertical section.
    ''' </summary>
    Private Sub RefreshPlot()

        UpdateXYPlot()
        UpdateVertPlot()

    End Sub

    Private Sub Panel4_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Each double-click flips gl and applies it to every option box, whiteout included.
        ' chkLogTrack follows only while it is visible.
        gl = Toggle(gl)

        chkGeoDetics.Checked = gl
        chkHardlines.Checked = gl
        chkLeaselines.Checked = gl
        chkLeaselines.Checked = gl
        chkLithology.Checked = gl
        chkCasingList.Checked = gl
        chkMagnetics.Checked = gl
        chkProjection.Checked = gl
        chkProjection.Checked = gl
        chkTargetList.Checked = gl
        chkWhiteout.Checked = gl
        chkCasing.Checked = gl
        ChkCRpts.Checked = gl
        If chkLogTrack.Visible Then
            chkLogTrack.Checked = gl
        End If
        RefreshPlot()

    End Sub

    Private Sub Button10_Click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim frm = New frmPrinter
        ' Places the printer dialog just left of Panel1, 10 px clear, and 20 px below the top of
        ' Panel3. For example, a form at X=100 that is 1200 wide, with Panel1 300 wide and a
        ' dialog 400 wide, puts the dialog at X=590.
        frm.Location = New Point(Me.Location.X + Me.Width - Panel1.Width - (frm.Width) - 10, Me.Location.Y + Panel3.Top + 20)
        frm.ShowDialog()
        frm.Dispose()

    End Sub


    Private Sub btnPlotLabels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frm As frmGraphicProperties

        frm = New frmGraphicProperties
        Try
            ' strCallingForm must be set before ShowDialog. The plot is redrawn after the dialog
            ' closes, and disposal sits in Finally so it happens even if the redraw throws.
            frm.strCallingForm = "QuickPlot"
            frm.ShowDialog()
            RefreshPlot()
        Catch ex As Exception
            LogException(ex)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' PrepareXSurveyEvery runs before any label array is cleared. ReDim without Preserve throws
    ''' away the old label entries. ALL clears both plots. VERTICAL and HORIZONTAL clear every array
    ''' of their own plot. CURVEVERT, TARGETSVERT, CASING, CURVESxy, SLOTLABELS and TARGETSXY each
    ''' clear only one array.
    ''' </summary>
    Sub ResetSELECTLABELS(ByVal SCOPE As LABELSCOPE)

        PrepareXSurveyEvery()

        ' Allocates 1001 elements (0 to 1000). CurvesVert and TargetsVert get MaxNoCurves+1 and
        ' MaxNoTargets+1 elements.
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.VERTICAL Then VerticalComments = New ClsLabels(1000) {}
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.VERTICAL Or SCOPE = LABELSCOPE.CURVEVERT Then ReDim CurvesVert(MaxNoCurves)
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.VERTICAL Or SCOPE = LABELSCOPE.TARGETSVERT Then ReDim TargetsVert(MaxNoTargets)
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.VERTICAL Or SCOPE = LABELSCOPE.CASING Then ReDim CasingComments(100)

        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.HORIZONTAL Then ReDim Horizontalcomments(1000)
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.HORIZONTAL Or SCOPE = LABELSCOPE.CURVESxy Then ReDim CurvesXY(MaxNoCurves)
        ' SlotsXY is sized from MaxNoCurves, not from a slot count.
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.HORIZONTAL Or SCOPE = LABELSCOPE.SLOTLABELS Then ReDim SlotsXY(MaxNoCurves)
        If SCOPE = LABELSCOPE.ALL Or SCOPE = LABELSCOPE.HORIZONTAL Or SCOPE = LABELSCOPE.TARGETSXY Then ReDim TargetsXY(MaxNoTargets)
    End Sub
    ''' <summary>
    ''' The Yes/No answer only decides whether the vertical labels are reset at the end. Scale,
    ''' MaxTVD, offset and VSP are recomputed either way, with VZoomer set back to 1.
    ''' </summary>
    Private Sub btnVertAuto_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dLeft As Double
        Dim dbtn As Double
        Dim d As Double
        Dim dPIXELEVERYFOOT As Double

        Dim ans As Int32
        ans = MsgBox("Reset ALL the vertical Labels to default positions?", MsgBoxStyle.Question + MsgBoxStyle.YesNo)
        StartForm = True
        VZoomer = 1
        GetLimitForVert()
        'delta Y and  X field areas that the plot should include
        dLeft = Math.Abs(MaxXVert - MinXVert) * 12 / (VertsecPic.Width / 96) / 10
        dbtn = Math.Abs(MaxYVert - MinYVert) * 12 / (VertsecPic.Height / 96) / 10
        'MaxTVD
        d = Math.Abs(GetMAXTVD())

        Dim pdw As Double = Math.Abs(MaxXVert - MinXVert)
        ' A span below 10, including zero when only one point is plotted, is raised to 10 so the
        ' projection still has a width to measure.
        If pdw >= 0 AndAlso pdw < 10 Then pdw = 10
        If pdw < 0 AndAlso pdw > -10 Then pdw = -10
        Dim pff As PointF = New PointF(CSng(pdw), 0.0)
        Dim pp As Point
        dPIXELEVERYFOOT = 0.0001
        ' Each pass snaps dLeft to a scale and converts it to pixels per unit. Without inch
        ' scaling this is 600÷(2×scale)×VZoomer×Screen_Printer_Ratio, so scale 100 with both
        ' factors 1 gives 3. The span is projected, and the loop stops once its x passes 90% of
        ' the width.
        Do

            dLeft = GetClosestScale_Modified(CSng(dLeft))
            If MyGraphs.ScaleinInches = False Then 'do the zooming out check
                dPIXELEVERYFOOT = 600 / (2 * dLeft) * VZoomer * Screen_Printer_Ratio
            Else
                dPIXELEVERYFOOT = 100 / ((dLeft / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))))
            End If

            pp = LogicaltoGraphical(pff, CSng(dPIXELEVERYFOOT), 0, 0, 0, 0)
            ' At scale 1 the loop ends whatever the fit. If the span still does not reach 90% of
            ' the width, 0.5 is used instead.
            If dLeft = 1 Then
                If pp.X <= VertsecPic.Width * 0.9 Then
                    dLeft = 0.5
                End If
                Exit Do
            End If
        Loop Until (pp.X > VertsecPic.Width * 0.9)

        dLeft = GetClosestScale_Modified(CSng(-dLeft))
        '
        Dim pdh As Double = Math.Abs(MaxYVert - MinYVert)
        If pdh >= 0 AndAlso pdh < 10 Then pdh = 10
        If pdh < 0 AndAlso pdh > -10 Then pdh = -10
        pff = New PointF(0, CSng(pdh))

        dPIXELEVERYFOOT = 0.0001
        Do

            dbtn = GetClosestScale_Modified(CSng(dbtn))
            If MyGraphs.ScaleinInches = False Then 'do the zooming out check
                dPIXELEVERYFOOT = 600 / (2 * dbtn) * VZoomer * Screen_Printer_Ratio
            Else
                dPIXELEVERYFOOT = 100 / ((dbtn / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))))
            End If

            pp = LogicaltoGraphical(pff, CSng(dPIXELEVERYFOOT), 0, 0, 0, 0)
            If dbtn = 1 Then
                If pp.Y <= VertsecPic.Height * 0.9 Then
                    dbtn = 0.5
                End If
                Exit Do
            End If
        Loop Until (pp.Y > VertsecPic.Height * 0.9)

        dbtn = GetClosestScale_Modified(CSng(-dbtn))
        ' Both axes share one scale, and the larger of the two wins so both extents fit. For
        ' example, 500 across and 1000 down gives 1000.
        MyGraphs.VScale = CSng(IIf(dLeft > dbtn, dLeft, dbtn))
        ' Rounds the deepest TVD up to the next whole step of VScale. With d=4230 and VScale=500,
        ' Int(8.46)+1=9 gives 4500; an exact 4000 also becomes 4500.
        MyGraphs.MaxTVD = CSng((Int(d / MyGraphs.VScale) + 1) * MyGraphs.VScale)
        MaxTVD.Text = MyGraphs.MaxTVD.ToString

        Dim xTarget As Single
        Dim yTarget As Single

        ' Projects the top-left corner, MinXVert and the surface Max TVD above the axis (the value the axis reads),
        ' to find how far the plot must shift.
        pff = New PointF(CSng(MinXVert), CSng(MyGraphs.MaxTVD))
        If MyGraphs.ScaleinInches = False Then 'do the zooming out check
            dPIXELEVERYFOOT = 600 / (2 * MyGraphs.VScale) * VZoomer * Screen_Printer_Ratio
        Else
            dPIXELEVERYFOOT = 100 / ((MyGraphs.VScale / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))))
        End If

        pp = LogicaltoGraphical(pff, CSng(dPIXELEVERYFOOT), 0, 0, 0, 0)
        ' The shift moves the projected corner to 5% of the width. A corner at pp.X=300 on a 1000
        ' px box gives -300+50 = -250; a corner at -200 gives 200+50 = 250.
        If pp.X > 0 Then
            xTarget = CSng(-pp.X + (VertsecPic.Width * 0.05))
        Else
            xTarget = CSng(Math.Abs(pp.X) + (VertsecPic.Width * 0.05))
        End If
        ' Both branches add 5% of the height to pp.Y, so the sign of pp.Y makes no difference
        ' here.
        If pp.Y >= 0 Then
            yTarget = CSng(pp.Y + VertsecPic.Height * 0.05)
        Else
            yTarget = CSng(pp.Y + VertsecPic.Height * 0.05)
        End If
        ' The offset is kept as a fraction of the picture size, so -250 on a 1000 px box is stored
        ' as -0.25.
        MyGraphs.VertOffPt = New PointF(xTarget / VertsecPic.Width, yTarget / VertsecPic.Height)

        MyGraphs.VSP = CSng(CurProject.VSPAngle)

        TXTVSP.Text = Format(CSng(CurProject.VSPAngle), "0.00")
        ' The labels are cleared before ResetVerticalPlot, so the redraw places them at their
        ' default positions.
        If ans = vbYes Then ResetSELECTLABELS(LABELSCOPE.VERTICAL)
        ResetVerticalPlot()
        ' StartForm is held True while the scale label and spinner are set, then cleared so user
        ' edits take effect again.
        StartForm = True
        lblVscale.Text = MyGraphs.VScale.ToString
        numericupdown1.Value = SetscaleIndex(numericupdown1, MyGraphs.VScale)
        StartForm = False

    End Sub

    ''' <summary>
    ''' Scans every point of each survey with plotflag set; CurXSurveys is indexed from 1. If
    ''' nothing is plotted the result stays -10000000, which the vertical auto-scale passes through
    ''' Math.Abs.
    ''' </summary>
    Function GetMAXTVD() As Double
        Dim dMax As Double = -10000000

        Dim i As Integer
        For i = 1 To CurXSurveys.Count
            If CurXSurveys(i).plotflag Then
                For k As Integer = 0 To CurXSurveys(i).XSurvey.Count - 1
                    If CurXSurveys(i).XSurvey.Item(k).TVD > dMax Then dMax = CurXSurveys(i).XSurvey.Item(k).TVD
                Next
            End If
        Next
        Return dMax
    End Function


    ''' <summary>
    ''' Uses the same steps as the vertical auto-scale on the plan plot, with Zoomer in place of
    ''' VZoomer and no label prompt. Horizontal and vertical coordinates come from GetLimitForTop.
    ''' </summary>
    Private Sub btnHorzAuto_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim dLeft As Double
        Dim dbtn As Double
        Dim pp As Point
        Dim dPIXELEVERYFOOT As Double

        Zoomer = 1
        GetLimitForTop()


        ' First guess for each axis, worked as in the vertical auto-scale but over the XY picture
        ' box.
        dLeft = Math.Abs(MaxXTop - MinXTop) * 12 / (XYPLOTPic.Width / 96) / 10
        dbtn = Math.Abs(MaxYTop - MinYTop) * 12 / (XYPLOTPic.Height / 96) / 10

        Dim pp_W As Double = Math.Abs(MaxXTop - MinXTop)

        If pp_W >= 0 AndAlso pp_W < 10 Then pp_W = 10
        If pp_W < 0 AndAlso pp_W > -10 Then pp_W = -10
        Dim pff As PointF = New PointF(CSng(pp_W), 0.0)
        'get the scale
        dPIXELEVERYFOOT = 0.0001
        ' Snaps dLeft and projects the span on each pass until its x passes 90% of the XY box. At
        ' scale 1 the loop stops, falling to 0.5 if the span still does not fit.
        Do
            dLeft = GetClosestScale_Modified(CSng(dLeft))
            If MyGraphs.ScaleinInches = False Then 'do the zooming out check
                dPIXELEVERYFOOT = 600 / (2 * dLeft) * Zoomer * Screen_Printer_Ratio
            Else
                dPIXELEVERYFOOT = 100 / ((dLeft / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))))
            End If

            pp = LogicaltoGraphical(pff, CSng(dPIXELEVERYFOOT), 0, 0, 0, 0)
            If dLeft = 1 Then
                If pp.X <= XYPLOTPic.Width * 0.9 Then
                    dLeft = 0.5
                End If
                Exit Do
            End If
        Loop Until (pp.X > XYPLOTPic.Width * 0.9)

        dLeft = GetClosestScale_Modified(CSng(-dLeft))
        Dim pp_h As Double = Math.Abs(MaxYTop - MinYTop)
        If pp_h >= 0 AndAlso pp_h < 10 Then pp_h = 10
        If pp_h < 0 AndAlso pp_h > -10 Then pp_h = -10
        pff = New PointF(0, CSng(pp_h))

        dPIXELEVERYFOOT = 0.0001
        Do

            dbtn = GetClosestScale_Modified(CSng(dbtn))
            If MyGraphs.ScaleinInches = False Then 'do the zooming out check
                dPIXELEVERYFOOT = 600 / (2 * dbtn) * Zoomer * Screen_Printer_Ratio
            Else
                dPIXELEVERYFOOT = 100 / ((dbtn / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))))
            End If

            pp = LogicaltoGraphical(pff, CSng(dPIXELEVERYFOOT), 0, 0, 0, 0)
            If dbtn = 1 Then
                If pp.Y <= XYPLOTPic.Height * 0.9 Then
                    dbtn = 0.5
                End If
                Exit Do
            End If
        Loop Until (pp.Y > XYPLOTPic.Height * 0.9)

        dbtn = GetClosestScale_Modified(CSng(-dbtn))
        ' The larger of the two axis scales becomes HScale, so both plan extents fit on the shared
        ' scale.
        MyGraphs.HScale = CSng(IIf(dLeft > dbtn, dLeft, dbtn))
        Dim xTarget As Single
        Dim yTarget As Single

        ' The corner placed 5% in from the edges is (MinXTop, MaxYTop), the top-left of the plan
        ' bounding box.
        pff = New PointF(CSng(MinXTop), CSng(MaxYTop))
        If MyGraphs.ScaleinInches = False Then 'do the zooming out check
            dPIXELEVERYFOOT = 600 / (2 * MyGraphs.HScale) * Zoomer * Screen_Printer_Ratio
        Else
            dPIXELEVERYFOOT = 100 / ((MyGraphs.HScale / IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))))
        End If

        pp = LogicaltoGraphical(pff, CSng(dPIXELEVERYFOOT), 0, 0, 0, 0)
        If pp.X > 0 Then
            xTarget = CSng(-pp.X + (XYPLOTPic.Width * 0.05))
        Else
            xTarget = CSng(Math.Abs(pp.X) + (XYPLOTPic.Width * 0.05))
        End If
        If pp.Y >= 0 Then
            yTarget = CSng(pp.Y + XYPLOTPic.Height * 0.05)
        Else
            yTarget = CSng(pp.Y + XYPLOTPic.Height * 0.05)
        End If
        MyGraphs.XYOFFPT = New PointF(xTarget / XYPLOTPic.Width, yTarget / XYPLOTPic.Height)
        ' Both label array sets are reset before UpdateXYPlot, so the redraw uses the new offset
        ' and scale.
        hResetArrays(True)
        hResetArrays(False)
        UpdateXYPlot()

        StartForm = True
        lblHScale.Text = MyGraphs.HScale.ToString
        NumericUpDown2.Value = SetscaleIndex(NumericUpDown2, MyGraphs.HScale)
        StartForm = False

    End Sub
    ''' <summary>
    ''' The starting minimum is +1e8 and the starting maximum -1e8, so the first GetPlotLimit call
    ''' replaces all four values. If no point is added, each maximum stays below its minimum.
    ''' </summary>
    Sub ResetMinMaxTop()
        MinXTop = 100000000
        MinYTop = MinXTop
        MaxXTop = -MinXTop
        MaxYTop = -MinXTop
    End Sub
    Sub ResetMinMaxVert()
        MinXVert = 100000000
        MinYVert = MinXVert
        MaxXVert = -MinXVert
        MaxYVert = -MinXVert
    End Sub
    ''' <summary>
    ''' Widens the running box in place through ByRef. A point already inside it leaves all four
    ''' values unchanged.
    ''' </summary>
    Sub GetPlotLimit(ByVal XValue As Double, ByVal YValue As Double, ByRef minX As Double, ByRef minY As Double, ByRef maxX As Double, ByRef maxY As Double)
        minX = IIf(XValue < minX, XValue, minX)
        maxX = IIf(XValue > maxX, XValue, maxX)
        minY = IIf(YValue < minY, YValue, minY)
        maxY = IIf(YValue > maxY, YValue, maxY)
    End Sub


    ''' <summary>
    ''' Only surveys with plotflag set and at least one point contribute. Each one adds the two
    ''' corners (-MinZ, MinX) and (-MaxZ, MaxX), so Z is negated on the horizontal axis. On an
    ''' exception the box is logged and left as far as it had been widened.
    ''' </summary>
    Sub GetLimitForTop()
        Try
            Dim Value As Single = 0


            ResetMinMaxTop()

            Dim i As Integer


            For i = 1 To CurXSurveys.Count
                If CurXSurveys.Item(i).plotflag Then
                    Dim count As Integer = CurXSurveys.Item(i).XSurvey.Count
                    If count < 1 Then Continue For
                    With CurXSurveys.Item(i)

                        GetPlotLimit(-.MinZ, .MinX, MinXTop, MinYTop, MaxXTop, MaxYTop)
                        GetPlotLimit(-.MaxZ, .MaxX, MinXTop, MinYTop, MaxXTop, MaxYTop)

                    End With
                End If
            Next
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Each plotted survey with points adds (MinVS, MinY) and (MaxVS, MaxY), giving vertical
    ''' section on the horizontal axis and Y on the vertical.
    ''' </summary>
    Sub GetLimitForVert()
        Try

            Dim Value As Single = 0

            ResetMinMaxVert()
            Dim i As Integer


            For i = 1 To CurXSurveys.Count
                If CurXSurveys.Item(i).plotflag Then
                    Dim count As Integer = CurXSurveys.Item(i).XSurvey.Count
                    If count < 1 Then Continue For
                    With CurXSurveys.Item(i)

                        GetPlotLimit(.MinVS, .MinY, MinXVert, MinYVert, MaxXVert, MaxYVert)

                        GetPlotLimit(.MaxVS, .MaxY, MinXVert, MinYVert, MaxXVert, MaxYVert)

                    End With
                End If
            Next
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace)
        End Try

    End Sub

    Private Sub Button11_Click(ByVal sender As Object, ByVal e As EventArgs)


        ' MovePanel is shown modelessly and is not disposed here.
        Dim frm As New MovePanel
        frm.Show()

    End Sub

    ''' <summary>
    ''' Captures the panel's location and the cursor's screen position at the same moment, so later
    ''' positions can be measured against this pair.
    ''' </summary>
    Private Sub SetPositions(curPanel As Control)
        panloc = curPanel.Location
        curLoc = Cursor.Position
    End Sub

End Class
