' Handles the home-tab ribbon commands of the 3D main form: help documents, videos and Quick Start
' images, project, structure, slot, target and curve dialogs, casing and lithology display
' toggles, first and second target selection, and the recent-projects menu. Most handlers read or
' set state shared across the form class, such as the current curve index, the current station and
' MD, the current project, and the first and second indices of the target collection. They then
' hand off to dialog, projection or render methods of the same class. The lithology toggle raises
' ResetCheckedProperty while it sets its own checkbox, so the CheckedChanged handler it triggers
' does nothing. Recent projects are backtick-delimited strings in a 1-based collection: field 0 is
' the menu caption, fields 1 and 2 are matched against project-tree node tags, and field 3 is the
' data file path.
Imports HawkEye
Imports System.IO
Imports CoolSoft.NumericUpDownEx
Imports Xceed.SmartUI.Controls
Imports Xceed.Editors
Imports System.Windows.Media.Media3D
Imports GaldeRo.TrueVision3D_Stuffs
Imports System.Math
Imports SmartPropertyGrid.Editors
Imports SmartPropertyGrid
Imports System.Runtime.InteropServices.Marshal
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports System.Data.Linq
Imports GaldeRo.Form3D
Imports System.Reflection
Imports Xceed.SmartUI
Imports Xceed.Grid
Imports Xceed.SmartUI.Controls.CheckedListBox
Imports System.Resources

Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Loads the Quick Start images once; missing or outdated images are fetched from the download folder
    ''' </summary>
    Private Sub Quickstart_MouseEnter(sender As Object, e As EventArgs) Handles Quickstart.MouseEnter
        ' The flag is raised before the load, not after it succeeds, so a failing load is not
        ' retried on every later hover.
        If CheckImagesToolTip = True Then Exit Sub
        CheckImagesToolTip = True
        Try
            AddImgToToolTip()
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Public Sub CheckAndLoadHotKeyMap()


    End Sub

    'Downloads the Quick Start images listed in the settings that are missing or outdated
    Public Sub AddImgToToolTip()
        Dim Quickstart_Images = Nothing
        ' The setting is read in its own Try; if reading fails the value stays Nothing and the
        ' method exits below.
        Try
            Quickstart_Images = My.Settings.QS_Images
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
        Dim arr() As String = Nothing
        If Quickstart_Images IsNot Nothing Then
            ' The setting is a comma-separated list whose 0-based entry i is the required version
            ' of image QS(i+1).png; for example "3,1" asks for version 3 of QS1.png and version 1
            ' of QS2.png.
            arr = Quickstart_Images.ToString.Split(",")
        Else
            Exit Sub
        End If

        If Not Directory.Exists(ApplicationPath & "/Images/QS") Then
            Directory.CreateDirectory(ApplicationPath & "/Images/QS")
        End If
        ' Downloads are written under the drive-based images folder and taken from a relative
        ' source folder that the download helpers resolve.
        Dim QS_FolderPath As String = DriveName & "GaldeRo\Images\QS\"
        Dim Src_FolderPath As String = "GaldeRo_Download\QS\"
        Dim ImgNo As Integer = 1
        Try
            ' Image numbers are 1-based, so the loop runs from 1 to the entry count, and entry
            ' imgIndex - 1 belongs to image imgIndex.
            For imgIndex As Integer = 1 To arr.GetUpperBound(0) + 1
                Dim FileName As String = QS_FolderPath & "QS" & imgIndex & ".png"
                ' A missing image is always fetched, whatever version is recorded for it.
                If Not File.Exists(FileName) Then
                    ' The progress window opens at the first download only; later iterations find
                    ' it already visible.
                    If Not frmProgress.Visible Then OpenfrmProgress("Downloading some images for Quick Start from Internet, please wait ...", True)
                    CheckAndTaiFile(Src_FolderPath, QS_FolderPath, "QS" & imgIndex & ".png")
                    ' The listed version is saved in the application's QS registry section so that
                    ' later runs can compare against it.
                    SaveSetting(strAppName, "QS", "QS" & imgIndex, arr(imgIndex - 1))
                Else
                    ' The stored version of an existing image is read back, defaulting to 1 when
                    ' none was saved.
                    ImgNo = CInt(GetSetting(strAppName, "QS", "QS" & imgIndex, 1))
                    ' A listed version higher than the stored one forces a fresh download; for
                    ' example, stored 1 and listed "3" downloads QS1.png again and stores 3.
                    If arr(imgIndex - 1) > ImgNo Then
                        If Not frmProgress.Visible Then OpenfrmProgress("Downloading some images for Quick Start from Internet, please wait ...", True)
                        GiveMsg.DownloadFile(Src_FolderPath, QS_FolderPath, "QS" & imgIndex & ".png")
                        SaveSetting(strAppName, "QS", "QS" & imgIndex, arr(imgIndex - 1))
                    End If
                End If
            Next
        Catch EX As Exception
            LogException(EX, "", "")
        Finally
            ' The progress window is hidden whether the downloads succeeded, failed or were never
            ' needed.
            SetInvisiblefrmProgress()
        End Try


        Try
            For k As Integer = 1 To arr.GetUpperBound(0) + 1
                Dim FileName As String = ApplicationPath & "/Images/QS/QS" & k & ".png"
                If File.Exists(FileName) Then

                End If
            Next
        Catch ex As Exception
            LogException(ex, "", "")
        Finally

        End Try
    End Sub

    Private Sub Quickstart_Click(sender As Object, e As EventArgs) Handles Quickstart.Click
        ' The guide's link comes from the Download registry section, with a built-in address used
        ' when none is stored.
        CheckAndDownloadDocuments("Quickstart Guide", My.Settings.QuickStart, GetSetting(strAppName, "Download", "QuickstartGuideLink", "https://downloads.example/images/DOWNLOADS/QuickstartGuide.pdf"))
    End Sub


    Private Sub UsersGuide_Click(sender As Object, e As EventArgs) Handles Usersguide.Click
        ' This works the same way as the Quick Start guide, using the user manual's own setting
        ' and registry link.
        CheckAndDownloadDocuments("User Manual", My.Settings.Manual, GetSetting(strAppName, "Download", "UserManualLink", "https://downloads.example/images/DOWNLOADS/UserManual.pdf"))
    End Sub

    Private Sub TutorialVideos_Click(sender As Object, e As EventArgs) Handles TutorialVideos.Click
        ' Local videos count as installed only when the folder and one specific video file both
        ' exist; otherwise the web link is opened.
        Dim strDriveName As String = GeneralModule.DriveName & "HawkEye\Training Videos\"
        If Directory.Exists(strDriveName) AndAlso File.Exists(strDriveName & "8.21 Presentation Plots Inkscape Setup Tricks.mp4") = True Then
            Try
                ' Explorer opens on the video folder, and the hint is shown only when
                ' Process.Start returns a process object.
                Dim i As Process = Process.Start("explorer.exe", strDriveName)
                If i IsNot Nothing Then
                    MessageBox.Show("Please select a tutorial video to watch from the pop-up ""Window Explorer"".", "GaldeRo Tutorial Videos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                LogException(ex, "", "")
            End Try
        Else
            AccessWebLink(My.Settings.TutorialVideos, "")
        End If
    End Sub


    Sub ConnecttblProjects()
        Try
            ' The connection string is set again before each fill so the adapter uses the current
            ' database, and only the current project's rows are loaded.
            TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
            TblProjectsTableAdapter.FillByProjectID(Me.DataSet_Target.tblProjects, CurProject.Project_ID)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TestConnection")
        End Try
    End Sub

    'Added to show About Screen
    Private Sub AboutGaldeRo_Click(sender As Object, e As EventArgs) Handles AboutHawkEye.Click
        frmAbout.ShowDialog(Me)

    End Sub

    Private Sub rbTargetLists_Click(sender As Object, e As EventArgs) Handles rbTargetList_2.Click
        ' Shows the target list for the current project's slot reference.
        ShowTargetsList(CurProject.CurSlotReference, "", 0, False)
    End Sub

    Private Sub rbAddQuickTarget_Click(sender As Object, e As EventArgs) Handles rbAddQuickTarget.Click
        Dim strmode As String = "work"
        If indexCurrentCurve = indexWorkCurve Then
            strmode = "work"
        Else
            strmode = "proposal"
        End If
        Try

            ' The current point's EW, NS and Subsea values are copied into the grid fields, and
            ' FromGridRow stays raised for the call below; Finally lowers it even when creation
            ' throws.
            FromGridRow = True
            With curPoint
                GridEW = .EW
                GridNS = .NS
                GridSubsea = .Subsea
            End With

            CreateNewTargetFromSelectedPoint()
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in rbAddQuickTarget")
        Finally
            FromGridRow = False
        End Try

    End Sub

    Private Sub rbAddLeaseLine_Click(sender As Object, e As EventArgs) Handles rbAddLeaseLine.Click
        ' A result of 0 from AddNewHardOrLeaseLine means no line was added, so the polygon editor
        ' is not opened.
        Dim intVal As Integer = AddNewHardOrLeaseLine("LEASE LINE", "Default Target", "", -1, True, "", 0, "", False, 0, "softblue.bmp", 70, 0)
        If intVal = 0 Then Exit Sub
        EditHard_LeaseLine_Polygon()
    End Sub

    Private Sub rbAddHardLine_Click(sender As Object, e As EventArgs) Handles rbAddHardLine.Click
        ' This is the same as the lease-line handler except for the line type passed first.
        Dim intVal As Integer = AddNewHardOrLeaseLine("HARD LINE", "Default Target", "", -1, True, "", 0, "", False, 0, "softblue.bmp", 70, 0)
        If intVal = 0 Then Exit Sub
        EditHard_LeaseLine_Polygon()
    End Sub


    Private Sub rbAddTargetPlane_Click(sender As Object, e As EventArgs) Handles rbAddTargetPlane.Click
        ' The index returned for the new plane becomes IndTarget, which the next two calls act on.
        IndTarget = CreateTargetPlane(False, False, True, -1, -1, "", True, 2000, 0, 0, -9999.9999, -9999.9999, 1000, 0, False)
        ProcessAdjustTarget()
        GoToTarget()
    End Sub


    Private Sub rbAddSideTrack_Click(sender As Object, e As EventArgs) Handles rbAddSideTrack.Click
        Dim blnReset As Boolean
        Dim intDblValue As Integer = 0

        ' The flag is raised here, so the curve comes from the current curve index through
        ' CurXSurveys.
        blnCurveFromTree = True
        CurContextCurve = indexCurrentCurve
        If blnCurveFromTree Then
            With CurXSurveys(CStr(CurContextCurve))
                ' A SURVEY curve becomes the work curve (type 1) and a PROPOSAL curve becomes the
                ' proposal curve (type 2); any other type clears the tree's context menu and
                ' aborts.
                Select Case .SurveyType.ToUpper
                    Case "SURVEY"
                        curIndexCurveType = 1
                        indexWorkCurve = CurContextCurve
                        indexCurrentCurve = indexWorkCurve
                    Case "PROPOSAL"
                        curIndexCurveType = 2
                        indexProposalCurve = CurContextCurve
                        indexCurrentCurve = indexProposalCurve
                    Case Else
                        SmartTreeView1.contextMenuStrip = Nothing
                        Exit Sub
                End Select
                ' The curve's look-at MD and station become the current position at which the
                ' sidetrack starts.
                currentMD = .LookAtMD
                indexCurrentStation = .LookAtStation
            End With
        Else
            With CollisionCurve
                ' In the collision-curve array, element 0 is the type code, element 9 the curve
                ' index and element 2 the station.
                Dim CurveType = CollisionCurve(0)
                If CurveType = "1" Then
                    curIndexCurveType = 1
                    indexWorkCurve = CollisionCurve(9)
                    indexCurrentCurve = indexWorkCurve
                ElseIf CurveType = "2" Then
                    curIndexCurveType = 2
                    indexProposalCurve = CollisionCurve(9)
                    indexCurrentCurve = indexProposalCurve
                Else
                    Exit Sub
                End If
                If Not blnTVDMenuIsClicked Then
                    indexCurrentStation = CollisionCurve(2)
                    currentMD = GetMDFromCollidedMesh()
                End If
            End With

        End If

        ' Selects the tree node for the curve's structure and slot.
        SearchSlotNode(CurXSurveys(indexCurrentCurve).STRUCTID, CurXSurveys(indexCurrentCurve).SlotID)

        ' This local curPoint shadows the form-level curPoint used by the quick-target handler.
        Dim curPoint As New InfoStation
        Dim dblTmp As Double = currentMD
        Dim intTmp As Integer = indexCurrentStation
        ' The NED point is computed at the current MD and station, with local copies passed in
        ' place of the shared currentMD and indexCurrentStation.
        Call CalculateCurrentNED(True, dblTmp, intTmp, curPoint, CurXSurveys(indexCurrentCurve).XSurvey, Nothing, False)
        blnAddSideTrackForCurve = True
        ' Any open sidetrack dialog is closed and released first, so only one instance exists.
        If Not frmAddSideTrack Is Nothing Then
            frmAddSideTrack.Close()
            frmAddSideTrack = Nothing
        End If

        blnAddSideTrackForCurve = True
        frmAddSideTrack = New AddSideTrack
        frmAddSideTrack.Show()
        ' Both flags are lowered once the dialog is shown, so the next call starts from the tree
        ' path again.
        blnTVDMenuIsClicked = False
        blnCurveFromTree = False


    End Sub

    Private Sub rbJobData_Click(sender As Object, e As EventArgs) Handles rbJobData.Click
        ' -1 means there is no context curve, so the job form opens for the job as a whole.
        CurContextCurve = -1
        ShowJobForm()
    End Sub


    Private Sub rbCasing_Click(sender As Object, e As EventArgs) Handles rbCasing.Click
        Try
            ' GetCurrentCurve returns -1 when no curve is current, and the casing dialog is then
            ' skipped.
            CurContextCurve = GetCurrentCurve()
            If CurContextCurve <> -1 Then
                Dim blnFromMenu As Boolean = False
                ShowCasingForm(blnFromMenu)
            End If

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    Private Sub rbShowCasings_CheckedChanged(sender As Object, e As EventArgs) Handles rbShowCasings.CheckedChanged
        ' Events raised while the form is loading are ignored.
        If blnForm3DLoading Then Exit Sub
        blnCasingOn = Not rbShowCasings.Checked
        ToggleShowCasing()
    End Sub

    Private Sub rbLithology_Click(sender As Object, e As EventArgs) Handles rbLithology.Click
        CurContextCurve = -1
        ShowLithologyForm("CUR")
    End Sub

    Private Sub rbShowLithologies_CheckedChanged(sender As Object, e As EventArgs) Handles rbShowLithologies.CheckedChanged
        ' The flag is raised while ToggleShowLithologies sets the checkbox itself, which stops
        ' this handler from toggling a second time.
        If ResetCheckedProperty Then Exit Sub
        ' The stored value is the inverse of the checkbox because ToggleShowLithologies negates it
        ' first; a checked box stores False, which the toggle turns into True.
        blnShowlithology = Not rbShowLithologies.Checked
        ToggleShowLithologies()
    End Sub
    Private Sub ToggleShowLithologies()
        Try
            blnShowlithology = Not blnShowlithology
            ' Both menu items are kept in step with the flag.
            mnuToggleLithilogy.Checked = blnShowlithology
            mnuShowLithology.Checked = blnShowlithology
            ' The choice is saved to the registry under Lithology_Flag.
            SaveSetting(strAppName, "Lithology", "Lithology_Flag", blnShowlithology)
            OnOffLithologies()
            ' The guard is raised before Checked is assigned, and Finally lowers it even if
            ' rendering throws.
            ResetCheckedProperty = True
            rbShowLithologies.Checked = blnShowlithology
            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            ResetCheckedProperty = False
        End Try


    End Sub

    Private Sub OnOffLithologies()
        ' Plane 2 needs both lithology and Euclidian display, plane 3 also needs split lithology,
        ' plane 4 needs lithology and picture lithology, and plane 5 is always off; with lithology
        ' and picture on but Euclidian off, only plane 4 shows.
        Plane(2).Enable(blnShowlithology AndAlso blnShowEuclidian)
        Plane(3).Enable(blnShowlithology AndAlso blnShowEuclidian AndAlso blnShowSplitLithology)
        Plane(4).Enable(blnShowlithology AndAlso blnShowPicLithology)
        Plane(5).Enable(False)
    End Sub

    Private Sub rbCurveList_Click(sender As Object, e As EventArgs) Handles rbCurveList.Click
        ShowCurveList()
    End Sub

    Private Sub rbCurrentPad_Click(sender As Object, e As EventArgs) Handles rbCurrentPad.Click
        ' The slot node is located first; its parent must be a structure node, whose tag starts
        ' with "STR", or nothing happens.
        SearchSlotNode(CurProject.LastStructure, CurProject.CurSlotReference)
        If selectedNode Is Nothing Then Exit Sub
        If ((selectedNode).ParentItem.Tag).StartsWith("STR") = False Then Exit Sub
        selectedNode = selectedNode.ParentItem

        ' In the structure tag, field 1 is the structure ID and field 2 the project ID.
        Dim strTag() As String = ((selectedNode.Tag).ToString).Split("`")
        Dim intStruct_Id As Integer = CInt(strTag(1))
        Dim intProjectID As Integer = CInt(strTag(2))
        ' The editor opens on the existing structure; on OK only that structure's row is refilled
        ' and the project node rebuilt, and Using disposes the dialog.
        Using frmNewStruct As New frmStructEditor
            frmNewStruct.blnAddNewStructure = False
            frmNewStruct.StructID = intStruct_Id
            If frmNewStruct.ShowDialog() = DialogResult.OK Then
                Me.StructTableAdapter.FillByStruct_ID(Me.DataSet_Target.Struct, intStruct_Id)
                JustFillProjectNode(OpenedProjectNode)
            End If
        End Using
    End Sub

    Private Sub rbCurrentSlot_Click(sender As Object, e As EventArgs) Handles rbCurrentSlot.Click
        SearchSlotNode(CurProject.LastStructure, CurProject.CurSlotReference)
        ProcessEditSlotData()
    End Sub

    Private Sub rbMagnetics_Click(sender As Object, e As EventArgs) Handles rbMagnetics.Click
        Dim CurveIndex As Integer = GetCurrentCurve()
        ' The magnetics form opens only when a current curve exists.
        If CurveIndex <> -1 Then ShowMagneticFormForCurve(CurveIndex)
    End Sub

    Private Sub rbGeodetics_Click(sender As Object, e As EventArgs) Handles rbGeodetics.Click
        ShowGeodeticsForm(selectedNode)
        ' The project row is refilled after the geodetics dialog closes, so the dataset matches
        ' the database.
        ConnecttblProjects()
    End Sub

    Private Sub rbFirstTarget_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rbFirstTarget.SelectedIndexChanged
        ' Changes with no selection, or those raised while the data source is being bound, are
        ' ignored.
        If rbFirstTarget.SelectedItem Is Nothing Then Exit Sub
        If blnSetingDataSource Then Exit Sub
        Dim intTargetID As Integer
        Dim Target As XTarget
        Dim blndefaultTarget As Boolean
        Dim targetindex As Long
        ' The selected value is the target ID, and XTARGETS is keyed by its string form.
        intTargetID = rbFirstTarget.SelectedValue
        If XTARGETS.IsContain(CStr(intTargetID)) Then
            Target = XTARGETS(CStr(intTargetID))
            ' A hidden target is shown again and its checkbox ticked before it becomes target 1.
            If Not Target.TargetMesh.IsMeshEnabled Then
                Target.TargetMesh.Enable(True)
                targetindex = Target.Index
                If Not chkBoxTargets(targetindex).Checked Then
                    chkBoxTargets(targetindex).Checked = True
                End If

            End If
            ' In field mode, the checkbox entry of the previous first target goes back to the
            ' normal font and image before the new one is assigned.
            If blnFieldMode Then
                If XTARGETS.FirstIndex > 0 Then
                    If XTARGETS(XTARGETS.FirstIndex) IsNot Nothing Then
                        With chkBoxTargets(XTARGETS(XTARGETS.FirstIndex).Index)
                            .Font = NormalTreeviewFont
                            .ImageIndex = Projcurv2

                        End With
                    End If
                End If
            End If
            ' The target is marked as target 1 before FirstIndex records its ID.
            Target.SetAsTarget1(False)
            XTARGETS.FirstIndex = intTargetID
            Target = Nothing
        Else
            ' ID -2 stands for the waypoint entry, not a target in the collection.
            If intTargetID = -2 Then
                SetWayPointAsTarget1(False)
            Else

                If blnFieldMode Then
                    If XTARGETS.FirstIndex > 0 Then
                        If XTARGETS(XTARGETS.FirstIndex) IsNot Nothing Then
                            With chkBoxTargets(XTARGETS(XTARGETS.FirstIndex).Index)
                                .Font = NormalTreeviewFont
                                .ImageIndex = Projcurv2

                            End With
                        End If
                    End If
                End If
                ' Any other ID not in the collection clears target 1: slant and aligned
                ' auto-calculation are switched off and projections 5 and 6 are rebuilt.
                ClassProjection.Target_1 = -1
                chkSlantAutoCalc2.Checked = False
                ClassProjection.SlantAutoFlag = 0
                chkAlignedAutoCalc2.Checked = False
                ClassProjection.AlignAutoFlag = 0
                CreateXProjections(5, False, -1000, 0, 0, 0, 0, 0, False, True)
                CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
            End If

        End If


    End Sub
    Private Sub rbSecondTarget_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rbSecondTarget.SelectedIndexChanged
        ' The selection is read late-bound through sender.
        If sender.selecteditem Is Nothing Then Exit Sub
        If blnSetingDataSource Then Exit Sub
        Dim intTargetID As Integer
        Dim Target As XTarget
        Dim blndefaultTarget As Boolean
        Dim targetindex As Long
        intTargetID = rbSecondTarget.SelectedValue
        If XTARGETS.IsContain(CStr(intTargetID)) Then
            Target = XTARGETS(CStr(intTargetID))
            If Not Target.TargetMesh.IsMeshEnabled Then
                Target.TargetMesh.Enable(True)
                targetindex = Target.Index
                If Not chkBoxTargets(targetindex).Checked Then
                    chkBoxTargets(targetindex).Checked = True
                End If

            End If
            If blnFieldMode Then
                If XTARGETS.SecondIndex > 0 Then
                    If XTARGETS(XTARGETS.SecondIndex) IsNot Nothing Then
                        chkBoxTargets(XTARGETS(XTARGETS.SecondIndex).Index).Font = NormalTreeviewFont
                        chkBoxTargets(XTARGETS(XTARGETS.SecondIndex).Index).ImageIndex = Projcurv2

                    End If
                End If
            End If

            Target.SetAsTarget2(False)
            XTARGETS.SecondIndex = intTargetID
            Target = Nothing
        Else
            If intTargetID = -2 Then
                SetWayPointAsTarget2(False)
            Else
                If blnFieldMode Then
                    If XTARGETS.SecondIndex > 0 Then
                        If XTARGETS(XTARGETS.SecondIndex) IsNot Nothing Then
                            chkBoxTargets(XTARGETS(XTARGETS.SecondIndex).Index).Font = NormalTreeviewFont
                            chkBoxTargets(XTARGETS(XTARGETS.SecondIndex).Index).ImageIndex = Projcurv2

                        End If
                    End If
                End If
                ' Clearing target 2 resets only aligned auto-calculation and rebuilds only
                ' projection 6, because slant depends on target 1 alone.
                ClassProjection.Target_2 = -1
                chkAlignedAutoCalc2.Checked = False
                ClassProjection.AlignAutoFlag = 0
                CreateXProjections(6, False, -1000, 0, 0, 0, 0, 0, False, True)
            End If

        End If

    End Sub

    Private Sub AddRecentProject(strProject As String)
        If OpenedProjects.Count > 0 Then
            Dim items As Integer = OpenedProjects.Count
            ' Case-insensitive duplicates are removed walking backward from Count to 1, since the
            ' collection is 1-based and each removal shifts later items.
            For i As Integer = items To 1 Step -1
                If strProject.ToLower = OpenedProjects.Item(i).ToString.ToLower Then
                    OpenedProjects.Remove(i)
                End If
            Next
        End If

        ' At most one oldest entry is dropped per call, so the list holds at most six; six entries
        ' become five and then six again after the add.
        If OpenedProjects.Count > 5 Then OpenedProjects.Remove(1)
        OpenedProjects.Add(strProject)

        If OpenedProjects.Count > 0 Then
            ' The menu is rebuilt newest first, and each item's Tag holds its 1-based collection
            ' index for the click handler.
            rbRecentProjects.DropDownItems.Clear()
            Dim items As Integer = OpenedProjects.Count
            For i As Integer = items To 1 Step -1
                Dim itmVal As String() = OpenedProjects.Item(i).ToString.Split("`")
                Dim mnuItm As New ToolStripMenuItem(itmVal(0))
                AddHandler mnuItm.Click, AddressOf rbProjectItem_Click
                mnuItm.Tag = i
                rbRecentProjects.DropDownItems.Add(mnuItm)
            Next
        End If
    End Sub

    Private Sub rbProjectItem_Click(sender As Object, e As EventArgs)
        Dim obj As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The Tag set by AddRecentProject picks the entry, which is split into its backtick
        ' fields.
        Dim RecentProjects As String() = OpenedProjects.Item(CInt(obj.Tag)).split("`")
        Dim bFound As Boolean
        ' When the entry's data file is the one already open, the tree is searched: tag field 1 of
        ' a top-level child is matched to field 2, then tag field 1 of its children to field 1.
        If RecentProjects(3) = GaldeRoFilePath Then
            bFound = False
            For Each Node As SmartItem In SmartTreeView1.Items.Item(0).Items
                Dim arr() As String = Node.Tag.split("`")
                Dim BeoneTitle As String = arr(1)
                If BeoneTitle = RecentProjects(2) Then
                    Dim BeOneNode As Xceed.SmartUI.Controls.TreeView.Node = CType(Node, Xceed.SmartUI.Controls.TreeView.Node)
                    BeOneNode.Expanded = True
                    For Each tmpNode As SmartItem In BeOneNode.Items
                        Dim arr1() As String = tmpNode.Tag.split("`")
                        Dim Project As String = arr1(1)
                        If Project = RecentProjects(1) Then
                            Dim ProjectNode As Xceed.SmartUI.Controls.TreeView.Node = CType(tmpNode, Xceed.SmartUI.Controls.TreeView.Node)
                            ProjectNode.Expanded = True
                            bFound = True
                            Exit For
                        End If
                    Next

                    Exit For
                End If
            Next
            ' A project not found in the tree is loaded through ProcessInputFormat with a
            ' "field2|field1" criteria string after the current criteria are saved.
            If bFound = False Then
                SaveFieldCriteria()
                Dim strCriteria As String = RecentProjects(2) & "|" & RecentProjects(1)
                ProcessInputFormat(2, False, strCriteria, True)
            End If
        Else
            ' The new path is set and saved before the existence check, and a missing file only
            ' removes its menu item.
            GaldeRoFilePath = RecentProjects(3)
            SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", GaldeRoFilePath)
            If IO.File.Exists(GaldeRoFilePath) = False Then
                MessageBox.Show("The selected project' data file does not exist. Please select another one.", "GaldeRo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.rbRecentProjects.DropDownItems.Remove(obj)
            Else
                Dim strCriteria As String = RecentProjects(2) & "|" & RecentProjects(1)
                ProcessInputFormat(2, False, strCriteria, True)
                If Me.rbRecentFiles.DropDownItems.Count > 0 Then
                    ' Matching recent-file items are removed walking backward, so removals do not
                    ' shift items still to be visited.
                    For l As Integer = Me.rbRecentFiles.DropDownItems.Count - 1 To 0 Step -1
                        Dim mnuItms As ToolStripMenuItem = CType(Me.rbRecentFiles.DropDownItems.Item(l), ToolStripMenuItem)
                        If mnuItms.Text.ToLower = RecentProjects(3).ToLower Then
                            ' Remove is called only when the tag is a valid index into
                            ' OpenedGalderoFiles.
                            If Me.rbRecentFiles.DropDownItems.Item(l).Tag <= OpenedGalderoFiles.Count - 1 Then
                                OpenedGalderoFiles.Remove(CInt(Me.rbRecentFiles.DropDownItems.Item(l).Tag))
                                Me.rbRecentFiles.DropDownItems.Remove(Me.rbRecentFiles.DropDownItems.Item(l))
                            End If
                            ' The Tags of the items after the removed one are renumbered to track
                            ' their shifted positions.
                            For j As Integer = l + 1 To Me.rbRecentFiles.DropDownItems.Count - 1
                                Me.rbRecentFiles.DropDownItems(j).Tag = j - 1
                            Next
                        End If
                    Next
                End If

                ' The file is added back through AddRecentFile, making it the latest entry.
                AddRecentFile(GaldeRoFilePath)

            End If
        End If


    End Sub

    Private Sub rbnewprojectwizard_Click(sender As Object, e As EventArgs) Handles rbNewProjectWizard.Click
        ShowProjectWizard()
    End Sub


End Class
