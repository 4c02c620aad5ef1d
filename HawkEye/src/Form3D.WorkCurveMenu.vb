' Handles the right-click menu shared by work and proposal curves, and computes and stores a
' curve's magnetic field values. The click handler switches on the clicked item's Name and works
' on the curve key held in CurContextCurve, or for RKB on the owning menu's Tag, looking the curve
' up in CurXSurveys by that key as a string. Both magnetics routines follow the same order: find
' the curve's slot row, load the slot's grid position and length unit into Geo, run the geodetic
' step, compute the magnetics, then write the results back to the well's first survinfo row.
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Ab3d.PowerToys.Charts
Imports COMarshal
Imports Ab3d
Imports HawkEye.CoordinateSystem
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads and rewrites the well's survinfo row; its connection string is reset to ConnectString
    ''' before each fill.
    ''' </summary>
    Friend WithEvents SurvinfoTableAdapter As HawkEye.Dataset_TargetTableAdapters.survinfoTableAdapter

    Friend WithEvents mnuWorkSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteWorkCurve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddWorkSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkLithology As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkCasing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkJob As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteProposalCurve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddProposalSurvey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RKBGROUP As System.Windows.Forms.GroupBox
    Friend WithEvents txtRKBValue As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TblStructFormationTableAdapter As Dataset_TargetTableAdapters.tblStructFormationTableAdapter
    Friend WithEvents TblWellpathFormationTableAdapter As Dataset_TargetTableAdapters.tblWellpathFormationTableAdapter
    Friend WithEvents mnuEditWorkCurve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditPropCurve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPropTreeAutoComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkTreeSurveyReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPropTreeSurveyReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkTA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPropTA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkClearComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSendToSlideSheet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWorkSaveProjection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPropSaveProjection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditPropCurveTL As ToolStripMenuItem

    'public variable (based on tag from database )

