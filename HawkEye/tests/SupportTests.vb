Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Surveys

Public Class SupportTests
    Implements IDisposable
    Private frm As Form3D

    ''' <summary>The test's main form goes with its timers, so none of them runs into the next test.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If frm IsNot Nothing Then frm.Dispose()
    End Sub

    ''' <summary>A new main form with one computed curve (SurveyID 1, slot 7) as the current curve.</summary>
    Private Function MainFormWithCurve(ParamArray Stations As Double()()) As Form3D
        GeneralModule.LENUNIT = True
        frm = New Form3D
        GetType(Form3D).Assembly.GetType("HawkEye.LT_Viewer").GetField("frm3D").SetValue(Nothing, frm)
        CurProject = New clsProject With {.LastDrillingSite = 7, .LastStructure = 3}
        Dim c As New XSurv With {.SurveyID = "1", .Curvename = "Plan A", .SlotID = 7}
        For Each s As Double() In Stations
            c.AddRow(s(0), s(1), s(2), 0, "MWD")
        Next
        If Stations.Length > 0 Then Xsurveycalculation(0, c, 3)
        CurXSurveys.Clear()
        CurXSurveys.Add(c, "1")
        indexCurrentCurve = 1
        Return frm
    End Function

    ''' <summary>Clicks a menu item of the form and returns the text of the viewer it opens (Nothing when none opens).</summary>
    Private Shared Function ClickAndReadViewer(ByVal frm As Form3D, ByVal Item As String) As String
        Dim shown As String = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If TypeOf f Is frmTextViewer Then shown = f.Controls("LASDATA").Text : f.Close()
                               Next
                           End Sub
        t.Start()
        CType(GetType(Form3D).GetProperty(Item, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), ToolStripItem).PerformClick()
        t.Dispose()
        Return shown
    End Function

    <Fact>
    Public Sub ExportCurrentCurveAsLASAndSurveyLists()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hawkeye-las-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        Dim frm As Form3D = MainFormWithCurve({0, 0, 0}, {1000, 0, 0}, {2000, 30, 90})
        Dim last As Survey = CurXSurveys(1).XSurvey(2)

        Dim las As String() = ClickAndReadViewer(frm, "LAS").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Contains(" STRT.FT 0.00 : START DEPTH", las)
        Assert.Contains(" STOP.FT 2000.00 : STOP DEPTH", las)
        Dim data As String() = las.SkipWhile(Function(l) Not l.StartsWith("~A")).Skip(1).ToArray
        Assert.Equal(3, data.Length)
        Dim v As Double() = data(2).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray
        Assert.Equal({2000, 30, 90, Math.Round(last.TVD, 2), Math.Round(last.NS, 2), Math.Round(last.EW, 2)}, v.Take(6).ToArray)
        Assert.True(last.EW > 250)

        Dim mms As String() = ClickAndReadViewer(frm, "MMS").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(4, mms.Length)
        Assert.Equal("   2000.00   30.00   90.00", mms(3))
        Dim dimms As String() = ClickAndReadViewer(frm, "DIMMS").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(last.TVD.ToString("0.00", Globalization.CultureInfo.InvariantCulture), dimms(3).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(3))
        Dim say As String() = ClickAndReadViewer(frm, "SAYWINSERVE").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Plan A  3 STATIONS", say(0))
        Assert.Equal("    3    2000.00   30.00   90.00", say(3))
        Assert.True(File.Exists(Path.Combine(dir, "SURVEYS.SAY")))
    End Sub

    ''' <summary>A curve without stations: the LAS file is still written, but no SAY list and no viewer.</summary>
    <Fact>
    Public Sub ExportOfEmptyCurve()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hawkeye-las-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        Dim frm As Form3D = MainFormWithCurve()
        Assert.Contains(" STOP.FT 0.00 : STOP DEPTH", ClickAndReadViewer(frm, "LAS"))
        Assert.Null(ClickAndReadViewer(frm, "SAYWINSERVE"))
        Assert.False(File.Exists(Path.Combine(dir, "SURVEYS.SAY")))
    End Sub

    ''' <summary>Types lines into the main form's command line and returns the choices it lists.</summary>
    Private Shared Function TypeCommands(ByVal frm As Form3D, ParamArray Lines As String()) As String()
        Dim cmd As Control = frm.Controls.Find("CtrlCOMMANDLINE1", True)(0)
        Dim txt As TextBox = cmd.Controls.OfType(Of TextBox).First
        Dim onKeyDown As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
        For Each l As String In Lines
            txt.Text = l
            onKeyDown.Invoke(txt, {New KeyEventArgs(If(l = "", Keys.Escape, Keys.Enter))})
        Next
        Return cmd.Controls.OfType(Of ListBox).First.Items.Cast(Of String).ToArray
    End Function

    <Fact>
    Public Sub CommandLineListsWellpathsOfCurrentSlot()
        Dim frm As Form3D = MainFormWithCurve({0, 0, 0})
        CurXSurveys.Add(New XSurv With {.SurveyID = "2", .Curvename = "Other slot", .SlotID = 8}, "2")
        CurXSurveys.Add(New XSurv With {.SurveyID = "3", .Curvename = "Deleted", .SlotID = 7, .IsDeleted = True}, "3")
        Assert.Equal({"Plan A"}, TypeCommands(frm, "WELLPATH"))
    End Sub

    ''' <summary>The row with every column but the key set to zero, empty or False.</summary>
    Friend Shared Function Blank(ByVal Row As Object) As Object
        For Each c As Object In Row.Table.Columns
            If Not c.AutoIncrement Then Row(c) = If(c.DataType Is GetType(String), "", If(c.DataType Is GetType(Boolean), CObj(False), Convert.ChangeType(0, c.DataType)))
        Next
        Return Row
    End Function

    ''' <summary>Targets offered: those named on the typed target lines, then the shape targets (not hard or lease lines) of the current structure, or of the current slot with OPTION:SLOT; target planes are the LITH shapes.</summary>
    <Fact>
    Public Sub CommandLineListsTargets()
        Dim frm As Form3D = MainFormWithCurve()
        frm.XTARGETS = New XTargets
        Dim ds As Object = GetType(Form3D).GetProperty("DataSet_Target", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm)
        For Each t In {({"Box", "SHAPE", "RECTANGLE", 3, 0}), ({"Lease", "SHAPE", "LEASE LINE", 3, 7}), ({"Far", "SHAPE", "CIRCLE", 4, 7}), ({"Top sand", "PLANE", "LITH", 3, 0})}
            Dim r As Object = Blank(ds.TARGETS.NewRow)
            r.NAME = t(0) : r.TARGETTYPE = t(1) : r.SHAPE = t(2) : r.Struct_ID = t(3) : r.SLOT_Assigned = t(4)
            ds.TARGETS.Rows.Add(r)
            Dim p As Object = Blank(ds.TARGPOLY.NewRow)
            p("TARG ID") = r.TARG_ID
            ds.TARGPOLY.Rows.Add(p)
            frm.XTARGETS.Add(New XTarget(r, frm.XTARGETS.Count + 1, 0, 0, False), CStr(r.TARG_ID))
        Next
        Assert.Equal({"Box"}, TypeCommands(frm, "TARGET"))
        Assert.Equal({"Typed", "Box"}, TypeCommands(frm, "", "T1:Typed,100,200,5000", "TARGET"))
        Assert.Equal({"Box"}, TypeCommands(frm, "", "note", "TARGET"))
        Assert.Equal({"Far"}, TypeCommands(frm, "", "OPTION:SLOT", "TARGET"))
        Assert.Equal({"Top sand"}, TypeCommands(frm, "", "TARGETPLANE"))
    End Sub

    ''' <summary>A vertical-phase policy with an azimuth limit exceeded and a 15 ft slide: advised at the start depth, finished at the end depth; a lateral-phase policy is advised the same way.</summary>
    <Fact>
    Public Sub DDPolicyAdvisesSlideThenFinishes()
        Dim p As New clsDDPolicy With {.Status = "0", .CurrentPhase = "0", .StartMD = 1000, .EndMD = 1015, .CurrentCorrectionPolicy = clsDDPolicy.CorrectionPolicy.Immediate}
        p.CurrentConstraints.Add(New clsDD_Constraint With {.DDConstraint = 1, .LowValue = 10, .HighValue = 20})
        p.Values.CurrentAzimuth = 15
        p.Values.CurrentSlideDistance = 15
        currentMD = 990
        Assert.Null(p.CheckonStatus())
        currentMD = 1000
        Assert.Equal("Per Policy - Lower Constraint for Low Limit|Azimuth for correction exceeded.  Begin slide now for 15 MD", p.GetCurrentDecision(1000))
        Assert.Equal("1", p.Status)
        currentMD = 1015
        Assert.Equal("Slide has been executed", p.CheckonStatus())
        Assert.Equal("2", p.Status)
        p.Status = 0 : p.CurrentPhase = "3"
        Assert.Equal("Per Policy - Lower Constraint for Low Limit|Azimuth for correction exceeded.  Begin slide now for 15 MD", p.CheckonStatus())
    End Sub

    ''' <summary>Each limit is counted in its own slot; with none exceeded the policy rotates and stays Pending; a slide under the minimum or a None policy goes back to Pending; one over the maximum is cut to it.</summary>
    <Fact>
    Public Sub DDPolicyRules()
        currentMD = 1000
        Dim p As New clsDDPolicy With {.Status = "0", .CurrentPhase = "0", .StartMD = 990, .CurrentMDNextConnection = 1030, .CurrentCorrectionPolicy = clsDDPolicy.CorrectionPolicy.Constrained_to_Connection}
        p.CurrentConstraints.Add(New clsDD_Constraint With {.DDConstraint = 0, .LowValue = 10, .HighValue = 20})
        p.Values.CUrrentInclination = 5
        Assert.Equal("Per Policy - Rotate to next connection Pt", p.CheckonStatus())
        Assert.Equal("0", p.Status)
        p.Values.CUrrentInclination = 12 : p.Values.CurrentSlideDistance = 5
        Assert.Contains("is less than 6", p.CheckonStatus())
        Assert.Equal("0", p.Status)
        p.Values.CurrentSlideDistance = 30
        Assert.EndsWith("limited to 22 MD. Slide will start at 1008 MD", p.CheckonStatus())
        p.Status = 0 : p.CurrentMDNextConnection = 1000
        Assert.EndsWith("continue after connection for 12 MD", p.CheckonStatus())
        p.Status = 0 : p.CurrentCorrectionPolicy = clsDDPolicy.CorrectionPolicy.None
        Assert.Equal("Per Policy - Drilling to KOP without DD correction...", p.CheckonStatus())
        Assert.Equal("0", p.Status)
    End Sub

    ''' <summary>Job 72: the DD policy editor put on a form shows a policy grid under each phase's label, each with a policy of its own.</summary>
    <Fact>
    Public Sub DDPolicyControlShowsEachPhasesPolicy()
        Using f As New Form, c As New DD_PolicyControl With {.Dock = DockStyle.Fill}
            f.Controls.Add(c)
            f.Show()
            Dim policies = Enumerable.Range(0, 4).Select(Function(i) CType(c.TableLayoutPanel1.GetControlFromPosition(i, 1), DD_PolicyGrid).SelectedObject).ToList
            Assert.All(policies, Sub(p) Assert.IsType(Of clsDDPolicy)(p))
            Assert.Equal(4, policies.Distinct.Count)
        End Using
    End Sub
End Class
