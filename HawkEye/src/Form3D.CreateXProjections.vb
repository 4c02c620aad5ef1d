Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Math
Imports TeeChart
Imports Surveys
Imports OuellwtConvexHull
Imports System.Drawing.Imaging
Imports System.Collections.Generic
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports HawkEye.clsGyro
Imports System.Security
Imports Microsoft.Reporting.WinForms
Imports HawkEye.NAV_Module

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' indexProj = 1 rebuilds indices 1 through 14, and a larger value rebuilds only that index.
    ''' Zero or a negative value leaves the range at 1 to 1, so only the bit projection is rebuilt.
    ''' StartMD keeps its default of -1000 when the caller gives no start point, which makes the
    ''' code below take the tie-in from the curves. FindKOP sends indices 5 and 6 to their KOP
    ''' routines instead of the normal ones. blnNoWarning is passed only to those normal slant and
    ''' aligned routines. Show3DMeshes gates the field-mode drawing step.
    ''' </summary>
    Public Sub CreateXProjections(indexProj As Short, Optional blnNoWarning As Boolean = False, Optional StartMD As Double = -1000, Optional StartInc As Double = 0, Optional StartAzm As Double = 0, Optional StartTVD As Double = 0, Optional StartNS As Double = 0, Optional StartEW As Double = 0, Optional FindKOP As Boolean = False, Optional Show3DMeshes As Boolean = True)
        ' This outer handler covers the setup steps that come before the inner Try around the
        ' build loop. It logs the exception and shows the stack trace only in DebugMode.
        Try

            Dim Temp As Double
            Dim Temp1 As Double
            Dim Temp2 As Double
            Dim Temp3 As Double
            Dim Temp4 As Double
            Dim Temp5 As Double
            Dim temprowgrid As DataRow
            Dim temp_EndStartProjection As Integer
            Dim TLParentNS As Double
            Dim TLParentEW As Double
            Dim TLParentTVD As Double


            ' A current-curve index that CurXSurveys does not hold ends the call before the cursor
            ' is changed or any annotation or projection is touched.
            Dim tempXsurv = CurXSurveys
            If Not tempXsurv.IsContain(indexCurrentCurve) Then Return

            ' The hand cursor stays up for the whole rebuild. The early exits below either reset
            ' it directly or pass through the Finally of the inner Try, which resets it.
            Cursor = Cursors.Hand
            Dim strStepProcess As String = ""
            Dim startTime As Date = Now
            Dim EndTime As Date = Now
            ' DebugThisFunc and blnShowTime are local switches. With both False, the GetInterval
            ' checkpoints, the step-log message box and the total-time report in the Finally are
            ' all skipped.
            Dim DebugThisFunc As Boolean = False
            Dim blnShowTime As Boolean = False

            ' index is declared outside the loop so that the inner Catch can report which
            ' projection index was being built when the exception occurred.
            Dim index As Integer = 1
            Dim niP1 As Short = 1
            Dim niP2 As Short = 1
            Dim blnSkippedWarning As Boolean = False
            ' Chooses the index range: 1 means a full rebuild of 1 to 14, and any other positive
            ' value builds that single projection. For example, indexProj = 12 gives niP1 = niP2 =
            ' 12.
            If indexProj = 1 Then
                niP1 = 1 : niP2 = 14
            ElseIf indexProj > 1 Then
                niP1 = indexProj : niP2 = indexProj
                ' Only a single-index call for 7 refreshes ID_SSES. Cases 11 to 13 read this array
                ' later, so a full rebuild uses the array as it stood before this call.
                If niP1 = 7 AndAlso niP2 = 7 Then ID_SSES = Search_SSES_Curves()
            End If


            ' VSPProjAnno and TopViewProjAnno are parallel arrays holding one annotation per slot
            ' for each chart. A slot is cleared from both charts whenever its side-view entry is
            ' set, so the two arrays must be filled in step.
            For i As Integer = 0 To VSPProjAnno.GetUpperBound(0)
                If VSPProjAnno(i) IsNot Nothing Then
                    TChartVSP.Chart.Tools.Remove(VSPProjAnno(i))
                    VSPProjAnno(i) = Nothing

                    TChartTopView.Chart.Tools.Remove(TopViewProjAnno(i))
                    TopViewProjAnno(i) = Nothing
                End If
            Next

            ' curTurnOnProjection is rebuilt during the loop. In field mode each plotted index
            ' overwrites it, so after a full rebuild it holds the last one, and a final value of 7
            ' disables the append option.
            curTurnOnProjection = 0


            ' During side-track construction or a manual projection, the stored
            ' startProjectionPoint replaces every Start argument, so the values passed by the
            ' caller have no effect. The active-plan and planning-grid steps below can still
            ' replace it again.
            If blnAddSideTrackActive OrElse ManualProj Then
                StartMD = startProjectionPoint.MD
                StartInc = startProjectionPoint.Inc
                StartAzm = startProjectionPoint.Azm
                StartTVD = startProjectionPoint.TVD
                StartNS = startProjectionPoint.NS
                StartEW = startProjectionPoint.EW
            End If


            ' This inner handler isolates the active-plan tie-in lookup. If the lookup throws, the
            ' exception is logged and the method carries on with the start values it already has.
            Try
                If intViewer = TypeUsage.NAV Then
                    ' In the NAV viewer, the aligned (6), horizontal (8) and Quija (4) projections
                    ' with their auto flag set take their start from the active plan's tie-in.
                    ' Indices 6 and 8 choose the source with APShootFromLastSurvey and keep the
                    ' result in the AP fields, which the hold-row step before the survey
                    ' calculations compares with APHoldToMD. Index 4 uses the chkFromLastSurvey
                    ' checkbox and scratch variables instead.
                    If (indexProj = 6 AndAlso ClassProjection.AlignAutoFlag = 1) OrElse
                       (indexProj = 8 AndAlso ClassProjection.HorzAutoFlag = 1) OrElse
                       (indexProj = 4 AndAlso ClassProjection.QuijaAutoFlag = 1) Then


                        If indexProj = 6 OrElse indexProj = 8 Then
                            GetTieInForActivePlan(APShootFromLastSurvey, APTieMD, APTieInc, APTieAzm, APTieTVD, APTieNS, APTieEW)
                            ' When GetTieInForActivePlan leaves APTieMD at -9999.95, no projection
                            ' is built. The cursor is restored here because this Exit Sub sits
                            ' outside the Try whose Finally would otherwise restore it.
                            If APTieMD = -9999.95 Then Cursor = Cursors.Default : Exit Sub
                            StartMD = APTieMD
                            StartInc = APTieInc
                            StartAzm = APTieAzm
                            StartTVD = APTieTVD
                            StartNS = APTieNS
                            StartEW = APTieEW
                        Else
                            GetTieInForActivePlan(chkFromLastSurvey.Checked, Temp, Temp1, Temp2, Temp3, Temp4, Temp5)
                            ' Same check for the Quija path: a returned MD of -9999.95 ends the
                            ' call before any projection is cleaned.
                            If Temp = -9999.95 Then Cursor = Cursors.Default : Exit Sub
                            StartMD = Temp
                            StartInc = Temp1
                            StartAzm = Temp2
                            StartTVD = Temp3
                            StartNS = Temp4
                            StartEW = Temp5
                        End If
                    End If
                End If

            Catch ex As Exception
                LogException(ex)

                If DebugMode Then
                    MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
                End If
            End Try

            'user is planning

            If Not blnFieldMode AndAlso IndRowInGridPlanning = -1 AndAlso blnBeingBuildXPlans = False Then
                ' Reached only while planning outside field mode, with no planning-grid row
                ' selected and no plan build running. The start then becomes the last row of
                ' tblWellPlanning, overriding the arguments, the side-track point and the
                ' active-plan tie-in alike. The table must hold at least one row, because Count -
                ' 1 is used as the row index and an empty table makes the lookup throw into the
                ' outer handler.
                temprowgrid = DataSet_Target.tblWellPlanning.Rows(DataSet_Target.tblWellPlanning.Count - 1)
                StartMD = temprowgrid("MD")
                StartInc = temprowgrid("Inc")
                StartAzm = temprowgrid("Azm")
                StartTVD = temprowgrid("TVD")
                StartNS = temprowgrid("NS")
                StartEW = temprowgrid("EW")
            End If


            Try

                ' With no current curve selected (-1), the whole build and the ellipse refresh are
                ' skipped. The BHA, quick-plot and cursor steps after this block still run.
                If indexCurrentCurve <> -1 Then
                    ' nIndexSurveyCurr is the station count of the current curve. It decides later
                    ' exits and which tie-in branch applies, and minus one it indexes that curve's
                    ' last station.
                    Dim nIndexSurveyCurr = CurXSurveys(indexCurrentCurve).XSurvey.Count
                    If StartMD = -1000 Then
                        If nIndexSurveyCurr < 2 Then
                        End If
                    End If

                    ' CurCurveAndProj starts over as a copy of the current curve on each call.
                    ' Stations of plotted projections are appended to it afterwards, so the error
                    ' model, ellipses and collision detection see the well and its projections as
                    ' one path.
                    CurXSurveys(indexCurrentCurve).CopyProperties(CurCurveAndProj, True)

                    ' On a single-index rebuild projection 1 is not rebuilt, so its existing
                    ' plotted stations are appended first to keep the merged curve complete.
                    If indexProj > 1 Then
                        If curXProjections.IsContain(1) AndAlso curXProjections(1) IsNot Nothing AndAlso curXProjections(1).XSurvey.Count > 1 Then
                            If curXProjections(1).plotflag Then
                                Dim nBitProjlength As Integer
                                Dim temp_stations As Integer
                                Dim tempstation As Object()
                                nBitProjlength = curXProjections(1).XSurvey.Count - 1
                                For temp_stations = 1 To nBitProjlength
                                    tempstation = curXProjections(1).XSurvey(temp_stations).ToArray

                                    ' A station is appended only when its MD, element 0 of
                                    ' ToArray, is greater than the merged curve's current last MD,
                                    ' which keeps the merged curve strictly increasing in MD. For
                                    ' example, with a last MD of 1500 and bit-projection stations
                                    ' at 1500, 1520 and 1540, the loop starts at station 1 and
                                    ' appends 1520 and then 1540.
                                    If CurCurveAndProj.XSurvey(CurCurveAndProj.XSurvey.Count - 1).MD < tempstation(0) Then
                                        CurCurveAndProj.XSurvey.Add(New Survey(tempstation))
                                    End If
                                Next
                                CurCurveAndProj.Ellipse_Flag = 0
                            End If
                        End If
                    End If

                    ' cCurveXSurvey is the source for the reference, unit and magnetic data copied
                    ' onto every projection below.
                    Dim cCurveXSurvey As XSurv = CurXSurveys(indexCurrentCurve)

                    ' Ascending order matters here. Indices 2 to 14 can read the last station of
                    ' projection 1, and index 14 can read projection 9, so those must already be
                    ' built in this call or remain from an earlier one.
                    For index = niP1 To niP2
                        Dim boolProjAlreadyCreated As Boolean = False
                        ' CleanProjection runs for every index in the range, including ones that
                        ' are then switched off or skipped with Continue For further down.
                        CleanProjection(index)
                        If DebugThisFunc Then GetInterval("CleanProjection", startTime, strStepProcess)
                        '------------------------------------
                        ' Clean Projection
                        '------------------------------------

                        If intViewer = TypeUsage.NAV AndAlso index = 9 Then LT_Viewer.TurnOnProjection9 = False

                        Dim tempXProjection As XSurv
                        ' An existing projection object is reused in place, and only a newly
                        ' created one is added to the collection later, keyed by its index. A
                        ' projection switched off through OnOrOffProjection is hidden and stops
                        ' being the look-at target if it was one. It gets no further work in this
                        ' pass.
                        If curXProjections.IsContain(index) Then
                            boolProjAlreadyCreated = True
                            tempXProjection = curXProjections(index)
                            'Remove Projection Show flag
                            If Not OnOrOffProjection(index) Then
                                curXProjections(index).plotflag = False
                                If index = IndexOfLookAtProjection Then IndexOfLookAtProjection = 0

                                Continue For
                            End If
                        Else
                            boolProjAlreadyCreated = False
                            tempXProjection = New XSurv
                        End If


                        With tempXProjection

                            ' Each index gets its colour, plot flag and curve name. Indices 11, 12
                            ' and 13 reuse the name BOT Projection but read their own colour and
                            ' flag fields, and the loop later feeds them the first, second and
                            ' third entries of ID_SSES.
                            Select Case index


                                Case 1
                                    'Main Bit Projection
                                    .LineColor = ClassProjection.BitColor
                                    .plotflag = ClassProjection.BitProjAutoFlag
                                    .Curvename = "Bit Projection"

                                Case 2
                                    'MD projection
                                    .LineColor = ClassProjection.StraightColor
                                    .plotflag = ClassProjection.StraightAutoFlag
                                    .Curvename = "MD Projection"

                                Case 3
                                    'TVD Projection
                                    .LineColor = ClassProjection.TVDColor
                                    .plotflag = ClassProjection.TVDAutoFlag
                                    .Curvename = "TVD Projection"

                                Case 4
                                    'Quija Board Projection
                                    .LineColor = ClassProjection.QuijaColor
                                    .plotflag = ClassProjection.QuijaAutoFlag
                                    .Curvename = "Quija Projection"

                                Case 5
                                    'Slant Projection
                                    .LineColor = ClassProjection.SlantColor
                                    .plotflag = ClassProjection.SlantAutoFlag
                                    .Curvename = "Slant Projection"

                                Case 6
                                    'Aligned Projection
                                    .LineColor = ClassProjection.AlignedColor
                                    .plotflag = ClassProjection.AlignAutoFlag
                                    .Curvename = "Aligned Projection"

                                Case 7
                                    'BOT Projection
                                    .LineColor = ClassProjection.BOTColor
                                    ' When the current-plan panel is visible, the BOT projection's
                                    ' visibility follows chkCurrent instead of BOTAutoFlag.
                                    If panelCurPlan.Visible Then
                                        .plotflag = chkCurrent.Checked
                                    Else
                                        .plotflag = ClassProjection.BOTAutoFlag
                                    End If
                                    .Curvename = "BOT Projection"

                                Case 11
                                    'BOT Projection
                                    .LineColor = ClassProjection.BOT_TOT_Color
                                    .plotflag = ClassProjection.BOT_TOT_Flag
                                    .Curvename = "BOT Projection"

                                Case 12
                                    'BOT Projection
                                    .LineColor = ClassProjection.BOT_TCL_Color
                                    .plotflag = ClassProjection.BOT_TCL_Flag
                                    .Curvename = "BOT Projection"

                                Case 13
                                    'BOT Projection
                                    .LineColor = ClassProjection.BOT_BOT_Color
                                    .plotflag = ClassProjection.BOT_BOT_Flag
                                    .Curvename = "BOT Projection"

                                Case 14
                                    'Target Line Projection
                                    .LineColor = ClassProjection.TLColor
                                    .plotflag = ClassProjection.TLAutoFlag
                                    .Curvename = "Target Line Projection"

                                Case 8
                                    'Horizontal to target
                                    .LineColor = ClassProjection.HorzColor
                                    .plotflag = ClassProjection.HorzAutoFlag
                                    .Curvename = "Horizontal Projection"
                                Case 9
                                    ' Indices 9 and 10 store a negated ARGB integer as LineColor
                                    ' instead of reading a ClassProjection colour setting.
                                    .LineColor = -Color.Green.ToArgb
                                    ' In the NAV viewer, TurnOnProjection9 was cleared at the top
                                    ' of this iteration, so projection 9 is built there with
                                    ' plotflag False. Other viewers keep the stored setting.
                                    .plotflag = LT_Viewer.TurnOnProjection9
                                    .Curvename = "Projection 9"
                                Case 10
                                    .LineColor = -Color.DarkRed.ToArgb
                                    .plotflag = LT_Viewer.TurnOnMultiNudge
                                    .Curvename = "Multi-Nudge Projection"
                            End Select

                            ' A fresh SurvCurvParms is assigned on every rebuild, including to
                            ' reused projection objects.
                            .UnitType = New SurvCurvParms


                            ' StartMD still at -1000 means no explicit start point, so stations
                            ' come from the current curve's tie-in. An empty current curve ends
                            ' the whole call when a working curve is set. Outside the Field
                            ' viewer, a missing working curve or an empty current curve ends it
                            ' too, so later indices are not built. These exits pass through the
                            ' inner Finally, which restores the cursor.
                            If StartMD = -1000 Then
                                If indexWorkCurve = -1 Then
                                Else
                                    'working survey curve to apply TIE IN
                                    If nIndexSurveyCurr = 0 Then
                                        Exit Sub
                                    End If
                                End If
                                If intViewer <> TypeUsage.Field Then
                                    'NAV Logtech
                                    If indexWorkCurve = -1 OrElse nIndexSurveyCurr = 0 Then
                                        Exit Sub 'No TIE-IN defined
                                    End If
                                End If
                                GetDataTableForXProjections(indexCurrentCurve, index, .XSurvey)
                            Else
                                ' With an explicit start, only MD, Inc and Azm go to
                                ' GetDataTableForXProjections. StartTVD, StartNS and StartEW are
                                ' used further down for the tie offsets and the grid position.
                                GetDataTableForXProjections(indexCurrentCurve, index, .XSurvey, StartMD, StartInc, StartAzm)
                            End If

                            'Keep a reference to which Projection that needs to be centered
                            If .plotflag = False Then
                                ' A hidden projection that was the look-at target hands the view
                                ' back to the current curve. This step is skipped during
                                ' side-track construction, which leaves the look-at index as it
                                ' is.
                                If blnAddSideTrackActive = False Then
                                    If index = IndexOfLookAtProjection Then
                                        'Find the deepest point of the well

                                        Dim nCount As Integer = CurXSurveys(indexCurrentCurve).XSurvey.Count
                                        ' If currentMD lies past the curve's last station, it is
                                        ' pulled back to that station and indexCurrentStation
                                        ' points at the station before it. The curve type becomes
                                        ' 1 for a SURVEY curve and 2 otherwise. For example, with
                                        ' 10 stations ending at MD 2000 and currentMD 2100,
                                        ' currentMD becomes 2000 and indexCurrentStation becomes
                                        ' 8.
                                        If currentMD > CurXSurveys(indexCurrentCurve).XSurvey(nCount - 1).MD Then
                                            'MD is deeper than last point recorded in the well
                                            If CurXSurveys(indexCurrentCurve).SurveyType = "SURVEY" Then
                                                curIndexCurveType = 1 '.ActualSurv
                                            Else
                                                curIndexCurveType = 2 '.ActualSeaBedHoleDepth
                                            End If
                                            currentMD = CurXSurveys(indexCurrentCurve).XSurvey(nCount - 1).MD
                                            indexCurrentStation = nCount - 2
                                        End If

                                        'Reset the flag of this projection
                                        IndexOfLookAtProjection = 0
                                    End If
                                End If
                            End If

                            ' Projections carry IndexCurveType 3, the value the data-grid check
                            ' near the end of the loop compares with indexCurveTypeInDataGrid.
                            .IndexCurveType = 3 'Projection
                            .SurveyType = "PROJECTION"

                            ' Reference data is copied from the current curve, so the projection's
                            ' survey calculation, grid coordinates and magnetic values use the
                            ' same settings as the well it extends. Rkb and RefTVDtosubsea are
                            ' read again by the annotation code below.
                            .LineType = cCurveXSurvey.LineType
                            .SurveyID = index
                            .Labelflag = cCurveXSurvey.Labelflag
                            .Units = cCurveXSurvey.Units
                            .CalculationType = cCurveXSurvey.CalculationType
                            .LINEWIDTH = 0
                            .VSP = cCurveXSurvey.VSP
                            .Subsea = CurXSurveys(indexCurrentCurve).Subsea
                            .Rkb = CurXSurveys(indexCurrentCurve).Rkb
                            .RefTVDtosubsea = CurXSurveys(indexCurrentCurve).RefTVDtosubsea
                            .DIP = cCurveXSurvey.DIP
                            .Line_direction = 0
                            .RKBTVD = 0
                            .Ellipsemodel = 0
                            .Ellipse_Flag = -1 'All Calcuations for COST95 , ISCWSA

                            .VsRef = 0
                            .FIELDID = cCurveXSurvey.FIELDID
                            .STRUCTID = cCurveXSurvey.STRUCTID
                            .SlotID = cCurveXSurvey.SlotID

                            ' Projections start with a new, empty TARGWELLS object rather than the
                            ' current curve's targets.
                            .WellTargets = New TARGWELLS

                            ' Unlike the surrounding fields, BittoSen comes from the projection
                            ' settings and not from the current curve.
                            .BittoSen = ClassProjection.BittoSensorProj
                            .LabelFrequency = cCurveXSurvey.LabelFrequency
                            .Jobno = cCurveXSurvey.Jobno
                            .CASING_FLAG = cCurveXSurvey.CASING_FLAG

                            .FNLFSL = cCurveXSurvey.FNLFSL
                            .FELFWL = cCurveXSurvey.FELFWL
                            .NORTHREFERENCE = cCurveXSurvey.NORTHREFERENCE
                            .Easting = cCurveXSurvey.Easting
                            .Northing = cCurveXSurvey.Northing
                            .ReferenceEasting = cCurveXSurvey.ReferenceEasting
                            .ReferenceNorthing = cCurveXSurvey.ReferenceNorthing

                            .MagDate = cCurveXSurvey.MagDate
                            .Latitude = cCurveXSurvey.Latitude
                            .Magnetic_Declination = cCurveXSurvey.Magnetic_Declination
                            .BField = cCurveXSurvey.BField
                            .MDip = cCurveXSurvey.MDip


                            ' IndexCurve is set to the projection index, matching SurveyID and the
                            ' collection key used below.
                            .IndexCurve = index
                        End With

                        ' Only a newly created projection is added, and the key is the projection
                        ' index, which is how the rest of the method addresses it.
                        If boolProjAlreadyCreated = False Then curXProjections.Add(tempXProjection, index)
                        ' blnSkippedWarning marks that at least one projection is kept. It later
                        ' enables the append option and triggers the ellipse and collision
                        ' refresh.
                        If index = 1 AndAlso ClassProjection.BitProjAutoFlag = 1 Then
                            'flag that we have created since we want to keep it
                            blnSkippedWarning = True

                        End If

                        ' The auto bit projection tied to the working curve starts at that curve's
                        ' last station. Station 1 is removed, and QuijaBoard rebuilds the
                        ' projection from the DLS, TFO and bit-to-sensor text boxes. The
                        ' projection must have at least two stations here. Non-numeric text makes
                        ' CDbl throw into the inner handler, which stops the rest of the rebuild.
                        If index = 1 AndAlso ClassProjection.BitProjAutoFlag = 1 AndAlso StartMD = -1000 AndAlso indexWorkCurve <> -1 Then
                            'the first point needs to be the same as the last point

                            curXProjections(index).FirstSurveyEasting = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Easting
                            curXProjections(index).FirstSurveyNorthing = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Northing
                            Dim tempXisTitpoint As New XSurv
                            Dim tempXisTitpoint1 As New XSurv
                            Dim intPos As Integer = 0
                            curXProjections(1).XSurvey.RemoveAt(1)


                            QuijaBoard(curXProjections(1), 4, CDbl(tbtBitDLS2.Text), CDbl(tbtBitTFO2.Text), 0, 0, CDbl(tbtBitToSensor2.Text), tempXisTitpoint, intPos, tempXisTitpoint1, 0, 0, 0)

                        ElseIf intViewer <> TypeUsage.Field AndAlso index = 9 AndAlso StartMD = -1000 Then
                            ' Outside the Field viewer, projection 9 without an explicit start
                            ' extends from the end of projection 1, so projection 1 must already
                            ' be in curXProjections. Projection 9 takes its first grid point from
                            ' projection 1's last station.
                            Dim Temp_BitProjDistance As Integer

                            'distance between the tie -in and the startprojecion (first survey point ,not the tie in),must be at the same location as for the bit proj

                            Temp_BitProjDistance = curXProjections(1).XSurvey.Count

                            curXProjections(index).FirstSurveyEasting = curXProjections(1).XSurvey(Temp_BitProjDistance - 1).Easting
                            curXProjections(index).FirstSurveyNorthing = curXProjections(1).XSurvey(Temp_BitProjDistance - 1).Northing
                            Dim tempXisTitpoint As New XSurv
                            Dim tempXisTitpoint1 As New XSurv
                            Dim intPos As Integer = 0
                            ' Every station above 0 is removed, walking down from the end so that
                            ' removals do not shift indices still to be visited. A projection with
                            ' 5 stations drops indices 4, 3, 2 and 1 and keeps only its first
                            ' station for QuijaBoard to extend.
                            If curXProjections(9).XSurvey.Count >= 2 Then
                                For i = curXProjections(9).XSurvey.Count - 1 To 1 Step -1
                                    curXProjections(9).XSurvey.RemoveAt(i)
                                Next

                            End If

                            ' The extension uses the bit-extension DLS and TFO settings and the
                            ' bit-to-sensor distance kept for projection 9, not the text boxes
                            ' used for projection 1.
                            QuijaBoard(curXProjections(9), 4, ClassProjection.BitExtensionDLS, ClassProjection.BitExtensionTFO, 0, 0, LT_Viewer.BitToSensorProj9, tempXisTitpoint, intPos, tempXisTitpoint1, 0, 0, 0)

                        End If

                        Dim tempEW As Double
                        Dim tempNS As Double
                        Dim tempEasting As Double
                        Dim tempNorthing As Double
                        Dim visibleTITLEPROJ As String

                        ' TieEW and TieNS are the grid offsets of the tie point from the first
                        ' station of the source curve, and TieTVD is the tie point's depth.
                        ' FirstSurveyEasting and FirstSurveyNorthing hold the tie point's grid
                        ' coordinates. Which curve supplies the tie depends on whether a start was
                        ' given and on the bit-projection settings.
                        With curXProjections(index)
                            If StartMD = -1000 Then
                                ' With the auto bit projection on and a positive bit-to-sensor
                                ' distance, index 1 ties to the working curve and every other
                                ' index ties to the end of projection 1.
                                If ClassProjection.BitProjAutoFlag = 1 AndAlso CDbl(tbtBitToSensor2.Text) > 0 Then
                                    If index = 1 Then

                                        ' Without a usable working curve the call ends here,
                                        ' leaving indices above 1 unbuilt in a full rebuild.
                                        If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) Then
                                            Exit Sub
                                        Else

                                        End If

                                        'For projection 14
                                        'Get the easting and northing values at the last survey point of the working survey

                                        tempEW = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Easting - CurXSurveys(indexWorkCurve).XSurvey(0).Easting
                                        tempNS = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Northing - CurXSurveys(indexWorkCurve).XSurvey(0).Northing

                                        ' Offsets are the last station minus the first. For
                                        ' example, a first-station Easting of 500000 and a last of
                                        ' 500120 give TieEW 120, and the projection's first grid
                                        ' point becomes 500120.
                                        curXProjections(index).FirstSurveyEasting = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Easting
                                        curXProjections(index).FirstSurveyNorthing = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).Northing

                                        .TieEW = tempEW
                                        .TieNS = tempNS
                                        .TieTVD = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).AbsoluteTVD

                                        If index = 14 Then
                                            visibleTITLEPROJ = ""
                                        End If
                                    ElseIf index > 1 Then
                                        ' temp_EndStartProjection is the last station index of
                                        ' projection 1. Its grid offsets from projection 1's first
                                        ' station become this projection's tie, so each dependent
                                        ' projection starts where the bit projection ends.
                                        temp_EndStartProjection = curXProjections(1).XSurvey.Count - 1
                                        tempEW = curXProjections(1).XSurvey(temp_EndStartProjection).Easting - curXProjections(1).XSurvey(0).Easting
                                        tempNS = curXProjections(1).XSurvey(temp_EndStartProjection).Northing - curXProjections(1).XSurvey(0).Northing

                                        curXProjections(index).FirstSurveyEasting = curXProjections(1).XSurvey(temp_EndStartProjection).Easting
                                        curXProjections(index).FirstSurveyNorthing = curXProjections(1).XSurvey(temp_EndStartProjection).Northing

                                        .TieEW = tempEW
                                        .TieNS = tempNS
                                        .TieTVD = curXProjections(1).XSurvey(temp_EndStartProjection).TVD

                                        If index = 14 Then
                                            Dim strToolFace As String
                                            strToolFace = ""
                                            Select Case TLParent

                                                Case -1

                                                Case 0

                                                Case 1


                                            End Select
                                        End If

                                        ' Station 0 is overwritten with projection 1's end MD, Inc
                                        ' and Azm, so the projection starts with the bit
                                        ' projection's end attitude. The unit vector is recomputed
                                        ' because it is derived from Inc and Azm.
                                        With curXProjections(index).XSurvey(0)
                                            .MD = curXProjections(1).XSurvey(temp_EndStartProjection).MD
                                            .Inc = curXProjections(1).XSurvey(temp_EndStartProjection).Inc
                                            .Azm = curXProjections(1).XSurvey(temp_EndStartProjection).Azm
                                            GetUnitVector(.Inc, .Azm, .vtuN, .vtuE, .vtuD)
                                        End With

                                        ' For the MD (2) and TVD (3) projections, station 1 also
                                        ' gets that Inc and Azm, so the segment to station 1 keeps
                                        ' the bit projection's end direction. Station 1's MD and
                                        ' TVD later become the displayed totals.
                                        If index = 2 Or index = 3 Then
                                            With curXProjections(index).XSurvey(1)
                                                .Inc = curXProjections(1).XSurvey(temp_EndStartProjection).Inc
                                                .Azm = curXProjections(1).XSurvey(temp_EndStartProjection).Azm
                                                GetUnitVector(.Inc, .Azm, .vtuN, .vtuE, .vtuD)
                                            End With
                                        End If

                                    End If

                                Else
                                    'if its not  the bitproj
                                    If nIndexSurveyCurr > 0 Then
                                        ' Without the bit-projection tie, projections 5 to 7 and
                                        ' 11 to 14 pick their tie curve: the working curve when
                                        ' either target setting is -2, otherwise the current
                                        ' curve.
                                        If (index >= 5 AndAlso index <= 7) OrElse (index >= 11 AndAlso index <= 14) Then
                                            'Slant projection // Smart BHA projection
                                            Dim tempTieForPROJ As String
                                            tempTieForPROJ = Nothing

                                            If ClassProjection.Target_1 = -2 OrElse ClassProjection.Target_2 = -2 Then
                                                tempTieForPROJ = indexWorkCurve
                                            Else
                                                tempTieForPROJ = indexCurrentCurve
                                            End If


                                            ' Indices 7 and 11 to 14 always tie to the working
                                            ' curve. With no working curve, the index is skipped
                                            ' with Continue For, so it gets no tie, survey
                                            ' calculation or drawing in this call.
                                            If index = 7 OrElse index = 11 OrElse index = 12 OrElse index = 13 OrElse index = 14 Then

                                                If indexWorkCurve = -1 Then
                                                    Continue For
                                                Else
                                                    tempTieForPROJ = indexWorkCurve
                                                    If index = 14 Then visibleTITLEPROJ = ""

                                                End If

                                            End If

                                            Dim countStation As Integer
                                            ' countStation is the station count of the chosen tie
                                            ' curve; its last station is the tie point.
                                            countStation = CurXSurveys(tempTieForPROJ).XSurvey.Count

                                            ' An empty tie curve puts the tie at the project
                                            ' origin with zero offsets. A single-station curve
                                            ' also takes the origin coordinates, and its offsets
                                            ' come out as 0 because the first and last station are
                                            ' the same station.
                                            If countStation = 0 Then
                                                curXProjections(index).FirstSurveyEasting = CurProject.OriginEasting
                                                curXProjections(index).FirstSurveyNorthing = CurProject.OriginNorthing
                                                .TieEW = 0
                                                .TieNS = 0
                                                .TieTVD = 0
                                            Else

                                                With CurXSurveys(tempTieForPROJ).XSurvey
                                                    tempEW = .Item(countStation - 1).Easting - .Item(0).Easting
                                                    tempNS = .Item(countStation - 1).Northing - .Item(0).Northing

                                                    If countStation = 1 Then
                                                        curXProjections(index).FirstSurveyEasting = CurProject.OriginEasting
                                                        curXProjections(index).FirstSurveyNorthing = CurProject.OriginNorthing
                                                    Else
                                                        curXProjections(index).FirstSurveyEasting = .Item(countStation - 1).Easting
                                                        curXProjections(index).FirstSurveyNorthing = .Item(countStation - 1).Northing
                                                    End If
                                                End With

                                                .TieEW = tempEW
                                                .TieNS = tempNS
                                                .TieTVD = CurXSurveys(tempTieForPROJ).XSurvey(countStation - 1).AbsoluteTVD
                                                If index = 14 Then visibleTITLEPROJ = ""

                                            End If

                                        Else
                                            'other projection than 5,6,7,11,12,13,14
                                            'display values

                                            tempEW = CurXSurveys(indexCurrentCurve).XSurvey(nIndexSurveyCurr - 1).Easting - CurXSurveys(indexCurrentCurve).XSurvey(0).Easting
                                            tempNS = CurXSurveys(indexCurrentCurve).XSurvey(nIndexSurveyCurr - 1).Northing - CurXSurveys(indexCurrentCurve).XSurvey(0).Northing

                                            ' Indices 1 to 4 and 8 to 10, when the bit tie does
                                            ' not apply, tie to the current curve's last station.
                                            ' With a single station the tie grid point is the
                                            ' project origin and the offsets are 0, since first
                                            ' minus last is zero.
                                            If nIndexSurveyCurr = 1 Then
                                                curXProjections(index).FirstSurveyEasting = CurProject.OriginEasting
                                                curXProjections(index).FirstSurveyNorthing = CurProject.OriginNorthing
                                            Else
                                                curXProjections(index).FirstSurveyEasting = CurXSurveys(indexCurrentCurve).XSurvey(nIndexSurveyCurr - 1).Easting
                                                curXProjections(index).FirstSurveyNorthing = CurXSurveys(indexCurrentCurve).XSurvey(nIndexSurveyCurr - 1).Northing

                                            End If

                                            .TieEW = tempEW
                                            .TieNS = tempNS
                                            .TieTVD = CurXSurveys(indexCurrentCurve).XSurvey(nIndexSurveyCurr - 1).AbsoluteTVD

                                        End If
                                    End If
                                End If
                            Else
                                'MD<>-1000
                                'it s bhagen projection or polyline
                                If nIndexSurveyCurr > 0 Then
                                    ' An explicit start point is given as local EW and NS offsets.
                                    ' They are turned into grid coordinates using the grid
                                    ' convergence at the current curve's reference point and the
                                    ' project's north reference.
                                    Dim tempConv As Double
                                    ' Geo is shared: its grid inputs are overwritten here and
                                    ' DoGeodeticCalculations runs before Convergence is read, so
                                    ' these steps must stay in this order.
                                    With Geo
                                        .Grid_Easting_X = CurXSurveys(indexCurrentCurve).ReferenceEasting
                                        .Grid_Northing_Y = CurXSurveys(indexCurrentCurve).ReferenceNorthing
                                        .DoGeodeticCalculations(False)
                                        tempConv = .Convergence
                                    End With

                                    ' Inside the enclosing With, .ReferenceEasting and
                                    ' .ReferenceNorthing are the projection's own fields, copied
                                    ' from the current curve above, so they match the values given
                                    ' to Geo.
                                    InpNorthRefXY(CurProject.NorthRef, StartEW, StartNS, .ReferenceEasting, .ReferenceNorthing, tempEasting, tempConv, tempNorthing)

                                    With CurXSurveys(indexCurrentCurve).XSurvey
                                        tempEW = StartEW
                                        tempNS = StartNS
                                        curXProjections(index).FirstSurveyEasting = tempEasting
                                        curXProjections(index).FirstSurveyNorthing = tempNorthing
                                    End With

                                    ' Here the tie offsets are the start offsets as given, not
                                    ' differences between stations.
                                    .TieEW = tempEW
                                    .TieNS = tempNS
                                    ' TieTVD subtracts the difference between the curve's
                                    ' RefTVDtosubsea and the project's RefTVDToMSL from StartTVD.
                                    ' For example, StartTVD 2000 with a curve value of 30 and a
                                    ' project value of 25 gives 1995.
                                    .TieTVD = StartTVD - (CurXSurveys(indexCurrentCurve).RefTVDtosubsea - CurProject.RefTVDToMSL)

                                End If
                            End If

                        End With

                        ' A projection with no station list gets neither survey calculations nor
                        ' drawing. An empty list jumps to ByPassSurveyCalculations, which skips
                        ' the calculations but still runs the per-type routine and the drawing
                        ' when the projection is plotted.
                        If curXProjections(index).XSurvey Is Nothing Then

                        Else
                            If curXProjections(index).XSurvey.Count < 1 Then
                                GoTo ByPassSurveyCalculations
                            End If

                            'SURVEY CALCULATIONS
                            If intViewer = TypeUsage.NAV Then
                                ' In the NAV viewer, a single-index aligned or horizontal rebuild
                                ' adds a hold row at APHoldToMD with the start inclination and
                                ' azimuth. This happens only when APHoldToMD is greater than
                                ' StartMD; an equal or shallower hold depth adds nothing.
                                If indexProj = 6 AndAlso ClassProjection.AlignAutoFlag = 1 Then
                                    If APHoldToMD > StartMD Then
                                        curXProjections(6).AddRow(APHoldToMD, StartInc, StartAzm, Nothing, "", "", "")
                                    End If

                                End If


                                If indexProj = 8 AndAlso ClassProjection.HorzAutoFlag = 1 Then
                                    If APHoldToMD > StartMD Then
                                        curXProjections(8).AddRow(APHoldToMD, StartInc, StartAzm, Nothing, "", "", "")
                                    End If

                                End If

                            End If

                            ' Xsurveycalculation recomputes the projection's stations from 0 to
                            ' the last. It must run before the subsea shift and the total readouts
                            ' below, which read its results.
                            Xsurveycalculation(0, curXProjections(index), CLng(curXProjections(index).XSurvey.Count - 1), False, True)

                            ' The MD and TVD projections count as kept projections when plotted.
                            ' When the project uses a non-zero RefTVDType, their SubSea values are
                            ' shifted by StructAndSlotToMSL after the calculation.
                            If index = 2 Or index = 3 Then
                                'need to flag the more the  booljupdateplanning 
                                If curXProjections(index).plotflag Then blnSkippedWarning = True
                                If CurProject.RefTVDType <> 0 Then
                                    For k = 0 To curXProjections(index).XSurvey.Count - 1
                                        curXProjections(index).XSurvey.Item(CInt(k)).SubSea = curXProjections(index).XSurvey.Item(CInt(k)).SubSea + StructAndSlotToMSL
                                    Next
                                End If
                            End If


                            ' Station 1 of the MD projection gives the total projected MD, shown
                            ' in tbtTotalMD2 with two decimals, so 2534.567 reads 2534.57. The TVD
                            ' projection does the same with station 1's TVD.
                            If index = 2 AndAlso curXProjections(index).XSurvey.Count >= 2 Then

                                ClassProjection.StraightTotalProj = curXProjections(index).XSurvey(1).MD
                                tbtTotalMD2.Text = Format(ClassProjection.StraightTotalProj, "0.00")
                            End If


                            If index = 3 AndAlso curXProjections(index).XSurvey.Count >= 2 Then

                                ClassProjection.TVDTotalProj = curXProjections(index).XSurvey(1).TVD
                                tbtTotalTVD2.Text = Format(ClassProjection.TVDTotalProj, "0.00")
                            End If


                        End If

