Option Strict Off

Partial Module GeneralModule
    ''' <summary>The formations of the work (or proposal) well, loaded when a project opens.</summary>
    Public Lithology_Data As clsLithology
    ''' <summary>The NAV job being drilled.</summary>
    Public ThisJob As New NAVJob
    Private bit As TrueVision3D.TVMesh

    ''' <summary>The bit's marker in the 3D scene, made on first use once the scene exists.</summary>
    Public ReadOnly Property Bitmesh As TrueVision3D.TVMesh
        Get
            If bit Is Nothing AndAlso Scene IsNot Nothing Then bit = Scene.CreateMeshBuilder("Bitmesh")
            Return bit
        End Get
    End Property
End Module
