' Updates the 3D view on each call: it picks the point the camera looks at, places and turns the
' sight planes, compass, gauge, lithology pictures, hard-line targets and ellipsoid around that
' point, and then puts the camera on a sphere around it. The look-at point starts from the
' selected target. Unless blnNoPreviousRecord is set, it is then replaced by the interpolated
' point at currentMD on the curve chosen by curIndexCurveType, whose stations are copied into a
' working collection first. Mouse state decides whether the orbit angles come from mouse movement,
' from the well azimuth and inclination in high-side mode, or stay unchanged, and whether a moved
' handle redefines a waypoint target. Form fields such as sngRadius, sngAngle, blnLessThanMagnetic
' and blnViewTarget carry state from one call to the next. Scene positions are real values times
' 0.05: NS becomes X, TVD is negated for Y and EW is negated for Z.
Imports System.Math
Imports TrueVision3D
Imports DxVBLibA

Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Every Exit Sub in the body comes before the final camera placement, so on those paths sngX,
    ''' sngY and sngZ keep their values from the previous call.
    ''' </summary>
    Private Sub Check_Movement_2018_05_09(ByVal indexmode As Short)

        Dim Surface_Pos As D3DVECTOR, VirtualCPos As D3DVECTOR
        ' SearchRank receives the saved handle position after it is mapped into the proposal
        ' plane's local space, and VirtualCPos holds that world position until then.
        Dim SearchRank As D3DVECTOR
        Dim blnSuccess As Boolean = True
        ' Both MD holders start at 0 and are passed to ProcessLookAtPoint or its side-track
        ' variant.
        Dim curViewModeMD As Long = 0
        Dim ThisCurPointMD1 As Long = 0
        Dim TmpSurvType As String = ""

        Try

            Dim fps As Integer = TV8.GetFPS

            ' A frame rate of 0 is replaced by 100 so that fctr, which scales the drag rotation
            ' speed later, does not become 0. Example: 60 fps with Latency 30 gives fctr 2.
            If fps = 0 Then fps = 100
            Dim fctr As Single = CSng(fps) / Latency

            ' With a selected target, CRPT looks at the target coordinates and leaves the zoom
            ' alone. Tar jumps into the other branch, so it also gets scroll zoom. Any other
            ' collision value leaves the look-at point unchanged.
            If blnViewTarget Then
                If Collision3CharMN = "CRPT" Then
                    lookAtX = CSng((CurTarCoor.x) * 0.05)
                    lookAtY = CSng((CurTarCoor.y) * 0.05)
                    lookAtZ = CSng((CurTarCoor.Z) * 0.05)
                ElseIf Collision3CharMN = "Tar" Then
                    GoTo 1
                End If
            Else

1:              lookAtX = CSng((CurTarCoor.x) * 0.05)
                lookAtY = CSng((CurTarCoor.y) * 0.05)
                lookAtZ = CSng((CurTarCoor.Z) * 0.05)
                ' Each scroll step changes the orbit radius by sqrt(radius * TimeElapsed / 50), so
                ' steps grow with distance and with frame time. Example: radius 100 with
                ' TimeElapsed 20 adds sqrt(40), about 6.3. Zooming in stops at 1. Zooming out from
                ' a radius that is not positive restarts at 1.
                If tmpMouseScrollNew > tmpMouseScrollOld Then
                    If sngRadius > 0 Then
                        sngRadius += Sqrt(sngRadius * TV8.TimeElapsed / 50)
                    Else
                        sngRadius = 1
                    End If
                ElseIf tmpMouseScrollNew < tmpMouseScrollOld Then
                    If sngRadius > 1 Then
                        sngRadius -= Sqrt(sngRadius * TV8.TimeElapsed / 50)
                    Else
                        sngRadius = 1
                    End If
                End If
                ' Because the flag is set here, the next call takes the selected-target branch
                ' above.
                blnViewTarget = True
            End If

            ' Hover highlighting runs only while no mouse button is held and the pointer hits a
            ' curve cylinder. CollisionCurve(9) holds the index of the hit curve.
            If Not MouseDownFlag Then
                If Collision3CharMN = "Cyl" Then

                    If CurXSurveys.IsContain(CollisionCurve(9)) Then
                        If CurXSurveys(CollisionCurve(9)).CheckBoxCurve IsNot Nothing Then
                            Dim chkExistingCurveOnSight = CurXSurveys(CollisionCurve(9)).CheckBoxCurve
                            Dim TmpFont As Font
                            ' The working and proposal curves get a bold check-box label, and any
                            ' other hovered curve gets a regular one. A new Font is built only
                            ' when the style differs, so an unchanged label keeps its Font object.
                            If CollisionCurve(9) = indexWorkCurve Or CollisionCurve(9) = indexProposalCurve Then
                                TmpFont = If(chkExistingCurveOnSight.Font.Style = FontStyle.Bold, chkExistingCurveOnSight.Font, New Font(chkExistingCurveOnSight.Font, FontStyle.Bold))
                            Else
                                TmpFont = If(chkExistingCurveOnSight.Font.Style = FontStyle.Regular, chkExistingCurveOnSight.Font, New Font(chkExistingCurveOnSight.Font, FontStyle.Regular))
                            End If
                            chkExistingCurveOnSight.Font = TmpFont
                            If grpProjectCurves.Visible Then
                                'Here is the CALL that needs to be done if Layers is open
                                Dim ThisBtn As Button = Nothing
                                Dim _str As String

                                ' Each layer button other than the two paging buttons maps to an
                                ' arrCurve slot. The characters after the first eight of its name
                                ' are read as a number, and 40 is added when btnPrevious.Tag is
                                ' nonzero. Example: a ten-character name ending in 07 on the
                                ' second page reads slot 47. The first button whose slot holds the
                                ' hovered curve takes that curve's line color and white text, and
                                ' the loop stops there.
                                For i As Integer = 0 To grpProjectCurves.Controls.Count - 1

                                    ThisBtn = grpProjectCurves.Controls(i)
                                    _str = ThisBtn.Name.ToString

                                    If _str <> "btnNext" AndAlso _str <> "btnPrevious" Then
                                        Dim intNumberOfTargets As Integer =
                                            Strings.Right(ThisBtn.Name.ToString, ThisBtn.Name.ToString.Length - 8) +
                                            IIf(btnPrevious.Tag = 0, 0, 40)

                                        If arrCurve(intNumberOfTargets) <> Nothing Then
                                            If arrCurve(intNumberOfTargets) = CollisionCurve(9) Then
                                                ThisBtn.BackColor = Color.FromArgb(-CurXSurveys(CStr(arrCurve(intNumberOfTargets))).LineColor)
                                                ThisBtn.ForeColor = Color.White
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        End If
                    End If
                End If
            End If

