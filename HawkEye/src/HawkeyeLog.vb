Partial Module GeneralModule
    ''' <summary>The log viewer of the logger screen; new log data redraws it (Updatelog).</summary>
    Public HawkeyeLog As cntrl_GridTrackControl
End Module
