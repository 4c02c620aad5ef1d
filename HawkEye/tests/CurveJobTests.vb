Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The planner's curve, report and editor jobs on a project file of the SQL Server stand-in, with two wells of our own
''' surveys: each well a CSV file dropped on the 3-D view (ShowImportCSVForm), its well path dialog answered with OK.
''' </summary>
Public Class CurveJobTests
    ''' <summary>Well A: vertical to 1000 ft, built to 30° at azimuth 45 by 2000 ft, held to 3000 ft.</summary>
    Private Const WellA As String = "0,0,0" & vbLf & "500,0,0" & vbLf & "1000,0,0" & vbLf & "1300,9,45" & vbLf & "1600,18,45" & vbLf &
                                    "2000,30,45" & vbLf & "2500,30,45" & vbLf & "3000,30,45"
    ''' <summary>Well B: vertical to 800 ft, built to 20° at azimuth 225 by 1800 ft, held to 3000 ft.</summary>
    Private Const WellB As String = "0,0,0" & vbLf & "500,0,0" & vbLf & "800,0,0" & vbLf & "1100,6,225" & vbLf & "1400,12,225" & vbLf &
                                    "1800,20,225" & vbLf & "2400,20,225" & vbLf & "3000,20,225"

    ''' <summary>Opens a new project file and imports wells A and B into it; returns the file. Their IDs are 3 and 4.</summary>
    Friend Shared Function OpenWithTwoWells(ByVal p As TestProject) As String
        p.Form.CreateSceneObjects()
        Dim file As String = p.Open("Wells")
        p.Answer = "OK"
        For Each w In {WellA, WellB}
            Dim csv As String = Path.Combine(p.Folder, "well" & CurXSurveys.Count & ".csv")
            IO.File.WriteAllText(csv, w)
            p.Form.ShowImportCSVForm(csv)
        Next
        p.Answer = Nothing
        Return file
    End Function

    ''' <summary>The rows of a query on the open project file.</summary>
    Private Shared Function Rows(ByVal Sql As String) As DataRow()
        Dim t As New DataTable
        Using con As New Data.SqlClient.SqlConnection(ConnectString), da As New Data.SqlClient.SqlDataAdapter(Sql, con)
            da.Fill(t)
        End Using
        Return t.Select()
    End Function

    ''' <summary>The user presses and releases a mouse button on a cell of the survey grid (Col -1: the row's selector), as the window's messages tell it.</summary>
    Friend Shared Sub Press(ByVal v As DataGridView, ByVal Button As MouseButtons, ByVal Col As Integer, ByVal Row As Integer)
        Dim r As Drawing.Rectangle = v.GetCellDisplayRectangle(Col, Row, False), down As Integer = If(Button = MouseButtons.Right, &H204, &H201)
        For Each m As Integer In {down, down + 1}
            Dim msg As Message = Message.Create(v.Handle, m, New IntPtr(If(m = down, If(Button = MouseButtons.Right, 2, 1), 0)), New IntPtr((r.Y + 5) << 16 Or (r.X + 5)))
            GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {msg})
        Next
    End Sub

    ''' <summary>The user right-clicks the row selector of a row of the survey grid, as for its menu.</summary>
    Private Shared Sub RightClickRow(ByVal v As DataGridView, ByVal Row As Integer)
        Press(v, MouseButtons.Right, -1, Row)
    End Sub

    ''' <summary>The user clicks a button of the main form (PerformClick needs the form on the screen).</summary>
    Private Shared Sub Click(ByVal b As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(b, {EventArgs.Empty})
    End Sub

    ''' <summary>The user clicks a cell of the survey grid.</summary>
    Private Shared Sub ClickCell(ByVal v As DataGridView, ByVal Row As Integer, ByVal Field As String)
        Press(v, MouseButtons.Left, v.Columns(Field).Index, Row)
    End Sub

    ''' <summary>
    ''' Job 43: in the survey grid of well A the user adds a survey at the end, inserts one above the fourth row,
    ''' deletes the second row and types a new Inc at 1300 ft, then deletes the last row from its selector's menu (reached after
    ''' the cell's click), adds it again and deletes the last two rows picked from the last one's menu, then deletes the first row
    ''' and inserts a station above the new first one; Save Data keeps them in the file, and the file opened again shows the curve
    ''' so edited, its stations numbered 1..n (the grid's No.), the inserted one at the surface of the well's slot (as before).
    ''' </summary>
    <Fact>
    Public Sub SurveyGridEditsAreReadBackAfterReopening()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("UPDATE Slots SET Easting = 300, Northing = 400; UPDATE tblProjects SET OriginEasting = 0, OriginNorthing = 0", con)
                con.Open() : cmd.ExecuteNonQuery()   ' the slot 400 ft north and 300 ft east of the project's origin
            End Using
            f.OpenHawkEyeFile(file)
            f.FormatGrid(True, "")   ' the grid's cell and row selector handlers, as the start joins them
            CurContextCurve = 3 : f.mnuWorkSet.PerformClick()
            f.radProposalCurve.Checked = True : f.radWorkCurve.Checked = True
            Dim v As DataGridView = f.GridWellData.Controls.OfType(Of DataGridView).First(Function(g) g.DataSource Is CurXSurveys("3").XSurvey)
            v.CreateControl() : v.Dock = DockStyle.None : v.Size = New Drawing.Size(900, 400)   ' as the Surveys tab sizes it on the screen
            f.AddSurvey.PerformClick()
            Assert.Equal(9, f.GridWellData.DataRows.Count)
            RightClickRow(v, 3)
            f.InsertSurvey.PerformClick()
            Assert.Equal(10, f.GridWellData.DataRows.Count)
            RightClickRow(v, 1)
            f.DeleteSurvey.PerformClick()
            ClickCell(v, 3, "Inc") : v.BeginEdit(True) : v.EditingControl.Text = "10" : Assert.True(v.EndEdit())
            RightClickRow(v, 8)
            Assert.Same(f.ContextMenuForGrid, f.GridWellData.ContextMenuStrip)
            f.DeleteSurvey.PerformClick()
            Assert.Equal(8, f.GridWellData.DataRows.Count)
            f.AddSurvey.PerformClick()
            v.ClearSelection() : v.Rows(7).Selected = True : v.Rows(8).Selected = True   ' the last two rows picked, then the last one's menu
            RightClickRow(v, 8)
            f.DeleteSurvey.PerformClick()
            RightClickRow(v, 0) : f.DeleteSurvey.PerformClick()   ' the tie-in at 1000 ft, then a station inserted above it at MD 0
            RightClickRow(v, 0) : f.InsertSurvey.PerformClick()
            Dim firstTwo = Function() CurXSurveys("3").XSurvey.Take(2).SelectMany(Function(s) {s.TVD, s.NS, s.EW}).Select(Function(x) Math.Round(x, 2)).ToArray
            Assert.Equal({0.0, 400, 300, 1000, 400, 300}, firstTwo())
            Click(f.mnuSaveData)
            f.OpenHawkEyeFile(file)
            Assert.Equal({0.0, 1000, 1150, 1300, 1600, 2000, 2500}, CurXSurveys("3").XSurvey.Select(Function(s) s.MD).ToArray)
            Assert.Equal({0.0, 400, 300, 1000, 400, 300}, firstTwo())
            Assert.Equal(4.5, CurXSurveys("3").XSurvey(2).Inc, 6)
            Assert.Equal(Enumerable.Range(1, 7), CurXSurveys("3").XSurvey.Select(Function(s) s.Count))
            Assert.Equal(10, CurXSurveys("3").XSurvey(3).Inc, 6)
            Assert.Equal(7, Rows("SELECT MD FROM SURVEYS WHERE Well_ID = 3").Length)
        End Using
    End Sub

    ''' <summary>
    ''' Job 43 on rows apart: in well A's grid, after a survey added at the end, a station inserted between azimuths 350 and 10
    ''' points north, halfway between them; the first and third rows picked and deleted together leave the second first, tied on
    ''' where it stood.
    ''' </summary>
    <Fact>
    Public Sub SurveyGridRowsAcrossNorthAndPickedApart()
        Using p As New TestProject
            Dim f As Form3D = p.Form
            f.OpenHawkEyeFile(OpenWithTwoWells(p))
            f.FormatGrid(True, "")
            CurContextCurve = 3 : f.mnuWorkSet.PerformClick()
            f.radProposalCurve.Checked = True : f.radWorkCurve.Checked = True
            Dim v As DataGridView = f.GridWellData.Controls.OfType(Of DataGridView).First(Function(g) g.DataSource Is CurXSurveys("3").XSurvey)
            v.CreateControl() : v.Dock = DockStyle.None : v.Size = New Drawing.Size(900, 400)
            CurXSurveys("3").XSurvey(2).Azm = 350 : CurXSurveys("3").XSurvey(3).Azm = 10
            f.AddSurvey.PerformClick()
            RightClickRow(v, 3) : f.InsertSurvey.PerformClick()
            Assert.Equal({350.0, 0, 10}, CurXSurveys("3").XSurvey.Skip(2).Take(3).Select(Function(s) s.Azm))
            v.ClearSelection() : v.Rows(0).Selected = True : v.Rows(2).Selected = True
            RightClickRow(v, 2) : f.DeleteSurvey.PerformClick()
            Assert.Equal({500.0, 500.0, 1150.0}, {CurXSurveys("3").XSurvey(0).MD, Math.Round(CurXSurveys("3").XSurvey(0).TVD, 2), CurXSurveys("3").XSurvey(1).MD})
        End Using
    End Sub

    ''' <summary>
    ''' While it lives, answers the modal windows that open next in place of the fixture's closer: each window of the type of
    ''' the next step with that step (its fields filled, a button clicked; a step may open the next window itself), any other
    ''' closed, its caption kept in Others.
    ''' </summary>
    Private NotInheritable Class Answering
        Implements IDisposable
        Public ReadOnly Others As New List(Of String)
        Private WithEvents Tick As New Timer With {.Interval = 20}
        Private ReadOnly Steps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))), Handled As New HashSet(Of Form), Errors As New List(Of Exception), Closer As Timer
        Public Sub New(ByVal p As TestProject)
            Closer = CType(GetType(TestProject).GetField("_Closer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(p), Timer)
            Closer.Stop() : Tick.Start()
        End Sub
        ''' <summary>The next window of type T gets Act.</summary>
        Public Function Answer(Of T As Form)(ByVal Act As Action(Of T)) As Answering
            Steps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(d) TypeOf d Is T, Sub(d) Act(CType(d, T))))
            Return Me
        End Function
        Private Sub Tick_Tick(sender As Object, e As EventArgs) Handles Tick.Tick
            Dim d As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso Not Handled.Contains(x))
            If d Is Nothing Then Exit Sub
            Handled.Add(d)
            If Steps.Count = 0 OrElse Not Steps.Peek.Key(d) Then
                Dim fi = d.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Others.Add(d.Text & If(fi Is Nothing, "", ": " & CStr(fi.GetValue(d)))) : d.Close()
                Exit Sub
            End If
            ' Posted, not run here: a timer does not tick again while its handler runs, and a step may open the next window.
            Dim act As Action(Of Form) = Steps.Dequeue().Value
            d.BeginInvoke(New MethodInvoker(Sub()
                                                Try
                                                    act(d)
                                                Catch ex As Exception
                                                    Errors.Add(New Exception(d.GetType.Name & " """ & d.Text & """: " & ex.Message, ex)) : d.Close()
                                                End Try
                                            End Sub))
        End Sub
        ''' <summary>Ends the answering; a step that failed fails the test here.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Tick.Dispose() : Closer.Start()
            If Errors.Count > 0 Then Throw New AggregateException(Errors)
        End Sub
    End Class

    ''' <summary>
    ''' Job 45: well B set as work curve and edited to a new name from its tree menu (the survey grid's title and the
    ''' plan view's legend take it at once), its RKB typed into the RKB panel of that menu, and its magnetics typed into
    ''' the magnetics window (Home > Magnetics on it as the current curve); well A deleted from its tree menu. The file
    ''' opened again holds well B so named, with that RKB and declination, and no well A; well B's targets list opens
    ''' from its tree menu.
    ''' </summary>
    <Fact>
    Public Sub CurveEditedDeletedAndItsMagneticsAreReadBack()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            CurContextCurve = 4 : f.curCheckBoxCurve = CurXSurveys("4").CheckBoxCurve : f.mnuWorkSet.PerformClick()
            Using New Answering(p).Answer(Of AddNewWellPath)(Sub(d)
                                                                 d.txtName.Text = "Well B2"
                                                                 d.btnOK.PerformClick()
                                                             End Sub)
                f.mnuEditWorkCurve.PerformClick()
            End Using
            Assert.Equal("Survey data for well : Well B2", f.TextRow1.Text)
            Assert.Contains("Well B2", f.TChartTopView.Series.Cast(Of Steema.TeeChart.Styles.Series).Select(Function(s) s.Title))
            f.ContextMenuForWorkCurve.Tag = 4
            f.mnuWorkRKB.PerformClick()
            f.txtRKBValue.Text = "250"
            Click(f.btnOK)
            indexCurrentCurve = "4"
            Using New Answering(p).Answer(Of Form)(Sub(d)
                                             d.Controls.OfType(Of TextBox).First.Text = "4.5"
                                             d.Controls.OfType(Of CheckBox).First.Checked = True
                                             d.AcceptButton.PerformClick()
                                         End Sub)
                Click(f.rbMagnetics)
            End Using
            CurContextCurve = 3 : f.curCheckBoxCurve = CurXSurveys("3").CheckBoxCurve
            p.Answer = "Yes"
            f.mnuDeleteWorkCurve.PerformClick()
            p.Answer = Nothing
            Click(f.mnuSaveData)
            f.OpenHawkEyeFile(file)
            Assert.False(CurXSurveys.IsContain(3))
            Assert.Equal("Well B2", CurXSurveys("4").Curvename)
            Assert.Equal(250, CurXSurveys("4").Rkb)
            Assert.Equal(4.5, CDbl(Rows("SELECT Magnetic_Declination FROM survinfo WHERE Well_ID = 4")(0)(0)))
            Assert.Empty(Rows("SELECT Well_ID FROM survinfo WHERE Well_ID = 3"))
            Dim title As String = ""
            CurContextCurve = 4
            Using New Answering(p).Answer(Of frmTargetsList)(Sub(d)
                                                                 title = d.Text : d.Close()
                                                             End Sub)
                f.mnuWorkTA.PerformClick()
            End Using
            Assert.EndsWith(" - Well B2", title)
        End Using
    End Sub

    ''' <summary>
    ''' Job 23: the survey tools of ISCWSA.mdf load as the start loads them and the tools window (IPM) lists them; Recalculate
    ''' Model gives every station of both wells below the tie-in a position covariance that grows down the well; a click on Show
    ''' Ellipsoid in the Advanced Display menu toggles it and the ellipsoid, keeps it in the settings and the 3-D Axes item with it.
    ''' </summary>
    <Fact>
    Public Sub ToolListAndUncertaintyRecalculation()
        Using p As New TestProject
            OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            f.GetSurveyToolsList(True)
            Assert.Equal("COMPASS`MWD", f.SurveyToolsList)
            Click(f.IPM)
            Dim tools As SurveyTools = Application.OpenForms.OfType(Of SurveyTools).Single
            Assert.Equal({"COMPASS"}, tools.gridTools.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ToolName").Value)).ToArray)
            tools.Close()
            Click(f.RecalculateModel)
            For Each id In {"3", "4"}
                Dim st = CurXSurveys(id).XSurvey
                Assert.Equal(0, st(0).Covar11)
                For k As Integer = 2 To st.Count - 1
                    Assert.True(st(k).Covar11 + st(k).Covar22 + st(k).Covar33 > st(k - 1).Covar11 + st(k - 1).Covar22 + st(k - 1).Covar33, id & " at " & st(k).MD)
                Next
            Next
            Dim kept As String = GetSetting(strAppName, "3DSpace", "ShowEllipsoid3D", "")
            blnForm3DLoading = False                                              ' as the form's Load leaves it
            Try
                Dim was As Boolean = f.chkShowEllipsoid.Checked
                f.chkShowEllipsoid.PerformClick()
                Assert.Equal(Not was, f.chkShowEllipsoid.Checked)
                Assert.Equal(Not was, f.chkShow3DAxes.Enabled)
                Assert.Equal(Not was, Ellipsoid3D(0).IsMeshEnabled)
                Assert.Equal(CStr(Not was), GetSetting(strAppName, "3DSpace", "ShowEllipsoid3D", ""))
            Finally
                blnForm3DLoading = True
                If kept <> "" Then SaveSetting(strAppName, "3DSpace", "ShowEllipsoid3D", kept) Else If GetSetting(strAppName, "3DSpace", "ShowEllipsoid3D") <> "" Then DeleteSetting(strAppName, "3DSpace", "ShowEllipsoid3D")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Job 24: with both wells ticked in the tree, well A the work curve, the view at 2500 ft on it and the 10000 ft scale, Calculate Proximity lists
    ''' well B (the second well) in the proximity table: 845.71 ft away at its 2139.34 ft, with no left or right
    ''' offset (the wells lie in one vertical plane, azimuths 45 and 225). A new well of the slot, made the work curve while
    ''' empty, gets its first station from Add Survey (at 1000 ft, standing at its tie-in in the slot): Calculate Proximity then
    ''' lists the distances from that station, wells A and B 0 ft away at their surface.
    ''' </summary>
    <Fact>
    Public Sub ProximityPanelListsTheOtherWell()
        Using p As New TestProject
            OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            For Each id In {"3", "4"} : CurXSurveys(id).CheckBoxCurve.Checked = True : Next   ' both wells ticked in the tree
            CurContextCurve = 3 : f.mnuWorkSet.PerformClick()
            indexCurrentCurve = "3" : f.GoToMD(1, 2500)
            blnForm3DLoading = False                                              ' as the form's Load leaves it
            Try
                f.rad10000.Checked = True
                Click(f.rbCalcProximity)
                f.UpdateProximity()
                ' The field viewer opens the file without its structure, so its placeholder "Default" curve is listed too.
                Dim row As DataRow = f.tblProximity.Rows.Cast(Of DataRow).Single(Function(r) CStr(r(4)) = CurXSurveys("4").Curvename)
                Assert.Equal({845.71, "True", 543.61, 0.0, CurXSurveys("4").Curvename, 2139.34}, row.ItemArray.Take(6).ToArray)
                Using New Answering(p).Answer(Of AddNewWellPath)(Sub(d) d.btnOK.PerformClick())
                    f.mnuAddNewWell.PerformClick()
                End Using
                CurContextCurve = CInt(CurXSurveys(CurXSurveys.Count).Well_ID) : f.mnuWorkSet.PerformClick()
                Using New Answering(p).Answer(Of AddSurvey)(Sub(d)
                                                                d.txtMD.Text = "1000" : d.txtInc.Text = "0" : d.txtAzm.Text = "0"
                                                                d.btnOK.PerformClick()
                                                            End Sub)
                    Click(f.rbAddSurvey)
                End Using
                Click(f.rbCalcProximity)
                f.UpdateProximity()
            Finally
                blnForm3DLoading = True
            End Try
            Dim names = {CurXSurveys("3").Curvename, CurXSurveys("4").Curvename}
            Assert.Equal(names.Select(Function(n) n & " 0 at 0"), f.tblProximity.Rows.Cast(Of DataRow).Where(Function(r) names.Contains(CStr(r(4)))).Select(Function(r) CStr(r(4)) & " " & CStr(r(0)) & " at " & CStr(r(5))))
        End Using
    End Sub

    ''' <summary>
    ''' Job 39: Google Earth writes the plotted curves as a KML file. In a US-feet project on UTM zone 15 whose origin and
    ''' slot stand at that zone's point 500000 m east, 4982950.4 m north (45° N, 93° W), the wells start there; their
    ''' depths are metres, as KML's altitudes are (well A ends at 2820.96 ft TVD).
    ''' </summary>
    <Fact>
    Public Sub GoogleEarthPlacesTheWellsAtTheirLatitudeAndLongitude()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            CurProject.GeoMagnetics = "0|UTM|UTM|15|METERS"   ' kept in the file as the project is closed
            Using con As New Data.SqlClient.SqlConnection(ConnectString),
                  cmd As New Data.SqlClient.SqlCommand("UPDATE tblProjects SET OriginEasting = @e, OriginNorthing = @n; UPDATE Slots SET Easting = @e, Northing = @n", con)
                cmd.Parameters.AddWithValue("@e", 500000 * 3937 / 1200) : cmd.Parameters.AddWithValue("@n", 4982950.4 * 3937 / 1200)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            p.Form.OpenHawkEyeFile(file)
            Dim drive As String = DriveName
            DriveName = p.Folder & "/"
            Try
                Click(p.Form.GoogleEarth)
            Finally
                DriveName = drive
            End Try
            Dim kml As String = IO.File.ReadAllText(Path.Combine(p.Folder, "HawkEye", "GoogleEarth", CurProject.Project_Name & ".kml"))
            Dim starts = Text.RegularExpressions.Regex.Matches(kml, "<coordinates>(\S+),(\S+),").Cast(Of Text.RegularExpressions.Match).ToArray
            Assert.NotEmpty(starts)
            For Each m In starts
                Assert.Equal(-93, Val(m.Groups(1).Value), 6)
                Assert.Equal(45, Val(m.Groups(2).Value), 6)
            Next
            Dim a = Text.RegularExpressions.Regex.Match(kml, "<name>" & CurXSurveys("3").Curvename & "</name>.*?([^,\s]+) </coordinates>")
            Assert.Equal(-2820.96 * 1200 / 3937, Val(a.Groups(1).Value), 2)
        End Using
    End Sub

    ''' <summary>
    ''' Job 49: Job on well A's tree menu opens the job window; the user picks Create New Job, types the job ID and its
    ''' company and presses OK. The file opened again holds the job and well A carries it.
    ''' </summary>
    <Fact>
    Public Sub JobInformationIsReadBack()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            indexCurrentCurve = "3"
            Using New Answering(p).Answer(Of JobInformation)(
                      Sub(j)
                          j.Job_IDComboBox.SelectedValue = strCreateNewJobID
                          j.Job_IDComboBox.Text = "J-100"
                          j.CompanyTextBox.Text = "Acme Drilling"
                          j.btnOK.PerformClick()
                      End Sub)
                f.mnuWorkJob.PerformClick()
            End Using
            Click(f.mnuSaveData)
            f.OpenHawkEyeFile(file)
            Assert.Equal("J-100", CurXSurveys("3").Jobno)
            Assert.Equal("Acme Drilling", CStr(Rows("SELECT Company FROM tblJOB WHERE [Job ID] = 'J-100'").Single()(0)))
        End Using
    End Sub

    ''' <summary>
    ''' Job 48: Casing on well A's tree menu opens the casing editor; Add Layer twice and OK keep two casings of well A in
    ''' the file (20 in from the top, then a second from where the first is set), which the file opened again still holds;
    ''' the second deleted, the section keeps the first one's label alone.
    ''' </summary>
    <Fact>
    Public Sub CasingsAreSavedWithTheWell()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            indexCurrentCurve = "3"
            Using New Answering(p).Answer(Of Casing)(
                      Sub(c)
                          c.btnAddLayer.PerformClick()
                          c.btnAddLayer.PerformClick()
                          c.btnOK.PerformClick()
                      End Sub)
                f.mnuWorkCasing.PerformClick()
            End Using
            f.OpenHawkEyeFile(file)
            Dim cs = Rows("SELECT Size, [Top Depth], [Set Depth] FROM tblWellPathCasing WHERE Well_ID = 3 ORDER BY [Top Depth]")
            Assert.Equal(2, cs.Length)
            Assert.Equal(20.0, CDbl(cs(0)("Size")))
            Assert.Equal(CDbl(cs(0)("Set Depth")), CDbl(cs(1)("Top Depth")))
            ' The second casing deleted from its row's menu: its label leaves the section with it.
            indexCurrentCurve = "3"
            Using New Answering(p).Answer(Of Casing)(
                      Sub(c)
                          RightClickRow(c.GridWellData.Controls.OfType(Of DataGridView).Single, 1)
                          c.DeleteCasing.PerformClick()
                          c.btnOK.PerformClick()
                      End Sub)
                f.mnuWorkCasing.PerformClick()
            End Using
            Assert.Equal({"CSG., 20 @ " & Format(CDbl(cs(0)("Top Depth")), "0.00")}, f.TChartVSP.Chart.Tools.OfType(Of Steema.TeeChart.Tools.Annotation).Select(Function(a) a.Text).Where(Function(t) t.StartsWith("CSG.")))
            ' A casing added again, then the first row picked with the keyboard and Delete pressed: the first casing goes.
            indexCurrentCurve = "3"
            Using New Answering(p).Answer(Of Casing)(
                      Sub(c)
                          c.btnAddLayer.PerformClick()
                          Dim v As DataGridView = c.GridWellData.Controls.OfType(Of DataGridView).Single
                          v.CurrentCell = v.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(x) x.Visible)
                          GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {New KeyEventArgs(Keys.Delete)})
                          c.btnOK.PerformClick()
                      End Sub)
                f.mnuWorkCasing.PerformClick()
            End Using
            Assert.Equal({CDbl(cs(0)("Set Depth"))}, Rows("SELECT [Top Depth] FROM tblWellPathCasing WHERE Well_ID = 3").Select(Function(r) CDbl(r(0))))
        End Using
    End Sub

    ''' <summary>
    ''' Job 26: Lithology on well A's tree menu (well A made the work curve by Work Set) opens its empty formations; two formations typed
    ''' into the grid's new row one after the other (1200 to 1500 ft, 1500 to 1800 ft, the dip emptied: level), and a third
    ''' at 1800 ft with no name nor bottom, and a fourth with a name and bottom (2500 ft) but no top, and saved are read back from the
    ''' file with the well, and the lithology shown with the work curve spans them but the fourth, left out of it (a letter typed into
    ''' the third's top first is refused by Save, the cell still edited);
    ''' a top typed over in the editor's grid and saved while the row is still being edited is
    ''' saved too; the interpolated survey report with lithology marks the three tops; the lithologies shown in the view below the third, nothing fails on its empty cells; the Formation
    ''' readout reads well A's formation, and none after Work Set on well B, which has none; nor do the lithology planes show well A's bands.
    ''' </summary>
    <Fact>
    Public Sub LithologyOfTheCurveIsSavedAndShown()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            Dim log As String = Path.Combine(ApplicationPath, "HawkEye_Exceptions.log")
            Dim logged As Integer = If(IO.File.Exists(log), IO.File.ReadAllText(log).Length, 0)
            CurContextCurve = 3 : f.mnuWorkSet.PerformClick()
            indexCurrentCurve = "3" : f.blnShowLithText = True      ' the start's setting
            Using New Answering(p).Answer(Of Lithology)(
                      Sub(l)
                          Dim g As DataGridView = l.Controls.OfType(Of DataGridView).Single
                          For Each formation In {({"Sand A", "1200", "1500", ""}), ({"Shale B", "1500", "1800", ""}), ({Nothing, "1800", "", ""}), ({"Clay C", Nothing, "2500", ""})}
                              Dim row As Integer = g.NewRowIndex
                              For i As Integer = 0 To 3
                                  If formation(i) Is Nothing Then Continue For
                                  g.CurrentCell = g.Rows(row).Cells({"Name", "Top", "Bottom", "Dip_Angle"}(i)) : g.BeginEdit(True) : g.EditingControl.Text = formation(i)
                              Next
                          Next
                          g.CurrentCell = g.Rows(2).Cells("Top") : g.BeginEdit(True) : g.EditingControl.Text = "abc"
                          l.Controls.OfType(Of Button).Single.PerformClick()
                          Assert.True(g.IsCurrentCellInEditMode AndAlso l.DialogResult = DialogResult.None)     ' refused, not saved
                          g.EditingControl.Text = "1800"
                          l.Controls.OfType(Of Button).Single.PerformClick()
                      End Sub)
                f.mnuWorkLithology.PerformClick()
            End Using
            Assert.Equal(1200, Lithology_Data.MinD)
            Assert.Equal(1800, Lithology_Data.MaxD)
            f.OpenHawkEyeFile(file)
            Assert.Equal({"Clay C||2500|0", "Sand A|1200|1500|0", "Shale B|1500|1800|0", "|1800||0"},
                         Rows("SELECT Name, [Top], Bottom, Dip_Angle FROM tblWellpathFormation WHERE Struct_ID = 3 ORDER BY [Top]").Select(Function(r) r(0) & "|" & r(1) & "|" & r(2) & "|" & r(3)))
            ' Its top typed over in the grid and saved at once, the row still being edited.
            CurContextCurve = 3
            Using New Answering(p).Answer(Of Lithology)(
                      Sub(l)
                          Dim g As DataGridView = l.Controls.OfType(Of DataGridView).Single
                          g.CurrentCell = g.Rows(0).Cells("Top") : g.BeginEdit(True) : g.EditingControl.Text = "1250"
                          l.Controls.OfType(Of Button).Single.PerformClick()
                      End Sub)
                f.mnuWorkLithology.PerformClick()
            End Using
            Assert.Equal(1250, CDbl(Rows("SELECT [Top] FROM tblWellpathFormation WHERE Struct_ID = 3 AND Name = 'Sand A'").Single()(0)))
            ' The interpolated survey report with lithology marks the tops of well A's formations but the fourth's, which has none.
            Dim marked As Integer
            SurveyReportTests.OnReport(p, Function() "", Sub(r)
                                                            r.radInterpolateSurvey.PerformClick() : r.chkWithLith.Checked = True
                                                            marked = r.Curve.XSurvey.Where(Function(s) (s.Comment & "").Contains("|%")).Count
                                                            r.chkWithLith.Checked = False                 ' the setting left as it was
                                                        End Sub)
            Assert.Equal(3, marked)
            ' Lithologies shown, the view below the formation with no name nor bottom: nothing fails on its NULLs.
            f.rbShowLithologies.Checked = True : f.GoToMD(1, 2000) : f.RenderTV(0, True)
            ' At 1600 ft the Formation readout reads well A's Shale B; after Work Set on well B, with no formations, it reads none.
            f.GoToMD(1, 1600) : f.RenderTV(0, True)
            Assert.Contains("Formation: Shale B", f.Screenmsg)
            Assert.Equal(27.5F, TrueVision3D_Stuffs.Plane(2).GetMeshScale.y)      ' the lithology plane spans 1250 to 1800 ft
            CurContextCurve = 4 : f.mnuWorkSet.PerformClick() : f.GoToMD(1, 1600) : f.RenderTV(0, True) : f.rbShowLithologies.Checked = False
            Assert.DoesNotContain("Formation:", f.Screenmsg)
            Assert.Equal(0F, TrueVision3D_Stuffs.Plane(2).GetMeshScale.y)         ' and holds none of well A's bands
            ' Proposal Set onto the plan of a new slot makes that slot's survey, with no formations, the work curve: A's bands go.
            CurContextCurve = 3 : f.mnuWorkSet.PerformClick()
            selectedNode = TargetPlanTests.Find(p.Root, "CUR`3").ParentItem.ParentItem : p.Answer = "OK" : f.mnuAddNewSlot.PerformClick() : p.Answer = Nothing
            CurContextCurve = 6 : f.mnuProposalSet.PerformClick()
            Assert.Equal(5, indexWorkCurve) : Assert.Equal(0F, TrueVision3D_Stuffs.Plane(2).GetMeshScale.y)
            Assert.DoesNotContain("DBNull", If(IO.File.Exists(log), IO.File.ReadAllText(log).Substring(logged), ""))
        End Using
    End Sub
    ''' <summary>
    ''' Job 25: a plan of well A's shape imported as a proposal and set as the proposal from its tree menu gets Auto
    ''' Comments from the ribbon (begin curve, begin hold, PBHL); an annotation typed at 2500 ft of well A (Create Annotation).
    ''' Opening the file again keeps both: the comments with the plan's stations, the annotation in the file and as its 3-D text;
    ''' deleted from its menu in the 3-D view, it is gone from the file.
    ''' </summary>
    <Fact>
    Public Sub CommentsAndAnnotationsAreSavedWithTheCurve()
        Using p As New TestProject
            Dim file As String = OpenWithTwoWells(p)
            Dim f As Form3D = p.Form
            Dim csv As String = Path.Combine(p.Folder, "plan.csv")
            IO.File.WriteAllText(csv, WellA)
            Using New Answering(p).Answer(Of AddNewWellPath)(Sub(d)
                                                                 d.radProposal.Checked = True
                                                                 d.btnOK.PerformClick()
                                                             End Sub)
                f.ShowImportCSVForm(csv)
            End Using
            CurContextCurve = 5 : f.mnuProposalSet.PerformClick()
            Click(f.rbAutoComments)
            Assert.Equal({"Reset 2D Labels", "2D Settings"}, {f.rbReset2DLabels.Text, f.rb2DSettings.Text})
            indexCurrentCurve = "3" : f.GoToMD(1, 2500)
            Using New Answering(p).Answer(Of Form)(Sub(d)
                                                       d.Controls.OfType(Of TextBox).First.Text = "Casing point"
                                                       d.AcceptButton.PerformClick()
                                                   End Sub)
                Click(f.rbCreateAnnotation)
            End Using
            f.OpenHawkEyeFile(file)
            Assert.Equal({"1000@Begin Curve @ 1000.00 MD", "2000@Begin Hold @ 2000.00 MD", "3000@PBHL @ 3000.00 MD"},
                         Rows("SELECT MD, Comment FROM SURVEYS WHERE Well_ID = 5 AND Comment <> '' ORDER BY MD").Select(Function(r) r(0) & "@" & CStr(r(1)).Split(","c)(0)).ToArray)
            Dim a As DataRow = Rows("SELECT WellID, MD, Content FROM AnnotationForCurves").Single
            Assert.Equal({3, 2500.0, "Casing point"}, {CInt(a(0)), CDbl(a(1)), a(2)})
            Assert.EndsWith("|Casing point", CStr(f.AnnotationText(0).Tag))
            ' A right click on the annotation's text in the 3-D view and Delete Annotation: the file opened again has none.
            f.Picture0.Dock = DockStyle.None : f.Picture0.Size = New Drawing.Size(800, 600)
            indexCurrentCurve = "3" : f.GoToMD(1, 0)                            ' the view on well A's head, at the program's
            sngRadius = 200 : sngAngle = 0.85 : sngVerAngle = -1.32               ' first distance and angles
            f.RenderTV(0, True)
            Dim at As DxVBLibA.D3DVECTOR = f.AnnotationText(0).GetPosition
            at.x += 0.4F : at.y += 0.4F                                           ' the label's upper part, clear of the well
            Dim pt As Drawing.Point = SceneTests.ScreenOf(f, at)
            f.Form3DLoaded = True : blnForm3DLoading = False                      ' the start over, as the form's Load leaves it
            Try
                f.chkShowAnnotations.Checked = False : f.chkShowAnnotations.Checked = True   ' Show Annotations ticked (3-D options)
                SceneTests.Mouse(f, "Down", MouseButtons.Right, pt.X, pt.Y)
            Finally
                blnForm3DLoading = True
            End Try
            Assert.Same(f.ContextMenuForProjections, f.Picture0.ContextMenuStrip)
            f.mnuDeleteAnnotation.PerformClick()
            f.OpenHawkEyeFile(file)
            Assert.Empty(Rows("SELECT WellID FROM AnnotationForCurves"))
        End Using
    End Sub

    ''' <summary>
    ''' Job 19: with WinSurv3 where the program looks for it (C:\ElleNex\WinSurv3 on the program's drive, here),
    ''' Home's Call Win Surv3 opens it on the project file and the work curve's job and BHA, and Send Job To Server puts
    ''' that job into WinSurv3's outbox. Both show on the Home ribbon at the start's size.
    ''' </summary>
    <Fact>
    Public Sub WinSurv3OpensOnTheWorkCurvesJob()
        ' Copied as the README says.
        Dim dll As String = LocalPath("C:\ElleNex\WinSurv3\WinSurvWPF.dll")
        Directory.CreateDirectory(Path.GetDirectoryName(dll))
        IO.File.Copy(GetType(WinSurvWPF.CoreInterface).Assembly.Location, dll, True)
        Try
            Using p As New TestProject
                Dim file As String = OpenWithTwoWells(p)
                Dim f As Form3D = p.Form
                CurContextCurve = 3 : f.curCheckBoxCurve = CurXSurveys("3").CheckBoxCurve
                f.mnuWorkSet.PerformClick()
                CurXSurveys("3").Jobno = "J-19"
                RTJobFixture.AssertShownOnRibbon(f, f.btnCallWinSurv3, f.btnSendJobToServer)
                Click(f.btnCallWinSurv3)
                Assert.Equal({file, "J-19", CStr(CurXSurveys("3").XSurvey(CurXSurveys("3").XSurvey.Count - 1).BHAno)}, {f.ws3.DBFilePath, f.ws3.SelJobID, CStr(f.ws3.SelBHANo)})
                Application.OpenForms.Cast(Of Form).Single(Function(x) x.Text = "WinSurv3 (stand-in)").Close()
                Dim job As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "WinSurv3", "Outbox", "Job_J-19.job")
                IO.File.Delete(job)
                Click(f.btnSendJobToServer)
                Assert.True(IO.File.Exists(job))
            End Using
        Finally
            IO.File.Delete(dll)
        End Try
    End Sub
End Class
