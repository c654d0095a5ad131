Imports System.IO
Imports System.Net
Imports System.Windows.Forms
''' <summary>
''' Construction starts a background thread that waits about ten seconds, fetches name=value update
''' data from UpdateURL and calls the update-available callback when the published version
''' qualifies. PerformUpdate then downloads the installer asynchronously to localPath and reports
''' progress through a delegate. On success it runs the completion delegate, which by default
''' launches the installer and exits the application.
''' </summary>
Public Class stxUpdater
    Implements IDisposable
    ''' <summary>
    ''' Set by Dispose; checked after the wait so a disposed updater skips the network check.
    ''' </summary>
    Private isDisposing As Boolean = False
    Public UpdateURL As String = "http://updates.example"
    Public myVersion As Integer
    Public localPath As String
    Private commandLineParameters As String
    Private updateThread As System.Threading.Thread
    Private disposed As Boolean
    ''' <summary>
    ''' Only shortens the initial wait; a check already under way is not stopped.
    ''' </summary>
    Private cancelThread As Boolean = False
    Delegate Sub UpdateAvailableSub()
    ''' <summary>
    ''' Called on updateThread, not the UI thread.
    ''' </summary>
    Dim UpdateAvail As UpdateAvailableSub
    Dim DownloadMsgBoxText As String
    Public updateInfo As UpdateInformation
    ''' <summary>
    ''' Kept for WbFileCompleted, which reports failure after PerformUpdate has returned.
    ''' </summary>
    Private failedMessage As String = String.Empty

    Delegate Sub ProgressDelegate(ByVal text As String, ByVal progress As Double)
    Delegate Sub CompletedDelegate()

    Private WbProgressDelegate As ProgressDelegate
    Private completeDelegate As CompletedDelegate

    ''' <summary>
    ''' version -1 marks a failed or empty fetch; names missing from the response keep their
    ''' defaults (0, False, Nothing).
    ''' </summary>
    Public Structure UpdateInformation
        Public version As Integer
        Public forced As Boolean
        Public updateURL As String
        Public news As String
        Public newsVersion As Integer
        Public changeLog As String
    End Structure

    ''' <summary>
    ''' Passing no callback selects DefaultUpdateAvailable; the message text is set after the thread
    ''' starts, and the thread's initial wait comes before that text is read.
    ''' </summary>
    Public Sub New(ByVal _UpdateURL As String, ByVal _myVersion As Integer, ByVal _localPath As String, ByVal _DownloadMsgBoxText As String, Optional ByVal _commandLineParameters As String = "/SILENT")
        Me.New(_UpdateURL, _myVersion, _localPath, CType(Nothing, UpdateAvailableSub), _commandLineParameters)
        DownloadMsgBoxText = _DownloadMsgBoxText
    End Sub
    ''' <summary>
    ''' Exceptions are passed to ErrLog instead of being thrown.
    ''' </summary>
    Public Sub New(ByVal _UpdateURL As String, ByVal _myVersion As Integer, ByVal _localPath As String, ByVal _UpdateAvail As UpdateAvailableSub, Optional ByVal _commandLineParameters As String = "/SILENT")
        Try
            Me.localPath = _localPath
            Me.myVersion = _myVersion
            Me.UpdateURL = _UpdateURL

            If _UpdateAvail Is Nothing Then
                UpdateAvail = New UpdateAvailableSub(AddressOf DefaultUpdateAvailable)
            Else
                UpdateAvail = _UpdateAvail
            End If

            Me.commandLineParameters = _commandLineParameters

            updateThread = New System.Threading.Thread(AddressOf checkForUpdates)
            ' Background, so this thread does not keep the process alive at exit.
            updateThread.IsBackground = True
            updateThread.Name = "updateThread"
            updateThread.Start()
        Catch ex As Exception
            ErrLog("Error initializing stxUpdater: " & ex.Message, "InitSTXUpdate")
        End Try
    End Sub
    Private Sub checkForUpdates()
        Try
            'initialize timer
            Dim startTime As DateTime = Now
            'while not cancelthread
            While (Now.Subtract(startTime) < New TimeSpan(0, 0, 10) And Not cancelThread)
                'pause 1 second
                Threading.Thread.Sleep(1000)
            End While

            If isDisposing Then
                Exit Sub
            End If

            updateInfo = getUpdateInfo(myVersion, UpdateURL)
            If (updateInfo.version <> -1) Then
                ' Forced fires on any difference, even a lower version; otherwise only a higher
                ' one fires. With myVersion 5: published 4 forced fires, 4 unforced does not, 6
                ' fires.
                If ((updateInfo.forced And updateInfo.version <> myVersion) Or updateInfo.version > myVersion) Then
                    UpdateAvail()
                End If
            End If
        Catch ex As Exception
            ErrLog("Error 7223: " & ex.Message, "check4Updates runsub")
        End Try
    End Sub

    Public Sub DefaultUpdateAvailable()
        ' Runs on updateThread, because checkForUpdates calls it there.
        Dim answer As MsgBoxResult = MsgBox(DownloadMsgBoxText, MsgBoxStyle.YesNo, "Update Available")
        If answer = MsgBoxResult.Yes Then
            ' Nothing for both delegates selects the progress form and RunDownloadedUpdate.
            PerformUpdate("An update is available, but the download failed; try again later.", Nothing, Nothing)
        End If
    End Sub

    Public Sub PerformUpdate(ByVal _failedMessage As String, ByVal progressDelegate As ProgressDelegate, ByVal completeDelegate As CompletedDelegate)
        Dim frmUpdateProgress As frmUpdateProgress = Nothing
        failedMessage = _failedMessage

        ' The form's message loop is entered below only if the download started.
        If progressDelegate Is Nothing Then
            frmUpdateProgress = New frmUpdateProgress(Me)
            progressDelegate = AddressOf frmUpdateProgress.updateProgressBar
        End If
        If completeDelegate Is Nothing Then
            completeDelegate = AddressOf RunDownloadedUpdate
        End If
        ' Nothing means DownloadFile threw before downloading; otherwise Application.Run blocks
        ' this thread, running the form until it closes.
        If DownloadFile(updateInfo.updateURL, localPath, progressDelegate, completeDelegate) Is Nothing Then
            MsgBox(failedMessage, , "Update Info")
        ElseIf frmUpdateProgress IsNot Nothing Then
            Application.Run(frmUpdateProgress)
        End If
    End Sub

    ''' <summary>
    ''' Expects lines of name=value split on CR, with a following LF trimmed; names match
    ''' case-insensitively, unknown names are ignored. "newVersion=12" then "forced=true" gives
    ''' version 12, forced True. A bad number or boolean throws and the result becomes version -1; a
    ''' response without newversion leaves version 0.
    ''' </summary>
    Public Shared Function getUpdateInfo(ByVal curVersion As Integer, ByVal updateURL As String) As UpdateInformation
        Dim updateInfoS As String
        Dim namevalue() As String
        Dim name As String

        Dim updateInfo As UpdateInformation

        Try
            updateInfoS = GetTextFromURL(updateURL)
            If (updateInfoS <> String.Empty) Then
                ' Removes every occurrence of this text before splitting.
                updateInfoS = updateInfoS.Replace("« prv", String.Empty)

                For Each part As String In updateInfoS.Split(vbCr)
                    ' Only the first "=" splits, so values may contain "="; a known name with no
                    ' "=" throws on namevalue(1), giving version -1.
                    namevalue = part.TrimStart(vbLf).Split({"="c}, 2)
                    name = namevalue(0).ToLower

                    If (name = "newversion") Then
                        updateInfo.version = CInt(namevalue(1))
                    ElseIf (name = "forced") Then
                        updateInfo.forced = Convert.ToBoolean(namevalue(1))
                    ElseIf (name = "updateurl") Then
                        updateInfo.updateURL = namevalue(1)
                    ElseIf (name = "changelog") Then
                        updateInfo.changeLog = namevalue(1)
                    ElseIf (name = "news") Then
                        updateInfo.news = namevalue(1)
                    ElseIf (name = "newsversion") Then
                        updateInfo.newsVersion = CInt(namevalue(1))
                    End If
                Next

                Return updateInfo

            End If
        Catch
            updateInfo.version = -1

            Return updateInfo
        End Try

        'default update info
        updateInfo.version = -1

        Return updateInfo
    End Function

    ''' <summary>
    ''' Returns the whole response body, or an empty string on any error, including an HTTP error
    ''' status.
    ''' </summary>
    Private Shared Function GetTextFromURL(ByVal url As String) As String
        Dim response As String = String.Empty
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            Dim resp As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
            Using sr As New StreamReader(resp.GetResponseStream())
                response = sr.ReadToEnd()
            End Using
            Return response
        Catch
        End Try

        Return response
    End Function

    Public Function GetTimeRemaining(ByVal percent As Double) As TimeSpan
        ' Elapsed 20 s at percent 0.25 gives 20 / 0.25 * 0.75 = 60 s; percent is a fraction, and
        ' at 0 CInt gets infinity and throws.
        Dim span As TimeSpan = (Date.Now - timeDownloadStarted)
        Dim remaining As New TimeSpan(0, 0, CInt(((span.TotalSeconds / percent) * (1 - percent))))

        Return remaining
    End Function

    ''' <summary>
    ''' Set by DownloadFile when a download starts.
    ''' </summary>
    Dim timeDownloadStarted As Date

    ''' <summary>
    ''' Returns the WebClient once the asynchronous download is under way, or Nothing if setup
    ''' throws. The file is written to localPath; dest only decides which folder is created.
    ''' </summary>
    Public Function DownloadFile(ByVal url As String, ByVal dest As String, ByVal progressDelegate As ProgressDelegate, ByVal completeDelegate As CompletedDelegate) As WebClient

        Try
            makePath(Path.GetDirectoryName(dest))

            timeDownloadStarted = Date.Now

            ' Stored for the event handlers, which run after this method returns; a later call
            ' replaces them.
            Me.WbProgressDelegate = progressDelegate
            Me.completeDelegate = completeDelegate

            Dim webClient As New WebClient
            AddHandler webClient.DownloadProgressChanged, AddressOf WbProgressChanged
            AddHandler webClient.DownloadFileCompleted, AddressOf WbFileCompleted
            webClient.DownloadFileAsync(New Uri(url), localPath)

            progressDelegate.Invoke("Download Starting", 0.0)
            Return webClient
        Catch
            Return Nothing
        End Try
    End Function

    Private Sub WbProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Dim received As Double = e.BytesReceived
        Dim total As Double = e.TotalBytesToReceive
        ' 512 of 2048 bytes gives "Downloading 25%" and 0.25; with an unknown length
        ' TotalBytesToReceive is -1 and the value is negative.
        Dim percent As Double = received / total * 100

        WbProgressDelegate.Invoke("Downloading " + Math.Truncate(percent).ToString + "%", percent / 100)
    End Sub

    Private Sub WbFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Reported before the error check, so the display reads complete even on failure.
        WbProgressDelegate.Invoke("Download Complete", 1)

        ' Needs no error, no cancellation and the file present; otherwise the message stored by
        ' PerformUpdate is shown.
        If e.Error Is Nothing AndAlso Not e.Cancelled AndAlso IO.File.Exists(localPath) Then
            completeDelegate.Invoke()
        Else
            MsgBox(failedMessage, , "Update Info")
        End If

    End Sub

    Public Sub RunDownloadedUpdate()
        ' Launches the download with the stored parameters, "/SILENT" by default, then closes this
        ' application's forms and message loops.
        Process.Start(localPath, commandLineParameters)
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Creates each backslash-separated prefix in turn: "C:\a\b" creates "C:\", then "C:\a\", then
    ''' "C:\a\b", skipping existing ones. An empty path reaches CreateDirectory as an empty string,
    ''' which throws, so DownloadFile returns Nothing.
    ''' </summary>
    Private Shared Sub makePath(ByVal path As String)
        Dim more As Boolean = True
        Dim currentPath As String = String.Empty

        While more
            more = False
            If (InStr(path, "\") > 0) Then
                'if there is a folder
                'create the main path from that folder
                more = True
                currentPath = currentPath & path.Substring(0, InStr(path, "\"))
                path = path.Substring(InStr(path, "\"))
                If (Not Directory.Exists(currentPath)) Then
                    Directory.CreateDirectory(currentPath)
                End If
            Else
                'bundle all the "no folder"s into one path
                currentPath = currentPath & path
                If (Not Directory.Exists(currentPath)) Then
                    Directory.CreateDirectory(currentPath)
                End If
            End If
        End While
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call acts; it makes the thread skip its check and end the wait early but
        ' does not join it.
        If (Not Me.disposed) Then
            If (disposing) Then
                isDisposing = True
                Application.DoEvents()
                If updateThread.IsAlive Then
                    cancelThread = True
                End If
                'free other state (managed objects).
            End If
        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Managed cleanup first, then finalization is suppressed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
