' Loads the saved quick-plot layout for the current project and sets up the 3D view, the
' navigation bar and the projection buttons on the plot form. LoadQuickPlot reads the serialized
' graph settings from the project's database row, or from a default template. It writes them to a
' scratch file, deserializes them into MyGraphs and fills in any missing label lists. It then
' redraws the form and calls RESET3DView and ResetNavigationBar. RESET3DView disposes panel slot 3
' of PBList and rebuilds it through SETUP3DVIEW, which either hosts frm3D.Picture0 in a
' rectangular panel or passes to ResetCircularView for an elliptical clip. ShowJobForm lets the
' user change a well's job and then caps each station's BHA number at the new job's limit.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml.XPath
Imports TeeChart
Imports Xceed.Grid
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing.Drawing2D

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The well is looked up in CurXSurveys using its ID converted to a string key.
    ''' </summary>
    Public Sub ShowJobForm(ByVal intWellID As Integer)

        Dim fm As New JobInformation
        fm.CurveName = CurXSurveys.Item(CStr(intWellID)).Curvename
        fm.CurrentJobNo = CurXSurveys.Item(CStr(intWellID)).Jobno
        ' The job number is saved before the dialog opens, so a change made through ChangeJobNo
        ' can be detected afterwards.
        Dim strold As String = CurXSurveys.Item(CStr(intWellID)).Jobno
        If fm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' ChangeJobNo receives the stored job number as the old value and the dialog's
            ' selection as the new one; this only happens when the user presses OK.
            frm3D.ChangeJobNo(CurXSurveys.Item(CStr(intWellID)).Jobno, fm.CurrentJobNo, fm.listBHANo, intWellID)


        End If
        ' The dialog is disposed whether or not OK was pressed.
        fm.Dispose()
        'Here what we want to do is to check whether the jobno has been changed by the frmJOb or not
        ' If it was changed, then change BHA No according to the new job that is selected by the user 
        frm3D.RenderTV(0, True)
        Dim strnew As String = CurXSurveys.Item(CStr(intWellID)).Jobno
        If strnew <> strold Then
            Dim sngbha As String = GetListBHANo(strnew)
            Dim sngreqbha As Integer
            Dim intsplit() As String
            ' GetListBHANo returns a comma-separated list, and its last entry becomes the limit.
            ' For example, "1,2,5" splits into three pieces, and the string "5" becomes 5 through
            ' implicit conversion under Option Strict Off.
            If sngbha.Length > 0 Then
                intsplit = sngbha.Split(","c)
                sngreqbha = intsplit(intsplit.GetUpperBound(0))
            Else
                sngreqbha = 0  'incase they are not using bhas
            End If
            Dim intuppercount As Integer = CurXSurveys.Item(CStr(intWellID)).XSurvey.Count - 1
            ' Only the last station's BHA is compared with the limit. The loop over all stations
            ' runs only when that last value is over the limit, and it caps each station above the
            ' limit. With an empty list the limit is 0.
            Dim lngUBhaNo As Integer = CurXSurveys.Item(CStr(intWellID)).XSurvey.Item(intuppercount).BHAno
            If lngUBhaNo > sngreqbha Then
                MessageBox.Show("Some stations have BHA value which is greater than the maximum BHA value of the selected job." & vbCrLf & "HawkEye automatically assigns the maximum BHA value for those stations.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                For J As Integer = 0 To intuppercount
                    If CurXSurveys.Item(CStr(intWellID)).XSurvey(J).BHAno > sngreqbha Then
                        CurXSurveys.Item(CStr(intWellID)).XSurvey(J).BHAno = CDbl(sngreqbha) 'found one that is greater than requested
                    End If
                Next J
            End If
        End If


        ' The view is rendered once before the BHA check and again here, so the capped values are
        ' shown.
        Form3D.RenderTV(0, True)
    End Sub


    ''' <summary>
    ''' KeyID is compared with fixed key strings. Only the keys in the first two Case groups show
    ''' chkLogTrack; every other key, listed or not, hides it.
    ''' </summary>
    Public Sub CheckKeys()
        Select Case KeyID
            Case "1769690888", "222672311"
                Me.chkLogTrack.Visible = True
            Case "1720110094", "891835423", "316117307"
                Me.chkLogTrack.Visible = True
            Case "1953184514", "1951181560", "311381232"
                Me.chkLogTrack.Visible = False
            Case Else
                Me.chkLogTrack.Visible = False
        End Select
    End Sub

    Public Sub LoadQuickPlot(ByVal FilePath As String)

        CheckKeys()
        RemovePBList()
        RemoveRTBList()
        ' Each new array has 51 empty slots, indices 0 to 50. Slot 3 is the one later used for the
        ' 3D view.
        QP_QuickPlotComponents.PBList = New PBPrintCtrl(50) {}
        QP_QuickPlotComponents.RTBList = New RichTextBoxPrintCtrl(50) {}
        ' HVcnt restarts at -1. ReDim without Preserve discards the old regions and leaves indices
        ' 0 to 1000 empty.
        HVcnt = -1
        ReDim HV_Pt_Regions(1000)
        Dim Fs As FileStream
        Dim strFile As String = Application.StartupPath & "\ReadGraph.hawkplot"
        Dim fileStream As FileStream = Nothing
        Try
            Dim data1() As Byte 'Bytes collection
            'create filestream
            data1 = Nothing
            ' FileMode.Create truncates any earlier copy of the scratch file in the startup folder
            ' before the settings bytes are known.
            Fs = New FileStream(strFile, FileMode.Create)

            'read file to byte[]
            frm3D.TblProjectsTableAdapter.Connection.ConnectionString = ConnectString
            ' The settings bytes come from the BinaryField column of the first tblProjects row for
            ' the current project. A DBNull value leaves data1 as Nothing.
            frm3D.TblProjectsTableAdapter.FillByProjectID(frm3D.DataSet_Target.tblProjects, CInt(CurProject.Project_ID))
            If frm3D.DataSet_Target.tblProjects.Rows.Count >= 1 Then
                If Not IsDBNull(frm3D.DataSet_Target.tblProjects.Rows(0).Item("BinaryField")) Then _
                    data1 = CType(frm3D.DataSet_Target.tblProjects.Rows(0).Item("BinaryField"), Byte())
            End If
            ' The sources are tried in order: the project's stored bytes, then the default
            ' template at FilePath. If neither gives any bytes, MasterReset runs and nothing is
            ' deserialized.
            If data1 Is Nothing OrElse data1.Length = 0 Then ReadDefaultHawkPlot(FilePath, data1)
            If data1 Is Nothing OrElse data1.Length = 0 Then MasterReset()
            If Not (data1 Is Nothing OrElse data1.Length = 0) Then
                ' The bytes are written and the stream is closed before the file is reopened, so
                ' the read sees the complete data.
                Fs.Write(data1, 0, data1.Length)
                Fs.Close()
                Try
                    fileStream = New FileStream(strFile, FileMode.Open)
                    ' A failed deserialize is logged, and MyGraphs keeps whatever it held before.
                    Dim binaryFormatter As New BinaryFormatter With {.Binder = New StoredTypesBinder}
                    MyGraphs = CType(binaryFormatter.Deserialize(fileStream), GraphSettings)
                Catch exp As Exception
                    LogException(exp, "", "")
                    If DebugMode Then
                        MessageBox.Show(exp.Message & vbCrLf & exp.StackTrace)
                    End If
                End Try
            End If
            ' Deserialized settings can hold Nothing for these lists. Each one is replaced with an
            ' empty ArrayList so later code can enumerate it.
            If MyGraphs.CurvesVert_Labels Is Nothing Then MyGraphs.CurvesVert_Labels = New System.Collections.ArrayList
            If MyGraphs.CurvesXY_Labels Is Nothing Then MyGraphs.CurvesXY_Labels = New ArrayList
            If MyGraphs.TargetsVert_Labels Is Nothing Then MyGraphs.TargetsVert_Labels = New ArrayList
            If MyGraphs.TargetsXY_Labels Is Nothing Then MyGraphs.TargetsXY_Labels = New ArrayList
            If MyGraphs.SlotsXY_Labels Is Nothing Then MyGraphs.SlotsXY_Labels = New ArrayList
            If MyGraphs.CasingComment_Labels Is Nothing Then MyGraphs.CasingComment_Labels = New ArrayList
            If MyGraphs.BoxInfo_Labels Is Nothing Then MyGraphs.BoxInfo_Labels = New ArrayList
            If MyGraphs.PBInfo_Labels Is Nothing Then MyGraphs.PBInfo_Labels = New ArrayList
            ' Without saved tracks, default tracks are built and an empty list is stored.
            ' Otherwise the first element holds the whole QP_clsTrackItem array.
            If MyGraphs.TrackItems Is Nothing Then
                BuildDefaultTracks()
                MyGraphs.TrackItems = New ArrayList
            Else
                If MyGraphs.TrackItems.Count > 0 Then TrackItems = CType(MyGraphs.TrackItems(0), QP_clsTrackItem())
            End If
            ' Missing or empty label settings take the current strChartsSettings. Either way,
            ' strChartsSettings then matches MyGraphs before the uncompress step, the validity
            ' checks and PassListToArray run, in that order.
            If MyGraphs.LabelsSettings Is Nothing Or MyGraphs.LabelsSettings = "" Then _
                MyGraphs.LabelsSettings = strChartsSettings
            strChartsSettings = MyGraphs.LabelsSettings

            frm3D.UnCompressChartsSettings()
            DoValidityChecks()
            PassListToArray()
        Catch exp As Exception
            LogException(exp, "", "")
            If DebugMode Then
                MessageBox.Show(exp.Message & vbCrLf & exp.StackTrace)
            End If
        Finally
            ' Only the read stream is closed here.
            If Not fileStream Is Nothing Then
                fileStream.Flush()
                fileStream.Close()
            End If
        End Try
        ' This runs even when loading failed above. The header is built from the curve at
        ' indexCurrentCurve.
        Dim ourXSurv As XSurv = GeneralModule.CurXSurveys.Item(indexCurrentCurve)
        GetHeader(ourXSurv)
        ResetDrawing(False, False)

        UpdateControls()


        Me.Top = 0
        Me.Left = 0
        ' Adding frm3D's target-edit group to this form's Controls takes it off its old parent.
        ' Here it is placed at (0,0) and hidden, with its hard-editor button hidden too.
        If LoadingNewTemplate = False Then
            BringPicture0ToOtherForm()
            Form3D.EDITTARGETGROUP.Controls("btnShowHardEditor").Visible = False

            groupProjection = Form3D.EDITTARGETGROUP
            groupboxLocation = New System.Drawing.Point(0, 0)

            groupProjection.Location = groupboxLocation
            Me.Controls.Add(groupProjection)
            groupProjection.Visible = False

        End If
        DisplayPlotType(MyGraphs.PlotDisplayString, False)
        QP_frmLogData.Visible = False
        SetCursorForCheckboxes()
        RESET3DView()
        ' Navigation on the horizontal and vertical views is requested for every plot type except
        ' traveling cylinder.
        blnShowNavonHV = (MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder)
        ResetNavigationBar(blnShowNavonHV)

    End Sub

    ''' <summary>
    ''' The navigator panel from frm3D is docked at the bottom of the container that matches the
    ''' plot type. On traveling cylinder it always goes on TCPic and is visible. Otherwise its
    ''' visibility follows Show3DBox, and XYBorder is used only for the horizontal layouts when
    ''' ShowNavonHV is True.
    ''' </summary>
    Public Sub ResetNavigationBar(ByRef ShowNavonHV As Boolean)

        pnlNav = frm3D.PnlNavigator
        pnlNav.Dock = DockStyle.Bottom
        If ShowNavonHV Then
            If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
                'If picture0 on TC Panel then add it on TCPic
                TCPic.Controls.Add(pnlNav)
                pnlNav.Visible = True
            Else
                If MyGraphs.PlotDisplayType = PlotDisplay.Horizontal_Landscape Or _
                    MyGraphs.PlotDisplayType = PlotDisplay.Horizontal_Portrait Then
                    XYBorder.Controls.Add(pnlNav)
                Else
                    VertBorder.Controls.Add(pnlNav)
                End If
                pnlNav.Visible = MyGraphs.Show3DBox
            End If

        Else
            If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
                'IF TC is chosen then make sure it visible
                TCPic.Controls.Add(pnlNav)
                pnlNav.Visible = True
            Else
                VertBorder.Controls.Add(pnlNav)
                pnlNav.Visible = MyGraphs.Show3DBox
            End If

        End If
        ' The shared flag ends up True only for traveling cylinder, which is the opposite of the
        ' value LoadQuickPlot passed in.
        blnShowNavonHV = (MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder)
        pnlNav.BringToFront()

    End Sub
    ''' <summary>
    ''' Clearing the field lets ResetCircularView build a new clip region.
    ''' </summary>
    Public Sub DestroyTC3DRegion()
        If Not TC3DREGION Is Nothing Then TC3DREGION.Dispose()
        TC3DREGION = Nothing
    End Sub
