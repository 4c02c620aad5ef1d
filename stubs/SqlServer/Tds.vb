' Stand-in for SQL Server (see Server.vb): the TDS 7.4 tokens that the stand-in writes, and the typed
' values that it reads from RPC parameters.
Imports System.IO
Imports System.Text

''' <summary>The SQL Server types the stand-in answers with; each maps onto one nullable TDS type.</summary>
Public Enum SqlKind
    Int
    BigInt
    SmallInt
    TinyInt
    Bit
    Float
    Real
    [Decimal]
    Money
    DateTime
    [Date]
    NVarChar
    VarBinary
    Guid
End Enum

''' <summary>A column of a result: name, type and, for browse mode, its base table and key.</summary>
Public Class ResultColumn
    Public Name As String
    Public Kind As SqlKind = SqlKind.NVarChar
    ''' <summary>Characters or bytes; -1 is MAX.</summary>
    Public Size As Integer = -1
    Public Precision As Byte = 18, Scale As Byte = 0
    Public Nullable As Boolean = True
    Public Identity, IsKey As Boolean
    Public BaseTable As String = "", BaseColumn As String = ""
End Class

''' <summary>One result set: its columns and rows, the values already of the columns' .NET types.</summary>
Public Class ResultSet
    Public Columns As New List(Of ResultColumn)
    Public Rows As New List(Of Object())
End Class

