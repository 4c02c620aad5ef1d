' Draws one frame of a 3D viewport for the form and presents it. RenderTV handles input when the
' pointer is over Picture0 and selects the viewport. On the first call it refreshes charts and the
' VSP angle. It then clears the target, and for viewport 0 builds the scene: the grid walls,
' uncertainty cylinders, proximity results, the info-board text, plane visibility and the look-at
' marker. After that it positions the camera, draws grids, lines and targets, renders the meshes,
' overlays text, sets the cursor and presents the frame. Nearly all state lives in shared form and
' module fields that other handlers change between frames, so the order of steps inside the method
' matters.
Imports DxVBLibA
Imports TrueVision3D
Imports TrueVision3D.Component
Imports System.Math
Imports Surveys
Imports FastSerializer.Surveys
Imports NAVMangerLib.NAVMangerFunc

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents TChartTopView As Steema.TeeChart.TChart
    Public WithEvents TChartVSP As Steema.TeeChart.TChart
    Friend WithEvents Dist As System.Data.DataColumn
    Friend WithEvents Curvename As System.Data.DataColumn
    Friend WithEvents txtGoTVD As TextBox
    Friend WithEvents txtGoMD As TextBox

#Region "Variables"

    ''' <summary>
    ''' Set to True at the start of every frame and passed to each Draw*Grids call, so the vertical
    ''' grid lines are always requested.
    ''' </summary>
    Private flagShowVerGrid As Boolean   'Show vertical lines

    ''' <summary>
    ''' Quadrant of the vertical view angle for this frame and for the last one. ShouldWeFlip
    ''' compares the two to decide when CAMFLIP toggles.
    ''' </summary>
    Private Quad As Short
    Private LastQuad As Short

    ''' <summary>
    ''' Camera eye position and look-at target passed to SetCamera. After each frame the look-at
    ''' values are copied into sngPreviousLookAt* so the next frame can compare against them.
    ''' </summary>
    Private sngX As Single
    Private sngY As Single
    Private sngZ As Single
    Private lookAtX As Single
    Private lookAtY As Single
    Private lookAtZ As Single

    ''' <summary>
    ''' Info-board labels of the form "Name = value" with two decimals. They are rebuilt only while
    ''' curPoint.Surv is set; otherwise the previous frame's text stays.
    ''' </summary>
    Private strCnt As String
    Private strMD As String
    Private strInc As String
    Private strAzm As String
    Private strEW As String
    Private strNS As String
    Private strTVD As String
    Private strDLS As String
    Private strTFO As String

    ''' <summary>
    ''' Choose which of the four grid walls the 2D pass draws. ShowNS and ShowEW are also compared
    ''' with PreShow* to detect a change between frames.
    ''' </summary>
    Public ShowNS, ShowSN, ShowEW, ShowWE As Boolean

