''' <summary>
''' The host program's part for the service tests: mono-service runs this Main, which hands
''' ServiceBase a ServiceStarter wrapping a service that writes "start" and "stop" to a file.
''' </summary>
Module ServiceHost
    Sub Main(ByVal args() As String)
        ' args(0) is the marker path that the test puts on the mono-service command line.
        ServiceBase.Run(New ServiceStarter(New MarkerService(args(0)), "CoreClassesTest"))
    End Sub

    ''' <summary>
    ''' Start appends "start " with a trailing space and Stop appends "stop", so one full run leaves
    ''' exactly "start stop".
    ''' </summary>
    Private Class MarkerService
        Implements VelreniaServiceInterface
        Private ReadOnly marker As String

        Public Sub New(ByVal marker As String)
            Me.marker = marker
        End Sub

        Public Sub Start() Implements VelreniaServiceInterface.Start
            IO.File.AppendAllText(marker, "start ")
        End Sub

        Public Sub [Stop]() Implements VelreniaServiceInterface.Stop
            IO.File.AppendAllText(marker, "stop")
        End Sub
    End Class
End Module

''' <summary>Windows-service hosting: ServiceStarter, ProjectInstaller and ServiceControl, under Mono's own tools.</summary>
Public Class ServiceTests

    Private Function Run(ByVal program As String, ByVal arguments As String) As Process
        ' Redirecting output requires UseShellExecute False; the working directory is set so the
        ' relative "CoreClasses.dll" resolves.
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True,
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Return Process.Start(info)
    End Function

    <Fact>
    Public Sub ServiceStarterStartsAndStopsTheServiceItWraps()
        Dim folder As String = TempFolder()
        Dim marker As String = IO.Path.Combine(folder, "marker.txt")
        Dim lockFile As String = IO.Path.Combine(folder, "service.lock")
        ' The -l lock file receives the service process id, which is read back below for kill.
        Run("mono-service", "-l:" & lockFile & " " & GetType(ServiceTests).Assembly.Location & " " & marker).WaitForExit()
        Assert.Equal("start", WhenWritten(marker))
        ' SIGTERM makes mono-service stop the service; the sleep gives Stop time to append before
        ' the file is read.
        Run("kill", "-TERM " & IO.File.ReadAllText(lockFile).Trim).WaitForExit()
        Threading.Thread.Sleep(1000)
        Assert.Equal("start stop", IO.File.ReadAllText(marker))
    End Sub

    <Fact>
    Public Sub InstallUtilRunsTheProjectInstaller()
        ' installutil.exe is looked for beside the core library's assembly.
        Dim installutil As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Object).Assembly.Location), "installutil.exe")
        ' Each phase pairs an argument prefix with text expected in the output: installing must
        ' reach OnCommitted, and /u must reach OnAfterUninstall.
        For Each phase In {({"", "OnCommitted"}), ({"/u ", "OnAfterUninstall"})}
            Dim tool As Process = Run("mono", installutil & " " & phase(0) & "CoreClasses.dll")
            ' Output is read to the end before waiting, so a full pipe cannot block the tool.
            Dim output As String = tool.StandardOutput.ReadToEnd
            tool.WaitForExit()
            Assert.Equal(0, tool.ExitCode)
            Assert.Contains(phase(1), output)
        Next
    End Sub

    <Fact>
    Public Sub ServiceControlReachesMonosServiceController()
        ' Mono's ServiceController implements neither Close, which StartService's Finally calls, nor GetServices.
        Assert.Throws(Of NotImplementedException)(Function() New ServiceControl().StartService("CoreClassesTest"))
        Assert.Throws(Of NotImplementedException)(Function() New ServiceControl().ServiceIsInstalled("CoreClassesTest"))
    End Sub
End Class
