' Form3D stores one analysis result per survey interval in the NavSurveysAnalysis table and reacts
' to the mouse and to resizing around the Picture0 3D view. The save first looks for a row
' matching the job ID, curve object ID, start survey and end survey. It inserts a bare row when
' none exists, then always issues an UPDATE that fills the measured values and serialized blobs,
' so the insert must come first. The mouse handlers share Hoverover, CaseView and
' Collision3CharMN: they record which control is under the cursor, call SmallLoop on entry, hover,
' press and move, and route double-clicks by the last collision string to curve, casing or
' proximity views.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public WithEvents picProximity As PictureBox
    Friend WithEvents tabProximity As TabPage
    Friend WithEvents chkCalculateProximity As CheckBox
    Friend WithEvents Timer8 As System.Windows.Forms.Timer
    Public WithEvents GridControl1 As Xceed.Grid.GridControl
    Friend WithEvents chkTrueProximity As CheckBox
    Friend WithEvents splitProximity As SplitContainer
    Friend WithEvents PnlProximity As Panel
    Friend WithEvents TabSetPoints As TabPage
    Friend WithEvents updVSPAngle As NumericUpDown

    ''' <summary>
    ''' Picked up by Picture0_MouseDoubleClick to choose an action ("Sig0", "Sig1", "Cyl", "Cas" or
    ''' anything else), and set back to "Else" after each handled double-click so a repeat click
    ''' without a new hit takes the default branch.
    ''' </summary>
    Dim Collision3CharMN As String

    ''' <summary>
    '''  add a new row to NavSurveysAnalysis Table, return # of row modified
    ''' </summary>
    '''
    Public Function SaveDataToNavSurveysAnalysis(ByVal StartSurvey As Double,
                                                 ByVal EndSurvey As Double,
                                                 ByVal SurveysTF As Double,
                                                 ByVal SurveysDLS As Double,
                                                 ByVal DataPoints As List(Of clsQuickSurvey),
                                                 ByVal DrillProfile As String,
                                                 ByVal SlideLength As Double,
                                                 ByVal SlideFraction As Double,
                                                 ByVal MotorYield As Double,
                                                 ByVal MinDistance As Double,
                                                 ByVal RotateWR As Double,
                                                 ByVal RotateBR As Double,
                                                 ByVal TFBias As Double,
                                                 ByVal TargetTF As Double,
                                                 ByVal TFEfficiency As Double,
                                                 ByVal PreviousMY As Double,
                                                 ByVal SlideRPM As Double,
                                                 ByVal SlideTorque As Double,
                                                 ByVal SlideWOB As Double,
                                                 ByVal SlideFlowRate As Double,
                                                 ByVal SlideDiffPRess As Double,
                                                 ByVal RotateRPM As Double,
                                                 ByVal RotateTorque As Double,
                                                 ByVal RotateWOB As Double,
                                                 ByVal RotateFlowRate As Double,
                                                 ByVal RotateDiffPRess As Double,
                                                 ByVal FromInc As Double,
                                                 ByVal ToInc As Double,
                                                 ByVal FromAzm As Double,
                                                 ByVal SlideList As List(Of RTSlideStation),
                                                 ByVal SlideROP As Double,
                                                 ByVal RotateROP As Double,
                                                 ByVal ToAzm As Double,
                                                 ByVal DeltaHLConnection As Double,
                                                 ByVal DeltaHLRotToSlide As Double,
                                                 ByVal UseFastSerialization As Boolean,
                                                 ByVal FromTVD As Double) As Integer

        ' TextLine and InDB hold SQL text, and logLines gathers the SET assignments of the UPDATE;
        ' logLines is also shown in the debug message when the save fails.
        Dim TextLine As String = ""
        Dim InDB As String = ""
        Dim myCommand As SqlClient.SqlCommand = Nothing
        Dim myConnection As New SqlClient.SqlConnection(RTConnect)
        ' While blnElapse is False, every GetInterval timing step and the final elapsed-time
        ' MessageBox are skipped.
        Dim blnElapse As Boolean = False
        Dim dtStart As DateTime = Now
        Dim strElapse As String = ""
        Dim logLines As String = ""

        Try

            myConnection.Open()

            If blnElapse = True Then GetInterval("Open Connection", dtStart, strElapse)

            ' The curve object key joins indexWorkCurve and the job's timeloguid with an
            ' underscore, e.g. 2 and "X" give "2_X"; the same value keys every query below.
            Dim objid As String = indexWorkCurve & "_" & LT_Viewer.curJob.timeloguid
            InDB = "SELECT COUNT(StartSurvey) AS NumRec FROM NavSurveysAnalysis WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey AND EndSurvey = @EndSurvey "
            myCommand = New SqlClient.SqlCommand(InDB, myConnection)
            AddNavSurveysAnalysisKeys(myCommand, objid, StartSurvey, EndSurvey)
            ' The count is zero or more rows sharing all four keys; it decides whether an INSERT
            ' is needed.
            Dim NumRec As Integer = myCommand.ExecuteScalar()

            If blnElapse = True Then GetInterval("Select Count", dtStart, strElapse)

            Dim newEndSurvey As Double = -9999.95
            InDB = "SELECT EndSurvey FROM NavSurveysAnalysis WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey AND EndSurvey = @EndSurvey "
            myCommand = New SqlClient.SqlCommand(InDB, myConnection)
            AddNavSurveysAnalysisKeys(myCommand, objid, StartSurvey, EndSurvey)
            ' A matching row with a non-null EndSurvey also forces NumRec to 1, so no duplicate
            ' insert follows; newEndSurvey is only used in the timing text.
            Dim myreader1 As SqlClient.SqlDataReader = myCommand.ExecuteReader()
            'end should be the same as end in table below
            'same surveys, and same start, but end can be different
            If myreader1.HasRows Then
                myreader1.Read()
                If Convert.IsDBNull(myreader1("EndSurvey")) = False Then
                    newEndSurvey = myreader1("EndSurvey")
                    NumRec = 1
                End If
            End If

            If blnElapse = True Then GetInterval("Select Command, end survey = " & newEndSurvey, dtStart, strElapse)

            ' Closing and reopening releases the still-open reader, since a connection cannot run
            ' another command while a reader is open on it without multiple active result sets.
            myConnection.Close()
            myConnection.Open()

            If blnElapse = True Then GetInterval("Close and reopen connection.", dtStart, strElapse)

            ' The insert writes only the four keys and a UTC creation time with milliseconds; all
            ' other columns are filled by the UPDATE that always follows.
            If NumRec = 0 Then
                'currently not doing deletes
                TextLine = "INSERT INTO NavSurveysAnalysis (ID, objID, StartSurvey, EndSurvey, DateTimeCreated) VALUES (@ID, @objID, @StartSurvey, @EndSurvey,'" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff") & "')"
                myCommand = New SqlClient.SqlCommand(TextLine, myConnection)
                AddNavSurveysAnalysisKeys(myCommand, objid, StartSurvey, EndSurvey)

                Dim nRows As Integer = myCommand.ExecuteNonQuery() ' INSERT
                If blnElapse = True Then GetInterval("Insert New Row", dtStart, strElapse)
            End If


            Dim resultBytes As Byte() = Nothing
            ' Without fast serialization, FastSerializedData stays out of the SET list, so an
            ' existing blob in that column is left unchanged.
            If UseFastSerialization = True Then
                resultBytes = WriteFastSerializer(DataPoints, LT_Viewer.curJob.wellname, CInt(EndSurvey), "", True, False)

                If blnElapse = True Then GetInterval("FastSerialize and Compress clsQuickSurvey List", dtStart, strElapse)
            End If

            'convert the slide list to byte() to send with the database parameter command below.

            Dim slideResultBytes As Byte() = Nothing
            ' A null or empty slide list leaves FastSerializedSlide untouched, because the column
            ' is only added to the SET list when bytes exist.
            If Not SlideList Is Nothing Then
                If SlideList.Count > 0 Then

                    slideResultBytes = WriteFastSerializer(SlideList, LT_Viewer.curJob.wellname, "", "", True, False)
                    If blnElapse = True Then GetInterval("Serialize JSON SlideList", dtStart, strElapse)
                End If
            End If


            ' Strips the fixed profile prefix, e.g. "Slide Profile :  - A1" becomes "A1"; the
            ' stripped text is what gets stored.
            Dim DrillProfileID As String = DrillProfile.Replace("Slide Profile :  - ", "")

            NormalizeAzm(SurveysTF)

            ' Each value equal to -9999.95 either sets its column to null or is left out of the
            ' SET list entirely, which keeps the stored value; SurveysTF, SurveysDLS, PreviousMY,
            ' dbl1 to dbl5 and both DeltaHL columns are the ones left out. E.g. SlideLength 12.5
            ' adds "SlideLength = 12.5, ", while -9999.95 adds "SlideLength = null, ".
            logLines &= IIf(Not SurveysTF = -9999.95, "SurveysTF = " & SqlNum(SurveysTF) & ", ", "")
            logLines &= IIf(Not SurveysDLS = -9999.95, "SurveysDLS = " & SqlNum(SurveysDLS) & ", ", "")

            ' The @DrillProfile placeholder is added under the same empty-string test as its
            ' parameter further down; the two tests must stay in step or the command fails on an
            ' undeclared or unused parameter. Because this line always contributes text, logLines
            ' is never empty.
            logLines &= IIf(Not DrillProfile = "", "DrillProfile = @DrillProfile, ", "DrillProfile = null, ")
            logLines &= IIf(Not SlideLength = -9999.95, "SlideLength = " & SqlNum(SlideLength) & ", ", "SlideLength = null, ")
            logLines &= IIf(Not SlideFraction = -9999.95, "SlideFraction = " & SqlNum(SlideFraction) & ", ", "SlideFraction = null, ")
            logLines &= IIf(Not MotorYield = -9999.95, "MotorYield = " & SqlNum(MotorYield) & ", ", "MotorYield =  null, ")
            logLines &= IIf(Not MinDistance = -9999.95, "MinDistance = " & SqlNum(MinDistance) & ", ", "MinDistance = null, ")

            logLines &= IIf(Not RotateWR = -9999.95, "RotateWR = " & SqlNum(RotateWR) & ", ", "RotateWR = null, ")
            logLines &= IIf(Not RotateBR = -9999.95, "RotateBR = " & SqlNum(RotateBR) & ", ", "RotateBR = null, ")
            logLines &= IIf(Not TFBias = -9999.95, "TFBias = " & SqlNum(TFBias) & ", ", "TFBias = null, ")
            logLines &= IIf(Not TargetTF = -9999.95, "TargetTF = " & SqlNum(TargetTF) & ", ", "TargetTF = null, ")
            logLines &= IIf(Not TFEfficiency = -9999.95, "TFEfficiency = " & SqlNum(TFEfficiency) & ", ", "TFEfficiency = null, ")
            logLines &= IIf(Not PreviousMY = -9999.95, "PreviousMY = " & SqlNum(PreviousMY) & ", ", "")

            logLines &= IIf(Not SlideRPM = -9999.95, "SlideRPM = " & SqlNum(SlideRPM) & ", ", "SlideRPM = null, ")
            logLines &= IIf(Not SlideROP = -9999.95, "SlideROP = " & SqlNum(SlideROP) & ", ", "SlideROP = null, ")
            logLines &= IIf(Not SlideTorque = -9999.95, "SlideTorque = " & SqlNum(SlideTorque) & ", ", "SlideTorque = null, ")
            logLines &= IIf(Not SlideWOB = -9999.95, "SlideWOB = " & SqlNum(SlideWOB) & ", ", "SlideWOB = null, ")
            logLines &= IIf(Not SlideFlowRate = -9999.95, "SlideFlowRate = " & SqlNum(SlideFlowRate) & ", ", "SlideFlowRate = null, ")
            logLines &= IIf(Not SlideDiffPRess = -9999.95, "SlideDiffPRess = " & SqlNum(SlideDiffPRess) & ", ", "SlideDiffPress = null, ")
            logLines &= IIf(Not RotateRPM = -9999.95, "RotateRPM = " & SqlNum(RotateRPM) & ", ", "RotateRPM = null, ")
            logLines &= IIf(Not RotateROP = -9999.95, "RotateROP = " & SqlNum(RotateROP) & ", ", "RotateROP = null, ")
            logLines &= IIf(Not RotateTorque = -9999.95, "RotateTorque = " & SqlNum(RotateTorque) & ", ", "RotateTorque = null, ")
            logLines &= IIf(Not RotateWOB = -9999.95, "RotateWOB = " & SqlNum(RotateWOB) & ", ", "RotateWOB = null, ")
            logLines &= IIf(Not RotateFlowRate = -9999.95, "RotateFlowRate = " & SqlNum(RotateFlowRate) & ", ", "RotateFlowRate = null, ")
            logLines &= IIf(Not RotateDiffPRess = -9999.95, "RotateDiffPress = " & SqlNum(RotateDiffPRess) & ", ", "RotateDiffPress = null, ")

            ' The from/to inclination, from/to azimuth and from TVD are stored in the generic
            ' columns dbl1 to dbl5.
            logLines &= IIf(Not FromInc = -9999.95, "dbl1 = " & SqlNum(FromInc) & ", ", "")

            logLines &= IIf(Not ToInc = -9999.95, "dbl2 = " & SqlNum(ToInc) & ", ", "")
            logLines &= IIf(Not FromAzm = -9999.95, "dbl3 = " & SqlNum(FromAzm) & ", ", "")
            logLines &= IIf(Not ToAzm = -9999.95, "dbl4 = " & SqlNum(ToAzm) & ", ", "")
            logLines &= IIf(Not FromTVD = -9999.95, "dbl5 = " & SqlNum(FromTVD) & ", ", "")

            logLines &= IIf(Not DeltaHLConnection = -9999.95, "DeltaHLConnection = " & SqlNum(DeltaHLConnection) & ", ", "")
            logLines &= IIf(Not DeltaHLRotToSlide = -9999.95, "DeltaHLRotToSlide = " & SqlNum(DeltaHLRotToSlide) & ", ", "")


            ' The blob placeholders appear only when bytes exist, matching the conditional
            ' parameter adds below.
            If resultBytes IsNot Nothing Then
                logLines &= " FastSerializedData = @ArrByte, "
            End If

            If slideResultBytes IsNot Nothing Then
                logLines &= " FastSerializedSlide = @ArrByteSlides, "
            End If
            ' Removes the trailing space and then the trailing comma, e.g. "MotorYield = 3.1, "
            ' ends as "MotorYield = 3.1", so the WHERE clause follows a valid SET list.
            logLines = logLines.TrimEnd(New Char() {" "}) : logLines = logLines.TrimEnd(New Char() {","})

            ' DateTimeModified is written in UTC with whole seconds, while DateTimeCreated keeps
            ' milliseconds.
            Dim strUpdate As String = "UPDATE NavSurveysAnalysis SET DateTimeModified = '" & Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss") & "', " & logLines & " WHERE ID = @ID AND objID = @objID AND StartSurvey = @StartSurvey AND EndSurvey = @EndSurvey "

            ' A fresh SqlCommand has no parameters, so the four keys are added again for each
            ' command.
            myCommand = New SqlClient.SqlCommand(strUpdate, myConnection)
            AddNavSurveysAnalysisKeys(myCommand, objid, StartSurvey, EndSurvey)

            If Not DrillProfile = "" Then
                myCommand.Parameters.AddWithValue("@DrillProfile", DrillProfileID)
            End If

            If Not resultBytes Is Nothing Then
                myCommand.Parameters.Add(New SqlClient.SqlParameter("@ArrByte", resultBytes))
            End If

            If Not slideResultBytes Is Nothing Then
                myCommand.Parameters.Add(New SqlClient.SqlParameter("@ArrByteSlides", slideResultBytes))
            End If


            ' Returns the number of rows the UPDATE touched, normally 1, and 0 if no row matches
            ' the keys.
            Dim nRowsUpdated As Integer = myCommand.ExecuteNonQuery() ' UPDATE

            If blnElapse = True Then GetInterval("Update Database", dtStart, strElapse)

            Return nRowsUpdated

        Catch ex As Exception
            ' On any exception the function leaves without a Return, so the caller receives the
            ' Integer default of 0.
            LogException(ex, "", "")
            If DebugMode = True Then MessageBox.Show(logLines & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "SaveDataToNavSurveysAnalysis")
        Finally
            ' Only the command object assigned last is disposed; the connection is closed on every
            ' path.
            If myCommand IsNot Nothing Then myCommand.Dispose()
            myConnection.Close()
            myConnection = Nothing
            If blnElapse = True Then MessageBox.Show(strElapse)
        End Try

    End Function

    ''' <summary>
    ''' Adds the four parameters used by every WHERE clause in the save; a missing pdtID is sent as
    ''' an empty string, so the key still compares as text rather than NULL.
    ''' </summary>
    Friend Sub AddNavSurveysAnalysisKeys(ByVal cmd As SqlClient.SqlCommand, ByVal objid As String, ByVal StartSurvey As Double, ByVal EndSurvey As Double)
        cmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
        cmd.Parameters.AddWithValue("@objID", objid)
        cmd.Parameters.AddWithValue("@StartSurvey", StartSurvey)
        cmd.Parameters.AddWithValue("@EndSurvey", EndSurvey)
    End Sub

    ''' <summary>
    ''' Invariant culture keeps a dot as decimal separator, so 1234.5 becomes "1234.5" even under a
    ''' comma-decimal culture, keeping the SQL text parseable.
    ''' </summary>
    Private Function SqlNum(ByVal value As Double) As String
        Return value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Acts only while Hoverover is "Picture0". Stopping and restarting Timer8 resets its 200 ms
    ''' countdown, so a run of wheel notches yields one tick 200 ms after the last notch, with
    ''' blnPic0MouseWheel set for it.
    ''' </summary>
    Private Sub Form3D_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel

        Dim tmpHoverOver As String = Hoverover
        Select Case tmpHoverOver
            Case "Picture0"
                With Timer8
                    .Enabled = True
                    .Stop()
                    .Interval = 200
                    .Start()
                End With
                blnPic0MouseWheel = True

            Case Else
        End Select

    End Sub

    Private Sub Form3D_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        ' Clearing the hover name stops later wheel events from being treated as over Picture0.
        Hoverover = ""
    End Sub

    ''' <summary>
    ''' Ignored while the form is loading. View 7 is always laid out for the new size by switching
    ''' CaseView to 7 temporarily; if the form was already in view 7 the handler stops there, so the
    ''' font resize runs only when another view was active.
    ''' </summary>
    Private Sub Form3D_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Try
            Dim frm As Form = CType(sender, Form)
            If blnForm3DLoading = True Then Exit Sub

            RelocateMinimizeButton()
            Dim CurView As Integer = CaseView
            CaseView = 7
            SetCaseView7("")
            If CurView = 7 Then Exit Sub 'so we don't run the next line
            CaseView = CurView 'revert casview to CurView
            ' RefreshCaseView only acts for view 7, so after restoring any other view this call
            ' does nothing.
            RefreshCaseView()
            If Form3DLoaded = True Then
                ' Fonts on TabSetPoints are resized only once the form has loaded and only when it
                ' is maximized or normal, never when minimized.
                If frm.WindowState = FormWindowState.Maximized Or frm.WindowState = FormWindowState.Normal Then

                    'code is here if changed back and we should resize during WindowState for Full screen Normal screens

                    ResizefontsforTabSetPoints(TabSetPoints)

                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try

    End Sub


    Sub RefreshCaseView()
        Select Case CaseView
            Case 7
                SetCaseView7("")
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' Uses late binding, so sender must expose Focus and Name; it gives focus as a side effect and
    ''' returns the control's name, e.g. "Picture0".
    ''' </summary>
    Public Function WhereIsTheMouse(sender As Object) As String
        Dim loc As String
        sender.focus
        loc = sender.name
        Return loc
    End Function

    ''' <summary>
    ''' Control.ToString gives the type name followed by ", Text: ...", so element 0 is the type of
    ''' Picture0's grandparent. The double-click is ignored inside QP_frmPlot, inside a plain Panel,
    ''' and inside any SplitContainer except one named "SecondContainer".
    ''' </summary>
    Private Sub Picture0_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles Picture0.MouseDoubleClick
        Dim ArrTest() As String = Picture0.Parent.Parent.ToString.Split(",")
        Dim strCtrl As String = Picture0.Parent.Parent.Name

        'no double click on DipComp
        If ArrTest(0) = "HawkEye.QP_frmPlot" Then
            Exit Sub
        ElseIf ArrTest(0) = "System.Windows.Forms.Panel" Then
            Exit Sub
        ElseIf ArrTest(0) = "System.Windows.Forms.SplitContainer" Then
            Select Case strCtrl
                Case "SecondContainer"

                Case Else
                    Exit Sub
            End Select

        End If

        Select Case Collision3CharMN
            Case "Sig0", "Sig1"
                ' A second double-click on the same sight toggles indexMode between 0 and 3; a
                ' double-click on the other sight instead switches the current curve to SURVEY for
                ' Sig0 or PROPOSAL for Sig1.
                If previousSightDoubleClicks = Collision3CharMN Then
                    If indexMode = 0 Then
                        indexMode = 3
                    Else
                        indexMode = 0
                    End If
                Else
                    If Collision3CharMN = "Sig0" Then
                        ChangeCurCurve("SURVEY", False, True, True)
                    Else
                        ChangeCurCurve("PROPOSAL", False, True, True)
                    End If
                End If
                previousSightDoubleClicks = Collision3CharMN
                Collision3CharMN = "Else"
            Case "Cyl"
                ProcessLookAtPoint(0, 0)
                Collision3CharMN = "Else"
            Case "Cas"
                ' The mesh tag is pipe-separated and needs at least 11 fields; field 10 is taken
                ' as the context curve index, e.g. "a|b|c|d|e|f|g|h|i|j|4" gives 4.
                Dim ArrParts() As String = CollisionMeshTag.Split("|")
                If ArrParts.GetUpperBound(0) < 10 Then Exit Sub
                CurContextCurve = CInt(ArrParts(10))
                ShowCasingForm(False)
                Collision3CharMN = "Else"
            Case Else
                ' Only a double-click while in view 3 changes anything here: it switches to view 7
                ' and then docks the proximity panel.
                Select Case CaseView
                    Case 7 'DATASHEET_VIEW

                    Case 3
                        CaseView = 7 'DATASHEET_VIEW
                        SetCaseView7("")
                        'Needed to refresh proximity chart. The following code achieves this.
                        If chkCalculateProximity.Checked = False Then
                            chkCalculateProximity.Checked = True
                            chkCalculateProximity.Checked = False
                        Else
                            chkCalculateProximity.Checked = False
                            chkCalculateProximity.Checked = True
                        End If
                        RelocatePnlProximity(True) ' using Splitcontainer2  surveys/proximity and now Gridcontrol2
                    Case Else

                End Select

                Collision3CharMN = "Else"
        End Select

    End Sub

    ''' <summary>
    ''' True docks splitProximity to fill tabProximity with the stored splitter distance; False
    ''' overlays it at the top-right of Picture0. Adding it to either Controls collection moves it
    ''' out of its previous parent.
    ''' </summary>
    Sub RelocatePnlProximity(ByVal ToSplitProximity As Boolean)
        'show the real proximity chart for pic0
        If ToSplitProximity = True Then
            splitProximity.Visible = True
            splitProximity.Dock = DockStyle.Fill
            tabProximity.Controls.Add(splitProximity)
            splitProximity.SplitterDistance = CInt(ProximityContainerDis)

        Else
            RightTab.SelectedTab = tabProximity

            'Set PicProximity image width and height the same to guarantee a square mapping
            picProximity.Width = PnlProximity.Height - 9
            picProximity.Height = PnlProximity.Height - 9

            'Relocate splitProximity
            splitProximity.Width = PnlProximity.Width + picProximity.Width
            splitProximity.Height = PnlProximity.Height * 2
            splitProximity.SplitterDistance = picProximity.Height
            splitProximity.Dock = DockStyle.None
            Picture0.Controls.Add(splitProximity)
            splitProximity.Top = Picture0.Top
            splitProximity.Left = Picture0.Right - (splitProximity.Width + 0)
            splitProximity.BackColor = Color.White
            splitProximity.BringToFront()
            ' The overlay is only shown when ExpandPnlProximity is set; otherwise it stays in
            ' place hidden.
            If ExpandPnlProximity = True Then
                splitProximity.Visible = True
            Else
                splitProximity.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Selects the first right-hand tab and turns on true proximity only if no proximity mode is
    ''' active. Setting the box False then True makes CheckedChanged run with Checked True even when
    ''' it was already checked.
    ''' </summary>
    Public Sub TurnOnProxomity()
        'setup proximity charts
        RightTab.SelectedIndex = 0
        If blnTrueProximity = False And blnNormalproximity = False And blnTVDproximity = False Then
            chkTrueProximity.Checked = True
        End If
        chkCalculateProximity.Checked = False
        chkCalculateProximity.Checked = True
    End Sub

    Private Sub Picture0_MouseDown(sender As Object, e As MouseEventArgs) Handles Picture0.MouseDown
        Try

            'force off calculations, prior conditions to resume when blnRotate = False and blnTranslate = False
            blnCalculateProximityLast = blnCalculateProximity
            blnCalculateProximity = False

            flagPicture0Focus = True
            ' Hoverover takes the name of the pressed control, which the wheel handler compares
            ' with "Picture0".
            Hoverover = sender.name
            MouseDownFlag = True
            OnePassFlag = True

            ' The button is stored as its enum name, e.g. "Left" or "Right".
            strMouseClick = e.Button.ToString()

            SmallLoop()

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode = True Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Picture0_MouseDown")
        Finally

        End Try

    End Sub

    Private Sub Picture0_MouseEnter(sender As Object, e As EventArgs) Handles Picture0.MouseEnter

        ' Outside field mode, any cell edit still pending on GridControl1's current data row is
        ' committed before the 3D view takes input; the row type is tested by its type name
        ' string.
        If blnFieldMode = False Then
            Try
                Dim DetailCrnt As Object = GridControl1.CurrentCell.ParentRow
                If DetailCrnt IsNot Nothing Then
                    If DetailCrnt.GetType().ToString = "Xceed.Grid.DataRow" Then
                        Dim DetailRow As Xceed.Grid.DataRow = CType(DetailCrnt, Xceed.Grid.DataRow)
                        With DetailRow
                            If .IsBeingEdited = True Then .EndEdit() ' when edit a detail cell where the first row had been edited before without endedit

                        End With
                    End If
                End If
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode = True Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GridWellPlanning_MouseLeave")
            Finally
            End Try
        End If

        ' Enter3DBox marks the cursor as inside the 3D view until MouseLeave clears it.
        QP_QuickPlotComponents.Enter3DBox = True
        SmallLoop()

    End Sub

    Private Sub Picture0_MouseLeave(sender As Object, e As EventArgs) Handles Picture0.MouseLeave
        QP_QuickPlotComponents.Enter3DBox = False
        Hoverover = ""
    End Sub

    Private Sub Picture0_MouseHover(sender As Object, e As EventArgs) Handles Picture0.MouseHover
        ' Hover sets Hoverover from the control's name. If updVSPAngle holds focus, focus moves to
        ' Picture0 so arrow keys act on the 3D view rather than the angle box.
        Hoverover = WhereIsTheMouse(sender)
        SmallLoop()
        If updVSPAngle.Focused = True Then 'arrow keys are being used
            Picture0.Select()
            Picture0.Focus()
        End If
    End Sub

    Private Sub Picture0_MouseMove(sender As Object, e As MouseEventArgs) Handles Picture0.MouseMove
        ' SmallLoop runs on every mouse move over Picture0, as it does on entry, hover and press.
        SmallLoop()
    End Sub

End Class
