' Stand-in for Xceed.Grid.Editors and Xceed.Grid.Viewers: the combo box editor of a column, shown as a
' WinComboBox over the edited cell, and the combo box viewer that shows a looked-up text for a value.
Namespace Xceed.Grid.Editors
    Public Class CellEditorEventArgs
        Inherits EventArgs
        Public ReadOnly Property Control As Control
        Friend Sub New(c As Control)
            Control = c
        End Sub
    End Class

    Public Class CellEditorManager
        Public ReadOnly Property TemplateControl As Control
        Public Sub New(templateControl As Control)
            Me.TemplateControl = templateControl
        End Sub
    End Class

    Public Class ComboBoxEditor
        Inherits CellEditorManager
        Private ReadOnly Ds As DataSet, Table, Member, Format As String
        Private Cur As Cell
        Public ReadOnly Property Items As New List(Of Object())
        Public Event ActivatingControl(sender As Object, e As CellEditorEventArgs)
        Public Event DeactivatingControl(sender As Object, e As CellEditorEventArgs)

        Public Sub New()
            MyBase.New(New Xceed.Editors.WinComboBox With {.Visible = False})
            AddHandler Box.Leave, Sub() Finish(True)
            AddHandler Box.SelectionChangeCommitted, Sub() Finish(True)
            AddHandler Box.KeyDown, Sub(s, e)
                                        If e.KeyCode = Keys.Enter Then Finish(True)
                                        If e.KeyCode = Keys.Escape Then Finish(False)
                                    End Sub
        End Sub
        ''' The choices are the rows of a table of the data set: valueMember is stored, the
        ''' display format (%Field%) names the field shown.
        Public Sub New(dataSet As DataSet, table As String, valueMember As String, displayFormat As String)
            Me.New()
            Ds = dataSet : Me.Table = table : Member = valueMember : Format = displayFormat
        End Sub

        Private ReadOnly Property Box As Xceed.Editors.WinComboBox
            Get
                Return CType(TemplateControl, Xceed.Editors.WinComboBox)
            End Get
        End Property

        Friend Sub Edit(c As Cell)
            Dim dc = c.DC(), g = dc.DataGridView
            Box.DataSource = Nothing : Box.Items.Clear()
            If Ds IsNot Nothing Then
                Dim t = If(Ds.Tables.Contains(Table), Ds.Tables(Table), New DataTable)
                ' Trimming the percent signs makes the display format one field name used as
                ' DisplayMember, so only a format that is a single %field% works here; Xceed fills
                ' a format that mixes fields and text, as GetText below does for the viewer.
                Box.DisplayMember = Format.Trim("%"c) : Box.ValueMember = Member : Box.DataSource = t
                Box.SelectedValue = If(c.Value, DBNull.Value)
            Else
                For Each it In Items
                    Box.Items.Add(it(0))
                Next
            End If
            Box.Text = c.GetDisplayText()
            Box.Parent = g
            Box.Bounds = g.GetCellDisplayRectangle(dc.ColumnIndex, dc.RowIndex, False)
            Cur = c
            RaiseEvent ActivatingControl(Me, New CellEditorEventArgs(Box))
            Box.Visible = True : Box.BringToFront() : Box.Focus()
        End Sub

        Private Sub Finish(commit As Boolean)
            Dim c = Cur
            If c Is Nothing Then Return
            If commit Then
                Dim v = If(Ds IsNot Nothing AndAlso Box.SelectedValue IsNot Nothing, Box.SelectedValue, Box.Text)
                Select Case c.ParentRow.G.Leaving(c, Box.Text, Box)
                    Case 0 : c.Value = v
                    Case 2 : Return
                End Select
            End If
            Cur = Nothing
            RaiseEvent DeactivatingControl(Me, New CellEditorEventArgs(Box))
            Box.Visible = False
            c.Fire(Cell.kEditLeft, New EditLeftEventArgs)
        End Sub
    End Class
End Namespace

Namespace Xceed.Grid.Viewers
    Public Class ComboBoxViewer
        Private ReadOnly Ds As DataSet, Table, Member, Format As String
        Public Sub New(dataSet As DataSet, table As String, valueMember As String, displayFormat As String)
            Ds = dataSet : Me.Table = table : Member = valueMember : Format = displayFormat
        End Sub
        ''' The display format filled from the row whose value member equals the value.
        Friend Function GetText(value As Object) As Object
            If Ds Is Nothing OrElse Not Ds.Tables.Contains(Table) Then Return value
            For Each r As System.Data.DataRow In Ds.Tables(Table).Rows
                If r.RowState <> DataRowState.Deleted AndAlso Equals(r(Member), value) Then
                    Dim s = Format
                    For Each col As DataColumn In r.Table.Columns
                        s = s.Replace("%" & col.ColumnName & "%", CStr(If(IsDBNull(r(col)), "", r(col))))
                    Next
                    Return s
                End If
            Next
            Return value
        End Function
    End Class
End Namespace
