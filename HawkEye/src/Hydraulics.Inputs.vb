''' <summary>The rest of the BHA of the hydraulics window: its casings, units, torque-and-drag and hydraulic inputs.</summary>
Partial Public Class LT_BHAINFO
    Public Property TorqueandDrag As New LT_TDInputs
    Private Casings As New List(Of LT_Casing)
    ''' <summary>The job's casings, which are also the torque-and-drag general sections.</summary>
    Public Property CasingList As List(Of LT_Casing)
        Get
            Return Casings
        End Get
        Set(ByVal value As List(Of LT_Casing))
            Casings = value
            TorqueandDrag.GeneralSections = value
        End Set
    End Property
    ''' <summary>The BHA's planned flow rates by depth (TBLBHAHYDINPUTS).</summary>
    Public Property HydraulicInputs As New Dataset_Target.TBLBHAHYDINPUTSDataTable

    Public ReadOnly Property Units As String
        Get
            Return FeetorMeters()
        End Get
    End Property

    ''' <summary>True when a flow rate can be had without the flow channel: the job has pumps or the BHA planned flow rates.</summary>
    Public ReadOnly Property GetFlow As Boolean
        Get
            Return mod_Hydraulics.Pumps.Count > 0 OrElse HydraulicInputs.Rows.Count > 0
        End Get
    End Property
End Class

''' <summary>The torque-and-drag inputs of a BHA: the readings of the latest time-log row and the hole sections.</summary>
Public Class LT_TDInputs
    ''' <summary>When set, the open hydraulics window follows each new time-log row.</summary>
    Public Property AutoCalc As Boolean = True
    Public Property OpParameters As New Dictionary(Of String, Double)
    ''' <summary>The job's casings (LT_BHAINFO.CasingList); UserSections, those the user adds.</summary>
    Public Property GeneralSections As New List(Of LT_Casing)
    Public Property UserSections As New List(Of LT_Casing)
End Class

Namespace Global.CommonHawkeyeClasses
    ''' <summary>A tblJobPumpsHydraulics row: bore (liner), rod and stroke length in inches, efficiency in percent.</summary>
    Partial Public Class LT_PumpInfo
        Public Property Cylinders As Integer
        Public Property Liner As Single
        Public Property Rod As Single
        Public Property Stroke As Single
        Public Property Efficiency As Single
    End Class
End Namespace

