Imports System.Net.Sockets
Imports System.Threading
Imports System.Net
Imports System.Management
Imports System.IO
Imports System.Text.Encoding
''' <summary>
''' Hosts a TCP listener that accepts clients, screens each one with a short handshake and keeps the
''' accepted ones as clsNetServerConnection objects. hostServer starts a background accept loop in
''' addConnections, and every accepted socket gets its own addClient thread. That thread answers a
''' "ping:" message with "pong:" and the host name, then either admits the client or, for a
''' discovery probe, echoes the server string and closes the socket. Admitted connections go into
''' clientList, guarded by SyncLock on the list, and their DataArrival events are re-raised through
''' this class. Framing in sendData and receiveData matches clsNetClient.
''' </summary>
Public Class clsNetServer

    'Public variables
    Public myIpInfo As New List(Of IPinfo)
    ''' <summary>
    ''' addClient threads append to this, and ServerBroadcast and Dispose iterate it, all under
    ''' SyncLock on the list itself.
    ''' </summary>
    Public clientList As New List(Of clsNetServerConnection)
    Public server As TcpListener = Nothing

    'Private variables
    Private g_bStopped As Boolean = False
    Private g_Username As String
    ''' <summary>
    ''' Setting this ends the accept loop and the initial wait in receiveData.
    ''' </summary>
    Private g_bDisposed As Boolean = False
    Private g_ServerThread As Thread = Nothing
    ''' <summary>
    ''' Set once the accept thread has started, before its first AcceptTcpClient call.
    ''' </summary>
    Private g_bFullyLoaded As Boolean = False
    ''' <summary>
    ''' Each connection that addClient creates receives this value.
    ''' </summary>
    Public NoDelay As Boolean = True
    Private serverPort As Integer
    Private clientPort As Integer

    'structures!     
    Public Structure IPinfo
        Dim IPAddress As String
        Dim SubnetMask As String
    End Structure

    'variables to control the flow of the program

    Dim g_ServerString As String

    Public Event ServerFound(ByVal address As String)
    Public Event ClientConnected(ByVal client As clsNetServerConnection)
    Public Event DataArrival(ByVal sender As clsNetServerConnection, ByVal message As String)

    ''' <summary>
    ''' Performs the same check as clsNetClient.gotInternet: True only on HTTP 200 from the
    ''' connectivity-check file, False on any exception.
    ''' </summary>
    Public Shared Function gotInternet() As Boolean
        Dim retVal As Boolean = False
        Try
            Dim Request As HttpWebRequest = DirectCast(WebRequest.Create("http://www.msftncsi.com/ncsi.txt"), HttpWebRequest)
            Dim Response As HttpWebResponse = DirectCast(Request.GetResponse(), HttpWebResponse)
            Request.Abort()
            If (Response.StatusCode = HttpStatusCode.OK) Then
                retVal = True
            End If
        Catch ex As WebException
            retVal = False
        Catch
            retVal = False
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' myIpInfo is filled only when initServer is True; otherwise it stays empty.
    ''' </summary>
    Public Sub New(ByVal _clientPort As Integer, ByVal _serverPort As Integer, ByVal initServer As Boolean, ByVal noDelaySending As Boolean)
        serverPort = _serverPort
        clientPort = _clientPort
        NoDelay = noDelaySending
        If initServer Then
            myIpInfo = findMyIPs()
        End If
    End Sub
    ''' <summary>
    ''' Re-raises each connection's DataArrival as this server's event, so one handler sees all
    ''' clients, with the sender identifying which one.
    ''' </summary>
    Private Sub SendReceive(ByVal sender As clsNetServerConnection, ByVal Message As String)
        RaiseEvent DataArrival(sender, Message)
    End Sub

    ''' <summary>
    ''' Binds to every local address on serverPort, and any exception from Start reaches the caller.
    ''' ServerString is stored before the accept thread starts so addClient can compare against it.
    ''' </summary>
    Public Sub hostServer(ByVal username As String, ByVal ServerString As String)
        server = New TcpListener(IPAddress.Any, serverPort)
        server.Start()
        g_ServerString = ServerString
        g_ServerThread = New Thread(New ParameterizedThreadStart(AddressOf addConnections))
        g_ServerThread.Name = "Gathering incoming connections"
        g_ServerThread.IsBackground = True
        g_ServerThread.Start(username)
    End Sub

    Private Sub addConnections(ByVal data As Object)
        g_Username = CType(data, String)
        g_bFullyLoaded = True
        ' Any exception from AcceptTcpClient, such as the one raised when Dispose stops the
        ' listener, sets g_bStopped and ends the loop. Each accepted socket is handled on its own
        ' thread so a slow handshake does not hold up further accepts.
        While Not (g_bStopped Or g_bDisposed)
            Try
                Dim client As TcpClient = Me.server.AcceptTcpClient()
                Dim connection As New Thread(New ParameterizedThreadStart(AddressOf addClient))
                connection.Name = "Making connection... via Username/Password request :" & client.Client.RemoteEndPoint.ToString
                connection.IsBackground = True
                connection.Start(client)
            Catch
                g_bStopped = True
            End Try
        End While
    End Sub

    Public Function isServerFullyLoaded() As Boolean
        Return g_bFullyLoaded
    End Function

    Public Function getCountOfClientsConnected() As Long
        getCountOfClientsConnected = Me.clientList.Count
    End Function

    ''' <summary>
    ''' The list lock is held for the whole loop, so addClient cannot append while a broadcast is
    ''' sending. False is passed as closeStream.
    ''' </summary>
    Public Sub ServerBroadcast(ByVal message As String)
        SyncLock clientList
            For Each conn As clsNetServerConnection In clientList
                conn.sendText(message, False)
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' index is the position in clientList, which follows the order in which clients completed the
    ''' handshake.
    ''' </summary>
    Public Sub ServerSendToClient(ByVal message As String, ByVal index As Long, Optional ByVal closeStream As Boolean = False)
        clientList(index).sendText(message, closeStream)
    End Sub

    ''' <summary>
    ''' The first message must contain "ping:" in any case, and the reply is "pong:" plus
    ''' g_Username. The second message decides the outcome: anything other than the server string
    ''' and without "Verify:" admits a real client. A discovery probe, which sends "Verify:" plus
    ''' its own string, gets g_ServerString back so it can compare. Any socket that is not admitted
    ''' is closed at the end.
    ''' </summary>
    Private Sub addClient(ByVal data As Object)
        Dim client As TcpClient = CType(data, TcpClient)
        Dim curClient As clsNetServerConnection = Nothing
        Dim curStream As NetworkStream = client.GetStream
        Dim inString As Byte() = receiveData(curStream, 15000)
        If inString IsNot Nothing AndAlso ASCII.GetString(inString).ToLower.Contains("ping:") Then  'confirm ping
            inString = ASCII.GetBytes("pong:" & g_Username)
            sendData(inString, 20000, curStream)

            inString = receiveData(curStream, 15000)
            If inString IsNot Nothing Then
                Dim sendString As String = ASCII.GetString(inString)

                ' clsNetClient.connectToServer sends its target ip here, which normally differs
                ' from the server string, so that client is admitted.
                If sendString <> g_ServerString And Not sendString.Contains("Verify:") Then
                    curClient = New clsNetServerConnection(client, NoDelay, 16384, 16384)
                    curClient.ip = client.Client.RemoteEndPoint
                    AddHandler curClient.DataArrival, AddressOf SendReceive
                    SyncLock clientList
                        clientList.Add(curClient)
                    End SyncLock
                    RaiseEvent ClientConnected(curClient)
                    ' The connection is added and announced before start is called, so
                    ' ClientConnected handlers find it in clientList already.
                    curClient.start()
                Else
                    inString = ASCII.GetBytes(g_ServerString)
                    sendData(inString, 20000, curStream)
                End If
            End If
        End If
        If curClient Is Nothing Then client.Close()
    End Sub

    ''' <summary>
    ''' Returns String.Empty when receiveData fails, because GetString on Nothing throws and the
    ''' exception is absorbed.
    ''' </summary>
    Private Function receiveText(ByVal curStream As NetworkStream) As String
        Dim msg As String = String.Empty
        Try
            msg = ASCII.GetString(receiveData(curStream, 15000))
        Catch
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Must match clsNetClient's terminator byte for byte, since each side parses the other's
    ''' headers.
    ''' </summary>
    Dim formatTerminator As Byte() = ASCII.GetBytes(Chr(22) & Chr(5) & Chr(18) & Chr(14))
    ''' <summary>
    ''' Uses the same framing as clsNetClient.sendData: decimal length, terminator, payload, written
    ''' under a lock on the stream. Returns False on any failure.
    ''' </summary>
    Public Function sendData(ByVal data As Byte(), ByVal timeOut As Integer, Optional ByVal curStream As NetworkStream = Nothing) As Boolean
        Dim retVal As Boolean = True
        Try
            curStream.WriteTimeout = timeOut
            SyncLock curStream
                Dim dataLengthByte As Byte()
                dataLengthByte = ASCII.GetBytes(data.Length)
                If (curStream.CanWrite) Then
                    curStream.Write(dataLengthByte, 0, dataLengthByte.Length)
                    curStream.Write(formatTerminator, 0, formatTerminator.Length)
                    curStream.Write(data, 0, data.Length)
                Else
                    retVal = False
                End If
            End SyncLock
        Catch
            retVal = False
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Parses the same way as clsNetClient.receiveData: the header is capped at 14 bytes and the
    ''' length is parsed from ASCII. The payload is then read in chunks of at most 8192 bytes until
    ''' complete or until receiveTimeOutMS elapses. Any failure returns Nothing.
    ''' </summary>
    Public Function receiveData(ByVal curStream As NetworkStream, ByVal receiveTimeOutMS As Integer) As Byte()
        Try
            Dim retVal As Byte() = {}
            Dim bytesRead As Integer = 0
            Dim dataLengthIncoming As Integer = 0

            Dim ctr As Integer = 0
            ' Here g_bDisposed cuts the initial wait short instead of a stop flag.
            While (Not curStream.DataAvailable AndAlso ctr < 30000 AndAlso Not g_bDisposed)
                ctr += 1
                Thread.Sleep(1)
            End While


            Dim maxHeaderLength As Integer = Integer.MaxValue.ToString().Length + formatTerminator.Length
            While (Not JC.Data.endsWith(retVal, formatTerminator))
                If retVal.Length >= maxHeaderLength Then
                    Return Nothing
                End If
                ReDim Preserve retVal(retVal.Length) 'we're just reading the data length thing at this point...
                retVal(retVal.GetUpperBound(0)) = curStream.ReadByte
            End While
            ReDim Preserve retVal(retVal.GetUpperBound(0) - formatTerminator.Length) 'pull out the string terminator
            dataLengthIncoming = ASCII.GetString(retVal)
            If dataLengthIncoming < 0 Then
                Return Nothing
            End If
            Const receiveChunkSize As Integer = 8192
            Dim ms As New MemoryStream
            Dim t As DateTime = Now
            curStream.ReadTimeout = receiveTimeOutMS
            While ms.Length <> dataLengthIncoming AndAlso Now <= t.AddMilliseconds(receiveTimeOutMS)
                'in case data is split up in the pipeline we read it in pieces until the whole message has arrived
                ReDim retVal(CInt(Math.Min(dataLengthIncoming - ms.Length, CLng(receiveChunkSize))) - 1)
                bytesRead = curStream.Read(retVal, 0, retVal.Length)
                If bytesRead <= 0 Then Return Nothing 'closed before the whole message arrived
                ms.Write(retVal, 0, bytesRead)
            End While
            If ms.Length <> dataLengthIncoming Then Return Nothing

            receiveData = ms.ToArray()
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Queries WMI Win32_NetworkAdapterConfiguration and keeps the first IPAddress and IPSubnet
    ''' entries of each IP-enabled adapter. An adapter whose values cannot be read shows its error
    ''' in a message box and is skipped, so the result can be empty.
    ''' </summary>
    Public Shared Function findMyIPs() As List(Of IPinfo)
        Dim retVal As New List(Of IPinfo)
        Dim networkConfigs As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim moc As ManagementObjectCollection = networkConfigs.GetInstances()
        For Each mo As ManagementObject In moc
            If (CType(mo("IPEnabled"), Boolean)) Then
                Dim curIPinfo As New IPinfo()
                Try
                    curIPinfo.IPAddress = CType(mo("IPAddress"), String())(0)
                    curIPinfo.SubnetMask = CType(mo("IPSubnet"), String())(0)
                    retVal.Add(curIPinfo)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            End If
        Next

        Return retVal
    End Function

    Dim DisposalCompleted As Boolean

    ''' <summary>
    ''' Setting g_bDisposed first ends the accept loop. Stopping the listener then makes a blocked
    ''' AcceptTcpClient throw, so the loop's Catch runs. Each connection is disposed while the list
    ''' lock is held.
    ''' </summary>
    Public Overloads Sub Dispose()
        If Not DisposalCompleted Then
            g_bDisposed = True
            SyncLock clientList
                For Each client As clsNetServerConnection In clientList
                    client.Dispose()
                Next
            End SyncLock
            If server IsNot Nothing Then
                server.Stop()
            End If
        End If
        DisposalCompleted = True
    End Sub

    ''' <summary>
    ''' Unlike Dispose, this path only stops the listener and leaves the connections in clientList
    ''' running. Both paths set DisposalCompleted, so whichever runs first decides the cleanup.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not DisposalCompleted Then
            If disposing Then
                g_bDisposed = True
                If server IsNot Nothing Then
                    server.Stop()
                End If
            End If
        End If
        DisposalCompleted = True
    End Sub


End Class
