Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Surveys
Imports Xceed.SmartUI.Controls.TreeView

''' <summary>
''' The desktop planner's wizard and imports on a project file of the SQL Server stand-in (TestProject): the new project
''' wizard, the COMPASS transfer file, the .SAY file, the CSV export by report template and survey lists pasted from the
''' clipboard, each started where the user starts it and read back from the file.
''' </summary>
Public Class ImportTests
    ''' <summary>
    ''' While Job runs, the modal windows that come up are handed to Answer (filled in and closed by it when it knows
    ''' them); the others get the fixture's Answer button where they have it, else are cancelled, their text kept in Shown.
    ''' </summary>
    Friend Shared Sub WithDialogs(ByVal p As TestProject, ByVal Answer As Func(Of Form, Boolean), ByVal Job As Action)
        Dim fixture As Timer = CType(GetType(TestProject).GetField("_Closer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(p), Timer)
        Dim mine As New Timer With {.Interval = 100}
        AddHandler mine.Tick, Sub()
                                  For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToArray
                                      If Not Answer(f) Then
                                          Dim b As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = p.Answer)
                                          p.Shown.Add(f.Text)
                                          If b IsNot Nothing Then b.PerformClick() Else f.DialogResult = DialogResult.Cancel
                                      End If
                                  Next
                              End Sub
        fixture.Stop() : mine.Start()
        Try
            Job()
        Finally
            mine.Dispose() : fixture.Start()
        End Try
    End Sub

    ''' <summary>The controls of a window, at every depth.</summary>
    Friend Shared Function Parts(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Parts(x)))
    End Function

    ''' <summary>A file dialog titled Title ("" for any) answered as a user does: FilePath typed as its file name, then Open or Save.</summary>
    Friend Shared Function FileDialog(ByVal f As Form, ByVal Title As String, ByVal FilePath As String) As Boolean
        If Title <> "" AndAlso f.Text <> Title OrElse Not Parts(f).OfType(Of Button).Any(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", ""))) Then Return False
        Parts(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FilePath
        Parts(f).OfType(Of Button).First(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", ""))).PerformClick()
        Return True
    End Function

    ''' <summary>The rows of a table of the open project file.</summary>
    Friend Shared Function Rows(ByVal Table As String) As DataRow()
        Dim t As New DataTable
        Using da As New SqlClient.SqlDataAdapter("SELECT * FROM [" & Table & "]", ConnectString)
            da.Fill(t)
        End Using
        Return t.Select
    End Function

    ''' <summary>
    ''' File > New Project Wizard: a new field and project typed in, the job given in Job Information and the origin in
    ''' the geodetics, 32° N 99° W on the default Lambert (the seconds keep the template's "00N" and "0W"): 1.33° east of
    ''' its central meridian, its grid convergence is n = sin 31° (its standard parallels' middle) times that; OK saves the field, the project with its geodetics, the job, a structure and slot named after the
    ''' project with a survey and a proposal curve of that job, and the tree shows them.
    ''' </summary>
    <Fact>
    Public Sub NewProjectWizardSavesFieldProjectAndJob()
        Using p As New TestProject
            p.Open("Alpha")
            p.Form.ShowProjectWizard()
            Dim w As ProjectWizard = Application.OpenForms.OfType(Of ProjectWizard).Single
            w.cmbField.Text = "North Field"
            w.Project_NameTextBox.Text = "Pad A"
            WithDialogs(p, Function(f)
                               If TypeOf f Is JobInformation Then
                                   Dim j As JobInformation = CType(f, JobInformation)
                                   j.Job_IDComboBox.Text = "JOB-7" : j.CompanyTextBox.Text = "Acme Oil" : j.Rig_NameTextBox.Text = "Rig 12"
                                   j.btnOK.PerformClick()
                               ElseIf f.Text = "Project geodetics" Then
                                   Dim g As DataGridView = Parts(f).OfType(Of DataGridView).Single
                                   For Each r As DataGridViewRow In g.Rows
                                       If CStr(r.Cells(0).Value) = "Latitude deg" Then r.Cells(1).Value = "32"
                                       If CStr(r.Cells(0).Value) = "Longitude deg" Then r.Cells(1).Value = "99"
                                       If CStr(r.Cells(0).Value) = "Input is latitude/longitude (1)" Then r.Cells(1).Value = "1"
                                   Next
                                   CType(f, Form).AcceptButton.PerformClick()
                               Else
                                   Return False
                               End If
                               Return True
                           End Function,
                        Sub()
                            w.btnJobInformation.PerformClick()
                            w.btnSetProjectGeodetics.PerformClick()
                            w.btnOK.PerformClick()
                        End Sub)
            Assert.True(p.Shown.Count = 0, String.Join(vbLf, p.Shown))
            Dim field As DataRow = Rows("WinField").Single(Function(r) CStr(r("Field_Name")) = "North Field")
            Dim project As DataRow = Rows("tblProjects").Single(Function(r) CStr(r("Project_Name")) = "Pad A")
            Assert.Equal(field("Field_ID"), project("FieldID"))
            Dim geo() As String = CStr(project("GEOMAGNETICS")).Split("|"c)
            Assert.Equal((100.3333333333 - 99) * Math.Sin(31 * Math.PI / 180), Val(geo(13)), 3)
            Assert.InRange(Val(geo(5)), 2000000.0, 2600000.0)   ' east of the false easting, 2000000 US feet
            Dim job As DataRow = Rows("tblJOB").Single
            Assert.Equal({"JOB-7", "Acme Oil", "Rig 12"}, {job("Job ID"), job("Company"), job("Rig Name")})
            Dim struct As DataRow = Rows("Struct").Single(Function(r) CStr(r("Structure_Name")) = "Pad A")
            Dim slot As DataRow = Rows("Slots").Single(Function(r) r("Struct_ID").Equals(struct("Struct_ID")))
            ' The structure and slot stand at the geodetics' grid position, the project's origin.
            Assert.Equal({Val(geo(5)), Val(geo(6))}, {CDbl(slot("Easting")), CDbl(slot("Northing"))})
            Assert.Equal({Val(geo(5)), Val(geo(6))}, {CDbl(struct("Struct_Easting")), CDbl(struct("Struct_Northing"))})
            Assert.Equal({Val(geo(5)), Val(geo(6))}, {CurProject.OriginEasting, CurProject.OriginNorthing})
            Dim curves = Rows("survinfo").Where(Function(r) r("Slot_ID").Equals(slot("Slot_ID")))
            Assert.Equal({"PROPOSAL|JOB-7", "SURVEY|JOB-7"}, curves.Select(Function(r) r("SurveyType") & "|" & r("JobNO")).OrderBy(Function(s) s))
            Dim node As Node = p.Root.Items.Cast(Of Node).Single(Function(n) n.Text = "North Field")
            Assert.Equal({"Pad A"}, node.Items.Cast(Of Node).Select(Function(n) n.Text))
            Assert.Equal({"Actual", "Plan"}, Enumerable.Range(1, CurXSurveys.Count).Select(Function(k) CurXSurveys(k).Curvename).OrderBy(Function(n) n))
            ' The wizard's zoom to 100 percent leaves the plan view on its data, so the new project's curves rescale it.
            Assert.True(p.Form.TChartTopView.Axes.Left.Automatic AndAlso p.Form.TChartTopView.Axes.Bottom.Automatic)
        End Using
    End Sub

    ''' <summary>An element of a transfer file with the attributes given as name, value pairs.</summary>
    Private Shared Function E(ByVal Name As String, ByVal ParamArray a() As Object) As XElement
        Return New XElement(Name, Enumerable.Range(0, a.Length \ 2).Select(Function(i) New XAttribute(CStr(a(2 * i)), a(2 * i + 1))))
    End Function

    ''' <summary>
    ''' A COMPASS transfer file of one project and site (WGS 84 / UTM 15N) with wells W1 and W2 50 ft apart, each with a
    ''' definitive survey to 2000 ft starting 300 ft north of its slot, a scenario and datum; W1's scenario has 20", 13 3/8"
    ''' and 9 5/8" casings set at 600, 1200 and 1500 ft (listed out of depth order), the file two cases, and two formations (the file two
    ''' scenario formation links), and W1 a target.
    ''' Returns the file's text.
    ''' </summary>
    Private Shared Function TransferFile() As String
        Dim x As New XElement("EXPORT", New XAttribute("version", "5000"),
            E("CD_PROJECT", "project_id", "P1", "project_name", "Gulf Field", "geo_system_id", "WGS84-UTM-15N", "elevation", "0"),
            E("CD_SITE", "site_id", "S1", "project_id", "P1", "site_name", "Pad 1", "geo_latitude", "29.5", "geo_longitude", "-93.6"))
        For Each w In {({"W1", "0"}), ({"W2", "50"})}
            Dim id As String = w(0)
            x.Add(E("CD_WELL", "well_id", id, "site_id", "S1", "well_common_name", "Well " & id, "slot_ew", w(1), "slot_ns", "0"),
                  E("CD_WELLBORE", "well_id", id, "wellbore_id", "B" & id, "wellbore_name", "Wellbore " & id),
                  E("CD_SURVEY_HEADER", "well_id", id, "wellbore_id", "B" & id, "survey_header_id", "SH" & id, "phase", "ACTUAL", "tie_on_depth", "0"),
                  E("CD_SURVEY_PROGRAM", "well_id", id, "wellbore_id", "B" & id, "def_survey_header_id", "H" & id, "survey_header_id", "SH" & id, "sequence_no", "0", "survey_program_id", "SP" & id),
                  E("CD_SCENARIO", "well_id", id, "wellbore_id", "B" & id, "survey_program_id", "SP" & id, "scenario_id", "SC" & id, "name", "Plan 1", "phase", "ACTUAL", "def_survey_header_id", "H" & id),
                  E("CD_DATUM", "well_id", id, "wellbore_id", "B" & id, "survey_program_id", "SP" & id, "datum_id", "D" & id, "datum_elevation", "25", "datum_name", "RKB"))
            For Each s In {({0, 0, 0}), ({1000, 0, 0}), ({2000, 10, 90})}
                Dim r As Double = s(1) * Math.PI / 180, md As Double = s(0)
                x.Add(E("CD_DEFINITIVE_SURVEY_STATION", "well_id", id, "wellbore_id", "B" & id, "def_survey_header_id", "H" & id, "sequence_no", md / 1000, "md", md, "inclination", s(1), "azimuth", s(2),
                        "offset_east", If(md > 1000, 1000 / r * (1 - Math.Cos(r)), 0), "offset_north", 300, "tvd", If(md > 1000, 1000 + 1000 / r * Math.Sin(r), md),
                        "covariance_xx", 1, "covariance_yy", 1, "covariance_zz", 1, "covariance_xy", 0, "covariance_xz", 0, "covariance_yz", 0))
            Next
        Next
        x.Add(E("CD_ASSEMBLY", "assembly_id", "SCW1", "assembly_size", "9.625", "md_assembly_base", "1500"),
              E("CD_ASSEMBLY", "assembly_id", "SCW1", "assembly_size", "20", "md_assembly_base", "600"),
              E("CD_ASSEMBLY", "assembly_id", "SCW1", "assembly_size", "13.375", "md_assembly_base", "1200"),
              E("CD_CASE", "case_id", "C1"), E("CD_CASE", "case_id", "C2"),
              E("CD_SCENARIO_FORMATION_LINK", "sce_record_id", "SCW1"), E("CD_SCENARIO_FORMATION_LINK", "sce_record_id", "SCW2"),
              E("CD_WELLBORE_FORMATION", "wellbore_formation_id", "F1", "sce_record_id", "SCW1", "formation_name", "Frio", "prognosed_tvd", "800", "sequence_no", "1"),
              E("CD_WELLBORE_FORMATION", "wellbore_formation_id", "F2", "sce_record_id", "SCW1", "formation_name", "Yegua", "prognosed_tvd", "1800", "sequence_no", "2"),
              E("DP_PROJECT_TARGET", "project_id", "P1", "project_target_id", "T1", "target_name", "Frio Top", "target_geometry", "1", "tolerance_forward", "50", "tolerance_right", "50",
                "tolerance_up", "10", "tolerance_down", "10", "tolerance_left", "0", "tolerance_back", "0", "geo_map_easting", "0", "geo_map_northing", "0", "geo_latitude", "29.5",
                "geo_longitude", "-93.6", "target_tvd", "800", "target_inclination", "0", "target_azimuth", "0", "dip_angle", "0"),
              E("CD_PROJ_TARG_WELL_LINK", "project_target_id", "T1", "well_id", "W1"))
        Return x.ToString
    End Function

    ''' <summary>
    ''' File > Open Compass DB on the open file: the transfer file picked in the file dialog, filtered around well W1 (W2 within
    ''' the distance given), W1 the referenced well (W2 with Ref 1).
    ''' </summary>
    Friend Shared Sub ImportTransferFile(ByVal p As TestProject, Optional ByVal Text As String = Nothing, Optional ByVal Ref As Integer = 0)
        Dim utm As String = Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath
        Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath = Path.Combine(p.Folder, "UTM_HAWKEYE.mdf")
        If Not File.Exists(Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath) Then File.Copy(Path.Combine(GeneralModule.ApplicationPath, "InstallFiles", "UTM_HAWKEYE.mdf"), Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath)
        Dim edm As String = Path.Combine(p.Folder, "Gulf.edm.xml")
        File.WriteAllText(edm, If(Text, TransferFile))
        Try
            WithDialogs(p, Function(f)
                               If TypeOf f Is frmFilterCompass Then
                                   CType(f, frmFilterCompass).cmbMaxDist.Text = "1000" : CType(f, frmFilterCompass).txtSP.Text = "0"
                                   CType(f, frmFilterCompass).btnOK.PerformClick()
                               ElseIf f.Text = "Select the referenced well" Then
                                   Parts(f).OfType(Of ListBox).Single.SelectedIndex = Ref
                                   f.AcceptButton.PerformClick()
                               Else
                                   Return FileDialog(f, "Import COMPASS Transfer File", edm)
                               End If
                               Return True
                           End Function,
                        Sub() p.Form.OpenCompassDB.PerformClick())
        Finally
            Global.HawkEye.My.MySettings.Default.UTM_HAWKEYEFilePath = utm
        End Try
    End Sub

    ''' <summary>
    ''' File > Open Compass DB: the transfer file picked in the file dialog, checked, filtered around well W1 (W2 within the
    ''' distance given), written as a field and project with the site's structure, a slot a well with its curve of three
    ''' stations, W1's casings chained in depth order and its formations; the project then opens with those curves, each tied
    ''' on at the file's offsets from its slot on the project's grid north, and W1's target in the ribbon's first target list.
    ''' The same file imported again takes that project, structure, slots and wells over and refills them; imported on W2, it keeps the site's target.
    ''' </summary>
    <Fact>
    Public Sub CompassTransferFileImportsWellsCasingsAndFormations()
        Using p As New TestProject
            p.Open("Alpha")
            ImportTransferFile(p)
            ' The ribbon's target lists hold W1's target as the first and no second, as a reopen picks them.
            Assert.Equal({"Frio Top", ""}, {p.Form.rbFirstTarget.Text, p.Form.rbSecondTarget.Text})
            ' The new project's work curve, made current, is the grid's, in place of the former project's curve.
            Assert.Same(CurXSurveys(CStr(indexWorkCurve)).XSurvey, p.Form.GridWellData.DataSource)
            ImportTransferFile(p)
            Assert.True(p.Shown.Count = 0, String.Join(vbLf, p.Shown))
            Dim project As DataRow = Rows("tblProjects").Single(Function(r) CStr(r("Project_Name")) = "Gulf Field")
            Assert.StartsWith("|UTM-WGS84|WGS84-UTM-15N|", CStr(project("GEOMAGNETICS")))
            Assert.Equal({"29", "30", "0", "-93", "36", "0"}, CStr(project("GEOMAGNETICS")).Split("|"c).Skip(7).Take(6))   ' the site's latitude and longitude: 93.6 W is 93° 36' 0", not 35' 60"
            Dim struct As DataRow = Rows("Struct").Single(Function(r) CStr(r("Structure_Name")) = "Pad 1")
            Dim slots = Rows("Slots").Where(Function(r) r("Struct_ID").Equals(struct("Struct_ID"))).OrderBy(Function(r) CStr(r("Slot_Name"))).ToArray
            Assert.Equal({"Well W1", "Well W2"}, slots.Select(Function(r) CStr(r("Slot_Name"))))
            Assert.Equal(50, CDbl(slots(1)("East_Offset")) - CDbl(slots(0)("East_Offset")), 3)
            Dim curves = Rows("survinfo").Where(Function(r) slots.Any(Function(s) s("Slot_ID").Equals(r("Slot_ID")))).ToArray
            Assert.Equal({"Wellbore W1 - Plan 1", "Wellbore W2 - Plan 1"}, curves.Select(Function(r) CStr(r("Wellpath_NAME"))).OrderBy(Function(s) s))
            Dim w1 As Object = curves.Single(Function(r) CStr(r("Wellpath_NAME")).StartsWith("Wellbore W1"))("Well_ID")
            Assert.Equal({0.0, 1000, 2000}, Rows("SURVEYS").Where(Function(r) r("Well_ID").Equals(w1)).Select(Function(r) Math.Round(CDbl(r("MD")), 1)).OrderBy(Function(d) d))
            Assert.Equal({w1 & "|20|0|600", w1 & "|13 3/8|600|1200", w1 & "|9 5/8|1200|1500"}, Rows("tblWellPathCasing").OrderBy(Function(r) CDbl(r("Set Depth"))).
                         Select(Function(r) r("Well_ID") & "|" & r("Size") & "|" & Math.Round(CDbl(r("Top Depth")), 1) & "|" & Math.Round(CDbl(r("Set Depth")), 1)))
            Assert.Equal({"Frio|700|800|SANDSTONE", "Yegua|800|1800|SHALE"}, Rows("tblWellpathFormation").Where(Function(r) r("Struct_ID").Equals(w1)).
                         OrderBy(Function(r) CDbl(r("Bottom"))).Select(Function(r) r("Name") & "|" & Math.Round(CDbl(r("Top")), 1) & "|" & Math.Round(CDbl(r("Bottom")), 1) & "|" & r("Pattern")))
            Assert.Equal({"Wellbore W1 - Plan 1", "Wellbore W2 - Plan 1"}, Enumerable.Range(1, CurXSurveys.Count).Select(Function(k) CurXSurveys(k).Curvename).OrderBy(Function(s) s))
            Assert.Equal(2000, CurXSurveys(CStr(w1)).XSurvey.Last.MD, 1)
            ' Its first station stands at the file's offsets from its slot, on the grid north of the project (the site 0.6° west of its zone's meridian).
            Assert.Equal({0.0, 300.0}, {Math.Round(CurXSurveys(CStr(w1)).TieEW, 2), Math.Round(CurXSurveys(CStr(w1)).TieNS, 2)})
            ' Its stations' grid Easting and Northing stand on that grid north too, as a reopen gives them: the last, 87 ft east of the first and no farther north.
            With CurXSurveys(CStr(w1)).XSurvey
                Assert.Equal({Math.Round(.First.Easting + .Last.EW - .First.EW, 2), Math.Round(.First.Northing, 2)}, {Math.Round(.Last.Easting, 2), Math.Round(.Last.Northing, 2)})
            End With
            ' W1's target, whose row the import leaves without its inner flag, opens in the target panel from its menu.
            TargetPlanTests.RightClick(p, p.Form.chkBoxTargets(Enumerable.Range(1, p.Form.XTARGETS.Count).Single(Function(i) p.Form.XTARGETS(i).TargetInfo.NAME = "Frio Top")))
            p.Form.mnuAdjustTarget.PerformClick()
            Assert.Equal("Frio Top", p.Form.tbtTargetName.Text)
            ' Overwriting the site from an older file whose reference system can't be found keeps the site's slots.
            p.Answer = "Yes"
            ImportTransferFile(p, TransferFile.Replace("""5000""", """2003.21""").Replace("WGS84-UTM-15N", "NONE"))
            Assert.Equal({"Import Transfer File", "HawkEye"}, p.Shown)   ' the overwrite question, then the failure
            Assert.Equal(2, Rows("Slots").Count(Function(r) r("Struct_ID").Equals(struct("Struct_ID"))))
            ' Imported again on W2, which no target is linked to, the site's target is kept.
            ImportTransferFile(p, Ref:=1)
            Assert.Contains(Rows("TARGETS"), Function(r) CStr(r("NAME")) = "Frio Top")
            ' A datum without its elevation gives its curve elevation 0, and the import goes on past it.
            ImportTransferFile(p, TransferFile.Replace("datum_id=""DW2"" datum_elevation=""25""", "datum_id=""DW2"""))
            Assert.Equal({"Wellbore W1 - Plan 1|25", "Wellbore W2 - Plan 1|0"}, curves.Select(Function(c) Rows("survinfo").Single(Function(r) r("Well_ID").Equals(c("Well_ID")))).
                         Select(Function(r) r("Wellpath_NAME") & "|" & Math.Round(CDbl(r("ELEVATION")), 1)).OrderBy(Function(s) s))
        End Using
    End Sub

    ''' <summary>The MDs of a curve's SURVEYS rows in the open file, in order.</summary>
    Private Shared Function StationsOf(ByVal WellID As Object) As Double()
        Return Rows("SURVEYS").Where(Function(r) CStr(r("Well_ID")) = CStr(WellID)).Select(Function(r) CDbl(r("MD"))).OrderBy(Function(d) d).ToArray
    End Function

    ''' <summary>
    ''' A survey list copied from a spreadsheet of this machine (lines ending in a line feed alone; a header line, then MD, Inc, Azm) and pasted from the survey grid's menu,
    ''' brought by a right click on a clicked cell: over the work curve (once the overwrite is agreed), as a new curve of the slot, and as a new curve in a new slot.
    ''' Each curve's stations are then the list's, in the file, and the work curve's in the program too.
    ''' </summary>
    <Fact>
    Public Sub SurveyListPastedOverACurveAsANewCurveAndInANewSlot()
        Using p As New TestProject
            p.Open("Alpha")
            Clipboard.SetText("MD" & vbTab & "Inc" & vbTab & "Azm" & vbLf & "0" & vbTab & "0" & vbTab & "0" & vbLf &
                              "1000" & vbTab & "0" & vbTab & "0" & vbLf & "1500" & vbTab & "15" & vbTab & "45" & vbLf)
            Dim work As Object = indexWorkCurve, name As String = ""
            WithDialogs(p, Function(f)
                               If TypeOf f Is AddNewWellPath Then
                                   If name <> "" Then CType(f, AddNewWellPath).txtName.Text = name
                                   CType(f, AddNewWellPath).btnOK.PerformClick()
                               ElseIf TypeOf f Is frmSlotEditor Then
                                   With CType(f, frmSlotEditor)
                                       .txtName.Text = "Slot B" : .txtEasting.Text = "100" : .txtNorthing.Text = "200" : .btnOK.PerformClick()
                                   End With
                               ElseIf Parts(f).OfType(Of Button).Any(Function(b) b.Text.Replace("&", "") = "Yes") Then
                                   p.Shown.Add(f.Text)
                                   Parts(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
                               Else
                                   Return False
                               End If
                               Return True
                           End Function,
                        Sub()
                            CurXSurveys(CStr(work)).AddRow(800, 0, 0, 0, "") : CurXSurveys(CStr(work)).AddRow(1600, 0, 0, 0, "")
                            p.Form.FormatGrid(True, "")                ' the grid's cell handlers, as the start joins them
                            Dim v As DataGridView = p.Form.GridWellData.Controls.OfType(Of DataGridView).First()
                            v.Handle.ToString() : v.Dock = DockStyle.None : v.Size = New Drawing.Size(900, 400)   ' as the Surveys tab sizes it on the screen
                            p.Form.FillGrids(work)                     ' the work curve shown in the survey grid, as a click on it shows it
                            For Each b In {MouseButtons.Left, MouseButtons.Right}   ' its MD cell at 800 ft clicked, then right-clicked for the menu
                                CurveJobTests.Press(v, b, v.Columns("MD").Index, 1)
                            Next
                            p.Form.mnuPasteList.PerformClick()
                            name = "Pasted"
                            p.Form.mnuCreateCurveFromList.PerformClick()
                            name = "Pasted in B"
                            p.Form.mnuAddNewCurveInNewSlot.PerformClick()
                        End Sub)
            Assert.Equal({strProgramName}, p.Shown)
            Assert.Equal({0.0, 1000, 1500}, StationsOf(work))
            Assert.Equal({0.0, 1000, 1500}, CurXSurveys(CStr(work)).XSurvey.Select(Function(s) s.MD))
            Dim curves = Rows("survinfo")
            Dim pasted As DataRow = curves.Single(Function(r) CStr(r("Wellpath_NAME")) = "Pasted")
            Assert.Equal(CurXSurveys(CStr(work)).SlotID, CInt(pasted("Slot_ID")))
            Assert.Equal({0.0, 1000, 1500}, StationsOf(pasted("Well_ID")))
            Assert.Equal(1500, CurXSurveys(CStr(pasted("Well_ID"))).XSurvey.Last.MD)
            Dim slot As DataRow = Rows("Slots").Single(Function(r) CStr(r("Slot_Name")) = "Slot B")
            Dim inB As DataRow = curves.Single(Function(r) CStr(r("Wellpath_NAME")) = "Pasted in B")
            Assert.Equal(slot("Slot_ID"), inB("Slot_ID"))
            Assert.Equal({0.0, 1000, 1500}, StationsOf(inB("Well_ID")))
        End Using
    End Sub

    ''' <summary>
    ''' File > Export Current To CSV: the work curve (stations at 0, 1000 and 1500 ft, building to 15° toward 45°) written
    ''' to the CSV file given, in the columns of the report template the program ships (default.fmt, copied as
    ''' ReportTemplate.fmt), with their headings, and shown in the text viewer.
    ''' </summary>
    <Fact>
    Public Sub CurrentCurveExportedToCsvByTheReportTemplate()
        Using p As New TestProject
            p.Open("Alpha")
            Dim c As XSurv = CurXSurveys(CStr(indexCurrentCurve))
            c.XSurvey.Clear() : c.AddRow(0, 0, 0, 0, "") : c.AddRow(1000, 0, 0, 0, "") : c.AddRow(1500, 15, 45, 0, "")
            Xsurveycalculation(0, c, 2, False, False)
            Dim csv As String = Path.Combine(p.Folder, "Work.csv"), shown As String = ""
            WithDialogs(p, Function(f)
                               If TypeOf f Is frmTextViewer Then
                                   shown = CType(f, frmTextViewer).LASDATA.Text : f.Close()
                                   Return True
                               End If
                               Return FileDialog(f, "", csv)
                           End Function,
                        Sub() p.Form.ExportCurrentToCSV.PerformClick())
            Assert.True(p.Shown.Count = 0, String.Join(vbLf, p.Shown))
            Dim lines() As String = File.ReadAllLines(csv)
            Assert.Equal("Measured Depth,INC,AZM,TVD,NS,EW,VS,DLS,Comment", lines(0))
            Assert.Equal(4, lines.Length)
            Dim last() As Double = lines(3).Split(","c).Take(8).Select(Function(v) Math.Round(Double.Parse(v, Globalization.CultureInfo.InvariantCulture), 6)).ToArray
            Dim s As Survey = c.XSurvey(2)
            Assert.Equal({1500, 15, 45, s.TVD, s.NS, s.EW, s.VS, s.DLS}.Select(Function(v) Math.Round(v, 6)), last)
            Assert.True(s.NS > 40 AndAlso Math.Abs(s.NS - s.EW) < 0.001)
            Assert.Equal(lines, shown.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End Using
    End Sub

    ''' <summary>
    ''' File > Import SAY File: a WinSERVE .SAY survey list (its title line naming the curve, then numbered MD, Inc, Azm
    ''' stations) becomes a new survey curve of the current slot, in the file and among the loaded curves.
    ''' </summary>
    <Fact>
    Public Sub SayFileBecomesASurveyCurveOfTheSlot()
        Using p As New TestProject
            p.Open("Alpha")
            Dim say As String = Path.Combine(p.Folder, "Well 7.say")
            File.WriteAllLines(say, {"Well 7 MWD", "    1       0.00    0.00    0.00", "    2     800.00    2.50  120.00", "    3    1600.00    8.00  135.50"})
            WithDialogs(p, Function(f) FileDialog(f, "Import .SAY File", say), Sub() p.Form.ImportSAYfile.PerformClick())
            Assert.True(p.Shown.Count = 0, String.Join(vbLf, p.Shown))
            Dim curve As DataRow = Rows("survinfo").Single(Function(r) CStr(r("Wellpath_NAME")) = "Well 7 MWD")
            Assert.Equal({"SURVEY", CStr(CurProject.CurSlotReference)}, {CStr(curve("SurveyType")), CStr(curve("Slot_ID"))})
            Dim st = Rows("SURVEYS").Where(Function(r) r("Well_ID").Equals(curve("Well_ID"))).OrderBy(Function(r) CDbl(r("MD"))).ToArray
            Assert.Equal({"0|0|0", "800|2.5|120", "1600|8|135.5"}, st.Select(Function(r) CDbl(r("MD")) & "|" & CDbl(r("Inc")) & "|" & CDbl(r("AZIMUTH"))))
            Assert.Equal(1600, CurXSurveys(CStr(curve("Well_ID"))).XSurvey.Last.MD)
        End Using
    End Sub

    ''' <summary>
    ''' File > Open Databases > Open Winserve DB: a WinSERVE .svy file becomes a new structure of the open project, at the
    ''' project's origin (300 E, 400 N), with its slot, its survey curve and stations, and its target.
    ''' </summary>
    <Fact>
    Public Sub WinServeFileBecomesAStructureAtTheProjectsOrigin()
        Using p As New TestProject
            Dim file As String = p.Open("Alpha")
            Using con As New SqlClient.SqlConnection(ConnectString), cmd As New SqlClient.SqlCommand("UPDATE tblProjects SET OriginEasting = 300, OriginNorthing = 400", con)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            p.Form.OpenHawkEyeFile(file)
            Dim svy As String = Path.Combine(p.Folder, "W1.svy")
            IO.File.WriteAllLines(svy, {"UNIT`-1", "CURVES`0`-1", "CURVE`0`W1 MWD`SURVEY`45`0`0`0`0`0`0", "SURV`0`0`0`0`", "SURV`0`1000`10`45`",
                                        "TARGET`0`T1`GEOLOGICAL`CIRCLE`500`500`2800`0`100`0`100`20`0`0`0`"})
            WithDialogs(p, Function(f) FileDialog(f, "", svy), Sub() p.Form.OpenWinserveDB.PerformClick())
            Dim struct As DataRow = Rows("Struct").Single(Function(r) CStr(r("Structure_Name")) = "W1")
            Dim slot As DataRow = Rows("Slots").Single(Function(r) r("Struct_ID").Equals(struct("Struct_ID")))
            Assert.Equal({300.0, 400.0, 300.0, 400.0}, {CDbl(struct("Struct_Easting")), CDbl(struct("Struct_Northing")), CDbl(slot("Easting")), CDbl(slot("Northing"))})
            Dim curve As DataRow = Rows("survinfo").Single(Function(r) CStr(r("Wellpath_NAME")) = "W1 MWD")
            Assert.Equal({"SURVEY", CStr(slot("Slot_ID"))}, {CStr(curve("SurveyType")), CStr(curve("Slot_ID"))})
            Assert.Equal({0.0, 1000.0}, Rows("SURVEYS").Where(Function(r) r("Well_ID").Equals(curve("Well_ID"))).Select(Function(r) CDbl(r("MD"))).OrderBy(Function(d) d))
            Assert.Contains(Rows("TARGETS"), Function(r) CStr(r("NAME")) = "T1" AndAlso r("Struct_ID").Equals(struct("Struct_ID")))
        End Using
    End Sub

    ''' <summary>
    ''' File > Open Compass DB on a transfer file whose formations name lithology classes, W2's scenario with a formation of
    ''' its own, and a water depth given for W1 alone: each well gets its own scenario's formations.
    ''' </summary>
    <Fact>
    Public Sub CompassFormationsWithLithologiesGoToTheirOwnWell()
        Using p As New TestProject
            p.Open("Alpha")
            Dim x As XElement = XElement.Parse(TransferFile)
            x.Add(E("CD_WELLBORE_FORMATION", "wellbore_formation_id", "F3", "sce_record_id", "SCW2", "formation_name", "Wilcox", "prognosed_tvd", "900", "sequence_no", "1"),
                  E("CD_LITHOLOGY_CLASS", "lithology_id", "L1", "lithology", "Shale", "attachment_journal_id", "J1"))
            For Each f In x.Elements("CD_WELLBORE_FORMATION") : f.Add(New XAttribute("lithology_id", "L1")) : Next
            x.Element("CD_WELL").Add(New XAttribute("water_depth", "30"))   ' W1's water depth; the file leaves W2's out
            ImportTransferFile(p, x.ToString)
            Dim curves = Rows("survinfo").Where(Function(r) CStr(r("Wellpath_NAME")).EndsWith(" - Plan 1")).ToArray
            Assert.Equal({"Wellbore W1 - Plan 1|Frio,Yegua", "Wellbore W2 - Plan 1|Wilcox"}, curves.Select(Function(c) c("Wellpath_NAME") & "|" &
                         String.Join(",", Rows("tblWellpathFormation").Where(Function(r) r("Struct_ID").Equals(c("Well_ID"))).OrderBy(Function(r) CDbl(r("Bottom"))).Select(Function(r) r("Name")))).OrderBy(Function(s) s))
        End Using
    End Sub
End Class
