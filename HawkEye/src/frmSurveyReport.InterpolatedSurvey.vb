' Builds a resampled copy of the selected curve's survey stations, pushes that copy back to the
' proposal curve on request, and refreshes the survey report with optional formation, casing,
' target and annotation rows. ProcessInterpolateReport reads the two step sizes from the form and
' calls BuildInterpolateSurvey, which fills the shared InterpolateSurvey list and writes it
' through Curve.XSurvey so survey values and the error model are recalculated.
' SurveyReportWithOptions then inserts marker points, sets up/down and left/right values and
' course lengths, and redraws the report. KeepCurve sends InterpolateSurvey to the proposal curve
' and copies it into OriginalSurvey, so the next rebuild starts from the kept result.
Partial Public Class frmSurveyReport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills InterpolateSurvey from InputSurvey in one of three ways. A measured survey with
    ''' DoInterpolate off is copied as it is. The anti-collision path uses one fixed step of
    ''' dblStraight. All other cases use dblStraight or dblCurve depending on the comments on each
    ''' station. Every path ends with the same recalculation through Curve.XSurvey.
    ''' </summary>
    Public Sub BuildInterpolateSurvey(ByVal dblStraight As Double, ByVal dblCurve As Double, ByRef InputSurvey As Surveys.SurveyCollection, ByVal IsAntiCollisionReport As Boolean, DoInterpolate As Boolean)
        Try
            ' The progress form opened here is hidden in Finally, whether the method succeeds or
            ' fails.
            frm3D.OpenfrmProgress("Please wait while HawkEye interpolates the surveys ...", False)
            Dim xScratchLeg As New XSurv
            Dim dblstartingMD As Double
            Dim dblendingMD As Double
            Dim i As Double
            Dim tmpi As Integer
            Dim count As Integer
            Dim cntPercent As Integer

            Dim TmpSurvey As Surveys.Survey
            Dim oSurvey As Surveys.Survey
            Dim lngsurveyNum As Long
            ' Curve.XSurvey is filled from InputSurvey first, so its indexes match InputSurvey's
            ' when comments are merged further down. InterpolateSurvey is then emptied before it
            ' is rebuilt.
            InputSurvey.Copy(Curve.XSurvey)
            InterpolateSurvey.Clear()

            ' InputSurvey must hold at least one station, or the index 0 read throws and the
            ' exception is reported in the Catch block.
            dblstartingMD = InputSurvey(0).MD
            dblendingMD = InputSurvey(InputSurvey.Count - 1).MD
            i = dblstartingMD
            tmpi = 0 'keep index for looking for next surveys in input
            count = 0
            cntPercent = 0

            ' A measured survey that is not to be interpolated keeps its own stations; the
            ' recalculation below still runs on them.
            If (Curve.SurveyType = "SURVEY" AndAlso Not DoInterpolate) Then
                Curve.XSurvey.Copy(InterpolateSurvey)
            ElseIf IsAntiCollisionReport Then
                'just add the first survey 
                Dim oSurvey1 As New Surveys.Survey(InputSurvey(0))
                InterpolateSurvey.Add(oSurvey1)
                ' This starts at the first whole MD at or above the tie-in. For example, 123.4
                ' rounds to 123, which is below the start, so 124 is used; 123.6 rounds straight
                ' to 124.
                i = CInt(dblstartingMD)
                If i < dblstartingMD Then i += 1
                Do While i <= dblendingMD
                    ' xLookforMD is given tmpi, the curve and the target MD. The point at MD i is
                    ' then read from the last station of xScratchcurve.XSurvey.
                    xLookforMD(tmpi, Curve, i, xScratchLeg)

                    oSurvey = New Surveys.Survey(xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1))
                    With oSurvey
                        .Comment = ""
                        GetInterpolatedCov(oSurvey, tmpi, Curve, i)
                    End With


                    'mark every point from the interpolation
                    If InterpolateSurvey.Count >= 1 Then
                        Dim dblPrev As Double = oSurvey.MD
                        Dim dblLast As Double = InterpolateSurvey(InterpolateSurvey.Count - 1).MD
                        ' A point within 0.01 of the last accepted MD is dropped, so the first
                        ' station added above, or a real station inserted on the previous pass, is
                        ' not duplicated.
                        If Math.Abs(oSurvey.MD - InterpolateSurvey(InterpolateSurvey.Count - 1).MD) > 0.01 Then
                            count += 1
                            InterpolateSurvey.Add(oSurvey)

                        End If
                    Else
                        count += 1
                        InterpolateSurvey.Add(oSurvey)

                    End If
                    i = i + dblStraight
                    ' This snaps i to a tenth of the step. With a step of 30, 124 + 30 = 154, and
                    ' 154 / 30 = 5.133 rounds to 5.1, giving 153.
                    i = Math.Round(i / dblStraight, 1, MidpointRounding.AwayFromZero) * dblStraight

                    ' When the step has passed the next input station, that real station is
                    ' inserted so it is never skipped. It is only added if it lies beyond the last
                    ' point already in the list.
                    If i > InputSurvey(tmpi + 1).MD Then
                        TmpSurvey = New Surveys.Survey(InputSurvey(tmpi + 1))
                        With TmpSurvey
                        End With

                        If InterpolateSurvey.Count >= 1 Then
                            If TmpSurvey.MD > InterpolateSurvey(InterpolateSurvey.Count - 1).MD Then
                                count += 1
                                InterpolateSurvey.Add(TmpSurvey)
                            End If
                        Else
                            count += 1
                            InterpolateSurvey.Add(TmpSurvey)
                        End If
                        ' A large step can pass two input stations in one go, so the second one is
                        ' checked as well when it exists.
                        If tmpi + 2 <= InputSurvey.Count - 1 Then
                            If i > InputSurvey(tmpi + 2).MD Then
                                Dim ttmpsurvey As New Surveys.Survey(InputSurvey(tmpi + 2))
                                If ttmpsurvey.MD > InterpolateSurvey(InterpolateSurvey.Count - 1).MD Then
                                    count += 1
                                    InterpolateSurvey.Add(ttmpsurvey)
                                End If
                            End If
                        End If
                    End If

                    ' The counter only changes when a point is added, so the bar can be updated
                    ' more than once at the same count. cntPercent wraps back to 0 after 10, which
                    ' makes the bar cycle from 0 to 100 percent.
                    If count Mod 10 = 0 Then
                        cntPercent += 1
                        If cntPercent > 10 Then cntPercent = 0
                        frm3D.UpdateContentfrmProgress("Please wait while HawkEye interpolates the surveys ...", cntPercent * 10)
                    End If

                Loop
                ' If the loop stopped short of the last input MD, the last input station is added
                ' so the result ends exactly at total depth.
                If Math.Abs(dblendingMD - InterpolateSurvey(InterpolateSurvey.Count - 1).MD) > 0.001 Then
                    Dim TmpSurvey2 As New Surveys.Survey(InputSurvey(InputSurvey.Count - 1))
                    With TmpSurvey2
                        .Comment = ""
                        .Count = InputSurvey.Count + 1
                        .SubSea = TmpSurvey2.TVD - Curve.RefTVDtosubsea
                    End With
                    InterpolateSurvey.Add(TmpSurvey2)

                End If

            Else
                ' ERGHOSTEP holds the step currently in use. It starts at 100 but is always set
                ' again before any point is generated.
                Dim blnPBHL As Boolean = False
                Dim ERGHOSTEP As Single = 100
                Dim xScrisholdertemp As New Surveys.SurveyCollection
                InputSurvey.Copy(xScrisholdertemp)
                ' AutoComment works on a copy, so InputSurvey itself keeps its original comments.
                Call AutoComment(xScrisholdertemp, True, Curve.Rkb, Curve.RefTVDtosubsea, Curve.IndexCurveType, False, 1)

                ' Comments on the curve's stations take priority over automatic ones, but only
                ' where the automatic copy left that station blank.
                For i1 As Integer = 0 To Curve.XSurvey.Count - 1
                    If Not IsDBNull(Curve.XSurvey.Item(i1).Comment) AndAlso Trim(Curve.XSurvey.Item(i1).Comment) <> "" Then
                        If IsDBNull(xScrisholdertemp.Item(i1).Comment) OrElse Trim(xScrisholdertemp.Item(i1).Comment) = "" Then
                            xScrisholdertemp.Item(i1).Comment = Curve.XSurvey.Item(i1).Comment
                        End If
                    End If
                Next


                i = InputSurvey.Item(0).MD

                Dim iwork As Integer = 0

                ' Only stations with a non-blank comment act as breakpoints. Stations without
                ' comments are never added directly; the result only covers them through
                ' interpolated points.
                For i11 As Integer = 1 To xScrisholdertemp.Count - 1
                    ' Stations behind the current MD have already been covered by an earlier step
                    ' and are skipped.
                    If xScrisholdertemp.Item(i11).MD < i Then Continue For
                    'if more than this point, use it
                    Dim strComment As String
                    If Not IsDBNull(xScrisholdertemp.Item(i11).Comment) AndAlso Trim(xScrisholdertemp.Item(i11).Comment) <> "" Then
                        'only change the step if special survey
                        strComment = Trim(xScrisholdertemp.Item(i11).Comment)

                        ' The step chosen here applies to the stretch that leads up to this
                        ' station. A "Begin Hold" station therefore closes a curved section, so
                        ' the curve step is used.
                        If strComment.StartsWith("Begin Hold") Then
                            'set ergho back to standard because can only be either Curve or Straight
                            ERGHOSTEP = dblCurve

                        ElseIf strComment.Contains("PBHL") OrElse strComment.Contains("EOP") Then 'make sure it's at strict target, else does not count as PBHL point anymore

                            ' A DLS that rounds to 0.0 at one decimal counts as straight. For
                            ' example, 0.04 gives the straight step and 0.06 gives the curve step.
                            If Math.Round(xScrisholdertemp.Item(i11).DLS, 1) < 0.05 Then
                                ERGHOSTEP = dblStraight
                            Else
                                ERGHOSTEP = dblCurve
                            End If

                        Else
                            'special cases and come back from special points
                            'if it is a vertical or but the preceeding point is vertical, then it is a hold

                            If Math.Round(xScrisholdertemp.Item(i11 - 1).DLS, 3) = 0 Then
                                ' For any other commented station, the leg is treated as straight
                                ' when the station before it has a DLS of zero to three decimals,
                                ' or when that station begins a hold.
                                ERGHOSTEP = dblStraight
                            Else
                                If Not IsDBNull(xScrisholdertemp.Item(i11 - 1).Comment) AndAlso Trim(xScrisholdertemp.Item(i11 - 1).Comment).StartsWith("Begin Hold") Then
                                    ERGHOSTEP = dblStraight
                                Else
                                    ERGHOSTEP = dblCurve
                                End If

                            End If
                        End If
                        ' Points are generated strictly below the station's MD, because the
                        ' station itself is added after the loop.
                        dblendingMD = xScrisholdertemp.Item(i11).MD
                        Do While i < dblendingMD
                            xLookforMD(tmpi, Curve, i, xScratchLeg)
                            Dim newsurvey As New Surveys.Survey(xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1))
                            With newsurvey
                                ' Count numbers the stations in order starting from 1. SubSea is
                                ' worked out from the interpolated TVD and the curve's sub-sea
                                ' reference.
                                .Count = InterpolateSurvey.Count + 1
                                .SubSea = newsurvey.TVD - Curve.RefTVDtosubsea
                                GetInterpolatedCov(newsurvey, tmpi, Curve, i)
                            End With
                            count += 1
                            InterpolateSurvey.Add(newsurvey)

                            i = i + ERGHOSTEP
                            'special case
                            If Curve.XSurvey.Item(tmpi).Type <> Curve.XSurvey.Item(tmpi + 1).Type Then
                                ' Where the curve's station type changes between tmpi and tmpi+1
                                ' and the step has gone past that boundary, i is pulled back to
                                ' the boundary. The curve's own station is inserted there so the
                                ' change of type is kept exactly.
                                If i > Curve.XSurvey.Item(tmpi + 1).MD Then
                                    'if i is beyond the start od the new ergho segment, make it the same as the start
                                    i = Curve.XSurvey.Item(tmpi + 1).MD
                                    Dim xcursurvey As New Surveys.Survey(Curve.XSurvey.Item(tmpi + 1))
                                    With xcursurvey
                                        .Count = InterpolateSurvey.Count + 1
                                        .SubSea = xcursurvey.TVD - Curve.RefTVDtosubsea
                                    End With
                                    count += 1
                                    InterpolateSurvey.Add(xcursurvey)
                                    ' After the boundary station is inserted, i moves one step
                                    ' past it so that the next loop pass does not produce it
                                    ' again.
                                    i = i + ERGHOSTEP
                                End If
                            End If

                            If count Mod 10 = 0 Then
                                cntPercent += 1
                                If cntPercent > 10 Then cntPercent = 0
                                frm3D.UpdateContentfrmProgress("Please wait while HawkEye interpolates the surveys ...", cntPercent * 10)
                            End If
                        Loop ' while loop

                        'now at a special point = next use the general loop
                        Dim prevMD As Double = InputSurvey.Item(i11).MD
                        ' The commented station is copied from InputSurvey, so the stored input
                        ' values are used and not an interpolated point.
                        Dim SpecialSurvey As New Surveys.Survey(InputSurvey.Item(i11))
                        With SpecialSurvey
                            .Count = InterpolateSurvey.Count + 1
                            .SubSea = SpecialSurvey.TVD - Curve.RefTVDtosubsea 'calculated leg anyway
                        End With
                        ' For projections, the comment comes from the auto-commented copy, so
                        ' generated labels appear in the report.
                        If Curve.SurveyType = "PROJECTION" Then SpecialSurvey.Comment = xScrisholdertemp.Item(i11).Comment
                        ' i - ERGHOSTEP is the MD of the last point the loop produced. If that
                        ' matches the station's MD, the station is already in the list and is not
                        ' added again.
                        Dim DDMD As Double = Math.Abs(prevMD - (i - ERGHOSTEP))
                        If DDMD < 0.0001 Then
                        Else
                            InterpolateSurvey.Add(SpecialSurvey)
                        End If

                        ' A "PBHL @ " station ends the interpolation, so any input stations after
                        ' it are not carried over.
                        If strComment.StartsWith("PBHL @ ") Then
                            'stop conditions
                            Exit For
                        ElseIf strComment.StartsWith("Begin Hold") Then
                            'look for next survey that is not a hold and that it does not go past
                            ERGHOSTEP = dblStraight
                            ' This finds the next commented station. If a full step from here
                            ' would pass it, the step is set to 0 and prevMD jumps to that
                            ' station, so the next pass starts right at it.
                            For i12 As Integer = i11 + 1 To xScrisholdertemp.Count - 1
                                If Not IsDBNull(xScrisholdertemp(i12).Comment) AndAlso Trim(xScrisholdertemp(i12).Comment) <> "" Then
                                    If prevMD + ERGHOSTEP > xScrisholdertemp.Item(i12).MD Then
                                        ERGHOSTEP = 0
                                        prevMD = xScrisholdertemp.Item(i12).MD
                                    End If
                                    Exit For
                                End If
                            Next
                        Else
                            ERGHOSTEP = dblCurve
                            For i13 As Integer = i11 + 1 To xScrisholdertemp.Count - 1
                                If Not IsDBNull(xScrisholdertemp(i13).Comment) AndAlso Trim(xScrisholdertemp(i13).Comment) <> "" Then
                                    If prevMD + ERGHOSTEP > xScrisholdertemp.Item(i13).MD Then
                                        ERGHOSTEP = 0
                                        prevMD = xScrisholdertemp.Item(i13).MD
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        ' i resumes from the station just handled or, when the step was set to 0,
                        ' from the next commented station.
                        i = prevMD + ERGHOSTEP
                    End If 'found comments

                Next
            End If


            'copy current or original data to curve
            InterpolateSurvey.Copy(Curve.XSurvey)

            lngsurveyNum = 0
            ' The rebuilt list is written into Curve.XSurvey so survey values can be recalculated
            ' from station 0 through the last one. The error model is then computed on those
            ' recalculated positions.
            Xsurveycalculation(lngsurveyNum, Curve, Curve.XSurvey.Count - 1, False, True)

            'calculate error model
            CalculateErrorModel(Curve)

            ' The recalculated stations and error values are copied back into InterpolateSurvey,
            ' which the report and KeepCurve read from.
            Curve.XSurvey.Copy(InterpolateSurvey)


        Catch ex As Exception
            ' Errors are shown, with the stack trace in debug mode. Finally hides the progress form
            ' either way.
            If GeneralModule.DebugMode Then
                ' Errors are shown, with the stack trace in debug mode.
                MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace)
            Else
                MessageBox.Show(ex.Message)
            End If
        Finally
            frm3D.SetInvisiblefrmProgress()

        End Try
    End Sub
    ''' <summary>
    ''' Sends InterpolateSurvey to the proposal curve with the same SurveyID. It then reloads that
    ''' curve's inputs, annotations, comment meshes and grids so the 3D view matches the new
    ''' stations.
    ''' </summary>
    Public Sub KeepCurve()
        Dim surveyID As Integer = CInt(Curve.SurveyID)
        ' The curve is flagged as modified before its stations are replaced, so the change is
        ' recorded as unsaved.
        CurXSurveys(CStr(surveyID)).IsModified = True
        frm3D.FillProposalCurveFromInterpolate(surveyID, InterpolateSurvey, "")
        frm3D.GetInputFromWinsurv3D_UsingXSurv(CInt(CurProject.Project_ID), surveyID, False, True, False, True, False)
        frm3D.SaveAnnotationForCurvesTable()
        frm3D.LoadAnnotationsForProject()
        frm3D.OnOfCurveCommentMeshes(surveyID, True, False)

        frm3D.FillGrids(surveyID)

        ' OriginalSurvey is overwritten last, so later rebuilds in this form start from the curve
        ' that was kept.
        InterpolateSurvey.Copy(OriginalSurvey)
        MessageBox.Show("Successfully copied the interpolated curve to the selected proposal curve.")
    End Sub
    ''' <summary>
    ''' Rebuilds InterpolateSurvey from OriginalSurvey only when RebuildCurve is True. The report is
    ''' refreshed in every case, and any error is shown in a message.
    ''' </summary>
    Public Sub ProcessInterpolateReport(ByVal RebuildCurve As Boolean)
        Try
            If RebuildCurve Then
                ' Each increment must be numeric and still above zero after rounding to two
                ' decimals. Otherwise it falls back to 100 when LENUNIT is set, or to 30 when it
                ' is not. For example, "0.004" rounds to 0 and takes the default.
                Dim dblStraight As Single = CSng(If(IsNumeric(txtIncrement.Text) AndAlso Math.Round(CSng(txtIncrement.Text), 2) > 0, Math.Round(CSng(txtIncrement.Text), 2), If(LENUNIT, 100, 30)))
                Dim dblCurve As Single = CSng(If(IsNumeric(txtIncrementCurve.Text) AndAlso Math.Round(CSng(txtIncrementCurve.Text), 2) > 0, Math.Round(CSng(txtIncrementCurve.Text), 2), If(LENUNIT, 100, 30)))
                ' The anti-collision path is not used here, and interpolation is forced even for
                ' measured surveys.
                BuildInterpolateSurvey(dblStraight, dblCurve, OriginalSurvey, False, True)
                ResetCmbMD()
                ' The MD picker is reset and INITSURV is cleared after a rebuild, because the
                ' station list has changed.
                INITSURV = 0
            End If
            ' Errors here are shown in a message.
            SurveyReportWithOptions()
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Adds marker points to the curve for each option that is checked, using
    ''' InterPolateSurveysFromList. Each source builds entries of the form "value,|marker text",
    ''' with its own prefix after the bar. For measured surveys it then sets up/down and left/right
    ''' values, recomputes course lengths and redraws the report.
    ''' </summary>
    Public Sub SurveyReportWithOptions()


        If (chkWithLith.Checked OrElse chkWithCasing.Checked OrElse chkWithTarget.Checked) OrElse chkWith3DAnno.Checked Then

            Dim SurveyID As Integer = CInt(Curve.SurveyID)
            ' Each source reuses this buffer with room for 1001 entries. It is then trimmed to the
            ' number of entries actually filled.
            Dim AddStrArray(1000) As String


            'lith
            If chkWithLith.Checked Then
                Dim dblStartMD As Double = CDbl(cmbMD.Text)
                Dim dblEndMD As Double = OriginalSurvey.Item(OriginalSurvey.Count - 1).MD
                DataSet_Target.EnforceConstraints = False
                TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
                TblWellpathFormationTableAdapter.ClearBeforeFill = True
                TblWellpathFormationTableAdapter.FillByWellID_Eu(DataSet_Target.tblWellpathFormation, SurveyID)

                Dim cntLith As Integer = DataSet_Target.tblWellpathFormation.Rows.Count
                If cntLith > 0 Then

                    ' A value of -999.99 means no lith direction has been set yet. In that case
                    ' the first formation row's dip direction is used.
                    If CurXSurveys(CStr(SurveyID)).LithDirection = -999.99 Then
                        CurXSurveys(CStr(SurveyID)).LithDirection = CDbl(DataSet_Target.tblWellpathFormation.Rows(0).Item("Dip_Direction"))
                    End If
                    For i As Integer = 0 To cntLith - 1
                        With DataSet_Target.tblWellpathFormation.Rows(i)
                            If IsDBNull(.Item("Lith_Type")) Then
                                .Item("Lith_Type") = "Euclidian"
                            End If
                        End With
                    Next
                    TblWellpathFormationTableAdapter.Update(DataSet_Target.tblWellpathFormation)

                    With DataSet_Target
                        If .tblWellpathFormation.Rows.Count > 0 Then
                            AddStrArray = New String(1000) {}


                            For ii As Integer = 0 To .tblWellpathFormation.Rows.Count - 1
                                With .tblWellpathFormation.Rows(ii)
                                    ' Formation tops are shifted by the project's TVD-to-MSL
                                    ' reference and passed as TVD positions. A row with a null Top
                                    ' leaves its entry as Nothing.
                                    If Not IsDBNull(.Item("Top")) Then AddStrArray(ii) = CStr(.Item("Top") + CurProject.RefTVDToMSL & ",|% " & .Item("Description"))
                                End With
                            Next ii

                            'get the actual number of lith
                            ReDim Preserve AddStrArray(.tblWellpathFormation.Rows.Count - 1)

                            InterPolateSurveysFromList(AddStrArray, "TVD", Curve, True)
                        End If
                    End With
                End If
            End If
            If chkWithCasing.Checked Then
                'casing
                If curXCasings(CStr(SurveyID)).XSurvey.Count > 0 Then

                    AddStrArray = New String(1000) {}
                    Dim cnt As Integer = -1

                    For ii As Integer = 0 To curXCasings(CStr(SurveyID)).XSurvey.Count - 1
                        With curXCasings(CStr(SurveyID)).XSurvey.Item(ii)
                            ' Only casing items whose Type converts to 1 become markers, labelled
                            ' with their LatitudeDMS text.
                            If CDbl(.Type) = 1.0R Then
                                cnt += 1
                                AddStrArray(cnt) = CStr(.MD) & ",|& Casing " & .LatitudeDMS
                            End If
                        End With
                    Next ii
                    'get the actual number of casings
                    ReDim Preserve AddStrArray(cnt)
                    ' If nothing matched, cnt stays at -1, and ReDim Preserve to -1 leaves an
                    ' empty array.
                    InterPolateSurveysFromList(AddStrArray, "MD", Curve, True)
                End If
            End If

            If chkWithTarget.Checked Then
                ProcessInterpolatedTargets()
            End If
            'check annotation table
            If chkWith3DAnno.Checked Then


                If frm3D.DataSet_Target.AnnotationForCurves.Rows.Count > 0 Then

                    AddStrArray = New String(1000) {}
                    Dim cnt As Integer = -1

                    For ii As Integer = 0 To frm3D.DataSet_Target.AnnotationForCurves.Rows.Count - 1
                        With frm3D.DataSet_Target.AnnotationForCurves.Rows(ii)
                            ' An annotation is used only if it belongs to this well, has
                            ' RealAnnotation set to 1 and has no error on its first column.
                            If .Item("WellID") = Curve.Well_ID AndAlso .Item("RealAnnotation") = 1 AndAlso .GetColumnError(0) = "" Then
                                cnt += 1
                                AddStrArray(cnt) = .Item("MD") & ",|`" & .Item("Content")
                            End If
                        End With
                    Next ii
                    'get the actual number of comments
                    ReDim Preserve AddStrArray(cnt)
                    InterPolateSurveysFromList(AddStrArray, "MD", Curve, True)
                End If
            End If

        End If


        If Curve.SurveyType = "SURVEY" Then
            ' Proximity values are computed only when the report's column list includes the
            ' left/right or up/down column names, each with a trailing space.
            If ListBox2.Items.Contains(strLREW + " ") Or ListBox2.Items.Contains(strUDNS + " ") Then
                blnHaveUDorLR = True
            Else
                blnHaveUDorLR = False
            End If
            ' Up/down and left/right are computed against the proposal curve only when one is
            ' selected (index above 0). Otherwise every station gets the -999999.999999 sentinel.
            If blnHaveUDorLR And indexProposalCurve > 0 Then
                'calculate the proximities
                For ii As Integer = 0 To Curve.XSurvey.Count - 1
                    Call CalculateUDLRForSurvey(CInt(Curve.Well_ID), indexProposalCurve, ii, Curve)
                Next
            Else
                For ii As Integer = 0 To Curve.XSurvey.Count - 1
                    With Curve.XSurvey.Item(ii)
                        .Upordown = -999999.999999
                        .LeftorRight = -999999.999999
                    End With
                Next
            End If
        End If

        If Not Curve Is Nothing Then
            If Curve.XSurvey.Count > 1 Then
                ' Course length is recalculated as the MD change from the previous station,
                ' because inserted markers change the spacing. The first station keeps its
                ' existing value.
                For jj As Integer = 1 To Curve.XSurvey.Count - 1
                    With Curve.XSurvey.Item(jj)
                        .CourseLength = .MD - Curve.XSurvey.Item(jj - 1).MD
                    End With
                Next
            End If
        End If

        ' The report is redrawn last, after all inserted points and computed values are in place.
        RefreshReport()

    End Sub


End Class
