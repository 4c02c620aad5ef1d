' Recolors and re-lays out the slide/toolface pointer meshes of the working curve, refreshes the
' gauge and tool-confidence textures, applies survey edits made by other users, and maps a role
' number to a name. Pointer meshes live in CurXSurveys(indexWorkCurve).Slide3D, keyed by survey MD
' plus one extra bucket keyed -9999.95. Both slide methods walk the survey stations in order and
' then that extra bucket. Each mesh carries a pipe-delimited Tag whose fields supply its color
' value, position, length and rotation. The real-time methods coordinate through shared flags and
' counters, and reset them in Finally blocks so each queued batch or flagged curve is handled
' once.
Imports HawkEye.Classes
Imports HawkEye.Utilities
Imports System.Windows.Forms.DataVisualization
Imports ShineitProject.NET
Imports Newtonsoft.Json
Imports TrueVision3D
Imports SmartPropertyGrid
Imports HawkEye.NAV
Imports HawkEye.Form_Tree
Imports HawkEye.NAV.EDM
Imports HawkEye.RTData

Partial Public Class Form3D
    Inherits Form

#Region "Slide"
    ''' <summary>
    ''' Colors every pointer mesh from one Tag field chosen by intChannelGradient: 1 uses field 6, 2
    ''' uses field 9, 3 uses field 5 and 5 uses field 10. Any other channel leaves curValue Nothing,
    ''' so no mesh is recolored but True is still returned. It returns False in Field mode, when
    ''' there is no working curve, on a Tag with fewer than six fields, or on an exception.
    ''' </summary>
    Public Function ChangeMatForSlideTFBasedOnValues(minValue As Double, maxValue As Double) As Boolean
        Dim intersectMeshA As TrueVision3D.TVMesh
        Dim Tags() As Object
        Dim intExistColor As Integer
        Dim color As Color
        Dim keyColor As Short
        Dim gradient As Windows.Media.GradientStopCollection
        Dim curValue As Object

        If intViewer = TypeUsage.Field Then Return False

        ' indexWorkCurve is -1 when no curve is selected; the IsContain check keeps the indexer
        ' below from failing on an unknown key.
        If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) Then Return False

        Try
            ' Only Slide3D keys that match a survey station MD are visited here; the -9999.95
            ' bucket is handled after this loop, and any other key is never recolored.
            For i = 0 To CurXSurveys(indexWorkCurve).XSurvey.Count - 1
                Dim md = CurXSurveys(indexWorkCurve).XSurvey(i).MD
                If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(md) Then
                    If CurXSurveys(indexWorkCurve).Slide3D(md) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(md).Count > 0 Then
                        intExistColor = CurXSurveys(indexWorkCurve).Slide3D(md).Count
                        For kk = 0 To intExistColor - 1
                            intersectMeshA = CurXSurveys(indexWorkCurve).Slide3D(md)(kk)
                            If intersectMeshA Is Nothing OrElse intersectMeshA.Tag Is Nothing Then Continue For
                            Tags = intersectMeshA.Tag.Split("|")
                            ' This returns rather than skipping, so one short Tag aborts the whole
                            ' pass. Meshes already visited keep their new colors and later meshes
                            ' keep their old ones.
                            If Tags Is Nothing OrElse Tags.GetUpperBound(0) < 5 Then Return False
                            curValue = Nothing
                            Select Case intChannelGradient
                                Case 1 'SlideF
                                    If Tags.GetUpperBound(0) >= 6 AndAlso IsNumeric(Tags(6)) Then
                                        curValue = Tags(6)
                                    End If
                                Case 2 'ToolF
                                    If Tags.GetUpperBound(0) >= 9 AndAlso IsNumeric(Tags(9)) Then
                                        curValue = Tags(9)
                                    End If
                                Case 3 'Motor Yield
                                    ' No length check is needed because the test above already
                                    ' guarantees that index 5 exists.
                                    If IsNumeric(Tags(5)) Then
                                        curValue = Tags(5)
                                    End If
                                Case 5 'GTF
                                    If Tags.GetUpperBound(0) >= 10 AndAlso IsNumeric(Tags(10)) Then
                                        curValue = Tags(10)
                                    End If
                            End Select
                            ' Values at or below -999.95 are left uncolored. For example, -999.25
                            ' is colored, but -999.95 and -9999 are not. The String field is
                            ' compared to the Double through late binding.
                            If curValue IsNot Nothing AndAlso curValue > -999.95 Then
                                gradient = Nothing
                                color = GetColorFromRange(gradient, minValue, maxValue, curValue)
                                ' The material name is built from the color's ARGB value, so
                                ' meshes with the same color get the same name.
                                keyColor = SetColorMaterial("SlideTF_" & color.ToArgb(), color, -1, -1, -1)
                                intersectMeshA.SetMaterial(keyColor, -1)
                            End If
                        Next
                    End If
                End If
            Next

            ' The extra bucket gets exactly the same treatment as the station meshes.
            ' ReloadTFPointers logs this pass as the virtual curve.
            If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(-9999.95) Then
                If CurXSurveys(indexWorkCurve).Slide3D(-9999.95) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count > 0 Then
                    For kk = 0 To CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count - 1
                        intersectMeshA = CurXSurveys(indexWorkCurve).Slide3D(-9999.95)(kk)
                        If intersectMeshA Is Nothing OrElse intersectMeshA.Tag Is Nothing Then Continue For
                        Tags = intersectMeshA.Tag.Split("|")
                        ' As in the first loop, a short Tag ends the method with False instead of
                        ' skipping that mesh.
                        If Tags Is Nothing OrElse Tags.GetUpperBound(0) < 5 Then Return False
                        curValue = Nothing
                        Select Case intChannelGradient
                            Case 1 'SlideF
                                If Tags.GetUpperBound(0) >= 6 AndAlso IsNumeric(Tags(6)) Then
                                    curValue = Tags(6)
                                End If
                            Case 2 'ToolF
                                If Tags.GetUpperBound(0) >= 9 AndAlso IsNumeric(Tags(9)) Then
                                    curValue = Tags(9)
                                End If
                            Case 3 'Motor Yield
                                If IsNumeric(Tags(5)) Then
                                    curValue = Tags(5)
                                End If
                            Case 5 'GTF
                                If Tags.GetUpperBound(0) >= 10 AndAlso IsNumeric(Tags(10)) Then
                                    curValue = Tags(10)
                                End If
                        End Select
                        If curValue IsNot Nothing AndAlso curValue > -999.95 Then
                            gradient = Nothing
                            color = GetColorFromRange(gradient, minValue, maxValue, curValue)
                            keyColor = SetColorMaterial("SlideTF_" & color.ToArgb(), color, -1, -1, -1)
                            intersectMeshA.SetMaterial(keyColor, -1)
                        End If
                    Next
                End If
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
    ''' <summary>
    ''' Rescales every pointer mesh relative to the survey tool mesh and shows or hides it by
    ''' ShowTFPointers. When SetPosition is True it also moves and rotates each mesh from its Tag.
    ''' It renders once at the end.
    ''' </summary>
    Sub ReloadTFPointers(Optional SetPosition As Boolean = False)
        Dim SlideMesh As TrueVision3D.TVMesh = Nothing
        Try
            If intViewer = TypeUsage.Field Then Exit Sub

            If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) Then Exit Sub

            ' The pointers follow the tool mesh's X scale: their X uses half of it and their Z
            ' uses 0.7 of it.
            Dim scaleFactor As Double = SurveyToolMesh.GetMeshScale().x
            ' needShowLog is never set True in this method, so neither GetTimeSpan call runs.
            Dim needShowLog As Boolean = False
            Dim dtBegin As DateTime = Now

            For i = 0 To CurXSurveys(indexWorkCurve).XSurvey.Count - 1
                Dim md = CurXSurveys(indexWorkCurve).XSurvey(i).MD
                If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(md) Then
                    If CurXSurveys(indexWorkCurve).Slide3D(md) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(md).Count > 0 Then
                        Dim existSlide = CurXSurveys(indexWorkCurve).Slide3D(md).Count
                        If existSlide > 0 Then
                            For s = 0 To existSlide - 1
                                SlideMesh = CurXSurveys(indexWorkCurve).Slide3D(md)(s)
                                ' Unlike the recolor pass, an empty or short Tag only skips that
                                ' mesh, and the others are still processed.
                                If SlideMesh Is Nothing OrElse SlideMesh.Tag Is Nothing OrElse SlideMesh.Tag = "" Then Continue For
                                Dim Tags = SlideMesh.Tag.Split("|")
                                If Tags Is Nothing OrElse Tags.GetUpperBound(0) < 2 Then Continue For
                                If SetPosition Then
                                    ' The mesh is placed at the midpoint of the interval. For
                                    ' example, Tags(1)=1000 and Tags(2)=30 give 1015.
                                    Dim meshPosition As Double = Tags(1) + Tags(2) / 2
                                    LocateMarker(meshPosition, CurXSurveys(indexWorkCurve), SlideMesh, -9999.95)
                                    ' The rotation is -90 minus field 3. For example, 45 gives
                                    ' -135.
                                    If Tags.GetUpperBound(0) >= 3 Then SlideMesh.RotateY(-90 - Tags(3), True)
                                End If
                                ' Height scales with interval length: 30 × 0.05 × 0.4 = 0.6.
                                SlideMesh.ScaleMesh(scaleFactor * 0.5, Tags(2) * 0.05 * 0.4, scaleFactor * 0.7)
                                SlideMesh.Enable(ShowTFPointers)
                            Next
                        End If
                    End If
                End If
            Next
            If needShowLog Then
                GetTimeSpan(dtBegin, "Reload Sile Meshes for Surveys")
            End If

            ' The -9999.95 bucket gets the same scaling, placement and visibility as the station
            ' meshes.
            If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(-9999.95) Then
                If CurXSurveys(indexWorkCurve).Slide3D(-9999.95) IsNot Nothing AndAlso CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count > 0 Then
                    For s = 0 To CurXSurveys(indexWorkCurve).Slide3D(-9999.95).Count - 1
                        SlideMesh = CurXSurveys(indexWorkCurve).Slide3D(-9999.95)(s)
                        If SlideMesh Is Nothing OrElse SlideMesh.Tag Is Nothing OrElse SlideMesh.Tag = "" Then Continue For
                        Dim Tags = SlideMesh.Tag.Split("|")
                        If Tags Is Nothing OrElse Tags.GetUpperBound(0) < 2 Then Continue For
                        If SetPosition Then
                            Dim meshPosition As Double = Tags(1) + Tags(2) / 2
                            LocateMarker(meshPosition, CurXSurveys(indexWorkCurve), SlideMesh, -9999.95)
                            If Tags.GetUpperBound(0) >= 3 Then SlideMesh.RotateY(-90 - Tags(3), True)
                        End If
                        SlideMesh.ScaleMesh(scaleFactor * 0.5, Tags(2) * 0.05 * 0.4, scaleFactor * 0.7)
                        SlideMesh.Enable(ShowTFPointers)
                    Next
                End If
            End If
            If needShowLog Then
                GetTimeSpan(dtBegin, "Reload Sile Meshes for Virtual Curve")
            End If

            ' A single render after all meshes are updated avoids redrawing once per mesh.
            RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "", "")
            ' SlideMesh still holds the last mesh touched, so its Tag identifies the mesh being
            ' processed when the failure occurred.
            If SlideMesh IsNot Nothing Then
                If DebugMode Then
                    MessageBox.Show(SlideMesh.Tag.ToString & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "ReloadTFPointers")
                End If
            Else
                If DebugMode Then
                    MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ReloadTFPointers")
                End If
            End If

        Finally

        End Try
    End Sub
#End Region

#Region "Gauge"
    'Update gauge image
    Public Sub UpdateGaugeImage()
        Try
            ' The gauge mesh is created on the first call only; blnCreateGaugeMesh records that it
            ' exists.
            If Not blnCreateGaugeMesh Then CreateGaugeMesh()
            ' The previous texture is deleted before the image is reloaded under the same name, so
            ' each call picks up the current file at GaugeImagePath.
            TextureFactory.DeleteTexture(GaugeTexture)

            GaugeTexture = TextureFactory.LoadTexture(GaugeImagePath, "GaugeTexture", -1, -1, CONST_TV_COLORKEY.TV_COLORKEY_NO, True, True)
            GaugeMesh.SetTexture(GaugeTexture, 6)
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    'Update Tool Confidence image
    Public Sub UpdateTCImage()
        ' Hiding only disables the mesh and leaves its texture loaded. TCMesh may be Nothing here,
        ' but the show branch assumes it exists.
        If Not ShowTCOn3D Then
            If TCMesh IsNot Nothing Then TCMesh.Enable(False)
        Else
            Try
                TextureFactory.DeleteTexture(TCTexture)
                ' The white color key makes white pixels of the image transparent on the mesh.
                TCTexture = TextureFactory.LoadTexture(TCImagePath, "TCTexture", -1, -1, CONST_TV_COLORKEY.TV_COLORKEY_WHITE, True, True)
                TCMesh.SetTexture(TCTexture, 6)
                TCMesh.Enable(True)
            Catch ex As Exception
                LogException(ex, "", "")
            End Try
        End If
    End Sub
#End Region

#Region "Real Time Event"
    ''' <summary>
    ''' Consumes the batch queued in arrRTChanges, where each column is one change: row 0 is the
    ''' table, row 1 the well id, row 3 the change kind, and row 4 is part of the dedup key. Only
    ''' modified survinfo rows are acted on. ProcessingRTChanges blocks a second pass while one is
    ''' running.
    ''' </summary>
    Public Sub ProcessOtherUserChangedData()
        If intViewer = TypeUsage.Field Then Return

        'Real Time calculate
        If HaveRTChanges AndAlso Not ProcessingRTChanges Then
            Try
                ProcessingRTChanges = True
                ' The loop runs to the array's full second dimension, so unfilled columns are
                ' visited too and match neither Case.
                For i = 0 To arrRTChanges.GetUpperBound(1)
                    Select Case arrRTChanges(0, i)
                        Case "survinfo"
                            'Check process current change
                            Dim blnProcessChanged As Boolean = True
                            Dim intCurve As Integer
                            Dim strStatus As String
                            ' An indProcessChanged of -1 means nothing has been recorded yet, so
                            ' the change is processed.
                            If indProcessChanged = -1 Then
                                blnProcessChanged = True
                            Else
                                'Check if processed
                                For j = 0 To indProcessChanged
                                    If ProcessedEvent(j).StartsWith("survinfo|") Then
                                        ' The dedup key is table|row4|wellId, for example
                                        ' "survinfo|X|12". A change with the same key seen earlier
                                        ' is skipped.
                                        If ProcessedEvent(j) = arrRTChanges(0, i) & "|" & arrRTChanges(4, i) & "|" & arrRTChanges(1, i) Then
                                            blnProcessChanged = False
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            If Not blnProcessChanged Then
                                Continue For
                            End If

                            intCurve = arrRTChanges(3, i)
                            strStatus = ""
                            Select Case intCurve
                                Case 0
                                    strStatus = "added"
                                Case 1
                                    strStatus = "modified"
                                Case 2
                                    strStatus = "deleted"
                            End Select

                            ' Only kind 1 (modified) is applied. Added and deleted changes are
                            ' skipped here, before the inner Try, so they are never recorded in
                            ' ProcessedEvent.
                            If intCurve <> 1 Then
                                Continue For
                            End If

                            Try
                                Dim SurvWellId As Integer = arrRTChanges(1, i)
                                Dim tmpTable As New Dataset_Target
                                ' Constraints are turned off so that loading just the survinfo
                                ' table into the typed dataset does not fail on relations to
                                ' tables that are not loaded.
                                tmpTable.EnforceConstraints = False

                                frm3D.ReadTableDataFromTablesTrack("survinfo", tmpTable, False)

                                Dim survinfo As Dataset_Target.survinfoRow = tmpTable.survinfo.FindByWELL_ID(SurvWellId)
                                If survinfo IsNot Nothing AndAlso Not Convert.IsDBNull(survinfo.Surveys) Then
                                    Dim oldCount = CurXSurveys(CStr(SurvWellId)).XSurvey.Count
                                    ' The stored JSON is deserialized into the existing XSurvey
                                    ' list of that well. The well id must already be a key of
                                    ' CurXSurveys, or the outer handler catches the failure.
                                    Dim newSurveys As Boolean = DeserializeObject(survinfo.Surveys, CurXSurveys(CStr(SurvWellId)).XSurvey)
                                    Dim newCount = CurXSurveys(CStr(SurvWellId)).XSurvey.Count

                                    CurXSurveys(CStr(SurvWellId)).IsModified = True

                                    'Reload surveys - we won't calculate VS
                                    Xsurveycalculation(0, CurXSurveys(CStr(SurvWellId)), CurXSurveys(CStr(SurvWellId)).XSurvey.Count - 1, False, True)

                                    ' Only this well's path is rebuilt.
                                    frm3D.CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, SurvWellId, False, False, False, 0, True)

                                    ' In NAV mode, virtual surveys depend on the edited curve, so
                                    ' the tie-in flag is cleared and they are reset.
                                    If intViewer = TypeUsage.NAV Then
                                        HadTieInForVirtualSurveys = False
                                        ResetVirtualSurveys(False)
                                    End If
                                End If
                            Catch ex As Exception
                                LogException(ex, "", "")
                                If DebugMode Then
                                    MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
                                End If
                            Finally
                                ' The key is recorded even when applying the change failed, so a
                                ' failing change is not retried in later batches.
                                indProcessChanged += 1
                                ProcessedEvent(indProcessChanged) = arrRTChanges(0, i) & "|" & arrRTChanges(4, i) & "|" & arrRTChanges(1, i)
                            End Try
                        Case "targets"
                    End Select
                Next
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then
                    MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ProcessOtherUserChangedData")
                End If
            Finally
                ' The whole batch is discarded and re-created at 11×201, including columns never
                ' reached after an exception. The flags are then cleared so the next batch can
                ' run.
                ReDim arrRTChanges(10, 200)
                ProcessingRTChanges = False
                HaveRTChanges = False
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Applies one curve edit that another user flagged through CurveChangeBySomeOne and
    ''' CurveIDChanged. Ids of 0 or below are ignored.
    ''' </summary>
    Public Sub ApplyChangeForCurve()
        If intViewer = TypeUsage.Field Then Return

        If Not CurveChangeBySomeOne Then Return
        If CurveIDChanged <= 0 Then Return

        ' The flag is cleared before the work starts, and again in Finally, so a failing curve is
        ' not reprocessed on every call.
        CurveChangeBySomeOne = False
        Try
            'Reload surveys - we won't calculate VS
            CurXSurveys(CStr(CurveIDChanged)).IsModified = True
            Xsurveycalculation(0, CurXSurveys(CStr(CurveIDChanged)), CurXSurveys(CStr(CurveIDChanged)).XSurvey.Count - 1, False, True)
            CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, CurveIDChanged, False, False, False, 0, True)

            ' Unlike ProcessOtherUserChangedData, NAV mode here only clears the tie-in flag and
            ' does not call ResetVirtualSurveys.
            If intViewer = TypeUsage.NAV Then
                HadTieInForVirtualSurveys = False
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ApplyChangeForCurve")
            End If
        Finally
            ' With the id set back to -1, later calls stop at the guard above until a new id is
            ' set.
            CurveIDChanged = -1
            CurveChangeBySomeOne = False
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Maps User.Role codes 1 to 6 to display names. Any other code returns an empty string.
    ''' </summary>
    Public Function GetUserRole() As String
        Select Case User.Role
            Case 1
                Return "Admin"
            Case 2
                Return "Well Planner"
            Case 3
                Return "DD"
            Case 4
                Return "Driller"
            Case 5
                Return "Viewer"
            Case 6
                Return "DD&Driller"
            Case Else
                Return ""
        End Select
    End Function
End Class
