' Turns survey headers from a loaded Compass XML dataset into survinfo rows in the project
' database, then copies the resulting elevations onto the project's slots.
' CompassDefinitiveSurvInfoXML reads XMLDataset, CompassSlots and CompasstblProjects, so those
' must be filled before it runs. It groups survey program rows per well path and picks the header
' with the highest sequence number. It then matches each well path to a slot, builds or overwrites
' its survinfo row, and fills the shared CompassSurvinfo array (one column per well path) for
' later import steps. GetZoneName looks up a grid system name in a separate local database.
Imports System.ComponentModel.Design
Imports GemBox.Spreadsheet
Imports GemBox.Spreadsheet.WinFormsUtilities
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Deployment
Imports System.Resources
Imports System.Drawing.Imaging

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only to clear out the stored surveys of a well path that is being re-imported over an
    ''' existing survinfo row.
    ''' </summary>
    Friend WithEvents SURVEYSTableAdapter As HawkEye.Dataset_TargetTableAdapters.SURVEYSTableAdapter

    ''' <summary>
    ''' Holds the survinfo, SURVEYS and Slots tables that the adapters fill and save; the same
    ''' tables are refilled for each well path and project.
    ''' </summary>
    Dim CompassDataset As Dataset_Target

    ''' <summary>
    ''' Written into the Lat column of every survinfo row built here.
    ''' </summary>
    Public Const MDLSCurv As Integer = 28

    Public FNLFSL As Double
    Public FELFWL As Double

    ''' <summary>
    ''' countField is the highest column index used in CompassSlots, and -1 means there is nothing
    ''' to import. OutArr(0) of 5 or more lets an existing row with the same combined key be
    ''' overwritten. Returns the highest CompassSurvinfo column filled, or -1 when no well paths are
    ''' found or an error occurs.
    ''' </summary>
    Private Function CompassDefinitiveSurvInfoXML(ByVal countField As Integer, ByVal OutArr As String()) As Long
        'extracting survinfo from xml

        If countField = -1 Then Return -1

        ' Counts the grouped well paths, so it ends as the last column index of CompassSurvinfo
        ' that was written.
        Dim a As Integer = -1
        Dim WBname As String = ""
        Dim ScenarioName As String = ""
        Dim TheWell_Combined_Name As String = ""
        Try
            survinfoTableAdapter.Connection.ConnectionString = ConnectString
            ' Each Fill empties survinfo first, so each well path's row is saved before the
            ' next well path's lookup.
            survinfoTableAdapter.ClearBeforeFill = True

            ' The guard above already returned for -1, so this block runs on every other call.
            If countField >= 0 Then
                Dim WellPlanTable As DataTable = XMLDataset.Tables("CD_SURVEY_PROGRAM")
                ' One group per well, wellbore and definitive header. For example, rows with
                ' sequence_no 1 and 3 under the same three ids give a single group whose Max is 3.
                Dim wpQuery = From rowPR In WellPlanTable
                              Group By well_id = rowPR.Item("well_id"), wellbore_id = rowPR.Item("wellbore_id"), def_survey_header_id = rowPR.Item("def_survey_header_id")
                              Into Max(CDbl(rowPR.Item("sequence_no")))

                Dim strWellIDCombined As String = ""
                For Each wp In wpQuery

                    a = a + 1
                    CompassSurvinfo(2, a) = wp.well_id
                    CompassSurvinfo(3, a) = wp.wellbore_id
                    CompassSurvinfo(13, a) = wp.def_survey_header_id
                    CompassSurvinfo(17, a) = wp.Max
                Next

                Dim wpReader As EnumerableRowCollection(Of DataRow)
                For i = 0 To a
                    Dim TempWellID As String = CompassSurvinfo(2, i)
                    Dim TempWellBoreID As String = CompassSurvinfo(3, i)
                    Dim TempDefSurveyHeaderID As String = CompassSurvinfo(13, i)
                    ' The maximum is read back as an Integer, so it must be a whole number for the
                    ' equality test below to find its row.
                    Dim TempSequenceNumber As Integer = CompassSurvinfo(17, i)

                    ' Finds the program row holding that highest sequence number to get its
                    ' survey_header_id. If several rows match, the last one read wins.
                    wpReader = From rowPR In WellPlanTable
                               Where rowPR.Item("well_id") = TempWellID AndAlso
                                     rowPR.Item("wellbore_id") = TempWellBoreID AndAlso
                                     rowPR.Item("def_survey_header_id") = TempDefSurveyHeaderID AndAlso
                                     rowPR.Item("sequence_no") = TempSequenceNumber
                               Select rowPR

                    For Each nameRow In wpReader
                        CompassSurvinfo(4, i) = nameRow.Item("survey_header_id")
                    Next
                Next


                Dim wellBoreQuery As DataTable = XMLDataset.Tables("CD_SURVEY_HEADER")

                Dim Wellboretable As DataTable = XMLDataset.Tables("CD_Wellbore")
                Dim VerticalSectionTable As DataTable = XMLDataset.Tables("CD_Vertical_Section")
                Dim ScenarioTable As DataTable = XMLDataset.Tables("CD_Scenario")
                Dim DatumTable As DataTable = XMLDataset.Tables("CD_Datum")

                For i = 0 To a
                    Dim TempSlot As Integer = -1
                    ' Takes the first slot whose column 2 equals the well id. With no match,
                    ' TempSlot stays -1, no row is built and the well path is marked "~$" further
                    ' down.
                    For j = 0 To CompassSlots.GetUpperBound(1)
                        If CompassSlots(2, j) = CompassSurvinfo(2, i) Then
                            TempSlot = j
                            Exit For
                        End If
                    Next

                    Dim surveyRow As DataRow = Nothing
                    Dim surveyexist As Boolean = False

                    Dim TempWellID As String = CompassSurvinfo(2, i)
                    Dim TempWellBoreID As String = CompassSurvinfo(3, i)
                    Dim TempSurvheaderID As String = CompassSurvinfo(4, i)
                    Dim TempDefSurveyHeaderID As String = CompassSurvinfo(13, i)
                    Dim TempSequenceNumber As Integer = CompassSurvinfo(17, i)

                    If TempSlot <> -1 Then

                        ' Joins wellbores to survey headers to get the wellbore name. Only the
                        ' first match is used, because of the Exit For at the end of this loop.
                        Dim wbQuery = From WT In Wellboretable, SH In wellBoreQuery
                                      Where WT.Item("well_id") = SH.Item("well_id") AndAlso
                                            WT.Item("wellbore_id") = SH.Item("wellbore_id") AndAlso
                                            SH.Item("survey_header_id") = TempSurvheaderID
                                      Select SH, wellbore_name = WT.Item("wellbore_name")


                        For Each rowQ In wbQuery
                            WBname = rowQ.wellbore_name

                            If OutArr(0) >= 5 Then
                                ' The combined key has the form
                                ' well_id|wellbore_id|survey_header_id|, for example "W1|B1|H1|",
                                ' and matches the key written to well_id_combined below.
                                survinfoTableAdapter.FillByWellIDCombined(CompassDataset.survinfo, rowQ.SH.Item("well_id") & "|" & rowQ.SH.Item("wellbore_id") & "|" & rowQ.SH.Item("survey_header_id") & "|")

                                If CompassDataset.survinfo.Rows.Count > 0 Then
                                    surveyRow = CompassDataset.survinfo.Rows(0)
                                    surveyexist = True
                                    'GET ALL SURVEYS
                                    SURVEYSTableAdapter.FillByWellID(CompassDataset.SURVEYS, surveyRow.Item("WELL_ID"))
                                    If CompassDataset.SURVEYS.Rows.Count > 0 Then
                                        ' Goes from the last index to the first, so the indexes
                                        ' still left stay valid even if a deletion removes a row.
                                        ' Update then sends the deletions to the database.
                                        For surveyIndex As Integer = CompassDataset.SURVEYS.Rows.Count - 1 To 0 Step (-1)
                                            CompassDataset.SURVEYS.Rows(surveyIndex).Delete()
                                        Next
                                        SURVEYSTableAdapter.Update(CompassDataset.SURVEYS)
                                    End If
                                    ' Its casings and formations are written again from the file too.
                                    ExecuteProjectSql("DELETE FROM tblWellPathCasing WHERE Well_ID = @f; DELETE FROM tblWellpathFormation WHERE Struct_ID = @f", surveyRow.Item("WELL_ID"))

                                Else
                                    surveyRow = CompassDataset.survinfo.NewRow()
                                    surveyexist = False

                                End If
                            Else
                                surveyRow = CompassDataset.survinfo.NewRow()
                                surveyexist = False
                            End If


                            With surveyRow
                                .Item("SLOT_ID") = CompassSlots(0, TempSlot)
                                .Item("JobNO") = " "
                                .Item("FEET/METERS") = OutCompassUnit
                                .Item("TIE_IN_NS") = 0
                                .Item("TIE_IN_EW") = 0
                                .Item("TIE_IN_TVD") = 0
                                .Item("EASTING") = CompassSlots(5, TempSlot)
                                .Item("NORTHING") = CompassSlots(6, TempSlot)
                                ' Int(16777216 * Rnd()) + 1 gives a random whole number from 1 to
                                ' 16777216.
                                .Item("AutoCadColor") = CInt(Int((16777216 * Rnd()) + 1))
                                .Item("LineType") = 0
                                .Item("DisplayFlags") = 0
                                .Item("Label_Flags") = 0
                                .Item("Magnetic_Declination") = 0
                                .Item("Method_of_Calculation") = 0
                                .Item("Subsea") = 0
                                If rowQ.SH.Item("phase") = "ACTUAL" Then
                                    .Item("SurveyType") = "SURVEY"
                                Else
                                    .Item("SurveyType") = "PROPOSAL"
                                End If

                                .Item("Label_Frequency") = 0
                                .Item("Ellipse_Flag") = 0
                                .Item("Casing_Flag") = 0

                                .Item("FNLFSL") = 0
                                .Item("FELFWL") = 0
                                .Item("NorthReference") = -1
                                .Item("Bfield") = 48000
                                .Item("Lat") = MDLSCurv
                                .Item("MDip") = 58
                                .Item("WellCopyID") = 0
                                .Item("MagDate") = Now
                                ' Kept outside the loop so the save step below can copy the key of
                                ' the well path just processed into column 1.
                                TheWell_Combined_Name = rowQ.SH.Item("well_id") & "|" & rowQ.SH.Item("wellbore_id") & "|" & rowQ.SH.Item("survey_header_id") & "|"
                                .Item("well_id_combined") = TheWell_Combined_Name
                                .Item("blnOffshore") = CompassSlots(7, TempSlot)
                                .Item("WaterDepth") = CompassSlots(8, TempSlot)
                                .Item("blnPlatform") = CompassSlots(9, TempSlot)
                                .Item("blnSubsea") = CompassSlots(10, TempSlot)
                                .Item("WellheadDepth") = CompassSlots(11, TempSlot)
                                ScenarioName = " "
                            End With
                            'save the tie-on depth for the corresponding well
                            If Convert.IsDBNull(rowQ.SH.Item("tie_on_depth")) = True Then
                                CompassSurvinfo(9, i) = 0
                            Else
                                CompassSurvinfo(9, i) = rowQ.SH.Item("tie_on_depth")
                            End If
                            Exit For
                        Next
                    End If

                    ' now looking for scenarios\datum if any *** replacing previous datums

                    If surveyRow IsNot Nothing Then

                        ' Placeholder name. If no scenario and datum pair is found, the name stays
                        ' "~$", the row is not saved and the well path is marked "~$" in column 0.
                        surveyRow.Item("Wellpath_NAME") = "~$"
                        ' Pairs each scenario of this well and wellbore with the datum of the same
                        ' survey program. Only the first pair is used.
                        Dim scenarioQuery = From SC In ScenarioTable, DA In DatumTable
                                            Where SC.Item("well_id") = TempWellID AndAlso SC.Item("wellbore_id") = TempWellBoreID _
                                                AndAlso SC.Item("well_id") = DA.Item("well_id") _
                                                AndAlso SC.Item("wellbore_id") = DA.Item("wellbore_id") _
                                                AndAlso SC.Item("survey_program_id") = DA.Item("survey_program_id")
                                            Select scenario_id = SC.Item("scenario_id"), scenario_name = SC.Item("name"), datum_id = DA.Item("datum_id"), datum_elevation = DA.Item("datum_elevation"), datum_name = DA.Item("datum_name")

                        For Each rowQw In scenarioQuery
                            ' The stored well path name is the wellbore name plus the scenario
                            ' name, for example "Main - Plan 1".
                            WBname = WBname & " - " & rowQw.scenario_name

                            With surveyRow

                                .Item("Wellpath_NAME") = WBname
                                'QUATTRO ELEVATION IN FEET
                                'CONVERSION TO HAE COMPENSATION TO ME SLOT GROUND ELEV
                                If CompassSlots(7, TempSlot) = -1 Then
                                    .Item("ELEVATION") = If(Convert.IsDBNull(rowQw.datum_elevation), 0, rowQw.datum_elevation) * outCompassConv * convCompassLength
                                Else
                                    .Item("ELEVATION") = (CDbl(If(Convert.IsDBNull(rowQw.datum_elevation), 0, rowQw.datum_elevation)) * outCompassConv * convCompassLength) - CompassSlots(8, TempSlot)
                                End If
                                ' Column 12 of the slot collects this elevation for the slot save
                                ' at the end. If several well paths share a slot, the last one
                                ' processed wins.
                                CompassSlots(12, TempSlot) = .Item("ELEVATION")
                                CompassSurvinfo(20, i) = rowQw.scenario_id
                                .Item("extradata_compass") = ScenarioName
                                'save the datum elevation for the corresponding well
                                If Convert.IsDBNull(rowQw.datum_elevation) = True Then
                                    CompassSurvinfo(18, i) = 0
                                Else
                                    ' Column 18 keeps the converted datum elevation, with no slot
                                    ' value subtracted.
                                    CompassSurvinfo(18, i) = rowQw.datum_elevation * outCompassConv * convCompassLength
                                End If
                            End With
                            Exit For
                        Next

                        surveyRow.Item("VSP") = 0


                        ' move it into a new table for saving once in one go...
                    End If

                    ' New rows are added to the table before Update. Existing rows were changed in
                    ' place and only need Update.
                    If surveyRow IsNot Nothing AndAlso surveyRow.Item("Wellpath_NAME") <> "~$" Then
                        If surveyexist = False Then
                            CompassDataset.survinfo.Rows.Add(surveyRow)
                        End If
                        survinfoTableAdapter.Update(CompassDataset.survinfo)
                        CompassSurvinfo(1, i) = TheWell_Combined_Name
                        CompassSurvinfo(16, i) = WBname
                    Else
                        ' "~$" in column 0 marks a well path that was not saved.
                        CompassSurvinfo(0, i) = "~$"
                    End If
                Next

                'update the table with proj
                survinfoTableAdapter.Update(CompassDataset.survinfo)

                ' For each project, reloads its survinfo rows and copies the database Well_ID of
                ' each saved well path into column 0, matched by the combined key in column 1.
                For projIndex = 0 To CompasstblProjects.GetUpperBound(1)
                    survinfoTableAdapter.FillByProjectID(CompassDataset.survinfo, CompasstblProjects(0, projIndex))
                    If CompassDataset.survinfo.Rows.Count > 0 Then
                        For wellindex = 0 To a
                            Dim localrows() As Dataset_Target.survinfoRow
                            ' The key goes into the filter text inside single quotes, so a quote
                            ' within an id changes the filter.
                            localrows = CompassDataset.survinfo.Select("well_id_combined = '" & CompassSurvinfo(1, wellindex) & "'")
                            If Not localrows Is Nothing Then
                                If localrows.GetUpperBound(0) >= 0 Then
                                    CompassSurvinfo(0, wellindex) = localrows(0).Item("Well_ID")
                                End If
                            End If
                        Next
                    End If

                Next

            End If

            'Save SLOTS (elevation from scenario and datum)

            For projIndex = 0 To CompasstblProjects.GetUpperBound(1)
                ' Writes each slot's collected elevation from column 12 to the matching Slots row.
                ' Slots that are not in the loaded project return Nothing and are skipped.
                SlotsTableAdapter.FillByProjectID(CompassDataset.Slots, CompasstblProjects(0, projIndex))
                If CompassDataset.Slots.Rows.Count > 0 Then
                    Dim rowSlot As Dataset_Target.SlotsRow
                    For slotIndex = 0 To countField
                        rowSlot = CompassDataset.Slots.FindBySLOT_ID(CompassSlots(0, slotIndex))
                        If rowSlot IsNot Nothing Then
                            rowSlot.Item("ELEVATION") = CompassSlots(12, slotIndex)
                        End If
                    Next
                    SlotsTableAdapter.Update(CompassDataset.Slots)
                End If

            Next

            Return a

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in COMPASSSurvInfoXML")
            End If

            ' Errors return the same -1 as "no well paths", after logging and, in debug mode,
            ' showing the message.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' ByRef: an id starting with "Romanian" is replaced in the caller's variable too. Returns the
    ''' System_Name of the matching TBKSYSTEM row, or "None" when no row matches or the lookup
    ''' fails.
    ''' </summary>
    Public Function GetZoneName(ByRef geo_zone_id As String) As String

        Dim sZone As String = "None"
        If geo_zone_id.StartsWith("Romanian") Then geo_zone_id = "Romanian Grid 1970"
        Dim comst As SqlCommand = Nothing
        Dim drL As SqlDataReader = Nothing
        Dim StrSelect As String

        ' The connection string is the local database prefix followed by the UTM database file
        ' path from settings.
        Dim conUTMHawkeye As New SqlConnection(strSQLLocalDB & My.Settings.UTM_HAWKEYEFilePath)
        Try
            OpenSQL_Connection(conUTMHawkeye)
            'GRID SYSTEM
            StrSelect = "SELECT * FROM TBKSYSTEM WHERE GEO_SYSTEMID = @GeoSystemID "
            comst = New SqlClient.SqlCommand(StrSelect, conUTMHawkeye)
            comst.Parameters.AddWithValue("@GeoSystemID", geo_zone_id)

            drL = comst.ExecuteReader

            ' Only the first matching row is read.
            If drL.HasRows = True Then
                drL.Read()
                sZone = drL("System_Name")
                Return sZone
            Else
                Return sZone
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.Source, "Error in GetZoneName")
            End If

            Return sZone
        Finally
            ' Runs on every path, including the early returns inside Try, so the connection is
            ' always closed.
            CloseSQL_Connection(conUTMHawkeye)
        End Try

    End Function

End Class
