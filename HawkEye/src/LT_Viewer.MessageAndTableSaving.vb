' Sends operator messages and job data to a WITSML store, an Azure job record or SQL tables, and
' derives rig state from drilling readings. The two server message routines wrap text in a CDATA
' section, place it in a one-element well or wellbore array, serialize that with
' Program.SerializeObject and send it with WMLS_UpdateInStore. SaveDataTableToTablesTrack fills a
' named DataSet_Target table from its adapter (optionally, for targets), writes it as XML and
' stores it in a column of TablesTrack or NavHawkEyeTables whose row ID is curJob.pdtID. The
' pressure and activity helpers read and write module-level fields such as PressOffBottom,
' LastBitDepth and MOVINGFLAG, so each result depends on the calls made before it.
Option Explicit On
Imports System
Imports System.Math
Imports WITSML_1_3_1_1
imports vb = Microsoft.VisualBasic
Imports System.Drawing.Printing


Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Web.Services.Protocols
Imports System.IO
Imports GemBox.Spreadsheet

Partial Module LT_Viewer

    ''' <summary>
    ''' Sends frm3D's current instant message as part of the job's well, in one WMLS_UpdateInStore
    ''' call for the "well" object type. Any exception is logged and reported by a message box; the
    ''' return code is compared with 1 but nothing follows from it.
    ''' </summary>
    Sub SaveMessagesToServer()
        Dim wmlsCurrentWells As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
        Dim myWells As New obj_wells
        ' Upper bound 0 gives exactly one slot; that element goes to AddMessagesforWell and the
        ' whole array then becomes myWells.well.
        Dim myWellArr(0) As obj_well
        Dim WMLS_GetCapResult As String = ""
        Dim result As Short
        Dim xMessage As String = frm3D.GetInstantMessage
        Try
            Dim sampleReturn As String
            sampleReturn = xMessage
            ' The CDATA wrapper lets message text carry characters such as < and & without
            ' escaping in the serialized XML; it stays one section only while the text itself
            ' contains no "]]>".
            sampleReturn = sampleReturn.Insert(0, "<![CDATA[")
            sampleReturn = sampleReturn.Insert(sampleReturn.Length, "]]>")
            AddMessagesforWell(myWellArr(0), curJob.welluid, sampleReturn)

            myWells.well = myWellArr
            Dim serverXML As String = Program.SerializeObject(myWells, GetType(obj_wells))
            result = wmlsCurrentWells.WMLS_UpdateInStore("well", serverXML, "", "", WMLS_GetCapResult)
            If (result = 1) Then
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Failed to update data to server")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Builds one message record ahead of the stored history. The input box is cleared in Finally
    ''' whether or not building succeeds.
    ''' </summary>
    Sub SaveMessageToDB()
        ' An empty box returns at once, so GetMessagesFromDB is not called and nothing is cleared.
        If frm3D.txtMessage.Text = "" Then Exit Sub
        Try
            Dim RawMsgStr As String = GetMessagesFromDB()
            Dim NewStr As String
            ' Fields are joined by backticks: machine name, UTC time in the fixed "MM-dd-yyyy
            ' HH:mm:ss" form, message text, then the receiver index.
            NewStr = My.Computer.Name & "`" & Format(Now.ToUniversalTime, "MM-dd-yyyy HH:mm:ss") & "`" & frm3D.txtMessage.Text & "`"
            ' With no receiver selected, SelectedIndex is -1 and 0 is written, the same value as
            ' the first entry. The new record comes before "|" and the earlier text, so the
            ' history runs newest first.
            NewStr &= IIf(frm3D.cmbReceiver.SelectedIndex = -1, 0, frm3D.cmbReceiver.SelectedIndex) & "|" & RawMsgStr
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Failed to update data to server")
        Finally
            frm3D.txtMessage.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Wellbore form of the message send: the record is prepended to the text returned by
    ''' CheckMessages_Wellbore and sent on the "wellbore" object type under WellboreUid_Message.
    ''' </summary>
    Sub SaveMessagesToServer_Wellbore()
        If frm3D.txtMessage.Text = "" Then Exit Sub
        Dim xReturnOriginalMessage As String = CheckMessages_Wellbore()
        Dim wmlsCurrentWells As New WMLS(CurrentServer.URL, CurrentServer.Username, CurrentServer.Password)
        Dim myWells As New obj_wellbores
        Dim myWellArr(0) As obj_wellbore
        Dim WMLS_GetCapResult As String = ""
        Dim result As Short
        Dim xMessage As String
        ' The timestamp here uses the default string conversion of a Date, so its layout follows
        ' the current culture rather than the fixed format used in SaveMessageToDB.
        xMessage = My.Computer.Name & "`" & Now.ToUniversalTime & "`" & frm3D.txtMessage.Text & "`"
        xMessage &= IIf(frm3D.cmbReceiver.SelectedIndex = -1, 0, frm3D.cmbReceiver.SelectedIndex) & "|" & xReturnOriginalMessage
        Try
            Dim sampleReturn As String
            sampleReturn = xMessage
            sampleReturn = sampleReturn.Insert(0, "<![CDATA[")
            sampleReturn = sampleReturn.Insert(sampleReturn.Length, "]]>")
            AddMessagesforWellbore(myWellArr(0), WellboreUid_Message, sampleReturn)

            myWells.wellbore = myWellArr
            Dim serverXML As String = Program.SerializeObject(myWells, GetType(obj_wellbores))
            result = wmlsCurrentWells.WMLS_UpdateInStore("wellbore", serverXML, "", "", WMLS_GetCapResult)
            If (result = 1) Then
            End If
        Catch ex As Exception
            LogException(ex)
            MessageBox.Show("Failed to update data to server")
        Finally
            ' Clearing in Finally empties the box after both success and failure; an empty box
            ' never gets this far because of the check at the top.
            frm3D.txtMessage.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Runs only when SaveCompressCData and UseGZipToCompress are both set and playback is off;
    ''' otherwise it returns without touching the server.
    ''' </summary>
    Sub SaveWellToServerWithCDATA()
        If SaveCompressCData = False Then Exit Sub
        If IsPlaybackMode Then Exit Sub
        If UseGZipToCompress = False Then Exit Sub
        Dim dt2Start2 As DateTime = Now()
        Try

            Dim cDataStr As String = frm3D.GetCDATA
            Dim sampleReturn As String
            sampleReturn = cDataStr
            ' Compression happens before the CDATA wrapper is added, so the section holds the
            ' compressed form, not the raw frm3D.GetCDATA text.
            sampleReturn = frm3D.CompressData(sampleReturn)
            sampleReturn = sampleReturn.Insert(0, "<![CDATA[")
            sampleReturn = sampleReturn.Insert(sampleReturn.Length, "]]>")
            ' The job's wellbore, trajectory, time-log and depth-log uids identify where
            ' UpdateAzureJobData stores the wrapped data.
            UpdateAzureJobData(curJob.wbuid, curJob.trajuid, sampleReturn, "", curJob.timeloguid, curJob.depthloguid, False, False)
        Catch ex As Exception
            LogException(ex)
            ' Failures are always logged but are shown to the user only in DebugMode.
            If DebugMode Then MessageBox.Show("Failed to update data to server", "SaveWellToServer")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Picks a DataSet_Target table by name, fills it, serializes it to XML in a StringWriter and
    ''' stores that text in the column named after the table. A name matching no case leaves the
    ''' writer empty, and the empty string is still saved.
    ''' </summary>
    Sub SaveDataTableToTablesTrack(ByRef SqlConnection As SqlClient.SqlConnection, TableName As String, Optional Refill As Boolean = True)
        ' In playback mode nothing is read or written.
        If IsPlaybackMode Then Exit Sub
        Dim dt2Start2 As DateTime = Now()
        Using writer As TextWriter = New StringWriter()
            Try
                Dim SavedString As String
                ' Lowercasing makes the match case-insensitive, so "SurvInfo" selects the survinfo
                ' branch.
                Select Case TableName.ToLower
                    Case "winfield"
                        frm3D.WinFieldTableAdapter.Fill(frm3D.DataSet_Target.WinField)
                        frm3D.DataSet_Target.WinField.WriteXml(writer)
                    Case "tblprojects"
                        frm3D.TblProjectsTableAdapter.Fill(frm3D.DataSet_Target.tblProjects)
                        frm3D.DataSet_Target.tblProjects.WriteXml(writer)
                    Case "struct"
                        frm3D.StructTableAdapter.Fill(frm3D.DataSet_Target.Struct)
                        frm3D.DataSet_Target.Struct.WriteXml(writer)
                    Case "tblstructformation"
                        frm3D.TblStructFormationTableAdapter.Fill(frm3D.DataSet_Target.tblStructFormation)
                        frm3D.DataSet_Target.tblStructFormation.WriteXml(writer)
                    Case "slots"
                        frm3D.SlotsTableAdapter.Fill(frm3D.DataSet_Target.Slots)
                        frm3D.DataSet_Target.Slots.WriteXml(writer)

                    Case "survinfo"
                        frm3D.SurvinfoTableAdapter.Fill(frm3D.DataSet_Target.survinfo)
                        frm3D.DataSet_Target.survinfo.WriteXml(writer)
                    Case "surveys"
                        frm3D.SURVEYSTableAdapter.Fill(frm3D.DataSet_Target.SURVEYS)
                        frm3D.DataSet_Target.SURVEYS.WriteXml(writer)
                    Case "annotationforcurves"
                        frm3D.AnnotationForCurvesTableAdapter.Fill(frm3D.DataSet_Target.AnnotationForCurves)
                        frm3D.DataSet_Target.AnnotationForCurves.WriteXml(writer)
                    Case "tblprojectitems"
                        frm3D.TblprojectitemsTableAdapter.Fill(frm3D.DataSet_Target.tblprojectitems)
                        frm3D.DataSet_Target.tblprojectitems.WriteXml(writer)
                    Case "targets"
                        ' Refill is honoured only for targets. With False, the in-memory TARGETS
                        ' rows, including edits not yet saved, are written as they are. Every
                        ' other table is always reloaded from the database first. The refill
                        ' updates the rows in place by TARG_ID, as XTARGETS holds them.
                        frm3D.TARGETSTableAdapter1.ClearBeforeFill = False
                        If Refill Then frm3D.TARGETSTableAdapter1.Fill(frm3D.DataSet_Target.TARGETS)
                        ' ClearBeforeFill is set back to True so later fills of TARGETS clear the
                        ' table first as usual.
                        frm3D.TARGETSTableAdapter1.ClearBeforeFill = True
                        frm3D.DataSet_Target.TARGETS.WriteXml(writer)
                    Case "winsurv3dsettings"
                        frm3D.WinSURV3DSettingsTableAdapter1.Fill(frm3D.DataSet_Target.WinSURV3DSettings)
                        frm3D.DataSet_Target.WinSURV3DSettings.WriteXml(writer)
                    Case "targpoly"
                        frm3D.TARGPOLYTableAdapter.Fill(frm3D.DataSet_Target.TARGPOLY)
                        frm3D.DataSet_Target.TARGPOLY.WriteXml(writer)
                    Case "tblwellpathformation"
                        frm3D.TblWellpathFormationTableAdapter.Fill(frm3D.DataSet_Target.tblWellpathFormation)
                        frm3D.DataSet_Target.tblWellpathFormation.WriteXml(writer)
                    Case "tblwellpathcasing"
                        frm3D.TblWellPathCasingTableAdapter.Fill(frm3D.DataSet_Target.tblWellPathCasing)
                        frm3D.DataSet_Target.tblWellPathCasing.WriteXml(writer)
                    Case "tbljob"
                        frm3D.TblJOBTableAdapter.Fill(frm3D.DataSet_Target.tblJOB)
                        frm3D.DataSet_Target.tblJOB.WriteXml(writer)
                    Case "tblbhainfo"
                        frm3D.TblBHAINFOTableAdapter.Fill(frm3D.DataSet_Target.tblBHAINFO)
                        frm3D.DataSet_Target.tblBHAINFO.WriteXml(writer)
                    Case "tblbhaitems"
                        frm3D.TblBHAitemsTableAdapter.Fill(frm3D.DataSet_Target.tblBHAitems)
                        frm3D.DataSet_Target.tblBHAitems.WriteXml(writer)
                    Case "tbljobunits"
                        frm3D.TblJOBUNITSTableAdapter.Fill(frm3D.DataSet_Target.tblJOBUNITS)
                        Dim Units As String
                        ' The row-count check keeps an empty table from throwing on Rows(0).
                        If frm3D.DataSet_Target.tblJOBUNITS.Rows.Count > 0 Then
                            Units = frm3D.DataSet_Target.tblJOBUNITS.Rows(0).Item(0)
                        End If
                        frm3D.DataSet_Target.tblJOBUNITS.WriteXml(writer)

                    Case "tbljobdate"
                        frm3D.TbljobdateTableAdapter.Fill(frm3D.DataSet_Target.tbljobdate)
                        frm3D.DataSet_Target.tbljobdate.WriteXml(writer)
                    Case "tbljobdateitems"
                        frm3D.TbljobdateitemsTableAdapter.Fill(frm3D.DataSet_Target.tbljobdateitems)
                        frm3D.DataSet_Target.tbljobdateitems.WriteXml(writer)
                    Case "tblbhahydinputs"
                        frm3D.TBLBHAHYDINPUTSTableAdapter.Fill(frm3D.DataSet_Target.TBLBHAHYDINPUTS)
                        frm3D.DataSet_Target.TBLBHAHYDINPUTS.WriteXml(writer)
                    Case "tbljobcasing"
                        frm3D.TbljobcasingTableAdapter.Fill(frm3D.DataSet_Target.tbljobcasing)
                        frm3D.DataSet_Target.tbljobcasing.WriteXml(writer)
                End Select
                ' The connection is opened only after the table has been filled and written, so an
                ' exception from a fill skips the database work.
                OpenSQL_Connection(SqlConnection)
                SavedString = writer.ToString()
                ' A column name cannot be a parameter, so the table name is bracket-quoted with
                ' any "]" doubled to keep it a single identifier; "a]b" becomes "[a]]b]".
                Dim SafeTableName As String = "[" & TableName.Replace("]", "]]") & "]"
                ' Concatenating with "" turns pdtID into a String for the @ID parameters.
                Dim JobID As String = "" & curJob.pdtID
                ' Two storage paths: with compression, the text goes into TablesTrack; without it,
                ' a byte array goes into NavHawkEyeTables.
                If UseGZipToCompress Then
                    Dim sampleReturn As String
                    sampleReturn = frm3D.CompressData(SavedString)
                    sampleReturn = InsertDelimeter(sampleReturn)
                    ' This only updates an existing TablesTrack row; if no row has this ID, zero
                    ' rows are affected and nothing is stored.
                    Dim UpdateTarget As String = "UPDATE TablesTrack SET " & SafeTableName & " = @Data WHERE ID = @ID"
                    Using cmdTarget As New SqlClient.SqlCommand(UpdateTarget, SqlConnection)
                        cmdTarget.Parameters.AddWithValue("@Data", sampleReturn)
                        cmdTarget.Parameters.AddWithValue("@ID", JobID)
                        cmdTarget.ExecuteNonQuery()
                    End Using
                Else
                    ' The inner Try gives this path its own error caption and keeps its failures
                    ' from reaching the outer handler.
                    Try
                        Dim ValRes1 As String
                        ValRes1 = "SELECT ID FROM NavHawkEyeTables WHERE ID = @ID"
                        Dim cmd = New SqlClient.SqlCommand(ValRes1, SqlConnection)
                        cmd.Parameters.AddWithValue("@ID", JobID)
                        Dim rdr As SqlClient.SqlDataReader = cmd.ExecuteReader
                        ' The reader is closed on both branches before the next command runs on
                        ' the same connection. A missing row is inserted first, so the UPDATE
                        ' below always has a row to change.
                        If rdr.HasRows Then
                            rdr.Close()
                        Else
                            rdr.Close()
                            ValRes1 = "INSERT INTO NavHawkEyeTables (ID, DateTimeCreated) VALUES (@ID, @Created)"
                            Dim cmd2 = New SqlClient.SqlCommand(ValRes1, SqlConnection)
                            cmd2.Parameters.AddWithValue("@ID", JobID)
                            ' Times are stored as UTC strings with milliseconds, in the form
                            ' year-month-dayThour:minute:second.fff.
                            cmd2.Parameters.AddWithValue("@Created", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
                            cmd2.ExecuteNonQuery()
                        End If

                        ' WriteFastSerializer turns the XML text into the bytes stored in the
                        ' table's column.
                        Dim XXsampleReturn As Byte() = WriteFastSerializer(SavedString, curJob.wellname, "Vcurve", "", True, False)
                        Dim UpdateSurvey1_1 = "UPDATE NAVHawkEyeTables SET " & SafeTableName & " = @ArrByte, DateTimeModified = @Modified WHERE ID = @ID"
                        Using cmd1_1 As New SqlClient.SqlCommand(UpdateSurvey1_1, SqlConnection)
                            ' Create and prepare an SQL statement.
                            cmd1_1.Parameters.Add(New SqlClient.SqlParameter("@ArrByte", XXsampleReturn))
                            cmd1_1.Parameters.AddWithValue("@Modified", Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fff"))
                            cmd1_1.Parameters.AddWithValue("@ID", JobID)
                            cmd1_1.ExecuteNonQuery()
                        End Using
                        If DebugMode Then
                            ' Timing is reported only for survinfo in DebugMode; GetUpperBound(0)
                            ' is the array length minus one.
                            If TableName.ToLower = "survinfo" Then GetTimeSpan(dt2Start2, "Fast Serialized and Saved To Database: array's dimension = " & XXsampleReturn.GetUpperBound(0))
                        End If

                    Catch ex As Exception
                        LogException(ex)
                        If DebugMode Then MessageBox.Show("Table = " & TableName & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Save Data To NAVHawkEyeTables")
                    End Try
                End If
            Catch ex As Exception
                LogException(ex)
                If DebugMode Then MessageBox.Show("Table = " & TableName & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "SaveDataTableToTablesTrack")
            Finally
                writer.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the viewer is not the Field type, LockSystemTrajectory is set and the
    ''' curve's uppercased TrajUid starts with "HE_RT_"; for example, "he_rt_01" becomes "HE_RT_01"
    ''' and gives True. A blank uid gives False.
    ''' </summary>
    Function CheckSystemTrajectory(ByVal CurveID As Integer, ByVal ShowMessage As Boolean) As Boolean
        If intViewer <> TypeUsage.Field Then
            If LockSystemTrajectory Then
                Dim xTraj As String = CurXSurveys(CStr(CurveID)).TrajUid.ToUpper
                If xTraj = " " Then Return False
                If xTraj = "" Or xTraj = " " Then
                    Return False
                End If
                If Not xTraj.StartsWith("HE_RT_") Then Return False
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Stores the project's north reference and unit; a unit of 0 selects metres and any other
    ''' value selects feet, so 1 or 2 both give ft.
    ''' </summary>
    Sub GetUpdateProjectWitSML(ByVal ProjectNorthRef As Short, ByVal ProjectLenUnit As Short)
        ProjectWITSMLNorthRef = ProjectNorthRef
        ProjectWITSMLUnit = ProjectLenUnit
        If ProjectWITSMLUnit = 0 Then
            LengthUnit = WITSML_1_3_1_1.lengthUom.m

        Else
            LengthUnit = WITSML_1_3_1_1.lengthUom.ft
        End If
    End Sub
    ''' <summary>
    ''' Keeps separate pressure and flow readings for on bottom and off bottom in module fields. The
    ''' bit counts as on bottom when it is within fuzzyValueOnBottom of hole depth. An on-bottom
    ''' reading is taken only after an off-bottom flow has been recorded.
    ''' </summary>
    Sub GetOnOffBottomPress(HoleDepth As Double, BitDepth As Double, Pressure As Double, FlowRate As Double)
        Dim OnBottom As Boolean = IIf(Math.Abs(HoleDepth - BitDepth) < fuzzyValueOnBottom, True, False)
        ' Zero pressure with zero flow resets all four fields to -9999.25, the value the later
        ' checks treat as absent. The reset comes before the pressure test, so this case clears
        ' the fields and then returns.
        If Pressure = 0 AndAlso FlowRate = 0 Then
            PressOnBottom = -9999.25
            PressOffBottom = -9999.25
            FlowRateOnBottom = -9999.25
            FlowRateOffBottom = -9999.25
        End If
        ' Pressure below 10 is ignored and leaves the stored readings as they are.
        If Pressure < 10 Then Return
        If OnBottom Then
            If FlowRateOffBottom <> -9999.25 AndAlso FlowRateOffBottom > 0 Then
                ' The percentage difference is taken against the off-bottom flow: with 500 stored,
                ' a flow of 530 gives 6 and is recorded, while 560 gives 12 and keeps the old
                ' values.
                Dim XDiff As Double = Math.Abs(FlowRateOffBottom - FlowRate) / FlowRateOffBottom * 100
                If XDiff < 10 Then
                    PressOnBottom = CSng(Pressure)
                    FlowRateOnBottom = CSng(FlowRate)
                End If
            End If
        Else
            ' Off bottom, the latest reading always replaces the stored one, narrowed to Single.
            PressOffBottom = CSng(Pressure)
            FlowRateOffBottom = CSng(FlowRate)
        End If
    End Sub


    ''' <summary>
    ''' The result depends only on ActivityCode, looked up in WitsActivities.WITSACTIVITYDICT; any
    ''' exception from the lookup is logged and gives "".
    ''' </summary>
    Function GetActivityCode(NOFLOWINPUT As Boolean, ActivityCode As Integer, WOB As Double, HoleDepth As Double, BitDepth As Double, Flowrate As Double, RPM As Double, Torque As Double) As String
        Try

            GetActivityCode = WitsActivities.WITSACTIVITYDICT(ActivityCode).Activity
        Catch ex As Exception
            LogException(ex)
            GetActivityCode = ""
        End Try
    End Function
    ''' <summary>
    ''' True only when the bit is exactly at hole depth, RPM is not positive and flow is nonzero;
    ''' for example, 1000, 1000, 450, 0 gives True, and RPM 5 gives False.
    ''' </summary>
    Public Function GetSlidingSegments(HoleDepth As Double, BitDepth As Double, Flowrate As Double, RPM As Double) As Boolean
        Try
            If HoleDepth <> BitDepth Then Return False
            If RPM > 0 Then Return False
            If Flowrate = 0 Then Return False
            Return True
        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Classifies rig activity by rules checked in order, and each later match overwrites the
    ''' earlier one. Each call stores BitDepth in LastBitDepth and sets MOVINGFLAG, so movement is
    ''' always measured against the previous call.
    ''' </summary>
    Function GetActivityCode_Backup(WOB As Double, HoleDepth As Double, BitDepth As Double, Flowrate As Double, RPM As Double) As String
        Try
            Dim xActivityCode As String = ""
            Dim OnBottom As Boolean = IIf(HoleDepth = BitDepth, True, False)
            Dim WithFlow As Boolean = IIf(Flowrate > 0, True, False)
            Dim WithRPM As Boolean = IIf(RPM > 0, True, False)
            Dim WithWOB As Boolean = IIf(WOB > 0, True, False)
            Dim ConnectionAtBit As Double = (HoleDepth - BitDepth)
            ' The divisor is 1 or 3.28, always positive, so it never changes the sign of
            ' MovingDirection or the flag chosen from it.
            Dim IsAtBot As Double = IIf(LENUNIT, 1, 3.28)
            Dim MovingDirection As Double
            MovingDirection = (BitDepth - LastBitDepth) / IsAtBot
            LastBitDepth = BitDepth
            If MovingDirection > 0 Then
                MOVINGFLAG = DRILLINGDIRECTION.GIH
            ElseIf MovingDirection = 0 Then
                MOVINGFLAG = DRILLINGDIRECTION.STANDING
            ElseIf MovingDirection < 0 Then
                MOVINGFLAG = DRILLINGDIRECTION.POOH
            End If
            ' Off bottom with flow, standing, WOB, no RPM and a gap of 5 matches Circulating and
            ' then MWD Survey, so MWD Survey is returned; Off Bottom also needs RPM, so it does
            ' not apply. When no rule matches, for example on bottom with no flow, "" is returned.
            If OnBottom And WithFlow And WithRPM Then xActivityCode = "Drilling"
            If OnBottom And WithFlow And Not WithRPM Then xActivityCode = "Sliding"
            If Not OnBottom And WithFlow And WithRPM And (MOVINGFLAG = DRILLINGDIRECTION.GIH Or MOVINGFLAG = DRILLINGDIRECTION.POOH) And Not WithWOB Then xActivityCode = "Reaming"
            If Not OnBottom And WithFlow And MOVINGFLAG = DRILLINGDIRECTION.STANDING And WithWOB Then xActivityCode = "Circulating"
            If Not OnBottom And WithFlow And MOVINGFLAG = DRILLINGDIRECTION.STANDING And WithWOB And ConnectionAtBit < 10 And Not WithRPM Then xActivityCode = "MWD Survey"
            If Not OnBottom And WithFlow And MOVINGFLAG = DRILLINGDIRECTION.STANDING And WithWOB And ConnectionAtBit > 0.2 And WithRPM Then xActivityCode = "Off Bottom"
            If Not OnBottom And Not WithFlow And MOVINGFLAG = DRILLINGDIRECTION.GIH And WithWOB Then xActivityCode = "GIH"
            If Not OnBottom And Not WithFlow And MOVINGFLAG = DRILLINGDIRECTION.POOH And WithWOB Then xActivityCode = "POOH"
            ' Connection requires no WOB while GIH and POOH require WOB, so those rules never
            ' overwrite one another.
            If Not OnBottom And Not WithFlow And Not WithWOB And ConnectionAtBit > 25 Then xActivityCode = "Connection"
            Return xActivityCode
        Catch ex As Exception
            LogException(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes end MD minus curNavHoleDepth to the second control at two decimals, recolours it and
    ''' returns that text converted back to Double. For example, 1250.5 minus 1200.123 shows "50.38"
    ''' and returns 50.38. Non-numeric input leaves the control unchanged and returns -99999.99.
    ''' </summary>
    Public Function UpdateDistToNext(ByVal controlEndMD As Control, ByRef controlDistToNext As Control) As Double
        If IsNumeric(controlEndMD.Text) = True Then
            Dim DistToNext As Double = CDbl(controlEndMD.Text) - curNavHoleDepth
            controlDistToNext.Text = Format(DistToNext, "0.00")
            frm3D.ChangeBackColor(controlDistToNext, DistanceToNext_Orange)
            Return controlDistToNext.Text
        Else
            Return -99999.99
        End If
    End Function
End Module
