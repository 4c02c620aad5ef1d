' Colours and locks each cell of the well-planning grid according to the projection type of its
' row and the cell's column. The row type is read from grid column 3 and picks a base colour,
' which is faded to a pale tint. A second pass over the type makes the input columns of that row
' white and editable and leaves the rest tinted and read-only. The rules draw on the row's
' ExtraData string, a clsProjection parsed from ProjectionData, IndexRow, and the form-level
' blnFindKOP flag. When ShowEastingFT is set, the Easting_Ft and Northing_Ft cells are also
' refreshed from Easting and Northing.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports System.Math
Imports System.Runtime.InteropServices

Imports System.Data.OleDb
Imports System.Management

Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Handles one cell per call. A cell the rules below never assign keeps the tint set here and
    ''' the ReadOnly state it already had.
    ''' </summary>
    Private Sub FormatXceedCell(curCell As Xceed.Grid.Cell)
        Try
            ' Empty cells and an empty grid return before any row lookup, so they keep their
            ' current colour and lock.
            If curCell Is Nothing OrElse curCell.Value Is Nothing Then Return
            If GridControl1.DataRows.Count = 0 Then Return
            ' The grid is bound through TblWellPlanningBindingSource, so grid data row N is the
            ' binding source's row N: it follows the grid's sort and leaves out deleted rows.
            Dim curRowIndex As Integer = GridControl1.DataRows.IndexOf(curCell.ParentRow)
            ' Grid column 3 holds the row's projection type; without it neither the colour nor the
            ' editing rules can be chosen.
            If GridControl1.DataRows(curRowIndex) Is Nothing OrElse GridControl1.DataRows(curRowIndex).Cells(3).Value Is Nothing Then Return
            ' The grid can hold more data rows than the binding source; those extra rows return
            ' unformatted instead of indexing past it.
            If curRowIndex > TblWellPlanningBindingSource.Count - 1 Then Return
            ' The rules read fields through planRow, the DataRow behind the view, rather than
            ' through the grid cells.
            Dim planRow As DataRow = CType(TblWellPlanningBindingSource(curRowIndex), DataRowView).Row
            ' Deleted and detached rows are skipped so that none of their fields are read below.
            Select Case planRow.RowState
                Case DataRowState.Deleted, DataRowState.Detached
                    Return
            End Select

            ' Colours are held negated. A ClassProjection colour, or the negated LightBlue ARGB
            ' here, is flipped back by Color.FromArgb(-BackColorInt). Example: LightBlue.ToArgb is
            ' -5383962, so BackColorInt is 5383962 and FromArgb(-5383962) gives LightBlue again.
            Dim BackColorInt As Integer
            Dim ColName As String = curCell.ParentColumn.FieldName
            Dim curType As String = GridControl1.DataRows(curRowIndex).Cells(3).Value.ToString
            Select Case curType
                Case "MD"
                    BackColorInt = ClassProjection.StraightColor
                Case "TVD"
                    BackColorInt = ClassProjection.TVDColor
                Case "Quija"
                    BackColorInt = ClassProjection.QuijaColor
                Case "Slant"
                    BackColorInt = ClassProjection.SlantColor
                Case "Aligned"
                    BackColorInt = ClassProjection.AlignedColor
                Case "Horizontal"
                    BackColorInt = ClassProjection.HorzColor
                ' Any other type, including "Tie in" and unknown types, gets the LightBlue base.
                Case Else
                    BackColorInt = -Color.LightBlue.ToArgb
            End Select
            ' Saturation is cut to one fifth, so a strong base colour becomes a pale tint of the
            ' same hue. This tint marks locked cells throughout; white marks editable ones.
            Dim curColor As HSB = RGBtoHSB(Color.FromArgb(-BackColorInt))
            curColor.Saturation = curColor.Saturation / 5
            curCell.BackColor = HSBtoColor(curColor)

            ' Same type value as above. Each branch decides which columns of this row are inputs.
            Select Case curType
                Case "Tie in"
                    ' A missing ExtraData is written back into the row as "1|0|0" during
                    ' formatting. The three pipe-separated integers are the row-enabled flag, the
                    ' NS/EW flag and the read-only flag. A string with fewer than three parts, or
                    ' a non-numeric part, throws and ends in the Catch below.
                    If Convert.IsDBNull(planRow("ExtraData")) OrElse planRow("ExtraData") = "" Then planRow("ExtraData") = "1|0|0"
                    Dim strEd As String = planRow("ExtraData")
                    If strEd = "" Then strEd = "1|0|0"
                    Dim strAry() As String = strEd.Split("|")
                    Dim RowEnabledFlag As Integer = CInt(strAry(0))
                    Dim NSEWEnabledFlag As Integer = CInt(strAry(1))
                    Dim ReadOnlyFlag As Integer = CInt(strAry(2))

                    ' RowEnabledFlag chooses the input side. With 1, the coordinate columns are
                    ' inputs; with 0, MD is the input. For example, "1|0|0" makes NS, EW and the
                    ' easting and northing columns white and editable, while MD keeps only the
                    ' tint. ReadOnlyFlag 1 locks whichever side was chosen. Columns not listed
                    ' keep the tint with their ReadOnly state unchanged.
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = True
                        Case "NS", "EW", "Easting", "Northing", "Easting_Ft", "Northing_Ft"
                            If RowEnabledFlag = 1 Then
                                If ReadOnlyFlag = 0 Then
                                    curCell.ReadOnly = False
                                    curCell.BackColor = Color.White
                                Else
                                    curCell.ReadOnly = True
                                    curCell.BackColor = HSBtoColor(curColor)
                                End If
                            End If
                        Case "MD"
                            If RowEnabledFlag = 0 Then
                                If ReadOnlyFlag = 0 Then
                                    curCell.ReadOnly = False
                                    curCell.BackColor = Color.White
                                Else
                                    curCell.ReadOnly = True
                                    curCell.BackColor = HSBtoColor(curColor)
                                End If
                            End If
                    End Select

                ' On an MD row, only MD and DeltaMD are editable, and only while blnFindKOP is
                ' False.
                Case "MD"
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = True
                        Case "MD", "DeltaMD"
                            If blnFindKOP = False Then
                                curCell.ReadOnly = False
                                curCell.BackColor = Color.White
                            Else
                                curCell.ReadOnly = True
                                curCell.BackColor = HSBtoColor(curColor)
                            End If
                        Case Else
                            curCell.ReadOnly = True
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
                ' On a TVD row, TVD is the single editable column.
                Case "TVD"
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = True
                        Case "TVD"
                            curCell.ReadOnly = False
                            curCell.BackColor = Color.White
                        Case Else
                            curCell.ReadOnly = True
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
                ' QuijaTypeFlag selects the input set: 1 gives DeltaMD and DLS, 2 gives DLS, Inc
                ' and Azm, 3 gives Inc, Azm and TVD. Any other flag value locks all five columns.
                ' The projection is parsed fresh for each cell, and a DBNull ProjectionData makes
                ' CStr throw into the Catch.
                Case "Quija"
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = True
                        Case "DeltaMD", "DLS", "Inc", "Azm", "TVD"
                            Dim clsP As New clsProjection(CStr(planRow("ProjectionData")), "@")
                            Select Case clsP.QuijaTypeFlag
                                Case 1
                                    If ColName = "DeltaMD" OrElse ColName = "DLS" Then
                                        curCell.ReadOnly = False
                                        curCell.BackColor = Color.White
                                    Else
                                        curCell.ReadOnly = True
                                        curCell.BackColor = HSBtoColor(curColor)
                                    End If
                                Case 2
                                    If ColName = "DLS" OrElse ColName = "Inc" OrElse ColName = "Azm" Then
                                        curCell.ReadOnly = False
                                        curCell.BackColor = Color.White
                                    Else
                                        curCell.ReadOnly = True
                                        curCell.BackColor = HSBtoColor(curColor)
                                    End If
                                Case 3
                                    If ColName = "Inc" OrElse ColName = "Azm" OrElse ColName = "TVD" Then
                                        curCell.ReadOnly = False
                                        curCell.BackColor = Color.White
                                    Else
                                        curCell.ReadOnly = True
                                        curCell.BackColor = HSBtoColor(curColor)
                                    End If
                                Case Else
                                    curCell.ReadOnly = True
                                    curCell.BackColor = HSBtoColor(curColor)
                            End Select
                            clsP = Nothing
                        Case Else
                            curCell.ReadOnly = True
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
                ' On a Slant row, TargetID is editable unless it holds -2. Of the data columns,
                ' only DLS or Inc can become editable, and only on particular IndexRow values.
                Case "Slant"
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = False
                            If planRow("TargetID") = -2 Then
                                curCell.BackColor = HSBtoColor(curColor)
                                curCell.ReadOnly = True
                            Else
                                curCell.BackColor = Color.White
                                curCell.ReadOnly = False
                            End If
                        Case "DLS", "Inc"
                            ' Without blnFindKOP, SlantSolveMode 0 makes Inc the input and mode 1
                            ' makes DLS the input, in both cases only on IndexRow 1. Any other
                            ' mode leaves the cell with the tint and its current ReadOnly state.
                            If blnFindKOP = False Then
                                Dim clsP As New clsProjection(CStr(planRow("ProjectionData")), "@")
                                Select Case clsP.SlantSolveMode
                                    Case 0
                                        If ColName = "Inc" AndAlso
                                                planRow("IndexRow") = 1 Then
                                            curCell.ReadOnly = False
                                            curCell.BackColor = Color.White
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    Case 1
                                        If ColName = "DLS" AndAlso
                                                planRow("IndexRow") = 1 Then
                                            curCell.ReadOnly = False
                                            curCell.BackColor = Color.White
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                End Select
                                clsP = Nothing

                            Else
                                If (ColName = "DLS" Or ColName = "Inc") AndAlso
                                                planRow("IndexRow") = 1 Then
                                    curCell.ReadOnly = False
                                    curCell.BackColor = Color.White
                                Else
                                    curCell.ReadOnly = True
                                    curCell.BackColor = HSBtoColor(curColor)
                                End If
                                With planRow
                                    Select Case ColName
                                        Case "DLS"
                                            If .Item("IndexRow") = 1 Then
                                                curCell.ReadOnly = False
                                                curCell.BackColor = Color.White
                                            Else
                                                curCell.ReadOnly = True
                                                curCell.BackColor = HSBtoColor(curColor)
                                            End If
                                        Case "Inc"
                                            If .Item("IndexRow") = 2 Then
                                                curCell.ReadOnly = False
                                                curCell.BackColor = Color.White
                                            Else
                                                curCell.ReadOnly = True
                                                curCell.BackColor = HSBtoColor(curColor)
                                            End If
                                        Case Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                    End Select

                                End With
                            End If

                        Case Else
                            curCell.ReadOnly = True
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
                ' The row values are rounded to two decimals so they can be compared with the
                ' projection's stored values at the same precision. For example, a DLS of 3.004
                ' and an AlignDLS2Proj of 2.996 both become 3.00 and count as equal.
                Case "Aligned"
                    Dim curIndexRow As Integer = planRow("IndexRow")
                    Dim curDLS, curInc, curAzm, curDeltaMD As Double
                    curDLS = Math.Round(planRow("DLS"), 2)
                    curInc = Math.Round(planRow("Inc"), 2)
                    curAzm = Math.Round(planRow("Azm"), 2)
                    curDeltaMD = Math.Round(planRow("DeltaMD"), 2)
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = False
                            If planRow("TargetID") = -2 Then
                                curCell.BackColor = HSBtoColor(curColor)
                                curCell.ReadOnly = True
                            Else
                                curCell.BackColor = Color.White
                                curCell.ReadOnly = False
                            End If
                        Case "DeltaMD", "DLS", "Inc", "Azm"
                            Dim clsP As New clsProjection(CStr(planRow("ProjectionData")), "@")
                            ' In both alignment modes, IndexRow 1 exposes DLS, and exposes Inc
                            ' only while blnFindKOP is True. Later rows are matched by value. A
                            ' row whose DLS equals the projected DLS is the build section.
                            ' Otherwise, a DeltaMD cell is editable when the row's Inc equals the
                            ' projected Inc.
                            Select Case clsP.AligntoTarget2Flag
                                Case 0
                                    If curIndexRow = 1 Then
                                        If ColName = "DLS" Or ColName = "Inc" Then
                                            If Not blnFindKOP And ColName = "Inc" Then
                                                curCell.ReadOnly = True
                                                curCell.BackColor = HSBtoColor(curColor)
                                            Else
                                                curCell.ReadOnly = False
                                                curCell.BackColor = Color.White
                                            End If
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    ElseIf curDLS = Math.Round(clsP.AlignDLS2Proj, 2) Then
                                        If ColName = "DLS" OrElse ColName = "Inc" OrElse ColName = "Azm" Then
                                            curCell.ReadOnly = False
                                            curCell.BackColor = Color.White
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    ElseIf ColName = "DeltaMD" Then
                                        If curInc = Math.Round(clsP.AlignIncProj, 2) Then
                                            curCell.ReadOnly = False
                                            curCell.BackColor = Color.White
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    Else
                                        curCell.ReadOnly = True
                                        curCell.BackColor = HSBtoColor(curColor)
                                    End If
                                ' Mode 1 differs from mode 0 in two ways: only DLS opens on the
                                ' projected-DLS row, and the DeltaMD rule below adds an extension
                                ' check. In mode 1 there is no final Else, so other columns on
                                ' rows matching none of the branches keep their current ReadOnly
                                ' state. The same applies to any flag value other than 0 or 1.
                                Case 1
                                    If curIndexRow = 1 Then
                                        If ColName = "DLS" Or ColName = "Inc" Then
                                            If Not blnFindKOP And ColName = "Inc" Then
                                                curCell.ReadOnly = True
                                                curCell.BackColor = HSBtoColor(curColor)
                                            Else
                                                curCell.ReadOnly = False
                                                curCell.BackColor = Color.White
                                            End If
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    ElseIf curDLS = Math.Round(clsP.AlignDLS2Proj, 2) Then
                                        If ColName = "DLS" Then
                                            curCell.ReadOnly = False
                                            curCell.BackColor = Color.White
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    ElseIf ColName = "DeltaMD" Then
                                        If curInc = Math.Round(clsP.AlignIncProj, 2) Then
                                            ' With AlignExtensionNextTargetFlag at 1, DeltaMD is
                                            ' editable only on the row whose rounded DeltaMD
                                            ' equals AlignExtensionBefore. The other rows at the
                                            ' projected Inc stay locked.
                                            If clsP.AlignExtensionNextTargetFlag = 1 Then
                                                If curDeltaMD <> Math.Round(clsP.AlignExtensionBefore, 2) Then
                                                    curCell.ReadOnly = True
                                                    curCell.BackColor = HSBtoColor(curColor)
                                                Else
                                                    curCell.ReadOnly = False
                                                    curCell.BackColor = Color.White
                                                End If
                                            Else
                                                curCell.ReadOnly = False
                                                curCell.BackColor = Color.White
                                            End If
                                        Else
                                            curCell.ReadOnly = True
                                            curCell.BackColor = HSBtoColor(curColor)
                                        End If
                                    End If
                            End Select
                            clsP = Nothing
                        Case Else
                            curCell.ReadOnly = True
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
                ' On a Horizontal row, TVD is an input only on IndexRow 1. DeltaMD, Inc and Azm
                ' depend on the projection's extension and strike flags.
                Case "Horizontal"
                    Dim curIndexRow As Integer = planRow("IndexRow")
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = True
                        Case "DeltaMD", "Inc", "Azm"
                            Dim clsP As New clsProjection(CStr(planRow("ProjectionData")), "@")
                            ' With a positive HorExtension, IndexRow 1 exposes Inc or Azm
                            ' according to the strike flags, and every later row exposes only
                            ' DeltaMD. Without an extension, DeltaMD stays locked on every row,
                            ' and the strike flags alone open Inc or Azm.
                            If clsP.HorExtension > 0 Then
                                If curIndexRow = 1 Then
                                    If clsP.HorStrikeIncFlag = 1 AndAlso ColName = "Inc" Then
                                        curCell.ReadOnly = False
                                        curCell.BackColor = Color.White
                                    ElseIf clsP.HorStrikeAzmFlag = 1 AndAlso ColName = "Azm" Then
                                        curCell.ReadOnly = False
                                        curCell.BackColor = Color.White
                                    Else
                                        curCell.ReadOnly = True
                                        curCell.BackColor = HSBtoColor(curColor)
                                    End If
                                Else
                                    If ColName = "DeltaMD" Then
                                        curCell.ReadOnly = False
                                        curCell.BackColor = Color.White
                                    Else
                                        curCell.ReadOnly = True
                                        curCell.BackColor = HSBtoColor(curColor)
                                    End If
                                End If
                            ElseIf clsP.HorStrikeIncFlag = 1 AndAlso ColName = "Inc" Then
                                curCell.ReadOnly = False
                                curCell.BackColor = Color.White
                            ElseIf clsP.HorStrikeAzmFlag = 1 AndAlso ColName = "Azm" Then
                                curCell.ReadOnly = False
                                curCell.BackColor = Color.White
                            Else
                                curCell.ReadOnly = True
                                curCell.BackColor = HSBtoColor(curColor)
                            End If
                        Case "TVD"
                            If curIndexRow = 1 Then
                                curCell.ReadOnly = False
                                curCell.BackColor = Color.White
                            Else
                                curCell.ReadOnly = True
                                curCell.BackColor = HSBtoColor(curColor)
                            End If
                        Case Else
                            curCell.ReadOnly = True
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
                ' Unknown types leave TargetID editable. Every other column gets the tint with its
                ' ReadOnly state untouched.
                Case Else
                    Select Case ColName
                        Case "TargetID"
                            curCell.ReadOnly = False
                        Case Else
                            curCell.BackColor = HSBtoColor(curColor)
                    End Select
            End Select
            ' IndexOf returns -1 for a missing column, so the converted values are written only
            ' when Easting_Ft exists. Both foot columns are recomputed for the whole row each time
            ' any of its cells is formatted.
            If ShowEastingFT AndAlso GridControl1.Columns.IndexOf("Easting_Ft") > 0 Then
                ' NOTE:  DataRows referenced from Xceed grid have HOOSE indexes are different 
                '   from the raw wellplanning index. MAKE SURE and use the right stuff here
                If GridControl1.DataRows(curRowIndex).Cells("Easting").Value IsNot Nothing Then
                    ' The foot value is the stored value divided by Geo.InternalConversion. For
                    ' example, with a factor of 2, an Easting of 1000 shows as 500 in Easting_Ft.
                    GridControl1.DataRows(curRowIndex).Cells("Easting_Ft").Value =
                    GridControl1.DataRows(curRowIndex).Cells("Easting").Value / Geo.InternalConversion
                End If
                If GridControl1.DataRows(curRowIndex).Cells("Northing").Value IsNot Nothing Then
                    GridControl1.DataRows(curRowIndex).Cells("Northing_Ft").Value =
                    GridControl1.DataRows(curRowIndex).Cells("Northing").Value / Geo.InternalConversion
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a malformed ExtraData or ProjectionData, is logged and
            ' swallowed. The cell keeps whatever colour and lock were applied before the
            ' exception.
            LogException(ex, "", "")
        End Try
    End Sub

End Class