302:        If blnNoPreviousRecord = False Then

                ' Each branch below fills this collection with the stations of the curve being
                ' viewed. Interpolation and the scrollbar limits read only from this collection.
                Dim survtoCopy As Surveys.SurveyCollection
                survtoCopy = New Surveys.SurveyCollection
                ' The look-at MD processing runs before the source curve is chosen and receives
                ' the two holders that start at 0.
                If Not blnAddSideTrackActive Then
                    ProcessLookAtPoint(curViewModeMD, ThisCurPointMD1)
                Else
                    ProcessLookAtPointWithAddSideTrack(curViewModeMD, ThisCurPointMD1)
                End If

                ' curIndexCurveType picks the source curve. The values are 0 for none, 1 for the
                ' working survey, 2 for the proposal, 11 for the first projection, 33 for the
                ' virtual curve and 30 for the target curve. Any other value tries a look-at
                ' projection first and then the working or proposal curve that indexCurrentCurve
                ' points to.
                Select Case curIndexCurveType
                    Case 0

                        TmpSurvType = "" ' No Curve

                    Case 1

                        ' If the working survey is missing, the view switches to the proposal when
                        ' one exists and then returns, so the next call runs case 2. Case 2 does
                        ' the same in the other direction.
                        If Not CurXSurveys.IsContain(indexWorkCurve) Then
                            If indexProposalCurve > 0 Then
                                curIndexCurveType = 2
                                indexCurrentCurve = indexProposalCurve
                            End If
                            Exit Sub
                        Else
                            ' curPoint.Surv is assigned before the null test, so an early exit
                            ' here leaves it holding Nothing.
                            curPoint.Surv = CurXSurveys(indexCurrentCurve)
                            If CurXSurveys(indexCurrentCurve) Is Nothing Then
                                Exit Sub
                            End If
                        End If

                        CurXSurveys(indexCurrentCurve).XSurvey.Copy(survtoCopy)
                        TmpSurvType = "SURVEY"

                    Case 2
                        If Not CurXSurveys.IsContain(indexProposalCurve) Then
                            If indexWorkCurve > 0 Then
                                curIndexCurveType = 1
                                indexCurrentCurve = indexWorkCurve
                            End If
                            Exit Sub
                        Else
                            curPoint.Surv = CurXSurveys(indexCurrentCurve)
                            If CurXSurveys(indexCurrentCurve) Is Nothing Then
                                Exit Sub
                            End If
                        End If

                        ' Field mode uses the proposal curve itself. Otherwise a non-empty
                        ' PlansCurve takes its place, and a missing or empty PlansCurve falls back
                        ' to the proposal curve.
                        If blnFieldMode = True Then
                            CurXSurveys(indexProposalCurve).XSurvey.Copy(survtoCopy)
                        Else
                            If PlansCurve Is Nothing OrElse PlansCurve.Count = 0 Then
                                CurXSurveys(indexProposalCurve).XSurvey.Copy(survtoCopy)
                            Else
                                PlansCurve.Copy(survtoCopy)
                            End If
                        End If

                        TmpSurvType = "PROPOSAL"
                    Case 11
                        ' The projection, virtual and target cases assign curPoint.Surv first and
                        ' return without moving the camera when that curve is Nothing.
                        curPoint.Surv = curXProjections(1)
                        If curXProjections(1) Is Nothing Then
                            Exit Sub
                        Else
                            curXProjections(1).XSurvey.Copy(survtoCopy)
                            TmpSurvType = "PROJECTION"
                        End If
                    Case 33
                        curPoint.Surv = VirtualCurve
                        If VirtualCurve Is Nothing Then
                            Exit Sub
                        Else
                            VirtualCurve.XSurvey.Copy(survtoCopy)
                            TmpSurvType = "VIRTUALCURVE"
                        End If

                    Case 30
                        curPoint.Surv = TargetCurve

                        If TargetCurve Is Nothing Then
                            Exit Sub
                        Else
                            TargetCurve.XSurvey.Copy(survtoCopy)
                            TmpSurvType = "TARGETCURVE"
                        End If
                    ' The projection at IndexOfLookAtProjection is tried first. After that
                    ' indexCurrentCurve is matched against the working and proposal indexes, and
                    ' any other index returns without moving the camera.
                    Case Else
                        'check if it's in projection

                        If curXProjections.IsContain(IndexOfLookAtProjection) AndAlso curXProjections(IndexOfLookAtProjection) IsNot Nothing Then
                            curPoint.Surv = curXProjections(IndexOfLookAtProjection)
                            curXProjections(IndexOfLookAtProjection).XSurvey.Copy(survtoCopy)
                            TmpSurvType = "PROJECTION"

                        Else

                            Select Case indexCurrentCurve
                                Case indexWorkCurve
                                    curPoint.Surv = CurXSurveys(indexCurrentCurve)
                                    CurXSurveys(indexWorkCurve).XSurvey.Copy(survtoCopy)
                                    TmpSurvType = "SURVEY"
                                Case indexProposalCurve
                                    curPoint.Surv = CurXSurveys(indexCurrentCurve)
                                    If blnFieldMode = True Then
                                        CurXSurveys(indexProposalCurve).XSurvey.Copy(survtoCopy)
                                    Else
                                        'only Plans Proposal
                                        If PlansCurve Is Nothing OrElse PlansCurve.Count = 0 Then
                                            CurXSurveys(indexProposalCurve).XSurvey.Copy(survtoCopy)
                                        Else
                                            PlansCurve.Copy(survtoCopy)
                                        End If

                                    End If
                                    TmpSurvType = "PROPOSAL"
                                Case Else
                                    Exit Sub
                            End Select
                        End If
                End Select
                ' For a numeric field, comparing with Nothing means comparing with 0, so this test
                ' is true for every curve type except "none".
                If curIndexCurveType <> Nothing Then

                    ' Interpolating at currentMD needs at least two stations. With one station or
                    ' none, only the working and proposal cases reset the point.
                    ' GetInterpolatedSSES adds a second pass only when the curve's RootPlanID is
                    ' negative.
                    If survtoCopy IsNot Nothing AndAlso survtoCopy.Count > 1 Then
                        CalculateCurrentNED(True, currentMD, indexCurrentStation, curPoint, survtoCopy, curPoint.Surv, True)
                        If curPoint.Surv.RootPlanID < 0 Then
                            GetInterpolatedSSES(currentMD, indexCurrentStation, curPoint, survtoCopy, curPoint.Surv, True)
                        End If

                    Else
                        Select Case curIndexCurveType
                            Case 1, 2
                                ResetCurPoint()
                        End Select
                    End If

                    ' The MD scrollbar reaches one unit past each end of the copied stations, and
                    ' two units past the far end for the virtual curve. Example: stations from MD
                    ' 1000 to 5000 give a range of 999 to 5001. CInt rounds, so fractional MDs
                    ' shift the limits by up to half a unit.
                    If survtoCopy IsNot Nothing AndAlso survtoCopy.Count > 0 Then
                        If curIndexCurveType = 33 Then
                            scrMD.Minimum = CInt(survtoCopy(0).MD - 1)
                            scrMD.Maximum = CInt(survtoCopy(survtoCopy.Count - 1).MD + 2)
                        Else
                            scrMD.Minimum = CInt(survtoCopy(0).MD - 1)
                            scrMD.Maximum = CInt(survtoCopy(survtoCopy.Count - 1).MD + 1)
                        End If
                        ' blnUpdatingscrSroll is True only while Value is set here, so any handler
                        ' that checks it can tell this change apart from user scrolling.
                        blnUpdatingscrSroll = True
                        ' If currentMD falls outside the copied MD range, the thumb goes to the
                        ' minimum, and curSrollMD follows the thumb rather than currentMD.
                        If currentMD >= survtoCopy(0).MD AndAlso currentMD <= survtoCopy(survtoCopy.Count - 1).MD Then
                            scrMD.Value = CInt(currentMD)
                            curSrollMD = currentMD
                        Else

                            scrMD.Value = scrMD.Minimum
                            curSrollMD = scrMD.Value
                        End If
                        blnUpdatingscrSroll = False
                    End If

                Else
                    ResetCurPoint()
                End If

                ' The look-at point moves to the interpolated curve point. TVD is first made
                ' relative to a reference depth: the project's RefTVDToMSL for projections, and
                ' the curve's own RefTVDtosubsea otherwise. Example: TVD 1200 with a reference of
                ' 200 gives Y = -(1000) * 0.05 = -50.
                lookAtX = CSng((curPoint.NS) * 0.05)

                If TmpSurvType = "PROJECTION" Then
                    lookAtY = CSng(-(curPoint.TVD - CurProject.RefTVDToMSL) * 0.05)
                Else
                    If curPoint.Surv IsNot Nothing Then
                        lookAtY = CSng(-(curPoint.TVD - curPoint.Surv.RefTVDtosubsea) * 0.05)
                    End If
                End If
                lookAtZ = CSng((-curPoint.EW) * 0.05)

                ' During playback of the working survey outside field use, blnLookAtTheEnd
                ' overrides the curve point with the live hole end and sets currentMD to it,
                ' rounded by CInt.
                If intViewer <> TypeUsage.Field AndAlso indexCurrentCurve = indexWorkCurve AndAlso
                    IsPlaybackMode Then
                    If blnLookAtTheEnd Then
                        currentMD = CInt(LT_Viewer.HoleInfo.MD)
                        lookAtX = CSng((LT_Viewer.HoleInfo.NS) * 0.05)
                        lookAtY = CSng((-LT_Viewer.HoleInfo.TVD + CurXSurveys(indexWorkCurve).RefTVDtoSubSea) * 0.05)
                        lookAtZ = CSng((-LT_Viewer.HoleInfo.EW) * 0.05)
                    End If

                End If

                If curIndexCurveType <> Nothing Then
                    Dim curPlaneIndex As Int16 = 0

                    ' curPlaneIndex picks the sight plane: 1 for a proposal, and 0 for a survey or
                    ' any other survey type.
                    If CurXSurveys(indexCurrentCurve).SurveyType.ToLower = "survey" Then
                        curPlaneIndex = 0
                    ElseIf CurXSurveys(indexCurrentCurve).SurveyType.ToLower = "proposal" Then
                        curPlaneIndex = 1
                    End If
                    ' The active sight plane and planes 8, 9 and 10 share the look-at point. Only
                    ' their rotation and scale differ below.
                    Plane(curPlaneIndex).SetPosition(lookAtX, lookAtY, lookAtZ)
                    Plane(8).SetPosition(lookAtX, lookAtY, lookAtZ)
                    Plane(9).SetPosition(lookAtX, lookAtY, lookAtZ)
                    Plane(10).SetPosition(lookAtX, lookAtY, lookAtZ) 'Need a semi-hard code approach since we change the actual radius of the sphere w/ ScaleMesh below
                    If ShowDirectionalCompass Then
                        ' The compass scale follows the current sight radius. Example: RadiusSight
                        ' 100 gives 100 * 0.05 * 1.3 = 6.5.
                        Dim tmpScaleFactor = (RadiusSight(curPlaneIndex) * 0.05) * 1.3
                        Plane(10).ScaleMesh(tmpScaleFactor, tmpScaleFactor, tmpScaleFactor) 'Resize the compass so that it's always watchable
                    End If

                    Dim setTextFlag As Boolean = False
                    Dim viewMD As Boolean = False
                    Dim SurfaceSigntPos As D3DVECTOR
                    ' For the proposal plane, setTextFlag records which side of MagnetictoHighSide
                    ' the inclination is on now, and blnLessThanMagnetic records the side from the
                    ' previous call. When they differ, the plane is about to switch orientation,
                    ' so the handle's world position is saved and viewMD marks that it must be
                    ' restored after the new rotation.
                    If curPlaneIndex = 1 Then
                        If curPoint.Inc <= MagnetictoHighSide Then
                            setTextFlag = True
                        Else
                            setTextFlag = False
                        End If
                        If setTextFlag <> blnLessThanMagnetic Then
                            SurfaceSigntPos = TV8math.VScale(ProHandle.GetPosition, RadiusSight(1))
                            VirtualCPos = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                            viewMD = True
                        End If
                    End If

                    ' At or below MagnetictoHighSide, the sight plane is left unrotated, plane 9
                    ' may show, and plane 8 with TextSight8 is hidden. Above it, the plane follows
                    ' the azimuth, and also the inclination when blnNormalSight is set; plane 8
                    ' may show and plane 9 with TextSight9 is hidden. blnLessThanMagnetic is
                    ' updated only after the comparison above and only for the proposal plane.
                    If curPoint.Inc <= MagnetictoHighSide Then
                        'setting the plane and writing the MD to high side
                        Plane(curPlaneIndex).SetRotation(0, 0, 0)
                        Plane(9).SetRotation(0, 0, 0)
                        Plane(9).RotateY(270, True)
                        Dim sightFont As TrueVision3D.TVMesh = TVGlobalsForForm3D.GetMesh("TextSight9")
                        Dim sightScaleFactor = RadiusSight(curPlaneIndex) * 0.05
                        sightFont.ScaleMesh(0.1, 0.1, 0.1)
                        Plane(9).ScaleMesh(sightScaleFactor, sightScaleFactor, sightScaleFactor)

                        ' Plane 9 is shown only when normal sight is on and the active sight plane
                        ' is itself enabled.
                        PlaneEnable(9) = blnNormalSight And PlaneEnable(curPlaneIndex)
                        Dim sightmagnetic As TrueVision3D.TVMesh = TVGlobalsForForm3D.GetMesh("TextSight8")
                        sightmagnetic.Enable(False)
                        PlaneEnable(8) = False
                        If curPlaneIndex = 1 Then
                            blnLessThanMagnetic = True
                        End If
                    Else
                        Plane(curPlaneIndex).SetRotation(0, curPoint.Azm, IIf(blnNormalSight, curPoint.Inc, 0))
                        Plane(8).SetRotation(0, curPoint.Azm, IIf(blnNormalSight, curPoint.Inc, 0))
                        Plane(8).RotateY(270, True)
                        Dim sightFont As TrueVision3D.TVMesh = TVGlobalsForForm3D.GetMesh("TextSight8")
                        Dim sightScaleFactor = RadiusSight(curPlaneIndex) * 0.05
                        sightFont.ScaleMesh(0.1, 0.1, 0.1)
                        Plane(8).ScaleMesh(sightScaleFactor, sightScaleFactor, sightScaleFactor)
                        PlaneEnable(8) = blnNormalSight And PlaneEnable(curPlaneIndex)
                        Dim sightmagnetic As TrueVision3D.TVMesh = TVGlobalsForForm3D.GetMesh("TextSight9")
                        sightmagnetic.Enable(False) 'hide magnetic plane
                        PlaneEnable(9) = False
                        If curPlaneIndex = 1 Then
                            blnLessThanMagnetic = False
                        End If
                    End If
                    ' In end-of-hole playback, planes 8 and 9 are turned again from the live hole
                    ' inclination and azimuth, replacing the curve-point rotation set just above.
                    If intViewer <> TypeUsage.Field AndAlso indexCurrentCurve = indexWorkCurve AndAlso
                        IsPlaybackMode AndAlso blnLookAtTheEnd Then
                        If LT_Viewer.HoleInfo.Inc <= MagnetictoHighSide Then
                            Plane(9).SetRotation(0, 0, 0)
                            Plane(9).RotateY(270, True)
                        Else
                            Plane(8).SetRotation(0, LT_Viewer.HoleInfo.Azm, IIf(blnNormalSight, LT_Viewer.HoleInfo.Inc, 0))
                            Plane(8).RotateY(270, True)
                        End If

                    End If

                    ' The sight plane gets its 270 degree Y turn here, after planes 8 and 9 have
                    ' each received theirs.
                    Plane(curPlaneIndex).RotateY(270, True)

                    If RunShineItDll AndAlso newCls IsNot Nothing AndAlso GaugeMesh IsNot Nothing Then
                        If Show3DGauges Then
                            ' Gauge width and depth scale with AtWorkProgSF * GaugeSize divided by
                            ' the gauge radius, then halved, while height stays fixed at 0.05.
                            ' Example: SF 1, size 100 and radius 50 give 1, so X and Z scale by
                            ' 0.05. Enable runs even when gauges are off, which hides the mesh.
                            Dim scaleFactor = ((AtWorkProgSF * GaugeSize) / (newCls.GaugeRadius)) / 2
                            GaugeMesh.ScaleMesh(scaleFactor * 0.05, 0.05, scaleFactor * 0.05)
                            GaugeMesh.SetPosition(lookAtX, lookAtY, lookAtZ)
                            If curPoint.Inc <= MagnetictoHighSide Then
                                GaugeMesh.SetRotation(0, 0, 0)
                            Else
                                GaugeMesh.SetRotation(0, curPoint.Azm, IIf(blnNormalSight, curPoint.Inc, 0))
                            End If
                            GaugeMesh.RotateY(270, True)
                        End If
                        GaugeMesh.Enable(Show3DGauges)
                    End If

                    If ShowTCOn3D AndAlso TCMesh IsNot Nothing Then
                        ' The TC mesh has a fixed scale of 2 * 512 * 0.05 = 51.2 on X and Z and
                        ' uses the same orientation rule as the sight planes. When it is switched
                        ' off, the mesh is disabled.
                        Dim scaleFactor = (2 * (512))
                        TCMesh.ScaleMesh(scaleFactor * 0.05, 0.05, scaleFactor * 0.05)
                        TCMesh.SetPosition(lookAtX, lookAtY, lookAtZ)
                        If curPoint.Inc <= MagnetictoHighSide Then
                            TCMesh.SetRotation(0, 0, 0)
                        Else
                            TCMesh.SetRotation(0, curPoint.Azm, IIf(blnNormalSight, curPoint.Inc, 0))
                        End If
                        TCMesh.RotateY(270, True)

                    Else
                        If TCMesh IsNot Nothing Then TCMesh.Enable(False)
                    End If

                    'Used by InitTarget3D() as well… Preps all Virtual Targets and LookAts for proper positioning.
                    If curPlaneIndex = 1 AndAlso viewMD Then

                        ' The saved world position is mapped into the proposal plane's new local
                        ' space through the inverse of its matrix. The handle moves there, with Y
                        ' set to 0, only if that point lies within distance 1 of the plane origin.
                        VS_ViewModeMD = True

                        MatPlane1 = Plane(1).GetMatrix
                        TV8math.TVMatrixInverse(RevMatPlane1, 1, MatPlane1)
                        TV8math.TVVec3TransformCoord(SearchRank, VirtualCPos, RevMatPlane1)
                        If TV8math.VModulus(SearchRank) <= 1 Then
                            ProHandle.SetPosition(SearchRank.x, 0, SearchRank.Z)
                        End If

                    End If

                    ' OnOffLithologies runs before the lithology planes are positioned below.
                    OnOffLithologies()

                    With curPoint
                        ' These are the closure direction and distance of the current point,
                        ' computed from EW and NS. Example: EW 30 and NS 40 give a distance of 50,
                        ' and the direction is Atan2(30, 40) divided by DTR.
                        .CLDir = Atan2(.EW, .NS) / DTR
                        .CLDist = Sqrt((.EW * .EW) + (.NS * .NS))

                        'The intent of code after Applying, is to lay the projected lithology over the Well Path Direction without
                        'rotating about the anchor point
                        Dim TmpTVDDelta As Single
                        Dim SplitSectionDip As Double
                        Dim vTopNS As Double
                        Dim vTopEW As Double

                        Dim boreholeDirection = .CLDir
                        Dim splitSectionVS = .CLDist

                        'This is for the actual wellbore Lithology
                        If (blnShowlithology) Then
                            TmpTVDDelta = (Lithology_Data.MaxD - Lithology_Data.MinD)
                            ' A zero lithology depth span ends the whole call here, before the
                            ' hard-line targets, the ellipsoid and the camera are updated.
                            If TmpTVDDelta = 0 Then Exit Sub

                            Dim currentLithDirection As Double
                            ' The lithology direction is LithologyDirection when the lithology is
                            ' static and the well azimuth when it is dynamic. In both cases it
                            ' becomes dblPicDirection when a picture lithology is shown.
                            If (Not blnDynamicLithology) Then
                                'Explanation - The rotationx and y are being offset relative to current MD on participating surveys.
                                'Whereas the picture's left edge becomes an anchor point for rotation rather than the center of the
                                'picture.
                                currentLithDirection = LithologyDirection    ' Use the Direction when lithology is static
                            Else
                                currentLithDirection = curPoint.Azm  ' if the lithography is dynamic use the borehole direction.
                            End If

                            blnAnchorSplitatPt = True

                            If blnShowPicLithology Then currentLithDirection = dblPicDirection

                            Plane(2).SetRotation(0, currentLithDirection, IIf(blnNormalSight, 0, 0)) 'Rotate the lithology
                            Plane(3).SetRotation(0, currentLithDirection, IIf(blnNormalSight, 0, 0)) 'Rotate Split Lithology
                            Plane(4).SetRotation(0, dblPicDirection, 0) 'Rotate the NCA Pic
                            Plane(5).SetRotation(0, dblPicDirection, 0) 'Rotate the Proposal NCA Pic

                            ' CX and CY hold the sideways offset sngDynaOffset, rotated to 90
                            ' degrees from the lithology direction.
                            Dim CX As Double = RotateX(sngDynaOffset, 0, currentLithDirection + 90, 0)
                            Dim CY As Double = RotateY(sngDynaOffset, 0, currentLithDirection + 90, 0)
                            Dim XWrapPt As Double
                            Dim yWrapPt As Double


                            'For the sake of ease we will be considering the lithology split point as the anchor point

                            Dim vTVDDelta As Double
                            If Not blnDynamicLithology Then ' If the lithography is Static rotate the split point about the projection anchor
                                ' For static lithology, vTVDDelta is the closure distance
                                ' projected onto the lithology direction. Example: a closure of 50
                                ' lying 30 degrees off that direction gives about 43.3. For
                                ' dynamic lithology, vTVDDelta keeps its default of 0.
                                vTVDDelta = Cos((.CLDir - LithologyDirection) * DTR) * .CLDist
                                vTopNS = RotateX(vTVDDelta, 0, currentLithDirection, 0)
                                vTopEW = RotateY(vTVDDelta, 0, currentLithDirection, 0)
                            Else
                                vTopNS = RotateX(.CLDist, 0, currentLithDirection, 0)
                                vTopEW = RotateY(.CLDist, 0, currentLithDirection, 0)
                            End If
                            'If DRAG is Off,or static lithography then move Lithography to the surface of the plan.

                            Dim vLithStretch As Single = TmpTVDDelta * sngLithStretch / 50
                            If blnAnchorSplitatPt Then
                                XWrapPt = .NS + RotateX(vLithStretch / 2, 0, currentLithDirection, 0) + CX - vTopNS
                                yWrapPt = -.EW + RotateY(vLithStretch / 2, 0, currentLithDirection, 0) + CY - vTopEW
                            Else
                                XWrapPt = RotateX(vLithStretch / 2, 0, currentLithDirection, 0) + CurXSurveys(indexCurrentCurve).TieNS + CX
                                yWrapPt = RotateY(vLithStretch / 2, 0, currentLithDirection, 0) - CurXSurveys(indexCurrentCurve).TieEW + CY
                            End If


                            'This is for the Direction Corresponding to the picture
                            Dim vTopMD As Double
                            Dim vTopTVD As Double = 0
                            Dim vTopVS As Double
                            Dim vTopDir As Double
                            Dim vLeftNS As Double
                            Dim vLeftEW As Double
                            Dim vRightNS As Double
                            Dim vRightEW As Double
                            Dim vLeftSplitNS As Double
                            Dim vLeftSplitEW As Double
                            Dim vRightSplitNS As Double
                            Dim vRightSplitEW As Double
                            Dim lPicHeight As Single = dblPicHeight
                            Dim lPicWidth As Single = dblPicWidth

                            ' The picture anchor dblPicNS and dblPicEW is turned into a distance.
                            ' That distance is then laid along dblPicDirection to give the
                            ' left-edge point used by planes 4 and 5.
                            vTopDir = Atan2(dblPicEW, dblPicNS) / DTR
                            vTopVS = Sqrt((dblPicEW * dblPicEW) + (dblPicNS * dblPicNS))
                            vTopMD = dblPicDirection

                            vLeftNS = RotateX(vTopVS, 0, vTopMD, 0)
                            vLeftEW = RotateY(vTopVS, 0, vTopMD, 0)
                            vLeftSplitNS = RotateX(vTVDDelta, 0, currentLithDirection + 90, 0)
                            vLeftSplitEW = RotateY(vTVDDelta, 0, currentLithDirection + 90, 0)

                            SplitSectionDip = curPoint.Inc

                            ' Plane 2 is placed at this wrap point. It combines the picture
                            ' anchor, half the picture width along the picture direction, and the
                            ' sideways split offset.
                            XWrapPt = dblPicNS + RotateX(lPicWidth / 2, 0, vTopMD, 0) + vLeftSplitNS
                            yWrapPt = -dblPicEW + RotateY(lPicWidth / 2, 0, vTopMD, 0) + vLeftSplitEW

                            Dim linePercent As Double = 0
                            ' Plane 2 is centred on the lithology depth span. Example: MinD 1000
                            ' and MaxD 1400 give a span of 400, so Y = (-1000 - 200) * 0.05 = -60.
                            Plane(2).SetPosition(XWrapPt * 0.05, (-Lithology_Data.MinD + linePercent - TmpTVDDelta / 2) * 0.05, yWrapPt * 0.05)

                            ' ProcessUpdateTargetPlanes receives the lithology direction after
                            ' Plane 2 is positioned and before Plane 2 gets its fixed Y, X and Z
                            ' turns.
                            ProcessUpdateTargetPlanes(currentLithDirection)

                            Plane(2).RotateY(270, True)
                            Plane(2).RotateX(CLng(90), True)
                            Plane(2).RotateZ(CLng(90), True)

                            If blnShowSplitLithology Then
                                'For the split lithology there will be another item that will change, the offset from the anchor
                                XWrapPt -= (2 * vLeftSplitNS)
                                yWrapPt -= (2 * vLeftSplitEW)
                                Plane(3).SetPosition(XWrapPt * 0.05, (-Lithology_Data.MinD + linePercent - TmpTVDDelta / 2) * 0.05, yWrapPt * 0.05)
                                Plane(3).RotateY(270, True)
                                Plane(3).RotateX(CLng(90), True)
                                Plane(3).RotateZ(CLng(90), True)
                            End If

                            'Plane(4) & (5)
                            Plane(4).SetPosition(vLeftNS * 0.05, (-dblPicAbsoluteTVD + linePercent - lPicHeight / 2) * 0.05,
                                                     vLeftEW * 0.05)
                            Plane(4).RotateY(270, True)
                            Plane(4).RotateX(CLng(90), True)
                            Plane(4).RotateZ(CLng(90), True)

                            ' Planes 4 and 5 share one position: the picture's left-edge point,
                            ' centred vertically on dblPicAbsoluteTVD and half the picture height.
                            Plane(5).SetPosition(vLeftNS * 0.05, (-dblPicAbsoluteTVD + linePercent - lPicHeight / 2) * 0.05,
                                                         vLeftEW * 0.05)
                            Plane(5).RotateY(270, True)
                            Plane(5).RotateX(CLng(90), True)
                            Plane(5).RotateZ(CLng(90), True)
                        End If
                    End With

                    ' HardLinesIDs is split at commas, and the loop stops one piece short, so the
                    ' text after the last comma is never read. Targets without a mesh, and target
                    ' rows that are deleted or detached, are skipped.
                    If curHardLineID >= 0 AndAlso XTARGETS.IsContain(curHardLineID) Then
                        Dim arrTarNames() As String
                        arrTarNames = DataModule.HardLinesIDs.Split(","c)

                        If arrTarNames.Length > 0 Then
                            Dim tmpTargetMesh As TVMesh
                            Dim ThisTar As Dataset_Target.TARGETSRow

                            For i As Integer = 0 To arrTarNames.Length - 2
                                tmpTargetMesh = XTARGETS(arrTarNames(i)).TargetMesh
                                ThisTar = XTARGETS(arrTarNames(i)).TargetInfo
                                If tmpTargetMesh IsNot Nothing AndAlso XTARGETS(arrTarNames(i)).TargetInfo.RowState <> DataRowState.Deleted AndAlso XTARGETS(arrTarNames(i)).TargetInfo.RowState <> DataRowState.Detached Then
                                    If DataModule.blnShow3DObjectForHardLine Then
                                        If ThisTar.Visible Then
                                            XTARGETS(arrTarNames(i)).TargetMesh.Enable(True)
                                            Dim curTarPos = XTARGETS(arrTarNames(i)).TargetMesh.GetPosition
                                            ' With movable TVD, a target keeps its X and Z. Its
                                            ' height becomes the look-at height plus its TVD
                                            ' offset and half its thickness, scaled by 0.05.
                                            If DataModule.blnMovableTVDForHardLine Then

                                                XTARGETS(arrTarNames(i)).TargetMesh.SetPosition(curTarPos.x,
                                                                                                lookAtY + (ThisTar.TVD_Offset + ThisTar.Thickness / 2) * 0.05, curTarPos.Z)
                                            End If
                                        End If
                                    Else
                                        ' When hard-line objects are turned off, only targets
                                        ' marked visible are disabled.
                                        If ThisTar.Visible Then XTARGETS(arrTarNames(i)).TargetMesh.Enable(False)
                                    End If
                                End If
                                ThisTar = Nothing
                            Next
                        End If
                    End If

                    Dim curSurveyIndexCurveNumber = curPoint.Surv.IndexCurve

                    ' The ellipsoid is placed at the look-at point for the current curve, station
                    ' and MD. Its three eigenvector arrows show only when both the 3D ellipsoid
                    ' and the axes are on.
                    PositionEllipsoid(indexCurrentCurve, indexCurrentStation, currentMD, curIndexCurveType, Show3DAxes, 0,
                                      blnShowEllipsoidHL, blnShowEllipsoidNE, blnShowEllipsoid3D, lookAtX, lookAtY, lookAtZ, Nothing, Nothing)
                    If SF_ArrowHeads.EigenVectors(0) IsNot Nothing Then
                        For i As Integer = 0 To 2
                            SF_ArrowHeads.EigenVectors(i).Enable(blnShowEllipsoid3D And Show3DAxes)
                        Next
                    End If

                    ' The sight-plane mesh follows the look-at point only when true proximity has
                    ' been calculated and its distance records exist.
                    If ShowLDEllipses AndAlso blnCalculateProximity AndAlso blnTrueProximity Then
                        If Proximity.TrueDistRecs IsNot Nothing Then
                            If ShowSightPlane AndAlso SPPlane IsNot Nothing Then
                                SPPlane.SetPosition(lookAtX, lookAtY, lookAtZ)
                            End If
                        End If
                    End If

                End If
            End If
