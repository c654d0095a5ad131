Imports System.Math
Imports System.Net.Sockets
Imports System.Net
Imports System.Text.Encoding
Imports System.ComponentModel
Imports System.Threading
Imports System.IO
''' <summary>
''' Connects to a clsNetServer peer over TCP, discovers servers on the local networks, and exchanges
''' length-prefixed ASCII messages. connectToServer opens the socket through makeConnection and
''' performs a two-message handshake with sendData and receiveData. It then hands the stream to a
''' background streamWatcher, which raises DataArrival for each framed message. Discovery starts one
''' pingAddress thread for each address in the last-octet range of every local IP. A host that
''' answers the Ping:/pong: exchange and echoes the shared server string goes into addresslist and
''' is reported through ServerFound. Dispose sets g_bStopped, which ends the watcher and the wait in
''' receiveData; connectToServer clears it again before each new connection.
''' </summary>
Public Class clsNetClient

    ''' <summary>
    ''' makeConnection replaces this on every call and close sets it to Nothing; the stream and
    ''' connected properties both read their state from it.
    ''' </summary>
    Public connection As TcpClient = Nothing

    Public Enum connectionStatusEnum
        connected
        Verified
    End Enum
    Private verifiedConnection As Integer = 0

    ''' <summary>
    ''' The constructor fills this, and findServerThread builds the address ranges it probes from
    ''' these entries.
    ''' </summary>
    Public myIpInfo As New List(Of clsNetServer.IPinfo)
    ''' <summary>
    ''' pingAddress threads append entries of the form ip|name under a lock. This class never clears
    ''' the list, so repeated sweeps can add the same host again.
    ''' </summary>
    Public addresslist As New List(Of String)

    Private g_bClosed As Boolean = False
    Private g_Username As String
    ''' <summary>
    ''' Dispose sets this and connectToServer clears it. streamWatcher and the initial wait loop in
    ''' receiveData both poll it.
    ''' </summary>
    Private g_bStopped As Boolean = False
    Private g_PingThread As Thread = Nothing
    Private serverPort As Integer
    Private clientPort As Integer

    ''' <summary>
    ''' findMyIPs runs first, so myIpInfo is populated before findServersNow triggers
    ''' findServerThread. That sweep runs on the caller's thread but returns once its probe threads
    ''' have started.
    ''' </summary>
    Public Sub New(ByVal _clientPort As Integer, ByVal _serverPort As Integer, ByVal findServersNow As Boolean, ByVal initServer As Boolean)
        serverPort = _serverPort
        clientPort = _clientPort
        myIpInfo = clsNetServer.findMyIPs()
        If findServersNow Then
            findServerThread()
        End If
    End Sub
    Public Event ServerFound(ByVal address As String)
    Public Event DataArrival(ByVal sender As clsNetServerConnection, ByVal message As String)

    ''' <summary>
    ''' Any failure, including a refused connection, is swallowed here. Callers detect it through
    ''' connected, which reads the new TcpClient's Connected flag. An existing client is closed
    ''' before it is replaced.
    ''' </summary>
    Private Sub makeConnection(ByVal ip As String, ByVal port As Integer, ByVal nodelay As Boolean, ByVal sendSizeBuffer As Integer, ByVal receiveBufferSize As Integer)
        Try
            If connection Is Nothing Then
                connection = New TcpClient
            Else
                connection.Close()
                connection = New TcpClient
            End If
            connection.SendBufferSize = sendSizeBuffer
            connection.ReceiveBufferSize = receiveBufferSize
            connection.NoDelay = nodelay
            connection.Connect(ip, port)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Against clsNetServer, the first framed message must contain "ping:" for the server to answer
    ''' with "pong:" plus its user name. The second message, the ip string sent here, is what the
    ''' server compares with its server string before admitting the client. If the socket fails or
    ''' the reply lacks pongReturnString, the method returns without starting a watcher and without
    ''' signalling failure.
    ''' </summary>
    Public Sub connectToServer(ByVal ip As String, ByVal port As Integer, ByVal username As String, ByVal password As String, ByVal pingSendString As String, ByVal pongReturnString As String, ByVal timeOut As Integer, ByVal noDelaySending As Boolean, ByVal sendBuffer As Integer, ByVal receiveBuffer As Integer, ByVal loginDelimiter As String, Optional ByVal protocol As String = "CORE-0")
        ' close also runs Dispose, which sets g_bStopped and DisposalCompleted. Both are reset
        ' below so the new watcher can run and a later close disposes again.
        If connected Then
            close()
        End If
        g_bStopped = False
        DisposalCompleted = False

        makeConnection(ip, port, noDelaySending, sendBuffer, receiveBuffer)
        If connected Then
            Dim data As Byte()
            data = ASCII.GetBytes(pingSendString & "|" & username & "|" & password & "|" & protocol)
            sendData(data, timeOut, stream)

            Dim recvData As Byte() = receiveData(stream, 15000)
            ' The check is a case-insensitive substring match; a Nothing reply from a timeout or a
            ' bad header fails it.
            If recvData IsNot Nothing AndAlso ASCII.GetString(recvData).ToLower.Contains(pongReturnString.ToLower) Then
                data = ASCII.GetBytes(ip)
                sendData(data, timeOut, stream)
                Dim passwordField As String = loginDelimiter & password
                Dim protocolField As String = loginDelimiter & protocol
                sendText("Ping://" & username & passwordField & protocolField, timeOut)
                ' From here on, incoming messages arrive only as DataArrival events raised on the
                ' watcher thread.
                startStreamWatcher()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no socket or it is not connected; sendText relies on this to
    ''' skip sending.
    ''' </summary>
    Public ReadOnly Property stream As NetworkStream
        Get
            If connection IsNot Nothing AndAlso connection.Connected Then
                Return connection.GetStream
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Tries each entry in order and returns the first stream ConnectionHelper yields. It returns
    ''' Nothing if every entry fails or the loop throws, and in the throwing case a message box is
    ''' shown first.
    ''' </summary>
    Public Shared Function makeConnection(ByVal connectionList As List(Of ConnectionInfo)) As NetworkStream
        Dim retVal As NetworkStream = Nothing
        Try
            For Each conn As ConnectionInfo In connectionList
                retVal = ConnectionHelper.makeConnection(conn, False)
                If retVal IsNot Nothing Then
                    Exit For
                End If
            Next
        Catch
            MsgBox("cmOMON")
            Return Nothing
        End Try

        If retVal IsNot Nothing Then
            Return retVal
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Requests a well-known connectivity-check file and returns True only on HTTP 200. Any
    ''' exception, including DNS or timeout failures, yields False. The caller blocks until the
    ''' request completes.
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
    ''' Dispose(True) forwards to Dispose, so closing also stops the watcher and interrupts the
    ''' probe threads.
    ''' </summary>
    Public Sub close()
        If connection IsNot Nothing Then
            If connection.Connected Then
                connection.Close()
            End If
            connection = Nothing
        End If
        g_bClosed = True
        Dispose(True)
    End Sub

    ''' <summary>
    ''' When there is no TcpClient, a live g_PingThread still counts as connected.
    ''' </summary>
    Public ReadOnly Property connected() As Boolean
        Get
            If connection IsNot Nothing Then
                Return connection.Connected
            Else
                'See if the ping-watcher connection is alive... 
                If g_PingThread IsNot Nothing Then
                    If g_PingThread.IsAlive Then
                        Return True
                    End If
                End If

                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' pingServerstring must be set before the sweep because every pingAddress thread compares the
    ''' server's echo against it. Here the sweep runs on a background thread.
    ''' </summary>
    Public Sub old_findServer(ByVal serverString As String)
        pingServerstring = serverString
        Dim t As Thread = New Thread(New ThreadStart(AddressOf findServerThread))
        t.Name = "Look in network for running servers"
        t.IsBackground = True
        t.Start()
    End Sub

    Private pingServerstring As String
    Private pingThreads As New List(Of Thread)

    Private Sub findServerThread()
        pingThreads.Clear()
        For i As Integer = myIpInfo.Count - 1 To 0 Step -1
            Dim ipInfo As clsNetServer.IPinfo = myIpInfo(i)
            Dim networkBase As String = ipInfo.IPAddress.Substring(0, InStrRev(myIpInfo(i).IPAddress, "."))

            For a = 0 To 255
                Dim pingThread As Thread = New Thread(New ParameterizedThreadStart(AddressOf pingAddress))
                pingThreads.Add(pingThread)
                pingThread.Start(networkBase & a)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when not connected, and the Boolean result of sendData is discarded.
    ''' </summary>
    Public Sub sendText(ByVal message As String, ByVal timeOut As Integer)
        If stream IsNot Nothing Then
            sendData(ASCII.GetBytes(message), timeOut, stream)
        End If
    End Sub

    ''' <summary>
    ''' A failed receive returns Nothing, which makes GetString throw. streamWatcher's Catch absorbs
    ''' that exception, which ends the watcher.
    ''' </summary>
    Private Function receiveText(ByVal curStream As NetworkStream) As String
        Return ASCII.GetString(receiveData(curStream, 15000))
    End Function

    ''' <summary>
    ''' These four control bytes end the decimal length header. receiveData scans for this exact
    ''' sequence, so both sides must use the same bytes.
    ''' </summary>
    Dim formatTerminator As Byte() = ASCII.GetBytes(Chr(22) & Chr(5) & Chr(18) & Chr(14))
    ''' <summary>
    ''' A frame is the ASCII decimal length, then the terminator, then the payload; a 5-byte payload
    ''' goes out as "5", the four terminator bytes and the 5 bytes. The lock keeps concurrent
    ''' writers on the same stream object from interleaving frames. Any failure returns False,
    ''' including a Nothing curStream, because the exception is caught.
    ''' </summary>
    Public Function sendData(ByVal data As Byte(), ByVal timeOut As Integer, Optional ByVal curStream As NetworkStream = Nothing) As Boolean
        Dim retVal As Boolean = True
        Try
            curStream.WriteTimeout = timeOut
            SyncLock curStream
                Dim dataLengthByte As Byte()
                ' data.Length is converted to its decimal string before encoding, so the header
                ' length varies and is at most ten digits.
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

    Public Sub startStreamWatcher()
        Dim t As New Thread(New ParameterizedThreadStart(AddressOf streamWatcher))
        t.Name = "Client watching thread"
        t.IsBackground = True
        t.Start(connection.GetStream)
    End Sub

    ''' <summary>
    ''' Polls every 10 ms instead of blocking, so setting g_bStopped ends the loop at the next poll
    ''' unless a receive is in progress. Messages are raised with a Nothing sender because this side
    ''' has no clsNetServerConnection.
    ''' </summary>
    Private Sub streamWatcher(ByVal data As Object)
        Try
            Dim curStream As NetworkStream = CType(data, NetworkStream)
            While Not (g_bStopped Or curStream Is Nothing)
                If curStream.DataAvailable Then
                    Dim recvText As String = receiveText(curStream)
                    If recvText IsNot Nothing Then
                        RaiseEvent DataArrival(Nothing, recvText)
                    End If
                End If
                Thread.Sleep(10)
            End While
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads one frame written by sendData and returns its payload. It returns Nothing on header
    ''' overflow, a negative or non-numeric length, end of stream, timeout or any exception. A zero
    ''' length returns an empty array because the payload loop never runs.
    ''' </summary>
    Public Function receiveData(ByVal curStream As NetworkStream, ByVal receiveTimeOutMS As Integer) As Byte()
        Try
            Dim retVal As Byte() = {}
            Dim bytesRead As Integer = 0
            Dim dataLengthIncoming As Integer = 0

            Dim ctr As Integer = 0
            ' Waits up to 30000 one-millisecond sleeps for the first byte, ending early if
            ' g_bStopped is set. Reading starts either way once the wait ends.
            While (Not curStream.DataAvailable AndAlso ctr < 30000 AndAlso Not g_bStopped)
                ctr += 1
                Thread.Sleep(1)
            End While

            ' Integer.MaxValue has 10 digits, so headers are capped at 14 bytes. A stream that
            ' never sends the terminator is abandoned at that size.
            Dim maxHeaderLength As Integer = Integer.MaxValue.ToString().Length + formatTerminator.Length
            While (Not JC.Data.endsWith(retVal, formatTerminator))
                If retVal.Length >= maxHeaderLength Then
                    Return Nothing
                End If
                ReDim Preserve retVal(retVal.Length) 'we're just reading the data length thing at this point...
                ' ReadByte returns -1 at end of stream, which cannot be stored in a Byte. The
                ' resulting exception lands in the Catch, which returns Nothing.
                retVal(retVal.GetUpperBound(0)) = curStream.ReadByte
            End While

            ' Drops the last four bytes; a 6-byte header "12" plus terminator becomes "12", which
            ' the next line parses to 12.
            ReDim Preserve retVal(retVal.GetUpperBound(0) - formatTerminator.Length) 'pull out the string terminator
            ' The implicit String-to-Integer conversion throws on non-numeric text, and the Catch
            ' turns that into Nothing.
            dataLengthIncoming = ASCII.GetString(retVal)
            If dataLengthIncoming < 0 Then
                Return Nothing
            End If
            Const receiveChunkSize As Integer = 8192
            Dim ms As New MemoryStream
            Dim t As DateTime = Now
            curStream.ReadTimeout = receiveTimeOutMS
            ' Ends when exactly the announced count is buffered or the deadline passes. Each read
            ' asks for at most the remaining bytes, capped at 8192, so it never consumes the next
            ' frame. A 20000-byte payload is requested as 8192, 8192 and 3616 bytes.
            While ms.Length <> dataLengthIncoming AndAlso Now <= t.AddMilliseconds(receiveTimeOutMS)
                'in case data is split up in the pipeline we read it in pieces until the whole message has arrived
                ReDim retVal(CInt(Math.Min(dataLengthIncoming - ms.Length, CLng(receiveChunkSize))) - 1)
                bytesRead = curStream.Read(retVal, 0, retVal.Length)
                If bytesRead <= 0 Then Return Nothing 'closed before the whole message arrived
                ms.Write(retVal, 0, bytesRead)
            End While
            ' A partial payload left at the deadline is discarded.
            If ms.Length <> dataLengthIncoming Then Return Nothing

            receiveData = ms.ToArray()
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Probes one address: an ICMP ping first, then TCP on clientPort with a "Ping:" message and a
    ''' wait of up to 15 s for the "pong:" reply. The text after the first ";" in that reply is
    ''' taken as the server's name, and then "Verify:" plus pingServerstring is sent. clsNetServer
    ''' answers a Verify message with its own server string, so a match means both sides share that
    ''' string. Any socket error closes the client and is swallowed.
    ''' </summary>
    Private Sub pingAddress(ByVal data As Object)
        Try
            Dim ipString As String = CType(data, String)
            If (My.Computer.Network.Ping(ipString)) Then
                Dim cl As New TcpClient
                Try
                    cl.Connect(IPAddress.Parse(ipString), Me.clientPort)
                    If (cl.Connected) Then
                        Dim buffer As Byte() = ASCII.GetBytes("Ping:")
                        sendData(buffer, 20000, cl.GetStream)
                        Dim t() As String
                        Dim t2 As TimeSpan = Now.TimeOfDay
                        ' Checks every 100 ms for up to 15 s before giving up on this host.
                        While Not cl.GetStream.DataAvailable AndAlso Now.TimeOfDay.Subtract(t2) <= New TimeSpan(0, 0, 15)
                            Thread.Sleep(100)
                        End While
                        If cl.GetStream.DataAvailable Then
                            buffer = receiveData(cl.GetStream, 15000)
                            If ASCII.GetString(buffer).ToLower.Contains("pong:") Then
                                t = ASCII.GetString(buffer).Split(";")
                                buffer = ASCII.GetBytes("Verify:" & pingServerstring)
                                sendData(buffer, 20000, cl.GetStream)
                                buffer = receiveData(cl.GetStream, 15000)
                                If ASCII.GetString(buffer) = pingServerstring Then
                                    ' Locking on the list's Type object serialises the many probe
                                    ' threads that append to addresslist. ServerFound is raised on
                                    ' the probing thread while the lock is held.
                                    SyncLock addresslist.GetType
                                        addresslist.Add(ipString & "|" & t(1))
                                        RaiseEvent ServerFound(ipString & "|" & t(1))
                                    End SyncLock
                                End If
                            End If
                        End If
                        cl.Close()
                    End If
                Catch
                    cl.Close()
                    Application.DoEvents()
                End Try
            End If
        Catch ex As System.Threading.ThreadInterruptedException
            'This was a controlled thread abort
        End Try
    End Sub

    ''' <summary>
    ''' Interrupts the probe threads in reverse order. Each Interrupt has its own Try, so a failure
    ''' on one index does not stop the rest. A thread blocked in Sleep then receives
    ''' ThreadInterruptedException inside pingAddress.
    ''' </summary>
    Public Sub old_stopPings()
        'close all pings...
        For a As Integer = pingThreads.Count To 0 Step -1
            Try
                pingThreads(a).Interrupt()
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' connectToServer clears this so a reconnected client can be disposed again.
    ''' </summary>
    Dim DisposalCompleted As Boolean

    ''' <summary>
    ''' Setting g_bStopped stops the watcher and the receive waits, and the probe threads are
    ''' interrupted. Calls after the first do nothing until connectToServer resets the flag.
    ''' </summary>
    Public Overloads Sub Dispose()
        If Not DisposalCompleted Then
            g_bStopped = True
            old_stopPings()
        End If
        DisposalCompleted = True
    End Sub

    ''' <summary>
    ''' Ignores disposing and forwards to Dispose.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Dispose()
    End Sub

End Class
