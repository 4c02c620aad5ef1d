Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The survey report (frmSurveyReport) of a project with two wells of our own surveys (CurveJobTests.OpenWithTwoWells),
''' opened from well A's tree menu as the user opens it; its file dialogs answered with the files given.
''' </summary>
Public Class SurveyReportTests
    ''' <summary>Opens the survey report of well A from its tree menu, runs Act on it, closes it; file dialogs get the file in Target.</summary>
    Friend Shared Sub OnReport(ByVal p As TestProject, ByVal Target As Func(Of String), ByVal Act As Action(Of frmSurveyReport))
        Dim started As Boolean, failed As Exception = Nothing
        ImportTests.WithDialogs(p, Function(d)
                                       If TypeOf d Is frmTextViewer Then d.Close() : Return True
                                       ' The question whether to regenerate the proximity data is answered Yes.
                                       Dim yes As Button = d.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                       If yes IsNot Nothing Then yes.PerformClick() : Return True
                                       If TypeOf d IsNot frmSurveyReport Then Return ImportTests.FileDialog(d, "", Target())
                                       If started Then Return True
                                       started = True
                                       ' Posted: the dialogs the report opens need the answering timer to tick again.
                                       d.BeginInvoke(New MethodInvoker(Sub()
                                                                           Try
                                                                               Act(CType(d, frmSurveyReport))
                                                                           Catch ex As Exception
                                                                               failed = ex
                                                                           End Try
                                                                           d.Close()
                                                                       End Sub))
                                       Return True
                                   End Function,
                                   Sub()
                                       CurContextCurve = 3
                                       p.Form.mnuWorkTreeSurveyReport.PerformClick()
                                   End Sub)
        Assert.True(started, String.Join(vbLf, p.Shown))
        If failed IsNot Nothing Then Throw New Exception(failed.Message, failed)
    End Sub

    ''' <summary>The CSV rows (after the headings) as numbers of their first Count columns.</summary>
    Friend Shared Function CsvRows(ByVal FilePath As String, ByVal Count As Integer) As Double()()
        Return File.ReadAllLines(FilePath).Skip(1).Select(Function(l) l.Split(","c).Take(Count).Select(Function(v) Math.Round(Double.Parse(v, Globalization.CultureInfo.InvariantCulture), 2)).ToArray).ToArray
    End Function

    ''' <summary>
    ''' Job 46: the survey report of well A opens on the report template the program ships (default.fmt), previews its
    ''' eight stations on one page, and Export CSV and Excel write them: at 3000 ft, TVD 2820.96 and 534.48 ft north
    ''' and east (30° toward 45° from 2000 ft). Its header gives the dip typed into well A's magnetics window, the
    ''' slot's grid in the project's US feet, as it names them, on a system in metres, and its longitude (99.3° W) in
    ''' degrees, minutes and seconds.
    ''' </summary>
    <Fact>
    Public Sub SurveyReportPreviewCsvAndExcel()
        Using p As New TestProject
            Dim file As String = CurveJobTests.OpenWithTwoWells(p)
            CurProject.GeoMagnetics = "0|UTM|UTM|14|METERS"   ' kept in the file as the project is closed
            Using con As New Data.SqlClient.SqlConnection(ConnectString), cmd As New Data.SqlClient.SqlCommand("UPDATE Slots SET Easting = 1547448.81, Northing = 11615708.41", con)
                con.Open() : cmd.ExecuteNonQuery()
            End Using
            p.Form.OpenHawkEyeFile(file)
            indexCurrentCurve = "3"
            ImportTests.WithDialogs(p, Function(d)
                                           If Not d.Text.StartsWith("Magnetics") Then Return False
                                           d.Controls.OfType(Of TextBox).ElementAt(2).Text = "61.2"
                                           d.Controls.OfType(Of CheckBox).First.Checked = True
                                           d.AcceptButton.PerformClick()
                                           Return True
                                       End Function,
                                    Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p.Form.rbMagnetics, {EventArgs.Empty}))
            Dim csv As String = Path.Combine(p.Folder, "A.csv"), xlsx As String = Path.Combine(p.Folder, "A.xlsx"), target As String = csv, one As String = Path.Combine(p.Folder, "M.xlsx")
            Dim columns As String = "", pages As String = "", dip As String = "", onePages As String = "", snapshot As Boolean
            OnReport(p, Function() target, Sub(r)
                                                dip = CStr(GetType(frmSurveyReport).GetField("DIPANGLE", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(r))
                                                columns = String.Join(",", r.ListBox2.Items.Cast(Of String).Select(Function(c) c.Trim))
                                                pages = r.Label5.Text
                                                r.btnExport.PerformClick()
                                                target = xlsx
                                                r.Button1.PerformClick()
                                                ' Measured Depth alone exported too; the columns are put back for the template kept on closing.
                                                Dim rest = r.ListBox2.Items.Cast(Of String).Skip(1).ToArray
                                                For Each c In rest : r.ListBox2.Items.Remove(c) : Next
                                                target = one
                                                r.Button1.PerformClick()
                                                r.chkCoverPage.Checked = True : r.RefreshReport() : Application.DoEvents()
                                                onePages = r.Label5.Text
                                                r.chkCoverPage.Checked = False
                                                For Each c In rest : r.ListBox2.Items.Add(c) : Next
                                                ' Cover Page ticked makes its Snapshot option available; unticked again, the template is as it was.
                                                Dim click = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                click.Invoke(r.chkCoverPage, {EventArgs.Empty})
                                                snapshot = r.chkSnapShot.Enabled
                                                click.Invoke(r.chkCoverPage, {EventArgs.Empty})
                                            End Sub)
            Assert.Equal("61.20", dip)
            Assert.Equal("Measured Depth,INC,AZM,TVD,NS,EW,VS,DLS,Comment", columns)
            Assert.Equal(" of 1", pages)
            Assert.Equal(" of 2", onePages)   ' the cover, then the page of the one column's table
            Assert.True(snapshot)
            Dim rows = CsvRows(csv, 6)
            Assert.Equal({0.0, 500, 1000, 1300, 1600, 2000, 2500, 3000}, rows.Select(Function(r) r(0)))
            Assert.Equal({3000, 30, 45, 2820.96, 534.48, 534.48}, rows.Last)
            Using x As New OfficeOpenXml.ExcelPackage(New FileInfo(xlsx))
                Dim ws = x.Workbook.Worksheets("Full Survey Report")
                Dim last = Enumerable.Range(1, ws.Dimension.End.Row).Last(Function(i) ws.Cells(i, 2).Value IsNot Nothing)
                Assert.Equal({"Measured Depth", "INC", "AZM", "TVD", "NS"}, Enumerable.Range(2, 5).Select(Function(j) ws.Cells(2, j).Text))
                Assert.Equal({3000, 30, 45, 2820.96, 534.48}, Enumerable.Range(2, 5).Select(Function(j) Math.Round(CDbl(ws.Cells(last, j).Value), 2)))
                Assert.Equal(0.0, CDbl(ws.Cells(ws.Names("FSR_MD").Start.Row, 2).Value))   ' the name is on the first station
                Dim meta = x.Workbook.Worksheets("Meta Data")
                Dim lines = Enumerable.Range(1, meta.Dimension.End.Row).Select(Function(i) meta.Cells(i, 1).Text)
                Assert.Contains("Northing (US ft): 11615708.41   Easting (US ft): 1547448.81", lines)
                Assert.Contains(lines, Function(l) l.StartsWith("Latitude: ") AndAlso l.EndsWith("   Longitude: 99" & Chr(176) & " 18' 0.00"" W"))
            End Using
            Using x As New OfficeOpenXml.ExcelPackage(New FileInfo(one))
                Dim ws = x.Workbook.Worksheets("Full Survey Report")
                Assert.Equal({0.0, 500, 1000, 1300, 1600, 2000, 2500, 3000}, Enumerable.Range(4, 8).Select(Function(i) CDbl(ws.Cells(i, 2).Value)))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Job 46's Excel export of the Anticollision Report of well A against well B and a well C vertical to 3000 ft, within
    ''' 500 ft: well B's deepest stations are left out, and well C's rows still come under a header of their own.
    ''' </summary>
    <Fact>
    Public Sub AnticollisionExcelHeadsEachOffsetWell()
        Using p As New TestProject
            CurveJobTests.OpenWithTwoWells(p)
            Dim csv As String = Path.Combine(p.Folder, "C.csv"), xlsx As String = Path.Combine(p.Folder, "C.xlsx")
            File.WriteAllText(csv, "0,0,0" & vbLf & "3000,0,0")
            p.Answer = "OK" : p.Form.ShowImportCSVForm(csv) : p.Answer = Nothing
            indexCurrentCurve = "3"
            OnReport(p, Function() xlsx, Sub(r)
                                           r.radLeastDist.PerformClick()
                                           For i As Integer = 0 To r.chlProComparedCurves.Items.Count - 1
                                               r.chlProComparedCurves.SetItemChecked(i, {"Wells - Curve4", "Wells - Curve5"}.Contains(r.chlProComparedCurves.Items(i).ToString))
                                           Next
                                           r.txtMaxDist.Text = "500"
                                           r.btnCreateReport.PerformClick()
                                           r.Button1.PerformClick()
                                       End Sub)
            Using x As New OfficeOpenXml.ExcelPackage(New FileInfo(xlsx))
                Dim heads = x.Workbook.Worksheets.SelectMany(Function(ws) ws.Cells).Select(Function(c) c.Text).Where(Function(t) t.StartsWith("   Offset Well: "))
                Assert.Equal({"   Offset Well: Wells-Wells-Curve4", "   Offset Well: Wells-Wells-Curve5"}, heads.Distinct)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Job 47 on well A: Interpolated Survey (250 ft on the straight parts, the 100 ft default in the build) exports
    ''' stations at those steps; Critical Points keeps them; the Anticollision Report against well B (ticked, Create Report,
    ''' regenerate Yes) finds well B 845.71 ft from well A's 2500 ft station, at its 2139.34 ft, as the proximity panel
    ''' does, and Export CSV and Excel write those distances; the Criticality Report lists the same eight stations.
    ''' </summary>
    <Fact>
    Public Sub InterpolatedCriticalLeastDistanceAndDistanceReports()
        Using p As New TestProject
            CurveJobTests.OpenWithTwoWells(p)
            indexCurrentCurve = "3"
            Dim csv As String = Path.Combine(p.Folder, "I.csv"), target As String = csv, crit, dist, interpolated As Integer, least As Double()()
            ' The user ticks well B alone among the compared curves (the project's other curves are listed ticked).
            Dim compareB = Sub(r As frmSurveyReport)
                               For i As Integer = 0 To r.chlProComparedCurves.Items.Count - 1
                                   r.chlProComparedCurves.SetItemChecked(i, CStr(r.chlProComparedCurves.Items(i).ToString) = "Wells - Curve4")
                               Next
                           End Sub
            Dim rows = Function(r As frmSurveyReport) CType(GetType(frmSurveyReport).GetField("CompRows", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(r), Data.DataRow())
            OnReport(p, Function() target, Sub(r)
                                            r.txtIncrement.Text = "250"
                                            r.radInterpolateSurvey.PerformClick()
                                            r.btnExport.PerformClick()
                                            r.radCriticalPoints.PerformClick()
                                            crit = r.Curve.XSurvey.Count
                                            r.radLeastDist.PerformClick()
                                            compareB(r)
                                            r.txtMaxDist.Text = "2000"                                   ' the rows shown: offsets within 2000 ft
                                            r.btnCreateReport.PerformClick()
                                            least = rows(r).Select(Function(x) x.ItemArray.OfType(Of Double).Select(Function(v) Math.Round(v, 2)).ToArray).ToArray   ' the next report clears the rows
                                            target = Path.Combine(p.Folder, "L.csv")
                                            r.btnExport.PerformClick()
                                            target = Path.Combine(p.Folder, "L.xlsx")
                                            r.Button1.PerformClick()
                                            Application.DoEvents()                                       ' the preview drawn
                                            r.radDistanceReport.PerformClick()
                                            compareB(r)
                                            r.btnCreateReport.PerformClick()
                                            dist = rows(r).Length
                                            Application.DoEvents()
                                            ' The Anticollision Report on interpolated surveys, the increment left blank: well A every 100 ft.
                                            r.radLeastDist.PerformClick()
                                            compareB(r)
                                            r.chkAntiCol_InterpolatedSurveys.Checked = True
                                            r.txtAntiCol_Increment.Text = ""
                                            r.btnCreateReport.PerformClick()
                                            interpolated = rows(r).Length
                                        End Sub)
            Dim md = CsvRows(csv, 1).Select(Function(x) x(0)).ToArray
            Assert.Equal({0.0, 250, 500, 750, 1000, 1100, 1200, 1300}, md.Take(8))
            Assert.Equal({2000.0, 2250, 2500, 2750, 3000}, md.Skip(14))
            Assert.Equal(19, crit)
            Assert.Equal(8, least.Length)
            Dim at2500 = least.Single(Function(x) x.Contains(2500))
            Assert.Contains(845.71, at2500)
            Assert.Contains(2139.34, at2500)
            Dim exported = File.ReadAllLines(Path.Combine(p.Folder, "L.csv")), heads = exported(0).Split(","c).ToList
            Dim row2500 = exported.Skip(1).Select(Function(l) l.Split(","c)).Single(Function(c) c(heads.IndexOf("From MD")) = "2500.00")
            Assert.Equal({"845.71", "2139.34"}, {row2500(heads.IndexOf("Between Centers")), row2500(heads.IndexOf("To MD"))})
            Using x As New OfficeOpenXml.ExcelPackage(New FileInfo(Path.Combine(p.Folder, "L.xlsx")))
                Assert.Contains(x.Workbook.Worksheets.SelectMany(Function(ws) ws.Cells), Function(c) c.Text = "845.71")
            End Using
            Assert.Equal(8, dist)
            Assert.Equal(31, interpolated)
            Assert.DoesNotContain("Error", p.Shown)   ' no page of the previews failed
        End Using
    End Sub
End Class
