' Draws log curves into the shared bitmap MyBMP. DrawACurve renders one curve of one track, and
' RedrawAllTracks clears the bitmap and has DrawATrack repaint each track in collection order.
' DrawACurve places each sample across the track's width using the track's left and right scale
' values, which are base-10 logarithmic on Log and DoubleLog tracks. It places each sample down
' the track by measured depth or by acquisition time, depending on the log definition's type.
' Samples equal to -999.25 count as missing and are skipped. On time-based logs, a curve whose
' values run past the right scale end is drawn a second time, shifted by one track width and with
' the next dash style.
Imports System.Math
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class cntrl_GridTrackControl
    Inherits UserControl
    ''' <summary>
    ''' Keyed by SecondsperInch. Each value is a pipe-separated string, and DrawACurve reads its
    ''' fields 1, 2 and 3 as TicsperInch, TextOffset and Depthscale.
    ''' </summary>
    Private divdictionary As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Draws curve CrvIndex of CurrentDataFile into track Tcnt of CurrentLogDefinition, using the
    ''' colour, width, dash style, scale ends and tic option from LogSetting. LogSetting is passed
    ''' ByRef and its Leftval and RightVal may be rewritten on log tracks. The label section jumps
    ''' back to RedrawCurve at most once, for the wrapped second pass.
    ''' </summary>
    Public Sub DrawACurve(ByRef LogSetting As LT_LogTrackSettings, ByVal Tcnt As Integer, ByVal CrvIndex As Integer)
        ' Does nothing unless the viewer has drawing switched on.
        If LT_Viewer.DrawingLog = False Then Exit Sub
        Dim LastVal As Double = 0
        Dim P1 As Point = New Point(0, 0)
        Dim pb() As PointF
        Dim drawingnow As Boolean = False
        ' Pass counter for the wrapped redraw. 0 is the normal pass and 1 is the pass shifted by
        ' one track width. It becomes 2 after that pass, which stops tics and any further redraw.
        Dim LogLogicOffset As Integer = 0
        ' These lookups run before the Try, so a missing key or a non-numeric field raises to the
        ' caller instead of being logged here. Only Depthscale is used below, as the spacing
        ' factor for bit and hole depth labels.
        Dim divstr() As String = divdictionary(SecondsperInch).Split("|")
        Dim TextOffset As Integer = CInt(divstr(2))
        Dim TicsperInch As Integer = CInt(divstr(1))
        Dim Depthscale As Single = CSng(divstr(3))
        Try
            ' The Using blocks dispose the graphics, brush, pens and font on every exit, including
            ' the Exit Sub lines inside them.
            Using g As Graphics = Graphics.FromImage(MyBMP)
                Using br As Brush = New SolidBrush(LogSetting.CurveColor)
                    Using pen As New Pen(LogSetting.CurveColor)
                        Using CrvFontXX As New Font("Tahoma", 8, FontStyle.Bold)
                            Using WhitePen As New Pen(Color.White, 2)
                                Dim i As Int32
                                Dim pt As LT_LogTrack.LT_EnumTrackType
                                ' Hands this bitmap's Graphics to LT_LogModule before any drawing
                                ' starts.
                                LT_LogModule.SetGraphics(g)
                                pt = CurrentLogDefinition.TracksCollection(Tcnt).TrackType
                                ' A negative curve index means there is no data to draw. The check
                                ' sits inside the Using blocks, so the Graphics is already created
                                ' and gets disposed on exit.
                                If CrvIndex < 0 Then Exit Sub
                                ' A curve with no left scale value is drawn only on bit depth and
                                ' hole depth tracks. Every other track type leaves without
                                ' drawing.
                                If LogSetting.Leftval = "" Then
                                    Select Case pt
                                        Case LT_LogTrack.LT_EnumTrackType.RTBitDepth
                                        Case LT_LogTrack.LT_EnumTrackType.RTHoleDepth
                                        Case Else
                                            Exit Sub
                                    End Select
                                End If
                                pen.Width = LogSetting.CurveThickness
                                pen.DashStyle = LogSetting.DashStyle
                                'April 17, 2019
                                Dim TempRect As Rectangle = CurrentLogDefinition.TracksCollection(Tcnt).TrackBounds.Bounds
                                If g Is Nothing Then Exit Sub
                                ' Clips the curve to its own track so that points outside the
                                ' scale are cut at the track edges. The clip is reset before the
                                ' tics, which sit outside the track.
                                g.SetClip(TempRect)
                                ' Only Log and DoubleLog tracks use a base-10 logarithmic scale.
                                ' All other track types map values linearly.
                                Dim LogCurve As Boolean = IIf((pt = LT_LogTrack.LT_EnumTrackType.DoubleLog) Or (pt = LT_LogTrack.LT_EnumTrackType.Log), True, False)
                                Dim LeftVal As Double
                                Dim RightVal As Double
                                Dim wdth As Double
                                With LogSetting
                                    If LogCurve Then
                                        LeftVal = .Leftval
                                        RightVal = .RightVal
                                        ' Log10 of zero or a negative number is undefined. A
                                        ' nonpositive left end therefore resets both ends to 0.2
                                        ' and 2000, and writes them back into the settings so
                                        ' later draws use them too.
                                        If LeftVal <= 0 Then
                                            LeftVal = 0.2
                                            .Leftval = 0.2
                                            RightVal = 2000
                                            .RightVal = 2000

                                        End If
                                        ' From here on, LeftVal, RightVal and wdth are in decades.
                                        ' With 0.2 and 2000 the ends become about -0.699 and
                                        ' 3.301, giving wdth = 4.
                                        LeftVal = Log10(LeftVal)
                                        RightVal = Log10(RightVal)
                                    Else
                                        LeftVal = .Leftval
                                        RightVal = .RightVal
                                    End If
                                    wdth = RightVal - LeftVal
                                End With


                                Dim Factor As Single
                                Select Case pt
                                    ' Bit and hole depth tracks plot raw value offsets at one
                                    ' pixel per unit and skip the zero-width check.
                                    Case LT_LogTrack.LT_EnumTrackType.RTBitDepth, LT_LogTrack.LT_EnumTrackType.RTHoleDepth
                                        Factor = 1
                                    Case Else
                                        ' Equal scale ends would divide by zero, so nothing is
                                        ' drawn.
                                        If wdth = 0 Then Exit Sub
                                        ' Pixels per scale unit, which is negative when RightVal <
                                        ' LeftVal. For example, a 300-pixel track scaled 0 to 150
                                        ' gives Factor = 2, so a value of 75 lands 150 pixels from
                                        ' the left edge.
                                        Factor = TempRect.Width / wdth
                                End Select


                                ' Vertical pixels per depth unit, taken from the screen resolution
                                ' and the ratio of the logical scale to the log scale. For
                                ' example, 96 pixels per inch with a logical scale of 240 and a
                                ' log scale of 1 gives 0.4.
                                Dim PixelsPerDepth As Double = PixelsperInch / (CurrentLogDefinition.LogLogicalScale / CurrentLogDefinition.LogScale)
                                Dim cx As Single
                                Dim cy As Single
