Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets

Namespace Global.LanraLor.Install.SyncTime

    ''' <summary>
    ''' Asks an NTP server for the time over SNTP. The NTPServer setting of the app's .config (host or
    ''' host:port), when present, is asked instead of the server given to the constructor.
    ''' </summary>
    Public Class NTPClient

        Private Const NTPPort As Integer = 123
        Private Const TimeoutMilliseconds As Integer = 3000
        Private ReadOnly _server As String

        Public Sub New(ByVal server As String)
            _server = server
        End Sub

        ''' <summary>
        ''' The server's transmit time in UTC; throws when the server does not answer.
        ''' </summary>
        Public Function GetNetworkTime() As DateTime
            Dim server As String = If(ConfigurationManager.AppSettings("NTPServer"), _server)
            Dim host As String = server
            Dim port As Integer = NTPPort
            If server.Contains(":") Then
                host = server.Substring(0, server.LastIndexOf(":"c))
                port = Integer.Parse(server.Substring(server.LastIndexOf(":"c) + 1))
            End If

            Dim request(47) As Byte
            request(0) = &H1B 'leap indicator 0, version 3, mode 3 (client)
            Using client As New UdpClient()
                client.Client.ReceiveTimeout = TimeoutMilliseconds
                client.Connect(host, port)
                client.Send(request, request.Length)
                Dim remote As New IPEndPoint(IPAddress.Any, 0)
                Dim answer() As Byte = client.Receive(remote)
                'transmit timestamp: seconds and fraction since 1900-01-01, big-endian, at byte 40
                Dim seconds As ULong = (CULng(answer(40)) << 24) Or (CULng(answer(41)) << 16) Or (CULng(answer(42)) << 8) Or answer(43)
                Dim fraction As ULong = (CULng(answer(44)) << 24) Or (CULng(answer(45)) << 16) Or (CULng(answer(46)) << 8) Or answer(47)
                Dim milliseconds As Double = seconds * 1000.0 + fraction * 1000.0 / 4294967296.0
                Return New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(milliseconds)
            End Using
        End Function

    End Class

End Namespace
