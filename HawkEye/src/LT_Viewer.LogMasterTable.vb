' Reads and writes one row of the SQL Server table tblLogMaster, keyed by the current job's pdtID
' plus a wellbore UID and a log UID, and packs and unpacks the backtick-and-pipe curve-info string
' stored in that row. Every database method binds its key through AddKeyParameters, opens its own
' connection from RTConnect and closes it in Finally. The write methods first look the row up and
' insert a bare one if it is absent, then build an UPDATE SET clause from only the fields that
' have values, collecting the matching parameters in a list alongside it. UseGZipToCompress
' decides whether log XML is written as compressed text to ValidDates or as bytes to
' FastSerializedData, and GetDataFromTblLogMaster reads back the column that matches the mode.
' Errors are logged and swallowed, and are shown in a message box only in debug mode.
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports Gnostice.Documents
Imports System.Reflection

Partial Module LT_Viewer
    ''' <summary>
    ''' Binds the three key parameters that every query in this module uses in its WHERE clause or
    ''' INSERT values. A Nothing argument becomes an empty string, so each parameter always carries
    ''' a value.
    ''' </summary>
    Private Sub AddKeyParameters(ByVal Command As SqlCommand, ByVal WbUID As String, ByVal LogUID As String)
        Command.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
        Command.Parameters.AddWithValue("@WbUID", If(WbUID, ""))
        Command.Parameters.AddWithValue("@LogUID", If(LogUID, ""))
    End Sub
    ''' <summary>
    ''' Fills the ByRef outputs from the matching row. When no row exists, they are left as the
    ''' caller passed them. The method also sets the module fields strNoLogDates and JobMaxRow.
    ''' strXML is an input as well: if the caller passes "Empty", it is left unchanged and the
    ''' stored XML is not loaded. LogType is taken from the strStart column and DepthSurfaceData
    ''' from strEnd.
    ''' </summary>
    Public Sub GetDataFromTblLogMaster(ByVal WbUID As String, ByVal LogUID As String, ByRef usingUID As Boolean, ByRef strCurveInfos As String, ByRef strXML As String, ByRef LogType As String, ByRef DepthSurfaceData As String, ByRef FirstItem As String, ByRef LastItem As String, Optional ByRef outXMLstring As String = "")
        Dim MyCommand As SqlCommand
        Dim RowsAffected As Integer = -1
        Dim StartTime As DateTime = Now
        Dim MyConnection As New SqlConnection(RTConnect)
        Try
            Dim strQuery As String = ""
            ' The two select lists differ only in FastSerializedData. That column is fetched only
            ' when compression is off, which is the mode in which the update methods fill it.
            If UseGZipToCompress Then
                strQuery = "SELECT usingUID, strCurveInfos, strXML, strStart, NoLogDates, strEnd, StartDate, EndDate, MaxRow, " &
                    "ValidDates FROM tblLogMaster " &
                    "WHERE ID = @ID AND wbUID = @WbUID AND LogUID = @LogUID"
            Else
                strQuery = "SELECT usingUID, strCurveInfos, strXML, strStart, NoLogDates, strEnd, StartDate, EndDate, MaxRow, " &
                    "ValidDates, FastSerializedData FROM tblLogMaster " &
                    "WHERE ID = @ID AND wbUID = @WbUID AND LogUID = @LogUID"
            End If
            OpenSQL_Connection(MyConnection)
            MyCommand = New SqlCommand(strQuery, MyConnection)
            AddKeyParameters(MyCommand, WbUID, LogUID)
            Dim MyReader As SqlDataReader = MyCommand.ExecuteReader()
            'leave fields null if no log data present
            If MyReader.HasRows Then
                ' Only the first row is read. Any further rows with the same key are ignored.
                MyReader.Read()
                ' Each DBNull column maps to a default: False for usingUID, "0" for strEnd, 0 for
                ' MaxRow, and an empty string for the rest.
                usingUID = IIf(IsDBNull(MyReader.Item("usingUID")), False, MyReader.Item("usingUID"))
                strCurveInfos = IIf(IsDBNull(MyReader.Item("strCurveInfos")), "", MyReader.Item("strCurveInfos"))
                ' Passing "Empty" in strXML lets a caller skip the stored XML, which can be large,
                ' while still getting the other fields.
                If strXML <> "Empty" Then
                    If Not IsDBNull(MyReader.Item("strXML")) Then
                        strXML = MyReader.Item("strXML")
                    Else
                        strXML = ""
                    End If
                End If
                LogType = IIf(IsDBNull(MyReader.Item("strStart")), "", MyReader.Item("strStart"))
                ' strNoLogDates is module state rather than an output. The update methods store
                ' the UTC time of each write in this column.
                strNoLogDates = IIf(IsDBNull(MyReader.Item("NoLogDates")), "", MyReader.Item("NoLogDates"))
                DepthSurfaceData = IIf(IsDBNull(MyReader.Item("strEnd")), "0", MyReader.Item("strEnd"))
                FirstItem = IIf(IsDBNull(MyReader.Item("StartDate")), "", MyReader.Item("StartDate"))
                LastItem = IIf(IsDBNull(MyReader.Item("EndDate")), "", MyReader.Item("EndDate"))
                ' JobMaxRow is module state. The full update overload writes it back to maxRow, so
                ' a read followed by that update keeps the stored value unless something changes
                ' JobMaxRow in between.
                JobMaxRow = IIf(IsDBNull(MyReader.Item("MaxRow")), 0, MyReader.Item("MaxRow"))

                ' With compression off, the binary column is decoded first, and a nonblank result
                ' becomes the output XML.
                If Not UseGZipToCompress Then
                    If Not IsDBNull(MyReader.Item("FastSerializedData")) Then
                        Dim arr As Byte() = MyReader.Item("FastSerializedData")
                        Dim strValuesString As String = ""
                        ' A failed or blank decode leaves outXMLstring unchanged, so the
                        ' ValidDates fallback below still runs.
                        If ReadFastSerializer(arr, strValuesString, True) Then
                            If strValuesString.Trim <> "" Then
                                outXMLstring = strValuesString
                            End If
                        End If
                    End If
                End If
                'whether FastSerializer method run or error, still get data from ValidDates instead
                If outXMLstring = "" Then
                    If Not IsDBNull(MyReader.Item("ValidDates")) Then
                        outXMLstring = MyReader.Item("ValidDates")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Outputs assigned before the failure keep their new values, and the rest keep the
            ' caller's values.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in GetDataFromTblLogMaster")
        Finally
            CloseSQL_Connection(MyConnection)
        End Try
    End Sub
    ''' <summary>
    ''' Splits Input on "|" into one entry per curve, then splits each entry on "`" into up to nine
    ''' fields, writing field k of entry i into LogInfos(k, i). The caller must size the first
    ''' dimension to at least 0..8 and the second to the entry count. If the array is too small, the
    ''' exception is logged and the columns already filled stay filled. For example, "A`B`C`D" sets
    ''' (0,0)="A", (1,0)="B", (2,0)="C" and (3,0)="", and leaves rows 4 to 8 of column 0 untouched.
    ''' An empty Input leaves the array as it was.
    ''' </summary>
    Public Sub DecodeCurveInfos(ByVal Input As String, ByRef LogInfos(,) As String)
        Try
            If Input = "" Then Exit Sub
            Dim arr() As String = Input.Split(CChar("|"))
            Dim UpperBound As Integer = arr.GetUpperBound(0)
            For i As Integer = 0 To UpperBound
                Dim arr2() As String = arr(i).Split(CChar("`"))
                ' Fields that an entry lacks are not written, so those cells keep their previous
                ' contents.
                If arr2.GetUpperBound(0) >= 0 Then LogInfos(0, i) = arr2(0)
                If arr2.GetUpperBound(0) >= 1 Then LogInfos(1, i) = arr2(1)
                If arr2.GetUpperBound(0) >= 2 Then LogInfos(2, i) = arr2(2)
                ' Field 3 is written as an empty string, never with the stored text. A decode
                ' followed by EncodeCurveInfo therefore drops that field's value.
                If arr2.GetUpperBound(0) >= 3 Then LogInfos(3, i) = ""
                If arr2.GetUpperBound(0) >= 4 Then LogInfos(4, i) = arr2(4)
                If arr2.GetUpperBound(0) >= 5 Then LogInfos(5, i) = arr2(5)
                If arr2.GetUpperBound(0) >= 6 Then LogInfos(6, i) = arr2(6)
                If arr2.GetUpperBound(0) >= 7 Then LogInfos(7, i) = arr2(7)
                If arr2.GetUpperBound(0) >= 8 Then LogInfos(8, i) = arr2(8)
            Next
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "DecodeCurveInfos")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds one of curJob's four arrays, chosen by strLogType: "Time", "Time2" or "Depth", with
    ''' any other value selecting arrSurfDepth. The new array has one slot per "|" entry and
    ''' receives the second "`" field of each entry. Entries with fewer than two fields leave their
    ''' slot as Nothing. For example, "a`X|b" gives an array of length 2 holding "X" and Nothing. An
    ''' empty Input leaves all four arrays unchanged.
    ''' </summary>
    Public Sub GetCurveInfo(ByVal Input As String, ByVal strLogType As String)
        If Input = "" Then Exit Sub
        Dim arr() As String = Input.Split(CChar("|"))
        If strLogType = "Time" Then
            ReDim curJob.arrTime(arr.GetUpperBound(0))
            Dim UpperBound As Integer = arr.GetUpperBound(0)
            For i As Integer = 0 To UpperBound
                Dim arr2() As String = arr(i).Split(CChar("`"))
                If arr2.GetUpperBound(0) >= 1 Then curJob.arrTime(i) = arr2(1)
            Next
        ElseIf strLogType = "Time2" Then
            ReDim curJob.arrTime2(arr.GetUpperBound(0))
            Dim UpperBound As Integer = arr.GetUpperBound(0)
            For i As Integer = 0 To UpperBound
                Dim arr2() As String = arr(i).Split(CChar("`"))
                If arr2.GetUpperBound(0) >= 1 Then curJob.arrTime2(i) = arr2(1)
            Next
        ElseIf strLogType = "Depth" Then
            ReDim curJob.arrDepth(arr.GetUpperBound(0))
            ' The bound is read back from the array just resized, which equals arr's upper bound,
            ' so the loop covers the same range as the Time branches.
            Dim UpperBound As Integer = curJob.arrDepth.GetUpperBound(0)
            For i As Integer = 0 To UpperBound
                Dim arr2() As String = arr(i).Split(CChar("`"))
                If arr2.GetUpperBound(0) >= 1 Then curJob.arrDepth(i) = arr2(1)
            Next
        Else
            ReDim curJob.arrSurfDepth(arr.GetUpperBound(0))
            Dim UpperBound As Integer = curJob.arrSurfDepth.GetUpperBound(0)
            For i As Integer = 0 To UpperBound
                Dim arr2() As String = arr(i).Split(CChar("`"))
                If arr2.GetUpperBound(0) >= 1 Then curJob.arrSurfDepth(i) = arr2(1)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Reverses DecodeCurveInfos. Each column emits all nine fields joined by "`", with Nothing
    ''' written as empty, and the columns are joined by "|". For example, two columns with fields a
    ''' to i give "a`b`c`d`e`f`g`h`i|a`b`c`d`e`f`g`h`i". The first dimension must reach index 8.
    ''' </summary>
    Public Sub EncodeCurveInfo(ByRef Output As String, ByVal LogInfos(,) As String)
        Output = ""
        Dim UpperBound As Integer = LogInfos.GetUpperBound(1)
        For i As Integer = 0 To UpperBound
            Output = Output & LogInfos(0, i) & "`" & LogInfos(1, i) & "`" & LogInfos(2, i) & "`" & LogInfos(3, i) & "`" &
                LogInfos(4, i) & "`" & LogInfos(5, i) & "`" & LogInfos(6, i) & "`" & LogInfos(7, i) & "`" & LogInfos(8, i) & "|"
        Next
        ' TrimEnd removes every trailing "|", not only the final separator. A last field that
        ' itself ends in "|" therefore loses those characters.
        Output = Output.TrimEnd(CChar("|"))
    End Sub
    ''' <summary>
    ''' Makes sure the row exists, inserting it with strStart set to 'Depth' if needed. It then
    ''' updates usingUID, the dates, the curve infos, NoLogDates and the serialized InputLog. In
    ''' compressed mode the log goes to ValidDates; otherwise it goes to FastSerializedData. Whether
    ''' the dates are written depends on the module fields JobStartDate and JobEndDate, not on
    ''' FirstItem and LastItem.
    ''' </summary>
    Public Sub UpdateTblLogMaster_LWD(ByVal WbUID As String, ByVal LogUID As String, ByVal usingUID As Boolean, ByVal strCurveInfos As String, ByVal InputLog As WITSML_1_3_1_1.obj_logs, ByVal FirstItem As String, ByVal LastItem As String)
        Dim MyCommand As SqlCommand
        Dim RowsAffected As Integer = -1
        Dim MyConnection As New SqlConnection(RTConnect)
        Try
            Dim strQuery As String = "SELECT logUID FROM tblLogMaster " &
               "WHERE ID = @ID AND wbUID = @WbUID AND LogUID = @LogUID"
            OpenSQL_Connection(MyConnection)
            MyCommand = New SqlCommand(strQuery, MyConnection)
            AddKeyParameters(MyCommand, WbUID, LogUID)
            Dim MyReader As SqlDataReader = MyCommand.ExecuteReader()
            ' An existing row needs no action here. The update step below runs in both cases.
            If MyReader.HasRows Then
                Dim Existing = ""
            Else
                ' The connection is closed and reopened before the INSERT, so the new command does
                ' not share the connection with the reader still open from the lookup.
                CloseSQL_Connection(MyConnection)
                OpenSQL_Connection(MyConnection)
                strQuery = "INSERT INTO tblLogMaster (ID, wbUID, LogUID, strStart) Values (@ID, @WbUID, @LogUID, 'Depth')"
                MyCommand = New SqlCommand(strQuery, MyConnection)
                AddKeyParameters(MyCommand, WbUID & " ", LogUID)
                RowsAffected = MyCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(MyConnection)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in UpdateAzureTblLogMaster")
            ' If the lookup or insert fails, the method returns without attempting the update.
            Exit Sub
        Finally
            CloseSQL_Connection(MyConnection)
        End Try

        Try
            Dim SetParameters As New List(Of SqlParameter)
            ' usingUID is written as a literal 1 or 0. Every other value goes through a parameter,
            ' and each clause appended to the SET text adds exactly one matching entry to
            ' SetParameters.
            Dim myUsingUID As String = "usingUID = " & IIf(usingUID, 1, 0) & ", "
            If JobStartDate <> "" Then
                myUsingUID &= "StartDate = @StartDate, "
                SetParameters.Add(New SqlParameter("@StartDate", If(FirstItem, "")))
            End If
            If JobEndDate <> "" Then
                myUsingUID &= "EndDate = @EndDate, "
                SetParameters.Add(New SqlParameter("@EndDate", If(LastItem, "")))
            End If
            If strCurveInfos <> "" Then
                myUsingUID &= "strCurveInfos = @strCurveInfos, "
                SetParameters.Add(New SqlParameter("@strCurveInfos", strCurveInfos))
            End If
            ' NoLogDates receives the current UTC time in ISO 8601 form. The quoted "T" and "Z"
            ' are literal characters in the Format pattern, and FFF drops trailing zeros from the
            ' fraction of a second.
            myUsingUID &= "NoLogDates = '" & Format(Now.ToUniversalTime,
                "yyyy-MM-dd" & Chr(34) & "T" & Chr(34) & "HH:mm:ss.FFF" & Chr(34) & "Z" & Chr(34)) & "', "

            Dim strLogs As String = ""
            ' With no InputLog, strLogs stays empty and is still passed on to compression or
            ' serialization.
            If InputLog IsNot Nothing Then strLogs = Program.SerializeObject(InputLog, GetType(WITSML_1_3_1_1.obj_logs))

            If UseGZipToCompress Then
                Dim StrValidData As String = ""
                StrValidData = frm3D.CompressData(strLogs)
                ' ValidDates is set only when CompressData returns nonblank text. Otherwise the
                ' stored value is kept.
                If StrValidData <> "" Then
                    myUsingUID &= "ValidDates = @ValidDates, "
                    SetParameters.Add(New SqlParameter("@ValidDates", StrValidData))
                End If

                ' Trimming the space and then the comma removes the separator left by the last
                ' clause, so the SET list does not end in ", ".
                myUsingUID = myUsingUID.TrimEnd(CChar(" "))
                myUsingUID = myUsingUID.TrimEnd(CChar(","))
                If myUsingUID = "" Then Exit Sub
                ' The update runs only when both keys are nonblank. A row inserted with a blank
                ' key keeps only its key columns and strStart.
                If WbUID.Trim <> "" And LogUID.Trim <> "" Then
                    Dim strQuery As String = "UPDATE tblLogMaster SET " & myUsingUID & " WHERE ID = @ID" &
                        " AND wbUID = @WbUID" &
                        " AND LogUID = @LogUID"
                    OpenSQL_Connection(MyConnection)
                    MyCommand = New SqlCommand(strQuery, MyConnection)
                    MyCommand.Parameters.AddRange(SetParameters.ToArray())
                    AddKeyParameters(MyCommand, WbUID, LogUID)
                    RowsAffected = MyCommand.ExecuteNonQuery()
                End If
            Else
                ' This path has no blank-key check, and it always writes FastSerializedData, even
                ' when strLogs is empty.
                myUsingUID = myUsingUID.TrimEnd(CChar(" "))
                myUsingUID = myUsingUID.TrimEnd(CChar(","))

                Dim fieldArray = WriteFastSerializer(strLogs, "", "", "", True, False)
                Dim mySQL As String = "UPDATE tblLogMaster SET FastSerializedData = @ArrByte, " & myUsingUID & " WHERE ID = @ID" &
                        " AND wbUID = @WbUID" &
                        " AND LogUID = @LogUID"
                OpenSQL_Connection(MyConnection)
                ' The Using block disposes the command. The connection is closed in Finally.
                Using ByteCommand As New SqlCommand(mySQL, MyConnection)
                    ByteCommand.Parameters.Add(New SqlParameter("@ArrByte", fieldArray))
                    ByteCommand.Parameters.AddRange(SetParameters.ToArray())
                    AddKeyParameters(ByteCommand, WbUID, LogUID)
                    RowsAffected = ByteCommand.ExecuteNonQuery()
                End Using
            End If

        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(MyConnection)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Update Current Row in UpdateAzureTblLogMaster")
        Finally
            CloseSQL_Connection(MyConnection)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the stored MinDrilledDepth, or -9999.95 when there is no row, the column is DBNull,
    ''' or the query fails. This is the same sentinel the depth overload below treats as "no value".
    ''' The Returns inside Try still run Finally, so the connection is closed on every path.
    ''' </summary>
    Public Function GetMinDrillDepth(ByVal WbUID As String, ByVal LogUID As String) As Double
        Dim MyCommand As SqlCommand
        Dim RowsAffected As Integer = -1
        Dim MyConnection As New SqlConnection(RTConnect)
        Dim strQuery As String
        Try
            strQuery = "SELECT MinDrilledDepth FROM tblLogMaster " &
                "WHERE ID = @ID AND wbUID = @WbUID AND LogUID = @LogUID"
            OpenSQL_Connection(MyConnection)
            MyCommand = New SqlCommand(strQuery, MyConnection)
            AddKeyParameters(MyCommand, WbUID, LogUID)
            Dim MyReader As SqlDataReader = MyCommand.ExecuteReader()
            'leave fields null if no log data present
            If MyReader.HasRows Then
                MyReader.Read()
                If IsDBNull(MyReader.Item("MinDrilledDepth")) Then
                    Return -9999.95
                Else
                    Return MyReader.Item("MinDrilledDepth")
                End If
            Else
                Return -9999.95
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetMinDrillDepth")
            Return -9999.95
        Finally
            CloseSQL_Connection(MyConnection)
        End Try
    End Function
    ''' <summary>
    ''' Exits before touching the database when both depths equal the -9999.95 sentinel. Otherwise
    ''' it makes sure the row exists and sets only the columns whose depth differs from the
    ''' sentinel. For example, calling it with MinDrillDepth 120.5 and the default MaxDrillDepth
    ''' updates MinDrilledDepth alone. The sentinel comparisons are exact, so a caller must pass the
    ''' same literal to mean "no value".
    ''' </summary>
    Public Sub UpdateAzureTblLogMaster(ByVal WbUID As String, ByVal LogUID As String, ByVal MinDrillDepth As Double, Optional ByVal MaxDrillDepth As Double = -9999.95)
        Dim MyCommand As SqlCommand
        Dim RowsAffected As Integer = -1
        If MinDrillDepth = -9999.95 And MaxDrillDepth = -9999.95 Then Exit Sub
        Dim MyConnection As New SqlConnection(RTConnect)

        Try
            Dim strQuery As String = "SELECT * FROM tblLogMaster " &
               "WHERE ID = @ID AND wbUID = @WbUID AND LogUID = @LogUID"
            OpenSQL_Connection(MyConnection)
            MyCommand = New SqlCommand(strQuery, MyConnection)
            AddKeyParameters(MyCommand, WbUID, LogUID)
            Dim MyReader As SqlDataReader = MyCommand.ExecuteReader()
            If MyReader.HasRows Then
                Dim Existing = ""
            Else
                CloseSQL_Connection(MyConnection)
                OpenSQL_Connection(MyConnection)
                ' The inserted row has only its key columns. The depths are filled by the UPDATE
                ' that follows.
                strQuery = "INSERT INTO tblLogMaster (ID, wbUID, LogUID) Values (@ID, @WbUID, @LogUID)"
                MyCommand = New SqlCommand(strQuery, MyConnection)
                AddKeyParameters(MyCommand, WbUID & " ", LogUID)
                RowsAffected = MyCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(MyConnection)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in UpdateAzureTblLogMaster")
            Exit Sub
        Finally
            CloseSQL_Connection(MyConnection)
        End Try

        Try
            Dim SetParameters As New List(Of SqlParameter)
            Dim myUsingUID As String = ""
            ' Each depth clause is paired with its own parameter, so SetParameters always matches
            ' the placeholders in the SET text.
            If MinDrillDepth <> -9999.95 Then
                myUsingUID &= "MinDrilledDepth = @MinDrilledDepth, "
                SetParameters.Add(New SqlParameter("@MinDrilledDepth", MinDrillDepth))
            End If
            If MaxDrillDepth <> -9999.95 Then
                myUsingUID &= "MaxDrilledDepth = @MaxDrilledDepth, "
                SetParameters.Add(New SqlParameter("@MaxDrilledDepth", MaxDrillDepth))
            End If

            myUsingUID = myUsingUID.TrimEnd(CChar(" "))
            myUsingUID = myUsingUID.TrimEnd(CChar(","))
            If myUsingUID = "" Then Exit Sub

            ' And evaluates both sides. A Nothing key makes Trim throw here, and the exception
            ' ends in the Catch below without updating.
            If WbUID.Trim <> "" And LogUID.Trim <> "" Then
                Dim strQuery As String = "UPDATE tblLogMaster SET " & myUsingUID & " WHERE ID = @ID" &
                    " AND wbUID = @WbUID" &
                    " AND LogUID = @LogUID"
                OpenSQL_Connection(MyConnection)
                MyCommand = New SqlCommand(strQuery, MyConnection)
                MyCommand.Parameters.AddRange(SetParameters.ToArray())
                AddKeyParameters(MyCommand, WbUID, LogUID)
                RowsAffected = MyCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "UpdateAzureTblLogMaster")
        Finally
            CloseSQL_Connection(MyConnection)
        End Try
    End Sub
    ''' <summary>
    ''' Makes sure the row exists, then writes usingUID and strEnd every time, and writes strStart,
    ''' the dates, the curve infos and maxRow whenever they apply. When UpdateXML is set, it also
    ''' loads XML from one of three sources and stores it in strXML. A blank result leaves the
    ''' stored XML untouched.
    ''' </summary>
    Public Sub UpdateAzureTblLogMaster(ByVal WbUID As String, ByVal LogUID As String, ByVal usingUID As Boolean, ByVal strCurveInfos As String, ByVal UpdateXML As Boolean,
                                       ByVal GetFromLocal As Boolean, ByVal InputXML As String, ByVal LogType As String, ByVal DepthSurfaceData As String,
                                       ByVal FirstItem As String, ByVal LastItem As String)
        Dim MyCommand As SqlCommand
        Dim RowsAffected As Integer = -1
        Dim MyConnection As New SqlConnection(RTConnect)
        Try
            Dim strQuery As String = "SELECT * FROM tblLogMaster " &
               "WHERE ID = @ID AND wbUID = @WbUID AND LogUID = @LogUID"
            OpenSQL_Connection(MyConnection)
            MyCommand = New SqlCommand(strQuery, MyConnection)
            AddKeyParameters(MyCommand, WbUID, LogUID)
            Dim MyReader As SqlDataReader = MyCommand.ExecuteReader()
            If MyReader.HasRows Then
                Dim Existing = ""
            Else
                CloseSQL_Connection(MyConnection)
                OpenSQL_Connection(MyConnection)
                strQuery = "INSERT INTO tblLogMaster (ID, wbUID, LogUID) Values (@ID, @WbUID, @LogUID)"
                MyCommand = New SqlCommand(strQuery, MyConnection)
                AddKeyParameters(MyCommand, WbUID & " ", LogUID)
                RowsAffected = MyCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(MyConnection)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Insert New Row in UpdateAzureTblLogMaster")
            Exit Sub
        Finally
            CloseSQL_Connection(MyConnection)
        End Try

        Try
            Dim SetParameters As New List(Of SqlParameter)
            Dim UsingUID1 As String = "usingUID = " & IIf(usingUID, 1, 0) & ", "
            If LogType <> "" Then
                UsingUID1 &= "strStart = @strStart, "
                SetParameters.Add(New SqlParameter("@strStart", LogType))
            End If
            ' strEnd is always written. An empty DepthSurfaceData becomes "0", the same default
            ' GetDataFromTblLogMaster returns for a DBNull strEnd.
            If DepthSurfaceData = "" Then DepthSurfaceData = "0"
            UsingUID1 &= "strEnd = @strEnd, "
            SetParameters.Add(New SqlParameter("@strEnd", DepthSurfaceData))
            ' As in the other writers, the module's job dates decide whether StartDate and EndDate
            ' are set. FirstItem and LastItem supply the values, with Nothing stored as an empty
            ' string.
            If JobStartDate <> "" Then
                UsingUID1 &= "StartDate = @StartDate, "
                SetParameters.Add(New SqlParameter("@StartDate", If(FirstItem, "")))
            End If
            If JobEndDate <> "" Then
                UsingUID1 &= "EndDate = @EndDate, "
                SetParameters.Add(New SqlParameter("@EndDate", If(LastItem, "")))
            End If
            If strCurveInfos <> "" Then
                UsingUID1 &= "strCurveInfos = @strCurveInfos, "
                SetParameters.Add(New SqlParameter("@strCurveInfos", strCurveInfos))
            End If
            UsingUID1 &= "maxRow = @maxRow, "
            ' maxRow is always written, taken from the module field JobMaxRow and converted to a
            ' string.
            SetParameters.Add(New SqlParameter("@maxRow", CStr(JobMaxRow)))

            Dim strXML1 As String = ""
            If UpdateXML Then
                ' GetFromLocal reads a fixed file name under FolderRTJob\Logs. If the file is
                ' missing, strXML1 stays empty and the column is not changed.
                If GetFromLocal Then
                    Dim FileName = "GetLog_StartTime_NoLogData.xml"
                    Dim strPath As String = FolderRTJob & "\Logs\" & FileName
                    If File.Exists(strPath) Then
                        Using sr As New StreamReader(strPath)
                            strXML1 = sr.ReadToEnd()
                            sr.Close()
                        End Using
                    End If
                Else
                    ' Without an InputXML, the method asks the server for the current job's time
                    ' log over the last five minutes.
                    If InputXML = "" Then
                        Dim StartTime1 As DateTime = Now
                        StartTime1 = StartTime1.AddMinutes(-5)
                        ' The window runs from five minutes ago to now, both converted to UTC in
                        ' the same format used for NoLogDates.
                        Dim startime As String = Format(StartTime1.ToUniversalTime, "yyyy-MM-dd" & Chr(34) & "T" & Chr(34) & "HH:mm:ss.FFF" & Chr(34) & "Z" & Chr(34))
                        StartTime1 = Now
                        Dim endTime As String = Format(StartTime1.ToUniversalTime, "yyyy-MM-dd" & Chr(34) & "T" & Chr(34) & "HH:mm:ss.FFF" & Chr(34) & "Z" & Chr(34))
                        Dim InputLog As WITSML_1_3_1_1.obj_logs = CType(GetDataFromServer(curJob.welluid, curJob.wbuid, curJob.timeloguid, startime, "GetLog_StartAndEndTime_Full", endTime), WITSML_1_3_1_1.obj_logs)
                        ' The log set is serialized only when the response holds at least one log,
                        ' so an empty reply does not overwrite the stored XML.
                        If InputLog IsNot Nothing AndAlso InputLog.log IsNot Nothing AndAlso InputLog.log.Count() > 0 Then
                            strXML1 = Program.SerializeObject(InputLog, GetType(WITSML_1_3_1_1.obj_logs))
                        End If
                    Else
                        strXML1 = InputXML
                    End If
                End If
            End If

            If strXML1 <> "" Then
                UsingUID1 &= "strXML = @strXML, "
                SetParameters.Add(New SqlParameter("@strXML", strXML1))
            End If

            UsingUID1 = UsingUID1.TrimEnd(CChar(" "))
            UsingUID1 = UsingUID1.TrimEnd(CChar(","))
            ' Because usingUID and strEnd are always appended, the SET list is never empty at this
            ' point.
            If UsingUID1 = "" Then Exit Sub
            ' As in the depth overload, a blank or Nothing key skips the update or ends in the
            ' Catch, leaving the row as inserted.
            If WbUID.Trim <> "" And LogUID.Trim <> "" Then
                Dim strQuery1 As String = "UPDATE tblLogMaster SET " & UsingUID1 & " WHERE ID = @ID" &
                    " AND wbUID = @WbUID" &
                    " AND LogUID = @LogUID"
                OpenSQL_Connection(MyConnection)
                MyCommand = New SqlCommand(strQuery1, MyConnection)
                MyCommand.Parameters.AddRange(SetParameters.ToArray())
                AddKeyParameters(MyCommand, WbUID, LogUID)
                RowsAffected = MyCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(MyConnection)
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Failed to Update Current Row in UpdateAzureTblLogMaster")
        Finally
            CloseSQL_Connection(MyConnection)
        End Try
    End Sub
End Module
