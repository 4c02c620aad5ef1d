' Stand-in for SQL Server (see Server.vb): one client's session. It runs the statements of a batch or an
' RPC in the session's SQLite file (master is an in-memory database listing the attached files) and
' writes their results as TDS tokens, typed as their columns are declared.
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Session
    Private ReadOnly Owner As Server
    ''' <summary>The database's name, and its SQLite file (Nothing for master).</summary>
    Public DatabaseName As String = "master", FilePath As String
    Public NoCount, FmtOnly, Browse As Boolean
    ''' <summary>The connection a transaction keeps open between requests.</summary>
    Private Tran As SqliteConnection
    <ThreadStatic> Friend Shared Current As Session
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private Shared ReadOnly KeptDate As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$")

    Public Sub New(ByVal owner As Server)
        Me.Owner = owner
    End Sub

    Public ReadOnly Property Server As Server
        Get
            Return Owner
        End Get
    End Property

    ''' <summary>An error with SQL Server's number, which ends the batch.</summary>
    Public Class SqlError
        Inherits Exception
        Public ReadOnly Number As Integer
        Public Sub New(ByVal number As Integer, ByVal message As String)
            MyBase.New(message)
            Me.Number = number
        End Sub
    End Class

    Private Function Connect() As SqliteConnection
        If Tran IsNot Nothing Then Return Tran
        Dim con As New SqliteConnection("Data Source=" & If(FilePath, ":memory:") & ";Version=3;Default Timeout=30;BinaryGUID=False")
        con.Open()
        If FilePath Is Nothing Then
            Run(con, "CREATE TEMP TABLE master_files (database_id INT, name NVARCHAR(128), physical_name NVARCHAR(260) COLLATE PATHNAME)", Nothing)
            For Each d In Owner.Attached
                Run(con, "INSERT INTO master_files VALUES (@i, @n, @p)", New Dictionary(Of String, Object) From {{"@i", d.Key}, {"@n", d.Value.Name}, {"@p", d.Value.Path}})
            Next
        End If
        Return con
    End Function

    Private Shared Sub Run(ByVal con As SqliteConnection, ByVal sql As String, ByVal params As Dictionary(Of String, Object))
        Using cmd As New SqliteCommand(sql, con)
            If params IsNot Nothing Then
                For Each p In params
                    cmd.Parameters.Add(New SqliteParameter(p.Key, p.Value))
                Next
            End If
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs sql, statement by statement, writing each result and its DONE (DONEINPROC and a final DONEPROC
    ''' for an RPC). The first error is written as an ERROR token and ends the batch; it is also returned.
    ''' </summary>
    Public Function Execute(ByVal sql As String, ByVal params As Dictionary(Of String, Object), ByVal w As TdsWriter, ByVal inProc As Boolean) As SqlError
        Current = Me
        Dim con As SqliteConnection = Nothing
        Dim pending As Integer() = Nothing                        ' status, command, count of the last DONE
        Dim doneToken As Integer = If(inProc, &HFF, &HFD)
        Dim failure As SqlError = Nothing
        ' Any error leaves this loop, so no later statement of the batch runs. SQL Server ends
        ' only the failing statement for many errors, such as a duplicate key (2627) or a NULL in
        ' a column that does not allow nulls (515), and then goes on with the rest of the batch.
        Try
            For Each statement As String In Translator.SplitStatements(sql)
                If pending IsNot Nothing Then w.Done(doneToken, pending(0) Or TdsWriter.DoneMore, pending(1), pending(2))
                Dim words As List(Of String) = Translator.Words(statement)
                Dim second As String = If(words.Count > 1, words(1), "")
                If words(0) = "SET" Then
                    SetOption(words)
                    pending = {0, 0, 0}
                ElseIf words(0) = "EXEC" OrElse words(0) = "EXECUTE" Then
                    Exec(words, params)
                    pending = {0, 0, 0}
                ElseIf words(0) = "CREATE" AndAlso second = "DATABASE" Then
                    CreateDatabase(statement)
                    pending = {0, 0, 0}
                ElseIf FmtOnly AndAlso words(0) <> "SELECT" Then
                    pending = {0, 0, 0}                           ' FMTONLY: only the metadata of SELECTs
                Else
                    If con Is Nothing Then con = Connect()
                    pending = RunStatement(con, statement, params, w)
                End If
            Next
        Catch ex As SqlError
            failure = ex
        Catch ex As SqliteException
            failure = Translate(ex)
        Catch ex As Exception
            failure = New SqlError(50000, ex.Message)
        Finally
            If con IsNot Nothing AndAlso con IsNot Tran Then con.Dispose()
        End Try
        If failure IsNot Nothing Then
            ' Every error goes out at severity 16, whatever its number. SQL Server sends each
            ' message with its own severity.
            w.Message(failure.Number, 16, failure.Message, Owner.Name)
            pending = {TdsWriter.DoneError, 0, 0}
        End If
        If pending Is Nothing Then pending = {0, 0, 0}
        If inProc Then
            w.Done(&HFF, pending(0) Or TdsWriter.DoneMore, pending(1), pending(2))
            w.ReturnStatus(If(failure Is Nothing, 0, 1))
            w.Done(&HFE, If(failure Is Nothing, 0, TdsWriter.DoneError), 0, 0)
        Else
            w.Done(&HFD, pending(0), pending(1), pending(2))
        End If
        Return failure
    End Function

    ''' <summary>SQLite's error as SQL Server's message and number (208 a table, 207 a column, ...).</summary>
    Private Shared Function Translate(ByVal ex As SqliteException) As SqlError
        Dim msg As String = ex.Message.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last.Trim
        Dim m As Match = Regex.Match(msg, "^no such table: (?:\w+\.)?(.+)$")
        If m.Success Then Return New SqlError(208, "Invalid object name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "^(?:no such column: (?:.*\.)?|table \S+ has no column named )(.+)$")
        If m.Success Then Return New SqlError(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "^UNIQUE constraint failed: (\w+)\.")
        ' Any UNIQUE failure is reported as a PRIMARY KEY violation on a constraint named PK_
        ' followed by the table name. SQL Server names the actual constraint, and for a unique
        ' constraint it says UNIQUE KEY.
        If m.Success Then Return New SqlError(2627, "Violation of PRIMARY KEY constraint 'PK_" & m.Groups(1).Value & "'. Cannot insert duplicate key in object 'dbo." & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "^NOT NULL constraint failed: (\w+)\.(\w+)")
        If m.Success Then Return New SqlError(515, "Cannot insert the value NULL into column '" & m.Groups(2).Value & "', table '" & m.Groups(1).Value & "'; column does not allow nulls.")
        m = Regex.Match(msg, "^table (\S+) already exists")
        If m.Success Then Return New SqlError(2714, "There is already an object named '" & m.Groups(1).Value.Trim(""""c) & "' in the database.")
        m = Regex.Match(msg, "^near ""(.*)"": syntax error")
        If m.Success Then Return New SqlError(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.")
        ' A SQLite error that matches none of the patterns keeps SQLite's own text under the
        ' generic number 50000. SQL Server would give that error its own number.
        Return New SqlError(50000, msg)
    End Function

    Private Sub SetOption(ByVal words As List(Of String))
        ' Only NOCOUNT, FMTONLY and NO_BROWSETABLE take effect. Any other SET option, and a SET of
        ' fewer than three words, is accepted and does nothing, whereas SQL Server applies the
        ' option or rejects it.
        If words.Count < 3 Then Exit Sub
        Dim value As Boolean = words(2) = "ON"
        Select Case words(1)
            Case "NOCOUNT" : NoCount = value
            Case "FMTONLY" : FmtOnly = value
            Case "NO_BROWSETABLE" : Browse = value
        End Select
    End Sub

    ''' <summary>The one procedure the program runs: sp_detach_db, which lets go of a database's file.</summary>
    Private Sub Exec(ByVal words As List(Of String), ByVal params As Dictionary(Of String, Object))
        ' Any other procedure gives error 2812 in this stub, even one that SQL Server has built
        ' in, such as sp_who.
        If words(1) <> "SP_DETACH_DB" Then Throw New SqlError(2812, "Could not find stored procedure '" & words(1) & "'.")
        ' sp_detach_db 'name' or sp_detach_db @dbname = value; the value a literal or a parameter.
        Dim arg As String = words(words.Count - 1)
        Dim name As String = If(arg.StartsWith("@"), CStr(params.FirstOrDefault(Function(p) p.Key.ToUpperInvariant = arg).Value), arg.Trim("'"c).Replace("''", "'"))
        If Not Owner.Detach(name) Then Throw New SqlError(15010, "The database '" & name & "' does not exist. Supply a valid database name.")
    End Sub

    ''' <summary>CREATE DATABASE name [ON (NAME = ..., FILENAME = 'file')]: an empty SQLite file, attached.</summary>
    Private Sub CreateDatabase(ByVal statement As String)
        Dim name As String = Translator.Words(statement)(2)
        ' Only FILENAME is read from the statement. Sizes, growth and a LOG ON file are ignored,
        ' whereas SQL Server creates and sizes each file the statement names.
        Dim m As Match = Regex.Match(statement, "FILENAME\s*=\s*N?'([^']+)'", RegexOptions.IgnoreCase)
        Dim file As String = If(m.Success, Server.LocalPath(m.Groups(1).Value), Path.Combine(Owner.DataFolder, name & ".mdf"))
        If IO.File.Exists(file) Then Throw New SqlError(5170, "Cannot create file '" & file & "' because it already exists.")
        Using con As New SqliteConnection("Data Source=" & file & ";Version=3")
            con.Open()
            Run(con, "PRAGMA user_version = 1", Nothing)
        End Using
        Owner.Attach(name, file)
    End Sub

    ''' <summary>A statement for SQLite; a SELECT writes its result (metadata only under FMTONLY).</summary>
    Private Function RunStatement(ByVal con As SqliteConnection, ByVal statement As String, ByVal params As Dictionary(Of String, Object), ByVal w As TdsWriter) As Integer()
        Dim attach As New List(Of Translator.Attachment)
        Dim text As String = Translator.Translate(statement, DatabaseName, attach)
        For Each a As Translator.Attachment In attach
            Run(con, "ATTACH DATABASE @f AS " & a.Alias, New Dictionary(Of String, Object) From {{"@f", Owner.FileOf(a.ConnectionString)}})
        Next
        Try
            Using cmd As New SqliteCommand(text, con)
                If params IsNot Nothing Then
                    For Each p In params
                        Dim used As Match = Regex.Match(text, "(?<![\w@])" & Regex.Escape(p.Key) & "(?![\w@])", RegexOptions.IgnoreCase)
                        If used.Success Then cmd.Parameters.Add(New SqliteParameter(used.Value, ForSqlite(p.Value)))
                    Next
                End If
                Using r As SqliteDataReader = cmd.ExecuteReader
                    If r.FieldCount = 0 Then
                        Dim verb As String = Translator.Verb(statement)
                        Dim command As Integer = If(verb = "INSERT", TdsWriter.CmdInsert, If(verb = "UPDATE", TdsWriter.CmdUpdate, If(verb = "DELETE", TdsWriter.CmdDelete, 0)))
                        If command = 0 OrElse NoCount Then Return {0, command, 0}
                        Return {TdsWriter.DoneCount, command, Math.Max(0, r.RecordsAffected)}
                    End If
                    Dim rs As ResultSet = ReadResult(r)
                    w.Metadata(rs, Browse)
                    For Each row As Object() In rs.Rows
                        w.Row(rs, row)
                    Next
                    Return {If(NoCount, 0, TdsWriter.DoneCount), TdsWriter.CmdSelect, rs.Rows.Count}
                End Using
            End Using
        Finally
            For Each a As Translator.Attachment In attach
                Run(con, "DETACH DATABASE " & a.Alias, Nothing)
            Next
        End Try
    End Function

    ''' <summary>A parameter's value as SQLite keeps it: dates as text, GUIDs as text, decimals as doubles.</summary>
    Private Shared Function ForSqlite(ByVal v As Object) As Object
        If TypeOf v Is Date Then Return CDate(v).ToString(DateFormat, CultureInfo.InvariantCulture)
        If TypeOf v Is Guid Then Return v.ToString.ToUpperInvariant
        ' Decimals become doubles here, so a value with more than about 15 significant digits
        ' loses precision. SQL Server keeps DECIMAL parameters exact.
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function

    ''' <summary>The rows of a SELECT (none under FMTONLY), typed by the columns' declared types, else by their values.</summary>
    Private Function ReadResult(ByVal r As SqliteDataReader) As ResultSet
        Dim rs As New ResultSet
        Dim schema As DataTable = r.GetSchemaTable
        Dim declared As New List(Of Boolean)
        For i As Integer = 0 To r.FieldCount - 1
            Dim s As DataRow = schema.Rows(i)
            Dim c As New ResultColumn With {.Name = r.GetName(i)}
            If Not IsDBNull(s("BaseTableName")) AndAlso CStr(s("BaseTableName")) <> "" Then
                c.BaseTable = CStr(s("BaseTableName"))
                c.BaseColumn = CStr(s("BaseColumnName"))
                c.IsKey = CBool(s("IsKey"))
                c.Identity = CBool(s("IsAutoIncrement"))
                c.Nullable = CBool(s("AllowDBNull"))
            End If
            Dim decl As String = r.GetDataTypeName(i)
            declared.Add(decl <> "")
            If decl <> "" Then SetKind(c, decl)
            rs.Columns.Add(c)
        Next
        While Not FmtOnly AndAlso r.Read
            Dim row(r.FieldCount - 1) As Object
            For i As Integer = 0 To r.FieldCount - 1
                Try
                    row(i) = r.GetValue(i)
                Catch ex As Exception
                    row(i) = r.GetString(i)                 ' text that the provider can't read as the declared type
                End Try
            Next
            rs.Rows.Add(row)
        End While
        For i As Integer = 0 To rs.Columns.Count - 1
            Dim c As ResultColumn = rs.Columns(i), at As Integer = i
            If Not declared(i) Then InferKind(c, rs.Rows.Select(Function(row) row(at)).Where(Function(v) Not IsDBNull(v)).ToList)
            For Each row As Object() In rs.Rows
                row(i) = Coerce(row(i), c.Kind)
                If IsDBNull(row(i)) Then c.Nullable = True
            Next
        Next
        Return rs
    End Function

    ''' <summary>The SQL Server type of a declared column type such as "NVARCHAR(50)", "DECIMAL(18,2)" or "INTEGER".</summary>
    Private Shared Sub SetKind(ByVal c As ResultColumn, ByVal decl As String)
        Dim m As Match = Regex.Match(decl, "^\[?(\w+)\]?\s*(?:\(\s*(-?\d+)\s*(?:,\s*(\d+))?\s*\))?")
        Dim name As String = m.Groups(1).Value.ToUpperInvariant
        Dim a1 As Integer = If(m.Groups(2).Success, CInt(m.Groups(2).Value), -1)
        Select Case name
            Case "INT", "INTEGER" : c.Kind = SqlKind.Int
            Case "BIGINT" : c.Kind = SqlKind.BigInt
            Case "SMALLINT" : c.Kind = SqlKind.SmallInt
            Case "TINYINT" : c.Kind = SqlKind.TinyInt
            Case "BIT" : c.Kind = SqlKind.Bit
            Case "FLOAT", "DOUBLE" : c.Kind = If(a1 > 0 AndAlso a1 <= 24, SqlKind.Real, SqlKind.Float)
            Case "REAL" : c.Kind = SqlKind.Real
            Case "DECIMAL", "NUMERIC"
                c.Kind = SqlKind.Decimal
                c.Precision = CByte(If(a1 > 0, a1, 18))
                c.Scale = CByte(If(m.Groups(3).Success, CInt(m.Groups(3).Value), 0))
            Case "MONEY", "SMALLMONEY" : c.Kind = SqlKind.Money
            Case "DATETIME", "SMALLDATETIME", "DATETIME2" : c.Kind = SqlKind.DateTime
            Case "DATE" : c.Kind = SqlKind.Date
            Case "UNIQUEIDENTIFIER" : c.Kind = SqlKind.Guid
            Case "VARBINARY", "BINARY", "IMAGE", "BLOB"
                c.Kind = SqlKind.VarBinary : c.Size = a1
            Case Else
                c.Kind = SqlKind.NVarChar : c.Size = If(name = "NTEXT" OrElse name = "TEXT", -1, a1)
        End Select
    End Sub

    ''' <summary>An expression's type from its values: INT while they fit, FLOAT, DATETIME, NVARCHAR, ...</summary>
    Private Shared Sub InferKind(ByVal c As ResultColumn, ByVal values As List(Of Object))
        c.Kind = SqlKind.Int
        If values.Count = 0 Then Exit Sub
        If values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer) Then
            If values.Any(Function(v) CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then c.Kind = SqlKind.BigInt
        ElseIf values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Double) Then
            c.Kind = SqlKind.Float
        ElseIf values.All(Function(v) TypeOf v Is Byte()) Then
            c.Kind = SqlKind.VarBinary
        ElseIf values.All(Function(v) TypeOf v Is Boolean) Then
            c.Kind = SqlKind.Bit
        ElseIf values.All(Function(v) TypeOf v Is Date OrElse (TypeOf v Is String AndAlso KeptDate.IsMatch(CStr(v)))) Then
            ' MAX of a DATETIME column and the like: the dates as this stand-in keeps them
            c.Kind = SqlKind.DateTime
        Else
            c.Kind = SqlKind.NVarChar
        End If
    End Sub

    ''' <summary>A value as the .NET type of the column's SQL Server type; what does not convert is NULL.</summary>
    Private Shared Function Coerce(ByVal v As Object, ByVal kind As SqlKind) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Try
            Select Case kind
                Case SqlKind.Int : Return Convert.ToInt32(v, inv)
                Case SqlKind.BigInt : Return Convert.ToInt64(v, inv)
                Case SqlKind.SmallInt : Return Convert.ToInt16(v, inv)
                Case SqlKind.TinyInt : Return Convert.ToByte(v, inv)
                Case SqlKind.Bit
                    If TypeOf v Is String Then Return CStr(v) = "1" OrElse String.Equals(CStr(v), "true", StringComparison.OrdinalIgnoreCase)
                    Return Convert.ToBoolean(v, inv)
                Case SqlKind.Float, SqlKind.Real : Return Convert.ToDouble(v, inv)
                Case SqlKind.Decimal, SqlKind.Money : Return Convert.ToDecimal(v, inv)
                Case SqlKind.DateTime, SqlKind.Date
                    If TypeOf v Is Date Then Return v
                    Dim d As Date
                    If Date.TryParse(CStr(v), inv, DateTimeStyles.None, d) OrElse Date.TryParse(CStr(v), d) Then Return d
                    Return DBNull.Value
                Case SqlKind.Guid
                    If TypeOf v Is Guid Then Return v
                    If TypeOf v Is Byte() Then Return New Guid(CType(v, Byte()))
                    Return New Guid(CStr(v))
                Case SqlKind.VarBinary
                    If TypeOf v Is Byte() Then Return v
                    Return Text.Encoding.UTF8.GetBytes(Convert.ToString(v, inv))
                Case Else
                    If TypeOf v Is Date Then Return CDate(v).ToString(DateFormat, inv)
                    If TypeOf v Is Byte() Then Return Text.Encoding.UTF8.GetString(CType(v, Byte()))
                    If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
                    Return Convert.ToString(v, inv)
            End Select
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            ' A value that does not convert becomes NULL, where SQL Server would fail the
            ' statement with a conversion error.
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>A transaction manager request: begin, commit or roll back a transaction kept open between requests.</summary>
    Public Sub Transaction(ByVal request As Integer, ByVal w As TdsWriter)
        Dim descriptor() As Byte = BitConverter.GetBytes(CLng(Threading.Thread.CurrentThread.ManagedThreadId))
        ' Requests other than 5, 7 and 8, such as a save point (9), get a bare DONE and change
        ' nothing, unlike SQL Server, which carries them out.
        Select Case request
            Case 5                                               ' TM_BEGIN_XACT
                Tran = Connect()
                Run(Tran, "BEGIN", Nothing)
                w.EnvChangeBytes(8, descriptor, {})
            Case 7, 8                                            ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                If Tran IsNot Nothing Then
                    Run(Tran, If(request = 7, "COMMIT", "ROLLBACK"), Nothing)
                    Tran.Dispose()
                    Tran = Nothing
                End If
                w.EnvChangeBytes(If(request = 7, 9, 10), {}, descriptor)
        End Select
        w.Done(&HFD, 0, 0, 0)
    End Sub

    Public Sub Close()
        If Tran IsNot Nothing Then Tran.Dispose() : Tran = Nothing
    End Sub
End Class

' The functions and the collation that the translated T-SQL calls in SQLite.

<SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class GetDateFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        ' GETDATE returns text in DateFormat rather than a DATETIME value. Its column gets a type
        ' from its declaration, or from InferKind, which takes such text as DATETIME.
        Return Date.Now.ToString(Session.DateFormat, CultureInfo.InvariantCulture)
    End Function
End Class

<SqliteFunction(Name:="GETUTCDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class GetUtcDateFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Return Date.UtcNow.ToString(Session.DateFormat, CultureInfo.InvariantCulture)
    End Function
End Class

<SqliteFunction(Name:="NEWID", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class NewIdFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        ' NEWID returns upper-case text rather than a uniqueidentifier. It reads back as a GUID
        ' only where the column is declared UNIQUEIDENTIFIER.
        Return Guid.NewGuid.ToString.ToUpperInvariant
    End Function
End Class

''' <summary>CONVERT(DATETIME, x, style) and CAST(x AS DATETIME): a date's text as the stand-in keeps dates.</summary>
<SqliteFunction(Name:="TODATETIME", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class ToDateTimeFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Dim d As Date
        If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
        If Not Date.TryParse(CStr(args(0)), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Throw New FormatException("Conversion failed when converting date and/or time from character string.")
        Return d.ToString(Session.DateFormat, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>DB_NAME() is the session's database, DB_NAME(id) the attached database of that id.</summary>
<SqliteFunction(Name:="DB_NAME", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class DbNameFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Dim s As Session = Session.Current
        If args.Length = 0 Then Return s.DatabaseName
        If IsDBNull(args(0)) Then Return DBNull.Value
        Dim d = s.Server.Attached.FirstOrDefault(Function(x) x.Key = CInt(args(0)))
        Return If(d.Value Is Nothing, DBNull.Value, CObj(d.Value.Name))
    End Function
End Class

''' <summary>File names compare as Windows compares them: either slash, any case.</summary>
<SqliteFunction(Name:="PATHNAME", FuncType:=FunctionType.Collation)>
Public Class PathCollation
    Inherits SqliteFunction
    Public Overrides Function Compare(ByVal param1 As String, ByVal param2 As String) As Integer
        Return String.Compare(param1.Replace("\"c, "/"c), param2.Replace("\"c, "/"c), StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>Text compares as SQL Server's default collation compares it: any case, trailing spaces left out.</summary>
<SqliteFunction(Name:="SQLTEXT", FuncType:=FunctionType.Collation)>
Public Class TextCollation
    Inherits SqliteFunction
    Public Overrides Function Compare(ByVal param1 As String, ByVal param2 As String) As Integer
        ' The comparison is ordinal apart from case, so letters outside ASCII sort by code point
        ' rather than in the dictionary order of SQL Server's Latin1 collation.
        Return String.Compare(param1.TrimEnd(" "c), param2.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
    End Function
End Class
