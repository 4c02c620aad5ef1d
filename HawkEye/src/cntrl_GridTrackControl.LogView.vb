Imports System.Drawing.Drawing2D

''' <summary>The log view: its state, the bitmap the tracks are drawn on, the grid lines and the reload on new data.</summary>
Partial Public Class cntrl_GridTrackControl
    Inherits UserControl

    Public CurrentLogDefinition As LT_LogDefinition
    Public CurrentDataFile As LT_LASFile
    Public MyBMP As Bitmap
    Public MStream As IO.MemoryStream
    Public PixelsperInch As Single = 81.7
    Public SecondsperInch As Integer = 3600
    ''' <summary>Day shown by time logs, and the first and last days that hold data.</summary>
    Public CurDate As Date = Today
    Public MinDate As Date
    Public MaxDate As Date
    Public DepthIntervalPerPage As Single = 1000
    Private DepthPage As Integer
    Public EraseLogHeaderFlag As Boolean = True
    Public IsNotUpdateable As Boolean
    Public Drawgridflag As Boolean = True
    Public TopDriveRefreshFlag As Boolean
    Public HoleRefreshFlag As Boolean
    Public OverLayRefreshFlag As Boolean
    Public Origin As Point
    Private m_startpoint As Point
    Private PumpinfoForm As frm_PumpListDialog
    Public Widgets As frmWidgets

    Public ReadOnly Property PixelsperCM As Single
        Get
            Using g As Graphics = CreateGraphics()
                Return g.DpiY / 2.54F
            End Using
        End Get
    End Property

    Private Sub CurrentLogViewPB_Paint(sender As Object, e As PaintEventArgs) Handles CurrentLogViewPB.Paint
        If CurrentLogDefinition Is Nothing OrElse CurrentDataFile Is Nothing Then Exit Sub
        If MyBMP Is Nothing OrElse Not IsNotUpdateable Then BuildLog()
        If MyBMP IsNot Nothing Then e.Graphics.DrawImage(MyBMP, Origin)
    End Sub

    ''' <summary>Height of the log bitmap: a day (time) or a depth page at the current PixelsperInch.</summary>
    Private Function LogHeight() As Integer
        If CurrentLogDefinition.TypeLog = LT_LogDefinition.Lt_LogType.Time Then Return Math.Max(CInt(86400 / SecondsperInch * PixelsperInch), 1)
        Return Math.Max(CInt(DepthIntervalPerPage / (CurrentLogDefinition.LogLogicalScale / CurrentLogDefinition.LogScale) * PixelsperInch), 1)
    End Function

    ''' <summary>
    ''' Lays the tracks out side by side, then draws header, grid and curves. The grid sets the log type's
    ''' PixelsperInch, so a bitmap sized at another density is sized and gridded again.
    ''' </summary>
    Private Sub BuildLog()
        Try
            LT_Viewer.DrawingLog = True
            Do
                Dim H As Integer = LogHeight()
                Dim X As Integer = 0
                For Each T As LT_LogTrack In CurrentLogDefinition.TracksCollection
                    T.TrackBounds.Bounds = New Rectangle(X, 0, T.Width, H)
                    X += T.Width
                Next
                CurrentLogWidth = Math.Max(X, 1)
                If MyBMP Is Nothing OrElse MyBMP.Width <> CurrentLogWidth OrElse MyBMP.Height <> H Then
                    If MyBMP IsNot Nothing Then MyBMP.Dispose()
                    MyBMP = New Bitmap(CurrentLogWidth, H)
                    NumBitmaps += 1
                End If
                RedrawAllTracks()
            Loop Until MyBMP.Height = LogHeight()
            CurrentLogViewPB.Size = MyBMP.Size
            DrawTheLogheader(LT_LogGraphic.LogwithHeader, EraseLogHeaderFlag Or Drawgridflag)
            EraseLogHeaderFlag = False
            Drawgridflag = False
            For t As Integer = 0 To CurrentLogDefinition.TracksCollection.Count - 1
                For Each S As LT_LogTrackSettings In CurrentLogDefinition.TracksCollection(t).LogTrackSettings
                    If S.RTLogCurveInfo < CurrentDataFile.CurveData.Count Then DrawACurve(S, t, S.RTLogCurveInfo)
                Next
            Next
            IsNotUpdateable = True
        Catch ex As Exception
            LogException(ex)
        Finally
            LT_Viewer.DrawingLog = False
        End Try
    End Sub

    ''' <summary>Reloads the shown file for CurDate and draws the log again; safe from any thread.</summary>
    Public Sub Updatelog()
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf Updatelog))
            Return
        End If
        RefreshTimeLog()
    End Sub

    Public Sub RefreshTimeLog()
        If CurrentLogDefinition Is Nothing Then Exit Sub
        LoadRTDataforDate(CurDate, {"Time", "SurfaceDepth", "Depth", "Time", "Time2"}(currentfilepntr))
        RedoCurrentLog()
    End Sub

    ''' <summary>Shows or hides the depth page chooser, which lists the pages of GetMaxPage.</summary>
    Public Sub OnOffRanges(ByVal Show As Boolean)
        lblDepthRange.Visible = Show
        cmbDepthPage.Visible = Show
        If Not Show Then Exit Sub
        cmbDepthPage.Items.Clear()
        For p As Integer = 0 To LT_Viewer.DepthPageCount - 1
            cmbDepthPage.Items.Add(Format(p * DepthIntervalPerPage, "0") & " - " & Format((p + 1) * DepthIntervalPerPage, "0"))
        Next
        DepthPage = Math.Min(DepthPage, cmbDepthPage.Items.Count - 1)
        If DepthPage >= 0 Then cmbDepthPage.SelectedIndex = DepthPage
    End Sub

    Private Sub cmbDepthPage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDepthPage.SelectedIndexChanged
        If cmbDepthPage.SelectedIndex < 0 OrElse cmbDepthPage.SelectedIndex = DepthPage Then Exit Sub
        DepthPage = cmbDepthPage.SelectedIndex
        RedoCurrentLog()
    End Sub

    ''' <summary>Top (cx) and bottom (cy) depth of the shown page and their text; returns the page's depth span.</summary>
    Public Function GetDeltaDepth(ByRef cx As Single, ByRef cy As Single, ByRef Range As String) As Single
        cx = DepthPage * DepthIntervalPerPage
        cy = cx + DepthIntervalPerPage
        Range = Format(cx, "0") & " - " & Format(cy, "0")
        Return cy - cx
    End Function

    ''' <summary>Light lines every fifth of an inch and tenth of the width; heavy ones every inch and half width.</summary>
    Private Sub DrawGridLines(ByVal TB As Rectangle, ByVal FirstY As Single, ByVal StepY As Single, ByVal HeavyEvery As Integer, ByVal FirstIndex As Long, ByVal DrawHeavyLines As Boolean)
        Using GR As Graphics = Graphics.FromImage(MyBMP),
              Heavy As New Pen(If(PrinterMode, Color.Black, Color.DarkGray), 1),
              Light As New Pen(If(PrinterMode, Color.LightGreen, Color.LightBlue), 1) With {.DashStyle = DashStyle.Dot}
            For i As Integer = 0 To 10
                If (i Mod 5 = 0) = DrawHeavyLines Then GR.DrawLine(If(DrawHeavyLines, Heavy, Light), TB.Left + i * TB.Width \ 10, TB.Top, TB.Left + i * TB.Width \ 10, TB.Bottom)
            Next
            Dim n As Long = FirstIndex
            Dim Y As Single = FirstY
            Do While Y <= TB.Bottom AndAlso StepY > 0
                If (n Mod HeavyEvery = 0) = DrawHeavyLines Then GR.DrawLine(If(DrawHeavyLines, Heavy, Light), TB.Left, TB.Top + Y, TB.Right, TB.Top + Y)
                n += 1
                Y += StepY
            Loop
        End Using
    End Sub

    Public Sub DrawLinearLines(ByVal StartDepth As Single, ByVal EndDepth As Single, ByVal TB As Rectangle, ByVal DrawHeavyLines As Boolean)
        Dim Unit As Single = CurrentLogDefinition.LogLogicalScale / CurrentLogDefinition.LogScale / 5
        Dim First As Long = CLng(Math.Ceiling(StartDepth / Unit))
        DrawGridLines(TB, (First * Unit - StartDepth) * PixelsperInch / (Unit * 5), PixelsperInch / 5, 5, First, DrawHeavyLines)
    End Sub

    Public Sub DrawRTLinearLines(ByVal StartTime As Date, ByVal EndTime As Date, ByVal TB As Rectangle, ByVal DrawHeavyLines As Boolean)
        Dim StepSec As Double = SecondsperInch / 5
        Dim Sec As Double = StartTime.Subtract(StartTime.Date).TotalSeconds
        Dim First As Long = CLng(Math.Ceiling(Sec / StepSec))
        DrawGridLines(TB, CSng(First * StepSec * PixelsperInch / SecondsperInch), PixelsperInch / 5, 5, First, DrawHeavyLines)
    End Sub

    ''' <summary>White header background with a frame over each track.</summary>
    Public Sub DrawSCPanel1(ByVal GR As Graphics, ByVal HeaderHeight As Integer)
        GR.Clear(Color.White)
        For Each T As LT_LogTrack In CurrentLogDefinition.TracksCollection
            GR.DrawRectangle(Pens.Black, T.TrackBounds.Bounds.X, 0, T.TrackBounds.Bounds.Width - 1, HeaderHeight - 1)
        Next
    End Sub

    ''' <summary>Shades the well path's formations (tblWellpathFormation, Top to Bottom) across Bounds on the shown depth page.</summary>
    Public Sub COLORLOGFORMATIONS(ByVal Log As cntrl_GridTrackControl, ByVal GR As Graphics, ByVal Bounds As Rectangle)
        Dim cx, cy As Single
        Dim s As String = ""
        If Log.GetDeltaDepth(cx, cy, s) = 0 Then Exit Sub
        Dim Shades() As Color = {Color.Khaki, Color.LightSalmon, Color.PaleGreen, Color.LightSteelBlue}
        Dim i As Integer = 0
        For Each R As DataRow In LT_Viewer.frm3D.DataSet_Target.tblWellpathFormation.Rows
            If IsDBNull(R("Top")) OrElse IsDBNull(R("Bottom")) Then Continue For
            Dim Y1 As Single = Bounds.Y + (CSng(R("Top")) - cx) * Bounds.Height / (cy - cx)
            Dim Y2 As Single = Bounds.Y + (CSng(R("Bottom")) - cx) * Bounds.Height / (cy - cx)
            Using Br As New SolidBrush(Color.FromArgb(90, Shades(i Mod Shades.Length)))
                GR.FillRectangle(Br, Bounds.X, Math.Min(Y1, Y2), Bounds.Width, Math.Abs(Y2 - Y1))
            End Using
            i += 1
        Next
    End Sub

    ''' <summary>Shows the overlay as a strip across the log at the mouse and draws the cursor line on it.</summary>
    Private Sub CurrentLogViewPB_MouseMove(sender As Object, e As MouseEventArgs) Handles CurrentLogViewPB.MouseMove
        If MyBMP Is Nothing Then Exit Sub
        If Overlay Is Nothing OrElse Overlay.IsDisposed Then
            Overlay = New LT_LogOverlay
            Overlay.Show(FindForm)
        End If
        Dim P As Point = SC.Panel2.PointToScreen(New Point(0, e.Y + CurrentLogViewPB.Top))
        Overlay.Bounds = New Rectangle(P.X, P.Y - 3, Math.Min(CurrentLogViewPB.Width, SC.Panel2.ClientSize.Width), 7)
        Overlay.Show()
        Using g As Graphics = Overlay.CreateGraphics
            DrawLogRedline(g, Me, New Point(e.X, 3))
        End Using
    End Sub

    Private Sub CurrentLogViewPB_MouseLeave(sender As Object, e As EventArgs) Handles CurrentLogViewPB.MouseLeave
        If Overlay IsNot Nothing Then Overlay.Hide()
    End Sub
End Class
