' Handles the main 3D form's ribbon buttons for view settings, special tools, error-model (ISCWSA)
' recalculation, ellipsoid display mode and update or download actions. Most handlers read the
' sender's Name or Tag late-bound and pick a Case by string, so a button's Name or Tag must match
' its Case exactly. The command-line panel state is kept in EnableCommand, saved to settings, and
' then applied to the layout by AdjustMainContainer. The field update path gets the newest version
' folder from an FTP listing, reads a pipe-separated settings string that Form123 leaves in the
' shared outString, and gives MyInstaller a deployment manifest URL built from the chosen version.
' Versions are compared as a score of first character times 100000 plus last segment times 100.
Imports Gnostice.Documents
Imports Gnostice.Documents.WinForms
Imports Gnostice.Pdf
Imports Gnostice.Documents.Drawing
Imports System.Diagnostics
Imports System.Deployment
Imports System.Deployment.Application
Imports HawkeyeCommandLine
Imports System.IO
Imports System.Net

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared click handler that picks its action from the sender's Name. Every case runs only its
    ''' own action and then ends.
    ''' </summary>
    Private Sub ViewControls_Click(sender As Object, e As EventArgs) Handles rbCreateAnnotation.Click, rbAutoComments.Click, rbSurveyGrid.Click, rbRemoteView.Click, rb2DSettings.Click, rbClearComments.Click, _
                                                                             rbReset2DLabels.Click
        ' Name is read late-bound, so any sender without a Name member throws here.
        Dim sName As String = sender.name.ToString
        Select Case sName
            Case "rb2DSettings"
                ShowFrmGraphicsProperties()
            Case "rb3DComments"
                ' Toggle returns the flipped flag. The new value is saved under the 3DSpace
                ' section before the comment text visibility is refreshed.
                blnShow3DTextForComments = Toggle(blnShow3DTextForComments)
                SaveSetting(strAppName,
                            "3DSpace",
                            "blnShow3DTextForComments",
                            blnShow3DTextForComments)
                Set3DTextVisibilityForComments(False)
            Case "rbClearComments"
                ' IIf evaluates both branches and gives "work" only when the current curve is the
                ' work curve. Any other current curve counts as "proposal", and that label is used
                ' for both the permission check and the prompt text.
                Dim strCurveType As String = IIf(indexCurrentCurve = indexWorkCurve, "work", "proposal")
                ' The permission check runs before the confirmation, so a user without the right
                ' never sees the prompt.
                Select Case strCurveType
                    Case "work"
                        'Check user's right if he is allowed to delete Work curve's comments
                        If User.WorkClearComments = False Then
                            MessageBox.Show("You don't have permission to delete all comments for this work curve.")
                            Exit Sub
                        End If
                    Case Else
                        'Check user's right if he is allowed to delete proposal curve's comments 
                        If User.PlanClearComments = False Then
                            MessageBox.Show("You don't have permission to delete all comments for this proposal curve.")
                            Exit Sub
                        End If
                End Select

                ' Button2 (No) is the default, so pressing Enter does not delete anything.
                Dim resp As DialogResult = MessageBox.Show("Are you sure you want to delete all comments for this " & strCurveType & " curve?",
                                               "Delete Comments",
                                               MessageBoxButtons.YesNo,
                                               MessageBoxIcon.Question,
                                               MessageBoxDefaultButton.Button2)
                If resp = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' The curve entry is found by its index converted to a string key.
                With CurXSurveys.Item(CStr(indexCurrentCurve))
                    ' The curve is flagged as modified, its comments are cleared from its XSurvey,
                    ' and then ReadAndUpdateSurvey is called with -1 in that order.
                    .IsModified = True
                    ClearComment(indexCurrentCurve, .XSurvey)

                    ReadAndUpdateSurvey(indexCurrentCurve, -1)
                End With

                ' Reloads the current curve's input after the comments are gone.
                GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, indexCurrentCurve, False, True, False, True, False)

            Case "rbAutoComments"
                ProcessAutoComments()
            Case "rbCreateAnnotation"
                ShowAnnotationTextEditor(Nothing, -1, "")
                blnTVDMenuIsClicked = False '4.1.3.2019
            Case "rbReset2DLabels"
                ResetAnnotationsPositions()
            Case "rbGraphicsProp"
                c1Ribbon1.SelectedTab = rbViewTab
            Case "rbRemoteView"
                frmRemoteAdjusters.ShowDialog()
            Case "rbSurveyGrid"
                SaveGridSettings()
                ' The current grid settings are saved before the modal grid manager opens.
                Dim gridManagerForm As New GridManager
                gridManagerForm.ShowDialog()
        End Select ' sName

    End Sub

    ''' <summary>
    ''' The Tag flips between "EnableCommand" and "DisableCommand". A Tag of "EnableCommand" turns
    ''' the command line off and a Tag of "DisableCommand" turns it on. Any other Tag leaves
    ''' EnableCommand unchanged but still saves it and lays out the form again. A null sender does
    ''' nothing.
    ''' </summary>
    Public Sub EnableCommandControl(sender As Object)
        If sender Is Nothing Then Exit Sub
        Select Case sender.tag
            Case "EnableCommand"
                sender.tag = "DisableCommand"
                EnableCommand = False
            Case "DisableCommand"
                sender.tag = "EnableCommand"
                EnableCommand = True
        End Select
        ' The value is saved before the layout change, so a later session starts in the same
        ' state.
        SaveSetting(strAppName, "Form3DSettings", "EnableCommand", EnableCommand)
        AdjustMainContainer()
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' Puts the split container right under the ribbon at full client width. Its height depends on
    ''' whether the command line is shown.
    ''' </summary>
    Public Sub AdjustMainContainer()
        With SplitContainer1
            Dim intTop As Integer = c1Ribbon1.Bottom
            .Top = intTop
            .Left = 0
            .Width = Me.ClientRectangle.Width
            ' Worked example: with the ribbon bottom at 150 and a client height of 900, a hidden
            ' command line gives a height of 750. A visible command line whose Top is 820 gives
            ' 820 - 150 + 4 = 674, which overlaps the command line by 4 pixels.
            If EnableCommand = False Then
                CtrlCOMMANDLINE1.Visible = False
                CtrlCOMMANDLINE1.Dock = DockStyle.None
                .Height = Me.ClientRectangle.Height - intTop
            Else
                CtrlCOMMANDLINE1.Visible = True
                CtrlCOMMANDLINE1.Dock = DockStyle.Bottom
                .Height = CtrlCOMMANDLINE1.Top - intTop + 4
            End If
        End With
    End Sub

    ''' <summary>
    ''' Dispatches on the sender's Tag. Every tool except the command-line toggle first hides the
    ''' compound projection form.
    ''' </summary>
    Private Sub SpecialToolsControls_Click(sender As Object, e As EventArgs) Handles GoogleEarth.Click, ScratchPad.Click,
                                                                                     Interpolation.Click, PresentationPlot.Click,
                                                                                     StructureMgr.Click, TorqueandDrag.Click,
                                                                                     CommandLine.Click
        ' The command-line button's Tag holds its current state, so both state values send it to
        ' EnableCommandControl.
        Select Case sender.tag
            Case "EnableCommand", "DisableCommand"
                EnableCommandControl(sender)
            Case "Google Earth"
                ' The backing field m_frmCompoundProjection is tested instead of the default
                ' instance, because reading frmCompoundProjection through My.Forms would create
                ' the form just to hide it.
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                RunGE()
            Case "Scratch Pad"
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                Try
                    ' DriveName is joined without a separator, so it must end with one, for
                    ' example "C:\". Windows paths are case-insensitive, so "HAWKEYE" here and
                    ' "HawkEye" below point to the same folder.
                    Dim strScratchPadFolder As String = DriveName & "HAWKEYE\Scratch Pad"
                    If Directory.Exists(strScratchPadFolder) = False Then
                        Directory.CreateDirectory(strScratchPadFolder)
                    End If
                    ' When the saved scratch pad file is missing, the template is fetched into the
                    ' Standard folder and copied over ScratchPad1.xlsx. If the template is still
                    ' absent after the fetch, the handler leaves without opening anything.
                    If Not File.Exists(strScratchPad) Then
                        Dim strFileToBeCopied As String = strScratchPadFolder & "\ScratchPad1.xlsx"
                        If Directory.Exists(DriveName & "HawkEye\Scratch Pad\Standard") = False Then Directory.CreateDirectory(DriveName & "HawkEye\Scratch Pad\Standard")
                        CheckAndTaiFile("HawkEye_Download\", DriveName & "HawkEye\Scratch Pad\Standard\", "ScratchPad.xlsx")
                        Dim strFileToBeCopiedFrom = DriveName & "HawkEye\Scratch Pad\Standard\ScratchPad.xlsx"
                        If File.Exists(strFileToBeCopiedFrom) Then
                            File.Copy(strFileToBeCopiedFrom, strFileToBeCopied, True)
                            strScratchPad = strFileToBeCopied
                        Else
                            Exit Sub
                        End If
                    End If

                    ' The path is saved and then opened through the shell with the program
                    ' associated with its file type.
                    SaveSetting(strAppName, "Form3DSettings", "strScratchPad", strScratchPad)
                    Process.Start(strScratchPad)
                Catch ex As Exception
                    ' Failures are only logged, and the user gets no message.
                    LogException(ex, "", "")
                End Try
            Case "Interpolation"
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                Dim f As Interpolate = New Interpolate
                f.ShowDialog()
            Case "Presentation Plot"
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                GoToPlotForm()
            Case "Structure Manager"
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                Dim f As Form = New frmStructure
                f.ShowDialog()
            Case "TorqueAndDrag"
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                ' Hoverover and WellIDTDrag are shared values that are set before CallTDrag runs.
                Hoverover = "TD"
                WellIDTDrag = indexCurrentCurve
                CallTDrag()
        End Select
    End Sub

    ''' <summary>
    ''' Recalculates the error model for every curve by index 1 to Count, refreshes the grids, and
    ''' rebuilds the uncertainty cylinders. blnErrorModelCalculating stays set for the whole run,
    ''' while blnCalculatingISCWSA is set only around the cylinder and ellipsoid build.
    ''' </summary>
    Public Sub RecalculateISCWSA()
        Me.Cursor = Cursors.WaitCursor
        blnErrorModelCalculating = True
        Dim cnt = CurXSurveys.Count
        For S_ID As Integer = 1 To cnt
            CheckISCWSA(CurXSurveys.Item(S_ID).SurveyID)
        Next S_ID
        ' The well grid's Tag is passed late-bound as the curve to fill.
        FillGrids(GridWellData.Tag)
        blnCalculatingISCWSA = True
        MakeISCWSACylinders(-1)
        InitEllipsoidCylinder(curPoint.Surv, 0, 0)
        blnCalculatingISCWSA = False
        Me.Cursor = Cursors.Arrow
        blnErrorModelCalculating = False
        Me.Cursor = Cursors.Default
        ' Redrawing the ellipses is requested only after both calculation flags have been cleared.
        blnRedrawEllipses = True
    End Sub

    ''' <summary>
    ''' Dispatches on the Tag. ActivateRenderTV runs after every case, including a Tag that matches
    ''' nothing.
    ''' </summary>
    Private Sub UncertaintyControls_Click(sender As Object,
                                          e As EventArgs) Handles IPM.Click,
                                                                  RecalculateModel.Click,
                                                                  rbCalcProximity.Click
        Select Case sender.tag
            Case "ISCWSA"
                RecalculateISCWSA()
            Case "IPM"
                If My.Forms.m_frmCompoundProjection IsNot Nothing Then frmCompoundProjection.Visible = False
                Dim f As New SurveyTools
                f.Show()
            Case "CalculateProximity"
                TurnOnProxomity()
                ' Case view 3 relocates the proximity panel with False, and every other view uses
                ' True.
                If CaseView = 3 Then
                    RelocatePnlProximity(False)
                Else
                    RelocatePnlProximity(True)
                End If
        End Select
        ActivateRenderTV()
    End Sub

    Private Sub EllipsoidMode_Click(sender As Object,
                                    e As EventArgs) Handles None.Click,
                                                            Ellipsoid.Click,
                                                            EllipsoidWireCyl.Click,
                                                            WireCylinder.Click,
                                                            EllipSolidCyl.Click,
                                                            EllipSolidWireCyl.Click,
                                                            AllSolidCylinders.Click
        ' The mode comes straight from the button's Tag through implicit conversion, so each
        ' ellipsoid button's Tag must hold a value that converts to intEllipseMode's type.
        intEllipseMode = sender.Tag
        ProcessISCWSAStatusButton(intEllipseMode)
        ActivateRenderTV()
    End Sub

    Public Function GetTheLatestVersion() As String
        Dim strLatestVersion = ""
        Dim ftp1 As FtpWebResponse = Nothing
        Dim ftpStream As Stream = Nothing
        Dim ftpReader As StreamReader = Nothing
        Try
            Dim sURI = "ftp://203.0.113.10/httpdocs/field/Application Files"
            Dim strUserName As String = "<FTP_USER>"
            Dim strPassword As String = "<FTP_PASSWORD>"
            Dim ftp As FtpWebRequest = WebRequest.Create(sURI)
            ftp.Method = WebRequestMethods.Ftp.ListDirectory
            ftp.Credentials = New System.Net.NetworkCredential(strUserName, strPassword)
            ftp1 = ftp.GetResponse
            ftpStream = ftp1.GetResponseStream
            ftpReader = New StreamReader(ftpStream)
            ' The score starts below any real score, so the first matching folder always wins.
            Dim dblVersionNumber As Double = -99999
            While Not ftpReader.EndOfStream
                Dim strValue = ftpReader.ReadLine.ToString
                If strValue.StartsWith("HawkEye_") = True Then
                    Dim intPosition08 = strValue.IndexOf("_")
                    Dim intPosition21 = strValue.LastIndexOf("_")
                    ' Only one character is read after the first underscore, so the major number
                    ' covers 0 to 9.
                    Dim strLength1 = strValue.Substring(intPosition08 + 1, 1)

                    Dim strLength2 = strValue.Substring(intPosition21 + 1, strValue.Length - 1 - intPosition21)
                    Dim dblVersion As Double = 0
                    dblVersion = CDbl(strLength1) * 100000 + CDbl(strLength2) * 100
                    If dblVersion > dblVersionNumber Then
                        dblVersionNumber = dblVersion
                        strLatestVersion = strLength1 & ".0.0." & strLength2
                    End If
                End If
            End While

            Return strLatestVersion
        Catch ex As Exception
            LogException(ex, "", "")
            Return ""
        Finally
            ' Each resource is closed only if it was created before a failure.
            If ftp1 IsNot Nothing Then ftp1.Close()
            If ftpStream IsNot Nothing Then ftpStream.Close()
            If ftpReader IsNot Nothing Then ftpReader.Close()
        End Try
    End Function

    Public Function GetDoubleFromVersion(Version As String) As Double
        Dim dblVersion As Double = 0
        Try
            If Version = "" Then Return 0

            Dim strLength1 = Version.Substring(0, 1)
            Dim intPosition21 = Version.LastIndexOf(".")
            Dim strLength2 = Version.Substring(intPosition21 + 1, Version.Length - 1 - intPosition21)
            dblVersion = CDbl(strLength1) * 100000 + CDbl(strLength2) * 100
            Return dblVersion
        Catch ex As Exception
            LogException(ex, "", "")
            Return dblVersion
        End Try
    End Function

    ''' <summary>
    ''' Runs only for the field viewer when the computer is online, not in debug mode, and the app
    ''' is network-deployed. It decides which version manifest to install and hands it to
    ''' MyInstaller.
    ''' </summary>
    Public Sub CheckVersionUpdate_Field(WhenLoadingHawkEye As Boolean)
        Dim s As Date = Now()
        '4.1.3.2019
        'Get HawkEye_Field version first for clients. 
        'If we couldn't find running version's update then get update in RT
        If intViewer <> TypeUsage.Field Then Return
        If HaveInternet = False Then Return
        If DebugMode Then Return
        If My.Application.IsNetworkDeployed = False Then Return

        Dim F As Form123 = Nothing
        Dim F_you As Form123 = Nothing '4.1.3.2019

        Dim strPresentVersion As String = "" '4.1.3.2019
        Dim strMaxVersionForHawkEyeField As String = ""
        ' Stays True when the settings string has no fourth field.
        Dim blnIgnoreAllNewVersions As Boolean = True
        Dim strURL = "http://www.updates.example/field"
        Dim strLatestVersion = "" '4.1.3.2019
        Try
            '4.1.3.2019 get the latest version
            strLatestVersion = GetTheLatestVersion()
            F = New Form123
            ' Form123 with code 8 reads inputCompanyName and writes its result into the shared
            ' outString. That is why outString is trimmed and read after the dialog closes.
            F.intCode = 8
            inputCompanyName = strCompanyKey
            F.ShowDialog()
            outString = outString.TrimStart
            outString = outString.TrimEnd

            '4.1.3.2019
            If outString = "Nothing" Then
                F.Dispose()
                F = Nothing
                F_you = New Form123
                F_you.intCode = 8
                inputCompanyName = "BRATAFEN"
                F_you.ShowDialog()
                outString = outString.TrimStart
                outString = outString.TrimEnd
            End If

            ' Fields are split on "|". Index 2 is the present version, 3 is the ignore flag, 4 is
            ' the base URL and 5 is the max version, and each is read only if the array reaches
            ' it. Fields 0 and 1 are not read.
            If outString <> "" And outString <> "Nothing" Then
                Dim arrVersions() As String = outString.Split("|")
                Dim intIndexMax As Integer = arrVersions.GetUpperBound(0)
                If intIndexMax >= 2 Then If arrVersions(2) IsNot Nothing Then strPresentVersion = arrVersions(2)
                ' The text is converted implicitly to Boolean, so it must be "True" or "False".
                ' Any other text throws, and the exception is caught below, so nothing is
                ' installed.
                If intIndexMax >= 3 Then If arrVersions(3) IsNot Nothing Then blnIgnoreAllNewVersions = arrVersions(3)
                If intIndexMax >= 4 Then If arrVersions(4) IsNot Nothing Then strURL = arrVersions(4)
                If intIndexMax >= 5 Then If arrVersions(5) IsNot Nothing Then strMaxVersionForHawkEyeField = arrVersions(5)
            End If
            If strPresentVersion = "" Then Exit Sub
            ' "Max" means use the newest FTP folder. If the FTP lookup returned "", the literal
            ' "Max" stays and is parsed as a version below.
            If strMaxVersionForHawkEyeField = "Max" And strLatestVersion <> "" Then
                strMaxVersionForHawkEyeField = strLatestVersion
            End If
            If strMaxVersionForHawkEyeField = "" Then Exit Sub

            Dim aa As New MyInstaller
            aa.HasMaxVersionDefined = Not blnIgnoreAllNewVersions
            aa.whenLoadingHawkEye = WhenLoadingHawkEye
            If blnIgnoreAllNewVersions Then
                '4.1.3.2019 'if we have max version for hawkeye field then download it
                Dim strLength1 = strMaxVersionForHawkEyeField.Substring(0, 1)
                Dim intPosition21 = strMaxVersionForHawkEyeField.LastIndexOf(".")
                Dim strLength2 = strMaxVersionForHawkEyeField.Substring(intPosition21 + 1, strMaxVersionForHawkEyeField.Length - 1 - intPosition21)
                aa.InstallApplication(strURL & "/Application Files/HawkEye_" & strLength1 & "_0_0_" & strLength2 & "/hawkeye.application")
            Else
                '4.1.3.2019 'whether or not Max ver is provided, just get present version to end this
                'if there is no version to be replaced by then end this 
                If strPresentVersion = "" Then
                    aa = Nothing
                    Exit Sub
                End If
                Dim strLength1 = strPresentVersion.Substring(0, 1)
                Dim intPosition21 = strPresentVersion.LastIndexOf(".")
                Dim strLength2 = strPresentVersion.Substring(intPosition21 + 1, strPresentVersion.Length - 1 - intPosition21)
                aa.InstallApplication(strURL & "/Application Files/HawkEye_" & strLength1 & "_0_0_" & strLength2 & "/hawkeye.application")
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "CheckVersionUpdate_Field")
            End If
        Finally
            ' Both lookup dialogs are disposed whether the check succeeds, exits early or fails.
            If F IsNot Nothing Then F.Dispose()
            If F_you IsNot Nothing Then F_you.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every viewer except the field viewer. blnHasMaxVersion is fixed at True here, so it
    ''' always installs from the root manifest with HasMaxVersionDefined set to False. The versioned
    ''' branch would build a folder ending in _3_0_0_31 from strCurrentVersion.
    ''' </summary>
    Public Sub CheckVersionUpdate_RT(WhenLoadingHawkEye As Boolean)
        'checkversionupdate_Field should be run first then this should be run by some condition
        If intViewer = TypeUsage.Field Then Return
        If HaveInternet = False Then Return


        Dim F As Form123 = Nothing
        Dim F_you As Form123 = Nothing '4.1.3.2019

        Dim strCurrentVersion As String = "3.0.0.31"
        Dim blnHasMaxVersion = True
        Dim strURL = "http://www.updates.example/desktop"

        Try
            Dim cc As New MyInstaller
            cc.HasMaxVersionDefined = Not blnHasMaxVersion
            cc.whenLoadingHawkEye = WhenLoadingHawkEye
            If blnHasMaxVersion = True Then
                cc.InstallApplication(strURL & "/eltetra.application")
            Else
                Dim strLength1 = strCurrentVersion.Substring(0, 1)
                Dim intPosition21 = strCurrentVersion.LastIndexOf(".")
                Dim strLength2 = strCurrentVersion.Substring(intPosition21 + 1, strCurrentVersion.Length - 1 - intPosition21)
                cc.InstallApplication(strURL & "/Application Files/ElteTra_" & strLength1 & "_0_0_" & strLength2 & "/eltetra.application")
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If F IsNot Nothing Then F.Dispose() '12.2.3.2019
            If F_you IsNot Nothing Then F_you.Dispose() '12.2.3.2019
        End Try


    End Sub

    Private Sub CheckforUpdates_Click(sender As Object, e As EventArgs) Handles CheckforUpdates.Click
        Try
            ' HaveInternet is read after IsOnline has run. If IsOnline throws, the error is logged
            ' and the check goes on with the current value of HaveInternet.
            IsOnline("www.google.com", "www.microsoft.com", False) '12.2.3.2019
            If HaveInternet = False Then
                MessageBox.Show("No Internet connection right now. Please check for updates later.", "Check For Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
        ' Only the field viewer goes on to the maintenance check after a manual request.
        If intViewer = TypeUsage.Field Then
            CheckMaintenance_Field(True)
        End If
    End Sub

    Private Sub DownloadUSshapeFiles_Click(sender As Object, e As EventArgs) Handles DownloadUSshapeFiles.Click
        CheckAndDownloadShapeFiles() '28.8.3.2018
    End Sub

    Private Sub DownloadFlagsFolder_Click(sender As Object, e As EventArgs) Handles DownloadFlagsFolder.Click
        ' The download is skipped only when both the folder and the sample flag file exist. A
        ' folder without that file is downloaded again.
        If Directory.Exists(DriveName & "HawkEye\Flags") AndAlso File.Exists(DriveName & "HawkEye\Flags\Flag_of_the_United_States.svg") Then
            MessageBox.Show("The folder ""Flags"" already exists in this computer.", "HawkEye", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            DownloadZipFile(DriveName, "HawkEye\Flags", DriveName & "HawkEye", "Flags.zip", "", True)
        End If
    End Sub

    Private Sub ShowHotkeyMap_Click(sender As Object, e As EventArgs) Handles ShowHotKeyMap.Click
        Try
            Dim filename As String = "HotKeyMap.bmp"
            Dim strLocalFolder As String = DriveName & "HawkEye\Images\Startup\"
            Dim strRemoteFolder As String = "HawkEye_Download\Startup\"
            ' The map is fetched if needed, and it is opened only if it exists afterwards.
            CheckAndTaiFile(strRemoteFolder, strLocalFolder, filename)
            Dim strLink As String = strLocalFolder & "HotKeyMap.bmp"
            If File.Exists(strLink) Then
                Process.Start(strLink)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a newer hotkey map when the mouse enters the button, before any click. The stored
    ''' version defaults to 2. For example, a stored 2 and a settings value of "3" trigger the
    ''' download. The stored version is saved only after a successful download, so a failed one is
    ''' tried again on the next hover.
    ''' </summary>
    Private Sub ShowHotkeyMap_MouseEnter(sender As Object, e As EventArgs) Handles ShowHotKeyMap.MouseEnter
        Dim filename As String = "HotKeyMap.bmp"
        Dim strPresentVersion As String = CStr(CInt(GetSetting(strAppName, "HotKeyMap", "HotKeyMapVersion", 2)))
        Dim strVersion As String = My.Settings.HotKeyMapVersion
        If Val(strVersion) > Val(strPresentVersion) Then
            Try
                Dim blnDownloaded As Boolean = False
                blnDownloaded = GiveMsg.DownloadFile("HawkEye_Download\Startup\", DriveName & "HawkEye\Images\Startup\", filename)
                If blnDownloaded Then
                    SaveSetting(strAppName, "HotKeyMap", "HotKeyMapVersion", strVersion)
                End If
            Catch ex As Exception
                LogException(ex, "", "")
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Opens a local guide, first downloading it with the user's consent if it is missing. A slow
    ''' connection, below MinimumSpeed, or a No answer leaves silently.
    ''' </summary>
    Private Sub CheckAndDownloadDocuments(strTitle As String, strFileName As String, strRemoteLink As String)
        '28.8.3.2018 - Deprecated the uses of Quick Start Guide
        Try
            Dim strLocalFile As String = DriveName & "HawkEye\Quickstart\" & strFileName
            If Directory.Exists(DriveName & "HawkEye\Quickstart") = False Then Directory.CreateDirectory(DriveName & "HawkEye\Quickstart")
            If Not File.Exists(strLocalFile) Then
                If GiveMsg.TaiTestFile() < MinimumSpeed Then Exit Sub
                Dim res As DialogResult = MessageBox.Show("Do you want to download " & strTitle & " from Internet?", "Download " & strTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If res = Windows.Forms.DialogResult.No Then Exit Sub
                OpenfrmProgress("Downloading " & strTitle & " from Internet, please wait ...", True)

                If Directory.Exists(DriveName & "HawkeyeTemp") = False Then Directory.CreateDirectory(DriveName & "HawkeyeTemp")
                GiveMsg.DownloadFile("HawkEye_Download\", DriveName & "HawkEye\Quickstart\", strFileName)

                SetInvisiblefrmProgress()
            End If
            If File.Exists(strLocalFile) = True Then
                Try
                    ' If the shell cannot open the file, the remote link is opened instead. For
                    ' "Application not found", an install offer is made only when neither of the
                    ' two PDF viewer App Paths registry entries exists.
                    Process.Start(strLocalFile)
                Catch ex As Exception
                    LogException(ex, "", "")
                    AccessWebLink(strRemoteLink, "")
                    If ex.Message.Contains("Application not found") Then
                        Dim live_read1 = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe", "", Nothing)
                        Dim test_read2 = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Acrobat.exe", "", Nothing)
                        If live_read1 Is Nothing AndAlso test_read2 Is Nothing Then
                            Dim res1 = MessageBox.Show("You need Adobe Reader or Adobe Acrobat to view this file." & vbCrLf & "Do you want to install Adobe Reader now?", "Need To Install Adobe Reader", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                            If res1 = Windows.Forms.DialogResult.Yes Then
                                InstallAdobeReader()
                            End If
                        End If
                    End If
                End Try
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            AccessWebLink(strRemoteLink, "")
        Finally
            ' Hides the progress form on every exit path, including early exits and exceptions.
            SetInvisiblefrmProgress()
        End Try
    End Sub

End Class
