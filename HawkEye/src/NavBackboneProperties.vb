' Holds a set of editable numeric, text, enum and coordinate settings and announces every
' assignment through INotifyPropertyChanging and INotifyPropertyChanged. Each setter follows the
' same order: raise PropertyChanging, store the value in its backing field, then raise
' PropertyChanged, with CallerMemberName supplying the name. Events fire on every set, even when
' the new value equals the old one. The three nested coordinate objects are created with the
' instance, so they are never Nothing until a caller replaces them.
Imports System.Runtime.CompilerServices
Imports SmartPropertyGrid
Imports System.ComponentModel

Public Class NavBackboneProperties
    Implements INotifyPropertyChanged, INotifyPropertyChanging

    ''' <summary>
    ''' These initializers are what a new instance shows before any edit: nudging on, DLS1 at 3,
    ''' tangent and extension holds at 0, and target names "Current Proposal" and "None".
    ''' </summary>
    Private _UseNudgeFlag As Boolean = True
    Private _BackBoneDLS As Double
    ''' <summary>
    ''' With no initializer, NudgeType starts at MDDLSTFO, the NudgeTypes member whose value is 0.
    ''' </summary>
    Private _NudgeType As NudgeTypes
    Private _NudgeDLS As Single
    Private _NudgeMD As Single
    Private _NudgeTFO As Single
    Private _NudgeInc As Single
    Private _NudgeAzm As Single
    Private _PreHold As Single
    Private _DLS1 As Single = 3
    Private _Tangent As Single = 0
    Private _DLS2 As Single
    Private _Target1 As String = "Current Proposal"

    Private _Target2 As String = "None"

    ''' <summary>
    ''' Both alignment flags start True and AutoCalculate starts False. The setters only store a
    ''' flag, and no property here changes another when a flag flips.
    ''' </summary>
    Private _SecondTargetAlignFlag As Boolean = True
    Private _DLS1eqDLS2 As Boolean = True
    Private _ExtensionHold As Single = 0
    Private _FirstTargetUP As Single
    Private _SecondTargetUP As Single = 0
    Private _FirstTargetRight As Single = 0
    Private _SecondTargetRight As Single = 0

    ''' <summary>
    ''' These two and BackBoneDLS are Double while most other numeric settings are Single, so
    ''' copying one of them into a Single setting narrows its precision.
    ''' </summary>
    Private _FirstTargAZM As Double
    Private _FirstTargINC As Double
    Private _AutoCalculate As Boolean = False
    Private _SideTrackMD As Single = 0
    Private _PostHold As Single
    ''' <summary>
    ''' Tie-in defaults explicitly to Bit, the first TieType member.
    ''' </summary>
    Private _TieInFlag As TieType = TieType.Bit
    ''' <summary>
    ''' Created eagerly, so reading Target1Coords.MD on a new instance does not fail on Nothing.
    ''' </summary>
    Private _Target1Coords As New NAVTarget1()
    Private _Target2Coords As New NAVTarget2

    ''' <summary>
    ''' NavCoordinates raises its own PropertyChanged, but this class does not subscribe to it.
    ''' Editing StartCoords.MD therefore raises no event from this object; only assigning a whole
    ''' new StartCoords does.
    ''' </summary>
    Private _StartCoords As New NavCoordinates

    Public Property UseNudgeFlag As Boolean
        Get
            Return _UseNudgeFlag
        End Get
        Set(value As Boolean)
            NotifyPropertyChanging()
            _UseNudgeFlag = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property BackBoneDLS As Double
        Get
            Return _BackBoneDLS
        End Get
        Set(value As Double)
            NotifyPropertyChanging()
            _BackBoneDLS = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property NudgeType As NudgeTypes
        Get
            Return _NudgeType
        End Get
        Set(value As NudgeTypes)
            NotifyPropertyChanging()
            _NudgeType = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Declaration order fixes the underlying values, MDDLSTFO 0 and DLSINCAZM 1, so reordering the
    ''' members changes what any stored number means.
    ''' </summary>
    Public Enum NudgeTypes
        MDDLSTFO
        DLSINCAZM
    End Enum

    Public Property NudgeDLS As Single
        Get
            Return _NudgeDLS
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _NudgeDLS = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property NudgeMD As Single
        Get
            Return _NudgeMD
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _NudgeMD = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property NudgeTFO As Single
        Get
            Return _NudgeTFO
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _NudgeTFO = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property NudgeInc As Single
        Get
            Return _NudgeInc
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _NudgeInc = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' The property is spelled NudgeAZM while its field is _NudgeAzm. Events carry the property
    ''' spelling, so listeners comparing names must use "NudgeAZM".
    ''' </summary>
    Public Property NudgeAZM As Single
        Get
            Return _NudgeAzm
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _NudgeAzm = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property PreHold As Single
        Get
            Return _PreHold
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _PreHold = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' DLS1 and DLS2 are stored independently; a True DLS1eqDLS2 does not copy one into the other
    ''' within this class.
    ''' </summary>
    Public Property DLS1 As Single
        Get
            Return _DLS1
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _DLS1 = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property Tangent As Single
        Get
            Return _Tangent
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _Tangent = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property DLS2 As Single
        Get
            Return _DLS2
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _DLS2 = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Target1 and Target2 are free strings with no link to Target1Coords or Target2Coords, so
    ''' changing a name leaves the coordinate objects as they were.
    ''' </summary>
    Public Property Target1 As String
        Get
            Return _Target1
        End Get
        Set(value As String)
            NotifyPropertyChanging()
            _Target1 = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property Target2 As String
        Get
            Return _Target2
        End Get
        Set(value As String)
            NotifyPropertyChanging()
            _Target2 = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property SecondTargetAlignFlag As Boolean
        Get
            Return _SecondTargetAlignFlag
        End Get
        Set(value As Boolean)
            NotifyPropertyChanging()
            _SecondTargetAlignFlag = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property DLS1eqDLS2 As Boolean
        Get
            Return _DLS1eqDLS2
        End Get
        Set(value As Boolean)
            NotifyPropertyChanging()
            _DLS1eqDLS2 = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property ExtensionHold As Single
        Get
            Return _ExtensionHold
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _ExtensionHold = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property FirstTargetUP As Single
        Get
            Return _FirstTargetUP
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _FirstTargetUP = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property SecondTargetUp As Single
        Get
            Return _SecondTargetUP
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _SecondTargetUP = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property FirstTargetRight As Single
        Get
            Return _FirstTargetRight
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _FirstTargetRight = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property SecondTargetRight As Single
        Get
            Return _SecondTargetRight
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _SecondTargetRight = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property FirstTargAZM As Double
        Get
            Return _FirstTargAZM
        End Get
        Set(value As Double)
            NotifyPropertyChanging()
            _FirstTargAZM = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property FirstTargInc As Double
        Get
            Return _FirstTargINC
        End Get
        Set(value As Double)
            NotifyPropertyChanging()
            _FirstTargINC = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property AutoCalculate As Boolean
        Get
            Return _AutoCalculate
        End Get
        Set(value As Boolean)
            NotifyPropertyChanging()
            _AutoCalculate = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Reported to listeners as "SIdeTrackMD", with the capital I, since the event name comes from
    ''' the property and not the field.
    ''' </summary>
    Public Property SIdeTrackMD As Single
        Get
            Return _SideTrackMD
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _SideTrackMD = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property PostHold As Single
        Get
            Return _PostHold
        End Get
        Set(value As Single)
            NotifyPropertyChanging()
            _PostHold = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property TieInFlag As TieType
        Get
            Return _TieInFlag
        End Get
        Set(value As TieType)
            NotifyPropertyChanging()
            _TieInFlag = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Bit, LastSurvey and FromMD take the values 0, 1 and 2 by position.
    ''' </summary>
    Public Enum TieType
        Bit
        LastSurvey
        FromMD

    End Enum

    ''' <summary>
    ''' Replacing the whole NAVTarget1 raises both events. Setting Target1Coords.MD or another
    ''' member raises nothing, since NAVTarget1 has no notification, so listeners only learn of a
    ''' newly assigned object.
    ''' </summary>
    Public Property Target1Coords As NAVTarget1
        Get
            Return _Target1Coords
        End Get
        Set(value As NAVTarget1)
            NotifyPropertyChanging()
            _Target1Coords = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property Target2Coords As NAVTarget2
        Get
            Return _Target2Coords
        End Get
        Set(value As NAVTarget2)
            NotifyPropertyChanging()
            _Target2Coords = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property StartCoords As NavCoordinates
        Get
            Return _StartCoords
        End Get
        Set(value As NavCoordinates)
            NotifyPropertyChanging()
            _StartCoords = value
            NotifyPropertyChanged()
        End Set
    End Property


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName fills propertyName with the calling member's name, so each setter reports
    ''' itself without a string literal. A call from any other member would report that member's
    ''' name instead.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    ''' <summary>
    ''' Raised before the field is written, so a PropertyChanging handler still reads the old value
    ''' through the getter.
    ''' </summary>
    Private Sub NotifyPropertyChanging(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(propertyName))
    End Sub

End Class
