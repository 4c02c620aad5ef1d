Imports Xceed.SmartUI.Controls.TreeView

''' <summary>Project files on the SQL Server stand-in (stubs/SqlServer), started here on a free port.</summary>
Public Class DatabaseTests
    ''' <summary>
    ''' A new project file made from the template as File > New makes it, then opened as the ribbon's Open opens it:
    ''' the tree shows the file, and the field and project that the program makes in an empty file, named after it.
    ''' </summary>
    <Fact>
    Public Sub NewProjectFileOpensWithItsField()
        Using p As New TestProject
            p.Open("Alpha")
            Assert.Equal("Alpha.HawkEye.mdf", p.Root.Text)
            Dim field As Node = CType(p.Root.Items.Cast(Of Node).Single, Node)
            Assert.Equal("Alpha", field.Text)
            Assert.Equal({"Alpha"}, field.Items.Cast(Of Node).Select(Function(n) n.Text).ToArray)
            Assert.True(p.Shown.Count = 0, String.Join(vbLf, p.Shown))
        End Using
    End Sub
End Class
