' Imports a target's outline from a named Excel worksheet, turning each numeric row into a
' TARGPOLY row by one of eight paste modes, then replaces the target's stored rows and opens or
' closes the outline as the caller asks. ProcessClosingForHardLeaseLine does the closing step: it
' either appends a row that repeats the first point or deletes the last stored row and renumbers
' ORDER. Both methods share DataSet_Target.TARGPOLY and TARGPOLYTableAdapter, and reload the table
' by target ID between writes so later steps see the saved rows. SearchCasingFromLithologies
' separately intersects a well's survey segments with dipping formation tops. It returns the
' measured and vertical depths of the hits, and whether any hit formation carries a casing size.
Imports System.Data.SqlClient
Imports TrueVision3D_Stuffs.TVGlobalsForForm3D
Imports TrueVision3D_Stuffs
Imports DxVBLibA
Imports Microsoft.Office.Interop


Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' intFlag selects how the columns are read: 0 and 1 take X,Y directly (1 swaps A and B), 2 and
    ''' 3 subtract the project origin from grid values, 4 and 5 convert latitude and longitude, and
    ''' 6 and 7 read direction and distance legs. blnClose asks for a closed outline, and
    ''' blnManyHardLines saves only the first two rows while holding the full set in
    ''' ManyHardLinesTable.
    ''' </summary>
    Private Sub CopyDataFromSpreadSheet(ByVal intFlag As Integer, ByVal blnClose As Boolean, ByVal IsInner As Boolean, ByVal curTargetID As Integer, ByVal SheetName As String, Optional ByVal blnManyHardLines As Boolean = False)

        Dim value
        Dim strRange As String
        Dim strRowList() As String
        Dim i As Int32
        Dim xlRange As Excel.Range
        Dim xlRow As Excel.Range
        Dim xlSheet As Excel.Worksheet
        Dim xlApp As Excel.Application
        Dim xlFileNameIndex As Int32
        Dim strXLSFile As String
        Dim strBuf As String
        Dim bRowHeader As Boolean
        Dim LastX As Double
        Dim LastY As Double
        Dim TotalPoints As Int32
        Dim TotalRows As Int32
        Dim AllocatedPointsForTable As Int32
        Dim blnWellpath As Boolean
        Dim pastedTable As DataTable
        Dim cntCopyLines As Int32
        Dim extraRow As DataRow
        Dim xlLastRow As Long

        Dim IsFound As Boolean
        Dim wsCounted As Int32

        Dim LastQ As Double
        Dim LastD As Double
        Dim lastM As Double
        Dim lastS As Double
        Dim lastDistance As Double

        Dim DirectionRad As Double
        Dim Distance As Double
        Dim EasternPoint As Double
        Dim NorthenPoint As Double
        Dim DeltaEastern As Double
        Dim deltaNorthern As Double

        Try
            Dim sFileName As String
            ' DataFilePath must hold the file name in square brackets followed by more text:
            ' "[book.xlsx]Sheet1" loses "[" to become "book.xlsx]Sheet1", InStr finds "]" at
            ' position 10, and Substring(0, 9) keeps "book.xlsx". Without a "]" InStr gives 0,
            ' Substring(0, -1) throws, and the Catch logs it.
            strXLSFile = DataFilePath.Replace("[", "")
            xlFileNameIndex = InStr(strXLSFile, "]")
            sFileName = strXLSFile.Substring(0, xlFileNameIndex - 1)

            ' GetObject with a file name returns that workbook, attaching to an open copy or
            ' opening it through Excel, and stores it in the xlBook field.
            xlBook = GetObject(sFileName)


            IsFound = False
            xlSheet = Nothing
            ' Worksheets are numbered from 1 and the match ignores case, so "sheet1" finds
            ' "Sheet1". If no sheet matches, the method returns without touching the database,
            ' though Finally still resets intManyHardLineOffset.
            For wsCounted = 1 To xlBook.Worksheets.Count
                xlSheet = xlBook.Worksheets(wsCounted)
                If xlSheet.Name.ToUpper = SheetName.ToUpper Then
                    IsFound = True
                    Exit For
                End If
            Next wsCounted

            If Not IsFound Then
                Return
            End If

            pastedTable = New Dataset_Target.TARGPOLYDataTable
            Dim counterLines As Int32 = -1
            Dim counterCopyLines As Int32 = -1

            Dim blnAdded As Boolean = False

            ' Reading stops at the first pair of consecutive rows with an empty column A, so a
            ' single blank row between blocks is stepped over, while two blank rows end the
            ' import.
            For i = 1 To xlSheet.Rows.Count - 1
                If xlSheet.Cells(i, 1).value Is Nothing And xlSheet.Cells(i + 1, 1).value Is Nothing Then    ' empty rows in Excel
                    Exit For
                End If

                strBuf = ""
                'Column number for Point Northing & other attributes
                For columnNum = 1 To 8
                    ' Columns A to H are joined with a tab after each, so the split below yields
                    ' nine entries with the last one empty; blank cells become empty entries,
                    ' which keeps column positions fixed.
                    strBuf &= xlSheet.Cells(i, columnNum).value & vbTab
                Next columnNum

                blnAdded = False
                counterLines += 1
                If strBuf = String.Empty Then Continue For
                strRowList = strBuf.Split(vbTab)
                If (strRowList.GetUpperBound(0) >= 1) Then
                    ' Rows whose columns A and B are not both numeric, such as headers, add
                    ' nothing to the table but have already been counted in counterLines.
                    If IsNumeric(strRowList(0)) Then        ' only number line is processed
                        If IsNumeric(strRowList(1)) Then        ' only number line is processed
                            extraRow = pastedTable.NewRow()
                            ' counterLines counts every sheet row read, headers included, so only
                            ' sheet row 1 takes the Else branch. A numeric row 1 is always kept,
                            ' and in modes 6 and 7 it also supplies the start X and Y; if row 1 is
                            ' a header, the traverse starts at 0,0. Outside modes 6 and 7, later
                            ' rows repeating the last recorded column A and B pair are dropped.
                            ' LastX and LastY start at 0.
                            If counterLines > 0 Then
                                If intFlag = 6 OrElse intFlag = 7 OrElse LastX <> CDbl(strRowList(0)) OrElse LastY <> CDbl(strRowList(1)) Then
                                    blnAdded = True
                                    LastX = CDbl(strRowList(0))
                                    LastY = CDbl(strRowList(1))
                                End If
                            Else
                                blnAdded = True
                                If intFlag = 7 Then
                                    If strRowList.GetUpperBound(0) < 4 Then
                                        MessageBox.Show("The copied data has not enough columns for Quadrant-DMS-Distance. Please check source data.")
                                        Exit Sub
                                    End If
                                End If
                                ' The first row's start point is taken only when both of its cells
                                ' are filled: columns C and D in mode 6, columns F and G in mode
                                ' 7.
                                Select Case intFlag
                                    Case 6
                                        If strRowList(2) <> "" AndAlso strRowList(3) <> "" Then
                                            lastDistance = CDbl(strRowList(2))
                                            LastD = CDbl(strRowList(3))
                                        End If
                                    Case 7
                                        If strRowList(5) <> "" AndAlso strRowList(6) <> "" Then
                                            lastDistance = CDbl(strRowList(5))
                                            LastD = CDbl(strRowList(6))
                                        End If
                                End Select
                            End If
                            If blnAdded = True Then
                                counterCopyLines += 1
                                extraRow("TARG ID") = curTargetID
                                ' ORDER numbers the kept rows 0, 1, 2 and so on with no gaps,
                                ' however many sheet rows were skipped.
                                extraRow("ORDER") = counterCopyLines

                                Select Case intFlag
                                    Case 0
                                        extraRow("X Point") = strRowList(0)
                                        extraRow("Y Point") = strRowList(1)
                                    Case 1
                                        extraRow("X Point") = strRowList(1)
                                        extraRow("Y Point") = strRowList(0)
                                    Case 2, 3 ' From Grid
                                        Dim columnEasting As Double
                                        Dim rowNorthing As Double

                                        If intFlag = 2 Then
                                            ' Grid modes shift into project-local coordinates by
                                            ' subtracting the origin divided by
                                            ' Geo.InternalConversion; an origin easting of 500000
                                            ' with a conversion of 1 turns 500250 into 250. A
                                            ' shifted value above 100000 ends the whole import
                                            ' before anything is saved.
                                            columnEasting = CDbl(strRowList(0)) - CurProject.OriginEasting / Geo.InternalConversion
                                            rowNorthing = CDbl(strRowList(1)) - CurProject.OriginNorthing / Geo.InternalConversion
                                        Else
                                            columnEasting = CDbl(strRowList(1)) - CurProject.OriginEasting / Geo.InternalConversion
                                            rowNorthing = CDbl(strRowList(0)) - CurProject.OriginNorthing / Geo.InternalConversion
                                        End If

                                        If (columnEasting > 100000 OrElse rowNorthing > 100000) Then
                                            MessageBox.Show("The copied data has large offsets with the current slot. Please check source data or pasting mode.")
                                            Exit Sub
                                        End If

                                        extraRow("X Point") = columnEasting
                                        extraRow("Y Point") = rowNorthing

                                    Case 4, 5 ' From GeoCoordinates
                                        Dim refMapEasting As Double
                                        Dim refMapNorthing As Double

                                        ' Geo gets latitude and longitude from columns A,B in mode
                                        ' 4 or B,A in mode 5. After DoGeodeticCalculations, its
                                        ' grid easting and northing are shifted by the project
                                        ' origin and held to the same 100000 limit as the grid
                                        ' modes.
                                        With Geo
                                            If intFlag = 4 Then
                                                .Input_DecLatitude = CDbl(strRowList(0))
                                                .Input_DecLongitude = CDbl(strRowList(1))
                                            Else
                                                .Input_DecLatitude = CDbl(strRowList(1))
                                                .Input_DecLongitude = CDbl(strRowList(0))
                                            End If

                                            .DoGeodeticCalculations(True)
                                        End With

                                        refMapEasting = Geo.Grid_Easting_X - CurProject.OriginEasting / Geo.InternalConversion
                                        refMapNorthing = Geo.Grid_Northing_Y - CurProject.OriginNorthing / Geo.InternalConversion

                                        If (refMapEasting > 100000 OrElse refMapNorthing > 100000) Then
                                            MessageBox.Show("The copied data has large offsets with the current slot. Please check source data or pasting mode.")
                                            Exit Sub
                                        End If

                                        extraRow("X Point") = refMapEasting
                                        extraRow("Y Point") = refMapNorthing

                                    Case 6 ' Direction (degree) and distance
                                        ' Every row first gets the start point, and the pass after
                                        ' the loop overwrites X and Y on all but the first row.
                                        ' Direction comes from column A and distance from column
                                        ' B, and a zero distance is stored as 0.0001.
                                        extraRow("X Point") = lastDistance
                                        extraRow("Y Point") = LastD
                                        LastQ = CDbl(strRowList(0))

                                        lastM = CDbl(strRowList(1))


                                        extraRow("Direction") = LastQ
                                        extraRow("Distance") = IIf(lastM = 0, 0.0001, lastM)

                                    Case 7 ' Direction (Quadrant-DMS) and distance
                                        extraRow("X Point") = lastDistance
                                        extraRow("Y Point") = LastD
                                        ' Column A is passed as the quadrant and columns B, C and
                                        ' D as degrees, minutes and seconds, which
                                        ' GetDirectionFromQuadDMS turns into the single stored
                                        ' direction; column E is the distance, with zero again
                                        ' stored as 0.0001.
                                        LastQ = GetDirectionFromQuadDMS(CShort(strRowList(0)), CInt(strRowList(1)), CInt(strRowList(2)), CDbl(strRowList(3)))

                                        lastS = CDbl(strRowList(4))
                                        extraRow("Direction") = LastQ
                                        extraRow("Distance") = IIf(lastS = 0, 0.0001, lastS)

                                End Select

                                pastedTable.Rows.Add(extraRow)
                            End If
                        End If
                    End If

                End If
            Next i


            ' Each row's direction and distance describe the leg leaving that row, so row i is
            ' placed from row i-1, already moved on the previous pass, and the last row's own leg
            ' is never used. The negations cancel, giving an east step of sin(a)*distance and a
            ' north step of cos(a)*distance, where a is Direction*DTR; with a = pi/2 and distance
            ' 100 from 0,0, the next point is 100,0.
            If ((intFlag = 6) Or (intFlag = 7)) And counterCopyLines >= 0 Then   ' not from Cartesian
                ' Recalculate X,Y
                Dim Totalrecords As Int32 = pastedTable.Rows.Count
                ' With fewer than two rows there is no leg to place, and returning here also skips
                ' saving; Finally still runs.
                If Totalrecords < 2 Then
                    Return
                End If
                Dim currRow As DataRow
                For i = 1 To Totalrecords - 1
                    currRow = pastedTable.Rows(i - 1)
                    DirectionRad = -currRow("Direction") * DTR
                    Distance = currRow("Distance")

                    EasternPoint = currRow("X Point")
                    NorthenPoint = currRow("Y Point")

                    DeltaEastern = -Math.Sin(DirectionRad) * Distance
                    deltaNorthern = Math.Cos(DirectionRad) * Distance
                    currRow = Nothing

                    currRow = pastedTable.Rows(i)
                    currRow("X Point") = EasternPoint + DeltaEastern
                    currRow("Y Point") = NorthenPoint + deltaNorthern
                    currRow = Nothing
                Next i
            End If

            ' A single kept row is never saved. With two or more, the target's stored rows are
            ' loaded and all marked deleted, and Update removes them from the database before the
            ' new rows are written.
            If pastedTable.Rows.Count > 1 Then
                TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
                If DataSet_Target.TARGPOLY.Rows.Count > 0 Then
                    For intPolyRow = DataSet_Target.TARGPOLY.Rows.Count - 1 To 0 Step -1
                        DataSet_Target.TARGPOLY.Rows(intPolyRow).Delete()
                    Next intPolyRow
                    TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
                End If

                ' pastedTable rows are still in the Added state, so Update inserts all of them. In
                ' the many-hard-lines case the full table is first copied to ManyHardLinesTable,
                ' then rows from index 2 upward are deleted. Deleting an Added row removes it from
                ' the collection, which is why the loop runs backward, and only the first two rows
                ' are inserted.
                If blnManyHardLines = False Then
                    ManyHardLinesTable = Nothing
                    TARGPOLYTableAdapter.Update(pastedTable)
                Else
                    ManyHardLinesTable = pastedTable.Copy()
                    For intRowInTable = pastedTable.Rows.Count - 1 To 2 Step -1
                        pastedTable.Rows(intRowInTable).Delete()
                    Next intRowInTable
                    TARGPOLYTableAdapter.Update(pastedTable)
                End If

                ' Reloading by target ID makes the closing test and later calls work on the rows
                ' as stored rather than on pastedTable.
                TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)

                GetAllProperties()

                TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)

                With DataSet_Target.TARGPOLY
                    ' The outline counts as closed when its first and last points match after
                    ' rounding X and Y to two decimals, so 10.004 and 10.001 match. If a closed
                    ' outline is asked for and it is open, a row copying the first point is
                    ' appended; if an open outline is asked for and it is closed, the last row is
                    ' deleted.
                    If blnClose Then
                        If Math.Round(.Rows(0).Item("X Point"), 2) = Math.Round(.Rows(.Rows.Count - 1).Item("X Point"), 2) And Math.Round(.Rows(0).Item("Y Point"), 2) = Math.Round(.Rows(.Rows.Count - 1).Item("Y Point"), 2) Then

                        Else
                            ProcessClosingForHardLeaseLine(curTargetID, 0, True)
                        End If
                    Else
                        If Math.Round(.Rows(0).Item("X Point"), 2) = Math.Round(.Rows(.Rows.Count - 1).Item("X Point"), 2) And Math.Round(.Rows(0).Item("Y Point"), 2) = Math.Round(.Rows(.Rows.Count - 1).Item("Y Point"), 2) Then
                            ProcessClosingForHardLeaseLine(curTargetID, 1, True)
                        Else
                            ' not have to do anything
                        End If
                    End If
                End With

                ' UpdateHardOrLeaseLine receives the shared TARGPOLY table after any closing
                ' change.
                UpdateHardOrLeaseLine(DataSet_Target.TARGPOLY)

            End If

        Catch ex As Exception
            ' Any failure, such as a bad path or a start or angle cell that CDbl cannot convert,
            ' is logged; the message box appears only in DebugMode.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in CopyDataFromSpreadSheet")
        Finally
            ' Runs on every exit, including the early Return and Exit Sub paths, so
            ' intManyHardLineOffset is back at -1 afterwards.
            intManyHardLineOffset = -1
        End Try

    End Sub

    ''' <summary>
    ''' Holds the workbook bound by GetObject in CopyDataFromSpreadSheet; WithEvents lets its events
    ''' be handled with Handles clauses in this class.
    ''' </summary>
    Private WithEvents xlBook As Excel.Workbook
    ''' <summary>
    ''' flagAction 0 appends one row after the target's last loaded row, and flagAction 1 deletes
    ''' the last row from the database and renumbers the rest; any other value does nothing.
    ''' CheckClosed matters only for action 0.
    ''' </summary>
    Public Sub ProcessClosingForHardLeaseLine(ByVal curTargetID As Integer, ByVal flagAction As Int32, Optional ByVal CheckClosed As Boolean = False)
        Try
            Dim intLastOrder As Int64 = 0

            Select Case flagAction
                Case 0
                    ' An empty table gives lastOrderIndex -1, so the new row gets ORDER 0;
                    ' otherwise a last ORDER of 5 gives 6.
                    Dim lastOrderIndex As Integer = 0
                    Dim prevRow As DataRow = Nothing
                    With DataSet_Target.TARGPOLY
                        Dim totalRows As Int32 = .Rows.Count
                        If totalRows = 0 Then
                            lastOrderIndex = -1
                        Else
                            lastOrderIndex = .Rows(totalRows - 1).Item("ORDER")
                            prevRow = .Rows(totalRows - 1)
                        End If
                    End With

                    Dim prevX As Double = 0
                    Dim prevY As Double = 0
                    If prevRow IsNot Nothing Then
                        prevX = prevRow.Item("X Point")
                        prevY = prevRow.Item("Y Point")
                    End If

                    Dim closingRow As DataRow = DataSet_Target.TARGPOLY.NewRow
                    With closingRow
                        .Item("TARG ID") = curTargetID
                        .Item("ORDER") = lastOrderIndex + 1
                        ' With CheckClosed the new row repeats the first row's point, which needs
                        ' at least one row, since Rows(0) on an empty table throws into the Catch.
                        ' Without it, the row is offset by Whatunit() in both X and Y from the
                        ' last point, or from 0,0 when the table is empty.
                        If CheckClosed Then
                            .Item("X Point") = DataSet_Target.TARGPOLY.Rows(0).Item("X Point")
                            .Item("Y Point") = DataSet_Target.TARGPOLY.Rows(0).Item("Y Point")
                        Else
                            .Item("X Point") = prevX + Whatunit()
                            .Item("Y Point") = prevY + Whatunit()
                        End If
                        .Item("Z Point") = 0
                    End With
                    DataSet_Target.TARGPOLY.Rows.Add(closingRow)

                    ' When the table was empty before the add, the rows are reloaded by target ID
                    ' after saving; otherwise they are only saved.
                    If lastOrderIndex = -1 Then
                        GetAllProperties()
                        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
                        TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
                    Else
                        GetAllProperties()
                        TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
                    End If
                Case 1
                    ' The last row's POLY ID is read as text and stripped of leading and trailing
                    ' commas before it is split on commas, so ",17," becomes the single ID 17.
                    Dim strPolyID As String = ","
                    strPolyID = DataSet_Target.TARGPOLY.Rows(DataSet_Target.TARGPOLY.Rows.Count - 1).Item("POLY ID")
                    strPolyID = strPolyID.TrimStart(",")
                    strPolyID = strPolyID.TrimEnd(",")
                    Using cnWS As New SqlConnection(ConnectString)
                    cnWS.Open()
                    Using cmdDeleteComp As New SqlCommand()
                    Dim polyIDs() As String = strPolyID.Split(","c)
                    Dim paramNames(polyIDs.GetUpperBound(0)) As String
                    ' Each ID gets its own parameter, so two IDs produce DELETE FROM TARGPOLY
                    ' WHERE [POLY ID] IN (@PolyID0,@PolyID1), with the values bound rather than
                    ' spliced into the SQL text.
                    For idIndex As Integer = 0 To polyIDs.GetUpperBound(0)
                        paramNames(idIndex) = "@PolyID" & idIndex
                        cmdDeleteComp.Parameters.AddWithValue(paramNames(idIndex), polyIDs(idIndex).Trim())
                    Next idIndex
                    Dim cmd As String = "DELETE FROM TARGPOLY WHERE [POLY ID] IN (" & String.Join(",", paramNames) & ")"
                    cmdDeleteComp.CommandText = cmd
                    cmdDeleteComp.Connection = cnWS

                    cmdDeleteComp.ExecuteNonQuery()
                    cmdDeleteComp.Dispose()
                    End Using
                    cnWS.Close()
                    cnWS.Dispose()
                    End Using

                    ' The DELETE ran on its own connection, so the adapter reloads the target's
                    ' rows from the database and rewrites ORDER in row order, so orders 0, 1, 3
                    ' become 0, 1, 2.
                    TARGPOLYTableAdapter.Connection.ConnectionString = ConnectString
                    TARGPOLYTableAdapter.ClearBeforeFill = True
                    TARGPOLYTableAdapter.FillByTargIDAsc(DataSet_Target.TARGPOLY, curTargetID)
                    If DataSet_Target.TARGPOLY.Rows.Count > 0 Then
                        For index = 0 To DataSet_Target.TARGPOLY.Rows.Count - 1
                            With DataSet_Target.TARGPOLY.Rows(index)
                                .Item("ORDER") = index
                            End With
                        Next index
                    End If
                    GetAllProperties()
                    TARGPOLYTableAdapter.Update(DataSet_Target.TARGPOLY)
            End Select

        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error in GridDataChange")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least two formation tops are intersected and one of the
    ''' intersected formations has a CasingSize above zero. arrMD and arrTVD are resized to one
    ''' entry per hit, but filled only when there are two or more hits; fewer hits fall out of the
    ''' Try with the default False.
    ''' </summary>
    Public Function SearchCasingFromLithologies(ByVal CurveID As Integer, ByRef arrMD() As Double, ByRef arrTVD() As Double) As Boolean
        Dim NS1 As Double
        Dim TVD1 As Double
        Dim EW1 As Double
        Dim NS2 As Double
        Dim TVD2 As Double
        Dim EW2 As Double
        Dim p1 As D3DVECTOR
        Dim p2 As D3DVECTOR
        Dim intersection As D3DVECTOR

        Dim intCount As Integer
        Dim i As Integer
        Dim strMsg As String
        Dim startindex As Integer
        Dim blnCasedHoleFound As Boolean = False

        ' arrLithology and arrIntersect are shared fields with room for 101 hits, indices 0 to
        ' 100, and are trimmed to the real count after the search.
        ReDim arrLithology(100)
        ReDim arrIntersect(100)

        intCount = -1
        strMsg = ""
        Try
            TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
            TblWellpathFormationTableAdapter.ClearBeforeFill = True
            TblWellpathFormationTableAdapter.FillByWellID_Eu(DataSet_Target.tblWellpathFormation, CurveID)
            Dim flagWellpathFound As Boolean = False
            If DataSet_Target.tblWellpathFormation.Rows.Count = 0 Then Return False
            With DataSet_Target.tblWellpathFormation
                flagWellpathFound = False
                startindex = 0
                For i = 0 To .Rows.Count - 1
                    ' For each formation row, consecutive survey stations form segments, and only
                    ' the first segment that crosses the formation is recorded, so each formation
                    ' adds at most one hit, in formation row order.
                    For survindex1 As Integer = 0 To CurXSurveys(CStr(CurveID)).XSurvey.Count - 2
                        With CurXSurveys(CStr(CurveID)).XSurvey
                            NS1 = .Item(survindex1).NS
                            EW1 = -.Item(survindex1).EW
                            TVD1 = .Item(survindex1).SubSea
                            NS2 = .Item(survindex1 + 1).NS
                            EW2 = -.Item(survindex1 + 1).EW
                            TVD2 = .Item(survindex1 + 1).SubSea
                        End With

                        ' Stations are mapped to (NS, -SubSea, -EW) scaled by 0.05; the TVD step
                        ' below reverses the scale and sign of y.
                        p1 = Vector(NS1 * 0.05, -TVD1 * 0.05, EW1 * 0.05)
                        p2 = Vector(NS2 * 0.05, -TVD2 * 0.05, EW2 * 0.05)
                        ' Only rows typed "Euclidian" with a Top value are tested. When
                        ' CheckIntersection returns True for the top, dip angle, dip direction and
                        ' segment ends, intersection is kept as the hit along with the formation
                        ' row index.
                        If .Rows(i).Item("Lith_Type") = "Euclidian" AndAlso Not IsDBNull(.Rows(i).Item("Top")) Then
                            If CheckIntersection(.Rows(i).Item("Top"), .Rows(i).Item("Dip_Angle"), .Rows(i).Item("Dip_Direction"), p1, p2, intersection) Then
                                flagWellpathFound = True
                                intCount = intCount + 1
                                arrIntersect(intCount) = intersection
                                arrLithology(intCount) = i
                                Exit For
                            End If
                        End If
                    Next survindex1
                Next i
            End With

            ' With no hits, intCount stays -1, and ReDim to -1 leaves zero-length arrays.
            ReDim Preserve arrIntersect(intCount)
            ReDim Preserve arrLithology(intCount)

            strMsg = strMsg & "Finish reading tblWellpathFormation with index = " & intCount & vbCrLf
            ReDim arrTVD(intCount)
            ReDim arrMD(intCount)
            Dim intLatIndex As Integer
            If intCount >= 1 Then
                Dim pVScratch As XSurv
                Dim FirstEquivIndex As Integer
                For intLatIndex = 0 To arrTVD.GetUpperBound(0)
                    ' TVD undoes the vertical mapping and adds CurProject.RefTVDToMSL, so a y of
                    ' -10 gives 200 plus that reference.
                    arrTVD(intLatIndex) = -arrIntersect(intLatIndex).y / 0.05 + CurProject.RefTVDToMSL

                    ' xLookForTVD fills a fresh scratch curve for this TVD, and its last station's
                    ' MD, rounded to two decimals, becomes the measured depth of the hit.
                    xScratchcurve = New XSurv
                    xScratchcurve.XSurvey.Clear()
                    xLookForTVD(0, FirstEquivIndex, CurXSurveys(CStr(CurveID)), arrTVD(intLatIndex), xScratchcurve)

                    arrMD(intLatIndex) = Math.Round(xScratchcurve.XSurvey.Item(xScratchcurve.XSurvey.Count - 1).MD, 2)

                    ' CasingSize is read from the formation row recorded for this hit; a null or
                    ' non-positive size leaves the flag unchanged.
                    If Not IsDBNull(DataSet_Target.tblWellpathFormation.Rows(arrLithology(intLatIndex))("CasingSize")) AndAlso DataSet_Target.tblWellpathFormation.Rows(arrLithology(intLatIndex))("CasingSize") > 0 Then
                        blnCasedHoleFound = True
                    End If
                Next intLatIndex
                Return blnCasedHoleFound
            End If
        Catch ex As Exception
            ' Any error is logged and reported as False, and the depth arrays may then be only
            ' partly filled.
            LogException(ex, "", "")
            Return False
        Finally

        End Try
    End Function

End Class
