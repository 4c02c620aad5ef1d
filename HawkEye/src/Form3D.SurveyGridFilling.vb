' Binds one survey curve from CurXSurveys to the Xceed grid GridWellData, rebuilds the BHA number
' dropdown, and sets which context-menu items the grid shows on right-click. FillGrids is the main
' path. It checks the curve key, syncs the curve radio buttons, and clears the old rows. It then
' picks a data source by mode, colors the header row and calls RefillBHANoInGrid.
' RefillBHANoInGrid only acts when GridWellData.Tag holds the key that FillGrids just stored. The
' mouse handlers read the same Tag and the value indexCurveTypeInDataGrid. ProcessChaseCamera
' starts the timer-driven chase camera in the TrueVision viewport.
Imports System.ComponentModel
Imports Ab3d.DXEngine.Wpf
Imports Ab3d.PowerToys.Charts
Imports System.Windows.Forms.DataVisualization.Charting
Imports Ab3d.Assimp
Imports Ab3d.DXEngine
Imports Ab3d.Common.Cameras
Imports TrueVision3D
Imports HawkEye.TrueVisionUtils
Imports Surveys
Imports System.Data.SqlClient
Imports Gnostice.Documents
Imports System.Drawing.Printing
Imports Xceed.Editors
Imports Xceed.Grid
Imports Xceed.Grid.Collections
Imports Xceed.Grid.Editors
Imports System.Threading
Imports HawkEye.Utilities
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports Ab3d.DXEngine.Utilities
Imports Microsoft.Win32.SafeHandles
Imports WorkWithCollision
Imports DxVBLibA
Imports OuelletConvexHull
Imports Xceed.Document.NET
Imports HawkEye.PumpApplication
Imports WinSurvWPF
Imports WinSurvWPF.CoordinateSystemsTransformations
Imports CommonHawkeyeClasses.SurveyManager

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Last row whose row selector was clicked. It is set for any mouse button and tagged with the
    ''' curve key shown in the grid, so later menu actions can tell which curve the row belongs to.
    ''' </summary>
    Public curGridRow As Xceed.Grid.DataRow
#Region "Designer Declarations"

    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents mnuGridManager As System.Windows.Forms.ToolStripMenuItem

