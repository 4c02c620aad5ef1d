Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xceed.SmartUI.Controls.TreeView

''' <summary>
''' A project file for the tests that reach the database: the SQL Server stand-in (stubs/SqlServer) started on a free
''' port and strSQLLocalDB pointed at it; Open makes a new file from the template as File > New does and opens it as the
''' ribbon's Open does, on the main form made as its Load leaves it. Modal windows (message boxes, questions) are
''' answered as they come up: with the button named in Answer where one is set, else closed; their caption and text
''' are kept in Shown.
''' </summary>
Friend NotInheritable Class TestProject
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath, "HawkEyeTests" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Server As SqlServer.Server
    Public ReadOnly Form As Form3D
    Public ReadOnly Shown As New List(Of String)
    ''' <summary>The button (its text without the ampersand, e.g. "Yes") that answers the next modal windows.</summary>
    Public Answer As String
    Private ReadOnly SavedConnection As String = strSQLLocalDB
    ''' <summary>File > New and Open keep the file's path in this setting, which the next start reads: it is put back.</summary>
    Private ReadOnly LastFile As String = GetSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", "")
    Private WithEvents Closer As New Timer With {.Interval = 200}

    Public Sub New()
        Server = SqlServer.Server.Start(0, Folder)
        strSQLLocalDB = "Data Source=127.0.0.1," & Server.Port & ";User ID=hawkeye;Password=hawkeye;Connect Timeout=30;AttachDbFilename="
        GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        intViewer = TypeUsage.Field
        CurProject = Nothing : selectedNode = Nothing : MyGraphs = New GraphSettings
        Form = New Form3D
        LT_Viewer.frm3D = Form
        Form.currentFillNode = New Node("Temp")
        TVEngineSettings(Form, Form.Picture0)
        ' The rig's meshes, which the start's CreateSceneObjects makes (its fonts are left out: each test's would be finalized on the finalizer thread).
        Form.RigMesh = Scene.CreateMeshBuilder("RigMesh") : Form.RigPointer = Scene.CreateMeshBuilder("RigPointer")
        Form.RootFilePath = Path.Combine(GeneralModule.ApplicationPath, "Database", "Standard.hawkeye.mdf")
        Closer.Start()
    End Sub

    ''' <summary>Makes Name.HawkEye.mdf in Folder from the template and opens it; returns its path.</summary>
    Public Function Open(Optional ByVal Name As String = "Alpha") As String
        Dim file As String = Path.Combine(Folder, Name & ".HawkEye.mdf")
        GetType(Form3D).GetMethod("GetDefaultDataFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {file})
        Form.OpenHawkEyeFile(file)
        Return file
    End Function

    ''' <summary>The project tree's root node (the open file).</summary>
    Public ReadOnly Property Root As Node
        Get
            Return CType(Form.SmartTreeView1.Items(0), Node)
        End Get
    End Property

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each o As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToArray
            Dim fi = o.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Shown.Add(o.Text & If(fi Is Nothing, "", ": " & CStr(fi.GetValue(o))))
            Dim b As Button = If(Answer Is Nothing, Nothing, o.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = Answer))
            If b IsNot Nothing Then b.PerformClick() Else o.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        Form.Dispose()
        ' The program's project state as before any project was open, so the next test does not reach for this server.
        CurProject = Nothing : CurXSurveys.Clear() : Lithology_Data = Nothing : ConnectString = ""
        indexWorkCurve = -1 : indexProposalCurve = -1 : indexCurrentCurve = -1
        strSQLLocalDB = SavedConnection
        If LastFile <> "" Then SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", LastFile) Else If GetSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath") <> "" Then DeleteSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath")
        Data.SqlClient.SqlConnection.ClearAllPools()
        Server.Stop()
        ' The folder stays: the program keeps the last folder of its file dialogs in the settings, and Mono's dialog
        ' opened on a deleted folder stops at Open.
    End Sub
End Class
