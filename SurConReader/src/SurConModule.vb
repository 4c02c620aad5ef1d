Public Module SurConModule
    ''' <summary>Set from Debugger.IsAttached by each call; error boxes show only when it is True.</summary>
    Public DebugMode As Boolean
End Module
