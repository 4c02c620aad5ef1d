' Imports a project into a fresh copy of the local database, and reads single tables back from the
' per-job tracking tables. SetConnectString points every table adapter at one connection string.
' UpdateProjectFromCDATA copies the template file, repoints the adapters and writes each table of
' an XML document through them. ReadTableDataFromTablesTrack and
' ReadTableDataFromFastSerializedData fetch one column for the current job's ID, decode it to XML
' and load it into a table. RT_CheckTimes and RT_UpdateTimes keep that job's row in TablesTrack;
' RT_CheckTimes' result matches what RT_UpdateTimes expects in blnUpdate.
Imports System.Drawing.Drawing2D
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports HawkEye.GeneralModule
Imports GemBox.Spreadsheet
Imports SVGToolFaces.SVGToolFace
Imports System.IO
Imports ShineitProject
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.AccessControl
Partial Public Class Form3D
    Inherits Form

    ''' <summary>
    ''' Typed adapters for the project tables, declared with events; each reads and writes through
    ''' whatever connection SetConnectString last gave it.
    ''' </summary>
    Friend WithEvents TblBHAitemsTableAdapter As Dataset_TargetTableAdapters.tblBHAitemsTableAdapter
    Friend WithEvents TblprojectitemsTableAdapter As Dataset_TargetTableAdapters.tblprojectitemsTableAdapter
    Friend WithEvents WinFieldTableAdapter As Dataset_TargetTableAdapters.WinFieldTableAdapter
    Friend WithEvents WinSURV3DSettingsTableAdapter1 As Dataset_TargetTableAdapters.WinSURV3DSettingsTableAdapter
    Friend WithEvents AnnotationForCurvesTableAdapter As Dataset_TargetTableAdapters.AnnotationForCurvesTableAdapter
    Friend WithEvents TbkCASING1TableAdapter As Dataset_TargetTableAdapters.tbkCASING1TableAdapter
    Friend WithEvents TblJOBUNITSTableAdapter As Dataset_TargetTableAdapters.tblJOBUNITSTableAdapter
    Friend WithEvents TbljobdateitemsTableAdapter As Dataset_TargetTableAdapters.tbljobdateitemsTableAdapter
    Friend WithEvents TblBHAINFOTableAdapter As Dataset_TargetTableAdapters.tblBHAINFOTableAdapter
    Friend WithEvents TbljobdateTableAdapter As Dataset_TargetTableAdapters.tbljobdateTableAdapter
    Friend WithEvents TBLBHAHYDINPUTSTableAdapter As Dataset_TargetTableAdapters.TBLBHAHYDINPUTSTableAdapter
    Friend WithEvents TBKTBLTOOLGROUPSTableAdapter As Dataset_TargetTableAdapters.TBKTBLTOOLGROUPSTableAdapter
    Friend WithEvents TbljobcasingTableAdapter As Dataset_TargetTableAdapters.tbljobcasingTableAdapter

    ''' <summary>
    ''' Every adapter gets the same string, so reads and writes that follow all reach one database
    ''' file; call it again whenever the working file changes.
    ''' </summary>
    Public Sub SetConnectString(ByVal strConnect As String)
        Me.WinFieldTableAdapter.Connection.ConnectionString = strConnect
        Me.TblProjectsTableAdapter.Connection.ConnectionString = strConnect
        Me.StructTableAdapter.Connection.ConnectionString = strConnect
        Me.TblStructFormationTableAdapter.Connection.ConnectionString = strConnect
        Me.TblprojectitemsTableAdapter.Connection.ConnectionString = strConnect
        Me.SlotsTableAdapter.Connection.ConnectionString = strConnect
        Me.SurvinfoTableAdapter.Connection.ConnectionString = strConnect
        Me.SURVEYSTableAdapter.Connection.ConnectionString = strConnect
        Me.AnnotationForCurvesTableAdapter.Connection.ConnectionString = strConnect
        Me.TblWellPathCasingTableAdapter.Connection.ConnectionString = strConnect
        Me.TblWellpathFormationTableAdapter.Connection.ConnectionString = strConnect
        Me.TARGETSTableAdapter1.Connection.ConnectionString = strConnect
        Me.TARGPOLYTableAdapter.Connection.ConnectionString = strConnect
        Me.WinSURV3DSettingsTableAdapter1.Connection.ConnectionString = strConnect
        Me.TblWellPlanningTableAdapter.Connection.ConnectionString = strConnect
        Me.TbkCASING1TableAdapter.Connection.ConnectionString = strConnect
        Me.TblJOBTableAdapter.Connection.ConnectionString = strConnect
        Me.TblBHAINFOTableAdapter.Connection.ConnectionString = strConnect
        Me.TblBHAitemsTableAdapter.Connection.ConnectionString = strConnect
        Me.TblJOBUNITSTableAdapter.Connection.ConnectionString = strConnect
        Me.TbljobdateTableAdapter.Connection.ConnectionString = strConnect
        Me.TbljobdateitemsTableAdapter.Connection.ConnectionString = strConnect
        Me.TBLBHAHYDINPUTSTableAdapter.Connection.ConnectionString = strConnect
        Me.TbljobcasingTableAdapter.Connection.ConnectionString = strConnect
        Me.TBKTBLTOOLGROUPSTableAdapter.Connection.ConnectionString = strConnect

    End Sub
    ''' <summary>
    ''' Builds a new working database from the template and imports the XML project into it; True
    ''' means the copy was made, even if some later table groups failed and were only logged.
    ''' </summary>
    Public Function UpdateProjectFromCDATA(ByVal strCDATA As String, ByVal UseGZipToCompress As Boolean) As Boolean
        Dim strStartDate As String = ""

        Try

            ' Example: "Well7.hawkeye" becomes "Well7.hawkeye.mdf"; a name already ending in
            ' ".mdf" is left as it is.
            If WorkingRTFile.EndsWith(".hawkeye") Then
                WorkingRTFile += ".mdf"
            End If
            ' Overwrites the working file with the file at DefaultRTPath, so every import starts
            ' from the template rather than from earlier data.
            System.IO.File.Copy(DefaultRTPath, WorkingRTFile, True)
            If Not System.IO.File.Exists(WorkingRTFile) Then
                Return False
            End If

            ' The file path is appended to strSQLLocalDB, so after this call every adapter writes
            ' into the fresh copy.
            Dim strConnect As String = strSQLLocalDB & WorkingRTFile
            SetConnectString(strConnect)
            If Not UseGZipToCompress Then
                ' Every CDATA opening and closing marker is removed, wherever it appears, leaving
                ' plain XML for ReadXml.
                strCDATA = strCDATA.Replace("<![CDATA[", "")
                strCDATA = strCDATA.Replace("]]>", "")
                Using s As TextReader = New StringReader(strCDATA)
                    Dim ds As DataSet = New Dataset_Target
                    ' With constraints enforced, data that breaks the typed dataset's keys or
                    ' relations makes ReadXml throw, which lands in the outer catch.
                    ds.EnforceConstraints = True
                    ds.ReadXml(s)

                    ' Whatever field number the XML carries, the first WinField row is saved with
                    ' Field_ID 1; a document with no WinField row throws here and goes to the
                    ' outer catch.
                    ds.Tables("WinField").Rows(0).Item("Field_ID") = 1

                    Dim dtStart As DateTime = Now
                    ' Tables are written one adapter call at a time in this fixed order; a failure
                    ' in any of these first eleven aborts the import through the outer catch,
                    ' while later groups have their own catches.
                    Dim i1 As Integer = Me.WinFieldTableAdapter.Update(ds.Tables("WinField"))
                    Dim i2 As Integer = Me.TblProjectsTableAdapter.Update(ds.Tables("TblProjects"))
                    Dim i3 As Integer = Me.StructTableAdapter.Update(ds.Tables("Struct"))
                    Dim i4 As Integer = Me.SlotsTableAdapter.Update(ds.Tables("Slots"))
                    Dim i5 As Integer = Me.SurvinfoTableAdapter.Update(ds.Tables("Survinfo"))
                    ' The stations are written in the order of their numbers, so each takes its own number back
                    ' (a station saved after the plan's is listed with its curve, before them).
                    Dim i6 As Integer = Me.SURVEYSTableAdapter.Update(ds.Tables("SURVEYS").Select("", "MD_ID"))
                    Dim i7 As Integer = Me.AnnotationForCurvesTableAdapter.Update(ds.Tables("AnnotationForCurves"))
                    Dim i8 As Integer = Me.TblprojectitemsTableAdapter.Update(ds.Tables("Tblprojectitems"))
                    Dim i9 As Integer = Me.TARGETSTableAdapter1.Update(ds.Tables("TARGETS"))
                    Dim i10 As Integer = Me.WinSURV3DSettingsTableAdapter1.Update(ds.Tables("WinSURV3DSettings"))
                    Dim i11 As Integer = Me.TARGPOLYTableAdapter.Update(ds.Tables("TARGPOLY"))
                    ' A failure in this group is logged and skips the rest of it, including the
                    ' innermost group, but tables already written stay in the database and the
                    ' method still returns True.
                    Try
                        Dim i12 As Integer = Me.TblWellpathFormationTableAdapter.Update(ds.Tables("TblWellpathFormation"))
                        Dim i13 As Integer = Me.TblWellPathCasingTableAdapter.Update(ds.Tables("TblWellPathCasing"))
                        Dim i14 As Integer = Me.TblJOBTableAdapter.Update(ds.Tables("TblJOB"))
                        Dim i15 As Integer = Me.TblBHAINFOTableAdapter.Update(ds.Tables("TblBHAINFO"))
                        Dim i16 As Integer = Me.TblBHAitemsTableAdapter.Update(ds.Tables("TblBHAitems"))

                        ' Failures in these last three tables are only logged (shown when
                        ' DebugMode is on), so the import still counts as successful.
                        Try
                            Dim i17 As Integer = Me.TblJOBUNITSTableAdapter.Update(ds.Tables("TblJOBUNITS"))
                            Dim I18 As Integer = Me.TBLBHAHYDINPUTSTableAdapter.Update(ds.Tables("TBLBHAHYDINPUTS"))
                            Dim i19 As Integer = Me.TbljobcasingTableAdapter.Update(ds.Tables("tbljobcasing"))

                        Catch ex As Exception
                            LogException(ex, "", "")
                            If DebugMode Then
                                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "TBLBHAHYDINPUTS")
                            End If
                        End Try


                    Catch ex As Exception
                        LogException(ex, "", "")
                        If DebugMode Then
                            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
                        End If

                    End Try
                    s.Close()
                End Using


            Else

            End If


            ' Reached on both branches: when UseGZipToCompress is True nothing is imported, yet
            ' the fresh template copy is kept, the shared ConnectString is updated and True is
            ' returned.
            ConnectString = strSQLLocalDB & WorkingRTFile
            SetConnectString(ConnectString)
            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateProjectFromCDATA")
            End If
            ' After a failure the path is reset to the application folder plus the job's welluid
            ' and ".hawkeye", and the template is copied there; a later call turns that name into
            ' "….hawkeye.mdf" before copying again.
            WorkingRTFile = My.Application.Info.DirectoryPath & "\" & LT_Viewer.curJob.welluid & ".hawkeye"
            System.IO.File.Copy(DefaultRTPath, WorkingRTFile, True)

            Return False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Loads one stored table for the current job from NAVHawkEyeTables into OutTable; any missing
    ''' row, null column, failed decode or exception gives False.
    ''' </summary>
    Public Function ReadTableDataFromFastSerializedData(ByVal TableName As String, ByRef OutTable As DataTable) As Boolean
        Dim sStr As String = ""
        Dim Ocmd As SqlCommand = Nothing
        Dim OConn As New SqlConnection(RTConnect)
        Dim sStart As String = ""
        Dim strStart As DateTime = Now
        Dim bln As Boolean = False
        Dim strEnd As DateTime = Now
        Dim blnLoadProject As Boolean = False
        Try
            Dim sProjectID As String = ""
            Dim sItemName As String = ""
            OConn.Open()
            ' The table name is spliced into the text as a column name, since parameters can only
            ' carry values; callers must pass a real column of NAVHawkEyeTables.
            sStr = "SELECT " & TableName & " FROM NAVHawkEyeTables WHERE ID = @ID "

            Ocmd = New SqlCommand(sStr, OConn)
            ' A job with no pdtID is looked up under an empty-string ID.
            Ocmd.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            Dim DR As SqlClient.SqlDataReader = Ocmd.ExecuteReader
            ' Only the first matching row is read.
            If DR.HasRows Then
                DR.Read()
                If Not Convert.IsDBNull(DR.Item(TableName)) Then
                    Dim b As Byte() = CType(DR.Item(TableName), Byte())

                    Dim sData As String = ""
                    ' The stored bytes go through ReadFastSerializer, and the XML text read below
                    ' comes from sData; when that call reports failure the method returns False.
                    bln = ReadFastSerializer(b, sData, True)
                    If bln Then
                        OutTable = New DataTable
                        ' A bare DataTable has no schema of its own, so the XML must carry one for
                        ' this read to succeed; otherwise the exception ends in the catch with
                        ' False.
                        OutTable.ReadXml(New StringReader(sData))

                        If Not OutTable Is Nothing Then
                            If OutTable.Rows.Count > 0 AndAlso OutTable.Columns.Count > 1 Then
                                MessageBox.Show(OutTable.Rows.Count & vbCrLf & OutTable.Rows(0).Item(1))
                            End If
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If

            Else
                Return False
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "ReadTableDataFromFastSerializedData")
            End If
            Return False
        Finally
            ' Runs on every exit, including the early returns, so the command is disposed and the
            ' connection closed each time.
            If Ocmd IsNot Nothing Then
                Ocmd.Dispose()
            End If
            OConn.Close()
            OConn = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Returns True when TablesTrack already has a row for the current job's ID; an error also
    ''' returns False, so it reads the same as "no row".
    ''' </summary>
    Public Function RT_CheckTimes() As Boolean
        Dim strStart As DateTime = Now
        Dim CMND As SqlClient.SqlCommand
        Dim RTCONN As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Try
            OpenSQL_Connection(RTCONN)
            Dim stSQL As String = "Select ID, Times From TablesTrack WHERE ID = @ID"
            CMND = New SqlClient.SqlCommand(stSQL, RTCONN)
            CMND.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            Dim DReader As SqlClient.SqlDataReader = CMND.ExecuteReader
            ' The row's contents are not read; only whether one exists matters, which tells a
            ' caller to pass blnUpdate True to RT_UpdateTimes.
            If DReader.HasRows Then


                Return True
            Else

                Return False
            End If

        Catch ex As Exception

            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RT_UpdateTimes")
            End If
            Return False
        Finally
            CloseSQL_Connection(RTCONN)
        End Try
    End Function
    ''' <summary>
    ''' Writes the job's timestamp to TablesTrack, updating the existing row when blnUpdate is True
    ''' and inserting one otherwise.
    ''' </summary>
    Public Function RT_UpdateTimes(ByVal Times As DateTime, ByVal blnUpdate As Boolean) As Boolean
        ' While changes from the server are being applied, nothing is written and the function
        ' returns False, its default value.
        If LT_Viewer.UpdatingChangesFromServer Then Exit Function
        Dim strStart As DateTime = Now
        Dim CMND As SqlClient.SqlCommand
        Dim RTCONN As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Try
            OpenSQL_Connection(RTCONN)
            Dim stSQL As String
            If blnUpdate Then
                stSQL = "UPDATE TablesTrack SET Times = @Times WHERE ID = @ID"
            Else
                stSQL = "INSERT INTO TablesTrack (Id, Times) Values (@ID, @Times)"
            End If
            CMND = New SqlClient.SqlCommand(stSQL, RTCONN)
            CMND.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            ' CStr formats the date with the current culture's settings, so the stored text
            ' follows that machine's date format.
            CMND.Parameters.AddWithValue("@Times", CStr(Times))
            ' The affected-row count is ignored: an UPDATE that matches no row still returns True,
            ' and an INSERT the database rejects goes to the catch and returns False.
            CMND.ExecuteNonQuery()

            Return True

        Catch ex As Exception

            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "RT_UpdateTimes")
            End If
            Return False
        Finally
            CloseSQL_Connection(RTCONN)
        End Try
    End Function
    ''' <summary>
    ''' Loads one table of the current job from the tracking data into the matching typed table of
    ''' InputDataset, and with ForceUpdate also writes it through that table's adapter.
    ''' </summary>
    Public Function ReadTableDataFromTablesTrack(ByVal tablename As String, ByVal InputDataset As Dataset_Target, ByVal ForceUpdate As Boolean) As Boolean
        Dim sStr As String
        Dim CMND As SqlClient.SqlCommand
        Dim RTCONN As SqlClient.SqlConnection = New SqlClient.SqlConnection(RTConnect)
        Dim strData As String = ""
        Dim strDeCompressed As String = ""
        Try
            OpenSQL_Connection(RTCONN)
            Dim sProjectID As String
            If tablename.ToLower.ToString = "tbkcasing" Then
                sProjectID = ""
            End If
            ' The class-level UseGZipToCompress setting picks the source: compressed text in
            ' TablesTrack, or fast-serialized bytes in NAVHawkEyeTables; in both the table name is
            ' the column name.
            If UseGZipToCompress = True Then
                sStr = "SELECT " & tablename & " FROM TablesTrack WHERE ID = @ID "

            Else
                sStr = "SELECT " & tablename & " FROM NAVHawkEyeTables WHERE ID = @ID "

            End If

            CMND = New SqlClient.SqlCommand(sStr, RTCONN)
            CMND.Parameters.AddWithValue("@ID", If(LT_Viewer.curJob.pdtID, ""))
            Dim DReader As SqlClient.SqlDataReader = CMND.ExecuteReader
            If DReader.HasRows Then
                DReader.Read()

                If UseGZipToCompress = True Then
                    If Convert.IsDBNull(DReader.Item(tablename)) OrElse DReader.Item(tablename) Is Nothing Then
                        Return False
                    Else
                        strData = DReader.Item(tablename)
                        ' The column text is decompressed with DeCompressData, and the result is
                        ' the XML to load.
                        strDeCompressed = DeCompressData(strData, False)
                    End If
                Else
                    If Convert.IsDBNull(DReader.Item(tablename)) OrElse DReader.Item(tablename) Is Nothing Then
                        Return False
                    Else
                        Dim b As Byte() = CType(DReader.Item(tablename), Byte())
                        ' When ReadFastSerializer reports failure, strDeCompressed stays empty and
                        ' that empty text is what the table read below receives.
                        Dim blnReadOK As Boolean = ReadFastSerializer(b, strData, True)
                        If blnReadOK Then
                            strDeCompressed = strData
                        End If
                    End If
                End If

            Else
                Return False
            End If

            ' The reader's connection is closed before loading, so the adapter writes below run on
            ' the adapters' own connections; the Finally closes it again.
            CloseSQL_Connection(RTCONN)
            Dim uncompressedSet As TextReader = New StringReader(strDeCompressed)

            ' Names are matched in lower case, so "TARGETS" and "targets" take the same branch;
            ' ReadXml adds the rows to the typed table, whose schema is already known.
            Select Case tablename.ToLower
                Case "winfield"
                    InputDataset.WinField.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.WinFieldTableAdapter.Update(InputDataset.WinField)
                    End If
                Case "tblprojects"
                    InputDataset.tblProjects.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblProjectsTableAdapter.Update(InputDataset.tblProjects)
                    End If
                Case "struct"
                    InputDataset.Struct.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.StructTableAdapter.Update(InputDataset.Struct)
                    End If
                Case "slots"
                    InputDataset.Slots.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.SlotsTableAdapter.Update(InputDataset.Slots)
                    End If
                Case "survinfo"
                    InputDataset.survinfo.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.SurvinfoTableAdapter.Update(InputDataset.survinfo)
                    End If
                Case "surveys"
                    InputDataset.SURVEYS.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.SURVEYSTableAdapter.Update(InputDataset.SURVEYS)
                    End If
                Case "tblprojectitems"
                    InputDataset.tblprojectitems.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblprojectitemsTableAdapter.Update(InputDataset.tblprojectitems)
                    End If
                Case "targets"
                    InputDataset.TARGETS.ReadXml(uncompressedSet)
                    ' Only targets with Targ_ID above zero are written, in ascending ID order; for
                    ' example IDs 3, 0 and 1 are sent as 1 then 3, and the row with 0 stays only
                    ' in the dataset.
                    Dim ros() As DataRow = InputDataset.TARGETS.Select("Targ_ID > 0", "Targ_ID Asc")

                    If ForceUpdate Then
                        Me.TARGETSTableAdapter1.Update(ros)
                    End If
                Case "winsurv3dsettings"
                    InputDataset.WinSURV3DSettings.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.WinSURV3DSettingsTableAdapter1.Update(InputDataset.WinSURV3DSettings)
                    End If
                Case "targpoly"
                    InputDataset.TARGPOLY.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TARGPOLYTableAdapter.Update(InputDataset.TARGPOLY)
                    End If
                Case "tblwellpathformation"
                    InputDataset.tblWellpathFormation.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblWellpathFormationTableAdapter.Update(InputDataset.tblWellpathFormation)
                    End If
                Case "tblwellpathcasing"
                    InputDataset.tblWellPathCasing.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblWellPathCasingTableAdapter.Update(InputDataset.tblWellPathCasing)
                    End If
                Case "tbljob"
                    InputDataset.tblJOB.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblJOBTableAdapter.Update(InputDataset.tblJOB)
                    End If
                Case "tblbhainfo"
                    InputDataset.tblBHAINFO.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblBHAINFOTableAdapter.Update(InputDataset.tblBHAINFO)
                    End If
                Case "tblbhaitems"
                    InputDataset.tblBHAitems.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblBHAitemsTableAdapter.Update(InputDataset.tblBHAitems)
                    End If
                Case "tblstructformation"
                    InputDataset.tblStructFormation.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblStructFormationTableAdapter.Update(InputDataset.tblStructFormation)
                    End If
                Case "tbkcasing"
                    InputDataset.tbkCASING1.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TbkCASING1TableAdapter.Update(InputDataset.tbkCASING1)
                    End If
                Case "tbljobunits"
                    InputDataset.tblJOBUNITS.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TblJOBUNITSTableAdapter.Update(InputDataset.tblJOBUNITS)
                    End If
                Case "tbljobdate"
                    InputDataset.tbljobdate.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TbljobdateTableAdapter.Update(InputDataset.tbljobdate)
                    End If
                Case "tbljobdateitems"
                    InputDataset.tbljobdateitems.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TbljobdateitemsTableAdapter.Update(InputDataset.tbljobdateitems)
                    End If
                Case "tblbhahydinputs"
                    InputDataset.TBLBHAHYDINPUTS.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TBLBHAHYDINPUTSTableAdapter.Update(InputDataset.TBLBHAHYDINPUTS)
                    End If
                Case "tbljobcasing"
                    InputDataset.tbljobcasing.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.TbljobcasingTableAdapter.Update(InputDataset.tbljobcasing)
                    End If
                Case "annotationforcurves"
                    InputDataset.AnnotationForCurves.ReadXml(uncompressedSet)
                    If ForceUpdate Then
                        Me.AnnotationForCurvesTableAdapter.Update(InputDataset.AnnotationForCurves)
                    End If
            End Select


            ' A table name that matches no case loads nothing yet still returns True.
            Return True
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, tablename)
            End If

            Return False
        Finally
            CloseSQL_Connection(RTCONN)
        End Try

    End Function


End Class
