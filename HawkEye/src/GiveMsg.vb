Option Strict Off
Imports System.IO
Imports System.Net
Imports System.Data.SqlClient

''' <summary>
''' Downloads from the program's download site, whose address is the setting Download/Server, and
''' the connection to the real-time SQL Server (RTConnect).
''' </summary>
Public Class GiveMsg
    Private Shared Function SiteUrl(ByVal RemoteFolder As String, ByVal FileName As String) As String
        Dim site As String = GetSetting(strAppName, "Download", "Server", "")
        If site = "" Then Return ""
        Return site.TrimEnd("/"c) & "/" & (RemoteFolder.Replace("\", "/").Trim("/"c) & "/" & FileName).TrimStart("/"c)
    End Function

    ''' <summary>Copies RemoteFolder\FileName of the download site to LocalFolder; True when the file arrived.</summary>
    Public Shared Function DownloadFile(ByVal RemoteFolder As String, ByVal LocalFolder As String, ByVal FileName As String) As Boolean
        Dim url As String = SiteUrl(RemoteFolder, FileName)
        If url = "" Then Return False
        Try
            If Not Directory.Exists(LocalFolder) Then Directory.CreateDirectory(LocalFolder)
            Dim target As String = Path.Combine(LocalFolder, FileName)
            Using client As New WebClient
                client.DownloadFile(url, target & ".part")
            End Using
            If File.Exists(target) Then File.Delete(target)
            File.Move(target & ".part", target)
            Return True
        Catch ex As Exception
            LogException(ex, "DownloadFile: " & url, "")
            Return False
        End Try
    End Function

    ''' <summary>The download speed in kB/s, measured on the site's test file; 0 when it can't be reached.</summary>
    Public Shared Function TaiTestFile() As Double
        Dim url As String = SiteUrl("HawkEye_Download\", "TestFile.dat")
        If url = "" Then Return 0
        Try
            Dim sw As Stopwatch = Stopwatch.StartNew
            Dim data() As Byte
            Using client As New WebClient
                data = client.DownloadData(url)
            End Using
            Return data.Length / 1024.0 / Math.Max(sw.Elapsed.TotalSeconds, 0.001)
        Catch ex As Exception
            LogException(ex, "TaiTestFile: " & url, "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Builds RTConnect for a job's SQL Server (Address: a server name or a "Data Source=..." part;
    ''' DatabaseID: a database name or an .mdf file; user "empty": Windows sign-in, unless the address names
    ''' its own user) and tells
    ''' whether it opens.
    ''' </summary>
    Public Shared Function CalculateWeight(ByVal Address As String, ByVal SQLUser As String, ByVal SQLPassword As String, ByVal DatabaseID As String) As Boolean
        Dim b As New SqlConnectionStringBuilder
        Try
            If Address.Contains("=") Then
                b.ConnectionString = Address
            Else
                b.DataSource = Address
            End If
            If DatabaseID.EndsWith(".mdf", StringComparison.OrdinalIgnoreCase) Then b.AttachDBFilename = DatabaseID Else b.InitialCatalog = DatabaseID
            If SQLUser = "" OrElse SQLUser = "empty" Then
                If b.UserID = "" Then b.IntegratedSecurity = True
            Else
                b.UserID = SQLUser
                b.Password = SQLPassword
            End If
            b.ConnectTimeout = 15
            RTConnect = b.ConnectionString
            Using con As New SqlConnection(RTConnect)
                Return OpenSQL_Connection(con)
            End Using
        Catch ex As Exception
            LogException(ex, "CalculateWeight", "")
            Return False
        End Try
    End Function
End Class
