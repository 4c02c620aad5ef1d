Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xceed.SmartUI.Controls.TreeView

''' <summary>Project files on the SQL Server stand-in (stubs/SqlServer), started here on a free port.</summary>
Public Class DatabaseTests
    ''' <summary>
    ''' A new project file made from the template as File > New makes it, then opened as the ribbon's Open opens it:
    ''' the tree shows the file, and the field and project that the program makes in an empty file, named after it.
    ''' </summary>
    <Fact>
    Public Sub NewProjectFileOpensWithItsField()
        Dim folder As String = Path.Combine(Path.GetTempPath, "HawkEyeDatabaseTests" & Guid.NewGuid.ToString("N"))
        Dim server As SqlServer.Server = SqlServer.Server.Start(0, folder)
        Dim saved As String = strSQLLocalDB
        Dim lastFile As String = GetSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", "")   ' File > New keeps the new file's path there
        ' A message box would wait for a click: it is closed, and its caption and text kept for the assertion below.
        Dim shown As New List(Of String)
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each o As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToArray
                                        Dim fi = o.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                        shown.Add(o.Text & If(fi Is Nothing, "", ": " & CStr(fi.GetValue(o)))) : o.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            strSQLLocalDB = "Data Source=127.0.0.1," & server.Port & ";User ID=hawkeye;Password=hawkeye;Connect Timeout=30;AttachDbFilename="
            GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
            intViewer = TypeUsage.Field
            Using f As New Form3D
                GetType(Form3D).Assembly.GetType("HawkEye.LT_Viewer").GetField("frm3D").SetValue(Nothing, f)
                f.currentFillNode = New Node("Temp")                ' as the form's Load leaves it, with the 3D engine
                TVEngineSettings(f, f.Controls.Find("Picture0", True).Single)
                f.RootFilePath = Path.Combine(GeneralModule.ApplicationPath, "Database", "Standard.hawkeye.mdf")
                Dim file As String = Path.Combine(folder, "Alpha.HawkEye.mdf")
                GetType(Form3D).GetMethod("GetDefaultDataFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {file})
                f.OpenHawkEyeFile(file)
                Dim tree As SmartTreeView = CType(f.Controls.Find("SmartTreeView1", True).Single, SmartTreeView)
                Dim root As Node = CType(tree.Items(0), Node)
                Assert.Equal("Alpha.HawkEye.mdf", root.Text)
                Dim field As Node = CType(root.Items.Cast(Of Node).Single, Node)
                Assert.Equal("Alpha", field.Text)
                Assert.Equal({"Alpha"}, field.Items.Cast(Of Node).Select(Function(n) n.Text).ToArray)
            End Using
            Assert.True(shown.Count = 0, String.Join(vbLf, shown))
        Finally
            closer.Stop()
            strSQLLocalDB = saved
            If lastFile <> "" Then SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", lastFile) Else DeleteSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath")
            Data.SqlClient.SqlConnection.ClearAllPools()
            server.Stop()
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
