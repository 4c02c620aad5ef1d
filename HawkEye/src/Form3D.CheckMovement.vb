' Runs once per call to keep the 3D view tracking the well data. It first picks a look-at point: a
' target coordinate, or an interpolated point on the survey, proposal, projection, virtual or
' target curve that is being viewed. It then places the sight planes, floating target frames,
' gauge and TC meshes, lithology and picture planes, hard-line targets and uncertainty ellipsoid
' at that point. When the mouse is up, it checks the projection handle against the projection
' targets and refreshes the directional-drilling projection form. Last, it updates the orbit
' angles from mouse drag or high-side mode and sets the camera position sngX/sngY/sngZ on a sphere
' of radius sngRadius around lookAtX/Y/Z. All of these steps share the form's fields, so the
' look-at point must be settled before anything is placed or the camera is moved.
Imports TrueVision3D

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Main Procedures"
    ''' <summary>
    ''' The body runs inside one Try that logs any exception. A failing step therefore skips the
    ''' rest of the frame and leaves sngX/sngY/sngZ as they were. Several Exit Sub paths also leave
    ''' the camera untouched for this call, for example a missing curve or a failed handle lookup.
    ''' The next call then starts again from whatever state those paths left.
    ''' </summary>
    Private Sub Check_Movement(ByVal indexmode As Short)
        ' tmpVector1 takes the ProHandle world position before Plane(1) is re-oriented, and
        ' tmpVector2 receives that position in Plane(1)'s new local space. tmpVector3 and
        ' tmpVector4 take the handle position that is compared with the projection targets.
        Dim tmpVector1, tmpVector2, tmpVector3, tmpVector4 As DxVBLibA.D3DVECTOR
        Dim AP_Actual_Sight As Double
        ' bln_Side is True and is never changed here, so enabling plane 8 or 9 depends only on
        ' PlaneEnable(rootIndex).
        Dim bln_Side As Boolean = True
        ' tmpCurveType stays empty for the target branches and for curve type 0. When it is
        ' "PROJECTION", the project-level TVD reference is used for the look-at height instead of
        ' the curve's own.
        Dim tmpCurveType As String = ""
        Try
            ' The default of 70 is used only when TV8 is Nothing. Otherwise the factor is the
            ' frame rate divided by GeneralModule.Latency; for example, 60 fps with a latency of 2
            ' gives 30. A reported frame rate of 0 is replaced by 100 so the factor, and with it
            ' the drag rotation speed, does not drop to zero.
            Dim gauges_magnification_factor As Single = 70
            Dim fps As Integer
            If TV8 IsNot Nothing Then
                fps = CInt(TV8.GetFPS)
                If fps = 0 Then fps = 100
                gauges_magnification_factor = fps / GeneralModule.Latency
            End If
            ' Collision3CharMN decides what the camera looks at. "CRPT" and "Tar" look at the
            ' stored target coordinate CurTarCoor, and every other value takes the curve-based
            ' path below.
            Select Case Collision3CharMN
                Case "CRPT"
                    ' The factor 0.05 turns data coordinates into scene units throughout this
                    ' method. Later code divides by 0.05 to turn scene positions back into data
                    ' values.
                    lookAtX = CurTarCoor.x * 0.05
                    lookAtY = CurTarCoor.y * 0.05
                    lookAtZ = CurTarCoor.z * 0.05
                Case "Tar"
                    lookAtX = CurTarCoor.x * 0.05
                    lookAtY = CurTarCoor.y * 0.05
                    lookAtZ = CurTarCoor.z * 0.05
                    ' In "Tar" mode, the scroll wheel changes the orbit radius by sqrt(radius *
                    ' elapsed / 50). For example, a radius of 100 with 20 ms elapsed gives a step
                    ' of sqrt(40), about 6.32, so the step grows with distance. A non-positive
                    ' radius is set to 1 when scrolling one way.
                    If tmpMouseScrollNew > tmpMouseScrollOld Then
                        If sngRadius > 0.0# Then
                            sngRadius += Math.Sqrt(sngRadius * TV8.TimeElapsed / 50)
                        Else
                            sngRadius = 1.0#
                        End If
                    ElseIf tmpMouseScrollNew < tmpMouseScrollOld Then
                        ' The radius is reduced only while it is above 1; otherwise it is set to
                        ' 1.
                        If sngRadius > 1.0# Then
                            sngRadius -= Math.Sqrt(sngRadius * TV8.TimeElapsed / 50)
                        Else
                            sngRadius = 1.0#
                        End If
                    End If
                    blnViewTarget = True
                Case Else
                    ' Hover feedback only runs with the mouse up, over a curve cylinder ("Cyl")
                    ' whose curve number (CollisionCurve(9)) is a loaded survey that has a
                    ' check-box entry.
                    If Not (MouseDownFlag) AndAlso Collision3CharMN = "Cyl" AndAlso CurXSurveys.IsContain(CollisionCurve(9)) Then
                        If CurXSurveys(CollisionCurve(9)).CheckBoxCurve IsNot Nothing Then

                            Dim lbl As Xceed.SmartUI.Controls.OptionList.CheckBoxNode = CurXSurveys(CollisionCurve(9)).CheckBoxCurve
                            Dim f As Font = Nothing
                            'CollisionCurve(9) holds the curve number
                            If (CollisionCurve(9) = indexWorkCurve Or CollisionCurve(9) = indexProposalCurve) Then
                                ' The work and proposal curves are shown bold, and all other
                                ' curves regular. A new Font is created only when the style
                                ' differs, so repeated frames over the same curve allocate
                                ' nothing.
                                If CType(lbl, Xceed.SmartUI.SmartItem).Font.Style <> FontStyle.Bold Then f = New Font(CType(lbl, Xceed.SmartUI.SmartItem).Font, FontStyle.Bold)
                            Else
                                If CType(lbl, Xceed.SmartUI.SmartItem).Font.Style <> FontStyle.Regular Then f = New Font(CType(lbl, Xceed.SmartUI.SmartItem).Font, FontStyle.Regular)
                            End If
                            If f IsNot Nothing Then CType(lbl, Xceed.SmartUI.SmartItem).Font = f

                            ' Each project-curve button name carries the curve slot after an
                            ' 8-character prefix. When btnPrevious.Tag is non-zero, 40 is added
                            ' for the second page; a suffix of 5 gives slot 5, or 45. The first
                            ' button whose slot holds the hovered curve takes that curve's colour
                            ' (built from the negated LineColor) with white text, and the loop
                            ' then stops.
                            If grpProjectCurves.Visible Then
                                Dim tmpBtn As Button = Nothing
                                For it As Integer = 0 To grpProjectCurves.Controls.Count - 1
                                    tmpBtn = grpProjectCurves.Controls(it)
                                    Select Case tmpBtn.Name.ToString
                                        Case "btnNext", "btnPrevious"
                                        Case Else
                                            Dim tempvalue As Integer = CInt(Strings.Right(tmpBtn.Name.ToString, tmpBtn.Name.ToString.Length - 8)) + IIf(btnPrevious.Tag = 0, 0, 40)
                                            If arrCurve(tempvalue) <> 0 Then
                                                If arrCurve(tempvalue) = CollisionCurve(9) Then
                                                    tmpBtn.BackColor = Color.FromArgb(-CurXSurveys(CStr(arrCurve(tempvalue))).LineColor)
                                                    tmpBtn.ForeColor = Color.White
                                                    Exit For
                                                End If
                                            End If
                                    End Select
                                Next it

                            End If
                        End If
                    End If
                    ' With a previous record, the look-at comes from a curve copied into tmpCol.
                    ' Without one, curPoint is reset.
                    If blnNoPreviousRecord = False Then
                        Dim tmpCol As New Surveys.SurveyCollection
                        If Not blnAddSideTrackActive Then
                            ' The look-at processing, plain or with the add-side-track variant,
                            ' runs before the curve is chosen, so the selection and interpolation
                            ' below use the state it leaves.
                            ProcessLookAtPoint(0, 0)
                        Else
                            ProcessLookAtPointWithAddSideTrack(0, 0)
                        End If

                        ' curIndexCurveType chooses the source curve: 0 none, 1 work survey, 2
                        ' proposal, 11 projection slot 1, 33 virtual curve, 30 target curve. Any
                        ' other value picks the look-at projection or matches indexCurrentCurve.
                        ' The chosen stations are copied into tmpCol, and curPoint.Surv points at
                        ' the owning curve.
                        Select Case curIndexCurveType
                            Case 0
                                tmpCurveType = ""
                            Case 1
                                ' If there is no work curve but a proposal exists, this switches
                                ' to type 2 and exits. The proposal is then used on the next call,
                                ' and this frame does no positioning or camera update.
                                If indexWorkCurve < 0 Then
                                    If indexProposalCurve > 0 Then
                                        curIndexCurveType = 2
                                        indexCurrentCurve = indexProposalCurve
                                    End If
                                    Exit Sub
                                End If
                                If CurXSurveys.IsContain(indexWorkCurve) = False Then Exit Sub
                                curPoint.Surv = CurXSurveys(indexCurrentCurve)
                                CurXSurveys(indexCurrentCurve).XSurvey.Copy(tmpCol)
                                tmpCurveType = "SURVEY"
                            Case 2
                                ' This mirrors the type 1 fallback: with no proposal but a work
                                ' curve present, it switches to type 1 for the next call and exits
                                ' now.
                                If indexProposalCurve < 0 Then
                                    If indexWorkCurve > 0 Then
                                        curIndexCurveType = 1
                                        indexCurrentCurve = indexWorkCurve
                                    End If
                                    Exit Sub
                                End If
                                If CurXSurveys.IsContain(indexProposalCurve) = False Then Exit Sub
                                curPoint.Surv = CurXSurveys(indexCurrentCurve)
                                ' In field mode, or when PlansCurve is empty, the stored proposal
                                ' stations are used; otherwise PlansCurve supplies the stations.
                                If blnFieldMode Then
                                    CurXSurveys(indexProposalCurve).XSurvey.Copy(tmpCol)
                                Else
                                    If PlansCurve Is Nothing OrElse PlansCurve.Count = 0 Then
                                        CurXSurveys(indexProposalCurve).XSurvey.Copy(tmpCol)
                                    Else
                                        PlansCurve.Copy(tmpCol)
                                    End If
                                End If
                                tmpCurveType = "PROPOSAL"
                            Case 11
                                curPoint.Surv = curXProjections(1)
                                curXProjections(1).XSurvey.Copy(tmpCol)
                                tmpCurveType = "PROJECTION"
                            Case 33
                                curPoint.Surv = VirtualCurve
                                VirtualCurve.XSurvey.Copy(tmpCol)
                                tmpCurveType = "VIRTUALCURVE"
                            Case 30
                                curPoint.Surv = TargetCurve
                                TargetCurve.XSurvey.Copy(tmpCol)
                                tmpCurveType = "TARGETCURVE"
                            Case Else 'Used for HS/Field Mode
                                ' The look-at projection is used when it exists. Otherwise
                                ' indexCurrentCurve is matched against the work and then the
                                ' proposal index; Select Case tests in order, so the work branch
                                ' wins if both indices are equal. Any other curve ends the frame.
                                If curXProjections.IsContain(IndexOfLookAtProjection) AndAlso curXProjections(IndexOfLookAtProjection) IsNot Nothing Then
                                    curPoint.Surv = curXProjections(IndexOfLookAtProjection)
                                    curXProjections(IndexOfLookAtProjection).XSurvey.Copy(tmpCol)
                                    tmpCurveType = "PROJECTION"
                                Else
                                    Select Case indexCurrentCurve
                                        Case indexWorkCurve
                                            curPoint.Surv = CurXSurveys(indexCurrentCurve)
                                            CurXSurveys(indexWorkCurve).XSurvey.Copy(tmpCol)
                                            tmpCurveType = "SURVEY"
                                        Case indexProposalCurve
                                            curPoint.Surv = CurXSurveys(indexCurrentCurve)
                                            If blnFieldMode Then
                                                CurXSurveys(indexProposalCurve).XSurvey.Copy(tmpCol)
                                            Else
                                                If PlansCurve Is Nothing OrElse PlansCurve.Count = 0 Then
                                                    CurXSurveys(indexProposalCurve).XSurvey.Copy(tmpCol)
                                                Else
                                                    PlansCurve.Copy(tmpCol)
                                                End If
                                            End If
                                            tmpCurveType = "PROPOSAL"
                                        Case Else
                                            Exit Sub
                                    End Select
                                End If
                        End Select

                        If curIndexCurveType <> 0 Then
                            ' A curve of one station gives that station. With none, survey and
                            ' proposal types reset curPoint, while other types keep the previous
                            ' point.
                            If tmpCol IsNot Nothing AndAlso tmpCol.Count > 0 Then
                                ' curPoint is interpolated at currentMD along tmpCol. When the
                                ' owning curve's RootPlanID is negative, GetInterpolatedSSES is
                                ' also run with the same inputs.
                                CalculateCurrentNED(True, currentMD, indexCurrentStation, curPoint, tmpCol, curPoint.Surv, True)
                                If curPoint.Surv.RootPlanID < 0 Then
                                    GetInterpolatedSSES(currentMD, indexCurrentStation, curPoint, tmpCol, curPoint.Surv, True)
                                End If
                            Else
                                ' When tmpCol is empty, types 1 and 2 clear curPoint; the other
                                ' types keep the last point.
                                Select Case curIndexCurveType
                                    Case 1, 2
                                        ResetCurPoint()
                                    Case Else

                                End Select
                            End If
                        End If
                        ' The scroll range spans the curve's measured depths, padded by 1 below
                        ' and 1 above, or 2 above for the virtual curve. For example, MDs from
                        ' 1000.4 to 2500.6 give a minimum of 999 and a maximum of 2502 (2501 for
                        ' other types).
                        If tmpCol IsNot Nothing AndAlso tmpCol.Count > 0 Then
                            If curIndexCurveType = 33 Then
                                scrMD.Minimum = CInt(tmpCol(0).MD - 1)
                                scrMD.Maximum = CInt(tmpCol(tmpCol.Count - 1).MD + 2)
                            Else
                                scrMD.Minimum = CInt(tmpCol(0).MD - 1)
                                scrMD.Maximum = CInt(tmpCol(tmpCol.Count - 1).MD + 1)
                            End If

                            ' blnUpdatingscrSroll is raised only while Value is set from code and
                            ' is cleared straight after.
                            blnUpdatingscrSroll = True
                            ' A currentMD outside the curve's depth range puts the scroll bar at
                            ' its minimum.
                            If currentMD >= tmpCol(0).MD AndAlso currentMD <= tmpCol(tmpCol.Count - 1).MD Then
                                scrMD.Value = CInt(currentMD)
                                curSrollMD = currentMD
                            Else
                                scrMD.Value = scrMD.Minimum
                                curSrollMD = scrMD.Value
                            End If
                            blnUpdatingscrSroll = False
                        End If
                    Else
                        ' Without a previous record, curPoint is reset. The look-at below then
                        ' comes from the reset point.
                        ResetCurPoint()
                    End If

                    ' The scene axes are X = NS, Z = -EW and Y = -(TVD - reference), each times
                    ' 0.05. For example, NS 200, EW 100, TVD 3000 and reference 50 give (10,
                    ' -147.5, -5). If curPoint.Surv is Nothing and the type is not a projection,
                    ' lookAtY keeps its previous value.
                    lookAtX = CSng(curPoint.NS * 0.05)
                    lookAtZ = CSng(-curPoint.EW * 0.05)

                    ' Projections are measured against the project's RefTVDToMSL, and every other
                    ' curve against its own RefTVDtosubsea.
                    If tmpCurveType = "PROJECTION" Then
                        lookAtY = CSng(-(curPoint.TVD - CurProject.RefTVDToMSL) * 0.05)
                    Else
                        If curPoint.Surv IsNot Nothing Then lookAtY = CSng(-(curPoint.TVD - curPoint.Surv.RefTVDtosubsea) * 0.05)
                    End If

                    'LookExtended mode looking to the tip of the hole
                    If intViewer <> TypeUsage.Field AndAlso indexCurrentCurve = indexWorkCurve AndAlso IsPlaybackMode AndAlso blnLookAtTheEnd Then
                        ' In playback with look-at-the-end, on the work curve and outside the
                        ' Field viewer, the hole tip from LT_Viewer replaces both currentMD and
                        ' the look-at point.
                        currentMD = LT_Viewer.HoleInfo.MD
                        lookAtX = CSng(LT_Viewer.HoleInfo.NS * 0.05)
                        lookAtY = CSng((-LT_Viewer.HoleInfo.TVD + CurXSurveys(indexWorkCurve).RefTVDtosubsea) * 0.05)
                        lookAtZ = CSng(-LT_Viewer.HoleInfo.EW * 0.05)
                    End If
                    ' The rest of the placement is skipped when no curve type is active (type 0).
                    If Not (curIndexCurveType = 0) Then
                        ' rootIndex picks the sight plane: 1 for a curve whose SurveyType is
                        ' "proposal", and 0 for "survey" or anything else.
                        Dim rootIndex As Short = 0
                        If CurXSurveys(indexCurrentCurve).SurveyType.ToLower = "survey" Then
                            rootIndex = 0
                        ElseIf CurXSurveys(indexCurrentCurve).SurveyType.ToLower = "proposal" Then
                            rootIndex = 1
                        End If


                        ' Force Move Plane TrueVision3D_Stuffs.Plane() on.

                        Plane(rootIndex).SetPosition(lookAtX, lookAtY, lookAtZ)
                        ' Planes 8, 9 and 10 follow the look-at point together with the root
                        ' plane.
                        Plane(8).SetPosition(lookAtX, lookAtY, lookAtZ)
                        Plane(9).SetPosition(lookAtX, lookAtY, lookAtZ)

                        Plane(10).SetPosition(lookAtX, lookAtY, lookAtZ)
                        ' The compass plane is scaled to 1.3 times the scene sight radius; a sight
                        ' radius of 100 gives 100 * 0.05 * 1.3 = 6.5.
                        If ShowDirectionalCompass Then
                            Dim scaleMesh As Double = RadiusSight(rootIndex) * 0.05 * 1.3
                            Plane(10).ScaleMesh(CSng(scaleMesh), CSng(scaleMesh), CSng(scaleMesh))
                        End If
                        ' For the proposal plane, this detects when inclination crosses
                        ' MagnetictoHighSide compared with the stored
                        ' GeneralModule.blnLessThanMagnetic. On a crossing, the handle's world
                        ' position is captured before Plane(1) is re-oriented, so it can be put
                        ' back later.
                        Dim blnLessThanMagnetic As Boolean = False
                        Dim PlaneOneAtProHandlePosition As Boolean = False
                        If rootIndex = 1 Then
                            If curPoint.Inc <= MagnetictoHighSide Then
                                blnLessThanMagnetic = True
                            Else
                                blnLessThanMagnetic = False
                            End If
                            If blnLessThanMagnetic <> GeneralModule.blnLessThanMagnetic Then
                                Dim tmpScaledPos As DxVBLibA.D3DVECTOR
                                tmpScaledPos = TV8math.VScale(ProHandle.GetPosition, RadiusSight(1))
                                tmpVector1 = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                                PlaneOneAtProHandlePosition = True
                            End If
                        End If
                        ' At or below the MagnetictoHighSide inclination, the root plane and plane
                        ' 9 are set flat and plane 8 is switched off. Above it, plane 8 follows
                        ' azimuth and, with blnNormalSight, inclination, and plane 9 is switched
                        ' off. Each SetRotation clears earlier rotations before the extra 270
                        ' degree yaw is added.
                        If curPoint.Inc <= MagnetictoHighSide Then
                            Plane(rootIndex).SetRotation(0, 0, 0)
                            Plane(9).SetRotation(0, 0, 0)
                            Plane(9).RotateY(270, True)
                            Dim mShootingPlanestar As TVMesh = TVGlobalsForForm3D.GetMesh("TextSight9")
                            Dim scaleMesh As Double = RadiusSight(rootIndex) * 0.05
                            mShootingPlanestar.ScaleMesh(0.1, 0.1, 0.1)
                            Plane(9).ScaleMesh(CSng(scaleMesh), CSng(scaleMesh), CSng(scaleMesh))
                            PlaneEnable(9) = bln_Side And PlaneEnable(rootIndex)
                            Dim mShootingPlanestar_8 As TVMesh = TVGlobalsForForm3D.GetMesh("TextSight8")
                            mShootingPlanestar_8.Enable(False)
                            PlaneEnable(8) = False
                            If rootIndex = 1 Then
                                GeneralModule.blnLessThanMagnetic = True
                            End If
                        Else
                            ' With blnNormalSight off, the inclination term is 0, so only azimuth
                            ' turns the planes.
                            Plane(rootIndex).SetRotation(0, CSng(curPoint.Azm), CSng(IIf(blnNormalSight, curPoint.Inc, 0)))
                            Plane(8).SetRotation(0, CSng(curPoint.Azm), CSng(IIf(blnNormalSight, curPoint.Inc, 0)))
                            Plane(8).RotateY(270, True)
                            Dim mShootingPlanestar As TVMesh = TVGlobalsForForm3D.GetMesh("TextSight8")
                            Dim scaleMesh As Double = RadiusSight(rootIndex) * 0.05
                            If Not mShootingPlanestar Is Nothing Then
                                mShootingPlanestar.ScaleMesh(0.1, 0.1, 0.1)
                            End If
                            If Not (Plane(8) Is Nothing) Then
                                Plane(8).ScaleMesh(CSng(scaleMesh), CSng(scaleMesh), CSng(scaleMesh))
                                PlaneEnable(8) = bln_Side And PlaneEnable(rootIndex)
                            End If
                            Dim mShootingPlanestar_9 As TVMesh = TVGlobalsForForm3D.GetMesh("TextSight9")
                            If Not mShootingPlanestar_9 Is Nothing Then
                                mShootingPlanestar_9.Enable(False)
                                PlaneEnable(9) = False
                            End If
                            If rootIndex = 1 Then
                                GeneralModule.blnLessThanMagnetic = False
                            End If
                        End If

                        ' In tip playback, planes 8 and 9 are turned to the hole tip's orientation
                        ' instead of curPoint's, using the same threshold rule.
                        If intViewer <> TypeUsage.Field AndAlso indexCurrentCurve = indexWorkCurve AndAlso IsPlaybackMode AndAlso blnLookAtTheEnd Then
                            If LT_Viewer.HoleInfo.Inc <= MagnetictoHighSide Then
                                Plane(9).SetRotation(0, 0, 0)
                                Plane(9).RotateY(270, True)
                            Else
                                Plane(8).SetRotation(0, CSng(LT_Viewer.HoleInfo.Azm), CSng(IIf(blnNormalSight, LT_Viewer.HoleInfo.Inc, 0)))
                                Plane(8).RotateY(270, True)

                            End If
                        End If

                        ' In the NAV viewer, the outer and inner floating target frames are placed
                        ' and oriented. They are then offset by the DD boundary window's Above,
                        ' Below, Left and Right values through GetOffsetPosition.
                        If intViewer = TypeUsage.NAV Then
                            'To avoid warning
                            Dim Point_Dir As Double = 0
                            ' On the work curve with a proposal present, the frames sit at the
                            ' nearest proposal point, not at the look-at point. The proposal point
                            ' is found by Proximity.PointoCurve, and its MDTo is interpolated on
                            ' the proposal.
                            If indexCurrentCurve = indexWorkCurve AndAlso indexProposalCurve <> -1 Then
                                Dim tmpProposalPT As DxVBLibA.D3DVECTOR
                                tmpProposalPT.x = CSng(curPoint.EW)
                                tmpProposalPT.y = CSng(curPoint.TVD)
                                tmpProposalPT.z = CSng(curPoint.NS)
                                ' The probe vector is filled as x = EW, y = TVD, z = NS from
                                ' curPoint in data units, not scene units.
                                Dim mDis As Proximity.mindist = Proximity.PointoCurve(indexProposalCurve, tmpProposalPT)  'Find neighbor PT and dist to that PT
                                Dim mDepth As Double
                                mDepth = mDis.MDTo          'Depth on Proposal
                                Dim SurvStat As New InfoStation
                                CalculateCurrentNED(True, mDepth, 0, SurvStat, CurXSurveys(indexProposalCurve).XSurvey, CurXSurveys(indexProposalCurve), True)

                                Dim Point_NS As Double = SurvStat.NS * 0.05
                                Dim Point_EW As Double = -SurvStat.EW * 0.05
                                Dim Point_TVD As Double = -(SurvStat.TVD - CurXSurveys(indexProposalCurve).RefTVDtosubsea) * 0.05

                                ' With blnUseHighSideForFrame, the frame faces the interpolated
                                ' azimuth. Otherwise it faces the azimuth of the station after the
                                ' deepest station, searching up from the second-to-last, whose DLS
                                ' exceeds 3. With 10 stations where station 6 is the deepest above
                                ' 3, station 7's azimuth is used; if none qualifies, or there are
                                ' 2 or fewer stations, the interpolated azimuth is used.
                                If blnUseHighSideForFrame Then
                                    Point_Dir = SurvStat.Azm
                                Else
                                    If indexProposalCurve <> -1 AndAlso CurXSurveys(indexProposalCurve).XSurvey.Count > 2 Then
                                        Dim tmp_index As Integer = 0
                                        For it As Integer = CurXSurveys(indexProposalCurve).XSurvey.Count - 2 To 0 Step -1
                                            If CurXSurveys(indexProposalCurve).XSurvey(it).DLS > 3 Then
                                                tmp_index = it + 1
                                                Exit For
                                            End If
                                        Next it
                                        If tmp_index > 0 Then
                                            Point_Dir = CurXSurveys(indexProposalCurve).XSurvey(tmp_index).Azm
                                        Else
                                            Point_Dir = SurvStat.Azm
                                        End If
                                    Else
                                        Point_Dir = SurvStat.Azm
                                    End If
                                End If
                                ' The same pose is applied to the outer and inner frame. Each
                                ' frame is shown or hidden by blnFloatFrame.
                                If OuterTarWindow_Cur IsNot Nothing Then
                                    OuterTarWindow_Cur.SetPosition(CSng(Point_NS), CSng(Point_TVD), CSng(Point_EW))
                                    OuterTarWindow_Cur.SetRotation(0, CSng(Point_Dir), CSng(SurvStat.Inc))
                                    OuterTarWindow_Cur.Enable(blnFloatFrame)
                                    With frmmodDD.DDEnvelope.DDBoundaryWindow
                                        GetOffsetPosition(OuterTarWindow_Cur, .Above, .Below, .Left, .Right)
                                    End With
                                End If
                                If InnerTarWindow_Cur IsNot Nothing Then
                                    InnerTarWindow_Cur.SetPosition(CSng(Point_NS), CSng(Point_TVD), CSng(Point_EW))
                                    InnerTarWindow_Cur.SetRotation(0, CSng(Point_Dir), CSng(SurvStat.Inc))
                                    InnerTarWindow_Cur.Enable(blnFloatFrame)
                                    With frmmodDD.DDEnvelope.DDBoundaryWindow
                                        GetOffsetPosition(InnerTarWindow_Cur, .Above, .Below, .Left, .Right)
                                    End With
                                End If

                            Else
                                ' Off the work curve, or with no proposal, the frames sit at the
                                ' look-at point and use curPoint's azimuth, with the same DLS > 3
                                ' rule for direction.
                                If blnUseHighSideForFrame Then
                                    Point_Dir = curPoint.Azm
                                Else
                                    If indexProposalCurve <> -1 AndAlso CurXSurveys(indexProposalCurve).XSurvey.Count > 2 Then
                                        Dim tmp_index As Integer = 0
                                        For it As Integer = CurXSurveys(indexProposalCurve).XSurvey.Count - 2 To 0 Step -1
                                            If CurXSurveys(indexProposalCurve).XSurvey(it).DLS > 3 Then
                                                tmp_index = it + 1
                                                Exit For
                                            End If
                                        Next it
                                        If tmp_index > 0 Then
                                            Point_Dir = CurXSurveys(indexProposalCurve).XSurvey(tmp_index).Azm
                                        Else
                                            Point_Dir = curPoint.Azm
                                        End If
                                    Else
                                        Point_Dir = curPoint.Azm
                                    End If
                                End If
                                If OuterTarWindow_Cur IsNot Nothing Then
                                    OuterTarWindow_Cur.SetPosition(lookAtX, lookAtY, lookAtZ)
                                    OuterTarWindow_Cur.SetRotation(0, CSng(Point_Dir), CSng(curPoint.Inc))
                                    OuterTarWindow_Cur.Enable(blnFloatFrame)
                                    With frmmodDD.DDEnvelope.DDBoundaryWindow
                                        GetOffsetPosition(OuterTarWindow_Cur, .Above, .Below, .Left, .Right)
                                    End With
                                End If
                                If InnerTarWindow_Cur IsNot Nothing Then
                                    InnerTarWindow_Cur.SetPosition(lookAtX, lookAtY, lookAtZ)
                                    InnerTarWindow_Cur.SetRotation(0, CSng(Point_Dir), CSng(curPoint.Inc))
                                    InnerTarWindow_Cur.Enable(blnFloatFrame)
                                    With frmmodDD.DDEnvelope.DDBoundaryWindow
                                        GetOffsetPosition(InnerTarWindow_Cur, .Above, .Below, .Left, .Right)
                                    End With
                                End If

                            End If
                        End If
                        ' The root plane's 270 degree yaw is applied only after the NAV frames are
                        ' placed. The handle re-projection below reads Plane(1)'s matrix after
                        ' this rotation.
                        Plane(rootIndex).RotateY(270, True)
                        ' The gauge is shown only when the external gauge class and mesh exist;
                        ' Enable also hides it when Show3DGauges is off.
                        If RunShineItDll AndAlso (newCls IsNot Nothing) AndAlso GaugeMesh IsNot Nothing Then
                            If Show3DGauges Then
                                ' The gauge is scaled on X and Z to 1024 * GaugeSize / (2 *
                                ' GaugeRadius) times 0.05, with a fixed Y of 0.05. A GaugeSize of
                                ' 1 and a radius of 256 give 2, and so 0.1 on X and Z.
                                Dim scaleMesh As Double = (1024 * GaugeSize / (newCls.GaugeRadius * 2))
                                GaugeMesh.ScaleMesh(CSng(scaleMesh * 0.05), CSng(0.05), CSng(scaleMesh * 0.05))
                                GaugeMesh.SetPosition(lookAtX, lookAtY, lookAtZ)
                                If curPoint.Inc <= MagnetictoHighSide Then
                                    GaugeMesh.SetRotation(0#, 0, 0)
                                Else
                                    GaugeMesh.SetRotation(0, CSng(curPoint.Azm), CSng(IIf(blnNormalSight, curPoint.Inc, 0)))
                                End If
                                GaugeMesh.RotateY(270, True)
                            End If
                            GaugeMesh.Enable(Show3DGauges)
                        End If
                        ' The TC mesh uses the same orientation rule as the sight planes, with a
                        ' fixed 1024 * 0.05 = 51.2 scale on X and Z; when it is not shown, it is
                        ' disabled.
                        If ShowTCOn3D AndAlso TCMesh IsNot Nothing Then
                            Dim scaleMesh As Double = (1024)
                            TCMesh.ScaleMesh(CSng(scaleMesh * 0.05), CSng(0.05), CSng(scaleMesh * 0.05))
                            TCMesh.SetPosition(lookAtX, lookAtY, lookAtZ)
                            If curPoint.Inc <= MagnetictoHighSide Then
                                TCMesh.SetRotation(0, 0, 0)
                            Else
                                TCMesh.SetRotation(0, CSng(curPoint.Azm), CSng(IIf(blnNormalSight, curPoint.Inc, 0)))
                            End If
                            TCMesh.RotateY(270, True)
                        Else
                            If TCMesh IsNot Nothing Then TCMesh.Enable(False)
                        End If
                        ' After a threshold crossing, the captured world position is moved into
                        ' the re-oriented Plane(1)'s local space through the inverse matrix. If it
                        ' lies within unit length, the handle is set to its local x and z with y
                        ' at 0, so it keeps its world place across the flip; otherwise the handle
                        ' stays where it is.
                        If rootIndex = 1 Then
                            If PlaneOneAtProHandlePosition Then
                                MatPlane1 = Plane(1).GetMatrix
                                TV8math.TVMatrixInverse(RevMatPlane1, 1.0#, MatPlane1)
                                TV8math.TVVec3TransformCoord(tmpVector2, tmpVector1, RevMatPlane1)
                                If 1.0# >= TV8math.VModulus(tmpVector2) Then
                                    ProHandle.SetPosition(tmpVector2.x, 0, tmpVector2.z)
                                End If
                            End If
                        End If
                        'Lithostratigraphy
                        OnOffLithologies()
                        ' CLDir is the atan2(EW, NS) angle divided by DTR, and CLDist is the
                        ' horizontal distance from the origin. NS 100 and EW 100 give a distance
                        ' of about 141.42. Multiplying CLDir by DTR later gives the angle for
                        ' Math.Cos.
                        With curPoint
                            .CLDir = Math.Atan2(.EW, .NS) / DTR
                            .CLDist = Math.Sqrt(.EW * .EW + .NS * .NS)
                            Dim Cur_Cldir As Double = .CLDir
                            Dim Cur_Cldist As Double = .CLDist
                            ' The lithology planes are only moved when the lithology data spans a
                            ' non-zero depth range (MaxD - MinD).
                            If blnShowlithology Then
                                Dim dblLength As Single
                                dblLength = Lithology_Data.MaxD - Lithology_Data.MinD
                                If dblLength <> 0 Then
                                    Dim Angle As Double
                                    ' The strip angle is the fixed LithologyDirection, or
                                    ' curPoint's azimuth in dynamic mode. When picture lithology
                                    ' is shown, the picture direction overrides both.
                                    If Not blnDynamicLithology Then
                                        Angle = LithologyDirection
                                    Else
                                        Angle = curPoint.Azm
                                    End If
                                    blnAnchorSplitatPt = True
                                    If blnShowPicLithology Then
                                        Angle = dblPicDirection
                                    End If
                                    Plane(2).SetRotation(0, CSng(Angle), CSng(IIf(blnNormalSight, 0, 0)))
                                    Plane(3).SetRotation(0, CSng(Angle), CSng(IIf(blnNormalSight, 0, 0)))
                                    Plane(4).SetRotation(0, CSng(dblPicDirection), 0)
                                    Plane(5).SetRotation(0, CSng(dblPicDirection), 0)

                                    Dim TempNS As Double
                                    Dim TempEW As Double
                                    ' sngDynaOffset is passed through RotateX/RotateY at Angle +
                                    ' 90. Plane 2 adds this pair, and the split plane 3 later
                                    ' subtracts twice it, so the two planes sit at +offset and
                                    ' -offset from the same base.
                                    Dim tmpx As Double = RotateX(sngDynaOffset, 0, CSng(Angle + 90.0#), 0)
                                    Dim tmpy As Double = RotateY(sngDynaOffset, 0, CSng(Angle + 90.0#), 0)
                                    Dim tmpx1 As Double
                                    Dim tmpy1 As Double
                                    If Not blnDynamicLithology Then
                                        ' In static mode, only the part of the horizontal distance
                                        ' along LithologyDirection is used: cos(CLDir - direction)
                                        ' * CLDist. For example, a CLDir of 45 against a direction
                                        ' of 0 with a CLDist of about 141.42 gives about 100;
                                        ' dynamic mode uses the full CLDist.
                                        Dim mConePT As Double = Math.Cos((Cur_Cldir - LithologyDirection) * DTR) * Cur_Cldist
                                        tmpx1 = RotateX(mConePT, 0, CSng(Angle), 0)
                                        tmpy1 = RotateY(mConePT, 0, CSng(Angle), 0)
                                    Else
                                        tmpx1 = RotateX(Cur_Cldist, 0, CSng(Angle), 0)
                                        tmpy1 = RotateY(Cur_Cldist, 0, CSng(Angle), 0)
                                    End If
                                    ' The strip length is the depth span times sngLithStretch /
                                    ' 50; a span of 500 with a stretch of 10 gives 100. Half of it
                                    ' shifts the plane so its middle, not its edge, sits at the
                                    ' anchor.
                                    Dim tmpLength As Single = dblLength * sngLithStretch / 50
                                    If blnAnchorSplitatPt Then
                                        ' The anchor starts from curPoint's NS and negated EW,
                                        ' matching the scene's Z = -EW sign. It adds the
                                        ' half-length along Angle and the offset pair, and
                                        ' subtracts the projected well distance.
                                        TempNS = curPoint.NS + RotateX(tmpLength / 2, 0, CSng(Angle), 0) + tmpx - tmpx1
                                        TempEW = -curPoint.EW + RotateY(tmpLength / 2, 0, CSng(Angle), 0) + tmpy - tmpy1
                                    Else
                                        TempNS = RotateX(tmpLength / 2, 0, CSng(Angle), 0) + CurXSurveys(indexCurrentCurve).TieNS + tmpx
                                        TempEW = RotateY(tmpLength / 2, 0, CSng(Angle), 0) - CurXSurveys(indexCurrentCurve).TieEW + tmpy
                                    End If

                                    Dim Tnew_ns As Double
                                    Dim Tnew_ew As Double
                                    Dim Pnew_ns As Double
                                    Dim Pnew_ew As Double
                                    Dim tmpVSoffset As Double = 0

                                    Dim dblPicNS As Double
                                    Dim dblPicEW As Double
                                    Dim dblPicTH As Double

                                    Dim dblPicHeight As Single = CSng(GeneralModule.dblPicHeight)
                                    Dim dblPicWidth As Single = CSng(GeneralModule.dblPicWidth)

                                    ' Here dblPicNS receives the atan2 angle and dblPicEW the
                                    ' horizontal distance of the picture origin, whatever their
                                    ' names say.
                                    dblPicNS = Math.Atan2(GeneralModule.dblPicEW, GeneralModule.dblPicNS) / DTR
                                    dblPicEW = Math.Sqrt(GeneralModule.dblPicEW * GeneralModule.dblPicEW + GeneralModule.dblPicNS * GeneralModule.dblPicNS)
                                    dblPicTH = GeneralModule.dblPicDirection

                                    Pnew_ns = RotateX(dblPicEW, 0, CSng(dblPicTH), 0)
                                    Pnew_ew = RotateY(dblPicEW, 0, CSng(dblPicTH), 0)

                                    Tnew_ns = RotateX(tmpVSoffset, 0, CSng(Angle + 90.0#), 0)
                                    Tnew_ew = RotateY(tmpVSoffset, 0, CSng(Angle + 90.0#), 0)


                                    ' The picture planes are placed at the picture origin, NS and
                                    ' negated EW, moved half the picture width along the picture
                                    ' direction.
                                    Dim Shift_PIC_NS As Double = GeneralModule.dblPicNS + RotateX(dblPicWidth / 2, 0, CSng(dblPicTH), 0) + Tnew_ns
                                    Dim Shift_PIC_EW As Double = -GeneralModule.dblPicEW + RotateY(dblPicWidth / 2, 0, CSng(dblPicTH), 0) + Tnew_ew

                                    Dim offsetVertical2 As Double = 0
                                    ' Plane 2 is centred vertically at (-MinD - span / 2) * 0.05;
                                    ' MinD 1000 and MaxD 1500 give -62.5.
                                    ' ProcessUpdateTargetPlanes runs between positioning and the
                                    ' fixed rotations.
                                    Plane(2).SetPosition(CSng(TempNS * 0.05), CSng((-Lithology_Data.MinD + offsetVertical2 - dblLength / 2) * 0.05), CSng(TempEW * 0.05))
                                    ProcessUpdateTargetPlanes(Angle)
                                    ' These fixed relative rotations run in order after
                                    ' SetRotation, and changing their order changes the final
                                    ' orientation. Planes 3, 4 and 5 repeat the same sequence.
                                    Plane(2).RotateY(270, True)
                                    Plane(2).RotateX(90, True)
                                    Plane(2).RotateZ(90, True)

                                    ' The split plane is mirrored to the opposite side of the
                                    ' anchor by subtracting twice the offset pair.
                                    If blnShowSplitLithology Then
                                        TempNS -= 2 * tmpx
                                        TempEW -= 2 * tmpy
                                        Plane(3).SetPosition(CSng(TempNS * 0.05), CSng((-Lithology_Data.MinD + offsetVertical2 - dblLength / 2) * 0.05), CSng(TempEW * 0.05))
                                        Plane(3).RotateY(270, True)
                                        Plane(3).RotateX(90, True)
                                        Plane(3).RotateZ(90, True)
                                    End If

                                    ' The picture planes are centred at (-dblPicAbsoluteTVD -
                                    ' height / 2) * 0.05; a TVD of 2000 and a height of 100 give
                                    ' -102.5.
                                    Plane(4).SetPosition(CSng(Shift_PIC_NS * 0.05), CSng((-GeneralModule.dblPicAbsoluteTVD + offsetVertical2 - dblPicHeight / 2) * 0.05), CSng(Shift_PIC_EW * 0.05))
                                    Plane(4).RotateY(270, True)
                                    Plane(4).RotateX(90, True)
                                    Plane(4).RotateZ(90, True)

                                    'Moving Plane(5) for Lookback pictures
                                    Plane(5).SetPosition(CSng(Shift_PIC_NS * 0.05), CSng((-GeneralModule.dblPicAbsoluteTVD + offsetVertical2 - dblPicHeight / 2) * 0.05), CSng(Shift_PIC_EW * 0.05))
                                    ' Plane 5 shares plane 4's pose exactly, so both picture
                                    ' layers overlap.
                                    Plane(5).RotateY(270, True)
                                    Plane(5).RotateX(90, True)
                                    Plane(5).RotateZ(90, True)
                                End If
                            End If


                        End With

                        'Hard line
                        If curHardLineID >= 0 AndAlso XTARGETS.IsContain(curHardLineID) Then
                            ' The hard-line IDs are comma-separated, and the loop stops at Length
                            ' - 2, so the last split element is never read. A list such as "3,7,"
                            ' yields 3 and 7 and skips the empty tail.
                            Dim Hlineids() As String = DataModule.HardLinesIDs.Split(","c)
                            If Hlineids.Length > 0 Then
                                For ix As Integer = 0 To Hlineids.Length - 2
                                    Dim tmpTargetmesh As TVMesh = XTARGETS(Hlineids(ix)).TargetMesh
                                    Dim tmpInfoTarget As Dataset_Target.TARGETSRow = XTARGETS(Hlineids(ix)).TargetInfo
                                    ' Targets whose row is deleted or detached, or that have no
                                    ' mesh, are left alone.
                                    If Not (tmpTargetmesh Is Nothing) AndAlso XTARGETS(Hlineids(ix)).TargetInfo.RowState <> DataRowState.Deleted AndAlso XTARGETS(Hlineids(ix)).TargetInfo.RowState <> DataRowState.Detached Then
                                        If (DataModule.blnShow3DObjectForHardLine) Then
                                            If tmpInfoTarget.Visible Then
                                                XTARGETS(Hlineids(ix)).TargetMesh.Enable(True)
                                                Dim hlPosition As DxVBLibA.D3DVECTOR = XTARGETS(Hlineids(ix)).TargetMesh.GetPosition
                                                ' When movable TVD is on, the hard line keeps its x
                                                ' and z and follows the look-at height plus
                                                ' (TVD_Offset + Thickness / 2) * 0.05. An offset of
                                                ' 10 with a thickness of 20 lifts it by 1.0.
                                                If DataModule.blnMovableTVDForHardLine Then XTARGETS(Hlineids(ix)).TargetMesh.SetPosition(hlPosition.x, CSng(lookAtY + (tmpInfoTarget.TVD_Offset + tmpInfoTarget.Thickness / 2) * 0.05), hlPosition.z)
                                            End If
                                        Else
                                            If tmpInfoTarget.Visible Then
                                                XTARGETS(Hlineids(ix)).TargetMesh.Enable(False)
                                            End If
                                        End If
                                    End If
                                    tmpInfoTarget = Nothing
                                Next ix
                            End If
                        End If
                        'Process for Survey Uncertainty
                        PositionEllipsoid(indexCurrentCurve, indexCurrentStation, currentMD, curIndexCurveType, Show3DAxes, 0, blnShowEllipsoidHL, blnShowEllipsoidNE, blnShowEllipsoid3D, lookAtX, lookAtY, lookAtZ, Nothing, Nothing)
                        ' The eigenvector arrows are shown only when both the 3D ellipsoid and the
                        ' axes are on. Only the first arrow is checked for Nothing before all
                        ' three are touched.
                        If SF_ArrowHeads.EigenVectors(0) IsNot Nothing Then
                            For KK As Integer = 0 To 2
                                SF_ArrowHeads.EigenVectors(KK).Enable(blnShowEllipsoid3D And Show3DAxes)
                            Next KK
                        End If
                        ' The sight plane follows the look-at point only when every proximity
                        ' display flag is set and true-distance records exist.
                        If ShowLDEllipses AndAlso blnCalculateProximity AndAlso blnTrueProximity AndAlso Proximity.TrueDistRecs IsNot Nothing Then
                            If ShowSightPlane Then
                                If DataModule.SPPlane IsNot Nothing Then DataModule.SPPlane.SetPosition(lookAtX, lookAtY, lookAtZ)
                            End If
                        End If
                    End If
            End Select
            ' While the mouse is held, the drag rotation speed is 0.00003333 times the frame
            ' factor; a factor of 30 gives about 0.001 per mouse unit. When the projection handle
            ' is grabbed, the speed is 0, so dragging moves the handle, not the camera.
            If MouseDownFlag Then
                Select Case blnProHandle
                    Case False
                        sngRotSpeed = CSng(0.00003333 * gauges_magnification_factor)
                    Case True
                        Select Case tmpCurveType
                            Case Else
                                sngRotSpeed = 0
                        End Select
                End Select
            Else

                ' With the mouse up and the picture not wheeling, the projection targets are
                ' reconciled with the handle position.
                If blnPic0MouseWheel = False Then
                    'Out of wheel process
                    blnMouseWheeling = False
                    ' Outside NAV, the handle position comes from Plane(1) and ProHandle, or from
                    ' the TP handle; if the TP handle cannot be read, the frame ends here.
                    If intViewer <> TypeUsage.NAV Then
                        If Not (ClassProjection Is Nothing) Then
                            If blnTPHandle = False Then
                                tmpVector3 = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                            Else
                                If GetTPHandlePosition(tmpVector3) = False Then Exit Sub
                            End If
                            ' A target value of -2 marks waypoint mode, and Target_1 is checked
                            ' before Target_2. Scene positions are turned back into data values
                            ' and compared to 2 decimals; any mismatch releases the waypoint
                            ' through SetWayPointAsTarget with False.
                            If ClassProjection.Target_1 = -2 Then
                                If blnNormalSight Then
                                    ' Normal sight compares TVD only: -y / 0.05 + RefTVDToMSL, so
                                    ' a y of -150 with a reference of 50 gives 3050. Otherwise NS
                                    ' (x / 0.05) and EW (-z / 0.05) are compared.
                                    If Math.Round(ClassProjection.Tar1TVD, 2) <> Math.Round((-tmpVector3.y / 0.05 + CurProject.RefTVDToMSL), 2) Then SetWayPointAsTarget1(False)
                                Else
                                    If Math.Round(ClassProjection.Tar1NS, 2) <> Math.Round((tmpVector3.x / 0.05), 2) OrElse Not (Math.Round(ClassProjection.Tar1EW, 2) = Math.Round((-tmpVector3.z / 0.05), 2)) Then
                                        SetWayPointAsTarget1(False)
                                    End If
                                End If
                            ElseIf ClassProjection.Target_2 = -2 Then
                                If blnNormalSight Then
                                    If Math.Round(ClassProjection.Tar2TVD, 2) <> Math.Round((-tmpVector3.y / 0.05 + CurProject.RefTVDToMSL), 2) Then SetWayPointAsTarget2(False)
                                Else
                                    If Math.Round(ClassProjection.Tar2NS, 2) <> Math.Round((tmpVector3.x / 0.05), 2) OrElse Not (Math.Round(ClassProjection.Tar2EW, 2) = Math.Round((-tmpVector3.z / 0.05), 2)) Then
                                        SetWayPointAsTarget2(False)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' In NAV, nothing is redone while the MD recorded at the last stop equals
                        ' APMDonPlan. The value -9999.95 marks that no MD has been recorded yet.
                        If PreMDWhenMouseStopWheeling = APMDonPlan Then
                            'Do nothing
                        Else
                            If ClassProjection IsNot Nothing Then
                                ' The previous inclination and azimuth keep the -9999.95 marker
                                ' unless the DD projection path below fills them.
                                Dim tmpPre_Inc As Double = -9999.95
                                Dim tmpPre_Azm As Double = -9999.95
                                If blnTPHandle = False Then
                                    If (intViewer = TypeUsage.Field) OrElse (intViewer = TypeUsage.RTViewer) Then
                                        tmpVector4 = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                                    Else
                                        ' For a DD projection, Plane(1) is moved and oriented at
                                        ' APMDonPlan on the proposal before the handle position is
                                        ' read. The handle is therefore measured against the plan
                                        ' point with the same threshold rule as the sight planes.
                                        If WorkingOnDDProjection Then
                                            Dim iIndex As Integer = 0
                                            Dim tmpPt As InfoStation
                                            tmpPt.Surv = CurXSurveys(indexProposalCurve)
                                            CalculateCurrentNED(True, APMDonPlan, iIndex, tmpPt, CurXSurveys(indexProposalCurve).XSurvey, tmpPt.Surv, True)
                                            tmpPre_Inc = tmpPt.Inc
                                            tmpPre_Azm = tmpPt.Azm
                                            Dim NS As Double = tmpPt.NS * 0.05
                                            Dim TVD As Double = -(tmpPt.TVD - tmpPt.Surv.RefTVDtosubsea) * 0.05
                                            Dim EW As Double = -tmpPt.EW * 0.05
                                            Plane(1).SetPosition(CSng(NS), CSng(TVD), CSng(EW))
                                            If tmpPt.Inc <= MagnetictoHighSide Then
                                                Plane(1).SetRotation(0, 0, 0)
                                            Else
                                                Plane(1).SetRotation(0, CSng(tmpPt.Azm), CSng(tmpPt.Inc))
                                            End If
                                            Plane(1).RotateY(270, True)
                                            tmpVector4 = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                                        Else
                                            tmpVector4 = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                                        End If
                                    End If
                                Else
                                    If GetTPHandlePosition(tmpVector4) = False Then Exit Sub
                                End If
                                ' In NAV with a DD projection, the aligned mode sets the
                                ' horizontal part to user control and the aligned part to auto. It
                                ' copies the AP parameters and sets Target_1 to -2 so the aligned
                                ' shot below runs; the NBR mode reverses the two flags. Without a
                                ' DD projection, both checkboxes and flags are cleared, and errors
                                ' are logged without stopping the frame.
                                If intViewer = TypeUsage.NAV Then
                                    Try
                                        If WorkingOnDDProjection Then
                                            If UseNBRProj = False Then
                                                ClassProjection.HorzAutoFlag = 0           '1 = Auto controlled. = 0 User Controled.
                                                ClassProjection.AlignAutoFlag = 1          '1 = Auto controlled. = 0 User Controled.
                                                ClassProjection.AlignDLS1Proj = APDLS1
                                                ClassProjection.AlignDLS2Proj = APDLS2
                                                ClassProjection.AlignExtensionBefore = APExtBefore
                                                ClassProjection.AlignExtensionAfter = APExtAfter
                                                ClassProjection.AlignIncProj = APIncAtTarg1
                                                ClassProjection.AlignAZMProj = APAzmatTarg1
                                                ClassProjection.Target_1 = -2
                                                ClassProjection.AlignTargetUpDown = APUpDownAtTarg1
                                                ClassProjection.AlignTargetLeftRight = APLeftRightAtTarg1
                                            Else
                                                ClassProjection.AlignAutoFlag = 0          '1 = Auto controlled. = 0 User Controled.
                                                ClassProjection.HorzAutoFlag = 1           '1 = Auto controlled. = 0 User Controled.
                                            End If

                                        Else
                                            chkAlignedAutoCalc2.Checked = False
                                            ClassProjection.AlignAutoFlag = 0          '1 = Auto controlled. = 0 User Controled.
                                            chkHorizontalAutoCalc2.Checked = False
                                            ClassProjection.HorzAutoFlag = 0          '1 = Auto controlled. = 0 User Controled.
                                        End If
                                    Catch ex As Exception
                                        LogException(ex, "", "")
                                    End Try

                                End If
                                ' Each shot below runs only while the stop marker is -9999.95, and
                                ' afterwards the marker is set to APMDonPlan. Together with the
                                ' earlier equality check, this makes one shot per wheel stop.
                                If ClassProjection.Target_1 = -2 Then
                                    If intViewer = TypeUsage.NAV Then
                                        If WorkingOnDDProjection Then
                                            If UseNBRProj = False Then
                                                If PreMDWhenMouseStopWheeling = -9999.95 Then
                                                    ShootAP_AlignedProjection(tmpVector4, tmpPre_Inc, tmpPre_Azm)
                                                    PreMDWhenMouseStopWheeling = APMDonPlan
                                                End If
                                            Else
                                                ' The NBR projection needs a plane TVD, an
                                                ' inclination, an azimuth and a strike, taken either
                                                ' from a proposal station or from the stored
                                                ' horizontal plane.
                                                If PreMDWhenMouseStopWheeling = -9999.95 Then
                                                    Try
                                                        Dim tmpTVD As Double = -9999.95
                                                        Dim tmpInc As Object
                                                        Dim tmpAzm As Object
                                                        Dim tmpStrike As Object
                                                        ' When the plane lies at or above the tie TVD, the
                                                        ' up/down offset is cleared. The plane is then
                                                        ' rebuilt from the first proposal station deeper
                                                        ' than curNavHoleDepth whose DLS is below 0.01.
                                                        If ClassProjection.HorzRKBTVDProj <= (APTieTVD - CurXSurveys(indexWorkCurve).RefTVDtosubsea) Then
                                                            AP_UpdownTVDPlane = 0.0#
                                                            frmDDProjection.txtUp.Text = "0.0"
                                                            frmDDProjection.txtDown.Text = "0.0"
                                                            Dim tmpIndex As Integer = -1
                                                            For IX As Integer = 0 To CurXSurveys(indexProposalCurve).XSurvey.Count - 1
                                                                Dim tmpValue As Double = CurXSurveys(indexProposalCurve).XSurvey(IX).MD
                                                                If tmpValue > curNavHoleDepth Then
                                                                    If CurXSurveys(indexProposalCurve).XSurvey(IX).DLS < 0.01 Then
                                                                        tmpIndex = IX
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next IX
                                                            ' If no such station exists, the frame ends without
                                                            ' shooting or moving the camera.
                                                            If tmpIndex = -1 Then Exit Sub
                                                            With CurXSurveys(indexProposalCurve).XSurvey(tmpIndex)
                                                                Call GetParametersForTargetPlane(.TVD - CurXSurveys(indexProposalCurve).RefTVDtosubsea, .Cl, .Cldir, .Inc, .Azm, AP_Actual_Sight, tmpTVD)

                                                                ClassProjection.HorzRKBTVDProj = tmpTVD
                                                                AP_SubseaTVDPlane = tmpTVD
                                                                AP_MDonProposalToBuildPlane = .MD
                                                                frmDDProjection.txtMDonPlan.Text = Format(AP_MDonProposalToBuildPlane, "0.00")
                                                                ' The inclination is stored as 90 minus the
                                                                ' station's; a station at 88 gives 2. Azimuth and
                                                                ' strike both take the station azimuth.
                                                                tmpInc = 90.0# - .Inc
                                                                tmpAzm = .Azm
                                                                tmpStrike = .Azm
                                                            End With
                                                        Else
                                                            If ClassProjection.HorzRKBTVDProj <= (APTieTVD - CurXSurveys(indexWorkCurve).RefTVDtosubsea) Then ClassProjection.HorzRKBTVDProj = APTieTVD - CurXSurveys(indexWorkCurve).RefTVDtosubsea + 1.0
                                                            tmpTVD = ClassProjection.HorzRKBTVDProj
                                                            tmpInc = ClassProjection.HorzMaxDipProj
                                                            tmpAzm = ClassProjection.HorzMaxDipDir
                                                            tmpStrike = ClassProjection.HorzStrikeDir
                                                        End If
                                                        ShootAP_NBRProjection(tmpTVD, tmpInc, tmpAzm, tmpStrike)
                                                        'Force APMDonPlan to APMD from function
                                                        PreMDWhenMouseStopWheeling = APMDonPlan
                                                    Catch ex As Exception
                                                        LogException(ex, "", "")
                                                    End Try
                                                End If
                                            End If
                                        End If
                                    Else
                                        SetWayPointAsTarget1(False)
                                    End If
                                ElseIf ClassProjection.Target_2 = -2 Then
                                    If blnNormalSight Then
                                        If Math.Round(ClassProjection.Tar2TVD, 2) <> Math.Round((-tmpVector4.y / 0.05 + CurProject.RefTVDToMSL), 2) Then
                                            SetWayPointAsTarget2(False)
                                        End If
                                    Else
                                        If Math.Round(ClassProjection.Tar2NS, 2) <> Math.Round((tmpVector4.x / 0.05), 2) OrElse Not (Math.Round(ClassProjection.Tar2EW, 2) = Math.Round((-tmpVector4.z / 0.05), 2)) Then
                                            SetWayPointAsTarget2(False)
                                        End If
                                    End If
                                End If
                                ' The DD projection form is refreshed from the projection's
                                ' current values. Errors are logged so the camera update still
                                ' runs.
                                If intViewer = TypeUsage.NAV Then
                                    Try
                                        If WorkingOnDDProjection Then
                                            If UseNBRProj = False Then
                                                With frmDDProjection
                                                    ' On the proposal, the plan MD box shows currentMD
                                                    ' only once it is more than 100 past the hold MD, or
                                                    ' the tie MD when no hold MD is set. Off the
                                                    ' proposal, it shows APMDonPlan.
                                                    If indexCurrentCurve = indexProposalCurve Then
                                                        If APHoldToMD <> -9999.95 Then
                                                            If currentMD > APHoldToMD + 100.0# Then
                                                                .txtMDonPlan.Text = Format(currentMD, "0.00")
                                                            End If
                                                        Else
                                                            If APTieMD > 0.0 AndAlso currentMD > APTieMD + 100.0# Then
                                                                .txtMDonPlan.Text = Format(currentMD, "0.00")
                                                            End If
                                                        End If
                                                    Else
                                                        .txtMDonPlan.Text = Format(APMDonPlan, "0.00")
                                                    End If
                                                    ' The target-point MD is the last station of
                                                    ' projection slot 6 with DLS above 0.001, searched
                                                    ' from the end. It is shown only when that index is
                                                    ' at least 1.
                                                    Dim tmpDLSIndex As Integer = -1
                                                    If curXProjections(6) IsNot Nothing AndAlso curXProjections(6).XSurvey.Count > 2 Then
                                                        For it As Integer = curXProjections(6).XSurvey.Count - 1 To 0 Step -1
                                                            If curXProjections(6).XSurvey(it).DLS > 0.001 Then
                                                                tmpDLSIndex = it
                                                                Exit For
                                                            End If
                                                        Next it
                                                    End If
                                                    If tmpDLSIndex >= 1 Then
                                                        .txtMDofTarPt.Text = Format(curXProjections(6).XSurvey(tmpDLSIndex).MD, "0.00")
                                                        .txtTVD_Plane.Text = "-"
                                                    Else
                                                        .txtMDofTarPt.Text = "-"
                                                        .txtTVD_Plane.Text = "-"
                                                    End If


                                                    .txtAPDLS1.Text = Format(ClassProjection.AlignDLS1Proj, "0.00")
                                                    .txtAPTangent.Text = Format(ClassProjection.AlignTangent, "0.00")
                                                    .txtAPDLS2.Text = Format(ClassProjection.AlignDLS2Proj, "0.00")
                                                    .txtAPExtendBefore.Text = ClassProjection.AlignExtensionBefore
                                                    .txtAPInc.Text = Format(ClassProjection.AlignIncProj, "0.00")
                                                    .txtAPAzm.Text = Format(ClassProjection.AlignAZMProj, "0.00")

                                                    ' Signed offsets are split into two boxes; -12.34
                                                    ' shows Up 0.0 and Down 12.3, and Right/Left are
                                                    ' split the same way.
                                                    If ClassProjection.AlignTargetUpDown >= 0.0# Then
                                                        .txtUp.Text = Format(ClassProjection.AlignTargetUpDown, "0.0")
                                                        .txtDown.Text = "0.0"
                                                    Else
                                                        .txtUp.Text = "0.0"
                                                        .txtDown.Text = Format(System.Math.Abs(ClassProjection.AlignTargetUpDown), "0.0")
                                                    End If
                                                    If ClassProjection.AlignTargetLeftRight >= 0.0# Then
                                                        .txtRight.Text = Format(ClassProjection.AlignTargetLeftRight, "0.0")
                                                        .txtLeft.Text = "0.0"
                                                    Else
                                                        .txtRight.Text = "0.0"
                                                        .txtLeft.Text = Format(System.Math.Abs(ClassProjection.AlignTargetLeftRight), "0.0")
                                                    End If


                                                    .txtAPExtendAfter.Text = ClassProjection.AlignExtensionAfter
                                                    CheckDLS1andDLS2WithMotorYield(.txtAPDLS1, .txtAPDLS2, .txtMYInput, Me.txtMYInput)

                                                End With
                                            Else
                                            End If
                                        End If
                                    Catch ex As Exception
                                        LogException(ex, "", "")
                                    End Try
                                End If

                            End If
                        End If
                        ' In NAV with a DD projection on the work curve, the current APMDonPlan is
                        ' recorded, so the wheel-stop path treats it as already handled.
                        If indexCurrentCurve = indexWorkCurve Then
                            If intViewer = TypeUsage.NAV AndAlso WorkingOnDDProjection Then
                                PreMDWhenMouseStopWheeling = APMDonPlan
                            End If
                        End If
                    End If

                Else

                End If
            End If

            ' Mouse drag moves both orbit angles by delta times speed; a delta of 50 at 0.001
            ' turns 0.05 radians. Only the horizontal angle wraps into 0 to 2 pi; the vertical
            ' angle is not limited here.
            If tmpMouseB1 <> 0 And flagPicture0Focus Then
                sngAngle += tmpMouseX * sngRotSpeed
                ' The horizontal angle wraps only once, which is enough while a single step stays
                ' under 2 pi.
                If sngAngle > 2 * Math.PI Then sngAngle -= 2 * Math.PI
                If sngAngle < 0 Then sngAngle += 2 * Math.PI

                sngVerAngle += tmpMouseY * sngRotSpeed
                If blnGetViewAfterLookAtTarget Then blnGetViewAfterLookAtTarget = False

            Else
                ' In high-side mode, the camera follows the well orientation plus the user's
                ' deltas. The first frame after looking at a target only clears that flag and the
                ' context menu, so the target view holds for that frame.
                If blnHighSide Then
                    If blnGetViewAfterLookAtTarget Then
                        blnGetViewAfterLookAtTarget = False
                        Picture0.ContextMenu = Nothing
                    Else
                        ' At or below the MagnetictoHighSide inclination, azimuth and inclination
                        ' count as 0, and only the deltas turn the view. DTR converts the values
                        ' into the radian angles that Math.Sin and Math.Cos use below.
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


            ' The camera sits on a sphere of radius sngRadius about the look-at point, with the
            ' vertical angle measured from the +Y axis. Radius 10, horizontal angle 0 and vertical
            ' angle pi/2 put it at the look-at point plus 10 on Z.
            sngX = CSng(lookAtX + sngRadius * Math.Sin(sngAngle) * Math.Sin(sngVerAngle))
            sngY = CSng(lookAtY + sngRadius * Math.Cos(sngVerAngle))
            sngZ = CSng(lookAtZ + sngRadius * Math.Cos(sngAngle) * Math.Sin(sngVerAngle))

        Catch ex As Exception
            ' Any exception in the frame is logged, and in DebugMode it is also shown with its
            ' stack trace.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Check_Movement")
        Finally
        End Try
    End Sub

#End Region 'Main Procedures


End Class
