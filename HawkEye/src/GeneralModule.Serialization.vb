Option Strict Off
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

''' <summary>XML text of the WITSML objects, and the binary form of the curves kept in the database.</summary>
Public Module Program
    Public Function SerializeObject(ByVal Data As Object, ByVal DataType As Type) As String
        Using sw As New StringWriter
            Dim xs As New XmlSerializer(DataType)
            xs.Serialize(sw, Data)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>The object of DataType read from XML text; Nothing when the text doesn't hold one.</summary>
    Public Function DeserializeObject(ByVal Xml As String, ByVal DataType As Type) As Object
        If String.IsNullOrEmpty(Xml) Then Return Nothing
        Try
            Using sr As New StringReader(Xml)
                Return New XmlSerializer(DataType).Deserialize(sr)
            End Using
        Catch ex As Exception
            LogException(ex, "DeserializeObject " & DataType.Name, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>Reads Target back from its binary form (bytes, or Base64 text); False when Data holds none.</summary>
    Public Function DeserializeObject(ByVal Data As Object, ByRef Target As Object) As Boolean
        If Data Is Nothing OrElse IsDBNull(Data) Then Return False
        Try
            Dim bytes() As Byte = If(TypeOf Data Is Byte(), CType(Data, Byte()), Convert.FromBase64String(CStr(Data)))
            If bytes.Length = 0 Then Return False
            Using ms As New MemoryStream(bytes)
                Target = New BinaryFormatter With {.Binder = New StoredTypesBinder}.Deserialize(ms)
            End Using
            Return True
        Catch ex As Exception
            LogException(ex, "DeserializeObject", "")
            Return False
        End Try
    End Function
End Module

''' <summary>
''' The compact binary form in which the real-time data (logs, virtual curves, slides) are stored:
''' a serializable object in binary form, any other in XML behind its type name, GZip-compressed
''' on request.
''' </summary>
Public Module OutPutModule
    Private Const XmlMark As String = "XML:"

    ''' <summary>The bytes of Data; with blnToFile they are also written to FileName.</summary>
    Public Function WriteFastSerializer(ByVal Data As Object, ByVal WellName As String, ByVal Label As Object, ByVal FileName As String,
                                        ByVal blnCompress As Boolean, ByVal blnToFile As Boolean) As Byte()
        Try
            Dim raw() As Byte
            Using ms As New MemoryStream
                If Data.GetType.IsSerializable Then
                    Call New BinaryFormatter().Serialize(ms, Data)
                Else
                    Dim head() As Byte = System.Text.Encoding.UTF8.GetBytes(XmlMark & Data.GetType.AssemblyQualifiedName & vbLf)
                    ms.Write(head, 0, head.Length)
                    Call New XmlSerializer(Data.GetType).Serialize(ms, Data)
                End If
                raw = ms.ToArray
            End Using
            If blnCompress Then
                Using ms As New MemoryStream
                    Using gz As New GZipStream(ms, CompressionMode.Compress, True)
                        gz.Write(raw, 0, raw.Length)
                    End Using
                    raw = ms.ToArray
                End Using
            End If
            If blnToFile AndAlso FileName <> "" Then File.WriteAllBytes(FileName, raw)
            Return raw
        Catch ex As Exception
            LogException(ex, "WriteFastSerializer " & WellName & " " & CStr(Label), "")
            Return Nothing
        End Try
    End Function

    ''' <summary>Reads back what WriteFastSerializer wrote into Target; False when the bytes hold nothing readable.</summary>
    Public Function ReadFastSerializer(ByVal Data() As Byte, ByRef Target As Object, Optional ByVal blnCompressed As Boolean = True) As Boolean
        If Data Is Nothing OrElse Data.Length = 0 Then Return False
        Try
            Dim raw() As Byte = Data
            If blnCompressed Then
                Using src As New MemoryStream(Data), gz As New GZipStream(src, CompressionMode.Decompress), ms As New MemoryStream
                    gz.CopyTo(ms)
                    raw = ms.ToArray
                End Using
            End If
            Dim mark() As Byte = System.Text.Encoding.UTF8.GetBytes(XmlMark)
            If raw.Length > mark.Length AndAlso raw.Take(mark.Length).SequenceEqual(mark) Then
                Dim eol As Integer = Array.IndexOf(raw, CByte(10))
                Dim t As Type = Type.GetType(System.Text.Encoding.UTF8.GetString(raw, mark.Length, eol - mark.Length), True)
                Using ms As New MemoryStream(raw, eol + 1, raw.Length - eol - 1)
                    Target = New XmlSerializer(t).Deserialize(ms)
                End Using
            Else
                Using ms As New MemoryStream(raw)
                    Target = New BinaryFormatter With {.Binder = New StoredTypesBinder}.Deserialize(ms)
                End Using
            End If
            Return True
        Catch ex As Exception
            LogException(ex, "ReadFastSerializer", "")
            Return False
        End Try
    End Function
End Module

''' <summary>
''' Admits to BinaryFormatter only the types that the program's stored objects are made of: its own classes, and
''' the framework's values, colours and collections and the 3-D engine's meshes in them. A file or blob naming any
''' other type is refused.
''' </summary>
Public Class StoredTypesBinder
    Inherits SerializationBinder

    Private Shared ReadOnly Others() As Type = {GetType(String), GetType(Decimal), GetType(Date), GetType(TimeSpan), GetType(Guid),
        GetType(ArrayList), GetType(List(Of )), GetType(Dictionary(Of ,)), GetType(KeyValuePair(Of ,)), GetType(Color), GetType(Font),
        GetType(Point), GetType(PointF), GetType(Size), GetType(SizeF), GetType(Rectangle), GetType(RectangleF), GetType(TrueVision3D.TVMesh)}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
        If t Is Nothing OrElse Not Admitted(t) Then Throw New SerializationException("Type not admitted: " & typeName)
        Return t
    End Function

    Private Shared Function Admitted(ByVal t As Type) As Boolean
        If t.IsArray Then Return Admitted(t.GetElementType)
        If t.IsGenericType AndAlso Not t.IsGenericTypeDefinition Then Return Admitted(t.GetGenericTypeDefinition) AndAlso t.GetGenericArguments.All(AddressOf Admitted)
        If t.Assembly Is GetType(String).Assembly AndAlso t.Namespace = "System.Collections.Generic" AndAlso t.Name.Contains("EqualityComparer") Then Return True
        Return t.IsPrimitive OrElse t.IsEnum OrElse t.Assembly Is GetType(StoredTypesBinder).Assembly OrElse Others.Contains(t)
    End Function
End Class
