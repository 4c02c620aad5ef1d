Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' A real-time job brought up as HawkEye RT / NAV brings it up at its start, on the stand-ins: the SQL Server
''' (stubs/SqlServer, its HawkEyeRTNav catalog made from the schema's realtime section, strSQLLocalDB pointed at it),
''' the WITSML store (stubs/WitsmlStore, holding the well of StoreFiles as a user's data) and the sign-in page
''' (stubs/SignInPage, user "dd1", password "secret", whose job points at the store and the server; the setting
''' RT/SignInPage is pointed at it and put back). SignIn runs LT_FirstForm as the user does; Load runs the job's part
''' of Form3D_Load (the working file copied from the template, LT_Viewer.LaunchRT, ProcessInputFormatChanged).
''' Message boxes are answered with Answer or closed as they come up, their texts kept in Shown.
''' </summary>
Friend NotInheritable Class RTJobFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath, "HawkEyeRT" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Sql As SqlServer.Server
    Public ReadOnly Store As Net.HttpListener
    Public ReadOnly StoreUrl, SqlAddress As String
    Public Form As Form3D
    Public ReadOnly Shown As New List(Of String)
    ''' <summary>The button (its text without the ampersand, e.g. "Yes") that answers the next message boxes; else they are closed.</summary>
    Public Answer As String
    Private ReadOnly Page As Net.HttpListener
    Private ReadOnly SavedConnection As String = strSQLLocalDB, SavedPage As String = GetSetting(strAppName, "RT", "SignInPage", "")
    Private ReadOnly SavedGlobals() As String = {RTConnect, ConnectString, HawkEyeFilePath, WorkingRTFile}
    Private WithEvents Closer As New Timer With {.Interval = 100}

    ''' <summary>The job's well in the store: wellbore, trajectory of three stations, target, formation, casing and a time log.</summary>
    Public Shared ReadOnly StoreFiles As New Dictionary(Of String, String) From {
        {"well/W-RT1", "<well uid=""W-RT1""><name>Rtload 1H</name></well>"},
        {"wellbore/W-RT1/B-RT1", "<wellbore uidWell=""W-RT1"" uid=""B-RT1""><nameWell>Rtload 1H</nameWell><name>Original hole</name></wellbore>"},
        {"trajectory/W-RT1/B-RT1/T-RT1", "<trajectory uidWell=""W-RT1"" uidWellbore=""B-RT1"" uid=""T-RT1""><nameWell>Rtload 1H</nameWell><name>MWD</name>" &
            "<trajectoryStation uid=""S0""><md uom=""ft"">0</md><incl uom=""dega"">0</incl><azi uom=""dega"">0</azi></trajectoryStation>" &
            "<trajectoryStation uid=""S1""><md uom=""ft"">1000</md><incl uom=""dega"">2.5</incl><azi uom=""dega"">45</azi></trajectoryStation>" &
            "<trajectoryStation uid=""S2""><md uom=""ft"">2000</md><incl uom=""dega"">10</incl><azi uom=""dega"">50</azi></trajectoryStation>" &
            "<commonData><itemState>actual</itemState></commonData></trajectory>"},
        {"target/W-RT1/B-RT1/TG-1", "<target uidWell=""W-RT1"" uidWellbore=""B-RT1"" uid=""TG-1""><name>Landing</name><dispNsCenter uom=""ft"">300</dispNsCenter>" &
            "<dispEwCenter uom=""ft"">350</dispEwCenter><tvd uom=""ft"">5000</tvd><thickAbove uom=""ft"">10</thickAbove><thickBelow uom=""ft"">10</thickBelow>" &
            "<dip uom=""dega"">0</dip><strike uom=""dega"">0</strike><lenMajorAxis uom=""ft"">100</lenMajorAxis><widMinorAxis uom=""ft"">50</widMinorAxis>" &
            "<typeTargetScope>ellipsoid</typeTargetScope><location uid=""loc-1""><localX uom=""ft"">350</localX><localY uom=""ft"">300</localY></location></target>"},
        {"formationMarker/W-RT1/B-RT1/FM-1", "<formationMarker uidWell=""W-RT1"" uidWellbore=""B-RT1"" uid=""FM-1""><name>Austin Chalk</name>" &
            "<tvdPrognosed uom=""ft"">4500</tvdPrognosed><thicknessBed uom=""ft"">200</thicknessBed><nameFormation>Chalk</nameFormation></formationMarker>"},
        {"wbGeometry/W-RT1/B-RT1/G-1", "<wbGeometry uidWell=""W-RT1"" uidWellbore=""B-RT1"" uid=""G-1""><name>Casing</name><wbGeometrySection uid=""C1"">" &
            "<typeHoleCasing>casing</typeHoleCasing><mdTop uom=""ft"">0</mdTop><mdBottom uom=""ft"">1500</mdBottom><idSection uom=""in"">8.835</idSection>" &
            "<odSection uom=""in"">9.625</odSection><wtPerLen uom=""lbm/ft"">40</wtPerLen><diaDrift uom=""in"">9.625</diaDrift></wbGeometrySection></wbGeometry>"},
        {"log/W-RT1/B-RT1/L-TIME", "<log uidWell=""W-RT1"" uidWellbore=""B-RT1"" uid=""L-TIME""><name>Time 5s</name><indexType>date time</indexType>" &
            "<indexCurve columnIndex=""1"">TIME</indexCurve>" &
            String.Concat({"TIME|s", "DEPT|ft", "BDEP|ft", "WOB|klbf"}.Select(Function(c, i) "<logCurveInfo uid=""" & c.Split("|"c)(0) & """><mnemonic>" & c.Split("|"c)(0) &
                "</mnemonic><unit>" & c.Split("|"c)(1) & "</unit><columnIndex>" & (i + 1) & "</columnIndex></logCurveInfo>")) &
            "<logData><data>2024-05-01T10:00:00.000Z,1990,1985,12.5</data><data>2024-05-01T10:00:05.000Z,1991,1986,12.6</data></logData></log>"}}

    Public Sub New(Optional ByVal Viewer As TypeUsage = TypeUsage.RTViewer)
        Directory.CreateDirectory(Folder)
        ' The time log's channel mapping (made again from the first rows read) and the last row's time shown as at the program's
        ' start (an earlier job's mapping is kept where a new one has no channel, and a row no newer than the last shown is not shown).
        LT_Viewer.TS = Nothing
        LT_Viewer.NeedBuilLogCurveInfos = True
        LT_Viewer.arrTimeIndex = Nothing
        LT_Viewer.LatestValidDateTime = DefaultDate
        GeneralModule.ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        DefaultRTPath = Path.Combine(GeneralModule.ApplicationPath, "Database", "Standard.hawkeye")
        Sql = SqlServer.Server.Start(0, Path.Combine(Folder, "sql"))
        SqlServer.Server.Make(Path.Combine(Folder, "sql", "HawkEyeRTNav.mdf"), Path.Combine(GeneralModule.ApplicationPath, "Database", "HawkEyeSchema.sql"), "realtime")
        SqlAddress = "127.0.0.1," & Sql.Port
        strSQLLocalDB = "Data Source=" & SqlAddress & ";User ID=hawkeye;Password=hawkeye;Connect Timeout=30;AttachDbFilename="
        For Each f In StoreFiles
            Dim file As String = Path.Combine(Folder, "witsml", f.Key & ".xml")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim x = XElement.Parse(f.Value)
            For Each e In x.DescendantsAndSelf
                e.Name = XNamespace.Get("http://www.witsml.org/schemas/131") + e.Name.LocalName
            Next
            x.Save(file)
        Next
        Dim port As Integer = FreePort()
        Store = WitsmlStore.Store.Start(port, Path.Combine(Folder, "witsml"))
        StoreUrl = "http://127.0.0.1:" & port & "/witsml/wmls.asmx"
        Dim job As String = String.Join(",", {"welluid|W-RT1", "wellname|Rtload 1H", "url|" & StoreUrl, "username|wits", "password|witspw", "servername|Stand-in store",
            "sqlname|SQLServer", "address|" & SqlAddress, "databaseid|HawkEyeRTNav", "sqlus|sa", "sqlps|sqlpw", "status|Active"}.Select(Function(p) """" & p.Replace("|", """:""") & """"))
        File.WriteAllText(Path.Combine(Folder, "signin.json"), "[{""user"":""dd1"",""password"":""secret"",""customerId"":7,""customerName"":""Acme Drilling"",""role"":3,""jobs"":[{" & job & "}]}]")
        port = FreePort()
        Page = SignInPage.Page.Start(port, Path.Combine(Folder, "signin.json"))
        intViewer = Viewer
        Restart()
        SaveSetting(strAppName, "RT", "SignInPage", "http://127.0.0.1:" & port & "/")
        Closer.Start()
    End Sub

    ''' <summary>A new main form, as the program's next start makes it (the job's globals stay as they are).</summary>
    Public Sub Restart()
        If Form IsNot Nothing Then Form.Dispose()
        CurXSurveys.Clear()
        Form = New Form3D
        LT_Viewer.frm3D = Form
        Form.currentFillNode = New Xceed.SmartUI.Controls.TreeView.Node("Temp")
        TVEngineSettings(Form, Form.Picture0)
        Form.CreateSceneObjects()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Signs in on LT_FirstForm as the user does and views the job of the list (the first one); returns the form's message.</summary>
    Public Function SignIn(ByVal User As String, ByVal Password As String, Optional ByVal ServerAddress As String = "") As String
        Using f As New LT_FirstForm
            f.Show()
            f.txtID.Text = User
            f.txtPS.Text = Password
            f.txtSQLServerAddr.Text = ServerAddress
            f.btnLogin.PerformClick()
            If f.cmbJobList.Items.Count > 0 Then
                f.cmbJobList.SelectedIndex = 0
                f.btnView.PerformClick()
            End If
            Return f.lblMessage.Text
        End Using
    End Function

    ''' <summary>The job's part of Form3D_Load in RT / NAV: the working file made from the template, the job loaded, the tree filled. False when LaunchRT fails.</summary>
    Public Function Load() As Boolean
        LT_Viewer.GetViewerSettings()
        GeneralModule.User.SetUserProperties()
        File.Copy(DefaultRTPath, WorkingRTFile, True)
        HawkEyeFilePath = WorkingRTFile
        If Not LT_Viewer.LaunchRT() Then Return False
        Form.ProcessInputFormatChanged(True, "")
        Return True
    End Function

    ''' <summary>Maps the time log's channels (Infos) of customer 7's job on its server, as its web portal keeps them: tblLogMaster of the job's UniqueJob row.</summary>
    Public Shared Sub MapChannels(ByVal Job As String, ByVal Infos As String)
        Using con As New Data.SqlClient.SqlConnection(RTConnect), cmd As New Data.SqlClient.SqlCommand("INSERT INTO UniqueJob (ID, Company, Job) VALUES (@ID, '7', @Job); " &
                "INSERT INTO tblLogMaster (ID, wbUID, LogUID, usingUID, strCurveInfos) VALUES (@ID, 'B-RT1', 'L-TIME', 0, @Infos)", con)
            cmd.Parameters.AddWithValue("@ID", Guid.NewGuid)
            cmd.Parameters.AddWithValue("@Job", Job)
            cmd.Parameters.AddWithValue("@Infos", Infos)
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Clicks a control of the form, which is not shown (PerformClick needs it visible): its Click handlers run.</summary>
    Public Shared Sub Click(ByVal Control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Clicks a control where the program places it, as the user reaches it: each tab page on its way is one that its tab
    ''' control keeps (it is selected), each other container on its way is shown, and the control is enabled.
    ''' </summary>
    Public Shared Sub ClickPlaced(ByVal Control As Control)
        Dim shown As FieldInfo = GetType(Control).GetField("is_visible", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim c As Control = Control
        Do Until TypeOf c Is Form
            If TypeOf c Is TabPage Then
                Assert.True(c.Parent IsNot Nothing, c.Name & " is removed")
                CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
            Else
                Assert.True(CBool(shown.GetValue(c)) AndAlso c.Parent IsNot Nothing, c.Name & " is hidden")
            End If
            c = c.Parent
        Loop
        Assert.True(Control.Enabled, Control.Name & " is disabled")
        Click(Control)
    End Sub

    ''' <summary>
    ''' The ribbon as the end of the start lays it out (the window up at its size, the ribbon at full height): each control of
    ''' the Home page lies within the part of the page that shows, clear of the minimize button.
    ''' </summary>
    Public Shared Sub AssertShownOnRibbon(ByVal Form As Form3D, ParamArray Controls() As Control)
        Assert.NotEqual(IntPtr.Zero, Form.c1Ribbon1.Handle)
        Form.PerformLayout()
        Form.c1Ribbon1.SelectedTab = Form.rbEditTab
        Form.SetHeightForc1Ribbon(1)
        For Each Control As Control In Controls
            Dim r As Drawing.Rectangle = Control.Bounds, c As Control = Control.Parent
            Do Until c Is Form.FlowLayoutHome
                r.Offset(c.Location) : c = c.Parent
            Loop
            Assert.True(c.ClientRectangle.Contains(r), Control.Name & " at " & r.ToString & " is out of " & c.ClientRectangle.ToString)
            Do Until c Is Form
                r.Offset(c.Location) : c = c.Parent
            Loop
            Assert.False(r.IntersectsWith(Form.MinimizeButton.Bounds), Control.Name & " is under the minimize button")
        Next
    End Sub

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each o As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name = "MessageBoxForm").ToArray
            Dim fi = o.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Shown.Add(o.Text & If(fi Is Nothing, "", ": " & CStr(fi.GetValue(o))))
            Dim b As Button = o.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = Answer)
            If b IsNot Nothing Then b.PerformClick() Else o.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        Form.Dispose()
        intViewer = TypeUsage.Field
        LT_Viewer.ConnectedToWITSML = False
        LT_Viewer.ConnectedToSQL = False
        LT_Viewer.TurnOnProjection9 = False                    ' the job's bit-to-sensor projection, which the next file would show
        strSQLLocalDB = SavedConnection
        SaveSetting(strAppName, "RT", "SignInPage", SavedPage)
        Data.SqlClient.SqlConnection.ClearAllPools()
        Page.Close()
        Store.Close()
        Sql.Stop()
        For Each f As String In {WorkingRTFile, LT_Viewer.FolderRTJob}
            Try
                If File.Exists(f) Then File.Delete(f) Else If f <> "" AndAlso Directory.Exists(f) Then Directory.Delete(f, True)
            Catch ex As IOException
            End Try
        Next
        RTConnect = SavedGlobals(0) : ConnectString = SavedGlobals(1) : HawkEyeFilePath = SavedGlobals(2) : WorkingRTFile = SavedGlobals(3)
        LT_Viewer.curJob = New LT_Viewer.JobInformation
        CurrentLASProject = New LT_LASProject
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
