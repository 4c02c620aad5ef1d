' Groups real-time toolface stations into slide segments, draws each segment as a 3D pointer mesh
' along the well path, and stores the raw stations as JSON in SQL. Create3DSlideFromList appends
' one backtick-separated tag per slide to a list. CreateSlideMeshForSurvey later parses that list,
' destroys the meshes already held for the same end-survey key and calls BuildSlideMesh once per
' tag. The tag field order and the pipe-joined channel order are a shared contract: BuildSlideMesh
' reads the GTF and bad-TF flags by their position.
Imports System.Math

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Private Angle As Single

    ''' <summary>
    ''' Walks the stations in order and keeps extending a slide while each toolface stays within
    ''' DeltaTFToAddNewSlide of the slide's first toolface and the depth stays within MaxLenSlide of
    ''' its start. With a 15° threshold and stations MD 100/101/102/103 at TF 10/12/40/42, station
    ''' 102 breaks the run. That emits a tag of start 100.00 and length 1.00, then seeds a new slide
    ''' at 102. The loop ends with that slide open, so the tail step adds a second tag at 102.00
    ''' with length 1.00.
    ''' </summary>
    Sub Create3DSlideFromList(ByRef SlideTag As List(Of String), outList As List(Of RTSlideStation), IsSliding As Boolean)
        ' Reentrancy guard; the Finally block clears it so an exception cannot leave later calls
        ' blocked.
        If Processing3DSlideRT Then Return
        Processing3DSlideRT = True

        Try
            Dim CountSlide As Integer = -1
            Dim StartIndex As Integer = -1
            If outList IsNot Nothing Then
                If outList.Count > 1 Then
                    Dim StartSlide As Boolean = False
                    ' The sentinel is only matched before the first station, so the branch below
                    ' seeds the very first slide once; later slides are seeded in the Else branch.
                    Dim StartSlideDepth As Double = -9999.9999
                    Dim EndSlideDepth As Double = 0.0
                    Dim lastMD As Single
                    Dim CurMD As Double
                    Dim CurTF As Double
                    Dim DeltaTF As Double

                    Dim CurrentTF As Double = 0.0
                    Dim PointOnSlide As Integer = 0
                    For i As Integer = 0 To outList.Count - 1
                        CurMD = outList(i).MD
                        CurTF = outList(i).TF


                        ' After a break, this only resets PointOnSlide. The breaking station is
                        ' the new slide's start depth and toolface, but it is not counted as a
                        ' point, because the Else branch already consumed it.
                        If StartSlide = False Then
                            StartSlide = True
                            PointOnSlide = 0
                            If StartSlideDepth = -9999.9999 Then
                                StartSlideDepth = CurMD
                                lastMD = CurMD
                                CurrentTF = CurTF
                                StartIndex = i
                            End If
                        End If
                        If StartSlide Then
                            DeltaTF = calculateDifferenceBetweenAngles(CurrentTF, CurTF)

                            If Abs(DeltaTF) <= DeltaTFToAddNewSlide AndAlso Abs(CurMD - StartSlideDepth) <= MaxLenSlide Then
                                EndSlideDepth = CurMD
                                ' Feeds the toolface and the depth step since the last accepted
                                ' station into the accumulator that GetAvgTFOAndReset later
                                ' drains. The first station of the list contributes a zero-length
                                ' step.
                                UpdateTotalVector(CurTF, EndSlideDepth - lastMD)
                                lastMD = EndSlideDepth
                                PointOnSlide += 1
                            Else
                                ' A tag is written only if the slide gathered at least one point.
                                ' Its channel values come from station i, which is the first
                                ' station outside the slide, not from the slide's start.
                                If PointOnSlide > 0 Then
                                    CountSlide += 1
                                    Dim avgCurAngleAndReset As Double = GetAvgTFOAndReset()
                                    Dim strChannel As String = ""
                                    With outList(i)
                                        strChannel = .FlowRate & "|" & .ROP & "|" & .WOB & "|" & .SPP & "|" & .RPM & "|" & .DiffPress & "|" & .Torque & "|" & .SlideTime & "|" & .IsGTF & "|" & .Hookload & "|" & .HasBadTF
                                    End With
                                    If SlideTag Is Nothing Then SlideTag = New List(Of String)
                                    ' Tag fields are: literal, start MD, length, averaged angle,
                                    ' then 11 pipe-joined channels with IsGTF at index 8 and
                                    ' HasBadTF at index 10. CreateSlideMeshForSurvey and
                                    ' BuildSlideMesh read these fields by index.
                                    Dim NewTag As String = "TFPointer`" & Format(StartSlideDepth, "0.00") & "`" & Format(EndSlideDepth - StartSlideDepth, "0.00") & "`" & Format(avgCurAngleAndReset, "0.00") & "`" & strChannel
                                    SlideTag.Add(NewTag)

                                    PointOnSlide = 0
                                End If
                                StartSlide = False
                                StartSlideDepth = CurMD
                                lastMD = CurMD
                                CurrentTF = CurTF
                                StartIndex = i
                            End If
                        End If
                    Next

                    ' Handles the slide still open when the loop ends. It is tagged only if the
                    ' previous tag ended (start plus length) before this slide's start. If no tag
                    ' exists yet, as when no station ever broke a slide, the accumulator is only
                    ' reset and nothing is added.
                    If PointOnSlide > 0 Then
                        If SlideTag IsNot Nothing AndAlso SlideTag.Count > 0 AndAlso SlideTag(SlideTag.Count - 1) IsNot Nothing Then
                            Dim split() As String = SlideTag(SlideTag.Count - 1).Split("`")
                            Dim param As Double = CDbl(split(1)) + CDbl(split(2))
                            If split IsNot Nothing AndAlso param < StartSlideDepth Then
                                Dim avgCurAngleAndReset As Double = GetAvgTFOAndReset()
                                Dim strChannel As String = ""
                                ' The tail slide takes its channels from its own start station,
                                ' and only this path widens the min/max ranges.
                                With outList(StartIndex)
                                    strChannel = .FlowRate & "|" & .ROP & "|" & .WOB & "|" & .SPP & "|" & .RPM & "|" & .DiffPress & "|" & .Torque & "|" & .SlideTime & "|" & .IsGTF & "|" & .Hookload & "|" & .HasBadTF
                                    GetMinMaxChannelSlide(outList(StartIndex))
                                End With

                                If SlideTag Is Nothing Then SlideTag = New List(Of String)
                                Dim NewTag As String = "TFPointer`" & Format(StartSlideDepth, "0.00") & "`" & Format(EndSlideDepth - StartSlideDepth, "0.00") & "`" & Format(avgCurAngleAndReset, "0.00") & "`" & strChannel
                                SlideTag.Add(NewTag)
                            Else
                                GetAvgTFOAndReset()
                            End If
                        Else
                            GetAvgTFOAndReset()
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Create3DSlideFromList")
        Finally
            Processing3DSlideRT = False
        End Try
    End Sub

    ''' <summary>
    ''' Widens the form-level min/max for five channels. The -9999.95 value is skipped so it never
    ''' becomes a minimum.
    ''' </summary>
    Sub GetMinMaxChannelSlide(SlideStation As RTSlideStation)
        Try
            With SlideStation
                If .WOB <> -9999.95 Then MinWOB = Min(MinWOB, .WOB)
                If .WOB <> -9999.95 Then MaxWOB = Max(MaxWOB, .WOB)
                If .DiffPress <> -9999.95 Then MinDiffPress = Min(MinDiffPress, .DiffPress)
                If .DiffPress <> -9999.95 Then MaxDiffPress = Max(MaxDiffPress, .DiffPress)
                If .ROP <> -9999.95 Then MinROP = Min(MinROP, .ROP)
                If .ROP <> -9999.95 Then MaxROP = Max(MaxROP, .ROP)
                If .FlowRate <> -9999.95 Then MinFlowrate = Min(MinFlowrate, .FlowRate)
                If .FlowRate <> -9999.95 Then MaxFlowrate = Max(MaxFlowrate, .FlowRate)
                If .Torque <> -9999.95 Then MinTorque = Min(MinTorque, .Torque)
                If .Torque <> -9999.95 Then MaxTorque = Max(MaxTorque, .Torque)
            End With
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetMinMaxChannelSlide")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the pointer meshes for one end-survey key from a tag list produced by
    ''' Create3DSlideFromList. When a tag's depth is numeric, it must be below MaxDepthOfVC for the
    ''' tag to get a mesh.
    ''' </summary>
    Sub CreateSlideMeshForSurvey(RTSlide3DTag As List(Of String), dblEndSurvey As Double)
        Dim startTime As Date = Now
        Try
            If RTSlide3DTag Is Nothing Then Return
            Dim strSlideTag As String
            If dblEndSurvey = -9999.95 Then
                strSlideTag = ""
            End If

            Dim ListMesh As New List(Of TrueVision3D.TVMesh)

            ' Slide3D maps an end-survey depth to its meshes; a new key gets an empty list
            ' registered up front.
            If CurXSurveys(indexWorkCurve).Slide3D.ContainsKey(dblEndSurvey) Then
                ListMesh = CurXSurveys(indexWorkCurve).Slide3D(dblEndSurvey)
            Else
                CurXSurveys(indexWorkCurve).Slide3D.Add(dblEndSurvey, ListMesh)
            End If
            If ListMesh Is Nothing Then ListMesh = New List(Of TrueVision3D.TVMesh)

            ' Destroys the previous meshes from the last index down, so each RemoveAt leaves the
            ' indices still to be visited unchanged.
            If CurXSurveys(indexWorkCurve).Slide3D(dblEndSurvey).Count > 0 Then
                Dim mesh As TrueVision3D.TVMesh
                For i As Integer = ListMesh.Count - 1 To 0 Step -1
                    mesh = ListMesh(i)
                    TrueVision3D_Stuffs.TVGlobalsForForm3D.DestroyMesh(mesh)
                    mesh = Nothing
                    ListMesh.RemoveAt(i)
                Next
            End If

            For i As Integer = 0 To RTSlide3DTag.Count - 1
                Dim split() As String = RTSlide3DTag(i).Split("`")
                If IsNumeric(split(1)) AndAlso CDbl(split(1)) < MaxDepthOfVC Then
                    ListMesh.Add(BuildSlideMesh(CDbl(split(1)), CDbl(split(2)), CDbl(split(3)), split(4)))
                End If
            Next
            CurXSurveys(indexWorkCurve).Slide3D(dblEndSurvey) = ListMesh

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CreateSlideMeshForSurvey")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a pointer mesh for one slide, reusing a mesh already registered under "TFPointer|MD"
    ''' or else duplicating a template chosen by the slide's flags. It then positions, scales and
    ''' rotates the mesh along the current curve.
    ''' </summary>
    Function BuildSlideMesh(MD As Double, Length As Double, Angle As Double, ExtraInfo As String) As TrueVision3D.TVMesh
        Dim mesh As TrueVision3D.TVMesh = Nothing
        ' The Field viewer gets no pointer meshes.
        If intViewer = TypeUsage.Field Then
            Return Nothing
        End If

        Dim scaleSC As Double = 0.25
        Try
            mesh = TrueVision3D_Stuffs.TVGlobalsForForm3D.GetMesh("TFPointer|" & Format(MD, "0.00"))
            If mesh IsNot Nothing Then
                Dim stest As String = ""
            Else
                Dim split() As String = ExtraInfo.Split("|")
                Dim IsSliding As Integer = 1
                Dim IsMTF As Boolean = False
                ' Index 8 is the IsGTF channel; a zero there selects the MTF template. A channel
                ' string with fewer than nine fields defaults to the GTF template.
                If split.GetUpperBound(0) >= 8 Then
                    If CDbl(split(8)) = 0 Then
                        IsSliding = 0
                    End If
                Else
                    IsSliding = 1
                End If
                ' Index 10 is the HasBadTF channel; when it is true, the InvalidTF template wins
                ' in both branches.
                If split.GetUpperBound(0) >= 10 Then
                    IsMTF = CBool(split(10))
                End If

                If IsSliding = 1 Then
                    If Not IsMTF Then
                        mesh = GTFStation.DuplicateMesh("GTFPointer|" & Format(MD, "0.00"))
                    Else
                        mesh = InvalidTFStation.DuplicateMesh("InvalidTFPointer|" & Format(MD, "0.00"))

                    End If
                Else
                    If Not IsMTF Then
                        mesh = MTFStation.DuplicateMesh("MTFPointer|" & Format(MD, "0.00"))
                    Else
                        mesh = InvalidTFStation.DuplicateMesh("InvalidTFPointer|" & Format(MD, "0.00"))

                    End If
                End If
            End If
            If mesh IsNot Nothing Then

                ' The mesh tag repeats the slide data with pipes instead of backticks, keyed by MD
                ' to two decimals.
                mesh.Tag = ("TFPointer|" & Format(MD, "0.00") & "|" & Format(Length, "0.00") & "|" & Format(Angle, "0.00") & "|" & ExtraInfo)
                mesh.SetPosition(0, 0, 0)
                mesh.ScaleMesh(scaleSC, scaleSC, scaleSC)
                mesh.SetRotation(0, 0, 180)
                mesh.Enable(True)

                Dim scLocSurveyTool As Double
                scLocSurveyTool = SurveyToolMesh.GetMeshScale().x

                ' Places the marker at the slide's midpoint: MD 100 with Length 30 is located at
                ' 115.
                Dim result = LocateMarker(MD + Length / 2, CurXSurveys(indexWorkCurve), mesh, MD)
                ' Width follows half the survey tool's scale, while the length axis is Length ×
                ' 0.02, so a 30-unit slide gets 0.6.
                mesh.ScaleMesh(scLocSurveyTool * 0.5, Length * 0.05 * 0.4, scLocSurveyTool * 0.5)

                ' Converts the toolface into a Y rotation; Angle 30 gives -120 before NormalizeAzm
                ' adjusts it.
                Dim rotatedA As Double = -90 - Angle
                NormalizeAzm(rotatedA)
                mesh.RotateY(rotatedA, True)
                mesh.Enable(ShowTFPointers)
            End If
            Return mesh
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "BuildSlideMesh")
            Return Nothing
        End Try
    End Function

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Upserts one NavSurveysAnalysis row keyed by job ID, objID, StartSurvey and EndSurvey, then
    ''' writes the station list as JSON into str3. It returns the UPDATE's affected-row count, or 0
    ''' when an exception is caught.
    ''' </summary>
    Function SaveRTSlideStationToNavSurveysAnalysis(StartSurvey As Double, EndSurvey As Double, ListOfSlide As List(Of RTSlideStation)) As Integer
#Enable Warning IDE1006 ' Naming Styles
        Dim strSQL As String = ""
        Dim strSQLCheck As String = ""
        Dim command As SqlClient.SqlCommand = Nothing
        Dim sqlConnection1 As New SqlClient.SqlConnection(RTConnect)
        Dim IsDebugMode As Boolean = False
        Dim startTime As Date = Now
        Dim sqlTest As String = ""
        Try
            OpenSQL_Connection(sqlConnection1)
            If IsDebugMode Then GetTimeSpan(startTime, "Open Connection")
            ' objID joins the curve index and the job's time-log uid, so index 2 with uid "abc"
            ' yields "2_abc".
            Dim objID As String = indexWorkCurve & "_" & curJob.timeloguid
            Dim AddKeys As Action(Of SqlClient.SqlCommand) = Sub(cmd As SqlClient.SqlCommand)
                                                                 cmd.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                                                                 cmd.Parameters.AddWithValue("@objID", objID)
                                                                 cmd.Parameters.AddWithValue("@StartSurvey", StartSurvey)
                                                                 cmd.Parameters.AddWithValue("@EndSurvey", EndSurvey)
                                                             End Sub


            'Add data

            strSQLCheck = "SELECT COUNT(StartSurvey) AS NumRec FROM NavSurveysAnalysis WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey" &
                            " AND EndSurvey = @EndSurvey "
            command = New SqlClient.SqlCommand(strSQLCheck, sqlConnection1)
            AddKeys(command)
            ' The key row is inserted only when this count is zero, so the UPDATE below always has
            ' a row to target.
            Dim iResult As Integer = command.ExecuteScalar
            If IsDebugMode Then GetTimeSpan(startTime, "Select Count")
            If iResult = 0 Then
                'ADD NEW
                strSQL = "INSERT INTO NavSurveysAnalysis (ID, objID, StartSurvey, EndSurvey, DateTimeCreated) " &
                            "VALUES (@ID,@objID,@StartSurvey,@EndSurvey,'" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") & "')"
                command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
                AddKeys(command)
                Dim result0 As Integer = command.ExecuteNonQuery
            End If

            Dim strJsonListOfStation = ""
            If ListOfSlide IsNot Nothing AndAlso ListOfSlide.Count > 0 Then
                strJsonListOfStation = Newtonsoft.Json.JsonConvert.SerializeObject(ListOfSlide)
            End If
            ' Builds "str3 = @str3, ", then trims the trailing space and comma to leave "str3 =
            ' @str3". An empty or Nothing list sets the column to null instead.
            sqlTest &= IIf(strJsonListOfStation <> "", "str3 = @str3, ", "str3 = null ")
            sqlTest = sqlTest.TrimEnd(" ")
            sqlTest = sqlTest.TrimEnd(",")


            strSQL = "UPDATE NavSurveysAnalysis SET DateTimeModified = '" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss") & "', " & sqlTest &
                     " WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey" &
                            " AND EndSurvey = @EndSurvey "
            command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddKeys(command)
            ' @str3 is added only when the SET clause references it.
            If strJsonListOfStation <> "" Then command.Parameters.AddWithValue("@str3", strJsonListOfStation)
            Dim result As Integer = command.ExecuteNonQuery

            Return result
        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(sqlTest & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "SaveRTSlideStationToNavSurveysAnalysis")
        Finally
            ' Only the last command is disposed here; the connection is closed whether or not the
            ' update succeeded.
            If command IsNot Nothing Then command.Dispose()
            CloseSQL_Connection(sqlConnection1)
            If IsDebugMode Then GetTimeSpan(startTime, "SaveRTSlideStationToNavSurveysAnalysis")
        End Try
    End Function

End Class
