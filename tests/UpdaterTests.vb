Imports System.Net

''' <summary>stxUpdater and frmUpdateProgress against update info and a download served on localhost.</summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test and disposes it afterwards, so every test gets its
    ''' own listener on its own port.
    ''' </summary>
    Private ReadOnly web As New HttpListener
    Private ReadOnly site As String = "http://localhost:" & FreePort() & "/"
    ' The download is a shell script that writes its arguments beside itself.
    Private ReadOnly setup As String = "#!/bin/sh" & vbLf & "echo ""$@"" > ""$0.ran""" & vbLf

    Public Sub New()
        web.Prefixes.Add(site)
        web.Start()
        ' The background thread serves requests until Stop; after that GetContext throws, the
        ' empty Catch swallows it, and the loop ends because IsListening is false.
        Dim serve As New Threading.Thread(
            Sub()
                While web.IsListening
                    Try
                        Dim context As HttpListenerContext = web.GetContext
                        ' Any path other than the three below gets the script padded with 50000
                        ' '#' characters.
                        Dim body As String = setup & New String("#"c, 50000)
                        ' The update info is key=value lines separated by CR only; /crlf serves
                        ' the same lines with CRLF, and /bad serves a version that is not a
                        ' number.
                        Dim info As String = "newversion=5" & vbCr & "forced=false" & vbCr & "updateurl=" & site & "setup.sh" & vbCr & "changelog=Fixes" & vbCr & "news=Hello" & vbCr & "newsversion=2"
                        If context.Request.Url.AbsolutePath = "/info" Then
                            body = info
                        ElseIf context.Request.Url.AbsolutePath = "/crlf" Then
                            body = info.Replace(vbCr, vbCrLf)
                        ElseIf context.Request.Url.AbsolutePath = "/bad" Then
                            body = "newversion=soon"
                        End If
                        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(body)
                        context.Response.ContentLength64 = bytes.Length
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        context.Response.Close()
                    Catch
                    End Try
                End While
            End Sub)
        serve.IsBackground = True
        serve.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        web.Stop()
    End Sub

    <Fact>
    Public Sub UpdateInfoIsRead()
        ' Both line endings must parse to the same six fields.
        For Each lines As String In {"info", "crlf"}
            Dim info As stxUpdater.UpdateInformation = stxUpdater.getUpdateInfo(1, site & lines)
            Assert.Equal({"5", "False", site & "setup.sh", "Fixes", "Hello", "2"},
                         {CStr(info.version), CStr(info.forced), info.updateURL, info.changeLog, info.news, CStr(info.newsVersion)})
        Next
        ' A version that is not a number, and a port where nothing listens, both give version -1.
        Assert.Equal(-1, stxUpdater.getUpdateInfo(1, site & "bad").version)
        Assert.Equal(-1, stxUpdater.getUpdateInfo(1, "http://localhost:" & FreePort() & "/info").version)
    End Sub

    <Fact>
    Public Sub NewerVersionIsOfferedDownloadedAndRun()
        Dim localPath As String = IO.Path.Combine(TempFolder(), "updates", "setup.sh")
        Dim offered As Boolean, completed As Boolean
        Dim progress As New Concurrent.ConcurrentQueue(Of String)
        ' The local version 4 is below the offered 5, so the offer callback fires.
        Dim updater As New stxUpdater(site & "info", 4, localPath, Sub() offered = True)
        WaitFor(Function() offered)

        ' Progress arrives as text and percent; it begins with "Download Starting@0" and ends with
        ' "Download Complete@1".
        updater.PerformUpdate("failed", Sub(text, percent) progress.Enqueue(text & "@" & percent), Sub() completed = True)
        WaitFor(Function() completed)
        Assert.Equal("Download Starting@0", progress.First)
        Assert.Contains(progress, Function(p) p.StartsWith("Downloading "))
        Assert.Equal("Download Complete@1", progress.Last)
        Assert.StartsWith(setup, IO.File.ReadAllText(localPath))

        ' The script is made executable; RunDownloadedUpdate must start it with "/SILENT".
        Process.Start("chmod", "+x " & localPath).WaitForExit()
        updater.RunDownloadedUpdate()
        Assert.Equal("/SILENT", WhenWritten(localPath & ".ran"))

        ' A failed download runs nothing, not even the file already there, and says so.
        updater.updateInfo.updateURL = "http://localhost:" & FreePort() & "/setup.sh"
        completed = False
        Using ui As New UI()
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
            updater.PerformUpdate("failed", Sub(text, percent) Return, Sub() completed = True)
            ' The wait ends on the failure message or on completion, and completed must stay
            ' False, so a failed download never calls the completion callback.
            WaitFor(Function() ui.Messages.Contains("failed") OrElse completed)
        End Using
        Assert.False(completed)
    End Sub

    <Fact>
    Public Sub DownloadShowsItsProgressForm()
        ' Passing Nothing as the progress callback makes PerformUpdate show frmUpdateProgress; the
        ' completion callback finds that form and reads it on its own thread through BeginInvoke.
        Dim updater As New stxUpdater(site & "info", 5, IO.Path.Combine(TempFolder(), "setup.sh"), Sub() Return)
        updater.updateInfo = stxUpdater.getUpdateInfo(5, site & "info")
        Dim shown As String = Nothing
        updater.PerformUpdate("failed", Nothing,
            Sub()
                Dim progress As frmUpdateProgress = Application.OpenForms.OfType(Of frmUpdateProgress).Single
                progress.BeginInvoke(Sub()
                                         shown = progress.lblProgress.Text & "|" & progress.ProgressBar.Value
                                         progress.Close()
                                     End Sub)
            End Sub)
        ' After the download the form shows zero time remaining and a full bar at 100.
        Assert.Equal("Download Complete... time remaining: 00:00:00|100", shown)
    End Sub
End Class
