Imports System.Net
Imports System.Net.Sockets
Imports System.Text.Encoding
Imports System.Threading

''' <summary>
''' The server side of one client's connection: after start() it reads the client's messages in the
''' background and raises DataArrival with each, in the framing of clsNetServer's sendData and receiveData.
''' </summary>
Public Class clsNetServerConnection
    Public ip As EndPoint
    Public Event DataArrival(ByVal sender As clsNetServerConnection, ByVal message As String)

    Private client As TcpClient
    ''' <summary>
    ''' An instance kept only to call its sendData and receiveData, so that messages both ways use
    ''' the same framing as clsNetServer.
    ''' </summary>
    Private framing As New clsNetServer(0, 0, False, False)
    ''' <summary>
    ''' Set by Dispose and checked once per loop pass in readMessages, so an idle reader notices it
    ''' within about one 10 ms sleep.
    ''' </summary>
    Private stopped As Boolean = False

    Public Sub New(ByVal client As TcpClient, ByVal noDelay As Boolean, ByVal sendBufferSize As Integer, ByVal receiveBufferSize As Integer)
        Me.client = client
        client.NoDelay = noDelay
        client.SendBufferSize = sendBufferSize
        client.ReceiveBufferSize = receiveBufferSize
    End Sub

    Public Sub start()
        Dim reader As New Thread(AddressOf readMessages)
        reader.Name = "Reading a client's messages"
        ' A background thread does not keep the process running once the host's foreground threads
        ' have ended.
        reader.IsBackground = True
        reader.Start()
    End Sub

    Private Sub readMessages()
        ' Any exception, such as a stream call on a client that Dispose has closed, ends the loop
        ' quietly, and no more DataArrival events are raised.
        Try
            Dim stream As NetworkStream = client.GetStream
            While Not stopped
                ' The loop polls DataAvailable instead of blocking in a read, so it can see
                ' stopped between messages.
                If stream.DataAvailable Then
                    Dim data As Byte() = framing.receiveData(stream, 15000)
                    ' A Nothing from receiveData raises no event, and handlers run on this reader
                    ' thread, not on the thread that called start.
                    If data IsNot Nothing Then RaiseEvent DataArrival(Me, ASCII.GetString(data))
                Else
                    Thread.Sleep(10)
                End If
            End While
        Catch
        End Try
    End Sub

    Public Sub sendText(ByVal message As String, ByVal closeStream As Boolean)
        framing.sendData(ASCII.GetBytes(message), 20000, client.GetStream)
        ' Closing after the reply also stops the reader thread through Dispose.
        If closeStream Then Dispose()
    End Sub

    Public Sub Dispose()
        stopped = True
        client.Close()
    End Sub
End Class