#Region "SetUp of 3d view"
    ''' <summary>
    ''' Picture0 and the three buttons are detached first, because disposing a control also disposes
    ''' its child controls. The panel is then removed, disposed and its slot cleared.
    ''' </summary>
    Public Sub RESET3DView()

        If Not QP_QuickPlotComponents.PBList(3) Is Nothing Then
            With QP_QuickPlotComponents.PBList(3)
                .Controls.Remove(btn3DMove)
                .Controls.Remove(btn3DResize)
                .Controls.Remove(btn3dX)
                .Controls.Remove(frm3D.Picture0)
            End With
            Controls.Remove(PBList(3))
            QP_QuickPlotComponents.PBList(3).Dispose()
            QP_QuickPlotComponents.PBList(3) = Nothing
            DestroyTC3DRegion()
        End If
        ' The rebuild order is: panel, control buttons, render, bring Picture0 forward, then
        ' redraw the 2D plots for the current display type.
        SETUP3DVIEW()
        Setup3DControlButtons()
        ActivateRenderTV()
        frm3D.Picture0.BringToFront()


        If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
            UpdateTCPlot()
        Else
            UpdateXYPlot()
            UpdateVertPlot()
        End If

    End Sub
    ''' <summary>
    ''' For non-cylinder plots, SetPBInformation creates slot 3 with a 400x500 default size. For the
    ''' rectangular cylinder style the panel is a square with sides equal to tcPanel's width; any
    ''' other style uses ResetCircularView.
    ''' </summary>
    Public Sub SETUP3DVIEW()

        If MyGraphs.PlotDisplayType <> PlotDisplay.Traveling_Cylinder Then
            SetPBInformation(MyGraphs.PlotDisplayType, "PICTURE0", 3, MyGraphs.Show3DBox, New Size(400, 500), "")

            If Not QP_QuickPlotComponents.PBList(3) Is Nothing Then
                If Not QP_QuickPlotComponents.PBList(3).Controls.Contains(frm3D.Picture0) Then
                    frm3D.Picture0.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                    frm3D.Picture0.Location = New Point(4, 4)
                    ' Picture0 is inset 4 pixels on each side. A 400x500 panel gives Picture0 a
                    ' 392x492 size at (4,4).
                    frm3D.Picture0.Size = New Size(QP_QuickPlotComponents.PBList(3).Width - 8, QP_QuickPlotComponents.PBList(3).Height - 8)
                    If Not frm3D.Picture0 Is Nothing Then QP_QuickPlotComponents.PBList(3).Controls.Add(frm3D.Picture0)
                End If
            End If

            ' Visibility here follows chk3D, not the Show3DBox value passed above.
            QP_QuickPlotComponents.PBList(3).Visible = chk3D.Checked
            QP_QuickPlotComponents.PBList(3).BringToFront()
            ActivateRenderTV()
        Else
            If MyGraphs.TC3DTYPE = GraphSettings.TC3DSTYLE.RECTANGULAR Then
                SetPBInformation(MyGraphs.PlotDisplayType, "PICTURE0", 3, True, New Size(tcPanel.Width, tcPanel.Width), "")

                If Not QP_QuickPlotComponents.PBList(3) Is Nothing Then
                    If Not QP_QuickPlotComponents.PBList(3).Controls.Contains(frm3D.Picture0) Then
                        frm3D.Picture0.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                        frm3D.Picture0.Location = New Point(4, 4)
                        frm3D.Picture0.Size = New Size(QP_QuickPlotComponents.PBList(3).Width - 8, QP_QuickPlotComponents.PBList(3).Height - 8)
                        QP_QuickPlotComponents.PBList(3).Controls.Add(frm3D.Picture0)
                        frm3D.Picture0.BringToFront()
                        QP_QuickPlotComponents.PBList(3).BringToFront()
                        SetTC3Dposition(QP_frmPlot.TC3DPosition.TCpanel, QP_frmPlot.TC3DPosition.TCpanel)
                    End If
                Else
                    With QP_QuickPlotComponents.PBList(3)
                        If MyGraphs.PlotDisplayType = PlotDisplay.Traveling_Cylinder Then
                            MyGraphs.TC3dPos = GraphSettings.TC3DPosition.TCpanel
                            .Location = MyGraphs.TC3DLOCATION
                            .Width = MyGraphs.TC3dsize.Width
                            .Height = MyGraphs.TC3dsize.Height
                        Else
                            .Location = MyGraphs.HV3DLOCATION
                            .Width = MyGraphs.HV3dsize.Width
                            .Height = MyGraphs.HV3dsize.Height
                        End If
                    End With
                End If
            Else
                ' ResetCircularView returns at once unless TC3dPos is Circular.
                ResetCircularView()
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns the Name of each button in the same order, in an array sized to match.
    ''' </summary>
    Public Function getprojnames(ByRef Pnames() As Button) As String()
        Dim strproj(Pnames.GetUpperBound(0)) As String
        For I As Integer = 0 To Pnames.GetUpperBound(0)
            strproj(I) = Pnames(I).Name
        Next
        Return strproj
    End Function
    Public Sub ResetCircularView()

        If Not MyGraphs.TC3dPos = GraphSettings.TC3DPosition.Circular Then Exit Sub
        Dim tcp As PictureBox = TCPic
        Dim intwidth, intheight As Integer
        Dim trueWidth, trueHeight As Integer
        ' Both sizes are TCPic's size multiplied by Screen_Printer_Ratio.
        trueWidth = IIf(MyGraphs.Landscape, tcp.Width, tcp.Width) * Screen_Printer_Ratio
        trueHeight = IIf(MyGraphs.Landscape, tcp.Height, tcp.Height) * Screen_Printer_Ratio
        ' intwidth takes the shorter side and intheight the longer one. Both 300x500 and 500x300
        ' give a panel 300 wide and 500 tall.
        intwidth = IIf(trueWidth < trueHeight, trueWidth, trueHeight)
        intheight = IIf(trueWidth < trueHeight, trueHeight, trueWidth)
        SetPBInformation(PlotDisplay.Traveling_Cylinder, "PICTURE0", 3, True, New Size(400, 500), "")

        If Not QP_QuickPlotComponents.PBList(3) Is Nothing Then

            With QP_QuickPlotComponents.PBList(3)
                .Size = New Size(intwidth, intheight)
            End With

            frm3D.Picture0.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            frm3D.Picture0.Location = New Point(0, 0)
            frm3D.Picture0.Size = New Size(QP_QuickPlotComponents.PBList(3).Width - 8, QP_QuickPlotComponents.PBList(3).Height - 8)


            If Not TC3DREGION Is Nothing Then
                TC3DREGION.Dispose()
                TC3DREGION = Nothing
            End If
            If TC3DREGION Is Nothing Then
                ' The ellipse is nearly a circle of about 0.85 times trueWidth, set 7.5% in from
                ' the left and centred on half of intheight. With trueWidth 400 and intheight 600,
                ' the rectangle is (31, 131, 339, 338).
                Dim rec As RectangleF = New RectangleF(CSng(1 + (trueWidth * 0.075)), CSng(1 + (intheight / 2) - (trueWidth * 0.85 / 2)), CSng((trueWidth * 0.85) - 1), CSng((trueWidth * 0.85) - 2))
                ' TC3DPATH is reused, so it is reset first; otherwise earlier figures would stay
                ' part of the region.
                TC3DPATH.Reset()
                TC3DPATH.AddEllipse(rec)
                TC3DREGION = New Region(TC3DPATH)
            End If
            ' The region clips the panel, so only the ellipse shows.
            QP_QuickPlotComponents.PBList(3).Region = TC3DREGION

            If Not QP_QuickPlotComponents.PBList(3).Controls.Contains(frm3D.Picture0) Then QP_QuickPlotComponents.PBList(3).Controls.Add(frm3D.Picture0)

            QP_QuickPlotComponents.PBList(3).BackColor = Color.Transparent

            ' The panel sits just below HeaderPic, at the left edge.
            QP_QuickPlotComponents.PBList(3).Top = HeaderPic.Height
            QP_QuickPlotComponents.PBList(3).Left = 0
            ActivateRenderTV()
            frm3D.Picture0.BringToFront()
            QP_QuickPlotComponents.PBList(3).BringToFront()
        End If

    End Sub
    ''' <summary>
    ''' Buttons are 48x48 and laid out in four columns; each left position centres a button in a
    ''' quarter of the panel's width, minus a small offset. A panel 400 wide gives lefts of 25, 123,
    ''' 222 and 321. intRow has 16 entries, so the grid holds up to 16 buttons.
    ''' </summary>
    Sub SetupProjections()
        Dim intgrid(1) As Integer
        Dim intPicWidth(4) As Integer
        Dim intGroupbxWidth As Integer = CInt(pnlProjections.Width / 3)
        Dim intpicbxwidth As Integer = CInt(pnlProjections.Width / 4)
        projstr = getprojnames(Pnames) 'Send the list of projections available to this function to return appropriate projection names in the form of a string array.
        Dim intLeft() As Integer = {CInt((intpicbxwidth / 2) - 24 - 1), CInt((3 * intpicbxwidth / 2) - 24 - 3), CInt((5 * intpicbxwidth / 2) - 24 - 4), CInt((7 * intpicbxwidth / 2) - 24 - 5)}

        Dim intTop() As Integer = {2, 49, 98, 147}
        Dim intRow() As Integer = {2, 2, 2, 2, 49, 49, 49, 49, 98, 98, 98, 98, 147, 147, 147, 147}
        'directly giving the values of column and rows
        frm3D.ToggleProjCloseButtons(False)
        For I As Integer = 0 To projstr.GetUpperBound(0)
            ' An existing button in PControls is reused and only created when the slot is empty.
            If PControls(I) Is Nothing Then PControls(I) = New Button
            With PControls(I)
                .Size = New Size(48, 48)
                .ImageAlign = ContentAlignment.MiddleCenter
                .FlatStyle = System.Windows.Forms.FlatStyle.Flat
                .AutoSize = False
            End With
            With pnlProjections
                .Controls.Add(PControls(I))

                With PControls(I)
                    .Name = projstr(I)
                    .Tag = I
                    ' Each button copies its name and enabled state from the matching Pnames
                    ' entry. Tag holds the index I.
                    .Enabled = Pnames(I).Enabled
                    .Location = New Point(intLeft(I Mod 4), intRow(I))
                    .BringToFront()
                    .Visible = True
                End With
                AddHandler PControls(I).Click, AddressOf ProjectionClick
            End With
        Next I

        ' pnlProjections then fills TabPage2.
        With TabPage2
            .Controls.Add(pnlProjections)
            With pnlProjections
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                .Dock = DockStyle.Fill
                .BringToFront()
                .Visible = True
            End With
        End With


    End Sub
End Class
