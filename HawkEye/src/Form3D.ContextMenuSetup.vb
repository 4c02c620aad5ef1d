' Decides which context-menu items and ribbon space the 3D form shows, based on the viewer mode in
' intViewer, User.Role and the User permission flags, and handles a few related UI events. Every
' menu setter here except the waypoint one returns at once in the Field viewer. Several setters
' first hide or show every item of their menu and then adjust single items, so the final state
' depends on that order. SetRTMode runs the setters in sequence. The survey grid's insertion row
' is checked on EndingEdit, handed to GridDataChange on RowInserted, and then Timer13 puts the
' focus back on its MD cell.
Imports ShineitProject
Imports TrueVision3D
Imports GemBox.Spreadsheet
Imports CoolSoft.NumericUpDownEx.VB
Imports System.Net.Mail
Imports Xceed.Grid
Imports CommonHawkeyeClasses
Imports SurConReader.Enums
Imports Xceed.Grid.Editors
Imports Microsoft.VisualBasic
Imports Steema.TeeChart
Imports Steema.TeeChart.Styles
Imports System.ComponentModel

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every item of the project menu ends up hidden except the structure toggle, unless the role
    ''' is 1, which also gets the edit, geodetics, new-structure and hard/lease line items.
    ''' </summary>
    Public Sub SetContextMenuForProject()
        If intViewer = TypeUsage.Field Then Exit Sub

        Dim i As Integer

        ' Hiding everything first means any item of this menu not named below stays hidden for
        ' every role.
        For i = 0 To ContextMenuForProject.Items.Count - 1
            ContextMenuForProject.Items(i).Visible = False
        Next

        mnuToggleAllStruct.Visible = True

        Select Case User.Role
            Case 1 'engineer
                mnuEditProject.Visible = True
                mnuCallGeoDetics.Visible = True
                ToolStripSeparator1.Visible = True
                mnuProCreateNewStruct.Visible = True
                'add HardLine/LeaseLine
                mnuProjAddHardLine.Visible = True
                mnuProjAddLeaseLine.Visible = True
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Only the paste item is touched; the other tree-view items keep whatever visibility they
    ''' already had.
    ''' </summary>
    Public Sub SetContextMenuForTreeView()
        If intViewer = TypeUsage.Field Then Exit Sub
        mnuTreePaste.Visible = User.TreeviewPaste 'permission for engineer,geo, mud
    End Sub


    ''' <summary>
    ''' Outside the Field viewer the add-field item is always hidden, whatever the user's
    ''' permissions.
    ''' </summary>
    Public Sub SetContextMenuForRoot()
        If intViewer = TypeUsage.Field Then Exit Sub
        mnuAddNewField.Visible = False
    End Sub

    ''' <summary>
    ''' IsTextRow is true for a click on the header text row. SelectedRowsCount only chooses the
    ''' tooltip wording. The menu is rebuilt from all-hidden on every call.
    ''' </summary>
    Public Sub SetContextMenuForGrid(IsTextRow As Boolean, SelectedRowsCount As Integer)
        Try
            If intViewer = TypeUsage.Field Then Exit Sub

            Dim i As Integer

            For i = 0 To ContextMenuForGrid.Items.Count - 1
                ContextMenuForGrid.Items(i).Visible = False
            Next i

            GenerateReport.Visible = True

            mnuGridManager.Visible = User.ModifySurveyGrid
            ResetColumns.Visible = User.ModifySurveyGrid


            Me.AddSurvey.Visible = User.AddSurvey
            mnuSurveyGridSep.Visible = User.AddSurvey


            If IsTextRow Then
                'click right mouse button on the top where the project name is (text row)
                Me.InsertSurvey.Visible = False
                DeleteSurvey.Visible = False
            Else
                ' Reset columns is offered only from the text row; on a data row it is hidden even
                ' when ModifySurveyGrid is set.
                ResetColumns.Visible = False


                Me.InsertSurvey.Visible = User.AddSurvey
                DeleteSurvey.Visible = User.DeleteSurvey
                ' With several rows selected only the delete tooltip is rewritten, so the insert
                ' tooltip keeps its text from an earlier call. With zero rows both tooltips keep
                ' their old text.
                If SelectedRowsCount > 1 Then
                    'User selected few rows
                    DeleteSurvey.ToolTipText = "Delete " & SelectedRowsCount & " selected surveys "
                ElseIf SelectedRowsCount = 1 Then
                    Dim row As CellRow
                    ' The first selected row supplies the depth. If its MD cell displays 1500.00,
                    ' the delete tooltip reads "Delete the survey @ 1500.00" followed by whatever
                    ' FeetorMeters returns.
                    row = CType(GridWellData.SelectedRows(0), CellRow)
                    Dim strMD As String = row.Cells("MD").GetDisplayText & FeetorMeters()
                    Me.InsertSurvey.ToolTipText = "Insert a survey BEFORE the survey @ " & strMD
                    DeleteSurvey.ToolTipText = "Delete the survey @ " & strMD
                End If

            End If


        Catch ex As Exception
            LogException(ex)
            ' Unlike the other handlers in this form, the error is shown to the user even when
            ' DebugMode is off.
            MsgBox(ex.Message & "  in " & ex.StackTrace.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in the Field viewer too. There, the center and waypoint items appear only for "Pro".
    ''' The cross-hair item appears only for "Han", with "Turn Off" text, and is passed to
    ''' InsertMenuItem with index 0. Other items keep their previous visibility.
    ''' </summary>
    Public Sub SetContextMenuForWayPoint()

        mnuOnOffCrossHair.Visible = False

        If intViewer = TypeUsage.Field Then
            mnuPutInCenter.Visible = False
            mnuSetAsWayPoint.Visible = False
            If Collision3CharMN = "Pro" Then
                mnuPutInCenter.Visible = True
                mnuSetAsWayPoint.Visible = True
            ElseIf Collision3CharMN = "Han" Then
                mnuOnOffCrossHair.Visible = True
                mnuOnOffCrossHair.Text = "Turn Off Cross Hair"
                InsertMenuItem(ContextMenuForWayPoint, mnuOnOffCrossHair, 0)
            End If
            Exit Sub
        End If

        Dim i As Integer

        ' Outside the Field viewer every item is shown first, then the lines below hide or gate
        ' single items.
        For i = 0 To ContextMenuForWayPoint.Items.Count - 1
            ContextMenuForWayPoint.Items(i).Visible = True
        Next i

        mnuSetAsWayPoint.Visible = False
        mnuSaveAsPermTarget.Visible = User.AddTarget
        ' The center item is shown only when Collision3CharMN is exactly "Pro"; any other value,
        ' including "Han", hides it.
        If Collision3CharMN = "Pro" Then
            mnuPutInCenter.Visible = True
        Else
            mnuPutInCenter.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Paste and create items follow ModifySurvey, while the curve-creating items follow AddCurve.
    ''' The rest of the menu is left as it was.
    ''' </summary>
    Public Sub SetContextMenuForCriticalPoints()
        If intViewer = TypeUsage.Field Then Exit Sub
        mnuPasteList.Visible = User.ModifySurvey 'permission for engineer,geo, mud
        mnuPasteCP1.Visible = User.ModifySurvey
        mnuCreateCP1.Visible = User.ModifySurvey

        'create new curve and add cp to it permission for engineer,geo, mud
        mnuCreateCurveFromList.Visible = User.AddCurve
        mnuAddNewCurveInNewSlot.Visible = User.AddCurve
    End Sub

    Public Sub SetContextMenuForAnnoMarks()
        If intViewer = TypeUsage.Field Then Exit Sub
        mnuAnnoEdit.Visible = User.EditAnnotation
        mnuDeleteAnnotation.Visible = User.DeleteAnnotation
    End Sub

    Public Sub SetContextMenuEmptyButton()
        If intViewer = TypeUsage.Field Then Exit Sub
        mnuEmptyPaste.Visible = User.AddCurve 'permission for engineer,geo, mud
    End Sub

    ''' <summary>
    ''' After hiding everything, the toggles, target list and lithology items are shown to all
    ''' users, and the structure manager is always hidden. Each separator takes the same flag as the
    ''' items after it, so no separator shows without its group.
    ''' </summary>
    Public Sub SetContextMenuForStruct()
        If intViewer = TypeUsage.Field Then Exit Sub

        Dim i As Integer

        For i = 0 To ContextMenuForStruct.Items.Count - 1
            ContextMenuForStruct.Items(i).Visible = False
        Next

        mnuToggleAllSlots.Visible = True
        mnuOnOffAllCurves.Visible = True
        mnuOnOffAllTargets.Visible = True
        mnuEditStruct.Visible = User.EditStructure 'permission granted to engineer and geo
        mnuStructTargetList.Visible = True
        mnuStructLithology.Visible = True 'permission for engineer,geo
        SepAddSlot.Visible = User.EditSlot
        mnuAddNewSlot.Visible = User.EditSlot 'permission for engineer and geo

        SepRemoveFromProject.Visible = User.DeleteStructure 'permission for engineer
        mnuRemoveStructure.Visible = User.DeleteStructure 'permission for engineer
        mnuStructureManager.Visible = False

        'add HardLine/LeaseLine
        Dim fHasEditPermission As Boolean = User.AddHardLeaseLine 'Engineer Only=  True
        SepStructHardLeaseLine.Visible = fHasEditPermission
        mnuStructAddHardLine.Visible = fHasEditPermission
        mnuStructAddLeaseLine.Visible = fHasEditPermission


    End Sub

    ''' <summary>
    ''' Rebuilt from all-hidden. The edit, targets list, curve toggle and delete separator are shown
    ''' to everyone; adding, pasting and retrieving curves all depend on AddCurve.
    ''' </summary>
    Public Sub SetContextMenuForSlot()
        If intViewer = TypeUsage.Field Then Exit Sub

        Dim i As Integer

        For i = 0 To ContextMenuSlotNode.Items.Count - 1
            ContextMenuSlotNode.Items(i).Visible = False
        Next

        mnuEditSlotData.Visible = True
        mnuRetrieveRealTimeCurve.Visible = User.AddCurve
        mnuSlotTargetsList.Visible = True
        mnuAddNewWell.Visible = User.AddCurve
        mnuSetReferenceSlot.Visible = User.SetReferenceSlot

        SepDeleteSlot.Visible = True
        mnuDeleteThisSlot.Visible = User.DeleteSlot
        OnOffAllCurvesInSlot.Visible = True
        mnuPasteCopiedCurve.Visible = User.AddCurve

    End Sub

    ''' <summary>
    ''' Edit and on/off are always visible here; only delete depends on DeleteCasing.
    ''' </summary>
    Public Sub SetContextMenuForCasings()
        If intViewer = TypeUsage.Field Then Exit Sub
        Dim fHasDeletePermission As Boolean = User.DeleteCasing 'permission granted to engineer and geo
        mnuEditCasings.Visible = True
        mnuOnOffCasings.Visible = True
        mnuDeleteCasings.Visible = fHasDeletePermission
        mnuDeleteCasings.Visible = fHasDeletePermission
    End Sub

    ''' <summary>
    ''' Role 1 leaves these items untouched, and nothing here ever makes them visible. Any other
    ''' role hides the lithology editor and the 3D formation item.
    ''' </summary>
    Public Sub SetContextMenuForSight()
        If intViewer = TypeUsage.Field Then Exit Sub
        Select Case User.Role
            Case 1 'engineer
            Case Else
                LithologyEditorToolStripMenuItem.Visible = False
                mnuAdd3DFormation.Visible = False
        End Select
    End Sub

    Public Sub SetContextMenuForProjections()
        If intViewer = TypeUsage.Field Then Exit Sub
        Dim i As Integer

        ' All projection items are shown first, so for role 1 the whole menu is visible. Other
        ' roles then lose the two items below.
        For i = 0 To ContextMenuForProjections.Items.Count - 1
            ContextMenuForProjections.Items(i).Visible = True
        Next i


        Select Case User.Role
            Case 1 'engineer
            Case Else
                tolSetAsNewProposal.Visible = False
                mnuProjMakeTargetPlane.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Refreshes both toolbars and then every menu setter, so each menu is recomputed from the
    ''' current permissions. In the RT viewer it also strips tabs from both side panels.
    ''' </summary>
    Public Sub SetRTMode()
        If intViewer = TypeUsage.Field Then Exit Sub
        SetTopToolBar()
        SetSmartToolBar2()
        SetContextMenuForSight()
        SetContextMenuEmptyButton()
        SetContextMenuForAnnoMarks()
        SetContextMenuForTreeView()
        SetContextMenuForRoot()
        SetContextMenuForField()
        SetContextMenuForProject()
        SetContextMenuForStruct()
        SetContextMenuForSlot()
        SetContextMenuForCasings()
        SetContextMenuForProjections()

        If intViewer = TypeUsage.RTViewer Then
            With LeftTab
                .TabPages.Remove(tabDrillerSP)
            End With
            With RightTab
                ' Removes the right panel's pages at indexes 14 down to 7, eight pages in all.
                ' Counting down keeps each index pointing at the intended page, because a removal
                ' only shifts the pages after it. The panel must hold at least 15 pages when this
                ' runs, or TabPages(i) throws.
                For i As Integer = 14 To 7 Step -1
                    .TabPages.Remove(.TabPages(i))
                Next
            End With
        End If

    End Sub

    ''' <summary>
    ''' If both boxes hold text, txtMessage2 wins because it is checked second. strTxtSource records
    ''' which box the text came from. The message goes to "All" with a UTC timestamp, and neither
    ''' box is cleared here.
    ''' </summary>
    Private Sub btnSendMessage_Click(sender As Object, e As EventArgs) Handles btnSendMessage2.Click

        Dim strMessage As String = ""
        Dim strTxtSource As String = ""
        If txtMessage.Text <> "" Then
            strMessage = txtMessage.Text
            strTxtSource = "txtmessage"
        End If
        If txtMessage2.Text <> "" Then
            strMessage = txtMessage2.Text
            strTxtSource = "txtmessage2"
        End If
        If strMessage <> "" Then
            LT_Viewer.UpdateChatMessagesToDB(Now.ToUniversalTime, UserID, "All", "Chat", strMessage, strTxtSource)
        End If
    End Sub

#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
    ''' <summary>
    ''' Undoing a zoom switches both axes to automatic so that Refresh rescales them to the full
    ''' data, then back to manual so the restored range stays fixed. A Refresh failure is logged,
    ''' and the axes are still switched back.
    ''' </summary>
    Private Sub TChartVSP_UndoneZoom(sender As Object, e As EventArgs)

        Try
            TChartVSP.Axes.Left.Automatic = True
            TChartVSP.Axes.Bottom.Automatic = True
            Try
                TChartVSP.Refresh()
            Catch ex As Exception
                LogException(ex)
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace & vbCrLf & vbCrLf & ex.Source, "Error in DoEvents")
            End Try
            ' The second step acts on the sender rather than TChartVSP by name, so this handler
            ' must only be attached to a TChart.
            With CType(sender, Steema.TeeChart.TChart)
                .Axes.Left.Automatic = False
                .Axes.Bottom.Automatic = False
            End With

        Catch exp As Exception
            LogException(exp)
            If DebugMode Then MessageBox.Show(exp.Message + vbCrLf + exp.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same automatic-then-manual axis sequence as the VSP handler, applied to the top-view chart.
    ''' </summary>
    Private Sub TChartTopView_UndoneZoom(sender As Object, e As EventArgs)

        Try
            TChartTopView.Axes.Left.Automatic = True
            TChartTopView.Axes.Bottom.Automatic = True
            Try
                TChartTopView.Refresh()
            Catch ex As Exception
                LogException(ex)
                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & vbCrLf & ex.StackTrace & vbCrLf & vbCrLf & ex.Source, "Error in DoEvents")
            End Try
            With CType(sender, Steema.TeeChart.TChart)
                .Axes.Left.Automatic = False
                .Axes.Bottom.Automatic = False
            End With

        Catch exp As Exception
            LogException(exp)
            If DebugMode Then MessageBox.Show(exp.Message + vbCrLf + exp.StackTrace)
        Finally

        End Try
    End Sub
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance

    ''' <summary>
    ''' Classifies the clicked bit depth against the last survey of the work curve and sets
    ''' curIndexCurveType. It then resets the 3D camera and markers and renders. A non-numeric box
    ''' exits without touching currentMD.
    ''' </summary>
    Private Sub txtBitDepth2_Click(sender As Object, e As EventArgs)
        Dim dblCurMd As Double = 0.0
        Try
            If IsNumeric(txtBitDepth2.Text) Then
                dblCurMd = CDbl(txtBitDepth2.Text)
                currentMD = dblCurMd
            Else
                Exit Sub
            End If

            ' Needs a valid work curve with at least one survey. currentMD has already been
            ' updated, even when this exits.
            If Not (indexWorkCurve <> -1 AndAlso CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys.Item(indexWorkCurve).XSurvey IsNot Nothing AndAlso CurXSurveys.Item(indexWorkCurve).XSurvey.Count > 0) Then Exit Sub

            If intViewer = TypeUsage.RTViewer Then
                'it is need to set curIndexCurveType
                With CurXSurveys.Item(indexWorkCurve)
                    ' Example with a last survey MD of 3000 and BittoSensorProj of 50: 2990 gives
                    ' 1, 3040 gives 11 with look-at projection 1, and 3060 gives 19 with look-at
                    ' projection 9.
                    If dblCurMd <= .XSurvey.Item(.XSurvey.Count - 1).MD Then
                        curIndexCurveType = 1
                    ElseIf dblCurMd - .XSurvey.Item(.XSurvey.Count - 1).MD <= ClassProjection.BittoSensorProj Then 'Sensor -> Bit
                        curIndexCurveType = 11
                        IndexOfLookAtProjection = 1
                        If Not curXProjections.Item(1) Is Nothing Then
                            If Not curXProjections.Item(1).XSurvey Is Nothing Then
                                If curXProjections.Item(1).XSurvey.Count >= 2 Then
                                    curIndexCurveType = 11
                                End If
                            End If
                        End If
                    Else '>= Bit
                        curIndexCurveType = 19
                        IndexOfLookAtProjection = 9
                        If Not curXProjections.Item(9) Is Nothing Then
                            If Not curXProjections.Item(9).XSurvey Is Nothing Then
                                If curXProjections.Item(9).XSurvey.Count >= 2 Then
                                    curIndexCurveType = 19
                                End If
                            End If
                        End If
                    End If
                End With
            Else
                With CurXSurveys.Item(indexWorkCurve)
                    If dblCurMd <= .XSurvey.Item(.XSurvey.Count - 1).MD Then
                        curIndexCurveType = 1
                    Else
                        ' Outside the RT viewer, any depth past the last survey gives 33, with no
                        ' sensor-to-bit band and no look-at projection change.
                        curIndexCurveType = 2 * 16 + 1
                    End If
                End With
            End If

            ' Resets the camera to zoom factor 40 and sngRadius to 20 and clears the look-at
            ' target before the markers are redrawn, so every click starts from the same view.
            ZoomFactor3D = 40
            TrueVision3D_Stuffs.Viewports(0).GetCamera().SetViewFrustum(ZoomFactor3D, 10000, 0.25)
            ClearTargetLookat()
            sngRadius = 20
            RT_Projections_Markers(True)

            ActivateRenderTV()

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "txtBitDepth2_Click")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same depth classification as the bit-depth handler, but without its work-curve
    ''' check. A missing or empty work curve therefore ends in the catch block and is logged. There
    ''' is no camera or marker reset, only a render.
    ''' </summary>
    Private Sub txtHoleDepth2_Click(sender As Object, e As EventArgs)
        Dim dblCurMd As Double = 0.0
        Try
            If IsNumeric(txtHoleDepth2.Text) Then
                dblCurMd = CDbl(txtHoleDepth2.Text)
                currentMD = dblCurMd
            Else
                Exit Sub
            End If

            If intViewer = TypeUsage.RTViewer Then
                'it is need to set curIndexCurveType
                With CurXSurveys.Item(indexWorkCurve)
                    If dblCurMd <= .XSurvey.Item(.XSurvey.Count - 1).MD Then
                        curIndexCurveType = 1
                    ElseIf dblCurMd - .XSurvey.Item(.XSurvey.Count - 1).MD <= ClassProjection.BittoSensorProj Then 'Sensor -> Bit
                        curIndexCurveType = 11
                        IndexOfLookAtProjection = 1
                        If Not curXProjections.Item(1) Is Nothing Then
                            If Not curXProjections.Item(1).XSurvey Is Nothing Then
                                If curXProjections.Item(1).XSurvey.Count >= 2 Then
                                    curIndexCurveType = 11
                                End If
                            End If
                        End If
                    Else '>= Bit
                        curIndexCurveType = 19
                        IndexOfLookAtProjection = 9
                        If Not curXProjections.Item(9) Is Nothing Then
                            If Not curXProjections.Item(9).XSurvey Is Nothing Then
                                If curXProjections.Item(9).XSurvey.Count >= 2 Then
                                    curIndexCurveType = 19
                                End If
                            End If
                        End If
                    End If
                End With
            Else
                With CurXSurveys.Item(indexWorkCurve)
                    If dblCurMd <= .XSurvey.Item(.XSurvey.Count - 1).MD Then
                        curIndexCurveType = 1
                    Else
                        curIndexCurveType = 2 * 16 + 1
                    End If
                End With
            End If

            ActivateRenderTV()

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "txtHoleDepth2_Click")
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Acts as a one-shot timer, started by RowInserted. It moves the current cell back to the
    ''' insertion row's MD cell after the grid has finished the insertion. Finally stops it, so each
    ''' start gives exactly one tick even if focusing fails.
    ''' </summary>
    Private Sub Timer13_Tick(sender As Object, e As EventArgs)
        Try
            GridWellData.CurrentCell = InsertionRow1.Cells("MD")
            InsertionRow1.Cells("MD").BringIntoView()
        Catch ex As Exception
            LogException(ex)

        Finally
            Timer13.Stop()
            Timer13.Enabled = False
        End Try
    End Sub

    Private Sub InsertionRow1_EndingEdit1(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' sender is late-bound, so Cells is resolved at run time. The edit is cancelled while any
        ' of MD, Inc or Azm is DBNull or Nothing, which keeps the user in the insertion row until
        ' all three are filled.
        If Convert.IsDBNull(sender.Cells("MD").Value) Then
            e.Cancel = True
        ElseIf sender.Cells("MD").Value Is Nothing Then
            e.Cancel = True
        End If

        If Convert.IsDBNull(sender.Cells("Inc").Value) Then
            e.Cancel = True
        ElseIf sender.Cells("Inc").Value Is Nothing Then
            e.Cancel = True
        End If

        If Convert.IsDBNull(sender.Cells("Azm").Value) Then
            e.Cancel = True
        ElseIf sender.Cells("Azm").Value Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' A DBNull in MD, Inc or Azm removes the new row. A Nothing value just exits and leaves the
    ''' row in place.
    ''' </summary>
    Private Sub InsertionRow1_RowInserted1(ByVal sender As Object, ByVal e As Xceed.Grid.RowInsertedEventArgs)

        Try
            Dim dblMd As Double
            Dim dblInc As Double
            Dim dblAzm As Double

            If Convert.IsDBNull(CType(e.DataRow, Xceed.Grid.CellRow).Cells("MD").Value) Then
                e.DataRow.Remove()
                Exit Sub
            ElseIf CType(e.DataRow, Xceed.Grid.CellRow).Cells("MD").Value Is Nothing Then
                Exit Sub
            End If
            ' Converts implicitly to Double; a value that will not convert throws into the catch
            ' block, which removes the row.
            dblMd = CType(e.DataRow, Xceed.Grid.CellRow).Cells("MD").Value


            If Convert.IsDBNull(CType(e.DataRow, Xceed.Grid.CellRow).Cells("Inc").Value) Then
                e.DataRow.Remove()
                Exit Sub
            ElseIf CType(e.DataRow, Xceed.Grid.CellRow).Cells("Inc").Value Is Nothing Then
                Exit Sub
            End If
            dblInc = CType(e.DataRow, Xceed.Grid.CellRow).Cells("Inc").Value

            If Convert.IsDBNull(CType(e.DataRow, Xceed.Grid.CellRow).Cells("Azm").Value) Then
                e.DataRow.Remove()
                Exit Sub
            ElseIf CType(e.DataRow, Xceed.Grid.CellRow).Cells("Azm").Value Is Nothing Then
                Exit Sub
            End If
            dblAzm = CType(e.DataRow, Xceed.Grid.CellRow).Cells("Azm").Value

            ' The inserted grid row is always discarded; the survey reaches the data only through
            ' GridDataChange, with AddingNewRow set for the length of that call.
            e.DataRow.Remove()

            AddingNewRow = True
            GridDataChange(GridWellData, 1, GridWellData.Tag, 0, dblMd, dblInc, dblAzm) 'from grid insert
            AddingNewRow = False

            ' Focus is returned through the timer instead of directly, so the MD cell is selected
            ' on a later tick, after this event has finished.
            Timer13.Enabled = True
            Timer13.Start()

        Catch ex As Exception
            LogException(ex)

            e.DataRow.Remove()
        End Try

    End Sub


    ''' <summary>
    ''' To show more and minimize  the ribbon area
    ''' </summary>
    Private Sub c1Ribbon1ExpandOrMinimize_Click(ByVal sender As Object, e As EventArgs) Handles MinimizeButton.Click
        Dim newMode As Integer
        ' A Tag of 0 means minimized, so 0 toggles to 1 and any other value toggles to 0.
        ' SetHeightForc1Ribbon writes the Tag back.
        newMode = IIf(MinimizeButton.Tag = 0, 1, 0) 'toggle mode
        SetHeightForc1Ribbon(newMode)

    End Sub


    ''' <summary>
    ''' On the View tab the requested mode is ignored. The ribbon is always expanded to fit that
    ''' tab's last control, and the toggle button is hidden.
    ''' </summary>
    Public Sub SetHeightForc1Ribbon(ByVal intMode As Integer)
        'mode 0= minimum height ; mode 1 = maximum height
        Try


            If c1Ribbon1.SelectedTab Is rbViewTab Then
                MinimizeButton.Tag = 1
                MinimizeButton.BackgroundImage = My.Resources._42x42_Maximize
                Dim intHeight As Integer = 0
                If rbViewTab.Controls.Count > 0 Then
                    Dim ctrlLastButtonOnTab As Control
                    ctrlLastButtonOnTab = rbViewTab.Controls(rbViewTab.Controls.Count - 1)
                    Try
                        ' The height runs to the bottom of the last control in the collection plus
                        ' a 5-pixel margin. For example, Y 40 and height 30 give 75, added to
                        ' intMinSizeOfc1Ribbon1. This assumes the last control added is the lowest
                        ' one.
                        If ctrlLastButtonOnTab IsNot Nothing Then intHeight = ctrlLastButtonOnTab.Location.Y + ctrlLastButtonOnTab.Height + 5
                    Catch ex As Exception
                        LogException(ex)
                    End Try
                End If
                c1Ribbon1.Height = intMinSizeOfc1Ribbon1 + intHeight
                MinimizeButton.Visible = False
            Else

                MinimizeButton.Visible = True
                ' Any mode other than 0 or 1 leaves the height and Tag unchanged, but the layout
                ' below still runs.
                Select Case intMode
                    Case 0 'Minimize
                        MinimizeButton.Tag = 0
                        MinimizeButton.BackgroundImage = My.Resources._42x42_Minimize
                        c1Ribbon1.Height = intMinSizeOfc1Ribbon1
                    Case 1 'Maximize
                        MinimizeButton.Tag = 1
                        MinimizeButton.BackgroundImage = My.Resources._42x42_Maximize
                        ' Below its tabs, every row of the Home page at the ribbon's width.
                        intMaxSizeOfc1Ribbon1 = intMinSizeOfc1Ribbon1 + 5 + FlowLayoutHome.GetPreferredSize(New Size(c1Ribbon1.DisplayRectangle.Width, 0)).Height
                        c1Ribbon1.Height = intMaxSizeOfc1Ribbon1
                End Select
            End If


            ' After the height changes, the rest of the form is laid out again: through
            ' SetCaseView7 with an empty argument in the Field viewer, otherwise through
            ' AdjustMainContainer.
            If intViewer = TypeUsage.Field Then 'field
                SetCaseView7("")
            Else 'user
                AdjustMainContainer()
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "SetHeightForc1Ribbon")
        End Try

    End Sub

End Class
