''' <summary>
''' A Windows form that edits the casing intervals of one survey curve, chosen by CurContextCurve,
''' in a grid bound to tblWellPathCasing. Casing rows and the two look-up tables are stored in
''' inches, with sizes as fraction text, and in lbs/ft. When the project casing unit is 0,
''' ConvertToMeterSystem and the two look-up converters rewrite them to metric display values right
''' after loading, and CheckMeterSystem turns them back right before saving. Each add, delete,
''' insert or MD/TVD switch saves at once, refills the curve's rows and converts them again, so that
''' pairing must be kept around every Update and FillByWellID. tblCasing holds the look-up rows of
''' one size at a time; it feeds the Weight drop-down and fills ID and OD.
''' </summary>
Public Class Casing
    ''' <summary>
    ''' Stays True until Casing_Load finishes, so radMD_CheckedChanged ignores the radio changes
    ''' made during setup and neither rewrites Depth_Flag nor saves.
    ''' </summary>
    Dim blnLoading As Boolean = True
    ''' <summary>
    ''' Index into CurXSurveys and key for FillByWellID; 0 means no curve, and the form closes on
    ''' load.
    ''' </summary>
    Public WellID As Long = 0
    ''' <summary>
    ''' Grid row last clicked or selected. GridDataChange reads its Index for delete and insert, and
    ''' the editor handlers write Weight, ID and OD into it.
    ''' </summary>
    Dim curGridRow As Xceed.Grid.DataRow
    ''' <summary>
    ''' MD of the first and last survey stations of the curve, read on load. minDepth places the
    ''' first casing and maxDepth limits each added one.
    ''' </summary>
    Dim minDepth, maxDepth As Double
    ''' <summary>
    ''' Copy of the tbkCASING1 columns, registered in the dataset as "tblCasing". RefilltblCasing
    ''' keeps only the rows of one size in it, and the Weight combo reads from it.
    ''' </summary>
    Dim tblCasing As DataTable
    ''' <summary>
    ''' Reset to 1000000 on each switch to TVD, then lowered to the MD of the first survey station
    ''' whose inclination reaches 90.
    ''' </summary>
    Dim LimitMD As Double = 1000000

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' When the casing unit is 0, rewrites each loaded casing row for metric display. Size text is
    ''' parsed as inches and multiplied by CasingLinearConversion, Weight by CasingWeightConversion,
    ''' and ID and OD by CasingLinearConversion, each formatted to two decimals. With any other unit
    ''' the rows stay as stored. It works in place, so running it twice on the same rows would
    ''' convert them twice; each call comes right after a fresh FillByWellID.
    ''' </summary>
    Sub ConvertToMeterSystem()
        Dim strSize As String
        If CurProject.CasingUnit = 0 Then 'Meter => Imperial (inches) , meter value must be multiplied by CasingLinearConversion
            If DataSet_Target.tblWellPathCasing.Rows.Count = 0 Then Exit Sub
            Dim strError As String = ""
            For i As Integer = 0 To DataSet_Target.tblWellPathCasing.Rows.Count - 1

                ' A null Size becomes "None", which the Select below skips, so the string split
                ' never sees DBNull.
                If IsDBNull(DataSet_Target.tblWellPathCasing.Rows(i)("Size")) Then DataSet_Target.tblWellPathCasing.Rows(i)("Size") = "None"
                With DataSet_Target.tblWellPathCasing.Rows(i)
                    Select Case .Item("Size")
                        Case "None", "Riser"
                            'do not convert if its value is "None" or "Riser"

                        Case Else
                            ' Sizes are space-separated whole and fraction tokens, each adding to
                            ' the total: "7 5/8" gives 7 + 5/8 = 7.625 inches before conversion. A
                            ' token with more than one slash adds nothing, and a non-numeric token
                            ' makes CDbl throw.
                            Dim arrStringSize As String() = DataSet_Target.tblWellPathCasing.Rows(i).Item("Size").split(" ")
                            Dim dbSize As Double = 0
                            For j As Integer = 0 To arrStringSize.GetUpperBound(0)
                                If Not arrStringSize(j) Is Nothing AndAlso arrStringSize(j).Trim <> "" Then
                                    If arrStringSize(j).Contains("/") Then
                                        Dim strArray As String() = arrStringSize(j).Split("/")
                                        If strArray.GetUpperBound(0) = 0 Then
                                            dbSize = dbSize + CDbl(strArray(0))
                                        ElseIf strArray.GetUpperBound(0) = 1 Then
                                            dbSize = dbSize + CDbl(strArray(0)) / CDbl(strArray(1))
                                        Else
                                        End If
                                    Else
                                        dbSize = dbSize + CDbl(arrStringSize(j))
                                    End If

                                End If
                            Next
                            ' Size becomes a two-decimal number string, which CheckMeterSystem
                            ' recognises with IsNumeric when turning it back into a fraction.
                            .Item("Size") = Format(dbSize * CurProject.CasingLinearConversion, "0.00") 'convert inches -> mm

                    End Select
                    ' Null numbers are set to 0 first so the multiplication does not meet DBNull.
                    If IsDBNull(.Item("Weight")) Then .Item("Weight") = 0
                    .Item("Weight") = Format(.Item("Weight") * CurProject.CasingWeightConversion, "0.00") 'lbs/ft => kg/m
                    If IsDBNull(.Item("ID")) Then .Item("ID") = 0
                    .Item("ID") = Format(.Item("ID") * CurProject.CasingLinearConversion, "0.00") ' (inches -> mm) 0.00
                    If IsDBNull(.Item("OD")) Then .Item("OD") = 0
                    .Item("OD") = Format(.Item("OD") * CurProject.CasingLinearConversion, "0.00") ' (inches -> mm)
                End With
            Next
        Else 'Imperial (inches) => mm ( CasingLinearConversion)
            'no need to convert
        End If
    End Sub
    ''' <summary>
    ''' Reloads both casing look-up tables, clearing them first so repeated calls replace the rows
    ''' rather than append to them. Each fill is converted to the display unit at once, so its text
    ''' matches the converted casing rows. Runs on load and again after a new casing size is saved.
    ''' </summary>
    Sub LoadCriticalTables()
        Me.TbkCASINGTableAdapter.Connection.ConnectionString = ConnectString
        Me.TbkCASINGTableAdapter.ClearBeforeFill = True
        ' tbkCASING supplies the Size drop-down; tbkCASING1 holds the size, weight, ID and OD
        ' combinations.
        TbkCASINGTableAdapter.FillBySize(Me.DataSet_Target.tbkCASING)
        Me.ConvertCasingSizeFortbkCasing_Size()

        Me.TbkCASING1TableAdapter.Connection.ConnectionString = ConnectString
        Me.TbkCASING1TableAdapter.ClearBeforeFill = True
        TbkCASING1TableAdapter.Fill(Me.DataSet_Target.tbkCASING1)
        Me.ConvertCasingSizeFortbkCasing_Weight()

        ' Clone copies the columns but no rows, so tblCasing starts empty. A table already named
        ' "tblCasing" is removed first, because a DataSet rejects two tables with the same name.
        tblCasing = Me.DataSet_Target.tbkCASING1.Clone
        tblCasing.TableName = "tblCasing"
        If Me.DataSet_Target.Tables.Contains("tblCasing") Then Me.DataSet_Target.Tables.Remove("tblCasing")
        Me.DataSet_Target.Tables.Add(tblCasing)

    End Sub
    ''' <summary>
    ''' Refuses curve 0 and curves without survey stations, then loads the look-ups and the curve's
    ''' casing rows and converts them for display. It picks MD or TVD from the first row, configures
    ''' the grid and applies user rights; blnLoading is cleared only at the very end.
    ''' </summary>
    Private Sub Casing_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LT_Viewer.CheckSecurity()

        LithologySender = "CUR"
        WellID = CurContextCurve

        If WellID = 0 Then
            Me.Close()
            Exit Sub
        End If
        Me.Text = "Casing Editor For Curve """ & CurXSurveys(WellID).Curvename & """"
        ' A curve without stations is refused, as Switch Curve refuses it (the depth limits below need one).
        If CurXSurveys(WellID).XSurvey.Count = 0 Then
            MessageBox.Show("The curve """ & CurXSurveys(WellID).Curvename & """ has no survey. Please add survey(s) to that curve before editing its casings.", "No Survey", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        ' The create-from-lithology button is shown here only for the proposal curve; the rights
        ' block below can set its visibility again.
        If WellID = indexProposalCurve Then
            Me.btnCreateCasingsFromLith.Visible = True
        End If

        ' Constraints stay off while the dataset is filled, converted and edited by this form.
        Me.DataSet_Target.EnforceConstraints = False

        LoadCriticalTables()

        Me.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
        Me.TblWellPathCasingTableAdapter.FillByWellID(Me.DataSet_Target.tblWellPathCasing, WellID)

        ' Converted before the grid is bound, so the grid shows only display-unit values.
        ConvertToMeterSystem()

        Dim C As Integer = Me.DataSet_Target.tblWellPathCasing.Rows.Count 'get already created casing rows in Database

        ' Item(0) and the last item exist because a curve with no survey was refused above.
        minDepth = CurXSurveys(WellID).XSurvey.Item(0).MD
        maxDepth = CurXSurveys(WellID).XSurvey.Item(CurXSurveys(WellID).XSurvey.Count - 1).MD

        If DataSet_Target.tblWellPathCasing.Rows.Count > 0 Then
            ' Depth_Flag 0 means MD and any other value TVD. The first row decides for the whole
            ' table, because radMD_CheckedChanged writes the same flag to every row.
            If DataSet_Target.tblWellPathCasing.Rows(0).Item("Depth_Flag") = 0 Then
                radMD.Checked = True
            Else
                radTVD.Checked = True
            End If
        Else
            radMD.Checked = True
        End If
        With GridWellData
            .BeginInit()

            ' Clicks on the row selector record curGridRow and attach the context menu on a right
            ' click.
            AddHandler Me.GridWellData.DataRowTemplate.RowSelector.MouseDown, AddressOf RowSelector_MouseDown

            Me.GridWellData.DataRowTemplateStyles.Clear()
            Me.GridWellData.DataRowTemplateStyles.Add(New Xceed.Grid.VisualGridElementStyle())
            Me.GridWellData.DataRowTemplateStyles.Add(New Xceed.Grid.VisualGridElementStyle())
            Me.GridWellData.DataRowTemplateStyles.Item(0).BackColor = Color.White
            ' Two template styles give data rows a white or a light orange background.
            Me.GridWellData.DataRowTemplateStyles.Item(1).BackColor = Color.FromArgb(252, 230, 207)

            ' Remove all rows from one of the views (the grid has
            ' one view by default).
            .DataRows.Clear()
            ' Bind the grid itself to a data source.

            For i As Integer = 0 To DataSet_Target.tblWellPathCasing.Rows.Count - 1
                With DataSet_Target.tblWellPathCasing.Rows(i)

                    ' Color holds a negated ARGB value. Null colors are filled before binding so
                    ' RandomizeGridContent can always convert the cell value to an Integer.
                    If IsDBNull(.Item("Color")) Then .Item("Color") = 65536
                End With
            Next

            .DataSource = DataSet_Target.tblWellPathCasing
            Dim datacell As Xceed.Grid.DataCell
            ' Handlers are attached to the template cells, so cells of rows built from the
            ' template raise them. The handlers take FieldName, Value and ParentRow from the
            ' sender cell.
            For Each datacell In DirectCast(.DataRowTemplate, Xceed.Grid.CellRow).Cells
                AddHandler datacell.EnteringEdit, AddressOf Cell_EnteringEdit
                AddHandler datacell.EditLeft, AddressOf Cell_EditLeft

                AddHandler datacell.MouseDown, AddressOf Cell_MouseDown
            Next

            Me.TextRow1.Text = "Casing For Curve : " & CurXSurveys(WellID).Curvename


            Dim g As Xceed.Grid.GridControl = Me.GridWellData
            ' Hidden columns remain in the table and are saved with it. ID and OD are read-only
            ' because they are copied from the look-up when Size or Weight is chosen.
            g.Columns("CasingID").Visible = False
            g.Columns("Well_ID").Visible = False
            g.Columns("OD").ReadOnly = True
            g.Columns("ID").ReadOnly = True
            g.Columns("ID mm").Visible = False
            g.Columns("OD mm").Visible = False
            g.Columns("Weight Kg/m").Visible = False
            g.Columns("Depth_Flag").Visible = False
            g.Columns("Comment").Visible = False
            g.Columns("assembly_id").Visible = False
            g.Columns("extra_data").Visible = False

            Dim combo1 As New Xceed.Grid.Viewers.ComboBoxViewer(Me.DataSet_Target, "tbkCASING", "Size", "%Size%")

            ' The Size editor lists the already converted Size column of tbkCASING, so a chosen
            ' value is in the same unit as the grid.
            Dim editor1 As New Xceed.Grid.Editors.ComboBoxEditor(Me.DataSet_Target, "tbkCASING", "Size", "%Size%")
            DirectCast(editor1.TemplateControl, Xceed.Editors.WinTextBox).DropDownSize = New Size(80, 300)
            Me.GridWellData.Columns("Size").CellEditorManager = editor1


            ' The Weight editor reads tblCasing, which holds only the current size's rows after
            ' Cell_EnteringEdit or a Size change refills it.
            Dim combo2 As New Xceed.Grid.Viewers.ComboBoxViewer(Me.DataSet_Target, "tblCasing", "Weight", "%Weight%")
            Dim editor2 As New Xceed.Grid.Editors.ComboBoxEditor(Me.DataSet_Target, "tblCasing", "Weight", "%Weight%")
            DirectCast(editor2.TemplateControl, Xceed.Editors.WinTextBox).DropDownSize = New Size(80, 300)
            Me.GridWellData.Columns("Weight").CellEditorManager = editor2

            ' Both combo editors share the activate and deactivate handlers, which route
            ' selections to Editor_SelectedValueChanged.
            AddHandler editor1.ActivatingControl, AddressOf CellEditorManager_ActivatingControl
            AddHandler editor1.DeactivatingControl, AddressOf CellEditorManager_DeactivatingControl


            AddHandler editor2.ActivatingControl, AddressOf CellEditorManager_ActivatingControl
            AddHandler editor2.DeactivatingControl, AddressOf CellEditorManager_DeactivatingControl

            For i As Integer = 0 To Me.GridWellData.Columns.Count - 1
                Dim column As Xceed.Grid.Column = Me.GridWellData.Columns(i)
                If column.Visible Then
                    Select Case column.FieldName
                        Case "Color"
                            column.Width = 60
                        Case Else
                            column.Width = 80
                    End Select
                End If
            Next

            Me.ColumnManagerRow2.Height = 40
            Me.ColumnManagerRow2.WordWrap = False
            ' LENUNIT True labels depths in feet. CasingUnit 1 labels sizes in inches and weights
            ' in lbs/ft; any other value gives mm and kg/m, matching the conversions.
            Dim strLenUnit As String = IIf(LENUNIT, "(Ft)", "(m)")
            Dim strLinearCasingUnit As String = IIf(CurProject.CasingUnit = 1, "(inches)", "(mm)")
            Dim strWeightCasingUnit As String = IIf(CurProject.CasingUnit = 1, "(lbs/ft)", "(kg/m)")
            If radMD.Checked Then
                Me.GridWellData.Columns("Top Depth").Title = "Top MD" & vbLf & strLenUnit
                Me.GridWellData.Columns("Set Depth").Title = "Set MD" & vbLf & strLenUnit
            Else
                Me.GridWellData.Columns("Top Depth").Title = "Top TVD" & vbLf & strLenUnit
                Me.GridWellData.Columns("Set Depth").Title = "Set TVD" & vbLf & strLenUnit
            End If
            Me.GridWellData.Columns("Size").Title = "Size" & vbLf & strLinearCasingUnit
            Me.GridWellData.Columns("Weight").Title = "Weight" & vbLf & strWeightCasingUnit
            Me.GridWellData.Columns("ID").Title = "ID" & vbLf & strLinearCasingUnit
            Me.GridWellData.Columns("OD").Title = "OD" & vbLf & strLinearCasingUnit

            .EndInit()


        End With

        ' In field viewer mode every control keeps its designer visibility. Otherwise EditCasing
        ' controls adding, inserting, the OK and lithology buttons and grid editing, and
        ' DeleteCasing controls deletion.
        If intViewer = TypeUsage.Field Then
        Else
            Dim canView As Boolean = User.EditCasing
            Me.btnAddLayer.Visible = canView
            Me.btnCreateCasingsFromLith.Visible = canView
            Me.btnOK.Visible = canView
            Me.GridWellData.ReadOnly = Not canView
            btnDeleteAllCasings.Visible = User.DeleteCasing
            Me.AddCasing.Visible = User.EditCasing
            Me.InsertCasing.Visible = User.EditCasing
            Me.DeleteCasing.Visible = User.DeleteCasing
        End If

        blnLoading = False

    End Sub

    ''' <summary>
    ''' Commits the pending grid edit; then, unless the last row's Size is empty, converts the rows
    ''' back to stored units and saves them. With no rows nothing is saved, and DialogResult is set
    ''' to OK only when the method reaches its end.
    ''' </summary>
    Private Sub Casing_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim C As Integer = Me.DataSet_Target.tblWellPathCasing.Rows.Count
        If Not curGridRow Is Nothing And C >= 0 Then curGridRow.EndEdit()
        If C > 0 Then
            ' An empty Size on the last row skips the save for all rows.
            If DataSet_Target.tblWellPathCasing.Rows(C - 1).Item("Size") = "" Then Exit Sub
            CheckMeterSystem()
            Me.TblWellPathCasingTableAdapter.Update(Me.DataSet_Target.tblWellPathCasing)
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    ''' <summary>
    ''' Reverses ConvertToMeterSystem before saving when the casing unit is 0. A numeric Size is
    ''' divided by CasingLinearConversion and made an inch fraction by ConvertToFraction. Weight is
    ''' divided by CasingWeightConversion, and ID and OD by CasingLinearConversion, each to two
    ''' decimals. "None" and "Riser" are not numeric and are kept. Exceptions are logged and shown
    ''' only in DebugMode.
    ''' </summary>
    Sub CheckMeterSystem()
        Try
            Dim strSize As String = ""
            If CurProject.CasingUnit = 0 Then 'Meter => Imperial , meter value must be divided to CasingLinearConversion
                If DataSet_Target.tblWellPathCasing.Rows.Count = 0 Then Exit Sub
                For i As Integer = 0 To DataSet_Target.tblWellPathCasing.Rows.Count - 1
                    ' Reading a field of a deleted row throws, so deleted and detached rows are
                    ' skipped; Update still sends the deletions.
                    If DataSet_Target.tblWellPathCasing.Rows(i).RowState = DataRowState.Deleted OrElse DataSet_Target.tblWellPathCasing.Rows(i).RowState = DataRowState.Detached Then
                        Continue For
                    End If
                    With Me.DataSet_Target.tblWellPathCasing.Rows(i)
                        If IsNumeric(.Item("Size")) Then
                            Dim dbSize As Double = .Item("Size") / CurProject.CasingLinearConversion 'convert mm => inches
                            Dim strSizeGroup As String = ConvertToFraction(dbSize) ' convert size in inches, ex: 6.435 => 6 7/16 , to store back to database in inch unit
                            .Item("Size") = strSizeGroup
                        End If
                        .Item("Weight") = Format(.Item("Weight") / CurProject.CasingWeightConversion, "0.00") 'kg/m => lbs/ft
                        .Item("ID") = Format(.Item("ID") / CurProject.CasingLinearConversion, "0.00") ' (mm -> inches) 0.00
                        .Item("OD") = Format(.Item("OD") / CurProject.CasingLinearConversion, "0.00") ' (mm -> inches)

                    End With
                Next
            Else 'Imperial => Meter
                'no need to convert
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckMeterSystem")
        End Try


    End Sub
    ''' <summary>
    ''' Turns one size as shown in the form into its stored text. With CasingUnit 1 the value is
    ''' returned unchanged. Otherwise "None" and "Riser" pass through, and any other value is
    ''' divided by CasingLinearConversion and written as an inch fraction, the same step
    ''' CheckMeterSystem applies to whole rows. A non-numeric value makes CDbl throw.
    ''' </summary>
    Function GetSizeInDB(ByVal inputValue As String) As String
        'convert size from unit in the form to mm (in database)
        If CurProject.CasingUnit = 1 Then 'Imperial (inches) => mm (CasingLinearConversion)    
            Return inputValue
        Else 'meter => Imperial (inches)
            Select Case inputValue
                Case "None", "Riser"
                    Return inputValue
                Case Else
                    Dim dbSizeInMeter As Double = CDbl(inputValue) / CurProject.CasingLinearConversion
                    Dim strSize = ConvertToFraction(dbSizeInMeter)
                    Return strSize
            End Select
        End If
    End Function

    ''' <summary>
    ''' Runs each time a Size or Weight combo opens for editing and hooks its selection to
    ''' Editor_SelectedValueChanged. The deactivate handler removes the same hook, so an open editor
    ''' has one subscription.
    ''' </summary>
    Private Sub CellEditorManager_ActivatingControl(ByVal sender As Object, ByVal e As Xceed.Grid.Editors.CellEditorEventArgs)

        ' Get a reference to the control.
        Dim box As Xceed.Editors.WinComboBox = CType(e.Control, Xceed.Editors.WinComboBox)

        ' Add an event handler on the ComboBox.
        AddHandler box.SelectedValueChanged, AddressOf Editor_SelectedValueChanged

    End Sub

    Private Sub CellEditorManager_DeactivatingControl(ByVal sender As Object, ByVal e As Xceed.Grid.Editors.CellEditorEventArgs)

        ' Get a reference to the control.
        Dim box As Xceed.Editors.WinComboBox = CType(e.Control, Xceed.Editors.WinComboBox)

        ' Remove the event handler to avoid a memory leak.
        RemoveHandler box.SelectedValueChanged, AddressOf Editor_SelectedValueChanged

    End Sub

    ''' <summary>
    ''' sender is the row selector, and its row becomes curGridRow for the menu actions. The menu is
    ''' attached only on a right click and detached again when it closes.
    ''' </summary>
    Private Sub RowSelector_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.curGridRow = sender.row
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.GridWellData.ContextMenuStrip = Me.ContextMenuForGrid
        Else
            Me.GridWellData.ContextMenuStrip = Nothing
        End If

    End Sub

    Private Sub ContextMenuForGrid_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles ContextMenuForGrid.Closed
        Me.GridWellData.ContextMenuStrip = Nothing
    End Sub
    ''' <summary>
    ''' Each menu item carries its action in Tag. AddCasing appends after the last row, DeleteCasing
    ''' removes curGridRow, and InsertCasing adds a copy next to it. Errors, such as no row having
    ''' been clicked yet, are logged.
    ''' </summary>
    Private Sub mnuCurve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddCasing.Click, DeleteCasing.Click, InsertCasing.Click
        Try
            Select Case sender.tag 'flag of Action
                Case "AddCasing"
                    GridDataChange(Me.GridWellData.Tag, 0)
                Case "DeleteCasing"
                    GridDataChange(Me.GridWellData.Tag, 1)
                Case "InsertCasing"
                    GridDataChange(Me.GridWellData.Tag, 2)
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in mnuCurve_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Applies one edit to tblWellPathCasing and saves it at once: 0 adds, 1 deletes the row at
    ''' curGridRow's index, and 2 inserts a copy near it. Each path that reaches the end converts
    ''' back, updates, refills, converts for display again and selects the last grid row. A new
    ''' casing spans 30 depth units when LENUNIT is set, otherwise 10.
    ''' </summary>
    Private Sub GridDataChange(ByVal indexcurve As Long, ByVal flagAction As Integer)
        ' ClearBeforeFill makes the FillByWellID below replace the rows instead of appending the
        ' saved rows a second time.
        Me.TblWellPathCasingTableAdapter.ClearBeforeFill = True
        Select Case flagAction
            Case 0 'Add new Casing/Add Layer
                If Me.DataSet_Target.tblWellPathCasing.Rows.Count = 0 Then

                    ' The first casing gets fixed defaults multiplied by the conversion factors:
                    ' size 20, weight 94, ID 19.124 and OD 21. It runs from the top survey MD down
                    ' one interval, with green stored as a negated ARGB value.
                    Dim newRow As System.Data.DataRow = Me.DataSet_Target.tblWellPathCasing.NewRow()
                    newRow("Well_ID") = WellID
                    newRow("Size") = CDbl("20") * CurProject.CasingLinearConversion
                    newRow("Weight") = 94 * CurProject.CasingWeightConversion
                    newRow("ID") = 19.124 * CurProject.CasingLinearConversion
                    newRow("OD") = 21 * CurProject.CasingLinearConversion
                    newRow("ID mm") = 0
                    newRow("OD mm") = 0
                    newRow("Weight Kg/m") = 0
                    newRow("Top Depth") = minDepth
                    newRow("Set Depth") = minDepth + IIf(LENUNIT, 30, 10)
                    newRow("Comment") = " "
                    newRow("Depth_Flag") = 0
                    newRow("Color") = -Color.Green.ToArgb
                    newRow("extra_data") = "-170|-35`"

                    Me.DataSet_Target.tblWellPathCasing.Rows.Add(newRow)
                Else
                    ' Later casings copy size, weight, ID, OD, flag and color from the last table
                    ' row and start at its Set Depth. Example with LENUNIT and a last Set Depth of
                    ' 1500: the new casing spans 1500 to 1530. If maxDepth is 1520, a message is
                    ' shown and nothing is added or saved.
                    Dim intRowCount As Integer = Me.DataSet_Target.tblWellPathCasing.Rows.Count - 1
                    Dim newRow As System.Data.DataRow = Me.DataSet_Target.tblWellPathCasing.NewRow()
                    With Me.DataSet_Target.tblWellPathCasing.Rows(intRowCount)
                        newRow("Well_ID") = WellID
                        newRow("Size") = .Item("Size")
                        newRow("Weight") = .Item("Weight")
                        newRow("ID") = .Item("ID")
                        newRow("OD") = .Item("OD")
                        newRow("ID mm") = .Item("ID mm")
                        newRow("OD mm") = .Item("OD mm")
                        newRow("Weight Kg/m") = 0
                        newRow("Top Depth") = .Item("Set Depth")
                        If .Item("Set Depth") + IIf(LENUNIT, 30, 10) > maxDepth Then
                            MessageBox.Show("Set Depth is greater than maximum MD.", "Set Depth Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                        newRow("Set Depth") = .Item("Set Depth") + IIf(LENUNIT, 30, 10)
                        newRow("Comment") = " "
                        newRow("Depth_Flag") = .Item("Depth_Flag")
                        newRow("Color") = .Item("Color")
                        newRow("extra_data") = "-170|-35`"
                    End With


                    Me.DataSet_Target.tblWellPathCasing.Rows.Add(newRow)
                End If

            Case 1 'Remove selected layer
                ' The grid row index is used directly as the table row index.
                Dim intRowCount As Integer = curGridRow.Index
                Me.DataSet_Target.tblWellPathCasing.Rows(intRowCount).Delete()
            Case 2 'insert new Casing
                ' The new casing copies the row above the selection, or the first row when the
                ' first row is selected. Example with LENUNIT: selecting row 3 whose upper
                ' neighbour sets at 800 gives 800 to 830. Selecting row 0 gives 0 to 30 when its
                ' Top is 0, and 80 to 110 when its Top is 50.
                Dim intRowCount As Integer
                If curGridRow.Index > 0 Then
                    intRowCount = curGridRow.Index - 1
                Else
                    intRowCount = 0
                End If

                Dim newRow As System.Data.DataRow = Me.DataSet_Target.tblWellPathCasing.NewRow()
                With Me.DataSet_Target.tblWellPathCasing.Rows(intRowCount)
                    newRow("Well_ID") = WellID
                    newRow("Size") = .Item("Size")
                    newRow("Weight") = .Item("Weight")
                    newRow("ID") = .Item("ID")
                    newRow("OD") = .Item("OD")
                    newRow("ID mm") = .Item("ID mm")
                    newRow("OD mm") = .Item("OD mm")
                    newRow("Weight Kg/m") = 0
                    If curGridRow.Index > 0 Then
                        newRow("Top Depth") = .Item("Set Depth")
                        newRow("Set Depth") = .Item("Set Depth") + IIf(LENUNIT, 30, 10)
                    Else
                        If .Item("Top Depth") = 0 Then
                            newRow("Top Depth") = 0
                        Else
                            newRow("Top Depth") = .Item("Top Depth") + IIf(LENUNIT, 30, 10)
                        End If

                        newRow("Set Depth") = newRow("Top Depth") + IIf(LENUNIT, 30, 10)
                    End If


                    newRow("Comment") = " "
                    newRow("Depth_Flag") = .Item("Depth_Flag")
                    newRow("Color") = .Item("Color")
                    newRow("extra_data") = "-170|-35`"
                End With


                ' Rows.Add appends the row; its place after the refill depends on the order
                ' FillByWellID returns.
                Me.DataSet_Target.tblWellPathCasing.Rows.Add(newRow)

        End Select
        ' Rows must be back in stored units before Update, or display values would be written to
        ' the database; after the refill they are converted again for display.
        CheckMeterSystem()
        Me.TblWellPathCasingTableAdapter.Update(Me.DataSet_Target.tblWellPathCasing)
        Me.TblWellPathCasingTableAdapter.FillByWellID(Me.DataSet_Target.tblWellPathCasing, WellID)
        Dim i As Integer = Me.DataSet_Target.tblWellPathCasing.Rows.Count - 1

        ConvertToMeterSystem()
        With Me.GridWellData
            ' i is -1 when the table is empty, so no row is selected; otherwise the grid row at
            ' the same index as the last table row is shown.
            If i >= 0 Then
                .CurrentRow = .DataRows(i)
                .CurrentRow.BringIntoView()
            End If


        End With


    End Sub
    ''' <summary>
    ''' Clicking a Color cell commits the row's edit and opens the color dialog set to the stored
    ''' color, negated back to ARGB. On OK the new color is stored negated and editing moves to the
    ''' Set Depth cell. Clicks on other cells only record curGridRow.
    ''' </summary>
    Private Sub Cell_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        curGridRow = sender.parentrow
        Try
            Select Case sender.FieldName.ToString.ToUpper

                Case "COLOR"

                    DirectCast(curGridRow, Xceed.Grid.CellRow).EndEdit()
                    ColorDialog1.Color = Color.FromArgb(-sender.value)

                    If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        sender.value = -ColorDialog1.Color.ToArgb
                        DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("Set Depth").EnterEdit()
                    End If
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_MouseDown")
        End Try

    End Sub
    ''' <summary>
    ''' On entering a Weight cell, its current value is kept in the cell Tag for Cell_EditLeft.
    ''' tblCasing is refilled with the row's Size so the drop-down lists only that size's weights.
    ''' </summary>
    Private Sub Cell_EnteringEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)

        curGridRow = sender.parentrow
        Try
            Select Case sender.FieldName.ToString.ToUpper

                Case "WEIGHT"
                    sender.tag = sender.value
                    Call RefilltblCasing(DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("Size").Value)

            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_MouseDown")
        End Try
    End Sub
    ''' <summary>
    ''' If leaving the Weight editor left the cell null or Nothing, the value kept by
    ''' Cell_EnteringEdit is put back.
    ''' </summary>
    Private Sub Cell_EditLeft(ByVal sender As Object, ByVal e As Xceed.Grid.EditLeftEventArgs)
        Try
            Select Case sender.FieldName.ToString.ToUpper

                Case "WEIGHT"
                    'restore original value of weight,-> fix error msg with Kg/m
                    If IsDBNull(sender.value) OrElse sender.value Is Nothing Then
                        sender.value = sender.tag
                    End If
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Cell_MouseDown")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the rows of tblCasing with every tbkCASING1 row whose Size text equals strSize,
    ''' lightest weight first. Single quotes are doubled because the text goes into a DataTable
    ''' filter, so O'1 becomes Size = 'O''1'. Matching is exact text, so "12.50" does not match
    ''' "12.5"; strSize must be in the same converted form as the look-up.
    ''' </summary>
    Public Sub RefilltblCasing(ByVal strSize As String)

        tblCasing.Rows.Clear()
        Dim dr() As DataRow

        Dim strError As String = ""

        dr = DataSet_Target.tbkCASING1.Select("Size = '" & Replace(strSize, "'", "''") & "'", "Weight ASC")

        If dr.GetUpperBound(0) >= 0 Then
            For j As Integer = 0 To dr.GetUpperBound(0)
                tblCasing.Rows.Add(dr(j).ItemArray)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Converts the Size text of each tbkCASING row to the display unit with the same parsing as
    ''' ConvertToMeterSystem, and does nothing when CasingUnit is 1. It must run only right after a
    ''' fresh fill, since a second pass would multiply again.
    ''' </summary>
    Sub ConvertCasingSizeFortbkCasing_Size()
        If CurProject.CasingUnit = 1 Then Exit Sub
        If DataSet_Target.tbkCASING.Rows.Count > 0 Then
            For i As Integer = 0 To DataSet_Target.tbkCASING.Rows.Count - 1
                With Me.DataSet_Target.tbkCASING.Rows(i)

                    Select Case .Item("Size")
                        Case "None", "Riser"
                            'do not convert if its value is "None" or "Riser"

                        Case Else
                            Dim arrStringSize As String() = Me.DataSet_Target.tbkCASING.Rows(i).Item("Size").split(" ")
                            Dim dbSize As Double = 0
                            For j As Integer = 0 To arrStringSize.GetUpperBound(0)
                                If Not arrStringSize(j) Is Nothing AndAlso arrStringSize(j).Trim <> "" Then
                                    If arrStringSize(j).Contains("/") Then
                                        Dim strArray As String() = arrStringSize(j).Split("/")
                                        If strArray.GetUpperBound(0) = 0 Then
                                            dbSize = dbSize + CDbl(strArray(0))
                                        ElseIf strArray.GetUpperBound(0) = 1 Then
                                            dbSize = dbSize + CDbl(strArray(0)) / CDbl(strArray(1))
                                        Else
                                        End If
                                    Else
                                        dbSize = dbSize + CDbl(arrStringSize(j))
                                    End If

                                End If
                            Next
                            .Item("Size") = Format(dbSize * CurProject.CasingLinearConversion, "0.00") 'convert inches -> mm

                    End Select
                    
                End With

            Next

        End If
    End Sub
    ''' <summary>
    ''' Applies the same Size conversion to tbkCASING1, plus Weight, ID and OD. The values that
    ''' Editor_SelectedValueChanged copies into grid rows are therefore already in the display unit.
    ''' </summary>
    Sub ConvertCasingSizeFortbkCasing_Weight()
        If CurProject.CasingUnit = 1 Then Exit Sub
        If DataSet_Target.tbkCASING1.Rows.Count > 0 Then
            For i As Integer = 0 To DataSet_Target.tbkCASING1.Rows.Count - 1
                With Me.DataSet_Target.tbkCASING1.Rows(i)

                    Select Case .Item("Size")
                        Case "None", "Riser"
                            'do not convert if its value is "None" or "Riser"

                        Case Else
                            Dim arrStringSize As String() = Me.DataSet_Target.tbkCASING1.Rows(i).Item("Size").split(" ")
                            Dim dbSize As Double = 0
                            For j As Integer = 0 To arrStringSize.GetUpperBound(0)
                                If Not arrStringSize(j) Is Nothing AndAlso arrStringSize(j).Trim <> "" Then
                                    If arrStringSize(j).Contains("/") Then
                                        Dim strArray As String() = arrStringSize(j).Split("/")
                                        If strArray.GetUpperBound(0) = 0 Then
                                            dbSize = dbSize + CDbl(strArray(0))
                                        ElseIf strArray.GetUpperBound(0) = 1 Then
                                            dbSize = dbSize + CDbl(strArray(0)) / CDbl(strArray(1))
                                        Else
                                        End If
                                    Else
                                        dbSize = dbSize + CDbl(arrStringSize(j))
                                    End If

                                End If
                            Next
                            .Item("Size") = Format(dbSize * CurProject.CasingLinearConversion, "0.00") 'convert inches -> mm

                    End Select
                    
                    .Item("Weight") = Format(.Item("Weight") * CurProject.CasingWeightConversion, "0.00") 'lbs/ft => kg/m
                    .Item("ID") = Format(.Item("ID") * CurProject.CasingLinearConversion, "0.00") ' (inches -> mm) 0.00
                    .Item("OD") = Format(.Item("OD") * CurProject.CasingLinearConversion, "0.00") ' (inches -> mm)
                End With

            Next

        End If
    End Sub
    ''' <summary>
    ''' Handles a selection in either combo, told apart by ValueMember. For Size, tblCasing is
    ''' refilled and its first row, the lightest weight because of the ascending sort, supplies
    ''' Weight, ID and OD; with no match, Rows.Item(0) throws and the catch logs it. For Weight, the
    ''' first tblCasing row with an equal weight supplies ID and OD.
    ''' </summary>
    Private Sub Editor_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            Select Case sender.ValueMember.ToString.ToUpper

                Case "SIZE"
                    Call RefilltblCasing(sender.SelectedValue)
                    Dim drCasing1 As DataRow = tblCasing.Rows.Item(0)
                    DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("Weight").Value = drCasing1.Item("Weight")
                    DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("ID").Value = drCasing1.Item("ID")
                    DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("OD").Value = drCasing1.Item("OD")

                Case "WEIGHT"
                    ' SelectedValue is Nothing when the combo has no selection, and then no cell
                    ' is touched.
                    If sender.SelectedValue Is Nothing Then Exit Sub
                    For i As Integer = 0 To tblCasing.Rows.Count - 1

                        If tblCasing.Rows(i).Item("Weight") = sender.SelectedValue Then
                            With tblCasing.Rows(i)
                                DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("ID").Value = .Item("ID")
                                DirectCast(curGridRow, Xceed.Grid.CellRow).Cells("OD").Value = .Item("OD")
                            End With
                            Exit For
                        End If
                    Next


            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in editor_SelectedItemChanged()")
        End Try
    End Sub
    ''' <summary>
    ''' Any change to the grid's data rows repaints the color swatches.
    ''' </summary>
    Private Sub GridWellData_DataRowsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles GridWellData.DataRowsChanged
        RandomizeGridContent(Nothing)
    End Sub
    ''' <summary>
    ''' Paints each Color cell with its stored color, negating the value back to an ARGB integer.
    ''' Back and fore color are the same, so the number disappears and only the swatch shows.
    ''' </summary>
    Private Sub RandomizeGridContent(ByVal newColumn As Xceed.Grid.Column)

        Dim dataRow As Xceed.Grid.DataRow
        ' Set the color of each color cell.
        For Each dataRow In Me.GridWellData.DataRows
            DirectCast(dataRow, Xceed.Grid.CellRow).Cells("Color").BackColor = Color.FromArgb(CInt(-DirectCast(dataRow, Xceed.Grid.CellRow).Cells("Color").Value))
            DirectCast(dataRow, Xceed.Grid.CellRow).Cells("Color").ForeColor = Color.FromArgb(CInt(-DirectCast(dataRow, Xceed.Grid.CellRow).Cells("Color").Value))
        Next dataRow
    End Sub
    ''' <summary>
    ''' Same action as the AddCasing menu item.
    ''' </summary>
    Private Sub btnAddLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddLayer.Click
        GridDataChange(Me.GridWellData.Tag, 0)
    End Sub
    ''' <summary>
    ''' Every row is deleted, so the Update sends only deletions; the refill then reloads whatever
    ''' the database still holds for the curve.
    ''' </summary>
    Private Sub btnDeleteAllCasings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAllCasings.Click
        Dim C As Integer = Me.DataSet_Target.tblWellPathCasing.Rows.Count
        If C = 0 Then Exit Sub
        ' Deleting an Added row removes it from Rows, so the loop runs backwards to keep the
        ' remaining indexes valid.
        For i As Integer = C - 1 To 0 Step -1
            Call DataSet_Target.tblWellPathCasing.Rows(i).Delete()
        Next

        Me.TblWellPathCasingTableAdapter.Update(Me.DataSet_Target.tblWellPathCasing)
        Me.TblWellPathCasingTableAdapter.FillByWellID(Me.DataSet_Target.tblWellPathCasing, WellID)

    End Sub

    ''' <summary>
    ''' Moving the form asks the 3D view to render again.
    ''' </summary>
    Private Sub Casing_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
        LT_Viewer.frm3D.RenderTV(0, True)
    End Sub

    ''' <summary>
    ''' Fires once: clicks Add Layer, then stops itself.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.btnAddLayer.PerformClick()
        Me.Timer1.Stop()
        Me.Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' After load, writes Depth_Flag 0 for MD or 1 for TVD to every row. It saves with the same
    ''' convert-back, update, refill and convert sequence as GridDataChange, then renames the depth
    ''' column titles. On a switch to TVD it finds the first survey station with inclination of 90
    ''' or more and warns that casings set deeper in TVD will be ignored.
    ''' </summary>
    Private Sub radMD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radMD.CheckedChanged
        If blnLoading Then Exit Sub
        If DataSet_Target.tblWellPathCasing.Rows.Count > 0 Then
            For i As Integer = 0 To DataSet_Target.tblWellPathCasing.Rows.Count - 1
                DataSet_Target.tblWellPathCasing.Rows(i).Item("Depth_Flag") = IIf(sender.checked = True, 0, 1)
            Next
            CheckMeterSystem()
            Me.TblWellPathCasingTableAdapter.Update(Me.DataSet_Target.tblWellPathCasing)
            Me.TblWellPathCasingTableAdapter.FillByWellID(Me.DataSet_Target.tblWellPathCasing, WellID)
            ConvertToMeterSystem()
        End If

        Me.GridWellData.BeginInit()

        If sender.checked = True Then
            Me.GridWellData.Columns("Top Depth").Title = "Top MD"
            Me.GridWellData.Columns("Set Depth").Title = "Set MD"
        Else
            Me.GridWellData.Columns("Top Depth").Title = "Top TVD"
            Me.GridWellData.Columns("Set Depth").Title = "Set TVD"
        End If
        

        Me.GridWellData.EndInit()

        If sender.checked = False Then
            Dim isBeyond90Inc As Boolean = False
            Dim val As Double = 0
            Dim tvd As Double = 0
            LimitMD = 1000000
            For i As Integer = 0 To CurXSurveys(WellID).XSurvey.Count - 1
                With CurXSurveys(WellID).XSurvey(i)
                    If .Inc >= 90 Then
                        val = .Inc
                        LimitMD = .MD
                        ' tvd is a Double, so the two-decimal text is parsed back; it is used only
                        ' in the message.
                        tvd = Format(.TVD, "0.00")
                        isBeyond90Inc = True
                        Exit For
                    End If
                End With
            Next
            If isBeyond90Inc Then
                MessageBox.Show("At TVD = " & tvd & " , Inc > 90 , so all casings having set TVD > " & tvd & " will be ignored.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Delete and Insert keys act on the grid. In field viewer mode rights are not checked;
    ''' otherwise DeleteCasing or EditCasing is required. Delete takes the first selected row as
    ''' curGridRow. Insert refuses more than one selected row and uses curGridRow as last set by a
    ''' click.
    ''' </summary>
    Private Sub GridWellData_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridWellData.KeyDown
        If Me.GridWellData.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If indexCurveTypeInDataGrid = 3 Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Delete
                If intViewer <> TypeUsage.Field AndAlso Not User.DeleteCasing Then Exit Sub
                curGridRow = DirectCast(Me.GridWellData.SelectedRows(0), Xceed.Grid.DataRow)
                GridDataChange(Me.GridWellData.Tag, 1)

            Case Keys.Insert
                If intViewer <> TypeUsage.Field AndAlso Not User.EditCasing Then Exit Sub

                If Me.GridWellData.SelectedRows.Count > 1 Then
                    MsgBox("Please select one row only, after the point of insertion", vbInformation, "Inserting Data Row")
                    Exit Sub
                End If

                GridDataChange(Me.GridWellData.Tag, 2)

        End Select
    End Sub

    ''' <summary>
    ''' Asks the 3D form for casing depths and size IDs derived from the curve's lithologies; on
    ''' failure the user is told to set casing sizes in the Lithology Editor. After a confirmation
    ''' that defaults to No, CreateCasingsFromLithologies receives those arrays. The rows are then
    ''' refilled from the database, converted for display, and the last one is selected.
    ''' </summary>
    Private Sub btnCreateCasingsFromLith_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateCasingsFromLith.Click
        Dim casingDepths As Double() = Nothing
        Dim casingSize_ID As Double() = Nothing

        Dim success As Boolean = LT_Viewer.frm3D.SearchCasingFromLithologies(WellID, casingDepths, casingSize_ID)
        If success = False Then
            Dim msg As String = "Please set casing's sizes and weights (other than ""None, 0"" setting) in the form ""Lithology Editor"" for this curve before using this feature."
            Dim result As System.Windows.Forms.DialogResult = MessageBox.Show(msg, "Create Casings From Lithologies", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim msg As String = "Do you really want to create or update casings for this curve based on lithologies?"
            Dim result As System.Windows.Forms.DialogResult = MessageBox.Show(msg, "Create Casing From Lithologies", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = Windows.Forms.DialogResult.No Then Exit Sub
            LT_Viewer.frm3D.CreateCasingsFromLithologies(WellID, casingDepths, casingSize_ID)
            Me.TblWellPathCasingTableAdapter.FillByWellID(Me.DataSet_Target.tblWellPathCasing, WellID)
            ConvertToMeterSystem()
            Dim i As Integer = Me.DataSet_Target.tblWellPathCasing.Rows.Count - 1

            With Me.GridWellData
                If i >= 0 Then
                    .CurrentRow = .DataRows(i)
                    .CurrentRow.BringIntoView()

                End If

            End With
        End If
    End Sub

    Private Sub txtCurveName_TextChanged(sender As Object, e As EventArgs) Handles txtCurveName.TextChanged

    End Sub

    ''' <summary>
    ''' Adds a size to the casing look-up from three text boxes, all in imperial units: size as
    ''' whole inches plus an optional fraction, weight in lbs/ft and ID in inches. OD is computed
    ''' from the size text. A size and weight pair already in the look-up is refused; otherwise a
    ''' row is appended with the next ID1 and the look-ups are reloaded.
    ''' </summary>
    Private Sub btnAddNewCasingSize_Click(sender As Object, e As EventArgs) Handles btnAddNewCasingSize.Click
        ' get data from textBoxes - then save into database

        Dim strSizeInFraction As String
        Dim dbWeight_Input As Double
        Dim dbID As Double
        Dim curOD As Double = 0.0

        Try

            strSizeInFraction = txtSize.Text.Trim
            If strSizeInFraction = "" Then
                MessageBox.Show("Please enter a valid size (fraction format), for example: 7 5/8 .")
                txtSize.Focus()
                Exit Sub
            Else
                Dim strSizeWithoutSpace As String
                ' Spaces become backticks before the split, so runs of spaces give empty tokens,
                ' which are skipped below.
                strSizeWithoutSpace = strSizeInFraction.Replace(" ", "`")
                Dim arrSize As String() = strSizeWithoutSpace.Split("`")
                Dim intValue As Double = 0
                Dim decValue As Double = 0
                Dim M As Boolean = False 'check valid type: 7 5/8
                Dim index As Integer
                ' The first numeric token is the whole part. Later tokens with a slash after their
                ' first character give the fraction, and the last such token wins. "7 5/8" gives 7
                ' + 0.625 = 7.625. A size with no numeric token, such as "5/8" alone, leaves both
                ' parts 0, so OD becomes 0.
                If arrSize.GetUpperBound(0) >= 0 Then
                    For i As Integer = 0 To arrSize.GetUpperBound(0)
                        If intValue = 0 Then
                            If Not IsNumeric(arrSize(i)) Then
                                M = True
                            Else
                                index = i
                                intValue = arrSize(i)
                            End If
                        End If

                        If intValue > 0 AndAlso i > index Then
                            If arrSize(i) <> "" Then
                                Dim charArray() As Char = arrSize(i).ToCharArray
                                Dim vt As Integer = arrSize(i).IndexOf("/"c)

                                If vt > 0 Then
                                    Dim numberator As String = arrSize(i).Substring(0, vt)
                                    Dim denominator As String = arrSize(i).Substring(vt + 1)
                                    decValue = CDbl(numberator) / CDbl(denominator)
                                End If

                            End If

                        End If
                    Next
                    curOD = Format(intValue + decValue, "0.000")

                Else
                    MessageBox.Show("Please enter a valid size (inches) in fraction format, for example: 7 5/8 .", "Check Size")
                    txtSize.Focus()
                    Exit Sub

                End If
            End If
            If Not IsNumeric(txtWeight.Text) Then
                MessageBox.Show("Please enter a valid weight (lbs/ft), for example: 88.25 .", "Check Weight")
                txtWeight.Focus()
                Exit Sub
            End If
            ' Weight is rounded to two decimals and ID to three before the duplicate check and the
            ' new row use them.
            dbWeight_Input = Format(CDbl(txtWeight.Text), "0.00")


            If Not IsNumeric(txtID.Text) Then
                MessageBox.Show("Please enter a valid ID (inches), for example: 6.625 .", "Check ID")
                txtID.Focus()
                Exit Sub
            Else
                dbID = Format(CDbl(txtID.Text), "0.000")
            End If

            
            Dim tblCasingSize As New Dataset_Target.tbkCASING1DataTable
            ' The duplicate check passes the trimmed size text as typed and the rounded weight.
            TbkCASING1TableAdapter.FillBySizeWeight(tblCasingSize, strSizeInFraction, dbWeight_Input)
            If tblCasingSize.Rows.Count > 0 Then
                MessageBox.Show("The casing look-up table already has this casing size.", "Add Casing Size", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                'save into database
                TbkCASING1TableAdapter.Fill(tblCasingSize)
                Dim stt_ID As Double = 0
                If tblCasingSize.Rows.Count > 0 Then
                    stt_ID = tblCasingSize.Rows(tblCasingSize.Rows.Count - 1).Item("ID1")
                End If


                Dim newRow As System.Data.DataRow = tblCasingSize.NewRow()
                tblCasingSize.Rows.Add(newRow)
                newRow("ID1") = stt_ID + 1
                newRow("Size") = strSizeInFraction
                newRow("Weight") = dbWeight_Input
                newRow("ID") = dbID
                newRow("OD") = curOD

                ' The row keeps the imperial values. LoadCriticalTables then refills and converts
                ' both look-ups so the new size appears in the drop-downs.
                TbkCASING1TableAdapter.Update(tblCasingSize)
                Call LoadCriticalTables()

            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "btnAddNewCasingSize_Click")
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

    End Sub
End Class
