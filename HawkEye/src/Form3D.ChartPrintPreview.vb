' Rebuilds and refreshes parts of the 3D view and its charts. It stitches the ellipse band between
' two neighbouring rings of 32 points and decides how far the rings are rotated against each
' other. It prints the chart through a TeeChart print preview that has extra controls added,
' redraws targets on the charts, and repositions hard-line target meshes. GetShortest gives
' MoveVertexForHLAEllipMesh the index offset between rings, using CalculateAngle to decide whether
' any offset is needed. Backup_GeneratePlots builds the preview and wires the button and spinner
' handlers, which reach their controls by walking up from the sender and then down by control
' name. The radio handlers store shared flags that ProcessMovableTVD reads, and they do nothing
' while blnForm3DLoading is set.
Option Strict Off
Option Explicit On

Imports TrueVision3D
Imports TrueVision3D.TVMaths
Imports TrueVision3D.TVTypes
Imports TrueVision3D.TVConstantsA
Imports TrueVision3D.D3DX8
Imports TrueVision3D.TVTypes._D3DX_SPRITE_FLAG
Imports TrueVision3D.TV3DNativeLoader
Imports Steema.TeeChart
Imports Steema.TeeChart.Styles

Imports System.IO
Imports System.Drawing.Imaging

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


#End Region

    ''' <summary>
    ''' Lays out the strip mesh between ring countStation and ring countStation+1 of ELVLR_HLA. Even
    ''' vertices take ring points in order, and odd vertices take the partner point on the next ring
    ''' shifted by the GetShortest offset, so the strip alternates between the two rings.
    ''' </summary>
    Public Sub MoveVertexForHLAEllipMesh(ByVal countStation As Integer, ByVal countCurve As Integer, ByVal blnShow As Boolean)
        Try

            Dim vCount As Integer = HLAEllipMesh(countStation, countCurve).GetVertexCount()
            Dim i As Integer = 0
            Dim j As Integer
            ' GetShortest returns a value from -31 to 31, so i + shortestWay stays within -31..62
            ' and one add or subtract of 32 below is enough to wrap it. Example: i = 30 and
            ' shortestWay = 5 give 35, which wraps to 3.
            Dim shortestWay As Integer = GetShortest(countStation, countStation + 1)
            Dim k As Integer
            For k = 0 To vCount - 2 Step 2

                If HLAEllipMesh(countStation, countCurve) IsNot Nothing Then
                    With HLAEllipMesh(countStation, countCurve)
                        .MoveVertex(k, ELVLR_HLA(i, countStation).x, ELVLR_HLA(i, countStation).y, ELVLR_HLA(i, countStation).z, False)

                        j = i + shortestWay

                        If j < 0 Then j += 32
                        If j >= 32 Then j -= 32

                        .MoveVertex(k + 1, ELVLR_HLA(j, countStation + 1).x, ELVLR_HLA(j, countStation + 1).y, ELVLR_HLA(j, countStation + 1).z, False)
                    End With

                    ' i counts vertex pairs, so pair k/2 uses ring point k/2.
                    i += 1
                End If

            Next

            ' Vertices 62 and 63 are set to ring point 0 and its partner, so the strip ends where
            ' it began and the band closes around the ring.
            With HLAEllipMesh(countStation, countCurve)

                i = 0

                .MoveVertex(62, ELVLR_HLA(i, countStation).x, ELVLR_HLA(i, countStation).y, ELVLR_HLA(i, countStation).z, False)
                j = i + shortestWay

                If j < 0 Then j += 32
                If j >= 32 Then j -= 32

                .MoveVertex(63, ELVLR_HLA(j, countStation + 1).x, ELVLR_HLA(j, countStation + 1).y, ELVLR_HLA(j, countStation + 1).z, False)

            End With

            ' The mesh is shown only when the caller asks for it and the survey of this curve has
            ' plotflag set.
            HLAEllipMesh(countStation, countCurve).Enable(blnShow And CurXSurveys(countCurve).plotflag)

        Catch ex As Exception
            ' A failure such as an index outside ELVLR_HLA or a missing mesh is logged, and
            ' vertices not yet moved keep their old positions.
            LogException(ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Returns the angle between direction (x1,y1,z1)-(x2,y2,z2) and direction
    ''' (x3,y3,z3)-(x4,y4,z4). Both directions are normalised, the arc cosine of their dot product
    ''' gives radians from 0 to pi, and the result is divided by DTR.
    ''' </summary>
    Public Function CalculateAngle(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, ByVal x4 As Double, ByVal y4 As Double, ByVal z4 As Double) As Double
        Dim v1 As DxVBLibA.D3DVECTOR
        Dim v2 As DxVBLibA.D3DVECTOR
        Dim tempV1 As DxVBLibA.D3DVECTOR
        Dim tempV2 As DxVBLibA.D3DVECTOR
        Dim vAngle As Double = 0
        Try


            v1.x = x1 - x2
            v1.y = y1 - y2
            v1.z = z1 - z2
            v2.x = x3 - x4
            v2.y = y3 - y4
            v2.z = z3 - z4
            ' Normalising makes the dot product the cosine of the angle, so segment lengths do not
            ' change the result.
            TV8math.TVVec3Normalize(tempV1, v1)
            TV8math.TVVec3Normalize(tempV2, v2)

            'VecAngle=dotProduct(tempV1 & tempV2)

            vAngle = System.Math.Acos(TV8math.VDotProduct(tempV2, tempV1)) / DTR

            CalculateAngle = vAngle

        Catch ex As Exception
            LogException(ex, "", "")
            ' A failure returns 0, the same value as parallel directions, so callers cannot tell
            ' the two apart.
            CalculateAngle = 0

        End Try

    End Function
    ''' <summary>
    ''' Picks the offset that MoveVertexForHLAEllipMesh adds to ring I's point indexes to find the
    ''' matching point on ring J. J is expected to be I + 1, because the angle test reads ring I + 1
    ''' directly while the search reads ring J.
    ''' </summary>
    Public Function GetShortest(ByVal I As Integer, ByVal J As Integer) As Integer

        Dim shortestLength As Double = 10000000000
        Dim shortestLength2 As Double = 10000000000
        Dim tempLength As Double

        Dim tempX, tempY, tempZ As Double
        Dim tempX2, tempY2, tempZ2 As Double
        Dim tempx3, tempy3, tempz3 As Double
        Dim tempX4, tempY4, tempZ4 As Double

        Dim firstAngle, secondAngle As Double

        tempX = ELVLR_HLA(0, I).x
        tempY = ELVLR_HLA(0, I).y
        tempZ = ELVLR_HLA(0, I).z

        tempX2 = ELVLR_HLA(15, I).x
        tempY2 = ELVLR_HLA(15, I).y
        tempZ2 = ELVLR_HLA(15, I).z

        tempx3 = ELVLR_HLA(0, I + 1).x
        tempy3 = ELVLR_HLA(0, I + 1).y
        tempz3 = ELVLR_HLA(0, I + 1).z

        tempX4 = ELVLR_HLA(15, I + 1).x
        tempY4 = ELVLR_HLA(15, I + 1).y
        tempZ4 = ELVLR_HLA(15, I + 1).z

        firstAngle = CalculateAngle(tempX, tempY, tempZ, tempx3, tempy3, tempz3, tempX2, tempY2, tempZ2, tempX4, tempY4, tempZ4)
        secondAngle = CalculateAngle(tempX, tempY, tempZ, tempx3, tempy3, tempz3, tempX, tempY, tempZ, tempX4, tempY4, tempZ4)

        ' When the point-0 and point-15 chords are closer to parallel than the cross line, the
        ' rings count as aligned and the offset is 0.
        If firstAngle < secondAngle Then

            GetShortest = 0

        Else
            Dim pointIndex As Integer   'its variant 2 to get the shortest line between points
            Dim shortestPoint As Integer
            Dim shortestPoint2 As Integer

            ' Finds the point of ring J nearest to point 0 of ring I. The strict less-than keeps
            ' the lowest index on ties, and the large starting length lets the first real distance
            ' win.
            For pointIndex = 0 To 31
                tempLength = Math.Sqrt(((ELVLR_HLA(0, I).x - ELVLR_HLA(pointIndex, J).x) ^ 2) + ((ELVLR_HLA(0, I).y - ELVLR_HLA(pointIndex, J).y) ^ 2) + ((ELVLR_HLA(0, I).z - ELVLR_HLA(pointIndex, J).z) ^ 2))
                If tempLength < shortestLength Then
                    shortestLength = tempLength
                    shortestPoint = pointIndex
                End If
            Next pointIndex
            shortestLength2 = 10000000000
            ' Repeats the search for point 1 of ring I; comparing the two results gives the
            ' direction in which the offset is applied.
            For pointIndex = 0 To 31

                tempLength = Math.Sqrt(((ELVLR_HLA(1, I).x - ELVLR_HLA(pointIndex, J).x) ^ 2) + ((ELVLR_HLA(1, I).y - ELVLR_HLA(pointIndex, J).y) ^ 2) + ((ELVLR_HLA(1, I).z - ELVLR_HLA(pointIndex, J).z) ^ 2))
                If tempLength < shortestLength2 Then
                    shortestLength2 = tempLength
                    shortestPoint2 = pointIndex
                End If

            Next pointIndex
            ' When the nearest point is not 0, point 1's match is not 1, and the two differ, the
            ' sign of their difference sets the offset's sign. Example: matches 5 and 6 give 5,
            ' while 5 and 4 give -5, which MoveVertexForHLAEllipMesh wraps so that point 0 pairs
            ' with point 27.
            If shortestPoint <> 0 AndAlso shortestPoint2 <> 1 AndAlso shortestPoint <> shortestPoint2 Then
                GetShortest = Math.Sign(shortestPoint2 - shortestPoint) * shortestPoint
            Else
                GetShortest = shortestPoint
            End If

        End If
    End Function

    ''' <summary>
    ''' Click handler for the Add button in the preview. It reprints the chart into a fixed
    ''' rectangle, reports and moves the preview's trackBar1, raises ScrollEvent with it, and then
    ''' nudges the print background checkbox.
    ''' </summary>
    Private Sub newButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        TChartVSP.Printer.BeginPrint()
        TChartVSP.Printer.Print(New Rectangle(300, 300, 600, 400))

        Dim f As Form
        Dim ctl As TrackBar
        Dim checkBox1 As CheckBox

        ' The button sits in preview control 2, so its grandparent is the preview form. The
        ' lookups by name depend on the panel2, tabControl1 and tab page layout of that form.
        f = DirectCast(sender, Button).Parent.Parent
        ctl = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls("trackBar1"), TrackBar)

        MessageBox.Show(CStr(ctl.Value) & ", " & CStr(ctl.Minimum) & ", " & CStr(ctl.Maximum) & ", ")
        ' TrackBar throws for values outside Minimum..Maximum, so both 200 and 150 must lie in its
        ' range; the value left is 150.
        ctl.Value = 200
        ctl.Value = 150

        RaiseEvent ScrollEvent(ctl, Nothing)

        '// update Print Background checkmark!
        checkBox1 = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage2").Controls("cbPrintBackground"), CheckBox)
        ' Flipping twice keeps the setting but raises CheckedChanged twice, so whatever listens to
        ' that event runs again.
        checkBox1.Checked = Not checkBox1.Checked

        checkBox1.Checked = Not checkBox1.Checked


    End Sub
    ''' <summary>
    ''' Raised by newButton_Click with the trackbar as sender and no event arguments.
    ''' </summary>
    Public Event ScrollEvent As ScrollEventEventHandler
    Public Event ValueChanged As ValueChangedEventHandler


    ''' <summary>
    ''' Runs when the first added spinner changes. It rereads both spinners and prints the chart in
    ''' a 600 by 400 rectangle, with the left edge at the first spinner's value and the top at the
    ''' second's.
    ''' </summary>
    Private Sub updXChart1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim f As Form

        TChartVSP.Printer.BeginPrint()
        ' The spinner lives in tabPage1 inside tabControl1 and panel2, so four Parent steps reach
        ' the preview form; moving the spinner elsewhere breaks this walk.
        f = DirectCast(sender, NumericUpDown).Parent.Parent.Parent.Parent

        Dim updX1, updX2 As NumericUpDown
        Dim pb As CheckBox

        updX1 = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls("updXChart1"), NumericUpDown)
        updX2 = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls("updXChart2"), NumericUpDown)

        TChartVSP.Printer.Print(New Rectangle(Convert.ToInt32(updX1.Value), Convert.ToInt32(updX2.Value), 600, 400))

        '// update Print Background checkmark!
        pb = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage2").Controls("cbPrintBackground"), CheckBox)
        ' The same double toggle as in newButton_Click raises CheckedChanged twice and keeps the
        ' setting.
        pb.Checked = Not pb.Checked
        pb.Checked = Not pb.Checked

    End Sub

    ''' <summary>
    ''' Repeats updXChart1_ValueChanged, so a change in either spinner reprints with both current
    ''' values; a change to one handler must be copied to the other.
    ''' </summary>
    Private Sub updXChart2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim f As Form

        TChartVSP.Printer.BeginPrint()
        f = DirectCast(sender, NumericUpDown).Parent.Parent.Parent.Parent

        Dim updX1, updX2 As NumericUpDown
        Dim pb As CheckBox

        updX1 = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls("updXChart1"), NumericUpDown)
        updX2 = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls("updXChart2"), NumericUpDown)

        TChartVSP.Printer.Print(New Rectangle(Convert.ToInt32(updX1.Value), Convert.ToInt32(updX2.Value), 600, 400))
        '// update Print Background checkmark!
        pb = DirectCast(f.Controls("panel2").Controls("tabControl1").Controls("tabPage2").Controls("cbPrintBackground"), CheckBox)
        pb.Checked = Not pb.Checked
        pb.Checked = Not pb.Checked

    End Sub

    ''' <summary>
    ''' Opens a maximized TeeChart print preview of TChartVSP, with the top view chart printed at
    ''' the upper right. First it adds an Add button and two spinners that drive the print position
    ''' through the handlers above. The dialog is modal, so those handlers run only while it is
    ''' open, and it is disposed once it closes.
    ''' </summary>
    Private Sub Backup_GeneratePlots()
        Dim prev As Steema.TeeChart.Editors.PrintPreview = New Steema.TeeChart.Editors.PrintPreview(Me.TChartVSP.Chart, TChartVSP.Printer)

        prev.WindowState = FormWindowState.Maximized

        Dim newButton As Button = New Button
        newButton.Name = "btnNew"
        newButton.Text = "Add"
        newButton.BackColor = Color.Green
        newButton.Location = New Point(maxsurveys, 4)
        AddHandler newButton.Click, AddressOf newButton_Click
        ' newButton_Click relies on this placement to reach the form through Parent.Parent.
        prev.Controls(2).Controls.Add(newButton)


        ' The spinners are placed 15 and 40 pixels below the margins group box, so they follow
        ' wherever that box sits.
        Dim gb As GroupBox = DirectCast(prev.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls("groupMargins"), GroupBox)
        Dim updX1 As New NumericUpDown
        updX1.Name = "updXChart1"
        ' The names set here are what the ValueChanged handlers look up by.
        updX1.Value = New Decimal(100)
        updX1.Increment = New Decimal(20)
        updX1.Minimum = New Decimal(0)
        updX1.Maximum = New Decimal(400)
        updX1.Width = 70
        updX1.Location = New Point(gb.Location.X + 10, gb.Location.Y + gb.Height + 15)
        AddHandler updX1.ValueChanged, AddressOf updXChart1_ValueChanged

        prev.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls.Add(updX1)


        Dim updX2 As New NumericUpDown
        updX2.Name = "updXChart2"
        updX2.Value = New Decimal(100)
        updX2.Increment = New Decimal(20)
        updX2.Minimum = New Decimal(0)
        updX2.Maximum = New Decimal(400)
        updX2.Width = 70
        updX2.Location = New Point(gb.Location.X + 10, gb.Location.Y + gb.Height + 40)
        AddHandler updX2.ValueChanged, AddressOf updXChart2_ValueChanged

        prev.Controls("panel2").Controls("tabControl1").Controls("tabPage1").Controls.Add(updX2)

        Dim checkBox1 As CheckBox
        checkBox1 = DirectCast(prev.Controls("panel2").Controls("tabControl1").Controls("tabPage2").Controls("cbPrintBackground"), CheckBox)
        checkBox1.Checked = Not checkBox1.Checked

        checkBox1.Checked = Not checkBox1.Checked

        ' set Background color
        Me.TChartTopView.Panel.Color = Color.LightYellow
        Me.TChartTopView.Panel.Transparent = False
        Me.TChartVSP.Panel.Color = Color.LightGreen
        Me.TChartVSP.Panel.Transparent = False


        ' Page layout: the main chart fills (100,100) to (1000,800). The top view is 600 wide and
        ' maxsurveys high, and its left is 100 + 900 - 600 = 400, so its right edge meets the main
        ' chart's right edge and both share the top at 100.
        Dim chartLeft As Integer = 100
        Dim chartTop As Integer = 100
        Dim chartWidth As Integer = 900
        Dim chartHeight As Integer = 700

        Dim leftFroTopView As Integer = 0
        Dim topFroTopView As Integer = 0
        Dim WidthOfPrintTopViewChart As Integer = 0
        Dim HeightOfPrintTopViewChart As Integer = 0


        WidthOfPrintTopViewChart = 600
        HeightOfPrintTopViewChart = maxsurveys

        leftFroTopView = chartLeft + chartWidth - WidthOfPrintTopViewChart
        topFroTopView = chartTop

        Me.TChartVSP.Printer.BeginPrint()
        TChartVSP.Printer.Landscape = True
        Me.TChartVSP.Printer.Print(New Rectangle(chartLeft, chartTop, chartWidth, chartHeight))
        TChartVSP.Printer.Print(Me.TChartTopView.Chart, New Rectangle(leftFroTopView, topFroTopView, WidthOfPrintTopViewChart, HeightOfPrintTopViewChart))
        ' Counter that TChartVSP_ChartPrint increments on each call; it is set to 1 before the
        ' preview is shown.
        intPrintChart = 1

        prev.ShowDialog()
        prev.Dispose()


    End Sub


    ''' <summary>
    ''' Draws two blocks of bold 10-point header text 50 units above the printed chart rectangle,
    ''' the first at x 200 and the second at half the rectangle's width plus 200, then increments
    ''' intPrintChart.
    ''' </summary>
    Private Sub TChartVSP_ChartPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try


            Using f As Font = New Font("Arial", 10, FontStyle.Bold), br As SolidBrush = New SolidBrush(Color.Black)
            Dim str1 As String = "Job Number: Your Job" & vbCrLf & "Company: Your Company" & vbCrLf & "Lease/Well: Lease" & vbCrLf & "Location: Location" & vbCrLf & "Rig Name: Rig" & vbCrLf & "State/Country: State"
            Dim str2 As String = "Declination: Dec" & vbCrLf & "Grid: Grid" & vbCrLf & "File Name: Filename"


            ' sender must be a ChartPrintJob; any other sender throws InvalidCastException, which
            ' is logged and shown only when DebugMode is on.
            e.Graphics.DrawString(str1, f, br, 200, DirectCast(sender, Steema.TeeChart.ChartPrintJob).ChartRect.Top - 50)
            e.Graphics.DrawString(str2, f, br, DirectCast(sender, Steema.TeeChart.ChartPrintJob).ChartRect.Width / 2 + 200, DirectCast(sender, Steema.TeeChart.ChartPrintJob).ChartRect.Top - 50)
            End Using


            intPrintChart += 1
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Fits a size within MaxSize on its longer side while keeping the aspect ratio, and returns
    ''' sizes already within MaxSize unchanged. Example: 1600 by 1200 with MaxSize 800 gives width
    ''' 800 and height CInt(1200 / 1600 * 800) = 600.
    ''' </summary>
    Private Sub GetScaleImage(ByVal MaxSize As Integer, ByVal OriginalWidth As Integer, ByVal OriginalHeight As Integer, ByRef OutputWidth As Integer, ByRef OutputHeight As Integer)

        Dim maxWidthOrHeight As Integer = Math.Max(OriginalHeight, OriginalWidth)

        If maxWidthOrHeight <= MaxSize Then
            OutputWidth = OriginalWidth
            OutputHeight = OriginalHeight
            Return
        End If

        ' A square takes this branch, since the maximum equals the height; the divisor is a height
        ' above MaxSize.
        If maxWidthOrHeight = OriginalHeight Then
            'We are scaling the height down
            OutputHeight = MaxSize
            ' apply the ratio to adjust Width accordingly
            OutputWidth = CInt(OriginalWidth / OriginalHeight * OutputHeight)
        Else
            'We are scaling the width down
            OutputWidth = MaxSize
            ' apply the ratio to adjust pHeight accordingly
            OutputHeight = CInt(OriginalHeight / OriginalWidth * OutputWidth)

        End If
    End Sub

    ''' <summary>
    ''' Redraws XTARGETS on the TeeCharts, either all targets or only the one at
    ''' indexTargetNeedProcessed, reloading each target's data first when NeedLoadData is set.
    ''' Deleted or detached targets have their mesh hidden instead of being drawn.
    ''' </summary>
    Public Sub DrawAllTargetsOnCharts(Optional ByVal NeedLoadData As Boolean = True)

        Try
            If XTARGETS Is Nothing Then
                Exit Sub

            End If

            Dim lowerIndex As Integer = 1
            Dim upperIndex As Integer = 1



            ' 0 means every target; XTARGETS is indexed from 1, so the range is 1 to Count, which
            ' is empty when Count is 0.
            If (indexTargetNeedProcessed = 0) Then
                lowerIndex = 1
                upperIndex = XTARGETS.Count
            Else
                lowerIndex = indexTargetNeedProcessed
                upperIndex = indexTargetNeedProcessed
            End If

            For i As Integer = lowerIndex To upperIndex

                If XTARGETS IsNot Nothing Then
                    ' In the single-index case indexTargetNeedProcessed can exceed Count; such an
                    ' index is skipped.
                    If i <= XTARGETS.Count Then
                        If XTARGETS.Item(i) IsNot Nothing Then
                            If XTARGETS.Item(i).TargetMesh IsNot Nothing Then
                                ' A target flagged IsDeleted, or whose row is Deleted or Detached,
                                ' stays in the collection but its mesh is disabled.
                                If (XTARGETS.Item(i).IsDeleted OrElse XTARGETS.Item(i).TargetInfo.RowState = DataRowState.Deleted) OrElse XTARGETS.Item(i).TargetInfo.RowState = DataRowState.Detached Then
                                    XTARGETS.Item(i).TargetMesh.Enable(False)
                                Else
                                    If (NeedLoadData) Then
                                        XTARGETS.Item(i).LoadData()
                                    End If

                                    DrawTargetOnTCharts(XTARGETS.Item(i), XTARGETS.Item(i).mvarXVertex, XTARGETS.Item(i).mvarXBottomVertex, 0, 0, 0, True, i)
                                End If
                            End If
                        End If
                    End If
                End If


            Next i
        Catch ex As Exception
            ' One failing target ends the loop, so the targets after it are not drawn in this
            ' call.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in DrawAllTargetOnCharts")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deactivates the clicked sender; with Option Strict Off, Active is resolved at run time, so a
    ''' sender without that property throws.
    ''' </summary>
    Private Sub Annotations_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        sender.Active = False

    End Sub


    ''' <summary>
    ''' Skipped while the form loads, so its setup does not change the stored flag that
    ''' ProcessMovableTVD reads.
    ''' </summary>
    Private Sub chkShow3DObject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbShow3DObject.CheckedChanged

        If blnForm3DLoading Then
            Exit Sub
        End If
        blnShow3DObjectForHardLine = sender.checked
    End Sub

    ''' <summary>
    ''' Same pattern for the 3D lines option.
    ''' </summary>
    Private Sub chkShow3DLines_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbShow3DLines.CheckedChanged
        If blnForm3DLoading Then
            Exit Sub
        End If
        blnShow3DLinesForHardLine = sender.checked
    End Sub


    ''' <summary>
    ''' Wired to rbFixedTVD, so the value is inverted: checking fixed TVD calls
    ''' ProcessMovableTVD(False), which repositions the hard-line targets.
    ''' </summary>
    Private Sub radMovableTVD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFixedTVD.CheckedChanged
        If blnForm3DLoading Then
            Exit Sub
        End If
        ProcessMovableTVD(Not sender.checked)
    End Sub


    ''' <summary>
    ''' Records whether hard-line targets are movable. When they are not, it moves each target
    ''' listed in HardLinesIDs to a height taken from its TVD data, or hides it when 3D objects are
    ''' off.
    ''' </summary>
    Public Sub ProcessMovableTVD(ByVal blnValue As Boolean)

        blnMovableTVDForHardLine = blnValue
        If blnValue Then
            Exit Sub

        End If
        If curHardLineID >= 0 AndAlso XTARGETS.IsContain(curHardLineID) Then
            Dim ids() As String = HardLinesIDs.Split((","))
            If ids.Length > 0 Then
                ' The loop stops one element short of the end; with a list such as "5,7," Split
                ' gives "5", "7" and an empty string, and only 5 and 7 are used.
                For i As Integer = 0 To ids.Length - 2
                    Dim tempMesh As TVMesh = XTARGETS.Item(ids(i)).TargetMesh
                    With tempMesh

                        If tempMesh IsNot Nothing Then
                            If blnShow3DObjectForHardLine Then
                                Dim pos As DxVBLibA.D3DVECTOR = .GetPosition()
                                ' Y is TVD minus TVD_Offset minus half of Thickness, negated and
                                ' scaled by 0.05; x and z keep their current values. Example: TVD
                                ' 1000, offset 0 and thickness 20 give -(1000 - 0 - 10) * 0.05 =
                                ' -49.5.
                                Dim YofTarget As Double = -(XTARGETS.Item(ids(i)).TargetInfo.TVD - XTARGETS.Item(ids(i)).TargetInfo.TVD_Offset - XTARGETS.Item(ids(i)).TargetInfo.Thickness / 2) * 0.05
                                .SetPosition(pos.x, CSng(YofTarget), pos.z)
                            Else
                                ' With 3D objects off, only targets whose TargetInfo is visible
                                ' have their mesh disabled; the others are left as they are.
                                If XTARGETS.Item(ids(i)).TargetInfo.Visible Then
                                    .Enable(False)
                                End If
                            End If
                        End If
                    End With
                Next
            End If
        End If


    End Sub

End Class
