' Hosts projection group boxes borrowed from frm3D in small floating tool windows, and places the
' 3D view picture (frm3D.Picture0) inside the holder PBList(3), either clipped to an ellipse or
' docked in a quadrant, the TC panel or a maximised area. ProjectionClick dispatches on the
' sender's Name: it closes ProjForm and BitProjForm, and for projection choices it calls
' loadprojection, which rebuilds both windows through SetupTCProjectionForm. That method always
' builds BitProjForm with BittoSensorGroup first. ProjForm, BitProjForm, CurrentProjection and
' LastProjection are shared by the handlers; the closing handlers clean up the hosted group, and
' the closed handlers dispose the form and clear its field. DrawTCCircle and SetTC3Dposition both
' end by calling ActivateRenderTV and UpdateTCPlot, so the 3D view is redrawn after every layout
' change.
Imports System.Drawing.Drawing2D

Partial Public Class QP_frmPlot
    Inherits System.Windows.Forms.Form

#Region "Projections"
    ''' <summary>
    ''' Dispatches on Sender.Name through late binding, so these strings must match the Name of each
    ''' control wired to this handler. For the switch, reset and add-survey cases, the group box
    ''' shown in ProjForm is captured before closing so the same projection can be reopened
    ''' afterwards.
    ''' </summary>
    Public Sub ProjectionClick(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim GB As GroupBox
        Dim projname As Object
        projname = Sender.Name
        Select Case projname
            Case "rbSwitchCurve"
                If Not ProjForm Is Nothing Then
                    ' Controls(0) is the group box that SetupTCProjectionForm added; it is read
                    ' before Close because the close handlers dispose ProjForm and set it to
                    ' Nothing.
                    GB = ProjForm.Controls(0)
                    ProjForm.Close()
                    ProjForm = Nothing
                End If
                If Not BitProjForm Is Nothing Then
                    BitProjForm.Close()
                    BitProjForm = Nothing
                End If

                frm3D.SwitchCurve(False)
                ' GB stays Nothing when no projection window was open, so nothing is reopened in
                ' that case.
                If Not GB Is Nothing Then
                    loadprojection(GB)

                End If
            ' Reports closes both windows without restoring them and leaves before the arrange
            ' step below.
            Case "Reports"
                If Not ProjForm Is Nothing Then
                    ProjForm.Close()
                    ProjForm = Nothing
                End If
                If Not BitProjForm Is Nothing Then
                    BitProjForm.Close()
                    BitProjForm = Nothing
                End If
                frm3D.RunReportViewer(0)
                Exit Sub
            Case "rbDrillersViewReset"
                If Not ProjForm Is Nothing Then
                    GB = ProjForm.Controls(0)
                    ProjForm.Close()
                    ProjForm = Nothing
                End If
                If Not BitProjForm Is Nothing Then
                    BitProjForm.Close()
                    BitProjForm = Nothing
                End If
                frm3D.ResetDrillersView()

                If Not GB Is Nothing Then
                    loadprojection(GB)
                End If
                Exit Sub
            Case "rbAddSurvey"
                If Not ProjForm Is Nothing Then
                    GB = ProjForm.Controls(0)
                    ProjForm.Close()
                    ProjForm = Nothing
                End If
                If Not BitProjForm Is Nothing Then
                    BitProjForm.Close()
                    BitProjForm = Nothing
                End If
                frm3D.LoadSurveyAdder(True)

                If Not GB Is Nothing Then
                    loadprojection(GB)
                End If
                Exit Sub
            Case "rbTargetList_2"
                ' frmCompoundProjection is used through its default instance; it is closed before
                ' a single projection window replaces it.
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                frm3D.ShowTargetsList(CurProject.CurSlotReference, "", 0, False)

            Case "rbMDProjection"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.MDPROJECTIONGROUP)
            Case "TVD"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.TVDPROJECTIONGROUP)
            Case "Nudge"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.QUIJAPROJECTIONGROUP)
            Case "Multinudge"
                ' Multinudge shows only the bit-to-sensor window next to the compound projection
                ' form, with no ProjForm.
                If Not ProjForm Is Nothing Then
                    ProjForm.Close()
                    ProjForm = Nothing
                End If
                If Not BitProjForm Is Nothing Then
                    BitProjForm.Close()
                    BitProjForm = Nothing
                End If
                If Not IsWorkMode() Then
                    frm3D.SwitchCurve(False)
                End If
                ' SETUPTCBITPROJFORM creates a fresh BitProjForm, which is why the Show on the
                ' next line cannot find it Nothing.
                SETUPTCBITPROJFORM(frm3D.BittoSensorGroup)
                BitProjForm.Show()
                frm3D.ShowMultiNudgeForm()
                Dim gg As frmCompoundProjection = frmCompoundProjection
                ' Places the compound form against this form's right edge, level with the top of
                ' TabControl1. Height minus ClientRectangle.Height adds the title bar and border
                ' height; e.g. Top 100, tab Y 40, Height 600 and client height 570 give a Top of
                ' 170.
                gg.Left = Me.Left + Me.Width
                gg.Top = Me.Top + TabControl1.Location.Y + Me.Height - Me.ClientRectangle.Height
                ' The window's position is kept as an offset from this form's Location, the same
                ' way ProjFormStart and BITPROJFORMSTART are kept.
                MNudgeStart = gg.Location - Location
                gg = Nothing

            Case "Slant"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.SlantProjectionGroup)
                ' Uses the same reset call that closestuffinside makes when the slant group is
                ' cleaned up.
                frm3D.ResetProjectionInputControls(-999.9999999, -999.9999999)
            Case "Aligned"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.ALIGNEDPROJECTIONGROUP)
            Case "Horizontal"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.HORIZONTALPROJECTIONGROUP)
            Case "BOT"
                If frmCompoundProjection.Visible Then frmCompoundProjection.Close()
                loadprojection(frm3D.BOTPROJECTIONGROUP)

            Case "rbAppend"
                ' Append runs without closing or arranging any window.
                frm3D.DotheAPPEND(True, True)
        End Select

        ' Only the choices that open projection windows reach arrangeProjectionForms; the reset
        ' and add-survey cases left earlier, and rbSwitchCurve falls into Case Else.
        Select Case Sender.name

            Case "BOT", "Horizontal", "Aligned", "Slant", "Multinudge", "Nudge", "TVD", "rbMDProjection"
                arrangeProjectionForms()
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Creates a new BitProjForm every time and does not close an earlier one; callers here close
    ''' and clear it first. Adding THEPROJ to the form's Controls moves the group box out of its
    ''' current parent. The extra 10 by 36 pixels leave room for the tool-window border and caption.
    ''' </summary>
    Public Sub SETUPTCBITPROJFORM(ByRef THEPROJ As System.Windows.Forms.GroupBox)
        BitProjForm = New System.Windows.Forms.Form
        BitProjForm.MaximizeBox = False
        BitProjForm.MinimizeBox = False
        BitProjForm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        BitProjForm.Size = New System.Drawing.Size(THEPROJ.Width + 10, THEPROJ.Height + 36)
        BitProjForm.Controls.Add(THEPROJ)
        BitProjForm.TopMost = True
        BitProjForm.StartPosition = FormStartPosition.Manual
        ' Closing cleans up BittoSensorGroup, Closed disposes the form and clears the field, and
        ' Move records the offset from this form.
        AddHandler BitProjForm.FormClosing, AddressOf BITCloseProjectionForm
        AddHandler BitProjForm.FormClosed, AddressOf BITProjectionFormClosed
        AddHandler BitProjForm.Move, AddressOf bITProjectionformMove

        THEPROJ.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        THEPROJ.Dock = DockStyle.Fill
        THEPROJ.BringToFront()
        THEPROJ.Visible = True
    End Sub
    ''' <summary>
    ''' The bit-to-sensor window is built first, so every projection window comes with one. Dock,
    ''' visibility and showing are left to loadprojection.
    ''' </summary>
    Public Sub SetupTCProjectionForm(ByRef Theproj As System.Windows.Forms.GroupBox)
        SETUPTCBITPROJFORM(frm3D.BittoSensorGroup)


        ProjForm = New System.Windows.Forms.Form
        ProjForm.MaximizeBox = False
        ProjForm.MinimizeBox = False
        ProjForm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        ProjForm.Size = New System.Drawing.Size(Theproj.Width + 10, Theproj.Height + 36)

        ProjForm.Controls.Add(Theproj)
        ProjForm.TopMost = True
        ProjForm.StartPosition = FormStartPosition.Manual
        AddHandler ProjForm.FormClosing, AddressOf CloseProjectionForm
        AddHandler ProjForm.FormClosed, AddressOf ProjectionFormClosed
        AddHandler ProjForm.Move, AddressOf ProjectionformMove


    End Sub

    ''' <summary>
    ''' Makes sure both windows are closed, builds new ones around TheProj, records TheProj as
    ''' current and last, and then shows both windows.
    ''' </summary>
    Public Sub loadprojection(ByRef TheProj As System.Windows.Forms.GroupBox)
        If Not IsWorkMode() Then
            frm3D.SwitchCurve(False)
        End If

        TCUpdatedProjection = True
        chkProjection.Checked = True 'a hack to make 3DView resize properly when QP was shrunk
        Try
            If Not BitProjForm Is Nothing Then
                BitProjForm.Close()
                BitProjForm = Nothing
            End If
            If Not ProjForm Is Nothing Then
                ProjForm.Close()
                ProjForm = Nothing
            End If

            If ProjForm Is Nothing Then
                SetupTCProjectionForm(TheProj)
            Else
                If ProjForm.Controls.Count > 0 Then
                    closestuffinside(LastProjection)
                    SetupTCProjectionForm(TheProj)
                End If
            End If
            ' CurrentProjection is the group that CloseProjectionForm cleans up when this window
            ' closes.
            CurrentProjection = TheProj
            TheProj.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            TheProj.Dock = DockStyle.Fill
            TheProj.BringToFront()
            TheProj.Visible = True
            LastProjection = TheProj
            ' BitProjForm was created inside SetupTCProjectionForm, so both windows exist at this
            ' point.
            ProjForm.Show()
            BitProjForm.Show()
        Catch EX As Exception
            ' Any failure is logged and also shown to the user with its stack trace.
            LogException(EX, "", "")
            MsgBox(EX.Message + EX.StackTrace, , "loadprojection")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs after the window has closed; clearing the field makes the next open build a new form.
    ''' </summary>
    Public Sub BITProjectionFormClosed(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        BitProjForm.Dispose()
        BitProjForm = Nothing
    End Sub
    Public Sub BITCloseProjectionForm(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        CleanupbITProjectionsonexit(frm3D.BittoSensorGroup)
    End Sub
    Public Sub bITProjectionformMove(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The offset is recorded only while QPMoving is False. It is BitProjForm's location minus
        ' this form's location.
        If QPMoving = False Then BITPROJFORMSTART = BitProjForm.Location - Location
    End Sub
    Public Sub ProjectionformMove(ByVal sender As Object, ByVal e As System.EventArgs)
        If QPMoving = False Then ProjFormStart = ProjForm.Location - Location
    End Sub
    Public Sub ProjectionFormClosed(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ProjForm.Dispose()
        ProjForm = Nothing

    End Sub
    ''' <summary>
    ''' Cleans up whichever group CurrentProjection names before the window goes away.
    ''' </summary>
    Public Sub CloseProjectionForm(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        closestuffinside(CurrentProjection)
    End Sub

#End Region



#Region "3D Circle Screen Code"
    ''' <summary>
    ''' Draws 3D Window  (screen code)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DrawTCCircle()
        ' Tears down any existing holder first. The buttons and Picture0 are removed before
        ' Dispose because disposing a control also disposes its child controls, and these are
        ' reused afterwards. The region is dropped so it is rebuilt below.
        If PBList(3) Is Nothing = False Then
            With PBList(3)

                .Controls.Remove(btn3DMove)
                .Controls.Remove(btn3DResize)
                .Controls.Remove(btn3dX)
                .Controls.Remove(frm3D.Picture0)
            End With
            Me.Controls.Remove(PBList(3))
            PBList(3).Dispose()
            PBList(3) = Nothing
            If TC3DREGION Is Nothing = False Then
                TC3DREGION.Dispose()
                TC3DREGION = Nothing
            End If
        End If


        Dim PB As System.Windows.Forms.PictureBox = TCPic

        ' TCPic's size is scaled by Screen_Printer_Ratio before the layout is worked out.
        Dim pbW As Integer = PB.Width * QP_QuickPlotComponents.Screen_Printer_Ratio
        Dim pbH As Integer = PB.Height * QP_QuickPlotComponents.Screen_Printer_Ratio

        Dim pwidth As Integer = IIf(QP_QuickPlotComponents.MyGraphs.Landscape, pbW, pbW)
        Dim pheight As Integer = IIf(QP_QuickPlotComponents.MyGraphs.Landscape, pbH, pbH)
        ' wd takes the smaller side and ht the larger: 400 by 800 gives wd 400 and ht 800, and 900
        ' by 500 gives wd 500 and ht 900.
        Dim wd As Integer = IIf((pwidth < pheight), pwidth, pheight)
        Dim ht As Integer = IIf((pwidth < pheight), pheight, pwidth)

        If TC3DREGION Is Nothing Then


            ' The ellipse is 85% of TCPic's scaled width, inset 7.5% from the left and centred on ht/2.
            ' With a width of 400 and ht of 800 that gives x 31, y 231 and a size of 339 by 338.
            Dim R As New RectangleF(1 + pbW * (0.075), 1 + (ht / 2) - pbW * 0.85 / 2, pbW * 0.85 - 1, pbW * 0.85 - 2)
            ' TC3DPATH is reused, so it is reset first to stop ellipses from piling up in it.
            TC3DPATH.Reset()
            TC3DPATH.AddEllipse(R)

            TC3DREGION = New Drawing.Region(TC3DPATH)
        End If

        SetPBInformation(PlotDisplay.Traveling_Cylinder, "PICTURE0", 3, True, New Size(400, 500), "")
        ' If PBList(3) is still Nothing after SetPBInformation, nothing more is laid out or drawn.
        If Not PBList(3) Is Nothing Then
            PBList(3).Size = New Drawing.Size(wd, ht)

            frm3D.Picture0.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            frm3D.Picture0.Location = New Point(0, 0)
            ' Picture0 is 8 pixels smaller than the holder in each direction.
            frm3D.Picture0.Size = New Size(PBList(3).Width - 8, PBList(3).Height - 8)
            ' The region clips the holder to the ellipse, so only the circular part of the 3D view
            ' shows.
            PBList(3).Region = TC3DREGION



            If PBList(3).Controls.Contains(frm3D.Picture0) = False Then

                PBList(3).Controls.Add(frm3D.Picture0)

            End If

            PBList(3).BackColor = System.Drawing.Color.Transparent
            ' Places the holder directly under the header, at the left edge.
            PBList(3).Top = HeaderPic.Height
            PBList(3).Left = 0
            ActivateRenderTV()


            frm3D.Picture0.BringToFront()
            frm3D.Picture0.Visible = True
            PBList(3).BringToFront()

            PBList(3).Visible = True
            UpdateTCPlot()
        End If
    End Sub


    ''' <summary>
    ''' Lays out the 3D holder in the position P. Quadrant positions use half of TCPic, with a
    ''' 10-pixel margin and an offset below the header. Max saves the current location and size,
    ''' then fills the area between the header and the footer.
    ''' </summary>
    Public Sub SetTC3Dposition(ByVal P As TC3DPosition, ByVal LastPosition As TC3DPosition)

        Try
            Dim pbwidth As Single = TCPic.Width
            Dim pbHeight As Single = TCPic.Height
            Dim LeftSideX As Single = 10
            Dim topY As Single = 10 + HeaderPic.Height
            Dim rightsidex As Single = (pbwidth / 2) + 10
            Dim bottomY As Single = (pbHeight / 2) + 10 + HeaderPic.Height

            If PBList(3) Is Nothing Then
                ' A new holder gets Picture0 inset 4 pixels on each side.
                PBList(3) = New PBPrintCtrl(3, "PICTURE0")

                If PBList(3).Controls.Contains(frm3D.Picture0) = False Then

                    frm3D.Picture0.Anchor = AnchorStyles.Top Or _
                         AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                    frm3D.Picture0.Location = New Point(4, 4)
                    frm3D.Picture0.Size = New Size(PBList(3).Width - 8, PBList(3).Height - 8)
                    PBList(3).Controls.Add(frm3D.Picture0)
                End If
            Else
            End If


            Dim Q1Size As Size
            Dim defaultpbsize As Size

            If P = TC3DPosition.FirstQuad Or P = TC3DPosition.FourthQuad Then
                ' With TCPic at 800 by 600 and a header 50 high, the corners are x 10 or 410 and y
                ' 60 or 360. The quadrant size is 380 by 280 for the first and fourth positions
                ' and 24 pixels shorter, 380 by 256, for the others.
                Q1Size = New Size((pbwidth / 2) - 20, (pbHeight / 2) - 20)
            Else
                Q1Size = New Size((pbwidth / 2) - 20, (pbHeight / 2) - 44)
            End If
            defaultpbsize = Q1Size
            ' Poslist holds the corners in order top-right, bottom-right, bottom-left and
            ' top-left, matching the first to fourth quadrant cases.
            Dim Poslist() As Drawing.Point = New Drawing.Point() {New Drawing.Point(rightsidex, topY), New Drawing.Point(rightsidex, bottomY), New Drawing.Point(LeftSideX, bottomY), New Drawing.Point(LeftSideX, topY)}



            ' Every position except TCpanel puts the holder on this form; TCpanel adds it to
            ' tcPanel further down.
            If P <> TC3DPosition.TCpanel Then

                Me.Controls.Add(PBList(3))

            End If
            ' Push3dResizeState ends up True only in the Max case.
            Push3dResizeState = False
            Select Case P
                Case TC3DPosition.TCpanel
                    PBList(3).Width = tcPanel.Width + 8
                    ' The holder fills the panel below pnlTCrads: a panel 300 high, with pnlTCrads
                    ' at top 0 and 50 high, gives 300 - 51 = 249.
                    PBList(3).Height = tcPanel.Height - (pnlTCrads.Top + Me.pnlTCrads.Height + 1)

                    ' The holder is 8 pixels wider than the panel and starts 4 pixels to its left.
                    PBList(3).Location = New Point(tcPanel.Left - 4, tcPanel.Top + tcPanel.Height - PBList(3).Height)
                    PBList(3).BackColor = System.Drawing.Color.DarkGray
                    tcPanel.Controls.Add(PBList(3))
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.TCpanel
                Case TC3DPosition.FirstQuad

                    With PBList(3)
                        .Size = Q1Size


                        .Location = Poslist(0)
                    End With
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.FirstQuad
                Case TC3DPosition.SecondQuad

                    With PBList(3)
                        .Size = Q1Size


                        .Location = Poslist(1)
                    End With
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.SecondQuad

                Case TC3DPosition.ThirdQuad

                    With PBList(3)
                        .Size = Q1Size

                        .Location = Poslist(2)
                    End With
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.ThirdQuad
                Case TC3DPosition.FourthQuad

                    With PBList(3)

                        .Size = Q1Size

                        .Location = Poslist(3)
                    End With
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.FourthQuad
                ' Custom and Circular only record the setting and leave the size and location
                ' unchanged.
                Case TC3DPosition.Custom
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.Custom
                Case TC3DPosition.Circular
                    MyGraphs.TC3dPos = GraphSettings.TC3DPosition.Circular

                Case TC3DPosition.Max


                    Push3dResizeState = True

                    ' The stored value is LastPosition plus 7; for example, a LastPosition whose
                    ' value is 1 is stored as 8.
                    MyGraphs.TC3dPos = 7 + LastPosition
                    ' A holder inside tcPanel is moved back onto this form so it can cover the
                    ' full plot area.
                    If tcPanel.Contains(PBList(3)) Then
                        Me.Controls.Add(PBList(3))
                    End If


                    ' The location and size from before maximising are saved here.
                    Push3DLocation = PBList(3).Location
                    Push3Dsize = PBList(3).Size


                    PBList(3).Location = New Point(0, HeaderPic.Top + HeaderPic.Height)


                    Dim MaxsizeOffset As Integer
                    If pnlNav Is Nothing Then
                        MaxsizeOffset = 0
                    Else
                        MaxsizeOffset = 20
                    End If

                    ' Height is the form height minus the header, the footer, 24 pixels and 20
                    ' more when pnlNav exists; e.g. 800 - 50 - 20 - 30 - 24 = 676.
                    PBList(3).Size = New Size(New Point(HeaderPic.Width - 1, Me.Height - HeaderPic.Height - MaxsizeOffset - FooterPic.Height - 24))

            End Select
        Catch EX As Exception
            LogException(EX, "", "")
            If DebugMode Then MessageBox.Show(EX.Message & vbNewLine & EX.StackTrace, "SetTC3DPosition")
        Finally
            ' Runs even after an exception, so the holder is always brought to the front and
            ' redrawn.
            PBList(3).BringToFront()
            ActivateRenderTV()
            UpdateTCPlot()
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Picks the cleanup for a group box by its Name. Most groups go to CleanupProjectionsonexit;
    ''' the multinudge and append groups re-run their frm3D actions instead. Any name not listed is
    ''' ignored.
    ''' </summary>
    Public Sub closestuffinside(ByVal Groupbox As System.Windows.Forms.GroupBox)


        Select Case Groupbox.Name

            Case "BittoSensorGroup"
                CleanupProjectionsonexit(frm3D.BittoSensorGroup)
            Case "MDPROJECTIONGROUP"
                CleanupProjectionsonexit(frm3D.MDPROJECTIONGROUP)
            Case "TVDPROJECTIONGROUP"

                CleanupProjectionsonexit(frm3D.TVDPROJECTIONGROUP)
            Case "QUIJAPROJECTIONGROUP"
                CleanupProjectionsonexit(frm3D.QUIJAPROJECTIONGROUP)
            Case "MultinudgeGroup"
                frm3D.ShowMultiNudgeForm()
            Case "SlantProjectionGroup"
                CleanupProjectionsonexit(frm3D.SlantProjectionGroup)
                ' The slant group also gets the same input reset that ProjectionClick uses when
                ' the slant projection is opened.
                frm3D.ResetProjectionInputControls(-999.9999999, -999.9999999)
            Case "ALIGNEDPROJECTIONGROUP"

                CleanupProjectionsonexit(frm3D.ALIGNEDPROJECTIONGROUP)
            Case "HORIZONTALPROJECTIONGROUP"
                CleanupProjectionsonexit(frm3D.HORIZONTALPROJECTIONGROUP)
            Case "BOTPROJECTIONGROUP"
                CleanupProjectionsonexit(frm3D.BOTPROJECTIONGROUP)
            Case "rbAppendGroup"


                frm3D.DotheAPPEND(True, True)
            Case Else

        End Select

    End Sub
End Class
