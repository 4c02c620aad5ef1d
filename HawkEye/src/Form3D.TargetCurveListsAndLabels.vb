' Defines the grid-change codes and the part of Form3D that keeps the target check list, the curve
' list, target planes, projection input boxes, the vertical-section angle, chart label switches, a
' KML export and the placement of chart labels. Targets are held in XTARGETS from index 1, and
' chkBoxTargets uses the same index, so a check box, its Tag, its "Target" & i mesh and its
' XTARGETS entry all match. A target's visibility lives in TargetInfo.Visible, and ticking a box
' in code, as CreateTargetPlane does, goes through Target_CheckedChanged. Most changes end with
' ActivateRenderTV so the 3D view is redrawn.
Imports TrueVision3D
Imports Surveys
Imports Steema.TeeChart
Imports Steema.TeeChart.Styles

''' <summary>What a change in a survey grid did; GridDataChange's flagAction.</summary>
Public Enum GridControlAction
    ''' <summary>
    ''' The values are set explicitly, so a flagAction that was stored or compared as 0, 1 or 2
    ''' keeps its meaning if members are reordered.
    ''' </summary>
    NewRowAdded = 0
    RowDeleted = 1
    RowInserted = 2
End Enum

' Form3D: curves, targets, projections and the 2D charts' labels.
Partial Public Class Form3D

    ''' <summary>One check box per target of XTARGETS (its name, and depth unless it is a line), ticked when the target is shown.</summary>
    Public Sub CreateCheckBoxTargets()
        ' With no targets loaded, the list is not rebuilt and chkBoxTargets keeps whatever it held
        ' before.
        If XTARGETS Is Nothing Then Exit Sub
        maxTargetWin3D = XTARGETS.Count
        ' The array is sized Count + 1 and slot 0 stays empty, so box i belongs to XTARGETS(i).
        ' Target_CheckedChanged relies on this when it rejects an index below 1.
        ReDim chkBoxTargets(maxTargetWin3D)
        For i As Integer = 1 To maxTargetWin3D
            Dim row As Dataset_Target.TARGETSRow = XTARGETS(i).TargetInfo
            ' Projcurv2 is the image for any shape the Select does not name. LITH, hard lines and
            ' lease lines each get their own image index.
            Dim img As Integer = Projcurv2, txt As String = row.NAME
            Select Case row.SHAPE
                Case "LITH" : img = 2
                Case "HARD LINE" : img = MDLSCurv
                Case "LEASE LINE" : img = 25
            End Select
            ' Only hard and lease lines go without a depth. With Subsea = 0 the text is the subsea
            ' label and TVD as stored; otherwise it is the RKB label and TVD + RefTVDToMSL, e.g.
            ' TVD 2500 and RefTVDToMSL 30 give "(… 2530.00)".
            If img <> MDLSCurv AndAlso img <> 25 Then
                txt &= " (" & If(row.Subsea = 0, strSubseaDepth & Format(row.TVD, "0.00"), strRKBTVD & Format(row.TVD + CurProject.RefTVDToMSL, "0.00")) & ")"
            End If
            chkBoxTargets(i) = New Xceed.SmartUI.Controls.CheckedListBox.CheckedListBoxItem(txt, img)
            With chkBoxTargets(i)
                .ToolTipText = row.TARG_ID
                .FitWidthToLayout = False
                .Checked = row.Visible
                ' "TAL`" marks a target assigned to a slot and "TAR`" one that is not, and the
                ' list index follows the backtick, e.g. "TAR`3".
                .Tag = If(row.SLOT_Assigned <> 0, "TAL`", "TAR`") & i
            End With
            AddHandler chkBoxTargets(i).CheckedChanged, AddressOf Target_CheckedChanged
        Next
    End Sub

    ''' <summary>A target's check box: the target is shown or hidden in 3D and on the charts.</summary>
    Private Sub Target_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The box is found by reference in chkBoxTargets. A sender not in the array gives -1, and
        ' the empty slot 0 gives 0, so both exit here.
        Dim i As Integer = Array.IndexOf(chkBoxTargets, sender)
        If i < 1 OrElse i > XTARGETS.Count Then Exit Sub
        ' sender is typed Object, so Checked is read late-bound.
        Dim blnOn As Boolean = sender.Checked
        XTARGETS(i).TargetInfo.Visible = blnOn
        ' The scene mesh is found by the same list index. A missing mesh only skips the 3D toggle,
        ' and the charts are still redrawn.
        Dim m As TVMesh = TVGlobalsForForm3D.GetMesh("Target" & i)
        If m IsNot Nothing Then m.Enable(blnOn)
        DrawAllTargetsOnCharts(False)
        ActivateRenderTV()
    End Sub

    Public Sub FillNode(ByVal Node As Xceed.SmartUI.Controls.TreeView.Node)
        FillNode_WinSURV3D(Node)
    End Sub

    ''' <summary>The project's targets, as the scene holds them, in the target list; the scene's targets, the tree, the lists and the charts are rebuilt from it afterwards.</summary>
    Public Sub ShowTargetsList(ByVal SlotID As Integer, ByVal strFrom As String, ByVal CurveID As Integer, ByVal blnForCurve As Boolean)
        ' The log viewer stops being topmost while the modal list is open. Finally puts it back
        ' even when the dialog or the rebuild throws.
        Try
            SetLogViewerTopMost(False)
            ' Target data is refreshed before the dialog opens. After it closes, the HawkEye
            ' targets are cleaned up first and then rebuilt for the project, so edits made in the
            ' dialog take effect.
            RefreshTargetsData()
            Using f As New frmTargetsList
                If blnForCurve AndAlso CurXSurveys.IsContain(CurveID) Then f.Text &= " - " & CurXSurveys(CStr(CurveID)).Curvename
                f.ShowDialog(Me)
            End Using
            CleanUpTargetsForHawkEye()
            RebuiltTargetsForProject()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ShowTargetsList")
        Finally
            SetLogViewerTopMost(True)
        End Try
    End Sub

    ''' <summary>The curves of the project with their plot switch; unticked curves are hidden.</summary>
    Public Sub ShowCurveList()
        ' The dialog is built in code and disposed by Using. Its list order matches CurXSurveys
        ' from 1.
        Using f As New Form With {.Text = "Curves", .StartPosition = FormStartPosition.CenterParent, .Width = 360, .Height = 420}
            Dim lst As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
            For i As Integer = 1 To CurXSurveys.Count
                ' List item i - 1 stands for curve i, and the loop after the dialog reads the
                ' ticks back by that position.
                lst.Items.Add(CurXSurveys(i).Curvename, CurXSurveys(i).plotflag)
            Next
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            f.Controls.Add(lst) : f.Controls.Add(ok) : f.AcceptButton = ok
            ' Closing or cancelling leaves every plot flag as it was and skips the redraw.
            If f.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            For i As Integer = 1 To CurXSurveys.Count
                Dim xs As XSurv = CurXSurveys(i)
                xs.plotflag = lst.GetItemChecked(i - 1)
                If xs.CheckBoxCurve IsNot Nothing Then xs.CheckBoxCurve.Checked = xs.plotflag
                ' StationMesh is indexed (station, curve index). A curve with IndexCurve below 0
                ' has no meshes or chart series, so it only has its flag stored.
                For s As Integer = 0 To StationMesh.GetUpperBound(0)
                    If xs.IndexCurve >= 0 AndAlso StationMesh(s, xs.IndexCurve) IsNot Nothing Then StationMesh(s, xs.IndexCurve).Enable(xs.plotflag)
                Next
                If xs.IndexCurve >= 0 Then ShowCurveOnCharts(xs)
            Next
        End Using
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' Makes a target plane (a LITH target of type PLANE) through the look-at point, or through the
    ''' end of CurveID's curve, or at the given NS/EW (-9999.9999 when not given) and TVD (0 when not
    ''' given); blnUpdate rewrites the plane at IndTarget. Returns the new target's index.
    ''' </summary>
    Public Function CreateTargetPlane(Optional ByVal blnFromProjection As Boolean = False, Optional ByVal blnQuiet As Boolean = False, Optional ByVal blnShow As Boolean = True,
                                      Optional ByVal CurveID As Integer = -1, Optional ByVal ParentTargID As Integer = -1, Optional ByVal TargetName As String = "",
                                      Optional ByVal blnAtDepth As Boolean = False, Optional ByVal TVD As Double = 0, Optional ByVal DipAngle As Double = 0, Optional ByVal DipDir As Double = 0,
                                      Optional ByVal NS As Double = -9999.9999, Optional ByVal EW As Double = -9999.9999, Optional ByVal Size As Double = 1000,
                                      Optional ByVal Thickness As Double = 0, Optional ByVal blnUpdate As Boolean = False) As Integer
        Try
            ' The look-at point is the anchor unless a turned-on projection or a curve with
            ' stations supplies its last station instead. The projection wins when both are given.
            Dim p As InfoStation = curPoint
            If blnFromProjection AndAlso curTurnOnProjection > 0 AndAlso curXProjections.IsContain(curTurnOnProjection) Then
                Dim proj As XSurv = curXProjections(curTurnOnProjection)
                p = New InfoStation With {.Surv = proj}
                With proj.XSurvey(proj.XSurvey.Count - 1)
                    p.TVD = .TVD : p.NS = .NS : p.EW = .EW : p.Inc = .Inc : p.Azm = .Azm
                End With
            ElseIf CurveID > 0 AndAlso CurXSurveys.IsContain(CurveID) AndAlso CurXSurveys(CStr(CurveID)).XSurvey.Count > 0 Then
                Dim xs As XSurv = CurXSurveys(CStr(CurveID))
                p = New InfoStation With {.Surv = xs}
                With xs.XSurvey(xs.XSurvey.Count - 1)
                    p.TVD = .TVD : p.NS = .NS : p.EW = .EW : p.Inc = .Inc : p.Azm = .Azm
                End With
            End If
            ' The -9999.9999 defaults mean "not given" and are replaced by the anchor's position.
            ' TVD is taken from the anchor unless blnAtDepth is set with a nonzero TVD, so TVD 0
            ' cannot be asked for explicitly.
            If NS = -9999.9999 Then NS = p.NS
            If EW = -9999.9999 Then EW = p.EW
            If Not blnAtDepth OrElse TVD = 0 Then TVD = p.TVD
            Dim E, N As Double
            ' The local NS/EW offsets are converted into grid offsets E and N with the project's
            ' north reference and convergence. The project origin is added below to give absolute
            ' coordinates.
            ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, EW, NS, CurProject.Convergence, 0, 0, E, N)
            ' A nonzero TargetID, which comes only from blnUpdate with a valid IndTarget, makes
            ' the call rewrite that target. 0 creates a new one.
            Dim TargetID As Integer = If(blnUpdate AndAlso IndTarget > 0 AndAlso IndTarget <= XTARGETS.Count, XTARGETS(IndTarget).TargetInfo.TARG_ID, 0)
            ' An update keeps the target's own name. A new plane is numbered after the current
            ' count, e.g. 4 targets give "Target Plane 5".
            If TargetName = "" Then TargetName = If(TargetID > 0, XTARGETS(IndTarget).TargetInfo.NAME, "Target Plane " & (XTARGETS.Count + 1))
            ' A thickness of 0 or less is passed as -1. ParentTargID and CurveID of -1 are clamped
            ' to 0.
            Dim index As Integer = CreateNewTargetForProposal(TargetName, "LITH", "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|TargetPlane", Size, Size, If(Thickness > 0, Thickness, -1), -1, -1,
                                                              Math.Max(0, ParentTargID), DipAngle, DipDir, E + CurProject.OriginEasting, N + CurProject.OriginNorthing, TVD,
                                                              TargetID:=TargetID, IsCurrentTarget:=TargetID > 0, CurveID:=Math.Max(0, CurveID))
            ' The creator's result is looked up by string key, and its Index, the list position,
            ' is what this function returns and uses to find the check box.
            If index > 0 Then index = XTARGETS(CStr(index)).Index
            ' Ticking the box raises Target_CheckedChanged, which makes the new plane visible in
            ' 3D and on the charts.
            If blnShow AndAlso index > 0 AndAlso chkBoxTargets IsNot Nothing AndAlso index <= chkBoxTargets.GetUpperBound(0) AndAlso chkBoxTargets(index) IsNot Nothing Then chkBoxTargets(index).Checked = True
            If Not blnQuiet Then ActivateRenderTV()
            Return index
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateTargetPlane")
            ' Any failure returns 0, the same value as "no target made".
            Return 0
        End Try
    End Function

    ''' <summary>Opens the polygon editor on the hard or lease line at IndTarget.</summary>
    Public Sub EditHard_LeaseLine_Polygon()
        If XTARGETS Is Nothing OrElse IndTarget < 1 OrElse IndTarget > XTARGETS.Count Then Exit Sub
        ' The line's ID and the current target info are set before the editor opens, because the
        ' editor is shown with no arguments.
        curHardLineID = XTARGETS(IndTarget).TargetInfo.TARG_ID
        GetCurrentTargetInfo(XTARGETS(IndTarget).TargetInfo, False)
        ShowHardLineEditor()
    End Sub

    ''' <summary>
    ''' Puts ClassProjection's values in the projection boxes and its auto flags in their check boxes (without acting on
    ''' them); the MD and TVD totals build on lastMD/lastTVD, or on the curve's last point (-999.9999999).
    ''' </summary>
    Public Sub ResetProjectionInputControls(ByVal lastMD As Double, ByVal lastTVD As Double)
        If ClassProjection Is Nothing Then Exit Sub
        ' Both flags are raised while the boxes are filled and cleared in Finally, even if filling
        ' throws.
        SettingControlValue = True
        blnLoadingProjectionControls = True
        Try
            ' The -999.9999999 sentinel for either total takes it from the last station of a
            ' source curve. The first projection is used when bit auto-calculation is on and it
            ' has more than one station, otherwise the current curve, otherwise 0.
            If lastMD = -999.9999999 OrElse lastTVD = -999.9999999 Then
                Dim src As XSurv = Nothing
                If ClassProjection.BitProjAutoFlag = 1 AndAlso curXProjections.IsContain(1) AndAlso curXProjections(1).XSurvey.Count > 1 Then
                    src = curXProjections(1)
                ElseIf CurXSurveys.IsContain(indexCurrentCurve) AndAlso CurXSurveys(indexCurrentCurve).XSurvey.Count > 0 Then
                    src = CurXSurveys(indexCurrentCurve)
                End If
                Dim lastSt As Survey = If(src Is Nothing, Nothing, src.XSurvey(src.XSurvey.Count - 1))
                If lastMD = -999.9999999 Then lastMD = If(lastSt Is Nothing, 0, lastSt.MD)
                If lastTVD = -999.9999999 Then lastTVD = If(lastSt Is Nothing, 0, lastSt.TVD)
            End If
            With ClassProjection
                tbtAddedMD2.Text = Format(.StraightAddedProj, "0.00")
                ' The total is the base plus the added length, e.g. last MD 3000 and
                ' StraightAddedProj 150 show 3150.00.
                tbtTotalMD2.Text = Format(lastMD + .StraightAddedProj, "0.00")
                tbtAddedTVD2.Text = Format(.TVDADDEDProj, "0.00")
                tbtTotalTVD2.Text = Format(lastTVD + .TVDADDEDProj, "0.00")
                tbtQ1MD2.Text = Format(.Q1MD, "0.00")
                tbtQ1DLS2.Text = Format(.Q1DLS, "0.00")
                tbtQ1TFO2.Text = Format(.Q1TFO, "0.00")
                tbtQ1TVD2.Text = Format(.Q3TVD, "0.00")
                tbtQ1INC2.Text = Format(.Q2INC, "0.00")
                tbtQ1AZM2.Text = Format(.Q2AZM, "0.00")
                tbtSlantDLS2.Text = Format(.SlantDLSProj, "0.00")
                tbtSlantAngle2.Text = Format(.SlantAngleProj, "0.00")
                tbtAlignedDLS12.Text = Format(.AlignDLS1Proj, "0.00")
                tbtAlignedDLS22.Text = Format(.AlignDLS2Proj, "0.00")
                tbtAlignedInc2.Text = Format(.AlignIncProj, "0.00")
                tbtAlignAzm2.Text = Format(.AlignAZMProj, "0.00")
                tbtAlignExtensionBefore2.Text = Format(.AlignExtensionBefore, "0.00")
                tbtAlignExtensionAfter2.Text = Format(.AlignExtensionAfter, "0.00")
                tbtBitDLS2.Text = Format(.BitDLSProj, "0.00")
                tbtBitTFO2.Text = Format(.BitTFOProj, "0.00")
                tbtBitExtDLS2.Text = Format(.BitExtensionDLS, "0.00")
                tbtBitToSensor2.Text = Format(.BittoSensorProj, "0.00")
                tbtHorExtension2.Text = Format(.HorExtension, "0.00")
                tbtHorStrikeDir2.Text = Format(.HorzStrikeDir, "0.00")
                tbtHorStrikeInc2.Text = Format(.HorzStrikeInc, "0.00")
                ' A box is ticked only when its flag is exactly 1. Any other value leaves it
                ' clear.
                chkBitAutoCalc2.Checked = .BitProjAutoFlag = 1 : chkMDAutoCalc2.Checked = .StraightAutoFlag = 1
                chkTVDAutoCalc2.Checked = .TVDAutoFlag = 1 : chkQuijaAutoCalc2.Checked = .QuijaAutoFlag = 1
                chkSlantAutoCalc2.Checked = .SlantAutoFlag = 1 : chkAlignedAutoCalc2.Checked = .AlignAutoFlag = 1
                chkHorizontalAutoCalc2.Checked = .HorzAutoFlag = 1 : chkBOTAutoCalc2.Checked = .BOTAutoFlag = 1
            End With
        Finally
            SettingControlValue = False
            blnLoadingProjectionControls = False
        End Try
    End Sub

    ''' <summary>Turns the vertical-section plane to Angle: every curve's and projection's VS is taken again along it and the charts redrawn.</summary>
    Public Sub ProcessVSPAngleChanged(ByVal Angle As Double)
        ' Angle arrives in degrees and is kept that way in VSP. Only the trigonometry uses
        ' radians.
        Dim a As Double = Angle * Math.PI / 180
        ' Projections and casings are re-projected with the curves, so all section lines stay on
        ' one plane.
        For Each curves As XSurvs In {CurXSurveys, curXProjections, curXCasings}
            For i As Integer = 1 To curves.Count
                If curves(i) Is Nothing OrElse curves(i).XSurvey Is Nothing Then Continue For
                curves(i).VSP = Angle
                ' A casing's section line reads its stations' table (tbldata), which takes the new VS too.
                For k As Integer = 0 To curves(i).XSurvey.Count - 1
                    Dim st As Survey = curves(i).XSurvey(k)
                    ' VS is the station's horizontal position projected on the section direction
                    ' plus the curve's reference. At 90°, NS 100, EW 50 and VsRef 0 give VS = 50,
                    ' and at 0° VS equals NS.
                    st.VS = st.NS * Math.Cos(a) + st.EW * Math.Sin(a) + curves(i).VsRef
                    ' Row k of tbldata is taken to be station k, so the table has to stay in
                    ' station order.
                    If curves Is curXCasings AndAlso curves(i).tbldata IsNot Nothing Then curves(i).tbldata.Rows(k)("VS") = st.VS
                Next
            Next
        Next
        For Each s As Series In TChartVSP.Series
            ' Each series re-reads its data source so the chart shows the new VS values.
            s.CheckDataSource()
        Next
        DrawAllTargetsOnCharts(True)
        TChartVSP.Refresh()
        ActivateRenderTV()
    End Sub

    ''' <summary>Sets the charts' label switches from strChartsSettings, "name=value" pairs split by "|" (e.g. "blnShowSlotNames=True|blnShowLinks=False").</summary>
    Public Sub UnCompressChartsSettings()
        ' A null settings string becomes one empty pair, which the length check skips.
        For Each pair As String In If(strChartsSettings, "").Split("|"c)
            Dim kv() As String = pair.Split("="c)
            If kv.Length <> 2 Then Continue For
            ' Anything other than "true", in any case, turns the switch off. Unknown names are
            ' ignored, and switches not named keep their current values.
            Dim v As Boolean = kv(1).Trim.ToLower = "true"
            Select Case kv(0).Trim
                Case "blnShowSlotNames" : blnShowSlotNames = v
                Case "blnShowCasingsLabels" : blnShowCasingsLabels = v
                Case "blnShowLinks" : blnShowLinks = v
                Case "blnShowProjComments" : blnShowProjComments = v
                Case "blnShowTargetFlag" : blnShowTargetFlag = v
                Case "ShowCurvesCriticality" : ShowCurvesCriticality = v
            End Select
        Next
    End Sub

    ''' <summary>The 3D view's graphic settings in the property editor; the charts take them back after.</summary>
    Public Sub ShowFrmGraphicsProperties()
        Using f As New frmGraphicProperties With {.strCallingForm = "Form3D"}
            f.ShowDialog(Me)
        End Using
        ' The settings chosen in the dialog are applied only after it closes.
        AfterWorkWithGraphicProperties()
    End Sub

    ''' <summary>The presentation plot (quick plot) of the current project.</summary>
    Public Sub GoToPlotForm()
        ShowQP_frmPlot()
    End Sub

    ''' <summary>Writes the plotted curves as a KML file (longitude, latitude, depth below the surface in metres) and opens it.</summary>
    Public Sub RunGE()
        Try
            ' The file is named after the project under DriveName, and its folder is created if it
            ' does not exist.
            Dim path As String = DriveName & "HawkEye\GoogleEarth\" & CurProject.Project_Name & ".kml"
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            Dim G As New Geo_Hawk.clsGEOProjection, trs As Boolean
            ' The project's coordinates are in its unit, as the magnetics take them.
            If LENUNIT Then G.Output_LinearConversion = 3.2808333333333333 : G.Output_LinearUnit = "USFEET"
            G.InitGeodetics(CurProject.GeoMagnetics, strMagFile, trs)
            Dim sb As New Text.StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?><kml xmlns=""http://www.opengis.net/kml/2.2""><Document>")
            For i As Integer = 1 To CurXSurveys.Count
                Dim xs As XSurv = CurXSurveys(i)
                ' Curves that are not plotted or have no stations get no Placemark.
                If Not xs.plotflag OrElse xs.XSurvey.Count = 0 Then Continue For
                ' The curve name is XML-escaped so characters such as & or < keep the file valid.
                sb.Append("<Placemark><name>" & Security.SecurityElement.Escape(xs.Curvename) & "</name><LineString><altitudeMode>relativeToGround</altitudeMode><coordinates>")
                For Each st As Survey In xs.XSurvey
                    Dim E, N As Double
                    ' Each station goes through the same local-to-grid conversion and origin shift
                    ' as CreateTargetPlane, then through the geodetic calculation to longitude and
                    ' latitude.
                    ConvertLocalTieInToGridNorth(CurProject.NorthRef, 0, 0, st.EW, st.NS, CurProject.Convergence, 0, 0, E, N)
                    G.Grid_Easting_X = E + CurProject.OriginEasting : G.Grid_Northing_Y = N + CurProject.OriginNorthing
                    G.DoGeodeticCalculations(False)
                    ' Str always writes a period as the decimal separator, and Trim drops its
                    ' leading space. Depth is negative TVD divided by the linear conversion, e.g.
                    ' TVD 3280.8333333 over 3.2808333333333333 gives -1000.
                    sb.Append(Str(G.Input_DecLongitude).Trim & "," & Str(G.Input_DecLatitude).Trim & "," & Str(-st.TVD / G.Output_LinearConversion).Trim & " ")
                Next
                sb.Append("</coordinates></LineString></Placemark>")
            Next
            sb.Append("</Document></kml>")
            IO.File.WriteAllText(path, sb.ToString)
            ' The KML file is opened with whatever program the system associates with it.
            Process.Start(path)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RunGE")
        End Try
    End Sub

    ''' <summary>A projection type picked in the planning grid: its group and inputs open and the plan is recalculated.</summary>
    Public Sub ProcessXceedComboboxChanged()
        ' Without a valid planning row there is nothing to act on.
        If curPlanningRowIndex < 0 OrElse curPlanningRowIndex >= GridControl1.DataRows.Count Then Exit Sub
        ' Column 3 of the planning grid holds the projection type.
        Dim v As Object = GridControl1.DataRows(curPlanningRowIndex).Cells(3).Value
        If v Is Nothing Then Exit Sub
        ' The row is recorded before LoadCurrentProjection runs.
        IndRowInGridPlanning = curPlanningRowIndex
        LoadCurrentProjection(v.ToString)
        ProcessCellChanged(v, curPlanningRowIndex, 3, GridControl1.Columns(3).FieldName)
    End Sub

    ''' <summary>
    ''' Places a label at its point (as the 9-argument version does) at the offset that version saved
    ''' for it, or at the default offset when blnReset. Hidden unless blnEnable and blnShowText.
    ''' </summary>
    Public Sub MoveAnnotation(curChart As TChart, curFastLines() As FastLine, Anno As Tools.Annotation, index As Integer, CountCurve As Integer,
                              blnEnable As Boolean, blnReset As Boolean, blnShowText As Boolean, blnIsCritical As Boolean, IsCasingAnno As Boolean, indProj As Integer)
        If Anno Is Nothing Then Return
        ' The label is shown only when both switches are on. A hidden label is not moved.
        Anno.Active = blnEnable AndAlso blnShowText
        If Not Anno.Active Then Return
        ' The callout's ZPosition is used as a kind code. -1 and -2 are a target's section or
        ' top-view label, -3 is a slot label, and anything else is a station label.
        Dim kind As Short = CShort(Anno.Callout.ZPosition)
        ' Slot labels use index as their SlotTable row. Every other kind uses CountCurve.
        Dim curve As Integer = If(kind = -3, index, CountCurve)
        ' ChartIsDragging is cleared for the two placement calls and restored afterwards.
        Dim dragging As Boolean = ChartIsDragging
        ChartIsDragging = False
        ' The first call with offset 0, 0 places the label at its point, so the callout's X and Y
        ' then hold the point's position for the offset step.
        MoveAnnotation(curChart, curFastLines, Anno, index, 0, 0, curve, IsCasingAnno, indProj)
        Dim isVSP As Boolean = curChart Is TChartVSP
        ' The 10, 10 offset is used on reset and stays in place for any kind that finds no saved
        ' offset.
        Dim dx As Double = 10, dy As Double = 10
        If Not blnReset Then
            Select Case kind
                Case -1, -2
                    With XTARGETS(curve)
                        If kind = -1 Then dx = Val(.XVSPMarks) : dy = Val(.YVSPMarks) Else dx = Val(.XTopViewMarks) : dy = Val(.YTopViewMarks)
                    End With
                Case -3
                    Dim v As Object = SlotTable.Rows(curve).Item("Computers_Slot_Name")
                    ' A slot keeps its offset before the first backtick as "x|…|y", and only the
                    ' first and last fields are read. An empty value gives -60, -24, and
                    ' "15|-30`…" gives 15, -30.
                    Dim s() As String = If(IsDBNull(v) OrElse CStr(v) = "", "-60|-24", CStr(v)).Split("`"c)(0).Split("|"c)
                    dx = Val(s(0)) : dy = Val(s(s.GetUpperBound(0)))
                Case Else
                    Dim st As Survey = Nothing
                    ' Casing labels read the casing's station, curve 0 reads the turned-on
                    ' projection, and other curves read the station when index is in range. With
                    ' no station, the curve's own marks are used.
                    If IsCasingAnno Then
                        st = curXCasings(curve).XSurvey(index)
                    ElseIf curve = 0 Then
                        st = curXProjections(curTurnOnProjection).XSurvey(index)
                    ElseIf index < CurXSurveys(curve).XSurvey.Count Then
                        st = CurXSurveys(curve).XSurvey(index)
                    End If
                    If st Is Nothing Then
                        With CurXSurveys(curve)
                            If isVSP Then dx = Val(.XVSPMarks) : dy = Val(.YVSPMarks) Else dx = Val(.XTopViewMarks) : dy = Val(.YTopViewMarks)
                        End With
                    ElseIf isVSP Then
                        dx = Val(st.XVSPMarks) : dy = Val(st.YVSPMarks)
                    Else
                        dx = Val(st.XTopViewMarks) : dy = Val(st.YTopViewMarks)
                    End If
            End Select
        End If
        ' The offset is added to the point's position, e.g. a point at (200, 150) with offsets 15,
        ' -30 puts the label at (215, 120).
        MoveAnnotation(curChart, curFastLines, Anno, index, CInt(Anno.Callout.XPosition + dx), CInt(Anno.Callout.YPosition + dy), curve, IsCasingAnno, indProj)
        ChartIsDragging = dragging
        ' Red is applied after placement, so critical labels stay red each time they are moved.
        If blnIsCritical Then Anno.Shape.Font.Color = Color.Red
    End Sub

End Class
