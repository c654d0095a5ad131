Imports System.ServiceProcess
''' <summary>
''' Wraps ServiceController calls for starting a service and checking by name whether one is
''' installed.
''' </summary>
Public Class ServiceControl
    ''' <summary>
    ''' Resumes a paused service or starts any other non-running one, then waits up to 30 seconds
    ''' for Running; any exception, such as an unknown name or the wait timing out, returns False.
    ''' </summary>
    Public Function StartService(ByVal strSvcname As String) As Boolean
        Dim sc As New ServiceController(strSvcname)
        Try
            If sc.Status.Equals(ServiceControllerStatus.Paused) Then
                sc.Continue()
                sc.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 0, 30))
            Else
                ' A service already running skips Start, so the wait returns at once.
                If Not sc.Status.Equals(ServiceControllerStatus.Running) Then sc.Start()
                sc.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 0, 30))
            End If
            Return True
        Catch
            Return False
        Finally
            ' Runs on every path, including both returns.
            sc.Close()
        End Try
    End Function
    Public Function ServiceIsInstalled(ByVal ServiceName As String) As Boolean

        ' get list of Windows services
        Dim services() As ServiceController = ServiceController.GetServices()

        ' try to find service name
        Dim Result As Boolean = False
        For Each ser As ServiceController In services
            ' Compares each service's display name, so a short service name that differs from its
            ' display name is reported as not installed.
            If ser.DisplayName = ServiceName Then
                Result = True
                Exit For
            End If
        Next

        Return Result

    End Function
End Class
