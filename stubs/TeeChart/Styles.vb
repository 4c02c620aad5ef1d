' Stand-in for Steema TeeChart series styles (namespace Steema.TeeChart.Styles): series with their
' value lists, data binding, marks and pointers; FastLine draws its points as a polyline.
Imports Steema.TeeChart.Drawing

Namespace Steema.TeeChart.Styles
    Public Enum ValueListOrder
        None
        Ascending
    End Enum
    Public Enum MarksStyles
        Value
        Label
    End Enum
    Public Enum PointerStyles
        Rectangle
        Sphere
    End Enum
    Public Delegate Sub GetSeriesMarkEventHandler(series As Series, e As GetSeriesMarkEventArgs)

    Public Class GetSeriesMarkEventArgs
        Inherits EventArgs
        Public ReadOnly ValueIndex As Integer
        Public MarkText As String
        Friend Sub New(i As Integer, text As String)
            ValueIndex = i
            MarkText = text
        End Sub
    End Class

    ' Values are read from DataSource (a DataTable, a DataView or a list of objects) through DataMember.
    Public Class ValueList
        Private ReadOnly owner As Series
        Private member As String = ""
        Friend ReadOnly Values As New List(Of Double)
        Public Order As ValueListOrder = ValueListOrder.None
        Friend Sub New(s As Series)
            owner = s
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Values.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Double
            Get
                Return Values(index)
            End Get
        End Property
        Public Property DataMember As String
            Get
                Return member
            End Get
            Set(value As String)
                member = value
                If owner.DataSource IsNot Nothing Then owner.CheckDataSource()
            End Set
        End Property
    End Class

    Public Class SeriesXYPoint
        Private ReadOnly s As Series, i As Integer
        Friend Sub New(series As Series, index As Integer)
            s = series
            i = index
        End Sub
        Public Property Color As Color
            Get
                Return If(s.Colors.ContainsKey(i), s.Colors(i), s.Color)
            End Get
            Set(value As Color)
                s.Colors(i) = value
            End Set
        End Property
    End Class

    Public Class Marks
        Public Visible As Boolean
        ''' <summary>
        ''' Style is stored but never read in this stub: a mark always shows the Y value rounded to
        ''' two places, or the text a GetSeriesMark handler gives. In TeeChart, MarksStyles.Label
        ''' shows each point's label instead.
        ''' </summary>
        Public Style As MarksStyles
        Public MultiLine As Boolean
        Public Clip As Boolean
        Public ReadOnly Arrow As New ChartPen
        Public ReadOnly Font As New ChartFont
    End Class

    Public Class SeriesPointer
        Public Visible As Boolean = True
        Public Style As PointerStyles = PointerStyles.Rectangle
        Public Color As Color = Color.Red
        Public ReadOnly Gradient As New Gradient

        Friend Sub DrawAt(g As Graphics, x As Integer, y As Integer, alpha As Integer)
            Using b As New SolidBrush(Color.FromArgb(alpha, Color))
                ' A Sphere pointer is drawn here as a flat filled circle and Gradient is ignored,
                ' unlike TeeChart, which shades it as a sphere.
                If Style = PointerStyles.Sphere Then g.FillEllipse(b, x - 4, y - 4, 8, 8) Else g.FillRectangle(b, x - 3, y - 3, 7, 7)
            End Using
        End Sub
    End Class

    Public MustInherit Class Series
        Private Shared ReadOnly palette As Color() = {Color.Red, Color.Green, Color.Blue, Color.Orange, Color.Purple, Color.Teal}
        Private source As Object
        Public Chart As Chart
        Public Title As String = ""
        Public Color As Color
        Public Visible As Boolean = True
        Public ZOrder As Integer
        Public ReadOnly XValues As ValueList, YValues As ValueList
        Public ReadOnly Marks As New Marks
        Friend ReadOnly Colors As New Dictionary(Of Integer, Color)
        Public Event GetSeriesMark As GetSeriesMarkEventHandler

        Protected Sub New(c As Chart)
            XValues = New ValueList(Me) With {.Order = ValueListOrder.Ascending}
            YValues = New ValueList(Me)
            If c IsNot Nothing Then
                Color = palette(c.Series.Count Mod palette.Length)
                c.Series.Add(Me)
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return XValues.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As SeriesXYPoint
            Get
                Return New SeriesXYPoint(Me, index)
            End Get
        End Property

        Public Property DataSource As Object
            Get
                Return source
            End Get
            Set(value As Object)
                source = value
                CheckDataSource()
            End Set
        End Property

        Public Sub Clear()
            XValues.Values.Clear()
            YValues.Values.Clear()
            Colors.Clear()
        End Sub

        ''' <summary>
        ''' Unlike TeeChart, where Add returns the index of the new point, this stub returns
        ''' nothing; the new point is sorted into X order, so its index can also change.
        ''' </summary>
        Public Sub Add(x As Double, y As Double)
            XValues.Values.Add(x)
            YValues.Values.Add(y)
            Sort()
            If Chart IsNot Nothing Then Chart.Invalidate()
        End Sub

        ' Reloads every point from DataSource; an empty DataMember takes the row number, a null skips the row. A series
        ' without one keeps the points added to it.
        Public Sub CheckDataSource()
            If source Is Nothing Then Return
            Clear()
            Dim rows = If(TypeOf source Is DataTable, DirectCast(source, DataTable).DefaultView, TryCast(source, IEnumerable))
            If rows Is Nothing Then Return
            Dim i = 0
            For Each o In rows
                Dim x = Fetch(o, XValues.DataMember, i), y = Fetch(o, YValues.DataMember, i)
                If Not IsDBNull(x) AndAlso Not IsDBNull(y) AndAlso x IsNot Nothing AndAlso y IsNot Nothing Then
                    XValues.Values.Add(CDbl(x))
                    YValues.Values.Add(CDbl(y))
                End If
                i += 1
            Next
            Sort()
            If Chart IsNot Nothing Then Chart.Invalidate()
        End Sub

        Private Shared Function Fetch(o As Object, member As String, i As Integer) As Object
            If member = "" Then Return i
            If TypeOf o Is DataRowView OrElse TypeOf o Is DataRow Then Return o(member)
            Return CallByName(o, member, CallType.Get)
        End Function

        Private Sub Sort()
            If XValues.Order = ValueListOrder.None Then Return
            Dim idx = Enumerable.Range(0, Count).OrderBy(Function(k) XValues(k)).ToList()
            Dim xs = idx.Select(Function(k) XValues(k)).ToList(), ys = idx.Select(Function(k) YValues(k)).ToList()
            XValues.Values.Clear() : XValues.Values.AddRange(xs)
            YValues.Values.Clear() : YValues.Values.AddRange(ys)
        End Sub

        Public Function CalcXPos(index As Integer) As Integer
            Return Chart.Axes.Bottom.CalcPosValue(XValues(index))
        End Function
        Public Function CalcYPos(index As Integer) As Integer
            Return Chart.Axes.Left.CalcPosValue(YValues(index))
        End Function

        Friend MustOverride Sub Draw(g As Graphics)

        ' Each mark shows the point's value unless a GetSeriesMark handler gives other text.
        Protected Sub DrawMarks(g As Graphics)
            If Not Marks.Visible Then Return
            Dim state = g.Save()
            If Marks.Clip Then g.SetClip(Chart.ChartRect)
            Using f = Marks.Font.Make(), fb As New SolidBrush(Marks.Font.Color), ap = Marks.Arrow.MakePen()
                For i = 0 To Count - 1
                    Dim e As New GetSeriesMarkEventArgs(i, Math.Round(YValues(i), 2).ToString())
                    RaiseEvent GetSeriesMark(Me, e)
                    If String.IsNullOrEmpty(e.MarkText) Then Continue For
                    Dim x = CalcXPos(i), y = CalcYPos(i), sz = g.MeasureString(e.MarkText, f)
                    Dim r As New RectangleF(x - sz.Width / 2, y - 14 - sz.Height, sz.Width, sz.Height)
                    If Marks.Arrow.Visible Then g.DrawLine(ap, x, y, x, CInt(r.Bottom))
                    g.FillRectangle(Brushes.White, r)
                    g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
                    g.DrawString(e.MarkText, f, fb, r.Location)
                Next
            End Using
            g.Restore(state)
        End Sub
    End Class

    Public Class FastLine
        Inherits Series
        Public ReadOnly LinePen As New ChartPen

        Public Sub New(Optional c As Chart = Nothing)
            MyBase.New(c)
        End Sub

        Friend Overrides Sub Draw(g As Graphics)
            Using p = LinePen.MakePen()
                For i = 1 To Count - 1
                    p.Color = Item(i).Color
                    g.DrawLine(p, CalcXPos(i - 1), CalcYPos(i - 1), CalcXPos(i), CalcYPos(i))
                Next
            End Using
            DrawMarks(g)
        End Sub
    End Class
End Namespace
