' Stand-in for the real-time sign-in web page, which these machines can't reach. It checks the user of
' a form post (fields code, user, password) against the users of a JSON file and answers in plain text:
'   code 3  customer id `~!} customer name `~!} user `~!} role (the number of UserRightsEnum)
'   code 4  the user's jobs, each record the twelve fields that LT_Viewer.FillWellList reads, joined
'           by `~!} and ended by *&^%
' An unknown user or a wrong password gets an empty answer.
' Data file: [{"user":"dd1","password":"pw","customerId":7,"customerName":"Acme","role":3,
'   "jobs":[{"welluid":"W-1","wellname":"Well 1","url":"...","username":"...","password":"...",
'   "servername":"...","sqlname":"...","address":"...","databaseid":"...","sqlus":"...","sqlps":"...","status":"..."}]}]
' Usage: SignInPage.exe <port> <data.json>   (serves http://127.0.0.1:<port>/)
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

Public Module Page

    Private ReadOnly JobFields As String() = {"welluid", "wellname", "url", "username", "password", "servername",
                                              "sqlname", "address", "databaseid", "sqlus", "sqlps", "status"}

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SignInPage <port> <data.json>")
            Environment.Exit(2)
        End If
        Dim listener = Start(CInt(args(0)), args(1))
        Console.WriteLine("Sign-in page stand-in on http://127.0.0.1:" & args(0) & "/")
        Do While listener.IsListening
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>Starts serving on 127.0.0.1 and returns the listener; Stop it to end.</summary>
    Public Function Start(port As Integer, dataFile As String) As HttpListener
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
                    Answer(ctx, dataFile)
                Loop
            End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Answer(ctx As HttpListenerContext, dataFile As String)
        Dim status = 200
        Dim body = ""
        Try
            Dim form = Web.HttpUtility.ParseQueryString(New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd())
            Dim found = JArray.Parse(File.ReadAllText(dataFile)).FirstOrDefault(
                Function(u) CStr(u("user")) = form("user") AndAlso CStr(u("password")) = form("password"))
            If found Is Nothing Then
            ElseIf form("code") = "3" Then
                body = String.Join("`~!}", CStr(found("customerId")), CStr(found("customerName")), CStr(found("user")), CStr(found("role")))
            ElseIf form("code") = "4" Then
                body = String.Concat(If(found("jobs"), New JArray()).Select(Function(j) String.Join("`~!}", JobFields.Select(Function(f) CStr(j(f)))) & "*&^%"))
            Else
                status = 404
            End If
        Catch ex As Exception
            status = 500
            body = ex.Message
        End Try
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/plain; charset=utf-8"
        Dim bytes = Encoding.UTF8.GetBytes(body)
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

End Module
