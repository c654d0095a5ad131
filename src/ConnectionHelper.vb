Imports System.Net.Sockets

Public NotInheritable Class ConnectionHelper
    ''' <summary>
    ''' Opens a TCP connection to the server and returns its stream, or Nothing when it cannot connect.
    ''' </summary>
    Public Shared Function makeConnection(ByVal server As ConnectionInfo, ByVal noDelay As Boolean) As NetworkStream
        Dim client As New TcpClient
        Try
            client.NoDelay = noDelay
            client.Connect(server.host, server.port)
            Return client.GetStream
        Catch
            client.Close()
            Return Nothing
        End Try
    End Function
End Class
