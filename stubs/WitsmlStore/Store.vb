' Stand-in for a WITSML 1.3.1.1 store, which these machines can't reach. It serves the STORE
' interface as SOAP (rpc/encoded) over HTTP on 127.0.0.1, as the program's WMLS client sends it:
' WMLS_GetVersion, WMLS_GetCap, WMLS_GetFromStore, WMLS_AddToStore, WMLS_UpdateInStore and
' WMLS_DeleteFromStore, with the store's return values (1 success, negative codes for errors).
' The objects it is given are kept as files in the data folder (see Objects).
' Usage: WitsmlStore.exe <port> <dataFolder>    (any URL path on that port answers)
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Public Module Store

    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Msg As String = "http://www.witsml.org/message/120"

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: WitsmlStore <port> <dataFolder>")
            Environment.Exit(2)
        End If
        Dim listener = Start(CInt(args(0)), args(1))
        Console.WriteLine("WITSML store stand-in on http://127.0.0.1:" & args(0) & "/ with data in " & Path.GetFullPath(args(1)))
        Do While listener.IsListening
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>Starts serving on 127.0.0.1 and returns the listener; Stop it to end.</summary>
    Public Function Start(port As Integer, dataFolder As String) As HttpListener
        Directory.CreateDirectory(dataFolder)
        Dim objects As New Objects(dataFolder)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(
            Sub()
                Do While listener.IsListening
                    Dim ctx As HttpListenerContext
                    Try
                        ctx = listener.GetContext()
                    Catch
                        Exit Do
                    End Try
                    Answer(ctx, objects)
                Loop
            End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    ''' <summary>Reads the call from the SOAP body, runs it and writes the response: its parts in the order the client reads them.</summary>
    Private Sub Answer(ctx As HttpListenerContext, objects As Objects)
        Dim status = 200
        Dim parts As New List(Of Object())
        Dim call1 As XElement = Nothing
        Try
            Dim envelope = XDocument.Load(ctx.Request.InputStream)
            call1 = envelope.Root.Element(Soap + "Body").Elements().First()
            Dim arg = Function(name As String) CStr(call1.Elements().FirstOrDefault(Function(e) e.Name.LocalName = name))
            Dim result As Short, text As String = "", suppMsg As String = ""
            Select Case call1.Name.LocalName
                Case "WMLS_GetVersion"
                    parts.Add({"Result", "string", "1.3.1.1"})
                Case "WMLS_GetCap"
                    parts.Add({"Result", "short", 1})
                    parts.Add({"CapabilitiesOut", "string", objects.Capabilities()})
                    parts.Add({"SuppMsgOut", "string", ""})
                Case "WMLS_GetFromStore"
                    result = objects.GetFromStore(arg("WMLtypeIn"), arg("QueryIn"), arg("OptionsIn"), text, suppMsg)
                    parts.Add({"Result", "short", result})
                    parts.Add({"XMLout", "string", text})
                    parts.Add({"SuppMsgOut", "string", suppMsg})
                Case "WMLS_AddToStore", "WMLS_UpdateInStore", "WMLS_DeleteFromStore"
                    result = objects.Change(call1.Name.LocalName.Substring(5), arg("WMLtypeIn"), If(arg("XMLin"), arg("QueryIn")), suppMsg)
                    parts.Add({"Result", "short", result})
                    parts.Add({"SuppMsgOut", "string", suppMsg})
                Case Else
                    Throw New NotSupportedException("unknown function " & call1.Name.LocalName)
            End Select
        Catch ex As Exception
            status = 500
            parts.Clear()
            parts.Add({"faultcode", "", "soap:Server"})
            parts.Add({"faultstring", "", ex.Message})
        End Try

        Dim buffer As New MemoryStream()
        Using w = XmlWriter.Create(buffer, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", Soap.NamespaceName)
            w.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            w.WriteStartElement("soap", "Body", Soap.NamespaceName)
            If status = 200 Then
                w.WriteAttributeString("soap", "encodingStyle", Soap.NamespaceName, "http://schemas.xmlsoap.org/soap/encoding/")
                w.WriteStartElement("q1", call1.Name.LocalName & "Response", Msg)
            Else
                w.WriteStartElement("soap", "Fault", Soap.NamespaceName)
            End If
            For Each part In parts
                w.WriteStartElement(CStr(part(0)))
                If part(1) <> "" Then w.WriteAttributeString("xsi", "type", "http://www.w3.org/2001/XMLSchema-instance", "xsd:" & part(1))
                w.WriteString(CStr(part(2)))
                w.WriteEndElement()
            Next
        End Using
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = buffer.Length
        ctx.Response.OutputStream.Write(buffer.ToArray(), 0, CInt(buffer.Length))
        ctx.Response.Close()
    End Sub

End Module
