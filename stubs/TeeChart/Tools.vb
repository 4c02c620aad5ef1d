' Stand-in for Steema TeeChart tools (namespaces Steema.TeeChart.Tools and .Drawing): annotations with
' their callouts, colour lines, and the pens, fonts, shapes and gradients the chart draws with.
Imports System.Drawing.Drawing2D
Imports Steema.TeeChart.Drawing

Namespace Steema.TeeChart.Tools
    Public MustInherit Class Tool
        Public Chart As Chart
        Private enabled As Boolean = True
        Protected Sub New(c As Chart)
            If c IsNot Nothing Then c.Tools.Add(Me)
        End Sub
        Public Property Active As Boolean
            Get
                Return enabled
            End Get
            Set(value As Boolean)
                If enabled <> value Then enabled = value : Changed()
            End Set
        End Property
        Protected Sub Changed()
            If Chart IsNot Nothing Then Chart.Invalidate()
        End Sub
        Friend MustOverride Sub Draw(g As Graphics)
    End Class

    Public Class AnnotationCallout
        Inherits Styles.SeriesPointer
        Public XPosition As Integer, YPosition As Integer
        Public ZPosition As Double
        Public Transparency As Integer
        Public ReadOnly Arrow As New ChartPen
    End Class

    ' A text box at Left/Top (pixels); its callout points at XPosition/YPosition. Width and Height follow
    ' the text until they are set.
    Public Class Annotation
        Inherits Tool
        Public Text As String = ""
        Public ReadOnly Shape As New Shape
        Public ReadOnly Callout As New AnnotationCallout
        Private w As Integer, h As Integer
        Public Event Click As MouseEventHandler

        Public Sub New(Optional c As Chart = Nothing)
            MyBase.New(c)
        End Sub

        Public Property Left As Integer
            Get
                Return Shape.Left
            End Get
            Set(value As Integer)
                If Shape.Left <> value Then Shape.Left = value : Changed()
            End Set
        End Property
        Public Property Top As Integer
            Get
                Return Shape.Top
            End Get
            Set(value As Integer)
                If Shape.Top <> value Then Shape.Top = value : Changed()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return If(w > 0, w, Shape.Width)
            End Get
            Set(value As Integer)
                w = value
            End Set
        End Property
        Public Property Height As Integer
            Get
                Return If(h > 0, h, Shape.Height)
            End Get
            Set(value As Integer)
                h = value
            End Set
        End Property

        Friend ReadOnly Property Bounds As Rectangle
            Get
                Return New Rectangle(Left, Top, Width, Height)
            End Get
        End Property

        Friend Sub DoClick(e As MouseEventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Friend Overrides Sub Draw(g As Graphics)
            Using f = Shape.Font.Make(), fb As New SolidBrush(Shape.Font.Color), ap = Callout.Arrow.MakePen()
                Dim sz = g.MeasureString(Text, f)
                Shape.Width = CInt(sz.Width) + 6 : Shape.Height = CInt(sz.Height) + 4
                Dim r = Bounds
                If Callout.Arrow.Visible Then g.DrawLine(ap, r.Left + r.Width \ 2, r.Top + r.Height \ 2, Callout.XPosition, Callout.YPosition)
                If Callout.Visible AndAlso Callout.Transparency < 100 Then Callout.DrawAt(g, Callout.XPosition, Callout.YPosition, 255 * (100 - Callout.Transparency) \ 100)
                If Not Shape.Transparent Then
                    If Shape.Shadow.Visible Then g.FillRectangle(Brushes.DarkGray, r.X + 3, r.Y + 3, r.Width, r.Height)
                    Using b As New SolidBrush(Shape.Color)
                        g.FillRectangle(b, r)
                    End Using
                    g.DrawRectangle(Pens.Black, r)
                End If
                g.DrawString(Text, f, fb, r.X + 3, r.Y + 2)
            End Using
        End Sub
    End Class

    ' A line across the plot area at Value on Axis, drawn while the value is in range.
    Public Class ColorLine
        Inherits Tool
        Public Axis As Axis
        Public Value As Double
        Public ReadOnly Pen As New ChartPen With {.Color = Color.Red}

        Public Sub New(Optional c As Chart = Nothing)
            MyBase.New(c)
        End Sub

        Friend Overrides Sub Draw(g As Graphics)
            If Axis Is Nothing OrElse Value < Math.Min(Axis.Minimum, Axis.Maximum) OrElse Value > Math.Max(Axis.Minimum, Axis.Maximum) Then Return
            Dim r = Chart.ChartRect, p = Axis.CalcPosValue(Value)
            Using pn = Pen.MakePen()
                If Axis.Horizontal Then g.DrawLine(pn, p, r.Top, p, r.Bottom) Else g.DrawLine(pn, r.Left, p, r.Right, p)
            End Using
        End Sub
    End Class
End Namespace

Namespace Steema.TeeChart.Drawing
    ' Handed to the draw events; the handlers draw nothing through it.
    Public Class Graphics3D
        ''' <summary>
        ''' Unlike TeeChart's Graphics3D, which event handlers use to draw lines, shapes and text on
        ''' the chart, this stub's class has no drawing members at all.
        ''' </summary>
        Friend Sub New()
        End Sub
    End Class

    Public Class ChartPen
        Public Visible As Boolean = True
        Public Color As Color = Color.Black
        Public Width As Integer = 1
        Public Style As DashStyle
        Friend Function MakePen() As Pen
            Return New Pen(Color, Width) With {.DashStyle = Style}
        End Function
    End Class

    Public Class Shadow
        Public Visible As Boolean
    End Class

    Public Class ChartFont
        Public Name As String = "Arial"
        Public Size As Single = 8
        Public Color As Color = Color.Black
        Public ReadOnly Shadow As New Shadow
        ''' <summary>
        ''' Only the name and size reach the Font, and nothing here draws the font's Shadow. The
        ''' stub has no bold, italic or underline, which TeeChart's ChartFont carries.
        ''' </summary>
        Friend Function Make() As Font
            Return New Font(Name, If(Size > 0, Size, 8))
        End Function
    End Class

    Public Class Shape
        Public Color As Color = Color.White
        Public Transparent As Boolean
        Public Left As Integer = 10, Top As Integer = 10
        Friend Width As Integer, Height As Integer
        Public ReadOnly Shadow As New Shadow With {.Visible = True}
        Public ReadOnly Font As New ChartFont
    End Class

    Public Class Gradient
        Public Visible As Boolean
        Public StartColor As Color = Color.White, MiddleColor As Color = Color.Gray, EndColor As Color = Color.Yellow
        Public UseMiddle As Boolean
        Public Angle As Integer
        Public Transparency As Integer
    End Class
End Namespace
