Imports Xceed.SmartUI.Controls.TreeView

Partial Public Class Form3D
    ''' <summary>
    ''' Reads the mouse's movement (which turns the view while the left button is held), buttons and wheel, then runs the
    ''' input of mode indexMode: 2 strafe and handle keys, 3 survey picking, else zoom and picking.
    ''' </summary>
    Private Sub Check_Input(ByVal indexMode As Short)
        If InputEngine Is Nothing Then Exit Sub
        InputEngine.GetMouseState(tmpMouseX, tmpMouseY, tmpMouseB1, tmpMouseB2, tmpMouseB3, tmpMouseScrollNew)
        Select Case indexMode
            Case 2 : CheckInputMode_2()
            Case 3 : CheckInputMode_3()
            Case Else : CheckInputMode_4()
        End Select
        tmpMouseScrollOld = tmpMouseScrollNew
    End Sub

    ''' <summary>Puts the check boxes of structure StructID's targets that no slot holds under its node.</summary>
    Public Sub AddCheckBoxesForStrucTargets(ByVal StructNode As Node, ByVal StructID As Integer)
        If XTARGETS Is Nothing OrElse chkBoxTargets Is Nothing Then Exit Sub
        For i As Integer = 1 To Math.Min(XTARGETS.Count, chkBoxTargets.GetUpperBound(0))
            With XTARGETS(i).TargetInfo
                If .Struct_ID = StructID AndAlso .SLOT_Assigned = 0 Then SortTargetNodes(StructNode, XTARGETS.Count, i, StructID, True)
            End With
        Next
    End Sub

    ''' <summary>After the target list saved its rows: the targets, their check boxes and their chart shapes are built again.</summary>
    Public Sub ApplyChangesForTargetsFromTargetList()
        BuildXTargets(CurProject.Project_ID)
        CreateCheckBoxTargets()
        DrawAllTargetsOnCharts(True)
        ActivateRenderTV()
    End Sub

    ''' <summary>The billboard font of the target and casing labels takes the target font name and size.</summary>
    Public Sub ChangeCasingAndTargets3DTexts()
        TextFontBillboard = CType(ScrT, TrueVision3D._TVScreen2DText).TextureFont_Create("FontBillboard", StrTargetFontName, sngTargetFontSize, False, False, False, False)
    End Sub

    ''' <summary>Colours the work curve's slide markers over the range that the chosen channel's values span.</summary>
    Public Sub ChangeAllSlidesForTF()
        If indexWorkCurve = -1 OrElse Not CurXSurveys.IsContain(indexWorkCurve) Then Exit Sub
        If intChannelGradient < 1 OrElse intChannelGradient > 5 OrElse intChannelGradient = 4 Then Exit Sub
        Dim field As Integer = {-1, 6, 9, 5, -1, 10}(intChannelGradient)
        Dim minV As Double = Double.MaxValue, maxV As Double = Double.MinValue
        For Each meshes In CurXSurveys(indexWorkCurve).Slide3D.Values
            If meshes Is Nothing Then Continue For
            For Each m As TrueVision3D.TVMesh In meshes
                If m Is Nothing Then Continue For
                Dim t() As String = m.Tag.Split("|"c)
                If t.GetUpperBound(0) >= field AndAlso IsNumeric(t(field)) AndAlso CDbl(t(field)) > -999.95 Then
                    minV = Math.Min(minV, CDbl(t(field))) : maxV = Math.Max(maxV, CDbl(t(field)))
                End If
            Next
        Next
        If minV <= maxV Then ChangeMatForSlideTFBasedOnValues(minV, maxV)
    End Sub
End Class
