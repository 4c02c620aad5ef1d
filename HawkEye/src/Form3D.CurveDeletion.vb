' Routes files dropped on the 3D tab to an importer chosen by file extension, toggles layout
' panels, and deletes survey curves. Deleting a curve has two levels: in the interface the curve's
' tree checkbox is unchecked and hidden and its CurXSurveys entry is flagged IsDeleted, and in the
' database its rows are removed from SURVINFO and tblWellPlanning (DeleteCurveFromDB also clears
' SURVEYS). DeleteSelectedCurve and DeleteThisCurve let the current work or proposal curve go only
' when the other one exists, switching to it through ChangeCurCurve first. Several routines read
' shared form state instead of parameters: CurContextCurve and curCheckBoxCurve must already point
' at the same curve before ClearSurveys or DeleteThisCurve runs.
Imports System.Data.SqlClient

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tree checkbox of the curve being acted on. ClearSurveys and DeleteThisCurve hide it and then
    ''' flag the CurXSurveys entry keyed by CurContextCurve, so they treat the two as the same
    ''' curve.
    ''' </summary>
    Public curCheckBoxCurve As Xceed.SmartUI.Controls.OptionList.CheckBoxNode

    ''' <summary>
    ''' Used by the delete routines to load every planning row for one well id and then remove those
    ''' rows in a single Update.
    ''' </summary>
    Friend WithEvents TblWellPlanningTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblWellPlanningTableAdapter
    Friend WithEvents mnuShowBHADetail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkShowProxPanel As System.Windows.Forms.CheckBox
    Friend WithEvents tabTreeView As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Only the first dropped file decides what gets imported. The extension check runs on a
    ''' lower-cased copy, so ".SVY" and ".svy" are treated alike. Files with any other extension are
    ''' ignored without a message.
    ''' </summary>
    Private Sub Containers_DragDrop(sender As Object, e As DragEventArgs) Handles tab3D_Right.DragDrop

        Dim MyFiles() As String
        Dim intFileCount As Integer
        ' "FileNameW" asks the drag data for the Unicode list of dropped file paths. The True
        ' argument allows conversion from other file-name formats.
        MyFiles = e.Data.GetData("FileNameW", True)
        intFileCount = MyFiles.GetLength(0)
        If intFileCount > 0 Then
            ReDim FileNames(intFileCount - 1)
            For i As Integer = 0 To intFileCount - 1
                FileNames(i) = MyFiles(i)
            Next
            ReDim Preserve FileNames(MyFiles.GetLength(0) - 1)
            Dim lwrFileName As String = FileNames(0).ToLower()
            Const svy As String = ".svy"
            Const hawkExt As String = ".hawkeye"
            Const csvExt As String = ".csv"
            If lwrFileName.EndsWith(svy) Then
                ' This call gets no path argument, so it can reach the dropped names only through
                ' the FileNames field filled above.
                GetDataFromWinSERVEFiles()
            ElseIf FileNames(0).ToLower().EndsWith(".say") Then
                DropAndDragSAYFile(FileNames(0))
            ElseIf lwrFileName.EndsWith(".xml") Then
                GetDataFromCompassFiles(FileNames(0))
            ElseIf lwrFileName.EndsWith(hawkExt) Then
                ' Dropping the HawkEye file that is already open does nothing. The comparison uses
                ' the path as dropped, so it is case-sensitive.
                If FileNames(0) = HawkEyeFilePath Then
                    Exit Sub
                End If
                LoadHawkEyeFile(FileNames(0))
            ElseIf lwrFileName.EndsWith(csvExt) Then
                ' A CSV file is first tried as an SSES file. Only when ReadSSES returns False does
                ' the general CSV import form open for the same path.
                If Not ReadSSES(FileNames(0), False) Then
                    ShowImportCSVForm(FileNames(0))
                End If
            End If
        End If
    End Sub
    Private Sub SixthContainer_Panel1_SizeChanged(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Each click flips the grid flag and rebuilds the layout through RefreshCaseView. Errors are
    ''' always logged but are shown to the user only in DebugMode.
    ''' </summary>
    Private Sub btnGridPanel_Click(sender As System.Object, e As System.EventArgs)
        Try
            ShowWholeGrid = Not ShowWholeGrid
            RefreshCaseView()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try
    End Sub

    Private Sub btnLeftPanel_Click(sender As System.Object, e As System.EventArgs)
        Try
            ShowLeftPanel = Not ShowLeftPanel
            RefreshCaseView()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try
    End Sub
    Private Sub chkShowProxPanel_CheckedChanged(sender As Object, e As EventArgs)
        ' Checkbox changes raised while the form is still loading must not trigger a layout
        ' rebuild.
        If blnForm3DLoading Then Exit Sub
        ExpandPnlProximity = chkShowProxPanel.Checked
        RefreshCaseView()
    End Sub

    ''' <summary>
    ''' Every drag of this splitter is cancelled, so the user can never move it. The only effect is
    ''' that PictureSplitterFlag is set.
    ''' </summary>
    Private Sub FourthContainer_SplitterMoving(sender As Object, e As System.Windows.Forms.SplitterCancelEventArgs)
        PictureSplitterFlag = True
        e.Cancel = True
    End Sub

    Private Sub mnuItemShowRTSettings_Click(sender As System.Object, e As System.EventArgs)
        ' The menu item is identified by its Name, read through late binding on sender. Passing -1
        ' below means "use the last survey station".
        Dim ToolName As String = sender.name.ToString()
        Select Case ToolName
            Case "mnuShowBHADetail"
                ShowBHADetail(-1)
        End Select
    End Sub
    ''' <summary>
    ''' Opens the BHA detail dialog for one station of the current work curve. The method does
    ''' nothing when there is no work curve, and it stops with a message when the job number is
    ''' empty, the curve has no stations, or the station's BHA number is DBNull or 0. An indSurvey
    ''' of -1 selects the last station: with 12 stations the index becomes 11.
    ''' </summary>
    Public Sub ShowBHADetail(ByVal indSurvey As Integer)
        If indexWorkCurve = -1 Then Exit Sub
        With CurXSurveys(indexWorkCurve)
            Dim nTotalSurvey As Integer
            Try
                nTotalSurvey = .XSurvey.Count
                If .Jobno Is Nothing OrElse .Jobno = "" Then
                    MessageBox.Show("Please assign a valid job number for survey curve.")
                    Exit Sub
                End If
                If nTotalSurvey = 0 Then
                    MessageBox.Show("Survey curve has no data.")
                    Exit Sub
                End If
                If indSurvey = -1 Then
                    indSurvey = nTotalSurvey - 1
                End If
                ' OrElse short-circuits, so the comparison with 0 is never made on a DBNull value.
                If Convert.IsDBNull(.XSurvey(indSurvey).BHAno) OrElse .XSurvey(indSurvey).BHAno = 0 Then
                    MessageBox.Show("Please assign a valid BHA for survey curve.")
                    Exit Sub
                End If
                Dim BHAform As New BHADetail
                BHAform.JobNo = .Jobno
                BHAform.BHANo = .XSurvey(indSurvey).BHAno
                BHAform.ShowDialog()
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then
                    MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' In CaseView 7 only, the new splitter distance is saved under its own SaveSetting key: one
    ''' key for the survey tab and one for the 3D tab. Nothing is saved while the tree tab is
    ''' selected, and the 3D key is saved only after the form has finished loading. The proximity
    ''' layout and the rendering are then refreshed in every view.
    ''' </summary>
    Private Sub SixthContainer_SplitterMoved(sender As System.Object, e As System.Windows.Forms.SplitterEventArgs)
        If blnForm3DLoading Then Exit Sub
        Try
            If CaseView = 7 Then
                'Do not save sixthcontainer splitdistance if currently Tab Tree view is selected
                If LeftTab.SelectedTab IsNot tabTreeView Then
                    'Save sixthcontainer splitdistance for Tab Survey if currently Tab Survey is selected
                    If RightTab.SelectedTab Is tabSurvey Then
                        SixthContainerTabSurvey = SixthContainer.SplitterDistance
                        SaveSetting(strAppName, "Form3DSettings", "SixthContainerTabSurvey", SixthContainerTabSurvey)
                    Else
                        'Save sixthcontainer splitdistance for Tab 3D if currently Tab 3D is selected
                        If Form3DLoaded Then
                            SixthContainerDis = SixthContainer.SplitterDistance
                            SaveSetting(strAppName, "Form3DSettings", "SixthContainerDis", SixthContainerDis)
                        End If
                    End If
                End If
            End If
            ' The proximity splitter sits 8 pixels below the picture. For example, a picture 200
            ' pixels high gives a distance of 208.
            splitProximity.SplitterDistance = picProximity.Height + 8
            ReLocatePnlChildProximity()
            positionpic2dGauges()
            blnActivateRenderTV = True
            If Form3DLoaded Then
                ResizefontsforTabSetPoints(TabSetPoints)
            End If
            RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SixthContainer_SplitterMoved")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Only the "viewsplit" tag is handled, and it does nothing when view 7 is already active. Any
    ''' other tag is ignored.
    ''' </summary>
    Public Sub ClickedOnViewMenu(ByVal Tag As String)
        Select Case Tag
            Case "viewsplit"
                If CaseView = 7 Then Exit Sub
                CaseView = 7
                SetCaseView7("")
                RelocatePnlProximity(True)
                Exit Sub
        End Select
    End Sub

    Public Sub ShowProjectWizard()
        ' The security check runs outside the Try blocks, so any exception it raises reaches the
        ' caller.
        LT_Viewer.CheckSecurity()
        Try
            Try
                ' With no field open, a default field and project are created. The tree root is
                ' then refilled and its first child is selected, so the wizard starts from that
                ' new entry.
                If FieldOpen = -1 Then 'Project is empty
                    Dim intCurveId As Integer = 0
                    FieldOpen = FillDefaultWinFieldAndProject("Default Field", False, intCurveId)
                    NewFieldID = FieldOpen
                    FillNode(SmartTreeView1.Items(0))
                    selectedNode = SmartTreeView1.Items(0).Items(0)
                Else
                    NewFieldID = FieldOpen
                    If OpenedProjectNode Is Nothing Then
                        selectedNode = SmartTreeView1.Items(0).Items(0)
                    Else
                        ' When a project is open, its parent node is selected. Otherwise the first
                        ' child of the root is used.
                        selectedNode = OpenedProjectNode.ParentItem
                    End If
                End If

                ProjectWizard.Show()

                TChartTopView.Zoom.ZoomPercent(50)
                TChartTopView.Zoom.ZoomPercent(100)
            Catch ex As Exception
                LogException(ex, "", "")
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' strCurves is a list of curve ids with a comma before and after each id, for example
    ''' ",3,7,12,". The current work curve and the current proposal curve are removed from the list
    ''' without any message. If nothing is left, the method stops.
    ''' </summary>
    Public Sub DeleteSelectedCurves(ByVal strCurves As String)
        If strCurves = "" Then Exit Sub
        If indexWorkCurve <> -1 Then
            ' With work curve 7, ",3,7,12," becomes ",3,12,". A list that held only ",7,"
            ' collapses to "," and exits at the length check, because a single remaining id needs
            ' at least 3 characters.
            strCurves = strCurves.Replace("," & indexWorkCurve & ",", ",")
        End If
        If indexProposalCurve <> -1 Then
            strCurves = strCurves.Replace("," & indexProposalCurve & ",", ",")
        End If
        If strCurves.Length < 3 Then
            Exit Sub
        End If
        strCurves = strCurves.TrimStart(",")
        strCurves = strCurves.TrimEnd(",")

        Dim strCurveArr As String() = strCurves.Split(",")
        Dim cnn As SqlConnection = Nothing
        Try

            For i As Integer = 0 To strCurveArr.GetUpperBound(0)
                ' CurXSurveys is keyed by the id string. In this loop, a curve with no checkbox is
                ' not flagged IsDeleted, but its rows are still deleted below.
                If CurXSurveys(strCurveArr(i)).CheckBoxCurve IsNot Nothing Then
                    With CurXSurveys(strCurveArr(i)).CheckBoxCurve
                        .Checked = False
                        CurXSurveys(strCurveArr(i)).IsDeleted = True
                        .Visible = False
                    End With
                End If
            Next

            Dim strParams As String = ""
            ' Builds one placeholder per id. For three ids the result is "@id0,@id1,@id2", so the
            ' IN list carries the values as parameters.
            For i As Integer = 0 To strCurveArr.GetUpperBound(0)
                If i > 0 Then strParams &= ","
                strParams &= "@id" & i
            Next

            cnn = New SqlConnection(ConnectString)
            Dim cmd As SqlCommand = New SqlCommand("DELETE FROM SURVINFO WHERE WELL_ID IN (" + strParams + ")", cnn)
            For i As Integer = 0 To strCurveArr.GetUpperBound(0)
                ' CInt throws on an entry that is not numeric. The Catch then reports the error,
                ' and nothing has been deleted from the database at that point.
                cmd.Parameters.AddWithValue("@id" & i, CInt(strCurveArr(i)))
            Next

            cnn.Open()
            cmd.ExecuteNonQuery()
            cnn.Close()

            ' A new command is built for the second table, and the same parameter names are added
            ' to it again. The two deletes run as separate statements, so if this one fails, the
            ' SURVINFO rows are already gone.
            cmd = New SqlCommand("DELETE FROM tblWellPlanning WHERE WELLID IN (" + strParams + ")", cnn)
            For i As Integer = 0 To strCurveArr.GetUpperBound(0)
                cmd.Parameters.AddWithValue("@id" & i, CInt(strCurveArr(i)))
            Next

            cnn.Open()
            cmd.ExecuteNonQuery()
            cnn.Close()

        Catch ex As Exception
            LogException(ex, "", "")
            ' Unlike the button handlers, this failure is always shown to the user, not only in
            ' DebugMode.
            MessageBox.Show("Well_ID = " & CurContextCurve & vbCrLf & _
                            ex.Message & vbCrLf & ex.StackTrace, "Error in DeleteThisCurve()")
        Finally
            ' The connection is disposed on every exit path, including when Open or
            ' ExecuteNonQuery throws.
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the curve in CurContextCurve. It hides the checkbox, deletes the first SURVINFO row
    ''' loaded for that well, and deletes all of its planning rows. It runs no work or proposal
    ''' guard and leaves the SURVEYS table untouched.
    ''' </summary>
    Public Sub ClearSurveys()
        Try
            curCheckBoxCurve.Checked = False
            CurXSurveys(CStr(CurContextCurve)).IsDeleted = True
            curCheckBoxCurve.Visible = False
            SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            ' FillByWellID loads only this well's rows into the shared dataset table. Delete marks
            ' a row, and Update then sends the matching DELETE to the database.
            SurvinfoTableAdapter.FillByWellID(Me.DataSet_Target.survinfo, CurContextCurve)
            If DataSet_Target.survinfo.Rows.Count > 0 Then
                DataSet_Target.survinfo.Rows(0).Delete()
                SurvinfoTableAdapter.Update(DataSet_Target.survinfo)
            End If
            TblWellPlanningTableAdapter.Connection.ConnectionString = ConnectString
            TblWellPlanningTableAdapter.FillByWellID(DataSet_Target.tblWellPlanning, CurContextCurve)
            If DataSet_Target.tblWellPlanning.Rows.Count > 0 Then
                ' The loop counts down from the last row so that the indexes still to be visited
                ' stay valid even if Delete removes a row from the collection.
                For j As Integer = DataSet_Target.tblWellPlanning.Rows.Count - 1 To 0 Step -1
                    DataSet_Target.tblWellPlanning.Rows(j).Delete()
                Next
                TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show("Well_ID = " & CurContextCurve & vbCrLf & _
                            ex.Message & vbCrLf & ex.StackTrace, "Error in DeleteThisCurve()")
        End Try
    End Sub

    ''' <summary>
    ''' With blnCheckCurrentCurve set, deleting the work curve switches to the proposal curve, and
    ''' deleting the proposal curve switches to the work curve. If the other curve does not exist,
    ''' the method refuses with a message. With the flag False, no such guard runs. Planning rows
    ''' are deleted only when the viewer is in Field mode.
    ''' </summary>
    Public Sub DeleteSelectedCurve(ByVal CurveID As Integer, ByVal blnCheckCurrentCurve As Boolean)
        Try
            If blnCheckCurrentCurve Then
                If indexWorkCurve = CurveID Then
                    If indexProposalCurve <> -1 Then
                        ' The index is cleared before ChangeCurCurve runs. As a result, the later
                        ' proposal check cannot find this curve as the work curve.
                        indexWorkCurve = -1
                        ChangeCurCurve("PROPOSAL", False, True, True)
                    Else
                        MessageBox.Show("You can not delete this current work curve.", "Delete Work Curve", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    End If
                End If
                If indexProposalCurve = CurveID Then
                    If indexWorkCurve <> -1 Then
                        indexProposalCurve = -1
                        ChangeCurCurve("SURVEY", False, True, True)
                    Else
                        MessageBox.Show("You can not delete this current proposal curve.", "Delete Proposal Curve", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    End If
                End If
            End If

            ' The checkbox may be Nothing. The entry is flagged IsDeleted either way.
            If CurXSurveys(CStr(CurveID)).CheckBoxCurve IsNot Nothing Then
                CurXSurveys(CStr(CurveID)).CheckBoxCurve.Checked = False
            End If
            CurXSurveys(CStr(CurveID)).IsDeleted = True

            If CurXSurveys(CStr(CurveID)).CheckBoxCurve IsNot Nothing Then
                CurXSurveys(CStr(CurveID)).CheckBoxCurve.Visible = False
            End If
            SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, CurveID)
            If DataSet_Target.survinfo.Rows.Count > 0 Then
                DataSet_Target.survinfo.Rows(0).Delete()
                SurvinfoTableAdapter.Update(DataSet_Target.survinfo)
            End If

            If intViewer = TypeUsage.Field Then
                TblWellPlanningTableAdapter.Connection.ConnectionString = ConnectString
                TblWellPlanningTableAdapter.FillByWellID(DataSet_Target.tblWellPlanning, CurveID)
                If DataSet_Target.tblWellPlanning.Rows.Count > 0 Then
                    For j As Integer = DataSet_Target.tblWellPlanning.Rows.Count - 1 To 0 Step -1
                        DataSet_Target.tblWellPlanning.Rows(j).Delete()
                    Next
                    TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
                End If
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show("Well_ID = " & CurveID & vbCrLf & _
                            ex.Message & vbCrLf & ex.StackTrace, "Error in DeleteThisCurve()")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a curve's rows from SURVINFO, tblWellPlanning and SURVEYS, without touching the
    ''' interface. Failures are only logged and never shown.
    ''' </summary>
    Public Sub DeleteCurveFromDB(ByVal CurveID As Integer, ByVal ReloadCurveButtons As Boolean)
        Try
            SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, CurveID)
            If DataSet_Target.survinfo.Rows.Count > 0 Then
                DataSet_Target.survinfo.Rows(0).Delete()
                SurvinfoTableAdapter.Update(DataSet_Target.survinfo)
            End If
            TblWellPlanningTableAdapter.Connection.ConnectionString = ConnectString
            TblWellPlanningTableAdapter.FillByWellID(DataSet_Target.tblWellPlanning, CurveID)
            If DataSet_Target.tblWellPlanning.Rows.Count > 0 Then
                For j As Integer = DataSet_Target.tblWellPlanning.Rows.Count - 1 To 0 Step -1
                    DataSet_Target.tblWellPlanning.Rows(j).Delete()
                Next
                TblWellPlanningTableAdapter.Update(DataSet_Target.tblWellPlanning)
            End If
            ' The SURVEYS delete goes through ExecuteProjectSql, with CurveID passed together with
            ' the @f statement.
            ExecuteProjectSql("DELETE FROM SURVEYS WHERE Well_ID = @f", CurveID)

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Interactive delete of the curve in CurContextCurve. The order is: the system-trajectory
    ''' check, a confirmation wording based on whether this is the work, proposal or another curve,
    ''' the work and proposal guard, hiding the curve, and then, in Field mode only, deleting its
    ''' target lines and database rows.
    ''' </summary>
    Public Sub DeleteThisCurve()
        Dim TypeCurve As String
        Dim MsgCurve As String
        Dim TargetLineMsg As String
        Dim TargetLineExist As Boolean
        Dim strTimeNow As Date
        strTimeNow = Now
        Try
            ' When CheckSystemTrajectory returns True, the delete stops before the user is asked
            ' anything.
            If LT_Viewer.CheckSystemTrajectory(CurContextCurve, True) Then Exit Sub
            Select Case CurContextCurve
                Case indexWorkCurve
                    TypeCurve = "CURRENT WORK"
                    MsgCurve = "Current Work"
                Case indexProposalCurve
                    TypeCurve = "CURRENT PROPOSAL"
                    MsgCurve = "Current Proposal"
                Case Else
                    TypeCurve = "selected"
                    MsgCurve = "Selected"
            End Select
            TargetLineMsg = ""
            TargetLineExist = False
            ' Target lines are the child nodes of the curve's checkbox. Only a visible child
            ' counts, so hidden ones do not add "and its TARGET LINES" to the question.
            If CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items.Count = 0 Then
                TargetLineExist = False
            Else
                Dim i As Integer = 0
                For i = 0 To CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items.Count - 1
                    Dim CbxTargetLine As Xceed.SmartUI.Controls.OptionList.CheckBoxNode
                    CbxTargetLine = CurXSurveys(CStr(CurContextCurve)).CheckBoxCurve.Items(i)
                    If CbxTargetLine.Visible Then
                        TargetLineExist = True
                        Exit For
                    End If
                Next i
            End If
            If TargetLineExist Then
                TargetLineMsg = "and its TARGET LINES "
            End If
            Dim rep As System.Windows.Forms.DialogResult
            ' The default button is No, so pressing Enter cancels the delete.
            rep = MessageBox.Show("Do you want to permanently DELETE the " & TypeCurve & " curve " & TargetLineMsg & "from project?", "Delete The " & MsgCurve & " Curve", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If rep = Windows.Forms.DialogResult.No Then Exit Sub
            ' The switch to the other current curve happens only after the user confirms. Refusing
            ' here leaves the curve untouched.
            If indexWorkCurve = CurContextCurve Then
                If indexProposalCurve <> -1 Then
                    indexWorkCurve = -1
                    ChangeCurCurve("PROPOSAL", False, True, True)
                Else
                    MessageBox.Show("You can not delete this current work curve.", "Delete Work Curve", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            End If
            If indexProposalCurve = CurContextCurve Then
                If indexWorkCurve <> -1 Then
                    indexProposalCurve = -1
                    ChangeCurCurve("SURVEY", False, True, True)
                    ' A failure while refilling the curve data after the switch is only logged,
                    ' and the delete continues.
                    Try
                        FillFromCurveForGCurve()
                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try
                Else
                    MessageBox.Show("You can not delete this current proposal curve.", "Delete Proposal Curve", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            End If

            ' IsDeleted is set only when curCheckBoxCurve exists. Without it, the database delete
            ' below still runs in Field mode.
            If curCheckBoxCurve IsNot Nothing Then
                curCheckBoxCurve.Checked = False
                CurXSurveys(CStr(CurContextCurve)).IsDeleted = True

                curCheckBoxCurve.Visible = False
            End If

            ' Outside Field mode, the curve is only hidden in the interface and nothing is deleted
            ' from the database.
            If intViewer = TypeUsage.Field Then
                ' Target lines are deleted before the curve. A failure there is logged and does
                ' not stop the curve's own rows from being deleted.
                If Not TargetLineMsg = "" Then
                    Try
                        DeleteTargetLines(False)
                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try

                End If
                DeleteCurveFromDB(CurContextCurve, True)
            Else
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            MessageBox.Show("Well_ID = " & CurContextCurve & vbCrLf & _
                            ex.Message & vbCrLf & ex.StackTrace, "Error in DeleteThisCurve()")
        End Try
    End Sub

    ''' <summary>
    ''' Only the first point of the series gets a mark, and that mark shows the series title. Every
    ''' other point gets empty mark text.
    ''' </summary>
    Private Sub TargetTopFace_GetSeriesMark(series As Steema.TeeChart.Styles.Series, e As Steema.TeeChart.Styles.GetSeriesMarkEventArgs)
        If e.ValueIndex = 0 Then
            e.MarkText = series.Title
        Else
            e.MarkText = ""
        End If
    End Sub
    Private Sub TChartTopView_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs)

        Try
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If

        End Try
    End Sub

    Private Sub TChartTopView_Paint(sender As Object, e As PaintEventArgs)
        Try
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' indexChart 0 selects the VSP chart and 1 selects the top view. Any other value leaves
    ''' CurTChart as Nothing, so the axis read below throws, and the error is logged.
    ''' </summary>
    Private Sub TChartVSP_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim CurTChart As Steema.TeeChart.TChart = Nothing
            Select Case indexChart
                Case 0
                    CurTChart = Me.TChartVSP
                Case 1
                    CurTChart = Me.TChartTopView
            End Select
            ' Records the axis minimums at the moment the mouse button is pressed.
            VSPMinX0 = CurTChart.Axes.Bottom.Minimum
            VSPMinY0 = CurTChart.Axes.Left.Minimum
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try
    End Sub
End Class
