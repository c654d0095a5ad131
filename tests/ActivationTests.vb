Imports System.Net.NetworkInformation

''' <summary>The licence check at start-up, its key file, the machine fingerprint, the server protocol and the log.</summary>
Public Class ActivationTests

    ''' <summary>
    ''' This returns a UI step that runs only while a modal dialog shows. It records whether RegBox
    ''' was visible and then closes it, so the check that opened it can return.
    ''' </summary>
    Private Function CloseRegBox(ByVal shown As List(Of Boolean)) As Action
        Return Sub()
                   shown.Add([Global].RegBox.Visible)
                   [Global].RegBox.Close()
               End Sub
    End Function

    <Fact>
    Public Sub CheckWithoutKeyFileOpensRegistrationAndRefuses()
        ' The loopback server refuses everything, so with no key file the check must end refused,
        ' after one registration dialog and no message box.
        UseStandInServer()
        Dim shown As New List(Of Boolean)
        Using ui As New UI(CloseRegBox(shown))
            Assert.False(Activation.checkActivation("CoreClassesTest", 1001, 1002, "https://www.example.com/buy", Nothing))
            Assert.Empty(ui.Messages)
        End Using
        Assert.Equal({True}, shown)
    End Sub

    <Fact>
    Public Sub UnreadableKeyFileCountsAsMissing()
        UseStandInServer()
        Dim act As Activation = NewActivation()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(act.KeyFileLocation))
        ' The file holds Base64 that decodes but is no readable key file, and the loader is
        ' expected to treat it as missing, so Global.KeyFile stays Nothing.
        IO.File.WriteAllText(act.KeyFileLocation, Convert.ToBase64String(New Byte(47) {}))
        Dim shown As New List(Of Boolean)
        Using ui As New UI(CloseRegBox(shown))
            Assert.False(act.Activated())
        End Using
        Assert.Equal({True}, shown)
        Assert.Null([Global].KeyFile)
    End Sub

    <Fact>
    Public Sub ExpiredTrialIsDisabledAndAsksForRegistration()
        UseStandInServer()
        Dim act As Activation = NewActivation()
        ' The trial started 40 days ago, which is past the 30-day limit that KeyFileRules pins
        ' down.
        Assert.True(Activation.WriteKeyFile(TrialKey(Today.AddDays(-40))))
        Dim written As String = IO.File.ReadAllText(act.KeyFileLocation)
        ' The serial must not appear as plain text in the written file.
        Assert.DoesNotContain("TRIAL-1", written)
        Dim shown As New List(Of Boolean)
        Using ui As New UI(CloseRegBox(shown))
            Assert.False(act.Activated())
            ' Two boxes are expected, in this order: first the inactive trial, then the missing
            ' activation.
            Assert.StartsWith("Your trial period for CoreClassesTest is not active", ui.Messages(0))
            Assert.StartsWith("CoreClassesTest has not been activated.", ui.Messages(1))
        End Using
        Assert.Equal({True}, shown)
        Dim reloaded As KeyFileType = LoadKeyFile()
        Assert.Equal("trialexpired", reloaded.ErrorType)
        Assert.True(reloaded.ActivationProblem)
        ' The start date is read back as the UTC date of the local midnight; in UTC+2, midnight on
        ' the 12th becomes 22:00 on the 11th, so the 11th is expected.
        Assert.Equal(Today.AddDays(-40).ToUniversalTime.Date, reloaded.trialStartdate)
    End Sub

    <Fact>
    Public Sub TimeTravellerIsCheckedWithTheServerAndDisabled()
        UseStandInServer()
        Dim act As Activation = NewActivation()
        Dim key As KeyFileType = TrialKey(Today.AddDays(-3))
        key.ErrorType = "trial expired"
        ' A last run 5 days ahead makes isTimeTraveler true, so the check asks the server.
        key.LastRunDate = Today.AddDays(5)
        Activation.WriteKeyFile(key)
        Assert.True(LoadKeyFile().isTimeTraveler)
        Dim shown As New List(Of Boolean)
        Using ui As New UI(CloseRegBox(shown))
            Assert.False(act.Activated())
            Assert.StartsWith("Your trial period", ui.Messages(0))
        End Using
        Assert.Equal({True}, shown)
        ' The server's refusal, "disabled" for any request not starting with SER= or ACT=, reaches
        ' RegBox's error text, but the stored ErrorType is left as it was.
        Assert.Equal("trial expired", LoadKeyFile().ErrorType)
        Assert.StartsWith("The current serial code or activation code has been disabled", [Global].RegBox.txterror.Text)
    End Sub

    <Fact>
    Public Sub FullKeyFromOtherHardwareAsksTheServerAgain()
        UseStandInServer()
        Dim act As Activation = NewActivation()
        ' This MAC belongs to no real machine, so a full key counts as coming from other hardware,
        ' and the server's "disabled" is written into the key file.
        Activation.WriteKeyFile(New KeyFileType With {.Serial = "FULL-1", .MACaddresses = {"02:00:00:00:00:01"},
            .ActivationCode = "code", .ErrorType = "no error", .istrial = False})
        Using ui As New UI()
            Assert.False(act.Activated())
        End Using
        Assert.Equal("disabled", LoadKeyFile().ErrorType)
        Assert.False([Global].RegBox.Option1.Enabled)
    End Sub

    <Fact>
    Public Sub KeyFileRules()
        ' The boundary is 30 days including time of day: started one minute short of 30 days ago
        ' is not expired, and one minute over is expired.
        Dim key As KeyFileType = TrialKey(Now.AddDays(-30).AddMinutes(1))
        Assert.False(key.Expired)
        key.trialStartdate = Now.AddDays(-30).AddMinutes(-1)
        Assert.True(key.Expired)

        Assert.False(key.isTimeTraveler)
        ' TrialKey sets LastRunDate to today, which is not time travel, but tomorrow is.
        key.LastRunDate = Today.AddDays(1)
        Assert.True(key.isTimeTraveler)

        [Global].ActivationInfo = New ActInfo
        Assert.True(key.hasHardwareChanged)
        key.MACaddresses = [Global].ActivationInfo.MacAddresses
        ' Copying this machine's MACs from a fresh ActInfo is still expected to count as changed
        ' hardware.
        Assert.True(key.hasHardwareChanged)
    End Sub

    <Fact>
    Public Sub FingerprintHoldsThisMachine()
        Dim act As Activation
        Using ui As New UI()
            act = NewActivation()
            ' Building an Activation must show no message box.
            Assert.Empty(ui.Messages)
        End Using
        ' This is the first non-loopback interface's MAC in the colon form that the WMI stub also
        ' produces.
        Dim mac As String = BitConverter.ToString(NetworkInterface.GetAllNetworkInterfaces.First(
            Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback).GetPhysicalAddress.GetAddressBytes).Replace("-", ":")
        Assert.Contains(mac, act.WMI.MacAddresses)
        Assert.Equal(IO.File.ReadAllText("/etc/machine-id").Trim, act.WMI.UID)
        Assert.Contains(act.WMI.OS, IO.File.ReadAllText("/etc/os-release"))
        Assert.NotEqual("", Activation.VolumeSerialNumber("/"))
        Assert.EndsWith("_" & Activation.VolumeSerialNumber("/"), act.WMI.HDD)
    End Sub

    <Fact>
    Public Sub RequestGoesToTheFirstServerThatAnswers()
        UseStandInServer()
        NewActivation()
        Using ui As New UI()
            ' Nothing listens on a fresh FreePort, so that connection fails and the request falls
            ' through to the server now second in the list.
            [Global].serverList.Insert(0, New ConnectionInfo("127.0.0.1", FreePort()))
            Assert.Equal(Activation.serverResponse.KeyDisabled, ServerConnector.RequestActivation("checktrial:x"))

            [Global].serverList.RemoveAt(1)
            Dim watch As Stopwatch = Stopwatch.StartNew
            ' With only the dead port left, the result is ServerNotFound in under 5 seconds, and
            ' no internet is reported.
            Assert.Equal(Activation.serverResponse.ServerNotFound, ServerConnector.RequestActivation("checktrial:x"))
            Assert.True(watch.Elapsed.TotalSeconds < 5)
            Assert.False(ServerConnector.IsInternetAvailable)
        End Using
    End Sub

    <Fact>
    Public Sub ProtocolStrings()
        NewActivation()
        ' getAction returns the text before the first double quote, or the whole text when there
        ' is none.
        Assert.Equal("validkey", Activation.getAction("validkey" & Chr(34) & "code" & Chr(34) & "True"))
        Assert.Equal("disabled", Activation.getAction("disabled"))
        ' The fields are split on double quotes: 16 of them, led by "validreg:" plus UID, then the
        ' serial and the product number, with the action at index 8 and the last argument at index
        ' 14.
        Dim fields() As String = Activation.ReturnNewActString("SERIAL", "upgrade", "1002", 7).Split(Chr(34))
        Assert.Equal(16, fields.Length)
        Assert.Equal({"validreg:" & [Global].ActivationInfo.UID, "SERIAL", "1002"}, fields.Take(3))
        Assert.Equal({"upgrade", "7"}, {fields(8), fields(14)})
    End Sub

    <Fact>
    Public Sub ServerRepliesAreHandled()
        NewActivation()
        Using ui As New UI()
            ' An invalid serial writes its message to txterror, disables Option1 and sets
            ' RestrictClose.
            Assert.Equal(Activation.serverResponse.InvalidSerial, Activation.ProcessReturn("invalidserial", "invalidserial", Nothing))
            Assert.Equal("Invalid serial code.", [Global].RegBox.txterror.Text)
            Assert.False([Global].RegBox.Option1.Enabled)
            Assert.True([Global].RegBox.RestrictClose)

            Assert.Equal(Activation.serverResponse.PreviousTrialFound, Activation.ProcessReturn("previoustrialfound", "previoustrialfound", Nothing))
            Assert.True([Global].RegBox.Option2.Checked)
            Assert.StartsWith("A Previous trial period", [Global].RegBox.txterror.Text)

            ' The second argument is the action already taken from the reply, so extra text after
            ' it does not change the result.
            Assert.Equal(Activation.serverResponse.ValidKey, Activation.ProcessReturn("validkeyfile" & Chr(34) & "x", "validkeyfile", Nothing))
            Assert.Equal(Activation.serverResponse.UnknownError, Activation.ProcessReturn("what", "what", Nothing))
            ' The error box for the unknown reply is only answered once Pump lets the timers run.
            ui.Pump()
            Assert.Equal({"Sorry. There was a problem with connecting to the server. Please try again later."}, ui.Messages)

            ' TrialExpired needs a loaded KeyFile in order to record its ErrorType.
            [Global].KeyFile = TrialKey(Today)
            Assert.Equal(Activation.serverResponse.TrialExpired, Activation.ProcessReturn("trialexpired", "trialexpired", Nothing))
            Assert.Equal("trialexpired", [Global].KeyFile.ErrorType)
            Assert.False([Global].RegBox.Option1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ErrLogWritesTheActivationLog()
        NewActivation()
        Assert.True([Global].ErrLog("written by a test", "ErrLogTest"))
        Dim logFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Activation", "Logs", "Activation.log")
        ' FileShare.ReadWrite lets the read succeed while the log is still held open for writing.
        Using reader As New IO.StreamReader(New IO.FileStream(logFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            Dim text As String = reader.ReadToEnd
            Assert.Contains(" - Activation.Start - Activation log started", text)
            Assert.Contains(" - ErrLogTest - written by a test", text)
        End Using
        ' With LogAvailable False, ErrLog writes nothing and returns False.
        [Global].LogAvailable = False
        Assert.False([Global].ErrLog("not written", "ErrLogTest"))
    End Sub
End Class
