' Handles mouse movement over the plan-view plot picture and edits its labels. The move handler
' uses the shared view offset (XY_XOFF, XY_Yoff) and scale (MyGraphs.HScaler) to turn cursor
' pixels into logical EW/NS coordinates. Depending on Measuremode, MeasureFlag, MDOWN and the
' button held, it then records a zoom corner, shows a closure-and-azimuth popup, pans the view, or
' drags the label chosen by AName and myindex, redrawing through UpdateXYPlot. showLabelDialog
' fills a label editor from one array entry, lists its sibling labels through GetArrayList, and
' clears MDOWN after the modal editor closes so no drag carries on.
Imports System.Math
Imports System.Drawing.Drawing2D

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

#Region "Variable declarations"
#End Region


    ''' <summary>
    ''' Runs on every cursor move over the plot. The measuring popup, panning and label dragging all
    ''' depend on flags and start points (MeasureFlag, MDOWN, STX1/STY1, SOFFS, AName, myindex) that
    ''' must already be set before the move arrives.
    ''' </summary>
    Private Sub XYPLOTPic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' -999 in both offsets marks a view with no origin yet, so the first move puts the origin
        ' at the centre of the control. Width and Height are read late-bound from sender.
        If (XY_XOFF = -999) And (XY_Yoff = -999) Then
            XY_XOFF = sender.Width / 2
            XY_Yoff = sender.Height / 2
        End If

        ' The offset is kept as a fraction of the picture size; for example, an offset of 200 in a
        ' 400-pixel-wide picture stores 0.5.
        MyGraphs.XYOFFPT = New PointF(XY_XOFF / XYPLOTPic.Width, XY_Yoff / XYPLOTPic.Height)

        If Measuremode = LeftButtonMode.Zoommode Then
            ' Both the cursor Y and the offset Y are negated because screen Y grows downward while
            ' the logical NS axis grows upward. The pixel point is kept alongside for drawing the
            ' zoom box.
            EndPT = GraphtoLogical(e.X, -e.Y, XY_XOFF, -XY_Yoff, 0.0, 0.0, MyGraphs.HScaler)
            gEndPT.X = e.X
            gEndPT.Y = e.Y
        Else
            ' Measuring only updates while the left button is held; StartPT must already hold the
            ' logical start of the measurement.
            If (MeasureFlag) And (e.Button = Windows.Forms.MouseButtons.Left) Then
                EndPT = GraphtoLogical(e.X, -e.Y, XY_XOFF, -XY_Yoff, 0.0, 0.0, MyGraphs.HScaler)
                Dim Theta As Double
                ' The X difference goes first in Atan2, so the angle is measured from north
                ' towards east, and adding 180 turns the start-minus-end vector into a bearing
                ' from start to end. With start (0,0), a due-east end (10,0) gives atan2(-10,0) =
                ' -90, plus 180, which is 90. A due-north end (0,10) gives 180+180 = 360.
                Theta = Math.Atan2(StartPT.X - EndPT.X, StartPT.Y - EndPT.Y) * 180 / Math.PI + 180
                gEndPT.X = e.X
                gEndPT.Y = e.Y
                Dim strClosure As String
                Dim strAzm As String

                ' Closure is the straight-line logical distance, rounded to a whole number and
                ' followed by the unit text from FeetorMeters.
                strClosure = "Closure: " & Format(Math.Sqrt(Math.Pow(StartPT.X - EndPT.X, 2) + Math.Pow(StartPT.Y - EndPT.Y, 2)), "#") & " " & FeetorMeters()
                strAzm = " @ " & Format(Theta, "#.00") & Chr(176) & " Azm"
                With QP_frmLogData
                    .Label1.Enabled = False
                    .Width = 180
                    .Height = 50
                    Dim LX As Integer
                    Dim LY As Integer
                    ' The popup is resized to 180 by 50 first, so its own size can be used to
                    ' place it one popup-width right of the cursor and lifted by its height,
                    ' shifted by the header height. Adding Me.Top and Me.Left turns this into
                    ' screen position.
                    LY = (e.Y - QP_frmLogData.Height + HeaderPic.Height)
                    LX = (e.X + XYPLOTPic.Left + QP_frmLogData.Width)
                    .Top = LY + Me.Top
                    .Left = LX + Me.Left
                End With
                Dim strX As String
                ' The RTF body is appended to the colour-table prefix from RTFer.RTFCOLORSTRING.
                ' \cf4 and \cb140 index into that table, so the two lines depend on it holding
                ' those entries.
                strX = RTFer.RTFCOLORSTRING & " \b\cf4\cb140\fs18\ " & strClosure & " \line\ \b\cf4\cb140\fs18\ " & strAzm & " \line\par}"
                QP_frmLogData.Label1.Rtf = strX
            End If
        End If
        ' Right-button drag pans: the new offset is the cursor travel since the press (STX1, STY1)
        ' added to the offset saved at the press (SOFFS).
        If (MDOWN) And (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' For example, press at x=100 with saved offset 300, then move to x=130: the new
            ' offset is 130-100+300 = 330, so the plot shifts 30 pixels right.
            XY_XOFF = e.X - STX1 + SOFFS.X
            XY_Yoff = e.Y - STY1 + SOFFS.Y

            MyGraphs.XYOFFPT = New PointF(XY_XOFF / XYPLOTPic.Width, XY_Yoff / XYPLOTPic.Height)
            UpdateXYPlot()
        Else
            ' Not panning, so the cursor position is shown in logical EW/NS units, rounded to
            ' whole numbers.
            Dim MyPTT As PointF
            MyPTT = GraphtoLogical(e.X, -e.Y, XY_XOFF, -XY_Yoff, 0.0, 0.0, MyGraphs.HScaler)
            Label3.Text = "EW: " & Format(MyPTT.X, "0")
            Label4.Text = "NS: " & Format(MyPTT.Y, "0")
            ' With the button down but not panning, the label picked on mouse-down (AName,
            ' myindex) follows the cursor.
            If MDOWN Then ' it is a comment mover.
                Dim fac As Double
                ' The scale factor depends on the grid division setting and multiplies the
                ' pixel-to-logical result in the logical-anchor branches below.
                fac = IIf(MyGraphs.PlotDivision = GridType.TenTicsperDivision, LINESET(2), LINESET(1))
                Select Case AName.ToUpper
                    Case "HORIZONTALCOMMENTS"
                        ' A logical anchor stores the label at a logical position taken from the
                        ' cursor, and GraphicalPT ends up as the pixel offset from the anchor.
                        If Horizontalcomments(myindex).AnchorType = TypeAnchor.Logical Then
                            Horizontalcomments(myindex).GraphicalPT.X = e.X
                            Horizontalcomments(myindex).GraphicalPT.Y = e.Y


                            ' For example, offset 400, cursor x 450, HScaler 2 and fac 10 give
                            ' (50/2)*10 = 250.
                            Horizontalcomments(myindex).LogicalPt.X = ((-(XY_XOFF - e.X)) / MyGraphs.HScaler) * fac
                            Horizontalcomments(myindex).LogicalPt.Y = ((-(XY_Yoff - e.Y)) / MyGraphs.HScaler) * fac

                            Dim ppt As Point
                            ppt = LogicaltoGraphical(Horizontalcomments(myindex).LogicalPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            ' The old Region holds a GDI resource, so it is disposed before being
                            ' replaced on every move. The new hit area of Rwidth by Rheight starts
                            ' at the label's pixel position.
                            If Horizontalcomments(myindex).LabelRegion IsNot Nothing Then Horizontalcomments(myindex).LabelRegion.Dispose()
                            Horizontalcomments(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))

                            Dim pt As Point
                            pt = LogicaltoGraphical(Horizontalcomments(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            ' This overwrites the absolute cursor values set above, so GraphicalPT
                            ' is relative to the anchor's pixel position when the branch ends.
                            Horizontalcomments(myindex).GraphicalPT.X = e.X - pt.X
                            Horizontalcomments(myindex).GraphicalPT.Y = e.Y - pt.Y
                        ElseIf Horizontalcomments(myindex).AnchorType = TypeAnchor.Graphical Then
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(Horizontalcomments(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            Horizontalcomments(myindex).GraphicalPT.X = e.X - ppt.X
                            Horizontalcomments(myindex).GraphicalPT.Y = e.Y - ppt.Y
                            If Horizontalcomments(myindex).LabelRegion IsNot Nothing Then Horizontalcomments(myindex).LabelRegion.Dispose()
                            Horizontalcomments(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))

                            ' This overload takes a point (GraphicalPT plus the anchor's pixel
                            ' point) instead of separate coordinates, with the offsets passed
                            ' unnegated.
                            Horizontalcomments(myindex).LogicalPt = GraphtoLogical(AddPTS(Horizontalcomments(myindex).GraphicalPT, ppt), XY_XOFF, XY_Yoff, 0, 0, MyGraphs.HScaler)
                        End If

                    ' The same two anchor rules as the horizontal comments, applied to the SlotsXY
                    ' array.
                    Case "SLOTSXY"
                        If SlotsXY(myindex).AnchorType = TypeAnchor.Logical Then
                            SlotsXY(myindex).GraphicalPT.X = e.X
                            SlotsXY(myindex).GraphicalPT.Y = e.Y
                            SlotsXY(myindex).LogicalPt.X = ((-(XY_XOFF - e.X)) / MyGraphs.HScaler) * fac
                            SlotsXY(myindex).LogicalPt.Y = ((-(XY_Yoff - e.Y)) / MyGraphs.HScaler) * fac
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(SlotsXY(myindex).LogicalPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            If SlotsXY(myindex).LabelRegion IsNot Nothing Then SlotsXY(myindex).LabelRegion.Dispose()
                            SlotsXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))
                            Dim pt As Point
                            pt = LogicaltoGraphical(SlotsXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            SlotsXY(myindex).GraphicalPT.X = e.X - pt.X
                            SlotsXY(myindex).GraphicalPT.Y = e.Y - pt.Y
                        ElseIf SlotsXY(myindex).AnchorType = TypeAnchor.Graphical Then
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(SlotsXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            SlotsXY(myindex).GraphicalPT.X = e.X - ppt.X
                            SlotsXY(myindex).GraphicalPT.Y = e.Y - ppt.Y
                            If SlotsXY(myindex).LabelRegion IsNot Nothing Then SlotsXY(myindex).LabelRegion.Dispose()
                            SlotsXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))

                            SlotsXY(myindex).LogicalPt = GraphtoLogical(AddPTS(SlotsXY(myindex).GraphicalPT, ppt), XY_XOFF, XY_Yoff, 0, 0, MyGraphs.HScaler)
                        End If
                    ' The same two anchor rules, applied to CurvesXY.
                    Case "CURVESXY"
                        If CurvesXY(myindex).AnchorType = TypeAnchor.Logical Then
                            CurvesXY(myindex).GraphicalPT.X = e.X
                            CurvesXY(myindex).GraphicalPT.Y = e.Y
                            CurvesXY(myindex).LogicalPt.X = ((-(XY_XOFF - e.X)) / MyGraphs.HScaler) * fac
                            CurvesXY(myindex).LogicalPt.Y = ((-(XY_Yoff - e.Y)) / MyGraphs.HScaler) * fac
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(CurvesXY(myindex).LogicalPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            If CurvesXY(myindex).LabelRegion IsNot Nothing Then CurvesXY(myindex).LabelRegion.Dispose()
                            CurvesXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))
                            Dim pt As Point
                            pt = LogicaltoGraphical(CurvesXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            CurvesXY(myindex).GraphicalPT.X = e.X - pt.X
                            CurvesXY(myindex).GraphicalPT.Y = e.Y - pt.Y
                        ElseIf CurvesXY(myindex).AnchorType = TypeAnchor.Graphical Then
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(CurvesXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            CurvesXY(myindex).GraphicalPT.X = e.X - ppt.X
                            CurvesXY(myindex).GraphicalPT.Y = e.Y - ppt.Y
                            If CurvesXY(myindex).LabelRegion IsNot Nothing Then CurvesXY(myindex).LabelRegion.Dispose()
                            CurvesXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))
                            CurvesXY(myindex).LogicalPt = GraphtoLogical(AddPTS(CurvesXY(myindex).GraphicalPT, ppt), XY_XOFF, XY_Yoff, 0, 0, MyGraphs.HScaler)
                        End If

                    ' The same two anchor rules, applied to TargetsXY.
                    Case "TARGETSXY"
                        If TargetsXY(myindex).AnchorType = TypeAnchor.Logical Then
                            TargetsXY(myindex).GraphicalPT.X = e.X
                            TargetsXY(myindex).GraphicalPT.Y = e.Y
                            TargetsXY(myindex).LogicalPt.X = ((-(XY_XOFF - e.X)) / MyGraphs.HScaler) * fac
                            TargetsXY(myindex).LogicalPt.Y = ((-(XY_Yoff - e.Y)) / MyGraphs.HScaler) * fac
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(TargetsXY(myindex).LogicalPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            If TargetsXY(myindex).LabelRegion IsNot Nothing Then TargetsXY(myindex).LabelRegion.Dispose()
                            TargetsXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))
                            Dim pt As Point
                            pt = LogicaltoGraphical(TargetsXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            TargetsXY(myindex).GraphicalPT.X = e.X - pt.X
                            TargetsXY(myindex).GraphicalPT.Y = e.Y - pt.Y
                        ElseIf TargetsXY(myindex).AnchorType = TypeAnchor.Graphical Then
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(TargetsXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            TargetsXY(myindex).GraphicalPT.X = e.X - ppt.X
                            TargetsXY(myindex).GraphicalPT.Y = e.Y - ppt.Y
                            If TargetsXY(myindex).LabelRegion IsNot Nothing Then TargetsXY(myindex).LabelRegion.Dispose()
                            TargetsXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))

                            TargetsXY(myindex).LogicalPt = GraphtoLogical(AddPTS(TargetsXY(myindex).GraphicalPT, ppt), XY_XOFF, XY_Yoff, 0, 0, MyGraphs.HScaler)
                        End If
                    ' The same two anchor rules, applied to ProjectionsXY.
                    Case "PROJECTIONSXY"
                        If ProjectionsXY(myindex).AnchorType = TypeAnchor.Logical Then
                            ProjectionsXY(myindex).GraphicalPT.X = e.X
                            ProjectionsXY(myindex).GraphicalPT.Y = e.Y
                            ProjectionsXY(myindex).LogicalPt.X = ((-(XY_XOFF - e.X)) / MyGraphs.HScaler) * fac
                            ProjectionsXY(myindex).LogicalPt.Y = ((-(XY_Yoff - e.Y)) / MyGraphs.HScaler) * fac
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(ProjectionsXY(myindex).LogicalPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            If ProjectionsXY(myindex).LabelRegion IsNot Nothing Then ProjectionsXY(myindex).LabelRegion.Dispose()
                            ProjectionsXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))


                            Dim pt As Point
                            pt = LogicaltoGraphical(ProjectionsXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            ProjectionsXY(myindex).GraphicalPT.X = e.X - pt.X
                            ProjectionsXY(myindex).GraphicalPT.Y = e.Y - pt.Y
                        ElseIf ProjectionsXY(myindex).AnchorType = TypeAnchor.Graphical Then
                            Dim ppt As Point
                            ppt = LogicaltoGraphical(ProjectionsXY(myindex).AnchorPt, MyGraphs.HScaler, 0, 0, XY_XOFF, XY_Yoff)
                            ProjectionsXY(myindex).GraphicalPT.X = e.X - ppt.X
                            ProjectionsXY(myindex).GraphicalPT.Y = e.Y - ppt.Y
                            If ProjectionsXY(myindex).LabelRegion IsNot Nothing Then ProjectionsXY(myindex).LabelRegion.Dispose()
                            ProjectionsXY(myindex).LabelRegion = New Region(New Rectangle(ppt.X, ppt.Y, Rwidth, Rheight))

                            ProjectionsXY(myindex).LogicalPt = GraphtoLogical(AddPTS(ProjectionsXY(myindex).GraphicalPT, ppt), XY_XOFF, XY_Yoff, 0, 0, MyGraphs.HScaler)
                        End If
                    ' Any other array name moves nothing, but the plot is still redrawn below.
                    Case Else
                End Select

            End If

            ' Redraws on every non-panning move, including plain hovering, so labels and
            ' coordinates stay current.
            UpdateXYPlot()
        End If

    End Sub

    ''' <summary>
    ''' Opens the modal label editor for LabelArray(MyIndex). The editor receives the label object
    ''' itself through .Label, alongside copies of its settings in the controls.
    ''' </summary>
    Public Sub showLabelDialog(ByRef Sender As Object, ByRef MyIndex As Integer, ByRef LabelArray() As ClsLabels)
        Dim frmED As New QP_frmPlotLabels
        Dim thisindex As Integer
        Dim strArrayName As String
        Dim label As ClsLabels = Nothing
        Dim lname As String
        ' The upper-cased array name picks the filtering rule in GetArrayList.
        strArrayName = LabelArray(MyIndex).ArrayName.ToUpper
        With frmED
            .Label = LabelArray(MyIndex)
            .TextBox1.Text = LabelArray(MyIndex).Text
            .chkBoxed.Checked = LabelArray(MyIndex).ShowBox
            .chkFramed.Checked = LabelArray(MyIndex).Framed


            ' The anchor radio buttons start from the plot-wide default, while chkAnchorType below
            ' reflects this label's own anchor type.
            If MyGraphs.DefComAnchor = TypeAnchor.Graphical Then
                .RadGraphical.Checked = True
            Else
                .radLogical.Checked = True
            End If

            .chkLineto.Checked = LabelArray(MyIndex).LineConnect
            .chkVisible.Checked = LabelArray(MyIndex).Visible
            .chkAnchorType.Checked = IIf(LabelArray(MyIndex).AnchorType = TypeAnchor.Logical, True, False)
            .TextColor.BackColor = LabelArray(MyIndex).forecolor
            .Background.BackColor = LabelArray(MyIndex).Backcolor

            ' The sibling list holds label objects. Its order sets the combo box order, so combo
            ' position ucount maps to Labellist item ucount.
            .Labellist = GetArrayList(strArrayName, LabelArray(MyIndex).ParentID, LabelArray)

            Dim ucount As Integer

            For ucount = 0 To .Labellist.Count - 1
                label = CType(.Labellist.Item(ucount), ClsLabels)
                lname = label.Text
                .cmbLabelList.Items.Add(lname)
                ' The combo position of the edited label is found by matching ArrayIndex to
                ' MyIndex. If nothing matches, thisindex stays 0 and the first entry is selected.
                If label.ArrayIndex = MyIndex Then thisindex = ucount
            Next

            .cmbLabelList.SelectedIndex = thisindex

            ' The font-size spinner allows 4 to 22 in steps of 1 and starts at the plot's
            ' MaxFontsize.
            .NumericUpDown1.Maximum = 22
            .NumericUpDown1.Minimum = 4
            .NumericUpDown1.Increment = 1
            .NumericUpDown1.InterceptArrowKeys = True
            .NumericUpDown1.Value = MyGraphs.MaxFontsize


            ' ShowDialog blocks until the editor closes; any changes are made by the editor form.
            .ShowDialog()

        End With

        ' Clearing MDOWN stops the next mouse move from treating the earlier press as a label
        ' drag.
        MDOWN = False

    End Sub

    ''' <summary>
    ''' Builds the list of labels offered in the editor's combo box, in array order. Slot 0 of the
    ''' array is never included because the loops start at 1, and null slots are skipped.
    ''' </summary>
    Private Function GetArrayList(ByVal strArrayName As String, ByVal ParentID As Integer, ByVal labelarray() As ClsLabels) As ArrayList
        Dim MyArray As New ArrayList
        Select Case strArrayName
            ' Target labels are kept only when their ParentID, as a string key, exists in the 3D
            ' viewer's XTARGETS collection and that target is not marked deleted.
            Case "TARGETSXY", "TARGETSVERT"
                Dim tindex As Integer
                For ucount As Integer = 1 To labelarray.GetUpperBound(0)
                    If labelarray(ucount) IsNot Nothing Then
                        tindex = labelarray(ucount).ParentID
                        If LT_Viewer.frm3D.XTARGETS.IsContain(CStr(tindex)) Then
                            If LT_Viewer.frm3D.XTARGETS(CStr(tindex)).IsDeleted = False Then
                                MyArray.Add(labelarray(ucount))
                            End If
                        End If
                    End If
                Next

            ' Slot labels are all listed, with no parent filter.
            Case "SLOTSXY"
                For ucount As Integer = 1 To labelarray.GetUpperBound(0)
                    If labelarray(ucount) IsNot Nothing Then
                        MyArray.Add(labelarray(ucount))
                    End If
                Next

            ' Casing comments are limited to labels sharing the edited label's ParentID.
            Case "CASINGCOMMENTS"
                For ucount As Integer = 1 To labelarray.GetUpperBound(0)
                    If labelarray(ucount) IsNot Nothing Then
                        If labelarray(ucount).ParentID = ParentID Then
                            MyArray.Add(labelarray(ucount))
                        End If
                    End If
                Next

            ' Curve labels are all listed, with no parent filter.
            Case "CURVESXY", "CURVESVERT"
                For ucount As Integer = 1 To labelarray.GetUpperBound(0)
                    If labelarray(ucount) IsNot Nothing Then
                        MyArray.Add(labelarray(ucount))
                    End If
                Next

            ' Horizontal and vertical comments are limited to the same ParentID, like casing
            ' comments.
            Case "HORIZONTALCOMMENTS", "VERTICALCOMMENTS"
                For ucount As Integer = 1 To labelarray.GetUpperBound(0)
                    If labelarray(ucount) IsNot Nothing Then
                        If labelarray(ucount).ParentID = ParentID Then
                            MyArray.Add(labelarray(ucount))
                        End If
                    End If
                Next
            ' Projection labels are all listed, with no parent filter.
            Case "PROJECTIONSXY", "PROJECTIONSVERT"
                For ucount As Integer = 1 To labelarray.GetUpperBound(0)
                    If labelarray(ucount) IsNot Nothing Then
                        MyArray.Add(labelarray(ucount))
                    End If
                Next
            ' An unknown array name leaves the list empty.
            Case Else

        End Select

        ' The list holds references to the array's own label objects.
        Return MyArray
    End Function

End Class
