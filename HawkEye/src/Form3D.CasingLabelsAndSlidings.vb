Imports TrueVision3D
Imports DxVBLibA
Imports Surveys
Imports Steema.TeeChart

' Form3D: casing labels and meshes, the sliding intervals, and where the charts and the 3D view are shown.
Partial Public Class Form3D

    ''' <summary>Destroys the casing text mesh at station Index of casing curve IndexCurve; True when there was one.</summary>
    Public Function CheckCasingTextMesh(ByVal Index As Integer, ByVal IndexCurve As Integer) As Boolean
        If CasingText(Index, IndexCurve) Is Nothing Then Return False
        CasingText(Index, IndexCurve).Destroy()
        CasingText(Index, IndexCurve) = Nothing
        Return True
    End Function

    ''' <summary>Destroys the casing meshes of casing curve IndexCurve.</summary>
    Public Sub CleanCasingMeshes(ByVal IndexCurve As Integer)
        For i As Integer = 0 To CasingMesh.GetUpperBound(0)
            If CasingMesh(i, IndexCurve) IsNot Nothing Then CasingMesh(i, IndexCurve).Destroy() : CasingMesh(i, IndexCurve) = Nothing
        Next
    End Sub

    ''' <summary>The text mesh of the casing top at station Index: beside its casing mesh, its size (tag field 9) and MD in the tag.</summary>
    Public Function CreateCasingTextMesh(ByVal Index As Integer, ByVal IndexCurve As Integer) As TVMesh
        Dim m As TVMesh = Scene.CreateMeshBuilder("CasingText," & Index & "," & IndexCurve)
        Dim st As Survey = curXCasings(IndexCurve).XSurvey(Index)
        Dim p As D3DVECTOR = CasingMesh(Index, IndexCurve).GetPosition
        Dim f() As String = CasingMesh(Index, IndexCurve).Tag.Split("|"c)
        m.SetPosition(p.x + 0.5F, p.y, p.z)
        m.Tag = "CSG., " & f(9) & " @ " & Format(st.MD, "0.00")
        m.Enable(blnShow3DTextForCasings AndAlso blnCasingOn)
        Return m
    End Function

    ''' <summary>Labels each casing top of casing curve IndexCurve on the section view (Mode 1 puts them back at their default offsets).</summary>
    Public Sub CreateVSPCasingAnno(ByVal IndexCurve As Integer, ByVal Mode As Integer)
        If VSPCasingAnno Is Nothing Then ReDim VSPCasingAnno(CasingMesh.GetUpperBound(0), MaxNoCurves)
        Dim xc As XSurv = curXCasings(IndexCurve)
        Dim sizes() As String = xc.CasingSizes.Split("|"c), k As Integer = 0
        For i As Integer = 0 To VSPCasingAnno.GetUpperBound(0)
            If VSPCasingAnno(i, IndexCurve) IsNot Nothing Then TChartVSP.Chart.Tools.Remove(VSPCasingAnno(i, IndexCurve)) : VSPCasingAnno(i, IndexCurve) = Nothing
            If i >= xc.XSurvey.Count OrElse xc.XSurvey(i).Type <> "2" Then Continue For
            Dim a As New Tools.Annotation(TChartVSP.Chart) With {.Text = "CSG., " & If(k <= sizes.GetUpperBound(0), sizes(k), "") & " @ " & Format(xc.XSurvey(i).MD, "0.00")}
            k += 1
            AddHandler a.Click, AddressOf Anno_Click
            SetAnnoProperties(a, IndexCurve, i, -CInt(xc.XSurvey(i).DLS), Styles.PointerStyles.Rectangle)
            VSPCasingAnno(i, IndexCurve) = a
            MoveAnnotation(TChartVSP, CasingLinesVSP, a, i, IndexCurve, xc.plotflag AndAlso blnCasingOn, Mode = 1, blnShowCasingsLabels, False, True, 0)
        Next
    End Sub

    ''' <summary>Casings from the surface to each formation crossing (arrMD, MD order) whose formation gives a casing size, less its casing offset; they replace the curve's casings.</summary>
    Public Sub CreateCasingsFromLithologies(ByVal WellID As Integer, ByVal arrMD() As Double, ByVal arrTVD() As Double)
        With DataSet_Target.tblWellPathCasing
            TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
            TblWellPathCasingTableAdapter.FillByWellID(DataSet_Target.tblWellPathCasing, WellID)
            For Each r As DataRow In .Rows.Cast(Of DataRow).ToList
                r.Delete()
            Next
            For i As Integer = 0 To arrMD.GetUpperBound(0)
                Dim f As DataRow = DataSet_Target.tblWellpathFormation.Rows(arrLithology(i))
                If IsDBNull(f("CasingSize")) OrElse Val(f("CasingSize")) <= 0 Then Continue For
                Dim r As DataRow = .NewRow
                r("Well_ID") = WellID : r("Size") = f("CasingSize") : r("Top Depth") = 0
                r("Set Depth") = arrMD(i) - If(IsDBNull(f("CasingOffset")), 0, CDbl(f("CasingOffset")))
                r("Color") = -Color.Black.ToArgb : r("Depth_Flag") = 0
                .Rows.Add(r)
            Next
            TblWellPathCasingTableAdapter.Update(DataSet_Target.tblWellPathCasing)
        End With
        CreateXCasings(CurProject.Project_ID, WellID, False)
        ActivateRenderTV()
    End Sub

    ''' <summary>
    ''' The slides of the curves (all for -999, else NewWellID's): from each slide tag
    ''' ("TFPointer`start`length`..."), a sliding curve with a station at the slide's start and end,
    ''' and a mesh on the slide, shown by OnOffSlidingMesh.
    ''' </summary>
    Public Sub CreateXSlidings(ByVal ProjectID As Integer, ByVal NewWellID As Integer, ByVal blnNewWell As Boolean)
        If NewWellID = -999 Then curXSlidings.Clear()
        For c As Integer = 1 To CurXSurveys.Count
            Dim src As XSurv = CurXSurveys(c)
            If NewWellID <> -999 AndAlso src.Well_ID <> NewWellID Then Continue For
            Dim xs As New XSurv
            src.CopyProperties(xs, False)
            For Each tags As List(Of String) In src.SlideTag.Values
                If tags Is Nothing Then Continue For
                For Each t As String In tags
                    Dim f() As String = t.Split("`"c)
                    If f.Length < 3 Then Continue For
                    For Each md As Double In {Val(f(1)), Val(f(1)) + Val(f(2))}
                        Dim p As New InfoStation, ind As Integer
                        CalculateCurrentNED(True, md, ind, p, src.XSurvey, src, True)
                        xs.AddRow(md, p.Inc, p.Azm, 0, "", "", "")
                        With xs.XSurvey(xs.XSurvey.Count - 1)
                            .TVD = p.TVD : .NS = p.NS : .EW = p.EW
                        End With
                    Next
                Next
            Next
            If curXSlidings.IsContain(CStr(src.Well_ID)) Then curXSlidings(CStr(src.Well_ID)).XSurvey = xs.XSurvey Else curXSlidings.Add(xs, CStr(src.Well_ID))
            For i As Integer = 0 To SlidingMesh.GetUpperBound(0)
                If SlidingMesh(i, c) IsNot Nothing Then SlidingMesh(i, c).Destroy() : SlidingMesh(i, c) = Nothing
            Next
            For i As Integer = 0 To Math.Min(xs.XSurvey.Count - 2, SlidingMesh.GetUpperBound(0)) Step 2
                Dim a As Survey = xs.XSurvey(i), b As Survey = xs.XSurvey(i + 1)
                SlidingMesh(i, c) = Scene.CreateMeshBuilder("Sliding," & i & "," & c)
                SlidingMesh(i, c).SetPosition(CSng((a.NS + b.NS) / 2 * 0.05), CSng((-(a.TVD + b.TVD) / 2 + src.RefTVDtosubsea) * 0.05), CSng(-(a.EW + b.EW) / 2 * 0.05))
                SlidingMesh(i, c).ScaleMesh(1, CSng((b.MD - a.MD) * 0.05), 1)
                SlidingMesh(i, c).Tag = "Sliding|" & c & "|" & i & "|" & a.MD & "|" & b.MD
            Next
        Next
        OnOffSlidingMesh()
    End Sub

    ''' <summary>Shows the section view chart on the tab page.</summary>
    Public Sub AddVSPChart(ByVal Page As Control)
        Page.Controls.Add(TChartVSP)
        TChartVSP.Dock = DockStyle.Fill
    End Sub

    ''' <summary>Shows the plan view chart on the tab page.</summary>
    Public Sub AddTopViewChart(ByVal Page As Control)
        Page.Controls.Add(TChartTopView)
        TChartTopView.Dock = DockStyle.Fill
    End Sub

    ''' <summary>Shows the 3D view on the tab page.</summary>
    Public Sub Add3DScreen(ByVal Page As Control)
        Page.Controls.Add(Picture0)
        Picture0.Dock = DockStyle.Fill
        RenderTV(0, False)
    End Sub

    ''' <summary>Shows the 3D view in place of the NAV manager's picture box.</summary>
    Public Sub Add3DScreenToSplitContainer(ByVal Box As PictureBox)
        Box.Parent.Controls.Add(Picture0)
        Picture0.Dock = Box.Dock : Picture0.Bounds = Box.Bounds
        Picture0.BringToFront()
        RenderTV(0, False)
    End Sub

    ''' <summary>Draws a tab's caption, the selected tab highlighted.</summary>
    Private Sub DrawTabItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        Dim tc As TabControl = sender
        Dim selected As Boolean = e.Index = tc.SelectedIndex
        Using b As New SolidBrush(If(selected, Color.PaleGoldenrod, SystemColors.Control))
            e.Graphics.FillRectangle(b, e.Bounds)
        End Using
        Using f As New Font(e.Font, If(selected, FontStyle.Bold, FontStyle.Regular))
            TextRenderer.DrawText(e.Graphics, tc.TabPages(e.Index).Text, f, e.Bounds, Color.Black, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Using
    End Sub
End Class
