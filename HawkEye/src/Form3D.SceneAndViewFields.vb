' Holds the state that Form3D's partial files share: scene meshes, engine font and material ids,
' chart series and labels, curve collections, and the many display and drilling flags that the
' drawing and toggle routines read. The per-curve mesh arrays are indexed by station and then by
' curve index (XSurv.IndexCurve), as CreateWellPath uses StationMesh. ReDimensionSomeArrays widens
' only their curve dimension when a curve index outgrows it. The scene meshes and fonts stay
' Nothing or 0 until CreateSceneObjects runs after the engine has started.
Imports TrueVision3D
Imports DxVBLibA
Imports Surveys

' Form3D's state: the view, the 3D scene and its meshes, the charts' settings, curves, projections and targets.
Partial Public Class Form3D
    Public Const MaxCurves2 As Integer = 50
    ''' <summary>
    ''' GoToMD recomputes curPoint through CalculateCurrentNED at currentMD on the current curve, so
    ''' it follows the look-at MD rather than being set directly.
    ''' </summary>
    Public curPoint As New InfoStation, GStartPoint As New InfoStation, startProjectionPoint As New InfoStation
    Public chkBoxTargets() As Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem
    Public maxTargetWin3D, LoopTime, CopiedCurveID, latest_BOT_SSES, curHardLineID, MajorThickness, MinorThickness, TLParent As Integer
    ''' <summary>
    ''' Engine ids set in CreateSceneObjects. A font size of zero or less falls back to 10, or to 32
    ''' for TEXTFONT3DAXIS, so sng3DFontSize = 0 still gives a 32-point axis font. TargetMat is
    ''' white at half alpha with grey emissive light.
    ''' </summary>
    Public TextFontInfoBoard, TEXTFONT3DAXIS, TextFontBottom3DScreen, TextFontBillboard, TargetMat, CurveIDChanged As Integer
    Public tmpMouseX1, tmpMouseY1 As Integer
    ''' <summary>
    ''' SmallLoop keeps rendering only while Hoverover is "Picture0" and a mouse button stays down,
    ''' so mouse handling must keep it current.
    ''' </summary>
    Public Hoverover As String = "", Screenmsg As String = "", ProHandleInfo As String = ""
    Public ZoomFactor3D As Single = 40, UserScale1 As Single, Floorscale As Single = 1
    Public RadiusSight(1) As Single
    Public ISCWSASigma As Double = 2, APMDonPlan, APHoldToMD As Double, curSrollMD, LastCurpointMD As Double
    Public targetNS(20), targetEW(20), targetTVD(20) As Double
    ''' <summary>The fields of the picked curve mesh's tag: 0 the curve type, 9 the curve's well id.</summary>
    Public CollisionCurve() As String = New String(9) {}
    Public CurTarCoor, PrevtHandlePosition As D3DVECTOR
    Public ELVLR_HLA(,) As D3DVECTOR
    ''' <summary>
    ''' CreateSceneObjects makes both as "Sig0" and "Sig1".
    ''' </summary>
    Public Sight(1) As TVMesh
    ''' <summary>
    ''' Indexed by station, then curve index. ReDimensionSomeArrays grows the curve dimension to
    ''' MaxNoCurves and keeps the meshes already made.
    ''' </summary>
    Public PlansMesh(1000, 50) As TVMesh
    Public xMDLSCurv, CritPtsDrillCurve, PartCurve As XSurv
    Public PlansCurve As New SurveyCollection
    Public arrGCurve As New List(Of GCurve), arrGCurveID(100), arrGFromCurveID(100) As Integer
    Public VSPProjAnno(1000), TopViewProjAnno(1000) As Steema.TeeChart.Tools.Annotation
    ''' <summary>
    ''' Indexed per curve with the curve's IndexCurve, as ShowCurveOnCharts passes idx to
    ''' SetAnnotationsPosition. A curve that is not plotted has its labels put off there, because
    ''' each redraw places only plotted curves' labels.
    ''' </summary>
    Public VSPAnnotations(1000, 50), TopViewAnnotations(1000, 50) As Steema.TeeChart.Tools.Annotation
    Public clickedAnnotation As Steema.TeeChart.Tools.Annotation
    Public TargetSlots As Dataset_Target.SlotsDataTable
    Public APTieTVD, APTieInc, APTieAzm, APTieNS, APTieEW, APDLS1, APDLS2, APExtBefore, APExtAfter, APIncAtTarg1, APAzmatTarg1 As Double
    Public APUpDownAtTarg1, APLeftRightAtTarg1, AP_MDonProposalToBuildPlane, AP_UpdownTVDPlane, AP_SubseaTVDPlane As Double
    Public VSPMinX0, VSPMinY0, maxAdjustedY, minAdjustedY, LithologyDirection, LastCurMD, LimitRange, BittoSen, MovingStep As Double
    Public frmGaugeTranslucency, HlaTranslucency, Sigma1D, GaugeSize, AtWorkProgSF, PicLithTrans, LithologyTranslucency, MinimumSpeed As Double
    Public BoundaryRPM, FuzzyRPM, FuzzyTFO_Slide1, FuzzyTFO_Slide2, TorqueCap, DeltaTFToAddNewSlide, MaxLenSlide As Double
    Public MinWOB, MaxWOB, MinDiffPress, MaxDiffPress, MinROP, MaxROP, MinFlowrate, MaxFlowrate, MinTorque, MaxTorque As Double
    Public deltaMD, SecondTargetInc, SecondTargetAzm As Double
    Public countInterval, countTestTF, countWits0TheSame, solveflag, GaugeTexture, TCTexture, curContextMenuProjection, curContextMenuTarget As Integer
    Public selectedSpeed, GridSelectedIndex, TotFrames, MaterialForMTF, TVDStyleFlag, FirstTargetSWell As Integer
    ''' <summary>
    ''' Search_SSES_Curves sets HaveSSESCurves when any of the TOT, TCL or BOT curve ids is above 0.
    ''' ReadSSES then passes it to ShowSSESProj to show or hide the SSES projection controls.
    ''' </summary>
    Public ShowDrillHole, HaveLRUDonGrid, LoadingSurveysOPCTest, PreShowNorthWall, PreShowEastWall, ShowSpecialPlane, ManualProj, HaveSSESCurves, ShowEastingFT, AutoBlockHeighFlag As Boolean
    Public DrillerMaxCurSPTime, DrillerMaxNextSPTime, LastTimeDrillerConfirmed, DrillerMaxBackboneTime, LastBackboneTime, CurrentTimeForLog As Date
    ''' <summary>The three characters before a G-curve's number in its name ("GC-0 Original", "GC-1 Target Line"); FillFromCurveForGCurve drops them to sort.</summary>
    Public PrefixGCurve As String = "GC-"
    Public constProjectionString, LastDDMessage, curSteemaChartSettings, GaugeImagePath, TCImagePath, PreviousTargetName, prefixTargetFromWP As String
    Public VSPTenFileLocation, TopViewTenFileLocation, VSPDefaultTenFileLocation, TopViewDefaultTenFileLocation, SurveyToolsList, PreWits0_rec1, NewSlotName, CopiedCurveType As String
    Public SlotOpenArray(), ColumnSetting_Planning(49), HeadCol_Planning(49), GridSetting_Planning(9) As String
    Public ArrSurvey(,), arrAnno(,) As String
    Public vtCollidedPosition, CamChaseLookat As D3DVECTOR
    Public curCursorPoint As Point
    Public AnnoFontColor As Color = Color.Black, FEvenColor As Color = Color.Blue, FOddColor As Color = Color.Red
    Public curXPlans As New XSurvs, curXBHAs As New XSurvs, curXSlidings As New XSurvs
    Public NewSurveyListForm As AddNewWellPath
    Public arrGTemp As New List(Of GCurve)
    ' The section's critical-point labels: sized as the curve labels, so their placing on each redraw finds a slot.
    Public VSPCasingAnno(,), VSPCriticalAnno(1000, 50) As Steema.TeeChart.Tools.Annotation
    Public TargetAnnoVSP(), TargetAnnoTopView() As Steema.TeeChart.Tools.Annotation
    Public PlansVSP(), PlansTopView() As Steema.TeeChart.Styles.FastLine
    Public ProximityMesh(2, 1000) As TVMesh
    Public CloneTargetsTable As Dataset_Target.TARGETSDataTable
    ''' <summary>
    ''' CreateWellPath scales each segment's cross-section by CasingMinRadius × 0.05 × 5. For
    ''' example, 4 gives 1 scene unit across, while the segment length is scaled by 0.05.
    ''' </summary>
    Public WellDiameter, CasingMinRadius As Double
    Public ProximityTexture, PlanTexture As Integer
    ''' <summary>The comment meshes of each curve, by well id (CreateCurveCommentOn3D).</summary>
    Public CurveCommentMeshes As New Dictionary(Of Integer, List(Of TVMesh))
    Public blnShowlithology, ShowLDEllipses, blnIsLine, ShowPedalCurves, blnForceUpdateProximity, Show3DGauges, blnTVDMenuIsClicked, blnFindKOP As Boolean
    ''' <summary>
    ''' CreateSceneObjects enables the floor and the four walls from blnWallsVisible as it makes
    ''' them. The Room mesh is not switched by it.
    ''' </summary>
    Public EnableCommand, Show3DAxes, blnShowEllipsoid3D, blnSolid, blnWallsVisible, blnFloatFrame, blnLookAtTheEnd, blnShowEllipsoidHL As Boolean
    Public blnShowEllipsoidNE, ShowSightPlane, blnGetViewAfterLookAtTarget, blnTransparent, blnUseHighSideForFrame, blnTrueProximity, blnDynamicLithology, blnAutoSave As Boolean
    ''' <summary>
    ''' A comment mesh is enabled only when this is set, the curve's TurnOnComments is non-zero and
    ''' the curve is plotted, all three checked in CreateCurveCommentOn3D.
    ''' </summary>
    Public blnShow3DTextForComments, ShowTFPointers, blnChaseCamera, blnShowShadow, blnCurveFromTree, blnShowProjComments, blnShowRig, ShowEllipsoidCompCurve As Boolean
    ''' <summary>
    ''' SmallLoop exits at once while this is False.
    ''' </summary>
    Public UseLocalDB, blnShowSlotNames, ChartIsDragging, ChartIsScrolling, blnUseMiddle, CurDrillModeChangedByNAV, Form3DLoaded, blnNormalproximity As Boolean
    Public blnTVDproximity, blnShowFPS, blnShowTargetFlag, blnShowEuclidian, blnShowSplitLithology, ProcessingPasteCurve, ShowCurvesCriticality As Boolean
    ' The gauges (the ShineIt library) run unless this is turned off.
    Public RunShineItDll As Boolean = True
    Public blnShowSliding, TarAdjustForTarList, UseInputTangent, blnPic0MouseWheel, blnShowPicLithology, GoodISCWSAConnect, blnAddSideTrackActive, blnAnchorSplitatPt As Boolean
    Public blnCreateBHA, flagEndProgram, HaveInternet, blnShowSurveyMarkers, blnShow3DTextForCasings, blnShow3DTextFor3DAnnotations, JustForCurSlot_Targets, JustThisCurve As Boolean
    Public NextDrillModeChangedByNAV, blnAutoSaving, blnWarningLeaseLine, blnViewTarget, blnHighSide, UseNBRProj, flagGetBackFromTargetEditor, blnLoadingProjectNode As Boolean
    Public ProcessCD, blnDrawEllipsesOnChart, DrawingWorkingSight, MD_NeedToRebuild, MD_RebuildingSlides, blnRedrawEllipses, OnTargetCurve, OnDrillCurve As Boolean
    ''' <summary>
    ''' blnShowEllipses and intEllipseMode are the defaults ToggleISCWSACylinders takes when it is
    ''' called without a mode. Cylinders show only when the mode is above 1.
    ''' </summary>
    Public ExpandPnlProximity, blnSHOWCRITICALPOINTS, ShowCurves3DLines, blnShowEllipses, ShowWholeGrid, ShowLeftPanel, blnQueryingWFCurveData, AlreadyLoadedSimulator_NAV As Boolean
    ''' <summary>
    ''' After a drag in SmallLoop, when MouseDownFlag is set, blnCalculateProximity is restored from
    ''' blnCalculateProximityLast.
    ''' </summary>
    Public RescaleSlideMesh, blnErrorModelCalculating, blnCalculateProximityLast, blnShowEllipseLines, blnCalcProximityIsOK, blnPreviousNorth, blnPreviousEast As Boolean
    Public blnTargetListWorking, VS_ViewModeMD, blnCancelCalculateProj, blnSendFrom2DSWell, blnShowLinks, blnTurnOnVer3DLines, blnDeletingPlanRows, NeedToUpdateSettings As Boolean
    Public GetNewestTimeLogForWFCurveData, GetNewestTimeLogFor2TimeLog, TestTFLogicForGauge, RebuiltDC_NewSurvey, blnShowCasingsLabels, blnChangeLimitRange As Boolean
    Public PlaneEnable(10) As Boolean
    ''' <summary>
    ''' indexCurrentStation is the station index CalculateCurrentNED hands back to GoToMD together
    ''' with curPoint.
    ''' </summary>
    Public indexCurrentStation, indexMode, indexTargetNeedProcessed, TextColor3D, indexChart, int3DAxisFontColor, MajorColor, MinorColor As Integer
    Public intChannelGradient, indexMajorLineType, indexMinorLineType, intTargetFontColor, intEllipseMode, SolidColor, GraColor1, GraColor2 As Integer
    Public GraColor3, intAxisTitleFontColor, indArrSurvey, indexChartGrid, Background3Dcolor, FloorColor, EWColor, NSColor As Integer
    Public intEllipStep, intWallsTranslucency, IndexOfCurSP, intAnnotationFontColor, IntervalLength_M, IntervalLength_Ft, intBackColorMarks, intGTFPointer As Integer
    Public intMTFPointer, intCurPropCurveForeColor, IndexLithologyAtLookatPoint As Integer
    Public sngTargetFontSize, sngGradientAngle, sngGradientAlpha, sng3DFontSize, sngHSAzmDelta, sngHSIncDelta, sngRotSpeed, sngAxisTitleFontSize As Single
    Public sngDynaOffset, sngExaggeration, sngStrafe, sngLithStretch, sngRotateCamera, sngGridScale, sngPreviousLookAtX, sngPreviousLookAtY As Single
    Public sngPreviouslookAtZ, sngRealStretch, sngMessageFontSize As Single
    Public PreMDWhenMouseStopWheeling, StructAndSlotToMSL, InTargetTF, InRPM, InTorque, InROP, InFlowRate, APTieMD As Double
    Public dblProximityMinDist, InWOB, InDiffPress, dblDefault, dblMinInnerLH, dblScaleTrans, InHookload, InPipePress As Double
    Public dblMinOuterLH As Double
    Public strAxisTitleFontName, str3DAxisFontName, strCurveChecked_Alerts, strSortSlot, strHDGM, strNodeInformation, StrTargetFontName As String, strDeleteTargets As String = ""
    Public strSubseaDepth, strRKBTVD, strVerY, strVerX, strPlanY, strPlanX, strForm3DStatus, strBGGM As String
    Public strStatViewInc, strCompanyKey As String
    Public strCameraLookat, StructureOpenArray As String()
    Public vtCollisionProjHandle, CamChasePosition As D3DVECTOR
    ''' <summary>
    ''' CreateSceneObjects creates TCMesh and enables it from ShowTCOn3D. LookAtStation,
    ''' SurveyToolMesh and RigPointer are made there as well.
    ''' </summary>
    Public TCMesh, OuterTarWindow_Cur, InnerTarWindow_Cur, Test3DMesh, LookAtStation, SurveyToolMesh, TempMesh, RigPointer As TVMesh
    Public RigMesh, InvalidTFStation, FirstCyl, SecondCyl, Room, NSWall, EWWall, GTFStation As TVMesh
    Public MTFStation, Floor, WEwall, SNwall As TVMesh
    ''' <summary>
    ''' Laid out as station then curve index, like PlansMesh. HLAEllipMesh holds the ISCWSA
    ''' cylinders that ToggleISCWSACylinders enables per curve, up to its LastStation.
    ''' </summary>
    Public CasingMesh(1000, 50), AnnotationText(500), AnnotationMark(500), CasingText(1000, 50), EllipsoidSP(2), AnnoProjText(20), HLAEllipMesh(1000, 50), BHAsMesh(1000, 50) As TVMesh
    ''' <summary>
    ''' SlidingMesh shares the station-by-curve layout and is widened with the others in
    ''' ReDimensionSomeArrays.
    ''' </summary>
    Public EllipsePD(2), Text3DNorthPos(100), Text3DSouthPos(100), Text3DNorthNeg(100), Text3DSouthNeg(100), AnnoProjMark(20), SlidingMesh(1000, 50) As TVMesh
    Public ThreadNewSurveyPosted, ThreadTime2, ThreadTraj, ThreadSurveyAnalysis, ThreadTime, ThreadRTSlide, ThreadDepth, ThreadObjWells As System.Threading.Thread
    Public ThreadSliding As System.Threading.Thread
End Class