#End Region
#Region "Form3D"

    ''' <summary>
    ''' indexViewport picks both the scene setup and the camera branch; only 0 does any work there.
    ''' blnIgnorehover forces input processing even when the pointer is elsewhere.
    ''' </summary>
    Sub RenderTV(indexViewport As Short, Optional blnIgnorehover As Boolean = False)
        Dim FoundFmn As String = ""
        Try
            ' While surveys are loading the frame is skipped entirely, and nothing is cleared or
            ' presented.
            If LoadingSurveysOPCTest Then Exit Sub

            Dim pos As D3DVECTOR
            ' Input and movement are processed only when the pointer hovers Picture0, so a frame
            ' can redraw without moving the camera.
            If Hoverover = "Picture0" Or blnIgnorehover Then
                Check_Input(indexMode)

                Check_Movement(indexMode)
            End If
            ' The viewport must be selected before Clear and the draw calls so that all of them
            ' target it.
            TrueVision3D_Stuffs.TV8.SetViewport(Viewports(indexViewport), True)

            Dim SizeOfFontSmallInfo As Integer
            ' LoopTime starts at 0 and is set to 1 below on every pass, so this block runs only on
            ' the first frame: targets on the charts, a chart refresh in NAV mode, and the initial
            ' VSP angle.
            If LoopTime = 0 Then
                DrawAllTargetsOnCharts(True)
                Try
                    If intViewer = TypeUsage.NAV AndAlso LT_Viewer.ProcessingRTChanges Then
                        TChartVSP.Refresh()
                        TChartTopView.Refresh()
                    End If

                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & vbNewLine & ex.StackTrace & vbNewLine & vbNewLine & ex.Source, "Error in DoEvents")
                End Try
                'process Horizontal Angle
                If updVSPAngle.Value = 0 Then
                    updVSPAngle.Value = 0

                    ' A zero angle is passed as the literal 0.0; any other value goes through
                    ' unchanged.
                    ProcessVSPAngleChanged(0.0)
                Else
                    ProcessVSPAngleChanged(updVSPAngle.Value)
                End If

            End If
            LoopTime = 1
            ' The pending-target index is reset on every frame before drawing begins.
            indexTargetNeedProcessed = 0
            TrueVision3D_Stuffs.TV8.Clear(False)
            flagShowVerGrid = True 'draw vertical lines
            ' NORMAL VIEW
            Select Case indexViewport
                ' Only the main viewport builds the scene; other indexes fall through and render
                ' only what the later shared steps draw.
                Case 0

                    '#region "Draw LondonLines"
                    TrueVision3D_Stuffs.Scr.ACTION_Begin2D()
                    ' The walls are drawn between ACTION_Begin2D and ACTION_End2D, so they are
                    ' issued as 2D drawing.
                    If ShowNS Then DrawNorthGrids(flagShowVerGrid)
                    If ShowEW Then DrawWestGrids(flagShowVerGrid)
                    If ShowSN Then DrawSouthGrids(flagShowVerGrid)
                    If ShowWE Then DrawEastGrids(flagShowVerGrid)
                    TrueVision3D_Stuffs.Scr.ACTION_End2D()

                    ' PreShowNorthWall and PreShowEastWall hold the flags from the end of the
                    ' previous frame, so the wall label setters run only when a flag has changed.
                    If PreShowNorthWall <> ShowNS Then
                        SetNSEnableText(ShowNS)
                    End If
                    If PreShowEastWall <> ShowEW Then
                        SetEWEnableText(ShowWE)
                    End If

                    '#End Region 'LondonLines

                    With CurPoint
                        If (.Surv IsNot Nothing) _
                                AndAlso (ClassProjection IsNot Nothing) Then
                            ' With auto projection or projection turned on, the cylinder is built
                            ' from the combined curve-and-projection data. Otherwise it is built
                            ' from the current curve, but only if the collection holds that index.
                            If ClassProjection.BitProjAutoFlag <> 0 OrElse curTurnOnProjection > 0 Then
                                MakeEllipsoidCylinder(CurCurveAndProj)
                            ElseIf CurXSurveys.IsContain(indexCurrentCurve) Then
                                MakeEllipsoidCylinder(CurXSurveys(indexCurrentCurve))
                            End If
                        End If
                    End With

                    ProcessLeaseLineDist()

                    ' Dynamic lithology is refreshed only on a forced proximity update, and only
                    ' when the lithology depth range is non-empty (MaxD > MinD).
                    If blnForceUpdateProximity AndAlso blnDynamicLithology AndAlso (Lithology_Data IsNot Nothing) AndAlso (Lithology_Data.MaxD > Lithology_Data.MinD) Then UpdateLithologyDynamic()
                    blnCalcProximityIsOK = ProcessCalculateProximity()

                    'INFO BOARD
                    Dim strSurveyname As String = ""
                    ' This work runs only when the measured depth moved. -9999.9999 is the "no
                    ' previous depth" sentinel, so NED is calculated once for the first station.
                    If curPoint.MD <> LastCurpointMD Then
                        If LastCurpointMD = -9999.9999# And curPoint.Surv IsNot Nothing Then
                            CalculateCurrentNED(True, currentMD, indexCurrentStation, curPoint, curPoint.Surv.XSurvey,
                                            curPoint.Surv, True)
                        End If

                        If curPoint.Surv IsNot Nothing Then
                            ' Both cylinders are hidden on any depth change. In field mode they
                            ' are rebuilt for the new survey; outside it they stay hidden.
                            If FirstCyl IsNot Nothing Then FirstCyl.Enable(False)
                            If SecondCyl IsNot Nothing Then SecondCyl.Enable(False)

                            If blnFieldMode Then
                                ModifyFirstAndSecondCyl(curPoint.Surv, 1)
                                ModifyFirstAndSecondCyl(curPoint.Surv, 2)
                            End If
                        End If
                    End If
                    ' Recorded after the check so the next frame only reacts to a new depth.
                    LastCurpointMD = curPoint.MD

                    If curPoint.Surv IsNot Nothing Then
                        With curPoint
                            strSurveyname = .Surv.Curvename
                            strCnt = "#" & indexCurrentStation.ToString
                            strMD = "MD = " & Format(.MD, "0.00")
                            strInc = "Inc = " & Format(.Inc, "0.00")
                            strAzm = "Azm = " & Format(.Azm, "0.00")
                            strEW = "EW = " & Format(.EW, "0.00")
                            strNS = "NS = " & Format(.NS, "0.00")
                            strTVD = "TVD = " & Format(.TVD, "0.00")
                            strDLS = "DLS = " & Format(.DLS, "0.00")
                            strTFO = "TFO = " & Format(.TFO, "0.00")
                            ' A text box is overwritten only while its Tag is False, so a Tag of
                            ' True leaves its contents as typed.
                            If txtGoMD.Tag = False Then txtGoMD.Text = Format(curPoint.MD, ".00")
                            If txtGoTVD.Tag = False Then txtGoTVD.Text = Format(curPoint.TVD, ".00")
                        End With
                    End If

                    ' The info board needs both the show flag and a current survey; otherwise
                    ' Screenmsg is emptied below.
                    If blnShowInfoFlag And (curPoint.Surv IsNot Nothing) Then 'Show information way point
                        If (Plane(1) IsNot Nothing) AndAlso (ProHandle IsNot Nothing) AndAlso blnProHandle Then
                            If Not blnTPHandle Then
                                ' The handle position is scaled by RadiusSight(1) for the X/Y
                                ' readout, and its world position on Plane(1) is scaled by 20 for
                                ' EW/NS/TVD. The axes map as EW = -z, NS = x, TVD = -y. For
                                ' example, (5, -30, 2) displays EW -2.00, NS 5.00, TVD 30.00.
                                Dim posProPos = TV8math.VScale(ProHandle.GetPosition(), RadiusSight(1))
                                Dim PscPlanPos = TV8math.VScale(Plane(1).GetWorldPosition(ProHandle.GetPosition()), 20)
                                Try
                                    ' The text is rebuilt only when the scaled position changed
                                    ' since the last rebuild. Resetting PreMDWhenMouseStopWheeling
                                    ' to its sentinel marks the wheel depth as stale.
                                    If PrevtHandlePosition.x <> PscPlanPos.x OrElse PrevtHandlePosition.y <> PscPlanPos.y OrElse
                                       PrevtHandlePosition.z <> PscPlanPos.z Then
                                        ProHandleInfo = "Way Point Coordinate: " & vbCrLf & strMD & vbCrLf & strInc & vbCrLf & strAzm & vbCrLf & "EW = " & Format(-PscPlanPos.z, "0.00") & vbCrLf & "NS = " & Format(PscPlanPos.x, "0.00") & vbCrLf & "TVD = " & Format(-PscPlanPos.y, "0.00") & vbCrLf & "X = " & Format(-posProPos.x, "0.00") & vbCrLf & "Y = " & Format(-posProPos.z, "0.00")
                                        APUpDownAtTarg1 = Format(-posProPos.z, "0.00")
                                        APLeftRightAtTarg1 = Format(-posProPos.x, "0.00")
                                        PreMDWhenMouseStopWheeling = -9999.95
                                        PrevtHandlePosition.x = PscPlanPos.x
                                        PrevtHandlePosition.y = PscPlanPos.y
                                        PrevtHandlePosition.z = PscPlanPos.z
                                    End If
                                Catch ex As Exception
                                    LogException(ex, "", "")
                                    If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Get WayPoint Information in RenderTV")
                                End Try
                            Else
                                If curHandle IsNot Nothing Then
                                    Dim posProPos = TV8math.VScale(curHandle.GetPosition(), 1000)
                                    Dim posTPPos = New D3DVECTOR()
                                    ' If the TP handle position is unavailable, the whole frame
                                    ' ends here, before meshes are rendered or anything is
                                    ' presented.
                                    If Not GetTPHandlePosition(posTPPos) Then Exit Sub
                                    Dim posTPPosScaled = TV8math.VScale(posTPPos, 20)
                                    ' In TP-handle mode the readout swaps labels, so Y comes from
                                    ' -x and X from -z. That is the opposite of the Plane(1)
                                    ' branch.
                                    ProHandleInfo = "Way Point Coordinate: " & vbCrLf & "EW = " & Format(-posTPPosScaled.z, "0.00") & vbCrLf & "NS = " & Format(posTPPosScaled.x, "0.00") & vbCrLf & "TVD = " & Format(-posTPPosScaled.y, "0.00") & vbCrLf & "Y = " & Format(-posProPos.x, "0.00") & vbCrLf & "X = " & Format(-posProPos.z, "0.00")
                                End If
                            End If
                        Else
                            ProHandleInfo = ""
                        End If

                        Dim TVD As Double
                        Dim Subsea As Double
                        ' For curve types above 2 the subsea depth depends on the project's TVD
                        ' reference. With RefTVDType 0 and a slot-to-MSL offset of 30, a TVD of
                        ' 1500 shows Subsea 1470. With any other type it shows TVD 1530 and Subsea
                        ' 1500.
                        If curPoint.Surv.IndexCurveType > 2 Then
                            If CurProject.RefTVDType = 0 Then
                                TVD = curPoint.TVD
                                Subsea = curPoint.TVD - StructAndSlotToMSL
                            Else
                                TVD = curPoint.TVD + StructAndSlotToMSL
                                Subsea = curPoint.TVD
                            End If
                        Else
                            ' Curve types up to 2 use the survey's own subsea reference, and the
                            ' TVD is left unchanged.
                            Subsea = curPoint.TVD - curPoint.Surv.RefTVDtosubsea
                            TVD = curPoint.TVD
                        End If
                        Dim strMsgOfPickPoint As String = ""

                        Screenmsg = strSurveyname & vbCrLf & strMsgOfPickPoint _
                                    & strMD & vbCrLf & strInc & vbCrLf & strAzm & vbCrLf & strEW _
                                    & vbCrLf & strNS & vbCrLf & "TVD = " & Format(TVD, "0.00") _
                                    & vbCrLf & strDLS & vbCrLf & strTFO & vbCrLf & "Subsea = " _
                                    & Format(Subsea, "0.00") & vbCrLf
                        If intViewer = TypeUsage.NAV Then
                            If Not indexCurrentCurve = indexProposalCurve Then
                                ' -9999.95 marks "no value". The UD/LR lines are appended only if
                                ' GetProximityForLastSurvey replaced both values.
                                Dim ud As Double = -9999.95
                                Dim lr As Double = -9999.95

                                GetProximityForLastSurvey(ud, lr, True)

                                If ud <> -9999.95 AndAlso lr <> -9999.95 Then
                                    Screenmsg &= "UD / NS = " & Format(ud, "0.00") & vbCrLf
                                    Screenmsg &= "LR / EW = " & Format(lr, "0.00") & vbCrLf
                                End If
                            End If
                        End If
                        'show lithology info
                        If blnShowlithology Then
                            ' The formation is looked up by subsea depth and azimuth. "N/A" and
                            ' empty results add nothing to the board.
                            Dim tmpfmn = Lithology_Data.GetFormation(Subsea, curPoint.Azm, IndexLithologyAtLookatPoint)
                            If tmpfmn <> "N/A" AndAlso tmpfmn <> "" Then FoundFmn = "Formation: " & tmpfmn & vbCrLf
                        End If

                        If blnWarningLeaseLine Then
                            ' A minimum below 1e9 means a lease-line distance was actually found;
                            ' otherwise no line is added.
                            If dblMinInnerLH < 1000000000.0 Then
                                FoundFmn &= "L.L Dist.: " & Format(dblMinInnerLH, "0.00") & " -O / " & Format(dblMinOuterLH, "0.00") & " -B" & vbCrLf
                            End If
                        End If

                    Else
                        Screenmsg = ""
                    End If


                    '********************************************************
                    Room.Enable(True)
                    ' PlaneEnable is the single source for plane visibility. The loop below
                    ' applies it, and TargetMat, to every plane on every frame.
                    PlaneEnable(2) = blnShowlithology AndAlso blnShowEuclidian
                    PlaneEnable(3) = blnShowlithology AndAlso blnShowEuclidian AndAlso blnShowSplitLithology
                    PlaneEnable(4) = blnShowlithology AndAlso blnShowPicLithology

                    ' Plane 5 is kept disabled on every frame regardless of user settings.
                    PlaneEnable(5) = False 'Accidentally unchecking this prevents tubes from being displayed and tools from disabling properly in the middle of proposal wells
                    PlaneEnable(10) = ShowDirectionalCompass
                    For i As Integer = 0 To Plane.GetUpperBound(0)
                        Plane(i).Enable(PlaneEnable(i))
                        Plane(i).SetMaterial(TargetMat, -1)
                    Next

                    'Change Look At to the well's drill bit by default when changing wells, turn off to recenter
                    If (curIndexCurveType = 2) Then 'Rendering a proposal well
                        '=============================================Look at Plan Surveys
                        pos = Plane(1).GetPosition
                        ' The look-at marker sits on plane 1 for a proposal curve and on plane 0
                        ' otherwise. It is shown only while that plane itself is disabled. Its
                        ' pitch follows the inclination only with blnNormalSight.
                        If Not PlaneEnable(1) Then
                            LookAtStation.SetPosition(pos.x, pos.y, pos.z)
                            LookAtStation.SetRotation(0, CurPoint.Azm, IIf(blnNormalSight, CurPoint.Inc, 0))
                            LookAtStation.Enable(True)
                        Else
                            LookAtStation.Enable(False)
                        End If
                    Else 'Rendering the actual well
                        '=============================================Look at surveys
                        If intViewer <> TypeUsage.Field AndAlso IsPlaybackMode AndAlso blnLookAtTheEnd Then
                            ' In playback, plane 0 follows the live hole position at world scale
                            ' 0.05, with NS to x, -(TVD - ref) to y and -EW to z. For example, NS
                            ' 200 gives x = 10. The +180 on inclination flips the plane's
                            ' orientation.
                            Plane(0).SetPosition(CSng(LT_Viewer.HoleInfo.NS * 0.05),
                                                 CSng((-LT_Viewer.HoleInfo.TVD +
                                                        CurXSurveys(indexWorkCurve).RefTVDtosubsea) *
                                                      0.05),
                                                 CSng(-LT_Viewer.HoleInfo.EW * 0.05))
                            Plane(0).SetRotation(0, CSng(LT_Viewer.HoleInfo.Azm), CSng(LT_Viewer.HoleInfo.Inc + 180))
                        End If
                        pos = Plane(0).GetPosition
                        If Not PlaneEnable(0) Then
                            LookAtStation.SetPosition(pos.x, pos.y, pos.z)
                            LookAtStation.SetRotation(0, CurPoint.Azm, IIf(blnNormalSight, CurPoint.Inc, 0))
                            LookAtStation.Enable(True)
                        Else
                            LookAtStation.Enable(False)
                        End If
                    End If
                    If Sight(0) IsNot Nothing Then
                        Sight(0).Enable(True)
                    End If

                Case Else '2 or 3
            End Select

            ' Wall and flag states are stored so the next frame can detect changes.
            blnPreviousNorth = NSWall.IsMeshEnabled()
            blnPreviousEast = EWWall.IsMeshEnabled()
            PreShowNorthWall = ShowNS
            PreShowEastWall = ShowEW

            Select Case indexViewport
                Case 0
                    ' The free camera is used when neither chase nor critical-point mode is on.
                    If Not blnChaseCamera AndAlso Not blnSHOWCRITICALPOINTS Then
                        Viewports(0).GetCamera().SetCamera(sngX, sngY, sngZ, lookAtX, lookAtY, lookAtZ)
                        ' The horizontal angle is shifted by pi/2 and wrapped into [0, 2pi]. For
                        ' example, sngAngle = -2.0 gives -0.429, which wraps to 5.854.
                        Dim AlfaAngle As Double = sngAngle + Math.PI / 2
                        If AlfaAngle < 0 Then AlfaAngle += 2 * Math.PI
                        If AlfaAngle > 2 * Math.PI Then AlfaAngle -= 2 * Math.PI

                        ' A single wrap step keeps the vertical angle within about one turn; it
                        ' assumes the angle never drifts past 4pi.
                        If sngVerAngle > 2 * Math.PI Then sngVerAngle = sngVerAngle - 2 * Math.PI
                        If sngVerAngle < -2 * Math.PI Then sngVerAngle = sngVerAngle + 2 * Math.PI

                        ' At or below the MagnetictoHighSide inclination, the view deltas are
                        ' absolute angles in degrees. Above it, they are measured relative to the
                        ' current azimuth and, with normal sight, the current inclination.
                        If CurPoint.Inc <= MagnetictoHighSide Then
                            sngHSAzmDelta = (sngAngle / DTR) - 0
                            sngHSIncDelta = (-sngVerAngle / DTR) - 0
                        Else
                            sngHSAzmDelta = (sngAngle / DTR) - CurPoint.Azm
                            sngHSIncDelta = (-sngVerAngle / DTR) - IIf(blnNormalSight, CurPoint.Inc, 0)
                        End If
                        ' The vertical angle is made non-negative before its quadrant is found.
                        ' ShouldWeFlip on the previous and current quadrants toggles CAMFLIP, and
                        ' the camera then rolls 180 degrees while the flag is set.
                        Dim AlfaAngleUD As Double = sngVerAngle
                        If AlfaAngleUD < 0 Then AlfaAngleUD += 2 * Math.PI
                        Quad = GetQuadrant(AlfaAngleUD)

                        If ShouldWeFlip(LastQuad, Quad) Then CAMFLIP = Toggle(CAMFLIP)

                        Viewports(0).GetCamera.RotateZ(IIf(CAMFLIP, 180, 0))

                        LastQuad = Quad
                        strStatViewInc = Format(AlfaAngleUD / DTR, "0.00 ")

                        ' When flipped, the horizontal angle is turned by pi and re-wrapped, so
                        ' ShowWalls picks the walls facing the rolled view.
                        If CAMFLIP = True Then
                            AlfaAngle = AlfaAngle + Math.PI
                            If AlfaAngle < 0 Then AlfaAngle = AlfaAngle + 2 * Math.PI
                            If AlfaAngle > 2 * Math.PI Then AlfaAngle = AlfaAngle - 2 * Math.PI
                        End If

                        ShowWalls(AlfaAngle)

                    ElseIf blnChaseCamera Then
                        Dim p As D3DVECTOR = CamChasePosition

                        Dim l As D3DVECTOR = CamChaseLookat

                        ' The chase camera follows TempMesh using the stored chase position and
                        ' look-at vectors.
                        Viewports(0).GetCamera.ChaseCamera(TempMesh, p, l, 60.0F, True, 200.0F, True, 40.0F)
                    ElseIf blnSHOWCRITICALPOINTS Then

                        Viewports(0).GetCamera.SetCamera(sngX, sngY, sngZ, lookAtX, lookAtY, lookAtZ)
                    End If

                Case Else
            End Select
            TotFrames += 1 'increment frames
            DrawFloorGrids(indexViewport) 'Draw the 3D floor grids
            DrawProximityLines(False) 'Draw proximity lines

            ' The forced-update flag is cleared only after lithology and the proximity lines have
            ' used it this frame.
            If blnForceUpdateProximity Then blnForceUpdateProximity = False

            sngPreviousLookAtX = lookAtX
            sngPreviousLookAtY = lookAtY
            sngPreviouslookAtZ = lookAtZ

            ' Draw the centerline for wells
            DrawCenLineForWells(ShowCurves3DLines)
            Show3DForCheckPoint()

            If ShowSpecialPlane Then
                ' The special plane line uses the same 0.05 world scale as the hole positions and
                ' is drawn in red.
                Scr.DRAW_Line3D(modSPE84246.StartVt.x * 0.05, modSPE84246.StartVt.y * 0.05, modSPE84246.StartVt.z * 0.05, modSPE84246.EndVt.x * 0.05, modSPE84246.EndVt.y * 0.05, modSPE84246.EndVt.z * 0.05, TVGlobalsForForm3D.RGBA(1, 0, 0, 1), -2)
            End If

            If XTARGETS IsNot Nothing Then
                ' XTARGETS is walked from 1 to Count. Targets without a mesh or marked deleted get
                ' no hard lines.
                For indexJ As Integer = 1 To XTARGETS.Count
                    With XTARGETS(indexJ).TargetMesh
                        If XTARGETS(indexJ).TargetMesh IsNot Nothing _
                            AndAlso Not XTARGETS(indexJ).IsDeleted Then
                            Draw3DLinesForHardLine(indexViewport, indexJ)
                        End If
                    End With
                Next indexJ
            End If


            ' Meshes are rendered before the text pass so the text overlays the scene.
            Scene.RenderAllMeshes(True)

            With Text_Renamed
                .ACTION_BeginText()

                DrawTextForAnnotations()

                ' These values are used as screen x/y positions, not glyph sizes. The board sits
                ' at (16,16). With sngInfoFontSize above 14, shadow copies go at 14 and 18 on each
                ' axis; otherwise at 15 and 17.
                Dim intInfoFontSize As Integer = 16 'default font size
                Dim intInfoFontSize2 As Integer = intInfoFontSize - 2
                Dim intInfoFontSize3 As Integer = intInfoFontSize + 2
                SizeOfFontSmallInfo = 2

                If sngInfoFontSize > 14 Then
                    intInfoFontSize2 = intInfoFontSize - 2
                    intInfoFontSize3 = intInfoFontSize + 2
                    SizeOfFontSmallInfo = 2
                Else
                    intInfoFontSize2 = intInfoFontSize - 1
                    intInfoFontSize3 = intInfoFontSize + 1
                    SizeOfFontSmallInfo = 1
                End If

                ' The toggle hint and formation lines are appended only when the board has
                ' content, so an empty board stays empty.
                If Screenmsg <> "" Then
                    Screenmsg = Screenmsg & FoundFmn & "(Press 'I' to toggle)" & vbCrLf
                End If
                If blnShowShadow Then
                    'Draw outside
                    .TextureFont_DrawTextFontID(Screenmsg, intInfoFontSize2, intInfoFontSize2, TextColor3D, TextFontInfoBoard)
                    .TextureFont_DrawTextFontID(Screenmsg, intInfoFontSize3, intInfoFontSize2, TextColor3D, TextFontInfoBoard)
                    .TextureFont_DrawTextFontID(Screenmsg, intInfoFontSize2, intInfoFontSize3, TextColor3D, TextFontInfoBoard)
                    .TextureFont_DrawTextFontID(Screenmsg, intInfoFontSize3, intInfoFontSize3, TextColor3D, TextFontInfoBoard)
                End If
                .TextureFont_DrawTextFontID(Screenmsg, intInfoFontSize, intInfoFontSize, intInfoFontColor, TextFontInfoBoard)

                ' The handle readout is placed 200 pixels left of Picture0's right edge in red.
                ' Its shadow offsets come from SizeOfFontSmallInfo.
                If (blnProHandle) Then
                    If blnShowShadow Then
                        'Draw outside
                        .TextureFont_DrawTextFontID(ProHandleInfo, Picture0.Width - 200 - SizeOfFontSmallInfo, intInfoFontSize2, TextColor3D, TextFontInfoBoard)
                        .TextureFont_DrawTextFontID(ProHandleInfo, Picture0.Width - 200 + SizeOfFontSmallInfo, intInfoFontSize2, TextColor3D, TextFontInfoBoard)
                        .TextureFont_DrawTextFontID(ProHandleInfo, Picture0.Width - 200 - SizeOfFontSmallInfo, intInfoFontSize3, TextColor3D, TextFontInfoBoard)
                        .TextureFont_DrawTextFontID(ProHandleInfo, Picture0.Width - 200 + SizeOfFontSmallInfo, intInfoFontSize3, TextColor3D, TextFontInfoBoard)
                    End If
                    .TextureFont_DrawTextFontID(ProHandleInfo, Picture0.Width - 200, intInfoFontSize, Color.Red.ToArgb(), TextFontInfoBoard)
                End If
                .ACTION_EndText()
            End With

            ' The cursor reflects which curve is active and whether mode 3 or a right-drag is in
            ' progress. It reverts to the default when another form has focus.
            If indexCurrentCurve = indexWorkCurve Then
                If Form.ActiveForm Is Me Then
                    Picture0.Cursor = IIf(indexMode = 3 Or RightMouseClicking, QP_QuickPlotComponents.CustomCursors(2), QP_QuickPlotComponents.CustomCursors(0))
                Else
                    Picture0.Cursor = System.Windows.Forms.Cursors.Default
                End If
            ElseIf indexCurrentCurve = indexProposalCurve Then
                If Form.ActiveForm Is Me Then
                    Picture0.Cursor = IIf(indexMode = 3 Or RightMouseClicking, QP_QuickPlotComponents.CustomCursors(3), QP_QuickPlotComponents.CustomCursors(1))
                Else
                    Picture0.Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
            ' Presenting is the last drawing step; nothing drawn after this appears until the next
            ' frame.
            TrueVision3D_Stuffs.TV8.RenderToScreen()
            ' Memory is released on every 20th frame. The counter is reset once it exceeds 10000
            ' so it stays small.
            FreememoryEvery += 1
            If FreememoryEvery Mod 20 = 0 Then
                ReleaseMemory()
            End If
            If FreememoryEvery > 10000 Then FreememoryEvery = 0

        Catch ex As Exception
            ' Any failure abandons the rest of the frame. The error is logged, and shown in a
            ' message box only in DebugMode.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Source & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error in RenderTV")
        Finally
        End Try
    End Sub 'Render



#End Region 'Form3D
End Class
