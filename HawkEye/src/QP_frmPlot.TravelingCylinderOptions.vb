' Handles the traveling-cylinder options of the plot form. Radio buttons, check boxes and the
' interval combo write orientation, reference curve, MD window and display settings into MyGraphs;
' DO_TCCALCULATIONS then rebuilds TC_DistRecs and arrTC, and UpdateTCPlot redraws. JumpStep slides
' the MD window along the chosen curve's survey range, clamped to its ends, before recalculating.
' Clicking a plotted point finds its distance record, moves the 3D view to that MD and aims the
' camera along the separation vector. Button13 moves frm3D's right-hand tab control into a
' floating form, and TempFormClosing puts the saved pages back; most handlers return early while
' blnloading or StartForm is set.
Imports TrueVision3D
Imports DxVBLibA

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placement of the 3D view relative to the TC panel. The quadrant buttons pass FirstQuad to
    ''' FourthQuad as the first argument of SetTC3Dposition, and Max passes the current
    ''' MyGraphs.TC3dPos as the second.
    ''' </summary>
    Public Enum TC3DPosition
        HVPlot = -1
        TCpanel = 0
        FirstQuad = 1
        SecondQuad = 2
        ThirdQuad = 3
        FourthQuad = 4
        Custom = 5
        Circular = 6
        Max = 7
    End Enum
    Public Enum CrvTypes
        GR = 0
        RES
        PRES
        WOB
        RPM
        FLOW
        INCL
        ROP
        ECD
    End Enum
    Public Enum Outputto
        Screen = -1
        Printer = 0
    End Enum
    ''' <summary>
    ''' DO_TCCALCULATIONS passes All to GetNormalDist_TC.
    ''' </summary>
    Public Enum CommScope
        All = 0
        Horizontal = 1
        Vertical = 2
    End Enum
    ''' <summary>
    ''' Members up to CURVESxy take 0 to 6 implicitly; TARGETSVERT and TARGETSXY are fixed at 9 and
    ''' 10, so 7 and 8 have no member.
    ''' </summary>
    Public Enum LABELSCOPE
        [ALL] = 0
        VERTICAL
        HORIZONTAL
        CASING
        CURVEVERT
        SLOTLABELS
        CURVESxy
        TARGETSVERT = 9
        TARGETSXY = 10
    End Enum
    Private Enum LeftButtonMode
        Zoommode = 1
        Measuremode = 2
    End Enum

