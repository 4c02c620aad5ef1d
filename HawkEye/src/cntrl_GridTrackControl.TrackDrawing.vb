' Draws the background, grid and labels for one track of CurrentLogDefinition onto the control's
' bitmap MyBMP, choosing the drawing by the track's type and by whether PrinterMode is on.
' DrawATrack is the entry point: it sets PixelsperInch for the log type, then paints each track
' kind itself or hands the grid to DrawLinearLines, DrawRTLinearLines or DrawLogLines. Each of
' those opens its own Graphics on MyBMP, so their output lands on the same image as DrawATrack's.
' The grid helpers are called twice per track, first for light lines and then for heavy ones, so
' heavy lines end up on top. FillLogDepthTrack draws depth labels into a Graphics the caller
' supplies, and it restores that Graphics' clip before it returns.
Imports HawkEye.GeneralModule
Imports System.Security
Imports System.Drawing.Color
Imports System.Security.Permissions
Imports System.Drawing.Drawing2D
Partial Public Class cntrl_GridTrackControl
    Inherits UserControl

    Private Trackfont As Font
    Private RngFont As Font
    ''' <summary>
    ''' DrawLogLines reads these as ascending tick values: it searches forward for the first entry
    ''' at or above the left value, then walks on until a tick falls past the track's right edge.
    ''' </summary>
    Public LogValueArray() As Single

    ''' <summary>
    ''' Re-entry guard for DrawATrack; the Finally block clears it, so an exception does not leave
    ''' drawing blocked.
    ''' </summary>
    Private DrawingATrack As Boolean

    ''' <summary>
    ''' Shows the depth range text passed to DrawATrack, and is updated only for depth logs.
    ''' </summary>
    Friend WithEvents lblDepthRange As ToolStripLabel

    ''' <summary>
    ''' Paints track Tcnt for the range startDepth to endDepth; time logs ignore most of that range
    ''' and work from Min_RTDateTime. The method does nothing while LT_Viewer.DrawingLog is off or
    ''' another call is still running.
    ''' </summary>
    Public Sub DrawATrack(ByVal Tcnt As Integer, startDepth As Single, endDepth As Single, ByVal strDepthRange As String)


        If Not LT_Viewer.DrawingLog Then Exit Sub
        If DrawingATrack Then Exit Sub

        ' Midnight of the first real-time sample, so time labels count from 00:00 of that day.
        Dim minRTDate As Date = Min_RTDateTime.Date

        Try

            Me.DrawingATrack = True

            Using GR As Graphics = Graphics.FromImage(Me.MyBMP)

                Using TrHeadBrush As Brush = New SolidBrush(Color.Black), LightRidge As Brush = New SolidBrush(Color.Gray),
                    TrMain As Brush = New SolidBrush(Color.Red), TrackOutLine As Pen = New Pen(TrMain),
                    Highlightline As Pen = New Pen(Color.Black), BlackLine As Pen = New Pen(Color.White),
                    WhiteBack As Brush = New SolidBrush(Color.White), BigTxt As Brush = New SolidBrush(Color.Blue)

                    SetGraphics(GR)

                    ' PixelsperInch must be set before any helper runs, because every vertical
                    ' position below scales by it: 81.7 pixels per inch for time logs and 64.33
                    ' for depth logs.
                    If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Time Then
                        Me.PixelsperInch = 81.7
                    Else
                        Me.PixelsperInch = 64.33
                        lblDepthRange.Text = strDepthRange
                    End If


                    ' A zero end depth is taken as 10000, so the grid helpers always get a
                    ' non-empty range.
                    If endDepth = 0 Then endDepth = 10000

                    ' Starts from default settings and uses the track's first settings entry when
                    ' there is one; the Log and DoubleLog branches read the left and right values
                    ' from it.
                    Dim TrackSettings As New LT_LogTrackSettings
                    If CurrentLogDefinition.TracksCollection(Tcnt).LogTrackSettings.Count > 0 Then
                        TrackSettings = CurrentLogDefinition.TracksCollection(Tcnt).LogTrackSettings.Item(0)
                    End If

                    Dim RCT As Rectangle = Me.CurrentLogDefinition.TracksCollection(Tcnt).TrackBounds.Bounds

                    Select Case CurrentLogDefinition.TracksCollection(Tcnt).TrackType
                        Case LT_LogTrack.LT_EnumTrackType.Linear

                            Using InnerBackground As Brush = New SolidBrush(IIf(PrinterMode, Color.White, Color.Linen))
                                GR.FillRectangle(InnerBackground, RCT)
                            End Using

                            If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Depth Then

                                DrawLinearLines(startDepth, endDepth, RCT, False)
                                DrawLinearLines(startDepth, endDepth, RCT, True)

                            Else

                                ' Real-time grids always cover one day (86400 seconds) from
                                ' Min_RTDateTime, whatever depth range was passed in.
                                DrawRTLinearLines(Min_RTDateTime, Min_RTDateTime.AddSeconds(86400), RCT, False)
                                DrawRTLinearLines(Min_RTDateTime, Min_RTDateTime.AddSeconds(86400), RCT, True)

                            End If

                        Case LT_LogTrack.LT_EnumTrackType.DepthMDTVD

                        Case LT_LogTrack.LT_EnumTrackType.RTBitDepth

                            ' Bit- and hole-depth tracks get only a plain fill and an outline;
                            ' printing uses white with the red outline, the screen uses gray with
                            ' a white outline.
                            GR.FillRectangle(IIf(PrinterMode, WhiteBack, LightRidge), RCT)
                            GR.DrawRectangle(IIf(PrinterMode, TrackOutLine, BlackLine), RCT)

                        Case LT_LogTrack.LT_EnumTrackType.RTHoleDepth

                            GR.FillRectangle(IIf(PrinterMode, WhiteBack, LightRidge), RCT)
                            GR.DrawRectangle(IIf(PrinterMode, TrackOutLine, BlackLine), RCT)

                        Case LT_LogTrack.LT_EnumTrackType.DepthMD
                            ' This local font hides the Trackfont field and is disposed when the
                            ' Using block ends.
                            Using Trackfont As Font = New Font("Tahoma", 10, FontStyle.Bold)

                                Try
                                    ' Depth units per grid step. Example: LogLogicalScale 100 and
                                    ' LogScale 2 give 50.
                                    Dim LogUnitValue As Single = CurrentLogDefinition.LogLogicalScale / CurrentLogDefinition.LogScale
                                    ' Index of the first label, found by rounding. With startDepth
                                    ' 1230 and a unit of 50: (1230 + 25) / 50 = 25.1, which
                                    ' converts to 25, so the first label reads 1250.
                                    Dim baseCnt As Integer = (startDepth + (LogUnitValue / 2)) / LogUnitValue
                                    Dim CornerCoord As Single

                                    Dim Maxdep As Single = CurrentLogDefinition.TracksCollection(Tcnt).Width
                                    Dim MaxLeft As Single = RCT.Left
                                    Dim Cnt As Integer = 0
                                    ' The loop ends once a label would fall below the track's
                                    ' height. The test scales by HawkeyeLog.PixelsperInch, while
                                    ' the label position scales by this control's PixelsperInch.
                                    While (((baseCnt + Cnt) * LogUnitValue) - startDepth) * HawkeyeLog.PixelsperInch / LogUnitValue <= RCT.Height

                                        Dim Ssize As SizeF
                                        Dim MyStr As String = ((baseCnt + Cnt) * LogUnitValue).ToString
                                        Dim GridPoint As New Point

                                        Ssize = GR.MeasureString(MyStr, Trackfont)

                                        ' Pixel offset of the label from the top. Continuing the
                                        ' example: (1250 − 1230) × 64.33 / 50 ≈ 25.7 pixels.
                                        CornerCoord = ((((baseCnt + Cnt) * LogUnitValue) - startDepth) * PixelsperInch / LogUnitValue)
                                        ' The text is centred vertically on the grid line and
                                        ' horizontally in the track's width.
                                        GridPoint.Y = CornerCoord - (Ssize.Height / 2)
                                        GridPoint.X = (Maxdep / 2) - (Ssize.Width / 2) + MaxLeft
                                        GR.DrawString(MyStr, Trackfont, BigTxt, GridPoint)

                                        Cnt += 1

                                    End While

                                Catch ex As Exception

                                    GeneralModule.LogException(ex)

                                End Try

                            End Using


                        Case LT_LogTrack.LT_EnumTrackType.Time

                            ' The font is chosen below and released in the Finally block whether
                            ' or not drawing fails.
                            Dim Trackfont As Font = Nothing
                            Try

                                Dim LogUnitValue As Single = CurrentLogDefinition.LogLogicalScale / CurrentLogDefinition.LogScale
                                Dim baseCnt As Integer

                                If CurrentLogDefinition.TracksCollection(Tcnt).TrackType = LT_LogTrack.LT_EnumTrackType.DepthMD Then
                                    baseCnt = (startDepth + (LogUnitValue / 2)) / LogUnitValue
                                    Trackfont = New Font("Tahoma", 10, FontStyle.Bold)
                                Else
                                    baseCnt = ((LogUnitValue / 2) / LogUnitValue)
                                    baseCnt = 0
                                    Trackfont = New Font("Arial", 9, FontStyle.Bold)
                                End If

                                Dim CornerCoord As Single

                                Dim Maxdep As Single = CurrentLogDefinition.TracksCollection(Tcnt).Width
                                Dim MaxLeft As Single = RCT.Left
                                Dim Cnt As Integer = 0

                                If CurrentLogDefinition.TracksCollection(Tcnt).TrackType = LT_LogTrack.LT_EnumTrackType.DepthMD Then
                                    While (((baseCnt + Cnt) * LogUnitValue) - startDepth) * PixelsperInch / LogUnitValue <= RCT.Height
                                        Dim Ssize As SizeF
                                        Dim MyStr As String = ((baseCnt + Cnt) * LogUnitValue).ToString
                                        Dim SS As String = Date.Now
                                        Dim GridPoint As New Point

                                        Ssize = GR.MeasureString(MyStr, Trackfont)

                                        CornerCoord = ((((baseCnt + Cnt) * LogUnitValue) - startDepth) * PixelsperInch / LogUnitValue)
                                        GridPoint.Y = CornerCoord - (Ssize.Height)
                                        GridPoint.X = (Maxdep / 2) - (Ssize.Width / 2) + MaxLeft
                                        GR.DrawString(MyStr, Trackfont, Brushes.LightBlue, GridPoint)
                                        Cnt += 1
                                    End While
                                    Trackfont.Dispose()
                                Else

                                    ' A Time track first gets a horizontal gradient, with stops at
                                    ' 0, 0.4, 0.5, 0.6 and 1: dark at both edges and white at the
                                    ' centre. Printing uses slate gray at the edges and the screen
                                    ' uses black.
                                    If PrinterMode Then
                                        Shineit(True, GR, RCT, LightSlateGray, LightGray, White, LightGray, LightSlateGray, New Single() {0.0F, 0.4F, 0.5F, 0.6F, 1.0F}, LinearGradientMode.Horizontal)
                                    Else
                                        Shineit(True, GR, RCT, System.Drawing.Color.Black, System.Drawing.Color.LightGray, System.Drawing.Color.White, System.Drawing.Color.LightGray, System.Drawing.Color.Black, New Single() {0.0F, 0.4F, 0.5F, 0.6F, 1.0F}, LinearGradientMode.Horizontal)
                                    End If

                                    baseCnt = 0
                                    ' With the base index and start both zero, each label's offset
                                    ' becomes Cnt × PixelsperInch, so one time label is placed per
                                    ' inch.
                                    startDepth = 0
                                    While (((baseCnt + Cnt) * LogUnitValue) - startDepth) * PixelsperInch / LogUnitValue <= RCT.Height
                                        Dim NewDate As Date
                                        Dim aa As String

                                        NewDate = minRTDate.AddSeconds(Cnt * SecondsperInch).ToShortDateString
                                        ' Label text is HH:mm. Example: with SecondsperInch 300,
                                        ' Cnt 3 is 900 seconds after midnight, so the label reads
                                        ' 00:15 at about 3 × 81.7 = 245 pixels.
                                        aa = minRTDate.AddSeconds(Cnt * SecondsperInch).Hour.ToString.PadLeft(2, "0") & ":" & minRTDate.AddSeconds(Cnt * SecondsperInch).Minute.ToString.PadLeft(2, "0")
                                        Dim Ssize As SizeF = GR.MeasureString(aa, Trackfont)
                                        Dim SSizeINT As Size
                                        SSizeINT.Height = Ssize.Height
                                        SSizeINT.Width = Ssize.Width

                                        Dim GridPoint As New Point
                                        Dim CornerCoord2 As Single = (((baseCnt + Cnt) * LogUnitValue) - startDepth) * PixelsperInch / LogUnitValue
                                        ' The label is centred in the track. Its box is rounded to
                                        ' whole pixels so the filled background and the outline
                                        ' match the text size.
                                        GridPoint.X = (Maxdep / 2) - (SSizeINT.Width / 2) + MaxLeft

                                        GridPoint.Y = CornerCoord2 - (SSizeINT.Height / 2)

                                        ' The box is white in print and gray on screen, and the
                                        ' text is black in print and white on screen, so the label
                                        ' stays readable on the gradient.
                                        GR.FillRectangle(IIf(PrinterMode, WhiteBack, LightRidge), New Rectangle(New Point(GridPoint.X, GridPoint.Y), SSizeINT))
                                        GR.DrawRectangle(Highlightline, New Rectangle(New Point(GridPoint.X, GridPoint.Y), SSizeINT))
                                        GR.DrawString(Trim(aa), Trackfont, IIf(PrinterMode, TrHeadBrush, WhiteBack), GridPoint)

                                        Cnt += 1

                                    End While
                                    Trackfont.Dispose()
                                End If

                            Catch ex As Exception

                                GeneralModule.LogException(ex)


                            Finally
                                ' The font may already have been disposed at the end of its
                                ' branch; setting it to Nothing here keeps later code from using
                                ' it.
                                If Not Trackfont Is Nothing Then
                                    Trackfont.Dispose()
                                    Trackfont = Nothing
                                End If

                            End Try

                        Case LT_LogTrack.LT_EnumTrackType.Description

                            Dim linGrBrush As ColorLinearGradient

                            linGrBrush = New ColorLinearGradient

                            With linGrBrush
                                ' In print both colours are white, so there is no gradient; on
                                ' screen the fill runs from black to gray.
                                .ColorA = IIf(PrinterMode, Color.White, Color.Black)
                                .ColorB = IIf(PrinterMode, Color.White, Color.Gray)
                            End With

                            ' For printing, the track and the whole bitmap are outlined. The
                            ' bitmap's rectangle is shrunk by one pixel so its right and bottom
                            ' edges are drawn inside the image.
                            If PrinterMode Then
                                Dim imgBounds As Rectangle
                                With Me.MyBMP.GetBounds(GraphicsUnit.Pixel)
                                    imgBounds = New Rectangle(.X, .Y, .Width - 1, .Height - 1)
                                End With
                                GR.DrawRectangle(BlackLine, RCT)
                                GR.DrawRectangle(BlackLine, imgBounds)

                            Else
                                Using linGrBrush2 As New LinearGradientBrush(RCT, linGrBrush.ColorA, linGrBrush.ColorB, LinearGradientMode.Horizontal)
                                    GR.FillRectangle(linGrBrush2, RCT)
                                End Using

                            End If

                            Using CommentFont As Font = New Font("Arial", 9, FontStyle.Bold)

                                ' Comments are read from LT_Viewer.arrLogComments with one column
                                ' per comment; row 2 holds the text and row 4 holds a time in
                                ' seconds. The loop runs only when at least one column exists and
                                ' the first cell is filled.
                                If LT_Viewer.arrLogComments.GetUpperBound(1) > -1 AndAlso Not LT_Viewer.arrLogComments(0, 0) Is Nothing Then

                                    Dim LogUnitValue As Double = CurrentLogDefinition.LogLogicalScale / CurrentLogDefinition.LogScale
                                    Dim Maxdep As Single = CurrentLogDefinition.TracksCollection(Tcnt).Width
                                    Dim MaxLeft As Single = RCT.Left

                                    For j As Integer = 0 To LT_Viewer.arrLogComments.GetUpperBound(1)

                                        ' Comments with no numeric time are skipped, since they
                                        ' have no vertical position.
                                        If LT_Viewer.arrLogComments(4, j) Is Nothing Then Continue For

                                        If IsNumeric(LT_Viewer.arrLogComments(4, j)) = False Then Continue For

                                        Dim MyStr As String = LT_Viewer.arrLogComments(2, j)
                                        If MyStr Is Nothing Then Continue For
                                        If MyStr.Trim = "" Then Continue For

                                        Dim Ssize As SizeF = GR.MeasureString(MyStr, CommentFont)
                                        Dim SSizeINT As Size
                                        SSizeINT.Height = Ssize.Height
                                        SSizeINT.Width = Ssize.Width
                                        ' The time in seconds becomes a pixel offset. Example: 600
                                        ' seconds with SecondsperInch 300 is 2 inches, or about
                                        ' 163.4 pixels at 81.7 pixels per inch.
                                        Dim CornerCoord2 As Single = LT_Viewer.arrLogComments(4, j) / SecondsperInch * PixelsperInch
                                        Dim GridPoint As Point
                                        GridPoint.X = 1 + MaxLeft

                                        GridPoint.Y = CornerCoord2 - (SSizeINT.Height / 2)
                                        ' The text box spans the track's width and is 200 pixels
                                        ' tall. NoClip lets long text run past the box rather than
                                        ' being cut off.
                                        Dim rf As New RectangleF(GridPoint, New SizeF(RCT.Width, 200))

                                        Using myCenterFormat As StringFormat = New StringFormat(StringFormatFlags.NoClip)
                                            myCenterFormat.LineAlignment = StringAlignment.Near
                                            myCenterFormat.Alignment = StringAlignment.Near

                                            GR.DrawString(Trim(MyStr), CommentFont, IIf(PrinterMode, TrHeadBrush, WhiteBack), rf, myCenterFormat)
                                        End Using

                                    Next


                                End If

                                If Not linGrBrush Is Nothing Then linGrBrush = Nothing


                            End Using

                        Case LT_LogTrack.LT_EnumTrackType.DepthTVD

                        Case LT_LogTrack.LT_EnumTrackType.DoubleLinear

                            ' Double-linear grids always start at zero, whatever start depth was
                            ' requested.
                            startDepth = 0

                            If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Depth Then

                                DrawLinearLines(startDepth, endDepth, RCT, False)
                                DrawLinearLines(startDepth, endDepth, RCT, True)

                            Else
                                DrawRTLinearLines(Min_RTDateTime, Min_RTDateTime.AddSeconds(86400), RCT, False)
                                DrawRTLinearLines(Min_RTDateTime, Min_RTDateTime.AddSeconds(86400), RCT, True)

                            End If


                            GR.DrawRectangle(Highlightline, RCT)

                        Case LT_LogTrack.LT_EnumTrackType.DoubleLog

                            Dim LeftVal As Single
                            Dim RightVal As Single

                            ' Without stored settings the log scale defaults to 0.2 to 2000, which
                            ' is four decades.
                            If CurrentLogDefinition.TracksCollection(Tcnt).LogTrackSettings.Count = 0 Then
                                'Left Right Values
                                LeftVal = 0.2
                                RightVal = 2000
                            Else
                                LeftVal = TrackSettings.Leftval
                                RightVal = TrackSettings.RightVal
                            End If

                            ' Time logs draw their horizontal lines from zero, as the time labels
                            ' do.
                            If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Time Then
                                startDepth = 0
                            End If

                            ' The first pass draws the light horizontal lines and the second draws
                            ' every tenth line heavy, on top of them. Vertical ticks are drawn in
                            ' both passes.
                            DrawLogLines(LeftVal, RightVal, startDepth, endDepth, RCT, False)
                            DrawLogLines(LeftVal, RightVal, startDepth, endDepth, RCT, True)

                            GR.DrawRectangle(Highlightline, RCT)


                        Case LT_LogTrack.LT_EnumTrackType.Log

                            Dim LeftVal As Single
                            Dim RightVal As Single

                            If CurrentLogDefinition.TracksCollection(Tcnt).LogTrackSettings.Count = 0 Then
                                'Left Right Values
                                LeftVal = 0.2
                                RightVal = 2000
                            Else
                                LeftVal = TrackSettings.Leftval
                                RightVal = TrackSettings.RightVal
                            End If

                            If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Time Then
                                startDepth = 0
                            End If

                            DrawLogLines(LeftVal, RightVal, startDepth, endDepth, RCT, False)
                            DrawLogLines(LeftVal, RightVal, startDepth, endDepth, RCT, True)


                        Case LT_LogTrack.LT_EnumTrackType.Sonic


                    End Select

                End Using

            End Using

        Catch ex As Exception
            GeneralModule.LogException(ex)
            ' The exception is always logged; the message box with its stack trace appears only
            ' when DebugMode is on.
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "DrawATrack")
        Finally
            DrawingATrack = False
        End Try
    End Sub

    ''' <summary>
    ''' Draws log-scaled vertical ticks from Initvalue to EndValue across TB, then horizontal depth
    ''' lines from StartDepth; DrawHeavyLines picks which horizontal lines a pass draws.
    ''' </summary>
    Private Sub DrawLogLines(ByVal Initvalue As Single, ByVal EndValue As Single, ByVal StartDepth As Single, ByVal EndDepth As Single, ByRef TB As Rectangle, ByVal DrawHeavyLines As Boolean)

        If Not LT_Viewer.DrawingLog Then Exit Sub

        ' Decade ticks use this 2-pixel dark gray pen; later it turns black for the left border
        ' and the heavy depth lines. Every other line uses the dotted pen.
        Dim LineP As New Pen(DarkGray, 2)
        LineP.DashStyle = Drawing2D.DashStyle.Solid
        Dim LineP2 As New Pen(If(PrinterMode, LightGreen, LightBlue), -1)
        LineP2.DashStyle = Drawing2D.DashStyle.Dot

        Try
            Using GR As Graphics = Graphics.FromImage(Me.MyBMP)
                ' A range that is empty, reversed or not positive falls back to 0.2 to 2000, so
                ' Math.Log10 always gets positive input and the width is never divided by zero.
                If Initvalue = EndValue Then
                    Initvalue = 0.2
                    EndValue = 2000
                End If

                If EndValue < Initvalue Then
                    Initvalue = 0.2
                    EndValue = 2000
                End If

                If Initvalue <= 0 Then
                    Initvalue = 0.2
                    EndValue = 2000
                End If

                Dim CYC As Double = 4

                Dim LogL As Double = Math.Log10(Initvalue)
                Dim LogR As Double = Math.Log10(Initvalue * (10 ^ CYC))

                Dim DeltaX As Single = TB.Width / CYC
                Dim Dntg As Integer = Initvalue / 0.1
                Dim StartX As Single
                Dim CornerX As Double
                Dim Cnt As Integer

                StartX = Math.Log10(Initvalue * (10 ^ Cnt)) * DeltaX

                Dim FoundVal As Boolean = False
                ' Cnt is left at the index of the first tick value at or above Initvalue, and the
                ' grid loop below starts from that index, or from zero when the range changes below.
                For Cnt = 0 To UBound(LogValueArray)
                    If LogValueArray(Cnt) >= Initvalue Then
                        FoundVal = True
                        Exit For
                    End If
                Next

                ' When no tick is at or above the left value, the range falls back to its default
                ' and the walk starts from the first tick.
                If FoundVal = False Then
                    Initvalue = 0.2
                    EndValue = 2000
                    Cnt = 0
                End If

                ' Right values above 100000 clamp the range to 10 to 100000, which is four
                ' decades.
                If EndValue > 100000 Then
                    EndValue = 100000
                    Initvalue = 10
                    Cnt = 0
                End If

                LogL = Math.Log10(Initvalue)
                LogR = Math.Log10(EndValue)


                ' Pixels per decade. Example: 0.2 to 2000 spans log values −0.699 to 3.301, four
                ' decades; on a 400-pixel track that is 100 pixels per decade, so the tick for 10
                ' lands at (1 + 0.699) × 100 ≈ 170 pixels.
                DeltaX = TB.Width / (LogR - LogL)


                Dim CornerY As Single
                Dim YPixels As Single

                ' LogValueArray must hold a tick past the right edge; otherwise indexing past its
                ' end throws and the Catch logs it.
                While ((Math.Log10(LogValueArray(Cnt))) - LogL) * DeltaX < TB.Width

                    StartX = ((Math.Log10(LogValueArray(Cnt))) - LogL) * DeltaX

                    ' The small negative tolerance keeps a tick that falls exactly on the left
                    ' edge despite rounding, and skips ticks left of the range when the walk
                    ' starts from index 0.
                    If StartX >= -0.00000001 Then

                        CornerX = StartX + TB.Left

                        ' Only exact decade values, from 0.01 up to 100000, get the solid pen.
                        Select Case LogValueArray(Cnt)
                            Case 0.01F, 0.1F, 1, 10, 100, 1000, 10000, 100000
                                GR.DrawLine(LineP, New Point(CornerX, TB.Top), New Point(CornerX, TB.Height))
                            Case Else
                                GR.DrawLine(LineP2, New Point(CornerX, TB.Top), New Point(CornerX, TB.Height))
                        End Select

                    End If

                    Cnt += 1

                End While

                LineP.Color = Color.Black

                GR.DrawLine(LineP, New Point(TB.Left, TB.Top), New Point(TB.Left, TB.Height))

                Dim LogUnitStep As Single

                ' LogScale is rounded to an Integer here before dividing, unlike in DrawATrack.
                LogUnitStep = (Me.CurrentLogDefinition.LogLogicalScale) / CInt(Me.CurrentLogDefinition.LogScale)

                Dim BaseCount As Integer = CInt((StartDepth + (LogUnitStep / 2)) / LogUnitStep)
                Dim CornerY2 As Single

                Cnt = 0
                DeltaX = TB.Width

                ' The loop bound is the height of the first track's bounds, not TB's height.
                While (((BaseCount + Cnt) * LogUnitStep) - StartDepth) * HawkeyeLog.PixelsperInch / LogUnitStep <= CurrentLogDefinition.TracksCollection(0).TrackBounds.Bounds.Height

                    CornerY = (((BaseCount + Cnt) * LogUnitStep) - StartDepth) * PixelsperInch / LogUnitStep
                    CornerY2 = TB.Left
                    YPixels = BaseCount + Cnt

                    ' Each tenth grid index is heavy. With a unit of 10, the lines at 100, 200 and
                    ' so on are drawn only in the heavy pass, and the rest only in the light pass.
                    If (YPixels Mod 10) = 0 Then
                        If DrawHeavyLines = True Then GR.DrawLine(LineP, CornerY2, CornerY, CornerY2 + DeltaX, CornerY)

                    Else
                        If DrawHeavyLines = False Then GR.DrawLine(LineP2, CornerY2, CornerY, CornerY2 + DeltaX, CornerY)
                    End If

                    Cnt += 1


                End While


                ' Setting each pen to Nothing after disposing it makes the Finally block skip it,
                ' so a pen is not disposed twice on the normal path.
                If Not LineP Is Nothing Then
                    LineP.Dispose()
                    LineP = Nothing
                End If

                If Not LineP2 Is Nothing Then
                    LineP2.Dispose()
                    LineP2 = Nothing
                End If
            End Using

        Catch ex As Exception

            GeneralModule.LogException(ex)
            If ShowException Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "DrawLogLines")
        Finally
            ' Releases the pens when drawing stops early because of an exception.
            If Not LineP Is Nothing Then
                LineP.Dispose()
                LineP = Nothing
            End If

            If Not LineP2 Is Nothing Then
                LineP2.Dispose()
                LineP2 = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Centres Str within a width W from Bounds.X and within Bounds' height. Example: text 40 wide
    ''' in W = 100 starts at Bounds.X + 30.
    ''' </summary>
    Public Sub CenterTrackString(ByRef Log As cntrl_GridTrackControl, ByVal Bounds As Rectangle, ByVal GR As Graphics, ByVal W As Single, ByVal Str As String, ByVal F As Font)

        Dim Ssize As SizeF
        Ssize = GR.MeasureString(Str, F)
        GR.DrawString(Str, F, Brushes.Black, Bounds.X + (W - Ssize.Width) / 2, Bounds.Y + (Bounds.Height - Ssize.Height) / 2)

    End Sub

    ''' <summary>
    ''' Draws depth labels for StartDepth to EndDepth inside Bounds on the given Graphics, after
    ''' COLORLOGFORMATIONS has coloured that area.
    ''' </summary>
    Public Sub FillLogDepthTrack(ByRef Log As cntrl_GridTrackControl, ByVal Bounds As Rectangle, ByVal GR As Graphics, ByVal Tcnt As Integer, ByVal StartDepth As Single, ByVal EndDepth As Single)

        ' Drawing is clipped to Bounds, and the clip is reset on both exit paths.
        GR.SetClip(Bounds)
        Me.COLORLOGFORMATIONS(Log, GR, Bounds)

        Dim val As Double
        val = Log.CurrentDataFile.CurveData(Tcnt).CurveStatistics.MaxValue - Log.CurrentDataFile.CurveData(Tcnt).CurveStatistics.MinValue

        ' If every sample of the curve is null, the area is blanked white; the curve at index 0 is
        ' never blanked.
        If Log.CurrentDataFile.CurveData(Tcnt).CurveStatistics.NullCount = Log.CurrentDataFile.CurveData(Tcnt).CurveStatistics.TCount And Tcnt <> 0 Then
            GR.FillRectangle(Brushes.White, Bounds)
        End If

        Dim mult As Double = Bounds.Width / val

        Dim dep As Single
        dep = EndDepth - StartDepth

        ' A zero span has no scale, so the method resets the clip and returns before mult2 would
        ' divide by zero.
        If dep = 0 Then
            GR.ResetClip()
            Exit Sub
        End If

        ' Pixels per depth unit. Example: a span of 1000 in an 800-pixel area gives 0.8.
        Dim mult2 As Double = Bounds.Height / Math.Abs(dep)

        ' The step is the largest entry not above a quarter of the span's half (Abs(dep) / 8), giving
        ' about eight or more labels. For example, a span of 1000 gives pm = 125; the first entry
        ' above that is 200, so the step is 100. If the search reaches the last index, 2000 is
        ' used.
        Dim arr() As Integer = {1, 2, 5, 10, 20, 50, 100, 200, 500, 1000, 2000, 5000}

        Dim pm As Single = Math.Abs(dep) / 8

        Dim cnt As Integer

        While Not (arr(cnt) > pm Or cnt >= arr.GetUpperBound(0))
            cnt += 1
        End While
        Dim Lsize As Integer
        Lsize = arr(IIf(cnt <> 0, cnt - 1, cnt))

        If dep < 0 Then
            SwitchNumbers(StartDepth, EndDepth)
        End If

        ' Index of the first label. With a step of 100 and a start of 1230: (1230 + 50) / 100 =
        ' 12.8, which rounds to 13, so the first label is 1300 at 70 × 0.8 = 56 pixels below
        ' Bounds.Y.
        Dim i As Integer = (StartDepth + (Lsize / 2)) / Lsize

        Dim GrCompare As Integer = i * Lsize

        cnt = 0
        While ((i + cnt) * Lsize - StartDepth) * mult2 <= Bounds.Height
            Dim Ssize As SizeF
            Dim Mystr As String = ((i + cnt) * Lsize).ToString
            Dim GridPoint As New Point
            ' The Trackfont field must already hold a font, because these labels are measured and
            ' drawn with it.
            Ssize = GR.MeasureString(Mystr, Me.Trackfont)
            Dim CornerCoord As Single = (((i + cnt) * Lsize) - StartDepth) * mult2
            GridPoint.Y = Bounds.Y + CornerCoord - (Ssize.Height / 2)
            GridPoint.X = (Bounds.Width / 2) - (Ssize.Width / 2)
            GR.DrawString(Mystr, Me.Trackfont, Brushes.Blue, GridPoint)
            ' An 8-pixel tick runs leftward from x = Bounds.Width at each label's depth.
            GR.DrawLine(Pens.Black, Bounds.Width, Bounds.Y + CornerCoord, Bounds.Width - 8, Bounds.Y + CornerCoord)
            cnt += 1
        End While

        GR.ResetClip()

    End Sub

End Class
