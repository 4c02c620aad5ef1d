' Loads definitive survey stations from XMLDataset into one SurveyCollection per
' well`wellbore`header key. It then picks the keys whose trajectories come close to the reference
' well and writes their indices into strEnd as a comma-wrapped list such as ",0,1,5,". Before
' loading, a survey-program filter drops every scenario header in the PROTOTYPE phase. The public
' arrays are filled in step with arrList, so one index picks a header key, its well offsets, its
' tie-on values and its collection. Closeness is first judged by Proximity.getShortestDistance
' between segments against maxDist and, when UseMaxSP is set, further by Proximity.ScanAndCheckSP
' against maxSP.
Imports Surveys

Partial Public Class Form3D
    Inherits Form


    ''' <summary>
    ''' Header key "well`wellbore`header" for each loaded collection; its index matches the
    ''' collection's position in arrList.
    ''' </summary>
    Public arrDefHeader() As String
    ''' <summary>
    ''' Well-level east and north values taken from the matching arrWell entry, one per header
    ''' index; they stay 0 when no arrWell entry matches the well id.
    ''' </summary>
    Public arrEW() As Double
    Public arrNS() As Double
    ''' <summary>
    ''' Tie-on east and north: the offsets of the first kept station of each header, scaled by
    ''' outCompassConv times convCompassLength.
    ''' </summary>
    Public TieEW() As Double
    Public TieNS() As Double
    ''' <summary>
    ''' sequence_no of that first kept station, or 0 when it is null.
    ''' </summary>
    Public SequenceNo() As Integer
    Sub FilterEDMFileByDistance_SurveyCollection(maxDist As Double, maxSP As Double, UseMaxSP As Boolean)
        ' These four hold the key and sequence of the last station row read so the Catch message
        ' can name it; they stay "" and -1 if the failure comes before any row is read.
        Dim wellid As String = ""
        Dim wellboreid As String = ""
        Dim DefHeaderID As String = ""
        Dim sequence_no As Integer = -1
        Try
            GC.Collect()
            Dim startnow As Date = Now

            Dim PrototypeDefSurveyHeaderList As String = ""
            Try
                ' Each PROTOTYPE scenario adds "well`wellbore`header|" to the list; on any error
                ' the list is cleared, so no header is excluded.
                If XMLDataset.Tables.Contains("CD_SCENARIO") Then
                    Dim scenariotable As DataTable = XMLDataset.Tables("CD_SCENARIO")
                    Dim scenarioqueryResult = From rowPR In scenariotable Select rowPR
                    For Each rowPR In scenarioqueryResult
                        If Not IsDBNull(rowPR("phase")) Then
                            If rowPR("phase") = "PROTOTYPE" Then
                                PrototypeDefSurveyHeaderList = PrototypeDefSurveyHeaderList & rowPR("well_id") & "`" & rowPR("wellbore_id") & "`" & rowPR("def_survey_header_id") & "|"
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                Call LogException(ex, "", "")
                PrototypeDefSurveyHeaderList = ""
            End Try


            Dim surveyprogramtable As DataTable = XMLDataset.Tables("CD_SURVEY_PROGRAM")
            ' One group per distinct key of the survey program, carrying the highest sequence_no
            ' of that key.
            Dim surveyprogramlist = From rowPR In surveyprogramtable
                                    Group rowPR By well_id = rowPR("well_id"), wellbore_id = rowPR("wellbore_id"), def_survey_header_id = rowPR("def_survey_header_id") Into Max = Max(CDbl(rowPR("sequence_no")))
            ' There is room for every header of the survey program.
            Dim DefSurveyHeaderList(20, surveyprogramlist.Count - 1) As String
            ' indexweCounter counts kept headers; strWewb collects them as "key|" entries, which
            ' later decide which station rows are loaded.
            Dim indexweCounter As Integer = -1
            Dim strWewb As String = ""
            For Each rowPR In surveyprogramlist
                Dim weWBHstring As String = rowPR.well_id & "`" & rowPR.wellbore_id & "`" & rowPR.def_survey_header_id
                If PrototypeDefSurveyHeaderList <> "" Then
                    ' Wrapping both sides in "|" matches whole keys only, so "1`2`3" is not found
                    ' inside "11`2`3".
                    If Not ("|" & PrototypeDefSurveyHeaderList).Contains("|" & weWBHstring & "|") Then
                        indexweCounter = indexweCounter + 1
                        DefSurveyHeaderList(2, indexweCounter) = rowPR.well_id
                        DefSurveyHeaderList(3, indexweCounter) = rowPR.wellbore_id
                        DefSurveyHeaderList(13, indexweCounter) = rowPR.def_survey_header_id
                        DefSurveyHeaderList(17, indexweCounter) = rowPR.Max
                        strWewb = strWewb & weWBHstring & "|"
                    End If
                Else
                    ' With no prototype list every program header is kept.
                    indexweCounter = indexweCounter + 1
                    DefSurveyHeaderList(2, indexweCounter) = rowPR.well_id
                    DefSurveyHeaderList(3, indexweCounter) = rowPR.wellbore_id
                    DefSurveyHeaderList(13, indexweCounter) = rowPR.def_survey_header_id
                    DefSurveyHeaderList(17, indexweCounter) = rowPR.Max
                    strWewb = strWewb & weWBHstring & "|"
                End If
            Next

            startnow = Now
            Dim definitivesurveytable As DataTable = XMLDataset.Tables("CD_DEFINITIVE_SURVEY_STATION")
            Dim indexCounter As Integer = -1
            Dim countercheck As Integer = -1
            ' Arrays have room for one header per station row and are trimmed to indexCounter
            ' once all rows are read.
            ReDim arrDefHeader(definitivesurveytable.Rows.Count - 1)
            ReDim arrEW(definitivesurveytable.Rows.Count - 1)
            ReDim arrNS(definitivesurveytable.Rows.Count - 1)
            ReDim TieEW(definitivesurveytable.Rows.Count - 1)
            ReDim TieNS(definitivesurveytable.Rows.Count - 1)
            ReDim TieTVD(definitivesurveytable.Rows.Count - 1)
            ReDim SequenceNo(definitivesurveytable.Rows.Count - 1)
            Dim strCurrent As String = ""
            Dim lastStrCurrent As String = ""
            arrList = New List(Of SurveyCollection)
            Dim currentsurvey As SurveyCollection = Nothing
            ' Covariances scale with length squared, so they are multiplied by the square of the
            ' length factor; a factor of 2 gives 4.
            Dim annularcorrection As Double = Math.Pow((outCompassConv * convCompassLength), 2)
            ' Sorting by key, then by numeric sequence_no, makes each key's stations contiguous
            ' and in order, which the change-of-key test below relies on to build exactly one
            ' collection per key.
            Dim definitivesurveyqueryResult = From rowPR In definitivesurveytable
                                              Order By rowPR("well_id"), rowPR("wellbore_id"), rowPR("def_survey_header_id"), Convert.ToDouble(rowPR("sequence_no"))
                                              Select rowPR
            For Each rowPR In definitivesurveyqueryResult
                wellid = rowPR("well_id")
                wellboreid = rowPR("wellbore_id")
                DefHeaderID = rowPR("def_survey_header_id")
                sequence_no = rowPR("sequence_no")

                strCurrent = wellid & "`" & wellboreid & "`" & DefHeaderID
                ' Rows whose key is not in strWewb, or that lack an east, north or tvd value, add
                ' nothing.
                If ("|" & strWewb).Contains("|" & strCurrent & "|") = False Then
                ElseIf (IsDBNull(rowPR("offset_east")) OrElse IsDBNull(rowPR("offset_north"))) Or (IsDBNull(rowPR("tvd"))) Then
                    'ignore errors and put column control in another strCurrent condition
                Else
                    ' A new key closes the previous collection into arrList before a new one
                    ' starts, so arrList(i) and arrDefHeader(i) stay aligned.
                    If strCurrent <> lastStrCurrent Then
                        If lastStrCurrent <> "" Then
                            lastStrCurrent = ""
                            arrList.Add(currentsurvey)
                        End If
                        indexCounter = indexCounter + 1
                        countercheck = 0
                        currentsurvey = New SurveyCollection
                        arrDefHeader(indexCounter) = strCurrent
                        lastStrCurrent = strCurrent
                        ' arrWell entries are read as "wellid|EW|NS"; the first entry with a
                        ' matching well id supplies the offsets.
                        Dim indexWellCounter As Integer = arrWell.GetUpperBound(0)
                        For indx As Integer = 0 To indexWellCounter
                            Dim ana() As String = arrWell(indx).Split("|")
                            If ana(0) = wellid Then
                                arrEW(indexCounter) = ana(1)
                                arrNS(indexCounter) = ana(2)
                                Exit For
                            End If
                        Next
                    End If

                    ' countercheck is 0 only on the first kept station of a key, so the tie-on
                    ' values come from that station.
                    If countercheck = 0 Then
                        'get EW e NS TVD TieNS TieEW
                        If IsDBNull(rowPR("offset_east")) Then : TieEW(indexCounter) = 0 : Else : TieEW(indexCounter) = rowPR("offset_east") * outCompassConv * convCompassLength : End If
                        If IsDBNull(rowPR("offset_north")) Then : TieNS(indexCounter) = 0 : Else : TieNS(indexCounter) = rowPR("offset_north") * outCompassConv * convCompassLength : End If
                        If IsDBNull(rowPR("tvd")) Then : TieTVD(indexCounter) = 0 : Else : TieTVD(indexCounter) = rowPR("tvd") * outCompassConv * convCompassLength : End If
                        If IsDBNull(rowPR("sequence_no")) Then : SequenceNo(indexCounter) = 0 : Else : SequenceNo(indexCounter) = rowPR("sequence_no") : End If
                    End If
                    ' East and north are the station offsets scaled by both factors, plus the
                    ' well's arrEW or arrNS scaled by outCompassConv alone; null covariance terms
                    ' count as 0. With both factors 1, offset_east 10 and arrEW 500 give an east
                    ' value of 510.
                    currentsurvey.Add(New Surveys.Survey(rowPR("md") * outCompassConv * convCompassLength, rowPR("inclination"), rowPR("azimuth"), "", strEDMDefaultToolType, rowPR("offset_east") * outCompassConv * convCompassLength + arrEW(indexCounter) * outCompassConv, rowPR("offset_north") * outCompassConv * convCompassLength + arrNS(indexCounter) * outCompassConv, rowPR("tvd") * outCompassConv * convCompassLength, (IIf(IsDBNull(rowPR("covariance_yy")) = True, 0, rowPR("covariance_yy")) * annularcorrection), (IIf(IsDBNull(rowPR("covariance_xx")) = True, 0, rowPR("covariance_xx")) * annularcorrection), (IIf(IsDBNull(rowPR("covariance_zz")) = True, 0, rowPR("covariance_zz")) * annularcorrection), (IIf(IsDBNull(rowPR("covariance_xy")) = True, 0, rowPR("covariance_xy")) * annularcorrection), (IIf(IsDBNull(rowPR("covariance_yz")) = True, 0, rowPR("covariance_yz")) * annularcorrection), (IIf(IsDBNull(rowPR("covariance_xz")) = True, 0, rowPR("covariance_xz")) * annularcorrection)))
                    countercheck = countercheck + 1
                End If

            Next
            ' The last collection is never closed inside the loop, so it is added here; if no row
            ' was kept this adds Nothing and indexCounter stays -1, which trims every array to
            ' zero length.
            arrList.Add(currentsurvey)
            ReDim Preserve arrDefHeader(indexCounter)
            ReDim Preserve arrEW(indexCounter)
            ReDim Preserve arrNS(indexCounter)
            ReDim Preserve TieEW(indexCounter)
            ReDim Preserve TieNS(indexCounter)
            ReDim Preserve TieTVD(indexCounter)
            ReDim Preserve SequenceNo(indexCounter)

            ' passFirstStep lists, comma-wrapped, the indices of every header belonging to
            ' refWellID, e.g. ",0,1,".
            Dim passFirstStep As String = ","
            For indx As Integer = 0 To indexCounter
                If arrDefHeader(indx).StartsWith(refWellID & "`") Then
                    passFirstStep = passFirstStep & indx & ","
                End If
            Next

            Dim p1 As New Proximity.line
            Dim p2 As New Proximity.line

            Dim strEndTemp As String = ","
            Dim CompCounter As Integer = 0
            Dim check As Integer
            Dim checkNext As Integer
            Dim paramA As Double
            Dim paramB As Double

            ' Without a reference header there is nothing to compare against, so strEnd is left
            ' unchanged.
            If passFirstStep = "," Then : Exit Sub : Else : End If
            ' strEndTemp starts with the reference indices so they are never compared with
            ' themselves.
            strEndTemp = passFirstStep
            Dim passFirstStepArr() As String = passFirstStep.Trim(",").Split(",")

            For indx As Integer = 0 To passFirstStepArr.GetUpperBound(0)
                CompCounter = CInt(passFirstStepArr(indx))
                Dim currentFirstSurvey As SurveyCollection = arrList(CompCounter)
                check = currentFirstSurvey.Count - 1
                ' A collection needs two stations to form a segment; shorter ones are skipped.
                If check < 1 Then
                    'salta
                Else
                    For z = 0 To check - 1
                        ' Each segment maps NS to x, SubSea to y and EW to z; p2 uses the same
                        ' mapping, so the distance is taken in one frame.
                        With p1
                            .x1 = currentFirstSurvey.Item(z).NS
                            .y1 = currentFirstSurvey.Item(z).SubSea
                            .z1 = currentFirstSurvey.Item(z).EW

                            .x2 = currentFirstSurvey.Item(z + 1).NS
                            .y2 = currentFirstSurvey.Item(z + 1).SubSea
                            .z2 = currentFirstSurvey.Item(z + 1).EW
                        End With
                        For indy As Integer = 0 To arrDefHeader.GetUpperBound(0)
                            ' Headers already selected are not rescanned, so each offset is tested
                            ' only until its first close segment.
                            If strEndTemp.Contains("," & indy & ",") = False Then
                                Dim currentNextSurvey As SurveyCollection = arrList(indy)
                                checkNext = currentNextSurvey.Count - 1
                                For zc As Integer = 0 To checkNext - 1
                                    With p2
                                        .x1 = currentNextSurvey.Item(zc).NS
                                        .y1 = currentNextSurvey.Item(zc).SubSea
                                        .z1 = currentNextSurvey.Item(zc).EW

                                        .x2 = currentNextSurvey.Item(zc + 1).NS
                                        .y2 = currentNextSurvey.Item(zc + 1).SubSea
                                        .z2 = currentNextSurvey.Item(zc + 1).EW
                                    End With
                                    Dim distance = Proximity.getShortestDistance(p1, p2, paramA, paramB)
                                    ' The first offset segment closer than maxDist selects that
                                    ' header and also every other header of the same well, matched
                                    ' by the "well`" prefix; Exit For then leaves this header's
                                    ' segment loop.
                                    If distance < maxDist Then
                                        strEndTemp = strEndTemp & indy & ","
                                        Dim arrFoundWeWb() As String = arrDefHeader(indy).Split("`")
                                        Dim strfoundWell As String = arrFoundWeWb(0) & "`"
                                        Dim indexNextweCounter As Integer = arrDefHeader.GetUpperBound(0)
                                        For indy2 As Integer = 0 To indexNextweCounter
                                            If arrDefHeader(indy2).StartsWith(strfoundWell) Then
                                                If strEndTemp.Contains("," & indy2 & ",") = False Then
                                                    strEndTemp = strEndTemp & indy2 & ","
                                                End If
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    Next
                End If
            Next
            ' Without the SP check, the distance result, reference indices first, is the final
            ' list.
            If UseMaxSP = False Then
                strEnd = strEndTemp
                Exit Sub
            Else
                ' Removing the reference prefix leaves only the distance-selected offsets, e.g.
                ' ",0,1,5,7," becomes "5,7,".
                Dim strEndOnlyseconds As String = strEndTemp.Replace(passFirstStep, "")
                If strEndOnlyseconds.Trim = "" Then
                    ' If no offset passed the distance test, only the reference headers are
                    ' returned.
                    strEnd = passFirstStep
                    Exit Sub
                Else
                    Dim strEndOnlySecondsArr() As String = strEndOnlyseconds.Trim(",").Split(",")

                    ' strEnd restarts empty so it collects only offsets that also pass the
                    ' ScanAndCheckSP test.
                    strEnd = ","
                    For indx As Integer = 0 To passFirstStepArr.GetUpperBound(0)
                        CompCounter = CInt(passFirstStepArr(indx))
                        Dim currentFirstSurvey As SurveyCollection = arrList(CompCounter)
                        check = currentFirstSurvey.Count - 1
                        If check < 1 Then
                            'salta
                        Else
                            For indy As Integer = 0 To strEndOnlySecondsArr.GetUpperBound(0)
                                Dim indySecondCheck As Integer = CInt(strEndOnlySecondsArr(indy))
                                If strEnd.Contains("," & indySecondCheck & ",") = False Then
                                    Dim currentNextSurvey As SurveyCollection = arrList(indySecondCheck)
                                    ' The shared Proximity fields are set with the same
                                    ' collections and indices that are passed to the call.
                                    Proximity.CompSurvey = currentNextSurvey
                                    Proximity.RefSurvey = currentFirstSurvey
                                    Proximity.CompEMDInd = indySecondCheck
                                    Proximity.RefEDMInd = CompCounter
                                    Dim writeboolean As Boolean = Proximity.ScanAndCheckSP(currentFirstSurvey, currentNextSurvey, CompCounter, indySecondCheck, maxSP)
                                    If writeboolean = True Then
                                        ' As in the distance pass, an accepted offset brings in
                                        ' all headers of its well.
                                        strEnd = strEnd & indySecondCheck & ","
                                        Dim arrFoundWeWb() As String = arrDefHeader(indySecondCheck).Split("`")
                                        Dim strfoundWell As String = arrFoundWeWb(0) & "`"
                                        Dim indexNextweCounter As Integer = arrDefHeader.GetUpperBound(0)
                                        For indy2 As Integer = 0 To indexNextweCounter
                                            If arrDefHeader(indy2).StartsWith(strfoundWell) Then
                                                If strEnd.Contains("," & indy2 & ",") = False Then
                                                    strEnd = strEnd & indy2 & ","
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            ' The reference indices are put back in front: ",0,1," and ",5,7," give ",0,1,5,7,";
            ' if nothing passed, strEnd is just ",0,1,".
            strEnd = passFirstStep & strEnd.TrimStart(",")
        Catch ex As Exception
            Call LogException(ex, "", "")
            ' The message names the key and sequence of the last station row read, which may be a
            ' row that was skipped.
            Dim ErrorMessage As String = "wellid = " & wellid & " ; wellboreid = " & wellboreid & " ; DefHeaderID = " & DefHeaderID & " ; sequence_no = " & sequence_no
            MessageBox.Show(ErrorMessage & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "CheckEDMFile")
        End Try
    End Sub

End Class
