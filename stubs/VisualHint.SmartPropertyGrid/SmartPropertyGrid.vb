' Stand-in for VisualHint's SmartPropertyGrid, built on the WinForms PropertyGrid: it shows the
' properties of its SelectedObject, turns back a value that the property's validator refuses, and
' tells of changed and selected properties.
Namespace VisualHint.SmartPropertyGrid
    Public Class PropertyGrid
        Inherits System.Windows.Forms.PropertyGrid

        Public Event PropertyChanged As EventHandler
        Public Event PropertySelected As EventHandler(Of PropertySelectedEventArgs)

        Protected Overrides Sub OnPropertyValueChanged(e As PropertyValueChangedEventArgs)
            Dim d = e.ChangedItem.PropertyDescriptor
            Dim v = TryCast(d.Attributes(GetType(PropertyValidatorAttribute)), PropertyValidatorAttribute)
            If v IsNot Nothing AndAlso Not v.Validator.Check(e.ChangedItem.Value) Then
                d.SetValue(SelectedObject, e.OldValue)
                Refresh()
                Return
            End If
            MyBase.OnPropertyValueChanged(e)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Protected Overrides Sub OnSelectedGridItemChanged(e As SelectedGridItemChangedEventArgs)
            MyBase.OnSelectedGridItemChanged(e)
            If e.NewSelection IsNot Nothing Then RaiseEvent PropertySelected(Me, New PropertySelectedEventArgs(New PropertyEnumerator(e.NewSelection)))
        End Sub
    End Class

    Public Class PropertySelectedEventArgs
        Inherits EventArgs
        Public ReadOnly Property PropertyEnum As PropertyEnumerator
        Friend Sub New(en As PropertyEnumerator)
            PropertyEnum = en
        End Sub
    End Class

    ' Walks the properties that stand beside the selected one; a property's Id is its place among them.
    Public Class PropertyEnumerator
        Private Index As Integer
        Friend Sub New(item As GridItem)
            If item.Parent Is Nothing Then Return
            For Each i As GridItem In item.Parent.GridItems
                If i Is item Then Exit For
                Index += 1
            Next
        End Sub
        Public Sub MoveFirst()
            Index = 0
        End Sub
        Public ReadOnly Property [Property] As [Property]
            Get
                Return New [Property](Index)
            End Get
        End Property
    End Class

    Public Class [Property]
        Public ReadOnly Property Id As Integer
        Friend Sub New(id As Integer)
            Me.Id = id
        End Sub
    End Class

    ' The strings a grid shows for the values of a property.
    <AttributeUsage(AttributeTargets.Property)>
    Public Class PropertyValueDisplayedAsAttribute
        Inherits Attribute
        Public ReadOnly Property Strings As String()
        Public Sub New(strings As String())
            Me.Strings = strings
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Property)>
    Public Class PropertyValidatorAttribute
        Inherits Attribute
        Friend ReadOnly Validator As Object
        Public Sub New(validatorType As Type, ParamArray parameters As Object())
            Validator = Activator.CreateInstance(validatorType, parameters)
        End Sub
    End Class

    Public Class PropertyValidatorMinMax
        Private ReadOnly Min As Object, Max As Object
        Public Sub New(min As Object, max As Object)
            Me.Min = min : Me.Max = max
        End Sub
        Public Function Check(value As Object) As Boolean
            Return value >= Min AndAlso value <= Max
        End Function
    End Class
End Namespace
