' Writes one user with two jobs as JSON to a temp file, serves it from the sign-in page on a free
' loopback port, and points the RT SignInPage setting there. It then signs in through LT_FirstForm
' twice, first with the right password and then a wrong one. The Finally block restores the
' setting, stops the page and deletes the file.
Imports System.IO
Imports System.Windows.Forms

''' <summary>The real-time sign-in as LT_FirstForm's Sign in button runs it, against the sign-in page's stand-in on 127.0.0.1.</summary>
Public Class SignInTests
    <Fact>
    Public Sub SignInFillsTheJobListAndRefusesAWrongPassword()
        Dim fields As String() = {"welluid", "wellname", "url", "username", "password", "servername", "sqlname", "address", "databaseid", "sqlus", "sqlps", "status"}
        Dim job2 As String() = {"W-2", "Well 2", "http://127.0.0.1:9/witsml", "wu", "wp", "Store", "SQLServer", "127.0.0.1", "RTNav", "sa", "sp", "Active"}
        ' Each job becomes one JSON object keyed by fields in order, and the first job differs
        ' from job2 only in its welluid and wellname.
        Dim jobs = {{"W-1", "Well 1"}.Concat(job2.Skip(2)).ToArray, job2}.Select(Function(j) "{" & String.Join(",", fields.Select(Function(k, i) """" & k & """:""" & j(i) & """")) & "}")
        Dim data As String = Path.GetTempFileName()
        File.WriteAllText(data, "[{""user"":""dd1"",""password"":""pw"",""customerId"":7,""customerName"":""Acme"",""role"":3,""jobs"":[" & String.Join(",", jobs) & "]}]")
        ' Port 0 lets the system pick a free port, and the listener stops so the page can bind it.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim page = SignInPage.Page.Start(port, data)
        Dim kept As String = GetSetting(strAppName, "RT", "SignInPage", "")
        SaveSetting(strAppName, "RT", "SignInPage", "http://127.0.0.1:" & port & "/")
        Try
            Using f As New LT_FirstForm
                f.Show()
                f.txtID.Text = "dd1"
                f.txtPS.Text = "pw"
                f.btnLogin.PerformClick()
                Assert.Equal({"Well 1", "Well 2"}, f.cmbJobList.Items.Cast(Of Object).Select(Function(i) f.cmbJobList.GetItemText(i)))
                Assert.Equal(job2, LT_Viewer.WellListTable.Rows.Find("W-2").ItemArray.Cast(Of String))
                Assert.Equal(7, RT_CustomerID)
                Assert.Equal("Acme", RT_CustomerName)
                ' The record's role 3 is expected to read back as "DD".
                Assert.Equal("DD", RT_UserRole)

                f.txtPS.Text = "wrong"
                f.btnLogin.PerformClick()
                Assert.Equal("Invalid username or password.", f.lblMessage.Text)
                ' A refused sign-in also empties the job list from the earlier success.
                Assert.Empty(f.cmbJobList.Items)
            End Using
        Finally
            SaveSetting(strAppName, "RT", "SignInPage", kept)
            page.Stop()
            File.Delete(data)
        End Try
    End Sub
End Class
