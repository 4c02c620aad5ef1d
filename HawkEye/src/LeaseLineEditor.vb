' Edits the vertex list of the current hard line, lease line or polygon target held by frm3D, and
' keeps the local TARGPOLY table, its database rows and the 3D view in step. Load fills the table
' and grid and borrows frm3D's EDITTARGETGROUP panel, which FormClosing hands back. Cell edits,
' row menu actions, clipboard pastes and imports each rewrite coordinates, then run
' GetAllProperties, save through TARGPOLYTableAdapter and call frm3D.UpdateHardOrLeaseLine.
' InputMode decides which columns FormatXceedCell leaves writable and how Cell_EditLeft derives X
' Point and Y Point from the edited values. A multi-line hard line paste leaves extra point pairs
' in ManyHardLinesTable, and FormClosed turns them into separate hard lines.
Imports Xceed.Grid
Imports Xceed.Editors
Imports System.Globalization
Imports Xceed.Grid.Editors
Imports Geo_Hawk
Public Class LeaseLineEditor
    ''' <summary>
    ''' Targ_Id of frm3D.CurTarget, captured in Load; every fill, new row and pasted row is keyed on
    ''' it.
    ''' </summary>
    Dim curTargetID As Integer = 0
    ''' <summary>
    ''' Inner/outer flag copied from the target in Load; -1 selects radInner, any other value
    ''' selects radOuter.
    ''' </summary>
    Dim IsInner As Short = -1
    ''' <summary>
    ''' Active entry mode, taken from the Tag of the clicked mode radio button and started at 1 in
    ''' Load. FormatXceedCell and Cell_EditLeft read it as follows: 1 is X/Y Point, 2 is
    ''' Easting/Northing, 3 is Direction/Distance, 4 is Quadrant-DMS/Distance, and 5 is
    ''' longitude/latitude in X2/Y2.
    ''' </summary>
    Dim InputMode As Integer = 0
    Dim blnOpacity As Boolean = False
    ''' <summary>
    ''' Set once FillGrids has attached the cell and row selector handlers, so later calls after a
    ''' paste or import do not attach them a second time.
    ''' </summary>
    Dim blnFormatGrid As Boolean = False
    Dim XFirstPoint As Double = 0.0
    Dim YFirstPoint As Double = 0.0
    ''' <summary>
    ''' True until Load finishes. The checkbox and radio handlers exit while it is set, so setting
    ''' those controls in Load does not write back to frm3D or redraw.
    ''' </summary>
    Dim blnLoading As Boolean = True
    Dim blnLostFocus As Boolean = False
    ''' <summary>
    ''' Shape of the target at load time. POLYGON skips the Easting/Northing refresh in Load and
    ''' gets an automatic closing point when pasted.
    ''' </summary>
    Dim strShape As String = ""
    Dim HaveChange As Boolean = False
    ''' <summary>
    ''' The EDITTARGETGROUP box borrowed from frm3D while this form is open; it is shown in Panel2.
    ''' </summary>
    Dim groupProjection As GroupBox
    Dim groupboxLocation As Point
    ''' <summary>
    ''' Row last clicked or chosen in a row selector; GridDataChange(2) inserts the new point at its
    ''' position.
    ''' </summary>
    Dim curGridRow As Xceed.Grid.DataRow
    ''' <summary>
    ''' Runs after FormClosing. When a paste asked for multiple hard lines, ManyHardLinesTable still
    ''' holds every pasted row; rows 0 and 1 were already saved to the current target, so the pairs
    ''' from row 2 onward become new hard lines. Finally clears the table and the opening flag even
    ''' when an error is logged.
    ''' </summary>
    Private Sub LeaseLineEditor_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            If ManyHardLinesTable IsNot Nothing Then
                Dim curTarget As String = frm3D.CurTarget.Name
                intManyHardLineOffset = 0
                Dim hardlineString As String = ""
                ' Steps two rows at a time. With 6 rows the pairs are (2,3) and (4,5), named
                ' <target>_1 and <target>_2, since index/2 gives 1 and 2. A trailing unpaired row
                ' fails the check below and is skipped.
                For index = 2 To ManyHardLinesTable.Rows.Count - 1 Step 2
                    If index + 1 <= ManyHardLinesTable.Rows.Count - 1 Then
                        ' The line string has the form name|0|X|Y|1|X|Y, with each of the two
                        ' points preceded by 0 or 1 for its position.
                        hardlineString = curTarget & "_" & index / 2 & "|"
                        hardlineString += 0 & "|"
                        hardlineString &= ManyHardLinesTable.Rows(index)("X Point") & "|"
                        hardlineString &= ManyHardLinesTable.Rows(index)("Y Point") & "|"
                        hardlineString += 1 & "|"
                        hardlineString &= ManyHardLinesTable.Rows(index + 1)("X Point") & "|"
                        hardlineString &= ManyHardLinesTable.Rows(index + 1)("Y Point")

                        frm3D.AddNewHardOrLeaseLine("HARD LINE", "Default Target", hardlineString, -1, True, "", 0.0, "", False, 0, "softblue.bmp", 70, 0)

                    End If

                Next
                ' intManyHardLineOffset is held at 0 only while these lines are added and is put
                ' back to -1 afterwards; the cleanup and rebuild calls run once, after all new
                ' lines exist.
                intManyHardLineOffset = -1
                frm3D.CleanUpTargetsForHawkEye()

                frm3D.RebuiltTargetsForProject()
            End If



        Catch ex As Exception
            LogException(ex, "", "")
        Finally
            frmEditHardLineIsOpening = False
            ManyHardLinesTable = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the borrowed EDITTARGETGROUP to frm3D when ParentOfPicture0 is Nothing, otherwise to
    ''' QP_frmPlot, hidden in both cases. Adding it to another Controls collection takes it out of
    ''' Panel2, so it is not disposed along with this form. This handler also shows the PictureBox10
    ''' that Load hid and clears IsFromTargetList.
    ''' </summary>
    Private Sub LeaseLineEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        groupProjection.Visible = False
        IsFromTargetList = False
        frm3D.EDITTARGETGROUP.Controls("PictureBox10").Visible = True

        If ParentOfPicture0 Is Nothing Then
            frm3D.Controls.Add(groupProjection)
        Else
            QP_frmPlot.Controls.Add(groupProjection)
            groupProjection.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The order matters. The opening flag is set first, and the table is filled and refreshed
    ''' before FillGrids binds it. Closure is then read from the data and the property panel is
    ''' moved in. blnLoading is cleared only at the end, so handler side effects stay off while
    ''' controls are set.
    ''' </summary>
    Private Sub LeaseLineEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            frmEditHardLineIsOpening = True
            ' Polygons hide GroupBox2 and GroupBox3; hard and lease lines keep them.
            Select Case frm3D.CurTarget.Shape
                Case "HARD LINE", "LEASE LINE"
                    If frm3D.CurTarget.Shape = "HARD LINE" Then
                        Me.Text = "Hard Line Editor"
                    Else
                        Me.Text = "Lease Line Editor"
                    End If
                Case "POLYGON"
                    Me.Text = "Polygon Editor"
                    GroupBox2.Visible = False
                    GroupBox3.Visible = False
            End Select
            strShape = frm3D.CurTarget.Shape
            ' Constraints are turned off so rows that are filled or added without every column set
            ' do not raise constraint errors.
            DataSet_Target.EnforceConstraints = False
            TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
            ' ClearBeforeFill makes each FillByTargIDAsc replace the table rather than append to
            ' it; the many refills in this form rely on that.
            TARGPOLYTableAdapter.ClearBeforeFill = True
            curTargetID = frm3D.CurTarget.Targ_Id
            IsInner = frm3D.CurTarget.IsInner
            If IsInner = -1 Then
                radInner.Checked = True
            Else
                radOuter.Checked = True
            End If
            chkMovableTVD.Checked = blnMovableTVDForHardLine
            chkShow3DObject.Checked = blnShow3DObjectForHardLine
            chkShow3DLines.Checked = blnShow3DLinesForHardLine
            radLocalCoor.Checked = True
            InputMode = 1
            ' Rows come back ascending, so throughout the form row 0 is the first point and the
            ' last row is the end point.
            TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
            If strShape = "POLYGON" Then

            Else
                ' For lines, when row 0 has both Easting and Northing, every row's X Point and Y
                ' Point is recomputed from its grid coordinates through NorthRefXY with the
                ' project origin and convergence, and rounded to 2 decimals. The result is then
                ' saved and re-read so the grid and the database agree.
                Dim maxrow As Integer = DataSet_Target.TARGPOLY.Rows.Count
                Dim FirstPointX As Double, FirstPointY As Double
                If maxrow > 0 Then
                    If Not IsDBNull(DataSet_Target.TARGPOLY.Rows(0)("Easting")) AndAlso Not IsDBNull(DataSet_Target.TARGPOLY.Rows(0)("Northing")) Then
                        For i As Integer = 0 To maxrow - 1
                            With DataSet_Target.TARGPOLY.Rows(i)
                                ' The project origin is divided by Geo.InternalConversion before
                                ' it is passed, as in every NorthRefXY call in this form.
                                NorthRefXY(True, CurProject.NorthRef, CurProject.OriginEasting / Geo.InternalConversion, CurProject.OriginNorthing / Geo.InternalConversion, .Item("Easting"), .Item("Northing"), CurProject.Convergence, 0, 0, FirstPointX, FirstPointY)
                                .Item("X Point") = Format(FirstPointX, "0.00")
                                .Item("Y Point") = Format(FirstPointY, "0.00")
                            End With
                        Next
                    End If
                End If
                TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
                TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
            End If
            FillGrids()
            With DataSet_Target.TARGPOLY
                If .Rows.Count > 0 Then
                    ' A line counts as closed when its first and last points match after rounding
                    ' to 2 decimals; for example, X values of 10.004 and 10.001 both give 10.00.
                    If Math.Round(.Rows(0)("X Point"), 2) = Math.Round(.Rows(.Rows.Count - 1)("X Point"), 2) And Math.Round(.Rows(0)("Y Point"), 2) = Math.Round(.Rows(.Rows.Count - 1)("Y Point"), 2) Then
                        chkClosedLine.Checked = True
                    Else
                        chkClosedLine.Checked = False
                    End If
                End If
            End With
            frm3D.EDITTARGETGROUP.Controls("PictureBox10").Visible = False
            frm3D.EDITTARGETGROUP.Controls("btnShowHardEditor").Visible = False
            frm3D.FillTargetGroupForHardAndLeaseLine()
            ' The group box is moved into Panel2 at (2,2); FormClosing moves it back.
            groupProjection = frm3D.EDITTARGETGROUP
            groupboxLocation = New Point(2, 2)
            groupProjection.Location = groupboxLocation
            Panel2.Controls.Add(groupProjection)
            groupProjection.Visible = True
            blnLoading = False

            Me.TopMost = True
            ' Outside Field usage, User.ModifyHardLeaseLine decides whether the boxes, the grid
            ' and the edit buttons can be used. In Field usage they stay as designed.
            If intViewer <> TypeUsage.Field Then
                Dim blnEnabled As Boolean = User.ModifyHardLeaseLine
                GroupBox1.Enabled = blnEnabled
                GroupBox2.Enabled = blnEnabled
                GroupBox3.Enabled = blnEnabled
                Grid.ReadOnly = Not blnEnabled
                btnAddPoint.Visible = blnEnabled
                btnClear.Visible = blnEnabled
                btnImportData.Visible = blnEnabled
                btnUpdate.Visible = blnEnabled
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in HardLineEditor_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Records the clicked cell's row in curGridRow for a later insert; sender is accessed late
    ''' bound.
    ''' </summary>
    Private Sub Cell_Click(sender As Object, e As System.EventArgs)
        Try
            Dim strFieldName As String = sender.fieldname.ToString.ToUpper
            curGridRow = sender.parentrow
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in Cell_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the user leaves a cell editor. Depending on the edited column, it converts the
    ''' entered values into X Point and Y Point, carries a traverse down the rows and closes the
    ''' figure when needed. After the Select, even when an error was logged, it recomputes
    ''' properties, commits the row, saves to the database and redraws in frm3D.
    ''' </summary>
    Private Sub Cell_EditLeft(ByVal sender As Object, ByVal e As Xceed.Grid.EditLeftEventArgs)
        blnUpdateHardLine = True
        Dim objCell As Xceed.Grid.Cell = CType(sender, Cell)
        objCell.Tag = ""
        objCell.ParentRow.ErrorDescription = ""
        Dim strFieldName As String = objCell.FieldName.ToUpper
        Dim objCellValue As Object = objCell.Value
        ' The position in Grid.DataRows serves as the row position in the traverse below, matching
        ' the ascending ORDER of the table.
        Dim intIndex As Integer = Grid.DataRows.IndexOf(objCell.ParentRow)
        Dim CurCellRow As Xceed.Grid.DataRow = Grid.DataRows(intIndex)

        Try
            Select Case strFieldName
                Case "X POINT", "Y POINT"
                    ' In the traverse modes, an edit of the start point moves every later point:
                    ' each row is placed from the previous row's point plus that previous row's
                    ' direction and distance.
                    If InputMode = 3 Then
                        Dim maxrow As Integer = Grid.DataRows.Count
                        If maxrow >= 2 Then
                            For intIdx As Integer = 1 To maxrow - 1
                                Dim dbRadians As Double, dbDistance As Double
                                Dim dbLocalX As Double, dbLocalY As Double
                                Dim dbDeltaX As Double, dbDeltaY As Double
                                With Grid.DataRows(intIdx - 1)
                                    ' Direction is an azimuth in degrees, clockwise from +Y. After
                                    ' the negation, ΔX = sin(dir)·dist and ΔY = cos(dir)·dist. For
                                    ' example, a previous point of (100, 200) with direction 90
                                    ' and distance 50 gives (150, 200); direction 0 would give
                                    ' (100, 250).
                                    dbRadians = -(.Cells("Direction").Value) * (Math.PI / 180)
                                    dbDistance = .Cells("Distance").Value
                                    dbLocalX = .Cells("X Point").Value
                                    dbLocalY = .Cells("Y Point").Value
                                    dbDeltaX = -Math.Sin((dbRadians)) * dbDistance
                                    dbDeltaY = Math.Cos((dbRadians)) * dbDistance
                                End With
                                With Grid.DataRows(intIdx)
                                    .Cells("X Point").Value = dbLocalX + dbDeltaX
                                    .Cells("Y Point").Value = dbLocalY + dbDeltaY
                                End With
                            Next
                        End If
                    ElseIf InputMode = 4 Then
                        Dim maxrow As Integer = Grid.DataRows.Count
                        If maxrow >= 2 Then
                            For intIdx As Integer = 1 To maxrow - 1
                                Dim dbRadians As Double, dbDistance As Double
                                Dim dbLocalX As Double, dbLocalY As Double
                                Dim dbDeltaX As Double, dbDeltaY As Double
                                With Grid.DataRows(intIdx - 1)
                                    ' Same traverse as mode 3, but the degrees come from Quadrant,
                                    ' Deg, Min and Sec through GetDirectionFromQuadDMS.
                                    Dim dbDirectionDegree As Double = GetDirectionFromQuadDMS(.Cells("Quadrant").Value, .Cells("Deg").Value, .Cells("Min").Value, .Cells("Sec").Value)
                                    dbRadians = -dbDirectionDegree * (Math.PI / 180)
                                    ' A zero distance is written back into the cell as 0.0001
                                    ' before it is used.
                                    If .Cells("Distance").Value = 0 Then .Cells("Distance").Value = 0.0001
                                    dbDistance = .Cells("Distance").Value
                                    dbLocalX = .Cells("X Point").Value
                                    dbLocalY = .Cells("Y Point").Value
                                    dbDeltaX = -Math.Sin((dbRadians)) * dbDistance
                                    dbDeltaY = Math.Cos((dbRadians)) * dbDistance
                                End With
                                With Grid.DataRows(intIdx)
                                    .Cells("X Point").Value = dbLocalX + dbDeltaX
                                    .Cells("Y Point").Value = dbLocalY + dbDeltaY
                                End With
                            Next
                        End If
                    End If
                    ' In mode 1, moving the first point of a closed line drags the last point with
                    ' it, so the figure stays closed. Only row 0 triggers this; when the line is
                    ' closed, FormatXceedCell keeps the last row read-only.
                    If InputMode = 1 AndAlso chkClosedLine.Checked = True AndAlso intIndex = 0 Then
                        Dim maxRow As Integer = Grid.DataRows.Count
                        With Grid.DataRows(maxRow - 1)
                            .Cells("X Point").Value = Grid.DataRows(0).Cells("X Point").Value
                            .Cells("Y Point").Value = Grid.DataRows(0).Cells("Y Point").Value
                        End With
                    End If
                ' Grid coordinates entered in a row are turned into local X/Y for that row only,
                ' rounded to 2 decimals; other rows keep their positions.
                Case "EASTING", "NORTHING"
                    Dim XFirstPoint As Double, YFirstPoint As Double
                    With Grid.DataRows(intIndex)
                        NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting / Geo.InternalConversion, CurProject.OriginNorthing / Geo.InternalConversion, .Cells("EASTING").Value, .Cells("NORTHING").Value, CurProject.Convergence, 0, 0, XFirstPoint, YFirstPoint)
                    End With
                    With Grid.DataRows(intIndex)
                        .Cells("X Point").Value = Format(XFirstPoint, "0.00")
                        .Cells("Y Point").Value = Format(YFirstPoint, "0.00")
                    End With
                    ' Mode 2 version of the closing copy: an edit of row 0 on a closed line is
                    ' copied onto the last row.
                    If InputMode = 2 AndAlso chkClosedLine.Checked = True AndAlso intIndex = 0 Then
                        Dim maxRow As Integer = Grid.DataRows.Count
                        With Grid.DataRows(maxRow - 1)
                            .Cells("X Point").Value = Grid.DataRows(0).Cells("X Point").Value
                            .Cells("Y Point").Value = Grid.DataRows(0).Cells("Y Point").Value
                        End With
                    End If
                ' Longitude (X2) and latitude (Y2) go through Geo.DoGeodeticCalculations to grid
                ' Easting/Northing, stored to 2 decimals, and then through NorthRefXY to local
                ' X/Y, so all three coordinate pairs of the row agree.
                Case "X2", "Y2"
                    Dim XFirstPoint As Double, YFirstPoint As Double
                    With Geo
                        .Input_DecLatitude = Grid.DataRows(intIndex).Cells("Y2").Value
                        .Input_DecLongitude = Grid.DataRows(intIndex).Cells("X2").Value
                        .DoGeodeticCalculations(True)
                        Grid.DataRows(intIndex).Cells("EASTING").Value = CDbl(Format(.Grid_Easting_X, "0.00"))
                        Grid.DataRows(intIndex).Cells("NORTHING").Value = CDbl(Format(.Grid_Northing_Y, "0.00"))
                    End With
                    With Grid.DataRows(intIndex)
                        NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting / Geo.InternalConversion, CurProject.OriginNorthing / Geo.InternalConversion, .Cells("EASTING").Value, .Cells("NORTHING").Value, CurProject.Convergence, 0, 0, XFirstPoint, YFirstPoint)
                    End With
                    With Grid.DataRows(intIndex)
                        .Cells("X Point").Value = Format(XFirstPoint, "0.00")
                        .Cells("Y Point").Value = Format(YFirstPoint, "0.00")
                    End With
                    ' Mode 5 version of the closing copy for row 0.
                    If InputMode = 5 AndAlso chkClosedLine.Checked = True AndAlso intIndex = 0 Then
                        Dim maxRow As Integer = Grid.DataRows.Count
                        With Grid.DataRows(maxRow - 1)
                            .Cells("X Point").Value = Grid.DataRows(0).Cells("X Point").Value
                            .Cells("Y Point").Value = Grid.DataRows(0).Cells("Y Point").Value
                        End With
                    End If
                ' The edited row's direction and distance place the next row, and the loop then
                ' walks on to the end so that all later points follow. Rows above the edit keep
                ' their positions. The last row has no following row, so its own direction and
                ' distance move nothing.
                Case "DIRECTION", "DISTANCE"
                    Dim dbRadians As Double = -CurCellRow.Cells("Direction").Value * (Math.PI / 180), dbDistance As Double
                    If CurCellRow.Cells("Distance").Value = 0 Then CurCellRow.Cells("Distance").Value = 0.0001
                    dbDistance = CurCellRow.Cells("Distance").Value
                    Dim dbLocalX As Double = CurCellRow.Cells("X Point").Value, dbLocalY As Double = CurCellRow.Cells("Y Point").Value
                    Dim dbDeltaX As Double = -Math.Sin((dbRadians)) * dbDistance, dbDeltaY As Double = Math.Cos((dbRadians)) * dbDistance
                    ' Guard for the last row, which has no successor to place.
                    If Not intIndex + 1 > Grid.DataRows.Count - 1 Then
                        With Grid.DataRows(intIndex + 1)
                            .Cells("X Point").Value = dbLocalX + dbDeltaX
                            .Cells("Y Point").Value = dbLocalY + dbDeltaY
                        End With
                    End If
                    Dim maxrow As Integer = Grid.DataRows.Count
                    If maxrow >= 2 Then
                        ' The loop recomputes row intIndex+1 once more from the same inputs, then
                        ' places each later row from its predecessor.
                        For intIdx As Integer = intIndex + 1 To maxrow - 1
                            With Grid.DataRows(intIdx - 1)
                                dbRadians = -(.Cells("Direction").Value) * (Math.PI / 180)
                                dbDistance = .Cells("Distance").Value
                                dbLocalX = .Cells("X Point").Value
                                dbLocalY = .Cells("Y Point").Value
                                dbDeltaX = -Math.Sin((dbRadians)) * dbDistance
                                dbDeltaY = Math.Cos((dbRadians)) * dbDistance
                            End With
                            With Grid.DataRows(intIdx)
                                .Cells("X Point").Value = dbLocalX + dbDeltaX
                                .Cells("Y Point").Value = dbLocalY + dbDeltaY
                            End With
                        Next
                    End If

                    ' On a closed traverse, the last point is put back onto row 0 after
                    ' propagation, replacing the position the traverse gave it.
                    If (InputMode = 3) Then
                        If chkClosedLine.Checked = True Then

                            With Grid.DataRows(maxrow - 1)
                                .Cells("X Point").Value = Grid.DataRows(0).Cells("X Point").Value
                                .Cells("Y Point").Value = Grid.DataRows(0).Cells("Y Point").Value
                            End With
                        End If
                    End If

                ' DMS counterpart of the Direction/Distance case. It also starts at the edited row
                ' and carries on to the end, but here a zero distance is not replaced.
                Case "QUADRANT", "DEG", "MIN", "SEC"

                    Dim row As Integer = Grid.DataRows.Count
                    Dim dbDirectionDegree As Double = GetDirectionFromQuadDMS(CurCellRow.Cells("Quadrant").Value, CurCellRow.Cells("Deg").Value,
                                                                                 CurCellRow.Cells("Min").Value, CurCellRow.Cells("Sec").Value)

                    Dim dbRadians As Double = -dbDirectionDegree * (Math.PI / 180)
                    Dim dbDistance As Double = CurCellRow.Cells("Distance").Value

                    Dim dbLocalX As Double = CurCellRow.Cells("X Point").Value, dbLocalY As Double = CurCellRow.Cells("Y Point").Value
                    Dim dbDeltaX As Double = -Math.Sin((dbRadians)) * dbDistance, dbDeltaY As Double = Math.Cos((dbRadians)) * dbDistance
                    If Not intIndex + 1 > Grid.DataRows.Count - 1 Then
                        With Grid.DataRows(intIndex + 1)
                            .Cells("X Point").Value = dbLocalX + dbDeltaX
                            .Cells("Y Point").Value = dbLocalY + dbDeltaY
                        End With
                    End If
                    If row >= 2 Then
                        For index As Integer = intIndex + 1 To row - 1
                            Dim CurRow As Xceed.Grid.DataRow = Grid.DataRows(index - 1)
                            dbDirectionDegree = GetDirectionFromQuadDMS(CurRow.Cells("Quadrant").Value, CurRow.Cells("Deg").Value,
                                                                        CurRow.Cells("Min").Value, CurRow.Cells("Sec").Value)
                            dbRadians = -dbDirectionDegree * (Math.PI / 180)
                            dbDistance = CurRow.Cells("Distance").Value
                            dbLocalX = CurRow.Cells("X Point").Value
                            dbLocalY = CurRow.Cells("Y Point").Value
                            dbDeltaX = -Math.Sin((dbRadians)) * dbDistance
                            dbDeltaY = Math.Cos((dbRadians)) * dbDistance
                            With Grid.DataRows(index)
                                .Cells("X Point").Value = dbLocalX + dbDeltaX
                                .Cells("Y Point").Value = dbLocalY + dbDeltaY
                            End With
                        Next
                    End If
                    ' Closing copy for mode 4: after propagation, the last point is set onto row
                    ' 0.
                    If InputMode = 4 Then
                        If chkClosedLine.Checked = True Then

                            With Grid.DataRows(row - 1)
                                .Cells("X Point").Value = Grid.DataRows(0).Cells("X Point").Value
                                .Cells("Y Point").Value = Grid.DataRows(0).Cells("Y Point").Value
                            End With
                        End If
                    End If

            End Select

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in ProcessCellEndEdit")
        End Try
        ' These four steps run for every edited column, whether or not the Select threw.
        GetAllProperties()
        objCell.ParentRow.EndEdit()
        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
        frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
        Grid.Refresh()
    End Sub
    ''' <summary>
    ''' Derives per-row properties and segment types for the current table; with fewer than 2 rows
    ''' it does nothing. A closed figure first has both end points snapped to the first point
    ''' rounded to 2 decimals. After CalculatePointsProperties runs, each consecutive pair of rows
    ''' is classified by ArcorLine from their Inc columns, and the result is stored in ENTTYPE.
    ''' </summary>
    Public Sub GetAllProperties()
        Dim intPoints As Integer = DataSet_Target.TARGPOLY.Rows.Count
        Dim blnArc As String
        Dim enType As Short = 16
        Dim TotVertices As Short = intPoints
        Dim TotArcs As Short = 0
        Dim TotLines As Short = 0
        Dim blnClosed As Boolean = True
        If DataSet_Target.TARGPOLY.Rows.Count >= 2 Then
            With DataSet_Target.TARGPOLY
                ' Example: a first point of (5.001, 7) and a last point of (4.998, 7) both round
                ' to (5.00, 7.00), so both become exactly (5, 7) and later exact comparisons
                ' agree.
                If Math.Round(.Rows(0)("X Point"), 2) = Math.Round(.Rows(intPoints - 1)("X Point"), 2) And Math.Round(.Rows(0)("Y Point"), 2) = Math.Round(.Rows(intPoints - 1)("Y Point"), 2) Then
                    Dim FirstPointX As Double = Math.Round(.Rows(0)("X Point"), 2)
                    Dim FirstPointY As Double = Math.Round(.Rows(0)("Y Point"), 2)
                    .Rows(0)("X Point") = FirstPointX
                    .Rows(0)("Y Point") = FirstPointY
                    .Rows(intPoints - 1)("X Point") = FirstPointX
                    .Rows(intPoints - 1)("Y Point") = FirstPointY
                    blnClosed = True
                Else
                    blnClosed = False
                End If

                'Calculate Points Properties first
                CalculatePointsProperties(blnClosed, DataSet_Target.TARGPOLY)
                'Determine Arcs and Lines
                Dim ArcOrNot As String = ""
                ' Row 0 has no preceding point, so the loop starts at 1, and each row's ENTTYPE
                ' describes the segment that ends at it.
                For index As Integer = 1 To intPoints - 1
                    blnArc = -1
                    ' On an open line, the final row and row 0 are set to -1 without calling
                    ' ArcorLine. On a closed line, row 0 takes the value computed for the last
                    ' row, since both ends are the same point.
                    If blnClosed = False Then
                        If index = intPoints - 1 Then
                            blnArc = -1
                            .Rows(index)("ENTTYPE") = blnArc
                            .Rows(0)("ENTTYPE") = blnArc
                        Else
                            blnArc = CInt(ArcorLine(blnClosed, (index = intPoints - 1), .Rows(index - 1)("Inc"), .Rows(index)("Inc"), False))
                            .Rows(index)("ENTTYPE") = blnArc
                        End If
                    Else
                        blnArc = CInt(ArcorLine(blnClosed, (index = intPoints - 1), .Rows(index - 1)("Inc"), .Rows(index)("Inc"), False))
                        .Rows(index)("ENTTYPE") = blnArc
                        If index = intPoints - 1 Then .Rows(0)("ENTTYPE") = .Rows(index)("ENTTYPE")
                    End If

                    ' TotArcs counts the rows whose ENTTYPE came out as 0.
                    If blnArc = 0 Then TotArcs += 1
                    ArcOrNot += blnArc & vbNewLine

                Next
            End With
        End If


    End Sub
    ''' <summary>
    ''' Replaces the target's points with tab-separated clipboard rows. intFlag picks how the
    ''' leading columns are read: 0 is local E-N, 1 is local N-E, 2/3 are grid easting and northing
    ''' in either order, 4/5 are latitude and longitude in either order, 6 is direction-distance,
    ''' and 7 is quadrant-deg-min-sec-distance. Accepted rows are built in a fresh table; the old
    ''' rows are deleted and the new ones inserted through frm3D's adapter. The form's own table is
    ''' then refilled, recomputed, saved and sent to frm3D.
    ''' </summary>
    Private Sub CopyDataFromSpreadSheet(ByVal intFlag As Integer, Optional ByVal blnManyHardLines As Boolean = False)
        Try

            Dim cb As String = CType(Clipboard.GetDataObject().GetData(DataFormats.Text), String)
            If cb = "" Then
                Exit Sub 'No Data at all
            End If
            ' Splitting on CR alone leaves the LF of each CRLF at the start of the following line.
            Dim sNewLines() As String = cb.Split(CType(ControlChars.Cr, Char))
            ' Clipboard text without any CR is a single line and is not imported.
            If sNewLines.GetUpperBound(0) = 0 Then
                Exit Sub 'No Data either
            End If
            ' A trailing CRLF leaves a last element that holds only the LF, and it is dropped; two
            ' lines that each end in CRLF split into three elements, of which two are kept.
            If cb.EndsWith(vbCrLf) Then
                ReDim Preserve sNewLines(sNewLines.GetLength(0) - 2)
            End If
            Dim Dt As DataTable = New Dataset_Target.TARGPOLYDataTable
            Dim dbValue1 As Double, dbValue2 As Double
            Dim dbLocalX As Double, dbLocalY As Double
            Dim intSequence As Integer = -1, intOrder As Integer = -1
            Dim needSave As Boolean = False
            For Each sLine As String In sNewLines
                needSave = False
                ' intSequence counts every line, including empty or non-numeric ones, so only the
                ' clipboard's very first line takes the first-line path below.
                intSequence += 1
                If sLine <> String.Empty Then
                    Dim sFields() As String = sLine.Split(CType(vbTab, Char))
                    ' A line is used only when it has at least two fields and both of the first
                    ' two are numeric; header or text lines are passed over.
                    If sFields.GetUpperBound(0) >= 1 AndAlso IsNumeric(sFields(0)) AndAlso IsNumeric(sFields(1)) Then
                        Dim dr As System.Data.DataRow = Dt.NewRow
                        'In the coordinate modes we use the first two fields to compare to the last two field values in other words
                        'we would skip over or ignore any record who's first two fields match the the last
                        'two field values.  That is instead of the first two fields you could have any two
                        'fields.
                        If intSequence > 0 Then
                            ' In coordinate modes (intFlag below 6), a line whose first two values
                            ' equal dbValue1 and dbValue2, the values of the last line kept after
                            ' the first, is skipped as a repeat. In the two traverse modes every
                            ' line is kept.
                            If intFlag < 6 AndAlso dbValue1 = CDbl(sFields(0)) And dbValue2 = CDbl(sFields(1)) Then
                            Else
                                needSave = True
                                dbValue1 = CDbl(sFields(0))
                                dbValue2 = CDbl(sFields(1))

                            End If
                        Else
                            needSave = True
                            ' In quadrant-DMS mode, the first line must have at least five fields;
                            ' otherwise nothing is imported.
                            If intFlag = 7 Then
                                If sFields.GetUpperBound(0) < 4 Then
                                    MessageBox.Show("The copied data has not enough columns for Quadrant-DMS-Distance. Please check source data.")
                                    Exit Sub
                                End If
                            End If
                            ' Traverse pastes ask for the start point through TieInLeaseLine. If
                            ' the dialog is not confirmed, the start point stays at (0, 0).
                            If intFlag = 6 Or intFlag = 7 Then
                                Dim frmCoords As New TieInLeaseLine
                                If frmCoords.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    dbLocalX = frmCoords.dblLocalEW
                                    dbLocalY = frmCoords.dblLocalNS
                                End If
                            End If

                        End If
                        If needSave Then

                            ' ORDER runs 0, 1, 2 and onward over the kept rows only, so skipped
                            ' lines leave no gaps.
                            intOrder += 1
                            dr.Item("TARG ID") = curTargetID
                            dr.Item("ORDER") = intOrder
                            Dim dbEasting As Double, dbNorthing As Double
                            Dim dbDirection As Double, dbDistance As Double
                            Select Case intFlag
                                Case 0 'Local Coordinates E-N
                                    dr.Item("X Point") = sFields(0)
                                    dr.Item("Y Point") = sFields(1)
                                Case 1 'Local Coordinates N-E
                                    dr.Item("X Point") = sFields(1)
                                    dr.Item("Y Point") = sFields(0)
                                Case 2, 3 'Grid Coordinates Easting-Northing, Northing-Easting
                                    If intFlag = 2 Then
                                        NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting / Geo.InternalConversion, CurProject.OriginNorthing / Geo.InternalConversion _
                                                   , sFields(0), sFields(1), CurProject.Convergence, 0, 0, dbEasting, dbNorthing)
                                    Else 'Northing-Easting
                                        NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting / Geo.InternalConversion, CurProject.OriginNorthing / Geo.InternalConversion _
                                                  , sFields(1), sFields(0), CurProject.Convergence, 0, 0, dbEasting, dbNorthing)
                                    End If

                                    ' A converted point whose local X or Y exceeds 100000 aborts
                                    ' the whole paste with a message. The rows gathered so far are
                                    ' discarded, and the stored points are left as they were.
                                    If dbEasting > 100000 OrElse dbNorthing > 100000 Then
                                        MessageBox.Show("The copied data has large offsets with the current slot. Please check source data or pasting mode.")
                                        Exit Sub
                                    End If
                                    dr.Item("X Point") = dbEasting
                                    dr.Item("Y Point") = dbNorthing
                                Case 4, 5 'Lat Long, Lon Lat
                                    With Geo
                                        If intFlag = 4 Then
                                            .Input_DecLatitude = sFields(0)
                                            .Input_DecLongitude = sFields(1)
                                        Else
                                            .Input_DecLatitude = sFields(1)
                                            .Input_DecLongitude = sFields(0)
                                        End If
                                        .DoGeodeticCalculations(True)
                                    End With

                                    NorthRefXY(False, CurProject.NorthRef, CurProject.OriginEasting / Geo.InternalConversion, CurProject.OriginNorthing / Geo.InternalConversion _
                                               , Geo.Grid_Easting_X, Geo.Grid_Northing_Y, CurProject.Convergence, 0, 0, dbEasting, dbNorthing)

                                    If dbEasting > 100000 OrElse dbNorthing > 100000 Then
                                        MessageBox.Show("The copied data has large offsets with the current slot. Please check source data or pasting mode.")
                                        Exit Sub
                                    End If
                                    dr.Item("X Point") = dbEasting
                                    dr.Item("Y Point") = dbNorthing
                                ' Only direction and distance are taken here. Each row starts at
                                ' the tie-in point and gets its real position in the traverse
                                ' after the loop.
                                Case 6 'Direction-Distance
                                    dr.Item("X Point") = dbLocalX
                                    dr.Item("Y Point") = dbLocalY
                                    dbDirection = sFields(0)
                                    dbDistance = sFields(1)
                                    dr.Item("Direction") = dbDirection
                                    ' A zero distance is stored as 0.0001.
                                    dr.Item("Distance") = IIf(dbDistance = 0, 0.0001, dbDistance)

                                Case 7 'DMS-Distance
                                    dr.Item("X Point") = dbLocalX
                                    dr.Item("Y Point") = dbLocalY

                                    ' Fields 0 to 3 are quadrant, degrees, minutes and seconds,
                                    ' which GetDirectionFromQuadDMS turns into degrees; field 4 is
                                    ' the distance.
                                    Dim dbDirectionDegree As Double = GetDirectionFromQuadDMS(CShort(sFields(0)), CInt(sFields(1)), CInt(sFields(2)), CDbl(sFields(3)))
                                    dbDistance = sFields(4)
                                    dr.Item("Direction") = dbDirectionDegree
                                    dr.Item("Distance") = IIf(dbDistance = 0, 0.0001, dbDistance)

                            End Select
                            Dt.Rows.Add(dr)
                        End If

                    End If

                End If

            Next
            ' Same traverse and azimuth convention as in Cell_EditLeft: each row is the previous
            ' point plus the sine and cosine of the previous row's direction, times its distance.
            If (intFlag = 6 Or intFlag = 7) And intOrder >= 0 Then

                'Calculating absolute X and Y
                Dim intRows As Integer = Dt.Rows.Count
                If intRows >= 2 Then
                    For intIdx As Integer = 1 To intRows - 1
                        Dim dbRadians As Double, dbDistance As Double
                        Dim dbPointX As Double, dbPointY As Double
                        Dim dbDeltaX As Double, dbDeltaY As Double
                        With Dt.Rows(intIdx - 1)
                            dbRadians = -(.Item("Direction")) * (Math.PI / 180)
                            dbDistance = .Item("Distance")
                            dbPointX = .Item("X Point")
                            dbPointY = .Item("Y Point")
                            dbDeltaX = -Math.Sin((dbRadians)) * dbDistance
                            dbDeltaY = Math.Cos((dbRadians)) * dbDistance
                        End With
                        With Dt.Rows(intIdx)
                            .Item("X Point") = dbPointX + dbDeltaX
                            .Item("Y Point") = dbPointY + dbDeltaY
                        End With
                    Next
                End If
                ' Closing depends on InputMode, the grid's current entry mode, not on intFlag. In
                ' mode 3 or 4 with Closed Line checked, the last pasted point is set onto the
                ' first.
                If (InputMode = 3 Or InputMode = 4) Then
                    If chkClosedLine.Checked = True Then
                        With Dt.Rows(intRows - 1)
                            .Item("X Point") = Dt.Rows(0).Item("X Point")
                            .Item("Y Point") = Dt.Rows(0).Item("Y Point")
                        End With
                    End If
                End If
            End If
            ' With fewer than two accepted rows, for example a single valid line, the stored
            ' points are not changed.
            If Dt.Rows.Count > 1 Then
                ' The replacement goes through frm3D's own adapter and table. Existing rows are
                ' deleted from the end and the deletes are saved before the new rows are inserted.
                frm3D.TARGPOLYTableAdapter.FillByTargIDAsc(frm3D.DataSet_Target.TARGPOLY, curTargetID)
                If frm3D.DataSet_Target.TARGPOLY.Rows.Count > 0 Then

                    For index = frm3D.DataSet_Target.TARGPOLY.Rows.Count - 1 To 0 Step -1
                        frm3D.DataSet_Target.TARGPOLY.Rows(index).Delete()
                    Next
                    frm3D.TARGPOLYTableAdapter.Update(frm3D.DataSet_Target.TARGPOLY)
                End If
                If blnManyHardLines = False Then
                    ManyHardLinesTable = Nothing
                    ' A polygon with at least three pasted points whose ends differ by more than
                    ' 0.01 in X or Y gets an extra closing row that copies the first point, with
                    ' ORDER one past the last.
                    If strShape = "POLYGON" Then
                        Dim maxRow As Integer = Dt.Rows.Count - 1
                        If maxRow > 1 Then
                            With Dt
                                If Math.Abs(.Rows(0)("X Point") - .Rows(maxRow)("X Point")) > 0.01 OrElse Math.Abs(.Rows(0)("Y Point") - .Rows(maxRow)("Y Point")) > 0.01 Then
                                    Dim newDR As System.Data.DataRow = Dt.NewRow
                                    newDR("TARG ID") = curTargetID
                                    newDR("ORDER") = maxRow + 1
                                    newDR("X Point") = .Rows(0)("X Point")
                                    newDR("Y Point") = .Rows(0)("Y Point")
                                    Dt.Rows.Add(newDR)
                                End If
                            End With

                        End If
                    End If

                    frm3D.TARGPOLYTableAdapter.Update(Dt)
                Else
                    ' For multiple hard lines, the full table is kept in ManyHardLinesTable for
                    ' FormClosed. Rows from index 2 on are removed here, and since they were only
                    ' added to Dt, Delete drops them outright, leaving the first two points for
                    ' the current target.
                    ManyHardLinesTable = Dt.Copy
                    For index As Integer = Dt.Rows.Count - 1 To 2 Step -1
                        Dt.Rows(index).Delete()
                    Next
                    frm3D.TARGPOLYTableAdapter.Update(Dt)

                End If
                ' The form's table is refilled so that it holds exactly what was stored before
                ' properties are computed and saved again.
                TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
                FillGrids()
                GetAllProperties()


                TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

                frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
                ' Closing here fires FormClosed, which creates the remaining hard lines from
                ' ManyHardLinesTable.
                If blnManyHardLines = True Then Me.Close()
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in CopyDataFromSpreadSheet")


        Finally
            ' Reset on every exit, including the early Exit Sub paths, because Finally runs for
            ' them too.
            intManyHardLineOffset = -1
        End Try
    End Sub
    ''' <summary>
    ''' Binds the grid to TARGPOLY and sets each column's format, width, title and visibility by
    ''' field name; columns not named here are hidden. The first call with columns present also
    ''' attaches the cell and row selector handlers and the row styles. blnFormatGrid guards that
    ''' step, so repeated calls after a paste or import do not add the handlers twice.
    ''' </summary>
    Private Sub FillGrids()
        Try
            Grid.DataSource = DataSet_Target.TARGPOLY
            ' Separate en-US number formats set the decimal separator and the number of decimals
            ' shown: 0 for counters, 2 for coordinates and distances, 4 for seconds, and 8 for
            ' directions and latitude/longitude.
            Dim fNumber0 As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
            fNumber0.NumberDecimalDigits = 0
            Dim fNumber2 As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
            fNumber2.NumberDecimalDigits = 2
            Dim fNumber4 As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
            fNumber4.NumberDecimalDigits = 4
            Dim fNumber8 As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
            fNumber8.NumberDecimalDigits = 8
            For index = 0 To Grid.Columns.Count - 1
                With Grid.Columns.Item(index)

                    Select Case .FieldName.ToUpper
                        Case "X POINT", "Y POINT"
                            .FormatProvider = fNumber2
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 60
                        Case "DIRECTION"
                            .FormatProvider = fNumber8
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 85
                        Case "DISTANCE"
                            .FormatProvider = fNumber2
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 60
                        Case "EASTING", "NORTHING"
                            .FormatProvider = fNumber2
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 70
                        Case "X2"
                            .Title = "Longitude"
                            .FormatProvider = fNumber8
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 87

                        Case "Y2"
                            .Title = "Latitude"

                            .FormatProvider = fNumber8
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 82


                        ' Quadrant, Deg and Min are shown only in DMS mode; ORDER overrides this
                        ' and is always shown, titled "#".
                        Case "ORDER", "QUADRANT", "DEG", "MIN"
                            .FormatProvider = fNumber0
                            .FormatSpecifier = "F"
                            .Visible = radDMSDistance.Checked
                            Select Case .FieldName.ToUpper
                                Case "ORDER"
                                    .Title = "#"
                                    .Visible = True
                                    .Width = 20
                                Case "QUADRANT"
                                    .Title = "Quad."
                                    .VisibleIndex = 6
                                    .Width = 40
                                Case "DEG"
                                    .VisibleIndex = 7
                                    .Width = 30
                                Case "MIN"

                                    .VisibleIndex = 8
                                    .Width = 30
                            End Select

                        ' The later Visible assignment wins, so Sec follows the DMS radio like the
                        ' other DMS columns.
                        Case "SEC"
                            .FormatProvider = fNumber4
                            .FormatSpecifier = "F"
                            .Visible = True
                            .Width = 50
                            .Visible = radDMSDistance.Checked
                            .VisibleIndex = 9

                        Case Else
                            .Visible = False

                    End Select


                End With
            Next
            If Grid.Columns.Count > 0 Then
                If blnFormatGrid = False Then
                    Grid.BeginInit()
                    ' The handlers go on the DataRowTemplate cells, so the rows the grid builds
                    ' from the template raise them.
                    For Each curDataCell As Xceed.Grid.DataCell In Grid.DataRowTemplate.Cells

                        AddHandler DirectCast(curDataCell, Cell).MouseDown, New System.Windows.Forms.MouseEventHandler(AddressOf Cell_MouseDown)
                        AddHandler DirectCast(curDataCell, Cell).Click, New EventHandler(AddressOf Cell_Click)

                        AddHandler DirectCast(curDataCell, Cell).EditLeft, New EditLeftEventHandler(AddressOf Cell_EditLeft)

                        AddHandler DirectCast(curDataCell, Cell).ValueChanged, New EventHandler(AddressOf Cell_ValueChanged)
                    Next curDataCell

                    ' Two template styles are registered, light green and light gray.
                    Grid.DataRowTemplateStyles.Clear()
                    Grid.DataRowTemplateStyles.Add(New VisualGridElementStyle)
                    Grid.DataRowTemplateStyles.Add(New VisualGridElementStyle)
                    Grid.DataRowTemplateStyles(0).BackColor = Color.LightGreen
                    Grid.DataRowTemplateStyles(1).BackColor = Color.LightGray

                    Dim curRowSelector As Xceed.Grid.RowSelector = CType(Grid.DataRowTemplate, Xceed.Grid.Row).RowSelector
                    AddHandler curRowSelector.MouseDown, New MouseEventHandler(AddressOf RowSelector_MouseDown)
                    Grid.EndInit()
                    blnFormatGrid = True
                End If
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in FillGrids()")
        End Try
    End Sub


    ''' <summary>
    ''' Marks the hard line as updated, saves the table and pushes it to frm3D.
    ''' </summary>
    Private Sub UpdateGrid()
        blnUpdateHardLine = True
        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
        frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
    End Sub

    ''' <summary>
    ''' Puts the grid's contents on the clipboard through CreateDataObject; nothing is saved here.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdate.Click
        Clipboard.SetDataObject(CreateDataObject(Grid))

    End Sub

    ''' <summary>
    ''' When true, shows the four DMS columns and hides Direction; when false, does the reverse.
    ''' </summary>
    Private Sub AdjustDMSColumns(ByVal blnCheckbox As Boolean)
        With Grid
            .Columns("Quadrant").Visible = blnCheckbox
            .Columns("Deg").Visible = blnCheckbox
            .Columns("Min").Visible = blnCheckbox
            .Columns("Sec").Visible = blnCheckbox
            .Columns("Direction").Visible = Not blnCheckbox
        End With

    End Sub
    Private Sub buttonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Clipboard.SetDataObject(CreateDataObject(Grid))


    End Sub
    ''' <summary>
    ''' CType(True, Integer) gives -1 and False gives 0, matching the -1 test in Load. The value is
    ''' stored on the current target and on its XTARGETS entry at IndTarget, and the line is then
    ''' updated and redrawn.
    ''' </summary>
    Private Sub radInner_CheckedChanged(sender As Object, e As EventArgs) Handles radInner.CheckedChanged
        If blnLoading Then Exit Sub
        frm3D.CurTarget.IsInner = CType(radInner.Checked, Integer)
        frm3D.XTARGETS.Item(IndTarget).TargetInfo.Field6 = frm3D.CurTarget.IsInner
        frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
        frm3D.RenderTV(0, True)
    End Sub

    ''' <summary>
    ''' Central add, delete and insert routine for the menu, key, button and checkbox handlers. Each
    ''' case ends by computing properties and saving; after the Select, the table goes to frm3D and
    ''' is rebound to the grid. CheckClosed changes what is added or deleted: with action 0 it
    ''' appends a copy of row 0, and with action 1 it deletes the last row, as chkClosedLine uses.
    ''' </summary>
    Public Sub GridDataChange(ByVal flagAction As Integer, Optional ByVal CheckClosed As Boolean = False)
        Try
            Dim NoRecords As Long = 0
            Select Case flagAction
                Case 0 'Add new polygon
                    Dim newseq As Integer = 0
                    Dim lastRow As System.Data.DataRow = Nothing
                    Dim lastrownumber As Integer = DataSet_Target.TARGPOLY.Rows.Count
                    ' An empty table gives the new row ORDER 0; otherwise ORDER is the last row's
                    ' ORDER plus 1.
                    If lastrownumber = 0 Then
                        newseq = -1 'first row
                    Else
                        newseq = DataSet_Target.TARGPOLY.Rows(lastrownumber - 1).Item("ORDER")
                        lastRow = DataSet_Target.TARGPOLY.Rows(lastrownumber - 1)
                    End If
                    Dim LastX As Double = 0.0, LasyY As Double = 0.0
                    If lastRow IsNot Nothing Then
                        LastX = lastRow.Item("X Point")
                        LasyY = lastRow.Item("Y Point")
                    End If
                    Dim dr As System.Data.DataRow = DataSet_Target.TARGPOLY.NewRow
                    With dr
                        .Item("TARG ID") = curTargetID
                        .Item("ORDER") = newseq + 1
                        If CheckClosed = True Then
                            .Item("X Point") = DataSet_Target.TARGPOLY.Rows(0).Item("X Point")
                            .Item("Y Point") = DataSet_Target.TARGPOLY.Rows(0).Item("Y Point")
                        Else
                            ' A new open point is offset by Whatunit() in both X and Y from the
                            ' last point, or from (0, 0) when the table is empty.
                            .Item("X Point") = LastX + Whatunit()
                            .Item("Y Point") = LasyY + Whatunit()
                        End If

                        .Item("Z Point") = 0
                    End With
                    DataSet_Target.TARGPOLY.Rows.Add(dr)
                    ' After the first point, the table is saved and refilled; later additions are
                    ' only saved.
                    If newseq = -1 Then
                        GetAllProperties()

                        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

                        TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)


                    Else
                        GetAllProperties()

                        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

                    End If

                Case 1 'Delete 1 or some polygons
                    Dim strPolyID As String = ","
                    ' With CheckClosed, only the last row is deleted, which is the copy of row 0
                    ' that closes the line; otherwise the POLY ID of every selected row is
                    ' gathered.
                    If CheckClosed = True Then
                        strPolyID = DataSet_Target.TARGPOLY.Rows(DataSet_Target.TARGPOLY.Rows.Count - 1).Item("POLY ID")
                    Else
                        If Grid.SelectedRows.Count = 0 Then Exit Sub

                        Dim CurDataRow As Xceed.Grid.DataRow
                        For index As Integer = Grid.DataRows.Count - 1 To 0 Step -1
                            CurDataRow = Grid.DataRows(index)
                            If CurDataRow.IsSelected Then
                                strPolyID &= CurDataRow.Cells("POLY ID").Value & ","
                            End If
                        Next
                    End If

                    ' The list starts with a comma, so the two trims remove the edge commas. Only
                    ' entries that parse as Long are then kept and rejoined; for example, 12 and
                    ' 15 give "12,15".
                    strPolyID = strPolyID.TrimStart(CType(",", Char))
                    strPolyID = strPolyID.TrimEnd(CType(",", Char))
                    Dim strSafeIDs As String = ""
                    For Each strID As String In strPolyID.Split(CType(",", Char))
                        Dim lngID As Long
                        If Long.TryParse(strID, lngID) Then
                            If strSafeIDs <> "" Then strSafeIDs &= ","
                            strSafeIDs &= lngID.ToString()
                        End If
                    Next
                    strPolyID = strSafeIDs
                    Dim SqlConn As New SqlClient.SqlConnection(ConnectString)
                    Try
                        SqlConn.Open()
                        ' Deletes directly in the database by POLY ID; the connection is closed
                        ' and disposed in Finally.
                        Dim strSqlStatement As String = "DELETE FROM TARGPOLY WHERE [POLY ID] IN (" & strPolyID & ")"
                        Dim SqlComm As New SqlClient.SqlCommand(strSqlStatement, SqlConn)
                        SqlComm.ExecuteNonQuery()
                        SqlComm.Dispose()
                    Finally
                        SqlConn.Close()
                        SqlConn.Dispose()
                    End Try
                    TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
                    TARGPOLYTableAdapter.ClearBeforeFill = True

                    ' After the refill, ORDER is renumbered 0 to n-1, so deleting the row ordered
                    ' 1 from 0,1,2,3 leaves 0,1,2.
                    TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)

                    If DataSet_Target.TARGPOLY.Rows.Count > 0 Then
                        For index As Integer = 0 To DataSet_Target.TARGPOLY.Rows.Count - 1
                            With DataSet_Target.TARGPOLY.Rows(index)
                                .Item("ORDER") = index
                            End With
                        Next
                    End If

                    GetAllProperties()

                    TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)


                Case 2 'insert a point before a selected row
                    ' Needs curGridRow, set by Cell_Click or RowSelector_MouseDown; the new point
                    ' takes that row's position.
                    Dim CurrentIndex As Integer = curGridRow.Index
                    TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
                    TARGPOLYTableAdapter.ClearBeforeFill = True
                    TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
                    If DataSet_Target.TARGPOLY.Rows.Count > 0 Then
                        ' Rows from the insertion position to the end move up one ORDER (to index
                        ' + 1), which frees CurrentIndex for the new row.
                        For index As Integer = DataSet_Target.TARGPOLY.Rows.Count - 1 To CurrentIndex Step -1
                            With DataSet_Target.TARGPOLY.Rows(index)
                                If .Item("ORDER") >= CurrentIndex Then
                                    .Item("ORDER") = index + 1
                                End If
                            End With
                        Next
                    End If

                    Dim dr As System.Data.DataRow = DataSet_Target.TARGPOLY.NewRow

                    With dr
                        .Item("TARG ID") = frm3D.CurTarget.Targ_Id
                        .Item("ORDER") = CurrentIndex

                        ' Before row 0, the point is row 0 minus Whatunit() in X and Y; elsewhere
                        ' it is the midpoint of the two neighbours minus Whatunit(). For example,
                        ' X values of 10 and 20 give 15 - Whatunit().
                        If CurrentIndex = 0 Then
                            .Item("X Point") = DataSet_Target.TARGPOLY.Rows(CurrentIndex).Item("X Point") - Whatunit()
                            .Item("Y Point") = DataSet_Target.TARGPOLY.Rows(CurrentIndex).Item("Y Point") - Whatunit()
                        Else
                            .Item("X Point") = (DataSet_Target.TARGPOLY.Rows(CurrentIndex).Item("X Point") + DataSet_Target.TARGPOLY.Rows(CurrentIndex - 1).Item("X Point")) / 2 - Whatunit()
                            .Item("Y Point") = (DataSet_Target.TARGPOLY.Rows(CurrentIndex).Item("Y Point") + DataSet_Target.TARGPOLY.Rows(CurrentIndex - 1).Item("Y Point")) / 2 - Whatunit()

                        End If


                        .Item("Z Point") = 0
                    End With
                    DataSet_Target.TARGPOLY.Rows.Add(dr)
                    ' Saved and refilled so the ascending order puts the new row in place before
                    ' properties are computed and saved again.
                    TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
                    TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)

                    GetAllProperties()

                    TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

            End Select
            frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
            Grid.DataSource = DataSet_Target.TARGPOLY

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in GridDataChange")

        End Try

    End Sub
    ''' <summary>
    ''' With at least one row selected, Delete removes the selection and Insert adds a point before
    ''' the single selected row; several selected rows block Insert with a message.
    ''' </summary>
    Private Sub GridWellData_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Grid.KeyDown
        If Grid.SelectedRows.Count = 0 Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Delete
                GridDataChange(1)
            Case Keys.Insert
                If Grid.SelectedRows.Count > 1 Then
                    MessageBox.Show("Please select one row only, after the point of insertion", "Inserting Data Row", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                GridDataChange(2)

        End Select
    End Sub
    ''' <summary>
    ''' Dispatches by the clicked menu item's Name to add, delete or insert.
    ''' </summary>
    Private Sub mnuGrid_Click(sender As Object, e As EventArgs) Handles AddSurvey.Click, DeleteSurvey.Click, InsertSurvey.Click

        Try
            Dim strMenu As String = sender.name.ToString
            Select Case strMenu
                Case "AddSurvey"
                    GridDataChange(0)
                Case "DeleteSurvey"
                    GridDataChange(1)
                Case "InsertSurvey"
                    GridDataChange(2)
            End Select

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in mnuGrid_Click")
        End Try
    End Sub
    ''' <summary>
    ''' A right-click shows the paste menu only when editing is permitted and the clipboard's first
    ''' line holds at least two tab-separated fields. Any other click removes the grid's context
    ''' menu.
    ''' </summary>
    Private Sub Cell_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Grid.ContextMenuStrip = Nothing
                If intViewer <> TypeUsage.Field AndAlso User.ModifyHardLeaseLine = False Then
                    Exit Sub
                End If
                Dim cb As String = CType(Clipboard.GetDataObject().GetData(DataFormats.Text), String)
                If cb = "" Then
                    Exit Sub
                End If
                Dim sNewLines() As String = cb.Split(CType(ControlChars.Cr, Char))
                If sNewLines.GetUpperBound(0) < 0 Then Exit Sub

                Dim sFields() As String = sNewLines(0).Split(CType(vbTab, Char))
                If sFields.GetUpperBound(0) <= 0 Then Exit Sub

                Grid.ContextMenuStrip = ContextMenuForPasting
            Else
                Grid.ContextMenuStrip = Nothing

            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in Cell_MouseDown")
        End Try
    End Sub
    ''' <summary>
    ''' Records the row as curGridRow. On a right-click, it prepares ContextMenuForGrid by selection
    ''' count: several rows disable Insert, one row enables Insert and Delete with tooltips naming
    ''' its ORDER, and none shows guidance with no menu.
    ''' </summary>
    Private Sub RowSelector_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim type As String = e.GetType.ToString
        curGridRow = sender.row

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Grid.ContextMenuStrip = Nothing
            If intViewer <> TypeUsage.Field AndAlso User.ModifyHardLeaseLine = False Then
                Exit Sub
            End If
            Dim M As ContextMenuStrip
            M = ContextMenuForGrid
            ' The first three menu items are made visible each time, before the selection count
            ' adjusts them.
            For index As Integer = 0 To 2
                ContextMenuForGrid.Items(index).Visible = True
            Next
            Select Case Grid.SelectedRows.Count

                Case Is > 1

                    M.Items("AddSurvey").Visible = True
                    M.Items("InsertSurvey").Enabled = False
                    M.Items("DeleteSurvey").ToolTipText = "Delete the" & Grid.SelectedRows.Count & " selected points "
                    M.Items("DeleteSurvey").Enabled = True
                Case 1
                    Dim selectedRow As Xceed.Grid.DataRow = Grid.SelectedRows(0)
                    M.Items("AddSurvey").Visible = True
                    M.Items("InsertSurvey").Enabled = True
                    M.Items("InsertSurvey").ToolTipText = "Insert a point BEFORE the point " & selectedRow.Cells("ORDER").GetDisplayText
                    M.Items("DeleteSurvey").Enabled = True
                    M.Items("DeleteSurvey").AutoToolTip = True
                    M.Items("DeleteSurvey").ToolTipText = "Delete the point " & selectedRow.Cells("ORDER").GetDisplayText
                Case 0


                    Dim strMsg As String = "If you wish to Insert a point, or to delete some points" & _
                            " you must select the row(s) first by left clicking on it."
                    MessageBox.Show(strMsg, "How to Insert and Delete", MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Exit Sub
            End Select
            M = Nothing
            Grid.ContextMenuStrip = ContextMenuForGrid
        Else
            Grid.ContextMenuStrip = Nothing
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' All five mode radios share this handler. InputMode comes from the clicked button's Tag, the
    ''' DMS columns are toggled, and the grid is rebound.
    ''' </summary>
    Private Sub radGridCoor_Click(sender As Object, e As EventArgs) Handles radGridCoor.Click, radDirectionDistance.Click, radLocalCoor.Click, radDMSDistance.Click, radLatLong.Click
        InputMode = sender.tag
        AdjustDMSColumns(radDMSDistance.Checked)
        Grid.DataSource = DataSet_Target.TARGPOLY
    End Sub
    ''' <summary>
    ''' Opens frmTextViewer as a CSV hardline importer keyed by curTargetID. The viewer reports
    ''' success through blnResult, after which the points are reloaded from the database,
    ''' recomputed, saved and sent to frm3D.
    ''' </summary>
    Private Sub btnImportData_Click(sender As Object, e As EventArgs) Handles btnImportData.Click
        Dim objImporter As New clsLASGenerator
        Dim appName As String = ""

        Dim frmLas As New frmTextViewer
        frmLas.strCaller = "Hardline"
        frmLas.HardlineID = curTargetID
        Dim sysName As String = System.Environment.SystemDirectory
        Dim stemp As String
        stemp = Strings.Left(sysName, 11)
        Dim frmViewer As frmTextViewer = frmLas
        With frmViewer
            .btnSave.Visible = False
            .btnOpen.Visible = False
            .CSVPANEL.Visible = False
            .Text = "Hardline Importer"
            .Ext = "CSV"
            .btnOpen.Visible = True
            .CSVPANEL.Visible = True
            .Importer = objImporter
            ' ShowDialog blocks until the viewer closes, so blnResult is read after the import has
            ' finished.
            .ShowDialog(Me)
            If .blnResult = True Then

                TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
                FillGrids()
                GetAllProperties()
                TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
                frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
            End If
        End With

        frmLas.Dispose()
        frmLas = Nothing
        objImporter = Nothing
        frmViewer = Nothing
    End Sub

    ''' <summary>
    ''' Appends one point after the last, through GridDataChange(0).
    ''' </summary>
    Private Sub btnAddPoint_Click(sender As Object, e As EventArgs) Handles btnAddPoint.Click
        GridDataChange(0)
    End Sub

    ''' <summary>
    ''' Makes a cell writable and shows it white on black, which marks the editable cells.
    ''' </summary>
    Private Sub SetCellProperties(ByVal curCell As Xceed.Grid.Cell)
        curCell.ReadOnly = False

        curCell.ForeColor = Color.White
        curCell.BackColor = Color.Black
    End Sub
    ''' <summary>
    ''' On a closed line, rows Value1 and Value2 are read-only; on an open line, only Value1 is.
    ''' FormatXceedCell passes the last two rows, so in traverse modes a closed line locks the leg
    ''' into the closing point and the final row, while an open line locks only the final row, whose
    ''' direction places no point.
    ''' </summary>
    Private Sub ProcessCell(ByVal curCell As Xceed.Grid.Cell, ByVal curRowIndex As Integer, ByVal Value1 As Integer, ByVal Value2 As Integer)
        If chkClosedLine.Checked Then
            If curRowIndex = Value1 Or curRowIndex = Value2 Then
                curCell.ReadOnly = True
            Else
                SetCellProperties(curCell)
            End If
        Else
            If curRowIndex = Value1 Then
                curCell.ReadOnly = True
            Else
                SetCellProperties(curCell)
            End If
        End If
    End Sub
    ''' <summary>
    ''' On a closed line, only row Value (the last row, kept equal to row 0) is read-only; on an
    ''' open line, every row is writable.
    ''' </summary>
    Private Sub ProcessCell(ByVal curCell As Xceed.Grid.Cell, ByVal curRowIndex As Integer, ByVal Value As Integer)
        If chkClosedLine.Checked Then
            If curRowIndex = Value Then
                curCell.ReadOnly = True
            Else
                SetCellProperties(curCell)
            End If
        Else
            SetCellProperties(curCell)
        End If
    End Sub
    ''' <summary>
    ''' Applies the read-only rules of the current InputMode to one cell. Only the columns of the
    ''' active mode can be edited; in traverse modes, the X/Y of row 0 can also be edited as the
    ''' start point. The cell is left untouched if the cell, its value or the grid rows are missing,
    ''' or if its table row is deleted or detached.
    ''' </summary>
    Private Sub FormatXceedCell(ByVal curCell As Xceed.Grid.Cell)
        Try

            If curCell Is Nothing OrElse curCell.Value Is Nothing Then Exit Sub
            If Grid.DataRows.Count = 0 Then Exit Sub
            Dim curIndex As Integer = Grid.DataRows.IndexOf(curCell.ParentRow)
            If Grid.DataRows(curIndex) Is Nothing Then Exit Sub
            Dim maxRow As Integer = DataSet_Target.TARGPOLY.Rows.Count - 1
            ' Grid rows and table rows are matched by index, so a grid row with no table row at
            ' that position is left alone.
            If curIndex > maxRow Then Exit Sub

            Dim CurDataRowState As DataRowState = DataSet_Target.TARGPOLY.Rows(curIndex).RowState
            If CurDataRowState = DataRowState.Deleted OrElse CurDataRowState = DataRowState.Detached Then
                Exit Sub
            End If

            Dim curFieldName As String = curCell.ParentColumn.FieldName

            Select Case InputMode
                Case 1
                    If curFieldName = "X Point" OrElse curFieldName = "Y Point" Then
                        ProcessCell(curCell, curIndex, maxRow)
                    Else
                        curCell.ReadOnly = True
                    End If


                Case 2
                    If curFieldName = "EASTING" OrElse curFieldName = "NORTHING" Then
                        ProcessCell(curCell, curIndex, maxRow)
                    Else
                        curCell.ReadOnly = True
                    End If

                Case 5
                    If curFieldName = "X2" OrElse curFieldName = "Y2" Then
                        ProcessCell(curCell, curIndex, maxRow)
                    Else
                        curCell.ReadOnly = True
                    End If
                Case 3

                    If (curFieldName = "X Point" OrElse curFieldName = "Y Point") AndAlso curIndex = 0 Then
                        SetCellProperties(curCell)
                    ElseIf curFieldName = "Direction" OrElse curFieldName = "Distance" Then

                        ProcessCell(curCell, curIndex, maxRow, maxRow - 1)
                    Else
                        curCell.ReadOnly = True
                    End If
                Case 4
                    If (curFieldName = "X Point" OrElse curFieldName = "Y Point") AndAlso curIndex = 0 Then
                        SetCellProperties(curCell)
                    ElseIf curFieldName = "Quadrant" OrElse curFieldName = "Deg" OrElse curFieldName = "Min" OrElse curFieldName = "Sec" _
                        OrElse curFieldName = "Distance" Then
                        ProcessCell(curCell, curIndex, maxRow, maxRow - 1)
                    Else
                        curCell.ReadOnly = True
                    End If
            End Select

        Catch ex As Exception
            LogException(ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Re-applies the read-only rules whenever a cell value changes, unless the user may not edit
    ''' at all outside Field usage.
    ''' </summary>
    Private Sub Cell_ValueChanged(sender As Object, e As EventArgs)
        If intViewer <> TypeUsage.Field AndAlso User.ModifyHardLeaseLine = False Then
            Exit Sub
        End If
        FormatXceedCell(CType(sender, Cell))

    End Sub

    ''' <summary>
    ''' Closing a line whose ends differ appends a copy of row 0; opening a line whose ends match
    ''' deletes the last row. If the ends are already in the wanted state, nothing changes, but the
    ''' view is redrawn either way. Expects at least one row in the table.
    ''' </summary>
    Private Sub chkClosedLine_CheckedChanged(sender As Object, e As EventArgs) Handles chkClosedLine.CheckedChanged
        If blnLoading Then Exit Sub
        With DataSet_Target.TARGPOLY
            If chkClosedLine.Checked Then
                If Math.Round(.Rows(0)("X Point"), 2) = Math.Round(.Rows(.Rows.Count - 1)("X Point"), 2) And Math.Round(.Rows(0)("Y Point"), 2) = Math.Round(.Rows(.Rows.Count - 1)("Y Point"), 2) Then
                Else
                    GridDataChange(0, True)

                End If

            Else
                If Math.Round(.Rows(0)("X Point"), 2) = Math.Round(.Rows(.Rows.Count - 1)("X Point"), 2) And Math.Round(.Rows(0)("Y Point"), 2) = Math.Round(.Rows(.Rows.Count - 1)("Y Point"), 2) Then
                    GridDataChange(1, True)
                End If
            End If
        End With
        frm3D.RenderTV(0, True)

    End Sub

    Private Sub chkShow3D_CheckedChanged(sender As Object, e As EventArgs) Handles chkShow3DObject.CheckedChanged
        If blnLoading Then Exit Sub
        ' Stores the new state in the shared flag and redraws the 3D view.
        blnShow3DObjectForHardLine = sender.checked
        frm3D.RenderTV(0, True)
    End Sub

    Private Sub chkShow3DLines_CheckedChanged(sender As Object, e As EventArgs) Handles chkShow3DLines.CheckedChanged
        If blnLoading Then Exit Sub
        ' Stores the new state in the shared flag and redraws the 3D view.
        blnShow3DLinesForHardLine = sender.checked
        frm3D.RenderTV(0, True)
    End Sub

    Private Sub chkMovableTVD_CheckedChanged(sender As Object, e As EventArgs) Handles chkMovableTVD.CheckedChanged
        If blnLoading Then Exit Sub

        ' Passes the new state to frm3D.ProcessMovableTVD, then sets rbFixedTVD from
        ' blnMovableTVDForHardLine as it stands after that call.
        frm3D.ProcessMovableTVD(sender.checked)
        frm3D.rbFixedTVD.Checked = Not blnMovableTVDForHardLine
        frm3D.RenderTV(0, True)
    End Sub

    ''' <summary>
    ''' For hard lines, first asks whether the clipboard holds one line or several; Cancel aborts.
    ''' The clicked menu item's Name is then mapped to the intFlag of CopyDataFromSpreadSheet.
    ''' </summary>
    Private Sub PasteByLocal_Click(sender As Object, e As EventArgs) Handles PasteByNS_EW.Click, PasteByEW_NS.Click, PasteByDirDist.Click, PasteByDMSDist.Click, PasteByLongLat.Click, PasteByLatLong.Click, PasteByNorthingEasting.Click, PasteByEastingNorthing.Click
        Dim blnManyHardLines As Boolean = False
        If frm3D.CurTarget.Shape = "HARD LINE" Then
            Select Case MessageBox.Show("Is the copied data for one hard line or multiple hard lines? Click ""Yes"" for one, click ""No"" for multiple ones.", "One Hard Line Or Multiple Hard Lines", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Case Windows.Forms.DialogResult.Yes
                    blnManyHardLines = False
                Case Windows.Forms.DialogResult.No
                    blnManyHardLines = True
                Case Windows.Forms.DialogResult.Cancel
                    Exit Sub
            End Select
        End If
        Dim str As String = sender.name.ToString
        Select Case str
            Case "PasteByEW_NS"
                CopyDataFromSpreadSheet(0, blnManyHardLines)  'Local coordinates - EW-NS
            Case "PasteByNS_EW"
                CopyDataFromSpreadSheet(1, blnManyHardLines)  'Local coordinates - NS-EW
            Case "PasteByEastingNorthing"
                CopyDataFromSpreadSheet(2, blnManyHardLines) 'Grid coordinates - Easting-Northing
            Case "PasteByNorthingEasting"
                CopyDataFromSpreadSheet(3, blnManyHardLines) 'Grid coordinates - Northing-Easting
            Case "PasteByLatLong"
                CopyDataFromSpreadSheet(4, blnManyHardLines) 'Latitude-Longitude
            Case "PasteByLongLat"
                CopyDataFromSpreadSheet(5, blnManyHardLines) 'Longitude-Latitude
            Case "PasteByDirDist"
                CopyDataFromSpreadSheet(6, blnManyHardLines) 'Direction-Distance
            Case "PasteByDMSDist"
                CopyDataFromSpreadSheet(7, blnManyHardLines) 'DMS-Distance
        End Select
    End Sub

    ''' <summary>
    ''' Deletes every point except row 0 directly in the database, renumbers ORDER, recomputes,
    ''' saves and refreshes frm3D and the grid. A grid with one row or none is left as it is.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        Dim strPolyID As String = ","
        If Grid.DataRows.Count <= 1 Then Exit Sub
        Dim CurDataRow As Xceed.Grid.DataRow
        ' Walks down only to index 1, so row 0 is never collected.
        For index As Integer = Grid.DataRows.Count - 1 To 1 Step -1
            CurDataRow = Grid.DataRows(index)

            strPolyID &= CurDataRow.Cells("POLY ID").Value & ","
        Next

        strPolyID = strPolyID.TrimStart(CType(",", Char))
        strPolyID = strPolyID.TrimEnd(CType(",", Char))
        Dim strSafeIDs As String = ""
        For Each strID As String In strPolyID.Split(CType(",", Char))
            Dim lngID As Long
            If Long.TryParse(strID, lngID) Then
                If strSafeIDs <> "" Then strSafeIDs &= ","
                strSafeIDs &= lngID.ToString()
            End If
        Next
        strPolyID = strSafeIDs
        Dim SqlConn As New SqlClient.SqlConnection(ConnectString)
        SqlConn.Open()
        Dim strSqlStatement As String = "DELETE FROM TARGPOLY WHERE [POLY ID] IN (" & strPolyID & ")"
        Dim SqlComm As New SqlClient.SqlCommand(strSqlStatement, SqlConn)
        SqlComm.ExecuteNonQuery()
        SqlComm.Dispose()
        SqlConn.Close()
        SqlConn.Dispose()
        TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
        TARGPOLYTableAdapter.ClearBeforeFill = True

        TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)

        If DataSet_Target.TARGPOLY.Rows.Count > 0 Then
            For index As Integer = 0 To DataSet_Target.TARGPOLY.Rows.Count - 1
                With DataSet_Target.TARGPOLY.Rows(index)
                    ' The remaining row is renumbered from 0 after the refill.
                    .Item("ORDER") = index
                End With
            Next
        End If

        GetAllProperties()

        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
        frm3D.UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)
        Grid.DataSource = DataSet_Target.TARGPOLY
    End Sub

    Private Sub radOuter_CheckedChanged(sender As Object, e As EventArgs) Handles radOuter.CheckedChanged

    End Sub
End Class
