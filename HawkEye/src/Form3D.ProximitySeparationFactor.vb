' Extends the 3D form with the proximity-scan copy into a chart dataset, the sight and waypoint
' menu handlers, and helpers that switch or edit the current curve.
' ProximityCompCurveChanged_Modified resets the shared proximity arrays and tblLadderPlot, runs
' Proximity.ScanLeastDistances, then copies rows from tblLadderPlot into DatasetSeparationFactor,
' a fresh schema clone of DataSetProximity, before calling RefreshTChartProximity. The menu
' handlers share form-level state such as blnNormalSight, blnProposalSightClicked and the work and
' proposal curve indices. SwitchCurve, LoadSurveyAdder and ShowMultiNudgeForm read the same
' indices. The waypoint handler turns the 3D handle's world position into survey coordinates with
' a 0.05 scale and feeds them to the projection target arrays.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuNormalSight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTVDSight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSightEditor As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents MDPROJECTIONGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents TVDPROJECTIONGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents ALIGNEDPROJECTIONGROUP As System.Windows.Forms.GroupBox

#Region "Datasets"

#End Region
    ''' <summary>
    ''' Only its schema is reused: each proximity refresh clones it into DatasetSeparationFactor, so
    ''' the tables and columns defined here decide which fields the copied rows can hold.
    ''' </summary>
    Friend WithEvents DataSetProximity As System.Data.DataSet
    Friend WithEvents ErrorSigma As System.Data.DataColumn
    Friend WithEvents ToMD As System.Data.DataColumn
    Friend WithEvents Sigma1 As System.Data.DataColumn
    Friend WithEvents Sigma2 As System.Data.DataColumn
    Friend WithEvents Rad1 As System.Data.DataColumn
    Friend WithEvents Rad2 As System.Data.DataColumn
    Friend WithEvents SepFactor As System.Data.DataColumn
    Friend WithEvents SigmaSurf As System.Data.DataColumn
    Friend WithEvents CurveColor As System.Data.DataColumn
    Friend WithEvents mnuHideSight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowCurrentSight As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents NS1 As System.Data.DataColumn
    Friend WithEvents EW1 As System.Data.DataColumn
    Friend WithEvents TVD1 As System.Data.DataColumn
    Friend WithEvents NS2 As System.Data.DataColumn
    Friend WithEvents EW2 As System.Data.DataColumn
    Friend WithEvents TVD2 As System.Data.DataColumn

    ''' <summary>
    ''' Both arrays, like arrLadderProximity, are re-dimensioned at each proximity refresh with
    ''' upper bound CurXSurveys.Count, so 10 loaded curves give 11 slots, indices 0 to 10, and
    ''' earlier contents are dropped.
    ''' </summary>
    Private FastlinesProximity() As Steema.TeeChart.Styles.FastLine
    Private FastlinesErrorSigma() As Steema.TeeChart.Styles.FastLine

    Public Sub ProximityCompCurveChanged_Modified(ByVal CompID As Integer, ByVal CompCurv As Integer, ByVal UpperCriticality As Integer, ByVal LowerCriticality As Integer, ByVal StartRefStation As Integer,
                                                  Optional ByVal strCurveList As String = "", Optional ByVal FromTChartProximity As Boolean = False)
        ' Any exception ends the rest of the refresh, including the chart redraw, and is logged;
        ' the message and stack trace are shown only in debug mode.
        Try
            ReDim FastlinesProximity(CurXSurveys.Count)
            ReDim arrLadderProximity(CurXSurveys.Count)
            ReDim FastlinesErrorSigma(CurXSurveys.Count)
            Dim intRunningProximity As Integer = 4
            Dim d As DxVBLibA.D3DVECTOR
            d.x = 0.0#
            d.y = 0.0#
            d.z = 0.0#
            Dim ParticipantID As Integer
            Dim CurveC As Integer
            ParticipantID = CompID
            CurveC = 0
            Dim MDmeasured As Integer = 0
            ' Cleared before the scan so the rows read afterwards belong to this run only.
            tblLadderPlot.Clear()
            Const refR As Double = -9999.95
            Dim StrucID As Integer = CurXSurveys(CStr(ParticipantID)).SlotID
            ' QuickProximity becomes 3 by (curves + 1) by (participant stations + 1) and
            ' CrossingProximity 1 by (curves + 1) by 101; ReDim without Preserve discards previous
            ' results.
            ReDim Proximity.QuickProximity(2, CurXSurveys.Count, CurXSurveys(CStr(ParticipantID)).XSurvey.Count)
            ReDim Proximity.CrossingProximity(0, CurXSurveys.Count, 100)

            Proximity.ScanLeastDistances(True, intRunningProximity, 0.0F, d, CompCurv, ParticipantID, CurveC, MDmeasured, refR, StartRefStation)

            ' DataSet.Clone copies structure but no rows, so DatasetSeparationFactor starts empty
            ' on every call and ends up holding exactly the rows added below.
            DatasetSeparationFactor = DataSetProximity.Clone()
            Dim strCurveList1 As String = ""
            ' CompCurv 0 means no single comparison curve: rows are then filtered by criticality
            ' and optionally by the checked alert curves. A nonzero CompCurv copies every row and
            ' recomputes both end points.
            If CompCurv = 0 Then
                Dim showedCurves As Boolean = False
                ' The alert check-list is consulted only when the caller passed no curve list and
                ' the call did not come from the proximity chart; in either of those cases every
                ' curve is kept.
                If strCurveList <> "" Then
                    showedCurves = False
                Else
                    If FromTChartProximity Then
                        showedCurves = False
                    Else
                        showedCurves = GetstrCheckedCurves_Alerts()
                    End If
                End If
                ' Steps down from UpperCriticality to LowerCriticality, so Upper 3 and Lower 1
                ' select 3, then 2, then 1; if Upper is below Lower the loop never runs and
                ' nothing is copied.
                For kCriti As Integer = UpperCriticality To LowerCriticality Step -1
                    Dim rowsProximity As DataRow()
                    If showedCurves Then
                        ' Removes the participant curve from the checked list, padding with commas
                        ' so only whole IDs match: "3,7,12" with CompID 7 becomes ",3,7,12,", then
                        ' ",3,12,", then "3,12". The result is written back to the shared string,
                        ' so later passes change nothing further.
                        strCurveChecked_Alerts = "," + strCurveChecked_Alerts + ","
                        strCurveChecked_Alerts = strCurveChecked_Alerts.Replace("," + CStr(CompID) + ",", ",")
                        strCurveChecked_Alerts = strCurveChecked_Alerts.Trim(",")
                        ' If the participant was the only checked curve, the curve filter is
                        ' dropped and every curve at this criticality is taken.
                        If strCurveChecked_Alerts = "" Then
                            rowsProximity = tblLadderPlot.Select("Criticality = " & kCriti, "CurveID ASC")
                        Else
                            rowsProximity = tblLadderPlot.Select("Criticality = " & kCriti & " AND CurveID in (" & strCurveChecked_Alerts & ")", "CurveID ASC")
                        End If
                    Else
                        rowsProximity = tblLadderPlot.[Select]("Criticality = " & kCriti, "CurveID ASC")
                    End If

                    Dim len As Integer = rowsProximity.Length
                    If len > 0 Then
                        For k As Integer = 0 To rowsProximity.GetUpperBound(0)
                            ' CurveID comes back from the table as a number; CInt turns it into
                            ' the integer key used for CurXSurveys lookups.
                            Dim curvidSelect As Integer = CInt(rowsProximity(k)("CurveID"))
                            Dim mdtmp As Double = CDbl(rowsProximity(k)("MD"))
                            Dim newrow As DataRow
                            newrow = DatasetSeparationFactor.Tables("tblLadderPlot").NewRow
                            newrow("MD") = rowsProximity(k)("MD")
                            newrow("Dist") = rowsProximity(k)("Dist")
                            newrow("CurveID") = curvidSelect
                            newrow("ErrorSigma") = rowsProximity(k)("ErrorSigma")
                            newrow("ToMD") = rowsProximity(k)("ToMD")
                            newrow("Sigma1") = rowsProximity(k)("Sigma1")
                            newrow("Sigma2") = rowsProximity(k)("Sigma2")
                            newrow("Rad1") = rowsProximity(k)("Rad1")
                            newrow("Rad2") = rowsProximity(k)("Rad2")
                            newrow("SigmaSurf") = rowsProximity(k)("SigmaSurf")
                            newrow("SepFactor") = rowsProximity(k)("SepFactor")
                            newrow("Criticality") = rowsProximity(k)("Criticality")
                            newrow("Curvename") = rowsProximity(k)("Curvename")
                            newrow("CurveColor") = rowsProximity(k)("CurveColor")
                            newrow("NS1") = rowsProximity(k)("NS1")
                            newrow("EW1") = rowsProximity(k)("EW1")
                            newrow("TVD1") = rowsProximity(k)("TVD1")
                            newrow("INC1") = rowsProximity(k)("INC1")
                            newrow("AZM1") = rowsProximity(k)("AZM1")
                            newrow("NS2") = rowsProximity(k)("NS2")
                            newrow("EW2") = rowsProximity(k)("EW2")
                            newrow("TVD2") = rowsProximity(k)("TVD2")
                            newrow("INC2") = rowsProximity(k)("INC2")
                            newrow("AZM2") = rowsProximity(k)("AZM2")
                            newrow("NSUD") = rowsProximity(k)("NSUD")
                            newrow("EWLR") = rowsProximity(k)("EWLR")

                            ' SlotID and StructID are not copied from the scan row; they come from
                            ' the curve's own entry in CurXSurveys.
                            newrow("SlotID") = CurXSurveys(CStr(curvidSelect)).SlotID
                            newrow("StructID") = CurXSurveys(CStr(curvidSelect)).STRUCTID

                            DatasetSeparationFactor.Tables("tblLadderPlot").Rows.Add(newrow)
                            ' Keeps strCurveList1 as distinct IDs, each followed by a comma. With
                            ' "3,12," the test for 12 searches ",3,12," for ",12," and skips it,
                            ' while 1 finds no ",1," and is added.
                            If ("," & strCurveList1).Contains("," & CStr(curvidSelect) & ",") = False Then
                                strCurveList1 += curvidSelect & ","
                            End If
                        Next
                    End If
                Next
                ' When enabled, each curve that produced a row gets its tree node expanded and its
                ' check box ticked, so the tree matches the rows being charted.
                If ShowCurvesCriticality Then
                    If strCurveList1.Length > 0 Then
                        strCurveList1 = strCurveList1.Trim(",")
                        Dim strSplits() As String = strCurveList1.Split(",")
                        For kIndex As Integer = 0 To strSplits.GetUpperBound(0)
                            ' The node is looked up under the opened project by "STR" plus the
                            ' structure ID, then by "SLO" plus the slot ID.
                            Dim node As Xceed.SmartUI.Controls.TreeView.Node = CType(CType(OpenedProjectNode, Xceed.SmartUI.SmartItem).Items("STR" & CurXSurveys(strSplits(kIndex)).STRUCTID).Items("SLO" & CurXSurveys(strSplits(kIndex)).SlotID), Xceed.SmartUI.Controls.TreeView.Node)
                            If node IsNot Nothing Then
                                If Not node.Expanded Then
                                    node.Expanded = True
                                End If
                            End If
                            If CurXSurveys(strSplits(kIndex)).CheckBoxCurve IsNot Nothing Then
                                CurXSurveys(strSplits(kIndex)).CheckBoxCurve.Checked = True
                            End If
                        Next

                    End If
                End If
            Else
                ' In this case every scan row is copied whatever its criticality, and only the
                ' fields set below are filled; INC, AZM, NSUD and EWLR are left unset.
                Dim len As Integer = tblLadderPlot.Rows.Count
                If len > 0 Then
                    Dim xSurv1 As New XSurv
                    Dim xSurv2 As New XSurv
                    For k As Integer = 0 To len - 1
                        Dim newrowCrossingSensor As DataRow
                        newrowCrossingSensor = DatasetSeparationFactor.Tables("tblLadderPlot").NewRow
                        Dim rowsL As DataRow = tblLadderPlot.Rows(k)
                        newrowCrossingSensor("MD") = rowsL("MD")
                        newrowCrossingSensor("Dist") = rowsL("Dist")
                        newrowCrossingSensor("CurveID") = rowsL("CurveID")
                        newrowCrossingSensor("ErrorSigma") = rowsL("ErrorSigma")
                        newrowCrossingSensor("ToMD") = rowsL("ToMD")
                        newrowCrossingSensor("Sigma1") = rowsL("Sigma1")
                        newrowCrossingSensor("Sigma2") = rowsL("Sigma2")
                        newrowCrossingSensor("Rad1") = rowsL("Rad1")
                        newrowCrossingSensor("Rad2") = rowsL("Rad2")
                        newrowCrossingSensor("SigmaSurf") = rowsL("SigmaSurf")
                        newrowCrossingSensor("SepFactor") = rowsL("SepFactor")
                        newrowCrossingSensor("Criticality") = rowsL("Criticality")
                        newrowCrossingSensor("Curvename") = rowsL("Curvename")
                        newrowCrossingSensor("CurveColor") = rowsL("CurveColor")
                        ' The search start is reset before each lookup so each search begins at
                        ' the first station.
                        Dim lowSearch As Integer = 0
                        xLookforMD(lowSearch, CurXSurveys(CStr(ParticipantID)), CDbl(rowsL("MD")), xSurv1)
                        ' The point is read from the last station of xScratchcurve after the
                        ' lookup, rounded to two decimals.
                        With (xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1))
                            newrowCrossingSensor("NS1") = Math.Round(.NS, 2)
                            newrowCrossingSensor("EW1") = Math.Round(.EW, 2)
                            newrowCrossingSensor("TVD1") = Math.Round(.TVD, 2)
                        End With
                        lowSearch = 0
                        ' Same lookup on the comparison curve at ToMD gives the matching point on
                        ' that curve.
                        xLookforMD(lowSearch, CurXSurveys(CStr(CompCurv)), CDbl(rowsL("ToMD")), xSurv2)
                        With (xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1))
                            newrowCrossingSensor("NS2") = Math.Round(.NS, 2)
                            newrowCrossingSensor("EW2") = Math.Round(.EW, 2)
                            newrowCrossingSensor("TVD2") = Math.Round(.TVD, 2)
                        End With
                        newrowCrossingSensor("SlotID") = CurXSurveys(CStr(rowsL("CurveID"))).SlotID
                        newrowCrossingSensor("StructID") = CurXSurveys(CStr(rowsL("CurveID"))).STRUCTID
                        DatasetSeparationFactor.Tables("tblLadderPlot").Rows.Add(newrowCrossingSensor)
                    Next
                End If
            End If

            ' Reached only when the copy finished without an exception; the caller's original
            ' curve list is passed through unchanged.
            RefreshTChartProximity(CompID, strCurveList)
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds a standalone table of proximity columns; every numeric field, including CurveID and
    ''' Criticality, is typed Double, and the colour column is named "Color" here.
    ''' </summary>
    Private Function CreateProximityTable() As DataTable
        Dim ProxiRange As New DataTable
        ProxiRange.Columns.Add("MD", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Dist", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("CurveID", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("ErrorSigma", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("ToMD", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Sigma1", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Sigma2", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Rad1", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Rad2", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("SepFactor", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("SigmaSurf", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Criticality", Type.GetType("System.Double"))
        ProxiRange.Columns.Add("Curvename", Type.GetType("System.String"))
        ProxiRange.Columns.Add("Color", Type.GetType("System.Double"))
        Return ProxiRange
    End Function

    ''' <summary>
    ''' One handler serves several menu items and dispatches on the sender's Name, so renaming an
    ''' item means changing its case string too.
    ''' </summary>
    Private Sub mnuNormalSight_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim senderItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim senderItemName As String = senderItem.Name.ToString()
        Select Case senderItemName
            Case "mnuNormalSight"
                ' Normal and TVD sight behave as a radio pair: clicking the unchecked item checks
                ' it, unchecks the other and sets blnNormalSight (True for normal, False for TVD).
                ' Clicking the item already checked does nothing, so one of them stays checked.
                If Not senderItem.Checked Then
                    senderItem.Checked = True
                    mnuTVDSight.Checked = Not senderItem.Checked
                    blnNormalSight = senderItem.Checked
                End If
            Case "mnuTVDSight"
                If Not senderItem.Checked Then
                    senderItem.Checked = True
                    mnuNormalSight.Checked = Not senderItem.Checked
                    blnNormalSight = Not senderItem.Checked
                End If
            Case "mnuSightEditor"
                TrueVision3D_Stuffs.ShowTheSightMaker(blnProposalSightClicked)
            Case "mnuHideSight"
                ' Toggles the proposal-set icon when the sight belongs to a proposal, otherwise
                ' the work-set icon.
                If Not blnProposalSightClicked Then
                    ToggleWorkSetIcon()
                Else : TogglePropSetIcon()
                End If
            Case "mnuShowCurrentSight"
                ' Acts only when the current curve is the work or proposal curve; any other
                ' current curve leaves both icons unchanged.
                If indexCurrentCurve = indexWorkCurve Then
                    ToggleWorkSetIcon()
                ElseIf indexCurrentCurve = indexProposalCurve Then
                    TogglePropSetIcon()
                End If
        End Select
    End Sub

    Private Sub mnuSaveAsPermTarget_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strFeedBack As String = "Please enter a name for this target:"
        Dim strFeedBack2 As String = "Target Name"
        Dim strMessage As String = ""
        ' InputBox returns an empty string on Cancel, so cancelling or entering nothing creates no
        ' target.
        Dim strName As Object = InputBox(strFeedBack, strFeedBack2, strMessage)
        If strName <> "" Then
            ' Without blnTPHandle the name is prefixed with prefixTargetFromWP; otherwise the
            ' typed name is used as is.
            If Not blnTPHandle Then
                CreateNewTargetForProposal(prefixTargetFromWP & strName, "POINT", "Way Point", -1, -1, -1, -1, -1, 0, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
            Else
                CreateNewTargetForProposal(strName, "POINT", "Way Point", -1, -1, -1, -1, -1, 0, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
            End If


        End If
    End Sub

    Private Sub mnuSetAsWayPoint_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intWayPointTarg As Integer = -1
        Dim Targ1 As XTarget
        ' The waypoint is a single target found by the name strWayPointName: an existing one is
        ' moved, otherwise a new WAYPOINT3D target is created.
        Targ1 = XTARGETS.SearchByName(strWayPointName)
        If Targ1 IsNot Nothing Then 'is exist
            Dim intStructure As Integer = CurXSurveys(CStr(indexCurrentCurve)).STRUCTID
            With DataSet_Target.Struct.FindByStruct_ID(intStructure)
                Dim easting As Double = .EASTING
                Dim northing As Double = .NORTHING
                TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
                Dim EastingCode As Double = 0.0R
                Dim NorthingCode As Double = 0.0#
                Dim TVDCode As Double = 0.0#
                ' World units are survey units times 0.05, so dividing scales back: world x is
                ' north, world z is minus east, world y is minus TVD. A handle at (2, -1, -0.5)
                ' gives NS 40, EW 10, TVD 20, and Easting is 10 plus the structure easting.
                Const projection As Double = 0.05
                Dim worldPos As DxVBLibA.D3DVECTOR
                worldPos = TrueVision3D_Stuffs.Plane(1).GetWorldPosition(TrueVision3D_Stuffs.ProHandle.GetPosition())

                TVDCode = -(worldPos.y) / projection
                EastingCode = -(worldPos.z) / projection + easting
                NorthingCode = (worldPos.x) / projection + northing

                With DataSet_Target.TARGETS.FindByTARG_ID(Targ1.TargetInfo.TARG_ID)
                    .Item("Easting") = EastingCode
                    .Item("Northing") = NorthingCode
                    .Item("TVD") = TVDCode
                    .Item("NS") = worldPos.x / projection
                    .Item("EW") = -(worldPos.z) / projection
                    .Item("RKB_DIRECTION") = curPoint.Azm
                    ' Dip is stored as minus the inclination in normal sight and zero in TVD
                    ' sight; the mesh rotation negates it again, turning it back into the
                    ' inclination.
                    .Item("RKB_DIP") = -(IIf(blnNormalSight, curPoint.Inc, 0))
                    ' Writes the changed TARGETS rows to the database before the mesh is moved.
                    TARGETSTableAdapter1.Update(DataSet_Target.TARGETS)
                    Targ1.TargetMesh.SetPosition(worldPos.x, worldPos.y, worldPos.z)
                    Targ1.TargetMesh.SetRotation(0, .Item("RKB_DIRECTION"), -(.Item("RKB_DIP")))
                End With
            End With
        Else
            CreateNewTargetForProposal(strWayPointName, "WAYPOINT3D", "Way Point", 5, 5, 5, 60, 10, 0, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
        End If
        ' Searched again so Targ1 also covers a target created just above.
        Targ1 = XTARGETS.SearchByName(strWayPointName)
        intWayPointTarg = Targ1.TargetInfo.TARG_ID
        ' When the waypoint is the first projection target, its position goes both into
        ' ClassProjection and into slot 20 of the target arrays, the slant limits are cleared and
        ' projections 5 and 6 are rebuilt.
        If ClassProjection.Target_1 = intWayPointTarg Then

            Dim worldPos As DxVBLibA.D3DVECTOR
            worldPos = TrueVision3D_Stuffs.Plane(1).GetWorldPosition(TrueVision3D_Stuffs.ProHandle.GetPosition())
            ClassProjection.Tar1TVD = -worldPos.y / 0.05
            ClassProjection.Tar1EW = -worldPos.z / 0.05
            ClassProjection.Tar1NS = worldPos.x / 0.05
            targetTVD(20) = -worldPos.y / 0.05
            targetEW(20) = -worldPos.z / 0.05
            targetNS(20) = worldPos.x / 0.05
            Reset_Current_Targets(ClassProjection.Target_1, ClassProjection.Target_2, 1)
            ClassProjection.SlantMinShorter = 0.0R
            ClassProjection.SlantMinLonger = 0.0R
            CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)
            CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
        End If
        ' Both checks can run on one call. For the second target, Target_2 is set to -2 before
        ' Reset_Current_Targets receives it, and MD, inclination and azimuth from slot 20 to slot
        ' Projcurv2 go into deltaMD, SecondTargetInc and SecondTargetAzm; only projection 6 is
        ' rebuilt.
        If ClassProjection.Target_2 = intWayPointTarg Then
            Dim worldPos As DxVBLibA.D3DVECTOR
            worldPos = TrueVision3D_Stuffs.Plane(1).GetWorldPosition(TrueVision3D_Stuffs.ProHandle.GetPosition())
            ClassProjection.Tar2TVD = -worldPos.y / 0.05
            ClassProjection.Tar2EW = -worldPos.z / 0.05
            ClassProjection.Tar2NS = worldPos.x / 0.05
            ClassProjection.Target_2 = -2
            targetTVD(Projcurv2) = -worldPos.y / 0.05
            targetEW(Projcurv2) = -worldPos.z / 0.05
            targetNS(Projcurv2) = worldPos.x / 0.05
            CaclMdIncAzm(targetTVD(20), targetNS(20), targetEW(20), targetTVD(Projcurv2), targetNS(Projcurv2), targetEW(Projcurv2), deltaMD, SecondTargetInc, SecondTargetAzm)
            Reset_Current_Targets(ClassProjection.Target_1, ClassProjection.Target_2, 2)
            CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
        End If
        ' The pending target index and loop counter are reset whichever branches ran.
        indexTargetNeedProcessed = IndTarget
        LoopTime = 0
    End Sub

    Private Sub mnuPutInCenter_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Moves the 3D handle to the world origin, which the waypoint code reads as NS, EW and TVD
        ' of zero.
        TrueVision3D_Stuffs.ProHandle.SetPosition(0, 0, 0)
    End Sub

    Private Sub BittoSensorGroup_MouseHover(ByVal sender As Object, ByVal e As EventArgs)
        Hoverover = ""
    End Sub

    Private Sub tbtBitDLS2_Click(ByVal sender As Object, ByVal e As EventArgs)
        ModCommonUserStuff.SelectWhenClicked(sender, e)
    End Sub

    Private Sub tbtBitToSensor2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ModCommonUserStuff.numkeyPress(sender, e)
    End Sub

#Region "Save to database"
    ''' <summary>
    ''' Targets are saved before the current curve's casing; if the first call throws, the second is
    ''' skipped, and the error is logged and shown even outside debug mode.
    ''' </summary>
    Public Sub SaveToServer()
        Try
            LT_Viewer.SaveTargetsToServer(0)
            LT_Viewer.AddAndUpdateCasingToServer(indexCurrentCurve, False)
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show(ex.StackTrace & vbCrLf & ex.Message, "SaveToServer")
        End Try


    End Sub
#End Region

    Public Sub SwitchCurve(ByVal curTool As Xceed.SmartUI.Controls.ToolBar.Tool)
        ' The tool's image index doubles as its state: 36 switches to the proposal curve and then
        ' shows 37, while 37 switches to the survey curve and shows 36; any other index does
        ' nothing. An index of -1 means no curve of that kind is set, and the image stays
        ' unchanged.
        If CType(curTool, Xceed.SmartUI.SmartItem).ImageIndex = 36 Then
            If Not indexProposalCurve = -1 Then
                ' Projections are turned off and the look-at projection reset before the current
                ' curve changes.
                indexMode = 0
                TurnOffProjections()
                IndexOfLookAtProjection = 0
                ChangeCurCurve("PROPOSAL", False, True, True)
                CType(curTool, Xceed.SmartUI.SmartItem).ImageIndex = 37
            Else
                MessageBox.Show("Please set a current proposal curve.")
            End If
        ElseIf CType(curTool, Xceed.SmartUI.SmartItem).ImageIndex = 37 Then
            If Not indexWorkCurve = -1 Then
                indexMode = 0
                TurnOffProjections()
                IndexOfLookAtProjection = 0
                ChangeCurCurve("SURVEY", False, True, True)
                CType(curTool, Xceed.SmartUI.SmartItem).ImageIndex = 36
            Else
                MessageBox.Show("Please set a current work curve.")
            End If
        End If
    End Sub

    Public Sub LoadSurveyAdder(ByVal blnProcessCurContextCurve As Boolean)
        ' Outside the field viewer the user needs ModifySurvey rights, otherwise the dialog never
        ' opens.
        If Not intViewer = TypeUsage.Field Then
            If Not User.ModifySurvey Then Exit Sub
        End If
        ' The work curve takes priority over the proposal curve; with neither set there is nothing
        ' to edit.
        If blnProcessCurContextCurve Then
            If Not indexWorkCurve = -1 Then
                CurContextCurve = indexWorkCurve
            ElseIf Not indexProposalCurve = -1 Then
                CurContextCurve = indexProposalCurve
            Else
                Exit Sub
            End If
        End If
        ' GridWellData.Tag holds the curve the grids were last filled for, so they are refilled
        ' only when it differs, except that indexCurveTypeInDataGrid 3 forces a refill every time.
        If indexCurveTypeInDataGrid = 3 Then
            FillGrids(CurContextCurve)
        Else
            If GridWellData.Tag <> CurContextCurve Then
                FillGrids(CurContextCurve)
            End If
        End If
        ' Shown modally and disposed afterwards, since a form shown with ShowDialog is not
        ' disposed when it closes.
        Dim frmAddSurvey As New AddSurvey()
        frmAddSurvey.ShowDialog()
        frmAddSurvey.Dispose()
    End Sub

    Public Sub ShowMultiNudgeForm()
        ' All seven projection groups are hidden first, even when the checks below keep the form
        ' from opening.
        MDPROJECTIONGROUP.Visible = False
        TVDPROJECTIONGROUP.Visible = False
        QUIJAPROJECTIONGROUP.Visible = False
        SlantProjectionGroup.Visible = False
        HORIZONTALPROJECTIONGROUP.Visible = False
        BOTPROJECTIONGROUP.Visible = False
        ALIGNEDPROJECTIONGROUP.Visible = False
        ' OrElse short-circuits, so the collection is read only once the index is valid and
        ' present; a missing, null or deleted work curve leaves the form closed.
        If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(CStr(indexWorkCurve)) OrElse CurXSurveys(CStr(indexWorkCurve)) Is Nothing OrElse CurXSurveys(CStr(indexWorkCurve)).IsDeleted Then Exit Sub
        ' Shown modelessly, so the 3D form stays usable while it is open.
        frmCompoundProjection.Show()
    End Sub

End Class
