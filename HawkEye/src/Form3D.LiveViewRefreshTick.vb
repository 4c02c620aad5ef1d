' Keeps the 3D form in step with shared state in GeneralModule, NAV_Module, LT_Viewer and
' NAV_SurconServer, and sets which toolbar items each user sees. Timer12_Tick polls flags that
' other code sets. For each flag that is set, it clears the flag, does the work, then updates the
' trajectory and time logs, rebuilds slide meshes and renders. Slide data for the work curve lives
' in two dictionaries keyed by MD: SlideTag holds backtick-separated text records and Slide3D
' holds the built meshes, with key -9999.95 holding the virtual-curve slides. ProcessSlideMesh
' builds per-station meshes and then sets AlreadyRunProcessSlideMesh, which the tick needs before
' it extends the -9999.95 mesh list.
Imports Ab3d.Meshes
Imports Ab3d.Visuals
Imports Ab3d
Imports Ab3d.DXEngine
Imports Surveys
Imports OfficeOpenXml
Imports DevComponents.DotNetBar
Imports System.Data.SqlClient
Imports OfficeOpenXml.Style
Imports HawkEye.NAV_Module
Imports woModule

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Most steps below run only when a flag is set, so a quiet tick does little. The outer Finally
    ''' clears blnActivateRenderTV on every exit, including the early playback return and any
    ''' exception, so one render request is used by at most one tick.
    ''' </summary>
    Private Sub Timer12_Tick(sender As System.Object, e As System.EventArgs)
        Try
            ' Outside Field usage and in playback mode, the tick stops here while LT_Viewer is
            ' still initializing, so no step below reads data that is only half loaded.
            If (GeneralModule.intViewer <> TypeUsage.Field) Then
                If GeneralModule.IsPlaybackMode Then
                    If LT_Viewer.IsInitializingData Then
                        Return
                    End If
                End If
            End If

            If GeneralModule.intViewer = TypeUsage.NAV Then
                Try
                    ' Read-and-clear: the flag is reset before the tooltip is set, so each change
                    ' of control is shown once. The inner Try keeps a tooltip failure from
                    ' skipping the rest of the NAV work.
                    If NAV_Module.HasNewActiveDD Then
                        NAV_Module.HasNewActiveDD = False
                        ToolTip1.SetToolTip(btnTakeControl, "User """ & NAV_Module.LastDDAcct & """ has control.")
                    End If

                Catch ex As Exception
                    LogException(ex, "", "")
                End Try

                LT_Viewer.UpdateCurNAVHoleDepth()
                ' For an unfinished job with no usable target curve (missing, or fewer than 2
                ' stations), the backbone is fetched from the virtual curve once that curve has at
                ' least 2 stations.
                If GeneralModule.ThisJob.Status <> NAVJob.JobStatus.Finished Then
                    If GeneralModule.TargetCurve Is Nothing OrElse GeneralModule.TargetCurve.XSurvey.Count < 2 Then
                        If GeneralModule.VirtualCurve IsNot Nothing AndAlso GeneralModule.VirtualCurve.XSurvey.Count > 1 Then
                            GetNavBackboneData(True)
                        End If
                    End If
                End If
                If GeneralModule.HasNewSetPoint Then
                    UpdateSetPoints_NAV(curNavHoleDepth)
                End If
                If GeneralModule.CurveChangeBySomeOne Then
                    ApplyChangeForCurve()
                End If
                If GeneralModule.GetTieInFromOPCTest Then
                    ' The reset gets False while the form is still loading and True after that.
                    If GeneralModule.blnForm3DLoading Then
                        NAV_Module.ResetVirtualSurveys(False)
                    Else
                        NAV_Module.ResetVirtualSurveys(True)
                    End If
                    If GeneralModule.NeedAddVirtPt Then
                        ' Cleared first, so at most one virtual point is added per tick.
                        GeneralModule.NeedAddVirtPt = False
                        ' A non-numeric BHA value is replaced by 0 before it reaches AddRow.
                        If Not IsNumeric(GeneralModule.VirtBHA) Then
                            GeneralModule.VirtBHA = 0
                        End If
                        ' strOther is positional and has 13 comma-separated fields: four empty
                        ' fields, then flowrate, ROP, WOB, one empty field, RPM, differential
                        ' pressure, torque, hookload and SPP. Flowrate is the fifth field.
                        Dim strOther As String = "," & "," & "," & "," & GeneralModule.VirtFlowrate & "," & GeneralModule.VirtROP & "," & GeneralModule.VirtWOB & "," & "," & GeneralModule.VirtRPM & "," & GeneralModule.VirtDiffPress & "," & GeneralModule.VirtTorque & "," & GeneralModule.VirtHookload & "," & GeneralModule.VirtSPP
                        VirtualCurve.AddRow(GeneralModule.VirtMD, GeneralModule.VirtInc, GeneralModule.VirtAzm, GeneralModule.VirtBHA, GeneralModule.VirtToolType, "", strOther)
                        Dim count As Integer = GeneralModule.VirtualCurve.XSurvey.Count
                        ' With 2 to 9 stations, the whole curve (indices 0 to count-1) is
                        ' recalculated and paths are drawn from 0. With 10 or more, only the last
                        ' three stations are redone, e.g. count 12 recalculates indices 9 to 11
                        ' and draws paths from index 9. A single station does neither.
                        If count >= 2 AndAlso count < 10 Then
                            Xsurveycalculation(0, GeneralModule.VirtualCurve, count - 1, False, True)
                            GeneralModule.VirtualCurve.plotflag = True
                            NAV_Module.CreateTestPaths("waterfall_color.bmp", 0, 0, 0, True, 3, GeneralModule.VirtualCurve, 0)
                        ElseIf count >= 10 Then
                            Xsurveycalculation(count - 3, GeneralModule.VirtualCurve, count - 1, False, True)
                            GeneralModule.VirtualCurve.plotflag = True
                            NAV_Module.CreateTestPaths("waterfall_color.bmp", 0, 0, 0, True, 3, GeneralModule.VirtualCurve, count - 3)
                        End If
                    End If
                End If

                If GeneralModule.BackboneandDrillCurveMessage <> "" Then
                    ' POstDDMessage writes to the alert box only when the text differs from the
                    ' last message.
                    POstDDMessage(GeneralModule.BackboneandDrillCurveMessage)
                End If

                If GeneralModule.NeedRefreshMotorYieldGrid Then
                    ' Read-and-clear, so the grid reloads once for each request.
                    GeneralModule.NeedRefreshMotorYieldGrid = False
                    ReloadTableNAVSurveysAnalysis()
                    ' Scrolls to five rows past maxIndRowGridMY if those rows exist, otherwise to
                    ' that row. When maxIndRowGridMY is not above 0, it scrolls to the last row, if the
                    ' analysis gave any.
                    If maxIndRowGridMY > 0 Then
                        ' Example with 20 rows (indices 0 to 19): maxIndRowGridMY 12 scrolls to
                        ' row 17, and maxIndRowGridMY 16 scrolls to row 16 because 21 is out of
                        ' range.
                        If maxIndRowGridMY + 5 <= gridMY.DataRows.Count - 1 Then
                            gridMY.DataRows(maxIndRowGridMY + 5).BringIntoView()
                        Else
                            gridMY.DataRows(maxIndRowGridMY).BringIntoView()
                        End If
                    ElseIf gridMY.DataRows.Count > 0 Then
                        gridMY.DataRows(gridMY.DataRows.Count - 1).BringIntoView()
                    End If
                End If

                ' LoadedVirtualCurve latches, so TF pointers reload and BHA items are placed once:
                ' on the first tick where the virtual curve has more than 5 stations. BHA
                ' placement is skipped when the bit depth text is not numeric.
                If GeneralModule.VirtualCurve IsNot Nothing AndAlso GeneralModule.VirtualCurve.XSurvey.Count > 5 AndAlso Not GeneralModule.LoadedVirtualCurve Then
                    GeneralModule.LoadedVirtualCurve = True
                    ReloadTFPointers(True)
                    If IsNumeric(txtBitDepth2.Text) Then
                        Locate3DBHAItems(txtBitDepth2.Text, GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve))
                    End If
                End If

                ' Saves the work curve's settings only when a work curve is selected. The last
                ' argument is RefTVDtosubsea minus Rkb, e.g. 1000 and 25 give 975.
                If NAV_SurconServer.NeedToSaveCurveInfo AndAlso GeneralModule.indexWorkCurve <> -1 Then
                    NAV_SurconServer.NeedToSaveCurveInfo = False
                    Try
                        With GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve)
                            GeneralModule.ProcessEditingSelectedCurve(GeneralModule.indexWorkCurve, .Curvename, .Jobno, 1, .Rkb, .LineColor, .TieEW, .TieNS, .TieTVD, .VSP, .RefTVDtosubsea - .Rkb)
                        End With
                    Catch ex As Exception
                        LogException(ex, "", "")
                    Finally
                        NAV_SurconServer.NeedToSaveCurveInfo = False
                    End Try
                End If
            End If

            ' In any usage other than Field, these updates run on every tick that gets this far,
            ' whatever the flags say.
            If GeneralModule.intViewer <> TypeUsage.Field Then
                UpdateTrajectory()
                LT_Viewer.UpdateTimeLog()
                LT_Viewer.UpdateTimeLogForNewPanel()
                RT_Projections_Markers(False)
                NAV_Module.SaveSurveyChangedToServer()
            End If

            ' Rendering happens only when an update was flagged, a render was requested, or the
            ' pointer is over Picture0. The two LT_Viewer flags are consumed here.
            If LT_Viewer.blnUpdateTimeLog OrElse LT_Viewer.blnUpdateTrajectory OrElse blnActivateRenderTV OrElse Hoverover = "Picture0" Then
                LT_Viewer.blnUpdateTimeLog = False
                LT_Viewer.blnUpdateTrajectory = False
                ' intWheel advances here only once it has reached 5. From 5 it counts one per
                ' render pass and hits 15 after ten passes, which forces a proximity update and
                ' resets it to 0. Below 5 it stays still.
                If intWheel >= 5 Then
                    intWheel += 1
                End If
                If intWheel = 15 Then
                    blnForceUpdateProximity = True
                    intWheel = 0
                    ' On that slow cadence, the BOT projection is recomputed only in field mode
                    ' with BOTAutoFlag 1, while viewing the proposal curve, and only if currentMD
                    ' has moved since lastBOTMD.
                    If ClassProjection IsNot Nothing AndAlso blnFieldMode Then
                        If ClassProjection.BOTAutoFlag = 1 Then
                            If indexCurrentCurve = indexProposalCurve Then
                                If lastBOTMD <> currentMD Then
                                    CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
                                    lastBOTMD = currentMD
                                    ActivateBOT_SSES()
                                End If
                            End If
                        End If
                    End If
                    If GeneralModule.ShowTCOn3D Then
                        DataModule.DrawTCToFile()
                        UpdateTCImage()
                    End If
                End If
                If ClassProjection IsNot Nothing AndAlso blnFieldMode Then
                    If ClassProjection.BOTAutoFlag = 1 Then
                        If indexCurrentCurve = indexProposalCurve Then
                            ' A pending PreProHandle request recomputes the same projection on any
                            ' render pass, but waits until the mouse button is released.
                            If PreProHandle AndAlso Not MouseDownFlag Then
                                PreProHandle = False
                                CreateXProjections(7, False, -1000, 0, 0, 0, 0, 0, False, True)
                            End If
                        End If
                    End If
                End If
                If GeneralModule.intViewer <> TypeUsage.Field Then
                    If RescaleSlideMesh Then
                        ' Read-and-clear, so TF pointers reload once for each request.
                        RescaleSlideMesh = False
                        ReloadTFPointers(False)
                    End If

                    If Not CollectingSlideData Then
                        ' ProcessSlideMesh has its own guards, so calling it on every pass does
                        ' work only the first time.
                        ProcessSlideMesh()
                    End If
                    ' MD_RebuildingSlides blocks re-entry. The Finally clears both flags, so a
                    ' rebuild that throws is logged and not tried again on the next tick. The
                    ' slide records are looked up by NAV_Module.MD_NeedRebuildSlides.
                    If MD_NeedToRebuild <> -9999.95 AndAlso MD_NeedToRebuild AndAlso Not MD_RebuildingSlides Then
                        MD_RebuildingSlides = True
                        Try
                            CreateSlideMeshForSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(NAV_Module.MD_NeedRebuildSlides), NAV_Module.MD_NeedRebuildSlides)
                        Catch ex As Exception
                            LogException(ex, "", "")
                        Finally
                            MD_NeedToRebuild = False
                            MD_RebuildingSlides = False
                        End Try
                    End If
                    ' Virtual-curve slides are loaded once, latched by AlreadyLoadedSlidesForVC.
                    ' If the work curve has fewer than 2 stations or the -9999.95 key is absent,
                    ' the latch stays open and the next tick tries again.
                    If LoadedSlideForVC AndAlso Not AlreadyLoadedSlidesForVC Then
                        Try
                            If GeneralModule.indexWorkCurve <> -1 AndAlso GeneralModule.CurXSurveys.IsContain(GeneralModule.indexWorkCurve) AndAlso GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count >= 2 Then
                                If GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag.ContainsKey(-9999.95) Then
                                    If GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(-9999.95) IsNot Nothing AndAlso GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(-9999.95).Count >= 0 Then
                                        CreateSlideMeshForSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(-9999.95), -9999.95)
                                        AlreadyLoadedSlidesForVC = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            LogException(ex, "", "")
                        End Try
                    End If
                    ' Runs only with a work curve. Both dictionaries get the -9999.95 entry
                    ' before they are indexed below, so missing keys cannot throw.
                    If Not CollectingSlideData AndAlso AlreadyRunProcessSlideMesh AndAlso GeneralModule.indexWorkCurve <> -1 AndAlso GeneralModule.CurXSurveys.IsContain(GeneralModule.indexWorkCurve) Then
                        If Not GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag.ContainsKey(-9999.95) Then
                            GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag.Add(-9999.95, New List(Of String))
                        End If
                        If Not GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D.ContainsKey(-9999.95) Then
                            GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D.Add(-9999.95, New List(Of TrueVision3D.TVMesh))
                        End If

                        ' When exactly one slide tag exists and no mesh yet, its mesh is built and
                        ' stored directly. The checks below only extend an existing list.
                        Dim indexToCheck As Integer = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(-9999.95).Count - 1
                        If indexToCheck = 0 AndAlso GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95).Count = 0 Then
                            ' Fields 1 to 4 of a record are passed to BuildSlideMesh. Field 1 is
                            ' later compared as a start value and field 2 as an amount that can
                            ' grow.
                            Dim itemsSplit As String() = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(-9999.95)(indexToCheck).Split("`")
                            GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95).Add(BuildSlideMesh(itemsSplit(1), itemsSplit(2), itemsSplit(3), itemsSplit(4)))
                        End If


                        ' The newest record is compared with the newest mesh. The mesh Tag is
                        ' pipe-separated, and its fields 1 and 2 match record fields 1 and 2. The
                        ' record needs at least five fields and a numeric field 1.
                        Dim index2Check As Integer = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95).Count - 1
                        If index2Check >= 0 AndAlso indexToCheck >= 0 Then
                            Dim itemsSplit() As String = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(-9999.95)(indexToCheck).Split("`")
                            If itemsSplit IsNot Nothing AndAlso itemsSplit.GetUpperBound(0) >= 4 AndAlso IsNumeric(itemsSplit(1)) Then
                                Dim checkDepth As Double = CDbl(itemsSplit(1)) + CDbl(itemsSplit(2))
                                Dim tag() As String = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95)(index2Check).Tag.Split("|")
                                If itemsSplit(1) < GeneralModule.MaxDepthOfVC Then 'this statement wil check the depth of the current slide < Max Depth of Virtual Curve
                                    ' Same start within 0.01 means the same slide. It is rebuilt
                                    ' only if it grew by more than 0.01, and the new mesh takes
                                    ' the old one's place.
                                    If Math.Abs(itemsSplit(1) - tag(1)) < 0.01 Then
                                        If itemsSplit(2) - tag(2) > 0.01 Then
                                            ' The old mesh is destroyed in the engine before its
                                            ' list slot is overwritten, so it does not stay in the
                                            ' scene.
                                            TrueVision3D_Stuffs.TVGlobalsForForm3D.DestroyMesh(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95)(index2Check))
                                            GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95)(index2Check) = BuildSlideMesh(itemsSplit(1), itemsSplit(2), itemsSplit(3), itemsSplit(4))
                                        End If
                                    Else
                                        ' Example with the last mesh starting at 1500.00: a record
                                        ' at 1500.005 whose field 2 grew from 10 to 12 replaces
                                        ' the mesh; 1500.05 does nothing; 1500.20 adds a new mesh.
                                        If itemsSplit(1) - tag(1) > 0.1 Then
                                            GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).Slide3D(-9999.95).Add(BuildSlideMesh(itemsSplit(1), itemsSplit(2), itemsSplit(3), itemsSplit(4)))
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If


                ' Runs only inside the render block, after all mesh changes for this tick.
                RenderTV(0, True)

            End If
            ' Each finished worker thread reference is set to Nothing, and a live one is left
            ' alone. When ThreadForceReload finishes, the status label is also cleared.
            If ThreadRTSlide IsNot Nothing AndAlso Not ThreadRTSlide.IsAlive Then
                ThreadRTSlide = Nothing
            End If
            If ThreadTraj IsNot Nothing AndAlso Not ThreadTraj.IsAlive Then
                ThreadTraj = Nothing
            End If
            If ThreadTime IsNot Nothing AndAlso Not ThreadTime.IsAlive Then
                ThreadTime = Nothing
            End If
            If ThreadTime2 IsNot Nothing AndAlso Not ThreadTime2.IsAlive Then
                ThreadTime2 = Nothing
            End If

            If ThreadSliding IsNot Nothing AndAlso Not ThreadSliding.IsAlive Then
                ThreadSliding = Nothing
            End If
            If ThreadDepth IsNot Nothing AndAlso Not ThreadDepth.IsAlive Then
                ThreadDepth = Nothing
            End If
            If ThreadForceReload IsNot Nothing AndAlso Not ThreadForceReload.IsAlive Then
                ThreadForceReload = Nothing
                lblMainStatus.Text = ""
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            blnActivateRenderTV = False
        End Try
    End Sub

    ''' <summary>
    ''' Repeated posts of the same text leave the box untouched. LastDDMessage is updated on every
    ''' call.
    ''' </summary>
    Public Sub POstDDMessage(ByVal msg As String)
        If LastDDMessage <> msg Then
            rtbAlertsForDD.Text = msg
        End If
        LastDDMessage = msg
    End Sub
    ''' <summary>
    ''' CreatingSlideMeshWhenLaunching is set true and never reset in this method, so while it stays
    ''' true, any later call returns at once. The Finally sets AlreadyRunProcessSlideMesh even if
    ''' building fails, which lets the tick start extending the virtual-curve meshes.
    ''' </summary>
    Public Sub ProcessSlideMesh()
        If CollectingSlideData Then Return
        If CreatingSlideMeshWhenLaunching Then Return
        CreatingSlideMeshWhenLaunching = True
        Try
            ' The cyan material for the slide meshes is named by its ARGB value.
            MaterialForMTF = SetColorMaterial("SlideTF_" & System.Drawing.Color.Cyan.ToArgb, System.Drawing.Color.Cyan, 80, 80, 80)
            If GeneralModule.indexWorkCurve <> -1 AndAlso GeneralModule.CurXSurveys.IsContain(GeneralModule.indexWorkCurve) AndAlso GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count >= 2 Then
                ' Starts at station 1, so the first station is never given meshes. A station gets
                ' meshes only if its exact MD is a SlideTag key with a non-empty list.
                For i As Integer = 1 To GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey.Count - 1
                    Dim curMD As Double = GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).XSurvey(i).MD
                    If GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag.ContainsKey(curMD) Then
                        If GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(curMD) IsNot Nothing AndAlso GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(curMD).Count > 0 Then
                            CreateSlideMeshForSurvey(GeneralModule.CurXSurveys(GeneralModule.indexWorkCurve).SlideTag(curMD), curMD)
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ProcessSlideMesh")
            End If
        Finally
            AlreadyRunProcessSlideMesh = True
        End Try
    End Sub
    ''' <summary>
    ''' Rows are filtered by the job's pdtID and a key made of the work-curve index, an underscore
    ''' and the time-log uid, e.g. a "2_" prefix for curve 2. A TFEfficiency above 1 is taken as a
    ''' percentage and divided by 100, so 85 becomes 0.85. Nulls and values up to 1 are kept. The
    ''' table is written back only if some row changed.
    ''' </summary>
    Public Sub ReloadTableNAVSurveysAnalysis()
        Try
            NavSurveysAnalysisTableAdapter.Connection.ConnectionString = GeneralModule.RTConnect
            NavSurveysAnalysisTableAdapter.FillByID_ObjID(Me.RTDataSet.NavSurveysAnalysis, LT_Viewer.curJob.pdtID, GeneralModule.indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid)
            Dim blnNeedUpdate As Boolean = False
            If Me.RTDataSet.NavSurveysAnalysis.Rows.Count > 0 Then
                For i As Integer = 0 To Me.RTDataSet.NavSurveysAnalysis.Rows.Count - 1
                    Dim curValue As Object = Me.RTDataSet.NavSurveysAnalysis.Rows(i)("TFEfficiency")
                    If Not Convert.IsDBNull(curValue) Then
                        If curValue > 1 Then
                            Me.RTDataSet.NavSurveysAnalysis.Rows(i)("TFEfficiency") = curValue / 100
                            blnNeedUpdate = True
                        End If
                    End If
                Next
            End If
            If blnNeedUpdate Then
                Me.NavSurveysAnalysisTableAdapter.Update(Me.RTDataSet.NavSurveysAnalysis)
            End If
            gridMY.Invalidate()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ReloadTableNAVSurveysAnalysis")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Both message boxes get the same RTF: strPrefix, the text for the selected message type,
    ''' strRtfDefault and a closing brace. An intMSType outside the four cases leaves both boxes as
    ''' they are.
    ''' </summary>
    Public Sub UpdateMessagesList()
        Try
            Select Case intMSType
                Case MsgType.Message
                    txtMessagesList.Rtf = strPrefix & strMessageShow & strRtfDefault & "}"
                    txtMessagesList2.Rtf = strPrefix & strMessageShow & strRtfDefault & "}"
                Case MsgType.Chat
                    txtMessagesList.Rtf = strPrefix & ChatMessages & strRtfDefault & "}"
                    txtMessagesList2.Rtf = strPrefix & ChatMessages & strRtfDefault & "}"
                Case MsgType.Remark
                    txtMessagesList.Rtf = strPrefix & RemarksMessages & strRtfDefault & "}"
                    txtMessagesList2.Rtf = strPrefix & RemarksMessages & strRtfDefault & "}"
                Case MsgType.NAV
                    txtMessagesList.Rtf = strPrefix & NAVMessages & strRtfDefault & "}"
                    txtMessagesList2.Rtf = strPrefix & NAVMessages & strRtfDefault & "}"
            End Select
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateMessagesList")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Autosave runs only when blnAutoSave is set. blnAutoSaving is true while the save runs and is
    ''' reset in the Finally, even when the save throws.
    ''' </summary>
    Private Sub Timer17_Tick(sender As System.Object, e As System.EventArgs)
        If Not blnAutoSave Then
            Return
        End If
        blnAutoSaving = True
        Try
            SaveSettingForEachCurve()
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            blnAutoSaving = False
        End Try
    End Sub

    ''' <summary>
    ''' Changes nothing in Field usage. Reports and QuickPlots get empty captions for users who can
    ''' modify surveys and text labels otherwise. A group is hidden only when neither of its
    ''' permissions is granted, and this method never shows it again. The target buttons need both
    ''' AddTarget and ModifyTarget.
    ''' </summary>
    Public Sub SetTopToolBar()
        If GeneralModule.intViewer = TypeUsage.Field Then Return

        'Curves
        rbAppend.Visible = False

        'Wellbore planning mode
        grpWellPlanningMode.Visible = False

        grpRT.Visible = True

        'Reports
        QuickPlots.Visible = True
        PresentationPlot.Visible = False
        ScratchPad.Visible = False

        Dim checkAccess As Boolean = GeneralModule.User.ModifySurvey
        Reports.Text = IIf(checkAccess, "", "Report")
        QuickPlots.Text = IIf(checkAccess, "", "Quick Plot")

        'Drill Floor Entry Tool

        rbAddSurvey.Visible = checkAccess

        rbConfig.Visible = GeneralModule.User.ConfigureJob
        rbGetBHA.Visible = GeneralModule.User.GetBHA
        rbAddQuickTarget.Visible = GeneralModule.User.AddTarget
        rbFirstTarget.Enabled = GeneralModule.User.AddTarget And GeneralModule.User.ModifyTarget
        rbSecondTarget.Enabled = GeneralModule.User.AddTarget And GeneralModule.User.ModifyTarget

        Dim checkAddSiteTrack As Boolean = GeneralModule.User.AddSideTrackFromPlan OrElse GeneralModule.User.AddSideTrackFromWork
        rbAddSideTrack.Visible = checkAddSiteTrack

        Dim checkModifyCurve As Boolean = GeneralModule.User.ModifyCurve
        rbCopyThisCurve.Visible = checkModifyCurve
        rbPasteToThisCurve.Visible = checkModifyCurve
        rbAppendtoThisCurve.Visible = checkModifyCurve

        If Not checkAddSiteTrack AndAlso Not checkModifyCurve Then
            rbGrpCurves.Visible = False
        End If

        Dim checkAddHardLine As Boolean = GeneralModule.User.AddHardLeaseLine
        rbAddLeaseLine.Visible = checkAddHardLine
        rbAddHardLine.Visible = checkAddHardLine
        rbAddTargetPlane.Visible = GeneralModule.User.CreateTargetPlan

        If Not checkAddHardLine AndAlso Not GeneralModule.User.CreateTargetPlan Then
            rbGrpLeaseHardLine.Visible = False
        End If

        rbAutoComments.Visible = GeneralModule.User.PlanAutoComments

        'Cmd line info
        CommandLine.Visible = False

        'Scrach pad
        ScratchPad.Visible = False

        'Torque and Drag
        TorqueandDrag.Visible = False
    End Sub

    ''' <summary>
    ''' Does nothing in Field usage, otherwise shows the save menu item only to users allowed to
    ''' save to the server.
    ''' </summary>
    Public Sub SetSmartToolBar2()
        If GeneralModule.intViewer = TypeUsage.Field Then Return
        mnuSaveData.Visible = GeneralModule.User.SaveToServer
    End Sub

    Public Sub SetContextMenuForField()
        If GeneralModule.intViewer = TypeUsage.Field Then Return
        Dim I As Integer = 0
        ' The loop starts at 1, so the first context-menu item keeps its visibility while all
        ' others are hidden. The delete item's visibility is then set from the DeleteStructure
        ' permission.
        For I = 1 To ContextMenuForField.Items.Count - 1
            ContextMenuForField.Items.Item(I).Visible = False
        Next
        mnuDeleteThisField.Visible = GeneralModule.User.DeleteStructure
    End Sub
End Class
