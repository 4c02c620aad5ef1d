''' <summary>
''' Declares an empty class with no fields, properties or methods.
''' </summary>
Class WebFormTest

End Class
