Imports TrueVision3D
Imports DxVBLibA

' Form3D: the target edit panel (EDITTARGETGROUP) and the target values behind it.
Partial Public Class Form3D

    ''' <summary>Opens the edit panel on the target at IndTarget, over the plot area (under the right-hand tabs), clear of the ribbon.</summary>
    Public Sub ProcessAdjustTarget()
        If XTARGETS Is Nothing OrElse IndTarget < 1 OrElse IndTarget > XTARGETS.Count OrElse XTARGETS(IndTarget).IsDeleted Then Exit Sub
        blnIsLine = False
        GetCurrentTargetInfo(XTARGETS(IndTarget).TargetInfo, True)
        ShowPopup(RightTab, EDITTARGETGROUP)
        EDITTARGETGROUP.Tag = False
    End Sub

    ''' <summary>Copies the row into CurTarget; blnFillGroup also shows it in the edit panel.</summary>
    Public Sub GetCurrentTargetInfo(ByVal Row As Dataset_Target.TARGETSRow, ByVal blnFillGroup As Boolean)
        With CurTarget
            .Targ_Id = Row.TARG_ID : .TargetType = Row.TARGETTYPE & "" : .Struct_Id = Row.Struct_ID : .Shape = Row.SHAPE & ""
            .Name = Row.NAME & "" : .Easting = Row.Easting : .Northing = Row.Northing : .TVD = Row.TVD
            .UsingSubseaTVD = Row.Subsea : .Side_A = Row.Side_A : .Side_B = Row.Side_B : .XOffset = Row.Xoffset : .YOffset = Row.Yoffset
            .Rotation = Row.Rotation : .Thickness = Row.Thickness : .IsInner = CShort(Val(Row("Field6") & "")) : .Visible = If(Row.Visible, 1, 0)
            .Slot_Assigned = Row.SLOT_Assigned : .NorthRef = CInt(Val(Row("NorthRef") & "")) : .TargetRef = CInt(Val(Row("TargetRef") & ""))
            .LocalNS = Row.NS : .LocalEW = Row.EW
            .RKB_Direction = CSng(If(CurProject.NorthRef = -1, Row.RKB_DIRECTION, Row.RKB_DIRECTION - CurProject.Convergence))
            .RKB_Dip = CSng(Row.RKB_DIP) : .RKB_TVD = CSng(Row.RKB_TVD) : .TVD_Offset = CSng(Row.TVD_Offset)
            .Diameter = CSng(Row.Circle_Diameter) : .Color = Row.Color : .Translucency = CInt(Row.Translucency)
            .Texture_Name = Row.Texture_Name & "" : .Filename = Row("Filename") & "" : .PolySides = Row.Polysides : .PolyCoords = Row("PolyCoords") & ""
            .VerticesCoords = Row("VerticesCoords") & "" : .WallThickness = Val(Row("Field5") & "")
            CalcVS(.LocalEW, .LocalNS, .Closure, .ClDir)
        End With
        If blnFillGroup Then
            FillTargetShapes(CurTarget.Shape)
            ResetUpDownButtons(CurTarget.Shape)
            FillTargetGroup()
        End If
    End Sub

    ''' <summary>Shows CurTarget in the controls of the edit panel, without acting on their change events.</summary>
    Public Sub FillTargetGroup()
        blnFillingEditTargetGroup = True
        ModifyingTargetHorizontal = True
        Try
            tbtTargetName.Text = CurTarget.Name
            ComboBox1.Text = CurTarget.Shape
            If cmbSlotTargets.DataSource IsNot Nothing Then cmbSlotTargets.SelectedValue = CurTarget.Slot_Assigned
            radTarSubsea.Checked = CurTarget.UsingSubseaTVD = 0
            radTarLocal.Checked = Not radTarSubsea.Checked
            Dim tvd As Double = CurTarget.TVD
            If Not radTarSubsea.Checked Then tvd += If(CurProject.RefTVDType = 0, CurProject.RefTVDToMSL, StructAndSlotToMSL)
            SetUpDown(TVDUpDown, tvd) : SetUpDown(NSUpdown, CurTarget.LocalNS) : SetUpDown(EWUpDown, CurTarget.LocalEW)
            SetUpDown(ClosureUpdown, CurTarget.Closure) : SetUpDown(Cl_DirUpdown, CurTarget.ClDir)
            SetUpDown(SideAUpDown, CurTarget.Side_A) : SetUpDown(SideBUpDown, CurTarget.Side_B)
            SetUpDown(ThicknessUpDown, CurTarget.Thickness) : SetUpDown(DipUpDown, CurTarget.RKB_Dip) : SetUpDown(DirDiPUpDown, CurTarget.RKB_Direction)
            SetUpDown(XoffUpDown, CurTarget.XOffset) : SetUpDown(YoffUpDown, CurTarget.YOffset)
            SetUpDown(RotationUpDown, If(blnIsLine, CurTarget.WallThickness, CurTarget.Rotation))
            SetUpDown(OpacityUpDown, CurTarget.Translucency) : SetUpDown(DiameterUpDown, CurTarget.Diameter) : SetUpDown(DirOffUpDown, CurTarget.TVD_Offset)
            TVDUpDown.Tag = CurTarget.TVD : DipUpDown.Tag = CurTarget.RKB_Dip : DirDiPUpDown.Tag = CurTarget.RKB_Direction
            pnlTargetColor.BackColor = Color.FromArgb(255, Color.FromArgb(CInt(-CurTarget.Color)))
            Dim tex As String = IO.Path.Combine(ApplicationPath, "Textures", CurTarget.Texture_Name)
            If IO.File.Exists(tex) Then TextureLabel.Image = Image.FromFile(tex)
            GetTargetEastingNorthing(CurTarget.Easting, CurTarget.Northing)
        Finally
            ModifyingTargetHorizontal = False
            blnFillingEditTargetGroup = False
        End Try
    End Sub

    Private Sub SetUpDown(ByVal ud As NumericUpDown, ByVal v As Double)
        ud.Value = Math.Max(ud.Minimum, Math.Min(ud.Maximum, CDec(v)))
    End Sub

    ''' <summary>The edit panel in line mode, for the polygon editor: the Rotation spin carries the wall thickness.</summary>
    Public Sub FillTargetGroupForHardAndLeaseLine()
        blnIsLine = True
        GetCurrentTargetInfo(XTARGETS(IndTarget).TargetInfo, True)
        EDITTARGETGROUP.Visible = True
    End Sub

    ''' <summary>Shows the target's grid coordinates beside its name in the edit panel.</summary>
    Public Sub GetTargetEastingNorthing(ByVal Easting As Double, ByVal Northing As Double)
        ToolTip1.SetToolTip(tbtTargetName, "Easting: " & Format(Easting, "0.00") & "   Northing: " & Format(Northing, "0.00"))
        ToolTip1.SetToolTip(NSUpdown, "Northing: " & Format(Northing, "0.00"))
        ToolTip1.SetToolTip(EWUpDown, "Easting: " & Format(Easting, "0.00"))
    End Sub

    ''' <summary>Gives the mesh of the target at IndTarget its colour, translucency and texture from CurTarget.</summary>
    Public Sub UpdateColorAndTexture()
        Dim x As XTarget = XTARGETS(IndTarget)
        If x Is Nothing OrElse x.TargetMesh Is Nothing Then Exit Sub
        Dim c As Color = Color.FromArgb(CInt(-CurTarget.Color))
        Dim matName As String = "Target_" & IndTarget
        Dim m As Integer = MatFactory(matName)
        If m = 0 Then m = MatFactory.CreateMaterial(matName)
        Dim a As Single = CSng(CurTarget.Translucency / 100)
        MatFactory.SetDiffuse(m, c.R / 255.0F, c.G / 255.0F, c.B / 255.0F, a)
        MatFactory.SetAmbient(m, c.R / 255.0F, c.G / 255.0F, c.B / 255.0F, a)
        x.TargetMesh.SetMaterial(m, -1)
        Dim tex As String = IO.Path.Combine(ApplicationPath, "Textures", CurTarget.Texture_Name)
        If CurTarget.TargetType <> "PLANE" AndAlso IO.File.Exists(tex) Then x.TargetMesh.SetTexture(TextureFactory.LoadTexture(tex, "TargetTex_" & IndTarget), -1)
        x.TargetInfo.Color = CInt(CurTarget.Color)
        x.TargetInfo.Translucency = CurTarget.Translucency
        x.TargetInfo.Texture_Name = CurTarget.Texture_Name
        ActivateRenderTV()
    End Sub

    ''' <summary>Brings the outline of target Index (the space it takes) up to its row, for the room and the charts.</summary>
    Public Sub GetSpaceLimitForTarget(ByVal Index As Integer)
        If Index < 1 OrElse Index > XTARGETS.Count Then Exit Sub
        With XTARGETS(Index)
            If .IsDeleted OrElse .TargetInfo.RowState = DataRowState.Deleted OrElse .TargetInfo.RowState = DataRowState.Detached Then Exit Sub
            .LoadData()
            .CalculateVS()
        End With
    End Sub

    ''' <summary>Resets the room to the default size before a project is filled, then fits it to what is loaded.</summary>
    Public Sub GetDefaultSpaceLimit()
        Floorscale = 1
        GetCenterSpace(Floorscale)
    End Sub

    ''' <summary>
    ''' Moves the target at IndTarget (read into CurTarget) to the given grid point, dip and size; the
    ''' row is rewritten through CreateNewTargetForProposal. Returns the target's TARG_ID.
    ''' </summary>
    Public Function ModifyNormalTarget(ByVal CurveID As Integer, ByVal Easting As Double, ByVal Northing As Double, ByVal TVD As Double, ByVal DipDir As Double, ByVal Dip As Double,
                                       ByVal DirOffset As Double, ByVal Thickness As Double, ByVal XOffset As Double, ByVal YOffset As Double) As Integer
        With CurTarget
            Return CreateNewTargetForProposal(.Name, .Shape, "", .Side_A, .Side_B, Thickness, .Translucency, .Diameter, 0, Dip, DipDir, Easting, Northing, TVD, XOffset, YOffset,
                                              .Texture_Name, intTargetColor:=CInt(.Color), AssignedSlot:=.Slot_Assigned, AssignedStruct:=.Struct_Id, IsCurrentTarget:=True, TargetID:=.Targ_Id,
                                              IsInner:= .IsInner, CurveID:=CurveID, DirOffset:=DirOffset)
        End With
    End Function

    ''' <summary>
    ''' Makes the target plane at Index the horizontal target of the projections: its depth at the
    ''' last survey (TVD given, or -9999.9999 to take it from the plane), its dip and direction become
    ''' those of the horizontal projection (8).
    ''' </summary>
    Public Sub ProcessSetHorizontalTargetFromPlane(ByVal Index As Integer, ByVal TVD As Double)
        Dim row As Dataset_Target.TARGETSRow = XTARGETS(Index).TargetInfo
        If TVD = -9999.9999 Then
            Dim ns As Double = curPoint.NS, ew As Double = curPoint.EW
            If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                With CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1) : ns = .NS : ew = .EW : End With
            End If
            TVD = PlaneTVDAt(XTARGETS(Index), ns, ew)
        End If
        With ClassProjection
            .HorzRKBTVDProj = TVD
            .HorzMaxDipProj = row.RKB_DIP
            .HorzMaxDipDir = row.RKB_DIRECTION
            .HorzStrikeDir = (row.RKB_DIRECTION + 90) Mod 360
        End With
        AP_SubseaTVDPlane = TVD
        CreateXProjections(8, False, -1000, 0, 0, 0, 0, 0, False, True)
    End Sub

    ''' <summary>Subsea TVD of a dipping plane target at a local NS/EW point, its surface through its centre as placed.</summary>
    Private Function PlaneTVDAt(ByVal x As XTarget, ByVal NS As Double, ByVal EW As Double) As Double
        Dim c As D3DVECTOR = x.Centre(), d As Double = x.AxisDirection() * Math.PI / 180
        Return c.y + ((NS - c.x) * Math.Cos(d) + (EW - c.z) * Math.Sin(d)) * Math.Tan(x.TargetInfo.RKB_DIP * Math.PI / 180)
    End Function

    ''' <summary>Rebuilds the projections that aim at target TargID after it moved.</summary>
    Public Sub ProcessTarCoorChangedForPlanCurve(ByVal TargID As Integer)
        If ClassProjection Is Nothing OrElse Not XTARGETS.IsContain(TargID) Then Exit Sub
        Dim x As XTarget = XTARGETS(CStr(TargID))
        If ClassProjection.Target_1 = TargID Then x.SetAsTarget1(True)
        If ClassProjection.Target_2 = TargID Then x.SetAsTarget2(True)
        GetSpaceLimitForTarget(x.Index)
        indexTargetNeedProcessed = x.Index
        RefreshCharts()
    End Sub
End Class
