' Form3D: the curve nodes of the project tree.
Imports Xceed.SmartUI.Controls.TreeView
Imports Xceed.SmartUI.Controls.OptionList
Partial Public Class Form3D
    ''' <summary>
    ''' The curve nodes (key and tag "CUR`id", its id the tool tip, ticked when plotted) of the slot of SlotNode: all its curves for WellID -999, else
    ''' WellID alone (added when blnNewWell, else renamed). Plans with a root plan go under that plan's node.
    ''' </summary>
    Public Sub CreateCurveNode(ByVal SlotNode As Node, ByVal RefSlotID As Integer, ByVal blnChecked As Boolean, ByVal WellID As Integer, ByVal blnNewWell As Boolean)
        If SlotNode Is Nothing Then Exit Sub
        Dim SlotID As Integer = CInt(CStr(SlotNode.Tag).Split("`"c)(1))
        If WellID <> -999 AndAlso Not blnNewWell AndAlso CurXSurveys.IsContain(CStr(WellID)) AndAlso CurXSurveys(CStr(WellID)).CheckBoxCurve IsNot Nothing Then
            CurXSurveys(CStr(WellID)).CheckBoxCurve.Text = CurXSurveys(CStr(WellID)).Curvename
            Exit Sub
        End If
        Dim rootFirst = From k In Enumerable.Range(1, CurXSurveys.Count) Let x = CurXSurveys(k)
                        Where x.SlotID = SlotID AndAlso Not x.IsDeleted AndAlso (WellID = -999 OrElse x.Well_ID = WellID) Order By If(x.RootPlanID > 0, 1, 0) Select x
        For Each x As XSurv In rootFirst
            Dim n As New CheckBoxNode(x.Curvename)
            n.Key = "CUR`" & x.Well_ID : n.Tag = "CUR`" & x.Well_ID : n.ToolTipText = CStr(x.Well_ID)
            n.ImageIndex = If(x.SurveyType.ToUpper = "SURVEY", 7, 13)
            n.Checked = blnChecked AndAlso x.plotflag
            If x.IsCurrent AndAlso BoldTreeviewFont IsNot Nothing Then n.Font = BoldTreeviewFont
            AddHandler n.CheckedChanged, AddressOf Curve_CheckedChanged
            Dim parent As Node = SlotNode
            If x.RootPlanID > 0 AndAlso CurXSurveys.IsContain(CStr(x.RootPlanID)) AndAlso CurXSurveys(CStr(x.RootPlanID)).CheckBoxCurve IsNot Nothing Then parent = CurXSurveys(CStr(x.RootPlanID)).CheckBoxCurve
            parent.Items.Add(n)
            x.CheckBoxCurve = n
        Next
    End Sub

    ''' <summary>Ticking a curve node shows its curve, unticking hides it.</summary>
    Private Sub Curve_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim id As String = CStr(sender.Tag).Split("`"c)(1)
        If Not CurXSurveys.IsContain(id) Then Exit Sub
        Dim xs As XSurv = CurXSurveys(id)
        xs.plotflag = sender.Checked
        For s As Integer = 0 To StationMesh.GetUpperBound(0)
            If xs.IndexCurve >= 0 AndAlso StationMesh(s, xs.IndexCurve) IsNot Nothing Then StationMesh(s, xs.IndexCurve).Enable(xs.plotflag)
        Next
        If xs.IndexCurve >= 0 Then ShowCurveOnCharts(xs)
        ActivateRenderTV()
    End Sub
End Class
