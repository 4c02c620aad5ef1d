' Stand-in for Microsoft.Office.Interop.Excel. Excel is a host program that is not here: a workbook
' holds its sheets and the cells written to them in memory. Application carries Excel's ProgId, so
' that CreateObject("Excel.Application") finds it.
Namespace Microsoft.Office.Interop.Excel
    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As New Sheets
    End Class

    Public Class Sheets
        Private ReadOnly List As New List(Of Worksheet)
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        ' Sheets count from 1, as in Excel.
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return List(index - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Values As New Dictionary(Of String, Object)
        Public Property Name As String
        Public ReadOnly Property Cells As New Range(Me, 1)
        Public ReadOnly Property Rows As New Range(Me, 1048576)
    End Class

    ' A range stands at a cell of its sheet; Count is the number of rows it spans.
    Public Class Range
        Private ReadOnly Sheet As Worksheet, Row As Integer, Column As Integer
        Public ReadOnly Property Count As Integer
        Friend Sub New(sheet As Worksheet, count As Integer, Optional row As Integer = 1, Optional column As Integer = 1)
            Me.Sheet = sheet : Me.Count = count : Me.Row = row : Me.Column = column
        End Sub
        Default Public ReadOnly Property Item(rowIndex As Integer, columnIndex As Integer) As Range
            Get
                Return New Range(Sheet, 1, Row + rowIndex - 1, Column + columnIndex - 1)
            End Get
        End Property
        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                Sheet.Values.TryGetValue(Row & "," & Column, v)
                Return v
            End Get
            Set(v As Object)
                Sheet.Values(Row & "," & Column) = v
            End Set
        End Property
    End Class
End Namespace
