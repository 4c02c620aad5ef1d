Imports TrueVision3D
Partial Public Class Form3D
    ''' <summary>The borehole viewport, Viewports(0).</summary>
    Public Const _Borehole As Short = 0

    Private Function ConvertToFraction(ByVal Inches As Double) As String
        Return New Casing().ConvertToFraction(Inches)
    End Function

    ''' <summary>Removes the annotation of station Station of well WellID before the station goes.</summary>
    Public Sub Delete3DAnno(ByVal WellID As Integer, ByVal Station As Integer)
        Dim st As Survey = CurXSurveys(CStr(WellID)).XSurvey(Station)
        If CInt(st.IndexOfAnno) <> -1 Then ProcessDeleteAnno(CInt(st.IndexOfAnno), WellID, st.MD)
        st.IndexOfAnno = -1
    End Sub

    ''' <summary>Rebuilds the proximity table on the next render, from any thread.</summary>
    Public Sub UpdateProximity()
        If InvokeRequired Then Invoke(New MethodInvoker(AddressOf UpdateProximity)) : Exit Sub
        blnForceUpdateProximity = True
        RenderTV(0, False)
    End Sub

    ''' <summary>The proximity panel's boxes: Calculate turns the least distance scan on or off; True, Normal and TVD the kinds of distance listed.</summary>
    Private Sub ProximityBoxes_CheckedChanged(sender As Object, e As EventArgs) Handles chkCalculateProximity.CheckedChanged, chkTrueProximity.CheckedChanged,
                                                                                        chkNormalProximity.CheckedChanged, chkTVDProximity.CheckedChanged
        Dim isOn As Boolean = CType(sender, CheckBox).Checked
        Select Case CType(sender, Control).Name
            Case "chkCalculateProximity" : blnCalculateProximity = isOn
            Case "chkTrueProximity" : blnTrueProximity = isOn
            Case "chkNormalProximity" : blnNormalproximity = isOn
            Case "chkTVDProximity" : blnTVDproximity = isOn
        End Select
        UpdateProximity()
    End Sub

    ''' <summary>Sets the well tubes to diameter Diameter; each tube keeps its length (tag field 3).</summary>
    Public Sub ChangeWellDiameter(ByVal Diameter As Double)
        CasingMinRadius = Diameter
        Dim r As Single = CSng(Diameter * 0.05 * 5)
        For Each m As TVMesh In StationMesh
            If m IsNot Nothing AndAlso m.Tag IsNot Nothing Then m.ScaleMesh(r, CSng(Val(CStr(m.Tag).Split("|"c)(3)) * 0.05), r)
        Next
        ActivateRenderTV()
    End Sub

    ''' <summary>Gives every curve material its line colour at the alpha WellTranslucency.</summary>
    Public Sub ChangeWellTranslucency()
        For c As Integer = 1 To CurXSurveys.Count
            Dim xs As XSurv = CurXSurveys(c)
            Dim m As Integer = TVGlobalsForForm3D.GetMat("Curve" & xs.Well_ID)
            If m = 0 Then Continue For
            Dim col As Color = Color.FromArgb(If(xs.LineColor > 0, -xs.LineColor, xs.LineColor))
            MatFactory.SetAmbient(m, 0, 0, 0, WellTranslucency)
            MatFactory.SetDiffuse(m, 1, 1, 1, WellTranslucency)
            MatFactory.SetEmissive(m, col.R / 255, col.G / 255, col.B / 255, WellTranslucency)
        Next
    End Sub

    ''' <summary>Stores Argb as curve CurveID's line colour (-ARGB) and recolours its tube.</summary>
    Public Sub ChangeSurveyColor(ByVal CurveID As Integer, ByVal Argb As Integer)
        If Not CurXSurveys.IsContain(CurveID) Then Exit Sub
        Dim xs As XSurv = CurXSurveys(CStr(CurveID))
        xs.LineColor = -Argb
        CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, CInt(xs.SurveyID), False, False, True, 0, False)
    End Sub

    ''' <summary>Makes the wall depth labels again, so they take the current axis font colour.</summary>
    Public Sub Change3DTextsColor()
        Reset3DTexts()
        CreateTextsForCage(True)
    End Sub

    ''' <summary>Scales the wall depth labels to Size.</summary>
    Public Sub Change3DTextSize(ByVal Size As Single)
        For Each arr As TVMesh() In {Text3DNorthPos, Text3DSouthPos, Text3DNorthNeg, Text3DSouthNeg}
            For Each m As TVMesh In arr
                If m IsNot Nothing Then m.ScaleMesh(Size * 0.05F, Size * 0.05F, Size * 0.05F)
            Next
        Next
    End Sub
End Class
