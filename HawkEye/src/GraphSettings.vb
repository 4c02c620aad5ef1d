''' <summary>
''' Declares the quick plot's option enums and GraphSettings, one serializable object that keeps
''' every plot option as a public field with an initializer default. The enums pick the display
''' layout, the anchor, the tic count per division and the curve a track follows. The nested enums
''' place, style and orient the TC 3D view. PlotColors keeps plain Color fields and builds brushes
''' on demand, so only colours are part of the object's state. Callers read and write the fields
''' directly, and nothing here validates or links them.
''' </summary>
Public Enum PlotDisplay
    Composite_Portrait = 0
    Composite_Landscape
    Horizontal_Portrait
    Horizontal_Landscape
    Vertical_Portrait
    Vertical_LandScape
    Traveling_Cylinder
End Enum

Public Enum TypeAnchor
    Logical = 0
    Graphical
End Enum

Public Enum GridType
    FiveTicsperDivision = 0
    TenTicsperDivision
End Enum

Public Enum TrackFollowCurve
    Work_Curve = 0
    Proposal_Curve
    Vertical
End Enum

''' <summary>
''' The quick plot's settings. The whole object is stored with BinaryFormatter in
''' tblProjects.BinaryField and read back by LoadQuickPlot.
''' </summary>
<Serializable()>
Public Class GraphSettings
    ''' <summary>
    ''' Stored in TC3dPos, which defaults to TCpanel; TC3DSTYLE, TCOrientation and TCTypeREF
    ''' likewise back TC3DTYPE, TCRefOrientation and TCCenterRef.
    ''' </summary>
    Public Enum TC3DPosition
        TCpanel = 0
        FirstQuad
        SecondQuad
        ThirdQuad
        FourthQuad
        Custom
        Circular
    End Enum
    Public Enum TCOrientation
        HighSide = 0
        GridNorth
        TrueNorth
    End Enum
    Public Enum TCTypeREF
        Plan = 0
        AsDrilled
    End Enum
    Public Enum TC3DSTYLE
        RECTANGULAR = 0
        CIRCULAR
    End Enum

    ''' <summary>Colours of the plot parts. Areas that are filled are handed out as brushes.</summary>
    <Serializable()>
    Public Class PlotColors
        ''' <summary>
        ''' Backgrounds and borders default to white and the border foreground to black; Color is a
        ''' structure, so these values serialize with the object.
        ''' </summary>
        Public Header As Color = Color.White, Footer As Color = Color.White, VertBorder As Color = Color.White
        Public HorzBorder As Color = Color.White, VertBackground As Color = Color.White, HorzBackground As Color = Color.White
        Public ExtendedBorder As Color = Color.White, CornerCovers As Color = Color.White, BorderForeground As Color = Color.Black
        ''' <summary>
        ''' These flags have no initializer and start False.
        ''' </summary>
        Public Bool_header As Boolean, Bool_VertBorder As Boolean, Bool_Vertbackground As Boolean, Bool_HorzBorder As Boolean, Bool_HorzBackground As Boolean
        Public Color_Innerframe As Color = Color.Black, Color_Major_Minor As Color = Color.Gray, Color_V_Axis As Color = Color.Black
        Public Color_H_Axis As Color = Color.Black, color_MinorGrid As Color = Color.LightGray, Color_MajorGrid As Color = Color.DarkGray
        ''' <summary>
        ''' Every get builds a new SolidBrush from the current colour, so a colour change shows on
        ''' the next read, and each brush returned is the caller's to dispose.
        ''' </summary>
        Public ReadOnly Property Color_header As Brush
            Get
                Return New SolidBrush(Header)
            End Get
        End Property
        Public ReadOnly Property Color_Footer As Brush
            Get
                Return New SolidBrush(Footer)
            End Get
        End Property
        Public ReadOnly Property Color_VertBorder As Brush
            Get
                Return New SolidBrush(VertBorder)
            End Get
        End Property
        Public ReadOnly Property Color_HorzBorder As Brush
            Get
                Return New SolidBrush(HorzBorder)
            End Get
        End Property
        Public ReadOnly Property Color_VertBackground As Brush
            Get
                Return New SolidBrush(VertBackground)
            End Get
        End Property
        Public ReadOnly Property Color_HorzBackground As Brush
            Get
                Return New SolidBrush(HorzBackground)
            End Get
        End Property
        Public ReadOnly Property Color_extendedBorderVert As Brush
            Get
                Return New SolidBrush(ExtendedBorder)
            End Get
        End Property
        ''' <summary>
        ''' Reads the same ExtendedBorder colour as Color_extendedBorderVert, so the vertical and
        ''' horizontal extended borders always match.
        ''' </summary>
        Public ReadOnly Property COlor_ExtendedBorderHorz As Brush
            Get
                Return New SolidBrush(ExtendedBorder)
            End Get
        End Property
        Public ReadOnly Property Color_CornerCovers As Brush
            Get
                Return New SolidBrush(CornerCovers)
            End Get
        End Property
        Public ReadOnly Property Color_BorderForeground As Brush
            Get
                Return New SolidBrush(BorderForeground)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Created with the settings object, so a new GraphSettings has a PlotColors ready.
    ''' </summary>
    Public colors As New PlotColors
    Public PlotDisplayType As PlotDisplay = PlotDisplay.Composite_Portrait
    Public PlotDisplayString As String = "BUTPVH"
    Public PlotDivision As GridType = GridType.TenTicsperDivision
    ''' <summary>
    ''' Landscape and ScaleinInches start False; FontScaling and Show3DBox start True.
    ''' </summary>
    Public Landscape As Boolean, ScaleinInches As Boolean, FontScaling As Boolean = True, Show3DBox As Boolean = True
    Public ShowMagnetics As Boolean, ShowGeodetics As Boolean
    ''' <summary>
    ''' HScaler and Vscaler start at 0, while both zoom factors start at 1.
    ''' </summary>
    Public HScale As Single = 200, VScale As Single = 200, HScaler As Single, Vscaler As Single, Zoomer As Single = 1, Vzoomer As Single = 1
    Public MaxTVD As Double = 5000, VSP As Double
    Public Fontname As String = "Arial"
    Public MaxAxisfontsize As Single = 10, MaxFontsize As Single = 8, Max_H_Fontsize As Single = 10
    Public MinorThickness As Single = -1, MajorThickness As Single = 1, MajorMinorThickness As Single = 1
    Public PropThickness As Single = 3, CurveThickness As Single = 2, AxesThickness As Single = 3
    Public HMinorGrid As Boolean = True, HMajorGrid As Boolean = True, MajorMinor As Boolean = True
    Public VMinorGrid As Boolean = True, VMajorGrid As Boolean = True, VMajorMinor As Boolean = True
    Public XYOFFPT As New PointF(0.5, 0.5), VertOffPt As New PointF(0.1, 0.9), GXY_offpt As Point
    Public FrequencyCode As FrequencyCode = FrequencyCode.Smart
    Public DefComAnchor As TypeAnchor = TypeAnchor.Logical
    Public LabelsSettings As String
    ''' <summary>
    ''' These label lists, like TrackItems, have no initializer and stay Nothing until assigned, so
    ''' readers must check for Nothing before use.
    ''' </summary>
    Public CurvesVert_Labels As ArrayList, CurvesXY_Labels As ArrayList, TargetsVert_Labels As ArrayList, TargetsXY_Labels As ArrayList
    Public SlotsXY_Labels As ArrayList, CasingComment_Labels As ArrayList, BoxInfo_Labels As ArrayList, PBInfo_Labels As ArrayList
    Public TrackItems As ArrayList
    Public TrackFollowcurve As TrackFollowCurve = TrackFollowCurve.Work_Curve
    Public TrackMargin As Single = 50, TrackWidth As Single = 100
    Public TC3dPos As TC3DPosition = TC3DPosition.TCpanel
    Public TC3DTYPE As TC3DSTYLE = TC3DSTYLE.RECTANGULAR
    Public TCRefOrientation As TCOrientation = TCOrientation.HighSide
    Public TCCenterRef As TCTypeREF = TCTypeREF.Plan
    Public TCSCALE As Single = 10, TCStep As Single = 10, TCLabelsInterval As Single = 100, TCEllipseInterval As Single = 100
    ''' <summary>
    ''' TCStartMD and TCEndMD both start at 0, so the range has zero length until set.
    ''' </summary>
    Public TCStartMD As Double, TCEndMD As Double, TCSwitchOverInc As Double = 30
    Public TCIncludeTRUE As Boolean, TCShowNoGo As Boolean
    ''' <summary>
    ''' TC3DLOCATION has no initializer and starts at (0, 0), while HV3DLOCATION starts at (10, 10);
    ''' both sizes have defaults.
    ''' </summary>
    Public TC3DLOCATION As Point, TC3dsize As New Size(300, 300), HV3DLOCATION As New Point(10, 10), HV3dsize As New Size(400, 500)
End Class
