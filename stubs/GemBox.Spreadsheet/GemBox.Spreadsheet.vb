' Stand-in for GemBox.Spreadsheet: the types and members the survey report calls. The workbook
' itself is kept and written by EPPlus (OfficeOpenXml); rows and columns count from 0 as in GemBox.
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Namespace GemBox.Spreadsheet
    Public Class ExcelFile
        Private ReadOnly P As New ExcelPackage
        Public ReadOnly Property Worksheets As New ExcelWorksheetCollection(P)

        ''' <summary>
        ''' This always writes an xlsx package through EPPlus, whatever the extension, whereas
        ''' GemBox picks the format (xls, xlsx, csv and others) from the file name's extension.
        ''' </summary>
        Public Sub Save(fileName As String)
            P.SaveAs(New IO.FileInfo(fileName))
        End Sub
    End Class

    Public Class ExcelWorksheetCollection
        Private ReadOnly P As ExcelPackage
        Friend Sub New(p As ExcelPackage)
            Me.P = p
        End Sub
        Public Function Add(name As String) As ExcelWorksheet
            Return New ExcelWorksheet(P.Workbook.Worksheets.Add(name))
        End Function
    End Class

    Public Class ExcelWorksheet
        Private ReadOnly W As OfficeOpenXml.ExcelWorksheet
        Friend Sub New(w As OfficeOpenXml.ExcelWorksheet)
            Me.W = w
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return W.Name
            End Get
        End Property
        ''' <summary>
        ''' Here Cells is the range of A1 alone, so a Value, Style, Merged or border set on it
        ''' reaches only A1, whereas GemBox's Cells spans the whole sheet. Indexing from it counts
        ''' rows and columns from A1, as in GemBox.
        ''' </summary>
        Public ReadOnly Property Cells As CellRange
            Get
                Return New CellRange(W, "A1")
            End Get
        End Property
        Public ReadOnly Property Columns(index As Integer) As ExcelColumn
            Get
                Return New ExcelColumn(W.Column(index + 1))
            End Get
        End Property
        Public ReadOnly Property Rows(index As Integer) As ExcelRow
            Get
                Return New ExcelRow(W, index + 1)
            End Get
        End Property
        Public ReadOnly Property NamedRanges As NamedRangeCollection
            Get
                Return New NamedRangeCollection(W)
            End Get
        End Property
    End Class

    Public Class ExcelColumn
        Private ReadOnly C As OfficeOpenXml.ExcelColumn
        Friend Sub New(c As OfficeOpenXml.ExcelColumn)
            Me.C = c
        End Sub
        ' Excel counts a width in characters of 7 pixels plus 5 pixels of margin, at 96 dpi.
        Public Sub SetWidth(width As Double, unit As LengthUnit)
            C.Width = Math.Max(0, (width * 96 / 2.54 - 5) / 7)
        End Sub
    End Class

    Public Class ExcelRow
        Private ReadOnly W As OfficeOpenXml.ExcelWorksheet, R As Integer
        Friend Sub New(w As OfficeOpenXml.ExcelWorksheet, r As Integer)
            Me.W = w : Me.R = r
        End Sub
        Public Sub InsertEmpty(count As Integer)
            W.InsertRow(R, count)
        End Sub
    End Class

    Public Class NamedRangeCollection
        Private ReadOnly W As OfficeOpenXml.ExcelWorksheet
        Friend Sub New(w As OfficeOpenXml.ExcelWorksheet)
            Me.W = w
        End Sub
        Public Sub Add(name As String, range As CellRange)
            W.Names.Add(name, range.R)
        End Sub
    End Class

    Public NotInheritable Class ExcelColumnCollection
        Public Shared Function ColumnIndexToName(index As Integer) As String
            Return ExcelCellAddress.GetColumnLetter(index + 1)
        End Function
    End Class

    ' A range is kept as its A1 address, so that each one reads its own cells from EPPlus.
    Public Class CellRange
        Private ReadOnly W As OfficeOpenXml.ExcelWorksheet, A As String
        Friend Sub New(w As OfficeOpenXml.ExcelWorksheet, address As String)
            Me.W = w : A = address
        End Sub
        Friend ReadOnly Property R As ExcelRange
            Get
                Return W.Cells(A)
            End Get
        End Property
        Default Public ReadOnly Property Item(row As Integer, column As Integer) As ExcelCell
            Get
                Dim s = R.Start
                Return New ExcelCell(W, ExcelCellBase.GetAddress(s.Row + row, s.Column + column))
            End Get
        End Property
        Public Function GetSubrange(firstCell As String, lastCell As String) As CellRange
            Return New CellRange(W, firstCell & ":" & lastCell)
        End Function
        Public Function GetSubrangeAbsolute(firstRow As Integer, firstColumn As Integer, lastRow As Integer, lastColumn As Integer) As CellRange
            Return New CellRange(W, ExcelCellBase.GetAddress(firstRow + 1, firstColumn + 1, lastRow + 1, lastColumn + 1))
        End Function
        Public Property Value As Object
            Get
                Return R.Value
            End Get
            Set(v As Object)
                R.Value = v
            End Set
        End Property
        Public WriteOnly Property Formula As String
            Set(v As String)
                R.Formula = v.TrimStart("="c)
            End Set
        End Property
        Public WriteOnly Property Merged As Boolean
            Set(v As Boolean)
                R.Merge = v
            End Set
        End Property
        ' The style read from a range writes through to its cells; a style put on a range replaces theirs.
        Public Property Style As CellStyle
            Get
                Return New CellStyle(R)
            End Get
            Set(v As CellStyle)
                Dim cells = R
                cells.StyleID = 0
                v.ApplyTo(cells)
            End Set
        End Property
        Public Sub SetBorders(borders As MultipleBorders, color As Color, lineStyle As LineStyle)
            R.Style.Border.BorderAround(CType(lineStyle, ExcelBorderStyle), color)
        End Sub
    End Class

    Public Class ExcelCell
        Inherits CellRange
        Friend Sub New(w As OfficeOpenXml.ExcelWorksheet, address As String)
            MyBase.New(w, address)
        End Sub
    End Class

    ' A style keeps what is set on it, to be put on cells later, and writes it at once to the
    ' cells it was read from, if any.
    Public Class CellStyle
        Private ReadOnly Settings As New List(Of Action(Of ExcelStyle))
        Private ReadOnly Cells As ExcelRange

        Public Sub New()
        End Sub
        Friend Sub New(cells As ExcelRange)
            Me.Cells = cells
        End Sub
        Friend Sub Put(setting As Action(Of ExcelStyle))
            Settings.Add(setting)
            If Cells IsNot Nothing Then setting(Cells.Style)
        End Sub
        Friend Sub ApplyTo(range As ExcelRange)
            For Each setting In Settings
                setting(range.Style)
            Next
        End Sub

        Public WriteOnly Property NumberFormat As String
            Set(v As String)
                Put(Sub(s) s.Numberformat.Format = v)
            End Set
        End Property
        Public WriteOnly Property HorizontalAlignment As HorizontalAlignmentStyle
            Set(v As HorizontalAlignmentStyle)
                Put(Sub(s) s.HorizontalAlignment = CType(v, ExcelHorizontalAlignment))
            End Set
        End Property
        Public WriteOnly Property VerticalAlignment As VerticalAlignmentStyle
            Set(v As VerticalAlignmentStyle)
                Put(Sub(s) s.VerticalAlignment = CType(v, ExcelVerticalAlignment))
            End Set
        End Property
        Public ReadOnly Property Font As ExcelFont
            Get
                Return New ExcelFont(Me)
            End Get
        End Property
        Public ReadOnly Property Borders As CellBorders
            Get
                Return New CellBorders(Me)
            End Get
        End Property
        Public ReadOnly Property FillPattern As FillPattern
            Get
                Return New FillPattern(Me)
            End Get
        End Property
    End Class

    Public Class ExcelFont
        Public Const BoldWeight As Integer = 700
        Private ReadOnly S As CellStyle
        Friend Sub New(s As CellStyle)
            Me.S = s
        End Sub
        Public WriteOnly Property Color As Color
            Set(v As Color)
                S.Put(Sub(x) x.Font.Color.SetColor(v))
            End Set
        End Property
        Public WriteOnly Property Weight As Integer
            Set(v As Integer)
                S.Put(Sub(x) x.Font.Bold = v >= BoldWeight)
            End Set
        End Property
    End Class

    ' Borders of a style go round each of its cells.
    Public Class CellBorders
        Private ReadOnly S As CellStyle
        Friend Sub New(s As CellStyle)
            Me.S = s
        End Sub
        Public Sub SetBorders(borders As MultipleBorders, color As Color, lineStyle As LineStyle)
            S.Put(Sub(x)
                      For Each b In {x.Border.Top, x.Border.Bottom, x.Border.Left, x.Border.Right}
                          b.Style = CType(lineStyle, ExcelBorderStyle)
                          b.Color.SetColor(color)
                      Next
                  End Sub)
        End Sub
    End Class

    Public Class FillPattern
        Private ReadOnly S As CellStyle
        Friend Sub New(s As CellStyle)
            Me.S = s
        End Sub
        Public Sub SetSolid(color As Color)
            S.Put(Sub(x)
                      x.Fill.PatternType = ExcelFillStyle.Solid
                      x.Fill.BackgroundColor.SetColor(color)
                  End Sub)
        End Sub
    End Class

    Public Enum HorizontalAlignmentStyle
        Left = ExcelHorizontalAlignment.Left
        Right = ExcelHorizontalAlignment.Right
    End Enum
    Public Enum VerticalAlignmentStyle
        Center = ExcelVerticalAlignment.Center
    End Enum
    Public Enum LineStyle
        Thin = ExcelBorderStyle.Thin
        Medium = ExcelBorderStyle.Medium
    End Enum
    Public Enum MultipleBorders
        Outside
    End Enum
    Public Enum LengthUnit
        Centimeter
    End Enum
End Namespace
