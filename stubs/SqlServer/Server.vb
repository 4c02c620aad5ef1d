' Stand-in for SQL Server (LocalDB and the real-time jobs' server), which these machines lack. It speaks
' TDS 7.4 on 127.0.0.1 to Mono's System.Data.SqlClient: PRELOGIN (no encryption), LOGIN7 with any SQL
' login, SQL batches, RPC (sp_executesql with typed parameters), transaction manager requests and
' attention. Each database is a SQLite file, worked through Mono.Data.Sqlite: AttachDbFilename=X opens the
' file X itself, Initial Catalog=N the file N.mdf in the data folder; master lists the attached files.
' Usage: SqlServer.exe <port> <dataFolder>
'        SqlServer.exe --make <file.mdf> <script.sql> <section>
'        (makes a database from the part of the script under the line "-- Database: <section>")
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Server
    Public ReadOnly DataFolder As String
    Public ReadOnly Name As String = "SQLSTANDIN"
    Private Listener As TcpListener
    Private ReadOnly Clients As New List(Of TcpClient)
    Private ReadOnly Databases As New Dictionary(Of Integer, Database)
    Private NextId As Integer = 5

    ''' <summary>An attached database: its name and its file.</summary>
    Public Class Database
        Public Name, Path As String
    End Class

    Shared Sub New()
        For Each t As Type In {GetType(GetDateFunction), GetType(GetUtcDateFunction), GetType(NewIdFunction), GetType(ToDateTimeFunction), GetType(DbNameFunction), GetType(PathCollation), GetType(TextCollation)}
            SqliteFunction.RegisterFunction(t)
        Next
    End Sub

    Private Sub New(ByVal dataFolder As String)
        Me.DataFolder = LocalPath(dataFolder)
        Directory.CreateDirectory(Me.DataFolder)
    End Sub

    ''' <summary>Serves on 127.0.0.1:port (0: a free port, see Port) until Stop.</summary>
    Public Shared Function Start(ByVal port As Integer, ByVal dataFolder As String) As Server
        Dim s As New Server(dataFolder)
        s.Listener = New TcpListener(IPAddress.Loopback, port)
        s.Listener.Start()
        Dim accept As New Threading.Thread(
            Sub()
                Do
                    Dim client As TcpClient
                    Try
                        client = s.Listener.AcceptTcpClient
                    Catch
                        Exit Do
                    End Try
                    SyncLock s.Clients
                        s.Clients.Add(client)
                    End SyncLock
                    Dim worker As New Threading.Thread(Sub() s.Serve(client)) With {.IsBackground = True}
                    worker.Start()
                Loop
            End Sub) With {.IsBackground = True}
        accept.Start()
        Return s
    End Function

    Public ReadOnly Property Port As Integer
        Get
            Return CType(Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        Listener.Stop()
        SyncLock Clients
            For Each c As TcpClient In Clients
                c.Close()
            Next
            Clients.Clear()
        End SyncLock
    End Sub

    ''' <summary>The attached databases by id, as master's sys.master_files lists them.</summary>
    Public Function Attached() As List(Of KeyValuePair(Of Integer, Database))
        SyncLock Databases
            Return Databases.ToList
        End SyncLock
    End Function

    ''' <summary>Attaches file under name (a file attached already keeps its name); returns the name.</summary>
    Public Function Attach(ByVal name As String, ByVal file As String) As String
        SyncLock Databases
            For Each d As Database In Databases.Values
                If String.Equals(d.Path, file, StringComparison.OrdinalIgnoreCase) Then Return d.Name
            Next
            Databases(NextId) = New Database With {.Name = name, .Path = file}
            NextId += 1
            Return name
        End SyncLock
    End Function

    Public Function Detach(ByVal name As String) As Boolean
        SyncLock Databases
            Dim id As Integer = Databases.FirstOrDefault(Function(d) String.Equals(d.Value.Name, name, StringComparison.OrdinalIgnoreCase)).Key
            Return id <> 0 AndAlso Databases.Remove(id)
        End SyncLock
    End Function

    ''' <summary>
    ''' The file of a connection's database, attached under its name: AttachDbFilename, else Initial Catalog
    ''' (an attached name or N.mdf in the data folder); Nothing for master.
    ''' </summary>
    Public Function Open(ByVal attachFile As String, ByVal catalog As String, ByRef name As String) As String
        If attachFile <> "" Then
            Dim file As String = LocalPath(attachFile)
            If Not IO.File.Exists(file) Then Throw New Session.SqlError(15350, "An attempt to attach an auto-named database for file " & attachFile & " failed. A database with the same name exists, or specified file cannot be opened, or it is located on UNC share.")
            name = Attach(If(catalog <> "", catalog, attachFile), file)
            Return file
        End If
        If catalog = "" OrElse String.Equals(catalog, "master", StringComparison.OrdinalIgnoreCase) Then name = "master" : Return Nothing
        For Each d In Attached()
            If String.Equals(d.Value.Name, catalog, StringComparison.OrdinalIgnoreCase) Then name = d.Value.Name : Return d.Value.Path
        Next
        Dim f As String = Path.Combine(DataFolder, catalog & ".mdf")
        If Not IO.File.Exists(f) Then Throw New Session.SqlError(4060, "Cannot open database """ & catalog & """ requested by the login. The login failed.")
        name = catalog
        Return f
    End Function

    ''' <summary>The file of the database that a connection string (OPENDATASOURCE's) names.</summary>
    Public Function FileOf(ByVal connectionString As String) As String
        Dim b As New SqlConnectionStringBuilder(connectionString)
        Dim file As String = Open(b.AttachDBFilename, b.InitialCatalog, "")
        If file Is Nothing Then Throw New Session.SqlError(208, "Invalid object name 'master'.")
        Return file
    End Function

    ''' <summary>A Windows path as this machine has it, as MONO_IOMAP does: / for \, names matched without case.</summary>
    Public Shared Function LocalPath(ByVal p As String) As String
        If Path.DirectorySeparatorChar = "\"c Then Return Path.GetFullPath(p)
        p = p.Replace("\"c, "/"c)
        p = Path.GetFullPath(p)
        If File.Exists(p) OrElse Directory.Exists(p) Then Return p
        Dim result As String = "/"
        For Each part As String In p.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim exact As String = Path.Combine(result, part)
            If Directory.Exists(result) AndAlso Not File.Exists(exact) AndAlso Not Directory.Exists(exact) Then
                Dim found As String = Directory.EnumerateFileSystemEntries(result).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase))
                If found IsNot Nothing Then exact = found
            End If
            result = exact
        Next
        Return result
    End Function

    Private Sub Serve(ByVal client As TcpClient)
        ' Each packet goes out as it is written: held back for the client's delayed acknowledgement, every
        ' answer took some 40 ms, and the NAV timers' queries then filled all of the window thread's time.
        client.NoDelay = True
        Dim stream As NetworkStream = client.GetStream
        Dim session As New Session(Me)
        Dim packetSize As Integer = 4096
        Try
            Do
                Dim type As Integer
                Dim payload() As Byte = ReadMessage(stream, type)
                If payload Is Nothing Then Exit Do
                Dim w As New TdsWriter
                Dim r As New TdsReader(payload)
                Select Case type
                    Case 18                                          ' PRELOGIN
                        w.Bytes({0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                 13, 0, &HF, &HA1, 0, 0, 2, 0, 0})   ' version 13.0.4001, encryption not supported, no MARS
                    Case 16                                          ' LOGIN7
                        If Not Login(payload, session, w) Then w.Send(stream, 4, packetSize) : Exit Do
                        packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(payload, 8)))
                    Case 1                                           ' SQL batch
                        r.SkipAllHeaders()
                        session.Execute(r.Text((payload.Length - r.Pos) \ 2), Nothing, w, False)
                    Case 3                                           ' RPC
                        Rpc(r, session, w)
                    Case 14                                          ' transaction manager request
                        r.SkipAllHeaders()
                        session.Transaction(r.U16, w)
                    Case 6                                           ' attention
                        w.Done(&HFD, TdsWriter.DoneAttention, 0, 0)
                    Case Else
                        Exit Do
                End Select
                w.Send(stream, 4, packetSize)
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is SocketException
        Finally
            session.Close()
            client.Close()
            SyncLock Clients
                Clients.Remove(client)
            End SyncLock
        End Try
    End Sub

    ''' <summary>The payload of one client message (its packets joined), or Nothing when the client has gone.</summary>
    Private Shared Function ReadMessage(ByVal stream As Stream, ByRef type As Integer) As Byte()
        Dim ms As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(stream, header, 8) Then Return Nothing
            type = header(0)
            Dim body((CInt(header(2)) << 8 Or header(3)) - 9) As Byte
            If Not ReadFull(stream, body, body.Length) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return ms.ToArray
        Loop
    End Function

    Private Shared Function ReadFull(ByVal stream As Stream, ByVal buffer() As Byte, ByVal count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = stream.Read(buffer, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>LOGIN7: any SQL login is taken; the database comes from AttachDbFilename or Initial Catalog.</summary>
    Private Function Login(ByVal payload() As Byte, ByVal session As Session, ByVal w As TdsWriter) As Boolean
        Dim field As Func(Of Integer, String) = Function(at) Encoding.Unicode.GetString(payload, BitConverter.ToUInt16(payload, at), BitConverter.ToUInt16(payload, at + 2) * 2)
        Dim packetSize As String = CStr(BitConverter.ToInt32(payload, 8))
        Try
            Dim dbName As String = "master"
            session.FilePath = Open(field(82), field(68), dbName)
            session.DatabaseName = dbName
        Catch ex As Session.SqlError
            w.Message(ex.Number, 14, ex.Message, Name)
            w.Done(&HFD, TdsWriter.DoneError, 0, 0)
            Return False
        End Try
        w.EnvChange(1, session.DatabaseName, "master")
        w.Message(5701, 0, "Changed database context to '" & session.DatabaseName & "'.", Name)
        w.EnvChangeBytes(7, TdsWriter.Collation, {})
        w.EnvChange(2, "us_english", "")
        w.LoginAck("Microsoft SQL Server")
        w.EnvChange(4, packetSize, "4096")
        w.Done(&HFD, 0, 0, 0)
        Return True
    End Function

    ''' <summary>RPC: sp_executesql (its statement, its parameter list, then the typed parameters), or a procedure by name.</summary>
    Private Sub Rpc(ByVal r As TdsReader, ByVal session As Session, ByVal w As TdsWriter)
        r.SkipAllHeaders()
        Do While Not r.AtEnd
            Dim nameLength As Integer = r.U16
            Dim proc As String = If(nameLength = &HFFFF, If(r.U16 = 10, "sp_executesql", "?"), r.Text(nameLength))
            r.U16()
            Dim params As New List(Of KeyValuePair(Of String, Object))
            Do While Not r.AtEnd
                Dim b As Byte = r.Data(r.Pos)
                If b = &H80 OrElse b = &HFF OrElse b = &HFE Then r.Pos += 1 : Exit Do
                Dim name As String = r.Text(r.U8)
                r.U8()
                params.Add(New KeyValuePair(Of String, Object)(name, r.TypedValue))
            Loop
            If proc = "sp_executesql" Then
                Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each p In params.Skip(2)
                    named(p.Key) = p.Value
                Next
                session.Execute(CStr(params(0).Value), named, w, True)
            Else
                session.Execute("EXEC " & proc & " " & String.Join(", ", params.Select(Function(p) p.Key & " = " & p.Key)),
                                params.ToDictionary(Function(p) p.Key, Function(p) p.Value, StringComparer.OrdinalIgnoreCase), w, True)
            End If
        Loop
    End Sub

    ''' <summary>--make: a new database file from the section of the script under "-- Database: section".</summary>
    Public Shared Function Make(ByVal file As String, ByVal script As String, ByVal section As String) As Integer
        Dim text As New StringBuilder
        Dim inSection, found As Boolean
        For Each line As String In IO.File.ReadAllLines(script)
            Dim m As Match = Regex.Match(line, "^--\s*Database:\s*(\S+)", RegexOptions.IgnoreCase)
            If m.Success Then
                inSection = String.Equals(m.Groups(1).Value, section, StringComparison.OrdinalIgnoreCase)
                found = found OrElse inSection
            ElseIf inSection Then
                text.AppendLine(line)
            End If
        Next
        If Not found Then Console.Error.WriteLine("No section """ & section & """ in " & script) : Return 1
        file = LocalPath(file)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.Delete(file)
        Dim s As New Server(Path.GetDirectoryName(file))
        Dim session As New Session(s) With {.FilePath = file, .DatabaseName = Path.GetFileNameWithoutExtension(file)}
        session.Transaction(5, New TdsWriter)
        Dim failure As Session.SqlError = session.Execute(text.ToString, Nothing, New TdsWriter, False)
        session.Transaction(If(failure Is Nothing, 7, 8), New TdsWriter)
        If failure Is Nothing Then Return 0
        Console.Error.WriteLine(script & " [" & section & "]: " & failure.Number & " " & failure.Message)
        Return 1
    End Function
End Class

Public Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length = 4 AndAlso args(0) = "--make" Then Return Server.Make(args(1), args(2), args(3))
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: SqlServer <port> <dataFolder>" & vbLf & "       SqlServer --make <file.mdf> <script.sql> <section>")
            Return 2
        End If
        Dim s As Server = Server.Start(CInt(args(0)), args(1))
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & s.Port & ", databases in " & s.DataFolder)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function
End Module
