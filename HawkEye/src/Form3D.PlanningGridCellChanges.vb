' Carries edits from the well-planning grid back into the planning inputs, and colours the cells
' of the well-data grid. ProcessCellChanged reads the edited row's projection type from cell 3.
' Depending on the edited field, it then writes the value into a matching text box, recalculates
' the kick-off point, or moves a tie-in row onto a survey curve and rebuilds the plan. After any
' branch that does not exit early, focus returns to Picture0. FormatGridWellDataCell uses the
' FormatingGridWellCell flag to block re-entry, and its Finally block always clears that flag.
Imports Surveys
Imports Xceed.Grid

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' ProcessCellChanged writes grid edits into these projection input boxes; WithEvents lets the
    ''' form's Handles clauses react to them.
    ''' </summary>
    Friend WithEvents tbtQ1DLS2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtHorExtension2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtQ1MD2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtQ1TVD2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtQ1AZM2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtQ1INC2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtTotalMD2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAddedMD2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAddedTVD2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAlignedDLS12 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAlignExtensionBefore2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAlignAzm2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAlignedInc2 As System.Windows.Forms.TextBox
    Friend WithEvents tbtAlignedDLS22 As System.Windows.Forms.TextBox
    Friend WithEvents cmbTieCurve As System.Windows.Forms.ComboBox
    Friend WithEvents Horizontal As System.Windows.Forms.Button

    ''' <summary>
    ''' Does nothing if the value or the row's projection type (cell 3) is Nothing; an unrecognised
    ''' projection type or field only moves focus to Picture0.
    ''' </summary>
    Private Sub ProcessCellChanged(ByVal CellValue As Object, ByVal curRowIndex As Integer, ByVal curColIndex As Integer, ByVal FieldName As String)
        If CellValue Is Nothing Then Exit Sub

        If GridControl1.DataRows(curRowIndex).Cells(3).Value Is Nothing Then Exit Sub

        Dim strFieldName, projType As String
        strFieldName = FieldName
        projType = GridControl1.DataRows(curRowIndex).Cells(3).Value.ToString

        Select Case projType
            Case "Tie in"
                Select Case strFieldName
                    Case "MD"
                        Dim SelectedMD As Double
                        SelectedMD = CellValue
                        Dim tmep As String = DataSet_Target.tblWellPlanning.Rows(0).Item("ExtraData")
                        ' An empty ExtraData falls back to "1|0|0", so the tie type is 1 and the
                        ' snapping block below is skipped.
                        If tmep = "" Then tmep = "1|0|0"
                        Dim strTieInfo As String() = tmep.Split("|")
                        Dim TieType As Integer = CInt(strTieInfo(0))

                        ' intFindKOP is 1 when blnFindKOP is set, otherwise 0.
                        Dim intFindKOP As Integer = IIf(blnFindKOP = True, 1, 0)

                        If TieType = 0 Then
                            ' If the stored survey ID is zero or negative, the combo box's
                            ' selection is used instead, with -1 treated as 0. The change applies
                            ' only to the local array and is not written back to ExtraData.
                            If CDbl(strTieInfo(1)) <= 0 Then
                                If cmbTieCurve.SelectedValue = -1 Then
                                    cmbTieCurve.SelectedValue = 0
                                End If
                                strTieInfo(1) = cmbTieCurve.SelectedValue
                            End If
                            Dim TieInSurveyID As Integer = CInt(strTieInfo(1))
                            ' Clamps the typed MD to the last station of the tie-in survey, so
                            ' typing 2600 on a survey that ends at 2500 gives 2500.
                            Dim CurveEndMD As Double = CurXSurveys.Item(CStr(TieInSurveyID)).XSurvey(CurXSurveys.Item(CStr(TieInSurveyID)).XSurvey.Count - 1).MD
                            If SelectedMD > CurveEndMD Then SelectedMD = CurveEndMD

                            Dim TempXsurv As New Surveys.XSurv
                            Dim intlastShallowIndex As Integer = 0
                            GeneralModule.xLookforMD(intlastShallowIndex, CurXSurveys.Item(CStr(TieInSurveyID)), SelectedMD, TempXsurv)

                            ' The row's position fields are filled from the last station of
                            ' xScratchcurve, rounded to two decimals; Easting and Northing are
                            ' stored unrounded.
                            With xScratchcurve.XSurvey(xScratchcurve.XSurvey.Count - 1)
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("MD") = Math.Round(.MD, 2)
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("Inc") = Math.Round(.Inc, 2)
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("Azm") = Math.Round(.Azm, 2)
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("TVD") = Math.Round(.TVD, 2)
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("NS") = Math.Round(.NS, 2)
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("EW") = Math.Round(.EW, 2)

                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("Easting") = .Easting
                                DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("Northing") = .Northing
                            End With
                        End If

                        ' The plan is rebuilt only outside find-KOP mode and only when no aligned
                        ' section exists.
                        If intFindKOP = 0 Then
                            If blnThereIsAlign = False Then ModifyPlanning()
                        End If

                    ' Edits to other tie-in columns are accepted but trigger nothing.
                    Case "Inc"
                    Case "Azm"
                    Case "TVD"
                    Case "NS"
                    Case "EW"

                End Select

            Case "MD"
                Select Case strFieldName
                    ' For MD rows, a DeltaMD edit goes to the added-MD box and an MD edit goes to
                    ' the total-MD box; each box gets focus before its text is set.
                    Case "DeltaMD"
                        tbtAddedMD2.Focus()
                        tbtAddedMD2.Text = CellValue
                    Case "MD"
                        tbtTotalMD2.Focus()
                        tbtTotalMD2.Text = CellValue
                End Select

            Case "TVD"
                Select Case strFieldName
                    Case "TVD"
                        tbtAddedTVD2.Focus()
                        ' The box receives the TVD increase over the previous row's same column,
                        ' so 1500 typed under a row at 1200 writes 300.
                        tbtAddedTVD2.Text = CellValue - GridControl1.DataRows(curRowIndex - 1).Cells(curColIndex).Value
                End Select

            Case "Quija"
                Select Case strFieldName
                    Case "DeltaMD", "DLS", "Inc", "Azm", "TVD"
                        ' The row's ProjectionData is split on "@". QuijaTypeFlag then decides
                        ' which columns map to boxes: flag 1 takes DeltaMD and DLS, flag 2 takes
                        ' DLS, Inc and Azm, flag 3 takes DLS, Inc and TVD. Any other field or flag
                        ' is ignored.
                        Dim ClsProj As New clsProjection(DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("ProjectionData"), "@")
                        Select Case ClsProj.QuijaTypeFlag
                            Case 1
                                If strFieldName = "DeltaMD" Then
                                    tbtQ1MD2.Focus()
                                    tbtQ1MD2.Text = CellValue
                                ElseIf strFieldName = "DLS" Then
                                    tbtQ1DLS2.Focus()
                                    tbtQ1DLS2.Text = CellValue
                                End If
                            Case 2
                                Select Case strFieldName
                                    Case "DLS"
                                        tbtQ1DLS2.Focus()
                                        tbtQ1DLS2.Text = CellValue
                                    Case "Inc"
                                        tbtQ1INC2.Focus()
                                        tbtQ1INC2.Text = CellValue
                                    Case "Azm"
                                        tbtQ1AZM2.Focus()
                                        tbtQ1AZM2.Text = CellValue
                                    Case Else
                                        Exit Select
                                End Select
                            Case 3
                                Select Case strFieldName
                                    Case "DLS"
                                        tbtQ1DLS2.Focus()
                                        tbtQ1DLS2.Text = CellValue
                                    Case "Inc"
                                        tbtQ1INC2.Focus()
                                        tbtQ1INC2.Text = CellValue
                                    Case "TVD"
                                        tbtQ1TVD2.Focus()
                                        tbtQ1TVD2.Text = CellValue
                                    Case Else
                                        Exit Select
                                End Select
                        End Select
                End Select

            Case "Slant"
                Select Case strFieldName
                    Case "DLS", "Inc"
                        ' Outside find-KOP mode, Slant edits only go to the DLS or angle boxes. In
                        ' find-KOP mode, the value becomes a projection parameter instead.
                        If blnFindKOP = False Then
                            If strFieldName = "DLS" Then
                                tbtSlantDLS2.Focus()
                                tbtSlantDLS2.Text = CellValue
                            Else
                                tbtSlantAngle2.Focus()
                                tbtSlantAngle2.Text = CellValue

                            End If
                        Else
                            If strFieldName = "DLS" Then
                                ' CalculateKOP must run before LoadCurrentProjection so the
                                ' reloaded Slant projection uses the new DLS or inclination.
                                ClassProjection.SlantDLSProj = CellValue
                                CalculateKOP()
                                LoadCurrentProjection("Slant")
                            Else
                                KOPSlantInc = CellValue
                                CalculateKOP()
                                LoadCurrentProjection("Slant")
                            End If
                        End If
                End Select


            Case "Aligned"
                ' Grid rows past the end of tblWellPlanning have no backing data, so they are
                ' skipped.
                If curRowIndex > DataSet_Target.tblWellPlanning.Rows.Count - 1 Then Exit Sub
                Dim indexRow As Integer = DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("IndexRow")
                Dim dlsZero As Double = Math.Round(DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("DLS"), 2)
                Dim IncZero As Double = Math.Round(DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("Inc"), 2)
                Dim AzmZero As Double = Math.Round(DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("Azm"), 2)

                Select Case strFieldName
                    Case "DLS", "DeltaMD", "Inc", "Azm"
                        Dim ClsProj As New clsProjection(DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("ProjectionData"), "@")
                        ' Only AligntoTarget2Flag values 0 and 1 map edits to boxes; other flag
                        ' values change nothing.
                        Select Case ClsProj.AligntoTarget2Flag
                            Case 0, 1
                                Select Case strFieldName
                                    Case "DLS"
                                        ' Rows with IndexRow 1 feed the first DLS box; all other
                                        ' rows feed the second.
                                        If indexRow = 1 Then
                                            tbtAlignedDLS12.Focus()
                                            tbtAlignedDLS12.Text = CellValue
                                        Else
                                            tbtAlignedDLS22.Focus()
                                            tbtAlignedDLS22.Text = CellValue
                                        End If
                                    Case "Inc"
                                        ' An inclination edit on IndexRow 1 is stored in
                                        ' KOPAlignedInc rather than a text box, while the first
                                        ' DLS box gets focus.
                                        If indexRow = 1 Then
                                            tbtAlignedDLS12.Focus()
                                            KOPAlignedInc = CellValue
                                        Else
                                            tbtAlignedInc2.Focus()
                                            tbtAlignedInc2.Text = CellValue
                                        End If
                                    Case "Azm"
                                        tbtAlignAzm2.Focus()
                                        tbtAlignAzm2.Text = CellValue
                                    Case "DeltaMD"
                                        ' A DeltaMD edit goes to whichever extension is nonzero.
                                        ' If the before-extension is 0, the after-extension box
                                        ' gets it. If the after-extension is 0, the
                                        ' before-extension box gets it.
                                        If ClsProj.AlignExtensionBefore = 0 Then
                                            tbtAlignExtensionAfter2.Focus()
                                            tbtAlignExtensionAfter2.Text = CellValue
                                        ElseIf ClsProj.AlignExtensionAfter = 0 Then
                                            tbtAlignExtensionBefore2.Focus()
                                            tbtAlignExtensionBefore2.Text = CellValue

                                        Else
                                            ' When both extensions are nonzero, the previous row's
                                            ' DLS decides. If it matches AlignDLS2Proj after
                                            ' rounding to two places, the edit is the
                                            ' before-extension; otherwise it is the
                                            ' after-extension. For example, 3.00 against 3.004
                                            ' both round to 3.00, so the before box is chosen.
                                            If Math.Round(DataSet_Target.tblWellPlanning.Rows(curRowIndex - 1).Item("DLS"), 2) = Math.Round(ClsProj.AlignDLS2Proj, 2) Then
                                                tbtAlignExtensionBefore2.Focus()
                                                tbtAlignExtensionBefore2.Text = CellValue
                                            Else
                                                tbtAlignExtensionAfter2.Focus()
                                                tbtAlignExtensionAfter2.Text = CellValue
                                            End If
                                        End If
                                End Select
                        End Select
                End Select

            Case "Horizontal"
                ' Same bounds guard as the Aligned branch. Horizontal rows map DeltaMD to the
                ' extension, Inc to the strike inclination, and Azm to the strike direction.
                If curRowIndex > DataSet_Target.tblWellPlanning.Rows.Count - 1 Then Exit Sub
                Dim indexRow As Integer = DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("IndexRow")
                Select Case strFieldName
                    Case "DeltaMD", "Inc", "Azm"
                        Dim ClsProj As New clsProjection(DataSet_Target.tblWellPlanning.Rows(curRowIndex).Item("ProjectionData"), "@")
                        Select Case strFieldName
                            Case "DeltaMD"
                                tbtHorExtension2.Focus()
                                tbtHorExtension2.Text = CellValue
                            Case "Inc"
                                tbtHorStrikeInc2.Focus()
                                tbtHorStrikeInc2.Text = CellValue
                            Case "Azm"
                                tbtHorStrikeDir2.Focus()
                                tbtHorStrikeDir2.Text = CellValue
                        End Select
                End Select

            Case Else

        End Select

        ' Takes focus off the grid and the text boxes once the edit has been handed on.
        Picture0.Select()
        Picture0.Focus()
    End Sub

    ''' <summary>
    ''' Colours a single cell of GridWellData according to its column, the curve type shown, and
    ''' user permissions.
    ''' </summary>
    Private Sub FormatGridWellDataCell(ByVal curCell As Xceed.Grid.Cell)
        ' The flag stops nested calls while a cell is being formatted. Exit Sub inside the Try
        ' still runs Finally, so every early return clears the flag.
        If FormatingGridWellCell = True Then Exit Sub
        Try
            FormatingGridWellCell = True

            If curCell Is Nothing Then Exit Sub

            ' Outside field usage, users without ModifySurvey permission get no formatting.
            If intViewer <> TypeUsage.Field Then
                If User.ModifySurvey = False Then Exit Sub
            End If

            If GridWellData.DataRows.Count = 0 Then Exit Sub

            If GridWellData.Tag Is Nothing Then Exit Sub

            ' Curve types 1 and 2 need the grid's Tag to name a loaded survey, type 3 needs it to
            ' name a loaded projection, and type 4 is never formatted.
            Select Case indexCurveTypeInDataGrid
                Case 1, 2
                    If CurXSurveys.IsContain(CStr(GridWellData.Tag)) = False Then Exit Sub
                Case 3
                    If curXProjections.IsContain(CStr(GridWellData.Tag)) = False Then Exit Sub
                Case 4
                    Exit Sub
            End Select

            ' A cell whose parent row is not among the data rows gives -1 and is ignored.
            Dim intCurrentRowIndex As Integer = GridWellData.DataRows.IndexOf(curCell.ParentRow)

            If intCurrentRowIndex = -1 Then Exit Sub
            If intCurrentRowIndex > GridWellData.DataRows.Count - 1 Then Exit Sub

            If GridWellData.DataRows(intCurrentRowIndex) Is Nothing Then Exit Sub

            ' Projection cells are made read-only and left uncoloured. Type 4 has already exited
            ' above, so only type 3 reaches this point.
            Select Case indexCurveTypeInDataGrid
                Case 3, 4
                    curCell.ReadOnly = True
                    Exit Sub
            End Select

            Select Case curCell.ParentColumn.FieldName

                ' These columns are always drawn white on black.
                Case "BHAno", "MD", "Inc", "Comment", "Type", "Azm"
                    curCell.BackColor = System.Drawing.Color.Black
                    curCell.ForeColor = System.Drawing.Color.White

                Case "AZMDisplay"
                    ' AZMDisplay keeps default colours only on rows whose Type is "COMPASS, INC";
                    ' every other row is drawn white on black.
                    If GridWellData.DataRows(intCurrentRowIndex).Cells("Type").Value = "COMPASS, INC" Then
                        curCell.ResetBackColor()
                        curCell.ResetForeColor()
                    Else
                        curCell.BackColor = System.Drawing.Color.Black
                        curCell.ForeColor = System.Drawing.Color.White
                    End If

                Case "NS", "EW", "AbsoluteTVD"
                    ' NS, EW and AbsoluteTVD are highlighted only in the first row, and only when
                    ' the survey's slot is the project's reference slot.
                    If intCurrentRowIndex = 0 Then
                        If CurXSurveys.Item(GridWellData.Tag).SlotID = CurProject.CurSlotReference Then
                            curCell.BackColor = System.Drawing.Color.Black
                            curCell.ForeColor = System.Drawing.Color.White
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged and swallowed; the stack trace is shown in a message box only in
            ' DebugMode.
            LogException(ex, "", "")
            If DebugMode = True Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "FormatGridWellDataCell")
        Finally
            FormatingGridWellCell = False
        End Try
    End Sub

End Class
