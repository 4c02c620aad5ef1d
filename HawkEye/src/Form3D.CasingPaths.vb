' Builds and maintains the casing display for the 3D well view and its vertical-section chart, and
' hosts the dialogs for casing, job number and lithology. CreateCasingPath walks curXCasings by
' index. For each casing it binds a FastLine in CasingLinesVSP to the casing table, then places a
' scaled, rotated mesh between each casing-bottom or casing-top station and the station after it.
' ToggleShowCasing later flips blnCasingOn and enables or disables those same CasingMesh and
' CasingText entries. ShowCasingForm reloads casings after the Casing dialog is accepted.
' ShowJobForm passes a changed job number to ChangeJobNo, which keeps the work and proposal curves
' in step and writes the number to SurvInfo.
Imports SVGMapLibNET
Imports Steema.TeeChart
Imports Surveys.Survey
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports Steema.TeeChart.Drawing
Imports Steema.TeeChart.Styles
Imports HawkEye.GeneralModule
Imports Surveys.Generic
Imports SVGMapLibNET.Shape
Imports HawkEye.MathSurveyCalc
Imports HawkEye.Lookup_Data
Imports System.Math
Imports System.Data.OleDb
Imports System.linq
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Runtime.Remoting.Contexts
Imports System.Runtime.Serialization
Imports Surveys
Imports GemBox.Spreadsheet
Imports System.Xml.Serialization
Imports Voyager.Charts
Imports Voyager.Shapes
Imports Voyager

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

