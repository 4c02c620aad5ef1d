Option Strict Off

''' <summary>The program's modes (intViewer) and the curve kinds a view shows (curIndexCurveType).</summary>
Public Enum TypeUsage
    Field = 0
    RealTime = 1
    Editors = 2
    RTViewer = 3
    NAV = 4
    QuijaProjection = 5
    RiskOffset = 6
End Enum

''' <summary>What the licence lets the desktop program do (ThisHawkeye).</summary>
Public Enum TypeHawkeye
    Field
    RT
    Wellplanning
End Enum

''' <summary>The curve kinds of indexCurveTypeInDataGrid: 1 survey, 2 proposal, 3 projection, 4 NAV curve.</summary>
Public Enum CurveTypeConstant
    TypeProposal = 2
    TypeReference = 3
End Enum

Public Enum CurveType
    ant = 4
End Enum

''' <summary>The change codes of RT_LogChange.</summary>
Public Enum LogType
    Update = 1
End Enum

''' <summary>The message lists, in the order of the message type combo boxes.</summary>
Public Enum MsgType
    Message = 0
    Chat = 1
    Remark = 2
    NAV = 3
End Enum

''' <summary>How often the quick plot labels its curves.</summary>
Public Enum FrequencyCode
    Smart = 0
    EveryNDFSeen = 1
    EveryLabel = 2
    Every_X_Vertical_grids = 3
End Enum

''' <summary>The roles of User.Role.</summary>
Public Enum UserRightsEnum
    Admin = 1
    WellPlanner = 2
    DD = 3
    Driller = 4
    Viewer = 5
    DD_Driller = 6
End Enum

''' <summary>The same roles under the names the sight maker uses.</summary>
Public Enum WellUserRole
    Admin = UserRightsEnum.Admin
    Designer = UserRightsEnum.WellPlanner
    DirectionalDriller = UserRightsEnum.DD
End Enum
