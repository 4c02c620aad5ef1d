' Form3D's handlers for the designer events that no piece handles.
Partial Public Class Form3D

    ' The floating projection and target groups are dragged by their frame.
    Private Sub Groups_MouseDown(sender As Object, e As MouseEventArgs) Handles BOTPROJECTIONGROUP.MouseDown, BittoSensorGroup.MouseDown, EDITTARGETGROUP.MouseDown, HORIZONTALPROJECTIONGROUP.MouseDown, QUIJAPROJECTIONGROUP.MouseDown, SlantProjectionGroup.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        mMouseDown = True
        panloc = e.Location
    End Sub

    Private Sub Groups_MouseMove(sender As Object, e As MouseEventArgs) Handles BOTPROJECTIONGROUP.MouseMove, BittoSensorGroup.MouseMove, EDITTARGETGROUP.MouseMove, HORIZONTALPROJECTIONGROUP.MouseMove, QUIJAPROJECTIONGROUP.MouseMove, SlantProjectionGroup.MouseMove
        If Not mMouseDown Then Exit Sub
        mMoveControl = True
        Dim grp As Control = CType(sender, Control)
        grp.Location = New Point(grp.Left + e.X - panloc.X, grp.Top + e.Y - panloc.Y)
    End Sub

    Private Sub Groups_MouseUp(sender As Object, e As MouseEventArgs) Handles BOTPROJECTIONGROUP.MouseUp, BittoSensorGroup.MouseUp, EDITTARGETGROUP.MouseUp, HORIZONTALPROJECTIONGROUP.MouseUp, QUIJAPROJECTIONGROUP.MouseUp, SlantProjectionGroup.MouseUp
        mMouseDown = False
        mMoveControl = False
    End Sub

    Private Sub GridWellData_MouseHover(sender As Object, e As EventArgs) Handles GridWellData.MouseHover
        Hoverover = WhereIsTheMouse(sender)
    End Sub

    Private Sub GridWellData_MouseLeave(sender As Object, e As EventArgs) Handles GridWellData.MouseLeave, SmartTreeView1.MouseLeave
        Hoverover = ""
    End Sub

    ' A press on the tree clears the item flag and menu; ItemMouseDown sets them again for an item.
    Private Sub SmartTreeView1_MouseDown(sender As Object, e As MouseEventArgs) Handles SmartTreeView1.MouseDown
        blnTreeViewItemMouseDown = False
        If e.Button = MouseButtons.Right Then SmartTreeView1.ContextMenuStrip = Nothing
    End Sub

    Private Sub SmartTreeView1_DragEnter(sender As Object, e As DragEventArgs) Handles SmartTreeView1.DragEnter, tab3D_Right.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub Picture0_MouseUp(sender As Object, e As MouseEventArgs) Handles Picture0.MouseUp
        MouseDownFlag = False
    End Sub

    Private Sub ImportCOMPASSTextFile_Click(sender As Object, e As EventArgs) Handles ImportCOMPASSTextFile.Click
        ShowOpenFileDialog(6)
    End Sub

    ' Playback opens on the job's log range (CheckMinMaxCurrentTime) with its controls, which the start leaves disabled.
    Private Sub radPlayback_CheckedChanged(sender As Object, e As EventArgs) Handles radPlayback.CheckedChanged, radRealTime.CheckedChanged
        If Not CType(sender, RadioButton).Checked Then Exit Sub
        IsPlaybackMode = radPlayback.Checked
        rbPlayback.Enabled = IsPlaybackMode
        DateTimePicker1.Enabled = IsPlaybackMode
        LT_Viewer.LatestValidDateTime = DefaultDate
        If IsPlaybackMode AndAlso Not blnForm3DLoading Then
            CheckMinMaxCurrentTime()
            LT_Viewer.InitializePlaybackMode()
            ShowPlaybackTime()
        End If
    End Sub

    ' Playback steps currentTime by speedInterval on each tick of the viewer's timer; a pause steps by 0.
    Private Sub PBPlay_Click(sender As Object, e As EventArgs) Handles PBPlay.Click
        cmbSpeed_SelectedIndexChanged(cmbSpeed, EventArgs.Empty)
    End Sub

    Private Sub PBPause_Click(sender As Object, e As EventArgs) Handles PBPause.Click
        If LT_Viewer.speedInterval > 0 Then selectedSpeed = LT_Viewer.speedInterval
        LT_Viewer.speedInterval = 0
    End Sub

    Private Sub PBMove_Click(sender As Object, e As EventArgs) Handles PBMoveForward.Click, PBMoveBackward.Click
        Dim stepSeconds As Integer = If(LT_Viewer.speedInterval > 0, LT_Viewer.speedInterval, selectedSpeed)
        If sender Is PBMoveBackward Then stepSeconds = -stepSeconds
        LT_Viewer.currentTime = LT_Viewer.currentTime.AddSeconds(stepSeconds)
        ShowPlaybackTime()
    End Sub

    ' A date picked moves the playback there; the picker's own updates (blnUpdatingCurrentTime) are left alone.
    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged
        If blnUpdatingCurrentTime OrElse Not IsPlaybackMode Then Exit Sub
        LT_Viewer.currentTime = DateTimePicker1.Value
        ShowPlaybackTime()
    End Sub

    ' Shows the time log at currentTime, kept within the log's range, also when it went back: the readouts take any time and the rows are searched again.
    Private Sub ShowPlaybackTime()
        CheckMinMaxCurrentTime()
        LT_Viewer.EndSearchLog = False
        LT_Viewer.ChangeFileTimeLog = True
        LT_Viewer.LatestValidDateTime = DefaultDate
        LT_Viewer.CheckTrajChanged()
        GetTimeLog()
    End Sub

    Private Sub chkKeepLookAtToEnd_CheckedChanged(sender As Object, e As EventArgs) Handles chkKeepLookAtToEnd.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        blnLookAtTheEnd = chkKeepLookAtToEnd.Checked
        SaveSetting(strAppName, "3DSpace", "blnLookAtTheEnd", blnLookAtTheEnd)
        ActivateRenderTV()
    End Sub

    Private Sub chkShowRTSliding_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowRTSliding.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        ShowTFPointers = chkShowRTSliding.Checked
        SaveSetting(strAppName, "3DSpace", "ShowTFPointers", ShowTFPointers)
        chkShowSlides3d.Checked = ShowTFPointers
        ReloadTFPointers()
        ActivateRenderTV()
    End Sub

    Private Sub rbGetBHA_Click(sender As Object, e As EventArgs) Handles rbGetBHA.Click
        GetBHAData()
    End Sub

    ' The RT log: the log viewer of the job's logs.
    Private Sub rbRTLog_Click(sender As Object, e As EventArgs) Handles rbRTLog.Click
        ShowLogViewer()
    End Sub

    Private Sub rbSnapShots_Click(sender As Object, e As EventArgs) Handles rbSnapShots.Click
        Dim strPath As String = ApplicationPath & "\SnapShots"
        IO.Directory.CreateDirectory(strPath)
        TV8.ScreenShot(strPath & "\" & Format(Now, "yyyyMMdd_HHmmss") & ".bmp")
    End Sub

    Private Sub rbreset3DEngine_Click(sender As Object, e As EventArgs) Handles rbreset3DEngine.Click
        TV8.Init3DWindowedMode(Picture0.Handle)
        RenderTV(0, True)
    End Sub

    ' The RKB panel of the curve menus (the curve's key in CurrentPublicTag): OK gives the curve the RKB typed, its slot's
    ' elevation kept, and saves it as the curve's edit does; Cancel puts the value it opened with back. Both close it.
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If IsNumeric(txtRKBValue.Text) AndAlso CurXSurveys.IsContain(CurrentPublicTag) Then
            With CurXSurveys(CurrentPublicTag)
                ProcessEditingSelectedCurve(CInt(CurrentPublicTag), .Curvename, .Jobno, .CalculationType, CDbl(txtRKBValue.Text), .LineColor, .TieEW, .TieNS, .TieTVD, .VSP, .RefTVDtosubsea - .Rkb)
            End With
        End If
        RKBGROUP.Visible = False
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        txtRKBValue.Text = CStr(btnCancel.Tag)
        RKBGROUP.Visible = False
    End Sub
End Class
