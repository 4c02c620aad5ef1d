' Stand-in for Xceed.SmartUI: SmartItem and its event args, built on WinForms TreeNode.
Imports System.Collections.ObjectModel

Namespace Xceed.SmartUI
    Public Delegate Sub SmartItemClickEventHandler(sender As Object, e As SmartItemClickEventArgs)
    Public Delegate Sub SmartItemMouseEventHandler(sender As Object, e As SmartItemMouseEventArgs)

    Public Class SmartItemClickEventArgs
        Inherits EventArgs
    End Class

    Public Class SmartItemMouseEventArgs
        Inherits MouseEventArgs
        Public ReadOnly Property Item As SmartItem
        Public Sub New(item As SmartItem, e As MouseEventArgs)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            Me.Item = item
        End Sub
    End Class

    ''' An item of a SmartUI control; each item is shown by its own TreeNode.
    Public Class SmartItem
        Friend ReadOnly TN As New TreeNode
        Friend Owner As SmartItemCollection
        Friend Quiet As Boolean
        Private mVisible As Boolean = True
        Public Property Tag As Object
        Public Property Key As String = ""
        Public Property UseMnemonic As Boolean = True
        Public ReadOnly Property Items As SmartItemCollection
        Public Event Click As SmartItemClickEventHandler
        Public Event ExpandedChanging As EventHandler
        Public Event CheckedChanged As EventHandler

        Public Sub New(Optional text As String = "")
            TN.Text = text : TN.Tag = Me
            Items = New SmartItemCollection(Me, TN.Nodes)
        End Sub

        Public Property Text As String
            Get
                Return TN.Text
            End Get
            Set(value As String)
                TN.Text = value
            End Set
        End Property

        Public Property ImageIndex As Integer
            Get
                Return TN.ImageIndex
            End Get
            Set(value As Integer)
                TN.ImageIndex = value : TN.SelectedImageIndex = value
            End Set
        End Property

        Public Property ToolTipText As String
            Get
                Return TN.ToolTipText
            End Get
            Set(value As String)
                TN.ToolTipText = value
            End Set
        End Property

        Public Property Font As Font
            Get
                If TN.NodeFont IsNot Nothing Then Return TN.NodeFont
                If TN.TreeView IsNot Nothing Then Return TN.TreeView.Font
                Return Control.DefaultFont
            End Get
            Set(value As Font)
                TN.NodeFont = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return TN.ForeColor
            End Get
            Set(value As Color)
                TN.ForeColor = value
            End Set
        End Property

        Public Sub ResetFont()
            TN.NodeFont = Nothing
        End Sub

        Public Sub ResetForeColor()
            TN.ForeColor = Color.Empty
        End Sub

        Public Property Checked As Boolean
            Get
                Return TN.Checked
            End Get
            Set(value As Boolean)
                If value = TN.Checked Then Return
                TN.Checked = value
                If TN.TreeView Is Nothing Then OnCheckedChanged()
            End Set
        End Property

        Public Property FitWidthToLayout As Boolean = True

        Friend Sub OnCheckedChanged()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property ParentItem As SmartItem
            Get
                Return If(Owner Is Nothing, Nothing, Owner.Parent)
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(value As Boolean)
                If value = mVisible Then Return
                mVisible = value
                If Owner IsNot Nothing Then Owner.Place(Me)
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return TN.IsExpanded
            End Get
            Set(value As Boolean)
                ' A change made in code raises ExpandedChanging once, as a click on the node does.
                If value <> TN.IsExpanded Then RaiseEvent ExpandedChanging(Me, EventArgs.Empty)
                Quiet = True
                If value Then TN.Expand() Else TN.Collapse()
                Quiet = False
            End Set
        End Property

        Public ReadOnly Property DisplayRectangle As Rectangle
            Get
                Return TN.Bounds
            End Get
        End Property

        Public Sub EnsureVisible()
            TN.EnsureVisible()
        End Sub

        Public Sub Refresh()
            If TN.TreeView IsNot Nothing Then TN.TreeView.Invalidate(TN.Bounds)
        End Sub

        ''' The item's position among its parent's items; setting it moves the item there.
        Public Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.IndexOf(Me))
            End Get
            Set(value As Integer)
                If Owner Is Nothing Then Return
                Dim l = Owner.ToList()
                l.Remove(Me) : l.Insert(Math.Max(0, Math.Min(value, l.Count)), Me)
                Owner.Reorder(l)
            End Set
        End Property

        Friend Sub OnExpandedChanging()
            If Not Quiet Then RaiseEvent ExpandedChanging(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnClick()
            RaiseEvent Click(Me, New SmartItemClickEventArgs)
        End Sub
    End Class

    ''' The child items of an item or a control; visible items are kept in the owner's nodes.
    Public Class SmartItemCollection
        Inherits Collection(Of SmartItem)
        Friend ReadOnly Parent As SmartItem
        Private ReadOnly Nodes As TreeNodeCollection

        Friend Sub New(parent As SmartItem, nodes As TreeNodeCollection)
            Me.Parent = parent : Me.Nodes = nodes
        End Sub

        Default Public Overloads ReadOnly Property Item(key As String) As SmartItem
            Get
                Return Me.FirstOrDefault(Function(x) x.Key = key)
            End Get
        End Property

        ''' Puts the items in order of their text.
        Public Sub Sort()
            Reorder(Me.OrderBy(Function(x) x.Text, StringComparer.CurrentCulture).ToList())
        End Sub

        Friend Sub Reorder(l As List(Of SmartItem))
            Clear()
            For Each it In l
                Add(it)
            Next
        End Sub

        Friend Sub Place(item As SmartItem)
            item.TN.Remove()
            If Not item.Visible Then Return
            Dim pos = 0
            For Each it In Me
                If it Is item Then Exit For
                If it.Visible Then pos += 1
            Next
            Nodes.Insert(pos, item.TN)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As SmartItem)
            If item.Owner IsNot Nothing Then item.Owner.Remove(item)
            MyBase.InsertItem(index, item)
            item.Owner = Me
            Place(item)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As SmartItem)
            RemoveAt(index) : Insert(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim it = Items(index)
            it.TN.Remove() : it.Owner = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each it In Me
                it.Owner = Nothing
            Next
            MyBase.ClearItems()
            Nodes.Clear()
        End Sub
    End Class
End Namespace