' Both the normal path and the empty-station jump end here. From this point the projection's
' plotflag decides whether it runs through its specific routine and is drawn.
ByPassSurveyCalculations:
                        ' Each plotted index is handed to its own routine. Indices 1, 2, 3 and 9
                        ' have no routine here and keep only the stations computed above.
                        If curXProjections(index).plotflag Then
                            'need to flag the more the  booljupdateplanning
                            blnSkippedWarning = True


                            Select Case index
                                Case 4
                                    QuijaProjection()
                                Case 10
                                    MultiNudgeProjection()
                                Case 5

                                    ' FindKOP swaps the slant and aligned projections for their
                                    ' KOP search routines.
                                    If FindKOP Then
                                        ProcessSlantKOP()
                                    Else
                                        SlantProjection(blnNoWarning)
                                    End If

                                Case 6
                                    If FindKOP Then
                                        ProcessAlignedKOP()
                                    Else
                                        AlignedProjection(blnNoWarning)
                                    End If

                                Case 7
                                    ' The Boolean argument is True only when the current curve is
                                    ' also the working curve.
                                    BOTProjection(IIf(indexCurrentCurve = indexWorkCurve, True, False))
                                Case 11
                                    ' Indices 11, 12 and 13 use ID_SSES entries 0, 1 and 2. An
                                    ' array that is Nothing or too short for the entry skips the
                                    ' computation, leaving the projection with the stations from
                                    ' the survey calculation only. The text-box values are passed
                                    ' as strings.
                                    If ID_SSES IsNot Nothing Then
                                        If ID_SSES.GetUpperBound(0) < 0 Then
                                        Else
                                            '----------------------------------------------------
                                            'Inputs are the TOT Min Dist, DLS1, DLS2, Tangent
                                            'If everything fine so far Compute outputs Min Dist, DLS1, DLS2, TCl, TDl, TCD
                                            '-----------------------------------------------------

                                            BOTProjection_SSES(11, ID_SSES(0), IIf(indexCurrentCurve = indexWorkCurve, True, False), 0, 0.01, 0.01, TOTMinDist.Text, TOTDLS1.Text, TOTDLS2.Text, TOTTangent.Text)

                                        End If

                                    End If

                                Case 12
                                    If ID_SSES IsNot Nothing Then
                                        If ID_SSES.GetUpperBound(0) < 1 Then
                                        Else
                                            '----------------------------------------------------
                                            'Inputs are the TOT Min Dist, DLS1, DLS2, Tangent
                                            'If everything fine so far Compute outputs Min Dist, DLS1, DLS2, TCl, TDl, TCD
                                            '-----------------------------------------------------

                                            BOTProjection_SSES(12, ID_SSES(1), IIf(indexCurrentCurve = indexWorkCurve, True, False), 0, 0.01, 0.01, TCLMinDist.Text, TCLDLS1.Text, TCLDLS2.Text, TCLTangent.Text)

                                        End If

                                    End If

                                Case 13
                                    If ID_SSES IsNot Nothing Then
                                        If ID_SSES.GetUpperBound(0) < 2 Then
                                        Else
                                            '----------------------------------------------------
                                            'Inputs are the TOT Min Dist, DLS1, DLS2, Tangent
                                            'If everything fine so far Compute outputs Min Dist, DLS1, DLS2, TCl, TDl, TCD
                                            '-----------------------------------------------------

                                            BOTProjection_SSES(13, ID_SSES(2), IIf(indexCurrentCurve = indexWorkCurve, True, False), 0, 0.01, 0.01, BOTMinDist.Text, BOTDLS1.Text, BOTDLS2.Text, BOTTangent.Text)

                                        End If

                                    End If

                                Case 14

                                    'Call the function to compute this projection


                                    If DebugThisFunc Then GetInterval("Prepare XProjection", startTime, strStepProcess)

                                    Dim EndNow As Date = Now


                                    ' Empty DLS boxes are filled with 10 before the search, so the
                                    ' search always receives a value.
                                    If tbtTLDLS1.Text = "" Then
                                        tbtTLDLS1.Text = 10
                                    End If
                                    If tbtTLDLS2.Text = "" Then
                                        tbtTLDLS2.Text = 10
                                    End If


                                    ' TLParent picks the reference point for the target-line
                                    ' search: -1 the explicit start point, 0 the working curve's
                                    ' last station, 1 the end of projection 1, and 2 the end of
                                    ' projection 9, falling back to projection 1. When the chosen
                                    ' source is missing, the parent values keep their initial 0,
                                    ' since only this case assigns them and it runs at most once
                                    ' per call.
                                    Select Case TLParent
                                        Case -1 'Stat Point
                                            TLParentNS = StartNS
                                            TLParentEW = StartEW
                                            ' Use the same datum shift as the explicit tie-in
                                            ' above, but with the working curve's TVD reference,
                                            ' or the current curve's when no working curve is set.
                                            TLParentTVD = StartTVD - (CurXSurveys(If(indexWorkCurve = -1, indexCurrentCurve, indexWorkCurve)).RefTVDtosubsea - CurProject.RefTVDToMSL)

                                            Dim strToolFace As String
                                            strToolFace = ""
                                        Case 0 'Tie - In
                                            ' This branch needs indexWorkCurve above 0 and present
                                            ' in CurXSurveys; otherwise the parent point stays at
                                            ' 0.
                                            If indexWorkCurve > 0 AndAlso CurXSurveys.IsContain(indexWorkCurve) Then
                                                Dim countST As Integer
                                                countST = CurXSurveys(indexWorkCurve).XSurvey.Count - 1
                                                With CurXSurveys(indexWorkCurve).XSurvey(countST)
                                                    TLParentNS = .NS
                                                    TLParentEW = .EW
                                                    TLParentTVD = .AbsoluteTVD

                                                End With
                                            End If

                                        Case 1 'Bit
                                            ' The bit projection must have at least two stations
                                            ' for its end to serve as the parent point.
                                            If curXProjections(1) IsNot Nothing AndAlso curXProjections(1).XSurvey.Count > 1 Then
                                                Dim countST As Integer
                                                countST = curXProjections(1).XSurvey.Count - 1
                                                With curXProjections(1).XSurvey(countST)
                                                    TLParentNS = .NS
                                                    TLParentEW = .EW
                                                    TLParentTVD = .AbsoluteTVD

                                                End With
                                            End If
                                        Case 2 'BitProj
                                            If curXProjections(9) IsNot Nothing AndAlso curXProjections(9).XSurvey.Count > 1 Then
                                                Dim countST As Integer
                                                countST = curXProjections(9).XSurvey.Count - 1
                                                With curXProjections(9).XSurvey(countST)
                                                    TLParentNS = .NS
                                                    TLParentEW = .EW
                                                    TLParentTVD = .AbsoluteTVD

                                                End With
                                            ElseIf curXProjections(1) IsNot Nothing AndAlso curXProjections(1).XSurvey.Count > 1 Then
                                                Dim countST As Integer
                                                countST = curXProjections(1).XSurvey.Count - 1
                                                With curXProjections(1).XSurvey(countST)
                                                    TLParentNS = .NS
                                                    TLParentEW = .EW
                                                    TLParentTVD = .AbsoluteTVD

                                                End With
                                            End If
                                    End Select

                                    Dim foundTLSolution As Boolean
                                    ' BOTProjection_Searching fills projection 14 and returns
                                    ' whether it found a solution. Only then are the DLS, tangent
                                    ' and distance boxes refreshed from the ClassProjection
                                    ' results, the DLS values to three decimals and the others to
                                    ' two. For example, a DLS of 2.5 reads 2.500 and a distance of
                                    ' 85.456 reads 85.46.
                                    foundTLSolution = BOTProjection_Searching(curXProjections(14), tbtTLDLS1.Text, tbtTLDLS2.Text, StartMD, StartInc, StartAzm, TLParentNS, TLParentEW, TLParentTVD)

                                    If foundTLSolution Then
                                        tbtTLDLS1.Text = Format(ClassProjection.TLDLS1, "0.000")
                                        tbtTLDLS2.Text = Format(ClassProjection.TLDLS2, "0.000")
                                        txtTLTangent.Text = Format(ClassProjection.TLTangent, "0.00")
                                        tbtTLMinDist.Text = Format(ClassProjection.TLDist, "0.00")
                                    End If

                                    If DebugThisFunc Then GetInterval("Found Solution", startTime, strStepProcess)
                                Case 8
                                    HorizontalProjection()
                            End Select


                            ' Field mode draws the projection. Indices 11, 12 and 13 are recorded
                            ' as 7 in curTurnOnProjection, which the append check after the loop
                            ' reads.
                            If blnFieldMode Then
                                Select Case index
                                    Case 11
                                        curTurnOnProjection = 7

                                    Case 12
                                        curTurnOnProjection = 7
                                    Case 13
                                        curTurnOnProjection = 7
                                    Case Else
                                        curTurnOnProjection = index
                                End Select


                                ' Drawing needs at least two stations and Show3DMeshes set.
                                ' Otherwise the projection is computed but not drawn, merged into
                                ' CurCurveAndProj or annotated.
                                If curXProjections(index).XSurvey IsNot Nothing AndAlso curXProjections(index).XSurvey.Count > 1 AndAlso Show3DMeshes Then
                                    GetToolForProjections(index)

                                    If DebugThisFunc Then GetInterval("GetToolForProjections", startTime, strStepProcess)

                                    CreateProjectionPaths("waterfall_color.bmp", 0, 0, 0, True, index)

                                    If DebugThisFunc Then GetInterval("CreateProjectionPaths", startTime, strStepProcess)

                                    ' curVSPAngle is copied onto the projection before CalculateVS
                                    ' runs on it, and the side-view series for this index is
                                    ' refreshed after that.
                                    curXProjections(index).VSP = curVSPAngle
                                    'Rotation offset for Calculate VS
                                    CalculateVS(curXProjections(index))
                                    If DebugThisFunc Then GetInterval("CalculateVS", startTime, strStepProcess)


                                    TChartVSP.Series(TChartVSP.Series.IndexOf(ProjectionVSP(index))).CheckDataSource()

                                    ' The multi-nudge projection colours each side-view point from
                                    ' column 0 of arrMultiNudgeColor, one row per station, so that
                                    ' array needs a row for every station.
                                    If index = 10 Then
                                        For zC1 = 0 To curXProjections(index).XSurvey.Count - 1
                                            ProjectionVSP(index)(zC1).Color = Color.FromArgb(arrMultiNudgeColor(zC1, 0))
                                        Next
                                    End If


                                    ' Plotted stations are appended to CurCurveAndProj under the
                                    ' same rule used before the loop: only MDs past the merged
                                    ' curve's end are taken. In a full rebuild the indices run in
                                    ' order, so a later projection adds only the part deeper than
                                    ' everything merged so far. For example, if projection 1 ends
                                    ' at MD 1600, a later projection with stations at 1580 and
                                    ' 1620 adds only 1620.
                                    If curXProjections(index).plotflag = True Then


                                        Dim temp_stations As Integer
                                        Dim tempstation As Object()
                                        Dim nBitProjLength As Integer
                                        nBitProjLength = curXProjections(index).XSurvey.Count - 1
                                        For temp_stations = 1 To nBitProjLength

                                            tempstation = curXProjections(index).XSurvey(temp_stations).ToArray
                                            If CurCurveAndProj.XSurvey(CurCurveAndProj.XSurvey.Count - 1).MD < tempstation(0) Then
                                                CurCurveAndProj.XSurvey.Add(New Survey(tempstation))

                                            End If

                                        Next

                                        CurCurveAndProj.Ellipse_Flag = 0

                                        ' The error model runs on the merged curve except in the
                                        ' NAV viewer while WorkingOnDDProjection is set.
                                        If intViewer = TypeUsage.NAV AndAlso WorkingOnDDProjection Then
                                            'Not required to calculate Error Model
                                            'Need to calculate cd but not onto Error Model
                                        Else
                                            CalculateErrorModel(CurCurveAndProj)
                                        End If
                                        If DebugThisFunc Then GetInterval("CalculateErrorModel", startTime, strStepProcess)

                                    End If

                                    If curXProjections(index).plotflag = True Then

                                        ' Annotations are made only for the listed indices and
                                        ' only when blnShowProjComments is on. Every existing
                                        ' annotation is removed first, so after a full rebuild the
                                        ' two charts show only the comments of the last annotated
                                        ' projection.
                                        If blnShowProjComments Then
                                            Select Case index

                                                Case 4, 5, 6, 7, 8, 11, 12, 13, 14
                                                    'Annotations
                                                    With curXProjections(index)
                                                        AutoComment(.XSurvey, True, .Rkb, .RefTVDtosubsea, .IndexCurveType, False, 1)
                                                        If DebugThisFunc Then GetInterval("AutoComment", startTime, strStepProcess)

                                                        ' temp_Gap_Between counts the comments already
                                                        ' placed for this projection and is passed to
                                                        ' Create3DTextForProj with each new one.
                                                        Dim temp_Gap_Between As Integer
                                                        temp_Gap_Between = 0

                                                        If .XSurvey IsNot Nothing Then
                                                            For i = 0 To VSPProjAnno.GetUpperBound(0)
                                                                If VSPProjAnno(i) IsNot Nothing Then
                                                                    TChartVSP.Chart.Tools.Remove(VSPProjAnno(i))
                                                                    VSPProjAnno(i) = Nothing
                                                                    TChartTopView.Chart.Tools.Remove(TopViewProjAnno(i))
                                                                    TopViewProjAnno(i) = Nothing
                                                                End If
                                                            Next
                                                        End If

                                                        ' Annotation slots are indexed by station number,
                                                        ' not by comment count. Stations without a comment
                                                        ' leave their slot empty, and the arrays need a slot
                                                        ' for every station.
                                                        For i = 0 To .XSurvey.Count - 1
                                                            Dim tempstr As String
                                                            tempstr = ""
                                                            ' DBNull and Nothing comments both count as empty,
                                                            ' and the rest are trimmed. Only non-empty text
                                                            ' produces a 3D label and the two chart annotations.
                                                            If IsDBNull(.XSurvey.Item(CInt(i)).Comment) OrElse .XSurvey.Item(CInt(i)).Comment Is Nothing Then
                                                                tempstr = ""

                                                            Else
                                                                tempstr = .XSurvey.Item(CInt(i)).Comment.Trim

                                                            End If


                                                            If tempstr <> "" Then
                                                                With .XSurvey.Item(CInt(i))
                                                                    Dim tempProj As XSurv = curXProjections(index)
                                                                    Dim tempMD As Double = .MD
                                                                    Dim tempStationIndex As Integer = 0
                                                                    Dim tempInfo As InfoStation = Nothing
                                                                    ' CalculateCurrentNED finds the position at the
                                                                    ' station's MD along this projection. The 3D label
                                                                    ' is placed there, with its depth taken as that TVD
                                                                    ' less the projection's RefTVDtosubsea.
                                                                    CalculateCurrentNED(True, tempMD, tempStationIndex, tempInfo, tempProj.XSurvey, tempProj, True)
                                                                    Create3DTextForProj(temp_Gap_Between, indexCurrentCurve, tempMD, tempstr, tempInfo.NS, tempInfo.TVD - tempProj.RefTVDtosubsea, tempInfo.EW, True)

                                                                    VSPProjAnno(i) = New Steema.TeeChart.Tools.Annotation(TChartVSP.Chart)
                                                                    With VSPProjAnno(i)
                                                                        AddHandler VSPProjAnno(i).Click, AddressOf Anno_Click
                                                                        ' Both chart annotations share the Anno_Click
                                                                        ' handler and are active only while the current
                                                                        ' curve is plotted. SetAnnoProperties receives the
                                                                        ' station index and the negated line colour of the
                                                                        ' current curve.
                                                                        DirectCast(VSPProjAnno(i), Steema.TeeChart.Tools.Tool).Active = CurXSurveys(indexCurrentCurve).plotflag
                                                                        VSPProjAnno(i).Text = tempstr
                                                                        DirectCast(VSPProjAnno(i).Shape, Steema.TeeChart.Drawing.Shape).Color = Color.FromArgb(intBackColorMarks)
                                                                        DirectCast(VSPProjAnno(i).Shape, Steema.TeeChart.Drawing.Shape).Shadow.Visible = False

                                                                        SetAnnoProperties(VSPProjAnno(i), 0, i, -CurXSurveys(indexCurrentCurve).LineColor, Steema.TeeChart.Styles.PointerStyles.Sphere)
                                                                    End With

                                                                    TopViewProjAnno(i) = New Steema.TeeChart.Tools.Annotation(TChartTopView.Chart)
                                                                    With TopViewProjAnno(i)
                                                                        AddHandler TopViewProjAnno(i).Click, AddressOf Anno_Click
                                                                        DirectCast(TopViewProjAnno(i), Steema.TeeChart.Tools.Tool).Active = CurXSurveys(indexCurrentCurve).plotflag
                                                                        TopViewProjAnno(i).Text = tempstr
                                                                        DirectCast(TopViewProjAnno(i).Shape, Steema.TeeChart.Drawing.Shape).Color = Color.FromArgb(intBackColorMarks)
                                                                        DirectCast(TopViewProjAnno(i).Shape, Steema.TeeChart.Drawing.Shape).Shadow.Visible = False

                                                                        SetAnnoProperties(TopViewProjAnno(i), 0, i, -CurXSurveys(indexCurrentCurve).LineColor, Steema.TeeChart.Styles.PointerStyles.Sphere)
                                                                    End With

                                                                End With
                                                                temp_Gap_Between += 1
                                                            End If

                                                        Next

                                                    End With

                                            End Select
                                        End If

                                    End If
                                End If
                            Else
                                ' Outside field mode the projection is only drawn, and only for an
                                ' unselected planning row, while no plan build runs and with at
                                ' least two stations. There is no merge, error model or annotation
                                ' on this path.
                                If IndRowInGridPlanning = -1 AndAlso curXProjections(index).XSurvey IsNot Nothing AndAlso curXProjections(index).XSurvey.Count > 1 AndAlso Not blnBeingBuildXPlans Then
                                    '3D projection must appear before when user types the NS/EW
                                    '2D projection must appear slower only in 3D view

                                    CreateProjectionPaths("waterfall_color.bmp", 0, 0, 0, True, index)
                                    ' Same order as in field mode: the section angle is copied
                                    ' before CalculateVS, and the side-view series is refreshed
                                    ' afterwards.
                                    curXProjections(index).VSP = curVSPAngle
                                    'Rotation offset for Calculate VS
                                    CalculateVS(curXProjections(index))

                                    TChartVSP.Series(TChartVSP.Series.IndexOf(ProjectionVSP(index))).CheckDataSource()
                                    '------------------------------------
                                    ' Fill VSP of Projection
                                    '------------------------------------

                                End If

                            End If

                        End If


                        ' The data grid is refilled only when it shows projections (curve type 3),
                        ' its Tag names this index and the projection is plotted.
                        If indexCurveTypeInDataGrid = 3 Then
                            If GridWellData.Tag = index Then
                                '----------------------------------
                                ' This block fill the data grid with actual info
                                ' i = index of selected ROW
                                ' ColTimeIndex value
                                '----------------------------------
                                If curXProjections(index).plotflag = True Then
                                    FillGridForProjection(index)
                                End If
                            End If
                        End If

                    Next

                    ' The append option follows the projection state. With the auto bit projection
                    ' present, it is off when BOTAutoFlag is on and on otherwise. Without it, a
                    ' BOT result recorded as 7 turns it off, and in every other case it is on only
                    ' when some projection was kept. Quick-plot control 13 mirrors it while that
                    ' form is visible.
                    If curXProjections.IsContain(1) AndAlso ClassProjection.BitProjAutoFlag = 1 Then
                        If ClassProjection.BOTAutoFlag = 1 Then
                            rbAppend.Enabled = False
                            If My.Forms.QP_frmPlot.Visible Then My.Forms.QP_frmPlot.PControls(13).Enabled = False
                        Else
                            rbAppend.Enabled = True
                            If My.Forms.QP_frmPlot.Visible Then My.Forms.QP_frmPlot.PControls(13).Enabled = True
                        End If
                    ElseIf curTurnOnProjection = 7 Then
                        rbAppend.Enabled = False
                        If My.Forms.QP_frmPlot.Visible Then My.Forms.QP_frmPlot.PControls(13).Enabled = False
                    Else
                        rbAppend.Enabled = blnSkippedWarning
                        If My.Forms.QP_frmPlot.Visible Then My.Forms.QP_frmPlot.PControls(13).Enabled = blnSkippedWarning
                    End If

                    ' When any projection was kept or the bit projection is on auto, ellipses are
                    ' refreshed over the merged curve, and collision detection runs if ProcessCD
                    ' is set. Otherwise the cylinders cover only the current curve. The count
                    ' passed is two less than the station count of the curve used, so 40 merged
                    ' stations pass 38.
                    Dim tempIndexCurve As Integer = CurXSurveys(indexCurrentCurve).IndexCurve
                    If blnSkippedWarning OrElse ClassProjection.BitProjAutoFlag = 1 Then
                        ShouldRefreshEllipses(tempIndexCurve)
                        ToggleISCWSACylinders(blnShowEllipses, intEllipseMode, tempIndexCurve, CurCurveAndProj.XSurvey.Count - 2)


                        If ProcessCD Then
                            CheckErrorsForCurveAndProj()
                            CollisionDetection.CalculateCD()
                        End If
                    Else
                        ToggleISCWSACylinders(blnShowEllipses, intEllipseMode, tempIndexCurve, CurXSurveys(indexCurrentCurve).XSurvey.Count - 2)
                    End If
                End If

                ' BHA data is created for the working curve only on a full rebuild with
                ' blnCreateBHA set.
                If blnCreateBHA Then
                    If indexProj = 1 Then
                        CreateBHAData(indexWorkCurve, "Example 1", 3)
                    End If
                End If

                'This subroutine is now moved to the CalculateProjection Function.
                If RightTab.SelectedIndex = 1 Then
                    If indexWorkCurve <> -1 Then
                    End If
                End If

                ' A visible quick-plot form is refreshed: normally its vertical and XY plots. When
                ' the traveling-cylinder display is active, its calculations run instead, the 3D
                ' cylinders of frm3D are switched off, and the elliptical cylinders are redrawn
                ' only if their checkbox is ticked.
                If QP_frmPlot.Visible = True Then

                    If QP_QuickPlotComponents.MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder Then
                        QP_frmPlot.UpdateVertPlot()
                        QP_frmPlot.UpdateXYPlot()
                    Else
                        QP_frmPlot.DO_TCCALCULATIONS()
                        LT_Viewer.frm3D.ToggleISCWSACylinders(False, 8, -1, 50000)

                        If QP_frmPlot.chShowEllipCylinders.Checked Then QP_TC.ShowTC_EllipticalCylinders()
                    End If
                End If

                Cursor = Cursors.Default


            Catch ex As Exception
                ' Errors during the build are logged with the projection index that was in
                ' progress. A failure stops the remaining indices, and the steps after the loop do
                ' not run.
                LogException(ex)

                If DebugMode Then
                    MessageBox.Show("IndexCurve = " + index.ToString + vbNewLine + ex.Message + vbNewLine + ex.StackTrace, "Error in CreateXProjections()")
                End If
            Finally
                ' The Finally runs after normal completion, after an exception and after the Exit
                ' Sub calls inside the build, so the cursor is restored on each of those paths
                ' once the build has started.
                If DebugThisFunc Then GetInterval("Before ActivateRenderTV", startTime, strStepProcess)

                If blnShowTime Then
                    GetTimeSpan(EndTime, "Total Time")
                End If
                If DebugThisFunc Then MessageBox.Show(strStepProcess)
                Cursor = Cursors.Default
            End Try

        Catch ex As Exception
            ' Errors from the annotation removal, the side-track copy and the planning-grid read
            ' arrive here, since those steps sit outside the inner Try.
            LogException(ex)

            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CreateXProjections")
            End If
        End Try
    End Sub

End Class
