' Validates and commits edits in the well-survey grid, and handles the grid's context menu and
' survey report. The LeavingEdit handlers check the typed text against each column's range and set
' e.Cancel when it is out of range; for MD they also leave a message in cell.Tag.
' Cell_ValidationError reads that Tag, or uses a fixed text, to build the row's error description
' and shows it in RICHGRIDERROR. Cell_EditLeft then clears the error state and passes the value to
' ProcessCellEndEdit. Every grid handler returns at once while BuildingVirtualSurveys is set.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Snapshot folder, set in ShowReportForm and created by CheckDirExist before the cover
    ''' screenshot is written into it.
    ''' </summary>
    Private JpgPath As String

    ''' <summary>
    ''' Floating box that shows the current row error next to the failing cell; Cell_EditLeft hides
    ''' it again.
    ''' </summary>
    Friend WithEvents RICHGRIDERROR As System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' Checks the text being entered in an existing survey row before it is committed; setting
    ''' e.Cancel rejects the value.
    ''' </summary>
    Private Sub Cell_LeavingEdit(ByVal sender As Object, ByVal e As Xceed.Grid.LeavingEditEventArgs)
        ' Validate cell data before updating cell value
        ' Check number range

        If BuildingVirtualSurveys Then Exit Sub
        Try
            Dim cell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)
            Dim fieldName As String = cell.FieldName.ToUpper
            ' Reads the editor's raw text, so the value is a String; under Option Strict Off the
            ' comparisons below convert it to a number at run time, and non-numeric text throws
            ' into the Catch.
            Dim newValue As Object = e.CellEditorControl.Text
            ' The row index is used as an index into the curve's XSurvey list, so grid rows and
            ' survey items must be in the same order.
            Dim positionOnList As Integer = [GridWellData].DataRows.IndexOf(cell.ParentRow)
            Dim numSurveys As Integer = CurXSurveys.Item(GridWellData.Tag).XSurvey.Count
            Select Case fieldName
                Case "MD"
                    Dim minValue As Double = 0
                    Dim maxValue As Double = 0
                    Select Case positionOnList
                        Case 0 'first row
                            ' The first row is checked separately by CheckFirstRow, which gets the
                            ' old and the new value; none of the range checks below run for it.
                            CheckFirstRow(GridWellData.Tag, sender.value, e.NewValue)
                            Exit Sub
                        ' Last row: it has only a lower bound. With a previous MD of 1000,
                        ' entering 1000 is rejected and 1000.5 is accepted.
                        Case Is = numSurveys - 1
                            If numSurveys > 0 Then
                                minValue = CurXSurveys.Item(GridWellData.Tag).XSurvey.Item(positionOnList - 1).MD
                                If newValue <= minValue Then
                                    ' The message is kept in the cell's Tag so that
                                    ' Cell_ValidationError can show it as the row error.
                                    cell.Tag = "MD must be greater than " & minValue & "."
                                    e.Cancel = True
                                End If
                            End If
                        ' Middle rows must lie strictly between their neighbours. With neighbours
                        ' 1000 and 1100, 1050 passes, while 1100 fails with "1000.00 < MD <
                        ' 1100.00".
                        Case Else ' Default case
                            If positionOnList > 0 Then
                                minValue = CurXSurveys.Item(GridWellData.Tag).XSurvey.Item(positionOnList - 1).MD
                            Else
                                minValue = 0
                            End If
                            If positionOnList + 1 <= numSurveys - 1 Then
                                maxValue = CurXSurveys.Item(GridWellData.Tag).XSurvey.Item(positionOnList + 1).MD
                            Else
                                ' Used when the next index would be past the end of the list; the
                                ' last survey's MD becomes the upper bound.
                                maxValue = CurXSurveys.Item(GridWellData.Tag).XSurvey.Item(numSurveys - 1).MD
                            End If
                            If newValue <= minValue Or newValue >= maxValue Then
                                ' Range out of bounds.
                                cell.Tag = "MD must be within the range : " & Format(minValue, "0.00") & " < MD < " & Format(maxValue, "0.00") & "."
                                e.Cancel = True
                            End If
                    End Select
                ' No Tag is set for these columns; Cell_ValidationError supplies fixed range texts
                ' for them instead.
                Case "INC"
                    If newValue < 0 Or newValue > 180 Then
                        ' Range out of bounds.
                        e.Cancel = True
                    End If
                Case "AZMDISPLAY"
                    ' Non-numeric azimuth text is let through without a range check.
                    If IsNumeric(newValue) Then
                        If newValue < 0 Or newValue > 360 Then
                            e.Cancel = True
                        End If
                    End If

                Case "AZM"
                    If newValue < 0 Or newValue > 360 Then
                        e.Cancel = True
                    End If
                Case "NS", "EW"
                    If newValue < -20000 Or newValue > 20000 Then
                        e.Cancel = True
                    End If
                Case "ABSOLUTETVD"
                    If newValue < -10000 Or newValue > 50000 Then
                        e.Cancel = True
                    End If
                Case "NOTUSE", "NOTUSED"
                    ' The default button is No, so pressing Enter without choosing keeps the
                    ' survey out of the Not Used list.
                    Dim rs = MessageBox.Show("Are you sure you want to put this survey into the list of ""Not Used"" surveys?", _
                    "Register ""Not Used"" Survey", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If rs = Windows.Forms.DialogResult.No Then
                        e.Cancel = True
                    End If
            End Select
        Catch ex As Exception
            ' On any exception the edit is not canceled; the error is logged and only shown in
            ' debug mode.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_LeavingEdit")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same checks for the insert row, limited to MD, Inc and Azm.
    ''' </summary>
    Private Sub InsertCell_LeavingEdit(ByVal sender As Object, ByVal e As Xceed.Grid.LeavingEditEventArgs)
        ' Validate cell data before updating cell value
        ' Check number range

        If BuildingVirtualSurveys Then Exit Sub
        Try
            Dim cell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)
            Dim fieldName As String = cell.FieldName.ToUpper
            Dim newValue As Object = e.CellEditorControl.Text
            Dim numSurveys As Integer = CurXSurveys.Item(GridWellData.Tag).XSurvey.Count
            Select Case fieldName
                Case "MD"
                    ' The last list item is treated as the row being entered, so MD is compared
                    ' with the item before it. With MDs 500, 600 and the new row, numSurveys is 3
                    ' and the minimum is 600. Below two surveys there is no MD check.
                    If numSurveys >= 2 Then
                        Dim minValue As Double = CurXSurveys.Item(GridWellData.Tag).XSurvey.Item(numSurveys - 2).MD
                        If newValue <= minValue Then
                            cell.Tag = "MD must be greater than " & minValue & "."
                            e.Cancel = True
                        End If
                    End If
                Case "INC"
                    If newValue < 0 Or newValue > 180 Then
                        e.Cancel = True
                    End If
                Case "AZM"
                    If newValue < 0 Or newValue > 360 Then
                        e.Cancel = True
                    End If
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "InsertCell_LeavingEdit")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a rejected value into a row error description and shows it beside the cell.
    ''' </summary>
    Private Sub Cell_ValidationError(ByVal sender As Object, ByVal e As Xceed.Grid.CellValidationErrorEventArgs)
        ' Display error message when data is invalid

        If BuildingVirtualSurveys Then Exit Sub
        Try
            ' For curve types 3 and 4 the cell is made read-only and no message is shown.
            If indexCurveTypeInDataGrid = 3 Or indexCurveTypeInDataGrid = 4 Then
                sender.ReadOnly = True
                Exit Sub
            End If

            Dim cell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)
            Dim fieldName As String = cell.FieldName.ToUpper
            Dim newValue As Object = cell.Value
            Select Case fieldName
                Case "MD"
                    ' Set error description
                    cell.ParentRow.ErrorDescription = cell.Tag ' set here
                    ' Keep current edit
                    e.CancelEdit = False
                Case "INC"
                    cell.ParentRow.ErrorDescription = "Inc value must be in range: 0 <= Inc <= 180"
                    e.CancelEdit = False
                Case "AZM", "AZMDISPLAY"
                    cell.ParentRow.ErrorDescription = "Azm value must be in range: 0 <= Azm <= 360"
                    e.CancelEdit = False
                Case "NS"
                    cell.ParentRow.ErrorDescription = "NS value must be in range: -20000 <= NS <= 20000"
                    e.CancelEdit = False
                Case "EW"
                    cell.ParentRow.ErrorDescription = "EW value must be in range: -20000 <= EW <= 20000"
                    e.CancelEdit = False
                Case "ABSOLUTETVD"
                    cell.ParentRow.ErrorDescription = "TVD value must be in range: -10000 <= TVD <=50000"
                    e.CancelEdit = False
            End Select

            ' Each matched column sets CancelEdit to False; for any other column the flag keeps
            ' whatever value the event brought.
            If Not e.CancelEdit Then
                Dim strErr As String
                strErr = cell.ParentRow.ErrorDescription & "; make your correction in the grid cell and press ENTER."
                cell.ParentRow.ErrorDescription = strErr
                RICHGRIDERROR.Text = strErr
                RICHGRIDERROR.Width = 700
                RICHGRIDERROR.Height = 25
                ' Places the box at the cell's right edge, one box height above the cell's top,
                ' converted from row to grid coordinates.
                RICHGRIDERROR.Location = cell.ParentRow.ClientPointToGrid(New Point(cell.ClientRectangle.X + cell.ClientRectangle.Width, cell.ClientRectangle.Top - RICHGRIDERROR.Height))
                RICHGRIDERROR.Visible = True
                RICHGRIDERROR.BringToFront()
            Else
                RICHGRIDERROR.Visible = False
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_ValidationError")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after a cell edit ends: it clears the row error and pushes changed values into the
    ''' survey data.
    ''' </summary>
    Private Sub Cell_EditLeft(ByVal sender As Object, ByVal e As Xceed.Grid.EditLeftEventArgs)
        ' Verify that a new value was not being expected
        ' Reset error description

        If BuildingVirtualSurveys Then Exit Sub

        ' Ignore errors if cell belongs to Entered and Calculated survey
        If indexCurveTypeInDataGrid = 3 Or indexCurveTypeInDataGrid = 4 Then
            sender.ReadOnly = True
            Exit Sub
        End If

        Dim theCell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)

        Try
            theCell.ParentRow.ResetErrorDescription()
            ' When Tag and Value have the same kind and are equal, nothing is processed; Finally
            ' still clears the Tag and hides the box.
            If (TypeOf theCell.Tag Is String) = (TypeOf theCell.Value Is String) AndAlso theCell.Tag = theCell.Value Then
                Return
            End If

            ' Update cell with newValue

            Dim positionOnList As Integer = [GridWellData].DataRows.IndexOf(theCell.ParentRow)
            ' The curve key comes from curGridRow.Tag and the field name is upper-cased, the same
            ' form the validation handlers use.
            ProcessCellEndEdit(curGridRow.Tag, theCell.FieldName.ToUpper, positionOnList, sender.value)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_EditLeft")
        Finally
            ' Clearing the Tag here stops an old MD message from being shown for a later edit of
            ' this cell.
            theCell.Tag = Nothing
            RICHGRIDERROR.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Clears the error state of an insert-row cell after editing.
    ''' </summary>
    Private Sub InsertCell_EditLeft(ByVal sender As Object, ByVal e As Xceed.Grid.EditLeftEventArgs)
        ' Verify that a new value was not being expected
        ' Reset error description
        If BuildingVirtualSurveys Then Exit Sub

        Try
            Dim theCell As Xceed.Grid.Cell = CType(sender, Xceed.Grid.Cell)
            theCell.Tag = ""
            theCell.ParentRow.ErrorDescription = ""
            theCell.ParentRow.ResetErrorDescription()
            ' Leaving the Azm column ends the edit of the whole row.
            If theCell.ParentColumn.FieldName = "Azm" Then theCell.ParentRow.EndEdit()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "InsertCell_EditLeft")
        End Try
    End Sub

    ''' <summary>
    ''' A CurveID of 0 means the curve shown in the grid, or indexCurrentCurve for curve type 3.
    ''' Magnetics are calculated before the curve is passed to the report form.
    ''' </summary>
    Private Sub ShowReportForm(ByVal CurveID As Integer)
        CheckSecurity()
        Try
            With frmSurveyReport
                If CurveID = 0 Then
                    Select Case indexCurveTypeInDataGrid
                        Case Is = 3
                            CalculateMagneticsForCurve(indexCurrentCurve)
                            .Curve = CurXSurveys.Item(indexCurrentCurve)
                        Case Else
                            CalculateMagneticsForCurve(GridWellData.Tag)
                            .Curve = CurXSurveys.Item(GridWellData.Tag)
                    End Select
                Else
                    CalculateMagneticsForCurve(CurveID)
                    .Curve = CurXSurveys.Item(CStr(CurveID))
                End If
                ' The cover image is captured with the view's buttons hidden by HideButtons(0) and
                ' shown again by HideButtons(1) after TV8.ScreenShot.
                Dim StrImagePath As String = ApplicationPath & "\Snapshots\LastCoverSnapshot.bmp"
                JpgPath = ApplicationPath & "\SnapShots"
                CheckDirExist(JpgPath)

                HideButtons(0)
                RenderTV(0, True)
                RenderTV(0, True)
                RenderTV(0, True)
                TV8.ScreenShot(StrImagePath)
                HideButtons(1)
            End With
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ShowReportForm")
        End Try

        ' A separate Try lets the dialog still open when the snapshot step failed. Finally
        ' disposes the form even when ShowDialog throws.
        Try
            ReleaseMemory()
            frmSurveyReport.ShowDialog()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            frmSurveyReport.Dispose()
            frmSurveyReport = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This sub is executed when you click on an item from Grid context menu
    ''' </summary>
    ''' <param name="sender">The object that fired this event</param>
    ''' <param name="e">The standard eventArgs</param>
    ''' <remarks></remarks>
    Private Sub mnuGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddSurvey.Click, InsertSurvey.Click, DeleteSurvey.Click, GenerateReport.Click, ResetColumns.Click
        Try
            Dim strSender As String
            strSender = sender.name.ToString
            ' The menu action is chosen by the sender control's Name.
            Select Case strSender
                Case "mnuGridManager"
                    SaveGridSettings()
                    Dim frm1 As New GridManager
                    frm1.ShowDialog()
                Case "AddSurvey"
                    ' GridDataChange gets the same arguments for add, delete and insert, except
                    ' the fourth: 0 adds, 1 deletes, 2 inserts.
                    GridDataChange(GridWellData, 1, GridWellData.Tag, 0, -1, 0, 0)
                Case "DeleteSurvey"
                    GridDataChange(GridWellData, 1, GridWellData.Tag, 1, -1, 0, 0)
                Case "InsertSurvey"
                    GridDataChange(GridWellData, 1, GridWellData.Tag, 2, -1, 0, 0)
                Case "GenerateReport"
                    RunReportViewer(0)
                ' Clears the saved grid settings and overwrites the template file with the default
                ' grid. The path comes from GetSetting, with GridTemplateFile as the fallback. The
                ' grid is then reformatted from that file.
                Case "ResetColumns"
                    CurProject.GridSettings = ""
                    Dim strFileLabel As String = GetSetting(strAppName, "Templates", "Grid Template", GridTemplateFile)
                    File.Copy(DefaultGridPath, strFileLabel, True)
                    FormatGrid(False, strFileLabel)
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in mnuGrid_Click")
        End Try
    End Sub

End Class
