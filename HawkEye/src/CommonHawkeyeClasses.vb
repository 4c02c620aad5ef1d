Option Strict Off

Namespace Global.CommonHawkeyeClasses
    ''' <summary>The datum of a project's TVD (clsProject.RefTVDType): 1 means below mean sea level.</summary>
    Public Enum FlowControlReferenceDatumType
        MSL_Below = 1
    End Enum
End Namespace