''' <summary>Builds a server message (a token stream) and sends it as TDS packets of type 4.</summary>
Public Class TdsWriter
    Private ReadOnly Buffer As New MemoryStream
    ''' <summary>SQL_Latin1_General_CP1_CI_AS, the collation every character column and the session report.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly BaseDate As New Date(1900, 1, 1)

    Public ReadOnly Property Length As Long
        Get
            Return Buffer.Length
        End Get
    End Property

    Public Sub Bytes(ByVal b() As Byte)
        Buffer.Write(b, 0, b.Length)
    End Sub

    Public Sub U8(ByVal v As Integer)
        Buffer.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(CUShort(v And &HFFFF)))
    End Sub

    Public Sub I32(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(ByVal v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    ''' <summary>B_VARCHAR: a length in characters (one byte), then UCS-2.</summary>
    Public Sub BText(ByVal s As String)
        s = If(s, "")
        If s.Length > 255 Then s = s.Substring(0, 255)
        U8(s.Length)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>US_VARCHAR: a length in characters (two bytes), then UCS-2.</summary>
    Public Sub UsText(ByVal s As String)
        s = If(s, "")
        U16(s.Length)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>A token whose body carries its own two-byte length.</summary>
    Private Sub Token(ByVal type As Integer, ByVal body As TdsWriter)
        U8(type)
        U16(CInt(body.Length))
        Bytes(body.Buffer.ToArray)
    End Sub

    Public Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        Dim b As New TdsWriter
        b.U8(type) : b.BText(newValue) : b.BText(oldValue)
        Token(&HE3, b)
    End Sub

    ''' <summary>An ENVCHANGE whose values are bytes (collation, transaction descriptors).</summary>
    Public Sub EnvChangeBytes(ByVal type As Integer, ByVal newValue() As Byte, ByVal oldValue() As Byte)
        Dim b As New TdsWriter
        b.U8(type)
        b.U8(newValue.Length) : b.Bytes(newValue)
        b.U8(oldValue.Length) : b.Bytes(oldValue)
        Token(&HE3, b)
    End Sub

    Public Sub LoginAck(ByVal progName As String)
        Dim b As New TdsWriter
        b.U8(1)                                  ' SQL_TSQL
        b.Bytes({&H74, &H0, &H0, &H4})           ' TDS 7.4, high byte first
        b.BText(progName)
        ' The reply always announces version 13.0.4001 and TDS 7.4, whatever the client asked for.
        ' SQL Server reports its own version and can answer with an older TDS version.
        b.Bytes({13, 0, &HF, &HA1})              ' 13.0.4001
        Token(&HAD, b)
    End Sub

    ''' <summary>ERROR (class 11 and up) or INFO.</summary>
    Public Sub Message(ByVal number As Integer, ByVal severity As Integer, ByVal text As String, ByVal server As String)
        Dim b As New TdsWriter
        b.I32(number) : b.U8(1) : b.U8(severity)
        ' State 1, line number 1 and an empty procedure name are fixed here. SQL Server fills in
        ' the error's own state, the procedure, and the line where the error arose.
        b.UsText(text) : b.BText(server) : b.BText("") : b.I32(1)
        Token(If(severity > 10, &HAA, &HAB), b)
    End Sub

    Public Const DoneMore As Integer = &H1, DoneError As Integer = &H2, DoneCount As Integer = &H10, DoneAttention As Integer = &H20
    Public Const CmdSelect As Integer = &HC1, CmdInsert As Integer = &HC3, CmdDelete As Integer = &HC4, CmdUpdate As Integer = &HC5

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Public Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        U8(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ReturnStatus(ByVal value As Integer)
        U8(&H79) : I32(value)
    End Sub

    ''' <summary>COLMETADATA, then in browse mode TABNAME and COLINFO (the base tables and keys).</summary>
    Public Sub Metadata(ByVal rs As ResultSet, ByVal browse As Boolean)
        U8(&H81) : U16(rs.Columns.Count)
        For Each c As ResultColumn In rs.Columns
            I32(0)
            Dim flags As Integer = If(c.Nullable, &H1, 0)
            If c.Identity Then flags = flags Or &H10
            If c.BaseTable <> "" AndAlso Not c.Identity Then flags = flags Or &H8   ' updatable (unknown, as SQL Server says)
            U16(flags)
            TypeInfo(c)
            BText(c.Name)
        Next
        If Not browse Then Exit Sub
        Dim tables As List(Of String) = rs.Columns.Where(Function(c) c.BaseTable <> "").Select(Function(c) c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList
        Dim t As New TdsWriter
        For Each name As String In tables
            t.U8(1) : t.UsText(name)
        Next
        Token(&HA4, t)
        Dim info As New TdsWriter
        For i As Integer = 0 To rs.Columns.Count - 1
            Dim c As ResultColumn = rs.Columns(i)
            Dim tableNum As Integer = tables.FindIndex(Function(n) String.Equals(n, c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1
            Dim different As Boolean = tableNum > 0 AndAlso Not String.Equals(c.BaseColumn, c.Name, StringComparison.OrdinalIgnoreCase)
            info.U8(i + 1) : info.U8(tableNum)
            info.U8(If(tableNum = 0, &H4, 0) Or If(c.IsKey, &H8, 0) Or If(different, &H20, 0))
            If different Then info.BText(c.BaseColumn)
        Next
        Token(&HA5, info)
    End Sub

    Private Sub TypeInfo(ByVal c As ResultColumn)
        Select Case c.Kind
            Case SqlKind.Int : U8(&H26) : U8(4)
            Case SqlKind.BigInt : U8(&H26) : U8(8)
            Case SqlKind.SmallInt : U8(&H26) : U8(2)
            Case SqlKind.TinyInt : U8(&H26) : U8(1)
            Case SqlKind.Bit : U8(&H68) : U8(1)
            Case SqlKind.Float : U8(&H6D) : U8(8)
            Case SqlKind.Real : U8(&H6D) : U8(4)
            ' Every decimal is declared and sent with length 17, whatever its precision. SQL
            ' Server uses 5, 9, 13 or 17 bytes according to the precision; a client reads either,
            ' since the length travels with each value.
            Case SqlKind.Decimal : U8(&H6A) : U8(17) : U8(c.Precision) : U8(c.Scale)
            Case SqlKind.Money : U8(&H6E) : U8(8)
            Case SqlKind.DateTime : U8(&H6F) : U8(8)
            Case SqlKind.Date : U8(&H28)
            Case SqlKind.Guid : U8(&H24) : U8(16)
            Case SqlKind.VarBinary : U8(&HA5) : U16(If(IsMax(c), &HFFFF, c.Size))
            Case Else : U8(&HE7) : U16(If(IsMax(c), &HFFFF, c.Size * 2)) : Bytes(Collation)
        End Select
    End Sub

    Private Shared Function IsMax(ByVal c As ResultColumn) As Boolean
        Return c.Size <= 0 OrElse (c.Kind = SqlKind.NVarChar AndAlso c.Size > 4000) OrElse (c.Kind = SqlKind.VarBinary AndAlso c.Size > 8000)
    End Function

    Public Sub Row(ByVal rs As ResultSet, ByVal values() As Object)
        U8(&HD1)
        For i As Integer = 0 To rs.Columns.Count - 1
            Value(rs.Columns(i), values(i))
        Next
    End Sub

    Private Sub Value(ByVal c As ResultColumn, ByVal v As Object)
        Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case SqlKind.NVarChar, SqlKind.VarBinary
                Dim data() As Byte = Nothing
                If Not isNull Then data = If(c.Kind = SqlKind.NVarChar, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte()))
                If IsMax(c) Then
                    If isNull Then I64(-1) : Exit Sub
                    I64(data.Length)
                    If data.Length > 0 Then I32(data.Length) : Bytes(data)
                    I32(0)
                ElseIf isNull Then
                    U16(&HFFFF)
                Else
                    U16(data.Length) : Bytes(data)
                End If
                Exit Sub
        End Select
        If isNull Then U8(0) : Exit Sub
        ' A column that is not nullable is read by the client as the fixed-length type: no length byte.
        Dim fixedLength As Boolean = Not c.Nullable AndAlso c.Kind <> SqlKind.Decimal AndAlso c.Kind <> SqlKind.Date AndAlso c.Kind <> SqlKind.Guid
        Dim len As Action(Of Integer) = Sub(n) If Not fixedLength Then U8(n)
        Select Case c.Kind
            Case SqlKind.Int : len(4) : I32(CInt(v))
            Case SqlKind.BigInt : len(8) : I64(CLng(v))
            Case SqlKind.SmallInt : len(2) : U16(CShort(v))
            Case SqlKind.TinyInt : len(1) : U8(CByte(v))
            Case SqlKind.Bit : len(1) : U8(If(CBool(v), 1, 0))
            Case SqlKind.Float : len(8) : Bytes(BitConverter.GetBytes(CDbl(v)))
            Case SqlKind.Real : len(4) : Bytes(BitConverter.GetBytes(CSng(v)))
            Case SqlKind.Money
                Dim m As Long = CLng(Math.Round(CDec(v) * 10000D))
                len(8) : I32(CInt(m >> 32)) : I32(CInt(m And &HFFFFFFFFL))
            Case SqlKind.Decimal
                Dim d As Decimal = Math.Round(CDec(v), c.Scale)
                Dim bits() As Integer = Decimal.GetBits(Decimal.Truncate(d * CDec(Math.Pow(10, c.Scale))))
                U8(17) : U8(If(d < 0, 0, 1)) : I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
            Case SqlKind.DateTime
                Dim d As Date = CDate(v)
                Dim days As Integer = CInt((d.Date - BaseDate).TotalDays)
                len(8) : I32(days) : I32(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case SqlKind.Date
                Dim days As Integer = CInt((CDate(v).Date - Date.MinValue).TotalDays)
                U8(3) : U8(days) : U8(days >> 8) : U8(days >> 16)
            Case SqlKind.Guid : U8(16) : Bytes(CType(v, System.Guid).ToByteArray)
        End Select
    End Sub

    ''' <summary>Sends the message as packets of at most packetSize bytes, the last one marked end-of-message.</summary>
    Public Sub Send(ByVal stream As Stream, ByVal packetType As Integer, ByVal packetSize As Integer)
        Dim data() As Byte = Buffer.ToArray
        Dim room As Integer = packetSize - 8, pos As Integer = 0, id As Integer = 1
        Do
            Dim n As Integer = Math.Min(room, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            ' Bytes 4 and 5 of the header, the SPID, are always zero, and the packet id wraps at
            ' 256. SQL Server puts the session's SPID there.
            Dim header() As Byte = {CByte(packetType), CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(id And &HFF), 0}
            stream.Write(header, 0, 8)
            stream.Write(data, pos, n)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub
End Class

''' <summary>Reads a client message: integers, strings and the typed values of RPC parameters.</summary>
Public Class TdsReader
    Public ReadOnly Data() As Byte
    Public Pos As Integer
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public Sub New(ByVal data() As Byte)
        Me.Data = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Public Function U8() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Public Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(Data, Pos - 8)
    End Function

    Public Function Take(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Public Function Text(ByVal chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function

    ''' <summary>ALL_HEADERS (transaction descriptor and the like), which precede a batch, an RPC and a TM request.</summary>
    Public Sub SkipAllHeaders()
        If Data.Length - Pos >= 4 Then
            Dim total As Integer = BitConverter.ToInt32(Data, Pos)
            If total >= 4 AndAlso total <= Data.Length - Pos Then Pos += total
        End If
    End Sub

    ''' <summary>A TYPE_INFO followed by its value, as the .NET value (DBNull for NULL).</summary>
    Public Function TypedValue() As Object
        Dim type As Integer = U8()
        Select Case type
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24               ' INTN BITN FLTN MONEYN DATETIMN GUIDN
                U8()
                Dim n As Integer = U8()
                If n = 0 Then Return DBNull.Value
                Dim b() As Byte = Take(n)
                Select Case type
                    Case &H26
                        Select Case n
                            Case 1 : Return b(0)
                            Case 2 : Return BitConverter.ToInt16(b, 0)
                            Case 4 : Return BitConverter.ToInt32(b, 0)
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E
                        If n = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                        Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
                    Case &H6F
                        If n = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
                    Case Else : Return New Guid(b)
                End Select
            Case &H6A, &H6C                                         ' DECIMALN NUMERICN
                U8() : U8()
                Dim scale As Integer = U8()
                Dim n As Integer = U8()
                If n = 0 Then Return DBNull.Value
                Dim positive As Boolean = U8() = 1
                Dim b() As Byte = Take(n - 1)
                ReDim Preserve b(15)
                Return New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), Not positive, CByte(scale))
            Case &H28                                               ' DATEN
                If U8() = 0 Then Return DBNull.Value
                Dim b() As Byte = Take(3)
                Return Date.MinValue.AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
            Case &H2A                                               ' DATETIME2N
                Dim scale As Integer = U8()
                Dim n As Integer = U8()
                If n = 0 Then Return DBNull.Value
                Dim b() As Byte = Take(n)
                Dim t(7) As Byte
                Array.Copy(b, t, n - 3)
                Dim days As Integer = b(n - 3) Or (CInt(b(n - 2)) << 8) Or (CInt(b(n - 1)) << 16)
                Return Date.MinValue.AddDays(days).AddTicks(CLng(BitConverter.ToInt64(t, 0) * Math.Pow(10, 7 - scale)))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD                 ' NVARCHAR NCHAR VARCHAR CHAR VARBINARY BINARY
                Dim max As Integer = U16()
                If type <> &HA5 AndAlso type <> &HAD Then Take(5)
                Dim b() As Byte
                If max = &HFFFF Then
                    b = Plp()
                Else
                    Dim n As Integer = U16()
                    b = If(n = &HFFFF, Nothing, Take(n))
                End If
                Return Decode(type, b)
            Case &H63, &H23, &H22                                   ' NTEXT TEXT IMAGE
                I32()
                If type <> &H22 Then Take(5)
                Dim n As Integer = I32()
                Return Decode(type, If(n = -1, Nothing, Take(n)))
            Case Else
                ' Types not listed here, such as TIME, DATETIMEOFFSET, XML or SQL_VARIANT, make
                ' this stub throw, while SQL Server accepts them as RPC parameters.
                Throw New NotSupportedException("TDS type 0x" & Hex(type) & " in an RPC parameter")
        End Select
    End Function

    Private Shared Function Decode(ByVal type As Integer, ByVal b() As Byte) As Object
        If b Is Nothing Then Return DBNull.Value
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
            ' VARCHAR, CHAR and TEXT values are read as Latin-1 whatever collation they carry. SQL
            ' Server decodes them by their collation's code page, which for the default collation
            ' is Windows-1252 and differs from Latin-1 in bytes 0x80 to 0x9F.
            Case &HA7, &HAF, &H23 : Return Latin1.GetString(b)
            Case Else : Return b
        End Select
    End Function

    ''' <summary>A partially length-prefixed value: total length (or NULL), then chunks up to a zero-length one.</summary>
    Private Function Plp() As Byte()
        Dim total As Long = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n As Integer = I32()
            If n = 0 Then Exit Do
            ms.Write(Data, Pos, n)
            Pos += n
        Loop
        Return ms.ToArray
    End Function
End Class
