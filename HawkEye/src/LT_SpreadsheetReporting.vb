Imports System.IO
Imports GemBox.Spreadsheet
Imports Surveys

''' <summary>Writes the real-time log tables: each as a CSV file in the job's CSV folder, or all as sheets of one workbook.</summary>
Public Module LT_SpreadsheetReporting

    ''' <summary>Writes Table to FolderRTJob\CSV\(TableName).csv: the column names, then one line per row.</summary>
    Public Sub WriteHeaderForCSVfile(ByVal Table As DataTable)
        If Table Is Nothing Then Exit Sub
        Dim Folder As String = FolderRTJob & "\CSV\"
        Directory.CreateDirectory(Folder)
        Using W As New StreamWriter(Folder & Table.TableName & ".csv")
            W.WriteLine(String.Join(",", Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each R As DataRow In Table.Rows
                W.WriteLine(String.Join(",", R.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes each table to a sheet of a workbook the user names, under a title with the well, the curve
    ''' and the data range and scope; outIndex returns the number of sheets written.
    ''' </summary>
    Friend Sub GEMRTLOGREPORTS(ByRef outIndex As Integer, ByVal Tables() As DataTable, ByVal XS As XSurv, ByVal Range As LT_Viewer.DataRange, ByVal Scope As LT_Viewer.DataScope)
        outIndex = 0
        If Tables Is Nothing OrElse Tables.Length = 0 Then Exit Sub
        Dim FileName As String = SaveDialog("xlsx", "EXPORTS", "XLSX", LT_Viewer.curJob.wellname, True, True, "", "Real-Time Log Report")
        If FileName = "" Then Exit Sub
        Dim Book As New ExcelFile
        For Each T As DataTable In Tables
            Dim Name As String = If(T.TableName = "", "Log", T.TableName)
            Dim ws As ExcelWorksheet = Book.Worksheets.Add(Left(Name, 28) & If(outIndex > 0, "_" & outIndex, ""))
            ws.Cells(0, 0).Value = LT_Viewer.curJob.wellname & " - " & If(XS Is Nothing, "", XS.Curvename)
            ws.Cells(1, 0).Value = Range.ToString.Replace("_", " ") & " / " & Scope.ToString
            For c As Integer = 0 To T.Columns.Count - 1
                ws.Cells(3, c).Value = T.Columns(c).ColumnName
                For r As Integer = 0 To T.Rows.Count - 1
                    If Not IsDBNull(T.Rows(r)(c)) Then ws.Cells(4 + r, c).Value = T.Rows(r)(c)
                Next
            Next
            outIndex += 1
        Next
        Book.Save(FileName)
    End Sub
End Module
