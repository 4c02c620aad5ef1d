' Lets the user view, save or load delimited text in the LASDATA box and turn its rows into
' drilling data. Before showing the form, the caller sets Ext for the file dialogs, and sets
' strCaller with HardlineID, or SurvCurve, to choose where an import goes. Opening a file reveals
' the Import button. Import parses rows through DataRows, then either replaces the hard line's
' TARGPOLY points or appends stations to SurvCurve and refreshes the 3-D view; blnResult then
' turns True and the form closes.
Imports System.IO
Imports Surveys

''' <summary>
''' Shows an exported text file (LAS, MMS, DIMMS, SAY, CSV) and saves it, or opens a CSV file and imports
''' its rows: MD, Inc, Azm into SurvCurve for the CSV importer, Easting, Northing into the points of
''' hard line HardlineID for the hard line importer.
''' </summary>
Public Class frmTextViewer
    Public Ext As String = "TXT"
    Public strCaller As String = ""
    Public Importer As clsLASGenerator
    Public SurvCurve As XSurv
    Public HardlineID As Integer = -1
    ''' <summary>
    ''' Set True just before closing after an import finishes without error; it stays False when no
    ''' usable rows are found.
    ''' </summary>
    Public blnResult As Boolean = False

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Using dlg As New SaveFileDialog With {.Filter = Ext & " files (*." & Ext & ")|*." & Ext & "|All files (*.*)|*.*", .DefaultExt = Ext}
            If dlg.ShowDialog(Me) = DialogResult.OK Then File.WriteAllText(dlg.FileName, LASDATA.Text)
        End Using
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Using dlg As New OpenFileDialog With {.Filter = Ext & " files (*." & Ext & ";*.TXT)|*." & Ext & ";*.TXT|All files (*.*)|*.*"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            LASDATA.Text = File.ReadAllText(dlg.FileName)
            btnImport.Visible = True
            btnImport.Enabled = True
        End Using
    End Sub

    ''' <summary>The numbers of each data row, after the header lines; a row with fewer than Count numbers is skipped.</summary>
    Private Function DataRows(ByVal Count As Integer) As List(Of Double())
        Dim rows As New List(Of Double())
        ' A non-numeric header count skips nothing; rows before this index are never parsed.
        Dim skip As Integer = If(IsNumeric(txtHeaderLines.Text), CInt(txtHeaderLines.Text), 0)
        Dim lines() As String = LASDATA.Lines
        For i As Integer = skip To lines.Length - 1
            ' Commas, semicolons, tabs and spaces all separate fields and empty pieces are
            ' dropped, so "1300, 9;45" yields three fields.
            Dim parts() As String = lines(i).Split(New Char() {","c, ";"c, vbTab(0), " "c}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length < Count Then Continue For
            Dim values(Count - 1) As Double
            Dim ok As Boolean = True
            For j As Integer = 0 To Count - 1
                ' Invariant culture expects a dot as decimal point; columns past Count are
                ' ignored, and one failed field drops the whole row.
                ok = ok AndAlso Double.TryParse(parts(j), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, values(j))
            Next
            If ok Then rows.Add(values)
        Next
        Return rows
    End Function

    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Try
            If strCaller = "Hardline" Then
                Dim rows = DataRows(2)
                If rows.Count = 0 Then Exit Sub
                Dim ds As New Dataset_Target
                Dim ta As New Dataset_TargetTableAdapters.TARGPOLYTableAdapter
                ta.FillByTargIDAsc(ds.TARGPOLY, HardlineID)
                ' Existing points are only marked deleted, so the single Update below removes them
                ' and inserts the new list together.
                For Each r As DataRow In ds.TARGPOLY.Rows
                    r.Delete()
                Next
                For i As Integer = 0 To rows.Count - 1
                    Dim r As DataRow = ds.TARGPOLY.NewRow
                    r("TARG ID") = HardlineID
                    ' Points are numbered from 1 in file order.
                    r("ORDER") = i + 1
                    r("Easting") = rows(i)(0)
                    r("Northing") = rows(i)(1)
                    ds.TARGPOLY.Rows.Add(r)
                Next
                ta.Update(ds.TARGPOLY)
            ElseIf SurvCurve IsNot Nothing Then
                Dim rows = DataRows(3)
                ' With no usable rows the form stays open and nothing changes.
                If rows.Count = 0 Then Exit Sub
                For Each r As Double() In rows
                    SurvCurve.InsertRowWithoutIndex(r(0), r(1), r(2), 0, DefaultSurveyTool)
                Next
                ' The view and grids refresh once, after every row is inserted.
                LT_Viewer.frm3D.ReloadSpecificCurve(CInt(SurvCurve.SurveyID), 0, -1, "MD", True, True)
                LT_Viewer.frm3D.FillGrids(CInt(SurvCurve.SurveyID))
            End If
            blnResult = True
            Me.Close()
        Catch ex As Exception
            ' On failure the form stays open and blnResult keeps its value.
            LogException(ex, "", "")
            MessageBox.Show(ex.Message, Me.Text)
        End Try
    End Sub

End Class
