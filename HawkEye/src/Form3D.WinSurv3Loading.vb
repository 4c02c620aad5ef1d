Imports System.Deployment.Application
Imports System.IO
Imports System.Math
Imports System.Reflection
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.Common.Cameras
Imports Ab3d.PowerToys.Camera
Imports Ab3d.Visuals
Imports Ab3d.Utilities
Imports <xmlns:fp="http://ns.adobe.com/ex/filterpoint/1.0">
Imports WinSurvWPF
Imports System.Windows.Media.Media3D
Imports Xceed.Grid.Editors
Imports Ab3d.DXEngine
Imports Ab3d.DXEngine.Common
Imports System.Windows

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the core interface created by InitWS3; it stays Nothing if construction throws.
    ''' </summary>
    Public ws3 As CoreInterface
    ''' <summary>
    ''' Resolves an assembly request by its simple name, but only for assemblies that this executing
    ''' assembly references, loading them from the WinSurv3 install folder; every other case returns
    ''' Nothing.
    ''' </summary>
    Public Function MyResolveEventHandler(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As Assembly
        Dim dex As Integer = -1
        dex = args.Name.IndexOf(",")
        ' A name without a comma has no simple-name part to compare, so no assembly is offered.
        If (dex = -1) Then Return Nothing
        Dim refAssemblyVersion As String = ""
        Try
            Dim loadedAssembly As Assembly = Assembly.GetExecutingAssembly()
            Dim refAssemblies() As AssemblyName = loadedAssembly.GetReferencedAssemblies()
            For Each refAssem In refAssemblies
                If refAssem Is Nothing Then Continue For
                If refAssem.FullName.Length <= 0 Then Continue For
                ' Compares only the text before the first comma, so version, culture and key token
                ' are ignored; for example "WinSurvWPF, Version=..." matches a reference whose
                ' name also starts with "WinSurvWPF,".
                If refAssem.FullName.Substring(0, refAssem.FullName.IndexOf(",")) = args.Name.Substring(0, args.Name.IndexOf(",")) Then
                    refAssemblyVersion = refAssem.FullName
                    ' Builds the file path from that simple name plus ".dll".
                    Dim dirWinSurv3 As String = "C:\Sample Software Co\WinSurv3\" & args.Name.Substring(0, args.Name.IndexOf(",")) & ".dll"
                    If Not File.Exists(dirWinSurv3) Then
                        System.Windows.Forms.MessageBox.Show("Please install WinSurv3.")
                        Return Nothing
                    Else
                        Dim importAssembly As Assembly
                        ' Loads the assembly from the file path rather than by name.
                        importAssembly = Assembly.LoadFrom(dirWinSurv3)
                        Return importAssembly
                    End If
                End If
            Next
        Catch ex As Exception
            ' Errors are logged, and the method then falls through to return Nothing.
            LogException(ex, "", "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Creates the core interface; failures are logged and, in debug mode, shown with the stack
    ''' trace.
    ''' </summary>
    Sub InitWS3()
        Try
            ws3 = New WinSurvWPF.CoreInterface
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then System.Windows.Forms.MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "InitWS3")

        End Try

    End Sub
End Class
