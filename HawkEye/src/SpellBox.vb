' WinForms control that hosts a WPF TextBox with spell checking turned on. The constructor
' installs the box as the hosted child and forwards its TextChanged to the host's own TextChanged.
' Text, MultiLine and WordWrap map onto the inner box's Text, AcceptsReturn and TextWrapping.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

<Designer(GetType(ControlDesigner))> _
Class SpellBox
    Inherits System.Windows.Forms.Integration.ElementHost
    Private box As New System.Windows.Controls.TextBox
    Public Sub New()
        MyBase.Child = box
        AddHandler box.TextChanged, New System.Windows.Controls.TextChangedEventHandler(AddressOf box_TextChanged)
        box.SpellCheck.IsEnabled = True
        box.VerticalScrollBarVisibility = Windows.Controls.ScrollBarVisibility.Auto
        Me.Size = New Size(100, 20)
    End Sub
    Private Sub box_TextChanged(sender As Object, e As System.EventArgs)
        ' Forwarding through OnTextChanged lets WinForms code handle SpellBox.TextChanged for both
        ' typed edits and changes made through Text.
        MyBase.OnTextChanged(EventArgs.Empty)
    End Sub
    Public Overrides Property Text As String
        Get
            Return Me.box.Text
        End Get
        Set(value As String)
            Me.box.Text = value
        End Set
    End Property
    <DefaultValue(False)> Public Property MultiLine As Boolean
        Get
            Return Me.box.AcceptsReturn
        End Get
        Set(value As Boolean)
            Me.box.AcceptsReturn = value
        End Set
    End Property
    <DefaultValue(False)> Public Property WordWrap As Boolean
        Get
            ' Any wrapping mode other than NoWrap, such as WrapWithOverflow set directly on the
            ' box, reads back as True.
            Return Not (Me.box.TextWrapping = Windows.TextWrapping.NoWrap)
        End Get
        Set(value As Boolean)
            If value Then
                Me.box.TextWrapping = Windows.TextWrapping.Wrap
            Else
                Me.box.TextWrapping = Windows.TextWrapping.NoWrap
            End If
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Property Child As System.Windows.UIElement
        Get
            Return MyBase.Child
        End Get
        Set(value As System.Windows.UIElement)
            '값 설정 금지로 실수로라도 바뀌는 것을 방지함
        End Set
    End Property
End Class
