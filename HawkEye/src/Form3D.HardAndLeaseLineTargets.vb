' Handles target editing in the 3D form and the project file commands. The texture label and four
' toolbar buttons act on the selected target, which IndTarget gives as a 1-based position in
' XTARGETS. AddNewHardOrLeaseLine and the clone routines create targets through
' CreateNewTargetForProposal, then select the new entry at XTARGETS.Count. Hard and lease lines
' also get their polygon points written to the TARGPOLY table before the line is rebuilt.
' ShowOpenFileDialog routes open, new, merge, export and import requests by a numeric code.
' Merge2Databases sets the module-level source connection string that FillSourceDatatable later
' queries.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml
Imports Ab3d.PowerToys
Imports Ab3d.Visuals
Imports DMSInputer
Imports Microsoft.Reporting.WinForms
Imports TrueVision3D
Imports Xceed.Grid
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ButtonItem
Imports Xceed.SmartUI.Controls.CheckedListBox
Imports Xceed.SmartUI.Controls.ColorPickerItem
Imports Xceed.SmartUI.Controls.SmartPanel
Imports Xceed.Editors
Imports MTGGDATEPER = Xceed.Editors.MaskedTextBlock.TextBlockLabelPermanence

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' The label's Tag holds a Boolean that switches the texture picker on or off, and the click
    ''' handler checks it first.
    ''' </summary>
    Friend WithEvents TextureLabel As System.Windows.Forms.Label
    Friend WithEvents toolSetAsTarget1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSetAsTarget2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolGoToTarget As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolCloneTarget As System.Windows.Forms.ToolStripButton

    Private Sub TextureLabel_Click(sender As Object, e As EventArgs) Handles TextureLabel.Click

        ' When Tag is False the click does nothing, so the picker cannot change the texture while
        ' it is switched off.
        If TextureLabel.Tag = False Then Exit Sub

        MyParentForm = Me.Name
        Dim frmTexture As New Textures

        With frmTexture
            .FolderPath = ApplicationPath & "\" & "Textures"
            .strFilter = "*.bmp"
            .FromTextureForm = True
            ' The dialog opens with the current texture already chosen, so cancelling leaves the
            ' target as it was.
            .picturePath = ApplicationPath & "\" & "Textures" & "\" & CurTarget.Texture_Name

            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                CurTarget.Texture_Name = .fileName
                ' The texture is registered in the 3D engine under the target's ID, so each target
                ' keeps its own texture entry and a later load for the same ID points it at the
                ' new file.
                TrueVision3D_Stuffs.TextureFactory.LoadTexture(ApplicationPath & "\" & "Textures" & "\" & CurTarget.Texture_Name, CStr(CurTarget.Targ_Id), -1, -1, CONST_TV_COLORKEY.TV_COLORKEY_NO, True, True)

                ' A target opened from the target list is stored in TargetListRow rather than in
                ' XTARGETS, and TarAdjustForTarList marks that row as changed so it can be handled
                ' later.
                If Not IsFromTargetList Then
                    XTARGETS(IndTarget).TargetInfo.Texture_Name = CurTarget.Texture_Name
                Else
                    TargetListRow.Texture_Name = CurTarget.Texture_Name
                    TarAdjustForTarList = True
                End If

                ' The sender is the clicked label, and it shows the chosen bitmap as a preview.
                sender.Image = Image.FromFile((ApplicationPath & "\" & "Textures" & "\" & CurTarget.Texture_Name).Replace("\"c, Path.DirectorySeparatorChar))
                EDITTARGETGROUP.Tag = True


                QP_QuickPlotComponents.UpdatePlotsFromOutsideEvents()
            End If

            ' This refresh runs even when the dialog was cancelled, but only for targets in the 3D
            ' collection.
            If Not IsFromTargetList Then
                UpdateColorAndTexture()
            End If


            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            .Dispose()


        End With

    End Sub

    ''' <summary>
    ''' One handler serves all four buttons and chooses the action by the button's Name. The Align
    ''' names in the cases below let buttons with those names share the same code.
    ''' </summary>
    Private Sub ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        toolSetAsTarget1.Click,
        toolSetAsTarget2.Click,
        toolGoToTarget.Click, toolCloneTarget.Click


        Dim tool As ToolStripButton = CType(sender, ToolStripButton)


        ' IndTarget is 1-based, so 0 means no target is selected. A deleted target is also
        ' refused, so none of the actions can run on a stale selection.
        If IndTarget = 0 OrElse XTARGETS(IndTarget).IsDeleted Then
            Select Case tool.Name
                Case "toolAlignSetAsTarget1"

                    MessageBox.Show("Please click on a target on 3D screen before clicking on this icon to set the first target.")
                Case "toolAlignSetAsTarget2"


                    MessageBox.Show("Please click on a target on 3D screen before clicking on this icon to set the second target.")
            End Select

            Exit Sub
        End If

        Select Case tool.Name
            Case "toolAlignSetAsTarget1", "toolSetAsTarget1"


                ' The chosen target's tree entry is ticked so that it is checked while it holds
                ' the role.
                If Not chkBoxTargets(IndTarget).Checked Then
                    chkBoxTargets(IndTarget).Checked = True
                End If

                If blnFieldMode Then


                    ' FirstIndex holds a TARG_ID, and a value of 0 (Nothing) means no first target
                    ' is set. The key lookup turns that ID back into a tree position so the
                    ' previous holder can go back to its normal font and image.
                    If XTARGETS.FirstIndex <> Nothing AndAlso XTARGETS.IsContain(CStr(XTARGETS.FirstIndex)) Then

                        Dim CurItem = chkBoxTargets(XTARGETS(CStr(XTARGETS.FirstIndex)).Index)
                        CurItem.Font = NormalTreeviewFont
                        CurItem.ImageIndex = Projcurv2
                    End If

                End If


                ' The target is flagged first, then its ID is saved as FirstIndex, then
                ' ChangeTarget1Or2 is told about role 1. The next use of this button relies on
                ' FirstIndex being current.
                XTARGETS(IndTarget).SetAsTarget1(True)
                XTARGETS.FirstIndex = XTARGETS(IndTarget).TargetInfo.TARG_ID
                ChangeTarget1Or2(1, XTARGETS(IndTarget).TargetInfo.TARG_ID)

            Case "toolAlignSetAsTarget2", "toolSetAsTarget2"

                If Not chkBoxTargets(IndTarget).Checked Then
                    chkBoxTargets(IndTarget).Checked = True
                End If

                If blnFieldMode Then

                    ' Works the same way as the first-target branch, using SecondIndex and role 2.
                    If XTARGETS.SecondIndex <> Nothing AndAlso XTARGETS.IsContain(CStr(XTARGETS.SecondIndex)) Then

                        Dim CurItem = chkBoxTargets(XTARGETS(CStr(XTARGETS.SecondIndex)).Index)
                        CurItem.Font = NormalTreeviewFont
                        CurItem.ImageIndex = Projcurv2
                    End If
                End If
                XTARGETS(IndTarget).SetAsTarget2(True)
                XTARGETS.SecondIndex = XTARGETS(IndTarget).TargetInfo.TARG_ID
                ChangeTarget1Or2(2, XTARGETS(IndTarget).TargetInfo.TARG_ID)
            Case "toolGoToTarget", "toolAlignGoToTarget"
                GoToTarget()

            Case "toolCloneTarget"
                CloneNormalTarget()


        End Select
    End Sub

    ''' <summary>
    ''' Creates a hard-line or lease-line target, or reuses an existing one, and fills its TARGPOLY
    ''' points from one of four sources. It returns the target's TARG_ID, or 0 when creation fails
    ''' or no target can be found.
    ''' </summary>
    Public Function AddNewHardOrLeaseLine(ByVal strShape As String _
                                          , Optional ByVal TargetName As String = "Default Target" _
                                          , Optional ByVal strSpecialHardLine As String = "" _
                                          , Optional ByVal intColor As Integer = -1, Optional ByVal IsFromGeo As Boolean = True,
                                          Optional ByVal strCoorFromViewer As String = "",
                                          Optional ByVal LeaselineThickness As Double = Nothing, Optional ByVal ObjectUid As String = "",
                                          Optional ByVal IsCurrentTarget As Boolean = False, Optional ByVal TargetID As Integer = 0,
                                          Optional ByVal strTexture As String = "softblue.bmp", Optional ByVal intTranslucency As Integer = 70, Optional ByVal IsInner As Integer = 0) As Integer

        ' The key ends in Lease_HardLine. That separates these targets from the CloneTarget and
        ' CloneFormation keys used by the clone routines.
        Dim strKey = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|Lease_HardLine"
        Dim arrSpecialHardLine() As String, TargetID_Add As Integer
        ' Without special hard-line data, a target that does not come from Geo passes its
        ' thickness, ObjectUid, IsCurrentTarget and TargetID. A target from Geo uses -1, a blank
        ' uid, False and 0 instead.
        If strSpecialHardLine = "" Then
            If Not IsFromGeo Then

                If (CreateNewTargetForProposal(TargetName, strShape, strKey, -1, -1, LeaselineThickness, intTranslucency, -1, -1, 0, 0, -0.99999, -0.99999, 0, 0, 0, strTexture, 0, 0, 0, 0, 0, 0, -1, intColor, "", 0, 0, ObjectUid, IsCurrentTarget, TargetID, IsInner, 0, 0)) = 0 Then Return 0

            Else
                If (CreateNewTargetForProposal(TargetName, strShape, strKey, -1, -1, -1, intTranslucency, -1, -1, 0, 0, -0.99999, -0.99999, 0, 0, 0, strTexture, 0, 0, 0, 0, 0, 0, -1, intColor, "", 0, 0, " ", False, 0, IsInner, 0, 0)) = 0 Then Return 0

            End If
        Else
            ' Field 0 of the special hard-line string is the target name. Fields 1 to 6 hold two
            ' points, which are read further down.
            arrSpecialHardLine = strSpecialHardLine.Split("|")
            ' When IsCurrentTarget is set, nothing is created here, and the existing target found
            ' by TargetID is filled instead.
            If Not IsCurrentTarget Then
                If CreateNewTargetForProposal(arrSpecialHardLine(0), strShape, strKey, -1, -1, -1, intTranslucency, -1, -1, 0, 0, -0.99999, -0.99999, 0, 0, 0, strTexture, 0, 0, 0, 0, 0, 0, -1, intColor, "", 0, 0, ObjectUid, IsCurrentTarget, TargetID, IsInner, 0, 0) = 0 Then Return 0
            End If
        End If

        ' A new target is always appended, so it sits at position Count. An existing one is found
        ' by its ID as a string key.
        If IsCurrentTarget Then
            IndTarget = XTARGETS(CStr(TargetID)).Index
        Else
            IndTarget = XTARGETS.Count
        End If


        If IndTarget = 0 Then Return 0

        TargetID_Add = XTARGETS(IndTarget).TargetInfo.TARG_ID
        ' ClearBeforeFill empties the table before loading, so it holds only this target's points
        ' in ascending order, and the rows added below go to this target.
        TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
        TARGPOLYTableAdapter.ClearBeforeFill = True
        TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, TargetID_Add)
        If TargetName = "Default Target" Then

            If strSpecialHardLine = "" Then
                Dim i As Integer
                ' Adds a two-point placeholder line. With LENUNIT set, i=0 gives (0,0,0) and i=1
                ' gives (100,100,0). Otherwise the second point is (30,30,0).
                For i = 0 To 1
                    Dim NewPolyRow = DataSet_Target.TARGPOLY.NewRow
                    Dim strMultiplier As Double = IIf(LENUNIT, 100, 30)
                    With NewPolyRow
                        .Item("TARG ID") = TargetID_Add
                        .Item("ORDER") = i
                        .Item("X Point") = strMultiplier * (i)
                        .Item("Y Point") = strMultiplier * (i)
                        .Item("Z Point") = 0
                    End With
                    DataSet_Target.TARGPOLY.Rows.Add(NewPolyRow)
                Next
            Else
                ' Step 3 from 1 runs i=1 and then i=4, so each point is read as an order, X, Y
                ' triple. For example, "Name|0|10|20|1|30|40" gives order 0 at (10,20) and order 1
                ' at (30,40). At least seven fields are needed.
                For i As Integer = 1 To 4 Step 3
                    Dim NewPolyRow = DataSet_Target.TARGPOLY.NewRow
                    Dim strMultiplier As Double = IIf(LENUNIT, 100, 30)
                    With NewPolyRow
                        .Item("TARG ID") = TargetID_Add
                        .Item("ORDER") = arrSpecialHardLine(i)
                        .Item("X Point") = arrSpecialHardLine(i + 1)
                        .Item("Y Point") = arrSpecialHardLine(i + 2)
                        .Item("Z Point") = 0
                    End With

                    DataSet_Target.TARGPOLY.Rows.Add(NewPolyRow)
                Next
            End If


        Else

            If IsFromGeo Then
                Dim i As Integer

                ' Each Geo entry is "Easting|Northing" in absolute grid coordinates.
                For i = 0 To Geo.arrGridLeaseLine.GetUpperBound(0)

                    Dim NewPolyRow = DataSet_Target.TARGPOLY.NewRow
                    Dim arrLease = Geo.arrGridLeaseLine(i).Split("|")
                    Dim TempEasting = CDbl(arrLease(0))
                    Dim TempNorthing = CDbl(arrLease(1))


                    With NewPolyRow
                        .Item("TARG ID") = TargetID_Add
                        .Item("ORDER") = i
                        ' Subtracting the project origin makes the point local. For example,
                        ' easting 500100 with an origin easting of 500000 becomes X = 100.
                        .Item("X Point") = TempEasting - CurProject.OriginEasting
                        .Item("Y Point") = TempNorthing - CurProject.OriginNorthing
                        .Item("Z Point") = 0
                    End With

                    DataSet_Target.TARGPOLY.Rows.Add(NewPolyRow)

                Next
            Else

                ' Viewer coordinates separate points with "|" and X from Y with a backtick. They
                ' are stored as given, with no origin shift.
                arrSpecialHardLine = strCoorFromViewer.Split("|")
                ' Fewer than two points adds no rows, so the line keeps only the points already
                ' stored in the table.
                If arrSpecialHardLine.GetLength(0) >= 2 Then
                    Dim i As Integer

                    For i = 0 To arrSpecialHardLine.GetUpperBound(0)
                        Dim temarr = arrSpecialHardLine(i).Split("`")
                        Dim NewPolyRow = DataSet_Target.TARGPOLY.NewRow
                        Dim strMultiplier As Double = IIf(LENUNIT, 100, 30)
                        With NewPolyRow
                            .Item("TARG ID") = TargetID_Add
                            .Item("ORDER") = i
                            .Item("X Point") = temarr(0)
                            .Item("Y Point") = temarr(1)
                            .Item("Z Point") = 0
                        End With

                        DataSet_Target.TARGPOLY.Rows.Add(NewPolyRow)
                    Next
                End If
            End If


        End If

        ' The new rows are written first, then reloaded from the database in ascending order for
        ' GetAllProperties. The second Update writes any row changes made after the reload.
        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)


        TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, TargetID_Add)
        GetAllProperties()
        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

        ' The scene centre is recomputed before the line is rebuilt from the table, so the new
        ' points are placed against the updated centre.
        GetCenterSpace(Floorscale)
        UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)

        Return TargetID_Add

    End Function

    ''' <summary>
    ''' Clones the first target when one is set (FirstIndex holds a TARG_ID above 0). Otherwise it
    ''' clones the target at position 1.
    ''' </summary>
    Public Sub CreateTargetForSWell()

        Dim strKey = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|" & "CloneTarget"
        Dim RowIndex As Integer = 1
        If XTARGETS.FirstIndex > 0 Then
            RowIndex = XTARGETS(CStr(XTARGETS.FirstIndex)).Index
        End If


        ' The source target's TARG_ID goes in the ninth argument, the same slot CloneNormalTarget
        ' and CloneFormationTarget use. The key ends in CloneTarget.
        CreateNewTargetForProposal("Default Target", "CYLINDER", strKey, -1, -1, -1, -1, -1, XTARGETS(RowIndex).TargetInfo.TARG_ID, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)


    End Sub

    ''' <summary>
    ''' Clones the selected target, selects the clone, recentres the scene and runs the adjust step.
    ''' By default it then flies the view to the clone.
    ''' </summary>
    Private Sub CloneNormalTarget(Optional ByVal FlyToTarget As Boolean = True)

        If IndTarget = 0 OrElse XTARGETS(IndTarget).IsDeleted Then Exit Sub
        Dim strKey = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|CloneTarget"
        CreateNewTargetForProposal("Default Target", "CYLINDER", strKey, -1, -1, -1, -1, -1, XTARGETS(IndTarget).TargetInfo.TARG_ID, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
        ' CreateNewTargetForProposal appends, so the clone is at position Count.
        IndTarget = XTARGETS.Count
        GetCenterSpace(Floorscale)
        ProcessAdjustTarget()
        If FlyToTarget Then
            GoToTarget()
        End If

    End Sub

    ''' <summary>
    ''' Unlike CloneNormalTarget, this has no selection check and does not recentre or adjust.
    ''' IndTarget must point at a live target before the call.
    ''' </summary>
    Private Sub CloneFormationTarget()

        Dim strKey = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|CloneFormation"
        CreateNewTargetForProposal("Default Target", "CYLINDER", strKey, -1, -1, -1, -1, -1, XTARGETS(IndTarget).TargetInfo.TARG_ID, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, -1, "", 0, 0, " ", False, 0, 0, 0, 0)
        IndTarget = XTARGETS.Count

    End Sub


    ''' <summary>
    ''' Copies the template at RootFilePath to the chosen path, overwriting any file there. The new
    ''' path is stored both in HawkEyeFilePath and in the saved setting used by the file dialogs,
    ''' and the project is then loaded from it.
    ''' </summary>
    Private Sub GetDefaultDataFile(ByVal NewHawkEyeFilePath As String)

        Dim strNewHawkEyeFilePath As String

        strNewHawkEyeFilePath = NewHawkEyeFilePath
        File.Copy(RootFilePath, strNewHawkEyeFilePath, True)
        HawkEyeFilePath = NewHawkEyeFilePath
        SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)
        ProcessInputFormat(2, True, "", True)
    End Sub

    ''' <summary>
    ''' Codes: 0 opens a file, 1 creates a new project, 2 merges, 3 exports the project, 4 exports
    ''' WinSERVE, 5 copies the file, 6 imports COMPASS and 7 imports WinSERVE. An empty path from a
    ''' dialog means it was cancelled.
    ''' </summary>
    Private Sub ShowOpenFileDialog(Optional ByVal ProcessingCode As Short = 0)

        Select Case ProcessingCode
            Case 1
                Dim strNewHawkEyeFilePath As String

                strNewHawkEyeFilePath = SaveDialog("HawkEye.mdf", "Form3DSettings", "DoubleClickedFilePath", "", True, True, "", "Create New Hawkeye Project")

                If strNewHawkEyeFilePath <> "" Then

                    Call GetDefaultDataFile(strNewHawkEyeFilePath)
                End If

            Case 0
                Dim fname As String = OpenDialog(False, False, "", "", "HawkEye Data File (*.HawkEye.mdf),(*.HawkEye)|*.HawkEye.mdf;*.HawkEye", 0, "Open Hawkeye File", True, "Form3DSettings", "DoubleClickedFilePath")
                If fname <> "" Then
                    ' Pending window messages are handled so the dialog finishes closing before
                    ' the file opens.
                    Application.DoEvents()
                    Call OpenHawkEyeFile(fname)
                End If

            Case 7
                Dim FileName = OpenDialog(False, False, "", "", "WinSERVE File (*.svy)|*.svy", 0, "Select WinSERVE File To Open", True, "Form3DSettings", "SVYFolder")
                If FileName <> "" Then
                    ' GetDataFromWinSERVEFiles reads the shared FileNames array, so it is set to
                    ' the single chosen file first.
                    FileNames = {FileName}
                    GetDataFromWinSERVEFiles()
                End If

            Case 6
                Dim fname As String = OpenDialog(False, False, "", "", "Compass Transfer File (*.edm.xml)|*.edm.xml", 0, "Import COMPASS Transfer File", True, "Form3DSettings", "CompassFolder")

                If fname <> "" Then

                    GetDataFromCompassFiles(fname)

                End If

            Case 2
                Dim fname As String = OpenDialog(False, False, "", "", "HawkEye Data File (*.HawkEye.mdf)|*.HawkEye.mdf", 0, "Select HawkEye Data File To Merge With Current Opened Hawkeye Data File", True, "Form3DSettings", "DoubleClickedFilePath")
                If fname <> "" Then
                    Call RenderTV(0, True)
                    ' The source connection string is the strSQLLocalDB prefix followed by the
                    ' chosen file and a semicolon. The text "False" turns off server upload in
                    ' Merge2Databases.
                    Call Merge2Databases(ConnectString, strSQLLocalDB & fname & ";", False)

                End If
            Case 3
                Dim strExportFilePath As String = SaveDialog("HawkEye.mdf", "Form3DSettings", "DoubleClickedFilePath", "", True, False, "", "Save Current Project As New HawkEye File")


                If strExportFilePath <> "" Then
                    Call RenderTV(0, False)
                    ' Exporting onto the file that is open is refused, because the export writes
                    ' to the target file.
                    Select Case strExportFilePath
                        Case HawkEyeFilePath
                            MessageBox.Show("Program can not export current project to the same file.", strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub

                        Case Else
                            Call ExportProjectToNewFile(strExportFilePath, False, "Successfully exported current project to ", False)
                    End Select
                End If
            Case 5
                Dim strExportFilePath As String = SaveDialog("Hawkeye", "Form3DSettings", "DoubleClickedFilePath", "", True, False, "", "Save Current HawkEye File As New File")

                If strExportFilePath <> "" Then
                    Call RenderTV(0, False)
                    Select Case strExportFilePath
                        Case HawkEyeFilePath
                            MessageBox.Show("The new file has the same name of the current one." & vbNewLine & "Please select a different name.", strProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub

                        Case Else
                            ' The save dialog has asked before an existing file is replaced.
                            File.Copy(HawkEyeFilePath, strExportFilePath, True)
                    End Select
                End If

            ' The export overwrites the chosen file with the Standard.svy template shipped in the
            ' Database folder, and then fills it with project data.
            Case 4
                'Export to svy file
                Dim strExportWinSERVEFilePath As String = SaveDialog("svy", "Form3DSettings", "SVYFolder", "", True, False, "", "Enter WinServe File Name To Export From Current Project")

                If strExportWinSERVEFilePath <> "" Then


                    Dim strOldSVYFileName As String = My.Application.Info.DirectoryPath & "\Database\Standard.svy"


                    Dim strNewSVYFileName As String = strExportWinSERVEFilePath


                    Try

                        File.Copy(strOldSVYFileName, strNewSVYFileName, True)


                        Call ProcessExportWinSERVEFile(strNewSVYFileName)

                    Catch objectException As Exception
                        ' Failures are always logged, but shown only in debug mode.
                        LogException(objectException, "", "")

                        If DebugMode Then
                            System.Windows.Forms.MessageBox.Show("" & objectException.Message & vbNewLine & objectException.StackTrace)
                        End If

                    Finally


                    End Try


                End If

        End Select

    End Sub


    ''' <summary>
    ''' Sets up the module-level target connection, command, empty dataset and source connection
    ''' string, which MergeHawkEyeDataFile and FillSourceDatatable use.
    ''' </summary>
    Public Sub Merge2Databases(ByVal ToDBConnect As String, ByVal FromDBConnect As String, ByVal blnValue As String)


        strToDB = ToDBConnect
        ToDBConnection = New SqlConnection(strToDB)
        strToCommand = New SqlCommand("", ToDBConnection)
        newDataset = New Dataset_Target
        strFromDB = FromDBConnect


        Dim NewProjid As Integer

        Dim NewContractid As Integer
        Try

            ' blnValue is text converted by CBool. A value such as "False" works, while text that
            ' is not a Boolean throws and ends up in the handler below.
            UploadToServer = CBool(blnValue)


            Call MergeHawkEyeDataFile(NewProjid, NewContractid)


        Catch objectException As Exception
            LogException(objectException, "", "")

            If DebugMode Then
                System.Windows.Forms.MessageBox.Show("" & objectException.Message & vbNewLine & objectException.StackTrace)
            End If

        Finally

            ' The upload flag and dataset are reset whether or not the merge succeeded. The
            ' project is then reloaded in every case.
            UploadToServer = False
            newDataset = Nothing

        End Try
        ProcessInputFormat(2, True, "", True)
    End Sub

    ''' <summary>
    ''' Fills a WinSERVE file that already holds the template. The file is read, job, curve and
    ''' target data are gathered, then it is read again with the second flag.
    ''' </summary>
    Private Sub ProcessExportWinSERVEFile(ByVal strFilePath As String)

        ' LENUNIT is saved so it can be set back before the second read and after any failure,
        ' keeping the project's units whatever the first read leaves in it.
        Dim temLen = LENUNIT

        Try

            Call ResetTargetArray(19)

            Call Read_Survey_File2(strFilePath, True)
            ' The job data comes from the current curve's job number, looked up by
            ' indexCurrentCurve as a string key.
            CopyJobDataFromHawkeyeToSvyFile(CurXSurveys(CStr(indexCurrentCurve)).Jobno)

            Call GetCurveInfoForWinSERVEFile()
            Call GetTargetsInfoForWinSERVEfile()

            LENUNIT = temLen
            Call Read_Survey_File2(strFilePath, False)


            Call MessageBox.Show("Successfully exported current project to " & strFilePath, "Export to WinSERVE file")
        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            LENUNIT = temLen
        End Try

    End Sub

#Region " Global Procedures for loading node from a(folder/collector) and (well and mineral) arrays "


    ''' <summary>
    ''' Runs SELECT * on the table named by the DataTable, against strFromDB, and adds the result
    ''' rows to that table.
    ''' </summary>
    Private Sub FillSourceDatatable(ByVal SourceDatatable As DataTable, Optional ByVal IDKey As String = "", Optional ByVal strCondition As String = "", Optional ByVal strValue As String = "", Optional ByVal strEnd As String = "", Optional ByVal strSearchKey As String = "")
        Try
            Dim TableName As String = SourceDatatable.TableName
            Dim SQLSourceCommand As String = "SELECT *  FROM [" & TableName & "] "

            ' A WHERE clause is added only when both the condition and the value are given. The
            ' column is strSearchKey if set, otherwise IDKey. The value and strEnd are inserted as
            ' given, so any quoting is up to the caller.
            If strCondition <> "" AndAlso strValue <> "" Then
                SQLSourceCommand &= " WHERE [" & IIf(strSearchKey = "", IDKey, strSearchKey) & "] " & strCondition & " " & strValue & strEnd
                ' For example, tblbhaitems with IDKey "Job no ID", condition "IN", value "(3,4"
                ' and strEnd ")" gives WHERE [Job no ID] IN (3,4) and then the BHA ordering.
                ' Without a WHERE clause no ORDER BY is added.
                Select Case TableName.ToLower
                    Case "tblbhaitems"

                        SQLSourceCommand &= " ORDER BY [Job no ID] ASC, [BHA #] ASC, [Item No] ASC"
                End Select

            End If

            ' creates a new instance of FromDB adapter, using the SELECT command in FromDB

            Dim FromDBGozinAdapter As New SqlDataAdapter(SQLSourceCommand, strFromDB)

            FromDBGozinAdapter.Fill(SourceDatatable)
        Catch ex As Exception
            LogException(ex, "", "")

            ' Unlike the other handlers in this class, this one shows every failure to the user
            ' along with the table name, not only in debug mode.
            System.Windows.Forms.MessageBox.Show("Table" & SourceDatatable.TableName & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#End Region

End Class