' Jump target for the wrapped second pass. The scale factors computed above are reused unchanged.
RedrawCurve:
                                Select Case CurrentLogDefinition.TypeLog
                                    Case LT_LogDefinition.Lt_LogType.Depth
                                        Dim sdummy As String = ""

                                        ' Fills cx, the depth that maps onto the track's top edge.
                                        ' If it returns 0, nothing is drawn.
                                        If GetDeltaDepth(cx, cy, sdummy) = 0 Then Exit Sub
                                        With CurrentDataFile.CurveData(CrvIndex).LASCurveData
                                            '23-11-17  'this if due to a known issue in the log shifting copde that is left from the original Hawkeye.
                                            If .Count - 2 >= 0 Then
                                                Dim Yx As Single
                                                Dim StartVal As Single
                                                Dim dataVal As Double
                                                Dim Lp As Integer = -1  'Number of Valid data points in array
                                                Dim NoValCount As Integer 'number of data with -999.25

                                                'convert value, TVD, to XY location on the screen
                                                ReDim pb(.Count) 'should be 1 more element than need, aka one too many.
                                                ' In both scale directions below, LeftVal lands on
                                                ' the track's left edge and RightVal on its right
                                                ' edge. With a negative Factor, the start is the
                                                ' right edge measured from RightVal. On the second
                                                ' pass, the start moves one track width further out.
                                                If LogCurve Then
                                                    If Factor < 0 Then
                                                        Yx = CSng(TempRect.X + TempRect.Width + IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(RightVal)
                                                    Else
                                                        Yx = CSng(TempRect.X - IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(LeftVal)
                                                    End If

                                                    ' The depth log loop runs from index 1 to Count - 2,
                                                    ' leaving out the first and last samples. Zero and
                                                    ' negative values are skipped as well, since they
                                                    ' have no logarithm.
                                                    For i = 1 To (.Count - 2)
                                                        With CurrentDataFile.CurveData(CrvIndex)
                                                            If (.LASCurveData(i).Value <> -999.25) AndAlso (.LASCurveData(i).Value > 0) Then
                                                                dataVal = Log10(.LASCurveData(i).Value)
                                                                ' Writes the clamped value 10 ^ LeftVal back into
                                                                ' the curve data. The point plotted on this pass
                                                                ' still uses the unclamped dataVal, and the clip
                                                                ' trims it at the track edge.
                                                                If dataVal <= LeftVal Then .LASCurveData(i).Value = 10 ^ LeftVal
                                                                Lp += 1
                                                                ' Only the first pass records that a value ran past
                                                                ' the right end. This depth branch never moves
                                                                ' LogLogicOffset, so the flag does not cause a
                                                                ' redraw here.
                                                                If (dataVal > RightVal) And (LogLogicOffset = 0) Then drawingnow = True
                                                                ' For example, on a log scale of 0.2 to 2000 over
                                                                ' 200 pixels, Factor = 50. A value of 20 gives Log10
                                                                ' = 1.301, so X = left edge + (1.301 + 0.699) * 50 =
                                                                ' left edge + 100.
                                                                pb(Lp).X = CSng(Yx + (dataVal - StartVal) * Factor)
                                                                ' Depth maps down from the track top. A sample whose
                                                                ' MD equals cx lands on TempRect.Y, and each further
                                                                ' depth unit adds PixelsPerDepth pixels.
                                                                pb(Lp).Y = CSng(TempRect.Y + (.LASCurveData(i).MD - cx) * PixelsPerDepth)
                                                            Else
                                                                NoValCount += 1
                                                            End If
                                                        End With
                                                    Next
                                                Else
                                                    If Factor < 0 Then
                                                        Yx = CSng(TempRect.X + TempRect.Width + IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(RightVal)
                                                    Else
                                                        Yx = CSng(TempRect.X - IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(LeftVal)
                                                    End If
                                                    ' The linear depth curve fills pb from the deepest
                                                    ' usable index back to index 1. DrawLines joins the
                                                    ' points in that order.
                                                    For i = (.Count - 2) To 1 Step -1
                                                        With CurrentDataFile.CurveData(CrvIndex)
                                                            dataVal = .LASCurveData(i).Value
                                                            If dataVal <> -999.25 Then
                                                                Lp += 1
                                                                If (dataVal > RightVal) And (LogLogicOffset = 0) Then drawingnow = True
                                                                pb(Lp).X = CSng(Yx + (dataVal - StartVal) * Factor)
                                                                pb(Lp).Y = CSng(TempRect.Y + (.LASCurveData(i).MD - cx) * PixelsPerDepth)
                                                            End If
                                                        End With
                                                    Next

                                                End If
                                                'draw curve, 
                                                ReDim Preserve pb(Lp)

                                                ' If fewer than two points remain, DrawLines throws.
                                                ' This empty Catch then skips both the curve and its
                                                ' tics.
                                                Try


                                                    Select Case pt
                                                        Case LT_LogTrack.LT_EnumTrackType.RTBitDepth, LT_LogTrack.LT_EnumTrackType.RTHoleDepth
                                                            Dim FirstValid As Boolean
                                                            Dim NotValidPts As Integer
                                                            ' Walks back from the last element and drops
                                                            ' trailing entries that sit exactly at (0,0), the
                                                            ' default PointF value.
                                                            Lp = pb.GetUpperBound(0)
                                                            While (Not FirstValid)
                                                                If (pb(Lp - NotValidPts).X = 0) And (pb(Lp - NotValidPts).Y = 0) Then
                                                                    NotValidPts += 1
                                                                Else
                                                                    FirstValid = True
                                                                    ReDim Preserve pb(Lp - NotValidPts)
                                                                End If
                                                            End While
                                                            g.DrawLines(pen, pb)
                                                        Case Else
                                                            g.DrawLines(pen, pb)
                                                    End Select

                                                    ' Tics are drawn after the clip is lifted, so they
                                                    ' can extend outside the track.
                                                    g.ResetClip()
                                                    'MakeTics,  this routine makes little pimples on both side of a coordinate, 2019-03-22 
                                                    Using SmallTicPen As New Pen(LogSetting.CurveColor)
                                                        SmallTicPen.Width = 1
                                                        SmallTicPen.DashStyle = Drawing2D.DashStyle.Solid
                                                        Select Case LogSetting.MakeTics
                                                            Case LT_LogTrackSettings.LT_MakeTics.None
                                                            ' Right tics start at the track's right edge and run
                                                            ' 10 pixels outward. Left tics start at the left
                                                            ' edge and run 10 pixels to the left.
                                                            Case LT_LogTrackSettings.LT_MakeTics.Left, LT_LogTrackSettings.LT_MakeTics.Right
                                                                Dim pixels As Integer
                                                                If LogSetting.MakeTics = LT_LogTrackSettings.LT_MakeTics.Right Then
                                                                    pixels = 10
                                                                Else
                                                                    pixels = -10
                                                                End If
                                                                Dim xoffset As Integer
                                                                If LogSetting.MakeTics = LT_LogTrackSettings.LT_MakeTics.Right Then
                                                                    xoffset = TempRect.Width
                                                                Else
                                                                    xoffset = 0
                                                                End If

                                                                Dim currentx As Single
                                                                Dim currenty As Single
                                                                ' Draws one tic per sample, across all samples. A
                                                                ' missing sample keeps the previous sample's
                                                                ' currentx and currenty, so it redraws that sample's
                                                                ' tic.
                                                                For j As Integer = 0 To .Count - 1 Step 1
                                                                    With CurrentDataFile.CurveData(CrvIndex)
                                                                        If .LASCurveData(j).Value <> -999.25 Then
                                                                            currentx = TempRect.X + xoffset
                                                                            currenty = CSng(TempRect.Y + (.LASCurveData(j).MD - cx) * PixelsPerDepth)
                                                                        End If
                                                                    End With
                                                                    Dim p1XX As New Point(CInt(currentx), CInt(currenty))
                                                                    Dim p2 As New Point(CInt(currentx + pixels), CInt(currenty))
                                                                    g.DrawLine(SmallTicPen, p1XX, p2)
                                                                Next
                                                        End Select
                                                    End Using
                                                Catch

                                                End Try
                                            End If
                                        End With
                                    ' Time-based logs: the vertical position comes from each
                                    ' sample's acquisition time, not its depth.
                                    Case Else  ' not fixed Depth
                                        Dim s As String = ""
                                        '20200116 - GeneralModule.HawkeyeLog.PixelsperInch/ SecondsperInch   very very  wrong but why isnt the LT_Viewer find all the curves.
                                        PixelsPerDepth = GeneralModule.HawkeyeLog.PixelsperInch / SecondsperInch
                                        ' Seconds from midnight to Min_RTDateTime. Adding it to
                                        ' each sample's offset from Min_RTDateTime gives that
                                        ' sample's seconds since midnight of that date.
                                        Dim StartingSecond As Integer = CInt(LT_LogModule.Min_RTDateTime.Subtract(LT_LogModule.Min_RTDateTime.Date).TotalSeconds)
                                        With CurrentDataFile.CurveData(CrvIndex).LASCurveData
                                            If .Count - 2 >= 0 Then
                                                Dim Yx As Single
                                                Dim StartVal As Single
                                                Dim dataVal As Double
                                                Dim Lp As Integer

                                                'convert value, TVD, to XY location on the screen
                                                ReDim pb(.Count)
                                                ' Unlike the depth branch, both time-log loops cover
                                                ' every sample from index 0 to Count - 1.
                                                If LogCurve Then
                                                    Lp = -1
                                                    If Factor < 0 Then
                                                        Yx = CSng(TempRect.X + TempRect.Width + IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(RightVal)
                                                    Else
                                                        Yx = CSng(TempRect.X - IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(LeftVal)
                                                    End If
                                                    Try
                                                        ' An error while building the log points is logged.
                                                        ' The points already placed are still drawn.
                                                        For i = 0 To .Count - 1
                                                            With CurrentDataFile.CurveData(CrvIndex)
                                                                If (.LASCurveData(i).Value <> -999.25) AndAlso (.LASCurveData(i).Value > 0) Then
                                                                    dataVal = Log10(.LASCurveData(i).Value)
                                                                    Lp += 1
                                                                    If (dataVal > RightVal) And (LogLogicOffset = 0) Then drawingnow = True
                                                                    pb(Lp).X = CSng(Yx + (dataVal - StartVal) * Factor)
                                                                    ' For example, with Min_RTDateTime at 08:00:00,
                                                                    ' StartingSecond is 28800. A sample taken at
                                                                    ' 08:01:00 is then placed (28800 + 60) *
                                                                    ' PixelsPerDepth pixels below the track top.
                                                                    pb(Lp).Y = CSng(TempRect.Y + (.LASCurveData(i).aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth)
                                                                End If
                                                            End With
                                                        Next
                                                    Catch ex As Exception
                                                        LogException(ex)
                                                    Finally

                                                    End Try
                                                    ' With no valid positive samples, the curve is left
                                                    ' undrawn and no tics or second pass follow.
                                                    If Lp < 0 Then Exit Sub
                                                    ReDim Preserve pb(Lp)
                                                Else
                                                    Lp = -1
                                                    If Factor < 0 Then
                                                        Yx = CSng(TempRect.X + TempRect.Width + IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(RightVal)
                                                    Else
                                                        Yx = CSng(TempRect.X - IIf(LogLogicOffset = 1, TempRect.Width, 0))
                                                        StartVal = CSng(LeftVal)
                                                    End If
                                                    ' The linear time-log loop also draws bit and hole
                                                    ' depth labels and marks at the same sample index i
                                                    ' while it builds the curve points.
                                                    For i = 0 To (.Count - 1)
                                                        With CurrentDataFile.CurveData(CrvIndex)
                                                            dataVal = .LASCurveData(i).Value
                                                            If dataVal <> -999.25 Then
                                                                Lp = Lp + 1
                                                                If (dataVal > RightVal) And (LogLogicOffset = 0) Then drawingnow = True
                                                                pb(Lp).X = CSng(Yx + (dataVal - StartVal) * Factor)
                                                                pb(Lp).Y = CSng(TempRect.Y + (.LASCurveData(i).aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth)
                                                            End If
                                                        End With
                                                        ' Labels and depth marks are drawn only on the first
                                                        ' pass, so the wrapped redraw does not repeat them.
                                                        If LogLogicOffset = 0 Then
                                                            Select Case pt
                                                                Case LT_LogTrack.LT_EnumTrackType.RTBitDepth
                                                                    Dim MatchBit As Boolean = False
                                                                    ' Reads the bit depth and hole depth curves chosen
                                                                    ' in LT_Viewer.TS at the same sample index i.
                                                                    Dim Bit As Double = CurrentDataFile.CurveData(LT_Viewer.TS.BitDepth).LASCurveData(i).Value
                                                                    Dim Hole As Double = CurrentDataFile.CurveData(LT_Viewer.TS.HoleDepth).LASCurveData(i).Value
                                                                    ' The bit counts as on bottom when bit depth and
                                                                    ' hole depth agree within 0.001. The label is then
                                                                    ' green, otherwise red.
                                                                    If Abs(Hole - Bit) < 0.001 Then MatchBit = True
                                                                    Dim SecondDepth As Single
                                                                    SecondDepth = CSng((CurrentDataFile.CurveData(CrvIndex).LASCurveData(i). _
                                                                                       aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth)

                                                                    ' Labels every 150 * Depthscale samples, starting
                                                                    ' with sample 0. With Depthscale 1, that is samples
                                                                    ' 0, 150, 300 and so on.
                                                                    If (i Mod (150 * Depthscale)) = 0 Then
                                                                        If CurrentDataFile.CurveData(CrvIndex).LASCurveData(i).Value = -999.25 Then
                                                                            ' For a missing sample at index 100 or higher, looks
                                                                            ' back up to 100 samples for the nearest valid
                                                                            ' value. If none is found, s keeps the text of the
                                                                            ' previous label.
                                                                            Dim BackOffset As Integer = 0
                                                                            If (i - 100) >= 0 Then
                                                                                While Not i - BackOffset < i - 100
                                                                                    If CurrentDataFile.CurveData(CrvIndex).LASCurveData(i - BackOffset).Value = -999.25 Then
                                                                                        BackOffset = BackOffset + 1
                                                                                    Else
                                                                                        s = Format(Math.Truncate(CurrentDataFile.CurveData(CrvIndex).LASCurveData(i - BackOffset).Value), "0")
                                                                                        Exit While
                                                                                    End If
                                                                                End While
                                                                            End If
                                                                        Else
                                                                            s = Format(Math.Truncate(CurrentDataFile.CurveData(CrvIndex).LASCurveData(i).Value), "0")
                                                                        End If
                                                                        Dim RectSIZE As SizeF = g.MeasureString(s, CrvFontXX)
                                                                        ' pb(i) is borrowed as scratch space for the label
                                                                        ' position. It is restored from CurvePt after the
                                                                        ' text is drawn, so the curve points stay intact.
                                                                        Dim CurvePt As PointF = pb(i)
                                                                        ' Centres the label across the track and vertically
                                                                        ' on the sample's time position.
                                                                        pb(i).X = CSng(TempRect.X + (TempRect.Width / 2) - RectSIZE.Width / 2)
                                                                        SecondDepth = CSng((CurrentDataFile.CurveData(CrvIndex).LASCurveData(i). _
                                                                                           aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth)
                                                                        pb(i).Y = TempRect.Y - RectSIZE.Height / 2 + SecondDepth
                                                                        Dim BoxRectsize As New Size(CInt(RectSIZE.Width), CInt(RectSIZE.Height))
                                                                        ' A white box with a black border sits behind the
                                                                        ' label so the text stays readable over the curve.
                                                                        g.FillRectangle(Brushes.White, New Rectangle(New Point(CInt(pb(i).X), CInt(pb(i).Y)), BoxRectsize))
                                                                        g.DrawRectangle(Pens.Black, New Rectangle(New Point(CInt(pb(i).X), CInt(pb(i).Y)), BoxRectsize))

                                                                        g.DrawString(Format(s, ""), CrvFontXX, IIf(MatchBit, Brushes.Green, Brushes.Red), pb(i))
                                                                        pb(i) = CurvePt

                                                                        ' A 3-pixel green mark at the track's left edge
                                                                        ' flags the labelled time.
                                                                        Dim p1XX As New Point(TempRect.X, CInt(TempRect.Y + SecondDepth))
                                                                        Dim p2 As New Point(TempRect.X + 3, CInt(TempRect.Y + SecondDepth))
                                                                        g.DrawLine(Pens.Green, p1XX, p2)
                                                                    End If

                                                                Case LT_LogTrack.LT_EnumTrackType.RTHoleDepth
                                                                    Dim HoleDepth As Double
                                                                    HoleDepth = CurrentDataFile.CurveData(CrvIndex).LASCurveData(i).Value
                                                                    ' Hole depth labels use the same spacing. A negative
                                                                    ' hole depth is shown as LastVal, the last depth
                                                                    ' that produced a mark.
                                                                    If (i Mod (150 * Depthscale)) = 0 Then
                                                                        s = Format(Math.Truncate(IIf(HoleDepth < 0, LastVal, HoleDepth)), "#####")
                                                                        Dim RectSIZE As SizeF = g.MeasureString(s, CrvFontXX)
                                                                        Dim CurvePt As PointF = pb(i)
                                                                        pb(i).X = CSng(TempRect.X + (TempRect.Width / 2) - RectSIZE.Width / 2)
                                                                        pb(i).Y = CSng(TempRect.Y - RectSIZE.Height / 2 + ((CurrentDataFile.CurveData(CrvIndex).LASCurveData(i). _
                                                                                                                                              aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth))
                                                                        ' Black text in printer mode, white on screen.
                                                                        g.DrawString(Format(s, ""), CrvFontXX,
                                                                                                   IIf(PrinterMode, Brushes.Black, Brushes.White), pb(i))
                                                                        pb(i) = CurvePt
                                                                    End If
                                                                    If (i > 0) Then
                                                                        ' Marks are drawn only while both depths are
                                                                        ' positive and exactly equal, that is, while the bit
                                                                        ' is at hole bottom.
                                                                        If (CurrentDataFile.CurveData(LT_Viewer.TS.HoleDepth).LASCurveData(i).Value > 0) AndAlso (CurrentDataFile.CurveData(LT_Viewer.TS.BitDepth).LASCurveData(i).Value > 0) Then
                                                                            If CurrentDataFile.CurveData(LT_Viewer.TS.HoleDepth).LASCurveData(i).Value = CurrentDataFile.CurveData(LT_Viewer.TS.BitDepth).LASCurveData(i).Value Then
                                                                                ' Compares the tenths digit of the previous marked
                                                                                ' depth with the current one. For example, LastVal
                                                                                ' 1234.3 against 1234.4 gives 3 against 4.
                                                                                Dim Sub10Last As Double = Truncate((LastVal - Truncate(LastVal)) * 10)
                                                                                Dim Sub10Current As Double = Truncate((CurrentDataFile.CurveData(CrvIndex).LASCurveData(i).Value - Truncate(CurrentDataFile.CurveData(CrvIndex).LASCurveData(i).Value)) * 10)
                                                                                Dim Sub10CurrentDiff As Double = Sub10Current - Sub10Last
                                                                                ' The same tenth as the last mark draws nothing and
                                                                                ' leaves LastVal unchanged.
                                                                                If (Sub10CurrentDiff) = 0 Then
                                                                                    Continue For
                                                                                Else
                                                                                    Dim NewSecondXX As Integer = CInt((CurrentDataFile.CurveData(CrvIndex).LASCurveData(i). _
                                                                                                                     aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth)
                                                                                    Dim p1XX As New Point(CInt(TempRect.X + 0), CInt(NewSecondXX))
                                                                                    Dim p2 As New Point(CInt(TempRect.X + 4), CInt(NewSecondXX))
                                                                                    Dim p3 As New Point(CInt(TempRect.X + TempRect.Width - 2), CInt(NewSecondXX))

                                                                                    ' A tenths digit of 0 means a whole unit was
                                                                                    ' crossed, for example 1234.9 to 1235.0. That draws
                                                                                    ' a red line almost across the track. Any other
                                                                                    ' tenth draws a 4-pixel mark at the left edge.
                                                                                    If Sub10Current = 0 Then
                                                                                        g.DrawLine(Pens.Red, p1XX, p3)
                                                                                    Else
                                                                                        g.DrawLine(IIf(PrinterMode, Pens.Black, Pens.LightGreen), p1XX, p2)
                                                                                    End If
                                                                                End If
                                                                                ' LastVal is updated only when a mark is drawn. It
                                                                                ' is also the fallback for negative hole depth
                                                                                ' labels.
                                                                                LastVal = CurrentDataFile.CurveData(CrvIndex).LASCurveData(i).Value
                                                                            End If
                                                                        End If
                                                                    End If
                                                            End Select
                                                        End If
                                                    Next
                                                    If Lp < 0 Then Exit Sub
                                                    ReDim Preserve pb(Lp)
                                                End If
                                                'draw curve
                                                Try
                                                    Select Case pt
                                                        Case LT_LogTrack.LT_EnumTrackType.RTBitDepth, LT_LogTrack.LT_EnumTrackType.RTHoleDepth
                                                            ' Trims trailing (0,0) entries as in the depth
                                                            ' branch, but stops at index 0 so at least one point
                                                            ' remains.
                                                            Lp = pb.GetUpperBound(0)
                                                            Dim FirstValid1 As Boolean
                                                            Dim NotValidPts1 As Integer = 0
                                                            Do Until FirstValid1
                                                                If Lp - NotValidPts1 > 0 Then
                                                                    If (pb(Lp - NotValidPts1).X = 0) And (pb(Lp - NotValidPts1).Y = 0) Then
                                                                        NotValidPts1 += 1
                                                                    Else
                                                                        FirstValid1 = True
                                                                        ReDim Preserve pb(Lp - NotValidPts1)
                                                                    End If
                                                                Else
                                                                    FirstValid1 = True
                                                                End If
                                                            Loop
                                                            ' A DrawLines failure on bit or hole depth tracks is
                                                            ' logged here rather than abandoning the tics.
                                                            Try
                                                                g.DrawLines(pen, pb)
                                                            Catch EX As Exception
                                                                LogException(EX)
                                                            End Try
                                                        Case Else
                                                            g.DrawLines(pen, pb)
                                                    End Select
                                                    ' After pass 0, the counter moves to 1 only if a
                                                    ' value exceeded the right end. After pass 1, it
                                                    ' always moves to 2, which ends the redraw loop.
                                                    If drawingnow Or LogLogicOffset = 1 Then LogLogicOffset = LogLogicOffset + 1
                                                    g.ResetClip()
                                                    ' Tics are drawn on pass 0 and on pass 1 when
                                                    ' reached, but never on the pass that sets the
                                                    ' counter to 2.
                                                    If LogLogicOffset < 2 Then
                                                        Dim SmallTicPen As New Pen(LogSetting.CurveColor)
                                                        SmallTicPen.Width = 1
                                                        SmallTicPen.DashStyle = Drawing2D.DashStyle.Solid
                                                        Select Case LogSetting.MakeTics
                                                            Case LT_LogTrackSettings.LT_MakeTics.None
                                                            Case LT_LogTrackSettings.LT_MakeTics.Left, LT_LogTrackSettings.LT_MakeTics.Right
                                                                Dim pixels As Integer
                                                                If LogSetting.MakeTics = LT_LogTrackSettings.LT_MakeTics.Right Then
                                                                    pixels = 10
                                                                Else
                                                                    pixels = -10
                                                                End If
                                                                Dim xoffset As Integer
                                                                If LogSetting.MakeTics = LT_LogTrackSettings.LT_MakeTics.Right Then
                                                                    xoffset = TempRect.Width
                                                                Else
                                                                    xoffset = 0
                                                                End If
                                                                Dim currentx As Single
                                                                Dim currenty As Single
                                                                ' Draws one tic per sample on the time scale. A
                                                                ' missing sample repeats the previous sample's
                                                                ' position, as in the depth branch.
                                                                For j As Integer = 0 To .Count - 1 Step 1
                                                                    With CurrentDataFile.CurveData(CrvIndex)
                                                                        If .LASCurveData(j).Value <> -999.25 Then
                                                                            currentx = TempRect.X + xoffset
                                                                            currenty = CSng(TempRect.Y + (.LASCurveData(j).aqTime.Subtract(LT_LogModule.Min_RTDateTime).TotalSeconds + StartingSecond) * PixelsPerDepth)
                                                                        End If
                                                                    End With
                                                                    Dim p1XX As New Point(CInt(currentx), CInt(currenty))
                                                                    Dim p2 As New Point(CInt(currentx + pixels), CInt(currenty))
                                                                    g.DrawLine(SmallTicPen, p1XX, p2)
                                                                Next
                                                                SmallTicPen.Dispose()
                                                                SmallTicPen = Nothing
                                                        End Select
                                                    End If
                                                Catch
                                                End Try
                                            End If
                                        End With
                                End Select
                                ' Reached only on a time log whose first pass overflowed. The
                                ' curve is drawn again, shifted by one track width, so values past
                                ' the right end wrap back into the track.
                                If LogLogicOffset = 1 Then
                                    pen.Width = LogSetting.CurveThickness
                                    Dim NextStyle As Drawing2D.DashStyle
                                    ' Cycles the dash style Solid, Dash, DashDot, DashDotDot, Dot,
                                    ' then Solid, so the wrapped curve looks different from the
                                    ' first pass. Any other style leaves NextStyle at its default,
                                    ' Solid.
                                    Select Case pen.DashStyle
                                        Case Drawing2D.DashStyle.Solid
                                            NextStyle = Drawing2D.DashStyle.Dash
                                        Case Drawing2D.DashStyle.Dot
                                            NextStyle = Drawing2D.DashStyle.Solid
                                        Case Drawing2D.DashStyle.DashDotDot
                                            NextStyle = Drawing2D.DashStyle.Dot
                                        Case Drawing2D.DashStyle.DashDot
                                            NextStyle = Drawing2D.DashStyle.DashDotDot
                                        Case Drawing2D.DashStyle.Dash
                                            NextStyle = Drawing2D.DashStyle.DashDot
                                    End Select
                                    pen.DashStyle = NextStyle
                                    'April 17, 2019
                                    TempRect = CurrentLogDefinition.TracksCollection(Tcnt).TrackBounds.Bounds
                                    ' Restores the track clip, which was reset before the tics,
                                    ' before jumping back.
                                    g.SetClip(TempRect)
                                    GoTo RedrawCurve
                                End If
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogException(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Repaints every track: clears MyBMP to white, then calls DrawATrack once per track in
    ''' TracksCollection order. On a depth log, all tracks share the cx, cy and ColHead values from
    ''' a single GetDeltaDepth call. Its return value is not checked here, unlike in DrawACurve.
    ''' </summary>
    Public Sub RedrawAllTracks()
        If LT_Viewer.DrawingLog = False Then Exit Sub
        ' Starts at -1 so that the debug message shows -1 when the failure happens before the
        ' track loop.
        Dim Tcnt As Integer = -1
        Using g As Graphics = Graphics.FromImage(MyBMP)
            ' The bitmap is cleared before any track is drawn, so tracks drawn earlier are not
            ' kept.
            g.Clear(Color.White)
        End Using
        Try
            Dim cx As Single = 0
            Dim cy As Single = 0
            Dim ColHead As String = ""
            If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Depth Then
                GetDeltaDepth(cx, cy, ColHead)
            End If
            For Tcnt = 0 To CurrentLogDefinition.TracksCollection.Count - 1 Step 1
                DrawATrack(Tcnt, cx, cy, ColHead)
            Next
        Catch ex As Exception
            LogException(ex)
            ' In debug mode, the failing track index, message and stack trace are also shown in a
            ' dialog.
            If DebugMode Then MessageBox.Show("tcnt = " & Tcnt & vbCrLf & ex.Message & vbCrLf & ex.StackTrace,
                               "RedrawAllTracks")
        End Try
    End Sub
End Class
