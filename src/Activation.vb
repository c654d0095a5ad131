''' <summary>
''' Checks and maintains a product's activation on this machine, using an encrypted key file and a
''' set of activation servers; everything it shares lives in shared module state (the key file
''' record, its path, the registration form, the splash form and the hardware info), so all
''' instances see the same values. The constructor fills that state and opens a log, and Activated
''' then runs the decision tree. TestKF and LoadKeyfile read the key file, the server is queried
''' through ServerConnector, and ProcessReturn turns a server answer into key-file updates and
''' registration-form state. WriteKeyFile persists every change, encrypted with a key derived from
''' this machine's system volume serial and Windows product ID, so a key file only decrypts where it
''' was written.
''' </summary>
Public Class Activation
    ''' <summary>
    ''' Root folder for this component's logs under the all-users application data folder; it does
    ''' not depend on the product name, unlike the key file path.
    ''' </summary>
    Public ReadOnly appData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Activation"

    ''' <summary>
    ''' Outcomes of a server exchange; ProcessReturn maps text actions from the server onto these,
    ''' and Activated branches on them.
    ''' </summary>
    Public Enum serverResponse
        ActivationOK
        InvalidSerial
        KeyDisabled
        ReactivationNeeded
        PreviousTrialFound
        TrialOk
        TrialExpired
        BadActivation
        UnknownError
        ServerNotFound
        ActivateLimitExceeded
        ValidKey
    End Enum

    ''' <summary>
    ''' Most arguments are copied straight into shared [Global] fields, so constructing a second
    ''' instance overwrites the first instance's settings. The key file path becomes
    ''' CommonApplicationData\&lt;product&gt;\&lt;product&gt;.key unless it is changed later through
    ''' KeyFileLocation.
    ''' </summary>
    Public Sub New(ByVal productName As String, ByVal TrialProductID As Integer, ByVal FullProductID As Integer, _
                   ByVal buyNowURL As String, ByVal theIcon As Icon, Optional ByVal BuyNowText As String = Nothing, _
                   Optional ByVal HelpFile As String = Nothing, Optional ByVal HelpTopic As String = Nothing, _
                   Optional ByVal SplashScreen As Form = Nothing, Optional ByVal displayBuyButton As Boolean = True, _
                   Optional ByVal displayTrial As Boolean = True)
        [Global].productName = productName
        [Global].TrialProductID = TrialProductID
        [Global].FullProductID = FullProductID
        KeyFileLoc = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & productName & "\" & productName & ".key"
        _RegIcon = theIcon
        [Global].BuyURL = buyNowURL
        RegBox = New frmRegister
        [Global].BuyNowText = BuyNowText
        [Global].HelpFile = HelpFile
        [Global].HelpTopic = HelpTopic
        [Global].displayBuyButton = displayBuyButton
        [Global].displayTrial = displayTrial
        ' A splash form is only taken when none is stored yet, so the first non-Nothing splash
        ' given to any instance stays until SplashScreen is set directly.
        If frmSplash Is Nothing Then
            frmSplash = SplashScreen
        End If

        Try
            AppStart = Now
            ActivationInfo = New ActInfo
            If Not IO.Directory.Exists(appData & "\Logs") Then
                MkDir(appData & "\Logs")
            End If
            ' FileMode.Create truncates any previous log, so each construction starts a fresh log.
            ' If the folder or file cannot be made, LogAvailable stays False and logging is
            ' switched off rather than failing the constructor.
            applog = New IO.FileStream(appData & "\Logs\Activation.log", IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            LogAvailable = True
            ErrLog("Activation log started: " & Now.ToString, "Activation.Start")
            ErrLog("Activation log created", "Activation.New")
        Catch ex As Exception
            LogAvailable = False
        End Try

        Try
            ' Adds go through the ServerList property into the shared list, so every construction
            ' appends four more entries. If the shared list is Nothing, Add throws and the failure
            ' is only logged.
            ServerList.Add(New ConnectionInfo("activation1.example", 80))
            ServerList.Add(New ConnectionInfo("activation1.example", 63016))
            ServerList.Add(New ConnectionInfo("activation2.example", 80))
            ServerList.Add(New ConnectionInfo("activation2.example", 63016))
        Catch ex As Exception
            ErrLog("Unable to load the server list: " & ex.Message, "Activation.New")
        End Try
    End Sub

    ''' <summary>
    ''' Convenience entry point: builds an instance with the buy button and trial option left at
    ''' their defaults of True, then runs the whole Activated check. Any exception, including one
    ''' from the constructor, is logged and reported as not activated.
    ''' </summary>
    Public Shared Function checkActivation(ByVal productName As String, ByVal TrialProductID As Integer, _
                                                    ByVal FullProductID As Integer, ByVal buyNowURL As String, _
                                                    ByVal theIcon As Icon, Optional ByVal BuyNowText As String = Nothing, _
                                                    Optional ByVal HelpFile As String = Nothing, _
                                                    Optional ByVal HelpTopic As String = Nothing, _
                                                    Optional ByVal SplashScreen As Form = Nothing) As Boolean
        Try
            Dim activate As New Activation(productName, TrialProductID, FullProductID, buyNowURL, theIcon, BuyNowText, HelpFile, HelpTopic, SplashScreen)

            Return activate.Activated
        Catch ex As Exception
            ErrLog("Exception in checkActivation " & ex.Message & ex.StackTrace, "CheckActivation")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the trial form modelessly and returns at once, unlike the ShowDialog calls inside
    ''' Activated, which block.
    ''' </summary>
    Public Sub showContinueTrial()
        Dim confrm As New TrialForm
        confrm.Show()
    End Sub
    Public Property ServerList() As List(Of ConnectionInfo)
        Get
            Return [Global].serverList
        End Get
        Set(ByVal value As List(Of ConnectionInfo))
            [Global].serverList = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the shared key file directly, so TestKF or another load must have filled it first;
    ''' unlike Serial, this property does not check for Nothing.
    ''' </summary>
    Public ReadOnly Property isTrial() As Boolean
        Get

            Return KeyFile.istrial
        End Get

    End Property


    Public ReadOnly Property Serial() As String
        Get
            If KeyFile IsNot Nothing Then Return KeyFile.Serial
            Return String.Empty
        End Get

    End Property

    Public Property KeyFileLocation() As String
        Get
            Return KeyFileLoc
        End Get
        Set(ByVal value As String)
            KeyFileLoc = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the drive name straight to DriveID.getDriveSerial; the same kind of value is used in
    ''' getAESKey to bind the key file to the system volume.
    ''' </summary>
    Public Shared ReadOnly Property VolumeSerialNumber(ByVal drivename As String) As String
        Get
            Return DriveID.getDriveSerial(drivename)
        End Get
    End Property

    ''' <summary>
    ''' Exposes the shared hardware and OS snapshot made in the constructor; its UID is sent in
    ''' every checktrial request.
    ''' </summary>
    Public ReadOnly Property WMI() As ActInfo
        Get
            Return ActivationInfo
        End Get
    End Property

    Public Property BuyURL() As String
        Get
            Return [Global].BuyURL
        End Get
        Set(ByVal value As String)
            [Global].BuyURL = value
        End Set
    End Property


    Public Property RegIcon() As Icon
        Get
            Return _RegIcon
        End Get
        Set(ByVal value As Icon)
            _RegIcon = value
        End Set
    End Property

    Public Property SplashScreen() As Form
        Get
            Return frmSplash
        End Get
        Set(ByVal value As Form)
            frmSplash = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the splash helpers re-run themselves on the form's own thread through Invoke.
    ''' </summary>
    Private Delegate Sub SplashAction()

    ''' <summary>
    ''' When called from another thread, the call is marshalled to the splash form's UI thread and
    ''' re-entered there, and Invoke blocks until it finishes. Refresh forces a paint so the splash
    ''' shows even while the caller keeps that thread busy.
    ''' </summary>
    Public Shared Sub ShowSplash()
        If frmSplash IsNot Nothing Then
            If frmSplash.InvokeRequired Then
                frmSplash.Invoke(New SplashAction(AddressOf ShowSplash))
                Exit Sub
            End If
            frmSplash.Show()
            frmSplash.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Safe to call repeatedly, which Activated relies on: once the form is closed or disposed,
    ''' later calls do nothing.
    ''' </summary>
    Public Shared Sub CloseSplash()
        If frmSplash IsNot Nothing Then
            If frmSplash.InvokeRequired Then
                frmSplash.Invoke(New SplashAction(AddressOf CloseSplash))
                Exit Sub
            End If
            If frmSplash.IsDisposed = False Then frmSplash.Close()
        End If
    End Sub

    ''' <summary>
    ''' Decision tree over the key file, which returns True when the user may run the product. With
    ''' no valid key file, the registration dialog decides. For a trial file, a clock check, the
    ''' expired flag and an online check follow in that order. For a full file, a hardware-change
    ''' check is followed by an online check. The splash is shown first and closed before any dialog
    ''' appears so it cannot cover the dialog. Any exception falls through to the end and yields
    ''' False.
    ''' </summary>
    Public Function Activated() As Boolean

        ShowSplash()


        Try
            If TestKF() = True Then
                If KeyFile.istrial = True Then
                    ErrLog("KeyFile is a trial file --> Checking if trial is within window period", "Activation.Activated")
                    ' The clock check comes before the expired flag. If it trips, the server gets
                    ' the final say, and only an ActivationOK answer keeps the trial running
                    ' without re-registration.
                    If KeyFile.isTimeTraveler() Then
                        ErrLog("Time travel is true: disabling trial", "Activation.Activated")

                        ' Request layout: the "checktrial:" prefix, then the hardware UID, serial,
                        ' activation code, trial product ID and the UTC trial start date as
                        ' MMddyy, all joined by double-quote characters.
                        Dim serverresult As serverResponse = ServerConnector.RequestActivation("checktrial:" & WMI.UID & Chr(34) & KeyFile.Serial & Chr(34) & KeyFile.ActivationCode & Chr(34) & TrialProductID & Chr(34) & KeyFile.trialStartdate.ToUniversalTime.ToString("MMddyy"))
                        If serverresult <> serverResponse.ActivationOK Then
                            CloseSplash()
                            ErrLog("Trial activation found to be invalid via server with response: " & serverresult.ToString & ". Reset trial activation data in order to reactivate trial)", "Activation.Activated")
                            ' True records ErrorType "trial expired". WriteKeyFile then keeps the
                            ' stored last-run date instead of stamping today's date.
                            DisableTrial(True)
                            ' The registration form is modal; an OK result means registration
                            ' inside it succeeded, so the key file may have been replaced, which
                            ' is why istrial is read again below.
                            Dim boolRegResult As DialogResult = RegBox.ShowDialog()
                            If boolRegResult = Windows.Forms.DialogResult.OK Then
                                CloseSplash()
                                If KeyFile.istrial = True Then
                                    Dim confirm As New TrialForm
                                    confirm.ShowDialog()
                                End If
                                ErrLog("Trial re-acivated", "Activation.Activated")
                                CloseSplash()
                                Return True
                            Else
                                ErrLog("Trial reactivation dialog closed or cancelled", "Activation.Activated")
                                CloseSplash()
                                Return False
                            End If
                        Else
                            ErrLog("Trial activation key Validated online", "Activation.Activated")
                            CloseSplash()
                            If KeyFile.istrial = True Then
                                Dim confirm As New TrialForm
                                confirm.ShowDialog()
                            End If
                            CloseSplash()
                            Return True
                        End If
                    Else
                        ErrLog("Trial activation found to be within trial period", "Activation.Activated")
                        ' The expired flag is the ActivationProblem value in the key file, which
                        ' DisableTrial and HasKeyFileProblem set.
                        If KeyFile.Expired = True Then
                            ErrLog("Trial expired flag found in Keyfile. Asking user to reactivate", "Activation.Activated")
                            CloseSplash()
                            ' False stores ErrorType "trialexpired" without a space, so the next
                            ' WriteKeyFile stamps today's date as the last run.
                            DisableTrial(False)
                            Dim boolRegResult As DialogResult = RegBox.ShowDialog()
                            If boolRegResult = Windows.Forms.DialogResult.OK Then
                                CloseSplash()
                                If KeyFile.istrial = True Then
                                    Dim confirm As New TrialForm
                                    confirm.ShowDialog()
                                End If
                                ErrLog("Trial re-acivated", "Activation.Activated")
                                CloseSplash()
                                Return True
                            Else
                                ErrLog("Trial reactivation dialog closed or cancelled", "Activation.Activated")
                                CloseSplash()
                                Return False
                            End If
                        Else
                            ErrLog("Trial not expired test passed", "Activation.Activated")
                            'Test Internet connection and call server to see if key was disabled
                            If ServerConnector.IsInternetAvailable() = True Then
                                ErrLog("Internet found --> Checking key file status on server", "Activation.Activated")
                                Dim serverresult As serverResponse = ServerConnector.RequestActivation("checktrial:" & WMI.UID & Chr(34) & KeyFile.Serial & Chr(34) & KeyFile.ActivationCode & Chr(34) & TrialProductID & Chr(34) & KeyFile.trialStartdate.ToUniversalTime.ToString("MMddyy"))
                                If serverresult = serverResponse.ActivationOK Then
                                    ErrLog("Test passed: Server has validated trial key file", "Activation.Activated")
                                    CloseSplash()
                                    If KeyFile.istrial = True Then
                                        Dim confirm As New TrialForm
                                        confirm.ShowDialog()
                                    End If
                                    CloseSplash()
                                    Return True
                                ElseIf serverresult = serverResponse.ServerNotFound Then
                                    ErrLog("Keyfile server activation check unable to connect do to server error", "Activation.Activated")
                                    CloseSplash()
                                    Return HandleServerNotFound()

                                Else


                                    'KeyFile was disabled and the user needs to be askef to reactivate the trial
                                    ErrLog("Trial key file NOT validated - Key file was found to be misufing or invalid (Server response: " & serverresult.ToString & ")", "Activation.Activated")
                                    Dim boolRegresult As DialogResult = RegBox.ShowDialog
                                    If boolRegresult = Windows.Forms.DialogResult.OK Then
                                        ErrLog("Trial re-acivated", "Activation.Activated")
                                        CloseSplash()
                                        If KeyFile.istrial = True Then
                                            Dim confirm As New TrialForm
                                            confirm.ShowDialog()
                                        End If
                                        CloseSplash()
                                        Return True
                                    Else
                                        ErrLog("Trial reactivation dialog closed or cancelled", "Activation.Activated")
                                        CloseSplash()
                                        Return False
                                    End If
                                End If
                            Else
                                ' When offline, a trial is also judged by the stored ErrorType: a
                                ' previous "server error" keeps it running, and anything else
                                ' sends the user to registration.
                                ErrLog("No Internet connection: Continue with trial access until next activation loops night", "Activation.Activated")
                                CloseSplash()
                                Return HandleServerNotFound()
                            End If
                        End If
                    End If
                Else

                    ErrLog("KeyFile is NOT a trial file", "Activation.Activated")
                    ' For a full key, a hardware change sends an "upgrade" activation string and
                    ' this branch does not return, so control reaches the final CloseSplash and
                    ' Activated returns False.
                    If KeyFile.hasHardwareChanged Then
                        ErrLog("KeyFile test found hardware has changed since last cativation", "Activation.Activated")
                        HandleHardwareChangeTest()
                    Else
                        ErrLog("Hardware has not changed test passed", "Activation.Activated")
                        If ServerConnector.IsInternetAvailable() = True Then
                            ErrLog("Internet found --> Checking key file status on server", "Activation.Activated")
                            ' Same request as the trial check but with the full product ID and no
                            ' start-date field, so it carries four fields after the prefix.
                            Dim serverresult As serverResponse = ServerConnector.RequestActivation("checktrial:" & WMI.UID & Chr(34) & KeyFile.Serial & Chr(34) & KeyFile.ActivationCode & Chr(34) & FullProductID)
                            ' For a full key, an unreachable server counts as validated, which
                            ' differs from the trial path, where ServerNotFound goes through
                            ' HandleServerNotFound.
                            If serverresult = serverResponse.ActivationOK Or serverresult = serverResponse.ServerNotFound Then
                                ErrLog("Keyfile validated", "Activation.Activated")
                                CloseSplash()
                                Return True
                            Else

                                'the key was disabled
                                ErrLog("Key file key file validated (Server response: " & serverresult.ToString & ")", "Activation.Activated")
                                Dim boolRegResult As DialogResult = RegBox.ShowDialog()
                                If boolRegResult = Windows.Forms.DialogResult.OK Then
                                    ErrLog("Trial re-acivated", "Activation.Activated")
                                    CloseSplash()
                                    If KeyFile.istrial = True Then
                                        Dim confirm As New TrialForm
                                        confirm.ShowDialog()
                                    End If
                                    CloseSplash()
                                    Return True
                                Else

                                    ErrLog("Trial reactivation dialog closed or cancelled", "Activation.Activated")
                                    CloseSplash()
                                    Return False
                                End If

                            End If
                        Else
                            ' For a full key, having no Internet grants access without any check
                            ' of the stored ErrorType.
                            ErrLog("Internet not accessible: Continue with keyfile access until next activation loop", "Activation.Activated")
                            'Continue using key until next check
                            ErrLog("Keyfile validated", "Activation.Activated")

                            CloseSplash()
                            Return True
                        End If
                    End If
                    'KeyFile is a serialfile (Not a trial)
                End If
            Else

                ' Reached when the key file is absent, cannot be decrypted or parsed, or has an
                ' empty serial; see TestKF.
                ErrLog("Activation file NOT Valid or missing", "Activation.Activated")
                CloseSplash()
                ErrLog("Show Registration Window", "Activation.Activated")
                Dim boolRegResult As DialogResult = RegBox.ShowDialog()
                If boolRegResult = Windows.Forms.DialogResult.OK Then
                    If productID = TrialProductID Then
                        Dim confirm As New TrialForm
                        confirm.ShowDialog()
                    End If
                    ErrLog("Registration Completed --> " & productName & " activated", "Activation.Activated")
                    CloseSplash()
                    Return True
                Else

                    ErrLog("Registration window closed", "Activation.Activated")
                    CloseSplash()
                    Return False
                End If
            End If

        Catch ex As Exception
            ErrLog("Error in test procedure: " & ex.ToString, "CHECKACTIVATION")
        End Try

        CloseSplash()
        Return False
    End Function

    ''' <summary>
    ''' Uses the ErrorType string saved in the key file to decide whether an unreachable server
    ''' should block use. A prior "server error", compared case-insensitively, allows use; any other
    ''' stored value is replayed through ProcessReturn and then requires registration.
    ''' </summary>
    Private Shared Function HandleServerNotFound() As Boolean
        If KeyFile.ErrorType.ToLower = "server error" Then
            'Lost internet connection 
            ErrLog("Unable to do server check: last server error was found to be a server error (Connection error)", "HandleServerNotFound")
            If KeyFile.istrial = True Then
                Dim confrim As New TrialForm
                confrim.ShowDialog()
            End If
            Return True
        Else
            'No internet connection and the last server error was NOT disconnection related, so ask user to re-register
            ErrLog("Unable to do server check: There was a previous issue found on the server. Requesting registration again (Last server repose: " & KeyFile.ErrorType.ToString & ")", "HandleServerNotFound")
            ' The stored ErrorType is passed as both data and action, so ProcessReturn picks its
            ' case from it. For example, a stored "disabled" puts the form into error mode with
            ' the disabled message before it is shown, and a value no case matches shows the
            ' generic connection message.
            ProcessReturn(KeyFile.ErrorType, KeyFile.ErrorType, Nothing)
            Dim boolRegresult As DialogResult = RegBox.ShowDialog
            If boolRegresult = Windows.Forms.DialogResult.OK Then
                ErrLog("Trial re-acivated", "HandleServerNotFound")
                If KeyFile.istrial = True Then
                    Dim confirm As New TrialForm
                    confirm.ShowDialog()
                End If
                Return True
            Else
                ErrLog("Trial reactivation dialog closed or cancelled", "HandleServerNotFound")
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Product ID follows the key file's trial flag: TrialProductID for a trial, FullProductID
    ''' otherwise. The server's answer is not examined here.
    ''' </summary>
    Private Shared Sub HandleHardwareChangeTest()
        Dim ProductID As Integer

        If KeyFile.istrial = True Then
            ProductID = TrialProductID
        Else
            ProductID = FullProductID
        End If

        'NEW ACT STRING INCLUDES Version
        Dim strMasterKey As String = ReturnNewActString(KeyFile.Serial, "upgrade", ProductID)

        ServerConnector.RequestActivation(strMasterKey)

    End Sub
    ''' <summary>
    ''' Key material combines the serial of the volume holding the System folder, the Windows
    ''' product ID, and fixed text that includes the product name. A change to any of these makes
    ''' existing key files undecryptable with this key. IVFlag picks the IV rather than the 256-bit
    ''' key, and both come from the same source string.
    ''' </summary>
    Private Shared Function getAESKey(ByVal IVFlag As Boolean) As Byte()
        Dim AESKeySource As String = DriveID.getDriveSerial(IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar))
        AESKeySource &= ActivationInfo.WindowsProductID
        AESKeySource &= "!CoreClasses is the session state library String" & productName & "Used to Encrypt/Decript KeyFile"

        If IVFlag = True Then
            'using overload with salt to only extract the IV
            Return JC.Crypto.generateKeyAES(AESKeySource, JC.Crypto.KeyStrength.IV)
        Else
            Return JC.Crypto.generateKeyAES(AESKeySource, JC.Crypto.KeyStrength.AES_256)
        End If
    End Function
    ''' <summary>
    ''' Fallback derivation that uses the Desktop folder path in place of the Windows product ID.
    ''' LoadKeyfile only tries it when the primary key fails, and WriteKeyFile never uses it, so a
    ''' file read this way is re-saved under the primary key.
    ''' </summary>
    Private Shared Function getAESKeyDesktop(ByVal IVFlag As Boolean) As Byte()
        Dim AESKeySource As String = DriveID.getDriveSerial(IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar))
        AESKeySource &= Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        AESKeySource &= "!CoreClasses is the session state library String" & productName & "Used to Encrypt/Decript KeyFile"

        If IVFlag = True Then
            'using overload with salt to only extract the IV
            Return JC.Crypto.generateKeyAES(AESKeySource, JC.Crypto.KeyStrength.IV)
        Else
            Return JC.Crypto.generateKeyAES(AESKeySource, JC.Crypto.KeyStrength.AES_256)
        End If
    End Function
    ''' <summary>
    ''' Marks the key file as having an activation problem, saves it, and then hides and disables
    ''' the trial option on the registration form before telling the user. Failures are only logged,
    ''' so callers always go on to show the form.
    ''' </summary>
    Private Shared Sub DisableTrial(ByVal TrialExpired As Boolean)
        Try
            KeyFile.ActivationProblem = True
            If TrialExpired = True Then
                KeyFile.ErrorType = "trial expired"
            Else
                KeyFile.ErrorType = "trialexpired"
            End If
            WriteKeyFile(KeyFile)
            RegBox.Option1.Visible = False
            RegBox.Option1.Enabled = False
            RegBox.HasTrialProblem()

            MsgBox("Your trial period for " & productName & " is not active for this computer." & vbCrLf & "Plese register to complete your activation.")
        Catch ex As Exception
            ErrLog("Exception in DisableTrial " & ex.Message, "CoreClasses")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the key file into the shared KeyFile as a side effect, even when the load yields
    ''' Nothing, then accepts it only if the serial is present and non-empty.
    ''' </summary>
    Private Shared Function TestKF() As Boolean
        ErrLog("Begin KeyFile Test =================================", "TESTKF")

        If IO.File.Exists(KeyFileLoc) Then
            ErrLog("KeyFile Found", "TESTKF")
            KeyFile = LoadKeyfile()
            If KeyFile Is Nothing Then
                ErrLog("KeyFile NOT Read", "TESTKF")
                Return False
            Else
                If KeyFile.Serial Is Nothing Then
                    ErrLog("KeyFile-Serial = Nothing", "TESTKF")
                    Return False
                Else
                    If KeyFile.Serial <> String.Empty Then


                        ErrLog("KeyFile Read has Serial --> Keyfile Valid", "TESTKF")

                        Return True
                    Else
                        ErrLog("KeyFile NOT Read", "TESTKF")

                        Return False
                    End If



                End If

            End If
        Else

            ErrLog("KeyFile not created yet", "TESTKF")
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the text before the first double-quote. For example, a reply of validkey, a quote
    ''' and then more fields yields "validkey"; text without a quote comes back whole.
    ''' </summary>
    Public Shared Function getAction(ByVal data As String) As String
        If data.Contains(Chr(34)) Then
            Dim pieces() As String = Split(data, Chr(34))

            Return pieces(0)
        Else
            Return data
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for every failure (missing file, both decryptions failing, wrong field
    ''' count, bad Boolean or date text) instead of throwing, so TestKF can treat each case as "no
    ''' valid key file".
    ''' </summary>
    Private Shared Function LoadKeyfile() As KeyFileType

        Dim BadIV As Boolean = False
        Try
            If IO.File.Exists(KeyFileLoc) = True Then
                Dim strContents As String = My.Computer.FileSystem.ReadAllText(KeyFileLoc)

                Try
                    ErrLog("Trying Windows install DiskSerial Key", "Load KeyFile")
                    ' The primary machine-bound key is tried first. When it throws, the
                    ' desktop-derived key is tried, and when that also throws, Nothing is
                    ' returned.
                    strContents = JC.Crypto.DecryptString(strContents, getAESKey(False), getAESKey(True), Nothing)
                    ErrLog("Decryption complete", "Load KeyFile")
                Catch ex As Exception
                    ErrLog("WindowsKey Failed: Testing Desktop Key", "Load KeyFile")
                    Try
                        strContents = JC.Crypto.DecryptString(strContents, getAESKeyDesktop(False), getAESKeyDesktop(True), Nothing)
                        BadIV = True
                        ErrLog("Desionkey worked", "Load KeyFile")
                    Catch
                        Return Nothing
                    End Try
                End Try

                If strContents.Length < 1 Then
                    Return Nothing
                Else
                    Dim DataArr() As String = Split(strContents, Chr(34))
                    ' Exactly eight quote-separated fields must be present: serial, MAC list
                    ' joined by "*", activation code, error type, problem flag, trial flag, trial
                    ' start date and last-run date. This matches the layout WriteKeyFile produces.
                    If DataArr.Length = 8 Then
                        Dim newKeyFile As New KeyFileType

                        newKeyFile.Serial = DataArr(0)
                        newKeyFile.MACaddresses = DataArr(1).Split("*"c)
                        newKeyFile.ActivationCode = DataArr(2)
                        newKeyFile.ErrorType = DataArr(3)
                        ' Booleans were written with their default string form ("True"/"False"),
                        ' which CBool reads back.
                        newKeyFile.ActivationProblem = CBool(DataArr(4))
                        newKeyFile.istrial = CBool(DataArr(5))
                        ' Dates are six characters, a two-digit month, day and year, parsed with
                        ' the invariant culture so the user's locale does not matter.
                        newKeyFile.trialStartdate = Date.ParseExact(DataArr(6), "MMddyy", Globalization.CultureInfo.InvariantCulture)
                        newKeyFile.LastRunDate = Date.ParseExact(DataArr(7), "MMddyy", Globalization.CultureInfo.InvariantCulture)
                        If BadIV = True Then
                            ErrLog("Resaving with correct IV", "Load KeyFile")
                            ' Rewrites the file under the primary key, so the desktop fallback is
                            ' needed at most once per file. The rewrite uses newKeyFile, which is
                            ' the record being returned.
                            WriteKeyFile(newKeyFile)
                        End If
                        Return newKeyFile
                    Else

                        Return Nothing
                    End If

                End If

            Else

                Return Nothing
            End If
        Catch ex As Exception
            ErrLog(ex.Message, "Load KeyFile")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a "validreg:" message of sixteen double-quote-separated fields from the hardware
    ''' snapshot, with the serial, product ID, the foundout text and CustomerID (-1 when not given)
    ''' in fixed positions. If building it throws, for example because the MAC list is Nothing, a
    ''' short three-field form with only UID, serial and product ID is returned instead.
    ''' </summary>
    Public Shared Function ReturnNewActString(ByRef Serial As String, ByVal foundout As String, ByVal productID As String, Optional ByVal CustomerID As Integer = -1) As String
        Dim returnstring As String
        Try
            returnstring = ("validreg:" & ActivationInfo.UID & Chr(34) & Serial & Chr(34) & _
                productID & Chr(34) & ActivationInfo.OS & Chr(34) & ActivationInfo.RAM & Chr(34) & _
                ActivationInfo.Language & Chr(34) & ActivationInfo.CPU & Chr(34) & _
                ActivationInfo.Video & Chr(34) & foundout & Chr(34) & ActivationInfo.CPUmaxSpeed & Chr(34) & _
                String.Join("*", ActivationInfo.MacAddresses) & Chr(34) & ActivationInfo.HDD & Chr(34) & ActivationInfo.IP & Chr(34) & _
                ActivationInfo.CurrentVersionSTX & Chr(34) & CustomerID & Chr(34) & ActivationInfo.Affiliate)
        Catch ex As Exception
            returnstring = ("validreg:" & ActivationInfo.UID & Chr(34) & Serial & Chr(34) & _
                productID)
        End Try
        Return returnstring
    End Function

    ''' <summary>
    ''' Stops the user from starting another trial by disabling the first option and selecting the
    ''' second, which is the serial-entry choice used in the previoustrialfound case.
    ''' </summary>
    Public Shared Sub DisableNewTrial()
        RegBox.Option1.Enabled = False
        RegBox.Option2.Checked = True

    End Sub
    ''' <summary>
    ''' Writes the eight-field record that LoadKeyfile expects. Field seven is the trial start date
    ''' for trials but today's date for full keys. Field eight is today's date unless ErrorType is
    ''' exactly "trial expired", in which case the stored last-run date is kept. Dates are converted
    ''' to UTC and formatted MMddyy. Returns False instead of throwing on any failure.
    ''' </summary>
    Public Shared Function WriteKeyFile(ByVal myKeyFile As KeyFileType) As Boolean
        Try
            Dim FileString As String = String.Empty
            Try
                If myKeyFile.istrial = True Then
                    FileString = myKeyFile.Serial & Chr(34) & String.Join("*", myKeyFile.MACaddresses) & Chr(34) & _
                        myKeyFile.ActivationCode & Chr(34) & myKeyFile.ErrorType & Chr(34) & myKeyFile.ActivationProblem & Chr(34) & myKeyFile.istrial & Chr(34) & myKeyFile.trialStartdate.ToUniversalTime.ToString("MMddyy")
                Else
                    FileString = myKeyFile.Serial & Chr(34) & String.Join("*", myKeyFile.MACaddresses) & Chr(34) & _
                        myKeyFile.ActivationCode & Chr(34) & myKeyFile.ErrorType & Chr(34) & myKeyFile.ActivationProblem & Chr(34) & myKeyFile.istrial & Chr(34) & Today.ToUniversalTime.ToString("MMddyy")
                End If


            Catch
                ' Field building fails, for example, when the MAC list is Nothing, because
                ' String.Join throws on a null array; nothing is written in that case.
                Return False
            End Try
            If myKeyFile.ErrorType <> "trial expired" Then
                FileString &= Chr(34) & Today.ToUniversalTime.ToString("MMddyy")
            Else
                FileString &= Chr(34) & myKeyFile.LastRunDate.ToUniversalTime.ToString("MMddyy")
            End If
            ' Always encrypted with the primary key and IV, never the desktop variant.
            FileString = JC.Crypto.EncryptString(FileString, getAESKey(False), getAESKey(True))

            If fileManipulation.CreateDirectoryRecursive(IO.Path.GetDirectoryName(KeyFileLoc)) Then


                ' Output mode replaces the whole file. File number 1 is fixed, so if that number
                ' is already open elsewhere the call throws and the catch below returns False.
                FileOpen(1, KeyFileLoc, OpenMode.Output)
                PrintLine(1, FileString)

                FileClose(1)


                Return True
            Else

                ErrLog("Error about to create directory in this app's shared data. Unable to create " & IO.Path.GetDirectoryName(KeyFileLoc) & " in order to write the key file", "WriteKeyFile")

                Return False
            End If
        Catch ex As Exception
            ErrLog("Exception in WriteKeyFile " & ex.Message, "Activation.WriteKeyFile")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a server action to a serverResponse and updates the key file and the registration form
    ''' to match. The action must already be separated from the data (see getAction). Pieces holds
    ''' the quote-separated fields of data, so Pieces(0) is the action text itself.
    ''' </summary>
    Public Shared Function ProcessReturn(ByVal data As String, ByVal action As String, ByVal stream As System.Net.Sockets.NetworkStream) As serverResponse
        Dim Pieces As String() = Split(data, Chr(34))
        Dim Answer As String = action


        Select Case Answer
            Case "invalidserial"
                ErrLog("Invalid serial", "ProcessReturn")
                CloseSplash()
                ' The problem is recorded in the key file before the form changes, so it survives
                ' a restart and HandleServerNotFound can replay it later.
                HasKeyFileProblem("invalidserial")
                RegBox.txtError.Text = "Invalid serial code."
                setErrorMode()
                DisableNewTrial()
                RegBox.txtError.Visible = True
                Return serverResponse.InvalidSerial
            Case "activatelimitexceeded"
                ErrLog("Proceed to buy link", "ProcessReturn")
                CloseSplash()
                HasKeyFileProblem("activatelimitexceeded")
                setErrorMode()
                RegBox.txtError.Text = "The activation limit has been exceeded for this " & productName & " serial code."

                DisableNewTrial()
                RegBox.txtError.Visible = True
                ' Unlike the other error cases, this one opens the registration form itself as a
                ' modal dialog.
                RegBox.ShowDialog()
                Return serverResponse.ActivateLimitExceeded
            Case "disabled"
                ErrLog("Disabled", "ProcessReturn")
                CloseSplash()
                HasKeyFileProblem("disabled")
                setErrorMode()
                DisableNewTrial()
                RegBox.txtError.Text = "The current serial code or activation code has been disabled. Please register your copy again. You may use your current activation code"
                RegBox.txtError.Visible = True
                Return serverResponse.KeyDisabled

            Case "activationcodeok"
                ErrLog("Activated OK", "ProcessReturn")
                ' When the serial in memory is shorter than two characters, the key file is
                ' re-read, but the result of that read is not stored. The error is then cleared,
                ' the file saved, and the form allowed to close.
                If Len(KeyFile.Serial) < 2 Then LoadKeyfile()
                KeyFile.ErrorType = "no error"
                WriteKeyFile(KeyFile)
                RegBox.RestrictClose = False
                RegBox.Close()
                Return serverResponse.ActivationOK

            Case "validserial"
                ErrLog("Serial Has been validated", "ProcessReturn")

                If Len(KeyFile.Serial) < 2 Then LoadKeyfile()
                KeyFile.ErrorType = "no error"
                WriteKeyFile(KeyFile)
                RegBox.RestrictClose = False
                RegBox.Close()
                Return serverResponse.ActivationOK

            Case "previoustrialfound"
                ErrLog("The Activation code has been validated. The Trial period is established", "ProcessReturn")
                If stream IsNot Nothing Then stream.Close()

                setErrorMode()
                RegBox.txtError.Text = "A Previous trial period of this product has been found. Please enter a serial number in order to complete your registration"
                DisableNewTrial()
                RegBox.txtError.Visible = True
                RegBox.Option2.Checked = True
                RegBox.txtSerial.Enabled = True
                Return serverResponse.PreviousTrialFound

            Case "validtrialstart"

                ErrLog("The Activation code has been validated. The Trial period is established", "ProcessReturn")
                ' The reply carries the serial, activation code and trial start date in fields 1
                ' to 3. CDate parses the date with the current culture, unlike the fixed MMddyy
                ' format used for the key file.
                KeyFile = New KeyFileType
                KeyFile.Serial = Pieces(1)
                KeyFile.ActivationCode = Pieces(2)
                KeyFile.trialStartdate = CDate(Pieces(3))
                KeyFile.istrial = True
                KeyFile.MACaddresses = ActivationInfo.MacAddresses
                KeyFile.ErrorType = "no error"
                KeyFile.ActivationProblem = False
                WriteKeyFile(KeyFile)
                RegBox.ActivationSuccess()
                ' Setting DialogResult to OK closes a modally shown registration form and makes
                ' its ShowDialog return OK, which Activated treats as success.
                RegBox.DialogResult = DialogResult.OK
                Return serverResponse.ActivationOK

            Case "serialExpired"
                ErrLog("The current trial period is disabled - reverting to normal operation", "ProcessReturn")
                CloseSplash()
                HasKeyFileProblem("trialexpired")
                DisableTrial(False)
                RegBox.txtError.Text = "The current trial period is disabled"
                Return serverResponse.KeyDisabled
            Case "trialexpired"
                ErrLog("The current trial period is expired - reverting to normal operation", "ProcessReturn")
                CloseSplash()
                HasKeyFileProblem("trialexpired")
                DisableTrial(False)
                RegBox.txtError.Text = "You are currently registered for the free trial version of " & productName & ". The trial period has ended. Please proceed to the 'Buy Now' link to purchase a serial number. If you have a serial number, please enter it in the serial number field to complete your activation."
                Return serverResponse.TrialExpired

            Case "validkey"
                'KeyFilefound is validated
                ErrLog("The product KeyFile has been validated and is ready to be used until next week after two weeks", "ProcessReturn")

                ' In this reply the fields are ordered differently: field 1 is the activation
                ' code, field 2 the trial flag and field 3 the serial. A trial gets today's date
                ' as its start date.
                KeyFile = New KeyFileType
                Dim Serial As String = Pieces(1)
                KeyFile.ActivationCode = Pieces(1)
                KeyFile.MACaddresses = ActivationInfo.MacAddresses
                KeyFile.istrial = CBool(Pieces(2))
                KeyFile.Serial = Pieces(3)
                If KeyFile.istrial = True Then KeyFile.trialStartdate = Today
                KeyFile.ErrorType = "no error"
                KeyFile.ActivationProblem = False
                RegBox.ActivationSuccess()

                WriteKeyFile(KeyFile)

                Return serverResponse.ActivationOK

            Case "badactivation"
                ErrLog("Bad Activation", "ProcessReturn")
                CloseSplash()
                HasKeyFileProblem("badactivation")
                RegBox.txtError.Text = String.Empty & productName & " is not activated for this computer."
                MsgBox(String.Empty & productName & " is not activated for this computer.")
                Return serverResponse.BadActivation
            Case "validkeyfile"
                ErrLog("Valid KeyFile", "ProcessReturn")

                data.Substring(data.IndexOf(Chr(34)) + 1)

                Return serverResponse.ValidKey

            Case Else
                ErrLog("Unknown server response", "ProcessReturn")
                If stream IsNot Nothing Then stream.Close()
                MsgBox("Sorry. There was a problem with connecting to the server. Please try again later.")
                Return serverResponse.UnknownError
        End Select

    End Function


    ''' <summary>
    ''' Resets the registration form to its first step with OK disabled and closing restricted, so
    ''' the user has to deal with the error shown in txtError. Any failure only produces a message
    ''' box.
    ''' </summary>
    Public Shared Sub setErrorMode()

        Try

            RegBox.Activate()
            RegBox.RestrictClose = True

            RegBox.currentStep = 1
            RegBox.Frame4.Visible = False
            RegBox.txtRegWelcome.Enabled = True
            RegBox.Option2.Enabled = True
            RegBox.OKButton.Enabled = False
            RegBox.ProgressBar1.Value = 0
            RegBox.OKButton.Visible = True
            RegBox.cmbFoundOut.Visible = False
            RegBox.lblFoundout.Visible = False
            RegBox.frame1.Visible = True

        Catch ex As Exception
            MsgBox("There was a problem setting the error mode for validation on this pc.")

        End Try

    End Sub

    ''' <summary>
    ''' Records the problem text as ErrorType, sets the problem flag and saves. Returns False with
    ''' no effect when no key file has been loaded, for example on a first registration.
    ''' </summary>
    Private Shared Function HasKeyFileProblem(ByVal boolProblem As String) As Boolean
        If KeyFile IsNot Nothing Then
            KeyFile.ErrorType = boolProblem
            KeyFile.ActivationProblem = True
            WriteKeyFile(KeyFile)
            Return True
        Else

            Return False
        End If

    End Function

End Class
