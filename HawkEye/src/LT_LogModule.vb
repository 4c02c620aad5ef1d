Imports System.Drawing.Drawing2D

''' <summary>
''' State and helpers of the real-time log viewer: the job's log files (WF), the template and file shown,
''' the earliest sample time of the loaded day, and drawing helpers shared by the tracks.
''' </summary>
Public Module LT_LogModule
    Public CurrentLASProject As New LT_LASProject
    ''' <summary>Index in WF of the file shown: 0 time log, 1 surface depth log, 2 LWD depth log, 4 second time log.</summary>
    Public currentfilepntr As Integer
    Public LOG_TEMPLATE As RT_Template
    Public CurrentLogListPntr As Integer
    Public CurrentLOG As LT_LogDefinition
    Public Min_RTDateTime As Date = Today
    Public PrinterMode As Boolean
    Public frmHydraulicsLoading As Boolean
    Public HeaderBMP As Bitmap
    Public TitleHdrBMP As Bitmap
    Public CurrentLogWidth As Integer = 1

    ''' <summary>The job's log files, the same list as CurrentLASProject.ProjectDataFiles.</summary>
    Public ReadOnly Property WF As List(Of LT_LASFile)
        Get
            Return CurrentLASProject.ProjectDataFiles
        End Get
    End Property

    Public Sub SetGraphics(ByVal g As Graphics)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        g.PixelOffsetMode = PixelOffsetMode.HighQuality
    End Sub

    Public Sub SwitchNumbers(ByRef A As Single, ByRef B As Single)
        Dim T As Single = A
        A = B
        B = T
    End Sub

    ''' <summary>The log scale values 1, 2, 3 ... 9 times a power of ten from LeftVal up to RightVal.</summary>
    Public Function GETLVA(ByVal LeftVal As Double, ByVal RightVal As Double) As Single()
        Dim L As New List(Of Single)
        Dim Dec As Double = 10 ^ Math.Floor(Math.Log10(LeftVal))
        Do While Dec <= RightVal
            For m As Integer = 1 To 9
                If m * Dec > RightVal * 1.0000001 Then Exit For
                If m * Dec >= LeftVal * 0.9999999 Then L.Add(CSng(m * Dec))
            Next
            Dec *= 10
        Loop
        Return L.ToArray
    End Function

    ''' <summary>Fills Bounds with a gradient through the five colours at Positions; Frame outlines it.</summary>
    Public Sub Shineit(ByVal Frame As Boolean, ByVal GR As Graphics, ByVal Bounds As Rectangle, ByVal C1 As Color, ByVal C2 As Color, ByVal C3 As Color, ByVal C4 As Color, ByVal C5 As Color, ByVal Positions() As Single, ByVal Mode As LinearGradientMode)
        If Bounds.Width <= 0 OrElse Bounds.Height <= 0 Then Exit Sub
        Using Br As New LinearGradientBrush(Bounds, C1, C5, Mode)
            Br.InterpolationColors = New ColorBlend With {.Colors = {C1, C2, C3, C4, C5}, .Positions = Positions}
            GR.FillRectangle(Br, Bounds)
        End Using
        If Frame Then GR.DrawRectangle(Pens.Black, Bounds)
    End Sub

    ''' <summary>
    ''' Loads the file that Mode names ("Time", "Time2", "Depth", "SurfaceDepth") for the log viewer: a time
    ''' log gets the samples of day D, a depth log its whole LWD log; the file's templates get its depth range.
    ''' </summary>
    Public Sub LoadRTDataforDate(ByVal D As Date, ByVal Mode As String)
        Dim Ndx As Integer = Array.IndexOf({"Time", "SurfaceDepth", "Depth", "", "Time2"}, Mode)
        Dim Names() As String = {LT_Viewer.curJob.arrTime, LT_Viewer.curJob.arrSurfDepth, LT_Viewer.curJob.arrDepth, Nothing, LT_Viewer.curJob.arrTime2}(Ndx)
        Do While WF.Count < 5
            WF.Add(New LT_LASFile)
        Loop
        Dim F As LT_LASFile = WF(Ndx)
        Do While F.CurveData.Count <= 200
            F.CurveData.Add(New LT_Curve With {.TrackSettings = New LT_LogTrackSettings})
        Loop
        ' Column k holds the channel Names(Index(k)); a column mapped to no channel (index 0 past the time column) has no name.
        Dim Index() As Integer = {LT_Viewer.arrTimeIndex, LT_Viewer.arrSurfDepthIndex, LT_Viewer.arrDepthIndex, Nothing, LT_Viewer.arrTimeIndex2}(Ndx)
        Dim Renamed As Boolean = False
        If Names IsNot Nothing AndAlso Index IsNot Nothing Then
            For k As Integer = 0 To Math.Min(Index.GetUpperBound(0), 200)
                Dim Name As String = If((k = 0 OrElse Index(k) > 0) AndAlso Index(k) <= Names.GetUpperBound(0), Names(Index(k)), Nothing)
                Renamed = Renamed OrElse F.CurveData(k).Mnemonic <> Name
                F.CurveData(k).TrackSettings.Mnemonic = Name
                F.CurveData(k).Mnemonic = Name
            Next
        End If
        Select Case Mode
            Case "Time", "Time2"
                ' The rows the live loop appended (FillTimeDataForLASFile) after the day file's last row stay.
                Dim Live As List(Of LT_DATAPT)() = F.CurveData.Select(Function(C) C.LASCurveData.ToList).ToArray
                LT_Viewer.ClearDataForLAS_File(F)
                Dim uid As String = If(Mode = "Time", LT_Viewer.curJob.timeloguid, LT_Viewer.curJob.timelog2uid)
                For Each Day As Date In {D.Date, D.Date.AddDays(1)}
                    LT_Viewer.FillDataForDetailsFile_TIME(F, LT_Viewer.GetTimeLogFromFile(Day, uid), -9999.95, -9999.95, D.Date, D.Date, D.Date.AddDays(1))
                Next
                Dim Last As Date = If(F.CurveData(0).LASCurveData.Count > 0, F.CurveData(0).LASCurveData.Last.aqTime, D.Date)
                For k As Integer = 0 To Live.Length - 1
                    F.CurveData(k).LASCurveData.AddRange(Live(k).Where(Function(P) P.aqTime > Last AndAlso P.aqTime <= D.Date.AddDays(1)))
                Next
                Min_RTDateTime = If(F.CurveData(0).LASCurveData.Count > 0, F.CurveData(0).LASCurveData(0).aqTime, D.Date)
                ' As the depth log's fill does: the live loop appends the newer rows to a file that holds rows, or to today's.
                If F.CurveData(0).LASCurveData.Count > 0 OrElse D.Date = Today Then
                    HaveValidWFCurveData = True
                    If Mode = "Time" Then LT_Viewer.frm3D.GetNewestTimeLogForWFCurveData = True Else LT_Viewer.frm3D.GetNewestTimeLogFor2TimeLog = True
                End If
            Case "Depth"
                LT_Viewer.ClearDataForLAS_File(F)
                LT_Viewer.FillDataForDetailsFile_LWD(F, LT_Viewer.CurDepthLog, -9999.95, -9999.95, False)
        End Select
        ' Templates made for other columns (a job's first load makes the viewer before the time log's columns are mapped), or while the
        ' viewer is not shown (a load makes it on the day's file as the load before left it, before its time-log thread rewrites it), are made again for these rows.
        Dim Remake As Boolean = Renamed OrElse Not LoggerScreen.Visible
        If Remake Then F.LogList.Clear()
        Do While F.LogList.Count <= RT_Template.RealtimeTemplate6
            F.LogList.Add(ReadLogTemplate(F, Mode, F.LogList.Count))
        Loop
        If Remake AndAlso HawkeyeLog IsNot Nothing AndAlso HawkeyeLog.CurrentDataFile Is F Then HawkeyeLog.CurrentLogDefinition = F.LogList(CurrentLogListPntr)
        ' A curve of the default templates that had no samples when they were made (the job's load makes them
        ' before the day's log is read) takes its scale from the samples now loaded.
        For Each S As LT_LogTrackSettings In F.LogList.SelectMany(Function(Def) Def.TracksCollection).SelectMany(Function(T) T.LogTrackSettings)
            If S.Leftval = "" AndAlso S.RTLogCurveInfo > 0 AndAlso S.RTLogCurveInfo < F.CurveData.Count Then ScaleToData(S, F.CurveData(S.RTLogCurveInfo))
        Next
        If Not Mode.StartsWith("Time") AndAlso F.CurveData(0).LASCurveData.Count > 0 Then
            For Each Def As LT_LogDefinition In F.LogList
                Def.MinDepth = CSng(F.CurveData(0).LASCurveData.Min(Function(P) P.MD))
                Def.MAXDEPTH = CSng(F.CurveData(0).LASCurveData.Max(Function(P) P.MD))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The job's template Mode & Index (tblLogViewerTemplates), or else an index track and a linear
    ''' track with the file's first named curves.
    ''' </summary>
    Private Function ReadLogTemplate(ByVal F As LT_LASFile, ByVal Mode As String, ByVal Index As Integer) As LT_LogDefinition
        Dim IsTime As Boolean = Mode.StartsWith("Time")
        Dim Def As LT_LogDefinition = Nothing
        If RTConnect <> "" Then Def = ReadTblLogViewerTemplates(Mode & Index)
        If Def IsNot Nothing Then Return Def
        Def = New LT_LogDefinition With {.LogName = "Template" & (Index + 1), .TypeLog = If(IsTime, LT_LogDefinition.Lt_LogType.Time, LT_LogDefinition.Lt_LogType.Depth)}
        Def.TracksCollection.Add(New LT_LogTrack With {.TrackType = If(IsTime, LT_LogTrack.LT_EnumTrackType.Time, LT_LogTrack.LT_EnumTrackType.DepthMD), .Width = 80})
        Dim T As New LT_LogTrack With {.TrackType = LT_LogTrack.LT_EnumTrackType.Linear, .Width = 300}
        Dim Colors() As Color = {Color.Blue, Color.Red, Color.Green, Color.Black}
        For k As Integer = 1 To F.CurveData.Count - 1
            If T.LogTrackSettings.Count = Colors.Length Then Exit For
            If String.IsNullOrEmpty(F.CurveData(k).TrackSettings.Mnemonic) Then Continue For
            Dim C As LT_Curve = F.CurveData(k)
            Dim S As New LT_LogTrackSettings With {.Mnemonic = C.TrackSettings.Mnemonic, .Units = C.Units, .RTLogCurveInfo = k, .CurveColor = Colors(T.LogTrackSettings.Count), .Leftval = ""}
            ScaleToData(S, C)
            T.LogTrackSettings.Add(S)
        Next
        Def.TracksCollection.Add(T)
        Return Def
    End Function

    ''' <summary>
    ''' The curve's scale, the whole numbers around its samples; none (Leftval "") while it has no samples. The
    ''' viewer's header is drawn again at its next paint to show it.
    ''' </summary>
    Private Sub ScaleToData(ByVal S As LT_LogTrackSettings, ByVal C As LT_Curve)
        Dim Vals = C.LASCurveData.Where(Function(P) P.Value <> -999.25).Select(Function(P) P.Value).ToList
        If Vals.Count = 0 Then Exit Sub
        S.Leftval = Format(Math.Floor(Vals.Min), "0")
        S.RightVal = Format(Math.Ceiling(Math.Max(Vals.Max, Vals.Min + 1)), "0")
        If HawkeyeLog IsNot Nothing Then HawkeyeLog.EraseLogHeaderFlag = True
    End Sub
End Module
