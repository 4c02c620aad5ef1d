' Fetches wellbore data as JSON from a web endpoint by HTTP GET with Basic authentication, and
' deserializes it with Newtonsoft.Json into SurConWellbore objects. The Url, UserName and Password
' properties supply the endpoint and credentials for every call except the overload that takes its
' own. Two of the list-returning GetWellbores overloads also rebuild the shared WellboreList, and
' FetchWellbores keeps the full list in SurconWellbores. Errors are caught and become a Nothing
' result, with a message box only when DebugMode is set.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json

<Serializable()> _
Public Class Survey_QC_Connector
    Public SurconWellbores As List(Of SurConWellbore)
    Public Property retSurvs As New List(Of SurConMIASurvey)

    ''' <summary>
    ''' Shared, so it holds the result of the last list fetch made by any instance, keyed by
    ''' wellboreId. A duplicate wellboreId makes Add throw, and the catch then returns Nothing with
    ''' the entries added before it left in place.
    ''' </summary>
    Public Shared Property WellboreList As New Dictionary(Of String, SurConWellbore)
    Public Property Url As String
    Public Property UserName As String
    Public Property Password As String
    ''' <summary>
    ''' Uses only its arguments, whose Url, UserName and Password shadow the instance properties of
    ''' the same names.
    ''' </summary>
    Public Function GetWellbores(ByVal Url As String, ByVal UserName As String, ByVal Password As String) As List(Of SurConWellbore)

        ' DebugMode is on only while a debugger is attached, and it gates the message box in the
        ' catch below.
        If Debugger.IsAttached Then DebugMode = True Else DebugMode = False
        Dim httpResp As HttpWebResponse = Nothing
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
            request.ContentType = "application/json"
            request.Accept = "application/json"
            request.Method = "GET"
            ' Basic credentials are "user:password" as UTF-8 in Base64; for example UserName "a"
            ' and Password "b" give "a:b" and the header value "Basic YTpi".
            request.Headers.Add("Authorization", "Basic " & Base64Encode(UserName & ":" & Password))

            ' GetResponse throws for an error status such as 401, so a failed request goes
            ' straight to the catch and returns Nothing.
            httpResp = CType(request.GetResponse(), HttpWebResponse)

            Using reader As New StreamReader(httpResp.GetResponseStream(), System.Text.Encoding.UTF8)
                Dim responseText As String = reader.ReadToEnd

                Dim o = JsonConvert.DeserializeObject(Of List(Of SurConWellbore))(responseText)
                ' Cleared before refilling so that wellbores missing from this response are
                ' dropped; a JSON body of null leaves o as Nothing, and the loop then throws into
                ' the catch.
                WellboreList.Clear()
                For Each w In o
                    WellboreList.Add(w.wellboreId, w)
                Next
                Return (o)

            End Using

        Catch ex As Exception
            'if bad password ex.message displayed: The remote server returned an error: (401) unauthorized.
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetWellbores")
            End If
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Same request as the overload above, but built from the instance properties, so Url must be
    ''' set before it is called.
    ''' </summary>
    Public Function GetWellbores() As List(Of SurConWellbore)

        If Debugger.IsAttached Then DebugMode = True Else DebugMode = False
        Dim httpResp As HttpWebResponse = Nothing
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
            request.ContentType = "application/json"
            request.Accept = "application/json"
            request.Method = "GET"
            request.Headers.Add("Authorization", "Basic " & Base64Encode(UserName & ":" & Password))

            httpResp = CType(request.GetResponse(), HttpWebResponse)

            Using reader As New StreamReader(httpResp.GetResponseStream(), System.Text.Encoding.UTF8)
                Dim responseText As String = reader.ReadToEnd

                Dim o = JsonConvert.DeserializeObject(Of List(Of SurConWellbore))(responseText)
                WellboreList.Clear()
                For Each w In o
                    WellboreList.Add(w.wellboreId, w)
                Next
                Return (o)

            End Using

        Catch ex As Exception
            'if bad password ex.message displayed: The remote server returned an error: (401) unauthorized.
            If DebugMode Then
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetWellbores")
            End If
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Downloads the whole list from Url and filters it here, leaving WellboreList untouched; no
    ''' match gives an empty list, not Nothing. DebugMode is not set in this method, so it keeps its
    ''' last value.
    ''' </summary>
    Public Function GetWellbores(ByVal WellboreID As String) As List(Of SurConWellbore)

        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
            request.ContentType = "application/json"
            request.Accept = "application/json"
            request.Method = "GET"
            request.Headers.Add("Authorization", "Basic " & Base64Encode(UserName & ":" & Password))

            Dim httpResp As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)

            Using reader As New StreamReader(httpResp.GetResponseStream(), System.Text.Encoding.UTF8)
                Dim responseText As String = reader.ReadToEnd

                Dim o = JsonConvert.DeserializeObject(Of List(Of SurConWellbore))(responseText)
                Return o.Where(Function(w) w.wellboreId = WellboreID).ToList()

            End Using

        Catch ex As Exception
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "GetWellbores")
        End Try
        Return Nothing

    End Function


    Public Function GetWellbore(ID As String) As SurConWellbore

        If Debugger.IsAttached Then DebugMode = True Else DebugMode = False
        Dim httpResp As HttpWebResponse = Nothing
        Try
            'add the /id to the base url
            Dim myUri As String = Me.Url & "/" & ID
            Dim request As HttpWebRequest = CType(WebRequest.Create(myUri), HttpWebRequest)
            request.ContentType = "application/json"
            request.Accept = "application/json"
            request.Method = "GET"
            request.Headers.Add("Authorization", "Basic " & Base64Encode(Me.UserName & ":" & Me.Password))

            httpResp = CType(request.GetResponse(), HttpWebResponse)

            Using reader As New StreamReader(httpResp.GetResponseStream(), System.Text.Encoding.UTF8)
                Dim responseText As String = reader.ReadToEnd

                Dim w = JsonConvert.DeserializeObject(Of SurConWellbore)(responseText)
                Return w

            End Using

        Catch ex As Exception
            'if bad password ex.message displayed: The remote server returned an error: (401) unauthorized.
            If DebugMode Then
                ' httpResp is still Nothing when GetResponse itself threw, so then only the
                ' exception text is shown.
                Dim respText As String = If(httpResp IsNot Nothing, httpResp.ToString, "")
                MessageBox.Show(respText & ex.Message & vbCrLf & ex.StackTrace, "GetWellbore with ID")
            End If
        End Try
        Return Nothing

    End Function
    Public Sub FetchWellbores()

        If Debugger.IsAttached Then DebugMode = True Else DebugMode = False

        Try
            ' GetWellbores catches its own errors, so a failed fetch sets SurconWellbores to
            ' Nothing rather than reaching this catch.
            SurconWellbores = GetWellbores()
            ' this actually returns a list of wellbores with all their surveys connected to them
        Catch ex As Exception
            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "FetchWellbores")
        End Try

    End Sub
    Public Sub WriteToFile(FilePath As String, strContent As String)
        Try
            ' Passing False overwrites any existing file. WriteLine adds a line break after the
            ' content, and the error box appears whatever DebugMode is.
            Using sw As New StreamWriter(FilePath, False)
                sw.WriteLine(strContent)
                sw.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "WriteToFile")
        End Try
    End Sub

    Public Shared Function Base64Encode(ByVal plainText As String) As String
        Dim plainTextBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
        Return Convert.ToBase64String(plainTextBytes)
    End Function

    ''' <summary>
    ''' Reverses Base64Encode; input that is not valid Base64 makes FromBase64String throw a
    ''' FormatException.
    ''' </summary>
    Public Shared Function Base64Decode(ByVal base64EncodedData As String) As String
        Dim base64EncodedBytes As Byte() = System.Convert.FromBase64String(base64EncodedData)
        Return System.Text.Encoding.UTF8.GetString(base64EncodedBytes)
    End Function

End Class
