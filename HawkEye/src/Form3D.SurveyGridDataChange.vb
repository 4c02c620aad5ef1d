' Applies survey edits made in a survey grid (a DataGridView or an Xceed GridControl) to the
' in-memory curve surveys, then recomputes stations from the first affected row and redraws the
' well path, casings, ellipses, grid focus, proximity figures and top view. When a change removes
' or replaces the first station, the new tie-in is written to the survinfo table and copied into
' the curve. The save routines write a curve's surveys to the SURVEYS table and casing marks to
' tblWellPathCasing by matching in-memory items to table rows by position, so list order must
' follow the filled row order. GridDataChange sets IsModified on the curve, which is one of the
' conditions ReadAndUpdateSurvey checks before it saves.
Imports System.CodeDom
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Runtime
Imports System.Drawing.Point
Imports System.Drawing.Imaging
Imports System.Drawing.Bitmap
Imports System.Math
Imports Surveys
Imports System.Data.Linq
Imports System.Data.SqlTypes
Imports System.ComponentModel.TypeDescriptor
Imports System.IO.StringReader
Imports System.Threading.Thread
Imports Xceed.Grid
Imports Xceed.Grid.Editors
Imports Xceed.Grid.Persistence
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.Data.OleDb.OleDbException
Imports System.Data.DataTable
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.DataVisualization
Imports System.Data.DataSet

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adapter used by UpdateCasingTable to load and save a well's tblWellPathCasing rows; its
    ''' connection string is reset to ConnectString before each fill.
    ''' </summary>
    Friend WithEvents TblWellPathCasingTableAdapter As Global.HawkEye.Dataset_TargetTableAdapters.tblWellPathCasingTableAdapter

    ''' <summary>
    ''' NewMD = -1 is the sentinel that makes mode 0 derive the new station from the last one;
    ''' NewMD, NewInc and NewAzm are read only in mode 0. indexcurve indexes CurXSurveys and is also
    ''' passed as the well ID when survinfo is filled.
    ''' </summary>
    Public Sub GridDataChange(ByVal Grid As Object, ByVal TypeGrid As Integer, ByVal indexcurve As Long, ByVal flagAction As Integer, Optional ByVal NewMD As Double = -1, Optional ByVal NewInc As Double = 0, Optional ByVal NewAzm As Double = 0)
        '---------------------------------------------------
        'Purpose: Update the survey table in RAM (3D grid) and Database, after changes are made by the
        '         user.
        'Input: Grid object, TypeGrid that is the value 0 = DataGridView and 1 = XceedGrid
        'Output: SurveyTable updated
        'Comment: This code includes 3 different scenarios:
        '(0) - Insert a new survey line below the end of table and the flagMode = INSETMODE
        '(1) - Delete a survey line selected and flag mode = DELETEMODE
        '(2) - Insert a new survey line between 2 others and flag = INSERTMODE
        '----------------------------------------------------
        Try
            ' Only one of these two is set, chosen by TypeGrid; any other TypeGrid value leaves
            ' both Nothing, so the grid-specific branches below are skipped.
            Dim GridView As Xceed.Grid.GridControl = Nothing
            Dim GridView1 As DataGridView = Nothing
            ' Row bounds of a deletion; the lower bound later becomes the first row to renumber
            ' and the place where recalculation starts.
            Dim IndexCellSel, IndexCellEnd, MaxRowSelDel, MinRowSelDel As Integer
            ' NS, EW and TVD of the station that becomes first, used as the new tie-in only when
            ' changeTie is set.
            Dim TieN, TieE, TieT As Double
            Dim changeTie As Boolean = False
            ' The slot's place in the curve's frame, as Xsurveycalculation takes it; a new tie-in is measured from it.
            Dim SlotN As Double = CurXSurveys(indexcurve).XSurvey(0).NS - CurXSurveys(indexcurve).TieNS
            Dim SlotE As Double = CurXSurveys(indexcurve).XSurvey(0).EW - CurXSurveys(indexcurve).TieEW
            If TypeGrid = 0 Then
                GridView1 = CType(Grid, DataGridView)
            ElseIf TypeGrid = 1 Then
                GridView = CType(Grid, Xceed.Grid.GridControl)
            End If

            ' SelectRowIndex is the first station Xsurveycalculation recomputes and
            ' CurrentRowIndex is the row focused afterwards; both are clamped to 0 before use.
            Dim SelectRowIndex As Long = 0
            Dim CurrentRowIndex As Long = 0
            Select Case flagAction
                Case 0 'INSERTMODE at the end of Table
                    ' -1 means no values were passed: the new station repeats the last one's Inc
                    ' and Azm one Whatunit() step deeper, e.g. a last MD of 1500 with Whatunit()
                    ' returning 30 gives 1530.
                    If NewMD = -1 Then
                        Dim previousSur As Survey = GeneralModule.CurXSurveys(indexcurve).XSurvey(GeneralModule.CurXSurveys(indexcurve).XSurvey.Count - 1)
                        NewMD = previousSur.MD + Whatunit()
                        NewInc = previousSur.Inc
                        NewAzm = previousSur.Azm
                        previousSur = Nothing
                    End If

                    Dim strType As String = ""
                    Dim i As Integer = 0
                    Dim Lastrow As Integer = GeneralModule.CurXSurveys(indexcurve).XSurvey.Count - 1
                    ' The new row inherits the last row's tool type and BHA number; a type of
                    ' "COMPASS, Imported" is carried on as "COMPASS, MWD".
                    strType = GeneralModule.CurXSurveys(indexcurve).XSurvey(Lastrow).Type
                    If strType = "COMPASS, Imported" Then strType = "COMPASS, MWD"
                    i = GeneralModule.CurXSurveys(indexcurve).XSurvey(Lastrow).BHAno

                    ' AddRow appends, so the new station sits at Lastrow + 1, where its type and
                    ' BHA number are then set.
                    GeneralModule.CurXSurveys(indexcurve).AddRow(NewMD, NewInc, NewAzm, 0, "", "", "")

                    GeneralModule.CurXSurveys(indexcurve).XSurvey(Lastrow + 1).Type = strType
                    GeneralModule.CurXSurveys(indexcurve).XSurvey(Lastrow + 1).BHAno = i

                    ' Recalculation starts at the old last row so the new station is computed from
                    ' it.
                    SelectRowIndex = Lastrow
                    CurrentRowIndex = Lastrow + 1
                Case 1 'DELETEMODE
                    ' The annotation arrays are indexed by the survey count and by the curve's own
                    ' IndexCurve, not by indexcurve; the entry at the current count is removed
                    ' from both charts and cleared.
                    Dim indexCurvee As Integer = GeneralModule.CurXSurveys(indexcurve).IndexCurve
                    Dim indexSurvey As Long = GeneralModule.CurXSurveys(indexcurve).XSurvey.Count
                    If Not VSPAnnotations(indexSurvey, indexCurvee) Is Nothing Then
                        Me.TChartVSP.Chart.Tools.Remove(VSPAnnotations(indexSurvey, indexCurvee))
                        VSPAnnotations(indexSurvey, indexCurvee) = Nothing
                    End If
                    If Not TopViewAnnotations(indexSurvey, indexCurvee) Is Nothing Then
                        Me.TChartTopView.Chart.Tools.Remove(TopViewAnnotations(indexSurvey, indexCurvee))
                        TopViewAnnotations(indexSurvey, indexCurvee) = Nothing
                    End If

                    Dim iSur As Integer = 0
                    If TypeGrid = 0 Then
                        ' With nothing selected there is nothing to delete, and the method returns
                        ' before any recalculation or redraw.
                        If GridView1.SelectedRows.Count = 0 Then Exit Sub

                        Dim cellSelect As DataGridViewRow = GridView1.SelectedRows(0)
                        IndexCellSel = cellSelect.Index
                        Dim cellEnd As DataGridViewRow = GridView1.SelectedRows(GridView1.SelectedRows.Count - 1)
                        IndexCellEnd = cellEnd.Index
                        ' SelectedRows order follows the way the user selected, so the bounds are
                        ' taken over every selected row; only the selected rows between
                        ' MinRowSelDel and MaxRowSelDel are removed.
                        If IndexCellSel < IndexCellEnd Then
                            MinRowSelDel = IndexCellSel
                            MaxRowSelDel = IndexCellEnd
                        Else
                            MinRowSelDel = IndexCellEnd
                            MaxRowSelDel = IndexCellSel
                        End If
                        For Each selRow As DataGridViewRow In GridView1.SelectedRows
                            MinRowSelDel = Math.Min(MinRowSelDel, selRow.Index)
                            MaxRowSelDel = Math.Max(MaxRowSelDel, selRow.Index)
                        Next

                        ' When the first row is deleted, the first unselected row
                        ' becomes the first survey. Its computed NS, EW and TVD are read now,
                        ' before removal shifts the indexes, and become the new tie-in.
                        If MinRowSelDel = 0 Then
                            Dim firstKept As Integer = 0
                            ' Skips the run of selected rows from the top; if every row is
                            ' selected, firstKept reaches Rows.Count and the tie-in is left
                            ' unchanged.
                            While firstKept < GridView1.Rows.Count AndAlso GridView1.Rows(firstKept).Selected
                                firstKept += 1
                            End While
                            If GridView1.Rows.Count - 1 >= firstKept Then
                                changeTie = True

                                Dim row1 As DataGridViewRow = GridView1.Rows(firstKept)

                                TieN = row1.Cells("NS").Value
                                TieE = row1.Cells("EW").Value
                                TieT = row1.Cells("TVD").Value

                                row1 = Nothing
                            End If
                        End If

                        ' Annotations are handled first, while XSurvey indexes still match the
                        ' grid rows; with only one grid row left, no annotation is processed,
                        ' matching the removal loop that never deletes the last row.
                        For i As Integer = GridView1.SelectedRows.Count - 1 To 0 Step -1
                            iSur = GridView1.SelectedRows(i).Index
                            Dim IndexAnno As Integer = GeneralModule.CurXSurveys(indexcurve).XSurvey(iSur).IndexOfAnno
                            If IndexAnno <> -1 AndAlso GridView1.Rows.Count > 1 Then
                                Dim curWell As Integer = indexcurve
                                Dim MD As Double = GeneralModule.CurXSurveys(indexcurve).XSurvey(iSur).MD
                                ProcessDeleteAnno(IndexAnno, curWell, MD)
                            End If
                        Next

                        ' GeneralModule.blnDeletingRows stays True only while the removal loop
                        ' below runs.
                        GeneralModule.blnDeletingRows = True
                        ' Walking from the highest index down keeps each lower index valid after
                        ' RemoveAt shifts later items up; selected rows 2 and 5 are removed as 5
                        ' then 2. Only rows still marked Selected inside the bounds are removed,
                        ' and never while a single row remains.
                        For i As Integer = MaxRowSelDel To MinRowSelDel Step -1
                            If GridView1.Rows.Count > 1 AndAlso GridView1.Rows(i).Selected Then
                                GeneralModule.CurXSurveys(indexcurve).XSurvey.RemoveAt(i)
                            End If
                        Next
                        GeneralModule.blnDeletingRows = False

                        ' Rows from the first deleted position onward have moved up, so their
                        ' Count column is renumbered 1-based; recalculation starts one row above,
                        ' clamped to 0 later.
                        iSur = MinRowSelDel
                        If iSur < 0 Then iSur = 0
                        SelectRowIndex = iSur - 1
                        CurrentRowIndex = iSur - 1

                        For i As Integer = iSur To GridView1.Rows.Count - 1
                            GridView1.Rows(i).Cells("Count").Value = i + 1
                        Next

                    ElseIf TypeGrid = 1 Then
                        ' Here the bounds come only from the first and last entries of
                        ' SelectedRows.
                        IndexCellSel = GridView.DataRows.IndexOf(GridView.SelectedRows(0))
                        IndexCellEnd = GridView.DataRows.IndexOf(GridView.SelectedRows(GridView.SelectedRows.Count - 1))
                        If IndexCellSel < IndexCellEnd Then
                            MinRowSelDel = IndexCellSel
                            MaxRowSelDel = IndexCellEnd
                        Else
                            MinRowSelDel = IndexCellEnd
                            MaxRowSelDel = IndexCellSel
                        End If
                        ' The tie-in is replaced only when the first data row itself is selected;
                        ' the first unselected row below it gives the new NS, EW and TVD.
                        If GridView.DataRows(0).IsSelected Then
                            Dim firstKept As Integer = 0
                            While firstKept < GridView.DataRows.Count AndAlso GridView.DataRows(firstKept).IsSelected
                                firstKept += 1
                            End While
                            If GridView.DataRows.Count - 1 >= firstKept Then
                                changeTie = True

                                Dim row1 As Xceed.Grid.CellRow = GridView.DataRows(firstKept)

                                Dim cell1 As Xceed.Grid.Cell = row1.Cells("NS")
                                TieN = cell1.Value
                                cell1 = Nothing

                                cell1 = row1.Cells("EW")
                                TieE = cell1.Value
                                cell1 = Nothing

                                cell1 = row1.Cells("TVD")
                                TieT = cell1.Value
                                cell1 = Nothing

                                row1 = Nothing
                            End If
                        End If

                        'this delete the Item and the selection when the entire row is selected
                        For k As Integer = GridView.DataRows.Count - 1 To 0 Step -1
                            ' The descending walk removes grid rows so lower indexes stay valid,
                            ' and iSur ends at the lowest removed index: removing rows 4 and 2
                            ' leaves iSur = 2. The last remaining data row is never removed.
                            Dim Row As Xceed.Grid.CellRow = GridView.DataRows(k)
                            If Row.IsSelected Then
                                If GridView.DataRows.Count > 1 Then
                                    Dim IndexAnno As Integer = GeneralModule.CurXSurveys(indexcurve).XSurvey(k).IndexOfAnno
                                    If IndexAnno <> -1 Then
                                        Dim curWell As Integer = indexcurve
                                        Dim MD As Double = GeneralModule.CurXSurveys(indexcurve).XSurvey(k).MD
                                        ProcessDeleteAnno(IndexAnno, curWell, MD)
                                    End If
                                    iSur = k
                                    Row.Remove()
                                End If
                            End If
                            Row = Nothing
                        Next
                        ' If no row was removed, iSur stays 0 and the whole grid is renumbered.
                        If iSur < 0 Then iSur = 0
                        SelectRowIndex = iSur - 1
                        CurrentRowIndex = iSur - 1

                        For i As Integer = iSur To GridView.DataRows.Count - 1
                            CType(GridView.DataRows(i), CellRow).Cells("Count").Value = i + 1
                        Next
                    End If
                Case 2 'INSERTMODE after a row selected
                    Dim indexRow As Integer
                    If TypeGrid = 0 Then
                        ' The new station goes above the selected row, takes that row's index, and
                        ' copies its BHA number and type.
                        indexRow = GridView1.SelectedRows(0).Index
                    ElseIf TypeGrid = 1 Then
                        indexRow = curGridRow.Index
                    End If
                    Dim previousSur As Survey = GeneralModule.CurXSurveys(indexcurve).XSurvey(indexRow)
                    Dim bhaNo As Integer = previousSur.BHAno
                    Dim type As String = previousSur.Type
                    Dim InsMD, InsInc, InsAzm As Double
                    ' Inserting above the first row adds a surface station at MD 0 with zero Inc
                    ' and Azm at the slot and resets the tie-in to zero, which is why a first row
                    ' already at MD 0 is refused.
                    If indexRow = 0 Then
                        If previousSur.MD <= 0 Then

                            MessageBox.Show("This survey has MD = 0, so we can not insert a survey before this.", "Can not insert survey", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                        InsMD = 0
                        InsInc = 0
                        InsAzm = 0
                        TieN = SlotN : TieE = SlotE : changeTie = True
                    Else
                        ' MD and Inc are the midpoints of the row above and the selected row: MDs
                        ' of 1000 and 1100 give 1050, Incs of 10 and 14 give 12.
                        InsMD = (previousSur.MD + GeneralModule.CurXSurveys(indexcurve).XSurvey(indexRow - 1).MD) / 2.0
                        InsInc = (previousSur.Inc + GeneralModule.CurXSurveys(indexcurve).XSurvey(indexRow - 1).Inc) / 2.0
                        ' Azimuth is interpolated along the shorter arc. With the selected Azm at
                        ' 350 and the row above at 10, the difference 10 - 350 = -340 becomes 20,
                        ' so 350 + 10 = 360 wraps to 0 instead of the plain average of 180.
                        Dim azmDiff As Double = GeneralModule.CurXSurveys(indexcurve).XSurvey(indexRow - 1).Azm - previousSur.Azm
                        If azmDiff > 180 Then azmDiff -= 360
                        If azmDiff < -180 Then azmDiff += 360
                        InsAzm = previousSur.Azm + azmDiff / 2.0
                        If InsAzm < 0 Then InsAzm += 360
                        If InsAzm >= 360 Then InsAzm -= 360
                    End If
                    ' Count labels from the selected row down are raised by one before insertion,
                    ' because those rows move one place down.
                    If TypeGrid = 0 Then
                        For n As Integer = indexRow To GridView1.Rows.Count - 1
                            GridView1.Rows(n).Cells("Count").Value = n + 2
                        Next
                    ElseIf TypeGrid = 1 Then
                        For n As Integer = indexRow To GridView.DataRows.Count - 1
                            CType(GridView.DataRows(n), CellRow).Cells("Count").Value = n + 2
                        Next
                    End If
                    ' InsertRow at indexRow pushes the selected row and every row below it one
                    ' place down.
                    GeneralModule.CurXSurveys(indexcurve).InsertRow(indexRow, InsMD, InsInc, InsAzm, previousSur.BHAno, type, "")
                    previousSur = Nothing

                    ' Recalculation starts from the row above the new one; at the top this is -1,
                    ' clamped to 0, and changeTie forces 0 anyway.
                    SelectRowIndex = indexRow - 1
                    CurrentRowIndex = indexRow
                Case Else
                    ' Any other flagAction leaves the surveys unchanged and recomputes the whole
                    ' curve, focusing its last row.
                    SelectRowIndex = 0
                    CurrentRowIndex = GeneralModule.CurXSurveys(indexcurve).XSurvey.Count - 1
            End Select

            ' The tie-in is stored in survinfo from the slot, in true north. It is then converted back
            ' with the negated convergence to give offsets that are added to the well's
            ' Easting and Northing for the first survey's position. Recalculation restarts
            ' at row 0 because every station depends on the tie-in.
            If changeTie Then
                SelectRowIndex = 0
                ' survinfo is filled with indexcurve as the well ID; if no row comes back, neither
                ' the database nor the curve's tie-in is changed.
                SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
                SurvinfoTableAdapter.ClearBeforeFill = True
                SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, indexcurve)
                If DataSet_Target.survinfo.Rows.Count > 0 Then
                    Dim row As System.Data.DataRow = DataSet_Target.survinfo.Rows(0)

                    Dim nx As Double = 0D
                    Dim ny As Double = 0D
                    ' nx and ny receive the tie-in converted from the slot-relative frame; SlotN
                    ' and SlotE still hold values derived from the old tie-in, read before the
                    ' curve's tie fields are overwritten below.
                    ConvertLocalTieInToTrueNorth(CurProject.NorthRef, SlotE, SlotN, TieE, TieN, CurProject.Convergence, 0, 0, nx, ny)

                    row("TIE_IN_NS") = ny
                    row("TIE_IN_EW") = nx
                    row("TIE_IN_TVD") = TieT
                    SurvinfoTableAdapter.Update(DataSet_Target.survinfo)

                    Dim tempE As Double
                    Dim tempN As Double
                    NorthRefXY(True, -1, 0, 0, nx, ny, -CurProject.Convergence, 0, 0, tempE, tempN)

                    Dim xs As XSurv = CurXSurveys(indexcurve)
                    ' The curve keeps its tie-in relative to the slot, the reverse of how SlotN
                    ' and SlotE were derived at the start.
                    xs.TieNS = TieN - SlotN
                    xs.TieEW = TieE - SlotE
                    xs.TieTVD = TieT
                    xs.FirstSurveyEasting = tempE + xs.Easting
                    xs.FirstSurveyNorthing = tempN + xs.Northing
                    ' The first station stands at the tie-in, as the curve's load places it.
                    xs.XSurvey(0).NS = TieN : xs.XSurvey(0).EW = TieE : xs.XSurvey(0).TVD = TieT : xs.XSurvey(0).Easting = xs.FirstSurveyEasting : xs.XSurvey(0).Northing = xs.FirstSurveyNorthing
                    xs = Nothing

                    row = Nothing
                End If
            End If

            If SelectRowIndex < 0 Then SelectRowIndex = 0
            If CurrentRowIndex < 0 Then CurrentRowIndex = 0

            ' Stations from SelectRowIndex to the last are recomputed; earlier stations keep their
            ' current values.
            GeneralModule.Xsurveycalculation(SelectRowIndex, GeneralModule.CurXSurveys(indexcurve), GeneralModule.CurXSurveys(indexcurve).XSurvey.Count - 1, False, True)
            ' The well path is rebuilt after the stations have new positions, and it also receives
            ' SelectRowIndex.
            CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, indexcurve, False, False, False, SelectRowIndex, True)
            CreateXCasings(CurProject.Project_ID, indexcurve, False)

            RepositionCurveCommentOn3D(indexcurve)
            If indexcurve = indexWorkCurve Then
            End If
            ' Ellipse_Flag is reset and ShouldRefreshEllipses is called with the curve's
            ' IndexCurve so its ellipses follow the new stations.
            GeneralModule.CurXSurveys(indexcurve).Ellipse_Flag = 0
            ShouldRefreshEllipses(GeneralModule.CurXSurveys(indexcurve).IndexCurve)
            ' IsModified is one of the flags that lets ReadAndUpdateSurvey write this curve to the
            ' database later.
            GeneralModule.CurXSurveys(indexcurve).IsModified = True

            If TypeGrid = 0 Then
                ' Focus moves only if the grid is showing this curve, matched by its Tag.
                If indexcurve = GridView1.Tag Then
                    With GridView1
                        .CurrentCell = .Rows(CInt(CurrentRowIndex)).Cells("MD")
                    End With
                End If

                GridView1.Refresh()
            ElseIf TypeGrid = 1 Then
                If indexcurve = GridView.Tag Then
                    With GridView
                        .CurrentRow = .DataRows(CInt(CurrentRowIndex))
                        .CurrentRow.BringIntoView()

                        ' When AddingNewRow is set, the MD cell of that row is also focused and
                        ' scrolled into view.
                        If AddingNewRow Then
                            .CurrentCell = CType(.DataRows(CInt(CurrentRowIndex)), CellRow).Cells("MD")
                            .CurrentCell.BringIntoView()
                        End If


                    End With
                End If

                GridView.Refresh()

            End If
            ' Proximity and the top view are redone for the work and proposal curves whichever
            ' curve was edited.
            Proximity.CalculateUDLRForGrid(indexWorkCurve, indexProposalCurve)
            RenderTV(0, True)
        Catch ex As Exception
            ' A failure anywhere is logged and ends the update at that point, with XSurvey changes
            ' already made left in place; the message box shows only in DebugMode.
            GeneralModule.LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in GridDataChange")
        Finally
        End Try

    End Sub

    Public Sub UpdateSurveysTable(ByVal WellID As Long)
        Try
            SURVEYSTableAdapter.Connection.ConnectionString = ConnectString
            SURVEYSTableAdapter.ClearBeforeFill = True
            SURVEYSTableAdapter.FillByWellID(DataSet_Target.SURVEYS, CInt(WellID))
            Dim nsurv As Long = CurXSurveys(WellID).XSurvey.Count
            Dim I As Long = 0

            If CurXSurveys(WellID).XSurvey IsNot Nothing Then
                For I = 0 To nsurv - 1
                    Dim sur As Surveys.Survey = CurXSurveys(WellID).XSurvey(I)
                    If Not Convert.IsDBNull(sur.HasChange) AndAlso sur.HasChange <> 0 Then
                        Dim DRSurvey As System.Data.DataRow = DataSet_Target.SURVEYS(I)
                        DRSurvey("AZIMUTH") = sur.Azm
                    End If
                    sur = Nothing
                Next
                ' Update is called even when no survey was flagged.
                SURVEYSTableAdapter.Update(DataSet_Target.SURVEYS)
            End If

        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            MessageBox.Show("WellID = " & WellID & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error in ReadAndUpdateSurvey")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the well's SURVEYS rows mirror the in-memory list position by position. With 12
    ''' surveys in memory and 10 rows in the table, rows 0-9 are overwritten and two rows are added;
    ''' with 10 in memory and 12 rows, rows 0-9 are overwritten and rows 10 and 11 are deleted.
    ''' </summary>
    Public Sub ReadAndUpdateSurvey(ByVal WellID As Long, Optional ByVal IndexOfWell As Integer = -1)
        ' Proximity calculation is switched off while saving and restored in Finally, even when
        ' the save fails.
        Dim savedCalculateProximity As Boolean = blnCalculateProximity
        blnCalculateProximity = False
        Try
            ' Nothing is written unless the curve has surveys and is flagged modified or added.
            If CurXSurveys(WellID).XSurvey IsNot Nothing AndAlso CurXSurveys(WellID).XSurvey.Count > 0 AndAlso (CurXSurveys(WellID).IsModified Or CurXSurveys(WellID).IsAdded) Then
                SURVEYSTableAdapter.Connection.ConnectionString = ConnectString
                SURVEYSTableAdapter.ClearBeforeFill = True
                SURVEYSTableAdapter.FillByWellID(DataSet_Target.SURVEYS, CInt(WellID))
                Dim nsurv As Long = CurXSurveys(WellID).XSurvey.Count
                Dim nsurv1 As Long = DataSet_Target.SURVEYS.Rows.Count
                Dim I As Long = 0
                Dim _ToolName = DefaultSurveyTool
                For I = 0 To nsurv - 1
                    Dim sur As Surveys.Survey = CurXSurveys(WellID).XSurvey(I)
                    Dim DRSurvey As System.Data.DataRow
                    ' Positions past the filled rows get a new row tagged with the well ID; it is
                    ' added to the table only after all its fields are set.
                    If I > nsurv1 - 1 Then
                        DRSurvey = DataSet_Target.SURVEYS.NewRow
                        DRSurvey("Well_ID") = WellID
                    Else
                        DRSurvey = DataSet_Target.SURVEYS(I)
                    End If
                    DRSurvey("MD") = sur.MD
                    DRSurvey("Inc") = sur.Inc
                    DRSurvey("AZIMUTH") = sur.Azm
                    ' DBNull values are replaced by 0 for numeric fields and by a single space for
                    ' Comment.
                    DRSurvey("BHANo") = IIf(Convert.IsDBNull(sur.BHAno), 0, sur.BHAno)
                    GetToolType(CurXSurveys(WellID).XSurvey(I), _ToolName)
                    DRSurvey("Type") = sur.Type
                    DRSurvey("Comment") = IIf(Convert.IsDBNull(sur.Comment), " ", sur.Comment)
                    ' Date is set to the save time on every row, whether or not that survey
                    ' changed.
                    DRSurvey("Date") = Now
                    DRSurvey("TFOMeas") = 0

                    ' The four chart mark values are packed into ISCWSATYPE as one pipe-separated
                    ' string: VSP X, VSP Y, top-view X, top-view Y.
                    DRSurvey("ISCWSATYPE") = CStr(sur.XVSPMarks) & "|" & sur.YVSPMarks & "|" & sur.XTopViewMarks & "|" & sur.YTopViewMarks

                    DRSurvey("Covar11") = IIf(Convert.IsDBNull(sur.Covar11), 0, sur.Covar11)
                    DRSurvey("Covar22") = IIf(Convert.IsDBNull(sur.Covar22), 0, sur.Covar22)
                    DRSurvey("Covar33") = IIf(Convert.IsDBNull(sur.Covar33), 0, sur.Covar33)
                    DRSurvey("Covar12") = IIf(Convert.IsDBNull(sur.Covar12), 0, sur.Covar12)
                    DRSurvey("Covar13") = IIf(Convert.IsDBNull(sur.Covar13), 0, sur.Covar13)
                    DRSurvey("Covar23") = IIf(Convert.IsDBNull(sur.Covar23), 0, sur.Covar23)
                    If Convert.IsDBNull(sur.Leg) Then
                        DRSurvey("Leg") = 0
                    Else
                        DRSurvey("Leg") = sur.Leg
                    End If
                    ' An empty SurvTie is stored as a single space, and the in-memory survey is
                    ' changed to match.
                    If Convert.IsDBNull(sur.SurvTie) OrElse sur.SurvTie = "" Then
                        sur.SurvTie = " "
                    End If
                    DRSurvey("SurvTie") = sur.SurvTie
                    If I > nsurv1 - 1 Then DataSet_Target.SURVEYS.Rows.Add(DRSurvey)
                    sur = Nothing
                Next
                ' Delete only marks the surplus rows, so the Update below removes them from the
                ' database.
                If nsurv < nsurv1 Then
                    For X As Integer = nsurv To nsurv1 - 1
                        DataSet_Target.SURVEYS.Rows(X).Delete()
                    Next
                End If
                ' One Update commits the edits, additions and deletions together.
                SURVEYSTableAdapter.Update(DataSet_Target.SURVEYS)
            End If
        Catch ex As Exception
            GeneralModule.LogException(ex, "", "")
            MessageBox.Show("WellID = " & WellID & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "Error in ReadAndUpdateSurvey")
        Finally
            blnCalculateProximity = savedCalculateProximity
        End Try
    End Sub

    ''' <summary>
    ''' Saves the chart marks of a well's casings, returning early unless the casing collection
    ''' holds the well and it is flagged modified. The collection is checked with the integer ID but
    ''' indexed by its string form.
    ''' </summary>
    Private Sub UpdateCasingTable(ByVal WellID As Integer)
        If Not curXCasings.IsContain(WellID) Then Exit Sub
        If Not curXCasings(CStr(WellID)).IsModified Then Exit Sub

        TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
        TblWellPathCasingTableAdapter.ClearBeforeFill = True
        TblWellPathCasingTableAdapter.FillByWellID(DataSet_Target.tblWellPathCasing, CInt(WellID))
        Dim nsurv As Integer = curXCasings(CStr(WellID)).XSurvey.Count
        Dim I As Integer = -1
        ' Casing entries are read in steps of four starting at index 3 and matched in order to the
        ' filled rows, so entries 3, 7 and 11 go to rows 0, 1 and 2. At least four entries are
        ' needed, and the loop stops when the table runs out of rows.
        If curXCasings(CStr(WellID)).XSurvey IsNot Nothing AndAlso nsurv > 3 Then
            For X As Integer = 3 To nsurv - 1 Step 4
                I = I + 1
                If I > DataSet_Target.tblWellPathCasing.Rows.Count - 1 Then Exit For
                Dim DRcasing As System.Data.DataRow = DataSet_Target.tblWellPathCasing.Rows(I)

                Dim sur As Surveys.Survey = curXCasings(CStr(WellID)).XSurvey(X)
                ' extra_data holds the VSP X and Y marks joined by a pipe and ended by a backtick.
                DRcasing("extra_data") = CStr(sur.XVSPMarks) & "|" & sur.YVSPMarks & "`"
                sur = Nothing
            Next
        End If
        ' Update runs whenever the collection was flagged modified, even if no row was written.
        TblWellPathCasingTableAdapter.Update(DataSet_Target.tblWellPathCasing)
    End Sub

    ''' <summary>
    ''' Detaches the menu from GridWellData once it closes, so the grid shows no context menu until
    ''' one is assigned again.
    ''' </summary>
    Private Sub ContextMenuForGrid_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles ContextMenuForGrid.Closed
        GridWellData.ContextMenuStrip = Nothing
    End Sub
End Class
