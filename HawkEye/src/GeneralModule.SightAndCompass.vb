Option Strict Off
Imports System.Drawing.Drawing2D

Partial Module GeneralModule
    ''' <summary>The real-time logger screen (log viewer and channel readouts); Nothing until InitLoggerScreen.</summary>
    Public LoggerScreen As frmLoggerScreen
    Public colWells As New Wells
    ''' <summary>The target frames drawn at the end of the active plan (made by CreateTargetFrames).</summary>
    Public OuterTarWindow_End, InnerTarWindow_End As TrueVision3D.TVMesh
    ''' <summary>Segment meshes of the curves, by station and curve index; ReDimensionSomeArrays grows them.</summary>
    Public StationMesh(1000, 50) As TrueVision3D.TVMesh
    ''' <summary>Curve indexes of the SSES curves shown as projections 11 to 13.</summary>
    Public ID_SSES() As Integer
    ''' <summary>The project's geodetic unit as printed in report headers.</summary>
    Public strGeodeticUnit As String = "US ft"

    ''' <summary>Makes the logger screen for the job's channels; CompanyName titles it.</summary>
    Public Sub InitLoggerScreen(ByVal CompanyName As String)
        Try
            If LoggerScreen IsNot Nothing AndAlso Not LoggerScreen.IsDisposed Then LoggerScreen.Dispose()
            LoggerScreen = New frmLoggerScreen
            LoggerScreen.Text = If(CompanyName = "", "", CompanyName & " - ") & "Real-time log"
            LT_Viewer.LoadingChannels = True
            LoggerScreen.LoadChannels()
            LT_Viewer.LoadingChannels = False
        Catch ex As Exception
            LogException(ex, "InitLoggerScreen", "")
        End Try
    End Sub

    ''' <summary>Sets strGeodeticUnit from the project's geodetic input unit.</summary>
    Public Sub GetStringGeodeticUnit()
        Select Case UCase(Trim(CurProject.InputUnitFromUser))
            Case "USFEET", "US FEET", "USFT", "FTUS" : strGeodeticUnit = "US ft"
            Case "METERS", "METRES", "M" : strGeodeticUnit = "m"
            Case "FEET", "FT", "INTFEET" : strGeodeticUnit = "ft"
            Case Else : strGeodeticUnit = LCase(CurProject.InputUnitFromUser)
        End Select
    End Sub

    ''' <summary>
    ''' Reads project parameter Index (0 company logo, 1 client logo, 2 company on header, 3 paper name,
    ''' 4/5 paper width/height in inches), kept per project in the settings; Value takes Default when none is stored.
    ''' </summary>
    Public Sub GetParameterToField3(ByVal Index As Integer, ByRef Value As Object, ByVal [Default] As Object)
        Dim Key As String = If(CurProject Is Nothing, "0", CStr(CurProject.Project_ID)) & "_" & Index
        Dim s As String = GetSetting(strAppName, "ProjectParameters", Key, "")
        If s = "" Then Value = [Default] : Exit Sub
        Value = If(TypeOf [Default] Is Boolean, CObj(CBool(s)), s)
    End Sub

    ''' <summary>
    ''' Reads a slot's manual magnetics: fields 35 (manual flag) and 36-38 (declination, field strength,
    ''' dip) of its GEOMAGNETICS string, after the geodetic fields 0-34.
    ''' </summary>
    Public Sub GetDataForMagnetic(ByRef isMagManual As Boolean, ByRef MagExtra() As Double, ByVal SlotRow As DataRow)
        isMagManual = False
        MagExtra = Nothing
        If SlotRow Is Nothing OrElse IsDBNull(SlotRow("GEOMAGNETICS")) Then Exit Sub
        Dim p() As String = CStr(SlotRow("GEOMAGNETICS")).Split("|"c)
        If p.Length < 39 Then Exit Sub
        isMagManual = (p(35) = "True")
        MagExtra = {Val(p(36)), Val(p(37)), Val(p(38))}
    End Sub

    ''' <summary>Writes the manual magnetics back into the slot's GEOMAGNETICS string and saves the slot.</summary>
    Public Sub SaveDataForMagnetic(ByVal SlotRow As DataRow, ByVal isMagManual As Boolean, ByVal MagExtra() As Double)
        If SlotRow Is Nothing Then Exit Sub
        Try
            Dim p() As String = If(IsDBNull(SlotRow("GEOMAGNETICS")), "", CStr(SlotRow("GEOMAGNETICS"))).Split("|"c)
            If p.Length < 39 Then ReDim Preserve p(38)
            p(35) = CStr(isMagManual)
            For i As Integer = 0 To 2
                p(36 + i) = If(MagExtra IsNot Nothing AndAlso MagExtra.Length > i, Str(MagExtra(i)).Trim, "")
            Next
            SlotRow("GEOMAGNETICS") = String.Join("|", p)
            Call New Dataset_TargetTableAdapters.SlotsTableAdapter().Update(SlotRow)
        Catch ex As Exception
            LogException(ex, "SaveDataForMagnetic", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills each lease line point's Direction (bearing from the point before, degrees from north),
    ''' Distance, quadrant bearing (Quadrant, Deg, Min, Sec) and Inc, the turn from the segment before.
    ''' A closed line wraps: its first point turns from the last segment.
    ''' </summary>
    Public Sub CalculatePointsProperties(ByVal Closed As Boolean, ByVal Points As DataTable)
        If Not Points.Columns.Contains("Inc") Then Points.Columns.Add("Inc", GetType(Double))
        Dim n As Integer = Points.Rows.Count
        If n = 0 Then Exit Sub
        Dim Dir(n - 1) As Double
        For i As Integer = 0 To n - 1
            Dim r As DataRow = Points.Rows(i)
            If i = 0 Then
                r("Direction") = 0 : r("Distance") = 0
            Else
                Dim dx As Double = r("X Point") - Points.Rows(i - 1)("X Point"), dy As Double = r("Y Point") - Points.Rows(i - 1)("Y Point")
                Dir(i) = (Math.Atan2(dx, dy) * 180 / Math.PI + 360) Mod 360
                r("Direction") = Dir(i)
                r("Distance") = Math.Sqrt(dx * dx + dy * dy)
            End If
            Dim q As Integer = CInt(Math.Floor(Dir(i) / 90)) + 1
            Dim b As Double = If(q = 1, Dir(i), If(q = 2, 180 - Dir(i), If(q = 3, Dir(i) - 180, 360 - Dir(i))))
            r("Quadrant") = q
            r("Deg") = Math.Floor(b)
            r("Min") = Math.Floor((b - Math.Floor(b)) * 60)
            r("Sec") = Math.Round(((b - Math.Floor(b)) * 60 - Math.Floor((b - Math.Floor(b)) * 60)) * 60, 2)
        Next
        For i As Integer = 0 To n - 1
            Dim Turn As Double = 0
            If i >= 2 Then
                Turn = Dir(i) - Dir(i - 1)
            ElseIf i = 1 AndAlso Closed AndAlso n > 2 Then
                Turn = Dir(1) - Dir(n - 1)
            End If
            Turn = ((Turn + 540) Mod 360) - 180
            Points.Rows(i)("Inc") = Math.Round(Turn, 4)
        Next
        If Closed AndAlso n > 1 Then Points.Rows(0)("Inc") = Points.Rows(n - 1)("Inc")
    End Sub

    ''' <summary>
    ''' True when the point is drawn as a straight line, False when it continues an arc: an arc is a run of
    ''' equal turns (PrevInc and CurInc) of more than 0 and under 30 degrees; a larger turn is a corner. The last point of an open line is always a line; Strict
    ''' asks for the two turns to match within 0.01 degree rather than 1.
    ''' </summary>
    Public Function ArcorLine(ByVal Closed As Boolean, ByVal LastPoint As Boolean, ByVal PrevInc As Double, ByVal CurInc As Double, ByVal Strict As Boolean) As Boolean
        If LastPoint AndAlso Not Closed Then Return True
        If Math.Abs(CurInc) < 0.0001 OrElse Math.Abs(CurInc) >= 30 Then Return True
        Return Math.Abs(CurInc - PrevInc) > If(Strict, 0.01, 1)
    End Function

    ''' <summary>
    ''' Draws the sight rings from the "FrmMakeCircle" settings of the work curve (Work) or of the proposal
    ''' ("Pro" keys): rings one size step apart, alternating the two chosen patterns (0/1 the two colours,
    ''' 2/3 the two textures), staggered into sectors or fully circular, each ring labelled on the text back colour.
    ''' </summary>
    Public Sub DrawSight(ByVal e As PaintEventArgs, ByVal Width As Integer, ByVal Work As Boolean)
        Dim k As String = If(Work, "", "Pro")
        Dim Setting = Function(Name As String, Def As String) GetSetting(strAppName, "FrmMakeCircle", Name & k, Def)
        Dim Col = Function(Name As String) If(IsNumeric(Setting(Name, "")), Color.FromArgb(CInt(Setting(Name, ""))), Color.White)
        Dim Pat() As String = Setting("selectPatterns", "0,1").Split(","c)
        Dim Brushes(1) As Brush
        Try
            For j As Integer = 0 To 1
                Dim p As Integer = If(Pat.Length > j AndAlso IsNumeric(Pat(j)), CInt(Pat(j)), j)
                Dim Tex As String = If(p >= 2, Setting("picTex" & (p - 2), ""), "")
                ' As in the sight editor, a texture not set or gone is the default one.
                If p >= 2 AndAlso Not IO.File.Exists(Tex) Then Tex = ApplicationPath & "\Textures\greenbrown.bmp"
                If Tex <> "" AndAlso IO.File.Exists(Tex) Then
                    Brushes(j) = New TextureBrush(Drawing.Image.FromFile(Tex.Replace("\"c, IO.Path.DirectorySeparatorChar)))
                Else
                    Brushes(j) = New SolidBrush(Col("lblColor" & (p Mod 2)))
                End If
            Next
            Dim Size As Double = Val(Setting("optSize", "50"))
            If Size <= 0 Then Size = 50
            Dim Staggered As Boolean = Setting("optStyle", "circular") = "staggered"
            Dim G As Graphics = e.Graphics
            G.SmoothingMode = SmoothingMode.AntiAlias
            Dim Rings As Integer = 10, c As Single = Width / 2.0F, dr As Single = c / Rings
            For r As Integer = Rings To 1 Step -1
                Dim Rect As New RectangleF(c - r * dr, c - r * dr, 2 * r * dr, 2 * r * dr)
                If Staggered Then
                    For s As Integer = 0 To 7
                        G.FillPie(Brushes((r + s) Mod 2), Rect.X, Rect.Y, Rect.Width, Rect.Height, s * 45, 45)
                    Next
                Else
                    G.FillEllipse(Brushes(r Mod 2), Rect)
                End If
            Next
            Using F As New Font("Arial", Math.Max(dr / 3, 6)), Back As New SolidBrush(Col("textBackColor"))
                For r As Integer = 1 To Rings
                    Dim t As String = Format(r * Size, "0")
                    Dim sz As SizeF = G.MeasureString(t, F)
                    Dim p As New PointF(c + r * dr - sz.Width - 2, c - sz.Height / 2)
                    G.FillRectangle(Back, p.X, p.Y, sz.Width, sz.Height)
                    G.DrawString(t, F, Drawing.Brushes.Black, p)
                Next
            End Using
        Catch ex As Exception
            LogException(ex, "DrawSight", "")
        Finally
            For Each b As Brush In Brushes
                If b IsNot Nothing Then b.Dispose()
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Draws a compass rose Width across: ticks every 5 degrees, numbers every 30, the cardinal letters and
    ''' the north reference (strNorthRef) under N.
    ''' </summary>
    Public Sub DrawCompass(ByVal e As PaintEventArgs, ByVal Width As Integer)
        Dim G As Graphics = e.Graphics
        G.SmoothingMode = SmoothingMode.AntiAlias
        Dim c As Single = Width / 2.0F, R As Single = c * 0.95F
        G.Clear(Color.White)
        Using P As New Pen(Color.Black, Math.Max(Width / 400.0F, 1)), F As New Font("Arial", Math.Max(Width / 40.0F, 6), FontStyle.Bold)
            G.DrawEllipse(P, c - R, c - R, 2 * R, 2 * R)
            For a As Integer = 0 To 355 Step 5
                Dim rad As Double = a * Math.PI / 180
                Dim L As Single = If(a Mod 30 = 0, 0.1F, 0.05F) * R
                G.DrawLine(P, CSng(c + R * Math.Sin(rad)), CSng(c - R * Math.Cos(rad)), CSng(c + (R - L) * Math.Sin(rad)), CSng(c - (R - L) * Math.Cos(rad)))
                If a Mod 30 = 0 Then
                    Dim t As String = If(a Mod 90 = 0, "NESW".Substring(a \ 90, 1), CStr(a))
                    Dim sz As SizeF = G.MeasureString(t, F)
                    Dim rr As Single = R * 0.8F
                    G.DrawString(t, F, If(a = 0, Brushes.Red, Brushes.Black), CSng(c + rr * Math.Sin(rad) - sz.Width / 2), CSng(c - rr * Math.Cos(rad) - sz.Height / 2))
                End If
            Next
            Dim n As SizeF = G.MeasureString(strNorthRef, F)
            G.DrawString(strNorthRef, F, Brushes.Red, c - n.Width / 2, c - R * 0.6F)
        End Using
    End Sub
End Module
