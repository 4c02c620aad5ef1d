' Builds the header strip of a log view inside a split container, can render that header to a PNG
' bitmap, and draws a dashed horizontal marker line with a surrounding box onto a supplied
' graphics surface. DrawTheLogheader clears the upper panel and creates one header item for each
' curve setting of each track in the current log definition. Items are stacked on the panel, or
' put into a scrolling panel when a track has more than five settings, and the splitter is then
' sized from the tallest stack. For a header image, each item is repainted into HeaderBMP through
' DrawLabelText. DrawLogRedline shares only its guard flag, call counter and the
' maxupndx/maxdowndx counts with the rest of the class.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Newtonsoft.Json
Imports Gnostice.Documents

Partial Public Class cntrl_GridTrackControl
    Inherits UserControl

    ''' <summary>
    ''' Panel1 of this container holds the header items and scroll panels, and its SplitterDistance
    ''' is set to the header height computed in DrawTheLogheader.
    ''' </summary>
    Friend WithEvents SC As SplitContainer

#Region "Formatting variables"

    Dim LVA As Single()
    ''' <summary>
    ''' Reset to 0 at the start of each header build, then set to the final header height and used
    ''' to derive Panel2MinSize.
    ''' </summary>
    Dim MaxSplitterDistance As Integer


#End Region


#Region " log drawgrid "

    ''' <summary>
    ''' Re-entry guard for DrawLogRedline: it is set on entry and cleared in that method's Finally
    ''' block.
    ''' </summary>
    Dim DRAWREDLINEFLAG As Boolean
    ''' <summary>
    ''' Incremented in DrawLogRedline's Finally block, so it counts every call that got past the
    ''' guard, including early exits.
    ''' </summary>
    Dim redlinecnt As Integer

    ''' <summary>
    ''' maxupndx and maxdowndx are each multiplied by 18 pixels to place the marker box above and
    ''' below the marker line.
    ''' </summary>
    Dim maxupndx As Integer
    Dim maxdowndx As Integer

#End Region

