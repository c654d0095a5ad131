Imports System.Net

Friend NotInheritable Class ServerConnector
    ''' <summary>
    ''' Returns True only when a request to the decoded address answers with status OK; any
    ''' exception, including a WebException from GetResponse, gives False.
    ''' </summary>
    Public Shared Function IsInternetAvailable() As Boolean
        Dim res As Boolean = False
        Try
            Dim request As HttpWebRequest = WebRequest.Create(StringTable.de(9475715))
            Dim response As HttpWebResponse = request.GetResponse
            request.Abort()
            If (response.StatusCode = HttpStatusCode.OK) Then
                res = True
            End If

        Catch webexc As System.Net.WebException
            res = False
        Catch exc As Exception
            res = False
        End Try
        Return res
    End Function

    Dim _serverFound As Boolean = False


    Public Shared Function ConnectToAvailableServer() As Net.Sockets.NetworkStream
        Dim res As Net.Sockets.NetworkStream = Nothing
        Try
            ' Servers are tried in list order, and the first non-Nothing stream wins; if none
            ' connects, Nothing is returned.
            For Each ci As ConnectionInfo In serverList
                res = ConnectionHelper.makeConnection(ci, False)
                If res IsNot Nothing Then

                    Exit For
                End If

            Next
            If res IsNot Nothing Then
                Return res
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' An exception from any attempt ends the loop, so later servers are not tried, and the
            ' user sees a message.
            MsgBox(StringTable.de(9487365))
            Return Nothing
        End Try

    End Function

    Public Shared Function RequestActivation(ByVal str As String) As Activation.serverResponse
        Dim result As String = String.Empty

        Dim nstr As Net.Sockets.NetworkStream = ConnectToAvailableServer()
        If nstr IsNot Nothing Then



            ' The request is the decoded prefix followed by str, sent and read back over the same
            ' stream using PublicKey.
            JC.Online.sendText(StringTable.de(9476446) & str, nstr, PublicKey)
            Dim received As String = System.Text.Encoding.ASCII.GetString(JC.Online.receiveBytes(nstr, PublicKey))
            ' Moves the registration progress bar one step, never past its maximum.
            If RegBox.ProgressBar1.Value < RegBox.ProgressBar1.Maximum Then RegBox.ProgressBar1.Value += 1
            result = Activation.getAction(received)

            Dim ret As Activation.serverResponse = Activation.ProcessReturn(received, result, nstr)

            Return ret
        Else
            Return Activation.serverResponse.ServerNotFound
        End If


    End Function
End Class
