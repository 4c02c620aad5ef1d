Option Strict Off
Imports System.IO
Imports System.Data.SqlClient
Imports Surveys

''' <summary>
''' The program's global state and the helpers every form shares: the loaded curves, the current
''' curve indexes, the viewer mode, the connection strings, logging, timing, files and dialogs.
''' </summary>
Public Module GeneralModule

#Region "Program, paths and connections"
    Public strAppName As String = "HawkEye"
    Public strProgramName As String = "HawkEye"
    Public ApplicationPath As String = Application.StartupPath
    Public DriveName As String = Path.GetPathRoot(ApplicationPath)

    ''' <summary>A path written for Windows ("C:\HawkEye\...") as this machine names it: on Mono the drive is the program's (/) and \ is /.</summary>
    Public Function LocalPath(ByVal WinPath As String) As String
        If Path.DirectorySeparatorChar = "\"c OrElse WinPath Is Nothing Then Return WinPath
        If WinPath Like "[A-Za-z]:\*" Then WinPath = DriveName & WinPath.Substring(3)
        Return WinPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function
    ''' <summary>Viewer mode (a TypeUsage), read from the command line when the module is first used.</summary>
    Public intViewer As Integer = ViewerFromCommandLine(Environment.GetCommandLineArgs)
    Public ThisHawkeye As TypeHawkeye = TypeHawkeye.Field
    Public User As New UserRights
    Public DebugMode As Boolean = Debugger.IsAttached
    Public ShowException As Boolean = Debugger.IsAttached
    ''' <summary>Prefix of a LocalDB connection string (the setting holds its server and sign-in part); the caller appends the .mdf path.</summary>
    Public strSQLLocalDB As String = GetSetting(strAppName, "Database", "LocalDB", "Data Source=(LocalDB)\MSSQLLocalDB;Integrated Security=True") & ";Connect Timeout=30;AttachDbFilename="
    ''' <summary>Prefix of an ODBC connection string to an Access file; the caller appends the path.</summary>
    Public connToWS2 As String = "Driver={Microsoft Access Driver (*.mdb)};Dbq="
    Public ConnectString As String = ""
    Public RTConnect As String = ""
    Public HawkEyeFilePath As String = ""
    Public WorkingRTFile As String = ""
    Public DefaultRTPath As String = Path.Combine(ApplicationPath, "Database", "Standard.hawkeye")
    Public Winsurv2FilePath As String = ""
    Public strMagFile As String = ""
    Public CompanyLogoFilename As String = ""
    Public ClientLogoFilename As String = ""
    Public strNewJobID As String = "<New Job>"
    Public strCreateNewJobID As String = "<Create New Job>"
    Public strWayPointName As String = "WAYPOINT3D"
#End Region

#Region "RT / NAV login"
    Public UserID As String = ""
    Public UserPS As String = ""
    Public RT_CustomerID As Integer = -1
    Public RT_CustomerName As String = ""
    Public RT_UserRole As String = ""
    Public MachineName As String = ""
    Public UseLocalServer_RT As Boolean
    Public UseGZipToCompress As Boolean = True
    Public ReadOPCData As Boolean
    Public IsPlaybackMode As Boolean
    Public UpdateDDInterface As Boolean
    Public UpdateDrillerInterface As Boolean
    Public RunDemoHawkEyeNAV As Boolean
    Public ArrDemo() As String
    Public IndDemoNAV As Integer
    Public Wits0() As String
    Public WellDemoTime As Date
    Public startDateTimeForLocalServer As Date = Now
    Public StartTime As Date = Now
    Public ThreadForceReload As System.Threading.Thread
    Public RunGetSlidings As Boolean = True
    Public HaveValidWFCurveData As Boolean
    Public GetSurveysAnalysisForOPCData As Boolean
    Public GetTieInFromOPCTest As Boolean
    Public SimulatorRunning As Boolean
    Public OPC_OnBottom As Boolean
    Public fuzzyValueOnBottom As Double = 0.328
    Public Latency As Double = 3
    Public KeyID As Integer
    Public objWells As WITSML_1_3_1_1.obj_wells
    Public Overlay As LT_LogOverlay
    Public NumBitmaps As Integer
#End Region

