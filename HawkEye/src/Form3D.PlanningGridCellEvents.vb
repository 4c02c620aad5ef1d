' Handles cell events for the planning grid (GridControl1) and the survey insertion row, applies
' edited survey fields to the in-memory well surveys, and loads the planning grid's column
' template. A planning-cell edit runs in order: EnteringEdit rounds the value and stores it in Tag
' as a baseline, EditLeft snapshots the cell into the curPlanning* fields and, only if the value
' differs from that baseline, processes it now or defers it through Timer9. Insertion-row edits
' are limited to MD, Inc and Azm, range-checked in LeavingEdit, and passed to GridDataChange on
' RowInserted instead of keeping the grid row. ProcessCellEndEdit_Planning changes one survey
' field in CurXSurveys, then recalculates from the row before the edit and redraws the well path,
' casings and view.
Imports System.ComponentModel
Imports System.IO
Imports System.Math
Imports Ab3d.DXEngine
Imports System.Threading
Imports Microsoft.Win32
Imports System.Management
Imports System.Drawing.Drawing2D
Imports Ab3d
Imports System.Runtime.InteropServices

Imports Xceed

Imports Surveys
Imports ShineitProject
Imports ProLatPortable
Imports WorkWithWS2
Imports DMSInputer
Imports HawkEye.EllipseModule
Imports HawkEye.GeneralModule
Imports System.Threading.Thread
Imports System.Object

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Started by Cell_Planning_EditLeft with a 1 ms interval when blnThereIsAlign is False, so
    ''' cell-change processing runs after the edit event has returned instead of inside it.
    ''' </summary>
    Friend WithEvents Timer9 As System.Windows.Forms.Timer

    'for grid planning

    Private curPlanningCellValue As Object
    ''' <summary>
    ''' Snapshot of the cell just left, held in fields rather than locals so the values outlive
    ''' Cell_Planning_EditLeft when processing is deferred to Timer9.
    ''' </summary>
    Private curPlanningRowIndex As Integer
    Private curPlanningColIndex As Integer
    Private curPlanningFieldName As String
    ''' <summary>
    ''' Zero-based position of the clicked row among rows whose MULTDLSCURVe column is 1, counted up
    ''' to and including that row; -1 when none qualify.
    ''' </summary>
    Private curIndexPlan As Integer

