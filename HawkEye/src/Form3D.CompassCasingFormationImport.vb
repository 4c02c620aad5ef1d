Imports HawkEye
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Friend WithEvents TblLithologyTableAdapter As Dataset_TargetTableAdapters.tblLithologyTableAdapter

    ''' <summary>
    ''' CompassDataset must be assigned before either import runs. Both imports add their rows to
    ''' its tables.
    ''' </summary>
    ''' <summary>
    ''' outCompassConv and convCompassLength multiply every imported depth. If either is 0,
    ''' formation depths become 0 and casing depths become minus the survey offset.
    ''' </summary>
    ''' <summary>
    ''' Returns -1 on missing tables or on error, otherwise the casing count minus one. The casing
    ''' rows of every survey slot up to countField are saved together.
    ''' </summary>
    Private Function COMPASSCasingsXML(ByVal countField As Integer) As Long
        'This function loads the COMPASS casing scheme into the casing table
        'Purpose is to read the XML data into the 3D
        'Gather the casing information on this row

        If countField = -1 Then Return -1
        If Not XMLDataset.Tables.Contains("CD_ASSEMBLY") Then Return -1
        If Not XMLDataset.Tables("CD_ASSEMBLY").Columns.Contains("assembly_size") Then Return -1

        ' CasingCount starts at -1 and counts every casing added across all surveys, so the result
        ' is rows minus one. -1 means either no casings or a failure.
        Dim CasingCount As Integer = -1
        Dim ExtraData As String = ""
        Dim Assem_ID As String = ""
        Dim scenario_id As String = ""
        Dim XMLDataRows As DataTable

        '4/17/2012
        'In the one JSON file we got, different data wasn't being used to match scenerios
        'Other data we received (from other customers) seemed to match the example data
        'Per a meeting on 4/16/2012 we decided we would use one method to match scenerio_ids
        'For now the code is three different samples and only one (scneario and WBID) is used
        'to match
        '4/13/2014
        'From a meeting on 4/7/14 we learned that we still have to deal with this situation.

        Try
            ' A countField below -1 skips the import, and the method returns -1 from CasingCount.
            If countField >= 0 Then

                TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
                TblWellPathCasingTableAdapter.ClearBeforeFill = True 'Always clear before filling

                XMLDataRows = XMLDataset.Tables("CD_ASSEMBLY")
                Dim CasingCases = XMLDataset.Tables("CD_CASE")

                TbkCASING1TableAdapter.Connection.ConnectionString = ConnectString
                TbkCASING1TableAdapter.ClearBeforeFill = True
                TbkCASING1TableAdapter.Fill(CompassDataset.tbkCASING1)
                ' With this sort, Casingrows(0) is the heaviest standard casing of the matched
                ' size.
                Dim sort As String = "Weight DESC"

                Dim Depth As Double = 0
                Dim CumulativeLength As Double = 0
                Dim TopOfHoleDepth As Double = 0
                Dim CasingSequence As Integer = -1

                ' The bounds are inclusive: slots 0 through countField are read. Slot 0 holds the
                ' survey name, and "~$" marks a slot to skip.
                For i = 0 To countField
                    If CompassSurvinfo(0, i) IsNot Nothing AndAlso CompassSurvinfo(0, i) <> "~$" Then

                        '4/11/2022 This isnt how you find row relationships 
                        '3/9/2022 In this example the scenerio actually matches the CASINGASSEMBLY survey_id
                        '4/4/2022 this issue can match by scenerio_id or case_id (see json) but are actually named wrong. The scenerio_Id links to the CASE_ID and the case_ID lists to the ASSEMEBLY_ID

                        Dim SurveyName = CompassSurvinfo(0, i)
                        CasingSequence = -1
                        Dim CaseID As String = CompassSurvinfo(2, i)
                        Dim WBID As String = CompassSurvinfo(3, i)
                        ' Slot 20 is matched against assembly_id to pick this survey's casings.
                        scenario_id = CompassSurvinfo(20, i) 'we use this to find the casing information
                        Dim AssemblyFilter As String = Nothing

                        ' Each assembly is paired with every CD_CASE row, and only the assembly
                        ' side is filtered, so each assembly is taken once below. An empty CD_CASE
                        ' yields no casings for any survey. A missing CD_CASE table gives Nothing
                        ' here, so the join throws and the method returns -1.
                        Dim cutOffArchive = XMLDataRows.AsEnumerable().
                        SelectMany(Function(rowXML) CasingCases.AsEnumerable(), Function(rowPR, rowCase) New With {rowPR, rowCase}).
                        Where(Function(a) a.rowPR("assembly_id").ToString().Equals(scenario_id))

                        'order by wellbore_assembly. Lower parent assemblies should have a higher number and be at the bottom
                        Dim cutOffArchivebyBase = cutOffArchive.OrderBy(Function(a) If(Convert.IsDBNull(a.rowPR("md_assembly_base")), 0, CDbl(a.rowPR("md_assembly_base")))).Select(Function(a) a.rowPR).Distinct() 'get back in datarow

                        Dim assemb As String = ""

                        For Each row In cutOffArchivebyBase
                            ' CasingCount runs across all surveys, while CasingSequence restarts
                            ' at each survey and decides which top-depth rule applies.
                            CasingCount += 1
                            CasingSequence += 1
                            Dim NewCell As DataRow 'wellpath_casing
                            NewCell = CompassDataset.tblWellPathCasing.NewRow 'We want to add the row to the Dataset, but we want to use NewCell so I can refer to the values entered easier
                            Assem_ID = CStr(row("assembly_id"))
                            With NewCell
                                .Item("Well_ID") = SurveyName
                                If Convert.IsDBNull(row("assembly_size")) Then
                                    .Item("Size") = "4"
                                    ' The default is written back into the source row, so the size
                                    ' comparisons and the Format call below see a number instead
                                    ' of DBNull.
                                    row("assembly_size") = "4" 'update the variable used in case logic using it later
                                Else
                                    .Item("Size") = ConvertToFraction(row("assembly_size"))
                                End If

                                'We then have to get the casingsize. 
                                Dim findCasing As String = "size = '" & .Item("Size") & "'"
                                Dim Casingrows As DataRow() = CompassDataset.tbkCASING1.Select(findCasing, sort)
                                If Casingrows.GetUpperBound(0) >= 0 Then
                                    .Item("Weight") = Casingrows(0).Item("Weight")
                                    .Item("ID") = Casingrows(0).Item("ID")
                                    .Item("OD") = Casingrows(0).Item("OD")
                                Else
                                    ' Only sizes below 4.5 or above 24.5 are replaced by a
                                    ' standard size. An unmatched size in between keeps its
                                    ' converted text with Weight, ID and OD unset, but still gets
                                    ' the Comment.
                                    If row("assembly_size") < 4.5 Then
                                        .Item("Size") = "4 1/2"
                                        .Item("Weight") = 9.5
                                        .Item("ID") = 4.09
                                        .Item("OD") = 5
                                    ElseIf row("assembly_size") > 24.5 Then
                                        .Item("Size") = "24 1/2"
                                        .Item("Weight") = 113
                                        .Item("ID") = 23.625
                                        .Item("OD") = 24.5
                                    End If
                                    Dim originalCasingSize As String
                                    ' Example: 3.5 becomes "3.50", giving the comment "GaldeRo
                                    ' converted 3.50 to 4 1/2 size".
                                    originalCasingSize = Format(row("assembly_size"), "0.00")
                                    .Item("Comment") = "GaldeRo converted " & originalCasingSize & " to " & .Item("Size") & " size"
                                End If

                                'Set depth..getting this to work was hard because expecting it and it requiring it was difficult
                                'Set_depth is required to get top_depth to work!!!
                                If Convert.IsDBNull(row("md_assembly_base")) Then
                                    Depth = 0
                                Else
                                    'get the JSON value and convert it to feet and to the surveys "base case" this also handles the rebase issue
                                    Depth = (row("md_assembly_base") * outCompassConv * convCompassLength) - CompassSurvinfo(9, i)
                                End If
                                .Item("Set Depth") = Depth
                                ' Casings are chained: the first casing of a survey takes its top
                                ' from slot 19 (0 if empty), and each later casing starts at the
                                ' previous casing's set depth. This relies on the ascending
                                ' md_assembly_base sort above.
                                If CasingSequence = 0 Then
                                    .Item("Top Depth") = IIf(Convert.IsDBNull(CompassSurvinfo(19, i)) OrElse CompassSurvinfo(19, i) Is Nothing, 0, CompassSurvinfo(19, i))
                                Else
                                    .Item("Top Depth") = TopOfHoleDepth
                                End If
                                TopOfHoleDepth = .Item("Set Depth")

                                .Item("Depth_Flag") = 0
                                ' Int(16777216 * Rnd()) + 1 gives a colour value from 1 to
                                ' 16777216.
                                .Item("Color") = CInt(Int((16777216 * Rnd()) + 1))
                                .Item("assembly_id") = row("assembly_id")
                                ExtraData = " "
                                .Item("extra_data") = ExtraData '10/23/2018 ConvertCasingInformation was wrong when parsing the old stuff
                            End With
                            ' Rows collect in memory for all surveys and are written by one Update
                            ' after the loop. A failure before that saves nothing from this call.
                            CompassDataset.tblWellPathCasing.Rows.Add(NewCell)

                        Next
                    End If 'CompassSurvinfo(0,i) isnot nothing
                Next i '1/24/2013 Replaced the if/else with this, it made more sense
                TblWellPathCasingTableAdapter.Update(CompassDataset.tblWellPathCasing)
            End If
            Return CasingCount
        Catch ex As Exception
            LogException(ex, "", "")
            ' Failures are always logged, but the message box appears only in DebugMode. The
            ' formation import always shows its message.
            If DebugMode Then MessageBox.Show("scenario_id = " & scenario_id & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in COMPASSCasingsXML")
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 on success whatever the row count, and -1 on missing tables or on error. Formation
    ''' rows are saved once after all surveys. Missing lithologies are saved, and their images
    ''' copied, as they are found.
    ''' </summary>
    Private Function COMPASSFormationXML(ByVal countField As Integer) As Long
        'This function loads the COMPASS formation into the formation table
        'Purpose is to read the XML data into the 3D
        '4/13/2014 We have to code for a failure to match the scenario id (now case_id)

        If countField = -1 Then Return -1
        If Not XMLDataset.Tables.Contains("CD_WELLBORE_FORMATION") Then Return -1

        ' i is declared outside the loop so the error message can show the failing survey slot. -1
        ' means the failure came before the loop.
        Dim i As Integer = -1
        Dim LithoHasInfo As Boolean = XMLDataset.Tables.Contains("CD_LITHOLOGY_CLASS") And XMLDataset.Tables("CD_WELLBORE_FORMATION").Columns.Contains("lithology_id")
        Dim sequence As Integer = 0
        Dim WBID As String = ""
        Dim scenario_id As String

        Dim XMLFormation As System.Data.DataTable 'This is the formation datatable (JSON file)

        Dim x As String
        Try
            TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
            SurvinfoTableAdapter.ClearBeforeFill = True

            TblLithologyTableAdapter.Connection.ConnectionString = ConnectString
            TblLithologyTableAdapter.ClearBeforeFill = True

            'Again, what are we trying to match here?... Scenerio ID
            '4/10/2013 Added default formations so when you use the COMPASS importer you have something to display instead of just a hole

            Dim WBFormations As DataTable = DataSet_Target.tblLithology.Clone
            ' The default lithology rows serve as templates for any lithology missing from the
            ' database.
            GetDefaultFormations(WBFormations)

            If countField >= 0 Then

                XMLFormation = XMLDataset.Tables("CD_WELLBORE_FORMATION")
                Dim XMLLithology As DataTable = XMLDataset.Tables("CD_LITHOLOGY_CLASS")
                Dim XMLDataRows As DataTable = XMLDataset.Tables("CD_SCENARIO_FORMATION_LINK")

                Dim HasDipAngle As Boolean = XMLFormation.Columns.Contains("dip_angle")
                Dim HasDipDirection As Boolean = XMLFormation.Columns.Contains("dip_direction")

                Dim TopOfHoleDepth As Double
                For i = 0 To countField
                    ' An empty slot is skipped, as in the casing import.
                    If CompassSurvinfo(0, i) IsNot Nothing AndAlso CompassSurvinfo(0, i) <> "~$" Then
                        Dim FormationCount As Integer = -1
                        ' Both the Top chain and the formation position restart for each survey.
                        TopOfHoleDepth = 0

                        x = CompassSurvinfo(3, i) 'wellbore name
                        Dim Struct_ID As String = CompassSurvinfo(20, i) 'lithology name
                        scenario_id = Nothing

                        If LithoHasInfo = True Then

                            ' Each survey slot gets the formations of its own scenario, matched as
                            ' below through shared scenario ids. Formation rows with a null id, or
                            ' with no matching lithology class, are dropped.
                            Dim cutOffArchive = XMLFormation.AsEnumerable().
                               SelectMany(Function(WB) XMLLithology.AsEnumerable(), Function(WB, LT) New With {WB, LT}).
                               Where(Function(a) a.WB("sce_record_id").ToString().Equals(Struct_ID) AndAlso
                                    Not a.WB.IsNull("lithology_id") AndAlso
                                    Not a.WB.IsNull("wellbore_formation_id") AndAlso
                                    Not a.LT.IsNull("lithology_id") AndAlso
                                    a.WB("lithology_id") = a.LT("lithology_id"))

                            Dim cutOffArchivebyBase = cutOffArchive.OrderBy(Function(a) Convert.ToDouble(a.WB("sequence_no"))).
                                Select(Function(a) New With {a.WB, .lithology = a.LT("lithology"), .attachment_journal_id = a.LT("attachment_journal_id")})

                            For Each dRow In cutOffArchivebyBase
                                FormationCount += 1
                                Dim lithology As String
                                If LithoHasInfo = True Then
                                    ' CStr throws on a DBNull lithology. An empty name falls back
                                    ' to arrFormations by position, and positions at or past its
                                    ' upper bound get "DEFAULT".
                                    lithology = CStr(dRow.lithology).ToUpper 'Capitalize the lithology.
                                    '4/4/2022 if we fail the lithology, find it based on an Eucledian standard with the prefix of Formation
                                    'I am not sure what lithology table you should put it in though. TBD as of 4/4/2022
                                    If lithology <> "" Then

                                    Else

                                        'Match the arrayed value to the survinfo value. 
                                        'we are building the arrayed value from the lithology so the dipangle is already accounted for
                                        If FormationCount < arrFormations.GetUpperBound(0) Then
                                            lithology = arrFormations(FormationCount)
                                        Else
                                            lithology = "DEFAULT" 'reset it back to the default
                                        End If
                                    End If
                                Else

                                    'Match the arrayed value to the survinfo value. 
                                    'we are building the arrayed value from the lithology so the dipangle is already accounted for
                                    If FormationCount < arrFormations.GetUpperBound(0) Then
                                        lithology = arrFormations(FormationCount)
                                    Else
                                        lithology = "DEFAULT" 'reset it back to the default
                                    End If
                                End If

                                Dim NewCell As DataRow
                                NewCell = CompassDataset.tblWellpathFormation.NewRow

                                'This is the tvd subsea
                                'we are screwing up the tvd actual because we aren't converting the cs measured depth
                                'compass measured depth should be inside the inclination log file
                                'all of the cs values are just from the  compass file
                                'tvd actual = tvd - abs(cs) - survey_datum
                                'now we have to get the prognosed value instead of the survey value
                                'tvd_subsea = tvd actual - tvd actual reference
                                Dim tvd_subsea As Double

                                ' Unlike casing depths, no survey offset is subtracted here. A
                                ' DBNull tvd puts the bottom at 0.
                                If Convert.IsDBNull(dRow.WB("prognosed_tvd")) Then
                                    tvd_subsea = 0
                                Else
                                    'tvd subsea = tvd subsea actual - CS - survey datum
                                    tvd_subsea = dRow.WB("prognosed_tvd") * outCompassConv * convCompassLength
                                End If

                                NewCell.Item("Struct_ID") = CompassSurvinfo(0, i)
                                NewCell.Item("Name") = dRow.WB("formation_name")
                                NewCell.Item("Description") = dRow.WB("formation_name")
                                'when we go to the next sequence number we want to start the next formation where the last one finished

                                'We have to start not at 0 but at cs value of the formation -100
                                If FormationCount = 0 Then
                                    NewCell.Item("Top") = tvd_subsea - 100
                                Else
                                    NewCell.Item("Top") = TopOfHoleDepth
                                End If
                                NewCell.Item("Bottom") = tvd_subsea
                                TopOfHoleDepth = NewCell.Item("Bottom")
                                NewCell.Item("Pattern") = lithology

                                ' Column names match case-insensitively, so "dip_angle" and
                                ' "Dip_Angle" name the same column. A missing column or a DBNull
                                ' dip stores 0.
                                If Not HasDipAngle Then
                                    NewCell.Item("Dip_Angle") = 0
                                Else
                                    If Convert.IsDBNull(dRow.WB("Dip_Angle")) Then
                                        NewCell.Item("Dip_Angle") = 0
                                    Else
                                        NewCell.Item("Dip_Angle") = dRow.WB("Dip_Angle")
                                    End If
                                End If
                                If Not HasDipDirection Then
                                    NewCell.Item("Dip_Direction") = 0
                                Else
                                    If Convert.IsDBNull(dRow.WB("Dip_Direction")) Then
                                        NewCell.Item("Dip_Direction") = 0
                                    Else
                                        NewCell.Item("Dip_Direction") = dRow.WB("dip_direction")
                                    End If
                                End If
                                NewCell.Item("Depth_Type") = 0
                                NewCell.Item("Lith_Type") = "Euclidian"

                                '4/13/2014 We need to make sure we have a lithology entry that matches the image we are looking for
                                '5/11/2017 If the lithology is in the table, we could take information from the table and add it into our own database
                                '12/16/2021 Add the default formation if this lithology doesn't exist
                                'This piece of code adds a formation if iti s missing.
                                '4/4/2022 if this isn't good logic then the ability to map could be here
                                'So lets map a missing lithology in the 3D

                                CompassDataset.tblWellpathFormation.Rows.Add(NewCell)

                                ' ClearBeforeFill is True, so this fill replaces tblLithology with
                                ' only the rows for this family and name. A count of 0 therefore
                                ' means this exact lithology is missing. The Update below writes
                                ' only the one added row.
                                TblLithologyTableAdapter.FillByFamilyAndLithologyName(CompassDataset.tblLithology, LithFamily, lithology)
                                If CompassDataset.tblLithology.Rows.Count < 1 Then
                                    'Add in missing lithology 
                                    'First get the data from the default dataset
                                    'The row number is the formation count number
                                    'since we expanded the lithology datatable we must drop the last row
                                    Dim dtRows As Object()
                                    ' The default row is picked by formation position, and
                                    ' positions past the end reuse the last default row. Example:
                                    ' with 5 defaults, formation 2 uses row 2 and formation 7 uses
                                    ' row 4. An empty default table makes Rows(-1) throw.
                                    If FormationCount < WBFormations.Rows.Count - 1 Then
                                        dtRows = WBFormations.Rows(FormationCount).ItemArray
                                    Else
                                        dtRows = WBFormations.Rows(WBFormations.Rows.Count - 1).ItemArray
                                    End If

                                    Dim newLithologyCell As DataRow
                                    newLithologyCell = CompassDataset.tblLithology.NewRow
                                    Dim lNullFlag = False
                                    ' The whole template row is copied, then name, family and
                                    ' image are overwritten. dtRows(1) and dtRows(4) are read by
                                    ' position, so they depend on the tblLithology column order.
                                    ' WBFormations is a clone of that table.
                                    newLithologyCell.ItemArray = dtRows

                                    'make sure the tablename is changed to the lithology name we are looking for
                                    'make sure the family is also mapped to the right lithology family
                                    newLithologyCell("LithologyName") = lithology

                                    '5/15/2017 Many sends with many family types were made
                                    'that is unsupportable so make the family types match the same type.
                                    newLithologyCell("Family") = LithFamily
                                    newLithologyCell("ImageFile") = dtRows(4) 'because of the desire to adjust the imagefiles that make up the lithologies the syntax now requires the new column and a reference

                                    CompassDataset.tblLithology.Rows.Add(newLithologyCell)
                                    TblLithologyTableAdapter.Update(CompassDataset.tblLithology)

                                    Dim strImageFileLibrary As String = CStr(dtRows(1)) 'source file name
                                    Dim strSourceLithImage As String = LithFolderPath & dtRows(1) & ".bmp" 'addup the source path with the file to upload
                                    ' Example: LithFolderPath "C:\Lith\", lithology "SHALE",
                                    ' family "F1" gives "C:\Lith\SHALE_F1.bmp". LithFolderPath is
                                    ' concatenated directly, so it must end with its separator to
                                    ' act as a folder.
                                    Dim strDestLithImage As String = LithFolderPath + lithology + "_" + LithFamily + ".bmp" 'compose destination for the downloaded image name ; this = "lithologyname  _  lithology family" + ".bmp"

                                    ' Lithology names come from the import data, so the composed
                                    ' destination could point outside LithFolderPath. When it
                                    ' would, the copy is skipped without an error, but the
                                    ' lithology row saved just above stays in the database.
                                    If StaysInLithFolder(LithFolderPath, strDestLithImage) Then
                                        ' A missing source image throws, and the method returns
                                        ' -1. Lithology rows already written by the Update calls
                                        ' stay saved. The formation rows are not saved, because
                                        ' the Update after the loop is never reached.
                                        My.Computer.FileSystem.CopyFile(strSourceLithImage, strDestLithImage, True) 'copy, overwriting if exists!
                                    End If
                                End If
                            Next dRow
                        Else
                            'the file contained cut off soley without any lithology connection, solely using the lothology in the wellpath_formation table

                            Dim cutOffArchive = XMLFormation.AsEnumerable().
                                SelectMany(Function(WB) XMLDataRows.AsEnumerable(), Function(WB, SC) New With {WB, SC}).
                                Where(Function(a) a.WB("sce_record_id").ToString().Equals(Struct_ID)) 'match through shared scenerio ids


                            'instead of selecting the whole row, lets select just the 1 reference record in the "from"" table, once for all the link rows it is paired with
                            Dim cutOffArchivebyBase As IEnumerable(Of DataRow) = cutOffArchive.OrderBy(Function(a) Convert.ToDouble(a.WB("sequence_no"))).Select(Function(a) a.WB).Distinct()

                            For Each row In cutOffArchivebyBase
                                '10/6/2018  These components must match or it doesn't pass the select. This should apply to all of them
                                If CompassSurvinfo(0, i) Is Nothing Then
                                    Continue For
                                End If

                                FormationCount += 1

                                Dim lithology As String
                                If LithoHasInfo = True Then
                                    lithology = CStr(row("lithology"))
                                    '4/4/2022 if we fail the lithology, find it based on an Eucledian standard with the prefix of Formation
                                    'I am not sure what lithology table you should put it in though. TBD as of 4/4/2022
                                Else
                                    'Match the arrayed value to the survinfo value. 
                                    'we are building the arrayed value from the lithology so the dipangle is already accounted for
                                    If FormationCount < arrFormations.GetUpperBound(0) Then
                                        lithology = arrFormations(FormationCount)
                                    Else
                                        lithology = "DEFAULT" 'reset it back to the default
                                    End If
                                End If

                                Dim NewCell As DataRow
                                NewCell = CompassDataset.tblWellpathFormation.NewRow

                                'This is the tvd subsea
                                'we are screwing up the tvd actual because we aren't converting the cs measured depth
                                'compass measured depth should be inside the inclination log file
                                'all of the cs values are just from the  compass file
                                'tvd actual = tvd - abs(cs) - survey_datum
                                'now we have to get the prognosed value instead of the survey value
                                'tvd_subsea = tvd actual - tvd actual reference
                                Dim tvd_subsea As Double

                                If Convert.IsDBNull(row.Item("prognosed_tvd")) Then
                                    tvd_subsea = 0
                                Else
                                    'tvd subsea = tvd subsea actual - CS - survey datum
                                    tvd_subsea = row.Item("prognosed_tvd") * outCompassConv * convCompassLength
                                End If

                                Dim stopperID As String
                                If i = 37 Then '4/4/2022 Scenerio 100181 for cse 2000107 shows the problem with the case id not showing up in JSON
                                    stopperID = ""
                                End If

                                NewCell.Item("Struct_ID") = CompassSurvinfo(0, i)
                                NewCell.Item("Name") = row.Item("formation_name")
                                NewCell.Item("Description") = row.Item("formation_name")
                                'when we go to the next sequence_no we want to start the next formation where the last one finished

                                'We have to start not at 0 but at cs value of the formation -100
                                If FormationCount = 0 Then
                                    NewCell.Item("Top") = tvd_subsea - 100
                                Else
                                    NewCell.Item("Top") = TopOfHoleDepth
                                End If
                                NewCell.Item("Bottom") = tvd_subsea
                                TopOfHoleDepth = NewCell.Item("Bottom")
                                NewCell.Item("Pattern") = lithology

                                If Not HasDipAngle Then
                                    NewCell.Item("Dip_Angle") = 0
                                Else
                                    If Convert.IsDBNull(row.Item("Dip_Angle")) Then
                                        NewCell.Item("Dip_Angle") = 0
                                    Else
                                        NewCell.Item("Dip_Angle") = row.Item("Dip_Angle")
                                    End If
                                End If
                                If Not HasDipDirection Then
                                    NewCell.Item("Dip_Direction") = 0
                                Else
                                    If Convert.IsDBNull(row.Item("Dip_Direction")) Then
                                        NewCell.Item("Dip_Direction") = 0
                                    Else
                                        NewCell.Item("Dip_Direction") = row.Item("dip_direction")
                                    End If
                                End If
                                NewCell.Item("Depth_Type") = 0
                                NewCell.Item("Lith_Type") = "Euclidian"

                                CompassDataset.tblWellpathFormation.Rows.Add(NewCell)


                                '4/13/2014 We need to make sure we have a lithology entry that matches the image we are looking for
                                '5/11/2017 If the lithology is in the table, we could take information from the table and add it into our own database
                                '12/16/2021 Add the default formation if this lithology doesn't exist
                                'This piece of code adds a formation if iti s missing.
                                '4/4/2022 if this isn't good logic then the ability to map could be here
                                TblLithologyTableAdapter.FillByFamilyAndLithologyName(CompassDataset.tblLithology, LithFamily, lithology)
                                If CompassDataset.tblLithology.Rows.Count < 1 Then
                                    'Add in missing lithology 
                                    'First get the data from the default dataset
                                    'The row number is the formation count number
                                    'since we expanded the lithology datatable we must drop the last row
                                    Dim dtRows As Object()
                                    If FormationCount < WBFormations.Rows.Count - 1 Then
                                        dtRows = WBFormations.Rows(FormationCount).ItemArray
                                    Else
                                        dtRows = WBFormations.Rows(WBFormations.Rows.Count - 1).ItemArray
                                    End If

                                    Dim newLithologyCell As DataRow
                                    newLithologyCell = CompassDataset.tblLithology.NewRow
                                    Dim lNullFlag = False
                                    newLithologyCell.ItemArray = dtRows

                                    'make sure the tablename is changed to the lithology name we are looking for
                                    'make sure the family is also mapped to the right lithology family
                                    newLithologyCell("LithologyName") = lithology
                                    newLithologyCell("Family") = LithFamily
                                    newLithologyCell("ImageFile") = dtRows(4) 'because of the desire to adjust the imagefiles that make up the lithologies the syntax now requires the new column and a reference

                                    CompassDataset.tblLithology.Rows.Add(newLithologyCell)
                                    TblLithologyTableAdapter.Update(CompassDataset.tblLithology)

                                    Dim strImageFileLibrary As String = CStr(dtRows(1)) 'source file name
                                    Dim strSourceLithImage As String = LithFolderPath & dtRows(1) & ".bmp" 'addup the source path with the file to upload
                                    Dim strDestLithImage As String = LithFolderPath + lithology + "_" + LithFamily + ".bmp" 'compose destination for the downloaded image name ; this = "lithologyname  _  lithology family" + ".bmp"

                                    If StaysInLithFolder(LithFolderPath, strDestLithImage) Then
                                        My.Computer.FileSystem.CopyFile(strSourceLithImage, strDestLithImage, True) 'copy, overwriting if exists!
                                    End If
                                End If
                            Next row
                        End If

                    End If
                Next i '1/24/2013 Replaced the if/else with this, it made more sense
                ' Formation rows from all surveys are written in one Update.
                If CompassDataset.tblWellpathFormation.Rows.Count > 0 Then TblWellpathFormationTableAdapter.Update(CompassDataset.tblWellpathFormation)
            End If

            Return 0
        Catch ex As Exception
            LogException(ex, "", "")
            ' The error box appears whether or not DebugMode is set.
            MessageBox.Show("i = " & i & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in COMPASSFormationXML")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when filePath resolves to the same folder as names built from
    ''' folderPrefix. The prefix is completed with "_.bmp" because it may end in a partial file
    ''' name: "C:\Lith\pre" resolves to folder "C:\Lith". Folders are compared ordinal and
    ''' case-insensitive. GetFullPath throws on malformed paths, and the caller's Catch handles
    ''' that.
    ''' </summary>
    Private Shared Function StaysInLithFolder(ByVal folderPrefix As String, ByVal filePath As String) As Boolean
        'The file must land in the same folder that names composed from the prefix land in
        Dim folder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(folderPrefix & "_.bmp"))
        Dim target As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(filePath))
        Return String.Equals(folder, target, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