#Region "Curves"
    Public CurXSurveys As New XSurvs
    Public curXProjections As New XSurvs
    Public curXCasings As New XSurvs
    Public ClassProjection As New clsProjection
    Public xScratchcurve As New XSurv
    Public TargetCurve As XSurv
    Public DrillCurve As XSurv
    Public VirtualCurve As XSurv
    Public CustomProjCurve As New XSurv
    ' The SurveyIDs of the work, proposal and current curves, held as text: CurXSurveys(indexWorkCurve) finds the curve by its key.
    Public indexWorkCurve As String = "-1"
    Public indexProposalCurve As String = "-1"
    Public indexCurrentCurve As String = "-1"
    Public CurContextCurve As Integer = -1
    Public curIndexCurveType As Integer
    Public indexCurveTypeInDataGrid As Integer
    Public IndexOfLookAtProjection As Integer
    Public curTurnOnProjection As Integer
    Public IndTarget As Integer = -1
    Public selectedNode As Xceed.SmartUI.Controls.TreeView.Node
    Public currentMD As Double
    Public CurveOpenArray() As String = {}
    Public strWellIDs As String = ""
    Public MaxNoCurves As Integer = 50
    Public DefaultSurveyTool As String = "MWD"
    Public NAV_WellIDHasChange As Integer = -1
    Public CurveChangeBySomeOne As Boolean
    Public blnDeletingRows As Boolean
    Public blnForm3DLoading As Boolean = True
    ''' <summary>Field mode (projections drawn in the scene and on the charts) until EnableWellPlanningControls switches to well planning.</summary>
    Public blnFieldMode As Boolean = True
    Public CallingFromProjectWard As Boolean
    Public NewFieldID As Integer
    Public ParentWellID As Object
    Public LithologySender As String = ""
    Public IsFromTargetList As Boolean
    Public ManyHardLinesTable As DataTable
    Public intManyHardLineOffset As Integer = -1
#End Region

#Region "Units and display"
    ''' <summary>Set by ActivateRenderTV; the main timer renders the 3D view once and clears it.</summary>
    Public blnActivateRenderTV As Boolean
    ''' <summary>True when lengths are in feet, False in metres.</summary>
    Public LENUNIT As Boolean = True
    Public strDegPerLen As String = Chr(176) & "/100 Ft"
    Public SwitchSubsea As Boolean
    Public intSubsea As Integer = 1
    Public blnSubseaLith As Boolean = True
    Public Sigma2D As Double = 2
    Public maxDistProximity As Double = 2000
    Public minCriticality As Integer = 1
    Public blnCalculateProximity As Boolean
    Public blnCasingOn As Boolean
    Public blnShowInfoFlag As Boolean = True
    Public StrInfoFontName As String = "Arial"
    Public sngInfoFontSize As Single = 10
    Public intInfoFontColor As Integer = Color.Black.ToArgb
    Public ShowDirectionalCompass As Boolean = True
    Public ShowTCOn3D As Boolean
    Public WellTranslucency As Double = 1
    Public strChartsSettings As String = ""
    Public MagnetictoHighSide As Single = 5
    Public blnLessThanMagnetic As Boolean
    Public sngRadius As Single = 200
    Public sngAngle As Single = 0.85
    Public sngVerAngle As Single = -1.32
    Public MarginLeft As Integer = 50
    Public PictureScale As Single = 1
    Public CompanyOnHeader As Boolean = True
    Public MyParentForm As String = ""
    Public outString As String = ""
    Public dblPicNS As Double
    Public dblPicEW As Double
    Public dblPicAbsoluteTVD As Double
    Public dblPicWidth As Double
    Public dblPicHeight As Double
    Public dblPicDirection As Double
    Public EllMajor3D As Double
    Public EllMinor3D As Double
    Public EllDepth3D As Double
    Public EllRot3D As Double
    Public EllTilt3D As Double
    Public blnUseTexture As Boolean
    ''' <summary>Per multi-nudge projection: (i, 0) its colour (ARGB), (i, 1) its 3D material.</summary>
    Public arrMultiNudgeColor(,) As Integer
    Public CalculateTRS As Boolean
#End Region

