' Stand-in for the SurCon survey-QC REST service, which these machines can't reach.
' It serves the wellbores of a JSON file (a list of wellbores, each with its "wellboreId"):
'   GET <base>       all wellbores         GET <base>/<id>  that wellbore (unknown id: 404)
' Every request must carry Basic auth with the user and password given on the command line (else 401).
' Usage: SurConServer.exe <port> <data.json> <user> <password> [base path, default /wellbores]
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

Public Module SurConServer

    Sub Main(args As String())
        If args.Length < 4 Then
            Console.Error.WriteLine("usage: SurConServer <port> <data.json> <user> <password> [base path]")
            Environment.Exit(2)
        End If
        Dim listener = Start(CInt(args(0)), args(1), args(2), args(3), If(args.Length > 4, args(4), "/wellbores"))
        Console.WriteLine("SurCon stand-in on http://127.0.0.1:" & args(0) & If(args.Length > 4, args(4), "/wellbores"))
        Do While listener.IsListening
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>Starts serving on 127.0.0.1 and returns the listener; Stop it to end.</summary>
    Public Function Start(port As Integer, dataFile As String, user As String, password As String, Optional basePath As String = "/wellbores") As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim expected = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":" & password))
        Dim worker As New Threading.Thread(
            Sub()
                Do While listener.IsListening
                    Dim ctx As HttpListenerContext
                    Try
                        ctx = listener.GetContext()
                    Catch
                        Exit Do
                    End Try
                    Answer(ctx, expected, dataFile, basePath.TrimEnd("/"c))
                Loop
            End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Answer(ctx As HttpListenerContext, expected As String, dataFile As String, basePath As String)
        Dim status = 200
        Dim body = ""
        Try
            Dim path = ctx.Request.Url.AbsolutePath.TrimEnd("/"c)
            If ctx.Request.Headers("Authorization") <> expected Then
                status = 401
            ElseIf ctx.Request.HttpMethod <> "GET" Then
                status = 405
            Else
                Dim wellbores = JArray.Parse(File.ReadAllText(dataFile))
                If path = basePath Then
                    body = wellbores.ToString()
                ElseIf path.StartsWith(basePath & "/") Then
                    Dim id = Uri.UnescapeDataString(path.Substring(basePath.Length + 1))
                    Dim found = wellbores.FirstOrDefault(Function(w) CStr(w("wellboreId")) = id)
                    If found Is Nothing Then status = 404 Else body = found.ToString()
                Else
                    status = 404
                End If
            End If
        Catch ex As Exception
            status = 500
            body = ex.Message
        End Try
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json"
        Dim bytes = Encoding.UTF8.GetBytes(body)
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

End Module
