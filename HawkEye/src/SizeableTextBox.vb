' TextBox subclass that makes AutoSize visible and saved in the designer, and adds a separate
' TagTwo string property.
Imports System
Imports System.ComponentModel
Namespace Global.NAVManager
Public Class SizeableTextBox
    Inherits TextBox

    'This Control override the Text Box AutoSize Property
    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    <DefaultValue(True)>
    Public Overrides Property AutoSize As Boolean
        Get
            ' Get and set pass straight to the base; with DefaultValue(True), a True value is left
            ' out of designer output.
            Return MyBase.AutoSize
        End Get
        Set(value As Boolean)
            MyBase.AutoSize = value
        End Set
    End Property

    Public Property TagTwo As String
End Class
End Namespace
