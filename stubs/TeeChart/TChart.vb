' Stand-in for Steema TeeChart (namespace Steema.TeeChart): the TChart control and its chart model,
' drawn with GDI+ (walls, axes scaled to the data, grids, series, tools, legend), with mouse zoom and scroll.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Steema.TeeChart.Drawing

Namespace Steema.TeeChart
    Public Delegate Sub PaintChartEventHandler(sender As Object, g As Graphics3D)
    Public Enum LegendAlignments
        Right
        Bottom
    End Enum

    Public Class TChart
        Inherits Control
        Public ReadOnly Chart As Chart
        Public ReadOnly Printer As Printer
        Public Event BeforeDraw As PaintChartEventHandler
        Public Event BeforeDrawAxes As PaintChartEventHandler
        Public Event BeforeDrawSeries As PaintChartEventHandler
        Public Event AfterDraw As PaintChartEventHandler
        Public Event Scroll As EventHandler
        Public Event UndoneZoom As EventHandler
        Public Event ClickAxis As MouseEventHandler
        Public Event ChartPrint As PrintPageEventHandler
        Private dragStart As Point, dragLast As Point, dragButton As MouseButtons

        Public Sub New()
            Chart = New Chart(Me)
            Printer = New Printer(Me)
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Public ReadOnly Property Axes As Axes
            Get
                Return Chart.Axes
            End Get
        End Property
        Public ReadOnly Property Series As ChartItems(Of Styles.Series)
            Get
                Return Chart.Series
            End Get
        End Property
        Public ReadOnly Property Walls As Walls
            Get
                Return Chart.Walls
            End Get
        End Property
        Public ReadOnly Property Aspect As Aspect
            Get
                Return Chart.Aspect
            End Get
        End Property
        Public ReadOnly Property Zoom As Zoom
            Get
                Return Chart.Zoom
            End Get
        End Property
        Public ReadOnly Property Panel As Panel
            Get
                Return Chart.Panel
            End Get
        End Property
        Public ReadOnly Property Legend As Legend
            Get
                Return Chart.Legend
            End Get
        End Property
        Public ReadOnly Property SubHeader As ChartTitle
            Get
                Return Chart.SubHeader
            End Get
        End Property

        ' Settings are plain fields, as the program sets them without asking for a repaint: a change
        ' is seen when the application goes idle, and the chart is drawn again.
        Private look As String
        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            AddHandler Application.Idle, AddressOf CheckLook
            MyBase.OnHandleCreated(e)
        End Sub
        Protected Overrides Sub OnHandleDestroyed(e As EventArgs)
            RemoveHandler Application.Idle, AddressOf CheckLook
            MyBase.OnHandleDestroyed(e)
        End Sub
        Private Sub CheckLook(sender As Object, e As EventArgs)
            Dim s = Snap(Chart)
            If s <> look Then look = s : Invalidate()
        End Sub
        Private Shared Function Snap(o As Object) As String
            If o Is Nothing OrElse TypeOf o Is IEnumerable AndAlso Not TypeOf o Is String Then Return ""
            If Not o.GetType().Namespace.StartsWith("Steema") Then Return o.ToString()
            Return String.Join("|", o.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Where(Function(f) f.FieldType IsNot GetType(Chart)).Select(Function(f) Snap(f.GetValue(o))))
        End Function

        Friend Sub Fire(stage As Integer, g As Graphics3D)
            Select Case stage
                Case 0 : RaiseEvent BeforeDraw(Me, g)
                Case 1 : RaiseEvent BeforeDrawAxes(Me, g)
                Case 2 : RaiseEvent BeforeDrawSeries(Me, g)
                Case 3 : RaiseEvent AfterDraw(Me, g)
            End Select
        End Sub

        Friend Sub RaiseChartPrint(job As ChartPrintJob, e As PrintPageEventArgs)
            RaiseEvent ChartPrint(job, e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Chart.Draw(e.Graphics, ClientRectangle)
            If dragButton = MouseButtons.Left AndAlso Zoom.Allow Then
                Using p As New Pen(Color.Black) With {.DashStyle = DashStyle.Dot}
                    e.Graphics.DrawRectangle(p, Math.Min(dragStart.X, dragLast.X), Math.Min(dragStart.Y, dragLast.Y), Math.Abs(dragLast.X - dragStart.X), Math.Abs(dragLast.Y - dragStart.Y))
                End Using
            End If
            MyBase.OnPaint(e)
        End Sub

        ' A press on a label raises its Click; otherwise the left button drags a zoom rectangle and the
        ' right button scrolls the axes.
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim hit = Chart.Tools.OfType(Of Tools.Annotation).LastOrDefault(Function(a) a.Active AndAlso a.Bounds.Contains(e.Location))
            If hit IsNot Nothing Then hit.DoClick(e)
            If Not Chart.ChartRect.Contains(e.Location) AndAlso (e.X < Chart.ChartRect.Left OrElse e.Y > Chart.ChartRect.Bottom) Then RaiseEvent ClickAxis(Me, e)
            MyBase.OnMouseDown(e)
            If hit Is Nothing AndAlso Chart.ChartRect.Contains(e.Location) Then
                dragButton = e.Button : dragStart = e.Location : dragLast = e.Location
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If dragButton = MouseButtons.Right Then
                For Each a In {Axes.Bottom, Axes.Left}
                    Dim d = If(a.Horizontal, a.CalcPosPoint(dragLast.X) - a.CalcPosPoint(e.X), a.CalcPosPoint(dragLast.Y) - a.CalcPosPoint(e.Y))
                    a.Automatic = False : a.Minimum += d : a.Maximum += d
                Next
                dragLast = e.Location
                RaiseEvent Scroll(Me, EventArgs.Empty)
                Invalidate()
            ElseIf dragButton = MouseButtons.Left Then
                dragLast = e.Location
                Invalidate()
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If dragButton = MouseButtons.Left AndAlso Zoom.Allow Then
                Dim r = Rectangle.FromLTRB(dragStart.X, dragStart.Y, e.X, e.Y)
                If r.Width > 5 AndAlso r.Height > 5 Then
                    SetRange(Axes.Bottom, r.Left, r.Right)
                    SetRange(Axes.Left, r.Bottom, r.Top)
                ElseIf r.Width < -5 OrElse r.Height < -5 Then
                    Axes.Bottom.Automatic = True : Axes.Left.Automatic = True
                    RaiseEvent UndoneZoom(Me, EventArgs.Empty)
                End If
            End If
            dragButton = MouseButtons.None
            Invalidate()
            MyBase.OnMouseUp(e)
        End Sub

        Private Shared Sub SetRange(a As Axis, p1 As Integer, p2 As Integer)
            Dim v1 = a.CalcPosPoint(p1), v2 = a.CalcPosPoint(p2)
            a.Automatic = False : a.Minimum = Math.Min(v1, v2) : a.Maximum = Math.Max(v1, v2)
        End Sub
    End Class

    Public Class ChartItems(Of T)
        Inherits ObjectModel.Collection(Of T)
        Private ReadOnly owner As Chart
        Friend Sub New(c As Chart)
            owner = c
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            CObj(item).Chart = owner
        End Sub
    End Class

    ' The chart model: it lays out the plot rectangle and draws everything into any Graphics.
    Public Class Chart
        Friend ReadOnly Parent As TChart
        Public ReadOnly Series As ChartItems(Of Styles.Series)
        Public ReadOnly Tools As ChartItems(Of Tools.Tool)
        Public ReadOnly Axes As Axes
        Public ReadOnly Walls As New Walls
        Public ReadOnly Aspect As New Aspect
        Public ReadOnly Zoom As Zoom
        Public ReadOnly Panel As New Panel
        Public ReadOnly Legend As New Legend
        Public ReadOnly SubHeader As New ChartTitle With {.Visible = False}
        Public ChartRect As Rectangle
        Public ChartBounds As Rectangle
        ' What the drawing's own events set up to AfterDraw (labels placed before the series) is drawn in
        ' the same pass and asks for no repaint.
        Private drawing As Boolean

        Friend Sub New(p As TChart)
            Parent = p
            Series = New ChartItems(Of Styles.Series)(Me)
            Tools = New ChartItems(Of Tools.Tool)(Me)
            Axes = New Axes(Me)
            Zoom = New Zoom(Me)
        End Sub

        Public ReadOnly Property Width As Integer
            Get
                Return If(Parent Is Nothing, ChartBounds.Width, Parent.Width)
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Return If(Parent Is Nothing, ChartBounds.Height, Parent.Height)
            End Get
        End Property

        Friend Sub Invalidate()
            If Parent IsNot Nothing AndAlso Not drawing Then Parent.Invalidate()
        End Sub

        Public Function Metafile(c As Chart, w As Integer, h As Integer) As System.Drawing.Imaging.Metafile
            Using b As New Bitmap(1, 1), bg = Graphics.FromImage(b)
                Dim dc = bg.GetHdc()
                Dim m = New System.Drawing.Imaging.Metafile(dc, New Rectangle(0, 0, w, h), System.Drawing.Imaging.MetafileFrameUnit.Pixel)
                bg.ReleaseHdc(dc)
                Using g = Graphics.FromImage(m)
                    c.Draw(g, New Rectangle(0, 0, w, h))
                End Using
                Return m
            End Using
        End Function

        Private Function LegendItems() As List(Of Styles.Series)
            Return Series.Where(Function(s) s.Visible AndAlso s.Title <> "").ToList()
        End Function

        Friend Sub Draw(g As Graphics, b As Rectangle, Optional background As Boolean = True)
            ChartBounds = b
            drawing = True
            For Each a In {Axes.Left, Axes.Bottom}
                If a.Automatic Then a.Fit()
            Next
            Dim items = If(Legend.Visible, LegendItems(), New List(Of Styles.Series))
            Dim hasSub = SubHeader.Visible AndAlso SubHeader.Text <> ""
            ' The plot margins are fixed pixel offsets: 70 left, 15 right, 45 below, and 12 above
            ' (30 with a subheader). A legend takes a further 130 px of width, or 22 px of height
            ' when it sits at the bottom. TeeChart instead sizes these margins from its axis
            ' labels, titles and legend.
            Dim r = Rectangle.FromLTRB(b.Left + 70, b.Top + If(hasSub, 30, 12), b.Right - 15, b.Bottom - 45)
            If items.Count > 0 Then
                If Legend.Alignment = LegendAlignments.Bottom Then r.Height -= 22 Else r.Width -= 130
            End If
            ChartRect = New Rectangle(r.Location, New Size(Math.Max(r.Width, 1), Math.Max(r.Height, 1)))
            Dim g3 As New Graphics3D()
            If Parent IsNot Nothing Then Parent.Fire(0, g3) : Parent.Fire(1, g3)
            If background AndAlso Not Panel.Transparent Then
                Using br As New SolidBrush(Panel.Color)
                    g.FillRectangle(br, b)
                End Using
            End If
            Walls.Back.Draw(g, ChartRect)
            Axes.Left.Draw(g)
            Axes.Bottom.Draw(g)
            If Parent IsNot Nothing Then Parent.Fire(2, g3)
            Dim state = g.Save()
            If Aspect.ClipPoints Then g.SetClip(ChartRect)
            For Each s In Series.Where(Function(x) x.Visible).OrderBy(Function(x) x.ZOrder)
                s.Draw(g)
            Next
            g.Restore(state)
            For Each t In Tools.Where(Function(x) x.Active)
                t.Draw(g)
            Next
            Using f As New Font("Arial", 8)
                If hasSub Then SubHeader.DrawAt(g, New Rectangle(b.Left, b.Top + 6, b.Width, 20))
                Dim x = If(Legend.Alignment = LegendAlignments.Bottom, ChartRect.Left, ChartRect.Right + 12)
                Dim y = If(Legend.Alignment = LegendAlignments.Bottom, b.Bottom - 24, ChartRect.Top)
                For Each s In items
                    Using p As New Pen(s.Color, 2)
                        g.DrawLine(p, x, y + 7, x + 16, y + 7)
                    End Using
                    g.DrawString(s.Title, f, Brushes.Black, x + 20, y)
                    If Legend.Alignment = LegendAlignments.Bottom Then x += 30 + CInt(g.MeasureString(s.Title, f).Width) Else y += 16
                Next
            End Using
            drawing = False
            If Parent IsNot Nothing Then Parent.Fire(3, g3)
        End Sub
    End Class

    Public Class Axes
        Public ReadOnly Left As Axis, Bottom As Axis
        Friend Sub New(c As Chart)
            Left = New Axis(c, False)
            Bottom = New Axis(c, True)
        End Sub
    End Class

    Public Class Axis
        Public ReadOnly Chart As Chart
        Friend ReadOnly Horizontal As Boolean
        Public Minimum As Double, Maximum As Double = 100
        Public Increment As Double
        Public Inverted As Boolean
        Public ReadOnly Grid As New ChartPen With {.Color = Color.Gray}
        Public ReadOnly MinorGrid As New ChartPen With {.Color = Color.LightGray, .Visible = False}
        Public ReadOnly Title As New ChartTitle
        Private auto As Boolean = True

        Friend Sub New(c As Chart, h As Boolean)
            Chart = c
            Horizontal = h
        End Sub

        ' Switching to automatic scales the axis to the visible series at once; each draw does it again.
        Public Property Automatic As Boolean
            Get
                Return auto
            End Get
            Set(value As Boolean)
                auto = value
                If value Then Fit()
            End Set
        End Property

        Friend Sub Fit()
            Dim v = Chart.Series.Where(Function(s) s.Visible).SelectMany(Function(s) If(Horizontal, s.XValues.Values, s.YValues.Values)).ToList()
            If v.Count > 0 Then Minimum = v.Min() : Maximum = v.Max()
        End Sub

        Public Function CalcXPosValue(value As Double) As Integer
            Return CalcPosValue(value)
        End Function
        Public Function CalcYPosValue(value As Double) As Integer
            Return CalcPosValue(value)
        End Function

        Friend Function CalcPosValue(value As Double) As Integer
            Dim r = Chart.ChartRect, span = If(Maximum = Minimum, 1, Maximum - Minimum)
            Dim f = Math.Max(-1000, Math.Min(1000, (value - Minimum) / span))
            If Horizontal Then Return CInt(If(Inverted, r.Right - f * r.Width, r.Left + f * r.Width))
            Return CInt(If(Inverted, r.Top + f * r.Height, r.Bottom - f * r.Height))
        End Function

        Friend Function CalcPosPoint(p As Integer) As Double
            Dim r = Chart.ChartRect
            Dim f = If(Horizontal, (p - r.Left) / r.Width, (r.Bottom - p) / r.Height)
            If Inverted Then f = 1 - f
            Return Minimum + f * (Maximum - Minimum)
        End Function

        ' A round step (1, 2 or 5 times a power of ten) that leaves labels some 80 px apart across and 40 px down.
        Public Function CalcIncrement() As Double
            Dim span = Math.Abs(Maximum - Minimum)
            Dim n = Math.Max(1, If(Horizontal, Chart.ChartRect.Width / 80, Chart.ChartRect.Height / 40))
            If span = 0 Then Return 1
            Dim raw = span / n, p10 = 10 ^ Math.Floor(Math.Log10(raw))
            For Each m In {1, 2, 5}
                If m * p10 >= raw Then Return m * p10
            Next
            Return 10 * p10
        End Function

        Friend Sub Draw(g As Graphics)
            Dim r = Chart.ChartRect, span = Maximum - Minimum
            If span <= 0 Then Return
            Dim st = If(Increment > 0 AndAlso span / Increment <= 500, Increment, CalcIncrement())
            Dim first = Math.Ceiling(Minimum / st) * st, n = CInt(Math.Floor((Maximum - first) / st))
            Using f As New Font("Arial", 8), major = Grid.MakePen(), minor = MinorGrid.MakePen()
                For k = -1 To n
                    Dim v = first + k * st
                    If MinorGrid.Visible Then
                        For m = 1 To 3
                            Dim w = v + m * st / 4
                            If w > Minimum AndAlso w < Maximum Then Line(g, minor, CalcPosValue(w))
                        Next
                    End If
                    If k < 0 Then Continue For
                    Dim p = CalcPosValue(v), s = Math.Round(v, 6).ToString()
                    If Grid.Visible Then Line(g, major, p)
                    Dim sz = g.MeasureString(s, f)
                    If Horizontal Then g.DrawString(s, f, Brushes.Black, p - sz.Width / 2, r.Bottom + 3) Else g.DrawString(s, f, Brushes.Black, r.Left - sz.Width - 3, p - sz.Height / 2)
                Next
            End Using
            If Title.Visible AndAlso Title.Text <> "" Then
                If Horizontal Then
                    Title.DrawAt(g, New Rectangle(r.Left, r.Bottom + 18, r.Width, 22))
                Else
                    Dim s = g.Save()
                    g.TranslateTransform(r.Left - 66, r.Bottom)
                    g.RotateTransform(-90)
                    Title.DrawAt(g, New Rectangle(0, 0, r.Height, 22))
                    g.Restore(s)
                End If
            End If
        End Sub

        Private Sub Line(g As Graphics, p As Pen, pos As Integer)
            Dim r = Chart.ChartRect
            If Horizontal Then g.DrawLine(p, pos, r.Top, pos, r.Bottom) Else g.DrawLine(p, r.Left, pos, r.Right, pos)
        End Sub
    End Class

    Public Class ChartTitle
        Public Text As String = ""
        Public Visible As Boolean = True
        Public ReadOnly Font As New ChartFont With {.Size = 10}

        Friend Sub DrawAt(g As Graphics, r As Rectangle)
            Using f = Font.Make(), b As New SolidBrush(Font.Color), sf As New StringFormat With {.Alignment = StringAlignment.Center}
                g.DrawString(Text, f, b, r, sf)
            End Using
        End Sub
    End Class

    Public Class Walls
        Public ReadOnly Back As New Wall
    End Class

    Public Class Wall
        Public Color As Color = Color.White
        Public Transparent As Boolean
        Public ReadOnly Gradient As New Gradient

        Friend Sub Draw(g As Graphics, r As Rectangle)
            If Not Transparent Then
                Dim a = 255 * (100 - Math.Max(0, Math.Min(100, Gradient.Transparency))) \ 100
                Using br As Brush = If(Gradient.Visible, New LinearGradientBrush(r, Color.FromArgb(a, Gradient.StartColor), Color.FromArgb(a, Gradient.EndColor), Gradient.Angle), New SolidBrush(Color))
                    If Gradient.Visible AndAlso Gradient.UseMiddle Then
                        DirectCast(br, LinearGradientBrush).InterpolationColors = New ColorBlend With {.Colors = {Color.FromArgb(a, Gradient.StartColor), Color.FromArgb(a, Gradient.MiddleColor), Color.FromArgb(a, Gradient.EndColor)}, .Positions = {0, 0.5F, 1}}
                    End If
                    g.FillRectangle(br, r)
                End Using
            End If
            g.DrawRectangle(Pens.Black, r)
        End Sub
    End Class

    ''' <summary>
    ''' This stub always draws flat 2D charts, whereas TeeChart's Aspect also controls a 3D view,
    ''' which is on by default there.
    ''' </summary>
    Public Class Aspect
        Public ClipPoints As Boolean = True
    End Class

    Public Class Panel
        Public Color As Color = SystemColors.Control
        Public Transparent As Boolean
    End Class

    Public Class Legend
        Public Visible As Boolean = True
        Public Alignment As LegendAlignments = LegendAlignments.Right
    End Class

    ' Zooming is immediate: animation settings are kept but there are no animated steps to show.
    Public Class Zoom
        Private ReadOnly c As Chart
        Public Allow As Boolean = True
        Public Animated As Boolean
        Public AnimatedSteps As Integer
        Friend Sub New(chart As Chart)
            c = chart
        End Sub

        ' Above 100 the axes close in on their centre, below 100 they widen; 100 is the unzoomed view, the axes
        ' back on their data.
        Public Sub ZoomPercent(percent As Double)
            For Each a In {c.Axes.Left, c.Axes.Bottom}
                If percent = 100 Then a.Automatic = True : Continue For
                Dim m = (a.Minimum + a.Maximum) / 2, h = (a.Maximum - a.Minimum) / 2 * 100 / percent
                a.Automatic = False : a.Minimum = m - h : a.Maximum = m + h
            Next
            c.Invalidate()
        End Sub
    End Class

    Public Class ChartPrintJob
        Public ReadOnly ChartRect As Rectangle
        Friend ReadOnly Chart As Chart
        Friend Sub New(c As Chart, r As Rectangle)
            Chart = c
            ChartRect = r
        End Sub
    End Class

    ' BeginPrint starts a page; each Print puts a chart on it at the given rectangle. The page is shown
    ' and printed by Editors.PrintPreview.
    Public Class Printer
        Private ReadOnly owner As TChart
        Friend ReadOnly Jobs As New List(Of ChartPrintJob)
        Friend PrintBackground As Boolean = True
        Public Landscape As Boolean
        Friend Sub New(t As TChart)
            owner = t
        End Sub

        Public Sub BeginPrint()
            Jobs.Clear()
        End Sub
        Public Sub Print(r As Rectangle)
            Print(owner.Chart, r)
        End Sub
        Public Sub Print(c As Chart, r As Rectangle)
            Jobs.Add(New ChartPrintJob(c, r))
        End Sub

        ' With no page laid out, the previewed chart fills the margins.
        Friend Sub PrintPage(c As Chart, e As PrintPageEventArgs)
            Dim list = If(Jobs.Count > 0, Jobs, New List(Of ChartPrintJob) From {New ChartPrintJob(c, e.MarginBounds)})
            For Each j In list
                j.Chart.Draw(e.Graphics, j.ChartRect, PrintBackground)
                owner.RaiseChartPrint(j, e)
            Next
            owner.Invalidate()
        End Sub
    End Class
End Namespace
