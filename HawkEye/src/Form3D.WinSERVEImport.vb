' Form3D keeps the rows it reads from and writes to the database in DataSet_Target, and this part
' does five jobs around the import of survey and transfer files. It moves job header text between
' the shared infostr array and tblJOB, and it writes up to twenty survey target slots into
' TARGETS, placed relative to the structure's coordinates. After an import it loads the project by
' calling ProcessInputFormat while blnReadingWinSERVEFile is set, then reselects the work and
' proposal curves. It drives two progress windows through open, update, finish and hide calls. It
' also pulls geodetic nodes out of an XML export and runs a transfer-file import, whose dialog
' choices go into shared fields before GetCompassDataFromTransferFile is called.
Imports System.Xml
Imports DxVBLibA
Partial Public Class Form3D

    Inherits System.Windows.Forms.Form

    ' Determine whether we are reading WinSERVE file or not

    Public Workcurve As Integer '20101015
    ''' <summary>
    ''' Read by CreateWinSERVETargets as curve indexes into Surv_subsea. A value counts only when it
    ''' lies in the range 0 to Projcurv1 - 1, and Workcurve wins over Propcurve when both are valid.
    ''' </summary>
    Public Propcurve As Integer

#Region "DESIGNER GENERATED CODE"

    ''' <summary>
    ''' Each method below sets its adapter's Connection.ConnectionString to ConnectString before
    ''' filling, so the adapters always follow the current database.
    ''' </summary>
    Friend WithEvents TblJOBTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblJOBTableAdapter

    Friend WithEvents TARGETSTableAdapter1 As HawkEye.Dataset_TargetTableAdapters.TARGETSTableAdapter

    Friend WithEvents StructTableAdapter As HawkEye.Dataset_TargetTableAdapters.StructTableAdapter

    Friend WithEvents TblDatabaseVersionTableAdapter As HawkEye.Dataset_TargetTableAdapters.tblDatabaseVersionTableAdapter

