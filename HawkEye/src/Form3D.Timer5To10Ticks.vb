' Timer ticks, menu commands and small event handlers for the 3D view. Timer5 samples the
' camera-to-mesh offset on alternate ticks to end the chase camera. Timers 6, 8 and 9 are
' one-shot: they stop themselves, then clear a mouse-wheel flag or apply a deferred planning-grid
' edit. Timers 7 and 10 keep frmProgress moving while other work runs. The rest shows or hides the
' rig, builds the slide report SVG, switches off projection auto-calculation, starts external
' programs and places the curve info box.
Imports HawkEye
Imports xBHA
Imports Xceed.Grid
Imports Xceed.Grid.Data
Imports System.IO
Imports System.Data.OleDb
Imports StringFunctions
Imports System.Math
Imports TrueVision3D.Engine
Imports Gem_VB
Imports System.Management
Imports Microsoft.Win32
Imports System.Array
Imports Surveys
Imports SurveyCorrections.SurveyCorrections
Imports RKN_Module.RKN_Object
Imports TrueVision3D_Stuffs
Imports System.Drawing.Drawing2D.Matrix
Imports System.Threading
Imports System.Data.SqlClient
Imports Janus.Windows.GridEX
Imports System.Drawing.Printing
Imports TeeChart.Chart
Imports TeeChart
Imports Capture
Imports GemBox.Spreadsheet
Imports Microsoft.SolverFoundation.Common
Imports ClsCustomToolStripToolTip
Imports System.Web
Imports System.Web.UI
Imports xBHA.mod3DSetting
Imports WinSurvWPF

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents Timer6 As System.Windows.Forms.Timer
    Friend WithEvents grpProjectCurves As System.Windows.Forms.GroupBox
    Friend WithEvents RICHINFO As System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' Timer5 writes these two samples of camera position minus TempMesh position on alternating
    ''' ticks, so comparing them tells whether the offset changed between consecutive ticks.
    ''' </summary>
    Private vtEvenCameraDist As DxVBLibA.D3DVECTOR
    Private vtOddCameraDist As DxVBLibA.D3DVECTOR

    ''' <summary>
    ''' Tag accumulates elapsed milliseconds by adding Interval on each tick, and intTimer5 counts
    ''' ticks. With a 100 ms interval, the first two ticks (Tag 100 and 200) return early and
    ''' checking starts on the third, at Tag 300.
    ''' </summary>
    Private Sub Timer5_Tick(ByVal sender As Object, ByVal e As System.EventArgs)

        Timer5.Tag = Timer5.Tag + Timer5.Interval
        intTimer5 += 1
        If Timer5.Tag < 300 Then Exit Sub
        If Timer5.Tag > 3000 Then
            blnChaseCamera = False
            intTimer5 = 0
            Timer5.Tag = 0
            Timer5.Enabled = False
            Timer5.Stop()
        End If
        ' Without a mesh to follow there is nothing to compare, so chase mode and the timer are
        ' reset at once.
        If TempMesh Is Nothing Then
            blnChaseCamera = False
            intTimer5 = 0
            Timer5.Tag = 0
            Timer5.Enabled = False
            Timer5.Stop()
            Return
        End If
        ' Even tick counts refresh the even sample and odd counts the odd one, so each comparison
        ' sets one fresh sample against the one taken a tick earlier.
        If intTimer5 Mod 2 = 0 Then
            vtEvenCameraDist = TV8math.VSubtract(Viewports(0).GetCamera().GetPosition, TempMesh.GetPosition)
        Else
            vtOddCameraDist = TV8math.VSubtract(Viewports(0).GetCamera().GetPosition, TempMesh.GetPosition)
        End If
        ' When VCompare returns 1 for the two samples, chase mode ends. If the grid's selected row
        ' is the last station of the curve named by GridWellData.Tag, that station becomes the
        ' current curve, MD and station.
        If TV8math.VCompare(vtEvenCameraDist, vtOddCameraDist) = 1 Then
            blnChaseCamera = False
            If Collision3CharMN <> "Tar" Then
                ' Type 3 in the data grid means a projection. Projection indices are stored 10
                ' above their Tag, so a Tag of 2 gives curIndexCurveType 12.
                If indexCurveTypeInDataGrid <> 3 Then
                    If GridSelectedIndex = CurXSurveys(CStr(GridWellData.Tag)).XSurvey.Count - 1 Then
                        indexCurrentCurve = GridWellData.Tag
                        currentMD = CurXSurveys(CStr(GridWellData.Tag)).XSurvey.Item(GridSelectedIndex).MD
                        indexCurrentStation = curGridRow.Index
                    End If
                Else
                    If GridSelectedIndex = curXProjections(CStr(GridWellData.Tag)).XSurvey.Count - 1 Then
                        curIndexCurveType = GridWellData.Tag + 10
                        currentMD = curXProjections(CStr(GridWellData.Tag)).XSurvey.Item(GridSelectedIndex).MD
                        indexCurrentStation = curGridRow.Index
                    End If
                End If
            End If
            intTimer5 = 0
            Timer5.Tag = 0
            Timer5.Enabled = False
            Timer5.Stop()
        End If
    End Sub

    ''' <summary>
    ''' One-shot: the timer stops first, then clears the wheeling flag for the current target's
    ''' kind. LITH targets use their own flag and every other shape shares one.
    ''' </summary>
    Private Sub Timer6_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Select Case CurTarget.Shape
            Case "LITH"
                Timer6.Stop()
                Timer6.Enabled = False
                blnMouseWheelingForLITH = False
            Case Else
                Timer6.Stop()
                Timer6.Enabled = False
                blnMouseWheelingForTargets = False
        End Select

    End Sub



    ''' <summary>
    ''' The label shows the value from before this tick's step. The bar advances by Step until it
    ''' reaches Maximum and then wraps to Minimum. DoEvents lets the form repaint while the caller's
    ''' work blocks the UI thread.
    ''' </summary>
    Private Sub Timer7_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        frmProgress.lblMessage.Text = frmProgress.ProgressBar1.Value
        If frmProgress.ProgressBar1.Value < frmProgress.ProgressBar1.Maximum Then frmProgress.ProgressBar1.Value += frmProgress.ProgressBar1.Step Else frmProgress.ProgressBar1.Value = frmProgress.ProgressBar1.Minimum
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' One-shot that ends the mouse-wheel state of Picture0 once the wheel has been idle for one
    ''' interval.
    ''' </summary>
    Private Sub Timer8_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Timer8.Stop()
        Timer8.Enabled = False
        blnPic0MouseWheel = False
    End Sub

    ''' <summary>
    ''' The timer is stopped before the edit is processed, so a cached cell change is applied only
    ''' once. The curPlanning* fields must already hold the value, row, column and field name.
    ''' </summary>
    Private Sub Timer9_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Timer9.Stop()
        Timer9.Enabled = False


        ' Any TextOrCombobox value other than "Text" or "Combobox" does nothing and leaves
        ' blnLoadingPlanCurve as it was.
        Select Case TextOrCombobox
            Case "Text"
                ProcessCellChanged(curPlanningCellValue, curPlanningRowIndex, curPlanningColIndex, curPlanningFieldName)
                blnLoadingPlanCurve = False
            Case "Combobox"
                ProcessXceedComboboxChanged()
                blnLoadingPlanCurve = False
        End Select

    End Sub
    ''' <summary>
    ''' Created by initTFForm when the slide report is first requested.
    ''' </summary>
    Private TFFormView As frmSVGTFDiagram

    ''' <summary>
    ''' While frmProgress is visible, the bar steps 20, 40, 60, 80, 100, then 120 exceeds 100 and
    ''' wraps to 0. Viewport 0 is rendered on each tick.
    ''' </summary>
    Private Sub Timer10_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmProgress.Visible Then
            intInterval += 20
            If intInterval > 100 Then intInterval = 0
            frmProgress.ProgressBar1.Value = intInterval
            frmProgress.Refresh()
            Call RenderTV(0, True)
        End If
    End Sub

    Private Sub txtCurves_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        numkeyPress(sender, e)
    End Sub

    Private Sub cmbCriticality_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Changes made while the form loads are ignored. Otherwise the threshold is persisted with
        ' SaveSetting before separation factors are recomputed.
        If blnForm3DLoading Then Exit Sub
        minCriticality = sender.text
        SaveSetting(strAppName, "Form3DSettings", "minCriticality", minCriticality)

        If cmbReferencedCurve.SelectedIndex = -1 Then Exit Sub
        ' Combo position 0 maps to collection item 1, so the combo list must follow the order of
        ' CurXSurveys.
        Dim intNextCurve As Integer = CurXSurveys(cmbReferencedCurve.SelectedIndex + 1).Well_ID
        ProximityCompCurveChanged_Modified(intNextCurve, 0, 5, minCriticality, 0, "", False)
        grdSeperationFactor.DataSource = DatasetSeparationFactor
        ' The first ladder-plot row is selected only when the recomputed table has rows.
        If DatasetSeparationFactor.Tables("tblLadderPlot").Rows.Count > 0 Then
            If grdSeperationFactor IsNot Nothing AndAlso grdSeperationFactor.Rows.Count > 0 Then grdSeperationFactor.Rows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Commands are chosen by the menu item's caption. The Tag carries either a job ID or a slide
    ''' key whose parts are separated by "|".
    ''' </summary>
    Private Sub mnuShowRigMesh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case sender.text
            Case "Show BHA Detail"
                Dim intSelectedJobID As Integer = -1
                ' A non-numeric Tag is passed on as job ID -1.
                If IsNumeric(sender.tag) Then intSelectedJobID = sender.tag
                ShowBHADetail(intSelectedJobID)

            Case "Show Rig", "Hide Rig"
                If sender.text = "Show Rig" Then ProcessShowRig(True) Else ProcessShowRig(False)

            Case "Show Slide Report"
                If sender.tag Is Nothing Then Return
                If TFFormView Is Nothing Then initTFForm() Else
                Dim strSlideParts$() = sender.tag.split("|")
                ' A slide key needs at least two parts. Parts 0 and 1 identify the slide to
                ' BuildMetaDataForSelectedSlide.
                If strSlideParts.GetUpperBound(0) < 1 Then Exit Sub
                If BuildMetaDataForSelectedSlide(strSlideParts(0), strSlideParts(1), False) Then
                    ' Output goes under KPIData\<well name>\ below the application path, and the
                    ' folders are created if missing. The CSV is read from there and the SVG is
                    ' written there.
                    If Not Directory.Exists(ApplicationPath & "\KPIData\") Then Directory.CreateDirectory(ApplicationPath & "\KPIData\")
                    Dim strWellKPIDir$ = ApplicationPath & "\KPIData\" & LT_Viewer.curJob.wellname & "\"
                    If Not Directory.Exists(strWellKPIDir) Then Directory.CreateDirectory(strWellKPIDir)
                    Dim strSlideCSV$ = strWellKPIDir & "SelectedSlide.csv"
                    Dim strSLideSVG$ = strWellKPIDir & "selectedSLide.svg"

                    If File.Exists(strSlideCSV) Then
                        With SVGToolFaceDiagram
                            .Lenunit = LENUNIT
                            .JobName = LT_Viewer.curJob.JobName

                            .ParseTfEDRdATA(File.ReadAllLines(strSlideCSV))
                            If .SLideSurvs Is Nothing Then Return
                            ' The drawing scale is the browser height divided by 96. A 480 px
                            ' browser gives 5, and the height argument becomes 4.75 × 5 = 23.75.
                            Dim singleRatioSVGToWebVieW! = LT_Viewer.frm3D.WebBrowser1.Height / 96
                            For i = 0 To .SLideSurvs.Count - 1
                                .DrawTFSVGFile(.SLideSurvs(i), strSLideSVG, singleRatioSVGToWebVieW, 4.75 * singleRatioSVGToWebVieW)
                            Next
                            ' Errors while showing the SVG are logged, and shown only in
                            ' DebugMode, so the menu action does not fail outright.
                            Try
                                LT_Viewer.frm3D.WebBrowser1.Navigate(strSLideSVG)
                                If LT_Viewer.frm3D.WebBrowser1.Document IsNot Nothing Then LT_Viewer.frm3D.WebBrowser1.Document.Window.ScrollTo(0, 0)
                                LT_Viewer.frm3D.RightTab.SelectedTab = LT_Viewer.frm3D.tabTFEfficiency
                            Catch ex As Exception
                                LogException(ex)
                                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                            End Try
                        End With
                    End If
                Else
                    MessageBox.Show("Failed to generate Slide Report Card.")
                End If
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Width is Picture0's width minus 8. Height keeps a 4.75:1 ratio plus 58 px, so 958 px wide
    ''' gives 958 / 4.75 + 58 ≈ 259.7, stored as 260. The bottom edge lines up with Picture0's
    ''' bottom, at the splitter's x position.
    ''' </summary>
    Public Sub initTFForm()
        TFFormView = New frmSVGTFDiagram()
        With TFFormView
            .Owner = Me
            .BringToFront()
            .TopMost = True
            .Visible = False
            .Width = Picture0.Width - 8
            .Height = .Width / 4.75 + 58
            .Location = New Point(SplitContainer1.SplitterDistance, Picture0.Top + Picture0.Height - .Height)
        End With
    End Sub

    ''' <summary>
    ''' The choice is persisted before any meshes change. Showing the rig swaps the pointer for the
    ''' rig mesh, and hiding does the reverse.
    ''' </summary>
    Public Sub ProcessShowRig(ByVal blnValue As Boolean) 'blnValue=true=show rig; false=hide rig
        blnShowRig = blnValue
        SaveSetting(strAppName, "3DSpace", "blnShowRig", blnShowRig)
        If blnShowRig Then 'show rig
            RigPointer.Enable(False)
            RigMesh.Enable(True)

            ' Heights are scaled by 0.05 into scene units. A RefTVDToMSL of 100 puts the rig at
            ' (100 + 62.5) × 0.05 = 8.125.
            RigMesh.SetPosition(0, ((CurProject.RefTVDToMSL + 62.5) * 0.05), 0)

            Dim strRigMeshFile As String = ApplicationPath & "\XFiles\30ft.3ds"
            ' The extra rig model is loaded once, only if its file exists, and reused on later
            ' calls.
            If Test3DMesh Is Nothing AndAlso File.Exists(strRigMeshFile) Then
                Test3DMesh = Scene.CreateMeshBuilder("Test3DMesh")
                If strRigMeshFile.EndsWith(".3ds") Then
                    Test3DMesh.Load3DSMesh(strRigMeshFile, True, True, False, True, True)
                Else
                    Test3DMesh.LoadXFile(strRigMeshFile, True, True)
                End If
                Dim v1 As DxVBLibA.D3DVECTOR = Test3DMesh.GetMeshScale
                Dim MAGRIGDRAWINGSCALE_NEWFORMAT As Double = 20 / 24
                ' Each axis is scaled by 0.05 × 0.1 × 20/24 ≈ 0.00417 of the mesh's loaded scale.
                Test3DMesh.ScaleMesh(v1.x * 0.05 * 0.1 * MAGRIGDRAWINGSCALE_NEWFORMAT, v1.y * 0.05 * 0.1 * MAGRIGDRAWINGSCALE_NEWFORMAT, v1.z * 0.05 * 0.1 * MAGRIGDRAWINGSCALE_NEWFORMAT)
            End If
            If Test3DMesh IsNot Nothing Then
                Test3DMesh.Enable(True)
                Test3DMesh.SetPosition(0, ((CurProject.RefTVDToMSL - 20) * 0.05), 0)
            End If
        Else 'hide rig
            RigMesh.Enable(False)
            RigPointer.Enable(True)
            RigPointer.SetPosition(0, ((CurProject.RefTVDToMSL + 10) * 0.05), 0)
        End If
    End Sub


    ''' <summary>
    ''' Opens a fixed web address with the shell's default handler.
    ''' </summary>
    Private Sub Tool24_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs)
        System.Diagnostics.Process.Start("http://www.youtube.com/user/ExampleTrainingChannel#g/c/0000000000000000")
    End Sub
    ''' <summary>
    ''' Both the AutoCalc2 check boxes and the ClassProjection auto flags are cleared, so the UI and
    ''' the projection state stay in agreement.
    ''' </summary>
    Public Sub TurnOffProjections()

        If chkBitAutoCalc2.Checked = True Then chkBitAutoCalc2.Checked = False
        If chkMDAutoCalc2.Checked = True Then chkMDAutoCalc2.Checked = False
        If chkTVDAutoCalc2.Checked = True Then chkTVDAutoCalc2.Checked = False
        If chkQuijaAutoCalc2.Checked = True Then chkQuijaAutoCalc2.Checked = False
        If chkSlantAutoCalc2.Checked = True Then chkSlantAutoCalc2.Checked = False
        If chkAlignedAutoCalc2.Checked = True Then chkAlignedAutoCalc2.Checked = False
        If chkHorizontalAutoCalc2.Checked = True Then chkHorizontalAutoCalc2.Checked = False
        If chkBOTAutoCalc2.Checked = True Then chkBOTAutoCalc2.Checked = False

        ClassProjection.BitProjAutoFlag = 0
        ClassProjection.StraightAutoFlag = 0
        ClassProjection.TVDAutoFlag = 0
        ClassProjection.QuijaAutoFlag = 0
        ClassProjection.SlantAutoFlag = 0
        ClassProjection.AlignAutoFlag = 0
        ClassProjection.HorzAutoFlag = 0
        ClassProjection.BOTAutoFlag = 0

    End Sub
    ''' <summary>
    ''' Ignored during form load. Otherwise the icon follows the radio button and the scene is
    ''' redrawn.
    ''' </summary>
    Private Sub rbWorkSight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If blnForm3DLoading Then Exit Sub
        ToggleWorkSetIcon(sender.checked)
        ActivateRenderTV()
    End Sub

    Private Sub rbProposalSight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbProposalSight.CheckedChanged
        If blnForm3DLoading Then Exit Sub
        TogglePropSetIcon(sender.checked)
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' Right-click opens the sight maker: the work sight when the current curve is the work curve,
    ''' the proposal sight otherwise.
    ''' </summary>
    Private Sub toolSightMode_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Right Then

            If indexCurrentCurve = indexWorkCurve Then blnProposalSightClicked = False Else blnProposalSightClicked = True
            ShowTheSightMaker(blnProposalSightClicked)

        End If

    End Sub

    ''' <summary>
    ''' The installer is downloaded only when it is not already present locally. It is then started
    ''' without waiting for it to finish. Finally hides the progress form on every path, including
    ''' failures.
    ''' </summary>
    Public Sub InstallAdobeReader()
        Try
            Dim Adobereader As String
            If Not File.Exists(DriveName + "GaldeRo\InstallFiles\AdbeRdr811_en_US.exe") Then
                OpenfrmProgress("Downloading Adobe Reader, it may take about 15 minutes " & _
                         "depending on Internet speed, please wait ...", True)
                GiveMsg.DownloadFile("GaldeRo_Download" & "\", DriveName + "GaldeRo\InstallFiles\", "AdbeRdr811_en_US.exe")
            End If

            If File.Exists(DriveName + "GaldeRo\InstallFiles\AdbeRdr811_en_US.exe") Then
                OpenfrmProgress("Installing Adobe Reader Version 8.1, it may take about 20 minutes, please wait ...", True)

                Adobereader = DriveName + "GaldeRo\InstallFiles\AdbeRdr811_en_US.exe "
                System.Diagnostics.Process.Start(Adobereader)
            End If

        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Failed to install Adobe Reader Version 8.1")
        Finally
            SetInvisiblefrmProgress()
        End Try
    End Sub

    ''' <summary>
    ''' The link opens only when a network is reported. Otherwise LocalPath is opened, or the user
    ''' is told to check the connection if LocalPath is empty.
    ''' </summary>
    Public Sub AccessWebLink(ByVal strLink As String, ByVal LocalPath As String)
        If My.Computer.Network.IsAvailable Then
            System.Diagnostics.Process.Start(strLink)
        Else
            If LocalPath = "" Then
                MessageBox.Show("Please check Internet connection.")
            Else
                System.Diagnostics.Process.Start(LocalPath)
            End If
        End If
    End Sub


    Private Sub picCompass_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawCompass(e, picCompass.Width)
    End Sub

    Private Sub picSight_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawSight(e, picSight.Width, DrawingWorkingSight)
    End Sub

    ''' <summary>
    ''' The info box is placed right of the hovered button and 90 px lower, offset by the group box
    ''' position because the button's coordinates are relative to grpProjectCurves. The button's Tag
    ''' selects the curve whose data is loaded.
    ''' </summary>
    Private Sub btnCurve0_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)
        RICHINFO.Visible = True
        RICHINFO.Left = sender.left + sender.width + grpProjectCurves.Left
        RICHINFO.Top = sender.top + grpProjectCurves.Top + 90
        LoadCurveData(sender.tag)
    End Sub

    Private Sub btnCurve0_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        RICHINFO.Visible = False

    End Sub

End Class

