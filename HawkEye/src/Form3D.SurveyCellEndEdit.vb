' Applies an edit made in a well's survey grid cell to that well's in-memory survey set, then
' refreshes everything derived from it. ProcessCellEndEdit branches on the edited field name.
' Depending on the field it may append a survey, copy a BHA number or type down to later rows,
' write the tie-in to the survinfo table, keep a comment in step with its annotation row, or move
' a survey to the not-used list. Unless an exception occurs, it then calls ReloadSpecificCurve,
' which recalculates from one row before the edit, redraws path, casings and ellipses, renders,
' and refreshes the tie-in text boxes. CurXSurveys, keyed by the well ID as a string, is the state
' these methods share.
Option Explicit On
Imports System.IO
Imports System.Linq
Imports Surveys
Imports Xceed.Grid
Imports Ab3d
Imports Ab3d.Common.Cameras
Imports Ab3d.Visuals
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents CurveID As System.Data.DataColumn
    Friend WithEvents txtCurveNorthOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtCurveEastOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtTVD As System.Windows.Forms.TextBox
    Friend WithEvents txtAzm As System.Windows.Forms.TextBox
    Friend WithEvents txtInc As System.Windows.Forms.TextBox
    Friend WithEvents txtMD As System.Windows.Forms.TextBox

    ''' <summary>
    ''' ReloadSpecificCurve compares this with GridWellData.Tag and refreshes the tie-in text boxes
    ''' only when the grid is showing this curve.
    ''' </summary>
    Public curProjectCurveID As Integer
    ''' <summary>
    ''' Callers pass the grid row index, which is also the index into the well's XSurvey list. A row
    ''' index past the last survey means a new row is being entered.
    ''' </summary>
    Public Sub ProcessCellEndEdit(ByVal WellID As Long, ByVal strFieldName As String, ByVal curIndexRow As Integer, ByVal CellValue As Object)
        StartTime = Now

        Dim blnNeedUpdate As Boolean = False 'indicate the change affect the 3D Path?
        ' Set only for TYPE edits; it makes ReloadSpecificCurve invalidate the grid so the changed
        ' tool type is repainted.
        Dim blnNeedUpdateTool As Boolean = False
        Try

            ' The BHANO and TYPE loops run from the row after the edited one up to this count
            ' minus one, so they leave the edited row itself untouched.
            Dim TotalSurveysBeforeChange As Long = CurXSurveys(CStr(WellID)).XSurvey.Count
            ''Assigning the value for the updated field to the dataset
            Select Case strFieldName
                Case "MD"
                    blnNeedUpdate = True

                    Dim curMD As Double = 0.0
                    Dim curInc As Double = 0.0
                    Dim curAzm As Double = 0.0
                    Dim curType As String = ""
                    Dim curBHANO As Integer = 0
                    ' A new row is added by appending a survey based on the current last survey.
                    If curIndexRow > CurXSurveys(CStr(WellID)).XSurvey.Count - 1 Then
                        Dim objSurvey As Survey
                        objSurvey = CurXSurveys(CStr(WellID)).XSurvey(CurXSurveys(CStr(WellID)).XSurvey.Count - 1)
                        ' MD must increase. For example, if the last MD is 1000, entering 950
                        ' gives 1000 + Whatunit(), while entering 1100 keeps 1100.
                        If CellValue <= objSurvey.MD Then
                            curMD = objSurvey.MD + Whatunit()
                        Else
                            curMD = CellValue
                        End If

                        ' The new station copies inc, azimuth, type and BHA number from the last
                        ' survey, so only its MD differs.
                        curInc = objSurvey.Inc
                        curAzm = objSurvey.Azm
                        curType = objSurvey.Type
                        curBHANO = objSurvey.BHAno
                        CurXSurveys(CStr(WellID)).AddRow(curMD, curInc, curAzm, curBHANO, curType, "", "")
                        objSurvey = Nothing
                    End If

                Case "BHANO"
                    ' A BHA change applies to every later survey as well.
                    For i As Integer = curIndexRow + 1 To TotalSurveysBeforeChange - 1
                        With CurXSurveys(CStr(WellID)).XSurvey(i)
                            .BHAno = CellValue
                        End With
                    Next
                Case "TYPE"
                    blnNeedUpdateTool = True
                    For i As Integer = curIndexRow + 1 To TotalSurveysBeforeChange - 1
                        CurXSurveys(CStr(WellID)).XSurvey(i).Type = CellValue
                    Next

                    ' Runs after all later types are updated, so it sees the final tool
                    ' assignment.
                    CurXSurveys(CStr(WellID)).CheckIncOnlyTool()
                Case "ABSOLUTETVD", "NS", "EW"
                    ' Only the first row carries the tie-in, so edits to these columns on other
                    ' rows change nothing here.
                    If curIndexRow = 0 Then
                        blnNeedUpdate = True
                        Select Case strFieldName
                            Case "ABSOLUTETVD"
                                ' A cleared cell is stored as 0 so the conversion below gets a
                                ' number.
                                If curGridRow.Cells("AbsoluteTVD").CellEditorControl.Text = "" Then curGridRow.Cells("AbsoluteTVD").Value = 0
                            Case "EW"
                                If curGridRow.Cells("EW").CellEditorControl.Text = "" Then curGridRow.Cells("EW").Value = 0
                            Case "NS"
                                If curGridRow.Cells("NS").CellEditorControl.Text = "" Then curGridRow.Cells("NS").Value = 0
                        End Select

                        Dim xTie As Double = 0
                        Dim yTie As Double = 0
                        ' Turns the local EW/NS tie-in offsets into true-north offsets using the
                        ' project north reference and convergence; xTie and yTie receive the
                        ' result.
                        ConvertLocalTieInToTrueNorth(CurProject.NorthRef,
                                                     0.0#,
                                                     0.0#,
                                                     curGridRow.Cells("EW").Value,
                                                     curGridRow.Cells("NS").Value,
                                                     CurProject.Convergence,
                                                     0,
                                                     0,
                                                     xTie,
                                                     yTie)

                        ' Reloads this well's survinfo row so the tie-in is written to the
                        ' database in true-north form.
                        SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
                        SurvinfoTableAdapter.ClearBeforeFill = True
                        SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, WellID)
                        Dim rowsinfo As System.Data.DataRow
                        rowsinfo = DataSet_Target.survinfo.Rows(0)
                        rowsinfo("TIE_IN_TVD") = curGridRow.Cells("AbsoluteTVD").Value
                        rowsinfo("TIE_IN_NS") = yTie
                        rowsinfo("TIE_IN_EW") = xTie
                        SurvinfoTableAdapter.Update(DataSet_Target.survinfo)
                        Dim newEW As Double
                        Dim newNS As Double
                        ' Converts the stored values back to local form, so the in-memory tie-in
                        ' matches what was saved.
                        GetLocalTieInFromTrueNorth(CurProject.NorthRef,
                                                   0.0#,
                                                   0.0#,
                                                   rowsinfo("TIE_IN_EW"),
                                                   rowsinfo("TIE_IN_NS"),
                                                   CurProject.Convergence,
                                                   0,
                                                   0,
                                                   newEW,
                                                   newNS)
                        rowsinfo = Nothing

                        With CurXSurveys(CStr(WellID))
                            .TieTVD = curGridRow.Cells("AbsoluteTVD").Value
                            .TieNS = newNS
                            .TieEW = newEW
                            'tie in absolute may change >> recalculate laterals of first surv
                            Dim FirstEW As Double, FirstNS As Double
                            ' Rotates the true-north tie-in by the negated convergence; adding the
                            ' well's Easting/Northing gives the first survey's absolute position.
                            NorthRefXY(True, -1, 0, 0, xTie, yTie, -CurProject.Convergence, 0, 0, FirstEW, FirstNS)
                            .FirstSurveyEasting = FirstEW + .Easting
                            .FirstSurveyNorthing = FirstNS + .Northing
                        End With
                    End If
                Case "COMMENT"
                    ' An annotation row is created only when the survey has none yet and the new
                    ' text is not blank.
                    If CurXSurveys(CStr(WellID)).XSurvey(curIndexRow).IndexOfAnno = -1 Then
                        Dim strOldComment As String = IIf(IsDBNull(CellValue), " ", CellValue)
                        If strOldComment IsNot Nothing AndAlso strOldComment.Trim <> "" Then
                            AddOneCommentToAnnotationTable(CurXSurveys(CStr(WellID)).IndexCurve, curIndexRow)
                        End If
                    End If

                    ' A DBNull value is replaced by a single space before it is stored in the
                    ' survey and the annotation.
                    If CellValue Is DBNull.Value Then CellValue = " "

                    ' Read after the possible add, so any annotation index that the add assigned
                    ' is used below.
                    Dim curAnnoID As Integer = CurXSurveys(CStr(WellID)).XSurvey(curIndexRow).IndexOfAnno

                    CurXSurveys(CStr(WellID)).XSurvey(curIndexRow).Comment = CellValue

                    If curAnnoID <> -1 Then
                        ' An existing annotation takes the new text and is moved to the survey's
                        ' MD, with its 3D position recomputed at that depth.
                        With DataSet_Target.AnnotationForCurves.Rows(curAnnoID)
                            .Item("Content") = CellValue
                            .Item("MD") = CurXSurveys(CStr(WellID)).XSurvey(curIndexRow).MD
                            Dim curXsurvInfo As XSurv = CurXSurveys(CStr(.Item("WellID")))
                            Dim topMDAnno As Double = .Item("MD")
                            Dim TotalSurvey As Integer = 0
                            Dim stationInfo As InfoStation = Nothing
                            CalculateCurrentNED(True, topMDAnno, TotalSurvey, stationInfo, curXsurvInfo.XSurvey, curXsurvInfo, True)
                            ' The axes map as X = NS, Y = TVD and Z = EW.
                            .Item("X") = stationInfo.NS
                            .Item("Y") = stationInfo.TVD
                            .Item("Z") = stationInfo.EW
                        End With
                        ' Rebuilds the 3D text and switches the well's comment meshes on, so an
                        ' edited comment is visible.
                        Create3DTextForAnnoOrComment(curAnnoID, True, 0)
                        OnOfCurveCommentMeshes(WellID, True, False)
                        CurXSurveys(CStr(WellID)).TurnOnComments = 1
                    End If
                Case "INC", "AZIMUTH", "AZMDISPLAY"
                    blnNeedUpdate = True
                Case "NOTUSED", "NOTUSE"
                    ' Only checking the box acts here; unchecking it falls through to the reload
                    ' with no change.
                    If CellValue = True Then
                        ' for the not used surveys 
                        Dim notUsedList = DecodeNotUsedSurveys(CurXSurveys(CStr(WellID)))
                        If notUsedList Is Nothing Then notUsedList = New List(Of Survey)()
                        Dim newSurvey = New Survey()
                        ' A detached copy of the survey's fields is added to the decoded not-used
                        ' list, and the list is then stored back through GetNotUseSurveys.
                        With CurXSurveys(CStr(WellID)).XSurvey(curIndexRow)
                            newSurvey.MD = .MD
                            newSurvey.Inc = .Inc
                            newSurvey.Azm = .Azm
                            newSurvey.BHAno = .BHAno
                            newSurvey.Type = .Type
                            newSurvey.Comment = .Comment
                            notUsedList.Add(newSurvey)
                        End With
                        GetNotUseSurveys(CurXSurveys(CStr(WellID)), notUsedList)

                        ' The grid row is removed so the survey no longer shows among the used
                        ' ones.
                        GridWellData.DataRows.RemoveAt(curIndexRow)
                        btnLoadNotUsedSurveys.Visible = True

                    End If
            End Select
            ' Recalculation starts one station before the edit so the preceding station is
            ' included. For example, an edit on row 5 recalculates from row 4, and row 0 starts at
            ' 0.
            Dim StartIndexCalculate As Integer = 0
            If curIndexRow = 0 Then
                StartIndexCalculate = 0
            Else
                StartIndexCalculate = curIndexRow - 1
            End If
            ' blnNeedUpdate is passed as the flag that moves the 3D comments, so only the MD, INC,
            ' azimuth and first-row tie-in edits reposition them.
            ReloadSpecificCurve(WellID, StartIndexCalculate, curIndexRow, strFieldName, blnNeedUpdateTool, blnNeedUpdate)
        Catch ex As Exception
            ' Errors are logged, and the message box appears only in debug mode.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in ProcessCellEndEdit")
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Recalculates the survey set from StartIndex to the last survey and then rebuilds the visuals
    ''' that depend on it. strFieldName decides whether ellipses, virtual surveys and the tie-in
    ''' text boxes are refreshed.
    ''' </summary>
    Public Sub ReloadSpecificCurve(ByVal WellID As Integer,
                                   ByVal StartIndex As Integer,
                                   ByVal curIndexRow As Integer,
                                   ByVal strFieldName As String,
                                   ByVal blnChangeTool As Boolean,
                                   ByVal blnRelocate3DAnnotations As Boolean)
        Try
            ' Recalculate the Displacement array requires the following varirables
            Xsurveycalculation(StartIndex, CurXSurveys(CStr(WellID)), CurXSurveys(CStr(WellID)).XSurvey.Count - 1, False, True)
            ' Redraw Well Path
            CreateWellPath("waterfall_color.bmp", 0, 0, 0, True, WellID, False, False, False, StartIndex, True)
            'lets repoceate casing also
            CreateXCasings(CurProject.Project_ID, WellID, False)
            'Update 3D Annotations:
            If blnRelocate3DAnnotations = True Then
                RepositionCurveCommentOn3D(WellID)
            End If

            ' Recomputed after every edit, for the work and proposal curve indexes.
            CalculateUDLRForGrid(indexWorkCurve, indexProposalCurve)
            Select Case strFieldName
                Case "MD", "INC", "AZIMUTH", "AZMDISPLAY", "TYPE"
                    ' Only these fields change positional data, so only they reset the ellipse
                    ' flag and trigger an ellipse refresh.
                    CurXSurveys(CStr(WellID)).Ellipse_Flag = 0
                    ShouldRefreshEllipses(CurXSurveys(CStr(WellID)).IndexCurve)
                    ' This has its own handler, so a failure while resetting virtual surveys is
                    ' logged without stopping the render and the rest of the refresh.
                    Try
                        If intViewer = TypeUsage.NAV Then
                            HadTieInForVirtualSurveys = False
                            ResetVirtualSurveys(False)
                        End If
                    Catch ex As Exception
                        LogException(ex, "", "")
                    End Try
            End Select
            RenderTV(0, True)
            CurXSurveys(CStr(WellID)).IsModified = True
            Select Case strFieldName
                ' These are the field names whose edits can change the first row's displayed
                ' tie-in values.
                Case "MD", "INC", "AZM", "AZMDISPLAY", "NS", "EW", "ABSOLUTETVD"
                    ' The text boxes are updated only for a first-row edit, when the grid shows
                    ' curProjectCurveID and indexCurveTypeInDataGrid is at most 2.
                    If curIndexRow = 0 AndAlso _
                        GridWellData.Tag = curProjectCurveID AndAlso _
                        Not indexCurveTypeInDataGrid > 2 Then
                        Dim curXSurv As XSurv = CurXSurveys(CStr(WellID))
                        txtCurveNorthOffset.Text = Format(curXSurv.TieNS, "0.00")
                        txtCurveEastOffset.Text = Format(curXSurv.TieEW, "0.00")
                        txtTVD.Text = Format(curXSurv.TieTVD, "0.00")
                        curXSurv = Nothing
                        Dim tmpSurv As Survey = CurXSurveys(CStr(WellID)).XSurvey(0)
                        With tmpSurv
                            txtMD.Text = Format(tmpSurv.MD, "0.00")
                            txtInc.Text = Format(tmpSurv.Inc, "0.00")
                            txtAzm.Text = Format(tmpSurv.Azm, "0.00")
                        End With
                        tmpSurv = Nothing
                    End If
            End Select
            ' Repaints the grid when a TYPE edit changed the tool assignment of the following
            ' rows.
            If blnChangeTool Then GridWellData.Invalidate()
            ' A second render after the text boxes and grid have been updated.
            RenderTV(0, True)
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error in ReloadSpecificCurve")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' When the first MD is raised to or past the second station's MD, all later stations shift by
    ''' the same amount to keep their spacing. For example, with MDs 100, 200, 300, changing 100 to
    ''' 250 gives Diff 150 and yields 350 and 450. Row 0 itself is not written here.
    ''' </summary>
    Private Sub CheckFirstRow(CurveID As Integer,
                             ByVal CurrentValue As Double,
                             ByVal NewValue As Double)
        Dim totalSurvey As Integer = CurXSurveys(CStr(CurveID)).XSurvey.Count
        Dim secondMD As Double = 0
        ' With one survey or none there is nothing after the first row to shift.
        If totalSurvey > 1 Then
            secondMD = CurXSurveys(CStr(CurveID)).XSurvey(1).MD
            If NewValue >= secondMD Then
                Dim Diff As Double = NewValue - CurrentValue
                ' Walks from the last survey back to index 1 and adds Diff to each MD.
                For i As Integer = totalSurvey - 1 To 1 Step -1
                    CurXSurveys(CStr(CurveID)).XSurvey(i).MD = CurXSurveys(CStr(CurveID)).XSurvey(i).MD + Diff
                Next
            End If
        End If
    End Sub

End Class