#Region "Form3D"

    ''' <summary>
    ''' Work-curve and proposal-curve items share branches because both menus route here, and
    ''' matching is by item Name. The log viewer stays non-topmost while an action runs; Finally
    ''' restores it even when a branch returns early or throws.
    ''' </summary>
    Private Sub ItemContextMenuForWorkCurve_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ContextMenuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)

        Try

            Call SetLogViewerTopMost(False)

            Select Case sender.name.ToString

                Case "mnuSendToSlideSheet"

                    SendToSlideSheet_Access97()

                Case "mnuWorkTreeSurveyReport", _
                    "mnuPropTreeSurveyReport"

                    ' Detaches Picture0's context menu and re-renders the tree before the report
                    ' viewer opens for the context curve.
                    Picture0.ContextMenuStrip = Nothing
                    RenderTV(0, False)

                    RunReportViewer(CurContextCurve)


                Case "mnuWorkSet"

                    Dim GetClickedContextMenu As String = ContextMenuItem.Name.ToString

                    Select Case GetClickedContextMenu
                        Case "mnuWorkSet3D"
                            CurContextCurve = CollisionCurve(9)
                    End Select

                    ' Whatever curve key CurContextCurve holds at this point is the one made the
                    ' work curve.
                    ProcessSetWorkCurve(CurContextCurve)

                Case "mnuWorkSaveProjection", _
                "mnuPropSaveProjection"
                    ' The save acts on the projection currently turned on, copied into
                    ' curContextMenuProjection first.
                    curContextMenuProjection = curTurnOnProjection
                    SaveProjectionAsNewProposal()

                Case "mnuProp3DAutoComments", _
                     "mnuPropTreeAutoComments"
                    ProcessAutoComments()

                Case "mnuClearComments", _
                     "mnuWorkClearComments"

                    ' Only the work curve asks for confirmation, with No as the default button;
                    ' proposal curves are cleared without a prompt.
                    If CurContextCurve = indexWorkCurve Then

                        Dim dr As DialogResult = MessageBox.Show("Are you sure to delete all comments for this work curve?", "Delete Comments", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                        If dr = DialogResult.No Then Return

                    End If

                    Dim XSurvey As XSurv = CurXSurveys(CStr(CurContextCurve))
                    ' The survey is flagged modified before its comments are cleared, then reread,
                    ' and the curve is reloaded from the project.
                    XSurvey.IsModified = True
                    'Update Comment 
                    Call ClearComment(CurContextCurve, XSurvey.XSurvey)
                    ReadAndUpdateSurvey(CurContextCurve, -1)
                    XSurvey = Nothing

                    GetInputFromWinsurv3D_UsingXSurv(CurProject.Project_ID, CurContextCurve, False, True, False, True, False)

                Case "mnuEditWorkCurve",
                     "mnuEditPropCurve",
                     "mnuEditPropCurveTL"

                    ' All three edit items make this identical call, and no curve key is passed,
                    ' so the branch has no say in which curve gets edited.
                    AddNewOrEditCurrentCurve(False, 0, 0, 0, -9999.9999999, 0, 0, False, False)

                Case "mnuWorkTA", _
                     "mnuPropTA"

                    ' Opens the target list for the slot that owns the context curve, in "CURVE"
                    ' mode.
                    Dim SlotID As Integer = CurXSurveys(CStr(CurContextCurve)).SlotID
                    ShowTargetsList(SlotID, "CURVE", CurContextCurve, True)


                Case "mnuWorkCurveList", _
                     "mnuProposalCurveList"

                    ShowCurveList()


                Case "mnuWorkRKB", _
                     "mnuProposalRKB"

                    ' This branch keys on the owning menu strip's Tag, not CurContextCurve; with
                    ' no Tag the click does nothing.
                    If ContextMenuItem.Owner.Tag Is Nothing Then Return

                    Dim rkbValue As String = CurXSurveys(CStr(ContextMenuItem.Owner.Tag)).Rkb.ToString() ' rkb value based on tag

                    ' Kept in CurrentPublicTag so the OK and Cancel handlers know which curve the
                    ' RKB box belongs to.
                    CurrentPublicTag = CType(ContextMenuItem.Owner.Tag, String) 'Get Current Tag Value
                    ' Docks the RKB box to Picture0's bottom-left corner, e.g. Picture0 height 600
                    ' and box height 80 give Top 520.
                    RKBGROUP.Top = Picture0.Height - RKBGROUP.Height
                    RKBGROUP.Left = 0
                    RKBGROUP.Visible = True

                    RKBGROUP.BringToFront()

                    If rkbValue.GetType().ToString() = "System.DBNull" Then
                        rkbValue = ""
                    End If

                    txtRKBValue.Text = rkbValue

                    ' Both buttons keep the value shown when the box opened.
                    btnOK.Tag = rkbValue
                    btnCancel.Tag = rkbValue

                Case "mnuAddWorkSurvey", _
                        "mnuAddProposalSurvey"

                    LoadSurveyAdder(False)

                Case "mnuDeleteWorkCurve", _
                     "mnuDeleteProposalCurve"

                    DeleteThisCurve()

                Case "mnuWorkLithology"

                    ' Lithology, casing and job forms all start with CurContextCurve set to -1.
                    CurContextCurve = -1

                    ShowLithologyForm("CUR")

                Case "mnuCopyWorkLithology", "mnuCopyPropLithology"

                    ' Copies the curve's wellpath lithology onto its structure: structure rows
                    ' load by the curve's STRUCTID, wellpath rows by the curve key. Nothing
                    ' changes, and no message appears, when the wellpath has no rows.
                    Dim CurrentWellID As Integer = CurContextCurve
                    Dim STRIDWork As Integer = CurXSurveys(CStr(CurrentWellID)).STRUCTID
                    Me.TblStructFormationTableAdapter.FillByStructID(Me.Dataset_Target.tblStructFormation, STRIDWork)
                    Dim cnt As Integer = Me.Dataset_Target.tblStructFormation.Rows.Count
                    Me.TblWellpathFormationTableAdapter.FillByWellID(Me.Dataset_Target.tblWellpathFormation, CurrentWellID)
                    Dim cntwork As Integer = Me.Dataset_Target.tblWellpathFormation.Rows.Count

                    'clear out old structure lithology for new copied one
                    If cntwork >= 1 Then
                        If cnt >= 1 Then
                            ' Filled rows are only marked Deleted and stay in Rows, and the new
                            ' rows are appended after them, so indexes 0 to cnt-1 still address
                            ' the old rows.
                            For ic As Integer = 0 To cnt - 1
                                With Me.Dataset_Target.tblStructFormation
                                    .Rows(ic).Delete()
                                End With
                            Next
                        End If

                        Dim i As Integer
                        For i = 0 To cntwork - 1

                            Dim row As DataRow
                            row = Me.Dataset_Target.tblWellpathFormation.Rows(i)
                            Dim newRow As DataRow = Me.Dataset_Target.tblStructFormation.NewRow()
                            With row
                                ' Each copy takes the structure's ID and every other listed column
                                ' from the wellpath row.
                                newRow("Struct_ID") = STRIDWork
                                newRow("Name") = row("Name")
                                newRow("Top") = row("Top")
                                newRow("Bottom") = row("Bottom")
                                newRow("Pattern") = row("Pattern")
                                newRow("Description") = row("Description")
                                newRow("Dip_Angle") = row("Dip_Angle")
                                newRow("Dip_Direction") = row("Dip_Direction")
                                newRow("Depth_Type") = row("Depth_Type")
                                newRow("PointsData") = row("PointsData")
                                newRow("Lith_Type") = row("Lith_Type")
                                newRow("CasingSize") = row("CasingSize")
                                newRow("CasingOffset") = row("CasingOffset")
                            End With

                            Me.Dataset_Target.tblStructFormation.Rows.Add(newRow)

                        Next

                        ' One Update sends both the deletions and the inserts to the database.
                        Me.TblStructFormationTableAdapter.Update(Me.Dataset_Target.tblStructFormation)
                        MessageBox.Show("Successfully copied lithology from this curve to structure.", "Copy Lithology To Structure", MessageBoxButtons.OK, MessageBoxIcon.Information)


                    End If

                Case "mnuWorkCasing"

                    CurContextCurve = -1
                    ShowCasingForm(False)

                Case "mnuWorkJob"
                    CurContextCurve = -1
                    ShowJobForm()

            End Select

        Catch ex As Exception
            ' Any failure is logged, then shown with its stack trace under the clicked item's
            ' name.
            LogException(ex, "", "")
            MessageBox.Show("Error in " & sender.name.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in mnuNode_Click")
        Finally
            Call SetLogViewerTopMost(True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the interactive magnetics form for a curve and saves what the user settles on back to
    ''' the slot and the survinfo row.
    ''' </summary>
    Public Sub ShowMagneticFormForCurve(ByVal WellID As Integer)

        ' The security check runs before any data is read.
        LT_Viewer.CheckSecurity()

        Dim SlotID As Long = CurXSurveys(CStr(WellID)).SlotID
        ' When the slot is not cached, the project's slots are reloaded and the lookup is tried
        ' once more.
        Dim dr As DataRow = DataSet_Target.Slots.FindBySLOT_ID(SlotID)
        If dr Is Nothing Then
            SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
            dr = DataSet_Target.Slots.FindBySLOT_ID(SlotID) 'Reload
        End If

        With Geo
            .strMagneticsFile = strMagFile
            .strBGGM = strBGGM
            .strHDGM = strHDGM
            ' Any nonzero NorthRef turns the project reference on.
            .ProjectReference = If(CurProject.NorthRef = 0, False, True)
            .Grid_Easting_X = dr("Easting")
            .Grid_Northing_Y = dr("Northing")

            If LENUNIT Then
                ' Feet output uses the US survey foot, 3937/1200 ft per metre, so 100 m becomes
                ' 328.083.
                .Output_LinearConversion = 3.2808333333333333
                .Output_LinearUnit = "USFEET"
            Else
                .Output_LinearConversion = 1.0
                .Output_LinearUnit = "METERS"
            End If

            ' Latitude, longitude and convergence read below come from this geodetic step.
            .DoGeodeticCalculations(False)
        End With

        'load strMagTool
        Dim allItems() As String = CurProject.GeoMagnetics.Split("|"c)

        Dim curSurvey As XSurv = CurXSurveys(CStr(WellID))

        ' An empty MagDate defaults to today. Rows(0) is the well's survinfo row.
        SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
        SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, WellID)
        Dim MagDate As Date = IIf(Convert.IsDBNull(DataSet_Target.survinfo.Rows(0)("MagDate")), Today, DataSet_Target.survinfo.Rows(0)("MagDate"))

        With curSurvey

            Dim isMagManual As Boolean = False

            Dim MagExtra() As Double = Nothing
            ' Manual flag and extra values are read from the slot row, handed to the form, then
            ' stored again by SaveDataForMagnetic.
            GetDataForMagnetic(isMagManual, MagExtra, dr)


            Geo.ShowMagneticsForm(Geo, CurXSurveys(CStr(WellID)).MagDate, strMagFile, Geo.Input_DecLatitude, Geo.Input_DecLongitude, Geo.Convergence, .Magnetic_Declination, .BField, .MDip, _
                                  allItems(1), allItems(2), allItems(3), CurXSurveys(CStr(WellID)).Curvename, isMagManual, MagExtra)

            SaveDataForMagnetic(dr, isMagManual, MagExtra)

            ' Remembers the chosen magnetics file path for later sessions.
            SaveSetting(strAppName, "Magnetics", "strMagFile", strMagFile)
            My.Settings.Save()

            SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            ' The row is refilled before writing so the update starts from current database
            ' values.
            SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, WellID)
            Dim rowSurvey As DataRow = DataSet_Target.survinfo.Rows(0)


            rowSurvey("Lat") = Geo.Input_DecLatitude
            rowSurvey("MagDate") = CurXSurveys(CStr(WellID)).MagDate
            ' Values are stored as two-decimal text, e.g. a declination of 2.456 is written as
            ' "2.46".
            rowSurvey("Magnetic_Declination") = Format(curSurvey.Magnetic_Declination, "0.00")
            rowSurvey("BField") = Format(curSurvey.BField, "0.00")
            rowSurvey("MDip") = Format(curSurvey.MDip, "0.00")
            SurvinfoTableAdapter.Update(DataSet_Target.survinfo)

        End With
    End Sub

    ''' <summary>
    ''' Computes a curve's magnetics without the form, copies the results into its XSurv and saves
    ''' them to the slot and survinfo row.
    ''' </summary>
    Public Sub CalculateMagneticsForCurve(ByVal WellID As Integer)

        LT_Viewer.CheckSecurity()

        Dim SlotID As Long = CurXSurveys(CStr(WellID)).SlotID
        Dim dr As DataRow = DataSet_Target.Slots.FindBySLOT_ID(SlotID)
        If dr Is Nothing Then
            SlotsTableAdapter.FillByProjectID(DataSet_Target.Slots, CurProject.Project_ID)
            dr = DataSet_Target.Slots.FindBySLOT_ID(SlotID) 'Reload
        End If

        With Geo
            ' Same slot position and unit setup as the form routine, run before the magnetics
            ' calculation.
            .ProjectReference = If(CurProject.NorthRef = 0, False, True)
            .Grid_Easting_X = dr("Easting")
            .Grid_Northing_Y = dr("Northing")

            If LENUNIT Then
                .Output_LinearConversion = 3.2808333333333333
                .Output_LinearUnit = "USFEET"
            Else
                .Output_LinearConversion = 1.0
                .Output_LinearUnit = "METERS"
            End If

            .DoGeodeticCalculations(False)
        End With

        Dim curSurvey As XSurv = CurXSurveys(CStr(WellID))
        Dim mag As Geo_Hawk.clsGeoMag = Nothing
        With curSurvey
            Geo.strBGGM = strBGGM
            Geo.strHDGM = strHDGM

            Dim isMagManual As Boolean = False

            Dim MagExtra() As Double = Nothing
            GetDataForMagnetic(isMagManual, MagExtra, dr)

            ' Convergence is multiplied by DTR here, while the form routine passes it unscaled;
            ' mag receives the computed results.
            Geo.CalculateMagnetics(Geo, CurXSurveys(CStr(WellID)).MagDate, strMagFile, Geo.Input_DecLatitude, Geo.Input_DecLongitude, Geo.Convergence * DTR, .Magnetic_Declination, .BField, .MDip, mag, isMagManual, MagExtra)

            ' The XSurv is overwritten with the computed declination, field strength and dip, plus
            ' the manual flag.
            .Magnetic_Declination = mag.magDeclination
            .BField = mag.magFieldStrength
            .MDip = mag.MAGDIP
            .MagManual = isMagManual

            SaveDataForMagnetic(dr, isMagManual, MagExtra)

            ' Settings are saved, but unlike the form routine the magnetics file path is not
            ' written with SaveSetting.
            My.Settings.Save()

            SurvinfoTableAdapter.Connection.ConnectionString = ConnectString
            SurvinfoTableAdapter.FillByWellID(DataSet_Target.survinfo, WellID)
            Dim rowSurvey As DataRow = DataSet_Target.survinfo.Rows(0)

            ' Writes the same columns, formatted to two decimals, as the form routine.
            rowSurvey("Lat") = Geo.Input_DecLatitude
            rowSurvey("MagDate") = CurXSurveys(CStr(WellID)).MagDate
            rowSurvey("Magnetic_Declination") = Format(curSurvey.Magnetic_Declination, "0.00")
            rowSurvey("BField") = Format(curSurvey.BField, "0.00")
            rowSurvey("MDip") = Format(curSurvey.MDip, "0.00")
            SurvinfoTableAdapter.Update(DataSet_Target.survinfo)

        End With

    End Sub


#End Region

End Class
