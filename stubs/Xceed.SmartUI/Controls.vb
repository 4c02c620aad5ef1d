' Stand-in for the Xceed.SmartUI controls (tree view, menu bar, tool bar, option list, checked list box);
' SmartTreeView is a WinForms TreeView that shows SmartItems (every node with a check box).
Namespace Xceed.SmartUI.Controls.TreeView
    Public Class SmartTreeView
        Inherits System.Windows.Forms.TreeView
        Public ReadOnly Property Items As SmartItemCollection
        Public Event ItemMouseDown As SmartItemMouseEventHandler

        Public Sub New()
            Items = New SmartItemCollection(Nothing, Nodes)
            ' Turning on CheckBoxes gives every node a check box, so a RadioButtonNode in this
            ' stub shows a check box instead of the radio button the library draws for it.
            ShowNodeToolTips = True : CheckBoxes = True
        End Sub

        Public Sub ScrollVertical(pixels As Integer)
            Dim n = GetNodeAt(5, Math.Max(0, pixels))
            If n IsNot Nothing Then TopNode = n
        End Sub

        Private Shared Function ItemOf(n As TreeNode) As SmartItem
            Return If(n Is Nothing, Nothing, TryCast(n.Tag, SmartItem))
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim n = GetNodeAt(e.Location), it = ItemOf(n)
            If it Is Nothing Then Return
            SelectedNode = n
            RaiseEvent ItemMouseDown(Me, New SmartItemMouseEventArgs(it, e))
        End Sub

        Protected Overrides Sub OnNodeMouseClick(e As TreeNodeMouseClickEventArgs)
            MyBase.OnNodeMouseClick(e)
            If ItemOf(e.Node) IsNot Nothing Then ItemOf(e.Node).OnClick()
        End Sub

        Protected Overrides Sub OnAfterCheck(e As TreeViewEventArgs)
            MyBase.OnAfterCheck(e)
            If ItemOf(e.Node) IsNot Nothing Then ItemOf(e.Node).OnCheckedChanged()
        End Sub

        Protected Overrides Sub OnBeforeExpand(e As TreeViewCancelEventArgs)
            If ItemOf(e.Node) IsNot Nothing Then ItemOf(e.Node).OnExpandedChanging()
            MyBase.OnBeforeExpand(e)
        End Sub

        Protected Overrides Sub OnBeforeCollapse(e As TreeViewCancelEventArgs)
            If ItemOf(e.Node) IsNot Nothing Then ItemOf(e.Node).OnExpandedChanging()
            MyBase.OnBeforeCollapse(e)
        End Sub
    End Class

    Public Class Node
        Inherits SmartItem
        Public Sub New(Optional text As String = "")
            MyBase.New(text)
        End Sub
    End Class
End Namespace

Namespace Xceed.SmartUI.Controls.OptionList
    Public Class CheckBoxNode
        Inherits TreeView.Node
        Public Sub New(Optional text As String = "")
            MyBase.New(text)
        End Sub
    End Class

    Public Class RadioButtonNode
        Inherits SmartItem
    End Class
End Namespace

Namespace Xceed.SmartUI.Controls.CheckedListBox
    Public Class CheckedListBoxItem
        Inherits SmartItem
        Public Sub New(text As String, imageIndex As Integer)
            MyBase.New(text)
            Me.ImageIndex = imageIndex
        End Sub
    End Class
End Namespace

Namespace Xceed.SmartUI.Controls.MenuBar
    Public Class MenuItem
        Inherits SmartItem
    End Class
End Namespace

Namespace Xceed.SmartUI.Controls.ToolBar
    Public Class Tool
        Inherits SmartItem
    End Class
End Namespace
