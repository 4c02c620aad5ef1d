''' <summary>
''' The typed DataSet of the ISCWSA error-model database (ISCWSA.mdf beside the program): the list of
''' survey tools.
''' </summary>
<System.ComponentModel.DesignerCategory("code"), System.ComponentModel.ToolboxItem(True)>
Partial Public Class ISCWSADataSet
    Inherits DataSet

    Public Sub New()
        DataSetName = "ISCWSADataSet"
        Tables.Add(New TOOLDESCRIPTIONDataTable)
    End Sub

    Public ReadOnly Property TOOLDESCRIPTION As TOOLDESCRIPTIONDataTable
        Get
            Return Tables("TOOLDESCRIPTION")
        End Get
    End Property

    Public Class TOOLDESCRIPTIONDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("TOOLDESCRIPTION", "ToolName*:s,Description:s")
        End Sub
    End Class
End Class

Namespace ISCWSADataSetTableAdapters
    Public Class TOOLDESCRIPTIONTableAdapter
        Inherits TypedTableAdapter
        Public Sub New()
            MyBase.New("TOOLDESCRIPTION", Function() strSQLLocalDB & ApplicationPath & "\ISCWSA.mdf", "ORDER BY ToolName")
        End Sub
    End Class
End Namespace