#End Region
    ''' <summary>
    ''' Returns False and leaves outVector untouched when the parent mesh or the current handle is
    ''' missing, clearing all handle state first; otherwise it converts the handle's local position
    ''' to world space.
    ''' </summary>
    Public Function GetTPHandlePosition(ByRef outVector As D3DVECTOR) As Boolean
        Dim aMshGeoXml As TrueVision3D.TVMesh = TrueVision3D_Stuffs.TVGlobalsForForm3D.GetMesh(ParentMeshName)
        If aMshGeoXml Is Nothing Then
            ResetTargetPlaneHandle()
            Return False
        End If
        If curHandle Is Nothing Then
            ResetTargetPlaneHandle()
            Return False
        End If
        ' The handle position is local to its parent mesh, so the mesh's world transform is
        ' applied to it.
        outVector = aMshGeoXml.GetWorldPosition(curHandle.GetPosition())
        Return True
    End Function
    ''' <summary>
    ''' All four handle fields are cleared together, so GetTPHandlePosition keeps returning False
    ''' until a handle and a parent mesh name are set again.
    ''' </summary>
    Public Sub ResetTargetPlaneHandle()
        curHandle = Nothing
        blnProHandle = False
        blnTPHandle = False
        ParentMeshName = ""
    End Sub
    ''' <summary>
    ''' Fills infostr(1) to infostr(6) from the first tblJOB row for JobID, in the order Job ID,
    ''' Company, UNUSEDSTR2, Location, Rig Name, State/Province. Null columns become empty strings,
    ''' and when no row exists all six are cleared. Element 0 of infostr is never touched.
    ''' </summary>
    Private Sub CopyJobDataFromHawkeyeToSvyFile(ByVal JobID As String)

        Try
            Me.TblJOBTableAdapter.Connection.ConnectionString = ConnectString
            ' Clearing before the fill leaves only the requested job's rows, so Rows(0) below is
            ' that job and not one left from an earlier call.
            Me.TblJOBTableAdapter.ClearBeforeFill = True
            Me.TblJOBTableAdapter.FillByJobID(Me.DataSet_Target.tblJOB, JobID)

            Dim DB_Row As System.Data.DataRow

            If Me.DataSet_Target.tblJOB.Rows.Count = 0 Then

                For i As Integer = 1 To 6
                    infostr(i) = ""
                Next i
                Exit Sub
            Else
                DB_Row = Me.DataSet_Target.tblJOB.Rows.Item(0)
            End If


            With DB_Row

                ' Each column is checked for DBNull first, because CStr on a DBNull value throws.
                If System.Convert.IsDBNull(.Item("Job ID")) Then
                    infostr(1) = ""
                Else
                    infostr(1) = CStr(.Item("Job ID"))
                End If


                If System.Convert.IsDBNull(.Item("Company")) Then
                    infostr(2) = ""
                Else
                    infostr(2) = CStr(.Item("Company"))
                End If


                If System.Convert.IsDBNull(.Item("UNUSEDSTR2")) Then
                    infostr(3) = ""
                Else
                    infostr(3) = CStr(.Item("UNUSEDSTR2"))
                End If

                If System.Convert.IsDBNull(.Item("Location")) Then
                    infostr(4) = ""
                Else
                    infostr(4) = CStr(.Item("Location"))
                End If

                If System.Convert.IsDBNull(.Item("Rig Name")) Then
                    infostr(5) = ""
                Else
                    infostr(5) = CStr(.Item("Rig Name"))
                End If

                If System.Convert.IsDBNull(.Item("State/Province")) Then
                    infostr(6) = ""
                Else
                    infostr(6) = CStr(.Item("State/Province"))
                End If

            End With

        Catch ex As System.Exception

            ' On an error the entries already copied stay in infostr, so the array can hold a mix
            ' of this job and older values.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & ControlChars.CrLf & ex.StackTrace)

            Exit Sub
        End Try


    End Sub
    ''' <summary>
    ''' Writes JobID and infostr(2) to infostr(6) into the job's tblJOB row, inserting a new row
    ''' when none exists, and saves it with Update. Each value is cut to its column's MaxLength. The
    ''' function returns the Job ID as stored, or "-HavingError" after any exception, including a
    ''' Nothing entry in infostr. infostr(1) is not read; the JobID argument is used instead.
    ''' </summary>
    Private Function CopyJobInformationToHawkeyeFromSvyFile(ByVal JobID As String) As String

        Dim ID As String = "-HavingError"

        Try

            Me.TblJOBTableAdapter.Connection.ConnectionString = ConnectString
            Me.TblJOBTableAdapter.ClearBeforeFill = True
            Me.TblJOBTableAdapter.FillByJobID(Me.DataSet_Target.tblJOB, JobID)

            Dim DB_Row As System.Data.DataRow

            If Me.DataSet_Target.tblJOB.Rows.Count = 0 Then
                DB_Row = Me.DataSet_Target.tblJOB.NewRow
            Else
                DB_Row = Me.DataSet_Target.tblJOB.Rows.Item(0)
            End If

            Dim job_cols As System.Data.DataColumnCollection = Me.DataSet_Target.tblJOB.Columns
            ' With a MaxLength of 10, the 12-character JobID "ABCDEFGHIJKL" is stored as
            ' "ABCDEFGHIJ".
            If JobID.Length <= job_cols("Job ID").MaxLength Then
                DB_Row("Job ID") = JobID
            Else
                DB_Row("Job ID") = JobID.Substring(0, job_cols("Job ID").MaxLength)
            End If
            ' The ID is read back from the row, so the caller gets the truncated value that was
            ' actually stored.
            ID = CStr(DB_Row("Job ID"))

            If infostr(2).Length <= job_cols("Company").MaxLength Then
                DB_Row("Company") = infostr(2)
            Else
                DB_Row("Company") = infostr(2).Substring(0, job_cols("Company").MaxLength)
            End If

            If infostr(3).Length <= job_cols("UNUSEDSTR2").MaxLength Then
                DB_Row("UNUSEDSTR2") = infostr(3)
            Else
                DB_Row("UNUSEDSTR2") = infostr(3).Substring(0, job_cols("UNUSEDSTR2").MaxLength)
            End If

            If infostr(4).Length <= job_cols("Location").MaxLength Then
                DB_Row("Location") = infostr(4)
            Else
                DB_Row("Location") = infostr(4).Substring(0, job_cols("Location").MaxLength)
            End If

            If infostr(5).Length <= job_cols("Rig Name").MaxLength Then
                DB_Row("Rig Name") = infostr(5)
            Else
                DB_Row("Rig Name") = infostr(5).Substring(0, job_cols("Rig Name").MaxLength)
            End If

            If infostr(6).Length <= job_cols("State/Province").MaxLength Then
                DB_Row("State/Province") = infostr(6)
            Else
                DB_Row("State/Province") = infostr(6).Substring(0, job_cols("State/Province").MaxLength)
            End If

            ' NewRow does not attach the row, so the count is still 0 here for a new job and the
            ' row is added only then; an existing row was edited in place.
            If Me.DataSet_Target.tblJOB.Rows.Count = 0 Then Me.DataSet_Target.tblJOB.Rows.Add(DB_Row)

            ' Update sends an insert for the added row or an update for the edited one.
            Me.TblJOBTableAdapter.Update(Me.DataSet_Target.tblJOB)

            Return ID

        Catch ex As System.Exception

            LogException(ex, "", "")

            Return "-HavingError"

        End Try


    End Function
    ''' <summary>
    ''' Reads the structure's Easting and Northing, or 0 and 0 when it is not found, as the base for
    ''' every target. For each of slots 0 to 19 with a non-blank shape, it builds a TARGETS row in a
    ''' fresh local table and then inserts the rows with Update. When flagGetBackFromTargetEditor is
    ''' set, no slots are written. The structure query runs outside the Try, so an error there
    ''' reaches the caller instead of returning False.
    ''' </summary>
    Private Function CreateWinSERVETargets(ByVal Struct_ID As Integer, ByVal SvyFileName As String) As Boolean
        '  Display_targets based on struct_ID
        Dim curve_Index As Integer
        Me.StructTableAdapter.Connection.ConnectionString = ConnectString
        Me.StructTableAdapter.ClearBeforeFill = True
        Me.StructTableAdapter.FillByStruct_ID(Me.DataSet_Target.Struct, Struct_ID)
        Dim curEasting As Double, curNorthing As Double
        If Me.DataSet_Target.Struct.Rows.Count > 0 Then
            curEasting = Me.DataSet_Target.Struct.Rows(0).Item("EASTING")
            curNorthing = Me.DataSet_Target.Struct.Rows(0).Item("NORTHING")
        Else
            curEasting = 0
            curNorthing = 0
        End If

        ' targettable starts empty and is never filled before the loop, so the Select below finds
        ' nothing and every processed slot becomes a new row.
        Dim targettable As DataTable = New Dataset_Target.TARGETSDataTable
        Me.TARGETSTableAdapter1.Connection.ConnectionString = ConnectString
        Me.TARGETSTableAdapter1.ClearBeforeFill = True
        targettable.Clear()
        Try

            If Not flagGetBackFromTargetEditor Then

                For index As Integer = 0 To 19
                    Dim tempString As String
                    ' The shape is upper-cased for the Select Case, and a Nothing entry stays
                    ' Nothing so that the slot is skipped.
                    tempString = If(target_shape(index) IsNot Nothing, target_shape(index).ToString.ToUpper, target_shape(index))

                    If tempString <> "" And tempString IsNot Nothing Then
                        'change db
                        Dim search As String = "Target_ID_Svy = '" & index & "'"
                        Dim searchrows() As DataRow = targettable.Select(search)

                        Dim Curr_Row As System.Data.DataRow
                        If searchrows.GetUpperBound(0) = -1 Then
                            Curr_Row = targettable.NewRow()
                        Else
                            Curr_Row = searchrows(0)
                        End If

                        With Curr_Row
                            .Item("Struct_ID") = Struct_ID
                            Dim Sstring As String = Target_Type(index)
                            ' Target_Type is kept only when it is 2 to 20 characters long; "A" or
                            ' an empty string is stored as "SHAPE".
                            .Item("TargetType") = IIf(Target_Type(index).Length < 2 Or Target_Type(index).Length > 20, "SHAPE", Target_Type(index))
                            ' Shape names are mapped: CIRCLE, POLYGON and any unknown name become
                            ' CYLINDER, SQUARE and RECTANGLE become CUBE, and ELLIPSE and POINT
                            ' are kept. Sizes come from target_x(index, 1) and target_y(index, 1).
                            ' SQUARE uses x for both sides, POINT gets a fixed diameter of 5, and
                            ' unknown shapes get a diameter of 0.
                            Select Case tempString
                                Case "CIRCLE"
                                    tempString = "CYLINDER"
                                    .Item("Circle_Diameter") = target_x(index, 1)
                                    .Item("Side_A") = target_x(index, 1)
                                    .Item("Side_B") = target_y(index, 1)

                                Case "SQUARE"
                                    tempString = "CUBE"
                                    .Item("Circle_Diameter") = target_x(index, 1)
                                    .Item("Side_A") = target_x(index, 1)
                                    .Item("Side_B") = target_x(index, 1)
                                Case "RECTANGLE"
                                    tempString = "CUBE"
                                    .Item("Circle_Diameter") = target_x(index, 1)
                                    .Item("Side_A") = target_x(index, 1)
                                    .Item("Side_B") = target_y(index, 1)
                                Case "POLYGON"
                                    tempString = "CYLINDER"
                                    .Item("Circle_Diameter") = target_x(index, 1)
                                    .Item("Side_A") = target_x(index, 1)
                                    .Item("Side_B") = target_y(index, 1)
                                Case "ELLIPSE"
                                    tempString = "ELLIPSE"
                                    .Item("Circle_Diameter") = target_x(index, 1)
                                    .Item("Side_A") = target_x(index, 1)
                                    .Item("Side_B") = target_y(index, 1)
                                Case "POINT"
                                    tempString = "POINT"
                                    .Item("Circle_Diameter") = 5
                                    .Item("Side_A") = 0
                                    .Item("Side_B") = 0

                                Case Else
                                    tempString = "CYLINDER"
                                    .Item("Circle_Diameter") = 0
                                    .Item("Side_A") = target_x(index, 1)
                                    .Item("Side_B") = target_y(index, 1)
                            End Select
                            ' The mapped name is written back into target_shape. A later call
                            ' therefore sees CYLINDER instead of CIRCLE, takes Case Else, and
                            ' stores Circle_Diameter 0.
                            target_shape(index) = tempString

                            .Item("Shape") = tempString

                            .Item("Name") = Target_Name(index)
                            ' Target offsets are relative to the structure: a structure Easting of
                            ' 1000 and target_ew of 25 give 1025.
                            .Item("Easting") = curEasting + target_ew(index)
                            .Item("Northing") = curNorthing + target_ns(index)

                            Dim blnChanged As Boolean = False
                            ' The curve is chosen as Workcurve, then Propcurve, then none. With
                            ' target_TVD 8000 and Surv_subsea(curve) 50, the stored TVD is 7950;
                            ' with no valid curve it stays 8000.
                            If Workcurve >= 0 And Workcurve < Projcurv1 Then
                                curve_Index = Workcurve
                                blnChanged = True
                            End If
                            If blnChanged = False Then
                                If Propcurve >= 0 And Propcurve < Projcurv1 Then
                                    curve_Index = Propcurve
                                    blnChanged = True
                                End If
                            End If

                            If blnChanged = False Then
                                .Item("TVD") = target_TVD(index)
                            Else
                                .Item("TVD") = target_TVD(index) - Surv_subsea(curve_Index)

                            End If

                            .Item("Xoffset") = target_x(index, 0)
                            ' The sign of the y offset is flipped from target_y(index, 0).
                            .Item("Yoffset") = -target_y(index, 0)
                            .Item("Rotation") = 0

                            .Item("EW") = target_ew(index)
                            .Item("NS") = target_ns(index)

                            .Item("Subsea") = -1

                            .Item("Inc") = Target_Inc(index)
                            .Item("Azm") = Target_AZM(index)
                            .Item("RKB_TVD") = 0
                            .Item("RKB_Direction") = target_rotate(index)
                            .Item("RKB_Dip") = 0
                            .Item("VS") = 0
                            .Item("Q_MD") = 0
                            .Item("Q_DLS") = 0
                            .Item("Q_TVD") = 0
                            .Item("Q_INC") = 0
                            .Item("Q_AZM") = 0
                            .Item("Q_TFO") = 0
                            ' ToArgb of an opaque colour is negative as an Int32, so the negation
                            ' stores a positive number.
                            .Item("Color") = -System.Drawing.Color.Blue.ToArgb()
                            ' A thickness of 0 is replaced by 5.
                            .Item("Thickness") = IIf(TARGET_THICKNESS(index) = 0, 5, TARGET_THICKNESS(index))
                            .Item("Visible") = 1

                            .Item("XDir") = 0
                            .Item("YDir") = 0
                            .Item("ZDir") = 0
                            .Item("Translucency") = 50
                            .Item("Texture_Name") = IIf(TARGET_TEXTURE(index) Is Nothing OrElse
                                              TARGET_TEXTURE(index) = "", "softblue.bmp", TARGET_TEXTURE(index))
                            .Item("Ref_Easting") = 0
                            .Item("Ref_Northing") = 0
                            .Item("Ref_Slot") = 0
                            .Item("TVD_Offset") = 0
                            .Item("ScaleFactor") = 0
                            .Item("Filename") = " "
                            .Item("Slot_Assigned") = 0
                            .Item("Coord_Type") = 0
                            .Item("NorthRef") = 0
                            .Item("TargetRef") = 0
                            .Item("PolySides") = 0
                            .Item("PolyCoords") = "  "
                            ' The survey slot index is stored so that the row can be matched to
                            ' its slot, which is the key the Select above searches on.
                            .Item("Target_ID_Svy") = index

                            .Item("VerticesCoords") = " "
                            .Item("DatabaseID") = 1
                            .Item("SvyFileName") = SvyFileName

                        End With
                        ' Only rows created by NewRow need to be attached; a row found by Select
                        ' is already in the table.
                        If searchrows.GetUpperBound(0) = -1 Then
                            targettable.Rows.Add(Curr_Row)
                        End If

                    End If

                Next index
                ' All rows added in the loop go to the database as inserts in one Update call.
                Me.TARGETSTableAdapter1.Update(targettable)
            ElseIf flagGetBackFromTargetEditor Then
                ' On this path the local table is still empty, so Update sends nothing, and Fill
                ' then loads TARGETS into a table that lives only until the function returns.
                Me.TARGETSTableAdapter1.Update(targettable)
                Me.TARGETSTableAdapter1.Fill(targettable)
            End If
            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            Return False

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Sets Field2 of the first tblDatabaseVersion row to the fixed text "0|0||" and saves it; with
    ''' no row, nothing changes. LoadProjectAfterImporting calls this just before
    ''' ProcessInputFormat.
    ''' </summary>
    Private Sub SaveFieldCriteria()

        TblDatabaseVersionTableAdapter.Connection.ConnectionString = ConnectString
        TblDatabaseVersionTableAdapter.ClearBeforeFill = True
        Dim DatabaseVersion_Table As DataTable
        DatabaseVersion_Table = DataSet_Target.tblDatabaseVersion
        TblDatabaseVersionTableAdapter.Fill(DatabaseVersion_Table)
        If DatabaseVersion_Table.Rows.Count > 0 Then

            DatabaseVersion_Table.Rows(0).Item("Field2") = "0|0||"
            TblDatabaseVersionTableAdapter.Update(DatabaseVersion_Table)
        End If
    End Sub

    ''' <summary>
    ''' Clears chart annotations and loaded targets, then loads the project through
    ''' ProcessInputFormat with the argument "FieldID|ProjectID"; FieldID 12 and ProjectID 7 give
    ''' "12|7". Curves are then switched in the order survey, proposal, survey, so the survey curve
    ''' ends current whenever one exists.
    ''' </summary>
    Private Sub LoadProjectAfterImporting(ByVal FieldID As Integer, ByVal ProjectID As Integer)

        UpdateAnnotationForCurves()

        ClearSeriesAnnotationsOnCharts()
        If XTARGETS IsNot Nothing Then
            XTARGETS.ClearTargets()
        End If
        ' The flag is True only for the duration of the ProcessInputFormat call and is cleared
        ' right after it.
        blnReadingWinSERVEFile = True   ' <---- this flag is important
        SaveFieldCriteria()
        Dim strTemp As String = CStr(FieldID) & "|" & CStr(ProjectID)
        ProcessInputFormat(CStr(2), False, strTemp, False)
        blnReadingWinSERVEFile = False  ' <---- this flag is important
        ' These highside deltas are set after the load, so whatever ProcessInputFormat left in
        ' them is overwritten.
        sngHSIncDelta = -5.0#
        sngHSAzmDelta = 90.0#
        Dim blnWorkCurve As Boolean = False
        ' A value of -1 means the project has no such curve, and the switch is skipped.
        If indexWorkCurve <> -1 Then
            indexMode = 0
            ChangeCurCurve("SURVEY", True, True, True)
            blnWorkCurve = True

        End If
        If indexProposalCurve <> -1 Then
            indexMode = 0
            ChangeCurCurve("PROPOSAL", True, True, True)

        End If

        '20_JULY_2011
        If indexWorkCurve <> -1 Then
            ' Switching to the survey curve again after the proposal curve leaves the survey curve
            ' current when both exist.
            indexMode = 0
            ChangeCurCurve("SURVEY", True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when frmProgress is Nothing, because this method never creates it. It hides the
    ''' OK button, picks a block or marquee bar, resets the bar to 0 and shows the window over this
    ''' form.
    ''' </summary>
    Public Sub OpenfrmProgress(Optional ByVal inputMessage As String = "Please wait while HawkEye is processing data ...", Optional ByVal UsingBlocks As Boolean = True) ' 20110106

        If frmProgress Is Nothing Then Exit Sub ' 20110106
        Try
            frmProgress.Cursor = Cursors.WaitCursor
            frmProgress.btnOKProgress.Visible = False
            frmProgress.ProgressBar1.Style = CType(IIf(UsingBlocks = True, ProgressBarStyle.Blocks, ProgressBarStyle.Marquee), ProgressBarStyle)
            frmProgress.ProgressBar1.Value = 0
            frmProgress.ProgressBar1.Visible = True
            frmProgress.lblMessage.Text = inputMessage
            frmProgress.Show()
            ' The window is centred after Show: a form with Left 100 and Width 800 and a 300-wide
            ' progress window give 100 + 400 - 150 = 350.
            frmProgress.Left = CType(Left + (Width / 2) - (frmProgress.Width / 2), Integer)

            frmProgress.Top = CType(Top + (Height / 2) - (frmProgress.Height / 2), Integer)


            frmProgress.Refresh()

        Catch ex As System.Exception
            LogException(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Needs frmProgress to exist, since Visible is read without a check. It does nothing while the
    ''' window is hidden. Values above 100 are clamped to 100, and a value of 0 or less leaves the
    ''' bar where it is while the message still changes.
    ''' </summary>
    Public Sub UpdateContentfrmProgress(ByVal strMessage As String, Optional ByVal intValue As Integer = 0)
        If frmProgress.Visible = False Then Exit Sub
        frmProgress.lblMessage.Text = strMessage
        If intValue > 0 Then
            If intValue > 100 Then intValue = 100
            frmProgress.ProgressBar1.Value = intValue
        End If
        ' TopMost is set again on each update and cleared only by SetInvisiblefrmProgress.
        frmProgress.TopMost = True
        frmProgress.Refresh()
    End Sub
    ''' <summary>
    ''' Hides the window, clears its message and drops TopMost, undoing what the update method set.
    ''' </summary>
    Public Sub SetInvisiblefrmProgress()

        If frmProgress Is Nothing Then Exit Sub
        frmProgress.lblMessage.Text = ""
        frmProgress.TopMost = False
        frmProgress.Hide()

    End Sub

    ''' <summary>
    ''' Leaves the window on screen in a finished state, with a normal cursor, the final message and
    ''' the OK button shown in place of the bar.
    ''' </summary>
    Public Sub HidefrmProgress(ByVal strMessage As String)

        frmProgress.Cursor = Cursors.Default
        frmProgress.lblMessage.Text = strMessage
        frmProgress.btnOKProgress.Visible = True
        frmProgress.ProgressBar1.Visible = False

    End Sub
    ''' <summary>
    ''' Creates the window on first use, unlike OpenfrmProgress. It shows the OK button and sets
    ''' TopMost from the start, and it leaves the bar style unchanged.
    ''' </summary>
    Public Sub OpenfrmProjProgress(Optional ByVal inputMessage As String = "Please wait while HawkEye is processing data ...") ' 20110106

        If frmProjProgress Is Nothing Then
            frmProjProgress = New ProjectionProgress
        End If


        frmProjProgress.Cursor = Cursors.WaitCursor
        frmProjProgress.btnOKProgress.Visible = True
        frmProjProgress.TopMost = True
        frmProjProgress.ProgressBar1.Value = 0
        frmProjProgress.ProgressBar1.Visible = True
        frmProjProgress.lblMessage.Text = inputMessage
        frmProjProgress.Show()

        frmProjProgress.Left = CType(Left + (Width / 2) - (frmProjProgress.Width / 2), Integer)

        frmProjProgress.Top = CType(Top + (Height / 2) - (frmProjProgress.Height / 2), Integer)

        frmProjProgress.Refresh()
    End Sub
    ''' <summary>
    ''' Values above 100 wrap around instead of clamping: 250 becomes 50, and 200 becomes 0.
    ''' </summary>
    Public Sub UpdateContentfrmProjProgress(ByVal strMessage As String, Optional ByVal intValue As Integer = 0)
        If frmProjProgress.Visible = False Then Exit Sub
        If intValue > 0 Then
            If intValue > 100 Then intValue = intValue Mod 100 ' re-start loading from 0 if intValue > 100
            frmProjProgress.ProgressBar1.Value = intValue
        End If
        frmProjProgress.Refresh()
    End Sub
    ''' <summary>
    ''' Has no Nothing check, so OpenfrmProjProgress must have run first.
    ''' </summary>
    Public Sub SetInvisiblefrmProjProgress()
        frmProjProgress.lblMessage.Text = ""     ' 20110301
        frmProjProgress.Hide()

    End Sub

    ''' <summary>
    ''' Follows the same finish pattern as HidefrmProgress: the window stays shown with its OK
    ''' button and without the bar.
    ''' </summary>
    Public Sub HidefrmProjProgress(ByVal strMessage As String)

        frmProjProgress.Cursor = Cursors.Default
        frmProjProgress.lblMessage.Text = strMessage
        frmProjProgress.btnOKProgress.Visible = True
        frmProjProgress.ProgressBar1.Visible = False

    End Sub
    ''' <summary>
    ''' Loads the XML file and finds the document child named EXPORT, ignoring case. Under the first
    ''' TOPLEVEL child of EXPORT it copies the OuterXml of the four CD_GEO_* node types, each
    ''' followed by CRLF, into a new TOPLEVEL wrapper. It returns "" when there is no EXPORT node or
    ''' when loading fails. The result is the input that ReadGeoContent parses.
    ''' </summary>
    Private Function GetGeoContentFromEDM(ByVal XMLFilePath As String) As String
        Try

            Dim xmldoc As XmlDocument
            xmldoc = New XmlDocument()
            xmldoc.Load(XMLFilePath)

            Dim xmlNod_export As XmlNode = Nothing
            ' The loop does not stop at a match, so if several EXPORT children exist, the last one
            ' is used.
            For Each subnode As XmlNode In xmldoc.ChildNodes
                If subnode.Name.ToUpper = "EXPORT" Then
                    xmlNod_export = subnode
                End If
            Next
            If xmlNod_export Is Nothing Then
                Return ""
            End If
            Dim strReturn As String = "<TOPLEVEL>"
            For Each subnode As XmlNode In xmlNod_export.ChildNodes
                If subnode.Name.ToUpper = "TOPLEVEL" Then
                    For Each nod As XmlNode In subnode.ChildNodes
                        Select Case nod.Name.ToUpper
                            Case "CD_GEO_ELLIPSOID", "CD_GEO_DATUM", "CD_GEO_ZONE", "CD_GEO_SYSTEM"
                                strReturn &= nod.OuterXml & vbCrLf
                            Case Else
                                Continue For
                        End Select
                    Next
                    ' Only the first TOPLEVEL node is read; any later ones are ignored.
                    Exit For
                End If
            Next
            ' The closing tag is always added, so a node without geo entries gives an empty
            ' TOPLEVEL element.
            strReturn &= "</TOPLEVEL>"
            Return strReturn
        Catch ex As System.Exception
            LogException(ex, "", "")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Takes the first attribute whose lower-cased name equals NodeName, so NodeName must be given
    ''' in lower case to match. For Zone="12" with NodeName "zone", it sets NodeValue to "12" and
    ''' appends "Zone", a tab and ": 12" with CRLF to strOut. With no match, both outputs stay
    ''' unchanged.
    ''' </summary>
    Public Sub GetNodeValue(ByVal subnode As XmlNode, ByVal NodeName As String, ByRef NodeValue As String,
                            ByRef strOut As String)
        For index1 As Integer = 0 To subnode.Attributes.Count - 1
            With subnode.Attributes.Item(index1)
                If .Name.ToLower = NodeName Then
                    strOut = strOut & .Name & vbTab & ": " & .Value & vbCrLf
                    NodeValue = subnode.Attributes.Item(index1).Value
                    Exit For
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Parses the geo string and finds the first child of the root whose name equals NodeName
    ''' exactly, matching case. It copies that node's attribute names into row 0 and their values
    ''' into row 1, then shrinks the array to fit: three attributes leave it sized (1, 2). With no
    ''' match the array stays (1, 100) and holds Nothing. A parse error, such as the empty string
    ''' returned on failure, is logged before the ReDim, so the caller's array is left as it was.
    ''' </summary>
    Private Sub ReadGeoContent(ByVal strEDM_Geo As String, ByVal NodeName As String, ByRef arrAttributes As String(,))
        Try


            Dim xmldoc As XmlDocument
            xmldoc = New XmlDocument()
            xmldoc.LoadXml(strEDM_Geo)
            ReDim arrAttributes(1, 100)
            If xmldoc Is Nothing Then Exit Sub
            Dim subRoot As XmlNode = xmldoc.FirstChild
            For Each subnode As XmlNode In subRoot.ChildNodes

                '20100806
                If subnode.Name.ToString = NodeName Then
                    ' Only 101 attribute slots exist before the shrink; a node with more
                    ' attributes raises an error, which the Catch logs.
                    For i As Integer = 0 To subnode.Attributes.Count - 1
                        With subnode.Attributes(i)
                            arrAttributes(0, i) = .Name
                            arrAttributes(1, i) = .Value
                        End With

                    Next
                    ' ReDim Preserve can resize only the last dimension, which is the one holding
                    ' the attribute index.
                    ReDim Preserve arrAttributes(1, subnode.Attributes.Count - 1)
                    Exit For
                End If


            Next


        Catch ex As System.Exception
            LogException(ex, "", "")
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Reads the XML dataset, where a True result means an error, prepares the well data and shows
    ''' the filter dialog; Cancel ends the import. The dialog's choices go into shared fields before
    ''' GetCompassDataFromTransferFile runs. Its result code picks the message left in the progress
    ''' window, and only a successful import with both IDs set goes on to load the project.
    ''' </summary>
    Private Sub GetDataFromCompassFiles(ByVal XMLFilePath As String)
        ' maxdist keeps 20000 when the distance box is hidden, and becomes 200 when the box is
        ' visible but holds text that is not numeric.
        Dim maxdist As Double = 20000
        Dim sp As Double = 2.5
        Dim intWellID As Integer = -1
        Dim intProjID As Integer = -1
        Dim blnError As Boolean
        Dim ListOfWell() As String = Nothing
        blnError = Me.ReadXMLDataset(XMLFilePath, ListOfWell)
        If blnError = True Then Exit Sub
        PrepareWellData()
        Dim frmX As New frmFilterCompass
        Dim dwl As DialogResult = frmX.ShowDialog
        If dwl = Windows.Forms.DialogResult.Cancel Then
            frmX.Dispose()
            frmX = Nothing
            Exit Sub
        End If
        ' outCompassConv is 1.0 when the US-feet box is checked and the other constant otherwise,
        ' and OutCompassUnit records the same choice.
        If frmX.chkUSFeet.Checked = True Then
            OutCompassUnit = True
            outCompassConv = 1.0
        Else
            OutCompassUnit = False
            outCompassConv = 0.30480060960121924
        End If
        'Geo Unit
        If frmX.chkGeoUSFt.Checked = True Then
            outCompassGEOUnit = "USFEET"
        ElseIf frmX.chkGeoIntlFt.Checked = True Then
            outCompassGEOUnit = "FEET"
        ElseIf frmX.chkGeoMeters.Checked = True Then
            outCompassGEOUnit = "METERS"

        End If
        ' CompassNorthReference is 0 for grid north and -1 for any other choice.
        If frmX.radGridNorth.Checked = True Then
            CompassNorthReference = 0

        Else
            CompassNorthReference = -1
        End If

        If frmX.cmbMaxDist.Visible Then
            If Not IsNumeric(frmX.cmbMaxDist.Text) Then
                maxdist = 200
            Else
                maxdist = CType(frmX.cmbMaxDist.Text, Double)
            End If
        End If

        ' sp falls back to 2.5 when the text is not numeric.
        If Not IsNumeric(frmX.txtSP.Text) Then
            sp = 2.5
        Else
            sp = CType(frmX.txtSP.Text, Double)

        End If

        ' The dialog is disposed only after every value has been read from it.
        frmX.Dispose()
        frmX = Nothing

        OpenfrmProgress("Please wait while HawkEye is processing data ...", True)
        ' DoEvents lets the progress window paint before the long import starts.
        System.Windows.Forms.Application.DoEvents()
        '20110308
        RenderTV(_Borehole, False)
        ' The open project's settings are kept before the import writes the file, as at any other project switch.
        UpdateSettingsForProjectNode(False)
        Dim iError As Integer = GetCompassDataFromTransferFile(ListOfWell, intWellID, intProjID, maxdist, sp, XMLFilePath)
        Dim strMsg2 As String = ""
        ' Code 0 means success. Codes -1 to -4 are failure, cancel, an empty file and a reference
        ' well with no valid curve. Code 1 is an invalid file and 2 an unsupported version. Any
        ' other code leaves the message empty.
        Select Case iError
            Case 0
                strMsg2 &= "Successfully imported the transfer file. " & vbCrLf & vbCrLf
            Case -1
                strMsg2 &= "Fail to import the transfer file." & vbCrLf
            Case -2
                strMsg2 &= "User canceled to import the transfer file." & vbCrLf
            Case -3
                strMsg2 &= "No data is in the transfer file." & vbCrLf
            Case -4
                strMsg2 &= "The referenced well does not have any valid curve. Please select another well as referenced well." & vbCrLf
            Case 1
                strMsg2 &= "This file is not a valid transfer file. " & vbCrLf & vbCrLf
            Case 2
                strMsg2 &= "HawkEye does not support this transfer file's version." & vbCrLf & "Those are the EDM supported versions: " & vbCrLf & "2003.14, 2003.16, 2003.21, 2003.22, 5000" & vbCrLf & vbCrLf
        End Select
        HidefrmProgress(strMsg2)
        System.Windows.Forms.Application.DoEvents()

        ' Any nonzero code stops here, with the progress window left showing its message and OK
        ' button.
        If iError <> 0 Then
            Exit Sub
        End If
        ' If either ID is still -1 after the import, no project is loaded.
        If intWellID = -1 Or intProjID = -1 Then Exit Sub
        ' The well ID is passed as the FieldID argument and ends up in the "FieldID|ProjectID"
        ' input that ProcessInputFormat receives.
        LoadProjectAfterImporting(intWellID, intProjID)

    End Sub

End Class
