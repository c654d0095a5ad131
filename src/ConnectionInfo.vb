''' <summary>
''' The host and port of one server that ConnectionHelper connects to.
''' </summary>
Public Class ConnectionInfo
    Public host As String
    Public port As Integer

    Public Sub New(ByVal host As String, ByVal port As Integer)
        Me.host = host
        Me.port = port
    End Sub
End Class