''' <summary>The job's mud pumps and the flow rate their strokes give.</summary>
Public Module mod_Hydraulics
    ''' <summary>The pumps of the job in use, pump 1 first.</summary>
    Public Pumps As New List(Of CommonHawkeyeClasses.LT_PumpInfo)

    Private Function ToPumps(ByVal Rows As IEnumerable(Of DataRow)) As List(Of CommonHawkeyeClasses.LT_PumpInfo)
        Dim N = Function(r As DataRow, c As String) If(IsNumeric(r(c)), CDbl(r(c)), 0)
        Return Rows.Select(Function(r) New CommonHawkeyeClasses.LT_PumpInfo With {.Cylinders = N(r, "Cylinders"), .Liner = N(r, "Liner"),
                               .Rod = N(r, "Rod"), .Stroke = N(r, "Stroke"), .Efficiency = N(r, "Efficiency")}).ToList
    End Function

    ''' <summary>Makes the job's pumps in the Winsurv2 database the pumps in use, and returns them.</summary>
    Public Function GetPumpsDataFromWinSurv2(ByVal JobID As String) As List(Of CommonHawkeyeClasses.LT_PumpInfo)
        Dim t As DataTable = New WorkWithWS2.WorkWS2(HawkEyeFilePath, Winsurv2FilePath, JobID, "").Query("SELECT * FROM tblJobPumpsHydraulics WHERE [Job ID] = ? ORDER BY PumpID", JobID)
        Pumps = ToPumps(t.Rows.Cast(Of DataRow))
        Return Pumps
    End Function

    ''' <summary>Makes the job's pumps in the HawkEye database (as the pump list dialog keeps them) the pumps in use.</summary>
    Public Sub LoadPumps(ByVal JobID As String)
        Dim t As New DataTable
        Call New Dataset_TargetTableAdapters.tblJobPumpsHydraulicsTableAdapter().Fill(t)
        Pumps = ToPumps(t.Rows.Cast(Of DataRow).Where(Function(r) r("Job ID").ToString = JobID).OrderBy(Function(r) CInt(r("PumpID"))))
    End Sub

    ''' <summary>The flow rate (gpm) of pumps 1 to 3 at the given strokes per minute, as SVGToolFaces reckons a pump's.</summary>
    Public Function CalculateFlowRateForNav(ByVal Stroke1 As Double, ByVal Stroke2 As Double, ByVal Stroke3 As Double) As Double
        Dim spm() As Double = {Stroke1, Stroke2, Stroke3}
        Dim svg As New Global.SVGToolFaces.SVGToolFaces
        Dim q As Double
        For i As Integer = 0 To Math.Min(2, Pumps.Count - 1)
            With Pumps(i)
                q += svg.GETFLOWRATEFROMSTROKES(.Cylinders, .Liner, .Rod, .Stroke, spm(i), .Efficiency)
            End With
        Next
        Return q
    End Function
End Module

Partial Module LT_LogModule
    Public HTDUnits As String
    Public TDInputs As LT_TDInputs
    Public TDParameters As Dictionary(Of String, Double)
    Public TDsections, TDUserSections As List(Of LT_Casing)
    Public Hydinputs As Dataset_Target.TBLBHAHYDINPUTSDataTable
    ''' <summary>The open hydraulics window's updater; Nothing until the window is opened.</summary>
    Public Hydform As Hydraulics

    ''' <summary>
    ''' Loads the work curve's job pumps and its last BHA's planned flows, and reads the latest time-log row into
    ''' the torque-and-drag parameters. OpenForm: the hydraulics window is being opened and follows the time log.
    ''' </summary>
    Public Sub UpdateParameterDictionary(ByVal OpenForm As Boolean)
        If BHAHydraulics Is Nothing Then BHAHydraulics = New LT_BHAINFO
        If CurXSurveys.IsContain(indexWorkCurve) Then
            Dim curve As Surveys.XSurv = CurXSurveys(CStr(indexWorkCurve))
            LoadPumps(curve.Jobno)
            BHAHydraulics.HydraulicInputs.Clear()
            If curve.XSurvey.Count > 0 Then
                Call New Dataset_TargetTableAdapters.TBLBHAHYDINPUTSTableAdapter().FillByJobIDAndBHANo(BHAHydraulics.HydraulicInputs, curve.Jobno, Val(curve.XSurvey(curve.XSurvey.Count - 1).BHAno))
            End If
        End If
        ReadOpParameters()
        If OpenForm Then
            TDInputs = BHAHydraulics.TorqueandDrag
            Hydform = New Hydraulics
        End If
    End Sub

    Private Sub ReadOpParameters()
        Dim channels As New Dictionary(Of String, Integer) From {{"Bit Depth", TS.BitDepth}, {"Hole Depth", TS.HoleDepth}, {"WOB", TS.WOB},
            {"RPM", TS.RPM}, {"Torque", TS.Torque}, {"Hook Load", TS.HookLoad}, {"Pipe Pressure", TS.PipePress}, {"Flow Rate", TS.FlowRate}}
        With BHAHydraulics.TorqueandDrag.OpParameters
            For Each c As KeyValuePair(Of String, Integer) In channels
                Dim v As Double = LiveValue(c.Value)
                If Not Double.IsNaN(v) Then .Item(c.Key) = v
            Next
            If Double.IsNaN(LiveValue(TS.FlowRate)) AndAlso BHAHydraulics.GetFlow Then .Item("Flow Rate") = CalculateFlowRate()
        End With
    End Sub

    ''' <summary>The reading of a channel in the latest time-log row; NaN when absent, null or not a number.</summary>
    Private Function LiveValue(ByVal Index As Integer) As Double
        If Index < 0 OrElse arrTimeLog Is Nothing OrElse Index > arrTimeLog.GetUpperBound(0) OrElse Not IsNumeric(arrTimeLog(Index)) Then Return Double.NaN
        If arrTimeNull IsNot Nothing AndAlso Index <= arrTimeNull.GetUpperBound(0) AndAlso arrTimeLog(Index) = arrTimeNull(Index) Then Return Double.NaN
        Return CDbl(arrTimeLog(Index))
    End Function

    ''' <summary>The flow rate from the pump strokes of the latest time-log row, else the BHA's planned flow at the bit depth, else 0.</summary>
    Public Function CalculateFlowRate() As Double
        Dim spm() As Double = {TS.SPM1, TS.SPM2, TS.SPM3}.Select(Function(i) LiveValue(i)).Select(Function(v) If(Double.IsNaN(v), 0, v)).ToArray
        Dim q As Double = CalculateFlowRateForNav(spm(0), spm(1), spm(2))
        If q > 0 OrElse BHAHydraulics Is Nothing Then Return q
        Dim depth As Double = LiveValue(TS.BitDepth)
        Dim planned As DataRow = BHAHydraulics.HydraulicInputs.Rows.Cast(Of DataRow).LastOrDefault(Function(r) IsNumeric(r("Depth")) AndAlso IsNumeric(r("Flowrate")) AndAlso CDbl(r("Depth")) <= depth)
        Return If(planned Is Nothing, 0, CDbl(planned("Flowrate")))
    End Function

    Partial Public Class Hydraulics
        ''' <summary>Puts the latest time-log bit depth and flow rate into the open hydraulics window and recalculates it.</summary>
        Public Sub UpdateInputs()
            If Window Is Nothing OrElse Window.IsDisposed OrElse Not Window.Visible Then Exit Sub
            ReadOpParameters()
            With BHAHydraulics.TorqueandDrag.OpParameters
                If .ContainsKey("Bit Depth") Then BitDepth = .Item("Bit Depth")
                If .ContainsKey("Flow Rate") Then Flow = .Item("Flow Rate")
            End With
            ShowHydTDForm(True)
        End Sub
    End Class
End Module
