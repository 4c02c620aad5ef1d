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

    ''' <summary>True when a TCP connection to the server's port opens within 3 seconds.</summary>
    Private Function TestForServer(ByVal Address As String, ByVal Port As Integer) As Boolean
        Try
            Using c As New TcpClient
                Return c.ConnectAsync(CStr(Address).Split(","c, "\"c)(0).Trim, Port).Wait(3000) AndAlso c.Connected
            End Using
        Catch ex As Exception
            LogException(ex, "TestForServer", "")
            Return False
        End Try
    End Function
End Class
