''' <summary>
''' Stand-in for the ClickOnce installer of a newer version (deployment manifest at a URL). ClickOnce
''' deployment is not to be had here: InstallApplication refuses, and the callers log it.
''' </summary>
Public Class MyInstaller
    Public HasMaxVersionDefined As Boolean
    Public whenLoadingHawkEye As Boolean

    Public Sub InstallApplication(ByVal DeploymentUrl As String)
        Throw New PlatformNotSupportedException("ClickOnce deployment is not available: " & DeploymentUrl)
    End Sub
End Class