#Region "Drilling log Casing - Well Head equipment Code"
    ''' <summary>
    ''' Set from maxWellWin3D only during a full rebuild, when NewWellID is -999.
    ''' </summary>
    Private maxIndexCurv As Integer

    ''' <summary>
    ''' Creates or refreshes the chart series and 3D casing meshes for one casing or for all of
    ''' them. NewWellID -999 rebuilds every casing from index 1. With blnNewWell set, only the last
    ''' casing index is built. Otherwise only the casing keyed by NewWellID is refreshed, at its
    ''' IndexCurve position. OffsetNorth and OffsetWest shift every mesh position. The OffsetDepth
    ''' argument is replaced per casing inside the loop.
    ''' </summary>
    Public Sub CreateCasingPath(ByVal TextureFile As String, ByVal OffsetNorth As Double, ByVal OffsetWest As Double, ByVal OffsetDepth As Double, ByVal UsingXSurvs As Boolean,
                                ByVal NewWellID As Integer, ByVal blnNewWell As Boolean)
        Dim indexWellWin3D As Integer = 1 'The first well in 3D Window Panel.  Change to other wells if you want to view their data.
        ' Progress step per curve. It stays 10 only when CurXSurveys is empty. Example: 4 surveys
        ' give 100 / 4 = 25, so progress reaches 100 on the fourth curve.
        Dim numSteps As Integer = 10

        Dim StartWellWin As Integer, TempWellWin3D As Integer, EndWellWin3D As Integer
        Try
            If NewWellID = -999 Then
                If CurXSurveys.Count > 0 Then
                    numSteps = CInt(100 / CurXSurveys.Count)
                End If
                maxIndexCurv = CInt(Me.maxWellWin3D)

                StartWellWin = 1
                EndWellWin3D = curXCasings.Count
            Else
                If blnNewWell Then
                    StartWellWin = curXCasings.Count
                    EndWellWin3D = curXCasings.Count
                Else
                    ' Keyed lookup by the well ID string, unlike the integer index used in the
                    ' loops below.
                    StartWellWin = curXCasings(CStr(NewWellID)).IndexCurve
                    EndWellWin3D = StartWellWin
                End If
            End If

            ' For each well, the CasingText slots are scanned in order. A True from
            ' CheckCasingTextMesh resets the run count, and the scan stops once more than three
            ' calls in a row return False. Example: results F,F,T,F,F,F,F stop the scan at the
            ' seventh slot.
            For indexWellWin3D = StartWellWin To EndWellWin3D
                Dim i As Integer = 0
                For j As Integer = 0 To CasingText.GetUpperBound(0)
                    If CheckCasingTextMesh(j, indexWellWin3D) = True Then
                        i = 0
                    Else
                        i += 1
                    End If
                    If i > 3 Then
                        Exit For
                    End If
                Next
            Next

            ' A full rebuild re-creates the series array without Preserve, sized so indices 1 to
            ' Count are valid. Slot 0 is never used by the loops.
            If NewWellID = -999 Then ReDim CasingLinesVSP(curXCasings.Count)

            If blnNewWell Then
                ' A new well grows the array by one slot while keeping the series already created.
                ReDim Preserve CasingLinesVSP(curXCasings.Count)
            End If
            For indexWellWin3D = StartWellWin To EndWellWin3D
                'Setup colors, width of casing traces
                If NewWellID = -999 Or blnNewWell Then
                    If NewWellID = -999 Then UpdateContentfrmProgress("Loading casing data for curve """ & CurXSurveys(indexWellWin3D).Curvename & """", CInt(indexWellWin3D * numSteps))

                    ' The series starts hidden. Its ZOrder follows the well index, so later wells
                    ' draw above earlier ones.
                    CasingLinesVSP(indexWellWin3D) = New FastLine(Me.TChartVSP.Chart)
                    CasingLinesVSP(indexWellWin3D).Title = CurXSurveys(indexWellWin3D).Curvename
                    CasingLinesVSP(indexWellWin3D).Color = System.Drawing.Color.Black
                    CasingLinesVSP(indexWellWin3D).LinePen.Width = 3

                    CasingLinesVSP(indexWellWin3D).Visible = False
                    CasingLinesVSP(indexWellWin3D).ZOrder = indexWellWin3D
                    CasingLinesVSP(indexWellWin3D).XValues.Order = ValueListOrder.None
                    CasingLinesVSP(indexWellWin3D).YValues.Order = ValueListOrder.None
                    CasingLinesVSP(indexWellWin3D).Marks.Arrow.Color = Color.Black 'This is for the label color
                    CType(CasingLinesVSP(indexWellWin3D).Marks, Marks).Font.Shadow.Visible = False
                    CasingLinesVSP(indexWellWin3D).Marks.Style = MarksStyles.Label
                    CasingLinesVSP(indexWellWin3D).Marks.MultiLine = True
                    CasingLinesVSP(indexWellWin3D).Marks.Clip = True
                    ' The casing table is bound before the data members are named below. The X and
                    ' Y columns are chosen by column name.
                    CasingLinesVSP(indexWellWin3D).DataSource = curXCasings(indexWellWin3D).tblData

                    'Create VSection for XCASING
                    If curXCasings(indexWellWin3D).XSurvey.Count > 0 Then
                        For i As Integer = 0 To curXCasings(indexWellWin3D).XSurvey.Count - 1
                            With curXCasings(indexWellWin3D).XSurvey(i)
                                ' Absolute TVD is measured from the casing's Subsea reference.
                                ' Example: TVD 1500 with Subsea 100 gives 1400.
                                .AbsoluteTVD = .TVD - curXCasings(indexWellWin3D).Subsea
                            End With
                        Next
                    End If

                    CasingLinesVSP(indexWellWin3D).XValues.DataMember = "VS"
                    CasingLinesVSP(indexWellWin3D).YValues.DataMember = "AbsoluteTVD"
                Else
                    If curXCasings(indexWellWin3D).XSurvey.Count > 0 Then
                        For i As Integer = 0 To curXCasings(indexWellWin3D).XSurvey.Count - 1
                            With curXCasings(indexWellWin3D).XSurvey(i)
                                .AbsoluteTVD = .TVD - curXCasings(indexWellWin3D).Subsea
                            End With
                        Next
                    End If
                    CasingLinesVSP(indexWellWin3D).XValues.DataMember = "VS"
                    CasingLinesVSP(indexWellWin3D).YValues.DataMember = "AbsoluteTVD"
                    ' The series already exists here, so it is bound to the casing's new table and
                    ' its points are reloaded rather than rebuilt.
                    CasingLinesVSP(indexWellWin3D).DataSource = curXCasings(indexWellWin3D).tblData
                    CasingLinesVSP(indexWellWin3D).CheckDataSource()
                End If

                ' Existing casing meshes for this well are cleared before the loop below reuses or
                ' creates them.
                CleanCasingMeshes(indexWellWin3D)
                If Not curXCasings(indexWellWin3D).XSurvey Is Nothing Then
                    Dim NumOfStation As Integer = curXCasings(indexWellWin3D).XSurvey.Count
                    Dim SurveyID As Long = curXCasings(indexWellWin3D).SurveyID
                    Dim typeWell As String = curXCasings(indexWellWin3D).IndexCurveType
                    Dim indexStation As Integer = 0
                    Dim indexCasingSize As Integer = 0
                    Dim tempcollections As SurveyCollection = curXCasings(indexWellWin3D).XSurvey
                    Dim blnPlottedWell As Boolean

                    blnPlottedWell = IIf(CurXSurveys(indexWellWin3D).STRUCTID = CurProject.LastStructure, True, False)

                    ' Each casing supplies its own depth offset from RefTVDtosubsea. This
                    ' overrides the argument for this well and for the wells after it.
                    OffsetDepth = curXCasings(indexWellWin3D).RefTVDtosubsea

                    ' Each mesh spans station i to station i + 1, so at least two stations are
                    ' needed.
                    If NumOfStation >= 2 Then
                        If curXCasings(indexWellWin3D).CasingSizes <> "" Then
                            ' Sizes are pipe-separated. indexCasingSize advances only after a
                            ' casing-top station. Example: for types 1,2,1,2 the stations take
                            ' sizes 0,0,1,1, so each bottom shares its size with the top that
                            ' follows it.
                            Dim CasingSizes() As String = curXCasings(indexWellWin3D).CasingSizes.Split("|")
                            For i As Integer = 0 To NumOfStation - 2
                                indexStation = tempcollections.Item(i).Type
                                If (indexStation = 1) Or (indexStation = 2) Then 'Casing bottom or Casing Top
                                    ' A missing mesh is duplicated from TemplateStation and loaded
                                    ' from casingtop.x. A reused mesh has its rotation zeroed, so
                                    ' the RotateZ and RotateY calls below start from a known
                                    ' orientation.
                                    If CasingMesh(i, indexWellWin3D) Is Nothing Then
                                        CasingMesh(i, indexWellWin3D) = TemplateStation.DuplicateMesh("Casing," & i & "," & indexWellWin3D)
                                        CasingMesh(i, indexWellWin3D).LoadXFile(ApplicationPath & "\XFiles\casingtop.x", True, True)
                                        CasingMesh(i, indexWellWin3D).SetBumpMapping(True, ProximityTexture, 3, -1, 5)
                                    Else
                                        CasingMesh(i, indexWellWin3D).SetRotation(0, 0, 0)
                                    End If
                                    ' Material names are keyed by the station's DLS value, so
                                    ' stations with equal DLS share one material. A zero lookup
                                    ' result leads to creating it, so each name is built only
                                    ' once.
                                    Dim TextureName As String = "Casing" & tempcollections.Item(i).DLS

                                    If MatFactory(TextureName) = 0 Then
                                        ' The negated DLS is read as a packed ARGB integer. Its
                                        ' red, green and blue channels, divided by 255, become the
                                        ' emissive color. The alpha value is read but not applied.
                                        Dim sngValue As Double = -tempcollections.Item(i).DLS
                                        Dim CasingRed As Double = System.Drawing.Color.FromArgb(CInt(sngValue)).R
                                        Dim CasingGreen As Double = System.Drawing.Color.FromArgb(CInt(sngValue)).G
                                        Dim CasingBlue As Double = System.Drawing.Color.FromArgb(CInt(sngValue)).B
                                        Dim Casingopacity As Double = System.Drawing.Color.FromArgb(CInt(sngValue)).A

                                        MatFactory.CreateMaterial(TextureName)
                                        MatFactory.SetAmbient(TVGlobalsForForm3D.GetMat(TextureName), 0, 0, 0, 1)
                                        MatFactory.SetDiffuse(TVGlobalsForForm3D.GetMat(TextureName), 1, 1, 1, 1)
                                        MatFactory.SetEmissive(TVGlobalsForForm3D.GetMat(TextureName), CasingRed / 255, CasingGreen / 255, CasingBlue / 255, 1)
                                        MatFactory.SetSpecular(TVGlobalsForForm3D.GetMat(TextureName), 1, 1, 1, 1)
                                        MatFactory.SetPower(TVGlobalsForForm3D.GetMat(TextureName), 10)

                                    End If

                                    CasingMesh(i, indexWellWin3D).ShowBoundingBox(False)
                                    ' The mesh sits at the midpoint of the two stations. TVD and
                                    ' EW are negated to match the 3D axes, and every coordinate is
                                    ' scaled by 0.05. Example: NS 100 and 120 place it at 110, or
                                    ' 5.5 world units plus the offset.
                                    Dim SurveyNS As Double = (tempcollections.Item(i).NS + tempcollections.Item(i + 1).NS) / 2
                                    Dim SurveyTVD As Double = -(tempcollections.Item(i).TVD + tempcollections.Item(i + 1).TVD) / 2
                                    Dim SurveyEW As Double = -(tempcollections.Item(i).EW + tempcollections.Item(i + 1).EW) / 2
                                    ' MeshScaleX and MeshScaleY are not applied to the mesh. They
                                    ' are only written into the tag string.
                                    Dim MeshScaleX As Double = Abs(tempcollections.Item(i + 1).TVD - tempcollections.Item(i).TVD) * 0.05
                                    Dim MeshScaleY As Double = -tempcollections.Item(i).TVD * 0.05
                                    ' MeshScaleZ is the straight-line distance between the two
                                    ' stations. Example: ΔNS 30, ΔTVD 40, ΔEW 0 gives 50, which
                                    ' becomes 2.5 on the mesh length axis.
                                    Dim MeshScaleZ As Double = Math.Sqrt((tempcollections.Item(i + 1).NS - tempcollections.Item(i).NS) ^ 2 +
                                        (tempcollections.Item(i + 1).TVD - tempcollections.Item(i).TVD) ^ 2 + (tempcollections.Item(i + 1).EW - tempcollections.Item(i).EW) ^ 2)
                                    Dim MeshScaleFactor As Single

                                    ' Radius grows with Phi: the factor is 1 + Phi / 90, times
                                    ' CasingMinRadius × 0.35. Example: Phi 9 gives 1.1 ×
                                    ' CasingMinRadius × 0.35.
                                    MeshScaleFactor = (1 + (tempcollections.Item(i).Phi / 4.5) / 20) * CasingMinRadius * 0.05 * 7
                                    CasingMesh(i, indexWellWin3D).ScaleMesh(MeshScaleFactor, CSng(MeshScaleZ * 0.05), MeshScaleFactor)
                                    CasingMesh(i, indexWellWin3D).SetPosition(CSng((SurveyNS + OffsetNorth) * 0.05), CSng((SurveyTVD + OffsetDepth) * 0.05), CSng((SurveyEW + OffsetWest) * 0.05))
                                    CasingMesh(i, indexWellWin3D).SetMaterial(TVGlobalsForForm3D.GetMat(TextureName), -1)
                                    CasingMesh(i, indexWellWin3D).SetTexture(PlanTexture, -1)

                                    ' Average inclination of the segment. A casing bottom gets an
                                    ' extra 180 so the mesh is flipped relative to a casing top.
                                    Dim AngleI As Double = (tempcollections.Item(i).Inc + tempcollections.Item(i + 1).Inc) / 2 ' Inclination, will be rotate about X-Axis so it affects the Z, Y position of casing
                                    Dim MeshMD As Double
                                    Dim MeshTVD As Double
                                    If indexStation = 1 Then 'Casing bottom
                                        CasingMesh(i, indexWellWin3D).RotateZ(CSng(180 + AngleI), False)
                                        ' A casing bottom reports the MD and TVD of the station
                                        ' three ahead, and a casing top those of the next station.
                                        ' These values are used only in the tag.
                                        MeshMD = tempcollections.Item(i + 3).MD
                                        MeshTVD = tempcollections.Item(i + 3).TVD
                                    ElseIf indexStation = 2 Then 'Casing top
                                        CasingMesh(i, indexWellWin3D).RotateZ(CSng(AngleI), False)
                                        MeshMD = tempcollections.Item(i + 1).MD
                                        MeshTVD = tempcollections.Item(i + 1).TVD
                                    End If

                                    Dim Delta_EW As Double = -(tempcollections.Item(i).EW - tempcollections.Item(i + 1).EW)
                                    Dim Delta_NS As Double = -(tempcollections.Item(i).NS - tempcollections.Item(i + 1).NS)
                                    ' Math.Atan2 returns radians, and the result is divided by DTR
                                    ' before RotateY. Example: ΔEW 10 and ΔNS 0 give π/2 before
                                    ' division.
                                    Dim Heading As Double = Math.Atan2(Delta_EW, Delta_NS) / DTR
                                    'Rotate about Y-axis
                                    CasingMesh(i, indexWellWin3D).RotateY(CSng(Heading), False)

                                    ' A mesh shows only when casing display is on and its curve's
                                    ' plotflag is set.
                                    If blnCasingOn Then
                                        CasingMesh(i, indexWellWin3D).Enable(CurXSurveys(indexWellWin3D).plotflag)
                                    Else
                                        CasingMesh(i, indexWellWin3D).Enable(False)
                                    End If


                                    ' Eleven pipe-separated fields in a fixed order: well type,
                                    ' well index, station index, length, MD, TVD, scaled mid TVD,
                                    ' X scale, Y scale, casing size, survey ID. Any reader that
                                    ' splits the tag depends on this order.
                                    Dim TagString As String = ""
                                    TagString &= typeWell & "|"
                                    TagString &= indexWellWin3D & "|"
                                    TagString &= i & "|"
                                    TagString &= MeshScaleZ.ToString & "|"
                                    TagString &= MeshMD & "|"
                                    TagString &= MeshTVD & "|"
                                    TagString &= (SurveyTVD * 0.05).ToString & "|"
                                    TagString &= MeshScaleX.ToString & "|"
                                    TagString &= MeshScaleY.ToString & "|"
                                    TagString &= CasingSizes(indexCasingSize) & "|"
                                    TagString &= SurveyID.ToString

                                    CasingMesh(i, indexWellWin3D).Tag = TagString

                                End If
                                ' Text labels are made only for casing-top stations on the slot
                                ' matching the project's current slot reference.
                                If indexStation = 2 AndAlso curXCasings(indexWellWin3D).SlotID = CurProject.CurSlotReference Then
                                    CasingText(i, indexWellWin3D) = CreateCasingTextMesh(i, indexWellWin3D)
                                End If
                                If indexStation = 2 Then indexCasingSize += 1
                            Next
                        End If
                    End If

                    tempcollections = Nothing

                    ' Chart annotation and VS calculation run after all meshes of this well exist.
                    CreateVSPCasingAnno(indexWellWin3D, 0)
                    CalculateVSForCasing(indexWellWin3D)
                End If
            Next
        Catch ex As Exception
            ' Any error is logged and ends processing of the remaining wells.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CreateCasingPath()")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the Casing dialog for the context curve. blnOK is set only after casings have been
    ''' reloaded for the well the dialog returned.
    ''' </summary>
    Public Sub ShowCasingForm(Optional ByRef blnOK As Boolean = False)
        Try
            ' The log viewer is taken off topmost so the dialog is not hidden. The Finally block
            ' restores it, also on the early Exit Sub.
            SetLogViewerTopMost(False)
            ' Falls back to the current curve. If there is still no positive index, nothing is
            ' shown.
            If CurContextCurve <= 0 Then CurContextCurve = GetCurrentCurve()
            If CurContextCurve <= 0 Then Exit Sub

            Using formcasing As New Casing
                If formcasing.ShowDialog() = DialogResult.OK Then
                    Dim _well_id As Integer = CInt(formcasing.WellID)
                    ' The deepest casing of the chosen well becomes the casing depth shown by RHD.
                    If RHD IsNot Nothing Then RHD.CasingDepth = CSng(LT_Viewer.GetDeepestCasing(_well_id))
                    blnCasingOn = True

                    ' Turns casing display on and reloads casings for the chosen well.
                    CreateXCasings(CurProject.Project_ID, _well_id, False)
                    blnOK = True
                    ' A failure while copying to the job casing table is logged separately, so
                    ' casings stay reloaded and blnOK stays True.
                    Try
                        ' The copy runs only when a work curve exists, it has a job number, and
                        ' the viewer is in Field usage.
                        If Not indexWorkCurve = -1 Then
                            If Not CurXSurveys(CStr(indexWorkCurve)).Jobno.Trim = "" Then
                                If intViewer = TypeUsage.Field Then
                                    Dim jobno As String = CurXSurveys(CStr(indexWorkCurve)).Jobno
                                    CopyDataFromTblWellpathCasingToTblJobcasing(CStr(indexWorkCurve), jobno)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        LogException(ex, "", "")
                        If DebugMode Then MessageBox.Show(ex.Message + vbCrLf & ex.StackTrace, "UpdateWS3")
                    End Try
                End If
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ShowCasingForm")
        Finally
            SetLogViewerTopMost(True)
        End Try
    End Sub

    ''' <summary>
    ''' Flips blnCasingOn and applies it to every casing-top and casing-bottom mesh, then
    ''' re-renders.
    ''' </summary>
    Private Sub ToggleShowCasing()
        Dim i As Integer, j As Integer
        Dim TotalSurveyCount As Integer
        Dim tempStationInfo As XSurv

        blnCasingOn = Not blnCasingOn

        For i = 1 To curXCasings.Count
            TotalSurveyCount = curXCasings(i).XSurvey.Count

            tempStationInfo = curXCasings(i)
            If TotalSurveyCount >= 2 Then
                For j = 0 To TotalSurveyCount - 2
                    If (tempStationInfo.XSurvey(j).Type = 1) Or (tempStationInfo.XSurvey(j).Type = 2) Then 'Studio 3D-1675
                        ' When turning on, each mesh copies the enabled state of the well's first
                        ' station mesh, so casings of hidden wells stay hidden.
                        If blnCasingOn Then
                            ' Casing follows the visibility of the well's first station mesh.
                            ' CasingMesh exists only where CreateCasingPath made it, so a
                            ' missing mesh is skipped.
                            If CasingMesh(j, i) IsNot Nothing Then CasingMesh(j, i).Enable(StationMesh(0, i).IsMeshEnabled)
                            ' Only casing-top stations carry text labels.
                            If tempStationInfo.XSurvey(j).Type = 2 AndAlso CasingText(j, i) IsNot Nothing Then
                                CasingText(j, i).Enable(StationMesh(0, i).IsMeshEnabled)
                            End If
                        Else
                            ' Turning off disables both mesh and text at every casing station that
                            ' has them.
                            If CasingMesh(j, i) IsNot Nothing Then CasingMesh(j, i).Enable(False)
                            If CasingText(j, i) IsNot Nothing Then CasingText(j, i).Enable(False)
                        End If
                    End If
                Next
            End If
            tempStationInfo = Nothing
        Next

        ' Re-renders so the changed visibility shows at once.
        ActivateRenderTV()
    End Sub

#End Region
#Region "Job number"
    ''' <summary>
    ''' Lets the user pick a job for the context curve. If the job changes, station BHA numbers are
    ''' capped at the largest BHA of the new job.
    ''' </summary>
    Public Sub ShowJobForm()
        Dim curveselect As Integer
        Try
            SetLogViewerTopMost(False)
            If CurContextCurve <= 0 Then CurContextCurve = GetCurrentCurve()
            curveselect = CurContextCurve
            If curveselect <= 0 Then Exit Sub

            Dim TheForm As New JobInformation
            TheForm.CurveName = CurXSurveys(CStr(curveselect)).Curvename
            TheForm.CurrentJobNo = CurXSurveys(CStr(curveselect)).Jobno
            ' The old job number is kept to detect a change after the dialog closes.
            Dim strJobNo_old As String = CurXSurveys(CStr(curveselect)).Jobno

            If TheForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' ChangeJobNo does nothing when the number is unchanged.
                ChangeJobNo(CurXSurveys(CStr(curveselect)).Jobno, TheForm.CurrentJobNo, TheForm.listBHANo, curveselect)
            End If
            TheForm.Dispose()
            RenderTV(0, True)
            Dim newjobNo As String = CurXSurveys(CStr(curveselect)).Jobno

            If newjobNo <> strJobNo_old Then
                ' The last entry of the comma list is taken as the maximum. Example: "1,2,5" gives
                ' 5. An empty list gives 0.
                Dim outBHA As String = GetListBHANo(newjobNo)
                Dim maxValue As Integer
                If outBHA.Length > 0 Then
                    Dim arrBHA() As String = outBHA.Split(",")
                    maxValue = CInt(arrBHA(arrBHA.GetUpperBound(0)))
                Else
                    maxValue = 0
                End If

                Dim TotalNumOfStation As Integer = CInt(CurXSurveys(CStr(curveselect)).XSurvey.Count) - 1
                ' Only the last station's BHAno decides whether capping runs. Example: with a
                ' maximum of 3 and stations 1,2,4,5, the last value 5 triggers capping, and 4 and
                ' 5 both become 3.
                Dim val As Integer = CurXSurveys(CStr(curveselect)).XSurvey(TotalNumOfStation).BHAno
                If val > maxValue Then
                    MessageBox.Show("Some stations have BHA value which is greater than the maximum BHA value of the selected job." & vbCrLf &
                                    "HawkEye automatically assigns the maximum BHA value for those stations.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    For t As Integer = 0 To TotalNumOfStation
                        With CurXSurveys(CStr(curveselect)).XSurvey(t)
                            If .BHAno > maxValue Then
                                CurXSurveys(CStr(curveselect)).XSurvey(t).BHAno = maxValue
                            End If
                        End With
                    Next
                End If
            End If

            RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            SetLogViewerTopMost(True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a new job number and BHA list on a curve, in memory and in the grid. If the curve is
    ''' the work or proposal curve, the other one is updated too. Then SurvInfo is updated for every
    ''' affected well ID.
    ''' </summary>
    Public Sub ChangeJobNo(ByVal OldJobNo As String, ByVal NewJobNo As String, ByVal listBHANo As String, ByVal curWellID As Integer)
        If OldJobNo = NewJobNo Then Exit Sub

        CurXSurveys(CStr(curWellID)).Jobno = NewJobNo
        CurXSurveys(CStr(curWellID)).ListBHANo = listBHANo
        RefillBHANoInGrid(listBHANo, curWellID)

        Dim strID As String = ","

        ' The work and proposal curves share one job. strID collects the comma-separated well IDs
        ' that the UPDATE lists.
        Select Case curWellID
            Case indexWorkCurve
                If Not indexProposalCurve = -1 Then
                    strID = indexWorkCurve & "," & indexProposalCurve
                    CurXSurveys(CStr(indexProposalCurve)).Jobno = NewJobNo
                    CurXSurveys(CStr(indexProposalCurve)).ListBHANo = listBHANo
                    RefillBHANoInGrid(listBHANo, indexProposalCurve)
                Else
                    strID = CStr(indexWorkCurve)
                End If
            Case indexProposalCurve
                If Not indexWorkCurve = -1 Then
                    strID = indexWorkCurve & "," & indexProposalCurve
                    CurXSurveys(CStr(indexWorkCurve)).Jobno = NewJobNo
                    CurXSurveys(CStr(indexWorkCurve)).ListBHANo = listBHANo
                    RefillBHANoInGrid(listBHANo, indexWorkCurve)
                Else
                    strID = CStr(indexProposalCurve)
                End If
            Case Else
                strID = curWellID
        End Select

        If strID <> "" Then
            Dim strSQL As String = ""
            Dim cmd As SqlCommand = Nothing
            Dim cn As New SqlConnection(ConnectString)

            Try
                cn.Open()
                ' The well IDs go into the IN list directly, and the job number is passed as a
                ' parameter.
                strSQL = "UPDATE SurvInfo SET [JobNO] = @JobNO" & " WHERE Well_ID in (" & strID & ")"
                cmd = New SqlCommand(strSQL, cn)
                ' A Nothing job number is written as an empty string.
                cmd.Parameters.AddWithValue("@JobNO", If(NewJobNo, ""))
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                LogException(ex, "", "")
                MessageBox.Show("Error when updating records in Survinfo table." + vbCrLf + ex.Message + vbCrLf & ex.StackTrace, "Error in InsertWholeTable")
            Finally
                ' Command and connection are released whether or not the update succeeded.
                If cmd IsNot Nothing Then cmd.Dispose()
                cn.Close()
                cn = Nothing
            End Try
        End If

    End Sub
#End Region
    ''' <summary>
    ''' Shows the Lithology dialog. strType "CUR" marks the sender as the context curve, defaulting
    ''' it when it is unset. Any other value marks it as structure.
    ''' </summary>
    Public Sub ShowLithologyForm(ByVal strType As String)
        Dim TheForm As Lithology
        Dim result As DialogResult

        Try
            SetLogViewerTopMost(False)
            If strType = "CUR" Then
                LithologySender = "CUR"
                If CurContextCurve = -1 Or CurContextCurve = 0 Then
                    CurContextCurve = GetCurrentCurve()
                End If
            Else
                LithologySender = "STR"
            End If

            sngRealStretch = sngLithStretch
            'Store the value so we can restore it back (only for the lithology, not formation
            TheForm = New Lithology
            With TheForm
                result = .ShowDialog()
            End With
            ' Lithology data is reloaded and redrawn whatever the dialog result.
            Lithology_Data.LoadUpLithology()
            Call UpdateLithologyDynamic()
            TheForm.Dispose()

        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            SetLogViewerTopMost(True)
        End Try
    End Sub
#Region "Additional procedures for Casing"
#Region " TChartVSP "
#End Region
#Region "Properties"

#End Region
    ''' <summary>
    ''' One FastLine per casing index, filled by CreateCasingPath. Slot 0 stays unused.
    ''' </summary>
    Public CasingLinesVSP() As FastLine
    ''' <summary>
    ''' Copied into maxIndexCurv at the start of a full casing rebuild.
    ''' </summary>
    Private maxWellWin3D As Long

#End Region

End Class
