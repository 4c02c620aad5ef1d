' Reads and writes per-job text, images and envelope data in SQL Server, and defines the structure
' that holds the active job. Most lookups key on curJob.pdtID. Save routines run in two phases:
' first they make sure a row exists for the key, inserting one if it does not, then they update
' the named columns. A failure in the first phase skips the update. Read routines return the first
' matching row's values and fall back to an empty string or an image file on disk when the
' database has nothing or the query fails. Helpers also estimate BHA twist, map a time to a
' vertical pixel, and start a background thread for drilling days.
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports CommonHawkeyeClasses
Imports Newtonsoft.Json

Partial Module LT_Viewer

    ''' <summary>
    ''' Describes the active job: identifiers, well, wellbore, trajectory and log uids, time and
    ''' depth ranges, channel lists and run numbers. Call Initialize before reuse, because it also
    ''' resets module-level run state.
    ''' </summary>
    Public Structure JobInformation
        ''' <summary>
        ''' Sentinel for "no depth yet". Initialize sets mindepth and maxdepth to it, so code
        ''' comparing depths must treat this value as unset.
        ''' </summary>
        Const constDouble As Double = -99999.99999

        Public pdtID As String
        Public pdtCustomerName As String
        Public pdtCustomerID As Integer

        Public welluid As String
        Public wellname As String
        Public wbuid As String
        Public trajuid As String

        Public timeloguid As String
        Public timelog2uid As String
        Public depthloguid As String
        Public surfdepthloguid As String

        Public mintime As String
        Public maxtime As String
        Public mindepth As Double
        Public maxdepth As Double

        ''' <summary>
        ''' Each use flag pairs with the array that follows it, and Initialize clears both members
        ''' of each pair together.
        ''' </summary>
        Public useTimeUid As Boolean
        Public arrTime As String()
        Public useTimeUid2 As Boolean
        Public arrTime2 As String()
        Public useDepthUid As Boolean
        Public arrDepth As String()
        Public useSurfDepthUid As Boolean
        Public arrSurfDepth As String()

        Public TimeOffset As Double

        Public JobNo As String
        Public curBHA As Integer
        Public RunNo As Integer

        Public wellboreIdOnSurcon As String


        Public RigName As String
        Public AFE As String
        Public ClientName As String
        Public MiddleCompanyName As String
        Public JobName As String

        Public Sub Initialize()
            pdtID = ""
            pdtCustomerName = ""
            ' -1 marks no customer, while the string identifiers reset to empty text.
            pdtCustomerID = -1

            welluid = ""
            wellname = ""
            wbuid = ""
            trajuid = ""

            timeloguid = ""
            timelog2uid = ""
            depthloguid = ""
            surfdepthloguid = ""

            mintime = ""
            maxtime = ""
            mindepth = constDouble
            maxdepth = constDouble

            useTimeUid = False
            ' The channel arrays go back to Nothing rather than to empty arrays, so readers must
            ' check for Nothing before indexing.
            arrTime = Nothing
            useTimeUid2 = False
            arrTime2 = Nothing
            useDepthUid = False
            arrDepth = Nothing
            useSurfDepthUid = False
            arrSurfDepth = Nothing

            ' Besides the structure's own fields, this also resets module-level run state (message
            ' variables, FirstTimeRunLog, valid times, RTWorkingCurveID), and the time log's channels
            ' cleared above are mapped again from its first rows read.
            ResetMessageVar(Now.AddYears(-30))
            FirstTimeRunLog = True
            StartValidTime = ""
            EndValidTime = ""
            LatestValidDateTime = DefaultDate
            NeedBuilLogCurveInfos = True

            RTWorkingCurveID = 0

            TimeOffset = 0.0

            JobNo = ""
            curBHA = 0
            RunNo = 0

            wellboreIdOnSurcon = ""

            RigName = ""
            AFE = ""
            ClientName = ""
            MiddleCompanyName = ""
            JobName = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Writes one or two text columns of the current job's tblImages row, creating the row first if
    ''' it does not exist.
    ''' </summary>
    Public Sub SaveTextToTblImages(ColName1 As String, strContent1 As String, Optional ColName2 As String = "", Optional strContent2 As String = "")
        Dim rows As Integer = -1
        Dim sqlConnect As New SqlClient.SqlConnection(RTConnect)

        Try
            Dim sql As String = "SELECT ID FROM tblImages WHERE ID = @ID"
            OpenSQL_Connection(sqlConnect)
            Dim sqlcom As New SqlClient.SqlCommand(sql, sqlConnect)
            ' If(curJob.pdtID, "") binds an empty key when no job ID is set, so the row for an
            ' empty ID is used instead of raising an error.
            sqlcom.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
            Dim DR_RT As SqlDataReader = sqlcom.ExecuteReader()
            ' The row already exists, so this phase has nothing to do and the update below fills
            ' it.
            If DR_RT.HasRows = True Then
            Else
                ' The open reader still occupies the connection, so the connection is closed and
                ' reopened before the insert can run on it.
                CloseSQL_Connection(sqlConnect)
                OpenSQL_Connection(sqlConnect)
                Dim sqlInsertCommand As String = "INSERT INTO tblImages (ID) Values (@ID)"
                Dim sqlcomInsert As New SqlClient.SqlCommand(sqlInsertCommand, sqlConnect)
                sqlcomInsert.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
                rows = sqlcomInsert.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to Insert New Row in SaveImageToSQLServer")
            End If
            ' Without a row the update would match nothing, so a failed check or insert ends the
            ' save here.
            Exit Sub
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try

        Try
            ' Column names are placed in the statement text as given, since parameters can only
            ' carry values.
            Dim sqle As String = "UPDATE tblImages SET " & ColName1 & " = @strContent1"
            ' The second column is written only when both its name and its content are non-empty.
            ' Passing empty content leaves that column unchanged rather than clearing it.
            If ColName2 <> "" AndAlso strContent2 <> "" Then
                sqle = sqle & " , " & ColName2 & " = @strContent2"
            End If
            sqle = sqle & " WHERE ID = @ID"
            Dim sqlcommand12 As New SqlClient.SqlCommand(sqle, sqlConnect)
            sqlcommand12.Parameters.Add(New SqlParameter("@strContent1", strContent1))
            If ColName2 <> "" AndAlso strContent2 <> "" Then
                sqlcommand12.Parameters.Add(New SqlParameter("@strContent2", strContent2))
            End If
            sqlcommand12.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
            OpenSQL_Connection(sqlConnect)
            rows = sqlcommand12.ExecuteNonQuery()
        Catch ex1 As Exception
            LogException(ex1, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex1.Message & vbNewLine & ex1.StackTrace, "SaveTextToTblImages")
            End If
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try
    End Sub


    ''' <summary>
    ''' Returns a text column, and optionally a second one through Out2, from the newest NavEnvelope
    ''' row for the current job. It returns an empty string when there is no row, the value is NULL,
    ''' or the query fails.
    ''' </summary>
    Public Function GetTextFromNavEnvelope(ColName As String, Optional ColName2 As String = "", Optional ByRef Out2 As String = "") As String
        Dim rows As Integer = -1

        Dim strRet As String
        Dim sqlConnect As New SqlClient.SqlConnection(RTConnect)

        Try
            Dim sql = "SELECT TOP(1) [" & ColName & "]"
            If ColName2 <> "" Then
                sql = sql & ", [" & ColName2 & "]"
            End If
            ' Several NavEnvelope rows may share an ID, and ordering by TimeStamp descending with
            ' TOP(1) selects the newest one.
            sql = sql & " FROM NavEnvelope WHERE ID = @ID ORDER BY TimeStamp Desc"
            OpenSQL_Connection(sqlConnect)
            Dim sqlcommand As New SqlClient.SqlCommand(sql, sqlConnect)
            sqlcommand.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))

            Dim DR_RT As SqlDataReader = sqlcommand.ExecuteReader()
            If DR_RT.HasRows Then
                DR_RT.Read()
                Dim strVal As String = ""
                Dim bytes() As Byte = Nothing

                ' Out2 keeps the caller's value when no second column is requested or when that
                ' column holds NULL.
                If ColName2 <> "" AndAlso Not IsDBNull(DR_RT.Item(ColName2)) Then
                    Out2 = CType(DR_RT.Item(ColName2), String)
                End If

                If Not IsDBNull(DR_RT.Item(ColName)) Then
                    Dim str As String = CType(DR_RT.Item(ColName), String)
                    strRet = str
                Else
                    strRet = ""
                End If
            Else
                strRet = ""
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetTextFromNavEnvelope")
            End If
            strRet = ""
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try
        Return strRet
    End Function


    ''' <summary>
    ''' Loads the envelope from the EnvData column in the database, or else from the JSON file at
    ''' Filename. Both paths also store the result in the module-level DDEnvelope.
    ''' </summary>
    Public Function LoadEnvelopeData(Filename As String) As DD_Envelope
        Try
            Dim strRet As String = ""
            Dim outFilePath As String = "EnvData"
            Dim strDefFilePath As String = ""
            Dim strOut2 As String = ""
            ' The second column name is empty, so only EnvData is read and strOut2 stays empty.
            Dim strFromNav As String = GetTextFromNavEnvelope(outFilePath, strDefFilePath, strOut2)
            If strFromNav <> "" Then
                ' A parse error here goes to the outer handler, which returns Nothing without
                ' trying the file.
                DDEnvelope = JsonConvert.DeserializeObject(Of DD_Envelope)(strFromNav)
                If DDEnvelope IsNot Nothing Then
                    Return DDEnvelope
                End If
            End If

            ' The file is consulted when the database has no text or its JSON deserializes to
            ' Nothing.
            If IsThereAFile(Filename) Then
                Try
                    Dim fp As StreamReader
                    fp = My.Computer.FileSystem.OpenTextFileReader(Filename)
                    strFromNav = fp.ReadToEnd()
                    fp.Close()
                    fp.Dispose()
                    fp = Nothing
                    ' A file with no JSON text makes DeserializeObject return Nothing, and that
                    ' value is returned as is.
                    DDEnvelope = JsonConvert.DeserializeObject(Of DD_Envelope)(strFromNav)

                    Return DDEnvelope
                Catch ex As Exception
                    LogException(ex, "", "")
                    MessageBox.Show("Error operating envelope file" & vbNewLine & ex.Message & vbNewLine & ex.StackTrace)
                    Return Nothing
                Finally
                End Try
            Else
                MessageBox.Show(Filename & " was not found", "File Not Found")
                Return Nothing
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "LoadEnvelopeData")
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Performs the same lookup as GetTextFromNavEnvelope, but on tblImages and without ordering.
    ''' It therefore reads whichever row the server returns first for the job ID.
    ''' </summary>
    Public Function GetTextFromTblImages(ColName As String, Optional ColName2 As String = "", Optional ByRef Out2 As String = "") As String
        Dim rows As Integer = -1

        Dim strRet As String
        Dim sqlConnect As New SqlClient.SqlConnection(RTConnect)

        Try
            Dim sql = "SELECT [" & ColName & "]"
            If ColName2 <> "" Then
                sql = sql & ", [" & ColName2 & "]"
            End If
            sql = sql & " FROM tblImages WHERE ID = @ID"
            OpenSQL_Connection(sqlConnect)
            Dim sqlcommand As New SqlClient.SqlCommand(sql, sqlConnect)
            sqlcommand.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))

            Dim DR_RT As SqlDataReader = sqlcommand.ExecuteReader()
            If DR_RT.HasRows Then
                DR_RT.Read()
                Dim strVal As String = ""
                Dim bytes() As Byte = Nothing

                If ColName2 <> "" AndAlso Not IsDBNull(DR_RT.Item(ColName2)) Then
                    Out2 = CType(DR_RT.Item(ColName2), String)
                End If

                If Not IsDBNull(DR_RT.Item(ColName)) Then
                    Dim str As String = CType(DR_RT.Item(ColName), String)
                    strRet = str
                Else
                    strRet = ""
                End If
            Else
                strRet = ""
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetTextFromTblImages")
            End If
            strRet = ""
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Stores an image's bytes and its file path in two tblImages columns of the current job's row,
    ''' creating the row first if needed. Errors from the update are logged only, with no debug
    ''' message.
    ''' </summary>
    Public Sub SaveImageToSQLServer(FileColName As String, ImageColName As String, FilePath As String, ImageData As Byte())
        Dim rows As Integer = -1
        Dim sqlConnect As New SqlClient.SqlConnection(RTConnect)

        Try
            Dim sql As String = "SELECT * FROM tblImages WHERE ID = @ID"
            OpenSQL_Connection(sqlConnect)
            Dim sqlcom As New SqlClient.SqlCommand(sql, sqlConnect)
            sqlcom.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
            Dim DR_RT As SqlDataReader = sqlcom.ExecuteReader()
            If DR_RT.HasRows = True Then
            Else
                CloseSQL_Connection(sqlConnect)
                OpenSQL_Connection(sqlConnect)
                Dim sqlInsertCommand As String = "INSERT INTO tblImages (ID) Values (@ID)"
                Dim sqlcomInsert As New SqlClient.SqlCommand(sqlInsertCommand, sqlConnect)
                sqlcomInsert.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
                rows = sqlcomInsert.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to Insert New Row in SaveImageToSQLServer")
            End If
            Exit Sub
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try

        Try
            Dim sqle As String = "UPDATE tblImages SET " & FileColName & " = @FileColName, " & ImageColName & " = @ImageData WHERE ID = @ID"
            Dim sqlcommand12 As New SqlClient.SqlCommand(sqle, sqlConnect)
            sqlcommand12.Parameters.Add(New SqlParameter("@FileColName", FilePath))
            sqlcommand12.Parameters.Add(New SqlParameter("@ImageData", ImageData))
            sqlcommand12.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
            OpenSQL_Connection(sqlConnect)
            rows = sqlcommand12.ExecuteNonQuery()
        Catch ex1 As Exception
            LogException(ex1, "", "")
            CloseSQL_Connection(sqlConnect)
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the job's image from tblImages, and also saves it as a BMP at the stored path when
    ''' that file is missing or OverWrite is set. outFilePath receives the stored path, or
    ''' DefaultPath when the path column is NULL or no row exists. With no stored bytes, no row or
    ''' any error, the image is loaded from DefaultPath instead, which gives Nothing if that file is
    ''' absent.
    ''' </summary>
    Public Function GetImageFromSQLServer(FileColName As String, ImageColName As String, OverWrite As Boolean, _
                                          DefaultPath As String, ByRef outFilePath As String) As Image
        Dim rows As Integer = -1
        Dim sqlConnect As New SqlClient.SqlConnection(RTConnect)

        Try
            Dim sql As String = "SELECT " & FileColName & ", " & ImageColName & " FROM tblImages WHERE ID = @ID"
            OpenSQL_Connection(sqlConnect)
            Dim sqlcommand As New SqlClient.SqlCommand(sql, sqlConnect)
            sqlcommand.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))

            Dim DR_RT As SqlDataReader = sqlcommand.ExecuteReader()
            If DR_RT.HasRows Then
                DR_RT.Read()
                Dim strVal As String = ""
                Dim bytes() As Byte = Nothing

                If Not IsDBNull(DR_RT.Item(FileColName)) Then
                    strVal = CType(DR_RT.Item(FileColName), String)
                    outFilePath = strVal
                Else
                    outFilePath = DefaultPath
                End If

                If Not IsDBNull(DR_RT.Item(ImageColName)) Then
                    bytes = CType(DR_RT.Item(ImageColName), Byte())
                End If

                If Not bytes Is Nothing Then
                    Dim rInUseImage As Image
                    Using outMemoryStream As New MemoryStream(bytes, 0, bytes.Length)
                        outMemoryStream.Write(bytes, 0, bytes.Length)
                        Using srcImage As Image = Image.FromStream(outMemoryStream, True)
                            ' Copying into a new Bitmap separates the result from the stream,
                            ' which GDI+ otherwise needs to stay open for the image's lifetime.
                            ' Both the stream and the source image are disposed when their Using
                            ' blocks end.
                            rInUseImage = New Bitmap(srcImage)
                        End Using
                        If strVal <> "" Then
                            ' An existing file is kept unless OverWrite is True.
                            If Not IO.File.Exists(strVal) OrElse OverWrite Then
                                rInUseImage.Save(strVal, ImageFormat.Bmp)
                            End If
                        End If
                    End Using
                    Return rInUseImage
                Else
                    Return ReturnImageFromFile(DefaultPath)
                End If
            Else
                outFilePath = DefaultPath
                Return ReturnImageFromFile(DefaultPath)
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConnect)
            Return ReturnImageFromFile(DefaultPath)
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try
    End Function
    ''' <summary>
    ''' Image.FromFile holds the file open until the returned image is disposed, so that file cannot
    ''' be replaced while the image is in use. Returns Nothing for a missing path.
    ''' </summary>
    Public Function ReturnImageFromFile(filepath As String) As Image
        Dim rInUseImage As Image
        If IO.File.Exists(filepath) Then
            rInUseImage = Image.FromFile(filepath)
            Return rInUseImage
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Fills BigLogo and SlimLogo from the File1/Image1 and File2/Image2 columns of tblImages and
    ''' returns each stored path through the ByRef arguments. The registry settings supply the
    ''' fallback file, and the bundled AlroRo.bmp replaces a setting that is empty or whose file is
    ''' gone.
    ''' </summary>
    Public Sub LoadLogos(ByRef Logo1Path As String, ByRef Logo2Path As String)
        Dim curNow = Now

        Dim strFile1 As String = GetSetting(FolderRTJob, "RTLogos", "RTlogo1", "")
        Dim strFile2 As String = GetSetting(FolderRTJob, "RTLogos", "RTlogo2", "")
        Dim AlroRoBig As String = ApplicationPath & "\logos\AlroRo.bmp"

        If strFile1 = "" OrElse Not IO.File.Exists(strFile1) Then
            strFile1 = AlroRoBig
        End If
        If strFile2 = "" OrElse Not IO.File.Exists(strFile2) Then
            strFile2 = AlroRoBig
        End If

        ' OverWrite is False, so a logo already on disk at the stored path is left unchanged.
        BigLogo = GetImageFromSQLServer("File1", "Image1", False, strFile1, Logo1Path)

        SlimLogo = GetImageFromSQLServer("File2", "Image2", False, strFile2, Logo2Path)
    End Sub

    ''' <summary>
    ''' Maps the time one hour before SelectedTime to a pixel offset within a day scaled to Height.
    ''' Example: 14:30:00 with Height 1000 gives 13:30:00, which is 48600 seconds; 48600*1000/86400
    ''' = 562.5, and CInt rounds that to even, giving 562.
    ''' </summary>
    Public Function MoveToSelectedPoint(SelectedTime As Date, Height As Integer) As Integer
        Dim newTime As Date = SelectedTime.AddHours(-1)
        ' If stepping back an hour crosses midnight (00:30 becomes 23:30 of the day before), the
        ' time clamps to the selected day's midnight, giving 0.
        If newTime.Date <> SelectedTime.Date Then
            newTime = New Date(SelectedTime.Year, SelectedTime.Month, SelectedTime.Day, 0, 0, 0)
        End If

        Dim numofSeconds As Integer = newTime.Hour * 60 * 60 + newTime.Minute * 60 + newTime.Second
        Return CInt(numofSeconds * Height / 86400.0)

    End Function

    ''' <summary>
    ''' Sums a twist angle for each BHA item after the first and returns the total in degrees. Each
    ''' item adds M*Length*144/(E*J), where J = π/32·|OD⁴−ID⁴|, and the radian sum is converted by
    ''' 180/π. Example: OD 2, ID 0, Length 1 and M 1000 give J ≈ 1.5708 and 144000/18064158 ≈
    ''' 0.00797 rad, about 0.457 degrees. An empty item list returns 0.
    ''' </summary>
    Function EstimateWraps(M As Single, ByRef BHA As LT_BHAINFO) As Single
        Dim i As Integer = 0

        Dim E As Double = 11500000.0#

        Dim MECL As Double
        Dim ECL As LT_BHAITEM
        Dim s As Single
        Dim j As Single
        Dim k As Single
        Dim Mi As Double
        Dim cJ As Double

        MECL = 0
        If BHA.BHAItems.Count = 0 Then
            Return 0
        End If

        For Each ECL In BHA.BHAItems
            ' The first item is skipped, so a BHA with a single item also returns 0.
            If i > 0 Then
                With ECL
                    s = .ID
                    j = .OD
                    k = .Length

                    Mi = 0

                    ' 0.09817477042468103 equals π/32. Math.Abs keeps J positive even if ID
                    ' exceeds OD.
                    cJ = (0.09817477042468103 * Math.Abs(Math.Pow(j, 4.0#) - Math.Pow(s, 4.0#)))
                    ' An item whose OD equals its ID makes cJ zero. The Double division then gives
                    ' infinity, or NaN when M is also 0, rather than raising an error.
                    Mi = M * k * 144 / (E * cJ)
                    MECL = MECL + Mi
                End With
            End If
            i = i + 1
        Next

        Return CSng(MECL * 180.0# / Math.PI)
    End Function

    ''' <summary>
    ''' Upserts into any table keyed on one or two columns. It looks for a row matching ColWhere1,
    ''' plus ColWhere2 when a name and value are given, and inserts one if none exists. It then
    ''' updates ColName1, and optionally ColName2, on the rows that match. TableName and column
    ''' names go into the SQL text, while key values and content are passed as parameters.
    ''' </summary>
    Public Sub SaveDataTo_NavTable(TableName As String, ColWhere1 As String, ColWhere2 As String,
                                   ColWhere1Value As Object, ColWhere2Value As Object, ColWhere2IsDate As Boolean,
                                   ColName1 As String, strContent1 As String, Optional ColName2 As String = "", Optional strContent2 As String = "")
        Dim rows As Integer = -1
        Dim sqlConnect As New SqlClient.SqlConnection(RTConnect)

        Dim sValue2 As String = ""
        If ColWhere2 <> "" AndAlso ColWhere2Value IsNot Nothing Then
            ' A date key becomes text in yyyy-MM-ddTHH:mm:ss.fff form, so it matches to the
            ' millisecond. Other values use ToString.
            sValue2 = IIf(ColWhere2IsDate, Format(ColWhere2Value, "yyyy-MM-ddTHH:mm:ss.fff"), ColWhere2Value.ToString)
        End If


        Dim WhereQuery As String = ""
        ' ColWhere1Value must not be Nothing, since ToString here runs outside the Try.
        Dim sValue1 As String = ColWhere1Value.ToString
        WhereQuery = " WHERE [" & ColWhere1 & "] = @Where1"
        If ColWhere2 <> "" AndAlso ColWhere2Value IsNot Nothing Then
            WhereQuery = WhereQuery & " AND [" & ColWhere2 & "] = @Where2"
        End If

        Try
            Dim sql As String = "SELECT [" & ColWhere1 & "] FROM " & TableName & WhereQuery
            OpenSQL_Connection(sqlConnect)
            Dim sqlcom As New SqlClient.SqlCommand(sql, sqlConnect)
            sqlcom.Parameters.Add(New SqlParameter("@Where1", If(sValue1, "")))
            If ColWhere2 <> "" AndAlso ColWhere2Value IsNot Nothing Then
                sqlcom.Parameters.Add(New SqlParameter("@Where2", If(sValue2, "")))
            End If
            Dim DR_RT As SqlDataReader = sqlcom.ExecuteReader()
            If DR_RT.HasRows = True Then
            Else
                CloseSQL_Connection(sqlConnect)
                OpenSQL_Connection(sqlConnect)
                Dim ColWhere2S As String = ""

                If ColWhere2 <> "" AndAlso ColWhere2Value IsNot Nothing Then
                    ColWhere2S = ", [" & ColWhere2 & "]"
                End If

                ' The new row's first key column is filled from curJob.pdtID, bound as @ID, and
                ' the second key column from sValue2.
                Dim sqlInsertCommand As String = "INSERT INTO " & TableName & " ([" & ColWhere1 & "]" & ColWhere2S & ") Values (@ID" & IIf(ColWhere2S <> "", ", @Where2", "") & ")"
                Dim sqlcomInsert As New SqlClient.SqlCommand(sqlInsertCommand, sqlConnect)
                sqlcomInsert.Parameters.Add(New SqlParameter("@ID", If(curJob.pdtID, "")))
                If ColWhere2S <> "" Then
                    sqlcomInsert.Parameters.Add(New SqlParameter("@Where2", If(sValue2, "")))
                End If
                rows = sqlcomInsert.ExecuteNonQuery()
            End If
        Catch ex As Exception
            LogException(ex, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Failed to Insert New Row to table " & TableName)
            End If
            Exit Sub
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try

        Try
            Dim sqle As String = "UPDATE " & TableName & " SET " & ColName1 & " = @strContent1"
            ' As in SaveTextToTblImages, empty content for the second column leaves that column
            ' unchanged.
            If ColName2 <> "" AndAlso strContent2 <> "" Then
                sqle = sqle & " , " & ColName2 & " = @strContent2"
            End If
            ' The update reuses the WHERE text of the existence check, so it targets the same rows
            ' that the check looked for.
            sqle = sqle & WhereQuery
            Dim sqlcommand As New SqlClient.SqlCommand(sqle, sqlConnect)
            sqlcommand.Parameters.Add(New SqlParameter("@strContent1", strContent1))
            If ColName2 <> "" AndAlso strContent2 <> "" Then
                sqlcommand.Parameters.Add(New SqlParameter("@strContent2", strContent2))
            End If
            sqlcommand.Parameters.Add(New SqlParameter("@Where1", If(sValue1, "")))
            If ColWhere2 <> "" AndAlso ColWhere2Value IsNot Nothing Then
                sqlcommand.Parameters.Add(New SqlParameter("@Where2", If(sValue2, "")))
            End If
            OpenSQL_Connection(sqlConnect)
            rows = sqlcommand.ExecuteNonQuery()
        Catch ex1 As Exception
            LogException(ex1, "", "")
            CloseSQL_Connection(sqlConnect)
            If DebugMode Then
                MessageBox.Show(ex1.Message & vbNewLine & ex1.StackTrace, "SaveDataTo_NavTable to Table " & TableName)
            End If
        Finally
            CloseSQL_Connection(sqlConnect)
        End Try
    End Sub

    ''' <summary>
    ''' In the NAV viewer, once both current dates are set, starts GetDrillingDaysData on a new
    ''' thread for the current wellbore and time log. Other viewer types, and unset dates, do
    ''' nothing.
    ''' </summary>
    Public Sub CreateThreadToGetDrillingDays()
        If intViewer = TypeUsage.NAV Then
            ' Nothing for a Date is its default value, so this skips the work when either bound
            ' was never set.
            If curMinDate <> Nothing AndAlso curMaxDate <> Nothing Then
                Dim TimelogCode As String = CheckValidFileName(curJob.timeloguid)
                ' The time log uid passes through CheckValidFileName before it is used as a folder
                ' name under FolderRTJob.
                Dim DefFolder As String = (FolderRTJob) & "\" & TimelogCode
                Try
                    If Not Directory.Exists(DefFolder) Then
                        Directory.CreateDirectory(DefFolder)
                    End If
                    ' If the folder still does not exist after creation, no thread is started.
                    If Not Directory.Exists(DefFolder) Then
                        Return
                    End If

                    ' Dropping the time of day makes the range cover whole days.
                    Dim curMinDat As New Date(curMinDate.Year, curMinDate.Month, curMinDate.Day)
                    Dim curMaxDat As New Date(curMaxDate.Year, curMaxDate.Month, curMaxDate.Day)
                    ' GetDrillingDaysData receives this array as its single state argument and
                    ' depends on this element order: first day, last day, wellbore uid, time log
                    ' uid, then a False flag.
                    Dim parGetSelectedDrillingDaysFromSurCon As Object() = {curMinDat, curMaxDat, curJob.wbuid, curJob.timeloguid, False}
                    ' Only the latest thread is kept in ThreadGetDrillingDays. A new call replaces
                    ' the reference without waiting for an earlier thread to finish.
                    ThreadGetDrillingDays = New Thread(AddressOf GetDrillingDaysData)
                    ' Fixing the thread culture to en-US makes number and date text formatted or
                    ' parsed on that thread independent of the user's locale.
                    ThreadGetDrillingDays.CurrentCulture = New CultureInfo("en-US", True)

                    ' The apartment state has to be set before Start, because the call fails once
                    ' the thread is running.
                    ThreadGetDrillingDays.SetApartmentState(ApartmentState.STA)
                    ThreadGetDrillingDays.Start(parGetSelectedDrillingDaysFromSurCon)

                Catch ex As Exception
                    LogException(ex, "", "")
                    If DebugMode Then
                        MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "CreateThreadToGetDrillingDays ")
                    End If
                End Try
            End If
        End If
    End Sub

End Module
