''' <summary>
''' Stand-in for the form that reads the real-time sign-in web page: code 3 posts the user's name and
''' password and the page answers the customer, name and role; code 4 posts them again and the page
''' answers the user's jobs as the packed records that LT_Viewer.FillWellList reads. A wrong password
''' gives an empty answer. The answer is left in outString and the form closes. The page's address is
''' the setting RT/SignInPage (empty: there is no page and the sign-in is refused); stubs/SignInPage
''' serves such a page on this machine. WebBrowser1 reads it where it has an engine; where it has none
''' (Mono) the same address is read by a plain HTTP post.
''' </summary>
Public Class RTWebForm
    Inherits Form
    Public intCode As Integer
    Public WebBrowser1 As WebBrowser = New PageBrowser With {.Dock = DockStyle.Fill}
    Public Timer1 As New Timer
    Private PageAddress As String = GetSetting(strAppName, "RT", "SignInPage", "")

    Public Sub New()
        Controls.Add(WebBrowser1)
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
    End Sub

    Private Function FormFields() As String
        Return "code=" & intCode & "&user=" & Uri.EscapeDataString(UserID) & "&password=" & Uri.EscapeDataString(UserPS)
    End Function

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        outString = ""
        If PageAddress = "" OrElse Not (intCode = 3 OrElse intCode = 4) Then
            Close()
            Return
        End If
        Try
            WebBrowser1.Navigate(PageAddress, "", System.Text.Encoding.UTF8.GetBytes(FormFields()), "Content-Type: application/x-www-form-urlencoded" & vbCrLf)
        Catch ex As NullReferenceException
            ' Mono's browser without an engine may fail here; it stays Uninitialized.
        End Try
        If WebBrowser1.ReadyState <> WebBrowserReadyState.Uninitialized Then
            Timer1.Start()
            Return
        End If
        Try
            Using wc As New Net.WebClient
                wc.Headers(Net.HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
                wc.Encoding = System.Text.Encoding.UTF8
                outString = wc.UploadString(PageAddress, FormFields())
            End Using
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
        Close()
    End Sub

    ''' <summary>Waits for the browser's page and takes its text.</summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs)
        If WebBrowser1.ReadyState <> WebBrowserReadyState.Complete Then Return
        outString = If(WebBrowser1.Document.Body?.InnerText, "")
        Timer1.Stop()
        Close()
    End Sub

    ''' <summary>The page's browser. Mono's, where its engine has not loaded, has nothing to reload: its Refresh then fails as its Navigate may.</summary>
    Private Class PageBrowser
        Inherits WebBrowser
        Public Overrides Sub Refresh()
            Try
                MyBase.Refresh()
            Catch ex As NullReferenceException
            End Try
        End Sub
    End Class
End Class
