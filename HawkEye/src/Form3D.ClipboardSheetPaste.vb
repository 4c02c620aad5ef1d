' Pastes a block of clipboard text into the current data store. The text is made of sections, each
' headed by a tab-separated line whose first column is a bracketed tag such as [PROJECT] or
' [WELLPATH]. CopyAndPasteSheet first scans the lines into the shared BigArr table, adding one row
' for each recognized tag. It then calls a per-type AddNew routine for each row in clipboard order
' and writes the returned ID or result back into that row. The collected field and project IDs
' drive ProcessInputFormat, which reloads the view, and target and line rows are then rebuilt as
' display objects. If an exception occurs, the data file is restored from BackUpDataFile; the
' Finally block resets BigArr, strFilePath and the clipboard on every exit.
Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' BigArr columns as used here: 0 is the tag, 1 is the index of the section's first data line,
    ''' and 2 is the created record ID (-1 until set). Column 3 holds the result for targets,
    ''' casing, lithology and line objects. Columns 4 and 5 are extra data read back after the
    ''' reload, and column 6 holds failure text.
    ''' </summary>
    Private Sub CopyAndPasteSheet()
        Try
            Dim TempStrArr() As String
            Dim TempStr As String
            Dim NumberOfLine As Integer
            Dim i As Integer
            Dim split2() As String
            Dim FirstField As String
            Dim blnAddLine As Boolean
            Dim ControlChar As String
            Dim GeodeticVariable As String = ""
            Dim countStr As String = ""
            Dim filename As String
            Dim NewConnectString As String
            Dim ObjectType As String
            Dim blnFirstSlot As Boolean = True
            Dim SlotID As String = ""
            Dim WellID As String = ""
            Dim LeaseLineID As String = ""
            Dim HardLineID As String = ""
            Dim TVDSSID As String = ""

            ' The clipboard's plain-text format is read, and the returned object is assigned to a
            ' string.
            TempStr = System.Windows.Forms.Clipboard.GetDataObject().GetData(System.Windows.Forms.DataFormats.Text)

            If TempStr = "" Then
                Exit Sub
            End If

            ' The vbCrLf string converts to its first character, a carriage return, so every later
            ' line keeps a leading line feed. The Trim calls below strip it before tags are
            ' compared.
            TempStrArr = TempStr.Split(vbCrLf)

            ' NumberOfLine is the upper bound, not the count, so text with no line break gives 0
            ' and is ignored.
            NumberOfLine = TempStrArr.GetUpperBound(0)
            If NumberOfLine <= 0 Then
                Exit Sub
            End If

            ' TotalObject is the last filled BigArr row, and -1 means no section has been
            ' registered yet. The reference-slot and current-project flags are reset before any
            ' AddNew routine runs.
            Dim TotalObject As Integer = -1
            HavingRefSlot = False
            RefSlotEastingCP = -9999.9999
            RefSlotNorthingCP = -9999.9999
            IsCurProject = False
            For i = 0 To NumberOfLine
                split2 = TempStrArr(i).Split(ControlChar)

                FirstField = split2(0).Trim.ToUpper
                blnAddLine = False
                ' A tag line is split on tabs. Its second column is kept in DataFilePath and
                ' parsed after the paste, so the last tag line scanned decides its value.
                If FirstField.StartsWith("[") Then
                    Dim split3 As String() = TempStrArr(i).Split(vbTab)

                    ObjectType = split3(0).Trim
                    DataFilePath = split3(1)

                    ' Each tag is registered only if at least the listed number of lines follow
                    ' it. For example, [PROJECT] at i = 3 needs NumberOfLine >= 14. Tags not
                    ' listed leave blnAddLine False and are skipped.
                    Select Case ObjectType
                        Case "[DATABASE]"

                            blnAddLine = IIf(i + 1 <= NumberOfLine, True, False)
                        Case "[FIELD/COMPANY]"

                            blnAddLine = IIf(i + 1 <= NumberOfLine, True, False)
                        Case "[PROJECT]"

                            blnAddLine = IIf(i + 11 <= NumberOfLine, True, False)


                        Case "[STRUCTURE]"

                            blnAddLine = IIf(i + 2 <= NumberOfLine, True, False)
                        Case "[SLOT/SITE]"

                            blnAddLine = IIf(i + 3 <= NumberOfLine, True, False)

                        Case "[WELLPATH]"

                            blnAddLine = IIf(i + 8 <= NumberOfLine, True, False)
                        Case "[TARGET]"

                            blnAddLine = IIf(i + 9 <= NumberOfLine, True, False)
                        Case "[JOB DATA]"

                            blnAddLine = IIf(i + 10 <= NumberOfLine, True, False)
                        Case "[CASING]"

                            blnAddLine = IIf(i + 10 <= NumberOfLine, True, False)
                        Case "[LITHOLOGY]"

                            blnAddLine = IIf(i + 15 <= NumberOfLine, True, False)
                        Case "[LEASELINES]", "[HARDLINES]"

                            blnAddLine = IIf(i + 7 <= NumberOfLine, True, False)

                    End Select
                    If blnAddLine = True Then
                        TotalObject += 1
                        ' Column 1 points at the line after the tag, where the AddNew routines
                        ' start reading the section.
                        BigArr(TotalObject, 0) = ObjectType
                        BigArr(TotalObject, 1) = i + 1
                        BigArr(TotalObject, 2) = -1

                    End If
                End If
            Next

            ' No complete section was found, so nothing is written.
            If TotalObject = -1 Then
                Exit Sub
            End If
            strFilePath = Nothing
            filename = ""
            NewConnectString = ""
            countStr = ""
            ' With a local database, a [DATABASE] row among the first 21 rows may create a new
            ' file through AddNewHawkEyeFile, which is expected to set strFilePath. Without such a
            ' row, the current HawkEyeFilePath is used.
            If UseLocalDB Then
                For i = 0 To 20
                    If BigArr(i, 0) = "[DATABASE]" Then
                        If AddNewHawkEyeFile(TempStrArr, i) = False Then
                            Exit Sub
                        End If

                        Exit For
                    End If
                Next
                If strFilePath Is Nothing Then
                    filename = HawkEyeFilePath
                Else
                    filename = strFilePath
                End If


                ' The connection string is the local-DB prefix followed by the chosen file path.
                NewConnectString = strSQLLocalDB & filename

            Else

                NewConnectString = ConnectString

            End If

            ' Rows are created strictly in clipboard order, and each AddNew call receives the row
            ' index, so a routine can look at neighbouring rows of BigArr.
            For i = 0 To TotalObject

                ObjectType = BigArr(i, 0)

                Select Case ObjectType
                    Case "[FIELD/COMPANY]"


                        ' A field needs a structure two rows later, meaning a field, project,
                        ' structure layout. Exiting here skips the Catch, so records created by
                        ' earlier rows are kept.
                        If BigArr(i + 2, 0) <> "[STRUCTURE]" Then
                            MessageBox.Show("To create successfully a new field, program needs information about project and structrure." + vbCrLf + "Please check the copied data.", "Check Copied Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub

                        End If

                        BigArr(i, 2) = AddNewField(TempStrArr, BigArr(i, 1), NewConnectString)

                    Case "[PROJECT]"

                        ' A project needs a structure in the very next row, and an ID of -1 from
                        ' AddNewProject stops the paste.
                        If BigArr(i + 1, 0) <> "[STRUCTURE]" Then
                            MessageBox.Show("To create successfully a new project, program needs information about structrure." + vbCrLf + "Please check the copied data.", "Check Copied Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        BigArr(i, 2) = AddNewProject(i, TempStrArr, BigArr(i, 1), NewConnectString)
                        If BigArr(i, 2) = -1 Then
                            Exit Sub
                        End If


                    Case "[STRUCTURE]"

                        BigArr(i, 2) = AddNewStructure(i, TempStrArr, BigArr(i, 1), NewConnectString)
                        ' Only positive IDs are recorded. The node list gets ",id," so a search
                        ' can match whole IDs, and SlotID gets "id|".
                        If BigArr(i, 2) > 0 Then
                            SearchAndAdd(strStructureNodes, "," & BigArr(i, 2) & ",", True, ","c)
                        End If

                    Case "[SLOT/SITE]"


                        BigArr(i, 2) = AddNewSlot(i, TempStrArr, BigArr(i, 1), NewConnectString, blnFirstSlot)
                        If BigArr(i, 2) > 0 Then
                            SearchAndAdd(strSlotNodes, "," & BigArr(i, 2) & ",", True, ","c)
                            SlotID += BigArr(i, 2) & "|"

                        End If

                    Case "[WELLPATH]"


                        BigArr(i, 2) = AddNewWell(i, TempStrArr, BigArr(i, 1), NewConnectString)
                        If BigArr(i, 2) > 0 Then
                            SearchAndAdd(strCurveNodes, "," & BigArr(i, 2) & ",", True, ","c)
                            WellID += BigArr(i, 2) & "|"

                        End If
                    Case "[TARGET]"


                        ' Target results go to column 3. A value of -1 there makes the later loop
                        ' rebuild the target from column 4.
                        BigArr(i, 3) = AddNewTarget(i, TempStrArr, BigArr(i, 1), NewConnectString)


                    Case "[JOB DATA]"


                        BigArr(i, 2) = AddNewJob(i, TempStrArr, BigArr(i, 1), NewConnectString)

                    Case "[CASING]"


                        BigArr(i, 3) = AddNewCasing(i, TempStrArr, BigArr(i, 1), NewConnectString)


                    Case "[LITHOLOGY]"


                        BigArr(i, 3) = AddNewLithology(i, TempStrArr, BigArr(i, 1), NewConnectString)


                    Case "[LEASELINES]", "[HARDLINES]"
                        BigArr(i, 3) = AddNewLeaseLine(i, TempStrArr, BigArr(i, 1), NewConnectString)

                End Select
                ' Each row's failure message is gathered into one report shown after rendering.
                If BigArr(i, 6) <> "" Then
                    countStr += BigArr(i, 6) & vbCrLf
                End If

            Next

            ' If several field or project rows exist, the last one wins. Without any, the current
            ' project's IDs are used, so the reload stays on the open project.
            Dim Field_ID As Integer = -1
            Dim Project_ID As Integer = -1
            For i = 0 To TotalObject

                If BigArr(i, 0) = "[FIELD/COMPANY]" Then
                    Field_ID = BigArr(i, 2)
                End If
                If BigArr(i, 0) = "[PROJECT]" Then
                    Project_ID = BigArr(i, 2)
                End If
            Next
            If Field_ID = -1 Then
                Field_ID = CurProject.FieldID
            End If
            If Project_ID = -1 Then
                Project_ID = CurProject.Project_ID
            End If

            ' Pending UI messages are processed before the view is reloaded.
            Application.DoEvents()

            ' The old path is kept so the failure branch below can point the program back to it.
            Dim PreviousFilePath As String = HawkEyeFilePath
            If UseLocalDB Then
                HawkEyeFilePath = filename
                SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)


            End If


            Dim selectedstring As String
            ' The selection string is "fieldID|projectID", for example "12|40".
            selectedstring = Field_ID & "|" & Project_ID
            Try
                ProcessInputFormat(2, False, selectedstring, True)
            Catch ex As Exception
                LogException(ex, "", "")
                If DebugMode Then
                    MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                End If
                MessageBox.Show("Failed to paste data.")
                HawkEyeFilePath = PreviousFilePath
                ' The backup overwrites the previous file, and the view is reloaded without a
                ' selection.
                System.IO.File.Copy(BackUpDataFile, HawkEyeFilePath, True)
                SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)
                ProcessInputFormat(2, True, "", False)
                Exit Sub


            End Try

            ' This runs after the reload so the objects are added to the refreshed XTARGETS list.
            ' Any object with the same name is deleted first, so a repeated paste does not
            ' duplicate it.
            For i = 0 To TotalObject
                If BigArr(i, 0) = "[WELLPATH]" Then
                    ' A positive column 4 means the wellpath carries a target plane. The plane is
                    ' named "TP - " plus column 5 and is attached to the well ID in column 2.
                    If BigArr(i, 4) > 0 Then
                        For ikk = 1 To XTARGETS.Count
                            With XTARGETS(ikk)

                                If .TargetInfo.NAME = "TP - " & BigArr(i, 5) Then
                                    IndTarget = .Index
                                    DeleteSelectedTarget(True)

                                    Exit For
                                End If
                            End With
                        Next


                        CreateTargetPlane(False, False, False, BigArr(i, 2), BigArr(i, 4), "TP - " & BigArr(i, 5), False, 0, 0, 0, -9999.9999, -9999.9999, 1000, 0, False)
                    End If

                End If

                If BigArr(i, 0) = "[TARGET]" Then
                    ' Column 4 holds the target's fields separated by backticks. Indexes 0 through
                    ' 14 are read, so fewer than 15 fields throws and lands in the Catch.
                    If BigArr(i, 3) = -1 Then
                        For ikk = 1 To XTARGETS.Count
                            With XTARGETS(ikk)

                                If .TargetInfo.NAME = BigArr(i, 5) Then
                                    IndTarget = .Index
                                    DeleteSelectedTarget(True)

                                    Exit For
                                End If
                            End With
                        Next

                        Dim DiaryInfo As String
                        Dim TargetDataArr() As String
                        ' The diary string ties the new target to the current project's last
                        ' structure and drilling site.
                        DiaryInfo = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|" & "NormalTarget"
                        TargetDataArr = BigArr(i, 4).Split("`")
                        CreateNewTargetForProposal(TargetDataArr(0), TargetDataArr(1), DiaryInfo, TargetDataArr(9), TargetDataArr(10), TargetDataArr(3), -1, TargetDataArr(8), 0, 0, 0, TargetDataArr(6), TargetDataArr(7), TargetDataArr(5), 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, TargetDataArr(4), TargetDataArr(11), TargetDataArr(12), TargetDataArr(13), TargetDataArr(14), " ", False, 0, 0, 0, 0)
                    End If


                End If
                ' Line objects also use backtick-separated column 4 data. Field 2 chooses Field6
                ' (0 when true, -1 when false), field 3 sets the offset, and field 7 false on a
                ' hard line selects the multi-segment path.
                If BigArr(i, 0) = "[LEASELINES]" Or BigArr(i, 0) = "[HARDLINES]" Then
                    For ikk = 1 To XTARGETS.Count
                        With XTARGETS(ikk)

                            If .TargetInfo.NAME = BigArr(i, 5) Then
                                IndTarget = .Index
                                DeleteSelectedTarget(True)

                                Exit For
                            End If
                        End With
                    Next

                    Dim DiaryInfo As String
                    Dim TargetDataArr() As String

                    TargetDataArr = BigArr(i, 4).Split("`")
                    DiaryInfo = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & "|" & "Lease_HardLine"
                    intManyHardLineOffset = TargetDataArr(3)
                    If BigArr(i, 0) = "[HARDLINES]" And Not CBool(TargetDataArr(7)) Then
                        intManyHardLineOffset = TargetDataArr(3)
                        CreateNewTargetForProposal(BigArr(i, 5), "LEASE LINE", DiaryInfo, -1, -1, -1, -1, -1, -1, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, TargetDataArr(8), "", 0, 0, " ", False, 0, 0, 0, 0)
                        ' The new object is taken to be the last entry of the one-based XTARGETS
                        ' list, and its TARG_ID is recorded for the viewer update.
                        IndTarget = XTARGETS.Count
                        HardLineID += XTARGETS(IndTarget).TargetInfo.TARG_ID & "|"
                        With XTARGETS(IndTarget)
                            .TargetInfo.Field6 = IIf(CBool(TargetDataArr(2)), 0, -1)
                        End With
                        ' This call is expected to fill ManyHardLinesTable. Its rows from index 2
                        ' onward are then paired into extra hard-line segments.
                        CopyDataFromSpreadSheet(TargetDataArr(4), False, CBool(TargetDataArr(2)), CInt(XTARGETS(XTARGETS.Count).TargetInfo.TARG_ID), TargetDataArr(6), True)
                        Dim OtherString As String = ""
                        ' Rows are taken in pairs (2,3), (4,5) and so on. With 7 rows, ik runs 2,
                        ' 4, 6, and ik = 6 is skipped because row 7 does not exist, giving
                        ' segments _1 and _2.
                        For ik = 2 To ManyHardLinesTable.Rows.Count - 1 Step 2

                            If ik + 1 <= ManyHardLinesTable.Rows.Count - 1 Then
                                ' ik / 2 is floating division, but ik is even, so CStr gives "1",
                                ' "2" and so on.
                                Dim HardLineName = BigArr(i, 5) & "_" & CStr(ik / 2)
                                ' The segment string has the form name|0|x1|y1|1|x2|y2, with each
                                ' point taken from one row of the pair.
                                OtherString = HardLineName & "|"
                                OtherString += CStr(0) & "|"

                                OtherString = OtherString & ManyHardLinesTable.Rows(ik).Item("X Point") & "|"
                                OtherString = OtherString & ManyHardLinesTable.Rows(ik).Item("Y Point") & "|"
                                OtherString = OtherString & CStr(1) & "|"

                                OtherString = OtherString & ManyHardLinesTable.Rows(ik + 1).Item("X Point") & "|"
                                OtherString = OtherString & ManyHardLinesTable.Rows(ik + 1).Item("Y Point")

                                For in1 = 1 To XTARGETS.Count
                                    With XTARGETS(in1)

                                        If .TargetInfo.NAME = HardLineName Then
                                            IndTarget = .Index
                                            DeleteSelectedTarget(True)

                                            Exit For
                                        End If
                                    End With
                                Next
                                intManyHardLineOffset = TargetDataArr(3)
                                AddNewHardOrLeaseLine("HARD LINE", "Default Target", OtherString, -1, True, "", 0, "", False, 0, "softblue.bmp", 70, 0)
                            End If


                        Next


                    Else

                        ' Lease lines, and hard lines whose field 7 is true, become a single
                        ' object. Field 1 is passed to CopyDataFromSpreadSheet only on this path.
                        CreateNewTargetForProposal(BigArr(i, 5), "LEASE LINE", DiaryInfo, -1, -1, -1, -1, -1, -1, 0, 0, -0.99999, -0.99999, 0, 0, 0, "softblue.bmp", 0, 0, 0, 0, 0, 0, -1, TargetDataArr(8), "", 0, 0, " ", False, 0, 0, 0, 0)
                        IndTarget = XTARGETS.Count
                        If BigArr(i, 0) = "[HARDLINES]" Then HardLineID += XTARGETS(IndTarget).TargetInfo.TARG_ID & "|" Else LeaseLineID += XTARGETS(IndTarget).TargetInfo.TARG_ID & "|"
                        With XTARGETS(IndTarget)
                            .TargetInfo.Field6 = IIf(CBool(TargetDataArr(2)), 0, -1)
                        End With
                        CopyDataFromSpreadSheet(TargetDataArr(4), CBool(TargetDataArr(1)), CBool(TargetDataArr(2)), CInt(XTARGETS(XTARGETS.Count).TargetInfo.TARG_ID), TargetDataArr(6), False)
                    End If
                End If


            Next

            ' The grid easting and northing come from fields 5 and 6 of the project's
            ' pipe-separated geomagnetics string. In US-feet mode, output is scaled by 3.2808333…,
            ' which is feet per metre in US survey feet.
            If blnCreateTRS = True Then
                Geo.InitGeodetics(CurProject.GeoMagnetics, My.Settings.MagneticFile, CalculateTRS)
                With Geo
                    If LENUNIT Then
                        .Output_LinearConversion = 3.2808333333333333
                        .Output_LinearUnit = "USFEET"
                    Else
                        .Output_LinearConversion = 1
                        .Output_LinearUnit = "METERS"
                    End If
                End With
                GeodeticVariable = CurProject.GeoMagnetics
                Dim geopt() As String = GeodeticVariable.Split("|")
                Geo.Grid_Easting_X = geopt(5)
                Geo.Grid_Northing_Y = geopt(6)
                Geo.DoGeodeticCalculations(False)

                With Geo
                    .GetGeoDeticsInfo(CurProject.GeoMagnetics, My.Settings.MagneticFile, .Input_DecLatitude, .Input_DecLongitude, blnCreateTRS, -999, -1, -1, "")

                End With
                ' blnCreateTRS is passed into GetGeoDeticsInfo and is checked again here before
                ' the section key is added.
                If blnCreateTRS = True Then
                    CheckAddSectionForCopyAndPaste(Geo.strSectionKey)
                End If

            End If
            ' The target-processing counters are reset for the next render.
            indexTargetNeedProcessed = 0
            LoopTime = 0

            RenderTV(0, True)
            If countStr <> "" Then
                MessageBox.Show("The following objects failed to paste because:" & vbCrLf & countStr, "Copy And Paste Report", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

            RenderTV(0, True)
            ' The scratch-pad name is the text before the first "]" once the "[" characters are
            ' removed. For example, "[Pad A]" becomes "Pad A]", InStr returns 6, and Substring(0,
            ' 5) gives "Pad A". With no "]", Substring gets -1 and throws into the Catch.
            Dim Tempstring = DataFilePath.Replace("[", "")
            Dim endchar = InStr(Tempstring, "]")
            Tempstring = Tempstring.Substring(0, endchar - 1)
            strScratchPad = Tempstring
            SaveSetting(strAppName, "Form3DSettings", "strScratchPad", strScratchPad)
            ' Outside Field usage, the pasted IDs go to the viewer. TVDSSID is never added to in
            ' this method, so it is passed empty.
            If intViewer <> TypeUsage.Field Then


                ' Each ID string holds the pasted slot or well IDs, each followed by a pipe, and the
                ' trailing pipe is removed here.
                SlotID = SlotID.Trim(CType("|", Char))
                WellID = WellID.Trim(CType("|", Char))
                LeaseLineID = LeaseLineID.Trim(CType("|", Char))
                HardLineID = HardLineID.Trim(CType("|", Char))
                TVDSSID = TVDSSID.Trim(CType("|", Char))

                LT_Viewer.UpdateColWellsAfterPasting(SlotID, WellID, LeaseLineID, HardLineID, TVDSSID)
                ' When saving is manual, the user chooses whether to upload. Otherwise the upload
                ' happens without asking.
                If LT_Viewer.SaveManuallyOnServer Then
                    Dim boxresult As System.Windows.Forms.DialogResult = MessageBox.Show("Do you want to save the pasted data to the remote server?", "Save Data To Remote Server", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                    If boxresult = Windows.Forms.DialogResult.Yes Then
                        LT_Viewer.UpdatePastedWellsToRemoteServer(SlotID, WellID, LeaseLineID, HardLineID, TVDSSID)
                    End If
                Else
                    LT_Viewer.UpdatePastedWellsToRemoteServer(SlotID, WellID, LeaseLineID, HardLineID, TVDSSID)
                End If
            End If
            MessageBox.Show("Successfully pasted data from scratch pad.")

        Catch ex As Exception
            ' The backup is copied over the current HawkEyeFilePath, which may already be the
            ' newly created file if the failure came after it was switched.
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End If
            System.IO.File.Copy(BackUpDataFile, HawkEyeFilePath, True)
            SaveSetting(strAppName, "Form3DSettings", "DoubleClickedFilePath", HawkEyeFilePath)


            MessageBox.Show("Failed to paste data.")


            ProcessInputFormat(2, True, "", False)


        Finally
            ' This runs on every exit, including the early Exit Sub lines. BigArr is rebuilt as
            ' 201 by 7, which allows row indexes 0 to 200, and clearing the clipboard keeps the
            ' same text from being pasted twice.
            strFilePath = Nothing
            BigArr = New String(200, 6) {}
            Clipboard.Clear()
            LoadCurveButtons(0)
        End Try

    End Sub


End Class
