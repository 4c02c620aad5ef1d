' Stand-in for SQL Server (see Server.vb): turns the T-SQL that HawkEye and its schema script send into
' SQLite's dialect, only where the two differ: N'' literals, dbo., TOP, SCOPE_IDENTITY/@@IDENTITY, ISNULL,
' CONVERT and CAST to dates, NVARCHAR(MAX), IDENTITY columns, INFORMATION_SCHEMA.TABLES,
' sys.master_files, OPENDATASOURCE, and dates written out in literals. Batches are split at GO lines and semicolons.
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Rewrites T-SQL statements into SQLite text, token by token. Tokenize cuts text into words,
''' bracketed names, strings, numbers, symbols and spaces; comments and lone GO lines become space
''' tokens. SplitStatements cuts a batch into statements, and Translate walks one statement's
''' tokens, tracking parenthesis depth as it rewrites, removes or inserts tokens in place. TOP
''' values wait in a map keyed by depth and become LIMIT at the matching close parenthesis or at the
''' end. After the tokens are joined, CREATE TABLE and ALTER TABLE ADD are reworked again as text by
''' regular expressions, and each OPENDATASOURCE adds an Attachment to the caller's list, named from
''' the list's count.
''' </summary>
Public Class Translator
    Private Enum TokKind
        Word
        Quoted      ' [name] or "name"
        Str
        Number
        Symbol
        Space
    End Enum

    Private Class Tok
        Public Kind As TokKind
        Public Text As String
        Public Sub New(ByVal k As TokKind, ByVal t As String)
            Kind = k : Text = t
        End Sub
        ''' <summary>The word or the name inside brackets, upper case.</summary>
        Public ReadOnly Property Name As String
            Get
                If Kind = TokKind.Quoted Then Return Text.Substring(1, Text.Length - 2).ToUpperInvariant
                Return Text.ToUpperInvariant
            End Get
        End Property
        Public Function [Is](ByVal s As String) As Boolean
            Return (Kind = TokKind.Word OrElse Kind = TokKind.Symbol) AndAlso String.Equals(Text, s, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>A database that the statement reaches through OPENDATASOURCE: attach File as Alias first.</summary>
    Public Class Attachment
        Public [Alias], ConnectionString As String
    End Class

    Private Shared ReadOnly SessionOptions As String() = {"NOCOUNT", "FMTONLY", "NO_BROWSETABLE", "ANSI_NULLS", "QUOTED_IDENTIFIER", "ANSI_WARNINGS",
        "ANSI_PADDING", "ARITHABORT", "XACT_ABORT", "TRANSACTION", "DATEFORMAT", "IDENTITY_INSERT", "LANGUAGE", "TEXTSIZE", "ROWCOUNT",
        "CONCAT_NULL_YIELDS_NULL", "NUMERIC_ROUNDABORT", "IMPLICIT_TRANSACTIONS", "LOCK_TIMEOUT", "DEADLOCK_PRIORITY"}

    ''' <summary>Statements of a batch or script: split at GO lines and top-level semicolons, comments dropped.</summary>
    Public Shared Function SplitStatements(ByVal sql As String) As List(Of String)
        Dim list As New List(Of String)
        Dim current As New StringBuilder
        Dim toks As List(Of Tok) = Tokenize(sql), depth As Integer = 0
        For i As Integer = 0 To toks.Count - 1
            Dim t As Tok = toks(i)
            If t.Is("(") Then depth += 1
            If t.Is(")") Then depth -= 1
            ' SqlClient appends "SET FMTONLY OFF; ..." to a command without a semicolon between.
            Dim n As Integer = NextIndex(toks, i)
            If depth = 0 AndAlso t.Is("SET") AndAlso n < toks.Count AndAlso SessionOptions.Contains(toks(n).Name) Then
                list.Add(current.ToString) : current.Clear()
            End If
            If t.Is(";") Then
                list.Add(current.ToString) : current.Clear()
            ElseIf t.Kind = TokKind.Space AndAlso Regex.IsMatch(t.Text, "^\s*\bGO\b\s*$", RegexOptions.IgnoreCase) Then
                list.Add(current.ToString) : current.Clear()
            Else
                current.Append(t.Text)
            End If
        Next
        list.Add(current.ToString)
        Return list.Select(Function(s) s.Trim).Where(Function(s) s <> "").ToList
    End Function

    Private Shared ReadOnly GoLine As New Regex("\G[ \t]*GO[ \t]*(?=\r?\n|$)", RegexOptions.IgnoreCase)

    Private Shared Function Tokenize(ByVal sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i), start As Integer = i
            ' A line holding only GO is a space token of its own, which SplitStatements splits at.
            If (i = 0 OrElse sql(i - 1) = vbLf) AndAlso (c = " "c OrElse c = vbTab OrElse c = "G"c OrElse c = "g"c) Then
                Dim m As Match = GoLine.Match(sql, i)
                If m.Success Then toks.Add(New Tok(TokKind.Space, m.Value)) : i += m.Length : Continue While
            End If
            If Char.IsWhiteSpace(c) Then
                While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i))
                    i += 1
                    If sql(i - 1) = vbLf Then Exit While
                End While
                toks.Add(New Tok(TokKind.Space, sql.Substring(start, i - start)))
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : End While
                toks.Add(New Tok(TokKind.Space, " "))
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e As Integer = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
                toks.Add(New Tok(TokKind.Space, " "))
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1 : start = i
                i += 1
                While i < sql.Length
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then i += 2 : Continue While
                        Exit While
                    End If
                    i += 1
                End While
                i = Math.Min(i + 1, sql.Length)
                toks.Add(New Tok(TokKind.Str, sql.Substring(start, i - start)))      ' N'..' loses its N
            ElseIf c = "["c OrElse c = """"c Then
                Dim close As Char = If(c = "["c, "]"c, """"c)
                Dim e As Integer = sql.IndexOf(close, i + 1)
                i = If(e < 0, sql.Length, e + 1)
                toks.Add(New Tok(TokKind.Quoted, sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim m As Match = Regex.Match(sql.Substring(i), "^(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?")
                i += m.Length
                toks.Add(New Tok(TokKind.Number, m.Value))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                    i += 1
                End While
                toks.Add(New Tok(TokKind.Word, sql.Substring(start, i - start)))
            Else
                Dim two As String = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                i += If(two = "<>" OrElse two = "<=" OrElse two = ">=" OrElse two = "!=" OrElse two = "||", 2, 1)
                toks.Add(New Tok(TokKind.Symbol, sql.Substring(start, i - start)))
            End If
        End While
        Return toks
    End Function

    ''' <summary>The first word of a statement, upper case.</summary>
    Public Shared Function Verb(ByVal statement As String) As String
        Dim t As Tok = Tokenize(statement).FirstOrDefault(Function(x) x.Kind <> TokKind.Space)
        Return If(t Is Nothing, "", t.Text.ToUpperInvariant)
    End Function

    ''' <summary>The words and names of a statement, upper case, without spaces and strings' quotes kept.</summary>
    Public Shared Function Words(ByVal statement As String) As List(Of String)
        Return Tokenize(statement).Where(Function(t) t.Kind <> TokKind.Space).Select(Function(t) If(t.Kind = TokKind.Str, t.Text, t.Name)).ToList
    End Function

    ''' <summary>The SQLite text of one T-SQL statement; databases it reaches through OPENDATASOURCE go to attach.</summary>
    Public Shared Function Translate(ByVal statement As String, ByVal catalog As String, ByVal attach As List(Of Attachment)) As String
        Dim t As List(Of Tok) = Tokenize(statement)
        Dim limits As New Dictionary(Of Integer, String)    ' paren depth -> LIMIT to add where it closes
        Dim depth As Integer = 0
        Dim i As Integer = 0
        While i < t.Count
            Dim k As Tok = t(i)
            Dim n As Integer = NextIndex(t, i)
            If k.Is("(") Then
                depth += 1
            ElseIf k.Is(")") Then
                If limits.ContainsKey(depth) Then
                    t.Insert(i, New Tok(TokKind.Word, " LIMIT " & limits(depth) & " ")) : i += 1
                    limits.Remove(depth)
                End If
                depth -= 1
            ElseIf (k.Kind = TokKind.Word OrElse k.Kind = TokKind.Quoted) AndAlso k.Name = "DBO" AndAlso n < t.Count AndAlso t(n).Is(".") Then
                t.RemoveRange(i, n - i + 1) : Continue While
            ElseIf k.Is("TOP") Then
                ' TOP n or TOP (n): the limit moves to the end of this SELECT.
                Dim e As Integer = n, value As String
                If t(n).Is("(") Then
                    e = NextIndex(t, n) : value = t(e).Text : e = NextIndex(t, e)
                Else
                    value = t(n).Text
                End If
                limits(depth) = value
                t.RemoveRange(i, e - i + 1) : Continue While
            ElseIf k.Is("SCOPE_IDENTITY") OrElse k.Is("@@IDENTITY") Then
                ' Both SCOPE_IDENTITY and @@IDENTITY become last_insert_rowid(), so the two give
                ' the same value here, whereas in SQL Server @@IDENTITY also sees identities
                ' inserted by triggers.
                If k.Is("@@IDENTITY") Then t.Insert(i + 1, New Tok(TokKind.Word, "()"))
                k.Text = "last_insert_rowid"
            ElseIf k.Kind = TokKind.Str AndAlso DateLiteral.IsMatch(k.Text) Then
                ' A date and time written out compares with the dates kept as text, as SQL Server compares datetimes;
                ' its milliseconds are kept in 1/300 s as a DATETIME keeps them (and as TDS sends them back).
                Dim d As Date
                If Date.TryParse(k.Text.Trim("'"c), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
                    d = d.Date.AddMilliseconds(Math.Round(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3) / 0.3))
                    k.Text = "'" & d.ToString(Session.DateFormat, Globalization.CultureInfo.InvariantCulture) & "'"
                End If
            ElseIf k.Is("ISNULL") Then
                ' IFNULL does not convert the fallback to the first argument's type as SQL
                ' Server's ISNULL does, so a longer fallback is not cut short here.
                k.Text = "IFNULL"
            ElseIf (k.Is("CONVERT") OrElse k.Is("CAST")) AndAlso n < t.Count AndAlso t(n).Is("(") Then
                CastToDate(t, i, n)
            ElseIf k.Kind = TokKind.Word AndAlso k.Name = "MAX" AndAlso i > 0 AndAlso t(i - 1).Is("(") AndAlso n < t.Count AndAlso t(n).Is(")") Then
                ' The length becomes -1, and SQLite does not enforce declared lengths, so no
                ' declared length limits a value here as it would in SQL Server.
                If i > 1 AndAlso t(i - 2).Kind <> TokKind.Space AndAlso TextType(t(i - 2).Name) IsNot Nothing Then k.Text = "-1"
            ElseIf k.Name = "INFORMATION_SCHEMA" AndAlso n < t.Count AndAlso t(n).Is(".") Then
                Dim e As Integer = NextIndex(t, n)
                If t(e).Name = "TABLES" Then
                    t.RemoveRange(i, e - i + 1)
                    ' Every table and view is reported with schema 'dbo' and the given catalog,
                    ' whatever schema SQL Server would report; only the TABLES view of
                    ' INFORMATION_SCHEMA is rewritten, and other views are left as written.
                    t.Insert(i, New Tok(TokKind.Word, "(SELECT '" & catalog.Replace("'", "''") & "' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, " &
                                 "CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sqlite_master " &
                                 "WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%')"))
                End If
            ElseIf k.Name = "SYS" AndAlso n < t.Count AndAlso t(n).Is(".") Then
                t.RemoveRange(i, n - i + 1) : Continue While
            ElseIf k.Is("OPENDATASOURCE") AndAlso attach IsNot Nothing Then
                ' OPENDATASOURCE('provider', 'connection string')...Table: the other database is attached.
                Dim args As List(Of Tok) = t.Skip(n).TakeWhile(Function(x) Not x.Is(")")).Where(Function(x) x.Kind = TokKind.Str).ToList
                Dim e As Integer = t.FindIndex(i, Function(x) x.Is(")"))
                ' Only the last string argument is used, as the connection string; the provider
                ' named in the first argument, which SQL Server would load, is ignored.
                Dim a As New Attachment With {.Alias = "ods" & attach.Count, .ConnectionString = args.Last.Text.Trim("'"c).Replace("''", "'")}
                attach.Add(a)
                Dim dots As Integer = e + 1
                While dots < t.Count AndAlso t(dots).Is(".") : dots += 1 : End While
                t.RemoveRange(i, dots - i)
                t.Insert(i, New Tok(TokKind.Word, a.Alias & "."))
            End If
            i += 1
        End While
        Dim sb As New StringBuilder
        For Each k As Tok In t
            sb.Append(k.Text)
        Next
        For Each l As String In limits.Values
            sb.Append(" LIMIT " & l)
        Next
        Dim sql As String = sb.ToString
        Dim verbs As List(Of String) = Words(sql).Take(2).ToList
        If verbs.Count = 2 AndAlso verbs(0) = "CREATE" AndAlso verbs(1) = "TABLE" Then sql = CreateTable(sql)
        If verbs.Count = 2 AndAlso verbs(0) = "ALTER" AndAlso verbs(1) = "TABLE" Then sql = AlterTable(sql)
        Return sql
    End Function

    Private Shared Function NextIndex(ByVal t As List(Of Tok), ByVal i As Integer) As Integer
        i += 1
        While i < t.Count AndAlso t(i).Kind = TokKind.Space : i += 1 : End While
        Return i
    End Function

    Private Shared ReadOnly DateLiteral As New Regex("^'\d{4}-\d{2}-\d{2}[T ]\d{2}:\d{2}(:\d{2}(\.\d{1,7})?)?'$")
    Private Shared ReadOnly DateTypes As String() = {"DATETIME", "DATE", "SMALLDATETIME", "DATETIME2"}

    ''' <summary>
    ''' CONVERT(type, x[, style]) becomes CAST(x AS type); to a date type, either becomes TODATETIME(x), which
    ''' keeps dates as the text 'yyyy-MM-dd HH:mm:ss.fff' (SQLite's CAST AS DATETIME would make a number).
    ''' </summary>
    Private Shared Sub CastToDate(ByVal t As List(Of Tok), ByVal i As Integer, ByVal open As Integer)
        Dim level As Integer = 0, close As Integer = -1
        Dim commas As New List(Of Integer), asAt As Integer = -1
        For j As Integer = open To t.Count - 1
            If t(j).Is("(") Then level += 1
            If t(j).Is(")") Then level -= 1 : If level = 0 Then close = j : Exit For
            If level = 1 AndAlso t(j).Is(",") Then commas.Add(j)
            If level = 1 AndAlso t(j).Is("AS") Then asAt = j
        Next
        If close < 0 Then Exit Sub
        If t(i).Is("CAST") Then
            If asAt < 0 OrElse Not DateTypes.Contains(t(NextIndex(t, asAt)).Name) Then Exit Sub
            t.RemoveRange(asAt, close - asAt)
            t(i).Text = "TODATETIME"
            Exit Sub
        End If
        If commas.Count = 0 Then Exit Sub
        Dim typeToks As List(Of Tok) = t.GetRange(open + 1, commas(0) - open - 1)
        Dim exprEnd As Integer = If(commas.Count > 1, commas(1), close)
        Dim expr As List(Of Tok) = t.GetRange(commas(0) + 1, exprEnd - commas(0) - 1)
        Dim typeName As String = typeToks.First(Function(x) x.Kind <> TokKind.Space).Name
        Dim repl As New List(Of Tok)
        If DateTypes.Contains(typeName) Then
            repl.Add(New Tok(TokKind.Word, "TODATETIME")) : repl.Add(New Tok(TokKind.Symbol, "("))
            repl.AddRange(expr)
        Else
            repl.Add(New Tok(TokKind.Word, "CAST")) : repl.Add(New Tok(TokKind.Symbol, "("))
            repl.AddRange(expr) : repl.Add(New Tok(TokKind.Word, " AS ")) : repl.AddRange(typeToks)
        End If
        repl.Add(New Tok(TokKind.Symbol, ")"))
        t.RemoveRange(i, close - i + 1)
        t.InsertRange(i, repl)
    End Sub

    ''' <summary>The length of a character type's name ("NVARCHAR" etc.), or Nothing for another type.</summary>
    Private Shared Function TextType(ByVal name As String) As String
        Return {"NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "NTEXT", "TEXT", "VARBINARY", "BINARY", "XML"}.FirstOrDefault(Function(x) x = name)
    End Function

    Private Shared ReadOnly ColumnDef As New Regex("^\s*(?<name>\[[^\]]+\]|""[^""]+""|\w+)\s+(?<type>\[?\w+\]?)(?<args>\s*\([^)]*\))?(?<rest>.*)$", RegexOptions.Singleline)

    ''' <summary>
    ''' CREATE TABLE: an IDENTITY column that is the table's key becomes SQLite's INTEGER PRIMARY KEY AUTOINCREMENT;
    ''' character columns compare without case, as SQL Server's default collation does.
    ''' </summary>
    Private Shared Function CreateTable(ByVal sql As String) As String
        Dim open As Integer = sql.IndexOf("("c)
        Dim close As Integer = sql.LastIndexOf(")"c)
        If open < 0 OrElse close < open Then Return sql
        Dim parts As List(Of String) = SplitTopLevel(sql.Substring(open + 1, close - open - 1))
        Dim identity As String = Nothing, keyOnIdentity As Boolean = False
        For Each p As String In parts
            Dim m As Match = ColumnDef.Match(p)
            If m.Success AndAlso Regex.IsMatch(m.Groups("rest").Value, "\bIDENTITY\b", RegexOptions.IgnoreCase) Then
                identity = m.Groups("name").Value
                keyOnIdentity = Regex.IsMatch(m.Groups("rest").Value, "\bPRIMARY\s+KEY\b", RegexOptions.IgnoreCase)
            End If
        Next
        Dim result As New List(Of String)
        For Each p As String In parts
            Dim key As Match = Regex.Match(p, "^\s*(CONSTRAINT\s+\S+\s+)?PRIMARY\s+KEY\s*(NON)?(CLUSTERED)?\s*\((?<cols>[^)]*)\)", RegexOptions.IgnoreCase)
            If key.Success Then
                Dim cols As String = Regex.Replace(key.Groups("cols").Value, "\s+(ASC|DESC)\b", "", RegexOptions.IgnoreCase).Trim
                If identity IsNot Nothing AndAlso String.Equals(Unquote(cols), Unquote(identity), StringComparison.OrdinalIgnoreCase) Then keyOnIdentity = True : Continue For
                result.Add(Regex.Replace(p, "\b(NON)?CLUSTERED\b", "", RegexOptions.IgnoreCase))
                Continue For
            End If
            result.Add(p)
        Next
        For i As Integer = 0 To result.Count - 1
            Dim m As Match = ColumnDef.Match(result(i))
            If Not m.Success OrElse {"CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK"}.Contains(Unquote(m.Groups("name").Value).ToUpperInvariant) Then Continue For
            If keyOnIdentity AndAlso m.Groups("name").Value = identity Then
                result(i) = " " & m.Groups("name").Value & " INTEGER PRIMARY KEY AUTOINCREMENT"
            Else
                result(i) = " " & ColumnText(m)
            End If
        Next
        Return sql.Substring(0, open + 1) & String.Join(",", result) & vbLf & ")"
    End Function

    ''' <summary>ALTER TABLE t ADD column type: the type as CREATE TABLE writes it.</summary>
    Private Shared Function AlterTable(ByVal sql As String) As String
        Dim m As Match = Regex.Match(sql, "^(?<head>\s*ALTER\s+TABLE\s+\S+\s+ADD\s+)(?<col>.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Return sql
        Dim c As Match = ColumnDef.Match(m.Groups("col").Value)
        Return If(c.Success, m.Groups("head").Value & ColumnText(c), sql)
    End Function

    Private Shared Function ColumnText(ByVal m As Match) As String
        Dim type As String = Unquote(m.Groups("type").Value).ToUpperInvariant
        Dim args As String = Regex.Replace(m.Groups("args").Value, "\bMAX\b", "-1", RegexOptions.IgnoreCase)
        ' IDENTITY and any (seed, increment) are dropped, so unlike SQL Server a seed or step
        ' other than 1 has no effect, and an IDENTITY column that is not the table's key gets no
        ' automatic numbering at all.
        Dim rest As String = Regex.Replace(m.Groups("rest").Value, "\bIDENTITY\s*(\([^)]*\))?", "", RegexOptions.IgnoreCase)
        Dim collate As String = If(TextType(type) IsNot Nothing AndAlso Not type.Contains("BINARY"), " COLLATE SQLTEXT", "")
        Return m.Groups("name").Value & " " & type & args & collate & rest
    End Function

    Private Shared Function Unquote(ByVal s As String) As String
        Return s.Trim("["c, "]"c, """"c)
    End Function

    ''' <summary>Splits at commas outside parentheses and quotes.</summary>
    Private Shared Function SplitTopLevel(ByVal s As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim level As Integer = 0, start As Integer = 0, quote As Char = Nothing
        For i As Integer = 0 To s.Length - 1
            Dim c As Char = s(i)
            If quote <> Nothing Then
                If c = quote Then quote = Nothing
            ElseIf c = "'"c OrElse c = "["c OrElse c = """"c Then
                quote = If(c = "["c, "]"c, c)
            ElseIf c = "("c Then
                level += 1
            ElseIf c = ")"c Then
                level -= 1
            ElseIf c = ","c AndAlso level = 0 Then
                parts.Add(s.Substring(start, i - start)) : start = i + 1
            End If
        Next
        parts.Add(s.Substring(start))
        Return parts
    End Function
End Class
