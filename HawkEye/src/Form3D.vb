' Holds the per-instance state of the Form3D window, plus its disposal and construction. Most
' members are fields: flags that mark which operation is in progress, fixed-size arrays indexed by
' station and by curve, chart series arrays, typed data tables and binding sources. All of them
' are created when the form instance is built. In VB, field initializers run before the rest of
' the constructor body, so every object created with New below exists before InitializeComponent
' builds the designer controls. Array sizes come from the constants Projcurv1, MaxCurves2 and
' maxcurves, so changing one of them resizes every array declared with it.
Imports System.Threading
Imports System.Resources
Imports Surveys
Imports Xceed.Grid
Imports TrueVision3D
Imports DxVBLibA
Imports Steema.TeeChart.Styles

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose (disposing True) and only if
        ' a container was created. On the finalizer path (disposing False) they are left alone,
        ' because other managed objects may already have been finalized.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Form is disposed on both paths, after the container has been released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public IsLoadingProjectNode As Boolean = False
    ''' <summary>
    ''' Shared, so one object serves every Form3D instance. A plain Object carries no data, so it
    ''' can only be recognised by comparing references with Is.
    ''' </summary>
    Private Shared DummyNodeTag As New Object
    Private curHaspVersion As String = ""
    Private ClearingRowsForGridWellData As Boolean = False
    ''' <summary>
    ''' Created during field initialization, before InitializeComponent runs in New, so it already
    ''' exists when the designer setup runs.
    ''' </summary>
    Public RHD As New Rig_Hole_DrillZone_Viewer
    Public blnChangeDiameter As Boolean = True

    Public frmURL As String = ""
    Public frmUsername As String = ""
    Public frmPassword As String = ""

    ''' <summary>
    ''' Many values are kept as text in one string. Splitting on '@' yields the individual fields in
    ''' a fixed order, so inserting or removing an entry shifts the position of every later field.
    ''' </summary>
    Private strDefaultProjection As String =
    "-1@-1@0@5@30@0@0@8525@3000@0@100@3599.99711586315@0@0@0@0@1@1@30@0@5@3@0@0@0@0@0@0@0@5@3@0@1400@0@2@2.5@0@300@0@10@30@0@0@5225.38@0@1200@0@0@0@45@0@1@32768@65536@16744193@16711936@65408@12550016@12550016@11982621@5500@999.948549508304@1732.08051150525@300@0@0@1@0@1@0@False@True@0@0@0"

    ' stores name associated to collision mesh
    Private CollisionMeshTag As String = ""
    Private ParentMeshName As String = ""
    Private curHandle As TVMesh = Nothing
    ''' <summary>
    ''' An upper bound of 100 gives 101 elements, indices 0 to 100, as with every VB array declared
    ''' with a bound here.
    ''' </summary>
    Private arrLithology(100) As String
    ''' <summary>
    ''' Same size as arrLithology, 101 vectors.
    ''' </summary>
    Private arrIntersect(100) As D3DVECTOR
    ''' <summary>
    ''' Three vectors, indices 0 to 2.
    ''' </summary>
    Private vt(2) As D3DVECTOR
    Private blnProposalSightClicked As Boolean = False
    Dim strAskPropsalCurve As String = "Do you want set this curve as current proposal curve?"
    Private blnUpdatingscrSroll As Boolean = False

    Private intTimer5 As Integer = 0
    Private strWinFieldQuery As String = ""

    Private blnReadingWinSERVEFile As Boolean = False
    Private BlnScaledOnceFlag As Boolean = False
    Private blnFillingEditTargetGroup As Boolean = False

    Private FormStartFlag As Boolean = True
    ''' <summary>
    ''' Two meshes, indices 0 and 1. Each starts as Nothing until a mesh is stored.
    ''' </summary>
    Private TextForSights(1) As TVMesh
    Private newDataset As Dataset_Target = Nothing
    Private loopcount As Integer = 0
    Public frmAddSideTrack As AddSideTrack = Nothing
    Private RKBElevation As Double = 0

    Private FilesList As String = ""

    ''' <summary>
    ''' Projcurv1 is 21, so Projcurv1 - 1 = 20 and each of these per-slot arrays holds 21 entries,
    ''' indices 0 to 20. The constant is declared further down; it is resolved at compile time, so
    ''' the order of declaration does not matter.
    ''' </summary>
    Private XSlotElevation(Projcurv1 - 1) As Double

    Private XSlotOffset(Projcurv1 - 1) As Double
    Private YSlotOffset(Projcurv1 - 1) As Double
    Private CurveInSlot(Projcurv1 - 1) As Integer
    Private WinSERVESlotIDs(Projcurv1 - 1) As Integer
    ''' <summary>
    ''' Same 21-entry size as the other slot arrays, so one index can address all of them together.
    ''' </summary>
    Private WinSERVEIndOfCurve(Projcurv1 - 1) As Integer 'index of curve in winserve block
    Private WinSERVESurvInfoIDs(Projcurv1 - 1) As Integer
    Private PlotColumn1 As String = "", PlotColumn2 As String = ""
    ''' <summary>
    ''' These start as caption text. Being ordinary fields rather than constants, they can be
    ''' replaced at run time.
    ''' </summary>
    Private strJobNumber As String = "Job Number"
    Private strCompany As String = "Company"
    Private strLease As String = "Lease"
    Private strLocation As String = "Location"
    Private strRigName As String = "Rig"
    Private strState As String = "State/County"
    Private strDeclination As String = "Declination"
    Private strGrid As String = "Grid"
    Private strFileName As String = "File Name"
    Private strDateTime As String = "Date"
    Private intPrintChart As Integer = 0
    Public blnCalculatingISCWSA As Boolean = False
    Private strTargetInfor As String = " "
    ''' <summary>
    ''' A compile-time constant; curLookAtProjection below starts from this value.
    ''' </summary>
    Private Const constLookAtProjection As String = "123"
    Private blnTakeSnapShots As Boolean = False
    Private blnNoPreviousRecord As Boolean = True

    Private blnLoadingProjectionControls As Boolean = True

    Private indexCurveType As Integer = 0
    Public CaseView As Integer = 0
    Private usingXSurvs As Boolean = True
    Private flagPicture0Focus As Boolean = False


    Public curVSPAngle As Double = -1

    Private previousSightDoubleClicks As String = ""
    Public radSlotCircleOnTopView As Integer = 3

    'Projection

    Public ProjectionVSP(14) As FastLine
    Public ProjectionTopView(14) As FastLine

    '----- TRUECHART ---- 
    'Targets
    Private TargetTopFaceVSP(1500) As FastLine
    Private TargetBotFaceVSP(1500) As FastLine
    Public TargetTopFaceTopView(1500) As FastLine
    Public TargetBotFaceTopView(1500) As FastLine
    Private EllipsesOnChart(1000) As FastLine

    Public CurrentPublicTag As String = "", blnFixedTargetPlanes As Boolean = True
    ''' <summary>
    ''' Both names take the As Long, so each is a six-element Long array.
    ''' </summary>
    Public BACKC(5), FOREC(5) As Long


    ''' <summary>
    ''' A compile-time constant, so it can set array bounds that appear earlier in the class. Its
    ''' value of 21 gives the per-slot arrays 21 entries.
    ''' </summary>
    Public Const Projcurv1 As Integer = 21

    Private SHowSquareGrid As Integer = -1
    Private CAMFLIP As Boolean = False

    Private MouseHoverFlag As Boolean = False

    ''' <summary>
    ''' Sized by MaxCurves2, with one entry per curve index from 0 to MaxCurves2.
    ''' </summary>
    Private outgridx(MaxCurves2) As Double
    Private outgridy(MaxCurves2) As Double
    Private outgridinu(MaxCurves2) As Double
    Private outgridoutu(MaxCurves2) As Double
    Private Fnlfsly(MaxCurves2) As Double
    Private FelFWLX(MaxCurves2) As Double

    '   for GDI runs
    Public Headtog(13) As Integer
    Public Survorganize(36) As Integer
    ''' <summary>
    ''' 49 rows by 4 columns, indices 0 to 48 and 0 to 3.
    ''' </summary>
    Public ITEMPRINT(48, 3) As String
    ''' <summary>
    ''' 4 by 20 Single values.
    ''' </summary>
    Public Repmargins(3, 19) As Single
    Public Retvalues(10) As Double
    Public MultTFA(3) As Double
    Public BMPS(50) As String
    Public Grid_label(Projcurv1 - 1) As String


    Public tie(500) As TIEXYZ

    ''' <summary>
    ''' The first index is the station, 0 to 500 (501 rows); the second is the curve, 0 to
    ''' MaxCurves2. Every Surv_ array below has the same shape, so one station and curve pair
    ''' addresses matching values across all of them. Each Double array takes 501 × (MaxCurves2 + 1)
    ''' × 8 bytes, allocated per form instance.
    ''' </summary>
    Public Surv_md(500, MaxCurves2) As Double
    Public Surv_inc(500, MaxCurves2) As Double

    Public Surv_azm(500, MaxCurves2) As Double
    Public Surv_tvd(500, MaxCurves2) As Double
    Public Surv_NS(500, MaxCurves2) As Double

    Public Surv_EW(500, MaxCurves2) As Double
    Public Surv_VS(500, MaxCurves2) As Double
    Public Surv_CL(500, MaxCurves2) As Double
    Public Surv_CLDIR(500, MaxCurves2) As Double
    Public Surv_DLS(500, MaxCurves2) As Double
    Public Surv_BR(500, MaxCurves2) As Double
    Public Surv_WR(500, MaxCurves2) As Double
    Public Surv_tFA(500, MaxCurves2) As Double
    ''' <summary>
    ''' Same shape as the numeric arrays, but String elements start as Nothing rather than empty
    ''' text.
    ''' </summary>
    Public Surv_COmment(500, MaxCurves2) As String

    Public Surv_AN(500, MaxCurves2) As Double
    Public Surv_AE(500, MaxCurves2) As Double
    Public Surv_AD(500, MaxCurves2) As Double

    Public WellPathCompass2000(100) As String
    Public WellPathCompassEDM(100) As String
    Public TargetIndexCompassEDM(1000) As String
    Public TargetIndexWinSURV3D(200) As Integer

    Public pencolor(MaxCurves2) As Long
    Public LETTERCOLOR(MaxCurves2) As Long
    Public Curveplot_flag(MaxCurves2) As Integer
    Public PROJPLOT_FLAG(MaxCurves2) As Integer

    Public Surv_xoff(MaxCurves2) As Double
    Public Surv_yoff(MaxCurves2) As Double
    Public Tie_in_TVD(MaxCurves2) As Double
    Public Tie_in_NS(MaxCurves2) As Double
    Public Tie_in_EW(MaxCurves2) As Double
    Public Surv_name(MaxCurves2) As String
    Public Surv_TYPE(MaxCurves2) As String

    Public Surv_vsp(MaxCurves2) As Double
    Public Surv_subsea(MaxCurves2) As Single
    ''' <summary>
    ''' Bounded by maxcurves rather than MaxCurves2, so its length can differ from the per-curve
    ''' arrays above.
    ''' </summary>
    Public NUMSURV(maxcurves) As Integer

    Public infostr(Projcurv1 - 1) As String
    Public infotitle(Projcurv1 - 1) As String
    Public VlabelTag(9) As Integer
    Public HlabelTag(9) As Integer
    Public Glabel_Flags(2) As Integer

    Public BACKINFO(Projcurv1 - 1) As String
    Public proj_flag(8) As Integer
    Public Proj_User(4) As Single
    Public MANUALSIZING(3) As Double
    Public PLOTAWSHITBOX(4) As Double

    ''' <summary>
    ''' 501 Comobject slots, indices 0 to 500.
    ''' </summary>
    Public mycoms(500) As Comobject

    Public LineNo As Long = 0
    Private YOffsetCamera As Single = -10
    Private XOffsetCamera As Single = 0.1
    Private ZOffsetCamera As Single = 0.1
    Private maxStationIndex_CurCurve As Integer = 400
    Private y As Integer = 0
    Private OffsetHeight As Double = 50
    Public DoLoopForm3D As Boolean = False
    Private Suspend3d As Boolean = False

    Private m_images As ResourceManager = Nothing

    Private PictureSplitterFlag As Boolean = False
    Private IsprojectionVisible As Boolean = False
    Private FieldOpen As String = "-1"
    Private ProjectOpen As String = "-1"
    Private FieldNorthRef As Integer = 0

    Private curLookAtProjection As String = constLookAtProjection
    Private curProjectionString As String = "  "

    Private strStructureNodes As String = "", strSlotNodes As String = "", strCurveNodes As String = ""

#Region "   PROPERTIES"

    Private blnProHandle As Boolean = False

    Public PreProHandle As Boolean = False

    Private blnTPHandle As Boolean = False

    Private blnNormalSight As Boolean = True

    Private blnSlantProjectToMovePoint As Boolean = True
    Private blnMoveTargetPoint As Boolean = False

#End Region

#Region " PROPERTIES "

    Dim MouseDownFlag As Boolean = False


    Private OnePassFlag As Boolean = True
    ''' <summary>
    ''' The Thread object is built during field initialization with ShowTorqueAndDrag as its entry
    ''' point. Constructing a Thread does not start it; Start must be called, and a Thread instance
    ''' can be started only once.
    ''' </summary>
    Private TDThread As New Thread(AddressOf ShowTorqueAndDrag)

