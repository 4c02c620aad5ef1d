''' <summary>The project's north reference, as CurProject.NorthRef holds it: -1 true north, 0 grid north.</summary>
Public Enum North
    NSAT_TN = -1
    NSAT_GTN = 0
End Enum