#Region "Drill Plan Calculations"

    Private Sub radTrueNorth_CheckedChanged _
    (sender As Object, e As EventArgs) Handles _
    radTrueNorth.CheckedChanged,
    radGridNorth.CheckedChanged,
    radHighSide.CheckedChanged,
    radRefPlan.CheckedChanged,
    radAsDrilled.CheckedChanged

        If blnloading Then Exit Sub
        If sender.Checked = False Then Exit Sub
        ' sender is used late bound, which needs Option Strict off; the name is upper-cased so the
        ' cases match in any casing.
        Select Case sender.name.ToString.ToUpper
            Case "RADTRUENORTH"
                MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.TrueNorth
            Case "RADGRIDNORTH"
                MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.GridNorth
            Case "RADHIGHSIDE"
                MyGraphs.TCRefOrientation = GraphSettings.TCOrientation.HighSide
            ' Plan and as-drilled leave the orientation alone. Their effect comes later, when
            ' DO_TCCALCULATIONS reads radRefPlan.Checked to choose the proposal or work curve.
            Case "RADREFPLAN"
            Case "RADASDRILLED"
            Case Else
        End Select

        DO_TCCALCULATIONS()
        UpdateTCPlot()
    End Sub

    ''' <summary>
    ''' Any string other than exactly "PROPOSAL" selects the as-drilled survey. The redraw happens
    ''' inside DO_TCCALCULATIONS, and only when records were produced.
    ''' </summary>
    Private Sub ChangeRefCurve(ByVal strInput As String)
        If blnloading Then Exit Sub
        If strInput = "PROPOSAL" Then
            MyGraphs.TCCenterRef = GraphSettings.TCTypeREF.Plan
            frm3D.ChangeCurCurve("PROPOSAL", False, True, True)
        Else
            MyGraphs.TCCenterRef = GraphSettings.TCTypeREF.AsDrilled
            frm3D.ChangeCurCurve("SURVEY", False, True, True)
        End If
        DO_TCCALCULATIONS()
    End Sub

    ''' <summary>
    ''' Only stores the flag, with no recalculation or redraw, so the change shows at the next plot
    ''' update.
    ''' </summary>
    Private Sub chkShowNoGo_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowNoGo.CheckedChanged
        MyGraphs.TCShowNoGo = CBool(sender.checked)
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        DO_TCCALCULATIONS()
    End Sub


    ''' <summary>
    ''' Reads the MD window into MyGraphs, computes normal-plane distance records against the
    ''' reference curve, turns them into plot points and redraws.
    ''' </summary>
    Public Sub DO_TCCALCULATIONS()
        Dim FromMD As Double = 0.0
        Dim ToMD As Double = 0.0
        Dim sngMaxEllipseInt As Double = 100.0

        ' Non-numeric text leaves the bound at 0, so two blank boxes give the window 0 to 0.
        If IsNumeric(txtfromMD.Text) Then FromMD = CDbl(txtfromMD.Text)
        If IsNumeric(txtToMD.Text) Then ToMD = CDbl(txtToMD.Text)
        If IsNumeric(lblScale.Text) Then sngMaxEllipseInt = 500

        MyGraphs.TCStartMD = FromMD
        MyGraphs.TCEndMD = ToMD

        ' IIf evaluates both indexes and picks one. -1 means no such curve, and the routine exits
        ' before TCHasBeenCalculated is set.
        Dim iDATA As Integer = CInt(IIf(radRefPlan.Checked, indexProposalCurve, indexWorkCurve))
        If iDATA = -1 Then Exit Sub
        GetNormalDist_TC(TC_DistRecs, iDATA, CommScope.All, FromMD, ToMD, 50, 2500, "Normal")
        ' An upper bound above 0 means at least two records. With fewer, arrTC and the plot keep
        ' their previous contents, yet TCHasBeenCalculated is still set.
        If TC_DistRecs.GetUpperBound(0) > 0 Then
            TC_GetArrPoints(arrTC, TC_DistRecs, True)
            UpdateTCPlot()
        End If
        TCHasBeenCalculated = True
    End Sub

    ''' <summary>
    ''' Clearing the reference after Dispose makes a second call do nothing.
    ''' </summary>
    Public Sub DestroyCircularRegion()
        If Not CircularRegion Is Nothing Then
            CircularRegion.Dispose()
            CircularRegion = Nothing
        End If
    End Sub


#End Region

    Private Sub radTCPanel_CheckedChanged(sender As Object, e As EventArgs) _
    Handles _
    radCircular.CheckedChanged,
    radQuad2.CheckedChanged,
    radQuad4.CheckedChanged,
    radQuad1.CheckedChanged,
    radQuad3.CheckedChanged

        Dim rad As RadioButton = CType(sender, RadioButton)
        If StartForm Then Exit Sub
        If lastradButton = "RADCIRCULAR" Then MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
        RESET3DView()
        If Not sender.checked Then lastradButton = sender.name.ToString.ToUpper
        Select Case sender.name.ToString.ToUpper
            Case "RADTCPANEL"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
                Else : Exit Sub
                End If
                SetTC3Dposition(QP_frmPlot.TC3DPosition.TCpanel, QP_frmPlot.TC3DPosition.TCpanel)
            Case "RADCIRCULAR"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.CIRCULAR
                Else : Exit Sub
                End If
                ' The Graphics from CreateGraphics is disposed at once. The white clear is not
                ' kept by the control, so UpdateTCPlot and DrawTCCircle repaint over it.
                Dim gr As Graphics = TCPic.CreateGraphics()
                gr.Clear(Color.White)
                gr.Dispose()
                UpdateTCPlot()
                ResetCircularView()
                DrawTCCircle()
                PBList(3).BringToFront()

            Case "RADQUAD1"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
                Else : Exit Sub
                End If
                SetTC3Dposition(QP_frmPlot.TC3DPosition.FirstQuad, QP_frmPlot.TC3DPosition.TCpanel)
            Case "RADQUAD2"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
                Else : Exit Sub
                End If
                SetTC3Dposition(QP_frmPlot.TC3DPosition.SecondQuad, QP_frmPlot.TC3DPosition.TCpanel)
            Case "RADQUAD3"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
                Else : Exit Sub
                End If
                SetTC3Dposition(QP_frmPlot.TC3DPosition.ThirdQuad, QP_frmPlot.TC3DPosition.TCpanel)
            Case "RADQUAD4"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
                Else : Exit Sub
                End If
                SetTC3Dposition(QP_frmPlot.TC3DPosition.FourthQuad, QP_frmPlot.TC3DPosition.TCpanel)
            Case "RADTCMAX"
                If sender.checked Then
                    MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR
                Else : Exit Sub
                End If
                ' Max is the only case that passes the current MyGraphs.TC3dPos rather than
                ' TCpanel as the second position.
                SetTC3Dposition(QP_frmPlot.TC3DPosition.Max, CType(MyGraphs.TC3dPos, QP_frmPlot.TC3DPosition))
            Case Else
        End Select
    End Sub


    ''' <summary>
    ''' Only chkIncludeTRUE is wired here, and its name is matched case-sensitively. The flag change
    ''' redraws without recalculating.
    ''' </summary>
    Private Sub chkTC3D_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncludeTRUE.CheckedChanged

        If StartForm Then Exit Sub
        Select Case sender.name
            Case "chkTC3D"
            Case "chkIncludeTRUE"
                MyGraphs.TCIncludeTRUE = sender.checked
            Case Else
        End Select
        UpdateTCPlot()
    End Sub


    ''' <summary>
    ''' Builds the floating form only when none exists or the old one was disposed; otherwise it
    ''' just brings the open one forward.
    ''' </summary>
    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click
        If ProximityForm Is Nothing OrElse ProximityForm.IsDisposed Then
            ProximityForm = New Form()
            frm3dTabs = New Control()
            AddHandler ProximityForm.Load, AddressOf TempformLoad
            AddHandler ProximityForm.FormClosing, AddressOf TempFormClosing
        Else
            ProximityForm.BringToFront()
            Exit Sub
        End If
        ' A slot a page; the ReDim Preserve below keeps those filled.
        ReDim arrTabs(frm3D.RightTab.TabPages.Count - 1)
        Dim iTabPage = 0
        For iTabPage = 0 To frm3D.RightTab.TabPages.Count - 1
            arrTabs(iTabPage) = frm3D.RightTab.TabPages(iTabPage)
        Next
        ' After the For loop, iTabPage equals Count (5 pages leave it at 5), so this ReDim keeps
        ' the upper bound at Count-1 and no slot is lost.
        ReDim Preserve arrTabs(iTabPage - 1)
        ' Removing from the last index down keeps the indexes of the pages still to be removed
        ' valid.
        For iTabPage = frm3D.RightTab.TabPages.Count - 1 To 0 Step -1
            frm3D.RightTab.TabPages.RemoveAt(iTabPage)
        Next
        ' Only these three pages are shown in the floating form; arrTabs still holds every
        ' original page for restoring.
        frm3D.RightTab.TabPages.Add(frm3D.tabProximity)
        frm3D.RightTab.TabPages.Add(frm3D.tabLadderPlot)
        frm3D.RightTab.TabPages.Add(frm3D.TabAlert)
        With ProximityForm
            frm3dTabs = frm3D.RightTab
            .Size = New System.Drawing.Size(500, 500)
            frm3dTabs.Dock = DockStyle.Fill
            .Controls.Add(frm3dTabs)
            .StartPosition = FormStartPosition.CenterScreen
            .MinimizeBox = False
            .MinimumSize = New System.Drawing.Size(500, 500)
            .Show()
            .BringToFront()
            .TopMost = True
        End With

    End Sub

    Public Sub TempformLoad()

    End Sub

    ''' <summary>
    ''' Clears the pages, re-adds every saved page in its original order, then docks RightTab back
    ''' into frm3D.SixthContainer.Panel2. That takes it out of the closing form's controls.
    ''' </summary>
    Public Sub TempFormClosing()
        Dim iTabPage As Integer

        For iTabPage = frm3D.RightTab.TabPages.Count - 1 To 0 Step -1
            frm3D.RightTab.TabPages.RemoveAt(iTabPage)
        Next
        For iTabPage = 0 To arrTabs.GetUpperBound(0)
            frm3D.RightTab.TabPages.Add(arrTabs(iTabPage))
        Next
        frm3D.RightTab.Dock = DockStyle.Fill
        frm3D.SixthContainer.Panel2.Controls.Add(frm3D.RightTab)
    End Sub

    ''' <summary>
    ''' Steps the MD window back by the amount shown in lblStep; Button7 steps it forward.
    ''' </summary>
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        JumpStep(-CDbl(lblStep.Text))
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        JumpStep(CSng(lblStep.Text))
    End Sub

    ''' <summary>
    ''' Shifts both MD bounds by sngStep within the curve's first station MD and its last station MD
    ''' minus 1. Below the start, the window snaps to [min, min+|step|]. Near the end it pins to
    ''' [max-|step|, max]. Otherwise both bounds move and are clamped separately.
    ''' </summary>
    Public Sub JumpStep(ByVal sngStep As Single)
        Dim ePosition As Integer = CInt(IIf(radRefPlan.Checked, indexProposalCurve, indexWorkCurve))
        If ePosition = -1 Then Exit Sub
        Dim SurMinMD As Double = CurXSurveys(CStr(ePosition)).XSurvey(0).MD
        ' Example: stations from 0 to 1001 give SurMinMD 0 and SurMaxMD 1000.
        Dim SurMaxMD As Double = CurXSurveys(CStr(ePosition)).XSurvey(CurXSurveys(CStr(ePosition)).XSurvey.Count - 1).MD - 1
        If Not IsNumeric(txtfromMD.Text) Then txtfromMD.Text = CStr(0)
        Dim newFromMD As Double = CSng(txtfromMD.Text) + sngStep
        If Not IsNumeric(txtToMD.Text) Then txtToMD.Text = CStr(0)
        Dim NewToMD As Double = CSng(txtToMD.Text) + sngStep
        If NewToMD > SurMaxMD Then NewToMD = SurMaxMD
        If newFromMD < SurMinMD Then newFromMD = SurMinMD

        ' Example: window 100 to 300 with step -200 gives 100-200 = -100 < 0, so From becomes 0
        ' and To becomes 0+200 = 200.
        If CSng(txtfromMD.Text) + sngStep < SurMinMD Then
            txtfromMD.Text = Format(SurMinMD, "0")
            If SurMinMD + Math.Abs(sngStep) <= SurMaxMD Then
                txtToMD.Text = Format(SurMinMD + Math.Abs(sngStep), "#")
            Else : txtToMD.Text = Format(SurMaxMD, "#")
            End If
        ElseIf newFromMD > SurMaxMD - Math.Abs(sngStep) Then
            txtToMD.Text = Format(SurMaxMD, "#")
            If SurMaxMD - Math.Abs(sngStep) < 0 Then
                txtfromMD.Text = Format(SurMinMD, "0")
            Else : txtfromMD.Text = Format(SurMaxMD - Math.Abs(sngStep), "#")
            End If
        Else
            If newFromMD > SurMaxMD Then
                txtfromMD.Text = Format(SurMinMD, "0")
            ElseIf newFromMD <= 0 Then
                txtfromMD.Text = "0"
            Else
                txtfromMD.Text = Format(newFromMD, "#")
            End If
            'will move down the bit
            If NewToMD > SurMaxMD Then
                txtToMD.Text = Format(SurMaxMD, "#")
            ElseIf NewToMD < SurMinMD Then
                If SurMinMD + Math.Abs(sngStep) > SurMaxMD Then
                    txtToMD.Text = Format(SurMaxMD, "#")
                Else : txtToMD.Text = Format(SurMinMD + Math.Abs(sngStep), "#")
                End If
            Else
                ' An end MD of exactly zero is replaced by the step size.
                If NewToMD = 0 Then
                    txtToMD.Text = CStr(Math.Abs(sngStep))
                Else
                    txtToMD.Text = Format(NewToMD, "#")
                End If
            End If
        End If

        If IsNumeric(txtfromMD.Text) Then
            MyGraphs.TCStartMD = CSng(txtfromMD.Text)
        Else : MyGraphs.TCStartMD = 0
        End If
        If IsNumeric(txtToMD.Text) Then
            MyGraphs.TCEndMD = CSng(txtToMD.Text)
        Else : MyGraphs.TCEndMD = 0
        End If
        ' An empty or inverted window leaves the plot as it was.
        If MyGraphs.TCStartMD >= MyGraphs.TCEndMD Then Exit Sub
        DO_TCCALCULATIONS()
    End Sub

    ''' <summary>
    ''' The combo's text feeds both the label interval and the ellipse interval; CSng raises an
    ''' exception if that text is not numeric.
    ''' </summary>
    Private Sub cmbEllipseInterval_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEllipseInterval.SelectedIndexChanged
        If blnloading Then Exit Sub
        MyGraphs.TCLabelsInterval = CSng(sender.text)
        MyGraphs.TCEllipseInterval = CSng(sender.text)
        DO_TCCALCULATIONS()
    End Sub

    Private Sub TCPic_MouseClick(sender As Object, e As MouseEventArgs) Handles TCPic.MouseClick
        Dim iRec As Integer
        ' A hit whose record index lies past TC_DistRecs exits before any camera change or redraw.
        If IsTCPoint(TC_Pt_Regions, e.X, e.Y, RetRegion, iRec) Then
            If TC_Pt_Regions(iRec).LDIndx > TC_DistRecs.GetUpperBound(0) Then Exit Sub
            With TC_DistRecs(TC_Pt_Regions(iRec).LDIndx).Info
                frm3D.GoToMD(curIndexCurveType, .MDFrom)
            End With
            TC_Normal_Mesh.SetRotation(0.0, 0.0, 0.0)

            ' The clicked record is stored as a normal-plane record, and its Angle comes from the
            ' record's own vectors before the proximity tube is built.
            ScratchDistanceRec = TC_DistRecs(TC_Pt_Regions(iRec).LDIndx)
            ScratchDistanceRec.Typedist = "Normal Plane"
            ScratchDistanceRec.Info.Angle = GetAngleFrom2Vectors(ScratchDistanceRec.Info)

            frm3D.CreateProximityTube(TC_Normal_Mesh,
            False, 1, TC_Normal_Scale, CurProject.RefTVDToMSL, 0, 0)
            TC_Normal_Mesh.Enable(True)

            Dim Dist As DxVBLibA.D3DVECTOR
            ' Dist = From minus ToVector, the separation vector that the camera angles below are
            ' taken from.
            TV8math.TVVec3Subtract(Dist, TC_DistRecs(TC_Pt_Regions(iRec).LDIndx).Info.From, TC_DistRecs(TC_Pt_Regions(iRec).LDIndx).Info.ToVector)
            ' DTR is π/180; the horizontal angle is measured from the -z axis toward +x,
            ' in degrees.
            Dim dblHAngle As Double = Math.Atan2(CDbl(Dist.x), CDbl(-Dist.z)) / Form3D.DTR
            Dim dblHMag As Double = Math.Sqrt((Dist.x ^ 2) + (Dist.z ^ 2))
            Dim dblVAngle As Double = Math.Atan2(CDbl(Dist.y), dblHMag) / Form3D.DTR
            sngVerAngle = -(dblVAngle + 90) * Form3D.DTR
            ' ((-h+90)-90) reduces to -h, converted to radians. Example: Dist x=10, z=-10 gives h
            ' = atan2(10, 10) = 45°, so sngAngle = -45° ≈ -0.785 rad; with y=0, sngVerAngle = -90°
            ' = -π/2.
            sngAngle = ((-dblHAngle + 90) - 90) * Form3D.DTR
            Dim sngDistance As Single = TV8math.VModulus(Dist)
            CType(Viewports.Item(0).GetCamera, _TVCamera).SetViewFrustum(50, 10000, (1 / 4.0F))
            ' Distances under 20 are raised to 20, giving radius 20 × 0.05 × 2.7 = 2.7; a distance
            ' of 100 gives 13.5.
            If sngDistance < 20 Then sngDistance = 20
            sngRadius = (sngDistance * 0.05) * 2.7
            ActivateRenderTV()
        End If
        ActivateRenderTV()
        UpdateTCPlot()
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' Clicking the panel or Label13 resets the 3D view and selects radio index 0, the same value
    ''' as TC3DPosition.TCpanel.
    ''' </summary>
    Private Sub tcPanel_MouseClick(sender As Object, e As MouseEventArgs) Handles tcPanel.MouseClick, Label13.MouseClick
        If StartForm Then Exit Sub
        RESET3DView()
        setTCRadControl(0, True)
    End Sub

    Private Sub tcPanel_Paint(sender As Object, e As PaintEventArgs) Handles tcPanel.Paint

    End Sub

    Private Sub HeaderPic_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Label15_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Hides the ellipse cylinders first and shows the TC ones again only when checked, so
    ''' unchecking just clears them.
    ''' </summary>
    Private Sub chShowEllipCylinders_CheckedChanged(sender As Object, e As EventArgs)
        Dim mychk As CheckBox = CType(sender, CheckBox)
        If blnloading Then Exit Sub
        frm3D.ToggleISCWSACylinders(False, 8, -1, 50000)
        If mychk.Checked Then ShowTC_EllipticalCylinders()
    End Sub

    ''' <summary>
    ''' Keeps the companion forms at fixed offsets from this form while it moves. QPMoving is true
    ''' only while they are repositioned.
    ''' </summary>
    Private Sub QP_frmPlot_Move(sender As Object, e As EventArgs)
        QPMoving = True
        If Not BitProjForm Is Nothing Then
            BitProjForm.Left = Me.Left + BITPROJFORMSTART.X
            BitProjForm.Top = Me.Top + BITPROJFORMSTART.Y
        End If

        If Not ProjForm Is Nothing Then
            ProjForm.Left = Me.Left + ProjFormStart.X
            ProjForm.Top = Me.Top + ProjFormStart.Y
        End If
        If frmCompoundProjection.Visible Then
            With frmCompoundProjection
                .Left = Me.Left + MNudgeStart.X
                .Top = Me.Top + MNudgeStart.Y

            End With
        End If
        QPMoving = False
    End Sub


End Class
