Partial Module LT_LogModule
    ''' <summary>The BHA of the work curve's last station, its casings and its flow, for the hydraulics window.</summary>
    Public BHAHydraulics As LT_BHAINFO

    ''' <summary>
    ''' BHA hydraulics: reads the BHA items, the job casings and the hydraulic inputs
    ''' (TBLBHAHYDINPUTS) of the work curve's job, and shows the annular velocity of each BHA item
    ''' in the open hole or casing around it.
    ''' </summary>
    Public Class Hydraulics
        Private Shared Casings As New List(Of LT_Casing)
        Private Shared Items As New List(Of LT_BHAITEM)
        Private Shared UnitName As String = "ft"
        Private Shared Window As Form
        Private Shared Flow, BitDepth As Double

        ''' <summary>Loads the BHA (BHANo, or the last station's when 0) at Depth (or the last station's MD when 0); Show opens the window.</summary>
        Public Shared Sub GetBHADataFromHawkEye(ByVal Show As Boolean, ByVal BHANo As Integer, ByVal Depth As Double)
            If Not CurXSurveys.IsContain(indexWorkCurve) Then Exit Sub
            Dim curve As Surveys.XSurv = CurXSurveys(CStr(indexWorkCurve))
            If curve.XSurvey.Count = 0 Then Exit Sub
            Dim last As Surveys.Survey = curve.XSurvey(curve.XSurvey.Count - 1)
            If BHANo = 0 Then BHANo = Val(last.BHAno)
            If Depth = 0 Then Depth = last.MD
            If BHAHydraulics Is Nothing Then BHAHydraulics = New LT_BHAINFO
            Dim t As New Dataset_Target.tblBHAitemsDataTable
            Call New Dataset_TargetTableAdapters.tblBHAitemsTableAdapter().FillByJobNoAndBHANo(t, curve.Jobno, BHANo)
            BHAHydraulics.BHAItems.Clear()
            For Each r As DataRow In t.Rows
                BHAHydraulics.BHAItems.Add(New LT_BHAITEM With {.ID = Num(r, "ID"), .OD = Num(r, "OD"), .Length = Num(r, "Length")})
            Next
            Dim h As New Dataset_Target.TBLBHAHYDINPUTSDataTable
            Call New Dataset_TargetTableAdapters.TBLBHAHYDINPUTSTableAdapter().FillByJobIDAndBHANo(h, curve.Jobno, BHANo)
            Dim rows As DataRow() = h.Select("Depth <= " & Depth.ToString(Globalization.CultureInfo.InvariantCulture), "Depth DESC")
            Flow = If(rows.Length > 0, CDbl(rows(0)("Flowrate")), 0)
            BHAHydraulics.CasingList = GetCasingInfo()
            BitDepth = Depth
            If Show Then
                TransferCasingtoHydraulics(BHAHydraulics.CasingList)
                SetupHydBHAItems(BHAHydraulics.BHAItems)
                ShowHydTDForm(True)
            End If
        End Sub

        Private Shared Function Num(ByVal r As DataRow, ByVal Col As String) As Double
            Return If(r.Table.Columns.Contains(Col) AndAlso IsNumeric(r(Col)), CDbl(r(Col)), 0)
        End Function

        ''' <summary>The job's casings (tbljobcasing of the 3D form), shallowest first.</summary>
        Public Shared Function GetCasingInfo() As List(Of LT_Casing)
            Dim lst As New List(Of LT_Casing)
            For Each r As DataRow In LT_Viewer.frm3D.DataSet_Target.tbljobcasing.Select("", "[Top Depth]")
                lst.Add(New LT_Casing With {.RunAfter = Num(r, "Run_After_BHA_No"), .NominalSize = Val(r("Size").ToString), .ID = Num(r, "ID"),
                        .OD = Num(r, "OD"), .Weight = Num(r, "Weight"), .TopDepth = Num(r, "Top Depth"), .SetDepth = Num(r, "Set Depth")})
            Next
            Return lst
        End Function

        Public Shared Sub TransferCasingtoHydraulics(ByVal CasingList As List(Of LT_Casing))
            Casings = If(CasingList, New List(Of LT_Casing))
        End Sub

        Public Shared Sub SetupHydBHAItems(ByVal BHAItems As List(Of LT_BHAITEM))
            Items = If(BHAItems, New List(Of LT_BHAITEM))
        End Sub

        Public Shared Sub TransferToMyUnitsFromClass(ByVal Units As Object)
            UnitName = If(Units Is Nothing, "ft", Units.ToString)
        End Sub

        ''' <summary>
        ''' Lists each BHA item, bottom up from the bit depth, with the hole around it (the ID of
        ''' the deepest casing set below it, else the bit size, the first item's OD) and the
        ''' annular velocity 24.51 Q / (Dh² - OD²) in ft/min (Q in gpm, diameters in inches).
        ''' </summary>
        Public Shared Sub ShowHydTDForm(ByVal Show As Boolean)
            Dim t As New DataTable
            For Each c As String In {"Item", "From (" & UnitName & ")", "OD (in)", "Hole (in)", "Annular velocity (ft/min)"}
                t.Columns.Add(c)
            Next
            Dim q As Double = Flow
            Dim bottom As Double = BitDepth
            Dim bit As Double = If(Items.Count > 0, Items(0).OD, 0)
            For i As Integer = 0 To Items.Count - 1
                Dim top As Double = bottom - Items(i).Length
                Dim cs As LT_Casing = Casings.Where(Function(c) c.SetDepth >= bottom AndAlso c.TopDepth <= top).OrderBy(Function(c) c.ID).FirstOrDefault
                Dim dh As Double = If(cs Is Nothing, bit, cs.ID)
                Dim area As Double = dh ^ 2 - Items(i).OD ^ 2
                t.Rows.Add(i + 1, Format(top, "0.00"), Items(i).OD, dh, If(area > 0, Format(24.51 * q / area, "0.0"), "-"))
                bottom = top
            Next
            If Window Is Nothing OrElse Window.IsDisposed Then
                Window = New Form With {.Text = "BHA Hydraulics", .Size = New Size(560, 360)}
                Window.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True})
            End If
            CType(Window.Controls(0), DataGridView).DataSource = t
            Window.Text = "BHA Hydraulics - flow " & Format(q, "0") & " gpm"
            If Show Then Window.Show() Else Window.Hide()
        End Sub
    End Class
End Module
