Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

''' <summary>JC.Online's framed transfer, and the LAN server and client.</summary>
Public Class NetworkTests

    ''' <summary>
    ''' DataArrival and ServerFound may be raised off the test thread, so every add is made under a
    ''' lock on the list.
    ''' </summary>
    Private Sub Record(ByVal list As List(Of String), ByVal item As String)
        SyncLock list
            list.Add(item)
        End SyncLock
    End Sub

    <Fact>
    Public Sub FramedTextAndBytesCrossTcpPlainAndEncrypted()
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' near connects before AcceptTcpClient runs, so the accept returns at once with the queued
        ' connection.
        Using near As New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port), far As TcpClient = listener.AcceptTcpClient
            Dim a As NetworkStream = near.GetStream, b As NetworkStream = far.GetStream
            ' Plain text is sent with no key and read with no key.
            JC.Online.sendPlainText("hello", a)
            Assert.Equal("hello", JC.Online.receiveText(b))
            ' The encrypted round trip only works when both ends use the same Key.
            JC.Online.sendText("secret", a, Key)
            Assert.Equal("secret", JC.Online.receiveText(b, Key))

            ' The array holds 20001 bytes because VB bounds are inclusive; the fixed seed 3
            ' repeats the data on every run, and it travels from b to a to test the reverse
            ' direction.
            Dim data(20000) As Byte
            Call New Random(3).NextBytes(data)
            JC.Online.sendBytes(data, b, Key)
            Assert.Equal(data, JC.Online.receiveBytes(a, Key))

            ' The 17-byte header is written by hand, bypassing the send functions, and a leading
            ' minus must be refused with that exact message.
            a.Write(Text.Encoding.ASCII.GetBytes("-0000000000059086"), 0, 17)
            Assert.Equal("Invalid size or chunk length in header.", Assert.Throws(Of IO.IOException)(Function() JC.Online.receiveBytes(b)).Message)
            ' A header made only of digits still has to be refused with an IOException; its
            ' message is not checked.
            a.Write(Text.Encoding.ASCII.GetBytes("00000000000050000"), 0, 17)
            Assert.Throws(Of IO.IOException)(Function() JC.Online.receiveBytes(b))
            ' Only 12 of the 17 header bytes arrive before the connection closes, so the reader
            ' reaches end of stream in the middle of the header.
            a.Write(Text.Encoding.ASCII.GetBytes("000000000005"), 0, 12)
            near.Close()
            Assert.Equal("Connection closed before the header was received.", Assert.Throws(Of IO.IOException)(Function() JC.Online.receiveBytes(b)).Message)
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub LanServerIsFoundAndTalksWithItsClients()
        ' The expected list is built independently: the IPv4 unicast addresses of every
        ' non-loopback interface, in enumeration order, which findMyIPs must match item for item.
        Dim addresses = NetworkInterface.GetAllNetworkInterfaces.Where(Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback).
            SelectMany(Function(n) n.GetIPProperties.UnicastAddresses).Where(Function(u) u.Address.AddressFamily = AddressFamily.InterNetwork).Select(Function(u) u.Address.ToString)
        Assert.Equal(addresses, clsNetServer.findMyIPs.Select(Function(i) i.IPAddress))

        Dim port As Integer = FreePort()
        Dim server As New clsNetServer(0, port, False, True)
        Dim atServer As New List(Of String), atClient As New List(Of String), found As New List(Of String)
        AddHandler server.DataArrival, Sub(c, m) Record(atServer, m)
        ' The second argument is the name that discovery asks for; the reply reports the part
        ' after "host;" as the server's name.
        server.hostServer("host;TestServer", "CoreClassesTestServer")

        ' Discovery scans every address of each myIpInfo's /24: here loopback alone.
        Dim client As New clsNetClient(port, port, False, False)
        client.myIpInfo = New List(Of clsNetServer.IPinfo) From {New clsNetServer.IPinfo With {.IPAddress = "127.0.0.1", .SubnetMask = "255.0.0.0"}}
        AddHandler client.ServerFound, Sub(a) Record(found, a)
        AddHandler client.DataArrival, Sub(c, m) Record(atClient, m)
        client.old_findServer("CoreClassesTestServer")
        ' ServerFound gives the address and the server name joined by "|".
        WaitFor(Function() found.Contains("127.0.0.1|TestServer"))
        ' Answering discovery does not count as a connected client.
        Assert.Equal(0L, server.getCountOfClientsConnected)

        ' A peer that answers the login with no frame is no server.
        Dim other As New TcpListener(IPAddress.Loopback, 0)
        other.Start()
        ' The fake peer accepts one connection and writes 20 zero bytes; waiting on it ensures
        ' those bytes are written before the listener stops.
        Dim answer As Task = Task.Run(Sub() other.AcceptTcpClient.GetStream.Write(New Byte(19) {}, 0, 20))
        client.connectToServer("127.0.0.1", CType(other.LocalEndpoint, IPEndPoint).Port, "ann", "pw", "Ping:", "pong:", 5000, True, 16384, 16384, "|")
        answer.Wait()
        other.Stop()

        client.connectToServer("127.0.0.1", port, "ann", "pw", "Ping:", "pong:", 5000, True, 16384, 16384, "|")
        ' The login arrives at the server as the "Ping:" prefix, then "//", then user and password
        ' joined by the "|" separator passed as the last argument.
        WaitFor(Function() atServer.Contains("Ping://ann|pw|CORE-0"))
        Assert.Equal(1L, server.getCountOfClientsConnected)
        client.sendText("to the server", 5000)
        WaitFor(Function() atServer.Contains("to the server"))
        ' Index 0 is the first client that connected.
        server.ServerSendToClient("to the client", 0)
        server.ServerBroadcast("to everyone")
        WaitFor(Function() atClient.Contains("to the client") AndAlso atClient.Contains("to everyone"))

        ' Closed, the same client connects and hears again.
        client.close()
        client.connectToServer("127.0.0.1", port, "ann", "pw", "Ping:", "pong:", 5000, True, 16384, 16384, "|")
        ' After the reconnect the count reaches 2, so the closed connection is still counted and
        ' the new one is addressed as index 1.
        WaitFor(Function() server.getCountOfClientsConnected = 2)
        server.ServerSendToClient("once more", 1)
        WaitFor(Function() atClient.Contains("once more"))

        client.close()
        server.Dispose()
    End Sub

    <Fact>
    Public Sub MessageCutShortIsNoMessage()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' The header is "10" followed by four control characters, and only three payload bytes
        ' follow it before the close.
        Dim header As String = "10" & Chr(22) & Chr(5) & Chr(18) & Chr(14)
        ' The same cut-short message is fed through the client's and the server's receiveData in
        ' turn, with one listener reused for both.
        For Each receive As Func(Of NetworkStream, Byte()) In {
                Function(s) New clsNetClient(0, 0, False, False).receiveData(s, 3000), Function(s) New clsNetServer(0, 0, False, False).receiveData(s, 3000)}
            Using near As New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port), far As TcpClient = listener.AcceptTcpClient
                near.GetStream.Write(Text.Encoding.ASCII.GetBytes(header & "abc"), 0, header.Length + 3)
                near.Close()
                ' A truncated message yields Nothing rather than the partial bytes.
                Assert.Null(receive(far.GetStream))
            End Using
        Next
        listener.Stop()
    End Sub
End Class
