' Stand-in for Xceed.Grid.GridControl, built on a WinForms DataGridView that shows the data rows;
' the fixed header rows are a Label (TextRow), the column headers (ColumnManagerRow) and a one-row
' DataGridView (InsertionRow).
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace Xceed.Grid
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly V As New RowsView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2, .BackgroundColor = SystemColors.Window, .ScrollBars = ScrollBars.Vertical}
        ''' The sideways scroll bar: its value is the number of columns scrolled past (see ScrollColumns).
        Private ReadOnly H As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False, .SmallChange = 1, .LargeChange = 1}
        Private Shift As Integer
        ''' Mono's DataGridView's own first column shown (on .NET: none).
        Private Shared ReadOnly FirstColumn As Reflection.FieldInfo = GetType(DataGridView).GetField("first_col_index", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Private ReadOnly cache As New Dictionary(Of String, Column)(StringComparer.OrdinalIgnoreCase)
        Private mTemplate As DataRow
        Private mInit As Integer
        Private Undo As DataGridViewCell, Before As Object, Binding As Boolean
        Private mUIStyle As Xceed.UI.UIStyle
        Public ReadOnly Property Columns As New ColumnList
        Public ReadOnly Property DataRows As DataRowList
        Public ReadOnly Property FixedHeaderRows As RowList
        Public ReadOnly Property DataRowTemplateStyles As StyleList
        Public Property [ReadOnly] As Boolean
        Public Property SingleClickEdit As Boolean
        Public Property UIVirtualizationMode As UIVirtualizationMode
        Public Property ErrorBehaviors As ErrorBehaviors
        Public Property CellEditorDisplayConditions As CellEditorDisplayConditions
        Public Property GridLineBackColor As Color
        Public Event DataRowsChanged As EventHandler

        Public Sub New()
            DataRows = New DataRowList(Me)
            FixedHeaderRows = New RowList(Me)
            DataRowTemplateStyles = New StyleList(Me)
            Controls.Add(V) : Controls.Add(H)
            Hook(V)
            AddHandler H.ValueChanged, Sub() If H.Value <> Shift Then ScrollColumns(H.Value)
            AddHandler V.SizeChanged, Sub() ScrollColumns(Shift)
            AddHandler V.DataBindingComplete, Sub() SyncColumns()
            AddHandler V.RowsAdded, Sub() If Not Binding Then RaiseEvent DataRowsChanged(Me, EventArgs.Empty)
            AddHandler V.RowsRemoved, Sub() If Not Binding Then RaiseEvent DataRowsChanged(Me, EventArgs.Empty)
            AddHandler V.ColumnWidthChanged, Sub(s, e) CopyWidth(e.Column, Insertion?.V)
            AddHandler V.Scroll, AddressOf V_Scroll
            AddHandler V.CellFormatting, AddressOf V_CellFormatting
            AddHandler V.RowHeaderMouse, AddressOf RaiseSelector
            ' The pointer over the rows is over the grid (but while a cell is edited, as a hover that focuses the grid would end the edit).
            AddHandler V.MouseHover, Sub(s, e) If Not {V, Insertion?.V}.Any(Function(g) g IsNot Nothing AndAlso g.IsCurrentCellInEditMode) Then OnMouseHover(e)
            AddHandler V.MouseLeave, Sub(s, e) OnMouseLeave(e)
        End Sub

        ''' The focus given to the grid goes to its rows, which the wheel then scrolls.
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            V.Focus()
        End Sub

        Public Property DataSource As Object
            Get
                Return V.DataSource
            End Get
            Set(value As Object)
                If V.BindingContext Is Nothing Then V.BindingContext = New BindingContext
                Binding = True
                If value Is V.DataSource Then V.DataSource = Nothing
                V.DataSource = value
                Binding = False
                SyncColumns(True)
            End Set
        End Property

        Public Property DataRowTemplate As DataRow
            Get
                If mTemplate Is Nothing Then Me.DataRowTemplate = New DataRow
                Return mTemplate
            End Get
            Set(value As DataRow)
                mTemplate = value : value.G = Me : value.Apply()
            End Set
        End Property

        Public Property UIStyle As Xceed.UI.UIStyle
            Get
                Return mUIStyle
            End Get
            Set(value As Xceed.UI.UIStyle)
                mUIStyle = value
                V.EnableHeadersVisualStyles = value = Xceed.UI.UIStyle.System
            End Set
        End Property
        Public Property GridLineColor As Color
            Get
                Return V.GridColor
            End Get
            Set(value As Color)
                V.GridColor = value
            End Set
        End Property
        Public Property SelectionBackColor As Color
            Get
                Return V.DefaultCellStyle.SelectionBackColor
            End Get
            Set(value As Color)
                V.DefaultCellStyle.SelectionBackColor = value
            End Set
        End Property
        Public Property SelectionForeColor As Color
            Get
                Return V.DefaultCellStyle.SelectionForeColor
            End Get
            Set(value As Color)
                V.DefaultCellStyle.SelectionForeColor = value
            End Set
        End Property

        Public Property CurrentRow As Row
            Get
                If Insertion IsNot Nothing AndAlso Insertion.V.ContainsFocus Then Return Insertion
                Return If(V.CurrentRow Is Nothing, Nothing, RowOf(V.CurrentRow))
            End Get
            Set(value As Row)
                If value Is Nothing OrElse value.R Is Nothing OrElse value.R.Index < 0 Then Return
                Dim c = value.R.Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(x) x.Visible)
                If c IsNot Nothing Then c.DataGridView.CurrentCell = c
            End Set
        End Property

        Public Property CurrentCell As Cell
            Get
                Dim g = If(Insertion IsNot Nothing AndAlso Insertion.V.ContainsFocus, Insertion.V, V)
                Return If(g.CurrentCell Is Nothing, Nothing, CellAt(g, g.CurrentCell.RowIndex, g.CurrentCell.ColumnIndex))
            End Get
            Set(value As Cell)
                Dim c = value?.DC()
                If c Is Nothing OrElse c.RowIndex < 0 OrElse Not c.Visible Then Return
                c.DataGridView.CurrentCell = c
                c.DataGridView.Focus()
            End Set
        End Property

        Public ReadOnly Property SelectedRows As List(Of Row)
            Get
                Dim ix As New SortedSet(Of Integer)
                For Each r As DataGridViewRow In V.SelectedRows
                    ix.Add(r.Index)
                Next
                For Each c As DataGridViewCell In V.SelectedCells
                    ix.Add(c.RowIndex)
                Next
                Return ix.Where(Function(i) i >= 0).Select(Function(i) CType(DataRows(i), Row)).ToList()
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInit += 1
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If mInit > 0 Then mInit -= 1
            If mInit = 0 Then SyncColumns()
        End Sub

        Protected Overrides Sub OnInvalidated(e As InvalidateEventArgs)
            MyBase.OnInvalidated(e)
            V.Invalidate()
        End Sub

        Protected Overrides Sub OnContextMenuStripChanged(e As EventArgs)
            MyBase.OnContextMenuStripChanged(e)
            V.ContextMenuStrip = ContextMenuStrip
            If Insertion IsNot Nothing Then Insertion.V.ContextMenuStrip = ContextMenuStrip
        End Sub

        Friend ReadOnly Property Insertion As InsertionRow
            Get
                Return FixedHeaderRows.OfType(Of InsertionRow).FirstOrDefault()
            End Get
        End Property

        Friend Function RowOf(r As DataGridViewRow) As DataRow
            Dim w = TryCast(r.Tag, DataRow)
            If w Is Nothing Then w = New DataRow(Me, r) : r.Tag = w
            Return w
        End Function

        Friend Function CellAt(g As DataGridView, row As Integer, col As Integer) As Cell
            If row < 0 OrElse col < 0 OrElse col >= Columns.Count Then Return Nothing
            Dim cr As CellRow = If(g Is V, RowOf(V.Rows(row)), CType(Insertion, CellRow))
            Return cr.Cells(col)
        End Function

        ''' Builds the column list from the DataGridView's columns, keeping each field's column,
        ''' template cell and insertion cell (with their settings and handlers) across rebinding.
        ''' The columns follow the data source; Force: at once, within BeginInit/EndInit too, as binding a source makes its columns.
        Friend Sub SyncColumns(Optional ByVal Force As Boolean = False)
            If mInit > 0 AndAlso Not Force Then Return
            For Each c In Columns.Where(Function(x) Not cache.ContainsKey(x.FieldName)).ToList()
                cache(c.FieldName) = c
            Next
            Columns.Clear()
            Dim tcells = DataRowTemplate.Cells
            Dim props = If(V.DataSource Is Nothing OrElse V.BindingContext Is Nothing, Nothing, V.BindingContext(V.DataSource, V.DataMember).GetItemProperties())
            For Each d As DataGridViewColumn In V.Columns.Cast(Of DataGridViewColumn).OrderBy(Function(x) x.Index)
                Dim name = If(d.DataPropertyName <> "", d.DataPropertyName, d.Name), c As Column = Nothing
                ' Mono makes the columns bound to a list that is not an IBindingList read-only; only a read-only property is.
                Dim p = If(props Is Nothing OrElse d.DataPropertyName = "", Nothing, props.Find(d.DataPropertyName, True))
                If p IsNot Nothing Then d.ReadOnly = p.IsReadOnly
                If Not cache.TryGetValue(name, c) Then c = New DataBoundColumn(name) : cache(name) = c
                c.D = d : Columns.Add(c)
                If c.T Is Nothing Then c.T = New DataCell
                c.T.Col = c : c.T.Row = mTemplate
                d.SortMode = If(FixedHeaderRows.OfType(Of ColumnManagerRow).Any(Function(m) Not m.AllowSort), DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
            Next
            tcells.Clear()
            For Each c In Columns
                tcells.Add(c.T)
            Next
            Dim ins = Insertion
            If ins IsNot Nothing Then
                ' Mono's grid, its columns cleared under a current cell, fails leaving that cell (a reload while the row is typed in).
                ins.V.CurrentCell = Nothing
                ins.V.Columns.Clear()
                ins.Cells.Clear()
                For Each c In Columns
                    c.I = New DataGridViewTextBoxColumn With {.Name = c.FieldName, .ValueType = c.D.ValueType, .SortMode = DataGridViewColumnSortMode.NotSortable}
                    ins.V.Columns.Add(c.I)
                    If c.IC Is Nothing Then c.IC = New InsertionCell
                    c.IC.Col = c : c.IC.Row = ins : ins.Cells.Add(c.IC)
                Next
                If Columns.Count > 0 Then ins.R = ins.V.Rows(ins.V.Rows.Add())
                ins.V.RowHeadersWidth = V.RowHeadersWidth
            End If
            For Each c In Columns
                c.Apply()
                CopyWidth(c.D, ins?.V)
                c.T.Apply()
            Next
            ' Mono's grid puts a column given a taken display index after or before the one there by their indexes, so one by
            ' one the visible indexes set land elsewhere: the columns that have one go to the end instead, in its order.
            For Each c In Columns.Where(Function(x) x.mIndex.HasValue).OrderBy(Function(x) x.mIndex.Value)
                For Each d In {c.D, c.I}
                    If d?.DataGridView IsNot Nothing Then d.DisplayIndex = d.DataGridView.Columns.Count
                Next
            Next
            ApplyHeaders()
            ApplyStyles()
            ScrollColumns(Shift)
            RaiseEvent DataRowsChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub CopyWidth(d As DataGridViewColumn, g As DataGridView)
            If g Is Nothing OrElse d.Index >= g.Columns.Count Then Return
            Dim c = g.Columns(d.Index)
            ' The width last: its change is copied back, with the visibility and place, to the column given.
            c.Visible = d.Visible : c.DisplayIndex = Math.Min(d.DisplayIndex, g.Columns.Count - 1) : c.Width = d.Width
        End Sub

        ''' Lays out the fixed header rows above the data rows and styles the column headers.
        Friend Sub ApplyHeaders()
            Dim ins = Insertion
            Dim cm = FixedHeaderRows.OfType(Of ColumnManagerRow).FirstOrDefault()
            Dim hv = If(ins IsNot Nothing AndAlso ins.Visible, ins.V, V), show = cm Is Nothing OrElse cm.Visible
            V.ColumnHeadersVisible = show AndAlso hv Is V
            If ins IsNot Nothing Then ins.V.ColumnHeadersVisible = show AndAlso hv Is ins.V
            If cm Is Nothing Then SizeInsertion() : Return
            For Each g In {V, ins?.V}
                If g Is Nothing Then Continue For
                cm.CopyTo(g.ColumnHeadersDefaultCellStyle)
                g.ColumnHeadersDefaultCellStyle.WrapMode = If(cm.WordWrap, DataGridViewTriState.True, DataGridViewTriState.False)
                If cm.Height > 0 Then
                    g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
                    g.ColumnHeadersHeight = Math.Max(4, cm.Height)
                End If
            Next
            SizeInsertion()
        End Sub

        Private Sub SizeInsertion()
            Dim g = Insertion?.V
            If g IsNot Nothing Then g.Height = g.RowTemplate.Height + If(g.ColumnHeadersVisible, g.ColumnHeadersHeight, 0) + 3
        End Sub

        ''' The template styles alternate over the data rows.
        Friend Sub ApplyStyles()
            Dim st = DataRowTemplateStyles
            V.RowsDefaultCellStyle = New DataGridViewCellStyle
            V.AlternatingRowsDefaultCellStyle = New DataGridViewCellStyle
            If st.Count > 0 Then st(0).CopyTo(V.RowsDefaultCellStyle)
            If st.Count > 1 Then st(1).CopyTo(V.AlternatingRowsDefaultCellStyle)
            If st.Count = 1 Then st(0).CopyTo(V.AlternatingRowsDefaultCellStyle)
        End Sub

        ''' Puts the controls of the header rows on top, in order, and the data rows below.
        Friend Sub Relayout()
            SuspendLayout()
            Controls.Clear()
            Controls.Add(V) : Controls.Add(H)
            For Each r In FixedHeaderRows.Reverse()
                If TypeOf r Is TextRow Then Controls.Add(CType(r, TextRow).L)
                If TypeOf r Is InsertionRow Then Controls.Add(CType(r, InsertionRow).V)
            Next
            ResumeLayout()
            SyncColumns()
        End Sub

        Friend Sub AddInsertion(r As InsertionRow)
            Hook(r.V)
            AddHandler r.V.ColumnWidthChanged, Sub(s, e) CopyWidth(e.Column, V)
            AddHandler r.V.Scroll, AddressOf V_Scroll
            AddHandler r.V.Leave, Sub() If r.Cells.Any(Function(c) c.Value IsNot Nothing AndAlso Not IsDBNull(c.Value)) Then r.EndEdit()
        End Sub

        ''' The columns that scroll sideways (shown and not fixed), in their order.
        Private Function Scrolling() As List(Of Column)
            Return Columns.Where(Function(c) c.Visible AndAlso Not c.Fixed AndAlso c.D IsNot Nothing).OrderBy(Function(c) c.D.DisplayIndex).ToList()
        End Function

        ''' The first of the columns s up to s(last) that fit beside the row headers and the fixed columns, with them.
        Private Function FirstFitting(s As List(Of Column), last As Integer) As Integer
            Dim room = V.ClientSize.Width - If(V.RowHeadersVisible, V.RowHeadersWidth, 0) - SystemInformation.VerticalScrollBarWidth - Columns.Where(Function(c) c.Visible AndAlso c.Fixed).Sum(Function(c) c.Width)
            Dim n = last + 1
            Do While n > 0 AndAlso s.Skip(n - 1).Take(last - n + 2).Sum(Function(c) c.Width) <= room
                n -= 1
            Loop
            Return Math.Max(0, Math.Min(n, last))
        End Function

        ''' Mono's DataGridView keeps no column fixed when it scrolls, nor the titles of the insertion row over the rows: the grid
        ''' scrolls sideways by hiding its first n columns that are not fixed, in the rows and the titles alike, as far as the last ones fit.
        Private Sub ScrollColumns(n As Integer)
            Dim s = Scrolling(), last = FirstFitting(s, s.Count - 1)
            Shift = Math.Max(0, Math.Min(n, last))
            For Each c In Columns
                Dim i = s.IndexOf(c)
                c.Scrolled = i >= 0 AndAlso i < Shift
                For Each d In {c.D, c.I}
                    If d IsNot Nothing AndAlso d.Visible <> (c.Visible AndAlso Not c.Scrolled) Then d.Visible = c.Visible AndAlso Not c.Scrolled
                Next
            Next
            H.Maximum = last : H.Value = Shift : H.Visible = last > 0
        End Sub

        ''' Mono scrolls a grid sideways by itself to show the current cell: its first column goes back, and the grid scrolls its own way to that cell.
        Private Sub V_Scroll(sender As Object, e As ScrollEventArgs)
            If e.ScrollOrientation <> ScrollOrientation.HorizontalScroll Then Return
            Dim g = CType(sender, DataGridView)
            FirstColumn?.SetValue(g, 0)
            Dim s = Scrolling(), r = If(g.CurrentCell Is Nothing, -1, s.IndexOf(Columns(g.CurrentCell.ColumnIndex)))
            If r >= 0 Then ScrollColumns(If(r < Shift, r, Math.Max(Shift, FirstFitting(s, r))))
            g.Invalidate()
        End Sub

        Private Sub V_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.ColumnIndex < 0 OrElse e.ColumnIndex >= Columns.Count Then Return
            Dim vw = Columns(e.ColumnIndex).CellViewerManager
            If vw IsNot Nothing Then e.Value = vw.GetText(e.Value) : e.FormattingApplied = True
        End Sub

        ''' Turns the user's actions on a DataGridView into the events of the grid's cells and rows.
        ''' A press gives it the keys, as a click on a window does on Windows (Mono, with no window manager, leaves them lost
        ''' after a window shown over the grid, such as a progress form, has taken them and closed).
        Private Sub Hook(g As DataGridView)
            AddHandler g.MouseDown, Sub() If Not g.ContainsFocus Then g.Focus()
            AddHandler g.CellClick, AddressOf OnCellClick
            AddHandler g.CellMouseDown, AddressOf OnCellMouseDown
            AddHandler g.CellBeginEdit, AddressOf OnCellBeginEdit
            AddHandler g.CellValidating, AddressOf OnCellValidating
            AddHandler g.CellEndEdit, AddressOf OnCellEndEdit
            AddHandler g.CellValueChanged, Sub(s, e) If Undo Is Nothing Then CellAt(g, e.RowIndex, e.ColumnIndex)?.Fire(Cell.kValue, EventArgs.Empty)
            AddHandler g.DataError, AddressOf OnDataError
            AddHandler g.CellParsing, AddressOf OnCellParsing
            AddHandler g.KeyDown, AddressOf OnGridKeyDown
            AddHandler g.KeyUp, Sub(s, e) CurrentCell?.Fire(Cell.kKeyUp, e)
        End Sub

        Private Sub OnCellClick(sender As Object, e As DataGridViewCellEventArgs)
            Dim g = CType(sender, DataGridView), c = CellAt(g, e.RowIndex, e.ColumnIndex)
            If c Is Nothing Then Return
            c.Fire(Cell.kClick, EventArgs.Empty)
            If SingleClickEdit AndAlso Not c.ReadOnly AndAlso g.CurrentCell Is c.DC() Then g.BeginEdit(True)
        End Sub

        Private Sub OnCellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs)
            CellAt(CType(sender, DataGridView), e.RowIndex, e.ColumnIndex)?.Fire(Cell.kMouseDown, New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta))
        End Sub

        ''' Row selector events go through the template row's selector, then the row's own.
        Private Sub RaiseSelector(k As Integer, row As Integer, e As MouseEventArgs)
            Dim rs = RowOf(V.Rows(row)).RowSelector
            DataRowTemplate.RowSelector.Raise(k, rs, e)
            rs.Raise(k, rs, e)
        End Sub

        Private Sub OnCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim c = CellAt(CType(sender, DataGridView), e.RowIndex, e.ColumnIndex)
            If c Is Nothing Then Return
            If c.ReadOnly Then e.Cancel = True : Return
            Before = c.Value
            c.Fire(Cell.kEntering, New EnteringEditEventArgs)
            Dim ed = TryCast(c.CellEditorManager, Editors.ComboBoxEditor)
            If ed IsNot Nothing Then e.Cancel = True : ed.Edit(c)
        End Sub

        Private Sub OnCellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
            Dim g = CType(sender, DataGridView)
            If Not g.IsCurrentCellInEditMode Then Return
            Dim c = CellAt(g, e.RowIndex, e.ColumnIndex)
            If c Is Nothing Then Return
            Select Case Leaving(c, e.FormattedValue, g.EditingControl)
                Case 1 : Undo = c.DC()
                Case 2 : e.Cancel = True
            End Select
        End Sub

        ''' Raises LeavingEdit and, when it is cancelled, ValidationError: 0 takes the new value,
        ''' 1 undoes the edit, 2 keeps the edit open.
        Friend Function Leaving(c As Cell, value As Object, editor As Control) As Integer
            Dim a As New LeavingEditEventArgs(value, editor)
            c.Fire(Cell.kLeaving, a)
            If Not a.Cancel Then Return 0
            Dim v As New CellValidationErrorEventArgs
            c.Fire(Cell.kError, v)
            Return If(v.CancelEdit, 1, 2)
        End Function

        Private Sub OnCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
            Dim g = CType(sender, DataGridView)
            If Undo IsNot Nothing AndAlso Undo Is g.CurrentCell Then Undo.Value = Before
            Undo = Nothing
            CellAt(g, e.RowIndex, e.ColumnIndex)?.Fire(Cell.kEditLeft, New EditLeftEventArgs)
        End Sub

        ''' A cancelled edit commits the cell's old value.
        Private Sub OnCellParsing(sender As Object, e As DataGridViewCellParsingEventArgs)
            Dim g = CType(sender, DataGridView)
            If Undo Is Nothing OrElse Undo IsNot g.CurrentCell Then Return
            e.Value = Before : e.ParsingApplied = True : Undo = Nothing
        End Sub

        Private Sub OnDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
            Dim g = CType(sender, DataGridView), c = CellAt(g, e.RowIndex, e.ColumnIndex)
            If c Is Nothing Then Return
            Dim v As New CellValidationErrorEventArgs
            c.Fire(Cell.kError, v)
            If v.CancelEdit Then g.CancelEdit()
            e.Cancel = Not v.CancelEdit
        End Sub

        Private Sub OnGridKeyDown(sender As Object, e As KeyEventArgs)
            CurrentCell?.Fire(Cell.kKeyDown, e)
            If Not e.Handled Then OnKeyDown(e)
        End Sub
    End Class

    ''' The data rows of the grid, in the order the DataGridView shows them.
    Public Class DataRowList
        Implements IEnumerable(Of DataRow)
        Private ReadOnly G As GridControl
        Friend Sub New(g As GridControl)
            Me.G = g
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Sync()
                Return G.V.Rows.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As DataRow
            Get
                Sync()
                Return G.RowOf(G.V.Rows(index))
            End Get
        End Property
        ''' The rows follow the bound list, which a plain list changes without telling the grid.
        Private Sub Sync()
            Dim l = TryCast(G.V.DataSource, System.Collections.IList)
            If l Is Nothing OrElse l.Count = G.V.Rows.Count Then Return
            Dim cm = CType(G.V.BindingContext(l, G.V.DataMember), CurrencyManager)
            ' Mono's grid, reset while it shows no row, fails scrolling to a current row past the first.
            If cm.Position > 0 AndAlso cm.Position < l.Count AndAlso G.V.DisplayedRowCount(False) = 0 Then cm.Position = 0
            cm.Refresh()
        End Sub
        Public Function IndexOf(row As DataRow) As Integer
            Return If(row Is Nothing OrElse row.R Is Nothing OrElse row.R.DataGridView IsNot G.V, -1, row.R.Index)
        End Function
        Public Sub Clear()
            If G.V.DataSource IsNot Nothing Then G.DataSource = Nothing Else G.V.Rows.Clear()
        End Sub
        Public Sub RemoveAt(index As Integer)
            Item(index).Remove()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of DataRow) Implements IEnumerable(Of DataRow).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class RowList
        Inherits Collection(Of Row)
        Private ReadOnly G As GridControl
        Friend Sub New(g As GridControl)
            Me.G = g
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Row)
            MyBase.InsertItem(index, item)
            item.G = G : item.Apply()
            If TypeOf item Is InsertionRow Then G.AddInsertion(CType(item, InsertionRow))
            G.Relayout()
        End Sub
    End Class

    Public Class StyleList
        Inherits Collection(Of VisualGridElementStyle)
        Private ReadOnly G As GridControl
        Friend Sub New(g As GridControl)
            Me.G = g
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As VisualGridElementStyle)
            MyBase.InsertItem(index, item)
            item.G = G : G.ApplyStyles()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            G.ApplyStyles()
        End Sub
    End Class

    ''' The DataGridView of the data rows. Mono's raises no cell mouse events for a row header: a press (0), click (1) or double
    ''' click (2) on one is told here, a press once the DataGridView has selected the row (or, with Ctrl, added or taken it from the selection).
    ''' A right press on a picked row keeps the rows picked with it (Mono's DataGridView would pick that row alone), as the row menu reads them.
    ''' A right press on the current cell opens no editor (Mono's DataGridView opens it on a press of any button, .NET's on a left click only): it brings the menu.
    Friend Class RowsView
        Inherits DataGridView
        Friend Event RowHeaderMouse(kind As Integer, row As Integer, e As MouseEventArgs)
        Private RightPress As Boolean
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim h = HitTest(e.X, e.Y)
            Dim picked = If(e.Button = MouseButtons.Right AndAlso h.Type = DataGridViewHitTestType.RowHeader AndAlso h.RowIndex >= 0 AndAlso Rows(h.RowIndex).Selected, SelectedRows.Cast(Of DataGridViewRow).ToList(), New List(Of DataGridViewRow))
            RightPress = e.Button = MouseButtons.Right : MyBase.OnMouseDown(e) : RightPress = False
            picked.ForEach(Sub(r) r.Selected = True)
            OnRowHeader(0, e)
        End Sub
        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            e.Cancel = RightPress
            If Not e.Cancel Then MyBase.OnCellBeginEdit(e)
        End Sub
        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e) : OnRowHeader(1, e)
        End Sub
        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e) : OnRowHeader(2, e)
        End Sub
        Private Sub OnRowHeader(kind As Integer, e As MouseEventArgs)
            Dim h = HitTest(e.X, e.Y)
            If h.Type = DataGridViewHitTestType.RowHeader AndAlso h.RowIndex >= 0 Then RaiseEvent RowHeaderMouse(kind, h.RowIndex, e)
        End Sub
    End Class
End Namespace
