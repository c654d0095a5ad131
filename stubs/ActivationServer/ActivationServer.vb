' Stand-in for the activation (licence) server that these machines lack. It listens on 127.0.0.1
' at the port given, speaks the library's framing and shared key (JC.Online), answers one request
' per connection and always refuses: nothing it replies activates a product.
' Usage: ActivationServer.exe port "key;iv"
Imports System.Net
Imports System.Net.Sockets
Imports CoreClasses.JC

Module ActivationServer
    Sub Main(ByVal args() As String)
        Dim key As String = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Activation server stand-in on 127.0.0.1:" & args(0) & ", refusing every request")
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Dim stream As NetworkStream = client.GetStream
                    Dim request As String = Online.receiveText(stream, key)
                    Dim reply As String = Refusal(request)
                    Online.sendBytes(Text.Encoding.ASCII.GetBytes(reply), stream, key)
                    Console.WriteLine(Left(request, 4) & " -> " & reply)
                Catch ex As Exception
                    Console.WriteLine("Request failed: " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Function Refusal(ByVal request As String) As String
        If request.StartsWith("SER=") Then Return "invalidserial"
        If request.StartsWith("ACT=") Then Return "previoustrialfound"
        Return "disabled"
    End Function
End Module
