Imports System.Data.SqlClient
Imports TrueVision3D.Component_3DS
Imports TrueVision3D.Component_Terrain
Imports TrueVision3D
Imports DxVBLibA
Imports HawkEye.CoilTubingStringEn
Imports HawkEye.CommonConstants
Imports Gnostice.Documents

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates a target row in TARGETS, or updates an existing one, and saves it through the table
    ''' adapter. It then wraps the row in an XTarget and adds it to the 3D checklist, the tree and
    ''' the target lists. strType chooses how the ids and position are found: empty uses the picked
    ''' curve, a grid row or CurveID; "DEFAULT|struct|slot|project|kind" takes the ids from the
    ''' string; any other value uses a drag handle. Returns the TARG_ID. Returns 0 when a name
    ''' prompt is cancelled, a curve can't be resolved, or an exception is caught.
    ''' </summary>
    Public Function CreateNewTargetForProposal(ByVal TargetName As String, ByVal TargetShape As String, Optional ByVal strType As String = "", Optional ByVal SideA As Double = -1, Optional ByVal SideB As Double = -1, Optional ByVal dblThickness As Double = -1, Optional ByVal dblTrans As Double = -1, Optional ByVal dblDiameter As Double = -1, Optional ByVal ParentTargID As Integer = 0, Optional ByVal DipAngle As Double = 0, Optional ByVal DipDir As Double = 0,
                                                Optional ByVal EastingValue As Double = -0.99999, Optional ByVal NorthingValue As Double = -0.99999, Optional ByVal TVD As Double = 0, Optional ByVal XOffset As Double = 0, Optional ByVal YOffset As Double = 0, Optional ByVal strTexture As String = "softblue.bmp", Optional ByVal StartTVD As Double = 0, Optional ByVal StartNS As Double = 0, Optional ByVal StartEW As Double = 0, Optional ByVal EndTVD As Double = 0, Optional ByVal EndNS As Double = 0, Optional ByVal EndEW As Double = 0, Optional ByVal intDepthType As Integer = -1, Optional ByVal intTargetColor As Integer = -1,
                                                Optional ByVal strPolyCoords As String = "", Optional ByVal AssignedSlot As Integer = 0, Optional ByVal AssignedStruct As Integer = 0, Optional ByVal ObjectUid As String = " ", Optional ByVal IsCurrentTarget As Boolean = False, Optional ByVal TargetID As Integer = 0, Optional ByVal IsInner As Integer = 0, Optional ByVal CurveID As Integer = 0, Optional DirOffset As Double = 0) As Integer
        Dim IsPlaneTar As Boolean = False
        Dim IndexTarget As Integer = 0
        Try
            ' The connection string is set on every call, so the later Update and GetMaxTarg_ID
            ' calls use the current ConnectString.
            TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
            ' Arguments left at -1 get defaults chosen by LENUNIT: true gives sides 100, thickness
            ' 5 and diameter 100, false gives 30, 1 and 30. Translucency defaults to 70 in both
            ' cases.
            If SideA = -1 Then SideA = IIf(LENUNIT, 100, 30)
            If SideB = -1 Then SideB = IIf(LENUNIT, 100, 30)
            If dblThickness = -1 Then dblThickness = IIf(LENUNIT, 5, 1)
            If dblTrans = -1 Then dblTrans = 70
            If dblDiameter = -1 Then dblDiameter = IIf(LENUNIT, 100, 30)

            Dim StructId As Integer, SlotID As Integer, ProjectID As Integer
            Dim TARGEast As Double, TARGNorth As Double, TARGTVD As Double = 0
            ' This first pass resolves only the structure, slot and project ids. The position is
            ' worked out in a second pass further down, after the structure row is loaded.
            If strType = "" Then
                If FromGridRow = False Then
                    ' A positive CurveID takes precedence over the collision and grid state, and
                    ' the caller's EastingValue, NorthingValue and TVD are then used unchanged.
                    If CurveID > 0 Then
                        StructId = CurXSurveys(CStr(CurveID)).STRUCTID
                        SlotID = CurXSurveys(CStr(CurveID)).SlotID
                        ProjectID = (CurXSurveys(CStr(CurveID)).Project_ID)
                    Else
                        ' Element 0 of CollisionCurve gives the curve kind, "1" for the work curve
                        ' or "2" for the proposal curve, and element 9 gives that curve's index,
                        ' which becomes the current curve. Any other kind jumps to EnhancedLogging
                        ' and returns 0.
                        Select Case CollisionCurve(0)
                            Case "1"
                                curIndexCurveType = 1
                                indexWorkCurve = CollisionCurve(9)
                                indexCurrentCurve = indexWorkCurve
                            Case "2"
                                curIndexCurveType = 2
                                indexProposalCurve = CollisionCurve(9)
                                indexCurrentCurve = indexProposalCurve
                            Case Else
                                GoTo EnhancedLogging
                        End Select
                        StructId = CurXSurveys(CStr(indexCurrentCurve)).STRUCTID
                        SlotID = CurXSurveys(CStr(indexCurrentCurve)).SlotID
                        ProjectID = (CurXSurveys(CStr(indexCurrentCurve)).Project_ID)
                    End If
                Else
                    ' For a grid row, the grid's Tag must equal the current work or proposal curve
                    ' index. Otherwise the user is told and nothing is created.
                    If indexCurveTypeInDataGrid <= 2 AndAlso (GridWellData.Tag = indexWorkCurve OrElse GridWellData.Tag = indexProposalCurve) Then
                        Select Case GridWellData.Tag
                            Case Is = indexWorkCurve
                                curIndexCurveType = 1
                                indexCurrentCurve = indexWorkCurve
                            Case Is = indexProposalCurve
                                curIndexCurveType = 2
                                indexCurrentCurve = indexProposalCurve
                            Case Else
                                GoTo EnhancedLogging
                        End Select
                        StructId = CurXSurveys(CStr(indexCurrentCurve)).STRUCTID
                        SlotID = CurXSurveys(CStr(indexCurrentCurve)).SlotID
                        ProjectID = (CurXSurveys(CStr(indexCurrentCurve)).Project_ID)
                    Else
                        MessageBox.Show("This curve is not the current work curve or the current proposal curve, so program could not create a new target on it.")
                        GoTo EnhancedLogging
                    End If
                End If
            ElseIf strType.StartsWith("DEFAULT|") Then
                ' The string is split on "|": item 1 is the structure id, 2 the slot id, 3 the
                ' project id, and the last item names the target kind. For example
                ' "DEFAULT|4|7|2|NormalTarget" gives structure 4, slot 7 and project 2.
                Dim lst() As String = strType.Split("|")
                StructId = lst(1)
                SlotID = lst(2)
                ProjectID = lst(3)

                ' Hard and lease lines are given slot 0, and LITH targets take the project's
                ' LastDrillingSite instead of the slot in the string.
                Select Case TargetShape
                    Case "HARD LINE", "LEASE LINE"
                        SlotID = 0
                    Case "LITH"
                        SlotID = CurProject.LastDrillingSite
                End Select
            Else
                ' Any other strType places the target at a handle. Without blnTPHandle the
                ' proposal curve becomes current. With it, curIndexCurveType follows whichever of
                ' the work or proposal curve is already current.
                If blnTPHandle = False Then
                    curIndexCurveType = 2
                    indexCurrentCurve = indexProposalCurve
                Else
                    If indexCurrentCurve = indexWorkCurve Then
                        curIndexCurveType = 1
                    ElseIf indexCurrentCurve = indexProposalCurve Then
                        curIndexCurveType = 2
                    End If
                End If

                StructId = CurXSurveys(CStr(indexCurrentCurve)).STRUCTID
                SlotID = CurXSurveys(CStr(indexCurrentCurve)).SlotID
                ProjectID = (CurXSurveys(CStr(indexCurrentCurve)).Project_ID)
            End If

            StructTableAdapter.Connection.ConnectionString = ConnectString
            ' The project's Struct rows are loaded so the structure's easting and northing can
            ' serve as the base for handle positions and for the default 1000 offset.
            StructTableAdapter.FillByProjectID(DataSet_Target.Struct, ProjectID)

            ' If StructId is not in the loaded project, FindByStruct_ID gives Nothing, reading
            ' EASTING then throws, and the Catch path returns 0.
            Dim drStruct As Dataset_Target.StructRow = DataSet_Target.Struct.FindByStruct_ID(StructId)
            Dim intPlaneEasting, intPlaneNorthing As Double

            intPlaneEasting = drStruct.EASTING
            intPlaneNorthing = drStruct.NORTHING

            If strType = "" Then
                If FromGridRow = False Then
                    If CurveID > 0 Then
                        Dim calcMode As String = ""
                        TARGEast = EastingValue
                        TARGNorth = NorthingValue
                        TARGTVD = TVD
                    Else
                        ' Element 2 of CollisionCurve is used as the slot index, and the MD at the
                        ' picked mesh is turned into a station (NS, EW, TVD) on the current
                        ' curve's survey.
                        Dim slotIntIndex As Integer = CollisionCurve(2)
                        Dim currentMd As Double = GetMDFromCollidedMesh()
                        Dim curStation As New InfoStation
                        CalculateCurrentNED(True, currentMd, slotIntIndex, curStation, CurXSurveys(CStr(indexCurrentCurve)).XSurvey)
                        Dim objLocalCollide As D3DVECTOR = vtCollidedPosition
                        Dim worldCollide As D3DVECTOR = Room.GetWorldPosition(objLocalCollide)
                        ' When element 7 of CollisionCurve is below 0.001, depth comes from the
                        ' station TVD minus the curve's RefTVDtosubsea. Otherwise it comes from
                        ' the hit's y value: y = -100 gives -(-100)/0.05 = 2000.
                        If CDbl(CollisionCurve(7)) < 0.001 Then
                            TARGTVD = (curStation.TVD - CurXSurveys(CStr(indexCurrentCurve)).RefTVDtosubsea)
                        Else
                            TARGTVD = -vtCollidedPosition.y / 0.05
                        End If

                        Dim tempEW, tempNS As Double
                        ' The station's local EW and NS are converted with the project's north
                        ' reference and convergence. Adding the project origin then gives absolute
                        ' easting and northing.
                        ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, curStation.EW, curStation.NS, CurProject.Convergence, 0, 0, tempEW, tempNS)
                        TARGEast = tempEW + CurProject.OriginEasting
                        TARGNorth = tempNS + CurProject.OriginNorthing
                    End If
                Else
                    ' A grid row supplies the subsea depth and local EW and NS directly, which are
                    ' converted to absolute coordinates the same way.
                    TARGTVD = GridSubsea
                    Dim tempEW, tempNS As Double
                    ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, GridEW, GridNS, CurProject.Convergence, 0, 0, tempEW, tempNS)
                    TARGEast = tempEW + CurProject.OriginEasting
                    TARGNorth = tempNS + CurProject.OriginNorthing
                End If
            ElseIf strType.StartsWith("DEFAULT|") Then
                ' Lith, lith clone and plane targets take the caller's easting, northing and TVD
                ' unchanged.
                If strType.EndsWith("LithTarget") OrElse strType.EndsWith("LithClone") OrElse strType.EndsWith("TargetPlane") Then
                    TARGTVD = TVD
                    TARGEast = EastingValue
                    TARGNorth = NorthingValue
                    IsPlaneTar = True
                ElseIf strType.EndsWith("NormalTarget") Then
                    ' intDepthType 0 means TVD is already subsea. Any other value subtracts
                    ' RefTVDToMSL: TVD 5000 with RefTVDToMSL 80 stores 4920.
                    If intDepthType = 0 Then  'subsea
                        TARGTVD = TVD
                    Else
                        TARGTVD = TVD - CurProject.RefTVDToMSL
                    End If

                    ' -0.99999 is the default that marks a coordinate as not supplied. The target
                    ' is then placed 1000 east or north of the structure, so a structure easting
                    ' of 250000 gives 251000.
                    If EastingValue = -0.99999 Then
                        TARGEast = 1000 + intPlaneEasting
                    Else
                        TARGEast = EastingValue
                    End If
                    If NorthingValue = -0.99999 Then
                        TARGNorth = 1000 + intPlaneNorthing
                    Else
                        TARGNorth = NorthingValue
                    End If
                Else
                    ' Other DEFAULT kinds use TVD as given when it is positive, and 5000 for zero
                    ' or negative values.
                    If TVD > 0 Then
                        TARGTVD = TVD  'treat depth as MSL TVD
                    Else
                        TARGTVD = 5000
                    End If

                    If EastingValue = -0.99999 Then
                        TARGEast = 1000 + intPlaneEasting
                    Else
                        TARGEast = EastingValue
                    End If
                    If NorthingValue = -0.99999 Then
                        TARGNorth = 1000 + intPlaneNorthing
                    Else
                        TARGNorth = NorthingValue
                    End If
                End If
            Else
                Dim ptHandlePos As D3DVECTOR
                ' The handle is read in world space: the proposal plane handle without
                ' blnTPHandle, otherwise the TP handle. If the TP handle lookup fails, the method
                ' returns 0.
                If blnTPHandle = False Then
                    ptHandlePos = Plane(1).GetWorldPosition(ProHandle.GetPosition)
                Else
                    If GetTPHandlePosition(ptHandlePos) = False Then GoTo EnhancedLogging
                End If

                ' World axes are divided by 0.05: -y gives TVD, -z gives north and x gives east. A
                ' handle at (10, -250, -20) gives TVD 5000, north 400 and east 200.
                TARGTVD = -ptHandlePos.y / 0.05
                Dim W_North, W_East As Double
                Dim tempEW, tempNS As Double
                W_North = -ptHandlePos.z / 0.05
                W_East = ptHandlePos.x / 0.05

                ' Offsets are rotated by negative convergence and added to the structure's easting
                ' and northing, not to the project origin used in the curve and grid branches.
                NorthRefXY(True, CurProject.NorthRef, 0, 0, W_North, W_East, -CurProject.Convergence, 0, 0, tempEW, tempNS)
                TARGEast = tempEW + intPlaneEasting
                TARGNorth = tempNS + intPlaneNorthing
            End If

            Dim drNewRow As DataRow
            ' With IsCurrentTarget the existing row is overwritten in place. If TargetID is not in
            ' the table, the method returns 0 without saving anything.
            If IsCurrentTarget = True Then
                drNewRow = DataSet_Target.TARGETS.FindByTARG_ID(TargetID)
                If drNewRow Is Nothing Then
                    Return Nothing
                End If
            Else
                drNewRow = DataSet_Target.TARGETS.NewRow()
            End If

            ' Clones copy every column from the parent row in XTARGETS(ParentTargID) except
            ' TARG_ID, which the database assigns later.
            If strType.EndsWith("CloneTarget") Then
                Dim drParent As DataRow = XTARGETS(CStr(ParentTargID)).TargetInfo
                For j As Integer = 0 To drNewRow.Table.Columns.Count - 1
                    Select Case drNewRow.Table.Columns(j).ColumnName.ToUpper
                        Case Is = "TARG_ID"
                            Continue For
                        ' Cloned shapes are placed 100 below the parent, so parent TVD 3000 gives
                        ' 3100. Hard and lease lines get depth 0.
                        Case Is = "TVD"
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                drNewRow(j) = 0
                            Else
                                drNewRow(j) = drParent(j) + 100
                            End If
                        Case Is = "NAME"
                            Dim strNewName As String = ""
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                ' A line clone still named "Default Target" prompts the user for a
                                ' name. An empty answer or Cancel returns 0 before anything is
                                ' saved.
                                If TargetName = "Default Target" Then
                                    Dim strType1 = IIf(TargetShape = "HARD LINE", "hard line", "lease line:")
                                    strNewName = InputBox("Enter name of " & strType1, )
                                Else
                                    strNewName = TargetName
                                End If
                                If strNewName = "" Then
                                    Return 0
                                End If
                            Else
                                ' Other clones get a name built by GetTargetName from the parent's
                                ' name and the current XTARGETS count.
                                strNewName = GetTargetName(drParent(j), XTARGETS.Count)
                            End If
                            ' Names are cut to 50 characters, and TargetName takes the stored name
                            ' so the later change log uses it.
                            If strNewName.Length > 50 Then strNewName = strNewName.Substring(0, 50)
                            drNewRow(j) = strNewName
                            TargetName = drNewRow(j)
                        Case Is = "SHAPE"
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                drNewRow(j) = TargetShape
                            Else
                                drNewRow(j) = drParent(j)
                            End If
                        Case Is = "EASTING"
                            ' Line clones are anchored at the project origin with no slot, the
                            ' same as new lease and hard lines created further down.
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                drNewRow(j) = CurProject.OriginEasting
                            Else
                                drNewRow(j) = drParent(j)
                            End If
                        Case Is = "NORTHING"
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                drNewRow(j) = CurProject.OriginNorthing
                            Else
                                drNewRow(j) = drParent(j)
                            End If
                        Case Is = "SLOT_ASSIGNED"
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                drNewRow(j) = 0
                            Else
                                drNewRow(j) = drParent(j)
                            End If
                        ' Field6 is set to 0 for every clone, whatever the shape.
                        Case Is = "FIELD6"
                            If TargetShape = "HARD LINE" OrElse TargetShape = "LEASE LINE" Then
                                drNewRow(j) = 0
                            Else
                                drNewRow(j) = 0
                            End If
                        Case Else
                            drNewRow(j) = drParent(j)
                    End Select
                Next
            ElseIf strType.EndsWith("LithClone") Then
                Dim drParent As DataRow = XTARGETS(CStr(ParentTargID)).TargetInfo
                'change to TargetInfo because in Layer Manager dialog, four columns TVDCenter, FaultSize, LithCode and Dip of the current selected interval Target will be refreshed when it was seeked.

                For j As Integer = 0 To drNewRow.Table.Columns.Count - 1
                    Select Case drNewRow.Table.Columns(j).ColumnName.ToUpper
                        Case Is = "TARG_ID"
                            Continue For
                        Case "TVD"
                            ' Lith clones sit half a thickness below the parent, so parent TVD
                            ' 2000 with thickness 10 gives 2005. They are typed LITH_CLONE.
                            drNewRow(j) = drParent(j) + dblThickness / 2
                        Case "TARGETTYPE"
                            drNewRow(j) = "LITH_CLONE"
                        Case Is = "NAME"
                            drNewRow(j) = GetTargetName(drParent(j), XTARGETS.Count)
                            TargetName = drNewRow(j)
                        Case Else
                            drNewRow(j) = drParent(j)
                    End Select
                Next
            Else
                ' All other kinds build the row column by column from the arguments, with many
                ' columns fixed at 0 or a blank.
                With drNewRow
                    ' A non-zero AssignedStruct overrides the resolved structure and also replaces
                    ' StructId, so the tree lookup at the end uses that structure's node.
                    If AssignedStruct = 0 Then
                        .Item("Struct_ID") = StructId
                    Else
                        .Item("Struct_ID") = AssignedStruct
                        StructId = AssignedStruct 'To create new slot irrespective of the current structure
                    End If

                    ' TargetType follows the strType suffix: TargetPlane gives PLANE, LithTarget
                    ' gives LITHOLOGY, and anything else gives SHAPE.
                    If strType.EndsWith("TargetPlane") Then
                        .Item("TargetType") = "PLANE"
                    ElseIf strType.EndsWith("LithTarget") Then
                        .Item("TargetType") = "LITHOLOGY"
                    Else
                        .Item("TargetType") = "SHAPE"
                    End If
                    .Item("Shape") = TargetShape
                    .Item("Name") = TargetName
                    .Item("Easting") = TARGEast
                    .Item("Northing") = TARGNorth
                    .Item("TVD") = TARGTVD
                    .Item("Circle_Diameter") = dblDiameter
                    .Item("Side_A") = SideA
                    .Item("Side_B") = SideB

                    .Item("Xoffset") = XOffset
                    .Item("Yoffset") = YOffset
                    .Item("Rotation") = 0
                    .Item("EW") = 0
                    .Item("NS") = 0
                    .Item("Subsea") = intDepthType
                    .Item("Inc") = 0
                    .Item("Azm") = 0
                    .Item("RKB_TVD") = 0
                    .Item("RKB_DIRECTION") = DipDir
                    .Item("RKB_DIP") = DipAngle
                    .Item("VS") = 0
                    .Item("Q_MD") = 0
                    .Item("Q_DLS") = 0
                    .Item("Q_TVD") = 0
                    .Item("Q_INC") = 0
                    .Item("Q_AZM") = 0
                    .Item("Q_TFO") = 0

                    ' Default colours are stored as the negated ARGB value. The waypoint name gets
                    ' blue and LITH gets white. Lines get red and other shapes green, unless
                    ' intTargetColor supplies a colour, which is stored without negation.
                    If TargetName = strWayPointName Then
                        .Item("Color") = -System.Drawing.Color.Blue.ToArgb
                    Else
                        Select Case TargetShape
                            Case "LITH"
                                .Item("Color") = -System.Drawing.Color.White.ToArgb
                            Case "HARD LINE", "LEASE LINE"
                                If intTargetColor = -1 Then
                                    .Item("Color") = -System.Drawing.Color.Red.ToArgb
                                Else
                                    .Item("Color") = intTargetColor
                                End If
                            Case Else
                                If strType.EndsWith("NormalTarget") Then
                                    If intTargetColor = -1 Then
                                        .Item("Color") = -System.Drawing.Color.Green.ToArgb
                                    Else
                                        .Item("Color") = intTargetColor
                                    End If
                                Else
                                    If intTargetColor = -1 Then
                                        .Item("Color") = -System.Drawing.Color.Green.ToArgb
                                    Else
                                        .Item("Color") = intTargetColor
                                    End If
                                End If
                        End Select
                    End If
                    .Item("Field3") = ObjectUid
                    .Item("Thickness") = dblThickness
                    .Item("Visible") = 1
                    .Item("XDir") = 0
                    .Item("YDir") = 0
                    .Item("ZDir") = 0
                    .Item("Translucency") = dblTrans
                    .Item("Texture_Name") = strTexture
                    .Item("Ref_Easting") = 0
                    .Item("Ref_Northing") = 0
                    .Item("Ref_Slot") = 0
                    .Item("TVD_Offset") = DirOffset
                    .Item("ScaleFactor") = 0
                    .Item("Filename") = "  "
                    ' A non-zero AssignedSlot overrides the resolved slot and replaces SlotID, so
                    ' the slot node lookup below follows it.
                    If AssignedSlot = 0 Then
                        .Item("Slot_Assigned") = SlotID
                    Else
                        .Item("Slot_Assigned") = AssignedSlot
                        SlotID = AssignedSlot    ''To create new slot irrespective of the current slot of target selected
                    End If
                    .Item("Coord_Type") = 0
                    ' Only the field viewer stores the project's north reference; every other
                    ' viewer stores -1.
                    If (intViewer = TypeUsage.Field) Then
                        .Item("NorthRef") = CurProject.NorthRef
                    Else
                        .Item("NorthRef") = -1
                    End If
                    .Item("TargetRef") = 0
                    ' With no coordinates supplied, a fixed 6-sided polygon is stored. Otherwise
                    ' the first comma-separated value of strPolyCoords is stored as the side
                    ' count, along with the whole string.
                    If strPolyCoords = "" Then
                        .Item("PolySides") = 6
                        .Item("PolyCoords") = "6,-0.6041613,0.5,0.1405647,-0.3248037,0.5,-0.5807571,-0.5081151,0.5,0.9257283,0.25,0.5,-0.4330127,0.25,0.5,0.4330127,0.5,0.5,0"
                    Else
                        Dim lstPoly() As String = strPolyCoords.Split(",")
                        .Item("PolySides") = lstPoly(0)
                        .Item("PolyCoords") = strPolyCoords
                    End If
                    .Item("VerticesCoords") = " "
                    .Item("DatabaseID") = 2
                    drNewRow.Item("Field6") = IsInner  ''IsInner equaling 0 means the not the inner target

                    ' Lease and hard lines are forced to depth 0, the project origin and slot 0.
                    ' Their offset goes into Field5 and their name is copied into Field2.
                    If strType.EndsWith("Lease_HardLine") Then
                        drNewRow.Item("TVD") = 0
                        Dim strNewName As String = ""
                        Dim strOffset As String = "0"
                        ' The placeholder name prompts for a real name and uses offset 0. A named
                        ' line prompts for an offset, unless intManyHardLineOffset holds a value
                        ' other than -1.
                        If TargetName = "Default Target" Then
                            Dim strType1 = IIf(TargetShape = "HARD LINE", "hard line", "lease line:")
                            strNewName = InputBox("Enter name of " & strType1, )
                            strOffset = 0
                        Else
                            strNewName = TargetName
                            Dim strType1 = IIf(TargetShape = "HARD LINE", "hard line", "lease line:")
                            If intManyHardLineOffset = -1 Then
                                strOffset = InputBox("Enter offset of " & strType1, )
                            Else
                                strOffset = intManyHardLineOffset
                            End If
                        End If
                        If strNewName = "" Then
                            Return 0
                        End If
                        drNewRow.Item("Name") = strNewName
                        TargetName = strNewName
                        ' A non-numeric offset answer, including an empty one, becomes 50.
                        If Not IsNumeric(strOffset) Then
                            strOffset = 50
                        End If
                        drNewRow.Item("Field5") = strOffset
                        drNewRow.Item("Easting") = CurProject.OriginEasting
                        drNewRow.Item("Northing") = CurProject.OriginNorthing
                        drNewRow.Item("SLOT_Assigned") = 0
                        drNewRow.Item("Field6") = IsInner

                        drNewRow.Item("Field2") = TargetName
                    End If
                End With
            End If

            ' A null or empty Field2 is stored as a single space.
            If IsDBNull(drNewRow.Item("Field2")) OrElse drNewRow.Item("Field2") = "" Then drNewRow.Item("Field2") = " "
            ' Field10 records the source curve id, with -1 stored as 0.
            drNewRow.Item("Field10") = IIf(CurveID = -1, 0, CurveID)
            ' Only new rows are added to the table. Update then writes the row to the database,
            ' and the charts are refreshed right after.
            If IsCurrentTarget = False Then
                DataSet_Target.TARGETS.Rows.Add(drNewRow)
            End If
            TARGETSTableAdapter1.Update(drNewRow)
            indexTargetNeedProcessed = IndTarget
            LoopTime = 0
            RefreshCharts()

            ' A DEFAULT string whose last item is not one of the listed kinds still saves the row.
            ' It then returns 0 before the XTarget and UI entries are built.
            If strType.StartsWith("DEFAULT|") Then
                If strType.EndsWith("|QuickTarget") OrElse strType.EndsWith("|NormalTarget") OrElse strType.EndsWith("|Lease_HardLine") OrElse strType.EndsWith("|CloneTarget") OrElse strType.EndsWith("|LithTarget") OrElse strType.EndsWith("|LithClone") OrElse strType.EndsWith("|TargetPlane") Then
                Else
                    GoTo EnhancedLogging
                End If
            End If

            Dim NumTargets As Integer = DataSet_Target.TARGETS.Rows.Count
            ' For an update, NumTargets is the existing XTarget's Index. For a new row, the
            ' largest TARG_ID in the database becomes the row's id, and AcceptChanges marks the
            ' row unchanged after that id is set.
            If IsCurrentTarget Then
                IndexTarget = TargetID
                NumTargets = XTARGETS(CStr(TargetID)).Index
            Else
                IndexTarget = TARGETSTableAdapter1.GetMaxTarg_ID
                drNewRow.Item("TARG_ID") = IndexTarget
                drNewRow.AcceptChanges()
                NumTargets = DataSet_Target.TARGETS.Rows.Count
            End If
            ' indexTargetNeedProcessed is set to the target's position in the table.
            indexTargetNeedProcessed = NumTargets

            ' Plane targets get a texture built from the start and end points and SideB, once
            ' their id is known.
            If strType.EndsWith("TargetPlane") Then
                BuildTextureForPlaneTarget(IndexTarget, SideB, StartNS, StartTVD, StartEW, EndNS, EndTVD, EndEW)
            End If

            If IsCurrentTarget = False Then
                ' A new row is read as the last row of the table, wrapped in an XTarget and added
                ' to XTARGETS keyed by TARG_ID. The per-target arrays are then grown to the table
                ' count so index NumTargets is valid.
                Dim xTarget1 As New XTarget(CType(DataSet_Target.TARGETS.Rows(NumTargets - 1), DataSet_Target.TARGETSRow), NumTargets, CurProject.OriginEasting, CurProject.OriginNorthing, True)
                XTARGETS.Add(xTarget1, CStr(IndexTarget))
                maxTargetWin3D = DataSet_Target.TARGETS.Count
                ReDim Preserve chkBoxTargets(maxTargetWin3D)
                ReDim Preserve TargetAnnoVSP(maxTargetWin3D)
                ReDim Preserve TargetAnnoTopView(maxTargetWin3D)
            Else
                ' For an update, an XTarget is built with False as the last argument and is not
                ' added to XTARGETS.
                Dim xTarget1 As New XTarget(CType(DataSet_Target.TARGETS.Rows(NumTargets - 1), DataSet_Target.TARGETSRow), NumTargets, CurProject.OriginEasting, CurProject.OriginNorthing, False)
            End If

            ' LITH targets get their checklist entry text from GetContentForTPCheckBox. Other new
            ' targets get an item whose second argument depends on the shape.
            If TargetShape = "LITH" Then
                If IsCurrentTarget = False Then chkBoxTargets(NumTargets) = New Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem("Target " & NumTargets, 2)
                GetContentForTPCheckBox(NumTargets, XTARGETS(NumTargets).TargetInfo)
            Else
                If IsCurrentTarget = False Then
                    Select Case TargetShape
                        Case "HARD LINE"
                            chkBoxTargets(maxTargetWin3D) = New Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem("Target " & maxTargetWin3D, MDLSCurv)
                        Case "LEASE LINE"
                            chkBoxTargets(maxTargetWin3D) = New Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem("Target " & maxTargetWin3D, 25)
                        Case Else
                            chkBoxTargets(maxTargetWin3D) = New Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem("Target " & maxTargetWin3D, Projcurv2)
                    End Select
                End If

                Dim NewDR As Dataset_Target.TARGETSRow = XTARGETS(NumTargets).TargetInfo
                Dim strTVD As String = ""
                ' Lines show their name only. Other targets append the depth: subsea as stored, or
                ' RKB by adding RefTVDToMSL, so a stored 4920 with RefTVDToMSL 80 shows 5000.00.
                Select Case TargetShape
                    Case "HARD LINE", "LEASE LINE"
                        chkBoxTargets(NumTargets).Text = NewDR.NAME
                    Case Else
                        If NewDR.Subsea = 0 Then
                            strTVD = strSubseaDepth & Format(NewDR("TVD"), "0.00")
                        Else
                            strTVD = strRKBTVD & Format(NewDR("TVD") + CurProject.RefTVDToMSL, "0.00")
                        End If
                        chkBoxTargets(NumTargets).Text = NewDR.NAME & " (" & strTVD & ")"
                End Select
            End If
            ' The tooltip holds the TARG_ID and the check state follows Visible. The handler is
            ' attached only for new targets, so repeated updates don't attach it again.
            chkBoxTargets(NumTargets).ToolTipText = XTARGETS(NumTargets).TargetInfo.TARG_ID
            chkBoxTargets(NumTargets).FitWidthToLayout = False
            chkBoxTargets(NumTargets).Checked = XTARGETS(NumTargets).TargetInfo.Visible
            If IsCurrentTarget = False Then AddHandler chkBoxTargets(NumTargets).CheckedChanged, AddressOf Target_CheckedChanged

            Dim nodFill As Xceed.SmartUI.Controls.TreeView.Node
            ' The target goes under its "STR" structure node. If its slot equals a non-zero
            ' SlotID, it goes under that slot's "SLO" node with a "TAL`" tag; otherwise it stays
            ' under the structure with a "TAR`" tag.
            nodFill = CType(currentFillNode.Items("STR" & StructId), Xceed.SmartUI.Controls.TreeView.Node)
            If Not nodFill Is Nothing Then
                If XTARGETS(NumTargets).TargetInfo.SLOT_Assigned = SlotID AndAlso SlotID <> 0 Then
                    chkBoxTargets(NumTargets).Tag = "TAL`" & NumTargets
                    Dim SlotTarget As Xceed.SmartUI.Controls.TreeView.Node = Nothing
                    If nodFill.Items.Count > 0 Then
                        For i As Integer = 0 To nodFill.Items.Count - 1
                            If nodFill.Items(i).Key = "SLO" & SlotID Then
                                SlotTarget = CType(nodFill.Items("SLO" & SlotID), Xceed.SmartUI.Controls.TreeView.Node)
                                Exit For
                            End If
                        Next
                    End If
                    If Not SlotTarget Is Nothing Then SortTargetNodes(SlotTarget, NumTargets, NumTargets, SlotID, False)
                Else
                    chkBoxTargets(NumTargets).Tag = "TAR`" & NumTargets
                    SortTargetNodes(nodFill, NumTargets, NumTargets, StructId, False)
                End If
            End If

            ' Non-LITH targets refresh the combo boxes (new targets only) and their space limits.
            ' Lines then set IndTarget to their position, while other shapes rebuild the target
            ' list.
            If Not TargetShape = "LITH" Then
                'populate to targets combobox for X and Y axes in SE dialog
                If IsCurrentTarget = False Then FillTargetsComboboxes()

                'calculate space limits for a proposal target
                GetSpaceLimitForTarget(NumTargets)

                Select Case TargetShape
                    Case "HARD LINE", "LEASE LINE"
                        Dim strIni As String = ""
                        IndTarget = NumTargets
                    Case Else
                        SetTargetList()
                End Select
            End If

            ' Outside real-time processing and outside the field viewer, the targets and targpoly
            ' tables are saved for tracking and the change is logged with the TARG_ID and name.
            If Not LT_Viewer.ProcessingRTChanges Then
                If intViewer <> TypeUsage.Field AndAlso NumTargets <= XTARGETS.Count Then
                    If XTARGETS(NumTargets).TargetInfo IsNot Nothing Then
                        With XTARGETS(CStr(IndexTarget)).TargetInfo
                            Dim iTargID As Integer = IndexTarget
                            Dim strName As String = .NAME
                            Using con As New System.Data.SqlClient.SqlConnection(RTConnect)
                                LT_Viewer.SaveDataTableToTablesTrack(con, "targets")
                                LT_Viewer.SaveDataTableToTablesTrack(con, "targpoly")
                            End Using
                            RT_LogChange("targets", Now, iTargID, TargetName, 1, "")
                        End With
                    End If
                End If
            End If

            Return IndexTarget

' Early exits jump here. Nothing converts to 0 for an Integer result.
EnhancedLogging:
            Return Nothing

        Catch ex As Exception
            ' Errors are logged and shown only in DebugMode; the function then returns 0.
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CreateNewTargetForProposal")
        Finally
            ' Finally clears FromGridRow so the next call doesn't reuse the grid values, and
            ' refreshes the plots even after an early return or error.
            FromGridRow = False
            UpdatePlotsFromOutsideEvents()
        End Try

    End Function


End Class