#Region "GridPlanning Auto or Interpolate"

    ''' <summary>
    ''' Applies FormatXceedCell to every cell of every data row in GridControl1.
    ''' </summary>
    Private Sub FormatAllXceedCells()
        Dim r As Xceed.Grid.DataRow
        For Each r In GridControl1.DataRows
            Dim c As Xceed.Grid.Cell
            For Each c In r.Cells
                FormatXceedCell(c)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rounds a numeric value to two decimals (12.3456 becomes 12.35) and keeps the rounded value
    ''' in Tag as the baseline that Cell_Planning_EditLeft compares against to detect a real change.
    ''' </summary>
    Private Sub Cell_Planning_EnteringEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        Try
            If IsNumeric(sender.value) Then sender.value = Round(sender.value, 2)
            sender.tag = sender.value
        Catch ex As Exception
            LogException(ex)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' On a click in a planning row whose type (column 3) is neither "Tie in" nor "None", builds
    ''' ClassProjection from column 4's text, records the row index and plan position, and loads
    ''' that projection by its type.
    ''' </summary>
    Private Sub Cell_Planning_MouseDown(ByVal sender As Object, ByVal e As EventArgs)
        ' SW_Enabled is fixed at False here, so the GetInterval timing lines and the timing
        ' message box run only if it is changed.
        Dim SW_Enabled As Boolean = False
        Dim SW_time0 As DateTime = Now
        Dim SWStr = ""

        Try
            blnLoadingPlanCurve = True
            ' Rows not found in DataRows give -1 and end the handler; a row without a type value
            ' also ends it.
            Dim plRowIndex As Integer = GridControl1.DataRows.IndexOf(sender.ParentRow)
            If plRowIndex = -1 Then Exit Sub

            If GridControl1.DataRows(plRowIndex).Cells(3).Value Is Nothing Then Exit Sub
            Dim row As Xceed.Grid.DataRow = GridControl1.DataRows(plRowIndex)
            Dim sType = row.Cells(3).Value.ToString
            If (sType <> "Tie in" And sType <> "None") Then

                If row.Cells(4) Is Nothing OrElse row.Cells(4).Value Is Nothing Then
                    Exit Sub
                End If

                ClassProjection = New clsProjection(row.Cells(4).Value.ToString, "@")
                If SW_Enabled Then GetInterval("Initialize ClassProjection", SW_time0, SWStr)

                IndRowInGridPlanning = plRowIndex
                ' Starting at -1 makes the count zero-based; with MULTDLSCURVe values 1, 0, 1, 1
                ' in rows 0 to 3 and row 3 clicked, three matches leave curIndexPlan at 2.
                curIndexPlan = -1
                For ii = 0 To plRowIndex
                    If GridControl1.DataRows(ii).Cells(MULTDLSCURVe).Value.ToString = 1 Then
                        curIndexPlan += 1
                    End If
                Next
                If SW_Enabled Then GetInterval("Loop, curIndexPlan = " & curIndexPlan, SW_time0, SWStr)

                LoadCurrentProjection(row.Cells(3).Value.ToString)
                If SW_Enabled Then GetInterval("LoadCurrentProjection", SW_time0, SWStr)
            End If

            row = Nothing

            If SW_Enabled Then MessageBox.Show(SWStr)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in Cell_Planning_MouseDown")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Keeps the rejected edit open (CancelEdit False) and shows the reason as the row's error
    ''' text; for MD the text is whatever sits in the cell's Tag, such as the message
    ''' InsertCell_Planning_LeavingEdit writes there.
    ''' </summary>
    Private Sub Cell_Planning_ValidationError(sender As Object, e As Xceed.Grid.CellValidationErrorEventArgs)
        Try
            Dim c As Xceed.Grid.Cell
            c = CType(sender, Xceed.Grid.Cell)

            Select Case c.FieldName.ToUpper
                Case "MD"
                    c.ParentRow.ErrorDescription = CStr(c.Tag)
                    e.CancelEdit = False
                Case "INC"
                    c.ParentRow.ErrorDescription = "Inc value must be in range: 0 <= Inc <= 180"
                    e.CancelEdit = False
                Case "AZM"
                    c.ParentRow.ErrorDescription = "Azm value must be in range: 0 <= Azm <= 360"
                    e.CancelEdit = False
            End Select
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in Cell_Planning_ValidationError")
        End Try
    End Sub
    ''' <summary>
    ''' Runs after a planning cell edit ends: snapshots the cell, commits the row, and passes the
    ''' change on only when the value differs from the baseline stored in Tag at EnteringEdit.
    ''' </summary>
    Private Sub Cell_Planning_EditLeft(ByVal sender As Object, ByVal e As Xceed.Grid.EditLeftEventArgs)
        Try
            ' Row deletions also fire this handler; it does nothing while blnDeletingPlanRows is
            ' set.
            If blnDeletingPlanRows Then Exit Sub

            Dim c As Xceed.Grid.Cell
            c = CType(sender, Xceed.Grid.Cell)
            If c Is Nothing Then Exit Sub
            If c.ParentRow Is Nothing Then Exit Sub
            c.ParentRow.ErrorDescription = ""

            ' The snapshot is taken before EndEdit so the fields hold this cell's identity
            ' whichever processing path follows.
            curPlanningCellValue = c.Value
            curPlanningRowIndex = GridControl1.DataRows.IndexOf(c.ParentRow)
            curPlanningColIndex = c.ParentColumn.Index
            curPlanningFieldName = c.ParentColumn.FieldName


            TextOrCombobox = "Text"
            c.ParentRow.EndEdit()
            ' Only numeric values are compared with the baseline; a non-numeric value always goes
            ' on to processing.
            If IsNumeric(c.Value) Then
                If CDbl(c.Value) = CDbl(c.Tag) Then Exit Sub
            End If

            ' When blnThereIsAlign is False the change waits for Timer9's tick; otherwise it is
            ' processed immediately with the snapshot values.
            If blnThereIsAlign = False Then
                Timer9.Interval = 1
                Timer9.Enabled = True
                Timer9.Start()
            Else
                If TextOrCombobox = "Text" Then
                    ProcessCellChanged(curPlanningCellValue, curPlanningRowIndex, curPlanningColIndex, curPlanningFieldName)
                ElseIf TextOrCombobox = "Combobox" Then
                    ProcessXceedComboboxChanged()
                End If
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies planning-cell formatting whenever a cell's value changes.
    ''' </summary>
    Private Sub Cell_Planning_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim c As Xceed.Grid.Cell
            c = CType(sender, Xceed.Grid.Cell)
            FormatXceedCell(c)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Formats a well-data cell on each value change, skipped while BuildingVirtualSurveys or
    ''' blnDeletingRows is set.
    ''' </summary>
    Private Sub Cell_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If BuildingVirtualSurveys Then Exit Sub
            If blnDeletingRows Then Exit Sub
            Dim c As Xceed.Grid.Cell
            c = CType(sender, Xceed.Grid.Cell)
            FormatGridWellDataCell(c)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_ValueChanged")
        End Try
    End Sub
    ''' <summary>
    ''' The insertion row is never kept: a missing MD, Inc or Azm removes it outright, and a
    ''' complete one is also removed after its values go to GridDataChange for the well whose ID is
    ''' in GridWellData.Tag.
    ''' </summary>
    Private Sub insertionRow1_Planning_RowInserted(ByVal sender As Object, ByVal e As Xceed.Grid.RowInsertedEventArgs)
        Dim curIDWell As Double
        If Convert.IsDBNull(CType(e.DataRow, Xceed.Grid.CellRow).Cells("MD").Value) Then
            e.DataRow.Remove()
            Exit Sub
        End If
        ' curIDWell receives the MD value of the new row.
        curIDWell = CType(e.DataRow, Xceed.Grid.CellRow).Cells("MD").Value

        Dim curInc As Double
        If Convert.IsDBNull(CType(e.DataRow, Xceed.Grid.CellRow).Cells("Inc").Value) Then
            e.DataRow.Remove()
            Exit Sub
        End If
        curInc = CType(e.DataRow, Xceed.Grid.CellRow).Cells("Inc").Value

        Dim curAzm As Double
        If Convert.IsDBNull(CType(e.DataRow, Xceed.Grid.CellRow).Cells("Azm").Value) Then
            e.DataRow.Remove()
            Exit Sub
        End If
        curAzm = CType(e.DataRow, Xceed.Grid.CellRow).Cells("Azm").Value

        e.DataRow.Remove()
        GridDataChange(GridWellData, 1, GridWellData.Tag, 0, curIDWell, curInc, curAzm)

    End Sub
    ''' <summary>
    ''' Makes only the MD, Inc and Azm insertion cells editable (field names compared upper-cased);
    ''' every other field becomes read-only when clicked.
    ''' </summary>
    Private Sub InsertCell_Planning_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Myfield As String
        Try
            Myfield = sender.fieldname.ToString.ToUpper
            Select Case Myfield
                Case "MD", "INC", "AZM"
                    sender.ReadOnly = False
                Case Else
                    sender.ReadOnly = True
            End Select
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in ReadAndUpdateSurvey")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the cell's message in Tag and the row's error text on leaving edit, so an earlier
    ''' rejection does not stay on display.
    ''' </summary>
    Private Sub InsertCell_Planning_EditLeft(ByVal sender As Object, ByVal e As Xceed.Grid.EditLeftEventArgs)
        Dim c As Xceed.Grid.Cell
        c = CType(sender, Xceed.Grid.Cell)
        c.Tag = ""
        c.ParentRow.ErrorDescription = ""
    End Sub
    ''' <summary>
    ''' Applies one edited field of row curIndexRow to the CurXSurveys entry keyed by the well ID as
    ''' a string, then recalculates and redraws that well.
    ''' </summary>
    Public Sub ProcessCellEndEdit_Planning(ByVal WellID As Long, ByVal strFieldName As String, ByVal curIndexRow As Integer, ByVal CellValue As Object)
        Dim curWellID = WellID
        Dim index As Integer
        Dim NField As String
        Dim curXSurvey As XSurv
        Dim curSize As Long
        curSize = CurXSurveys(CStr(curWellID)).XSurvey.Count
        Try
            NField = strFieldName
            Select Case NField
                Case "MD"
                    Dim curMD, curInc, curAzm As Double
                    curMD = 0 : curInc = 0 : curAzm = 0
                    Dim curtype As String = ""
                    Dim curBaha As Integer = 0

                    Dim LastIndexofSurvey = CurXSurveys(CStr(curWellID)).XSurvey.Count - 1

                    ' Only a row past the last survey adds data here: the new survey copies the
                    ' last survey's Inc, Azm, Type and BHA number, and its MD is the cell value
                    ' when greater than the last MD, else last MD plus Whatunit(); e.g. last MD
                    ' 1000 and cell 990 give 1000 + Whatunit().
                    If curIndexRow > LastIndexofSurvey Then
                        Dim Lastsur As Survey
                        Lastsur = CurXSurveys(CStr(curWellID)).XSurvey(LastIndexofSurvey)
                        If CellValue <= Lastsur.MD Then
                            curMD = Lastsur.MD + Whatunit()
                        Else
                            curMD = CellValue
                        End If
                        curInc = Lastsur.Inc
                        curAzm = Lastsur.Azm
                        curtype = Lastsur.Type
                        curBaha = CInt(Lastsur.BHAno)
                        CurXSurveys(CStr(curWellID)).AddRow(curMD, curInc, curAzm, curBaha, curtype, "", "")
                        Lastsur = Nothing
                    End If

                Case "BHANO"
                    ' Copies the new BHA number onto every survey after the edited row, from
                    ' curIndexRow + 1 to the end; the edited row itself is not set in this loop.
                    For index = curIndexRow + 1 To curSize - 1
                        Dim survey = CurXSurveys(CStr(curWellID)).XSurvey(index)
                        survey.BHAno = CellValue
                        survey = Nothing
                    Next index
                Case "TYPE"
                    For index = curIndexRow + 1 To curSize - 1
                        CurXSurveys(CStr(curWellID)).XSurvey(index).Type = CellValue
                    Next index
                    ' Resetting Ellipse_Flag to 0 marks the well's ellipses for rebuilding after
                    ' the type change.
                    CurXSurveys(CStr(curWellID)).Ellipse_Flag = 0
                Case "TVD", "NS", "EW"
                    ' Tie-in values change only from row 0; all three of TVD, NS and EW are reread
                    ' from curGridRow whichever one was edited.
                    If curIndexRow = 0 Then
                        curXSurvey = CurXSurveys(CStr(curWellID))

                        curXSurvey.TieTVD = CDbl(CType(curGridRow, Xceed.Grid.CellRow).Cells("TVD").Value)
                        curXSurvey.TieNS = CDbl(CType(curGridRow, Xceed.Grid.CellRow).Cells("NS").Value)
                        curXSurvey.TieEW = CDbl(CType(curGridRow, Xceed.Grid.CellRow).Cells("EW").Value)
                        ' First-survey position is the tie offset added to the well's origin, e.g.
                        ' Easting 5000 and TieEW 20 give FirstSurveyEasting 5020.
                        curXSurvey.FirstSurveyEasting = curXSurvey.TieEW + curXSurvey.Easting
                        curXSurvey.FirstSurveyNorthing = curXSurvey.TieNS + curXSurvey.Northing
                        curXSurvey = Nothing
                        ' Saves the tie-in to the survinfo table: fills it for this well, edits
                        ' the first returned row and writes it back, so a survinfo row must exist
                        ' for the well.
                        SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
                        SurvinfoTableAdapter.ClearBeforeFill = True
                        SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, CInt(curWellID))
                        Dim curainsurvinfo As DataRow
                        curainsurvinfo = DataSet_Target.survinfo.Rows(0)
                        curainsurvinfo("TIE_IN_TVD") = CType(curGridRow, Xceed.Grid.CellRow).Cells("TVD").Value
                        curainsurvinfo("TIE_IN_NS") = CType(curGridRow, Xceed.Grid.CellRow).Cells("NS").Value
                        curainsurvinfo("TIE_IN_EW") = CType(curGridRow, Xceed.Grid.CellRow).Cells("EW").Value
                        SurvinfoTableAdapter.Update(DataSet_Target.survinfo)
                        curainsurvinfo = Nothing
                    End If

                Case "COMMENT"
                    ' A survey with no annotation (IndexOfAnno -1) and a non-blank comment gets
                    ' one created first; IndexOfAnno is then read again so the new annotation is
                    ' updated below.
                    If CurXSurveys(CStr(curWellID)).XSurvey(curIndexRow).IndexOfAnno = -1 Then
                        Dim s = CurXSurveys(CStr(curWellID)).XSurvey(curIndexRow).Comment
                        If s IsNot Nothing Then
                            If s.Trim <> "" Then
                                AddOneCommentToAnnotationTable(CurXSurveys(CStr(curWellID)).IndexCurve, curIndexRow)
                            End If
                        End If
                    End If

                    index = CInt(CurXSurveys(CStr(curWellID)).XSurvey(curIndexRow).IndexOfAnno)

                    If (index <> -1) Then
                        ' Updates the annotation text, rebuilds its 3D text, turns the well's
                        ' comment meshes on and records that comments are shown.
                        DataSet_Target.AnnotationForCurves.Rows(index)("Content") = CellValue
                        Create3DTextForAnnoOrComment(index, True, 0)
                        OnOfCurveCommentMeshes(CInt(curWellID), True, False)
                        CurXSurveys(CStr(curWellID)).TurnOnComments = 1
                    End If
            End Select

            ' Recalculation starts one row before the edit, or at 0 for the first row, e.g. an
            ' edit in row 5 recalculates from row 4 to the last survey.
            Dim fromId = 0
            If curIndexRow = 0 Then
                fromId = 0
            Else
                fromId = curIndexRow - 1
            End If

            ' Calculate survey and tie-in (if at 1st index), then draw
            Xsurveycalculation(fromId, CurXSurveys(CStr(curWellID)), CurXSurveys(CStr(curWellID)).XSurvey.Count - 1, False, True)
            CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, CInt(curWellID), False, False, False, fromId, False)
            CreateXCasings(CurProject.Project_ID, CInt(curWellID), False)
            RenderTV(0, True)
            ' Ellipses are flagged for rebuilding and the well marked modified after every
            ' processed edit.
            CurXSurveys(CStr(curWellID)).Ellipse_Flag = 0
            CurXSurveys(CStr(curWellID)).IsModified = True
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in ProcessCellEndEdit")
        End Try
    End Sub
    ''' <summary>
    ''' Checks the insertion-cell editor text before it is committed; non-numeric text passes
    ''' unchecked, and a failed check cancels leaving the edit.
    ''' </summary>
    Private Sub InsertCell_Planning_LeavingEdit(ByVal sender As Object, ByVal e As Xceed.Grid.LeavingEditEventArgs)
        Dim c As Xceed.Grid.Cell
        c = CType(sender, Xceed.Grid.Cell)
        Dim strFieldName As String
        strFieldName = c.FieldName.ToUpper

        Dim cellVal As Object = e.CellEditorControl.Text
        If Not IsNumeric(cellVal) Then Exit Sub
        ' The well whose surveys are checked is the one whose ID is stored in GridWellData.Tag.
        Dim curCountSurvey = CurXSurveys(CStr(GridWellData.Tag)).XSurvey.Count
        Select Case strFieldName
            Case "MD"
                Dim MDLastSurvey = CurXSurveys(CStr(GridWellData.Tag)).XSurvey(curCountSurvey - 1).MD
                ' MD must be strictly greater than the last survey's MD; with a last MD of 1500,
                ' typing 1500 cancels and stores the message in Tag for the row error.
                If cellVal <= MDLastSurvey Then
                    c.Tag = "MD must be greater than " & MDLastSurvey & "."
                    CType(e, System.ComponentModel.CancelEventArgs).Cancel = True
                End If
            Case "INC"

                ' Inc is accepted from 0 to 180 and Azm from 0 to 360, both ends inclusive.
                If cellVal < 0 Or cellVal > 180 Then
                    CType(e, System.ComponentModel.CancelEventArgs).Cancel = True
                End If
            Case "AZM"
                If cellVal < 0 Or cellVal > 360 Then
                    CType(e, System.ComponentModel.CancelEventArgs).Cancel = True
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Always reads DefaultGridPlanPath whatever TmpFile is passed, then copies each non-empty
    ''' column setting into HeadCol_Planning at the same index; empty or Nothing entries leave that
    ''' header unchanged.
    ''' </summary>
    Public Sub GridHeader_Planning(ByVal TmpFile As String)
        TmpFile = DefaultGridPlanPath
        OpenGridTemplateFile_Planning(TmpFile)
        For i = 0 To ColumnSetting_Planning.GetUpperBound(0)
            If ColumnSetting_Planning(i) IsNot Nothing Then
                If ColumnSetting_Planning(i) <> "" Then
                    HeadCol_Planning(i) = ColumnSetting_Planning(i)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads the template line by line: blank lines are skipped, lines starting with a backtick
    ''' fill GridSetting_Planning and all others fill ColumnSetting_Planning, each in file order
    ''' from index 0. An empty path or missing file reads nothing and leaves both arrays unchanged.
    ''' </summary>
    Private Sub OpenGridTemplateFile_Planning(ByVal Myfile As String)
        Dim TextLine As String
        Dim ColCount As Integer
        Dim GridCount As Integer

        Dim objReader As StreamReader = Nothing
        Try
            If Myfile = "" Then Exit Sub
            With My.Computer.FileSystem
                If .FileExists(Myfile) Then
                    objReader = .OpenTextFileReader(Myfile)
                Else
                    Exit Sub
                End If
            End With
            With objReader
                ColCount = 0
                GridCount = 0
                Do While Not .EndOfStream
                    TextLine = .ReadLine
                    If TextLine <> "" AndAlso Not TextLine.StartsWith("`") Then
                        ColumnSetting_Planning(ColCount) = TextLine
                        ColCount = ColCount + 1
                    End If
                    If TextLine <> "" AndAlso TextLine.StartsWith("`") Then
                        GridSetting_Planning(GridCount) = TextLine
                        GridCount = GridCount + 1
                    End If
                Loop
                .Close()
            End With
        Catch ex As Exception
            LogException(ex)
            ' The reader is disposed before the copy below so the file is no longer held open;
            ' setting it to Nothing keeps the Finally block from disposing it a second time.
            If objReader IsNot Nothing Then objReader.Dispose() : objReader = Nothing
            Dim strDefaultGridTemplatePath As String = DefaultGridPlanPath
            ' If reading a non-default file fails, the settings are reloaded from the default
            ' template (path compared case-insensitively) and the default is copied over the
            ' failed file, so entries already read from the failed file may be overwritten.
            If Not String.Equals(Myfile, strDefaultGridTemplatePath, StringComparison.OrdinalIgnoreCase) Then
                OpenGridTemplateFile_Planning(strDefaultGridTemplatePath)
                System.IO.File.Copy(strDefaultGridTemplatePath, Myfile, True)
            End If
        Finally
            If objReader IsNot Nothing Then objReader.Dispose() : objReader = Nothing
        End Try
    End Sub
#End Region

End Class
