' Stand-in for Xceed.Grid: rows, cells, columns, styles, enums and event args of the grid,
' each shown through the DataGridView cells, rows and columns of GridControl.
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace Xceed.Grid
    Public Enum HorizontalAlignment
        Left
        Center
        Right
    End Enum
    Public Enum VerticalAlignment
        Top
        Center
        Bottom
    End Enum
    Public Enum AutoHeightMode
        None
        AllContent
        Minimum
    End Enum
    Public Enum UIVirtualizationMode
        None
        DisplayedCellsAndEditor
    End Enum
    <Flags> Public Enum CellEditorDisplayConditions
        None = 0
        CurrentCell = 16
    End Enum
    <Flags> Public Enum ErrorBehaviors
        None = 0
        ConversionInit = 1
        Standard = 3
    End Enum

    Public Delegate Sub EditLeftEventHandler(sender As Object, e As EditLeftEventArgs)
    Public Class EditLeftEventArgs
        Inherits EventArgs
    End Class
    Public Class EnteringEditEventArgs
        Inherits EventArgs
    End Class
    Public Class LeavingEditEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property NewValue As Object
        Public ReadOnly Property CellEditorControl As Control
        Friend Sub New(newValue As Object, editor As Control)
            Me.NewValue = newValue : CellEditorControl = editor
        End Sub
    End Class
    Public Class CellValidationErrorEventArgs
        Inherits EventArgs
        Public Property CancelEdit As Boolean = True
    End Class
    Public Class RowInsertedEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataRow As DataRow
        Friend Sub New(row As DataRow)
            DataRow = row
        End Sub
    End Class

    ''' Colours, font, alignment and tag shared by rows, cells and styles; Apply shows them.
    Public Class GridElement
        Friend G As GridControl
        Friend mBack, mFore As Color
        Friend mFont As Font
        Private mH As HorizontalAlignment, mV As VerticalAlignment, mAligned As Boolean
        Public Property Tag As Object

        Public Property BackColor As Color
            Get
                Return mBack
            End Get
            Set(value As Color)
                mBack = value : Apply()
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return mFore
            End Get
            Set(value As Color)
                mFore = value : Apply()
            End Set
        End Property
        Public Property Font As Font
            Get
                Return If(mFont, If(G IsNot Nothing, G.Font, Control.DefaultFont))
            End Get
            Set(value As Font)
                mFont = value : Apply()
            End Set
        End Property
        Public Property HorizontalAlignment As HorizontalAlignment
            Get
                Return mH
            End Get
            Set(value As HorizontalAlignment)
                mH = value : mAligned = True : Apply()
            End Set
        End Property
        Public Property VerticalAlignment As VerticalAlignment
            Get
                Return mV
            End Get
            Set(value As VerticalAlignment)
                mV = value : mAligned = True : Apply()
            End Set
        End Property
        Public Sub ResetBackColor()
            BackColor = Color.Empty
        End Sub
        Public Sub ResetForeColor()
            ForeColor = Color.Empty
        End Sub

        Friend ReadOnly Property Alignment As DataGridViewContentAlignment
            Get
                Return CType(1 << (mH + 4 * mV), DataGridViewContentAlignment)
            End Get
        End Property
        ''' Copies the colours, font and alignment that are set into a DataGridView style.
        Friend Sub CopyTo(s As DataGridViewCellStyle)
            s.BackColor = mBack : s.ForeColor = mFore : s.Font = mFont
            If mAligned Then s.Alignment = Alignment
        End Sub
        Friend Overridable Sub Apply()
        End Sub
    End Class

    Public Class VisualGridElementStyle
        Inherits GridElement
        Public Property ClipPartialLine As Boolean
        Friend Overrides Sub Apply()
            If G IsNot Nothing Then G.ApplyStyles()
        End Sub
    End Class

    Public Class Row
        Inherits GridElement
        Implements ISupportInitialize
        Friend R As DataGridViewRow
        Private mVisible As Boolean = True
        Private mHeight As Integer
        Private mInit As Integer

        ''' What is set on the row between BeginInit and the last EndInit is shown at that EndInit.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInit += 1
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If mInit > 0 Then mInit -= 1
            If mInit = 0 Then Apply()
        End Sub
        ''' <summary>
        ''' The mode is only stored and never read, so a row keeps its set or default height
        ''' whatever mode is chosen, whereas Xceed's grid fits a row's height to its content under
        ''' AllContent or Minimum.
        ''' </summary>
        Public Property AutoHeightMode As AutoHeightMode
        Public ReadOnly Property RowSelector As RowSelector

        Public Sub New()
            RowSelector = New RowSelector(Me)
        End Sub
        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(value As Boolean)
                mVisible = value : Apply()
            End Set
        End Property
        Public Property Height As Integer
            Get
                Return If(R IsNot Nothing, R.Height, mHeight)
            End Get
            Set(value As Integer)
                mHeight = value : Apply()
            End Set
        End Property
        Public Sub BringIntoView()
            If R Is Nothing OrElse R.Index < 0 OrElse R.Displayed Then Return
            Try
                R.DataGridView.FirstDisplayedScrollingRowIndex = R.Index
            Catch ex As InvalidOperationException
            End Try
        End Sub
        ''' A point given in the row's own coordinates, in the coordinates of the grid control.
        Public Function ClientPointToGrid(p As Point) As Point
            If R Is Nothing OrElse R.Index < 0 Then Return p
            Dim v = R.DataGridView, rr = v.GetRowDisplayRectangle(R.Index, False)
            Return New Point(p.X + rr.X + v.Left, p.Y + rr.Y + v.Top)
        End Function
        Friend Overrides Sub Apply()
            If R Is Nothing Then Return
            If mHeight > 0 Then R.Height = mHeight
            R.DefaultCellStyle.BackColor = mBack : R.DefaultCellStyle.ForeColor = mFore : R.DefaultCellStyle.Font = mFont
            Try
                R.Visible = mVisible
            Catch ex As InvalidOperationException
            End Try
        End Sub
    End Class

    Public Class RowSelector
        Public ReadOnly Property Row As Row
        Public Event MouseDown As MouseEventHandler
        Public Event Click As MouseEventHandler
        Public Event DoubleClick As MouseEventHandler
        Friend Sub New(row As Row)
            Me.Row = row
        End Sub
        Friend Sub Raise(k As Integer, sender As RowSelector, e As MouseEventArgs)
            Select Case k
                Case 0 : RaiseEvent MouseDown(sender, e)
                Case 1 : RaiseEvent Click(sender, e)
                Case 2 : RaiseEvent DoubleClick(sender, e)
            End Select
        End Sub
    End Class

    ''' A row made of one cell per column.
    Public MustInherit Class CellRow
        Inherits Row
        Implements ISupportInitialize
        Private mCells As CellList
        Private mError As String = ""

        ''' The designer's brackets around a row's set-up (a data row template or column manager row): at the end its settings go to its grid row.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Apply()
        End Sub

        Public ReadOnly Property Cells As CellList
            Get
                If mCells Is Nothing Then
                    mCells = New CellList
                    If G IsNot Nothing Then
                        For Each c In G.Columns
                            Dim cell As Cell
                            If G.DataRowTemplate Is Me Then
                                If c.T Is Nothing Then c.T = New DataCell
                                cell = c.T
                            Else
                                cell = NewCell()
                            End If
                            cell.Col = c : cell.Row = Me : mCells.Add(cell)
                        Next
                    End If
                End If
                Return mCells
            End Get
        End Property
        Friend MustOverride Function NewCell() As Cell
        Friend Overridable Function CellOf(c As Column) As DataGridViewCell
            Return Nothing
        End Function
        Public ReadOnly Property IsSelected As Boolean
            Get
                Return R IsNot Nothing AndAlso (R.Selected OrElse R.Cells.Cast(Of DataGridViewCell).Any(Function(x) x.Selected))
            End Get
        End Property
        Public ReadOnly Property IsBeingEdited As Boolean
            Get
                Return R IsNot Nothing AndAlso R.DataGridView IsNot Nothing AndAlso R.DataGridView.IsCurrentCellInEditMode AndAlso R.DataGridView.CurrentRow Is R
            End Get
        End Property
        Public Property ErrorDescription As String
            Get
                Return If(R IsNot Nothing, R.ErrorText, mError)
            End Get
            Set(value As String)
                mError = value
                If R IsNot Nothing Then R.ErrorText = value
            End Set
        End Property
        Public Sub ResetErrorDescription()
            ErrorDescription = ""
        End Sub
        Public Overridable Sub EndEdit()
            If IsBeingEdited Then R.DataGridView.EndEdit()
            Dim o = TryCast(R?.DataBoundItem, IEditableObject)
            If o IsNot Nothing Then o.EndEdit()
        End Sub
        ''' Takes the row out of the grid and out of the list it shows. The other rows keep their selection: a DataGridView bound to a
        ''' plain list is refreshed whole, and it selects its current cell alone.
        Public Sub Remove()
            If R Is Nothing OrElse R.Index < 0 Then Return
            Dim v = R.DataGridView, i = R.Index
            Dim cells = v.SelectedCells.Cast(Of DataGridViewCell).Where(Function(x) x.RowIndex <> i).Select(Function(x) New Point(x.ColumnIndex, If(x.RowIndex > i, x.RowIndex - 1, x.RowIndex))).ToList()
            Dim rows = v.SelectedRows.Cast(Of DataGridViewRow).Where(Function(x) x.Index <> i).Select(Function(x) If(x.Index > i, x.Index - 1, x.Index)).ToList()
            If v.DataSource Is Nothing Then
                v.Rows.Remove(R)
            Else
                Dim cm = CType(v.BindingContext(v.DataSource, v.DataMember), CurrencyManager)
                cm.RemoveAt(i) : cm.Refresh()
            End If
            v.ClearSelection()
            For Each c In cells : v(c.X, c.Y).Selected = True : Next
            For Each x In rows : v.Rows(x).Selected = True : Next
        End Sub
    End Class

    Public Class DataRow
        Inherits CellRow
        Public Sub New()
        End Sub
        Friend Sub New(g As GridControl, r As DataGridViewRow)
            Me.G = g : Me.R = r
        End Sub
        Public ReadOnly Property Index As Integer
            Get
                Return If(R Is Nothing, -1, R.Index)
            End Get
        End Property
        Friend Overrides Function NewCell() As Cell
            Return New DataCell
        End Function
        Friend Overrides Function CellOf(c As Column) As DataGridViewCell
            If R Is Nothing OrElse c.D Is Nothing OrElse c.D.Index >= R.Cells.Count Then Return Nothing
            Return R.Cells(c.D.Index)
        End Function
        Friend Overrides Sub Apply()
            If G IsNot Nothing AndAlso G.DataRowTemplate Is Me Then
                If Height > 0 Then G.V.RowTemplate.Height = Height
            Else
                MyBase.Apply()
            End If
        End Sub
    End Class

    Public Class ColumnManagerRow
        Inherits CellRow
        Public Property AllowSort As Boolean = True
        Public Property WordWrap As Boolean
        Friend Overrides Function NewCell() As Cell
            Return New ColumnManagerCell
        End Function
        Friend Overrides Sub Apply()
            If G IsNot Nothing Then G.ApplyHeaders()
        End Sub
    End Class

    Public Class TextRow
        Inherits Row
        Friend ReadOnly L As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 20}
        Public Property BackgroundImageAlignment As ContentAlignment
        ''' <summary>
        ''' These print settings are only stored and nothing reads them, since this stub has no
        ''' report, whereas Xceed's reporting uses a row's ReportStyle to lay out that row on the
        ''' printed page.
        ''' </summary>
        Public ReadOnly Property ReportStyle As New Reporting.ReportStyle
        Public Event DoubleClick As EventHandler
        Public Event MouseDown As MouseEventHandler

        Public Sub New()
            AddHandler L.DoubleClick, Sub(s, e) RaiseEvent DoubleClick(Me, e)
            AddHandler L.MouseDown, Sub(s, e) RaiseEvent MouseDown(Me, e)
        End Sub
        Public Property Text As String
            Get
                Return L.Text
            End Get
            Set(value As String)
                L.Text = value
            End Set
        End Property
        Friend Overrides Sub Apply()
            L.BackColor = If(mBack.IsEmpty, SystemColors.Control, mBack)
            L.ForeColor = If(mFore.IsEmpty, SystemColors.ControlText, mFore)
            If mFont IsNot Nothing Then L.Font = mFont
            If Height > 0 Then L.Height = Height
            L.Visible = Visible
            L.TextAlign = CType(Alignment, ContentAlignment)
        End Sub
    End Class

    ''' The row where new values are typed; shown by a one-row DataGridView above the data rows.
    Public Class InsertionRow
        Inherits CellRow
        Friend ReadOnly V As New DataGridView With {.Dock = DockStyle.Top, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .ScrollBars = ScrollBars.None, .ColumnHeadersVisible = False, .BackgroundColor = SystemColors.Window,
            .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2}
        Public Event EndingEdit As CancelEventHandler
        Public Event RowInserted(sender As Object, e As RowInsertedEventArgs)

        Friend Overrides Function NewCell() As Cell
            Return New InsertionCell
        End Function
        Friend Overrides Function CellOf(c As Column) As DataGridViewCell
            If R Is Nothing OrElse c.I Is Nothing Then Return Nothing
            Return R.Cells(c.I.Index)
        End Function
        Friend Overrides Sub Apply()
            V.Visible = Visible
            V.RowTemplate.DefaultCellStyle.BackColor = mBack
            If G IsNot Nothing Then G.ApplyHeaders()
        End Sub
        ''' Empties the row and hands the typed values to RowInserted as a new data row (once: a Leave inside the handler finds the row empty).
        Public Overrides Sub EndEdit()
            If V.IsCurrentCellInEditMode Then V.EndEdit()
            Dim ce As New CancelEventArgs
            RaiseEvent EndingEdit(Me, ce)
            If ce.Cancel Then Return
            Dim nr As New DataRow With {.G = G}
            For i = 0 To Cells.Count - 1
                nr.Cells(i).Value = Cells(i).Value
            Next
            For Each c In Cells
                c.Value = Nothing
            Next
            RaiseEvent RowInserted(Me, New RowInsertedEventArgs(nr))
        End Sub
    End Class

    Public Class Cell
        Inherits GridElement
        Friend Col As Column
        Friend Row As CellRow
        Private mValue As Object
        Private mRO As Boolean?
        Private Shared ReadOnly Idle As New TextBox
        Public Event Click As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event EnteringEdit(sender As Object, e As EnteringEditEventArgs)
        Public Event LeavingEdit(sender As Object, e As LeavingEditEventArgs)
        Public Event EditLeft As EditLeftEventHandler
        Public Event ValueChanged As EventHandler
        Public Event ValidationError(sender As Object, e As CellValidationErrorEventArgs)

        Friend Function DC() As DataGridViewCell
            Return If(Row Is Nothing OrElse Col Is Nothing, Nothing, Row.CellOf(Col))
        End Function
        Public ReadOnly Property ParentRow As CellRow
            Get
                Return Row
            End Get
        End Property
        Public ReadOnly Property ParentColumn As Column
            Get
                Return Col
            End Get
        End Property
        Public ReadOnly Property FieldName As String
            Get
                Return If(Col Is Nothing, "", Col.FieldName)
            End Get
        End Property
        Public Property Value As Object
            Get
                Dim c = DC()
                Return If(c Is Nothing, mValue, c.Value)
            End Get
            Set(v As Object)
                Dim c = DC()
                If c Is Nothing Then mValue = v : Return
                Dim t = If(c.OwningColumn?.ValueType, c.ValueType)
                If v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso t IsNot Nothing AndAlso Not t.IsInstanceOfType(v) Then
                    Try
                        v = Convert.ChangeType(v, If(Nullable.GetUnderlyingType(t), t))
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
                    End Try
                End If
                c.Value = v
            End Set
        End Property
        Public Property [ReadOnly] As Boolean
            Get
                If mRO.HasValue Then Return mRO.Value
                Return Col IsNot Nothing AndAlso Col.ReadOnly OrElse Row IsNot Nothing AndAlso Row.G IsNot Nothing AndAlso Row.G.ReadOnly
            End Get
            Set(value As Boolean)
                mRO = value
            End Set
        End Property
        Public Property Selected As Boolean
            Get
                Return DC() IsNot Nothing AndAlso DC().Selected
            End Get
            Set(value As Boolean)
                If DC() IsNot Nothing Then DC().Selected = value
            End Set
        End Property
        Public ReadOnly Property IsBeingEdited As Boolean
            Get
                Dim c = DC()
                Return c IsNot Nothing AndAlso c.IsInEditMode
            End Get
        End Property
        Public ReadOnly Property CellEditorManager As Editors.CellEditorManager
            Get
                If Col IsNot Nothing AndAlso Col.CellEditorManager IsNot Nothing Then Return Col.CellEditorManager
                Return New Editors.CellEditorManager(If(DC()?.DataGridView, CType(Row?.G, Control)))
            End Get
        End Property
        ''' The control holding the edited text: the grid's editor while the cell is edited.
        Public ReadOnly Property CellEditorControl As Control
            Get
                If IsBeingEdited Then Return DC().DataGridView.EditingControl
                Idle.Text = GetDisplayText()
                Return Idle
            End Get
        End Property
        ''' The cell's rectangle in the coordinates of its row.
        Public ReadOnly Property ClientRectangle As Rectangle
            Get
                Dim c = DC()
                If c Is Nothing OrElse c.RowIndex < 0 Then Return Rectangle.Empty
                Dim r = c.DataGridView.GetCellDisplayRectangle(c.ColumnIndex, c.RowIndex, False)
                Return New Rectangle(r.X, 0, r.Width, r.Height)
            End Get
        End Property
        Public Function GetDisplayText() As String
            Dim c = DC()
            Return If(c IsNot Nothing, CStr(c.FormattedValue), CStr(If(mValue Is DBNull.Value, "", mValue)))
        End Function
        Public Sub EnterEdit()
            Dim c = DC()
            If c Is Nothing OrElse c.RowIndex < 0 Then Return
            c.DataGridView.CurrentCell = c
            c.DataGridView.BeginEdit(True)
        End Sub
        Public Sub BringIntoView()
            Dim c = DC()
            If c Is Nothing OrElse c.RowIndex < 0 Then Return
            Row.BringIntoView()
            If Not c.Displayed AndAlso c.Visible AndAlso Not c.Frozen Then
                Try
                    c.DataGridView.FirstDisplayedScrollingColumnIndex = c.ColumnIndex
                Catch ex As InvalidOperationException
                End Try
            End If
        End Sub
        Friend Overrides Sub Apply()
            Dim c = DC()
            If c IsNot Nothing Then
                CopyTo(c.Style)
            ElseIf Col IsNot Nothing AndAlso Col.D IsNot Nothing AndAlso Row IsNot Nothing AndAlso Row.G IsNot Nothing AndAlso Row Is Row.G.DataRowTemplate Then
                CopyTo(Col.D.DefaultCellStyle)
            End If
        End Sub

        Friend Const kClick = 0, kMouseDown = 1, kKeyDown = 2, kKeyUp = 3, kEntering = 4, kLeaving = 5, kEditLeft = 6, kValue = 7, kError = 8
        ''' Raises an event of this cell, first through the template cell of its column.
        Friend Sub Fire(k As Integer, e As EventArgs)
            If TypeOf Row Is DataRow AndAlso Col IsNot Nothing AndAlso Col.T IsNot Nothing AndAlso Col.T IsNot Me Then Col.T.Raise(k, Me, e)
            Raise(k, Me, e)
        End Sub
        Private Sub Raise(k As Integer, s As Cell, e As EventArgs)
            Select Case k
                Case kClick : RaiseEvent Click(s, e)
                Case kMouseDown : RaiseEvent MouseDown(s, CType(e, MouseEventArgs))
                Case kKeyDown : RaiseEvent KeyDown(s, CType(e, KeyEventArgs))
                Case kKeyUp : RaiseEvent KeyUp(s, CType(e, KeyEventArgs))
                Case kEntering : RaiseEvent EnteringEdit(s, CType(e, EnteringEditEventArgs))
                Case kLeaving : RaiseEvent LeavingEdit(s, CType(e, LeavingEditEventArgs))
                Case kEditLeft : RaiseEvent EditLeft(s, CType(e, EditLeftEventArgs))
                Case kValue : RaiseEvent ValueChanged(s, e)
                Case kError : RaiseEvent ValidationError(s, CType(e, CellValidationErrorEventArgs))
            End Select
        End Sub
    End Class

    Public Class DataCell
        Inherits Cell
    End Class
    Public Class InsertionCell
        Inherits Cell
    End Class
    Public Class ColumnManagerCell
        Inherits Cell
    End Class

    Public Class CellList
        Inherits Collection(Of Cell)
        Default Public Overloads ReadOnly Property Item(fieldName As String) As Cell
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' A column of the grid; D is the DataGridView column showing it, I the insertion row's.
    Public Class Column
        Friend D, I As DataGridViewColumn
        Friend T As DataCell
        Friend IC As InsertionCell
        Private ReadOnly mField As String
        Private mTitle As String
        Private mWidth As Integer?
        Friend mIndex As Integer?
        ''' Hidden as scrolled past (GridControl.ScrollColumns).
        Friend Scrolled As Boolean
        Private mVisible As Boolean = True, mFixed As Boolean, mRO As Boolean
        Private mFormat As String, mProvider As IFormatProvider
        Public Property CellEditorManager As Editors.CellEditorManager
        ''' <summary>
        ''' Typed here as ComboBoxViewer, which GridControl's CellFormatting handler asks for each
        ''' cell's shown text, whereas Xceed's column takes any CellViewerManager.
        ''' </summary>
        Public Property CellViewerManager As Viewers.ComboBoxViewer
        ''' <summary>
        ''' Only stored and never read, so when the editor shows stays with the DataGridView's
        ''' EditOnKeystrokeOrF2 mode and SingleClickEdit, whereas Xceed's column shows its cell
        ''' editor under the conditions set here.
        ''' </summary>
        Public Property CellEditorDisplayConditions As CellEditorDisplayConditions

        Public Sub New(fieldName As String)
            mField = fieldName
        End Sub
        ''' An unbound column whose cells hold values of dataType.
        Public Sub New(fieldName As String, dataType As Type)
            mField = fieldName : Me.DataType = dataType
        End Sub
        Public ReadOnly Property DataType As Type
        Public ReadOnly Property FieldName As String
            Get
                Return mField
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(D Is Nothing, -1, D.Index)
            End Get
        End Property
        Public Property Title As String
            Get
                Return If(mTitle, mField)
            End Get
            Set(value As String)
                mTitle = value : Apply()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return If(D IsNot Nothing, D.Width, If(mWidth, 100))
            End Get
            Set(value As Integer)
                mWidth = value : Apply()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(value As Boolean)
                mVisible = value : Apply()
            End Set
        End Property
        Public Property [ReadOnly] As Boolean
            Get
                Return mRO
            End Get
            Set(value As Boolean)
                mRO = value
            End Set
        End Property
        Public Property Fixed As Boolean
            Get
                Return mFixed
            End Get
            Set(value As Boolean)
                mFixed = value : Apply()
            End Set
        End Property
        Public Property VisibleIndex As Integer
            Get
                Return If(D IsNot Nothing, D.DisplayIndex, If(mIndex, 0))
            End Get
            Set(value As Integer)
                mIndex = value : Apply()
            End Set
        End Property
        Public Property FormatSpecifier As String
            Get
                Return mFormat
            End Get
            Set(value As String)
                mFormat = value : Apply()
            End Set
        End Property
        Public Property FormatProvider As IFormatProvider
            Get
                Return mProvider
            End Get
            Set(value As IFormatProvider)
                mProvider = value : Apply()
            End Set
        End Property

        ''' Shows the settings on the DataGridView columns.
        Friend Sub Apply()
            For Each c In {D, I}
                If c Is Nothing OrElse c.DataGridView Is Nothing Then Continue For
                c.HeaderText = Title
                ' Before the width, whose change the other grid's column copies, visibility too.
                c.Visible = mVisible AndAlso Not Scrolled
                If mWidth.HasValue Then c.Width = Math.Max(c.MinimumWidth, mWidth.Value)
                If mIndex.HasValue Then c.DisplayIndex = Math.Max(0, Math.Min(mIndex.Value, c.DataGridView.Columns.Count - 1))
                If c.Visible Then c.Frozen = mFixed
                If mFormat IsNot Nothing Then c.DefaultCellStyle.Format = mFormat
                If mProvider IsNot Nothing Then c.DefaultCellStyle.FormatProvider = mProvider
            Next
        End Sub
    End Class

    Public Class DataBoundColumn
        Inherits Column
        Public Sub New(fieldName As String)
            MyBase.New(fieldName)
        End Sub
    End Class

    Public Class ColumnList
        Inherits Collection(Of Column)
        Default Public Overloads ReadOnly Property Item(fieldName As String) As Column
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Overloads Function IndexOf(fieldName As String) As Integer
            Return IndexOf(Item(fieldName))
        End Function
    End Class
End Namespace

Namespace Xceed.Grid.Reporting
    Public Enum RowHeightExpansion
        None
        Minimum
        AllContent
    End Enum
    ''' Print settings of a row; kept for the grid's printed report.
    Public Class ReportStyle
        Public Property BackgroundImage As Image
        Public Property BackgroundImageAlignment As ContentAlignment
        Public Property ClipPartialLine As Boolean
        Public Property HorizontalAlignment As HorizontalAlignment
        Public Property Indented As Boolean
        Public Property RowHeightExpansion As RowHeightExpansion
        Public Property VerticalAlignment As VerticalAlignment
        Public Property WordWrap As Boolean
    End Class
End Namespace
