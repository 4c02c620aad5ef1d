' Controls editing of the survey grid cells and turns grid or clipboard input into new survey
' stations, targets and curves. The KeyDown, KeyUp, MouseDown and Click handlers do nothing while
' BuildingVirtualSurveys is set, and all except the InsertCell ones force proposal and reference
' curves read-only. Otherwise they unlock cells by column name and row. Shift+T copies the clicked
' row's position into GridNS, GridEW and GridSubsea and then creates a target, with FromGridRow
' set during that call. The clipboard paths parse pasted text into an XSurv and pass it to the
' AddNewWellPath dialog.
Imports System.Threading
Imports Xceed.Grid

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Position of the row picked with Shift+T, filled by Cell_KeyUp just before
    ''' CreateNewTargetFromSelectedPoint runs.
    ''' </summary>
    Private GridNS As Double
    Private GridEW As Double
    Private GridSubsea As Double

    Friend WithEvents tbtTargetName As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuGridFunctions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Timer13 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Each check treats DBNull and Nothing differently. DBNull in MD, Inc or Azm removes the typed
    ''' row. Nothing leaves the row in the grid and adds no station. A row is used only when all
    ''' three values are present.
    ''' </summary>
    Private Sub insertionRow1_RowInserted(ByVal sender As Object, ByVal e As Xceed.Grid.RowInsertedEventArgs)
        If Convert.IsDBNull(e.DataRow.Cells("MD").Value) Then
            e.DataRow.Remove()
            Exit Sub
        End If
        If e.DataRow.Cells("MD").Value Is Nothing Then Exit Sub
        Dim NewMD As Double = e.DataRow.Cells("MD").Value
        If Convert.IsDBNull(e.DataRow.Cells("Inc").Value) Then
            e.DataRow.Remove()
            Exit Sub
        End If
        If e.DataRow.Cells("Inc").Value Is Nothing Then Exit Sub
        Dim NewInc As Double = e.DataRow.Cells("Inc").Value

        If Convert.IsDBNull(e.DataRow.Cells("Azm").Value) Then
            e.DataRow.Remove()
            Exit Sub
        End If
        If e.DataRow.Cells("Azm").Value Is Nothing Then Exit Sub
        Dim NewAzm As Double = e.DataRow.Cells("Azm").Value
        ' The typed row is dropped once its three values are captured, so the station reaches the
        ' curve only through GridDataChange.
        e.DataRow.Remove()
        ' AddingNewRow is set only around the GridDataChange call and cleared straight after it.
        AddingNewRow = True
        GridDataChange(GridWellData, GridControlAction.NewRowAdded, GridWellData.Tag, 0, NewMD, NewInc, NewAzm)
        AddingNewRow = False
        ' Timer13 is started only after the station has been handed to GridDataChange.
        Timer13.Enabled = True
        Timer13.Start()
    End Sub

    ''' <summary>
    ''' Sender is late-bound, so fieldname and ReadOnly are resolved at run time on the cell. MD,
    ''' INC, AZM and COMMENT always unlock. Position columns unlock only on the first row, and only
    ''' for the work or proposal curve. Any other column is locked.
    ''' </summary>
    Private Sub Cell_KeyDown(ByVal sender As Object, ByVal e As System.EventArgs)
        If BuildingVirtualSurveys Then Exit Sub

        If indexCurveTypeInDataGrid = CurveTypeConstant.TypeProposal OrElse indexCurveTypeInDataGrid = CurveTypeConstant.TypeReference Then
            sender.ReadOnly = True
            Exit Sub
        End If

        Try
            Select Case sender.fieldname.ToString.ToUpper
                Case "MD", "INC", "AZM"
                    sender.ReadOnly = False
                    Dim editCell As Cell = sender
                    ' Selecting the editor's template control puts keyboard focus into the editor,
                    ' so the keystroke goes straight into the cell.
                    editCell.CellEditorManager.TemplateControl.Select()
                Case "NS", "EW", "ABSOLUTETVD"
                    ' curGridRow is not read from sender here. It holds the row last stored, for
                    ' example by Cell_Click or Cell_KeyUp.
                    If curGridRow.Index = 0 Then
                        Select Case GridWellData.Tag
                            Case indexWorkCurve, indexProposalCurve
                                sender.ReadOnly = False
                                Dim editCell As Cell = sender
                                editCell.CellEditorManager.TemplateControl.Select()
                            Case Else
                                sender.ReadOnly = True
                        End Select
                    Else
                        sender.ReadOnly = True
                    End If
                Case "COMMENT"
                    sender.ReadOnly = False
                    Dim editCell As Cell = sender
                    editCell.CellEditorManager.TemplateControl.Select()
                Case Else
                    sender.ReadOnly = True
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in Cell_Click")
        End Try
    End Sub

    Private Sub Cell_KeyUp(sender As Object, e As KeyEventArgs)
        If BuildingVirtualSurveys Then Exit Sub

        If indexCurveTypeInDataGrid = CurveTypeConstant.TypeProposal OrElse indexCurveTypeInDataGrid = CurveTypeConstant.TypeReference Then
            sender.ReadOnly = True
            Exit Sub
        End If
        Try
            ' Modifiers must equal Shift exactly, so Ctrl+Shift+T or Alt+Shift+T do not create a
            ' target.
            If e.Modifiers = Keys.Shift Then
                If e.KeyCode = Keys.T Then
                    FromGridRow = True
                    Dim selectedCell As Cell = CType(sender, Cell)
                    curGridRow = selectedCell.ParentRow
                    With curGridRow
                        GridEW = .Cells("EW").Value
                        GridNS = .Cells("NS").Value
                        ' Subsea is read by column position 31 rather than by field name, so
                        ' moving that column changes what is captured.
                        GridSubsea = .Cells(31).Value
                    End With

                    CreateNewTargetFromSelectedPoint()
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in Cell_KeyUp")
        Finally
            ' Clearing FromGridRow here covers the case where an exception is thrown before
            ' CreateNewTargetFromSelectedPoint is reached.
            FromGridRow = False
        End Try
    End Sub

    ''' <summary>
    ''' Adds a cylinder target with default arguments. It then sets IndTarget to the new
    ''' XTARGETS.Count and runs GoToTarget and ProcessAdjustTarget on that index. Finally it focuses
    ''' the name box with its text selected, so the default name can be typed over. Errors are
    ''' logged only, and FromGridRow is cleared whichever caller started it.
    ''' </summary>
    Public Sub CreateNewTargetFromSelectedPoint()
        Try
            CreateNewTargetForProposal("Default Target", "CYLINDER", "", -1, -1, -1, -1, -1, 0, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
            IndTarget = XTARGETS.Count
            GoToTarget()
            ProcessAdjustTarget()
            tbtTargetName.Focus()
            tbtTargetName.SelectAll()
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            FromGridRow = False
        End Try
    End Sub

    ''' <summary>
    ''' Used for the insertion row. It has no proposal or reference guard and no row check, so only
    ''' the entry columns MD, INC, AZM and COMMENT ever unlock, and all others are locked.
    ''' </summary>
    Private Sub InsertCell_KeyDown(ByVal sender As Object, ByVal e As System.EventArgs)
        If BuildingVirtualSurveys Then Exit Sub

        Try
            Select Case sender.fieldname.ToString.ToUpper
                Case "MD", "INC", "AZM"
                    sender.ReadOnly = False
                    Dim editCell As Cell = sender
                    editCell.CellEditorManager.TemplateControl.Select()
                Case "COMMENT"
                    sender.ReadOnly = False
                    Dim editCell As Cell = sender
                    editCell.CellEditorManager.TemplateControl.Select()
                Case Else
                    sender.ReadOnly = True
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in InsertCell_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' A right click rebuilds the grid context menu from the clipboard. A left click unlocks every
    ''' cell when the viewer is the field type; otherwise only NOTUSE or NOTUSED columns are
    ''' unlocked.
    ''' </summary>
    Private Sub Cell_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If BuildingVirtualSurveys Then Exit Sub
        If indexCurveTypeInDataGrid = CurveTypeConstant.TypeProposal OrElse indexCurveTypeInDataGrid = CurveTypeConstant.TypeReference Then
            sender.ReadOnly = True
            Exit Sub
        End If

        Try
            Dim curCell As Cell = CType(sender, Cell)
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' The menu is detached while ProcessClipboardData prepares it and then reattached,
                ' so the menu shown reflects the current clipboard.
                GridWellData.ContextMenuStrip = Nothing
                ProcessClipboardData(ContextMenuGridFunctions)
                GridWellData.ContextMenuStrip = ContextMenuGridFunctions
            Else
                GridWellData.ContextMenuStrip = Nothing
                If intViewer = TypeUsage.Field Then
                    sender.readonly = False
                Else
                    Dim curField As String = curCell.ParentColumn.FieldName.ToUpper
                    ' Columns other than NOTUSE and NOTUSED keep whatever read-only state they
                    ' already had.
                    If curField <> "NOTUSE" AndAlso curField <> "NOTUSED" Then
                    Else
                        sender.readonly = False
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The menu item's Tag holds the curve ID. Nothing happens when no curve is current or when
    ''' OverwriteDataToThisCurve declines. Otherwise the dialog opens for the curve's own slot with
    ''' CurContextCurve set to that ID.
    ''' </summary>
    Private Sub mnuPasteList_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If indexCurrentCurve = -1 Then Exit Sub
        Dim OverwriteIt As Boolean = OverwriteDataToThisCurve(CInt(mnuPasteList.Tag), True, True)
        If Not OverwriteIt Then
            Exit Sub
        End If

        Dim CurID As Integer = CInt(mnuPasteList.Tag)
        Dim NewSurveyListForm As New AddNewWellPath
        NewSurveyListForm.SearchSlotNode = False
        NewSurveyListForm.blnAddNewCurve = False
        NewSurveyListForm.InputSlotID = CurXSurveys(CurID.ToString).SlotID
        CurContextCurve = CurID
        NewSurveyListForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' An empty clipboard stops before any slot is created. NewSlotID is passed by reference and
    ''' stays -1 if ProcessAddNewSlot adds no slot, in which case nothing is pasted.
    ''' </summary>
    Private Sub mnuAddNewCurveInNewSlot_Click(sender As Object, e As EventArgs)
        Dim StrText As String = CStr(Clipboard.GetDataObject.GetData(DataFormats.Text))
        If StrText = "" Then Exit Sub
        Dim NewSlotID As Integer = -1
        ProcessAddNewSlot(False, CurProject.LastStructure, True, NewSlotID)
        If NewSlotID = -1 Then Exit Sub
        PasteSurveyListToNewCurve(NewSlotID)
    End Sub

    ''' <summary>
    ''' Same paste flow, without creating a slot first.
    ''' </summary>
    Private Sub mnuCreateCurveFromList_Click(sender As Object, e As EventArgs)
        PasteSurveyListToNewCurve(-1)
    End Sub

    ''' <summary>
    ''' Parses the clipboard text into a new curve, then opens AddNewWellPath with the tie-in values
    ''' and a preset first station. If the dialog returns OK with a curve ID, the data is written to
    ''' that curve. After that it finds the selected slot's tree node and, when the curve exists
    ''' there with a check box, checks it and fills the grids.
    ''' </summary>
    Public Sub PasteSurveyListToNewCurve(ByVal DefaultSlotID As Integer)
        Try
            Dim StrText As String = CStr(Clipboard.GetDataObject.GetData(DataFormats.Text))
            If StrText = "" Then Exit Sub
            ' Splitting on CR and LF separately leaves an empty entry between each CRLF pair, and
            ' those blanks reach the parser.
            Dim Rows() As String = StrText.Split(Chr(13), Chr(10))
            Dim NewCurve As New XSurv
            Dim blnTieInInList As Boolean = False
            ' Fills NewCurve and sets blnTieInInList by reference. The curve's tie-in coordinates
            ' are used only when a tie-in was found; otherwise the tie-in is zero.
            SearchTieInAndFillData(Rows, NewCurve, blnTieInInList, True, 1000000)
            NewSurveyListForm = New AddNewWellPath
            NewSurveyListForm.SearchSlotNode = False
            NewSurveyListForm.blnAddNewCurve = True
            NewSurveyListForm.InputSlotID = DefaultSlotID
            If Not blnTieInInList Then
                NewSurveyListForm.TieInNS = 0
                NewSurveyListForm.TieInEW = 0
                NewSurveyListForm.TieInTVD = 0
            Else
                NewSurveyListForm.TieInNS = NewCurve.TieNS
                NewSurveyListForm.TieInEW = NewCurve.TieEW
                NewSurveyListForm.TieInTVD = NewCurve.TieTVD
            End If

            NewSurveyListForm.FirstMD = -9999.9999999
            NewSurveyListForm.FirstInc = 0
            NewSurveyListForm.FirstAzm = 0

            If NewSurveyListForm.ShowDialog() = DialogResult.OK Then
                If NewSurveyListForm.NewCurveID <> -1 Then
                    OverwriteDataToThisCurve(NewSurveyListForm.NewCurveID, False, True)
                End If
            End If
            ' Runs whatever the dialog returned and reads the slot from the dialog's combo box
            ' selection.
            SearchSlotNode(CType(NewSurveyListForm.cmbSlot.SelectedItem, DataRowView)("Struct_ID"), CInt(NewSurveyListForm.cmbSlot.SelectedValue))
            If selectedNode IsNot Nothing AndAlso selectedNode.Tag.ToString.StartsWith("SLO") Then
                selectedNode.Expanded = True
                If CurXSurveys.IsContain(NewSurveyListForm.NewCurveID) AndAlso CurXSurveys(NewSurveyListForm.NewCurveID.ToString).CheckBoxCurve IsNot Nothing Then
                    CurXSurveys(NewSurveyListForm.NewCurveID.ToString).CheckBoxCurve.Checked = True
                    FillGrids(NewSurveyListForm.NewCurveID)
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Stores the clicked row in curGridRow, tagged with the displayed curve ID. It then unlocks
    ''' cells by column, and the first row also allows the position columns.
    ''' </summary>
    Private Sub Cell_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If BuildingVirtualSurveys Then Exit Sub

        Try
            If indexCurveTypeInDataGrid = CurveTypeConstant.TypeProposal OrElse indexCurveTypeInDataGrid = CurveTypeConstant.TypeReference Then
                sender.ReadOnly = True
                Exit Sub
            End If
            Dim curCell As Cell = CType(sender, Cell)
            ' The cell's value at click time is kept in its Tag.
            curCell.Tag = curCell.Value
            Dim curFieldName As String = sender.fieldname.ToString.ToUpper
            curGridRow = CType(curCell.ParentRow, DataRow)
            curGridRow.Tag = GridWellData.Tag
            If curGridRow.Index = 0 Then
                Select Case curFieldName
                    Case "BHANO", "MD", "INC", "COMMENT", "TYPE"
                        sender.ReadOnly = False
                    Case "AZMDISPLAY"
                        ' The station at the same index as the grid row decides. A type equal to
                        ' "COMPASS, INC" (case-insensitive) keeps the azimuth locked.
                        If CurXSurveys(GridWellData.Tag).XSurvey(curGridRow.Index).Type.ToUpper = "COMPASS, INC" Then
                            sender.ReadOnly = True
                        Else
                            sender.ReadOnly = False
                        End If
                    Case "NS", "EW", "ABSOLUTETVD"
                        ' Tie-in coordinates unlock only when the curve's slot is the project's
                        ' current reference slot.
                        If CurXSurveys(GridWellData.Tag).SlotID = CurProject.CurSlotReference Then
                            sender.ReadOnly = False
                        Else
                            sender.ReadOnly = True
                        End If
                    Case Else
                        sender.ReadOnly = True
                End Select
            Else
                Select Case curFieldName
                    Case "BHANO", "MD", "INC", "COMMENT", "TYPE"
                        sender.ReadOnly = False
                    Case "AZMDISPLAY"
                        If CurXSurveys(GridWellData.Tag).XSurvey(curGridRow.Index).Type.ToUpper = "COMPASS, INC" Then
                            sender.ReadOnly = True
                        Else
                            sender.ReadOnly = False
                        End If
                    Case Else
                        sender.ReadOnly = True
                End Select
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in Cell_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Same column rules as InsertCell_KeyDown, but the click only sets ReadOnly and does not move
    ''' focus into the editor.
    ''' </summary>
    Private Sub InsertCell_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If BuildingVirtualSurveys Then Exit Sub

        Try
            Dim curFieldName As String = sender.fieldname.ToString.ToUpper
            Select Case curFieldName
                Case "MD", "INC", "AZM", "COMMENT"
                    sender.ReadOnly = False
                Case Else
                    sender.ReadOnly = True
            End Select

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in InsertCell_Click")
        End Try
    End Sub

End Class