#End Region

    ''' <summary>
    ''' Grid settings are saved before the modal GridManager dialog opens. The dialog therefore
    ''' works from the grid's current layout.
    ''' </summary>
    Private Sub TextRow1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextRow1.DoubleClick
        Me.SaveGridSettings()
        Dim frmGrid As New GridManager
        frmGrid.ShowDialog()
    End Sub

    ''' <summary>
    ''' In Field mode every menu item is hidden first, then only the four grid-level items are
    ''' shown. Other modes delegate to SetContextMenuForGrid, passing zero selected rows. Any
    ''' non-right click detaches the menu, so no menu pops up.
    ''' </summary>
    Private Sub TextRow1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextRow1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If intViewer = TypeUsage.Field Then
                Dim intI As Integer
                For intI = 0 To ContextMenuForGrid.Items.Count - 1
                    ContextMenuForGrid.Items(intI).Visible = False
                Next
                mnuGridManager.Visible = True
                AddSurvey.Visible = True
                GenerateReport.Visible = True
                ResetColumns.Visible = True
            Else
                Me.SetContextMenuForGrid(True, 0)
            End If
            Me.GridWellData.ContextMenuStrip = ContextMenuForGrid
        Else
            Me.GridWellData.ContextMenuStrip = Nothing
        End If
    End Sub
    Public Sub FillGrids(ByVal indexCurve As String)
        Try
            Dim intSize As Integer
            intSize = 0
            ' An unknown curve key exits here, before any grid or radio state changes.
            If Not CurXSurveys.IsContain(indexCurve) Then Exit Sub

            Try
                ' The flag is True only while the radio buttons change. The Finally block resets
                ' it even if setting a button throws.
                SettingRadCurves = True
                If indexCurve = indexWorkCurve Then
                    Me.radWorkCurve.Checked = True
                ElseIf indexCurve = indexProposalCurve Then
                    Me.radProposalCurve.Checked = True
                Else
                    Me.radOtherCurve.Checked = True
                End If
            Catch ex As Exception
                LogException(ex)
            Finally
                SettingRadCurves = False
            End Try

            intSize = CurXSurveys(indexCurve).XSurvey.Count
            ' The curve key stored in Tag is what RefillBHANoInGrid and RowSelector_MouseDown
            ' compare against.
            GridWellData.Tag = indexCurve

            ' 1 means a "SURVEY" curve and 2 means any other type. This method never sets 3, the
            ' value that RowSelector_MouseDown and RefillBHANoInGrid both skip.
            indexCurveTypeInDataGrid = IIf(CurXSurveys(indexCurve).SurveyType = "SURVEY", 1, 2)
            If GridWellData.DataRows.Count > 0 Then
                ' The flag is raised only for the duration of Clear, so other code can tell these
                ' row removals apart from user deletions.
                ClearingRowsForGridWellData = True
                GridWellData.DataRows.Clear()
                ClearingRowsForGridWellData = False
            End If
            If intSize >= 1 Then

                If blnFieldMode Then
                    ' The UD_NS and LR_EW columns are shown only when LRUD is enabled, both a work
                    ' and a proposal curve exist, and the grid holds the work curve. The values
                    ' are calculated before the columns become visible. If HaveLRUDonGrid is
                    ' False, the columns are left as they were.
                    If HaveLRUDonGrid AndAlso (indexProposalCurve <> -1 AndAlso indexWorkCurve <> -1 AndAlso GridWellData.Tag = indexWorkCurve) Then
                        CalculateUDLRForGrid(indexWorkCurve, indexProposalCurve)
                        GridWellData.BeginInit()
                        GridWellData.Columns("UD_NS").Visible = True
                        GridWellData.Columns("LR_EW").Visible = True
                        GridWellData.EndInit()
                    Else
                        If HaveLRUDonGrid Then
                            GridWellData.BeginInit()
                            GridWellData.Columns("UD_NS").Visible = False
                            GridWellData.Columns("LR_EW").Visible = False
                            GridWellData.EndInit()
                        End If

                    End If
                    GridWellData.DataSource = CurXSurveys(indexCurve).XSurvey
                    Dim svCurLast As Surveys.Survey
                    svCurLast = CurXSurveys(indexCurve).XSurvey.Item(CurXSurveys(indexCurve).XSurvey.Count - 1)
                    ' A trailing station with no MD, Inc or Azm is dropped and the curve marked
                    ' modified. For example, 10 stations whose last Inc is DBNull become 9, and
                    ' intSize is recounted so that the current row later lands on index 8.
                    If Convert.IsDBNull(svCurLast.MD) OrElse Convert.IsDBNull(svCurLast.Inc) OrElse Convert.IsDBNull(svCurLast.Azm) Then
                        CurXSurveys(indexCurve).XSurvey.RemoveAt(CurXSurveys(indexCurve).XSurvey.Count - 1)
                        CurXSurveys(indexCurve).IsModified = True
                    End If
                    svCurLast = Nothing
                    intSize = CurXSurveys(indexCurve).XSurvey.Count
                Else

                    ' Outside field mode, the work curve binds to its own surveys. The proposal
                    ' curve prefers PlansCurve when it has entries and falls back to its own
                    ' surveys otherwise.
                    If indexCurve = indexWorkCurve Then
                        GridWellData.DataSource = CurXSurveys(indexCurve).XSurvey
                        intSize = CurXSurveys(indexCurve).XSurvey.Count

                    ElseIf indexCurve = indexProposalCurve Then
                        If PlansCurve IsNot Nothing AndAlso PlansCurve.Count > 0 Then
                            GridWellData.DataSource = PlansCurve
                            intSize = PlansCurve.Count
                        Else
                            GridWellData.DataSource = CurXSurveys(indexCurve).XSurvey
                            intSize = CurXSurveys(indexCurve).XSurvey.Count
                        End If
                    End If
                End If
                TextRow1.Text = "Survey data for well : " & CurXSurveys(indexCurve).Curvename
                Dim Acolor As Integer = CurXSurveys(indexCurve).LineColor
                Dim intfore As Integer = 0
                ' GetForeColor fills intfore from the line color. Both values are negated before
                ' Color.FromArgb, so LineColor and intfore hold the negatives of ARGB values.
                GetForeColor(Acolor, intfore)
                TextRow1.BackColor = Color.FromArgb(-Acolor)
                TextRow1.ForeColor = Color.FromArgb(-intfore)
                ' The BHA list is loaded by job number only once and then cached on the curve.
                If CurXSurveys(indexCurve).ListBHANo Is Nothing Then
                    CurXSurveys(indexCurve).ListBHANo = GetListBHANo(CurXSurveys(indexCurve).Jobno)
                End If
                Dim intBhano As Integer

                RefillBHANoInGrid(CurXSurveys(indexCurve).ListBHANo, indexCurve)
                Dim strBHANo As String = CurXSurveys(indexCurve).ListBHANo
                ' The BHA list is comma-separated, and its last entry is taken: "1,2,5" gives 5.
                If strBHANo.Length > 0 Then
                    Dim arrBHANo As String() = strBHANo.Split(",")
                    intBhano = arrBHANo(arrBHANo.GetUpperBound(0))
                Else
                    intBhano = 0

                End If

            Else
                TextRow1.Text = "The Well : " & CurXSurveys(indexCurve).Curvename & " has no surveys."
                TextRow1.BackColor = Color.Black
                TextRow1.ForeColor = Color.White
            End If
            InsertionRow1.Visible = True
            With GridWellData
                ' The last station becomes the current row only when intSize is within the grid's
                ' row count. The BeginInit/EndInit pair runs just before the row is scrolled into
                ' view, and only when the form is visible.
                If intSize > 0 AndAlso intSize <= .DataRows.Count Then
                    .CurrentRow = CType(.DataRows(intSize - 1), Xceed.Grid.DataRow)
                    If Me.Visible Then

                        GridWellData.BeginInit()
                        GridWellData.EndInit()
                        .CurrentRow.BringIntoView()
                    End If
                End If
            End With
            ' The button appears only when the curve lists surveys that are marked as not used.
            If Not CurXSurveys(indexCurve).NotUseSurveys.Trim = "" Then
                btnLoadNotUsedSurveys.Visible = True
            Else
                btnLoadNotUsedSurveys.Visible = False
            End If
        Catch ex As Exception
            ' Errors are always logged. The message box with the stack trace appears only in
            ' DebugMode.
            LogException(ex)
            If DebugMode Then
                System.Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in FillGrids")
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the BHAno dropdown from a comma-separated list and clamps each station's BHAno to
    ''' the list's last value. The last value is treated as the maximum, so the list is expected in
    ''' ascending order.
    ''' </summary>
    Public Sub RefillBHANoInGrid(ByVal listMaxBHANo As String, ByVal InputWellID As String)
        ' Acts only for curve types 1 and 2, and only when the grid currently shows InputWellID.
        ' Otherwise nothing changes.
        If Not indexCurveTypeInDataGrid > 2 AndAlso GridWellData.Tag = InputWellID Then
            Dim intSize As Integer
            intSize = CurXSurveys(InputWellID).XSurvey.Count

            Dim intMaxBHano As Integer = 0
            Dim ed As ComboBoxEditor = GridWellData.Columns("BHAno").CellEditorManager
            ed.Items.Clear()
            If listMaxBHANo.Length > 0 Then
                Dim arrString() As String
                arrString = listMaxBHANo.Split(",")
                For i As Integer = 0 To arrString.GetUpperBound(0)
                    If i = 0 Then
                        ' A 0 entry is prepended when the first listed value is positive. For
                        ' example, "2,3" gives the items 0, 2, 3 with a maximum of 3, and a
                        ' station with BHAno 5 is set to 3.
                        If CDbl(arrString(i)) > 0 Then
                            ed.Items.Add(New Object() {0})
                        End If
                    End If
                    ed.Items.Add(New Object() {arrString(i)})
                Next
                intMaxBHano = arrString(arrString.GetUpperBound(0))

                For i As Integer = 0 To intSize - 1
                    Dim sv As Surveys.Survey
                    sv = CurXSurveys(InputWellID).XSurvey.Item(i)
                    If sv.BHAno > intMaxBHano Then
                        CurXSurveys(InputWellID).XSurvey.Item(i).BHAno = intMaxBHano
                    End If
                    sv = Nothing
                Next
            Else
                ' An empty list leaves only 0 in the dropdown and resets every station's BHAno to
                ' 0.
                ed.Items.Add(New Object() {0})
                intMaxBHano = 0
                For i As Integer = 0 To intSize - 1
                    CurXSurveys(InputWellID).XSurvey.Item(i).BHAno = 0
                Next
            End If
            ' The editor's drop-down is sized to 50 by 100 pixels. The editor is assigned back to
            ' the column, and Invalidate repaints the grid with the new values.
            CType(ed.TemplateControl, WinTextBox).DropDownSize = New System.Drawing.Size(50, 100)
            GridWellData.Columns("BHAno").CellEditorManager = ed
            GridWellData.Invalidate()
        End If
    End Sub


    ''' <summary>
    ''' Reads the clicked row late-bound through sender.row, then builds the context menu from the
    ''' viewer mode and the number of selected rows.
    ''' </summary>
    Private Sub RowSelector_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Clicks are ignored entirely while virtual surveys are being built.
            If BuildingVirtualSurveys Then Exit Sub
            Dim strType As String = e.GetType.ToString
            curGridRow = CType(sender.row, Xceed.Grid.DataRow)
            CType(curGridRow, Xceed.Grid.GridElement).Tag = GridWellData.Tag
            If e.Button = Windows.Forms.MouseButtons.Right Then


                ' For type 3 the row is still recorded above, but the menu is left unchanged.
                If indexCurveTypeInDataGrid = 3 Then Exit Sub
                Dim intTotalSelected As Integer = GridWellData.SelectedRows.Count
                If intViewer = TypeUsage.Field Then
                    With ContextMenuForGrid
                        For intI As Integer = 0 To ContextMenuForGrid.Items.Count - 1
                            ContextMenuForGrid.Items(intI).Visible = True
                        Next
                        ' With several rows selected, Insert is disabled and the Delete tooltip
                        ' reports the count, such as "Delete 4 selected surveys".
                        If intTotalSelected > 1 Then
                            .Items("ResetColumns").Visible = False
                            .Items("InsertSurvey").Enabled = False
                            .Items("DeleteSurvey").ToolTipText = "Delete " & GridWellData.SelectedRows.Count & " selected surveys "
                            .Items("DeleteSurvey").Enabled = True
                        ElseIf intTotalSelected = 1 Then
                            ' With one row selected, both tooltips quote the row's displayed MD
                            ' followed by the FeetorMeters suffix.
                            Dim sd As Xceed.Grid.DataRow = GridWellData.SelectedRows(0)
                            Dim strMD As String
                            strMD = CStr(sd.Cells("MD").GetDisplayText) + FeetorMeters()
                            .Items("ResetColumns").Visible = False

                            .Items("InsertSurvey").Enabled = True
                            .Items("InsertSurvey").ToolTipText = "Insert a survey BEFORE the survey @ " & strMD
                            .Items("DeleteSurvey").Enabled = True
                            .Items("DeleteSurvey").AutoToolTip = True
                            .Items("DeleteSurvey").ToolTipText = "Delete the survey @ " & strMD
                            .Items("GenerateReport").Visible = False
                        End If

                    End With
                Else
                    SetContextMenuForGrid(False, intTotalSelected)
                End If
                GridWellData.ContextMenuStrip = ContextMenuForGrid
            Else
                GridWellData.ContextMenuStrip = Nothing
            End If
        Catch ex As Exception
            LogException(ex)
            ' The message box adds the failing method's signature from TargetSite.
            MsgBox(ex.Message & " Integer" & ex.TargetSite.ToString)

        End Try


    End Sub


#Region "Processing Events For TrueVision3D Surface"

    ''' <summary>
    ''' Parks the cursor at a point computed from Picture0 and records the camera's offset from its
    ''' look-at point. It then resets the counter, starts Timer5 in chase mode and renders viewport
    ''' 0, restoring the cursor afterwards.
    ''' </summary>
    Private Sub ProcessChaseCamera()
        Dim tmpPoint As New System.Drawing.Point

        curCursorPoint = Cursor.Position
        tmpPoint = Picture0.PointToScreen(Picture0.Location)
        Cursor.Position = tmpPoint
        ' Position minus look-at gives the camera's offset vector from its target, which keeps the
        ' chase camera at the same distance and direction.
        CamChasePosition = TV8math.VSubtract(TrueVision3D_Stuffs.Viewports(0).GetCamera.GetPosition, TrueVision3D_Stuffs.Viewports(0).GetCamera.GetLookAt)
        blnChaseCamera = True
        intTimer5 = 0
        Timer5.Enabled = True
        Timer5.Start()
        RenderTV(0, True)
        Cursor.Position = curCursorPoint
    End Sub
#End Region


#Region "Designer Property Definitions"


#End Region

End Class
