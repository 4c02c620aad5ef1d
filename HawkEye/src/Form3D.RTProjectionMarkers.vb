' Keeps the real-time 3D well view in step with incoming data. It reloads the working trajectory's
' surveys, places the bit and survey-tool markers along the well path and rebuilds the bit
' projections. UpdateTrajectory refreshes surveys and, in RT playback, seeds the projection DLS
' values, then sets UpdateBitAndExtensionProj so the next RT_Projections_Markers call redraws.
' RT_Projections_Markers decides how far past the last survey the hole is, configures projection 1
' or 9, and calls Locate3DBHAItems, which positions each marker through LocateMarker. LocateMarker
' and the side-view update share one depth rule: surveys up to the last station, projection 1
' within the bit-to-sensor distance beyond it, projection 9 further out.
Imports Surveys
Imports System.Math
Imports System.Drawing.Imaging
Imports HawkeyeCommandline
Imports System.Xml.XPath
Imports TrueVision3D
Imports DxVBLibA
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' RT_Projections_Markers parses the text of txtHoleDepth2 and txtBitDepth2 as hole and bit
    ''' depth, and moves nothing while either is non-numeric.
    ''' </summary>
    Friend WithEvents txtHoleDepth2 As System.Windows.Forms.Label
    Friend WithEvents txtBitDepth2 As System.Windows.Forms.Label
    ''' <summary>
    ''' txtDeltaPess2 shows pipe pressure minus bottom pressure, recomputed when txtBottomPress
    ''' loses focus.
    ''' </summary>
    Friend WithEvents txtDeltaPess2 As System.Windows.Forms.Label
    Friend WithEvents txtPipePress2 As System.Windows.Forms.Label
    Friend WithEvents txtBottomPress As System.Windows.Forms.TextBox
    Friend WithEvents tbtBitExtDLS2 As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Runs only while blnUpdateTrajectory is set, and only the OPC branch clears it, so after a
    ''' non-OPC reload the flag stays set for later calls. Every exception is logged and swallowed;
    ''' a message box appears only in DebugMode.
    ''' </summary>
    Public Sub UpdateTrajectory()
        If blnUpdateTrajectory = False Then Exit Sub
        Try
            Try

                ' Without OPC, TrajUid picks the source: empty or "0" loads nothing, "-1" loads
                ' the newest surveys for the work curve, and any other value reloads every
                ' trajectory listed in arrTraj.
                If ReadOPCData = False Then
                    ' Trajectory
                    ' -1` : auto : from well, Name of object
                    '0` : default
                    ' Other: Specific

                    Dim curTrajUid As Object = CurXSurveys(indexWorkCurve).TrajUid
                    If curTrajUid IsNot Nothing Then
                        Select Case curTrajUid.ToString
                            Case "", "0" ' do nothing
                            Case "-1" ' auto from well, Name of object
                                LoadNewestSurveysForTraj(indexWorkCurve, Nothing, True)
                            Case Else ' specific <TrajUid>  
                                ' Leaving here on a missing or empty arrTraj also skips the NAV
                                ' save, the survey analysis and the RT DLS update below.
                                If arrTraj Is Nothing Then Exit Sub
                                If arrTraj.Length = 0 Then Exit Sub
                                ' arrTraj is two-dimensional: row 0 holds the curve index and row
                                ' 1 the trajectory object, one column per trajectory, hence
                                ' GetUpperBound(1).
                                For i As Integer = 0 To arrTraj.GetUpperBound(1) ' (0) index, (1) trajectory 1_6_ object
                                    LoadNewestSurveysForTraj(arrTraj.GetValue(0, i), arrTraj.GetValue(1, i), True)
                                Next

                        End Select
                    End If

                    Try
                        ' SavePlayBack
                        If intViewer = TypeUsage.NAV Then
                            ' In NAV the virtual surveys are reset with the tie-in flag cleared
                            ' before the state is saved. A failure in this block is logged without
                            ' stopping the analysis step below.
                            HadTieInForVirtualSurveys = False
                            Call ResetVirtualSurveys(True)
                            SaveEverthingToSQLServerForRT()
                        End If

                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try

                Else
                    Dim i = 0
                    Call RefreshXSurvey(indexWorkCurve, i)
                    ' Only this OPC branch clears blnUpdateTrajectory.
                    blnUpdateTrajectory = False
                    HadTieInForVirtualSurveys = False
                    Call ResetVirtualSurveys(True)
                End If

                If intViewer = TypeUsage.NAV Then
                    Call CreateThread_DoSurveysAnalysis()
                End If

                If intViewer = TypeUsage.RTViewer Then

                    ' ---------------- update TVD For Carry over from Plan and Eng Data ------------------------------------------
                    ' update ClassProjection.BitDLSProj and ClassProjection.BitExtensionDLS
                    If IsPlaybackMode = True Then
                        ' Continue only in playback with a valid work curve that belongs to the
                        ' current job's well and has survey data; live RT and every other case
                        ' leave here.
                        If indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).WellUid = curJob.welluid AndAlso CurXSurveys(indexWorkCurve).XSurvey IsNot Nothing Then

                        Else
                            Exit Sub
                        End If

                    Else
                        Exit Sub
                    End If

                    If CurXSurveys(indexWorkCurve).XSurvey.Count > 0 Then
                        ' The last station's DLS, rounded to two decimals through Format, seeds
                        ' both the bit projection DLS and the extension DLS; for example, 3.456
                        ' becomes 3.46 in each.
                        Dim DlsLastOriginalSurvey As Double = CurXSurveys(indexWorkCurve).XSurvey(CurXSurveys(indexWorkCurve).XSurvey.Count - 1).DLS
                        ClassProjection.BitDLSProj = CDbl(Format(DlsLastOriginalSurvey, "0.00"))
                        ClassProjection.BitExtensionDLS = CDbl(Format(DlsLastOriginalSurvey, "0.00"))
                        ' update value
                        If Me.BittoSensorGroup.Visible Then

                            ' The text boxes are refreshed only while the bit-to-sensor group is
                            ' visible. The flag set afterwards makes the next
                            ' RT_Projections_Markers call rebuild projections even if no depth
                            ' changed.
                            tbtBitDLS2.Text = ClassProjection.BitDLSProj
                            tbtBitExtDLS2.Text = ClassProjection.BitExtensionDLS

                        End If
                        ' pick up again
                        UpdateBitAndExtensionProj = True

                    End If

                End If

            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then
                    MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "UpdateTrajectory")
                End If
            End Try

        Finally
        End Try
    End Sub


    Private Sub txtBottomPress_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Pipe pressure minus bottom pressure, one decimal: 1500 and 1200 give 300.0, while 1200
        ' and 1500 give n/a. Non-numeric input leaves the old value, but the view is still
        ' re-rendered.
        If IsNumeric(txtPipePress2.Text) AndAlso IsNumeric(txtBottomPress.Text) Then
            Dim PresOnFloor As Double = CDbl(txtPipePress2.Text) - CDbl(txtBottomPress.Text)
            txtDeltaPess2.Text = IIf(PresOnFloor >= 0, Format(PresOnFloor, "0.0"), "n/a")
        End If

        Call RenderTV(0, True)
    End Sub

    Private Sub txtBottomWeight_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Call RenderTV(0, True)
    End Sub

    ''' <summary>
    ''' Moves SetMesh to the well position at SetDepth, rotates it, and returns its Y rotation. It
    ''' returns 0 when the mesh is missing, when no position can be found, or when anything throws.
    ''' The shared BitInfo is used as scratch, so after a successful call it describes SetDepth.
    ''' </summary>
    Function LocateMarker(ByVal SetDepth As Double,
                                 ByVal curCurve As XSurv,
                                 ByRef SetMesh As TVMesh,
                                 Optional ByVal StartDepth As Double = -9999.95) As Single

        If SetMesh Is Nothing Then
            LocateMarker = 0
            Exit Function
        End If
        Try
            Dim Canlocate As Boolean = False
            Dim xs As Integer
            With curCurve
                ' The curve is chosen by depth. Up to the last survey the surveys are used. Beyond
                ' it, the RT viewer uses projection 1 within BittoSensorProj of the last survey
                ' and projection 9 further out. Other viewers use the virtual curve, clamped at
                ' its end; before it has two stations the marker is not moved and 0 is returned.
                ' An empty XSurvey throws here, and the Catch leaves the result at 0.
                If SetDepth <= .XSurvey(.XSurvey.Count - 1).MD Then
                    CalculateCurrentNED(True, SetDepth, 0, BitInfo, .XSurvey, CurXSurveys(indexWorkCurve), True)
                    Canlocate = True
                Else
                    If intViewer = TypeUsage.RTViewer Then
                        If SetDepth - .XSurvey(.XSurvey.Count - 1).MD <= ClassProjection.BittoSensorProj Then
                            CalculateCurrentNED(True, SetDepth, 0, BitInfo, curXProjections(1).XSurvey, curXProjections(1), True)
                            Canlocate = True
                        Else
                            CalculateCurrentNED(True, SetDepth, 0, BitInfo, curXProjections(9).XSurvey, curXProjections(9), True)
                            Canlocate = True
                        End If
                    Else
                        If VirtualCurve IsNot Nothing AndAlso VirtualCurve.XSurvey.Count > 1 Then
                            If SetDepth <= VirtualCurve.XSurvey(VirtualCurve.XSurvey.Count - 1).MD Then
                                CalculateCurrentNED(True, SetDepth, 0, BitInfo, VirtualCurve.XSurvey, VirtualCurve, True)
                                Canlocate = True
                            Else
                                CalculateCurrentNED(True, VirtualCurve.XSurvey(VirtualCurve.XSurvey.Count - 1).MD, 0, BitInfo, VirtualCurve.XSurvey, VirtualCurve, True)
                                Canlocate = True
                            End If
                        End If
                    End If
                End If
            End With

            If Canlocate Then
                ' Coordinates scale by 10/200 = 0.05. North maps to X, depth below RefTVDtosubsea
                ' to negative Y and east to negative Z. For example, TVD 1000 with RefTVDtosubsea
                ' 20 gives Y = -980 * 0.05 = -49.
                SetMesh.SetPosition(BitInfo.NS * (10 / 200), ((-BitInfo.TVD + curCurve.RefTVDtosubsea)) * (10 / 200), -BitInfo.EW * (10 / 200))

                ' TFPointer tags are pipe-separated. A 13th field of 0 keeps the pointer at
                ' azimuth 0 and tilts it by inclination only; otherwise, and for every other mesh,
                ' azimuth is applied as well. A non-integer field throws, and the result stays 0.
                If Not SetMesh.Tag Is Nothing AndAlso SetMesh.Tag.ToString.StartsWith("TFPointer|") = True Then
                    Dim listofTag = SetMesh.Tag.Split("|")
                    If listofTag.GetUpperBound(0) >= 12 Then
                        xs = CInt(listofTag(12))
                        If xs = 0 Then
                            SetMesh.SetRotation(0, 0, BitInfo.Inc + 180)
                        Else
                            SetMesh.SetRotation(0, BitInfo.Azm, BitInfo.Inc + 180)
                        End If
                    Else
                        SetMesh.SetRotation(0, BitInfo.Azm, BitInfo.Inc + 180)
                    End If
                Else
                    SetMesh.SetRotation(0, BitInfo.Azm, BitInfo.Inc + 180)
                End If

                ' Reading the rotation back returns the azimuth actually applied, which is 0 for a
                ' zero-flag TFPointer.
                LocateMarker = SetMesh.GetRotation.Y
            Else
                LocateMarker = 0
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "LocateMarker")
            End If
        End Try

    End Function

    ''' <summary>
    ''' Not used in the Field viewer. A pending message-list refresh runs before the redraw checks,
    ''' so messages update even when no marker moves.
    ''' </summary>
    Sub RT_Projections_Markers(Optional ByVal ForceUpdate As Boolean = False)
        If intViewer = TypeUsage.Field Then
            Exit Sub
        End If

        If blnUpdateMessagesBox Then
            Call UpdateMessagesList()
            blnUpdateMessagesBox = False
        End If

        ' Markers are recomputed only when the time log or trajectory changed, or when the caller
        ' forces it.
        If blnUpdateTimeLog = False AndAlso blnUpdateTrajectory = False AndAlso ForceUpdate = False Then
            Exit Sub
        End If

        ' Only the working curve carries the bit, so nothing moves while another curve is
        ' displayed.
        If indexCurrentCurve <> indexWorkCurve Then
            Exit Sub
        End If

        If IsNumeric(txtHoleDepth2.Text) = False OrElse IsNumeric(txtBitDepth2.Text) = False Then
            Exit Sub
        End If
        Try
            '--------------------------------------------------------------------------------------------------
            ' move the bit and TF pointer
            Dim vMD As Double = -9999.95
            Dim vBitDepth As Double = -9999.95

            If IsNumeric(txtHoleDepth2.Text) Then
                vMD = CDbl(txtHoleDepth2.Text)
            End If
            If IsNumeric(txtBitDepth2.Text) Then
                vBitDepth = CDbl(txtBitDepth2.Text)
            End If
            ' -9999.95 is the "no depth" sentinel used throughout; both parsed depths start at it.
            If vMD = -9999.95 Then
                Exit Sub
            End If

            Dim cc As XSurv = CurXSurveys(indexWorkCurve)


            ' This is the last survey station. A curve without a station yet (a new real-time
            ' curve) moves no marker.
            Dim tmpIndex As Integer = cc.XSurvey.Count - 1
            If tmpIndex < 0 Then Exit Sub

            Dim flagSetBitAtTF As Boolean = False
            ' A bit mesh still at X = 0 and Z = 0 is treated as never placed and forces a
            ' placement. A missing Bitmesh throws here and is logged.
            Dim ptX As D3DVECTOR = Bitmesh.GetPosition
            If ptX.X = 0 AndAlso ptX.Z = 0 Then
                flagSetBitAtTF = True
            End If

            ' The previous depths are stored before the work is done, so a failure below is not
            ' retried until a depth changes, UpdateBitAndExtensionProj is set, or the call is
            ' forced.
            If vMD <> PreviousHoleDepth OrElse vBitDepth <> PreviousBitDepth OrElse UpdateBitAndExtensionProj = True OrElse flagSetBitAtTF OrElse ForceUpdate Then

                PreviousHoleDepth = vMD
                PreviousBitDepth = vBitDepth
                UpdateBitAndExtensionProj = False
                With cc

                    ' create projection 1
                    If intViewer = TypeUsage.RTViewer Then
                        ' Projection 1 is always rebuilt. BitProjAutoFlag is 0 once the search log
                        ' has ended or the hole is within the surveys, and 1 beyond the last
                        ' survey. Projection 9 turns on only past the bit-to-sensor distance, the
                        ' same zones LocateMarker uses.
                        If EndSearchLog = True Then
                            TurnOnProjection9 = False
                            ClassProjection.BitProjAutoFlag = 0
                            Call CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)

                        Else
                            If vMD <= .XSurvey(tmpIndex).MD Then
                                TurnOnProjection9 = False
                                ClassProjection.BitProjAutoFlag = 0
                                Call CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)

                            ElseIf vMD - .XSurvey(tmpIndex).MD <= ClassProjection.BittoSensorProj Then
                                TurnOnProjection9 = False
                                ClassProjection.BitProjAutoFlag = 1
                                Call CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)

                            Else
                                'create proj 9
                                TurnOnProjection9 = True
                                ClassProjection.BitProjAutoFlag = 1
                                ' Projection 9 covers the hole beyond the sensor reach. With a
                                ' last survey at 3000, BittoSensorProj 15 and hole depth 3040,
                                ' BitToSensorProj9 = 3040 - 3000 - 15 = 25.
                                BitToSensorProj9 = vMD - .XSurvey(tmpIndex).MD - ClassProjection.BittoSensorProj
                                Call CreateXProjections(1, False, -1000, 0, 0, 0, 0, 0, False, True)
                            End If
                        End If
                    End If

                    ' position the Bit and TF 
                    Dim TFAngle As Single = Locate3DBHAItems(vBitDepth, cc)

                    ' assign the Bit angle
                    If intViewer = TypeUsage.RTViewer Then
                        ' The bit mesh spins by the difference between TFAngle and curBitAngle
                        ' only while the activity reads Drilling or Sliding; any other activity
                        ' leaves its spin as it was.
                        Select Case frm3D.txtActivity2.Text
                            Case "Drilling"
                                If Bitmesh IsNot Nothing Then RotateFromDelta(Bitmesh, TFAngle, curBitAngle)
                            Case "Sliding"
                                If Bitmesh IsNot Nothing Then RotateFromDelta(Bitmesh, TFAngle, curBitAngle)

                        End Select
                    Else
                        Select Case intDrillMode
                            Case 0 ' Surveys
                            Case 1 ' Lateral
                        End Select
                    End If

                    ' update Projections

                    ' update side view projection
                    If blnLookAtTheEnd Then
                        If vMD <= .XSurvey(tmpIndex).MD Then
                            ' The side view is placed at hole depth in HoleInfo with the same
                            ' three-zone choice, separate from the BitInfo scratch the markers
                            ' used.
                            CalculateCurrentNED(True, vMD, 0, HoleInfo, .XSurvey, cc, True)
                        ElseIf vMD - .XSurvey(tmpIndex).MD <= ClassProjection.BittoSensorProj Then
                            CalculateCurrentNED(True, vMD, 0, HoleInfo, curXProjections(1).XSurvey, curXProjections(1), True)
                        Else
                            CalculateCurrentNED(True, vMD, 0, HoleInfo, curXProjections(9).XSurvey, curXProjections(9), True)
                        End If
                    End If

                End With


            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "RT_Projections_Markers")

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Places the survey-tool and bit markers for BitDepth on curCurve and returns the bit angle.
    ''' It returns 0 in the Field viewer, for the sentinel depth, or on an exception.
    ''' </summary>
    Function Locate3DBHAItems(ByVal BitDepth As Double, ByVal curCurve As XSurv) As Single

        If intViewer = TypeUsage.Field Then
            Locate3DBHAItems = 0
            Exit Function
        End If

        If BitDepth = -9999.95 Then
            Locate3DBHAItems = 0
            Exit Function
        End If
        Dim BitAngle As Single = 0
        Try
            ' The tool sits behind the bit by the bit-to-sensor distance. The RT viewer takes it
            ' from ClassProjection.BittoSensorProj, other viewers from DDEnvelope.BittoSurvey; for
            ' example, bit at 3040 with 15 places the tool at 3025.
            If intViewer = TypeUsage.RTViewer Then
                ' locate TF first ( has to after locating Keep distance )
                LocateMarker(BitDepth - ClassProjection.BittoSensorProj, curCurve, SurveyToolMesh, -9999.95)
            Else
                ' locate TF first ( has to after locating Keep distance )
                LocateMarker(BitDepth - frmmodDD.DDEnvelope.BittoSurvey, curCurve, SurveyToolMesh, -9999.95)
            End If

            ' locate the bit
            BitAngle = LocateMarker(BitDepth, curCurve, Bitmesh, -9999.95) + 5

            ' The bit is located last, so BitInfo ends at bit depth. The returned angle is the
            ' bit's Y rotation plus 5, for example 120 gives 125, and 5 when the bit mesh is
            ' missing.
            Locate3DBHAItems = BitAngle

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Locate3DBHAItems")
            End If
            Locate3DBHAItems = 0
        End Try
    End Function
    ''' <summary>
    ''' Restores the slide toolface meshes of the work curve. Meshes named with "GTFPointer|" get
    ''' intGTFPointer, all others intMTFPointer. Returns False in the Field viewer, without a valid
    ''' work curve, or on any exception.
    ''' </summary>
    Function ChangeMaForSlideTFToDefault() As Boolean
        If intViewer = TypeUsage.Field Then
            Return False
        End If
        If indexWorkCurve = -1 OrElse CurXSurveys.IsContain(indexWorkCurve) = False Then
            Return False
        End If
        Try
            Dim dlColor As Color = Color.Gray
            Dim iLeft As Short = SetColorMaterial("SlideTF_" & dlColor.ToArgb, dlColor, -1, -1, -1)

            ' Slide3D is keyed by station MD with exact Double equality, so this loop reaches only
            ' meshes stored under a key equal to some station's MD.
            For j As Integer = 0 To CurXSurveys(indexWorkCurve).XSurvey.Count - 1
                Dim curMD As Double = CurXSurveys(indexWorkCurve).XSurvey(j).MD
                ' Slide3D
                If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(curMD) AndAlso CurXSurveys(indexWorkCurve).Slide3D(curMD) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(curMD).Count > 0 Then
                    Dim i As Integer = CurXSurveys(indexWorkCurve).Slide3D(curMD).Count
                    If i > 0 Then
                        For k As Integer = 0 To i - 1
                            Dim tmpMesh As TVMesh = CurXSurveys(indexWorkCurve).Slide3D(curMD)(k)
                            If tmpMesh IsNot Nothing Then
                                ' to BHA Color
                                Dim tmptag As String = tmpMesh.GetMeshName
                                If tmptag.StartsWith("GTFPointer|") Then
                                    CType(tmpMesh, _TVMesh).SetMaterial(intGTFPointer, -1)
                                Else
                                    CType(tmpMesh, _TVMesh).SetMaterial(intMTFPointer, -1)
                                End If

                            End If

                        Next
                    End If
                End If

            Next
            ' for virtual Slide3D
            If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(-9999.95) AndAlso CurXSurveys(indexWorkCurve).Slide3D(-9999.95) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count > 0 Then
                ' The key -9999.95 holds the slide meshes not tied to any survey station; they get
                ' the same material rule.
                For k As Integer = 0 To CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count - 1
                    Dim tmpMesh As TVMesh = CurXSurveys(indexWorkCurve).Slide3D(-9999.95)(k)
                    If tmpMesh IsNot Nothing Then

                        ' to BHA Color
                        Dim tmpTag As String = tmpMesh.GetMeshName
                        If tmpTag.StartsWith("GTFPointer|") Then
                            CType(tmpMesh, _TVMesh).SetMaterial(intGTFPointer, -1)
                        Else
                            CType(tmpMesh, _TVMesh).SetMaterial(intMTFPointer, -1)
                        End If
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ChangeMaterialForSlideTF")
            End If
            Return False
        End Try
    End Function

End Class
