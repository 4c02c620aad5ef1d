Imports System.ComponentModel

''' <summary>The current readings a DD policy is checked against.</summary>
Public Class clsDD_Current
    Public CurrentSlideDistance, CurrentAzimuth, CurrentDistance, CurrentGamma, CUrrentInclination,
           CurrentResistivity, CurrentSeparation_Factor, CurrentTotalANgle As Double
End Class

''' <summary>One limit of a DD policy: the reading (code, see clsDDPolicy.GetConstraints) and its low and high values.</summary>
Public Class clsDD_Constraint
    Public Property DDConstraint As Integer
    Public Property LowValue As Double
    Public Property HighValue As Double
End Class

''' <summary>A target point of the envelope (the last station of a saved target curve).</summary>
Public Class DD_Target
    Public MD, Inc, Azm, TVD, NS, EW As Double
End Class

''' <summary>A saved target curve of the envelope.</summary>
Public Class DD_TargetCurve
    Public TargetCurve As New List(Of Surveys.Survey)
End Class

''' <summary>The DD envelope (JSON in NavEnvelope or the envelope file): target window, motor, sensor offset and saved targets.</summary>
Public Class DD_Envelope
    Public Class BoundaryWindow
        Public Above, Below, Left, Right As Double
    End Class
    Public Class Motor
        Public REVPERGAL, Motor_Yield As Double
    End Class
    Public DDBoundaryWindow As New BoundaryWindow
    Public DDMotor As New Motor
    Public Mag2Highside, BittoSurvey As Double
    Public Targets As New List(Of DD_Target)
    Public TargetCurves As New List(Of DD_TargetCurve)
End Class

''' <summary>A property grid that shows and edits one DD policy.</summary>
Public Class DD_PolicyGrid
    Inherits VisualHint.SmartPropertyGrid.PropertyGrid
    Public Sub New()
        SelectedObject = New clsDDPolicy
        PolicyGrids.Add(Me)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        PolicyGrids.Remove(Me)
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' The drilling simulator: from the tie-in survey it drills ahead at the set ROP in rotary or
''' slide mode and gives the MD, WOB, RPM and strokes that the WITS feed sends while
''' SimulatorRunning is set. InDrillCurve holds the critical points of the drill curve
''' (rows MD, Inc, Azm, TVD, NS, EW, DLS, TFA).
''' </summary>
Public Module Drill_Simulator
    Public Class Station
        Public MD, INC, AZM, TVD, NS, EW, DLS As Double
    End Class
    Public TieInSurvey As New Station
    Public InDrillCurve(,) As Double
    Public MDout, WOBout, RPMTotal, Strokesout, ROP As Double
    Public curDrillMode As String = "Rotary Drill"
    Private WithEvents Clock As New System.Windows.Forms.Timer With {.Interval = 1000}
    Private LastTick As Date

    Public Sub Start()
        If MDout < TieInSurvey.MD Then MDout = TieInSurvey.MD
        LastTick = Now
        SimulatorRunning = True
        Clock.Start()
    End Sub

    Public Sub [Stop]()
        Clock.Stop()
        SimulatorRunning = False
    End Sub

    ''' <summary>Advances the bit by ROP (per hour) over the time since the last tick; in slide mode the string does not turn.</summary>
    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        MDout += ROP * (Now - LastTick).TotalHours
        LastTick = Now
        If curDrillMode = "Slide Drill" Then RPMTotal = 0
        If InDrillCurve IsNot Nothing AndAlso MDout >= InDrillCurve(0, InDrillCurve.GetUpperBound(1)) Then [Stop]()
    End Sub
End Module

''' <summary>
''' The DD window (envelope and simulator). Differential raises DiffChanged, and
''' ReachLowerLimitDiff or ReachUpperLimitDiff when it reaches a limit.
''' </summary>
Public Class DD_Drilling
    Public Event DiffChanged()
    Public Event ReachLowerLimitDiff()
    Public Event ReachUpperLimitDiff()
    Public frmEnvelope As Form
    Public LowerLimitDiff As Double = 100
    Public UpperLimitDiff As Double = 500
    Private _Differential As Double

    Public Property Differential As Double
        Get
            Return _Differential
        End Get
        Set(value As Double)
            If value = _Differential Then Exit Property
            _Differential = value
            RaiseEvent DiffChanged()
            If value <= LowerLimitDiff Then RaiseEvent ReachLowerLimitDiff()
            If value >= UpperLimitDiff Then RaiseEvent ReachUpperLimitDiff()
        End Set
    End Property

    ''' <summary>Shows the window on page Subform (0 simulator, 1 envelope; -1 keeps the page shown).</summary>
    Public Sub ShowfrmMain(ByVal Subform As Integer)
        If frmEnvelope Is Nothing OrElse frmEnvelope.IsDisposed Then BuildForm()
        Dim tabs As TabControl = frmEnvelope.Controls(0)
        If Subform >= 0 AndAlso Subform < tabs.TabCount Then tabs.SelectedIndex = Subform
        frmEnvelope.Show()
        frmEnvelope.BringToFront()
    End Sub

    Private Sub BuildForm()
        frmEnvelope = New Form With {.Text = "Drilling", .Size = New Size(360, 320), .TopMost = True}
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        Dim sim As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        Dim env As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        tabs.TabPages.Add(New TabPage("Simulator"))
        tabs.TabPages.Add(New TabPage("Envelope"))
        tabs.TabPages(0).Controls.Add(sim)
        tabs.TabPages(1).Controls.Add(env)
        frmEnvelope.Controls.Add(tabs)
        Dim mode As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        mode.Items.AddRange({"Rotary Drill", "Slide Drill"})
        mode.SelectedItem = curDrillMode
        AddHandler mode.SelectedIndexChanged, Sub() curDrillMode = mode.SelectedItem
        sim.Controls.AddRange({New Label With {.Text = "Mode"}, mode})
        AddNumber(sim, "ROP", ROP, Sub(v) ROP = v)
        AddNumber(sim, "WOB", WOBout, Sub(v) WOBout = v)
        AddNumber(sim, "RPM", RPMTotal, Sub(v) RPMTotal = v)
        AddNumber(sim, "Strokes", Strokesout, Sub(v) Strokesout = v)
        Dim run As New CheckBox With {.Text = "Run", .Checked = SimulatorRunning}
        AddHandler run.CheckedChanged, Sub() If run.Checked Then Drill_Simulator.Start() Else Drill_Simulator.Stop()
        sim.Controls.Add(run)
        AddNumber(env, "Differential", Differential, Sub(v) Differential = v)
        AddNumber(env, "Lower limit", LowerLimitDiff, Sub(v) LowerLimitDiff = v)
        AddNumber(env, "Upper limit", UpperLimitDiff, Sub(v) UpperLimitDiff = v)
    End Sub

    Private Sub AddNumber(ByVal Panel As TableLayoutPanel, ByVal Caption As String, ByVal Value As Double, ByVal Apply As Action(Of Double))
        Dim n As New NumericUpDown With {.Maximum = 100000, .DecimalPlaces = 1, .Value = CDec(Math.Min(Math.Max(Value, 0), 100000))}
        AddHandler n.ValueChanged, Sub() Apply(n.Value)
        Panel.Controls.AddRange({New Label With {.Text = Caption}, n})
    End Sub
End Class

''' <summary>The DD envelope of the job and the DD policy grids that are open.</summary>
Public Module frmmodDD
    Public DDEnvelope As New DD_Envelope
    Public openclosetog As Boolean = True
    Friend ReadOnly PolicyGrids As New List(Of DD_PolicyGrid)

    ''' <summary>Expands (Open) or collapses the categories of every open policy grid; the next call does the opposite.</summary>
    Public Sub ExpandCats(ByVal Open As Boolean)
        For Each g As DD_PolicyGrid In PolicyGrids
            If Open Then g.ExpandAllGridItems() Else g.CollapseAllGridItems()
        Next
        openclosetog = Not Open
    End Sub

    ''' <summary>Saves the envelope as JSON in the job's NavEnvelope row (EnvData), where LoadEnvelopeData reads it.</summary>
    Public Sub UpdateData()
        SaveDataTo_NavTable("NavEnvelope", "ID", "TimeStamp", LT_Viewer.curJob.pdtID, Now.ToUniversalTime, True, "EnvData", Newtonsoft.Json.JsonConvert.SerializeObject(DDEnvelope))
    End Sub
End Module