#End Region

    Private nonNumberEntered As Boolean = False
    Dim ZOOMMOUSEDOWN As Boolean = False

    Dim FontResizer As New clsFontResizer

    Private NavBackbonePropertiesBindingSource As New BindingSource

    Private NavCoordinatesBindingSource As New BindingSource

    Private NAVTarget1BindingSource As New BindingSource

    Private NAVTarget2BindingSource As New BindingSource

    Public BackboneProperties As New NavBackboneProperties
    ''' <summary>
    ''' WithEvents connects any Handles clauses for this control's events to the instance stored in
    ''' the field. Assigning a new control to the field moves those handlers to the new control.
    ''' </summary>
    Public WithEvents cntrlNAVManager As New NAVManager.NAVManagerControl


    Public intMaxSizeOfc1Ribbon1 As Integer = 102
    Public intMinSizeOfc1Ribbon1 As Integer = 45


    Dim forceEnd As Boolean = False
    Public ShowExitMessage As Boolean = True
    Dim LoggerScreenFlag As Boolean = False

    Dim countGauge As Integer = 0

    Public testVisible As Boolean = True
    Public countLoopShootDrillCurve As Integer = 0
    Public CollectingSlideData As Boolean = True
    Private blnMouseWheeling As Boolean = False
    Private MouseIsWheeling As Boolean = False
    Private intWheel As Integer = 0
    Public strMouseClick As String = ""
    Public blnLoopRunning As Boolean = False
    Private WellIDTDrag As Integer = 0
    Private blnLoadingTDrag As Boolean = False
    Private blnChangingBHA As Boolean = False
    ''' <summary>
    ''' Each array starts with a single element at index 0.
    ''' </summary>
    Private arrLat(0) As Double, arrLong(0) As Double, arrHeight(0) As Double
    Private RightMouseClicking As Boolean = False
    Private ClickedMesh As TVMesh = Nothing
    Private RightClickMesh As TVMesh = Nothing
    Private blnTimer3Waiting As Boolean = False
    Private blnProcessForClickedMesh As Boolean = True
    Public intRepeat As Double = 0
    Public FreememoryEvery As Integer = 20

    ''' <summary>
    ''' Both progress forms are created with the main form, before InitializeComponent runs.
    ''' </summary>
    Public frmProgress As New ProgressInfo
    Public frmProjProgress As New ProjectionProgress

    Private blnTreeViewItemMouseDown As Boolean = False
    Public blnWorkWithGroupTargets As Boolean = False

    Private Level0 As Double = 0, aSide As Double = 50, bSide As Double = 20, DSide As Double = 0.01
    Public blnDoThis As Boolean = True
    Private blnChangeRefSlot As Boolean = False
    Private KOPMD As Double = -9999.999999, KOPSlantInc As Double = 30.0, KOPAlignedInc As Double = 30.0, blnModifyPlanningIsActive As Boolean = False
    Private CheckSlantAngleLimits As Boolean = True
    Private outCompassConv As Double = 0.0
    Private OutCompassUnit As Boolean = True
    Private outCompassGEOUnit As String = "US FEET"
    Private convCompassLength As Double = 0.999998
    Private CompassNorthReference As Integer = -1
    Private strValidWell_ID As String = ""
    ''' <summary>
    ''' Starts empty and grows as SurveyCollection items are added.
    ''' </summary>
    Public arrList As New System.Collections.Generic.List(Of SurveyCollection)

    Public DrawTrueDistTexts As Boolean = False
    Public vtTrueDist As D3DVECTOR = Nothing


    Public strLeaseHardList As String = ""

    Public SettingRadCurves As Boolean = False

    Dim AddingNewRow As Boolean = False
    Private blncmbAddProjWasClicked As Boolean = False
    ''' <summary>
    ''' Typed tables from Dataset_Target; each starts as an empty table of its own when the form is
    ''' created.
    ''' </summary>
    Private TargetList As New Dataset_Target.TARGETSDataTable
    Private TargetPlanDataset As New DataSet
    Private blnBeingBuildXPlans As Boolean = False
    Private TieCurvesTable As New Dataset_Target.survinfoDataTable
    Private blnDonotProcessCmbTieCurveChange As Boolean = False
    Private blnLoadingPlanCurve As Boolean = False
    Private ProfileList As New Dataset_Target.tblProfileDataDataTable
    Private GroupContainerList As New List(Of TableLayoutPanel)
    ''' <summary>
    ''' Keyed by string; Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Private SubGroupTLPDict As New Dictionary(Of String, TableLayoutPanel)
    Dim LastSelectedIndex As Integer = 1
    Public tabFileJustClicked As Boolean = False
    Public SecondContainerMoving As Boolean = False

    Private blnVSPAngleKeyDown As Boolean = False
    Dim FromGridRow As Boolean = False
    Private blnSetingDataSource As Boolean = True
    Public IsCalculatingErrorsForCurveAndProj As Boolean = False
    Private curControlFocusValue As Double = -9999.999
    Private IndRowInGridPlanning As Integer = -2
    Private IndProjForCell As Integer = -1
    Private blnThereIsAlign As Boolean = False
    Private blnChangingTotalMD As Boolean = False
    Private mMouseDown As Boolean = False
    Private mMoveControl As Boolean = False
    Private panloc As Point = New Point(0, 0)
    Private curLoc As Point = New Point(0, 0)


    Public SettingradBOTFixed As Boolean = False
    Private blnResetingControl As Boolean = False
    Dim curObjectUsingTimer1 As String = ""
    Private blnWorkingWithSideBofTargetPlane As Boolean = False
    Public ModifyingTargetHorizontal As Boolean = False

    Private TempCustomersDataTable As New Dataset_Target.StructDataTable
    Private blnExtend As Boolean = False
    Private chlProComparedCurvesHeight As Integer = 150
    Private blnChangingRadTarSubsea As Boolean = False
    Public TextOrCombobox As String = "Text"

    ''' <summary>
    ''' Xceed grid columns typed Double. They are only created here and are not yet part of any
    ''' grid.
    ''' </summary>
    Private ColEastingFT As New Column("Easting_Ft", GetType(Double))
    Private ColNorthingFT As New Column("Northing_Ft", GetType(Double))

    Public FormatingGridWellCell As Boolean = False
    Private IsFromPlan As Boolean = False
    Private Timer1Active As Boolean = False
    Dim SlotForTabControl1 As New Dataset_Target.SlotsDataTable
    Dim blnGetDatasourceForcmbSlot As Boolean = False


    ''' <summary>
    ''' 40 entries, indices 0 to 39.
    ''' </summary>
    Public arrCurve(39) As Integer
    Private blnJustAddNewSlot As Boolean = False

    ''' <summary>
    ''' 201 rows by 7 columns of strings.
    ''' </summary>
    Private BigArr(200, 6) As String

    Private DataFilePath As String = ""
    Private HavingRefSlot As Boolean = False

    Private blnCreateTRS As Boolean = False
    Private RefSlotEastingCP As Double = -9999.9999, RefSlotNorthingCP As Double = -9999.9999

    Private IsCurProject As Boolean = False
    Private strScratchPad As String = ""

    Private intInterval As Integer = 0

    Private blnRotationUpdownMouseWheelActive As Boolean = False
    Private blnProcessForWholeCurve As Boolean = False

    Private ScaleCurveID As Integer = 0
    Private blnMouseWheelingForLITH As Boolean = False
    Private blnMouseWheelingForTargets As Boolean = False
    Private SplitProximityMoving As Boolean = False
    Public LoadingRTWell As Boolean = False

    Private countErr As Integer = 0
    Public cntTestVC As Integer = 0
    Public LoadedSlideForVC As Boolean = False
    Public AlreadyLoadedSlidesForVC As Boolean = False
    Public intEven As Integer = 0
    Private lastBOTMD As Double = 0
    Public CreatingSlideMeshWhenLaunching As Boolean = False
    Public ProcessingIndSurvey As Integer = -1
    Public AlreadyRunProcessSlideMesh As Boolean = False


    Private CheckImagesToolTip As Boolean = False
    Private ResetCheckedProperty As Boolean = False

    Public SavingDataToSQLServer As Boolean = False
    Public SetValueForupd3DFontSize As Boolean = False
    Public SettingControlValue As Boolean = False
    Public NotFrom_rbGFromCurve As Boolean = False
    Public DONTDoAnything As Boolean = False
    Public blnUpdatingCurrentTime As Boolean = False
    Public ProcessingBackboneData As Boolean = False
    ''' <summary>
    ''' Initialized from the shared LT_Viewer.DefaultDate when the instance is created.
    ''' </summary>
    Public LastTimeGetMY As Date = LT_Viewer.DefaultDate
    Public curAPMDonPlan As Double = -9999.95
    Public curAPDLS As Double = -9999.95
    Public curAPPrehold As Double = -9999.95
    Public curAPTangent As Double = -9999.95
    Public curAPTarg1UD As Double = -9999.95
    Public curAPTarg1LR As Double = -9999.95
    Public curAPTar1Azm As Double = -9999.95
    Public curAPTar1Inc As Double = -9999.95

    Public InitialZoom As Integer = 100

    ''' <summary>
    ''' InitializeComponent builds the designer controls after all the field initializers above have
    ''' run. Any code placed in New before that call would not yet see those controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
