Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Partial Public Class LT_FirstForm
    ''' <summary>Last login is offered again while debugging.</summary>
    Private ReadOnly DebuggingRT As Boolean = DebugMode
    ''' <summary>Hole depth the demo job starts at; -9999.95 while none is given.</summary>
    Private StartHoleDepthDemoNAV As Double = -9999.95

    ''' <summary>The physical address of the first working network interface, "" when there is none.</summary>
    Private Function GetMacAddress() As String
        For Each n As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            If n.OperationalStatus = OperationalStatus.Up AndAlso n.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                Dim mac As String = n.GetPhysicalAddress.ToString
                If mac <> "" Then Return mac
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' True when the server answers: a TCP connection to its port (the one after a comma in Address, else Port)
    ''' opens within 3 seconds. Address is a server or a connection string; LocalDB is on this computer.
    ''' </summary>
    Private Function TestForServer(ByVal Address As String, ByVal Port As Integer) As Boolean
        Try
            If Address.Contains("=") Then Address = New Data.SqlClient.SqlConnectionStringBuilder(Address).DataSource
            If Address.StartsWith("(LocalDB)", StringComparison.OrdinalIgnoreCase) Then Return True
            Dim parts() As String = Address.Split(","c)
            If parts.Length > 1 AndAlso IsNumeric(parts(1)) Then Port = CInt(parts(1))
            Using c As New TcpClient
                Return c.ConnectAsync(parts(0).Split("\"c)(0).Trim, Port).Wait(3000) AndAlso c.Connected
            End Using
        Catch ex As Exception
            LogException(ex, "TestForServer", "")
            Return False
        End Try
    End Function
End Class
