' Handles mouse picking, per-frame input and 3D labels for the Form3D view. The CheckInputMode
' routines read mouse, wheel and arrow-key state each frame. CheckInputMode_4 then calls
' ProcessMouseEvents, which uses bounding-box picks under the cursor. On the first pass after a
' press, ProcessMouseEvents classifies the hit as the projection handle, a target handle, another
' mesh or empty space, caches an inverse plane matrix and clears OnePassFlag. Later passes drag
' the chosen handle through that matrix. The draw routines add annotation leader lines and target
' billboard labels, and ProcessAnnoMarks fills the ToolStrip readout rows from a pipe-delimited
' mesh tag.
Imports TrueVision3D
Imports DxVBLibA

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The row count of its AnnotationForCurves table sets how many AnnotationText/AnnotationMark
    ''' entries DrawTextForAnnotations visits.
    ''' </summary>
    Friend WithEvents DataSet_Target As Dataset_Target
    Friend WithEvents ContextMenuForWayPoint As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenu3DProperties As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Readout rows for a picked point: row 1 holds the header, rows 2 to 8 hold values, and row 9
    ''' is kept hidden by ShowOrHidetxtRows.
    ''' </summary>
    Friend WithEvents txtRow1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow3 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow4 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow5 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow6 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow7 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow8 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtRow9 As System.Windows.Forms.ToolStripTextBox

    ''' <summary>
    ''' Indexed from 1 to Count by every loop in this class.
    ''' </summary>
    Public XTARGETS As XTargets

    ''' <summary>
    ''' Written only with the "No collision" strings when a click hits no mesh.
    ''' </summary>
    Private CollisionTestMeshName As String

    ''' <summary>
    ''' Cursor position used by CheckInputMode_3; ProcessMouseEvents reads into
    ''' tmpMouseX1/tmpMouseY1 instead.
    ''' </summary>
    Private tmpMouseX As Integer
    Private tmpMouseY As Integer
    ''' <summary>
    ''' Button states filled by GetAbsMouseState; a nonzero tmpMouseB2 on empty space is handled as
    ''' a right click.
    ''' </summary>
    Private tmpMouseB2 As Short
    Private tmpMouseB3 As Short
    ''' <summary>
    ''' Wheel readings compared by CheckInputMode_2 and CheckInputMode_4; a larger new value counts
    ''' as scrolling up.
    ''' </summary>
    Private tmpMouseScrollOld As Integer
    Private tmpMouseScrollNew As Integer

    ''' <summary>
    ''' The tag needs at least 14 pipe-separated fields. They are read as MD(2), Inc(8), Azm(9),
    ''' TVD(10), NS(11), EW(12) and DLS(13). The rows are shown first and hidden again if the tag is
    ''' too short. A true blnValue with an empty tag leaves the rows visible with their previous
    ''' text.
    ''' </summary>
    Public Sub ProcessAnnoMarks(blnValue As Boolean, strTag As String, Optional curWellID As Integer = 0, Optional IsRealAnno As Boolean = False)
        ShowOrHidetxtRows(blnValue)
        If blnValue = True AndAlso strTag <> "" Then
            Dim strTagArray As String() = strTag.Split("|"c)
            ' An upper bound below 13 means fewer than 14 fields, so the indices read below would
            ' not exist. A 10-field tag, for example, hides the rows and returns.
            If strTagArray.GetUpperBound(0) < 13 Then
                ShowOrHidetxtRows(False)
                Exit Sub
            End If
            txtRow1.TextBox.ForeColor = Color.Red
            ' A bold font is built only once; later calls see it is already bold and skip creating
            ' another Font.
            If Not txtRow1.TextBox.Font.Bold Then
                Dim fntBold As New Font(txtRow1.Font, FontStyle.Bold)
                txtRow1.TextBox.Font = fntBold
            End If
            Dim iSurveyNumber As Integer = -1
            ' Finds the first station of the well whose MD is at or beyond the tag MD. With
            ' stations at MD 0, 100 and 200 and a tag MD of 150, the result is index 2. Rounding
            ' both sides to 4 decimals lets a tag taken from a station match that same station
            ' despite float noise.
            If curWellID > 0 AndAlso CurXSurveys.IsContain(curWellID) Then
                For SurveyIndex As Integer = 0 To CurXSurveys(CStr(curWellID)).XSurvey.Count - 1
                    If Math.Round(CurXSurveys(CStr(curWellID)).XSurvey(SurveyIndex).MD, 4) >= Math.Round(CDbl(strTagArray(2)), 4) Then
                        iSurveyNumber = SurveyIndex
                        Exit For
                    End If
                Next
            End If
            If iSurveyNumber > -1 Then
                ' Real annotations always get the generic header, even when a station index was
                ' found.
                If IsRealAnno Then
                    txtRow1.TextBox.Text = "Point Data:"
                Else
                    txtRow1.TextBox.Text = "Survey # " & CStr(iSurveyNumber + 1) & " Data:"
                End If
            Else
                txtRow1.TextBox.Text = "Point Data:"
            End If
            txtRow2.TextBox.Text = "MD = " & Format(CDbl(strTagArray(2)), "0.00")
            txtRow3.TextBox.Text = "Inc = " & Format(CDbl(strTagArray(8)), "0.00")
            txtRow4.TextBox.Text = "Azm = " & Format(CDbl(strTagArray(9)), "0.00")
            ' EW comes from field 12 and is shown before NS from field 11, so the row order does
            ' not follow the field order.
            txtRow5.TextBox.Text = "EW = " & Format(CDbl(strTagArray(12)), "0.00")
            txtRow6.TextBox.Text = "NS = " & Format(CDbl(strTagArray(11)), "0.00")
            txtRow7.TextBox.Text = "TVD = " & Format(CDbl(strTagArray(10)), "0.00")
            txtRow8.TextBox.Text = "DLS = " & Format(CDbl(strTagArray(13)), "0.00")
            ' Index 0 always highlights station 0. For real annotations above 0, the station
            ' before the match is highlighted, the last one whose MD is below the point. In the
            ' example above, a real annotation highlights index 1 (MD 100). Nothing is highlighted
            ' when no station matched (-1).
            If iSurveyNumber = 0 Then
                HighLightSelectedStation(curWellID, iSurveyNumber)
            ElseIf iSurveyNumber > 0 Then
                If IsRealAnno Then HighLightSelectedStation(curWellID, iSurveyNumber - 1) Else HighLightSelectedStation(curWellID, iSurveyNumber)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rows 1 to 8 follow blnValue, while row 9 is hidden whatever is passed.
    ''' </summary>
    Public Sub ShowOrHidetxtRows(blnValue)
        txtRow1.Visible = blnValue
        txtRow2.Visible = blnValue
        txtRow3.Visible = blnValue
        txtRow4.Visible = blnValue
        txtRow5.Visible = blnValue
        txtRow6.Visible = blnValue
        txtRow7.Visible = blnValue
        txtRow8.Visible = blnValue
        txtRow9.Visible = False
    End Sub

    ''' <summary>
    ''' blnProposalSightClicked becomes True only when the current curve is the proposal curve; the
    ''' work curve and any other curve give False.
    ''' </summary>
    Private Sub GetCurrentSightForEditor()
        If indexCurrentCurve = indexWorkCurve Then
            blnProposalSightClicked = False
        ElseIf indexCurrentCurve = indexProposalCurve Then
            blnProposalSightClicked = True
        Else
            blnProposalSightClicked = False
        End If
    End Sub

    ' Turns the Hardline and lease lines off or on based on visible flag in XTARGET
    Public Sub OnOffHardLeaseLines(ForceOff As Boolean)
        If Not XTARGETS Is Nothing Then
            If XTARGETS.Count > 0 Then
                For WhichOne As Integer = 1 To XTARGETS.Count
                    ' Targets whose info row is deleted or detached are skipped entirely. ForceOff
                    ' disables every hard and lease line mesh. Otherwise each mesh is set back to
                    ' its own Visible flag, and other shapes are not touched.
                    If Not (XTARGETS(WhichOne).TargetInfo.RowState = DataRowState.Deleted OrElse XTARGETS(WhichOne).TargetInfo.RowState = DataRowState.Detached) Then
                        Select Case XTARGETS(WhichOne).TargetInfo.SHAPE
                            Case "HARD LINE", "LEASE LINE"
                                If ForceOff Then
                                    XTARGETS(WhichOne).TargetMesh.Enable(False)
                                Else
                                    XTARGETS(WhichOne).TargetMesh.Enable(XTARGETS(WhichOne).TargetInfo.Visible)
                                End If
                        End Select
                    End If
                Next
            End If
        End If
    End Sub
    ' Process mouse movement to see if user has mouse over a mesh.
    ' Meshes have tags that include the X & Y of the mesh in the survey array and
    ' has the information but if the handle is the one that is picked then
    ' the tag is associated with the parent mesh
    Private Sub ProcessMouseEvents()
        ' Records whether the hard and lease lines were switched off. Finally restores them only
        ' in that case, including after an exception or the early Exit Sub below.
        Dim blnCollisionNotNothing As Boolean = False
        Try
            If InputEngine Is Nothing Then Exit Sub
            ' When OnePassFlag is False, the handle chosen on an earlier click pass is dragged
            ' while the button stays down and a handle is selected.
            If OnePassFlag = False Then
                ' This else is for the space bar option
                If tmpMouseB1 <> 0 AndAlso MouseDownFlag AndAlso blnProHandle Then      ' For target placement - searches from center point outward for mesh collision
                    blnCollisionNotNothing = True
                    ' Hard and lease line meshes are disabled for the duration of the pick and
                    ' re-enabled in Finally.
                    OnOffHardLeaseLines(True)
                    InputEngine.GetAbsMouseState(tmpMouseX1, tmpMouseY1, tmpMouseB1, tmpMouseB2, tmpMouseB3)
                    CollisionResult = Scene.MousePicking(tmpMouseX1, tmpMouseY1, CONST_TV_OBJECT_TYPE.TV_COLLIDE_MESH, CONST_TV_TESTTYPE.TV_TESTTYPE_BOUNDINGBOX)
                    If CollisionResult.IsCollision() Then
                        ' A slightly improved version of the finding the current location of the target in TV3D
                        Dim strTmpMeshName As String = CollisionResult.GetCollisionMesh.GetMeshName
                        ' A target handle follows the cursor only while the pick lands on a handle
                        ' or on its parent mesh. Moving off the parent leaves the handle where it
                        ' was.
                        If blnTPHandle AndAlso (strTmpMeshName.StartsWith("Handle") Or strTmpMeshName = ParentMeshName) Then ' This has to be for ProHandle or TP Handle
                            ' If it finds a mesh name that starts with handle then we want to tie the vector location to that tag
                            ' Where this code get a little wacky is the fact that the mouse uses absolute screen locations
                            ' We are using the parent mesh to get Top, Left, Width and Height. All Target Prophandle meshes
                            ' have the same Top, Left, Width and Height as the parent
                            ' We don't, however, want the Handle because we changed the attributes of the handle to get it to
                            ' fit the parent.
                            ' In short, we want to use the location of the parent not the calculated Top, Left, Width, Height(this was set in VBLivex)
                            Dim tmpImpactPoint As D3DVECTOR = CollisionResult.GetImpactPoint
                            ' RevMatPlane1 was inverted from the parent's world matrix on the
                            ' click pass. Applying it turns the world impact point into the
                            ' parent's local coordinates, and y is forced to 0 so the handle stays
                            ' on that plane.
                            TV8math.TVVec3TransformCoord(vtCollisionProjHandle, tmpImpactPoint, RevMatPlane1)
                            curHandle.SetPosition(vtCollisionProjHandle.x, 0, vtCollisionProjHandle.z)
                        ElseIf Not blnTPHandle Then ' If they move the mouse outside of the parent then the mesh.
                            Dim tmpImpactPoint As D3DVECTOR = CollisionResult.GetImpactPoint
                            TV8math.TVVec3TransformCoord(vtCollisionProjHandle, tmpImpactPoint, RevMatPlane1)
                            ' The projection handle moves only while the local point lies within
                            ' length 1 of the plane origin. A local point of (0.6, 0, 0.8) has
                            ' length 1 and is accepted, while (0.9, 0, 0.9) has length about 1.27
                            ' and is ignored.
                            If TV8math.VModulus(vtCollisionProjHandle) <= 1 Then ProHandle.SetPosition(vtCollisionProjHandle.x, 0, vtCollisionProjHandle.z)
                        End If
                    End If
                End If
            Else
                ' Click pass: either button counts once MouseDownFlag is set. The branches below
                ' classify the hit and set the state that the drag branch reads on later passes.
                If (tmpMouseB1 <> 0 Or tmpMouseB2 <> 0) And MouseDownFlag Then
                    blnCollisionNotNothing = True
                    OnOffHardLeaseLines(True)
                    InputEngine.GetAbsMouseState(tmpMouseX1, tmpMouseY1, tmpMouseB1, tmpMouseB2, tmpMouseB3)
                    CollisionResult = Scene.MousePicking(tmpMouseX1, tmpMouseY1, CONST_TV_OBJECT_TYPE.TV_COLLIDE_MESH, CONST_TV_TESTTYPE.TV_TESTTYPE_BOUNDINGBOX)
                    If CollisionResult.IsCollision() Then
                        Dim TmpColMesh As TVMesh = CollisionResult.GetCollisionMesh()
                        Dim TmpName As String = TmpColMesh.GetMeshName()
                        ' Selecting the projection handle caches the inverse of Plane(1)'s matrix
                        ' for the drag branch and installs the waypoint context menu.
                        If TmpName = "ProHandle" Then
                            Collision3CharMN = "Pro"
                            blnProHandle = True
                            PreProHandle = True
                            blnTPHandle = False
                            SetContextMenuForWayPoint()
                            Picture0.ContextMenuStrip = ContextMenuForWayPoint
                            MatPlane1 = Plane(1).GetMatrix
                            TV8math.TVMatrixInverse(RevMatPlane1, 1, MatPlane1)
                        ElseIf TmpName.StartsWith("Handle") = True Then
                            Collision3CharMN = "Han"
                            blnProHandle = True
                            blnTPHandle = True
                            SetContextMenuForWayPoint()
                            Picture0.ContextMenuStrip = ContextMenuForWayPoint
                            curHandle = CollisionResult.GetCollisionMesh()
                            ParentMeshName = curHandle.Tag
                            Dim tempMesh As TVMesh = TVGlobalsForForm3D.GetMesh(ParentMeshName)
                            ' If the parent mesh is not found, the method leaves before
                            ' OnePassFlag is cleared. The next call then runs the click pass
                            ' again.
                            If tempMesh Is Nothing Then
                                Exit Sub
                            End If
                            MatPlane1 = tempMesh.GetMatrix
                            TV8math.TVMatrixInverse(RevMatPlane1, 1, MatPlane1)
                        Else
                            ' For any other mesh, the pick is repeated with fresh mouse state.
                            ' CollisionMeshTag is set before the mesh and impact point go to
                            ' ProcessCollidedMesh.
                            blnProHandle = False
                            InputEngine.GetAbsMouseState(tmpMouseX1, tmpMouseY1, tmpMouseB1, tmpMouseB2, tmpMouseB3)
                            CollisionResult = Scene.MousePicking(tmpMouseX1, tmpMouseY1, CONST_TV_OBJECT_TYPE.TV_COLLIDE_MESH, CONST_TV_TESTTYPE.TV_TESTTYPE_BOUNDINGBOX)
                            If CollisionResult.IsCollision() Then
                                Dim collidedMesh As TVMesh = CollisionResult.GetCollisionMesh()
                                Dim tmpImpactPoint As D3DVECTOR = CollisionResult.GetImpactPoint
                                Dim strTmpMeshName As String = collidedMesh.GetMeshName
                                CollisionMeshTag = collidedMesh.Tag
                                ProcessCollidedMesh(collidedMesh, tmpImpactPoint)
                            End If
                        End If
                    Else
                        ' If there is no collision then we look to see if bHideMouseClickMeasure an eventually remove object.
                        blnProHandle = False
                        CollisionTestMeshName = "No collision"
                        Picture0.ContextMenuStrip = Nothing
                        ' A right click on empty space installs the 3D properties menu, after
                        ' ProcessClipboardData has prepared it. GetCurrentSightForEditor then
                        ' records which curve is current.
                        If tmpMouseB2 <> 0 Then
                            CollisionTestMeshName = "No collision_Right Click"
                            Collision3CharMN = "Else"
                            ' These kinds of clicks represent user is requesting some form of menu.
                            ProcessClipboardData(ContextMenu3DProperties)
                            Picture0.ContextMenuStrip = ContextMenu3DProperties
                            GetCurrentSightForEditor()
                        End If
                    End If
                    ' Ends the click pass so following calls take the drag branch until
                    ' OnePassFlag is set again.
                    OnePassFlag = False
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the per-frame caller keeps running.
            LogException(ex)
        Finally
            If blnCollisionNotNothing = True Then
                OnOffHardLeaseLines(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Restores the same state that an empty-space right click sets: no target selection and the 3D
    ''' properties menu.
    ''' </summary>
    Public Sub ClearTargetLookat()
        Collision3CharMN = "Else"
        Picture0.ContextMenuStrip = ContextMenu3DProperties
    End Sub
    ''' <summary>
    ''' Zoom step is sqrt(radius × elapsed / 50). At radius 100 with 20 elapsed this gives sqrt(40)
    ''' ≈ 6.32, so the radius becomes 106.32 when scrolling up or 93.68 when scrolling down. A
    ''' radius at or below the limit is reset to 1, though a single step down from just above 1 can
    ''' land below it. Picking runs on every call, after the zoom step.
    ''' </summary>
    Public Sub CheckInputMode_4()                                                           ' Used for the mouse or pen in 3D like moving around in DXF, WITS, etc.
        If tmpMouseScrollNew > tmpMouseScrollOld Then
            If sngRadius > 0 Then
                sngRadius = sngRadius + Math.Sqrt(sngRadius * TV8.TimeElapsed / 50)
            Else
                sngRadius = 1
            End If
        ElseIf tmpMouseScrollNew < tmpMouseScrollOld Then
            If sngRadius > 1 Then
                sngRadius = sngRadius - Math.Sqrt(sngRadius * TV8.TimeElapsed / 50)
            Else
                sngRadius = 1
            End If
        End If
        ProcessMouseEvents()
    End Sub
    ''' <summary>
    ''' LR and UD start at 0 on each call, so each held arrow key nudges the projection handle by
    ''' 0.01 per frame. Up lowers z and left raises x.
    ''' </summary>
    Public Sub CheckInputMode_2()                                                           ' Used for the mouse or pen in 3D like moving around in DXF, WITS, etc.
        If InputEngine Is Nothing Then Exit Sub
        Dim LR As Double                                                                    ' Temporary left-right (horizontal) variable, used for user moving pro-handle
        Dim UD As Double                                                                    ' Temporary up-down (vertical) variable, used for user moving pro-handle
        If blnMoveTargetPoint = True Then
            Dim CurProHandleLoc As D3DVECTOR = ProHandle.GetPosition
            If InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_UP) Then UD = UD - 0.01
            If InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_DOWN) Then UD = UD + 0.01
            If InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_LEFT) Then LR = LR + 0.01
            If InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_RIGHT) Then LR = LR - 0.01
            ProHandle.SetPosition(CurProHandleLoc.x + LR, CurProHandleLoc.y, CurProHandleLoc.z + UD)
        End If
        ' Scrolling cancels camera rotation and shifts YOffsetCamera by elapsed/80. An unchanged
        ' wheel leaves it as is.
        Select Case tmpMouseScrollNew
            Case Is > tmpMouseScrollOld
                sngRotateCamera = 0
                YOffsetCamera = YOffsetCamera - TV8.TimeElapsed / 80  ' Move the camera down the hole
            Case Is < tmpMouseScrollOld
                sngRotateCamera = 0
                YOffsetCamera = YOffsetCamera + TV8.TimeElapsed / 80 ' Move the camera up the hole
            Case tmpMouseScrollOld
                YOffsetCamera = YOffsetCamera
        End Select
        ' The first button strafes one way and the second the other, each by elapsed/200, so
        ' holding both cancels out.
        If tmpMouseB1 <> 0 Then sngStrafe = sngStrafe - (TV8.TimeElapsed / 200)         ' Flipped from Direction to strafe
        If tmpMouseB2 <> 0 Then sngStrafe = sngStrafe + (TV8.TimeElapsed / 200)         ' Flipped from Direction to strafe
    End Sub
    'Creates new code to read surveys and their tvd info.
    Public Sub CheckInputMode_3()
        ' Uses its own bounding-box pick under the cursor, independent of the click/drag state in
        ' ProcessMouseEvents.
        If InputEngine Is Nothing Then Exit Sub
        InputEngine.GetAbsMouseState(tmpMouseX, tmpMouseY, tmpMouseB1, tmpMouseB2, tmpMouseB3)
        CollisionResult = Scene.MousePicking(tmpMouseX, tmpMouseY, CONST_TV_OBJECT_TYPE.TV_COLLIDE_MESH, CONST_TV_TESTTYPE.TV_TESTTYPE_BOUNDINGBOX)
        If CollisionResult.IsCollision() Then
            Dim coll As TVCollisionResult = CollisionResult
            Dim TmpColMesh As TVMesh = coll.GetCollisionMesh()
            Dim TmpName As String = TmpColMesh.GetMeshName()
            ' Cylinder mesh names are comma-separated, with integer fields 1 and 2 used as the two
            ' Surv_md indices. Strings.Left returns the whole name when it is shorter than 8
            ' characters.
            If Strings.Left(TmpName, 8) = "Cylinder" Then
                Dim tmppoint As D3DVECTOR
                ' The impact point is scaled by 20 before GetInfoForPoint.
                tmppoint.x = coll.GetImpactPoint.x * 20
                tmppoint.y = coll.GetImpactPoint.y * 20
                tmppoint.z = coll.GetImpactPoint.z * 20
                Dim tmpSplit() As String 'The survey that it it and its point
                tmpSplit = Split(TmpName, ",")
                If tmpMouseB1 <> 0 Then
                    ' On a left click, currentMD is the station's MD plus the value
                    ' GetInfoForPoint returns for the scaled point.
                    currentMD = Surv_md(CInt(tmpSplit(1)), CInt(tmpSplit(2))) + GetInfoForPoint(tmppoint, CInt(tmpSplit(1)), CInt(tmpSplit(2)))
                End If
            ElseIf Strings.Left(TmpName, 6) = "Target" Then
                If tmpMouseB1 <> 0 Then
                    Dim tmpMeshTarget As TVMesh = coll.GetCollisionMesh()
                End If
            End If
        End If
    End Sub
    Private Sub DrawTextForAnnotations()
        ' Draws a line from each mark to its text mesh, only when the text mesh is enabled and
        ' both meshes exist.
        If blnShow3DTextFor3DAnnotations = False Then Exit Sub
        Dim SizeOfAnnotations As Integer
        SizeOfAnnotations = DataSet_Target.AnnotationForCurves.Rows.Count
        If SizeOfAnnotations = 0 Then Exit Sub
        'Draw Annotations
        For Index = 0 To SizeOfAnnotations - 1
            If Not AnnotationText(Index) Is Nothing AndAlso Not AnnotationMark(Index) Is Nothing Then
                If AnnotationText(Index).IsMeshEnabled Then
                    Dim tmpAnnoObjCircle As TVMesh = AnnotationText(Index)
                    Dim posAnnoMark As D3DVECTOR = AnnotationMark(Index).GetPosition
                    Dim posAnnoText As D3DVECTOR = AnnotationText(Index).GetPosition
                    Scr.DRAW_Line3D(CSng(posAnnoMark.x), CSng(posAnnoMark.y), CSng(posAnnoMark.z), CSng(posAnnoText.x), CSng(posAnnoText.y), CSng(posAnnoText.z), intAnnotationFontColor, -2)
                    tmpAnnoObjCircle = Nothing
                End If
            End If
        Next
        'Draw projected annotation
        For Index = 0 To AnnoProjText.GetUpperBound(0)
            If Not AnnoProjText(Index) Is Nothing AndAlso Not AnnoProjMark(Index) Is Nothing Then
                If AnnoProjText(Index).IsMeshEnabled Then
                    Dim tmpAnnoObjCircle As TVMesh = AnnoProjText(Index)
                    Dim posAnnoMark As D3DVECTOR = AnnoProjMark(Index).GetPosition
                    Dim posAnnoText As D3DVECTOR = AnnoProjText(Index).GetPosition
                    Scr.DRAW_Line3D(CSng(posAnnoMark.x), CSng(posAnnoMark.y), CSng(posAnnoMark.z), CSng(posAnnoText.x), CSng(posAnnoText.y), CSng(posAnnoText.z), intAnnotationFontColor, -2)
                    tmpAnnoObjCircle = Nothing
                End If
            End If
        Next
    End Sub
    Private Sub DrawTextForTargets(ByVal indexViewport As Integer)
        If blnShowTargetFlag = False Then Exit Sub

        'Draw 3D text for all targets
        If Not XTARGETS Is Nothing Then
            Dim SizeOfTargets As Integer = XTARGETS.Count
            For Index As Integer = 1 To SizeOfTargets
                Dim curMesh As TVMesh = XTARGETS(Index).TargetMesh
                If Not XTARGETS(Index).TargetMesh Is Nothing Then
                    If curMesh.IsMeshEnabled Then         'Targets are visible
                        'Label the targets
                        Dim strText As String
                        ' Subsea = 0 labels the raw TVD. Otherwise the label shows TVD plus the
                        ' project's RefTVDToMSL, so a TVD of 5000 with 80 displays "5080.00".
                        If XTARGETS(Index).TargetInfo.Subsea = 0 Then
                            strText = XTARGETS(Index).TargetInfo.NAME & vbNewLine & strSubseaDepth & Format(XTARGETS(Index).TargetInfo.TVD, "0.00")
                        Else
                            strText = XTARGETS(Index).TargetInfo.NAME & vbNewLine & strRKBTVD & Format(XTARGETS(Index).TargetInfo.TVD + CurProject.RefTVDToMSL, "0.00")
                        End If

                        'Get the local information
                        Dim ShapeType As String = ""
                        Dim xDiff As Double
                        Dim yDiff As Double
                        Dim zDiff As Double
                        Dim xOffset As Double
                        Dim zOffset As Double
                        Dim RKB_DipRadian As Double
                        Dim RKB_DirectionRadian As Double
                        With XTARGETS(Index).TargetInfo
                            ' Shape names are trimmed and uppercased before matching. Unlisted
                            ' shapes leave xDiff and zDiff at 0, so their label sits at the mesh
                            ' position.
                            ShapeType = .SHAPE.Trim.ToUpper
                            RKB_DipRadian = CDbl(.RKB_DIP) * DTR
                            RKB_DirectionRadian = CDbl(.RKB_DIRECTION) * DTR
                            Select Case ShapeType
                                Case "HARD LINE", "LEASE LINE", "POLYGON"
                                    xDiff = 0
                                    ' xDiff is half the shape's main dimension times 0.05. zDiff
                                    ' lifts the label by half the thickness along the dip plus
                                    ' three font sizes, both scaled by 0.05.
                                    zDiff = .Thickness / 2 * 0.05 * Math.Cos(RKB_DipRadian) + 3 * sngTargetFontSize * 0.05
                                Case "RECTANGLE", "ELLIPSE"
                                    xDiff = .Side_B / 2 * 0.05
                                    zDiff = 0.05 * Math.Cos(RKB_DipRadian) + 3 * sngTargetFontSize * 0.05
                                Case "CUBE", "ELLIPSOID", "LITH"
                                    xDiff = .Side_B / 2 * 0.05
                                    zDiff = .Thickness / 2 * 0.05 * Math.Cos(RKB_DipRadian) + 3 * sngTargetFontSize * 0.05
                                Case "POINT", "OTHER", "WAYPOINT3D"
                                    xDiff = .Circle_Diameter / 2 * 0.05
                                    zDiff = 0.05 * Math.Cos(RKB_DipRadian) + 3 * sngTargetFontSize * 0.05
                                Case "SQUARE", "CIRCLE"
                                    xDiff = .Side_A / 2 * 0.05
                                    zDiff = 0.05 * Math.Cos(RKB_DipRadian) + 3 * sngTargetFontSize * 0.05
                                Case "CYLINDER"
                                    xDiff = .Circle_Diameter / 2 * 0.05
                                    zDiff = .Thickness / 2 * 0.05 * Math.Cos(RKB_DipRadian) + 3 * sngTargetFontSize * 0.05
                            End Select

                            'Calculate the Y Diff FIRST!
                            yDiff = xDiff * Math.Sin(RKB_DipRadian)
                            If yDiff > 0 Then
                                'Target's dip is positive
                                xOffset = -xDiff * Math.Cos(RKB_DirectionRadian) * Math.Cos(RKB_DipRadian)
                                zOffset = xDiff * Math.Sin(RKB_DirectionRadian) * Math.Cos(RKB_DipRadian)
                                yDiff = yDiff + zDiff
                            Else
                                'Target's dip is NEGATIVE
                                yDiff = -yDiff + zDiff
                                xOffset = +xDiff * Math.Cos(RKB_DirectionRadian) * Math.Cos(RKB_DipRadian)
                                zOffset = -xDiff * Math.Sin(RKB_DirectionRadian) * Math.Cos(RKB_DipRadian)
                            End If
                        End With

                        Text_Renamed.TextureFont_DrawBillboardText(strText, CSng(curMesh.GetPosition.x + xOffset), _
                                                                    CSng(curMesh.GetPosition.y + yDiff), _
                                                                    CSng(curMesh.GetPosition.z + zOffset), intTargetFontColor, _
                                                                    CInt(TextFontBillboard), 0.4, 0.4)
                    End If

                    If blnShow3DLinesForHardLine = True Then
                        Draw3DLinesForHardLine(indexViewport, Index)
                    End If
                End If
                curMesh = Nothing
            Next
        End If
    End Sub
    Public Sub SetNSEnableText(ByVal blnNorthText As Boolean)
        Try
            ' North and south label sets are switched opposite to each other, over indices 0 to
            ' |maxAdjustedY| on the positive side and 0 to |minAdjustedY| on the negative side.
            ' The Double bound is converted to Integer, so 12.4 covers indices 0 to 12. Indices
            ' past an array's end are skipped.
            Dim absY = Math.Abs(maxAdjustedY)
            Dim i As Integer
            For i = 0 To absY
                If i <= Text3DNorthPos.GetUpperBound(0) Then
                    If Not Text3DNorthPos(i) Is Nothing Then Text3DNorthPos(i).Enable(blnNorthText)
                End If
                If i <= Text3DSouthPos.GetUpperBound(0) Then
                    If Not Text3DSouthPos(i) Is Nothing Then Text3DSouthPos(i).Enable(Not blnNorthText)
                End If
            Next
            absY = Math.Abs(minAdjustedY)
            For i = 0 To absY
                If i <= Text3DNorthNeg.GetUpperBound(0) Then
                    If Not Text3DNorthNeg(i) Is Nothing Then Text3DNorthNeg(i).Enable(blnNorthText)
                End If
                If i <= Text3DSouthNeg.GetUpperBound(0) Then
                    If Not Text3DSouthNeg(i) Is Nothing Then Text3DSouthNeg(i).Enable(Not blnNorthText)
                End If
            Next
        Catch ex As Exception
            ' Failures are logged and swallowed, so some labels may already have been switched.
            LogException(ex)
        End Try
    End Sub
End Class