304:

            '   Look Around

            If MouseDownFlag = True Then
                ' While a mouse button is down, the rotation speed is fctr / 30000 when
                ' blnProHandle is True and 0 otherwise. Example: fctr 2 gives about 0.0000667 per
                ' unit of mouse movement.
                Select Case blnProHandle
                    Case True
                        sngRotSpeed = (1 / 30000) * fctr
                    Case False
                        sngRotSpeed = 0
                End Select
            Else
                ' With no button down and no wheel over the picture, the handle position is read
                ' in world space. The checks below convert it back to real units by dividing by
                ' 0.05 and undoing the TVD and EW negation.
                If blnPic0MouseWheel = False Then
                    blnMouseWheeling = False
                    If ClassProjection IsNot Nothing Then
                        If blnTPHandle = False Then
                            Surface_Pos = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                        Else
                            ' If the TP handle position cannot be read, the call ends without
                            ' moving the camera.
                            If GetTPHandlePosition(Surface_Pos) = False Then Exit Sub
                        End If

                        ' When Target_1 equals -2, or else when Target_2 does, the waypoint is set
                        ' again only if its stored values, rounded to two decimals, no longer
                        ' match the handle. Normal sight compares TVD only, and other modes
                        ' compare NS and EW. Example: handle Y = -60 with RefTVDToMSL 0 gives TVD
                        ' 1200.
                        If ClassProjection.Target_1 = -2 Then
                            If blnNormalSight Then
                                If Not (Math.Round(ClassProjection.Tar1TVD, 2) = Math.Round((-Surface_Pos.y / 0.05 + CurProject.RefTVDToMSL), 2)) Then SetWayPointAsTarget1(False)
                            Else
                                If Not (Math.Round(ClassProjection.Tar1NS, 2) = Math.Round(Surface_Pos.x / 0.05, 2) AndAlso Math.Round(ClassProjection.Tar1EW, 2) = Math.Round((-Surface_Pos.Z / 0.05), 2)) Then SetWayPointAsTarget1(False)
                            End If
                        ElseIf ClassProjection.Target_2 = -2 Then
                            If blnNormalSight Then
                                If Not (Math.Round(ClassProjection.Tar2TVD, 2) = Math.Round((-Surface_Pos.y / 0.05 + CurProject.RefTVDToMSL), 2)) Then SetWayPointAsTarget2(False)
                            Else
                                If Not (Math.Round(ClassProjection.Tar2NS, 2) = Math.Round(Surface_Pos.x / 0.05, 2) AndAlso Math.Round(ClassProjection.Tar2EW, 2) = Math.Round((-Surface_Pos.Z / 0.05), 2)) Then SetWayPointAsTarget2(False)
                            End If
                        End If
                    End If
                End If
            End If

            ' Dragging in the picture adds mouse movement times the rotation speed to both angles.
            ' The horizontal angle is brought back into 0 to 2 PI by a single step in either
            ' direction, while the vertical angle is not limited.
            If tmpMouseB1 And flagPicture0Focus Then
                sngAngle += tmpMouseX * sngRotSpeed
                If sngAngle > 2 * PI Then
                    sngAngle -= 2 * PI
                End If
                If sngAngle < 0 Then
                    sngAngle += 2 * PI
                End If

                sngVerAngle += tmpMouseY * sngRotSpeed

                If blnGetViewAfterLookAtTarget Then blnGetViewAfterLookAtTarget = False
            Else
                ' In high-side mode without a drag, the orbit is set to the well direction plus
                ' the offsets sngHSAzmDelta and sngHSIncDelta, multiplied by DTR. The first call
                ' after looking at a target only clears that flag and the context menu and leaves
                ' the angles unchanged.
                If blnHighSide Then
                    If blnGetViewAfterLookAtTarget Then
                        blnGetViewAfterLookAtTarget = False
                        Picture0.ContextMenu = Nothing
                    Else
                        If curPoint.Inc <= MagnetictoHighSide Then
                            sngAngle = (0 + sngHSAzmDelta) * DTR
                            sngVerAngle = -(0 + sngHSIncDelta) * DTR
                        Else
                            sngAngle = (curPoint.Azm + sngHSAzmDelta) * DTR
                            sngVerAngle = -(IIf(blnNormalSight, curPoint.Inc, 0) + sngHSIncDelta) * DTR
                        End If
                    End If

                End If
            End If
            ' The camera sits on a sphere of radius sngRadius around the look-at point, with
            ' sngAngle measured around the vertical and sngVerAngle measured from it. Example:
            ' angle 0, vertical angle PI/2 and radius 10 put the camera 10 units along +Z at the
            ' look-at height.
            sngX = CSng(lookAtX + (sngRadius * Sin(sngAngle) * Sin(sngVerAngle)))
            sngY = CSng(lookAtY + (sngRadius * Cos(sngVerAngle)))
            sngZ = CSng(lookAtZ + (sngRadius * Cos(sngAngle) * Sin(sngVerAngle)))

        Catch ex As Exception
            ' Any exception is logged, and its details are shown only in DebugMode. The scene
            ' keeps whatever state was reached before the failure.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Check_Movement")
        Finally
        End Try

    End Sub
End Class
