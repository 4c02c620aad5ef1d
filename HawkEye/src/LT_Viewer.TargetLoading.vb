' Turns WITSML target lists into targets for the 3D viewer by three routes.
' LoadTargetFromTargetList_Modified fills TARGETS rows through AddNewTargetRow, saves them and
' reloads project 1. It then calls AddTargPolyForRT to save each hard or lease line's section
' points as TARGPOLY rows. LoadTargetFromTargetList_DDS and LoadTargetsToViewer instead pass each
' target to frm3D.AddNewHardOrLeaseLine or frm3D.CreateNewTargetForProposal, and
' LoadTargetsToViewer first fetches the list from the server. Every route maps typeTargetScope
' through GetTargetShapeFromWITSML, and each places shaped targets by the same order: displacement
' first, then grid easting/northing, then local offsets plus the project origin. State is shared
' through frm3D's dataset and adapters, CurProject, ConnectString and intManyHardLineOffset.
Imports Surveys.SurveyTools
Imports Microsoft.Office.Interop
Imports Geo_Hawk.ps_modPSFunctions

Imports System.Runtime
Imports System.Security
Imports WITSML_1_3_1_1
Imports HawkEye.Geometry
Imports HawkEye.DebugServices
Imports Surveys
Imports System.Data.SqlClient
Imports System.Linq
Imports HawkEye.ProcessingServices
Partial Module LT_Viewer


    ''' <summary>
    ''' Fills every column of a TARGETS row that the caller created but does not add it to any
    ''' table; the caller adds and saves it. Columns this loader has no value for, such as rotation,
    ''' inclination, the Q_ fields and the reference coordinates, are set to zero or blank. Colours
    ''' are stored as negated ARGB values, and a colour argument of -1 selects the default colour
    ''' for the shape.
    ''' </summary>
    Public Sub AddNewTargetRow(ByVal drTarget As DataRow, ByVal StructID As Integer, ByVal strType As String,
                                    ByVal TargetShape As String, ByVal TargetName As String, ByVal EastReference As Double, ByVal NorthReference As Double,
                                    ByVal dblTVD As Double, ByVal dblDiameter As Double, ByVal SideA As Double, ByVal SideB As Double,
                                    ByVal XOffset As Double, ByVal YOffset As Double, ByVal intDepthType As Integer, ByVal DipDir As Double,
                                    ByVal DipAngle As Double, ByVal intTargetColor As Integer, ByVal TargetUid As String,
                                    ByVal dblThickness As Double, ByVal dblTrans As Double, ByVal strTexture As String,
                                    ByVal AssignedSlot As String, ByVal strPolyCoords As String, ByVal isInner As Integer, ByVal dblOffset As Double, ByVal WellboreUID As String)

        'this procedure will create a new entry in the supplied dataset row
        With drTarget
            .Item("Struct_ID") = StructID
            ' The type comes from the suffix of strType. For example, "DEFAULT|1|1|1|QuickTarget"
            ' matches neither test and gives SHAPE, while a string ending in TargetPlane gives
            ' PLANE.
            If strType.EndsWith("TargetPlane") Then
                .Item("TargetType") = "PLANE"
            ElseIf strType.EndsWith("LithTarget") Then
                .Item("TargetType") = "LITHOLOGY"
            Else
                .Item("TargetType") = "SHAPE"
            End If
            .Item("Shape") = TargetShape
            .Item("Name") = TargetName
            .Item("Easting") = EastReference
            .Item("Northing") = NorthReference
            .Item("TVD") = dblTVD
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
            ' Dip direction and dip angle go into the RKB_ columns. The callers in this file pass
            ' the WITSML strike as the direction.
            .Item("RKB_Direction") = DipDir
            .Item("RKB_Dip") = DipAngle
            .Item("VS") = 0
            .Item("Q_MD") = 0
            .Item("Q_DLS") = 0
            .Item("Q_TVD") = 0
            .Item("Q_INC") = 0
            .Item("Q_AZM") = 0
            .Item("Q_TFO") = 0

            ' The waypoint name wins over both shape and supplied colour, so a row with that name
            ' is always blue.
            If TargetName = strWayPointName Then
                .Item("Color") = -Color.Blue.ToArgb
            Else
                ' LITH shapes are white whatever colour was passed.
                Select Case TargetShape
                    Case "LITH"
                        .Item("Color") = -Color.White.ToArgb

                    ' Hard and lease lines fall back to red only when the colour is exactly -1.
                    Case "HARD LINE", "LEASE LINE"
                        If (intTargetColor = -1) Then
                            .Item("Color") = -Color.Red.ToArgb
                        Else
                            .Item("Color") = intTargetColor
                        End If
                    Case Else
                        ' Both branches give the same result: green when the colour is -1,
                        ' otherwise the supplied value.
                        If strType.EndsWith("NormalTarget") Then
                            If (intTargetColor = -1) Then
                                .Item("Color") = -Color.Green.ToArgb
                            Else
                                .Item("Color") = intTargetColor
                            End If
                        Else
                            If (intTargetColor = -1) Then
                                .Item("Color") = -Color.Green.ToArgb
                            Else
                                .Item("Color") = intTargetColor
                            End If
                        End If
                End Select
            End If
            ' Field3 holds the target uid and Field2 the wellbore uid.
            ' LoadTargetFromTargetList_Modified later reads Field3 back to match saved lines to
            ' their section points.
            .Item("Field3") = TargetUid
            .Item("Field2") = WellboreUID
            ' Field5 holds the offset, which the list loader sets to the minor-axis width for
            ' lines and to 0 for everything else.
            .Item("Field5") = dblOffset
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
            .Item("TVD_Offset") = 0
            .Item("ScaleFactor") = 0
            .Item("Filename") = "  "
            .Item("Slot_Assigned") = AssignedSlot
            .Item("Coord_Type") = 0

            ' Only the field viewer stores the project's north reference; every other viewer type
            ' stores -1.
            If intViewer = TypeUsage.Field Then
                .Item("NorthRef") = CurProject.NorthRef
            Else
                .Item("NorthRef") = -1
            End If

            .Item("TargetRef") = 0
            ' An empty coordinate string selects a built-in six-sided polygon. Otherwise the side
            ' count is the first comma-separated element, so "5,..." stores 5 sides. The list
            ' loader always passes an empty string here, so its rows get the built-in shape.
            If strPolyCoords = "" Then
                .Item("PolySides") = 6
                .Item("PolyCoords") = "6,-0.6041613,0.5,0.1405647,-0.3248037,0.5,-0.5807571,-0.5081151,0.5,0.9257283,0.25,0.5,-0.4330127,0.25,0.5,0.4330127,0.5,0.5,0"
            Else
                Dim PolyElements As String() = strPolyCoords.Split(New Char() {","c})
                .Item("PolySides") = PolyElements(0)
                .Item("PolyCoords") = strPolyCoords
            End If
            .Item("VerticesCoords") = " "
            .Item("DatabaseID") = 2
            ' Field6 holds the flag that the list loader takes from customData.IsInner.
            drTarget.Item("Field6") = isInner


        End With
    End Sub
    ''' <summary>
    ''' Creates one TARGETS row per list entry and saves all of them with a single Update. It then
    ''' reloads project 1 and writes section points for every hard or lease line it finds. It
    ''' returns without work when the list, its target collection or its count is empty.
    ''' IsCurrentTarget is not read here.
    ''' </summary>
    Public Sub LoadTargetFromTargetList_Modified(ByVal targetsList As obj_targets, Optional IsCurrentTarget As Boolean = False)
        If targetsList Is Nothing Then Return
        If targetsList.target Is Nothing Then Return

        If targetsList.target.Count = 0 Then Return

        Dim TargetUid As String
        Dim dblNsCenter As Double
        Dim dblEWCenter As Double
        Dim latitude As Double
        Dim longitude As Double
        Dim Easting As Double
        Dim Northing As Double
        Dim localX As Double
        Dim localY As Double
        Dim drTarget As DataRow


        ' The adapter is pointed at the current database before any row is built or saved.
        frm3D.TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
        For CurrentTargetElement = 0 To targetsList.target.Count - 1
            Dim obj_target = targetsList.target(CurrentTargetElement)
            drTarget = frm3D.DataSet_Target.TARGETS.NewRow
            ' Easting and Northing are reset for each target, so a target without those items
            ' falls back to local offsets and not to the previous target's grid values.
            Easting = 0
            Northing = 0
            'define targets elements to load in targets table
            Dim Irregularity As Integer
            Dim strTexture As String
            Dim intTranslucency As Integer
            Dim intID As Integer
            Dim intFaultOrTrack As Integer
            Dim dblSideA As Double
            Dim intTargetColor As Integer

            ' These are the per-target defaults: translucency 70, texture softblue.bmp, struct ID
            ' 1 and slot "1". The customData block below may replace the first three.
            intTranslucency = 70
            strTexture = "softblue.bmp"
            intTargetColor = -1
            TargetUid = ""
            intID = 1
            Irregularity = 1
            dblSideA = 0.0#
            intFaultOrTrack = 0

            'get customdata values
            With targetsList.target(CurrentTargetElement)
                If .customData IsNot Nothing AndAlso .customData.Translucency IsNot Nothing Then
                    intTranslucency = .customData.Translucency
                Else
                    intTranslucency = 70
                End If
                If .customData IsNot Nothing AndAlso .customData.Texture IsNot Nothing Then
                    strTexture = .customData.Texture
                Else
                    strTexture = "softblue.bmp"
                End If
                ' A missing or negative custom colour becomes the negated ARGB of red.
                ' Color.Red.ToArgb is negative, so this is a positive number and never -1, and
                ' AddNewTargetRow stores it unchanged unless the row is the waypoint or LITH.
                If .customData IsNot Nothing AndAlso Not .customData.Color < 0 Then
                    intTargetColor = .customData.Color
                Else
                    intTargetColor = -Color.Red.ToArgb
                End If
                ' Any IsInner value of -1 or above is kept; a value below -1, or no customData,
                ' gives 0.
                If .customData IsNot Nothing AndAlso Not (.customData.IsInner < -1) Then
                    intFaultOrTrack = .customData.IsInner
                Else
                    intFaultOrTrack = 0
                End If
            End With

            'get displacement values
            If targetsList.target(CurrentTargetElement).dispNsCenter IsNot Nothing Then
                ' A missing displacement counts as zero, which allows the fallback below to choose
                ' the centre.
                dblNsCenter = targetsList.target(CurrentTargetElement).dispNsCenter.Value
            Else
                dblNsCenter = 0.0#
            End If
            If targetsList.target(CurrentTargetElement).dispEwCenter IsNot Nothing Then
                dblEWCenter = targetsList.target(CurrentTargetElement).dispEwCenter.Value
            Else
                dblEWCenter = 0.0#
            End If


            'get location vars
            With targetsList.target(CurrentTargetElement)
                ' Only the first location is read, so each target needs location(0). Items are
                ' matched by element name, and names outside these six are ignored.
                If .location(0).Items.Count > 0 Then
                    For CurrentLocationsElement = 0 To .location(0).Items.Count - 1
                        Select Case .location(0).ItemsElementName(CurrentLocationsElement).ToString()
                            Case "latitude"
                                latitude = .location(0).Items(CurrentLocationsElement).Value
                            Case "longitude"
                                longitude = .location(0).Items(CurrentLocationsElement).Value
                            Case "easting"
                                Easting = .location(0).Items(CurrentLocationsElement).Value
                            Case "northing"
                                Northing = .location(0).Items(CurrentLocationsElement).Value
                            Case "localX"
                                localX = .location(0).Items(CurrentLocationsElement).Value
                            Case "localY"
                                localY = .location(0).Items(CurrentLocationsElement).Value
                        End Select
                    Next
                End If
            End With

            'define other vars

            With targetsList.target(CurrentTargetElement)
                Dim strTargetClass As String
                strTargetClass = GetTargetShapeFromWITSML(.typeTargetScope.ToString)

                ' Lines keep their displacement centre as read and pass their minor-axis width on
                ' as the offset that ends up in Field5.
                If strTargetClass = "LEASE LINE" OrElse strTargetClass = "HARD LINE" Then
                    dblSideA = .widMinorAxis.Value
                Else
                    ' The fallback runs only when both displacements are zero, and grid values win
                    ' if either is non-zero. For example, with no easting or northing, localX 100,
                    ' localY -50 and origin 500000/6000000, the centre becomes 500100/5999950.
                    If dblEWCenter = 0.0# And dblNsCenter = 0.0# Then

                        If Easting = 0 And Northing = 0 Then
                            dblEWCenter = localX + CurProject.OriginEasting
                            dblNsCenter = localY + CurProject.OriginNorthing
                        Else
                            dblEWCenter = Easting
                            dblNsCenter = Northing
                        End If

                    End If
                End If
                'add params to row

                Dim strElements As String = "DEFAULT" & "|" & 1 & "|" & 1 & "|" & 1 & "|" &
                IIf(strTargetClass = "LITH", "TargetPlane", "QuickTarget")

                ' Argument mapping: diameter is fixed at 30, sides A and B are the axes doubled,
                ' depth type is -1 and strike becomes dip direction. Thickness is thickAbove plus
                ' thickBelow, the slot is "1", and the empty local TargetUid fills the
                ' polygon-coordinate argument.
                AddNewTargetRow(drTarget, intID, strElements, strTargetClass, .name, dblEWCenter, dblNsCenter,
                                .tvd.Value, 30, .lenMajorAxis.Value * 2, .widMinorAxis.Value * 2,
                                0, 0, -1, .strike.Value, .dip.Value, intTargetColor, .uid, .thickAbove.Value + .thickBelow.Value,
                                intTranslucency, strTexture, CStr(Irregularity), TargetUid, intFaultOrTrack, dblSideA, .uidWellbore)
            End With
            ' Rows are only added to the in-memory table here. Nothing reaches the database until
            ' the single Update after the loop.
            frm3D.DataSet_Target.TARGETS.Rows.Add(drTarget)
        Next
        ' Update inserts the new rows, and the fill for project ID 1 reloads the table so each row
        ' carries its database targ_id. AddTargPolyForRT needs that ID as the parent key of the
        ' TARGPOLY rows.
        frm3D.TARGETSTableAdapter1.Update(frm3D.DataSet_Target.TARGETS)
        frm3D.TARGETSTableAdapter1.FillByProjectID(frm3D.DataSet_Target.TARGETS, 1)
        If frm3D.DataSet_Target.TARGETS.Rows.Count > 0 Then
            ' Every reloaded row of project 1 is visited, not only the rows just added.
            ' AddTargPolyForRT writes nothing for a line whose Field3 uid is not in this list or
            ' whose points are already stored.
            For TCurrentTargRow = 0 To frm3D.DataSet_Target.TARGETS.Rows.Count - 1
                With frm3D.DataSet_Target.TARGETS.Rows.Item(TCurrentTargRow)
                    Select Case CStr(.Item("SHAPE"))
                        Case "HARD LINE", "LEASE LINE"
                            'add target polys
                            AddTargPolyForRT(targetsList, .Item("Field3"), .Item("targ_id"))

                    End Select
                End With
            Next
        End If

    End Sub
    ''' <summary>
    ''' Writes a lease or hard line's section points as TARGPOLY rows under NewLeaseHardLineID.
    ''' Every list entry with the matching uid is processed, but points are only added to an ID
    ''' that has none stored.
    ''' </summary>
    Public Sub AddTargPolyForRT(ByVal targetsList As obj_targets, ByVal targetUid As String, _
                                ByVal NewLeaseHardLineID As Integer)
        ' localX and localY persist across sections and entries, so a section missing either item
        ' reuses the last value read.
        Dim localX As Double
        Dim localY As Double
        For CurrentTargetElement = 0 To targetsList.target.Count - 1
            If targetsList.target(CurrentTargetElement).uid = targetUid Then
                Dim strPointsCollection As String = ""
                ' A line needs at least two sections. With fewer, the point string stays empty and
                ' the entry is skipped.
                If targetsList.target(CurrentTargetElement).targetSection IsNot Nothing _
                AndAlso targetsList.target(CurrentTargetElement).targetSection.Length > 1 Then
                    For currentSection = 0 To targetsList.target(CurrentTargetElement).targetSection.Length - 1
                        With targetsList.target(CurrentTargetElement).targetSection(currentSection)
                            If .location(0).Items.Count > 0 Then
                                For CurrentLocationsElement = 0 To .location(0).Items.Count - 1
                                    Select Case .location(0).ItemsElementName(CurrentLocationsElement).ToString()
                                        Case "localX"
                                            localX = .location(0).Items(CurrentLocationsElement).Value
                                        Case "localY"
                                            localY = .location(0).Items(CurrentLocationsElement).Value
                                    End Select
                                Next
                            End If
                            ' Points are written as x`y pairs separated by '|'. Sections at
                            ' (10,20) and (30,40) give "10`20|30`40" once the trailing separator
                            ' is trimmed.
                            strPointsCollection &= localX & "`" & localY & "|"
                        End With
                    Next
                    strPointsCollection = strPointsCollection.TrimEnd(New Char() {"|"c})
                End If

                If Not strPointsCollection = "" Then
                    With frm3D

                        .TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
                        ' With ClearBeforeFill set, TARGPOLY is emptied before the fill, so the
                        ' row count tested below counts only this ID's stored points.
                        .TARGPOLYTableAdapter.ClearBeforeFill = True

                        ' Stored points for this ID are loaded and left in place. New points are
                        ' added only when none are stored.
                        .TARGPOLYTableAdapter.FillByTargIDAsc(.DataSet_Target.TARGPOLY, NewLeaseHardLineID)

                        Dim strRDP As String = strPointsCollection
                        Dim strVertices As String() = strRDP.Split(New Char() {"|"c})

                        ' The vertex count is always at least two after the section check above,
                        ' since two sections give two vertices.
                        If strVertices.GetLength(0) >= 2 AndAlso .DataSet_Target.TARGPOLY.Rows.Count = 0 Then
                            ' ORDER runs from 0 in section order, so reading the rows back by
                            ' ORDER gives the sections' sequence.
                            For CounterPolyVert = 0 To strVertices.GetUpperBound(0)
                                Dim strCoords As String() = strVertices(CounterPolyVert).Split(New Char() {"`"c})

                                Dim drTargPoly As DataRow = .DataSet_Target.TARGPOLY.NewRow

                                With drTargPoly
                                    .Item("TARG ID") = NewLeaseHardLineID
                                    .Item("ORDER") = CounterPolyVert
                                    ' The two coordinates are the text before and after the
                                    ' backtick in each pair.
                                    .Item("X Point") = strCoords(0)
                                    .Item("Y Point") = strCoords(1)
                                    .Item("Z Point") = 0
                                End With
                                .DataSet_Target.TARGPOLY.Rows.Add(drTargPoly)
                            Next
                        End If

                        ' Update saves only the rows added above. When points were already stored,
                        ' nothing is written.
                        .TARGPOLYTableAdapter.Update(.DataSet_Target.TARGPOLY)

                    End With
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Passes each target that has a uid to frm3D. Lines with at least two sections go to
    ''' AddNewHardOrLeaseLine, and every other shape goes to CreateNewTargetForProposal. It writes
    ''' no TARGETS rows itself and builds the type string from the current project's structure, site
    ''' and ID. Entries without a uid are skipped, and empty input returns at once.
    ''' </summary>
    Public Sub LoadTargetFromTargetList_DDS(ByVal targetsList As obj_targets, Optional IsCurrentTarget As Boolean = False)
        If targetsList Is Nothing Then Return
        If targetsList.target Is Nothing Then Return
        If targetsList.target.Count = 0 Then Return

        ' These location values are declared once for the whole list. Only easting and northing
        ' are reset for each target.
        Dim targLatitude As Double
        Dim targLongitude As Double
        Dim targEasting As Double
        Dim targNorthing As Double
        Dim targLocalX As Double
        Dim targLocalY As Double
        Dim targSectionLocalX As Double
        Dim targSectionLocalY As Double

        For CurrentTargetElement = 0 To targetsList.target.Count - 1
            If Not targetsList.target(CurrentTargetElement).uid Is Nothing Then
                'get displacement values
                Dim dblNsCenter As Double
                Dim dblEWCenter As Double
                targEasting = 0
                targNorthing = 0
                If targetsList.target(CurrentTargetElement).dispNsCenter IsNot Nothing Then
                    dblNsCenter = targetsList.target(CurrentTargetElement).dispNsCenter.Value
                Else
                    dblNsCenter = 0.0#
                End If
                If targetsList.target(CurrentTargetElement).dispEwCenter IsNot Nothing Then
                    dblEWCenter = targetsList.target(CurrentTargetElement).dispEwCenter.Value
                Else
                    dblEWCenter = 0.0#
                End If


                'get location vars
                With targetsList.target(CurrentTargetElement)
                    If .location(0).Items.Count > 0 Then
                        For CurrentLocationsElement = 0 To .location(0).Items.Count - 1
                            Select Case .location(0).ItemsElementName(CurrentLocationsElement).ToString()
                                Case "latitude"
                                    targLatitude = .location(0).Items(CurrentLocationsElement).Value
                                Case "longitude"
                                    targLongitude = .location(0).Items(CurrentLocationsElement).Value
                                Case "easting"
                                    targEasting = .location(0).Items(CurrentLocationsElement).Value
                                Case "northing"
                                    targNorthing = .location(0).Items(CurrentLocationsElement).Value
                                Case "localX"
                                    targLocalX = .location(0).Items(CurrentLocationsElement).Value
                                Case "localY"
                                    targLocalY = .location(0).Items(CurrentLocationsElement).Value
                            End Select
                        Next
                    End If
                End With

                With targetsList.target(CurrentTargetElement)
                    Dim strTargetClass As String
                    strTargetClass = GetTargetShapeFromWITSML(.typeTargetScope.ToString)

                    ' A hard or lease line with fewer than two sections produces no call at all.
                    If strTargetClass = "LEASE LINE" OrElse strTargetClass = "HARD LINE" Then
                        If Not targetsList.target(CurrentTargetElement).targetSection Is Nothing _
                        AndAlso targetsList.target(CurrentTargetElement).targetSection.Length > 1 Then
                            Dim strRDP As String = ""
                            ' Section points are collected in the same x`y|x`y form that
                            ' AddTargPolyForRT builds. The local X and Y persist between sections.
                            For currentSection = 0 To targetsList.target(CurrentTargetElement).targetSection.GetUpperBound(0)
                                With targetsList.target(CurrentTargetElement).targetSection(currentSection)
                                    If .location(0).Items.Count > 0 Then
                                        For CurrentLocationsElement = 0 To .location(0).Items.Count - 1
                                            Select Case .location(0).ItemsElementName(CurrentLocationsElement).ToString()
                                                Case "localX"
                                                    targSectionLocalX = .location(0).Items(CurrentLocationsElement).Value
                                                Case "localY"
                                                    targSectionLocalY = .location(0).Items(CurrentLocationsElement).Value
                                            End Select
                                        Next
                                    End If
                                    strRDP &= targSectionLocalX & "`" & targSectionLocalY & "|"
                                End With
                            Next
                            strRDP = strRDP.TrimEnd(New Char() {"|"c})
                            ' The shared intManyHardLineOffset is set to this line's minor-axis
                            ' width right before the line is created. After the loop it holds the
                            ' width of the last line.
                            intManyHardLineOffset = .widMinorAxis.Value

                            With targetsList.target(CurrentTargetElement)
                                ' Lines are passed with texture softblue.bmp, translucency 70 and
                                ' a thickness of thickAbove plus thickBelow.
                                frm3D.AddNewHardOrLeaseLine(strTargetClass, .name, "", -1, False, strRDP, .thickAbove.Value + .thickBelow.Value, .uid, False, 0, "softblue.bmp", 70, 0)
                            End With
                        End If
                    Else
                        ' This is the same centre fallback as the list loader: displacement first,
                        ' then grid easting/northing, then local offsets plus the project origin.
                        If dblEWCenter = 0.0# And dblNsCenter = 0.0# Then
                            If targEasting = 0 And targNorthing = 0 Then
                                dblEWCenter = targLocalX + CurProject.OriginEasting
                                dblNsCenter = targLocalY + CurProject.OriginNorthing
                            Else
                                dblEWCenter = targEasting
                                dblNsCenter = targNorthing
                            End If

                        End If
                        ' For example, structure 3, site 7 and project 12 give
                        ' "DEFAULT|3|7|12|QuickTarget".
                        Dim strElements As String = "DEFAULT" & "|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|" &
                                            IIf(strTargetClass = "LITH", "TargetPlane", "QuickTarget")
                        Dim intTargetID As Integer = 0
                        ' For the current target, the first entry in XTARGETS that is not deleted
                        ' and has the same uid supplies its TARG_ID. XTARGETS is indexed from 1.
                        ' With no match, or when IsCurrentTarget is False, 0 is passed.
                        If IsCurrentTarget Then
                            For CounterTargets = 1 To frm3D.XTARGETS.Count
                                With frm3D.XTARGETS.Item(CounterTargets)
                                    If Not .IsDeleted AndAlso Not IsDBNull(.TargetUid) Then
                                        If .TargetUid = targetsList.target(CurrentTargetElement).uid Then
                                            intTargetID = .TargetInfo.TARG_ID
                                            Exit For
                                        End If
                                    End If

                                End With
                            Next
                        End If

                        With targetsList.target(CurrentTargetElement)
                            ' Near the end, the call receives the uid, the current-target flag and
                            ' the ID found above. Axes are doubled, and thickness is thickAbove
                            ' plus thickBelow.
                            frm3D.CreateNewTargetForProposal(.name, strTargetClass, strElements, .lenMajorAxis.Value * 2, .widMinorAxis.Value * 2, .thickAbove.Value + .thickBelow.Value, -1, -1, 0, .dip.Value, .strike.Value, dblEWCenter, dblNsCenter, .tvd.Value, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, .uid, IsCurrentTarget, intTargetID, 0, 0, 0)
                        End With
                    End If
                End With
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fetches a well's target list from the server and creates viewer objects the same way as
    ''' LoadTargetFromTargetList_DDS, but never as the current target. The coordinate arguments are
    ''' ByVal starting values for the grid fallback, so the caller's variables are untouched. Each
    ''' target's own easting and northing items overwrite them, and later targets use whatever
    ''' values are held at that point.
    ''' </summary>
    Public Sub LoadTargetsToViewer(ByVal WellUid As String, ByVal dblLat As Double, ByVal dblLong As Double, ByVal dblEasting As Double, ByVal dblNorthing As Double)
        Try
            Dim objTargets As obj_targets = Nothing
            ' Only the well uid and the request name are supplied; the other arguments are empty
            ' strings.
            objTargets = GetDataFromServer(WellUid, "", "", "", "GetTarget_List", "")
            ' If the fetch returns Nothing, reading target raises an exception, and the handler at
            ' the end logs it.
            If objTargets.target.Count > 0 Then
                For CurrentTargetElement = 0 To objTargets.target.Count - 1
                    If Not objTargets.target(CurrentTargetElement).uid Is Nothing Then
                        Dim dblNsCenter As Double
                        Dim dblEWCenter As Double
                        Dim localX As Double
                        Dim localY As Double
                        If objTargets.target(CurrentTargetElement).dispNsCenter IsNot Nothing Then
                            dblNsCenter = objTargets.target(CurrentTargetElement).dispNsCenter.Value
                        Else
                            dblNsCenter = 0.0#
                        End If
                        If objTargets.target(CurrentTargetElement).dispEwCenter IsNot Nothing Then
                            dblEWCenter = objTargets.target(CurrentTargetElement).dispEwCenter.Value
                        Else
                            dblEWCenter = 0.0#
                        End If


                        'get location vars
                        With objTargets.target(CurrentTargetElement)
                            ' As in the other loaders, only location(0) is read. Latitude and
                            ' longitude are stored but never used for placement.
                            If .location(0).Items.Count > 0 Then
                                For CurrentLocationsElement = 0 To .location(0).Items.Count - 1
                                    Select Case .location(0).ItemsElementName(CurrentLocationsElement).ToString()
                                        Case "latitude"
                                            dblLat = .location(0).Items(CurrentLocationsElement).Value
                                        Case "longitude"
                                            dblLong = .location(0).Items(CurrentLocationsElement).Value
                                        Case "easting"
                                            dblEasting = .location(0).Items(CurrentLocationsElement).Value
                                        Case "northing"
                                            dblNorthing = .location(0).Items(CurrentLocationsElement).Value
                                        Case "localX"
                                            localX = .location(0).Items(CurrentLocationsElement).Value
                                        Case "localY"
                                            localY = .location(0).Items(CurrentLocationsElement).Value
                                    End Select
                                Next
                            End If
                        End With

                        With objTargets.target(CurrentTargetElement)
                            Dim strTargetClass As String
                            strTargetClass = GetTargetShapeFromWITSML(.typeTargetScope.ToString)

                            If strTargetClass = "LEASE LINE" OrElse strTargetClass = "HARD LINE" Then
                                If Not objTargets.target(CurrentTargetElement).targetSection Is Nothing _
                                AndAlso objTargets.target(CurrentTargetElement).targetSection.Length > 1 Then
                                    Dim strRDP As String = ""
                                    Dim localXofTargetSegment As Double
                                    Dim localYofTargetSegment As Double
                                    For currentSection = 0 To objTargets.target(CurrentTargetElement).targetSection.GetUpperBound(0)
                                        With objTargets.target(CurrentTargetElement).targetSection(currentSection)
                                            If .location(0).Items.Count > 0 Then
                                                For CurrentLocationsElement = 0 To .location(0).Items.Count - 1
                                                    Select Case .location(0).ItemsElementName(CurrentLocationsElement).ToString()
                                                        Case "localX"
                                                            localXofTargetSegment = .location(0).Items(CurrentLocationsElement).Value
                                                        Case "localY"
                                                            localYofTargetSegment = .location(0).Items(CurrentLocationsElement).Value
                                                    End Select
                                                Next
                                            End If
                                            strRDP &= localXofTargetSegment & "`" & localYofTargetSegment & "|"
                                        End With
                                    Next
                                    strRDP = strRDP.TrimEnd(New Char() {"|"c})
                                    ' The minor-axis width goes into the shared offset before each
                                    ' line is created, as in the DDS loader.
                                    intManyHardLineOffset = .widMinorAxis.Value

                                    With objTargets.target(CurrentTargetElement)
                                        frm3D.AddNewHardOrLeaseLine(strTargetClass, .name, "", -1, False, strRDP, .thickAbove.Value + .thickBelow.Value, .uid, False, 0, "softblue.bmp", 70, 0)
                                    End With
                                End If
                            Else
                                ' Centre fallback: both displacements must be zero. Grid values
                                ' are used when either is non-zero; otherwise the local offsets
                                ' are added to the project origin.
                                If dblEWCenter = 0.0# And dblNsCenter = 0.0# Then

                                    If dblEasting = 0 And dblNorthing = 0 Then
                                        dblEWCenter = localX + CurProject.OriginEasting
                                        dblNsCenter = localY + CurProject.OriginNorthing
                                    Else
                                        dblEWCenter = dblEasting
                                        dblNsCenter = dblNorthing
                                    End If

                                End If
                                Dim strElements As String = "DEFAULT" & "|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|" & _
                                                IIf(strTargetClass = "LITH", "TargetPlane", "QuickTarget")
                                With objTargets.target(CurrentTargetElement)
                                    ' No existing target is looked up here: the current-target
                                    ' flag is False and the target ID is 0.
                                    frm3D.CreateNewTargetForProposal(.name, strTargetClass, strElements, .lenMajorAxis.Value * 2, .widMinorAxis.Value * 2, .thickAbove.Value + .thickBelow.Value, -1, -1, 0, .dip.Value, .strike.Value, dblEWCenter, dblNsCenter, .tvd.Value, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, .uid, False, 0, 0, 0, 0)
                                End With
                            End If
                        End With
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure is logged and ends the whole load. Targets already passed to frm3D
            ' before the failure are kept.
            LogException(ex, "", "")
        End Try

    End Sub
End Module
