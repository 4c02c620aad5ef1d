' Stand-in for the torque and drag plug-in (SD_TDragPlugin). The plug-in is an outside program
' and is not rebuilt: this is a plain empty window in its place.
Namespace SD_TDragPlugin

    Public Class SD_TDragPlugin
        Inherits Form

        Public Sub New()
            Text = "Torque and Drag (stand-in)"
        End Sub
    End Class

End Namespace