#Region "NAV: virtual curve, motor yield, drilling"
    ''' <summary>The virtual survey history: QuickSurveyCalculator's list, under the name the NAV code also uses.</summary>
    Public Property HistoryVirtSurveys As List(Of clsQuickSurvey)
        Get
            Return QuickSurveyCalculator.HistoryVirtSurveys
        End Get
        Set(ByVal value As List(Of clsQuickSurvey))
            QuickSurveyCalculator.HistoryVirtSurveys = value
        End Set
    End Property
    ' The NAV data points are kept in buckets of 100 ft, so a course between surveys lies in its start and end buckets.
    Public DepthInterval_NavDataPoints As Integer = 100
    Public curNavHoleDepth As Double = -9999.95
    Public curNAVMotorYield As Double
    Public curNAVTFBias As Double
    Public curNAVBR As Double
    Public curNAVWR As Double
    Public PreviousGoodMY As Double
    Public MaxMotorYield As Double = 20
    Public PertSlideToTotal As Double = 0.1
    Public curRS_Yield As Double
    Public curRSTF_VC As Double
    Public curRS_NoOfLastSurveys As Integer
    Public IsRSS As Boolean
    Public MaxDepthOfVC As Double = 999999
    Public MaxLengthVC As Double = 500
    Public intDrillMode As Integer
    Public InCurrentTF As Double
    Public UsingMagneticTF As Boolean
    Public Rec7_MD As Double
    Public Rec7_Inc As Double
    Public Rec7_Azm As Double
    Public PressOnBottom As Single = -9999.25
    Public PressOffBottom As Single = -9999.25
    Public HasNewSetPoint As Boolean
    Public JustAddedSurvey As Boolean
    Public NeedAddVirtPt As Boolean
    Public NeedRefreshMotorYieldGrid As Boolean
    Public LoadedVirtualCurve As Boolean
    Public DoneToLoadVirtualPts As Boolean
    Public CheckingNAVDataPts As Boolean
    Public HadTieInForVirtualSurveys As Boolean
    Public ProcessingTieInNAV As Boolean
    Public Processing3DSlideRT As Boolean
    Public BackboneandDrillCurveMessage As String = ""
    Public VirtMD As Double
    Public VirtInc As Double
    Public VirtAzm As Double
    Public VirtBHA As Object = 0
    Public VirtToolType As String = ""
    Public VirtFlowrate As Double
    Public VirtROP As Double
    Public VirtWOB As Double
    Public VirtRPM As Double
    Public VirtTorque As Double
    Public VirtSPP As Double
    Public VirtDiffPress As Double
    Public VirtHookload As Double
    Public VC_AverageRPM As Double
    Public VC_AverageTorque As Double
    Public VC_AverageROP As Double
    Public VC_intLastMode As Integer
    Public VC_PreAvgRotRPM As Double
    Public VC_PreAvgRotTorque As Double
    Public VC_PreAvgRotROP As Double
    Public VC_PreAvgSlideRPM As Double
    Public VC_PreAvgSlideTorque As Double
    Public VC_PreAvgSlideROP As Double
    Public VC_DeltaHLConnection As Double
    Public VC_DeltaHLRotToSlide As Double
#End Region

#Region "Viewer mode"
    ''' <summary>
    ''' The mode the program was started in: "/RT" (or "-RT") on the command line starts HawkEye RT,
    ''' "/NAV" HawkEye NAV; without either it is the desktop planner (Field).
    ''' </summary>
    Public Function ViewerFromCommandLine(ByVal Args() As String) As Integer
        ViewerFromCommandLine = TypeUsage.Field
        For Each a As String In Args.Skip(1)
            Select Case a.Trim.TrimStart("/"c, "-"c).ToUpper
                Case "RT" : ViewerFromCommandLine = TypeUsage.RTViewer
                Case "NAV" : ViewerFromCommandLine = TypeUsage.NAV
            End Select
        Next
    End Function
#End Region

#Region "Log and timing"
    ''' <summary>Appends the exception, with the caller's notes, to HawkEye_Exceptions.log beside the program.</summary>
    Public Sub LogException(ByVal ex As Exception, Optional ByVal Info As String = "", Optional ByVal Info2 As String = "")
        Try
            Dim st As New StackTrace(ex, False)
            Dim where As String = If(st.FrameCount > 0 AndAlso st.GetFrame(0).GetMethod IsNot Nothing, st.GetFrame(0).GetMethod.Name, "")
            File.AppendAllText(Path.Combine(ApplicationPath, "HawkEye_Exceptions.log"),
                               Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & where & vbTab & ex.Message & vbTab & Info & vbTab & Info2 & vbCrLf & ex.StackTrace & vbCrLf)
        Catch
        End Try
    End Sub

    ''' <summary>Adds the milliseconds since dtStart, labelled with strName, as a line of strOut, and restarts dtStart.</summary>
    Public Sub GetInterval(ByVal strName As String, ByRef dtStart As Date, ByRef strOut As String)
        Dim dtNow As Date = Now
        strOut &= strName & ": " & Format(dtNow.Subtract(dtStart).TotalMilliseconds, "0") & " ms" & vbCrLf
        dtStart = dtNow
    End Sub

    ''' <summary>Writes the time elapsed since dtStart, labelled with strName, to the debug output.</summary>
    Public Function GetTimeSpan(ByVal dtStart As Date, ByVal strName As String) As TimeSpan
        GetTimeSpan = Now.Subtract(dtStart)
        Debug.WriteLine(strName & ": " & Format(GetTimeSpan.TotalMilliseconds, "0") & " ms")
    End Function

    Public Sub ReleaseMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
