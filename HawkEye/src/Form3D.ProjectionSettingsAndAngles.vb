Imports Surveys

' Form3D: projection settings, angle helpers and the controls of the planning panel.
Partial Public Class Form3D
    Public Const maxcurves As Integer = MaxCurves2
    Public Enum enumTYPEGR As Short
        iGrPOINT = 0
        iGrLINE = 1
        iGrPOLY = 2
    End Enum
    ''' <summary>The projections by index, as CreateXProjections takes them.</summary>
    Public Enum TypeSurvey As Short
        LastSurvey = 1
        MD = 2
        TVD = 3
        Quija = 4
        Slant = 5
        Aligned = 6
        BOT = 7
        Horizontal = 8
        BitExtension = 9
        MultiNudge = 10
        BOT_TOT = 11
        BOT_TCL = 12
        BOT_BOT = 13
        TargetLine = 14
    End Enum
    Public blnUseEasyEditor As Boolean = True
    Public curUpdownControl As NumericUpDown
    Public ProjectionList As List(Of String)
    Public InterpolateCurve As XSurv
    Friend WithEvents ErrorProvider1 As New ErrorProvider
    Friend WithEvents TblWellPlanningBindingSource As New BindingSource
    Friend WithEvents scrDiameter As New HScrollBar With {.Name = "scrDiameter"}
    Private SumTFOSin, SumTFOCos As Double
    ''' <summary>The east and west labels of the grid walls, shown opposite to each other.</summary>
    Public Text3DEastPos(100), Text3DWestPos(100) As TrueVision3D.TVMesh

    Private Sub scrDiameter_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles scrDiameter.Scroll
        WellDiameter = scrDiameter.Value
        ChangeWellDiameter(WellDiameter)
    End Sub

    ''' <summary>The projection names in CreateXProjections' index order (index 0 unused).</summary>
    Public Function CreateProjectionList() As List(Of String)
        Dim names As New List(Of String)
        names.Add("")
        For Each v As TypeSurvey In [Enum].GetValues(GetType(TypeSurvey))
            names.Add(v.ToString)
        Next
        Return names
    End Function

    Public Function GetProjectionSettings() As String
        Return ClassProjection.ToString("@")
    End Function

    Public Function GetProjectionSettingsForRow(ByVal RowSettings As clsProjection) As String
        Return RowSettings.ToString("@")
    End Function

    ''' <summary>Whether projection Index is switched on, by the flag CreateXProjections gives its plot flag.</summary>
    Public Function OnOrOffProjection(ByVal Index As Integer) As Boolean
        With ClassProjection
            Select Case Index
                Case 1 : Return .BitProjAutoFlag = 1
                Case 2 : Return .StraightAutoFlag = 1
                Case 3 : Return .TVDAutoFlag = 1
                Case 4 : Return .QuijaAutoFlag = 1
                Case 5 : Return .SlantAutoFlag = 1
                Case 6 : Return .AlignAutoFlag = 1
                Case 7 : Return If(panelCurPlan.Visible, chkCurrent.Checked, .BOTAutoFlag = 1)
                Case 8 : Return .HorzAutoFlag = 1
                Case 9 : Return LT_Viewer.TurnOnProjection9
                Case 10 : Return LT_Viewer.TurnOnMultiNudge
                Case 11 : Return .BOT_TOT_Flag = 1
                Case 12 : Return .BOT_TCL_Flag = 1
                Case 13 : Return .BOT_BOT_Flag = 1
                Case 14 : Return .TLAutoFlag = 1
            End Select
        End With
        Return False
    End Function

    ''' <summary>Keeps only the tie-in station of projection Index; its line leaves the charts and their legends until CreateProjectionPaths draws it again.</summary>
    Public Sub CleanProjection(ByVal Index As Integer)
        If Not curXProjections.IsContain(Index) Then Exit Sub
        With curXProjections(CStr(Index)).XSurvey
            If .Count > 1 Then .RemoveRange(1, .Count - 1)
        End With
        For Each l As Steema.TeeChart.Styles.FastLine In {ProjectionVSP(Index), ProjectionTopView(Index)}
            If l IsNot Nothing Then l.Visible = False
        Next
    End Sub

    Public Function ValidUpdownControl(ByVal sender As NumericUpDown, ByRef errorMessage As String) As Boolean
        ErrorProvider1.SetError(sender, "")
        Dim value As Decimal
        If Not Decimal.TryParse(sender.Text, value) Then
            errorMessage = "Enter a number."
        ElseIf value < sender.Minimum OrElse value > sender.Maximum Then
            errorMessage = "Enter a value from " & sender.Minimum & " to " & sender.Maximum & "."
        Else
            Return True
        End If
        ErrorProvider1.SetError(sender, errorMessage)
        Return False
    End Function

    ''' <summary>Signed difference Angle2 - Angle1 in degrees, within -180..180.</summary>
    Public Function calculateDifferenceBetweenAngles(ByVal Angle1 As Double, ByVal Angle2 As Double) As Double
        Dim d As Double = (Angle2 - Angle1) Mod 360
        If d > 180 Then d -= 360
        If d < -180 Then d += 360
        Return d
    End Function

    Public Function GetDeltaAngle(ByVal Angle1 As Double, ByVal Angle2 As Double) As Double
        Return calculateDifferenceBetweenAngles(Angle1, Angle2)
    End Function

    ''' <summary>Adds a tool face weighted by its depth step to the running slide average.</summary>
    Public Sub UpdateTotalVector(ByVal TF As Double, ByVal Length As Double)
        SumTFOSin += Length * Math.Sin(TF * Math.PI / 180)
        SumTFOCos += Length * Math.Cos(TF * Math.PI / 180)
    End Sub

    ''' <summary>The depth-weighted mean tool face of the slide (0..360), then a fresh sum.</summary>
    Public Function GetAvgTFOAndReset() As Double
        Dim avg As Double = Math.Atan2(SumTFOSin, SumTFOCos) * 180 / Math.PI
        SumTFOSin = 0 : SumTFOCos = 0
        Return If(avg < 0, avg + 360, avg)
    End Function

    ''' <summary>Quadrant 1..4 of an angle in radians (0..2π).</summary>
    Public Function GetQuadrant(ByVal Angle As Double) As Integer
        Return Math.Min(4, CInt(Math.Floor(Angle / (Math.PI / 2))) + 1)
    End Function

    ''' <summary>True when the view passes vertical (π/2 or 3π/2): between quadrants 1 and 2 or 3 and 4.</summary>
    Public Function ShouldWeFlip(ByVal LastQuad As Integer, ByVal Quad As Integer) As Boolean
        Dim lo As Integer = Math.Min(LastQuad, Quad), hi As Integer = Math.Max(LastQuad, Quad)
        Return (lo = 1 AndAlso hi = 2) OrElse (lo = 3 AndAlso hi = 4)
    End Function

    ''' <summary>
    ''' The tool face to use: near vertical (inclination under 5°) a gravity tool face is turned
    ''' into a magnetic one by adding the azimuth; IsChanged tells whether it was.
    ''' </summary>
    Public Function GetTFBasedOnInc(ByVal TF As Double, ByRef IsChanged As Boolean, ByVal Azm As Double, ByVal blnLowInc As Boolean) As Double
        IsChanged = blnLowInc AndAlso curPoint IsNot Nothing AndAlso curPoint.Inc < 5
        If IsChanged Then TF = (TF + Azm) Mod 360
        Return TF
    End Function

    Public Sub SetEWEnableText(ByVal blnEastText As Boolean)
        For i = 0 To Text3DEastPos.GetUpperBound(0)
            If Text3DEastPos(i) IsNot Nothing Then Text3DEastPos(i).Enable(blnEastText)
            If Text3DWestPos(i) IsNot Nothing Then Text3DWestPos(i).Enable(Not blnEastText)
        Next
    End Sub

    ''' <summary>Black or white text, whichever reads on the negated ARGB colour AColor.</summary>
    Public Sub GetForeColor(ByVal AColor As Integer, ByRef ForeColor As Integer)
        Dim c As Color = Color.FromArgb(-AColor)
        ForeColor = If(0.299 * c.R + 0.587 * c.G + 0.114 * c.B > 128, -Color.Black.ToArgb, -Color.White.ToArgb)
    End Sub
End Class