#Region " Log Drawing Code "
    ''' <summary>
    ''' Does nothing unless DrawHeaderFlag is True; Typegraphic chooses whether a header bitmap is
    ''' rendered and saved, only allocated, or not made at all.
    ''' </summary>
    Public Sub DrawTheLogheader(ByVal Typegraphic As LT_LogGraphic, DrawHeaderFlag As Boolean)

        Try
            Dim PLNWD As Integer
            Dim maxusedlen As Integer
            Dim activedt As DateTime
            Dim maxcompletetime As Integer
            Dim THT As Integer = 0

            If DrawHeaderFlag Then

                MaxSplitterDistance = 0

                ' CurrentLOG is assigned the same log definition object, so changes made through
                ' either name are seen by both.
                CurrentLogDefinition = WF(currentfilepntr).LogList(CurrentLogListPntr)

                CurrentLOG = CurrentLogDefinition

                ' PixelsperInch is only filled in when it is still zero, so a value set earlier is
                ' kept.
                If PixelsperInch = 0 Then PixelsperInch = HawkeyeLog.PixelsperInch

                ' The loop runs backwards because disposing a child control removes it from its
                ' parent's collection, and a forward loop would then skip items.
                For k As Integer = SC.Panel1.Controls.Count - 1 To 0 Step -1
                    SC.Panel1.Controls(k).Dispose()
                Next
                SC.Panel1.Controls.Clear()

                Me.Left = 0
                Me.Top = 0
                Dim pleft As Integer = Me.Left
                ' ptop (5) is both the number of items a track may stack directly before it needs
                ' a scroll panel and the cap on maxuse.
                Dim ptop As Integer = 5
                ' Starting at -10 lets the first track's count always pass the test below. maxuse
                ' ends as min(largest setting count seen, 5): with counts 3, 7 and 2 it goes -10,
                ' 3, then 7 capped to 5, then stays 5.
                Dim maxuse As Integer = -10
                CurrentLogDefinition.MaxHeader = 0.0F
                Dim actualtopusage As Integer = 0
                ' Serves only as a height unit for scroll panels, overflow rows and bitmap height,
                ' and is disposed after the header is built.
                Dim HeaderTrackItem As New cntrl_HeaderItem


                ' ihdr ends as the largest number of items in any single track.
                Dim ihdr As Integer = 0
                Dim maxheadercnt As Integer = CurrentLogDefinition.TracksCollection.Count - 1
                For i = 0 To maxheadercnt 'number of tracks in current log defn
                    ' tophdr is the running Y of items placed directly on Panel1, and totlen is
                    ' the running Y of items inside a scroll panel.
                    Dim tophdr As Integer = 0
                    Dim itop As Integer = 0
                    Dim totlen As Integer = 0
                    Dim jcnt As Integer = 0

                    Dim PL As New PictureBox
                    Dim TrackType As LT_LogTrack.LT_EnumTrackType = CurrentLogDefinition.TracksCollection(i).TrackType
                    If CurrentLogDefinition.TracksCollection(i).LogTrackSettings.Count >= maxuse Then
                        maxuse = CurrentLogDefinition.TracksCollection(i).LogTrackSettings.Count
                        If maxuse > ptop Then maxuse = ptop
                    End If

                    Dim UseScollPanel As Boolean = False
                    Dim PNLX As Panel = Nothing
                    ' Tracks with more than five settings get an auto-scrolling panel at the
                    ' track's left edge and Y 0. Its height is maxuse item heights as computed so
                    ' far, so it depends on the tracks already seen.
                    If CurrentLogDefinition.TracksCollection(i).LogTrackSettings.Count > ptop Then
                        UseScollPanel = True
                        PNLX = New Panel
                        PNLX.Height = HeaderTrackItem.Height * maxuse
                        PNLX.Width = CurrentLogDefinition.TracksCollection(i).TrackBounds.Bounds.Width
                        PNLX.AutoScroll = True
                        PNLX.Location = New Point(CurrentLogDefinition.TracksCollection(i).TrackBounds.Bounds.Left, 0)
                        SC.Panel1.Controls.Add(PNLX)
                    End If

                    Dim maxhdrtrack As Integer = CurrentLogDefinition.TracksCollection(i).LogTrackSettings.Count - 1

                    For jhdr = 0 To maxhdrtrack
                        Dim LHIT As New cntrl_HeaderItem()
                        ' THT keeps the height of the last item created. It is later added once to
                        ' MaxHeader and to every item's Y, and it stays 0 if no track has any
                        ' settings.
                        THT = LHIT.Height

                        Dim LogTrackSetting_ As LT_LogTrackSettings = CurrentLogDefinition.TracksCollection(i).LogTrackSettings(jhdr)
                        LHIT.DASHSTYLE = LogTrackSetting_.DashStyle
                        LHIT.LINECOLOR = LogTrackSetting_.CurveColor

                        ' A DBNull or Nothing mnemonic becomes "Not Assigned", and DBNull units or
                        ' descriptions become a single space, so the label and tooltip assignments
                        ' below get strings.
                        If IsDBNull(LogTrackSetting_.Mnemonic) OrElse LogTrackSetting_.Mnemonic Is Nothing Then LogTrackSetting_.Mnemonic = "Not Assigned"
                        If IsDBNull(LogTrackSetting_.Units) Then LogTrackSetting_.Units = " "
                        If IsDBNull(LogTrackSetting_.Description) Then LogTrackSetting_.Description = " "
                        Dim MNEMX As String = LogTrackSetting_.Mnemonic
                        Dim UNITX As String = LogTrackSetting_.Units
                        Dim DESCRIPTION As String = LogTrackSetting_.Description
                        If MNEMX = "" Then MNEMX = LogTrackSetting_.Mnemonic
                        If UNITX = "" Then UNITX = LogTrackSetting_.Units

                        ' assign mnemonic name to track
                        LHIT.lblmnem.Text = MNEMX
                        LHIT.lblUnit.Text = UNITX

                        LHIT.lblLeft.Text = LogTrackSetting_.Leftval
                        LHIT.lblRT.Text = LogTrackSetting_.RightVal
                        LHIT.LINEWIDTH = LogTrackSetting_.CurveThickness
                        LHIT.SHOWTRACKBAR = LogTrackSetting_.ShowTrackBar
                        LHIT.TrackBar.Visible = LogTrackSetting_.ShowTrackBar
                        LHIT.LogHeaderIndex = LogTrackSetting_.LogTrackHeaderIndex

                        LHIT.ToolTip1.SetToolTip(LHIT, IIf(LogTrackSetting_.Description = "", "", LogTrackSetting_.Description))

                        'turn off the trackbar except for log tracks
                        '  if not valid LVA, kick to 0.2 to 2000 and reconsitute the LVA
                        Select Case CurrentLogDefinition.TracksCollection(i).TrackType

                            ' The 0.2 and 2000 defaults are written back into the setting itself,
                            ' so later reads of that setting see them as well as the labels.
                            Case LT_LogTrack.LT_EnumTrackType.DepthMD,
                                 LT_LogTrack.LT_EnumTrackType.Log,
                                 LT_LogTrack.LT_EnumTrackType.DoubleLog
                                If LogTrackSetting_.Leftval = 0 Then
                                    LogTrackSetting_.Leftval = 0.2
                                    LHIT.lblLeft.Text = LogTrackSetting_.Leftval
                                    LogTrackSetting_.RightVal = 2000   'MAXX
                                    LHIT.lblRT.Text = 2000  'MAXX
                                End If

                                LHIT.TrackBar.MinValue = 0
                                Dim LVA_ As Single() 'LVA
                                ' The trackbar range is 0 to the last index of the array from
                                ' GETLVA, and it starts at the top. With a 10-element array,
                                ' MaxValue and Value are both 9.
                                LVA_ = GETLVA(Val(LogTrackSetting_.Leftval), Val(LogTrackSetting_.RightVal))
                                LHIT.TrackBar.MaxValue = LVA_.GetUpperBound(0)
                                LHIT.LVA = LVA_
                                LHIT.TrackBar.Value = LHIT.TrackBar.MaxValue

                            ' The range runs from the left to the right value, and the start is
                            ' their midpoint rounded by CInt using banker's rounding. Left 0 and
                            ' right 5 give 2.5, which becomes 2.
                            Case LT_LogTrack.LT_EnumTrackType.DoubleLinear
                                LHIT.TrackBar.MaxValue = CInt(Val(LogTrackSetting_.RightVal))
                                LHIT.TrackBar.MinValue = CInt(Val(LogTrackSetting_.Leftval))
                                LHIT.TrackBar.Value = CInt((Val(LogTrackSetting_.RightVal) + Val(LogTrackSetting_.Leftval)) / 2)

                            ' Text-only tracks hide every child control of the item and show the
                            ' mnemonic in a docked, multiline, centered text box instead.
                            Case LT_LogTrack.LT_EnumTrackType.Time,
                                 LT_LogTrack.LT_EnumTrackType.RTBitDepth,
                                 LT_LogTrack.LT_EnumTrackType.Description,
                                 LT_LogTrack.LT_EnumTrackType.RTHoleDepth

                                For Each C As Control In LHIT.Controls
                                    C.Visible = False
                                Next

                                Dim tbx As TextBox = New TextBox
                                tbx.WordWrap = True
                                tbx.Multiline = True
                                tbx.Visible = True
                                tbx.TextAlign = HorizontalAlignment.Center
                                tbx.Dock = DockStyle.Fill
                                tbx.Text = LogTrackSetting_.Mnemonic
                                LHIT.Controls.Add(tbx)

                        End Select

                        LHIT.HeaderStyle = LogTrackSetting_.HeaderStyle
                        LHIT.TrackIndex = i
                        LHIT.CurveIndex = LogTrackSetting_.RTLogCurveInfo

                        ' The local is cleared here, so the scroll-panel branch below reads the
                        ' curve color again from the collection.
                        LogTrackSetting_ = Nothing

                        ' itop counts the items placed so far in this track, and ihdr keeps the
                        ' largest such count over all tracks.
                        itop += 1
                        If ihdr < itop Then ihdr = itop

                        ' Scroll-panel items are 17 pixels narrower than the track and are stacked
                        ' from Y 0 by totlen, inside the panel's own coordinates.
                        If UseScollPanel And PNLX IsNot Nothing Then

                            LHIT.LINECOLOR = CurrentLogDefinition.TracksCollection(i).LogTrackSettings(jhdr).CurveColor
                            LHIT.Size = New Size(CurrentLogDefinition.TracksCollection(i).TrackBounds.Bounds.Width - 17, LHIT.Height)
                            LHIT.Location = New Point(0, totlen)
                            PNLX.Controls.Add(LHIT)
                            totlen += LHIT.Height

                        Else

                            LHIT.Size = New Size(CurrentLogDefinition.TracksCollection(i).TrackBounds.Bounds.Width, LHIT.Height)
                            LHIT.Location = New Point(CurrentLogDefinition.TracksCollection(i).TrackBounds.Bounds.Left, tophdr)
                            SC.Panel1.Controls.Add(LHIT)

                        End If
                        ' The labels are centered horizontally. The division yields a Double that
                        ' is rounded on assignment: item width 100 and label width 40 give Left
                        ' 30.
                        LHIT.lblmnem.Left = (LHIT.Width / 2) - (LHIT.lblmnem.Width / 2)
                        LHIT.lblUnit.Left = (LHIT.Width / 2) - (LHIT.lblUnit.Width / 2)
                        ' The unit label sits 4 pixels above an offset equal to the mnemonic
                        ' label's height from the item's bottom.
                        LHIT.lblUnit.Top = LHIT.Height - LHIT.lblmnem.Height - 4
                        LHIT.BringToFront()
                        LHIT.Visible = True
                        LHIT.Visible = True
                        LHIT.BringToFront()
                        ' Only the first five items of a track add to tophdr, so MaxHeader becomes
                        ' the tallest min(count, 5) stack. Three tracks of 2, 7 and 4 items at 30
                        ' pixels give 150.
                        If itop <= 5 Then
                            tophdr += LHIT.Height
                            If tophdr > CurrentLogDefinition.MaxHeader Then CurrentLogDefinition.MaxHeader = tophdr
                        End If
                    Next
                    ' This per-track splitter value is overwritten after the loop by the final
                    ' MaxHeader.
                    SC.SplitterDistance = tophdr

                    jcnt += CurrentLogDefinition.TracksCollection(i).Width
                Next
                ' One extra item height is added after the loop. In the example above, 150 + 30
                ' gives 180.
                CurrentLogDefinition.MaxHeader += THT

                ' When no items were created, the header keeps a minimum height of 30 pixels.
                If CurrentLogDefinition.MaxHeader = 0 Then CurrentLogDefinition.MaxHeader = 30.0F
                MaxSplitterDistance = CurrentLogDefinition.MaxHeader

                ' Panel2MinSize is set before SplitterDistance to the total height minus the
                ' header height, so the splitter cannot move below the header. Panels totalling
                ' 600 with a 180 header give 510.
                SC.Panel2MinSize = (SC.Panel1.Height + SC.Panel2.Height) - MaxSplitterDistance
                SC.SplitterDistance = CurrentLogDefinition.MaxHeader
                SC.Panel1.BackColor = Color.White
                Dim ingx As Integer
                ' The second pass shifts each item placed directly on Panel1 down, so shorter
                ' stacks line up at the bottom with the tallest one. Scroll panels keep their
                ' location.
                For ingx = 0 To SC.Panel1.Controls.Count - 1
                    Dim ctlx As Control = SC.Panel1.Controls(ingx)
                    If ctlx IsNot Nothing Then

                        ' Types are matched on their uppercased full type name, so renaming the
                        ' class or its namespace makes these branches stop matching.
                        If ctlx.GetType.ToString.ToUpper = "HAWKEYE.CNTRL_HEADERITEM" Then
                            Dim HCO As HawkEye.cntrl_HeaderItem = TryCast(ctlx, HawkEye.cntrl_HeaderItem)

                            If HCO IsNot Nothing Then

                                ' The shift is (maxuse − this track's count) × item height, plus
                                ' THT. With maxuse 5, a track of 2 and 30-pixel items, the item
                                ' moves down 90 + 30 = 120 pixels.
                                Dim DELTAHEIGHT As Integer = (maxuse - CurrentLogDefinition.TracksCollection(HCO.TrackIndex).LogTrackSettings.Count) * HCO.Height
                                Dim RCTN As New Point(HCO.Location.X, (HCO.Location.Y + DELTAHEIGHT + THT))
                                ' When some track has more than five items, Tag records the
                                ' overflow (ihdr − 5). The bitmap pass uses it to push the item
                                ' down by that many item heights; ihdr 8 gives Tag 3.
                                If ihdr > ptop Then

                                    HCO.Tag = ihdr - ptop

                                End If

                                HCO.Location = RCTN

                                HCO.UPDATELINE()

                                HCO.lblmnem.ForeColor = HCO.LINECOLOR
                                HCO.lblUnit.ForeColor = HCO.LINECOLOR
                                HCO.TrackBar.updateButtonUpColors()
                                HCO.Visible = True
                                HCO.BringToFront()
                            End If
                        ElseIf ctlx.GetType.ToString.ToUpper = "SYSTEM.WINDOWS.FORMS.PANEL" Then
                            Dim Hpanel As Panel = TryCast(ctlx, Panel)

                            Hpanel.Location = New Point(Hpanel.Location.X, Hpanel.Location.Y)

                        End If
                    End If
                Next

                ' The bitmap is as tall as Panel1 plus one row for each overflow item. Panel1 120,
                ' ihdr 8 and 30-pixel items give 120 + 3 × 30 = 210.
                If Typegraphic = LT_LogGraphic.LogwithHeader Then
                    Dim THD As Integer = SC.Panel1.Height
                    'trying to fix height of header for multiple sections
                    If ihdr > 5 Then
                        THD = SC.Panel1.Height + ((ihdr - ptop) * HeaderTrackItem.Height)
                    End If
                    HeaderBMP = New Bitmap(CurrentLogWidth, THD, Imaging.PixelFormat.Format32bppArgb)
                    Using GR As Graphics = Graphics.FromImage(HeaderBMP)

                        SetGraphics(GR)
                        DrawSCPanel1(GR, THD)
                        Dim iocnt As Integer
                        For iocnt = 0 To SC.Panel1.Controls.Count - 1
                            Dim Octlx As Control = SC.Panel1.Controls(iocnt)
                            If Octlx IsNot Nothing Then
                                If Octlx.GetType.ToString.ToUpper = "HAWKEYE.CNTRL_HEADERITEM" Then
                                    Dim HCOT As HawkEye.cntrl_HeaderItem = TryCast(Octlx, HawkEye.cntrl_HeaderItem)
                                    If HCOT IsNot Nothing Then
                                        Dim rctn As New Point(HCOT.Location.X, HCOT.Location.Y)
                                        ' The Tag offset applies only in the bitmap; the on-screen
                                        ' item keeps its location.
                                        If HCOT.Tag IsNot Nothing AndAlso IsNumeric(HCOT.Tag) Then
                                            rctn.Y += (HCOT.Tag * HeaderTrackItem.Height)
                                        End If
                                        Dim HDOPOS As New Rectangle(rctn, HCOT.DisplayRectangle.Size)

                                        ' Each item is drawn as a white box with a black border.
                                        ' Its labels and sample line are then drawn on top, using
                                        ' the item's own label geometry offset by the box
                                        ' position.
                                        GR.FillRectangle(Brushes.White, HDOPOS)
                                        GR.DrawRectangle(Pens.Black, HDOPOS)

                                        DrawLabelText(GR, HCOT.lblmnem.Text, HDOPOS, HCOT, HCOT.lblmnem)
                                        ' InStr returns 0 when the text is not found, so any
                                        ' mnemonic containing DEPTH or TIME keeps only its name
                                        ' and skips the limits, unit and line.
                                        If (InStr(HCOT.lblmnem.Text.ToUpper, "DEPTH") + InStr(HCOT.lblmnem.Text.ToUpper, "TIME")) > 0 Then
                                            Continue For
                                        End If

                                        DrawLabelText(GR, HCOT.lblLeft.Text, HDOPOS, HCOT, HCOT.lblLeft)

                                        DrawLabelText(GR, HCOT.lblRT.Text, HDOPOS, HCOT, HCOT.lblRT)

                                        DrawLabelText(GR, HCOT.lblUnit.Text, HDOPOS, HCOT, HCOT.lblUnit)

                                        Using pn As Pen = New Pen(HCOT.LINECOLOR)
                                            pn.DashStyle = HCOT.DASHSTYLE
                                            pn.Width = HCOT.LINEWIDTH
                                            ' The sample line runs across the item at mid-height,
                                            ' inset 3 pixels at each end, using the curve's color,
                                            ' dash style and thickness.
                                            GR.DrawLine(pn, New Point(HDOPOS.Left + 3, (HCOT.Height / 2) + HDOPOS.Location.Y), New Point(HDOPOS.Location.X + HCOT.Width - 3, (HCOT.Height / 2) + HDOPOS.Location.Y))
                                        End Using
                                    End If
                                ElseIf Octlx.GetType.ToString.ToUpper = "SYSTEM.WINDOWS.FORMS.PANEL" Then
                                    Dim SPNL As Panel = TryCast(Octlx, Panel)
                                    ' This moves the live scroll panel down one item height on
                                    ' screen, not only its image in the bitmap.
                                    SPNL.Location = New Point(SPNL.Location.X, (SPNL.Location.Y + HeaderTrackItem.Height))
                                    Dim iconcnt As Integer
                                    For iconcnt = 0 To SPNL.Controls.Count - 1
                                        Dim cctlx As Control = SPNL.Controls(iconcnt)
                                        If cctlx IsNot Nothing Then
                                            If cctlx.GetType.ToString.ToUpper = "HAWKEYE.CNTRL_HEADERITEM" Then
                                                Dim HCOT As HawkEye.cntrl_HeaderItem = TryCast(cctlx, HawkEye.cntrl_HeaderItem)
                                                If HCOT IsNot Nothing Then
                                                    Dim rctn As New Point(HCOT.Location.X, HCOT.Location.Y)
                                                    ' Every item in a scroll panel is drawn at the
                                                    ' panel's left, panel top plus the item's own Y, and
                                                    ' full panel width. Items scrolled out of view are
                                                    ' drawn below the panel area too.
                                                    rctn.X = SPNL.Left
                                                    rctn.Y = (SPNL.Top + HCOT.Location.Y)
                                                    Dim HDOPOS As New Rectangle(rctn, New Size(SPNL.Width, HCOT.DisplayRectangle.Size.Height))

                                                    GR.FillRectangle(Brushes.White, HDOPOS)
                                                    GR.DrawRectangle(Pens.Black, HDOPOS)

                                                    ' The extra horizontal offsets of 8 and 17 shift the
                                                    ' mnemonic, right-limit and unit text right within
                                                    ' the panel-width box.
                                                    DrawLabelText(GR, HCOT.lblmnem.Text, HDOPOS, HCOT, HCOT.lblmnem, 8)
                                                    If (InStr(HCOT.lblmnem.Text.ToUpper, "DEPTH") + InStr(HCOT.lblmnem.Text.ToUpper, "TIME")) > 0 Then
                                                        Continue For
                                                    End If

                                                    DrawLabelText(GR, HCOT.lblLeft.Text, HDOPOS, HCOT, HCOT.lblLeft)

                                                    DrawLabelText(GR, HCOT.lblRT.Text, HDOPOS, HCOT, HCOT.lblRT, 17)

                                                    DrawLabelText(GR, HCOT.lblUnit.Text, HDOPOS, HCOT, HCOT.lblUnit, 8)
                                                    Using pn As Pen = New Pen(HCOT.LINECOLOR)
                                                        pn.DashStyle = HCOT.DASHSTYLE
                                                        pn.Width = HCOT.LINEWIDTH
                                                        GR.DrawLine(pn, New Point(HDOPOS.Left + 3, (HCOT.Height / 2) + HDOPOS.Location.Y), New Point(HDOPOS.Location.X + SPNL.Width - 3, (HCOT.Height / 2) + HDOPOS.Location.Y))
                                                    End Using
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' The file name depends only on the log name, so each render of the same
                        ' log writes to the same path in the job folder.
                        HeaderBMP.Save(LT_Viewer.FolderRTJob + "\Header-" + CurrentLogDefinition.LogName + ".png", System.Drawing.Imaging.ImageFormat.Png)
                    End Using

                ElseIf Typegraphic = LT_LogGraphic.LogwithHeaderandTitle Then
                    ' In this mode both bitmaps are only allocated, with the title bitmap ten
                    ' times the panel height. Nothing is drawn or saved here.
                    TitleHdrBMP = New Bitmap(CurrentLogWidth, SC.Panel1.Height * 10, Imaging.PixelFormat.Format32bppArgb)
                    HeaderBMP = New Bitmap(CurrentLogWidth, SC.Panel1.Height, Imaging.PixelFormat.Format32bppArgb)
                End If
                HeaderTrackItem.Dispose()


            End If


        Catch ex As Exception
            ' Any failure is logged and shown with its stack trace. Header items already added
            ' stay on the panel.
            LogException(ex, "", "")
            MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Splits TEXT into lines and draws each line centered on LABEL's box, translated into HDOPOS
    ''' and shifted right by OffsetHor. The font and color come from LABEL.
    ''' </summary>
    Public Function DrawLabelText(ByRef GR As Graphics,
                                  ByVal TEXT As String,
                                  ByRef HDOPOS As Rectangle,
                                  ByRef HCO As cntrl_HeaderItem,
                                  ByRef LABEL As Label, Optional ByVal OffsetHor As Integer = 0) As Point
        Dim ARR() As String
        ' The bitwise Or of the two InStr results is nonzero when either word appears. Depth or
        ' time text splits on "&", space or CRLF, so "Bit Depth" becomes two lines; other text
        ' splits on "|", so "GR|API" becomes two lines.
        If (InStr(TEXT.ToUpper, "DEPTH") Or InStr(TEXT.ToUpper, "TIME")) Then
            ARR = TEXT.Split(New String() {"&", " ", vbCrLf},
                             StringSplitOptions.RemoveEmptyEntries)
        Else
            ARR = TEXT.Split(New String() {"|"},
                  StringSplitOptions.RemoveEmptyEntries)
        End If


        ' RemoveEmptyEntries turns empty text into an empty array, so the loop does not run and
        ' nothing is drawn.
        For l = 0 To ARR.GetUpperBound(0)
            Dim LBLSIZE As SizeF = GR.MeasureString(ARR(l), LABEL.Font)

            ' X centers the string in the label's width: box X 100, label Left 10, label width 60
            ' and string width 40 give 120. Y stacks line l at l string heights below the label's
            ' vertically centered position.
            Dim DPOS As New Point(HDOPOS.X + LABEL.Left + OffsetHor + ((LABEL.Width - LBLSIZE.Width) / 2),
                      (HDOPOS.Y) + (l * LBLSIZE.Height) + LABEL.Top + (LABEL.Height - LBLSIZE.Height) / 2)
            ' For header items the label ForeColor has already been set to the curve color, so the
            ' text matches the line.
            Using lblBrush As New SolidBrush(LABEL.ForeColor)
                GR.DrawString(ARR(l), LABEL.Font,
                              lblBrush,
                              DPOS)
            End Using

        Next
    End Function

    ''' <summary>
    ''' Renders the whole control at its current size through DrawToBitmap. The caller owns and must
    ''' dispose the returned bitmap.
    ''' </summary>
    Private Function GetControlImage(ctl As Control) As Bitmap
        Dim bmp As Bitmap = New Bitmap(ctl.Width, ctl.Height)
        ctl.DrawToBitmap(bmp, New Rectangle(0, 0, ctl.Width, ctl.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' Copies a region the size of the panel's client area from the full control image. The
    ''' region's origin is the panel's screen position minus its Left and Top. The intermediate
    ''' image is disposed and the copy is returned to the caller.
    ''' </summary>
    Private Function GetPanel1Image(Pnl As Panel) As Bitmap
        Using bm As System.Drawing.Bitmap = GetControlImage(Pnl)
            Dim screenPoint As Point = Pnl.PointToScreen(New Point(0, 0))
            Dim xoff As Integer = screenPoint.X - Pnl.Left
            Dim yoff As Integer = screenPoint.Y - Pnl.Top
            Dim wid As Integer = Pnl.ClientSize.Width
            Dim ht As Integer = Pnl.ClientSize.Height

            Dim bmp As Bitmap = New Bitmap(wid, ht)
            Using gr As Graphics = Graphics.FromImage(bmp)
                gr.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                gr.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                gr.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                gr.DrawImage(bm, 0, 0,
                             New Rectangle(xoff, yoff, wid, ht),
                             GraphicsUnit.Pixel)
            End Using
            Return bmp
        End Using
    End Function
#End Region

#Region " Draw RedLine "

    Public Sub DrawLogRedline(ByRef PBGR As Graphics, ByRef LOG As cntrl_GridTrackControl, ByVal Location As Point)

        ' This return happens before the guard flag is set, so the flag and the call counter stay
        ' untouched.
        If Overlay Is Nothing Then
            'IBD6 calls Overlay before it is created
            Exit Sub
        End If
        ' Blocks a nested call while a draw is in progress. The flag is cleared when the call
        ' ends, however it ends.
        If DRAWREDLINEFLAG = True Then
            Exit Sub
        End If
        DRAWREDLINEFLAG = True

        Try
            ' Negative X and an empty curve set both leave through the Finally block, so they
            ' still clear the flag and count the call.
            If Location.X < 0 Then
                Exit Sub
            End If

            Dim MDT As LT_LASFile
            MDT = CurrentDataFile
            ' The count is read from CurrentDataFile directly. If it is Nothing, the member access
            ' throws and the Catch block logs it.
            Dim cntdt As Integer = CurrentDataFile.CurveData.Count

            Dim YP = CSng(Location.Y)

            'Updated 11-28-2016 to fix issue with overlay starting at wrong Y when DPF was used.

            Dim PLNX As Integer = CurrentLogDefinition.TracksCollection(0).TrackBounds.Bounds.Left

            Dim WIDTHLINE As Integer = 0

            If cntdt = 0 Then Exit Sub

            ' The marker spans the full log width from the first track's left edge.
            WIDTHLINE = CurrentLogWidth

            Using PRedline As New Pen(Color.IndianRed),
                PEND As New Pen(Color.Indigo)

                Overlay.TextBox1.Visible = False
                ' The whole surface is cleared to the control color first, so only the current
                ' marker and box remain visible.
                PBGR.Clear(SystemColors.Control)


                ' The outer box starts maxupndx × 18 pixels above the line and is 18 × (maxupndx +
                ' maxdowndx) tall. YP 200, up 2 and down 3 give top 164 and height 90; the second
                ' box is inset 2 pixels.
                PBGR.DrawRectangle(PEND,
                                   New Rectangle(New Point(PLNX, YP - (maxupndx * 18)),
                                                 New Size(WIDTHLINE, 18 * (maxupndx + maxdowndx))))

                PBGR.DrawRectangle(PEND,
                                   New Rectangle(New Point(PLNX + 2, YP + 2 - (maxupndx * 18)),
                                                 New Size(WIDTHLINE - 4, (18 * (maxupndx + maxdowndx)) - 4)))

                PRedline.Width = 2
                PRedline.DashStyle = Drawing2D.DashStyle.Dash
                PRedline.Color = Color.IndianRed

                Dim PT1 As New Point(PLNX, YP)
                Dim PT2 As New Point(PLNX + WIDTHLINE, YP)

                ' The dashed, 2-pixel IndianRed line is drawn at the requested Y only, independent
                ' of the box sizing.
                PBGR.DrawLine(PRedline, PT1, PT2)

                ' Overlay receives the same endpoints that were drawn, so it knows where the line
                ' lies.
                With Overlay
                    .PT1 = PT1
                    .PT2 = PT2
                End With
            End Using

            MDT = Nothing
            DRAWREDLINEFLAG = False

        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            ' Runs on every exit after the guard, including exceptions, so the count and the
            ' cleared flag hold after any failure.
            redlinecnt += 1
            DRAWREDLINEFLAG = False
        End Try
    End Sub

#End Region

End Class