#End Region

#Region "SQL"
    ''' <summary>Opens the connection unless it is open already; False when it can't be opened.</summary>
    Public Function OpenSQL_Connection(ByVal con As IDbConnection) As Boolean
        Try
            If con.State <> ConnectionState.Open Then con.Open()
            Return True
        Catch ex As Exception
            LogException(ex, "OpenSQL_Connection", "")
            Return False
        End Try
    End Function

    Public Sub CloseSQL_Connection(ByVal con As IDbConnection)
        Try
            If con IsNot Nothing AndAlso con.State <> ConnectionState.Closed Then con.Close()
        Catch ex As Exception
            LogException(ex, "CloseSQL_Connection", "")
        End Try
    End Sub

    ''' <summary>Detaches a LocalDB database attached from the .mdf file, so the file can be replaced.</summary>
    Public Function DetachDatabase(ByVal MdfFilePath As String) As Boolean
        Dim master As String = strSQLLocalDB.Replace("AttachDbFilename=", "Initial Catalog=master;")
        Using con As New SqlConnection(master)
            Try
                con.Open()
                Dim dbName As Object
                Using cmd As New SqlCommand("SELECT DB_NAME(database_id) FROM sys.master_files WHERE physical_name = @path", con)
                    cmd.Parameters.AddWithValue("@path", Path.GetFullPath(MdfFilePath))
                    dbName = cmd.ExecuteScalar()
                End Using
                If dbName Is Nothing OrElse IsDBNull(dbName) Then Return True
                Using cmd As New SqlCommand("EXEC sp_detach_db @dbname = @db", con)
                    cmd.Parameters.AddWithValue("@db", CStr(dbName))
                    cmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As Exception
                LogException(ex, "DetachDatabase: " & MdfFilePath, "")
                Return False
            End Try
        End Using
    End Function

    ''' <summary>The BHA numbers of a job in the open project file, ascending and comma-separated ("" when it has none).</summary>
    Public Function GetListBHANo(ByVal JobNo As String) As String
        Dim list As New List(Of String)
        Using con As New SqlConnection(ConnectString)
            Try
                con.Open()
                Using cmd As New SqlCommand("SELECT DISTINCT [BHA #] FROM tblBHAINFO WHERE [job no id] = @job AND [BHA #] IS NOT NULL ORDER BY [BHA #]", con)
                    cmd.Parameters.AddWithValue("@job", If(JobNo, ""))
                    Using rdr As SqlDataReader = cmd.ExecuteReader
                        While rdr.Read
                            list.Add(CStr(rdr(0)))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                LogException(ex, "GetListBHANo " & JobNo, "")
            End Try
        End Using
        Return String.Join(",", list)
    End Function

    ''' <summary>Doubles the single quotes of a text put into SQL or a delimited list.</summary>
    Public Function InsertDelimeter(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Return Text.Replace("'", "''")
    End Function
#End Region

#Region "Files and dialogs"
    Public Function ReadFile(ByVal FilePath As String) As String
        If Not File.Exists(FilePath) Then Return ""
        Return File.ReadAllText(FilePath)
    End Function

    ''' <summary>The lines of a text file, or Nothing when it can't be read.</summary>
    Public Function ReadTextFile(ByVal FilePath As String) As String()
        Try
            If File.Exists(FilePath) Then Return File.ReadAllLines(FilePath)
        Catch ex As Exception
            LogException(ex, "ReadTextFile: " & FilePath, "")
        End Try
        Return Nothing
    End Function

    Public Sub WriteTextToAFile(ByVal FilePath As String, ByVal Text As String)
        FilePath = LocalPath(FilePath)
        Try
            Dim dir As String = Path.GetDirectoryName(FilePath)
            If dir <> "" AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            File.WriteAllText(FilePath, Text)
        Catch ex As Exception
            LogException(ex, "WriteTextToAFile: " & FilePath, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads lines up to a marker line starting with "~" (a report template's "~L" and "~C") and returns them joined;
    ''' "-999" when the text ends without one.
    ''' </summary>
    Public Function ReadToTild(ByVal Reader As TextReader) As String
        Dim lines As New List(Of String)
        Dim line As String = Reader.ReadLine
        Do While line IsNot Nothing AndAlso Not line.StartsWith("~")
            lines.Add(line)
            line = Reader.ReadLine
        Loop
        Return If(line Is Nothing, "-999", String.Join(vbCrLf, lines))
    End Function

    ''' <summary>
    ''' Adds Item to a delimited list (blnAdd) when it is not in it yet, or takes it out. Item carries
    ''' the delimiter at both ends, so a list "`a`b`" holds "`a`" and "`b`".
    ''' </summary>
    Public Sub SearchAndAdd(ByRef List As String, ByVal Item As String, ByVal blnAdd As Boolean, Optional ByVal Delimiter As Char = "`"c)
        If List Is Nothing Then List = ""
        If blnAdd Then
            If List.Contains(Item) Then Return
            List = If(List.EndsWith(Delimiter), List & Item.TrimStart(Delimiter), List & Item)
        Else
            List = List.Replace(Item, Delimiter)
            If List = Delimiter Then List = ""
        End If
    End Sub

    ''' <summary>
    ''' Asks for a file to open. The folder starts at InitDir (blnUseInitDir) or at the one kept in
    ''' the settings under Section/Key, which blnSaveFolder updates with the chosen file.
    ''' </summary>
    Public Function OpenDialog(ByVal blnUseInitDir As Boolean, ByVal blnRestoreDir As Boolean, ByVal InitDir As String, ByVal FileName As String,
                               ByVal Filter As String, ByVal FilterIndex As Integer, ByVal Title As String, ByVal blnSaveFolder As Boolean,
                               ByVal Section As String, ByVal Key As String) As String
        Using dlg As New OpenFileDialog
            dlg.Filter = Filter
            If FilterIndex > 0 Then dlg.FilterIndex = FilterIndex
            dlg.Title = Title
            dlg.RestoreDirectory = blnRestoreDir
            dlg.FileName = Path.GetFileName(FileName)
            Dim kept As String = GetSetting(strAppName, Section, Key, "")
            dlg.InitialDirectory = If(blnUseInitDir, InitDir, If(kept <> "", Path.GetDirectoryName(kept), ""))
            If dlg.ShowDialog <> DialogResult.OK Then Return ""
            If blnSaveFolder Then SaveSetting(strAppName, Section, Key, dlg.FileName)
            Return dlg.FileName
        End Using
    End Function

    ''' <summary>Asks for a file name to save under, with Extension; the folder is kept in the settings under Section/Key.</summary>
    Public Function SaveDialog(ByVal Extension As String, ByVal Section As String, ByVal Key As String, ByVal FileName As String,
                               ByVal blnOverwritePrompt As Boolean, ByVal blnSaveFolder As Boolean, ByVal InitDir As String, ByVal Title As String) As String
        Using dlg As New SaveFileDialog
            Dim ext As String = Extension.TrimStart("."c)
            dlg.Filter = ext & " File (*." & ext & ")|*." & ext
            dlg.DefaultExt = ext
            dlg.AddExtension = True
            dlg.OverwritePrompt = blnOverwritePrompt
            dlg.Title = Title
            dlg.FileName = FileName
            Dim kept As String = GetSetting(strAppName, Section, Key, "")
            dlg.InitialDirectory = If(InitDir <> "", InitDir, If(kept <> "", Path.GetDirectoryName(kept), ""))
            If dlg.ShowDialog <> DialogResult.OK Then Return ""
            ' Mono adds only the last part of a two-part extension such as "HawkEye.mdf".
            Dim name As String = dlg.FileName
            If Not name.EndsWith("." & ext, StringComparison.OrdinalIgnoreCase) Then
                If name.EndsWith(Path.GetExtension("." & ext), StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - Path.GetExtension("." & ext).Length)
                name &= "." & ext
            End If
            If blnSaveFolder Then SaveSetting(strAppName, Section, Key, name)
            Return name
        End Using
    End Function
#End Region

#Region "Small helpers"
    ''' <summary>The LAS files of the real-time log: the time log and the depth log.</summary>
    Public Enum FileIndex
        CurrentLogndx = 0
        CurrentDepthndx = 1
    End Enum

    ''' <summary>The north of the compass sight being drawn: "TN" (true) or "GN" (grid).</summary>
    Public strNorthRef As String = "GN"

    ''' <summary>Saves what the compass picture shows as SightImages\CompassSight&lt;strNorthRef&gt;.bmp beside the program.</summary>
    Public Sub SavePicCompass(ByVal Pic As PictureBox)
        Try
            Dim dir As String = Path.Combine(ApplicationPath, "SightImages")
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Using bmp As New Bitmap(Math.Max(Pic.Width, 1), Math.Max(Pic.Height, 1))
                Pic.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                bmp.Save(Path.Combine(dir, "CompassSight" & strNorthRef & ".bmp"), Imaging.ImageFormat.Bmp)
            End Using
        Catch ex As Exception
            LogException(ex, "SavePicCompass", "")
        End Try
    End Sub

    ''' <summary>Asks the main timer to render the 3D view on its next tick.</summary>
    Public Sub ActivateRenderTV()
        blnActivateRenderTV = True
    End Sub

    ''' <summary>
    ''' The azimuth of a quadrant bearing: quadrant 1 NE, 2 SE, 3 SW, 4 NW, and the angle from north
    ''' or south in degrees, minutes and seconds.
    ''' </summary>
    Public Function GetDirectionFromQuadDMS(ByVal Quadrant As Short, ByVal Deg As Integer, ByVal Min As Integer, ByVal Sec As Double) As Double
        Dim a As Double = Deg + Min / 60.0 + Sec / 3600.0
        Select Case Quadrant
            Case 2 : Return 180 - a
            Case 3 : Return 180 + a
            Case 4 : Return 360 - a
            Case Else : Return a
        End Select
    End Function

    ''' <summary>
    ''' Undoes CompressData: a Base64 text of GZip data back to the text. Text that is not compressed
    ''' (XML) comes back as it is.
    ''' </summary>
    Public Function DeCompressData(ByVal Data As String, Optional ByVal blnLogError As Boolean = True) As String
        If String.IsNullOrEmpty(Data) OrElse Data.TrimStart.StartsWith("<") Then Return Data
        Try
            Using msi As New MemoryStream(Convert.FromBase64String(Data)), gs As New Compression.GZipStream(msi, Compression.CompressionMode.Decompress), sr As New StreamReader(gs, System.Text.Encoding.UTF8)
                Return sr.ReadToEnd
            End Using
        Catch ex As Exception
            If blnLogError Then LogException(ex, "DeCompressData", "")
            Return Data
        End Try
    End Function
    Public Function Toggle(ByRef Value As Boolean) As Boolean
        Value = Not Value
        Return Value
    End Function

    ''' <summary>Brings an angle into 0 to 360 degrees.</summary>
    Public Sub NormalizeAzm(ByRef Azm As Double)
        Azm = Azm Mod 360
        If Azm < 0 Then Azm += 360
    End Sub

    Public Function FeetorMeters() As String
        Return If(LENUNIT, "ft", "m")
    End Function

    ''' <summary>The course length of the dog-leg severity: 100 ft, or the project's interval in metres (30 by default).</summary>
    Public Function Whatunit() As Double
        If LENUNIT Then Return 100
        If CurProject Is Nothing OrElse CurProject.DLSLengthInteval <= 0 Then Return 30
        Return CurProject.DLSLengthInteval
    End Function
#End Region

End Module
