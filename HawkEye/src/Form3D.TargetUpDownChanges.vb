' Applies a change from one of the target-editing NumericUpDown controls to the selected target in
' the 3D view. A single entry point dispatches on the control's name. It writes the new value into
' both CurTarget and the target's TARGETSRow, then rescales, rebuilds or re-derives whatever
' depends on that field. Unless a case marks the scene as already refreshed, the mesh is then
' repositioned from the row's NS, TVD and EW plus three offset vectors, and its label and server
' copy are updated. The scene is always re-rendered afterwards. The shared
' ModifyingTargetHorizontal flag blocks re-entry while a case writes to sibling updowns.
Imports TrueVision3D
Imports DxVBLibA
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls
Imports Xceed.SmartUI.Controls.TreeView
Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Handles one updown change for the target at IndTarget. All early exits before the Try leave
    ''' shared flags untouched, while exits inside the Try still pass through Finally.
    ''' </summary>
    Public Sub ProcessTargetUpdownControls(ByVal sender As NumericUpDown)
        ' Updowns edited from the target list are handled by a separate routine, so none of the
        ' scene logic below runs for them.
        If IsFromTargetList Then
            Me.ProcessTargUpdownForTargetList(sender)
            Exit Sub
        End If
        ' These guards return while another operation is filling or adjusting the edit controls,
        ' so programmatic value loads are not treated as user edits.
        If blnWorkingWithSideBofTargetPlane Then Exit Sub
        If blnFillingEditTargetGroup Then Exit Sub
        If blnChangingRadTarSubsea Then Exit Sub
        '+++ Jan 18, 2013, for checking to avoid calculating EW/NS if FillEditTargGroup is running
        If sender.ReadOnly Then Exit Sub
        ' Re-entry guard: the NS, EW, closure and closure-direction cases set this flag before
        ' writing to sibling updowns. Any nested call caused by those writes stops here, before
        ' the Try, so it cannot clear the outer call's flag in Finally.
        If ModifyingTargetHorizontal Then Exit Sub
        curUpdownControl = sender
        ' Scale from project length units to scene units, used for positions and mesh sizes alike.
        ' For example, a 1000 unit offset becomes 50 scene units.
        Dim targSF As Single = 0.05
        Dim TARGmesh As New TVMesh
        TARGmesh = XTARGETS(IndTarget).TargetMesh

        Dim ABVec As New D3DVECTOR
        Dim DE, XY As D3DVECTOR
        Dim XYZ, ScaleOfMesh As D3DVECTOR
        Dim regTargCond As Integer
        Dim Easting, Northing As Double
        Try
            If TARGmesh Is Nothing Then Exit Sub
            If XTARGETS(IndTarget).TargetInfo Is Nothing Then Exit Sub
            If blnMouseWheelingForLITH Then Exit Sub
            ' The current scale is captured first so that cases resizing one axis can keep the
            ' other two axes unchanged.
            ScaleOfMesh = TARGmesh.GetMeshScale
            Dim targetRow As Dataset_Target.TARGETSRow
            targetRow = XTARGETS(IndTarget).TargetInfo
            ' Scene axes are x = north, y = up (negative depth) and z = negative east. For
            ' example, NS 1000, TVD 2000 and EW 500 give (50, -100, -25).
            XYZ.x = targetRow.NS * targSF
            XYZ.y = (-targetRow.TVD) * targSF
            XYZ.z = (-targetRow.EW) * targSF

            ' Three offset vectors are computed up front from the current target so that every
            ' case can reuse them in the final positioning. ABVec is the TVD offset along the dip.
            ' DE is the Y offset at dip + 90. XY is the lateral X offset. Cases that change one of
            ' these inputs recompute only the matching vector.
            Call GetAlongHole(CurTarget.TVD_Offset * targSF, CurTarget.RKB_Direction * DTR,
                                CurTarget.RKB_Dip * DTR, ABVec.x, ABVec.y, ABVec.z)
            Call GetAlongHole(CurTarget.YOffset * targSF, CurTarget.RKB_Direction * DTR,
                                    (CurTarget.RKB_Dip + 90) * DTR, DE.x, DE.y, DE.z)
            Call GetLateral(CurTarget.XOffset * targSF, CurTarget.RKB_Direction * DTR,
                            CurTarget.RKB_Dip * DTR, XY.x, XY.y, XY.z)
            EASTREFERENCE = CurProject.OriginEasting
            NORTHREFERENCE = CurProject.OriginNorthing
            ' When a case sets this to True, the repositioning block after the Select is skipped.
            ' Rendering still runs.
            Dim bRefreshed As Boolean = False
            Select Case sender.Name.ToString.ToUpper
                Case "TVDUPDOWN"
                    Dim dblTVD As Double
                    '+++ Dec 11, 2015. Checking radio button instead of checking target subsea of not
                    '                  because target subsea being false but the selection is rkb
                    If radTarSubsea.Checked Then
                        If CurTarget.Shape = "LITH" AndAlso CurTarget.TargetType = "PLANE" Then
                            dblTVD = sender.Value
                        Else
                            dblTVD = sender.Value
                        End If

                    ElseIf CurProject.RefTVDType = 0 Then
                        If CurTarget.Shape = "LITH" AndAlso CurTarget.TargetType = "PLANE" Then
                            dblTVD = sender.Value - CurProject.RefTVDToMSL
                        Else
                            dblTVD = sender.Value - CurProject.RefTVDToMSL
                        End If

                    Else
                        If CurTarget.Shape = "LITH" AndAlso CurTarget.TargetType = "PLANE" Then
                            dblTVD = sender.Value - StructAndSlotToMSL
                        Else
                            dblTVD = sender.Value - StructAndSlotToMSL
                        End If
                    End If
                    ' Worked example with RefTVDToMSL 25 and reference type 0: an entered value of
                    ' 1025 gives dblTVD 1000, and RKB_TVD is stored as 1025.
                    targetRow.RKB_TVD = dblTVD + CurProject.RefTVDToMSL
                    ' For lithology targets, the formation search gets both the new depth and the
                    ' previous depth held in sender.Tag. Tag is overwritten only after this block.
                    ' Non-plane lithology sets bRefreshed so the generic repositioning is skipped.
                    If CurTarget.Shape = "LITH" AndAlso Not blnMouseWheelingForLITH Then
                        If CurTarget.TargetType = "PLANE" Then
                            bRefreshed = False
                        Else
                            bRefreshed = True
                        End If

                        Search3DFormation(CurTarget.Name, dblTVD, CurTarget.RKB_Dip, CurTarget.RKB_Direction, CDbl(sender.Tag),
                                          CurTarget.RKB_Dip, CurTarget.RKB_Direction, "")
                        GeneralModule.Lithology_Data.SearchAndUpdateLithology(CurTarget.Name,
                                                                              dblTVD,
                                                                              CurTarget.RKB_Dip,
                                                                              CurTarget.RKB_Direction)

                        UpdateLithologyDynamic()
                        If CurTarget.TargetType = "PLANE" Then
                            GeneralModule.Lithology_Data.UpdateTextureForPlaneTargets()
                        End If

                    End If
                    CurTarget.TVD = dblTVD
                    targetRow.TVD = dblTVD
                    ' Tag keeps the last applied value, so the next change can pass it as the old
                    ' depth.
                    sender.Tag = dblTVD
                    If Not blnMouseWheelingForTargets Then
                        ' Tree keys are built as "STR" plus the structure id and "SLO" plus the
                        ' slot number. A slot of 0 means the target sits directly under its
                        ' structure node, so sorting happens there.
                        Dim parentNode As Node = currentFillNode.Items("STR" & targetRow.Struct_ID)
                        Dim intSlot As Integer = targetRow.SLOT_Assigned
                        If intSlot <> 0 Then
                            Dim slotNode As Node = parentNode.Items("SLO" & intSlot)
                            SortTargetNodes(slotNode, XTARGETS.Count, IndTarget, intSlot, True)
                        Else
                            SortTargetNodes(parentNode, XTARGETS.Count, IndTarget, targetRow.Struct_ID, True)
                        End If
                        '+++ Oct 25, 2014: refresh targ name on CHBOX after target moved
                        Select Case targetRow.TARGETTYPE
                            Case "PLANE", "LITHOLOGY"
                                GetContentForTPCheckBox(IndTarget, XTARGETS(IndTarget).TargetInfo)
                            Case Else
                                Select Case targetRow.SHAPE
                                    Case "HARD LINE", "LEASE LINE"
                                        chkBoxTargets(IndTarget).Text = targetRow.NAME
                                    Case Else
                                        Dim strOption As String = ""
                                        If targetRow.Subsea = 0 Then
                                            strOption = strSubseaDepth & Format(targetRow.TVD, "0.00")
                                        Else
                                            strOption = strRKBTVD & Format(targetRow.TVD + CurProject.RefTVDToMSL, "0.00")
                                        End If

                                        chkBoxTargets(IndTarget).Text = targetRow.NAME & " (" & strOption & ")"
                                End Select
                        End Select

                    End If
                    ' Plan-curve updates are skipped during mouse-wheel scrolling and run only for
                    ' discrete edits.
                    If blnMouseWheelingForTargets = False Then  'MUST be here
                        ProcessTarCoorChangedForPlanCurve(CurTarget.Targ_Id)
                    End If
                Case "NSUPDOWN"
                    ' Set before writing the closure updowns below, so their change events return
                    ' at the re-entry guard. Finally clears the flag, including when validation
                    ' exits early.
                    ModifyingTargetHorizontal = True
                    Dim strResult As String = ""
                    '+++ Jan 5, 2019
                    If Not ValidUpdownControl(sender, strResult) Then Exit Sub
                    CurTarget.LocalNS = sender.Value
                    targetRow.NS = sender.Value
                    ' CalcVS receives the local EW and NS values along with the closure fields.
                    ' The closure direction and distance read back here are then shown in their
                    ' updowns.
                    CalcVS(CurTarget.LocalEW, CurTarget.LocalNS, CurTarget.Closure, CurTarget.ClDir)
                    Cl_DirUpdown.Value = CurTarget.ClDir
                    ClosureUpdown.Value = CurTarget.Closure
                    GetValuesForTargetHorizontal()
                    If blnMouseWheelingForTargets = False Then  'MUST be here
                        ProcessTarCoorChangedForPlanCurve(CurTarget.Targ_Id)
                    End If
                Case "EWUPDOWN"
                    ModifyingTargetHorizontal = True
                    Dim strResult As String = ""
                    If Not ValidUpdownControl(sender, strResult) Then Exit Sub
                    CurTarget.LocalEW = sender.Value
                    targetRow.EW = sender.Value
                    CalcVS(CurTarget.LocalEW, CurTarget.LocalNS, CurTarget.Closure, CurTarget.ClDir)
                    Cl_DirUpdown.Value = CurTarget.ClDir
                    ClosureUpdown.Value = CurTarget.Closure
                    GetValuesForTargetHorizontal()
                    If blnMouseWheelingForTargets = False Then  'MUST be here
                        ProcessTarCoorChangedForPlanCurve(CurTarget.Targ_Id)
                    End If
                ' The reverse of the NS/EW path: closure direction and distance are turned back
                ' into local EW/NS through GetXYCoordinates. Those values are pushed to the NS and
                ' EW updowns, which are guarded against re-entry. Grid easting and northing are
                ' then derived from them. This case does not call the plan-curve update.
                Case "CL_DIRUPDOWN"
                    ModifyingTargetHorizontal = True
                    CurTarget.ClDir = sender.Value
                    targetRow.Field12 = sender.Value
                    GetXYCoordinates(CurTarget.ClDir, CurTarget.Closure, 1, 0, 0,
                                        CurTarget.LocalEW, CurTarget.LocalNS)
                    NSUpdown.Value = CurTarget.LocalNS
                    EWUpDown.Value = CurTarget.LocalEW
                    targetRow.NS = CurTarget.LocalNS : targetRow.EW = CurTarget.LocalEW
                    GetGridCoordinatesForTarget(CurTarget.LocalEW, CurTarget.LocalNS, CurTarget.Easting, CurTarget.Northing)
                    GetTargetEastingNorthing(CurTarget.Easting, CurTarget.Northing)
                    targetRow.Easting = CurTarget.Easting : targetRow.Northing = CurTarget.Northing
                Case "CLOSUREUPDOWN"
                    ModifyingTargetHorizontal = True
                    CurTarget.Closure = sender.Value
                    targetRow.Field13 = sender.Value
                    GetXYCoordinates(CurTarget.ClDir, CurTarget.Closure, 1, 0, 0,
                                        CurTarget.LocalEW, CurTarget.LocalNS)
                    NSUpdown.Value = CurTarget.LocalNS
                    EWUpDown.Value = CurTarget.LocalEW
                    targetRow.NS = CurTarget.LocalNS : targetRow.EW = CurTarget.LocalEW
                    GetGridCoordinatesForTarget(CurTarget.LocalEW, CurTarget.LocalNS, CurTarget.Easting, CurTarget.Northing)
                    GetTargetEastingNorthing(CurTarget.Easting, CurTarget.Northing)
                    targetRow.Easting = CurTarget.Easting : targetRow.Northing = CurTarget.Northing
                Case "DIAMETERUPDOWN"
                    ' The diameter scales both horizontal mesh axes and keeps the vertical scale.
                    ' For example, a diameter of 200 gives 10 scene units on x and z.
                    CurTarget.Diameter = DiameterUpDown.Value
                    TARGmesh.ScaleMesh(DiameterUpDown.Value * targSF, ScaleOfMesh.y, DiameterUpDown.Value * targSF)
                    targetRow.Circle_Diameter = sender.Value
                Case "ROTATIONUPDOWN"
                    ' The rotation value is stored as WallThickness and Field5. The hard-line mesh
                    ' is rebuilt only for line targets when the change did not come from the mouse
                    ' wheel. Otherwise the method returns before rendering, and Finally still
                    ' clears the re-entry flag.
                    CurTarget.WallThickness = sender.Value
                    targetRow.Field5 = sender.Value
                    Dim blnIsCreating As Boolean = blnIsLine AndAlso Not blnRotationUpdownMouseWheelActive
                    If blnIsCreating Then
                        CreateHardLine(XTARGETS(IndTarget).TargetMesh, XTARGETS(IndTarget).PointsTable, CurTarget.WallThickness, targetRow.Polysides, CurTarget.IsInner, False)
                        XTARGETS(IndTarget).PolySides = targetRow.Polysides
                    Else
                        Exit Sub
                    End If
                Case "THICKNESSUPDOWN"
                    ' Only the vertical axis follows the thickness. The horizontal scale captured
                    ' earlier is kept.
                    TARGmesh.ScaleMesh(ScaleOfMesh.x, ThicknessUpDown.Value * targSF, ScaleOfMesh.z)
                    CurTarget.Thickness = ThicknessUpDown.Value
                    targetRow.Thickness = sender.Value
                Case "SIDEAUPDOWN"
                    ' Minimum sizes depend on LENUNIT: 100 or 30 for plane and lithology targets,
                    ' and 1 or 0.3 for other targets. Plane and lithology targets also cap Side A
                    ' at Side B, with a message.
                    Select Case CurTarget.TargetType
                        Case "PLANE", "LITHOLOGY"
                            If SideAUpDown.Value < IIf(LENUNIT, 100, 30) Then
                                SideAUpDown.Value = IIf(LENUNIT, 100, 30)
                            End If
                            If SideAUpDown.Value > SideBUpDown.Value Then
                                MessageBox.Show("Side A should not be greater than side B.")
                                SideAUpDown.Value = SideBUpDown.Value
                            End If
                        Case Else
                            If SideAUpDown.Value < IIf(LENUNIT, 1, 0.3) Then
                                SideAUpDown.Value = IIf(LENUNIT, 1, 0.3)
                            End If
                    End Select

                    ' Square and circle targets scale both horizontal axes from Side A. Other
                    ' shapes scale only z.
                    Select Case CurTarget.Shape
                        Case "SQUARE", "CIRCLE"
                            TARGmesh.ScaleMesh(SideAUpDown.Value * targSF, ScaleOfMesh.y, SideAUpDown.Value * targSF)
                        Case Else
                            TARGmesh.ScaleMesh(ScaleOfMesh.x, ScaleOfMesh.y, SideAUpDown.Value * targSF)
                    End Select
                    CurTarget.Side_A = SideAUpDown.Value
                    targetRow.Side_A = sender.Value
                    If CurTarget.TargetType = "PLANE" Then
                        BuildTextureForPlaneTarget(targetRow.TARG_ID, targetRow.Side_B, -99999999.99, -99999999.99, -99999999.99, -99999999.99, -99999999.99, -99999999.99)
                        ScaleHandleForTP(TARGmesh, XTARGETS(IndTarget).Index, CurTarget.Side_B)
                    End If
                    ' A side change does not move the target, so the repositioning block is
                    ' skipped.
                    bRefreshed = True
                Case "SIDEBUPDOWN"
                    ' The Side B minimum follows the same unit rule as Side A. For plane and
                    ' lithology targets, Y offset is kept at half of Side B; for example, Side B
                    ' 400 gives a Y offset of 200, which is 10 scene units.
                    Select Case CurTarget.TargetType
                        Case "PLANE"
                            If SideBUpDown.Value < IIf(LENUNIT, 100, 30) Then
                                SideBUpDown.Value = IIf(LENUNIT, 100, 30)
                            End If
                            TARGmesh.ScaleMesh(SideBUpDown.Value * targSF, ScaleOfMesh.y, ScaleOfMesh.z)
                            CurTarget.Side_B = SideBUpDown.Value
                            targetRow.Side_B = sender.Value
                            ' DE is recomputed from the new Y offset so it matches the half-width.
                            ' The Y offset updown is updated to show the same value.
                            CurTarget.YOffset = targetRow.Side_B / 2
                            GetAlongHole(CurTarget.YOffset * targSF, CurTarget.RKB_Direction * DTR,
                                            (CurTarget.RKB_Dip + 90) * DTR, DE.x, DE.y, DE.z)
                            targetRow.Yoffset = targetRow.Side_B / 2
                            YoffUpDown.Value = targetRow.Yoffset
                            If CurTarget.TargetType = "PLANE" Then
                                BuildTextureForPlaneTarget(targetRow.TARG_ID, targetRow.Side_B, -99999999.99, -99999999.99, -99999999.99, -99999999.99, -99999999.99, -99999999.99)
                                ScaleHandleForTP(TARGmesh, XTARGETS(IndTarget).Index, CurTarget.Side_B)
                            End If
                        Case "LITHOLOGY"
                            If SideBUpDown.Value < IIf(LENUNIT, 100, 30) Then
                                SideBUpDown.Value = IIf(LENUNIT, 100, 30)
                            End If
                            CurTarget.YOffset = SideBUpDown.Value / 2
                            targetRow.Yoffset = SideBUpDown.Value / 2
                            TARGmesh.ScaleMesh(SideBUpDown.Value * targSF, ScaleOfMesh.y, ScaleOfMesh.z)
                            CurTarget.Side_B = SideBUpDown.Value
                            targetRow.Side_B = sender.Value

                        Case Else
                            If SideBUpDown.Value < IIf(LENUNIT, 1, 0.3) Then
                                SideBUpDown.Value = IIf(LENUNIT, 1, 0.3)
                            End If
                            TARGmesh.ScaleMesh(SideBUpDown.Value * targSF, ScaleOfMesh.y, ScaleOfMesh.z)
                            CurTarget.Side_B = SideBUpDown.Value
                            targetRow.Side_B = sender.Value
                    End Select


                Case "DIRDIPUPDOWN"
                    ' A direction of 360 is wrapped to 0, so both endpoints are stored as one
                    ' value.
                    If sender.Value = 360 Then
                        sender.Value = 0
                    End If
                    If CurTarget.Shape = "LITH" AndAlso Not blnMouseWheelingForLITH Then
                        bRefreshed = True
                        ' The old direction from sender.Tag is passed alongside the new one before
                        ' Tag is updated further down.
                        Search3DFormation(CurTarget.Name, CurTarget.TVD,
                            CurTarget.RKB_Dip, sender.Value,
                            CurTarget.TVD, CurTarget.RKB_Dip,
                            CDbl(sender.Tag), "")

                        GeneralModule.Lithology_Data.SearchAndUpdateLithology(CurTarget.Name,
                                                                              CurTarget.TVD,
                                                                              CurTarget.RKB_Dip,
                                                                              sender.Value)

                        UpdateLithologyDynamic()
                    End If
                    CurTarget.RKB_Direction = DirDiPUpDown.Value
                    ' The stored direction depends on the north reference. When NorthRef is -1 it
                    ' is stored unchanged. Otherwise Convergence is added; for example, 45 with a
                    ' convergence of 1.5 is stored as 46.5.
                    If CurProject.NorthRef = -1 Then targetRow.RKB_DIRECTION = sender.Value Else targetRow.RKB_DIRECTION = sender.Value + CurProject.Convergence

                    ' The along-dip vector depends on direction, so it is rebuilt for the final
                    ' positioning.
                    Call GetAlongHole(CurTarget.TVD_Offset * targSF, CurTarget.RKB_Direction * DTR, CurTarget.RKB_Dip * DTR, ABVec.x, ABVec.y, ABVec.z)
                    sender.Tag = sender.Value
                Case "DIPUPDOWN"
                    ' For lithology plane targets, dip is capped at 89.99 before any formation
                    ' search uses it.
                    If CurTarget.Shape = "LITH" AndAlso CurTarget.TargetType = "PLANE" Then
                        '+++ Dec 6, 2019. Avoid the error such as "dip 90.05"
                        If sender.Value > 89.99 Then sender.Value = 89.99
                    End If
                    If CurTarget.Shape = "LITH" AndAlso Not blnMouseWheelingForLITH Then
                        bRefreshed = True
                        ' As in the direction case, the previous dip from sender.Tag is passed
                        ' with the new value before Tag is overwritten.
                        Search3DFormation(CurTarget.Name, CurTarget.TVD,
                            sender.Value, CurTarget.RKB_Direction,
                            CurTarget.TVD, CDbl(sender.Tag),
                            CurTarget.RKB_Direction, "")

                        GeneralModule.Lithology_Data.SearchAndUpdateLithology(CurTarget.Name,
                                                                              CurTarget.TVD,
                                                                              sender.Value,
                                                                              CurTarget.RKB_Direction)

                        UpdateLithologyDynamic()
                    End If
                    CurTarget.RKB_Dip = sender.Value
                    targetRow.RKB_DIP = sender.Value
                    Call GetAlongHole(CurTarget.TVD_Offset * targSF, CurTarget.RKB_Direction * DTR, CurTarget.RKB_Dip * DTR, ABVec.x, ABVec.y, ABVec.z)
                    sender.Tag = sender.Value
                    '+++ Refresh Dir_dip lithology
                    TVDUpDown.Value += 2
                    TVDUpDown.Value -= 2
                Case "DIROFFUPDOWN"
                    ' Each offset case updates only the vector fed by that offset. The combined
                    ' position is applied in the refresh block below.
                    CurTarget.TVD_Offset = DirOffUpDown.Value
                    Call GetAlongHole(CurTarget.TVD_Offset * targSF, CurTarget.RKB_Direction * DTR,
                                    CurTarget.RKB_Dip * DTR, ABVec.x,
                                    ABVec.y, ABVec.z)
                    targetRow.TVD_Offset = sender.Value
                Case "XOFFUPDOWN"
                    CurTarget.XOffset = XoffUpDown.Value
                    Call GetLateral(CurTarget.XOffset * targSF, CurTarget.RKB_Direction * DTR, CurTarget.RKB_Dip * DTR, XY.x, XY.y, XY.z)
                    targetRow.Xoffset = sender.Value
                Case "YOFFUPDOWN"
                    CurTarget.YOffset = YoffUpDown.Value
                    Call GetAlongHole(CurTarget.YOffset * targSF, CurTarget.RKB_Direction * DTR,
                                             (CurTarget.RKB_Dip + 90) * DTR, DE.x, DE.y, DE.z)
                    targetRow.Yoffset = sender.Value
                Case "OPACITYUPDOWN"
                    ' Opacity is clamped to 5 through 100 and passed as a fraction, so alpha
                    ' ranges from 0.05 to 1. The material is then reapplied to the mesh under the
                    ' key "Target_" plus the index.
                    If OpacityUpDown.Value < 5 Then OpacityUpDown.Value = 5
                    If OpacityUpDown.Value > 100 Then OpacityUpDown.Value = 100
                    CurTarget.Translucency = OpacityUpDown.Value
                    targetRow.Translucency = sender.Value
                    SetColorObjectType(targetRow.Translucency / 100, Color.FromArgb(CInt(-CurTarget.Color)), "Target_" & IndTarget, "", targetRow.TARGETTYPE)
                    XTARGETS(IndTarget).TargetMesh.SetMaterial(TVGlobalsForForm3D.GetMat("Target_" & IndTarget), -1)
            End Select


            ' Generic refresh for cases that did not set bRefreshed. Grid easting and northing are
            ' derived from the row's EW and NS through the north-reference conversion. The base
            ' position is rebuilt from the row, which may have just changed.
            If bRefreshed = False Then
                regTargCond = InpNorthRefXY(CurProject.NorthRef, targetRow.EW, targetRow.NS, EASTREFERENCE, NORTHREFERENCE, Easting, Geo.Convergence, Northing)
                targetRow.Easting = Easting : targetRow.Northing = Northing

                XYZ.x = targetRow.NS * targSF
                XYZ.y = (-targetRow.TVD) * targSF
                XYZ.z = (-targetRow.EW) * targSF

                ' The final position is the base position plus all three offsets, with the offsets
                ' subtracted on z to match the negated east axis. Hard lines with movable TVD
                ' instead take their height from lookAtY plus the scaled TVD offset and half the
                ' thickness.
                If blnIsLine AndAlso blnMovableTVDForHardLine Then
                    TARGmesh.SetPosition(XYZ.x + ABVec.x + XY.x + DE.x, lookAtY + (targetRow.TVD_Offset + targetRow.Thickness / 2) * 0.05, XYZ.z - (ABVec.z + XY.z + DE.z))
                Else

                    TARGmesh.SetPosition(XYZ.x + ABVec.x + XY.x + DE.x, XYZ.y + ABVec.y + XY.y + DE.y, XYZ.z - (ABVec.z + XY.z + DE.z))
                End If
                ' Rotation uses direction as yaw and negative dip as the tilt.
                TARGmesh.SetRotation(0, CurTarget.RKB_Direction, -CurTarget.RKB_Dip)
                ' The name label is recreated only for enabled meshes so it follows the new
                ' position. Hard and lease lines then have their label disabled.
                If TARGmesh.IsMeshEnabled Then

                    targetRow.Subsea = CurTarget.UsingSubseaTVD '+++ Jul 16, 2018
                    XTARGETS(IndTarget).TarTextMesh = XTARGETS(IndTarget).CreateTarTextMesh()
                    '+++ Jul 26, 2013: don't draw target name for dfly targets
                    Select Case targetRow.SHAPE
                        Case "HARD LINE", "LEASE LINE"
                            XTARGETS(IndTarget).TarTextMesh.Enable(False)

                    End Select

                End If

                ' The shared TVD/NS/EW handler runs only for discrete edits, not while
                ' mouse-wheeling.
                If blnMouseWheelingForTargets = False Then  'MUST be here
                    ProcessTVD_NS_EW_ValueChanged(False)  '+++ May 20, 2019: avoid being trapped

                End If


                ' The Tag flag marks the edit group for reloading, and the row is then sent to the
                ' server by its Field3 key.
                EDITTARGETGROUP.Tag = True ' flag to refresh load

                UpdateTargetToServer(targetRow.Field3)


            End If

            ' Every case that reaches here, including those that skipped repositioning, records
            ' the target for the full refresh, resets LoopTime, renders and updates the plots.
            indexTargetNeedProcessed = IndTarget ' need to process in refresh all
            LoopTime = 0
            RenderTV(0, False)
            UpdatePlotsFromOutsideEvents()
            targetRow = Nothing

            Exit Sub
        Catch ex As Exception
            ' Errors are logged. A message box appears only in DebugMode, so in normal use a
            ' failed edit leaves no visible trace.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK _
                                                                    , MessageBoxIcon.Error)
        Finally
            ' Clearing the flag here re-enables the guard for later calls on every path that
            ' entered the Try.
            ModifyingTargetHorizontal = False
        End Try
    End Sub
End Class
