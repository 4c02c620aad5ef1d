' Builds a projection curve offset from the active proposal well plan by up/down and left/right
' distances, and draws well paths as chains of 3D segment meshes. BuildOffsetCurve offsets the
' proposal stations with GetOffsetCoordinates, rebuilds their measured depths into
' CustomProjCurve, recalculates it, and passes it to CreateTestPaths as curve index 4.
' CreateTestPaths places, scales, rotates and tags one mesh per pair of stations in the shared
' TestMesh grid. For curve index 0 it also moves the target window meshes to the proposal point
' nearest the end of TargetCurve, then shifts them with GetOffsetPosition. GetDMD, which stands
' apart from these, estimates the measured depth of an arc between two directions that gives a
' required TVD change.
Imports System.Drawing
Imports Newtonsoft.Json
Imports System.Timers
Imports DxVBLibA
Imports Microsoft.Office.Interop
Imports Xceed.Grid
Imports Xceed.Grid.Viewers
Imports Microsoft.Office.Interop.Excel
Imports Geo_Hawk
Imports CoolSoft.NumericUpDownEx
Imports Surveys

Partial Module NAV_Module
    ''' <summary>
    ''' Set by CreateTestPaths for curve index 0, from the proposal point nearest the end of
    ''' TargetCurve.
    ''' </summary>
    Public IncAtLastPointOnActivePlan As Double
    Public AzmAtLastPointOnActivePlan As Double


    ''' <summary>
    ''' Shows or hides the outer and inner target window meshes when CreateTestPaths positions them.
    ''' </summary>
    Public blnStaticFrame As Boolean
    ''' <summary>
    ''' Rebuilds CustomProjCurve as the proposal curve shifted by UD and LR, then draws it as curve
    ''' 4. Straight proposal legs keep the offset point-to-point length as their measured depth.
    ''' Curved legs get a measured depth recomputed from a radius fitted to the offset points.
    ''' </summary>
    Public Sub BuildOffsetCurve(ByVal UD As Double, ByVal LR As Double)
        Dim globX, gloY, depth, MD, Inc, Azm, tempdepth, tempVS, templateralMD, incTemp As Double
        Dim azmTemp, LocalX, LocalY, startTVD As Double
        Dim countminus As Integer = 0
        ' Without a valid proposal curve, CustomProjCurve is left as it was.
        If indexProposalCurve = -1 OrElse CurXSurveys.IsContain(indexProposalCurve) = False Then
            Exit Sub
        End If

        ' The projection starts at the first station steeper than 15 degrees. If no station
        ' qualifies, countminus stays 0 and the projection starts at the first station.
        For i = 0 To CurXSurveys(indexProposalCurve).XSurvey.Count - 1
            If CurXSurveys(indexProposalCurve).XSurvey(i).Inc > 15 Then
                countminus = i
                Exit For
            End If
        Next
        With CurXSurveys(indexProposalCurve).XSurvey(countminus)
            tempdepth = .TVD
            tempVS = .NS
            templateralMD = .EW
            incTemp = .Inc
            azmTemp = .Azm

            ' The offset position of the start station seeds both the grid coordinates and the
            ' start TVD of the new curve.
            GetOffsetCoordinates(tempdepth, tempVS, templateralMD, incTemp, azmTemp, UD, LR, depth, globX, gloY)
            startTVD = depth
            MD = .MD
            Inc = .Inc
            Azm = .Azm
        End With

        ' The geodetic calculator is reset to the project origin before the offset grid position
        ' is converted to local north/east by InpNorthRefXY.
        With Geo
            .Grid_Easting_X = CurProject.OriginEasting
            .Grid_Northing_Y = CurProject.OriginNorthing
            .DoGeodeticCalculations(False)
            InpNorthRefXY(CurProject.NorthRef, gloY, globX, CurProject.OriginEasting, CurProject.OriginNorthing, LocalY, CurProject.Convergence, LocalX)
        End With
        ' The line colour is stored negated, and CreateTestPaths negates it again to recover the
        ' ARGB value.
        InitiliazeXCurve(CustomProjCurve,
                                           LocalY, LocalX,
                                           CurProject.OriginEasting, CurProject.OriginNorthing, CurXSurveys(indexProposalCurve).NORTHREFERENCE,
                                           depth, -Color.Black.ToArgb, CurXSurveys(indexProposalCurve).Rkb,
                                           0, MD, Inc, Azm, globX, gloY, startTVD,
                                           CurXSurveys(indexProposalCurve).RefTVDtosubsea,
                                           "Custom Projection Curve",
                                           CurXSurveys(indexProposalCurve).Subsea)
        Dim count As Integer = CurXSurveys(indexProposalCurve).XSurvey.Count - 1
        If count >= 1 Then
            ' Each pass handles the leg from station i to i+1 and appends exactly one row, so the
            ' new curve has one row per proposal station from countminus on.
            For i = countminus To count - 1
                Dim available3d As Boolean = False
                Dim DeltaTVD, DeltaVS, DeltaTemplateral, deltaMDtemp, deltaInc, BuildDLS As Double
                Dim VSTemp, templateralMDTemp, tempdepthtemp As Double
                Dim globXTemp, gloYTemp, depthTemp As Double
                With CurXSurveys(indexProposalCurve).XSurvey(i)
                    MD = .MD
                    Inc = .Inc
                    Azm = .Azm

                    tempVS = .NS
                    templateralMD = .EW
                    tempdepth = .TVD

                    ' The offset point of each end of the leg lands in the same three output
                    ' slots, so the two points can be compared component by component.
                    GetOffsetCoordinates(.TVD, .NS, .EW, .Inc, .Azm, UD, LR, DeltaTemplateral, DeltaVS, DeltaTVD)
                End With
                Dim Mdnext As Double
                With CurXSurveys(indexProposalCurve).XSurvey(i + 1)
                    Mdnext = .MD
                    incTemp = .Inc
                    azmTemp = .Azm

                    VSTemp = .NS
                    templateralMDTemp = .EW
                    tempdepthtemp = .TVD
                    GetOffsetCoordinates(.TVD, .NS, .EW, .Inc, .Azm, UD, LR, globXTemp, gloYTemp, depthTemp)
                End With
                ' A leg counts as straight only when both inclination and azimuth change by less
                ' than 0.01 degrees between its ends.
                If Math.Abs(azmTemp - Azm) < 0.01 AndAlso Math.Abs(incTemp - Inc) < 0.01 Then
                    available3d = True
                End If

                Dim SingleDistance3D As Double = (Math.Sqrt((Math.Abs(tempdepthtemp - tempdepth) ^ 2) + (Math.Abs(VSTemp - tempVS) ^ 2) + (Math.Abs(templateralMDTemp - templateralMD) ^ 2)))
                If available3d Then
                    ' Straight leg: the measured-depth step is the Euclidean distance between the
                    ' offset end points. For example, offset points (0,0,0) and (30,40,0) give a
                    ' step of 50.
                    BuildDLS = Math.Sqrt((Math.Abs(globXTemp - DeltaTemplateral) ^ 2) + (Math.Abs(gloYTemp - DeltaVS) ^ 2) + (Math.Abs(depthTemp - DeltaTVD) ^ 2))
                    ' The tangent row, like the curved branch, adds to the MD of the last row
                    ' already in CustomProjCurve.
                    CustomProjCurve.AddRow(CustomProjCurve.XSurvey(CustomProjCurve.XSurvey.Count - 1).MD + BuildDLS, Inc, Azm, 0, "", "", "")
                Else

                    ' Curved leg: a radius fitted to the two offset points and the start direction
                    ' is turned back into an arc length between the start and end directions. The
                    ' row takes the end station's inclination and azimuth.
                    Dim RMin As Double = GetRMinFromCoordinates(DeltaTemplateral, DeltaVS, DeltaTVD, Inc, Azm, globXTemp, gloYTemp, depthTemp)
                    deltaMDtemp = MDFromDLSSev(Inc, Azm, incTemp, azmTemp, RMin)
                    CustomProjCurve.AddRow(CustomProjCurve.XSurvey(CustomProjCurve.XSurvey.Count - 1).MD + deltaMDtemp, incTemp, azmTemp, 0, "", "", "")

                End If
            Next
            ' Counts the rows before the extension row is added, so count - 1 is the index of the
            ' last real station.
            count = CustomProjCurve.XSurvey.Count

            If count >= 2 Then


                ' Adds a row 10000 further along in the last direction, giving the drawn curve a
                ' long straight extension. CreateTestPaths hides that final segment for curve 4.
                With CustomProjCurve.XSurvey(CustomProjCurve.XSurvey.Count - 1)
                    CustomProjCurve.AddRow(.MD + 10000, .Inc, .Azm, 0, "", "", "")
                End With
                ' Positions must be recalculated from the new measured depths, inclinations and
                ' azimuths before the meshes are placed.
                Xsurveycalculation(0, CustomProjCurve, count - 1, False, True)

                CustomProjCurve.plotflag = True
                CustomProjCurve.LineColor = -Color.Magenta.ToArgb

                ' An offset of exactly 0.01 up with no lateral shift keeps the curve built but not
                ' plotted.
                If UD = 0.01 AndAlso LR = 0 Then CustomProjCurve.plotflag = False

                CreateTestPaths("waterfall_color.bmp", 0, 0, 0, True, 4, CustomProjCurve)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Finds a measured depth for turning from (I1, A1) to (I2, A2) that changes TVD by TVD2 -
    ''' TVD1. It first measures the TVD change of a trial arc with value 1, then scales that value
    ''' by the measured-to-target TVD ratio.
    ''' </summary>
    Public Function GetDMD(ByVal TVD1 As Double, ByVal I1 As Double, ByVal A1 As Double, ByVal TVD2 As Double, ByVal I2 As Double, ByVal A2 As Double) As Double
        Try
            Dim tempxsurvey = New XSurv


            ' A scratch survey starting at MD 0 holds only the trial arc, so its second row's TVD
            ' is the arc's TVD change.
            tempxsurvey.AddRow(0, I1, A1, 0, "", "", "")
            Dim TargetTVD As Double = TVD2 - TVD1
            Dim DLS As Double = 1

            Dim tempMD = MDFromDLSSev(I1, A1, I2, A2, DLS)
            tempxsurvey.AddRow(tempMD, I2, A2, 0, "", "", "")
            Xsurveycalculation(0, tempxsurvey, 1, False, True)

            ' The new value is the trial TVD change divided by the target change. For example, a
            ' trial drop of 200 against a target of 100 gives 2, which is passed back to
            ' MDFromDLSSev.
            DLS = 1 / ((TargetTVD) / (tempxsurvey.XSurvey(1).TVD - tempxsurvey.XSurvey(0).TVD)) / DLS
            tempMD = MDFromDLSSev(I1, A1, I2, A2, DLS)
            GetDMD = tempMD
        Catch ex As Exception
            LogException(ex, "", "")
            ' Any exception is logged and reported as -9999.95 rather than thrown.
            GetDMD = -9999.95

        End Try
    End Function

    ''' <summary>
    ''' Draws InputXSurv as one mesh per segment in column indexCurve of TestMesh, starting from
    ''' segment StartStation. Each mesh is centred on its segment, stretched to the segment length
    ''' and turned along it. All positions are scaled by 0.05 into scene units, with north on X,
    ''' depth down as negative Y and east as negative Z.
    ''' </summary>
    Public Sub CreateTestPaths(ByVal TextureFile As String, _
       ByVal OffsetNorth As Double, ByVal OffsetWest As Double, ByVal OffsetDepth As Double, ByVal UsingXSurvs As Boolean, ByVal indexCurve As Integer, ByVal InputXSurv As XSurv, Optional ByVal StartStation As Integer = 0)

        ' The curve's existing meshes are switched off before redrawing, so segments skipped below
        ' are not left visible.
        OnOffTestMeshes(indexCurve, False, StartStation)

        Dim countcurve As Integer = indexCurve
        Dim j, i, MaxStationindex As Integer
        MaxStationindex = 0
        Try
            If InputXSurv Is Nothing Then Exit Sub
            i = InputXSurv.XSurvey.Count
            Dim TempXSurv As SurveyCollection = InputXSurv.XSurvey
            If i >= 2 Then
                Dim matname As String = "TestCurve" & countcurve
                ' LineColor is held negated, so negating it recovers the ARGB value that is split
                ' into channels.
                Dim Color As Double = -InputXSurv.LineColor
                Dim plotable As Boolean = InputXSurv.plotflag

                Dim Cr As Double = System.Drawing.Color.FromArgb(CInt(Color)).R
                Dim Cg As Double = System.Drawing.Color.FromArgb(CInt(Color)).G
                Dim Cb As Double = System.Drawing.Color.FromArgb(CInt(Color)).B
                Dim ca As Double = System.Drawing.Color.FromArgb(CInt(Color)).A

                InputXSurv.SurveyID = countcurve

                Dim ScaleMesh As D3DVECTOR

                ' Mesh thickness follows the station meshes of the work curve for curve 7,
                ' otherwise those of the current curve. It falls back to the work curve, then to
                ' fixed defaults.
                If countcurve = 7 Then
                    ScaleMesh = StationMesh(0, CurXSurveys(indexWorkCurve).IndexCurve).GetMeshScale
                Else
                    If StationMesh(0, CurXSurveys(indexCurrentCurve).IndexCurve) Is Nothing Then
                        If indexWorkCurve <> -1 AndAlso Not StationMesh(0, CurXSurveys(indexWorkCurve).IndexCurve) Is Nothing Then
                            ScaleMesh = StationMesh(0, CurXSurveys(indexWorkCurve).IndexCurve).GetMeshScale
                        Else
                            ScaleMesh.x = 0.47
                            ScaleMesh.y = 43
                            ScaleMesh.z = 0.47
                        End If
                    Else
                        ScaleMesh = StationMesh(0, CurXSurveys(indexCurrentCurve).IndexCurve).GetMeshScale
                    End If
                End If
                ' When the material lookup returns a non-negative value, the material is deleted
                ' and recreated, so its emissive colour follows the curve's current line colour.
                If Not MatFactory(matname) < 0 Then
                    MatFactory.DeleteMaterial(TVGlobalsForForm3D.GetMat(matname))
                    MatFactory.CreateMaterial(matname)
                    MatFactory.SetAmbient(TVGlobalsForForm3D.GetMat(matname), 0, 0, 0, WellTranslucency)
                    MatFactory.SetDiffuse(TVGlobalsForForm3D.GetMat(matname), 1, 1, 1, WellTranslucency)
                    MatFactory.SetEmissive(TVGlobalsForForm3D.GetMat(matname), Cr / 255, Cg / 255, Cb / 255, WellTranslucency)
                    MatFactory.SetSpecular(TVGlobalsForForm3D.GetMat(matname), 1, 1, 1, WellTranslucency)
                    MatFactory.SetPower(TVGlobalsForForm3D.GetMat(matname), 255)
                End If


                ' The OffsetDepth argument is replaced by the project's reference TVD to MSL, so
                ' the value passed in has no effect here.
                OffsetDepth = CurProject.RefTVDToMSL
                Dim controlIndex As Integer = 1
                If indexCurve = 3 Then
                    controlIndex = 1
                End If

                For j = StartStation To i - 2 Step controlIndex
                    MaxStationindex = TestMesh.GetUpperBound(0) - 1
                    ' Segments outside the TestMesh grid or past the survey's last pair are
                    ' skipped rather than raising an error.
                    If countcurve > TestMesh.GetUpperBound(1) OrElse j > MaxStationindex OrElse j > TempXSurv.Count - 2 OrElse j + controlIndex > TempXSurv.Count - 1 Then Continue For
                    ' A segment whose far station has NS, TVD and EW all zero is not drawn.
                    If TempXSurv(j + controlIndex).NS = 0 AndAlso TempXSurv(j + controlIndex).TVD = 0 AndAlso TempXSurv(j + controlIndex).EW = 0 Then Continue For
                    ' Meshes are created once per grid cell from the template and reused on later
                    ' redraws.
                    If TestMesh(j, countcurve) Is Nothing Then TestMesh(j, countcurve) = TemplateStation.DuplicateMesh("TestCurve," & j & "," & countcurve)

                    If blnUseTexture Then

                    End If
                    Dim deltaposX, deltaposy, deltaposZ As Double
                    If j <= TempXSurv.Count - 2 Then

                        ' The mesh is centred on the segment midpoint, with TVD and EW negated to
                        ' match the scene axes.
                        deltaposX = (TempXSurv(j).NS + TempXSurv(j + controlIndex).NS) / 2
                        deltaposy = -(TempXSurv(j).TVD + TempXSurv(j + controlIndex).TVD) / 2
                        deltaposZ = -(TempXSurv(j).EW + TempXSurv(j + controlIndex).EW) / 2
                    End If

                    Dim DeltaVerticalDistance, DeltaVerticalTVD, Distance3D As Double
                    Dim deltaCordnorht, deltaCordeast, deltaCordeast2 As Double
                    ' Vertical extent and depth are stored in the tag already scaled to scene
                    ' units.
                    DeltaVerticalDistance = Math.Abs(TempXSurv(j + controlIndex).TVD - TempXSurv(j).TVD) * 0.05
                    DeltaVerticalTVD = -TempXSurv(j).TVD * 0.05
                    Distance3D = Math.Sqrt(((TempXSurv(j + controlIndex).NS - TempXSurv(j).NS) ^ 2) + ((TempXSurv(j + controlIndex).TVD - TempXSurv(j).TVD) ^ 2) + ((TempXSurv(j + controlIndex).EW - TempXSurv(j).EW) ^ 2))

                    ' Only the Y scale changes with the segment length. X and Z keep the thickness
                    ' chosen above.
                    TestMesh(j, countcurve).ScaleMesh(ScaleMesh.x, Distance3D * 0.05, ScaleMesh.z)
                    TestMesh(j, countcurve).SetPosition((deltaposX + OffsetNorth) * 0.05, (deltaposy + OffsetDepth) * 0.05, (deltaposZ + OffsetWest) * 0.05)

                    ' Curve 10 colours each segment from arrMultiNudgeColor by its far station,
                    ' instead of the single curve material.
                    If countcurve = 10 Then
                        TestMesh(j, countcurve).SetMaterial(arrMultiNudgeColor(j + controlIndex, 1), -1)
                    Else
                        TestMesh(j, countcurve).SetMaterial(TVGlobalsForForm3D.GetMat(matname), -1)
                    End If

                    TestMesh(j, countcurve).Enable(plotable)
                    ' For curve 4, the last segment is the 10000-long extension added by
                    ' BuildOffsetCurve, and it is kept hidden.
                    If countcurve = 4 Then
                        If j = i - 2 Then
                            TestMesh(j, countcurve).Enable(False)
                        End If
                    End If
                    If j <= TempXSurv.Count - 2 Then
                        deltaCordeast = -(TempXSurv(j).EW - TempXSurv(j + controlIndex).EW)
                        deltaCordnorht = -(TempXSurv(j).NS - TempXSurv(j + controlIndex).NS)
                        deltaCordeast2 = -(TempXSurv(j).TVD - TempXSurv(j + controlIndex).TVD)
                    End If


                    ' The tilt from vertical is the asin of horizontal length over 3D length,
                    ' signed positive when the segment goes deeper. For example, dNS 30, dEW 0 and
                    ' dTVD 40 give length 50 and alfa = asin(0.6) ≈ 36.87.
                    Dim aa As Double = Math.Sqrt((deltaCordeast * deltaCordeast) + (deltaCordnorht * deltaCordnorht))
                    Dim alfa As Double
                    If Distance3D <= 0.001 Then
                        alfa = 0
                    Else
                        alfa = Math.Asin(aa / Distance3D) / (Math.PI / 180)
                        alfa = IIf(deltaCordeast2 > 0, alfa, -alfa)
                    End If
                    ' The azimuth in degrees is atan2(east, north). The same example gives 0.
                    Dim Azimu As Double = Math.Atan2(deltaCordeast, deltaCordnorht) / (Math.PI / 180)

                    ' Rotation is reset first so repeated redraws do not add up. The template mesh
                    ' is then tilted about Z and turned about Y.
                    TestMesh(j, countcurve).SetRotation(0, 0, 0)
                    TestMesh(j, countcurve).RotateZ(180 + alfa, False)
                    TestMesh(j, countcurve).RotateY(Azimu, False)
                    ' Builds a pipe-separated tag for the segment: 3, curve index, segment index,
                    ' 3D length, MD and TVD of the start station, 0, scaled vertical extent,
                    ' scaled depth, curve index again, and the far station's raw data.
                    Dim TaggedX As String = ""
                    TaggedX = TaggedX & 3 & "|"
                    TaggedX = TaggedX & countcurve & "|"
                    TaggedX = TaggedX & j & "|"
                    TaggedX = TaggedX & Distance3D & "|"
                    TaggedX = TaggedX & TempXSurv(j).MD & "|" '4
                    TaggedX = TaggedX & TempXSurv(j).TVD & "|"  '5
                    TaggedX = TaggedX & 0 & "|"
                    TaggedX = TaggedX & DeltaVerticalDistance & "|"
                    TaggedX = TaggedX & DeltaVerticalTVD & "|"
                    TaggedX = TaggedX & countcurve & "|" 'SurvID
                    TaggedX = TaggedX & TempXSurv(j + controlIndex).RawData

                    TestMesh(j, countcurve).Tag = TaggedX
                Next


                ' For curve 0, the target window meshes are moved to where the end of TargetCurve
                ' is closest to the proposal.
                If indexCurve = 0 Then
                    If indexProposalCurve <> -1 Then
                        Dim DrillingStation, end3DTarBoundary As InfoStation
                        DrillingStation = Nothing
                        DrillingStation.Surv = TargetCurve

                        ' Gets the position at the last MD of TargetCurve.
                        CalculateCurrentNED(True, TargetCurve.XSurvey(TargetCurve.XSurvey.Count - 1).MD, TargetCurve.XSurvey.Count - 1, DrillingStation, TargetCurve.XSurvey, TargetCurve, False)

                        ' The position is packed with X as east, Y as TVD and Z as north before
                        ' finding the nearest proposal point.
                        Dim lightBugPos As D3DVECTOR
                        lightBugPos.z = DrillingStation.NS
                        lightBugPos.x = DrillingStation.EW
                        lightBugPos.y = DrillingStation.TVD
                        Dim mindisBugPosToActive As mindist = PointoCurve(indexProposalCurve, lightBugPos)

                        Dim neardist As Double = mindisBugPosToActive.MDTo

                        end3DTarBoundary = Nothing
                        ' The proposal is evaluated at the measured depth of that nearest point.
                        CalculateCurrentNED(True, neardist, 0, end3DTarBoundary, CurXSurveys(indexProposalCurve).XSurvey, CurXSurveys(indexProposalCurve), True)

                        Dim MonitornorthY As Double = end3DTarBoundary.NS * 0.05


                        Dim MonitorEastX As Double = -end3DTarBoundary.EW * 0.05
                        ' Depth is taken relative to the proposal's subsea reference before
                        ' scaling, unlike the segment meshes, which use the project reference.
                        Dim Monitor3DDepth As Double = -(end3DTarBoundary.TVD - CurXSurveys(indexProposalCurve).RefTVDtosubsea) * 0.05
                        Dim temAZM As Double = end3DTarBoundary.Azm

                        IncAtLastPointOnActivePlan = end3DTarBoundary.Inc
                        AzmAtLastPointOnActivePlan = end3DTarBoundary.Azm

                        If indexProposalCurve <> -1 AndAlso CurXSurveys(indexProposalCurve).XSurvey.Count > 2 Then

                            Dim IndexLastCorveValue As Integer = 0
                            ' Scans back from the second-to-last proposal station for the last
                            ' station with DLS above 3. The window is then turned to the azimuth
                            ' of the station after it. If none is found, the nearest point's
                            ' azimuth is kept.
                            For t As Integer = CurXSurveys(indexProposalCurve).XSurvey.Count - 2 To 0 Step -1
                                If CurXSurveys(indexProposalCurve).XSurvey(t).DLS > 3 Then
                                    IndexLastCorveValue = t + 1
                                    Exit For
                                End If
                            Next

                            If IndexLastCorveValue > 0 Then temAZM = CurXSurveys(indexProposalCurve).XSurvey(IndexLastCorveValue).Azm
                        End If

                        If Not OuterTarWindow_End Is Nothing Then
                            OuterTarWindow_End.SetPosition(MonitornorthY, Monitor3DDepth, MonitorEastX)
                            ' Both windows get the same pose: azimuth about Y and inclination
                            ' about Z.
                            OuterTarWindow_End.SetRotation(0, temAZM, end3DTarBoundary.Inc)

                            OuterTarWindow_End.Enable(blnStaticFrame)
                            With frmmodDD.DDEnvelope.DDBoundaryWindow
                                ' After positioning, each window is shifted within its own frame
                                ' by the boundary window's Above/Below and Left/Right sizes.
                                GetOffsetPosition(OuterTarWindow_End, .Above, .Below, .Left, .Right)
                            End With
                        End If

                        If Not InnerTarWindow_End Is Nothing Then
                            InnerTarWindow_End.SetPosition(MonitornorthY, Monitor3DDepth, MonitorEastX)
                            InnerTarWindow_End.SetRotation(0, temAZM, end3DTarBoundary.Inc)
                            InnerTarWindow_End.Enable(blnStaticFrame)
                            With frmmodDD.DDEnvelope.DDBoundaryWindow
                                GetOffsetPosition(InnerTarWindow_End, .Above, .Below, .Left, .Right)
                            End With
                        End If

                    End If
                End If

            Else
                ' With fewer than two stations for curve 0, both target windows are hidden.
                If indexCurve = 0 Then
                    If Not OuterTarWindow_End Is Nothing Then OuterTarWindow_End.Enable(False)
                    If Not InnerTarWindow_End Is Nothing Then InnerTarWindow_End.Enable(False)
                End If
            End If
            TempXSurv = Nothing
        Catch ex As Exception
            ' Errors are logged. In debug mode, the station index, the grid limit and the curve
            ' index are also shown.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show("countstation = " & j & " ; MAX Station Index = " & MaxStationindex & " ; countcurve = " & countcurve & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error in CreateTestPaths")
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Shifts a mesh so its centre sits midway inside an asymmetric boundary. For example, Above 20
    ''' and Below 10 give an X offset of -(10 - 15) × 0.01 = 0.05.
    ''' </summary>
    Public Sub GetOffsetPosition(ByRef inputMesh As TrueVision3D.TVMesh, Above As Double, Below As Double, Left As Double, Right As Double)

        Dim offset As D3DVECTOR
        ' Each offset is half the difference of the two opposite sizes, scaled by 0.05 × 0.2 =
        ' 0.01. Y is not shifted.
        offset.x = -(Below - (Above + Below) / 2) * 0.05 * 0.2
        offset.y = 0
        offset.z = -(Right - (Left + Right) / 2) * 0.05 * 0.2
        ' The offset is turned into a world position from the mesh's current placement, and the
        ' mesh is moved there. Calling this again would shift the mesh again.
        Dim pos As D3DVECTOR = inputMesh.GetWorldPosition(offset)
        inputMesh.SetPosition(pos.x, pos.y, pos.z)
    End Sub

End Module
