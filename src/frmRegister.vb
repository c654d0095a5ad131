' Runs a step-by-step activation dialog. The user picks a trial (Option1) or a full activation
' with a serial (Option2). OKButton_Click then moves the form through currentStep 1 (choose a type
' and check the serial), 2 (enter personal details) and 3 (progress and finish). At each server
' exchange a stream is opened through ServerConnector, a caret-separated request is sent, and the
' reply is classified by the Activation helpers. RestrictClose and ActivateSuccess together decide
' whether closing the window asks the user to confirm. ActivationSuccess and TrialProblem are
' public entry points that switch the form into its finished or full-only state.
Option Strict Off
Option Explicit On

Imports System.Net.Sockets

Imports CoreClasses.[Global]
Imports CoreClasses.Activation

Public Class frmRegister
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' 2 means trial (Option1 checked) and 1 means full activation; OKButton_Click recomputes it on
	''' every click before dispatching on currentStep.
	''' </summary>
	Public ActivationType As Short
	Public HasSerial As Boolean
	''' <summary>
	''' 1 is type selection and serial entry, 2 is the personal-details panel (Frame3), and 3 is the
	''' progress panel (Frame4). Load sets it to 1 and only OKButton_Click advances it.
	''' </summary>
	Public currentStep As Short
	''' <summary>
	''' Set only by ActivationSuccess; FormClosing reads it to skip the "not activated" prompt.
	''' </summary>
	Public ActivateSuccess As Boolean
	
	Public Serial As String
	Public exitnow As Boolean
	Public isInternetAvailible As Boolean
	
	''' <summary>
	''' When True, closing the form asks for confirmation unless activation succeeded. TrialProblem
	''' sets it and the Finish button clears it.
	''' </summary>
	Public RestrictClose As Boolean
	Public showTwindow As Boolean
    ''' <summary>
    ''' Reset to False on every full-serial check, and set True only when a valid reply carries "P"
    ''' as its third field.
    ''' </summary>
    Public isPromotional As Boolean

	''' <summary>
	''' Opened anew for each server request in OKButton_Click and closed once that exchange is done.
	''' </summary>
	Dim activationClient As NetworkStream
	   
	''' <summary>
	''' Hides the selection controls, shows Frame4 with the completion label, and leaves Finish as
	''' the only way forward; help is both hidden and disabled.
	''' </summary>
	Public Sub ActivationSuccess()
		frame1.Visible = False
		btnhelp.Visible = False
		btnBuy.Visible = False
		OKButton.Visible = False
		Frame4.Visible = True
		ProgressBar1.Visible = False
		Frame4.BringToFront()
		lblPleaseWait.Visible = False
		lblActComplete.Visible = True
		btnFinish.Enabled = True
		btnFinish.Visible = True
		btnhelp.Enabled = False
		btnhelp.Visible = False
		ActivateSuccess = True
	End Sub
	
	Private Sub btnBuy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBuy.Click
		
		Dim url As String = ""
		
		' Registry lookups return Nothing when the value is missing, and VB string "=" treats
		' Nothing as equal to String.Empty, so the fixed fallback URL is used in that case.
		If [Global].IS_REG_NOW_APP Then
			url = Me.regGetBuyURL("RegNow", "UltraMediaSharePC", "2009")
			If url = String.Empty Then
				url = "https://www.regnow.com/cgi-bin/rnjsng.cgi?vendor=edge&pc=4332"
			End If
		Else
			url = [Global].BuyURL
		End If
		
		' Opens the URL with the system's default handler for it.
		System.Diagnostics.Process.Start(url)
		
	End Sub
	
	''' <summary>
	''' Example: publisher "A", appName "B", appVer "1" read BuyOnlineURL under
	''' HKEY_CURRENT_USER\Software\A\B\1 and then HKEY_LOCAL_MACHINE\Software\A\B\1. The result is
	''' Nothing when neither hive holds it.
	''' </summary>
	Public Function regGetBuyURL(ByVal publisher As String, ByVal appName As String, ByVal appVer As String) As String
		
		Dim val As String
		Dim regPath As String
		
		regPath = "\Software\" & publisher & "\" & appName & "\" & appVer
		val = CType(My.Computer.Registry.GetValue("HKEY_CURRENT_USER" & regPath, "BuyOnlineURL", Nothing), String)
		
		If val Is Nothing Then
			val = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE" & regPath, "BuyOnlineURL", Nothing), String)
		End If
		
		regGetBuyURL = val
		
	End Function
	
	''' <summary>
	''' RestrictClose is cleared before DialogResult is set, because setting DialogResult closes the
	''' modal form and FormClosing would otherwise prompt.
	''' </summary>
	Private Sub btnFinish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFinish.Click
		RestrictClose = False
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub btnhelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnhelp.Click
		
		' Built-in defaults; Global.HelpFile and Global.HelpTopic each override their own default
		' independently when not Nothing.
		Dim HelpFile As String = Application.StartupPath & "\Standard.chm"
		Dim HelpTopic As String = "regHelp.htm"
		
		If [Global].HelpFile IsNot Nothing Then
			HelpFile = [Global].HelpFile
		End If
		
		If [Global].HelpTopic IsNot Nothing Then
			HelpTopic = [Global].HelpTopic
		End If
		
		Help.ShowHelp(Me, HelpFile, HelpNavigator.Topic, HelpTopic)
	End Sub
	
	'this is if it was an auto activation and the trial period has expired.
	Public Sub HasTrialProblem()
		TrialProblem()
	End Sub
	
	Private Sub frmRegister_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' With Shift and Control held, opens KeyDebugForm. Any typed serial is first copied into
		' Global.KeyFile, creating that object if it does not exist yet.
		If (eventArgs.KeyCode Or System.Windows.Forms.Keys.A) = System.Windows.Forms.Keys.A And eventArgs.Shift And eventArgs.Control Then
			Dim newfrm As New KeyDebugForm
			If txtSerial.Text <> "" Then
				If [Global].KeyFile Is Nothing Then
					[Global].KeyFile = New KeyFileType
				End If
				
				[Global].KeyFile.Serial = txtSerial.Text
			End If
			
			newfrm.Show()
		End If
	End Sub
	
	Private Sub frmRegister_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		If [Global]._RegIcon IsNot Nothing Then
			Me.Icon = [Global]._RegIcon
		End If
		
		' The wizard always starts at the type-selection step.
		currentStep = 1
		
		txtRegWelcome.Text = "Welcome to the Activation screen for " & [Global].productName & ". If you are having problems with the activation process you can email support at  " & vbCrLf & vbCrLf & " "
		txtRegWelcome.Enabled = True
		
		' Translation failures are swallowed so the form still opens untranslated.
		Try
			Call QuizHelpers.TranslateControl(Me, ToolTip1)
		Catch
			'do nothing
		End Try
		
		If [Global].displayBuyButton = False Then
			btnBuy.Visible = False
		End If
		
		' When trials are not offered, only the full-activation option stays visible.
		If [Global].displayTrial = False Then
			Option2.Select()
			Option1.Visible = False
		End If
	End Sub
	
	''' <summary>
	''' Forces the full path: the trial option is disabled, and checking Option2 runs its handler,
	''' which shows the serial box and disables OK until a serial is typed. RestrictClose makes
	''' closing ask for confirmation.
	''' </summary>
	Public Sub TrialProblem()
		RestrictClose = True
		Option1.Enabled = False
		Option2.Checked = True
		txtRegWelcome.Enabled = True
		cmbFoundOut.Enabled = True
		OKButton.Enabled = False
		
	End Sub
	
	''' <summary>
	''' Shared by the trial and full paths at step 2. Checks run in order: first name, last name,
	''' email. The first failure shows a message, focuses that box and returns False. The email
	''' check only needs a non-empty text containing "@" and "." anywhere, so "a.b@c" passes.
	''' </summary>
	Function CheckTrialInput() As Boolean
		'do a bit of basic validation first.....
		If txtFirstName.Text = String.Empty Then
			CheckTrialInput = False
			
			MsgBox("Please enter a value for your first name")
			txtFirstName.Focus()
			
		ElseIf txtLastName.Text = String.Empty Then 
			CheckTrialInput = False
			
			MsgBox("Please enter a value for your last name")
			txtLastName.Focus()
			
		ElseIf txtemail.Text = String.Empty Or txtemail.Text.Contains("@") = False Or txtemail.Text.Contains(".") = False Then 
			CheckTrialInput = False
			
			MsgBox("Please enter a valid value for your email.")
			txtemail.Focus()
		Else
			CheckTrialInput = True
		End If
		
	End Function
	
	Private Sub frmRegister_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		
		Dim answer As MsgBoxResult
		
		' Starts from the incoming Cancel flag and becomes True only if the user picks Cancel in
		' the prompt.
		Dim AlwaysRetainedArg_eventArgs As Boolean = eventArgs.Cancel
		
		If RestrictClose Then
			
			' After a successful activation no prompt is shown, answer keeps its default (not
			' Cancel), and the close goes ahead.
			If Not Me.ActivateSuccess Then
				answer = MsgBox([Global].productName & " has not been activated. You will not be able to run the program until it is activated. To exit the activation screen press Ok or press Cancel to carry on with the activation registration.", MsgBoxStyle.OkCancel, "Exit Activation Now ?")
			End If
			
			If answer = MsgBoxResult.Cancel Then
				AlwaysRetainedArg_eventArgs = True
			End If
		End If
		eventArgs.Cancel = AlwaysRetainedArg_eventArgs
	End Sub
	
	Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
		
		If Option1.Checked = True Then
			Me.ActivationType = 2
		Else
			Me.ActivationType = 1
			
		End If
		
		' Step 1 prepares the details panel (and checks the serial for full activation). Step 2
		' validates the details and talks to the server. Step 3 has no case because OK is hidden
		' by then.
		Select Case currentStep
			
			Case 1
				Call ErrLog("In OK Button", "StartActivation")
				
				If Me.ActivationType = 2 Then
					
					' The trial path makes no server call at step 1; it only selects the trial
					' product ID and opens the details panel.
					[Global].productID = [Global].TrialProductID
					
					Call ErrLog("Activation Type = Trial", "StartActivation")
					
					Call ErrLog("Option1 is selected (Auto Activatioin)", "StartActivation")
					
					frame1.Visible = False
					Frame3.Visible = True
					currentStep = 2
					txtSerial.Enabled = False
					gbOptional.Visible = False
					
					Option1.Enabled = False
					Option2.Enabled = False
					cmbFoundOut.Enabled = False
					
					txtFirstName.Enabled = True
					txtLastName.Enabled = True
					txtemail.Enabled = True
					txtFirstName.Focus()
					
					
				Else
					
					[Global].productID = [Global].FullProductID
					
					Call ErrLog("Activation Type = Full Version", "StartActivation")
					Call ErrLog("Option1 is selected (Manual Activation)", "StartActivation")
					
					' Nothing here means no server could be reached, which is handled in the Else
					' branch below.
					activationClient = ServerConnector.ConnectToAvailableServer()
					
					Call ErrLog("activationClient() function has returned", "StartActivation")
					
					'If our connection to the server worked
					If activationClient IsNot Nothing Then
						' connected wohooo :-)
						gbOptional.Visible = True
						
						Call ErrLog("Activation Client is ok calling encryptAndWriteStream", "StartActivation")
						
						Call JC.Online.sendText("SER=" & txtSerial.Text, activationClient, [Global].PublicKey)
						Call ErrLog("Calling ReadandDecryptStream()", "StartActivation")
						' Despite its name, this variable holds the reply bytes decoded as ASCII
						' text; getAction, ProcessReturn and the split below all read it.
						Dim encryptedResponse As String = System.Text.Encoding.ASCII.GetString(JC.Online.receiveBytes(activationClient, [Global].PublicKey))
						
						Call ErrLog("ReadandDecryptStream has returned. decrypted response string is  ", "StartActivation")
						
						'this makes the return response into two seperate values. the function and the name
						Call ErrLog("Calling val_activation_screen.chkact( Byval activationresponse as string ) to get the function and the string part of the decrypted reponse", "StartActivation")
						
						Dim ActivationAction As String = Activation.getAction(encryptedResponse)
						
						' The classification decides the branch below. The stream is passed in so
						' ProcessReturn can use it before it is closed.
						Dim serverResult As serverResponse = Activation.ProcessReturn(encryptedResponse, ActivationAction, activationClient)
						
						Call ErrLog(" val_activation_screen.chkact has returned ", "StartActivation")
						
						activationClient.Close()
						
						Call ErrLog("OK Button CLicked - Closing activation Client down ", "StartActivation")
						
						isPromotional = False
						Select Case serverResult
							Case serverResponse.ValidKey

                                ' The reply is caret-separated, and field 1 must equal
                                ' FullProductID. Example: with FullProductID 123, the reply
                                ' "X^123^P" is accepted and marked promotional, while "X^456"
                                ' shows the wrong-product message.
                                Dim response() As String = encryptedResponse.Split("^")

                                If ([Global].FullProductID = response(1)) Then
                                    If response.Length >= 3 Then
                                        If response(2).Equals("P") Then
                                            Me.isPromotional = True
                                        End If
                                    End If

                                    Call ErrLog("Activation was successful - Serial is a VALID key", "StartActivation")
									frame1.Visible = False
									Frame3.Visible = True
									currentStep = 2
									txtSerial.Enabled = False
									Option1.Enabled = False
									Option2.Enabled = False
									cmbFoundOut.Enabled = False
									
									txtFirstName.Enabled = True
									txtLastName.Enabled = True
									txtemail.Enabled = True
									txtFirstName.Focus()
								Else
									Call ErrLog("Activation was not successful - Serial is NOT a VALID key for the " & " product you are ure using ", "StartActivation")
									MsgBox("The serial code you have entered is not a valid activation serial for the product you are using. Please check your serial number and try again.")
								End If
							Case serverResponse.InvalidSerial

                                Call ErrLog("Activation unsuccessful - Serial is not a VALID key ", "StartActivation")

                                MsgBox("The serial code you have entered is invalid. Please check your serial number and try again." & vbCrLf & vbCrLf & "If you require any assistance Please email support quoteing a description of the problem." & vbCrLf & vbCrLf & vbCrLf & [Global].productName & " not been activated.")

                            ' Leaves the handler after the invalid-serial message. Any result
                            ' other than ValidKey or InvalidSerial leaves the form unchanged.
                            Exit Sub
						End Select
					Else
						Call ErrLog("There was a problem connecting to the activation server (activationClient()) ", "StartActivation")
						MsgBox("There was a problem connecting to the activation server. " & vbCrLf & vbCrLf & " Please try again later or check your firewall settings - that the program has access to the Internet.")
					End If
				End If
				
			
			Case 2
				' At step 2, ActivationType still follows the option chosen at step 1, because
				' both options were disabled when leaving it.
				Call ErrLog("Case Activation is 2", "StartActivation")
				
				If Me.ActivationType = 2 Then
					'the the user has filled out all the form controls properly
					Call ErrLog("Activation Type = Trial (AutoActivation)", "StartActivation")
					
					If CheckTrialInput() = True Then
						
						txtFirstName.Enabled = False
						txtLastName.Enabled = False
						txtemail.Enabled = False
						
						Frame3.Visible = False
						Frame4.Visible = True
						' The form moves to step 3 and hides OK before connecting, so the request
						' cannot be sent twice.
						currentStep = 3
						OKButton.Visible = False
						ProgressBar1.Value = 0
						' Four progress stages: connected, request built, reply received, reply
						' processed.
						ProgressBar1.Maximum = 4
						
						Call ErrLog("Calling activationClient()", "StartActivation")
						activationClient = ServerConnector.ConnectToAvailableServer()
						
						If activationClient IsNot Nothing Then
							
							Call ErrLog("Connection to the server has been made successfully", "StartActivation")
							ProgressBar1.Value = 1
							Dim CFO As String
							
							' SelectedIndex -1 means nothing was picked from the list, which is
							' reported as "No Answer".
							If cmbFoundOut.SelectedIndex = -1 Then
								CFO = "No Answer"
							Else
								CFO = cmbFoundOut.Text
							End If
							
							
							'TRACING
							Call ErrLog("Creating Activation String to send to the server ", "StartActivation")
							
							' Fields are caret-separated in a fixed order: OS serial, trial
							' product ID, first name, last name, email and joined MAC addresses.
							' The next line appends OS, RAM, language, CPU, video, the CFO answer,
							' CPU max speed and affiliate.
							Dim encryptString_render_less_detailed As String = StringTable.de(9476381) & [Global].ActivationInfo.osserial & "^" & CStr([Global].TrialProductID) & "^" & txtFirstName.Text & "^" & txtLastName.Text & "^" & txtemail.Text & "^" & String.Join(StringTable.de(9494433), [Global].ActivationInfo.MacAddresses)
							Dim encryptstring As String = encryptString_render_less_detailed & "^" & [Global].ActivationInfo.OS & "^" & CStr([Global].ActivationInfo.RAM) & "^" & CStr([Global].ActivationInfo.Language) & "^" & [Global].ActivationInfo.CPU & "^" & [Global].ActivationInfo.Video & "^" & CFO & "^" & [Global].ActivationInfo.CPUmaxSpeed & "^" & [Global].ActivationInfo.Affiliate
							ProgressBar1.Value = 2
							
							'TRACING
							Call ErrLog("Encrypting and writing data stream. Please wait.... ", "StartActivation")
							
							' The trial request uses the "ACT=" prefix, while the step-1 serial
							' check used "SER=".
							Call JC.Online.sendText("ACT=" & encryptstring, activationClient, [Global].PublicKey)
							
							'TRACING
							Call ErrLog("ReadAndDecrypt stream has returned...", "StartActivation")
							
							Dim activationResponse As String = System.Text.Encoding.ASCII.GetString(JC.Online.receiveBytes(activationClient, [Global].PublicKey))
							Call ErrLog("ReadandDecryptStream has returned. decrypted response string is  ", "StartActivation")
							ProgressBar1.Value = 3
							
							Call ErrLog(StringTable.de(9476492), "StartActivation")
							Dim trialAction As String = Activation.getAction(activationResponse)
							' The return value is not examined here, unlike the full-serial check
							' at step 1.
							Activation.ProcessReturn(activationResponse, trialAction, activationClient)
							ProgressBar1.Value = 4
							
							' close the connection to the server....
							activationClient.Close()
						Else
							MsgBox("There was a problem connecting to the activation server. " & vbCrLf & vbCrLf & " Please try again later or check your firewall settings - that the program has access to the Internet.")
							' Abort closes the dialog and reports the failure to the caller.
							Me.DialogResult = System.Windows.Forms.DialogResult.Abort
						End If
					End If
					
				Else ' FULL ACTIVATION
					
					If CheckTrialInput() = True Then
						Dim act_data_string As String
						Dim ActivationResponse_NEW As Integer
						
						ProgressBar1.Value = 0
						' The maximum is 5, but this path only moves the bar to 3.
						ProgressBar1.Maximum = 5
						activationClient = ServerConnector.ConnectToAvailableServer()
						
						If activationClient IsNot Nothing Then
							ProgressBar1.Value = 1
							
							' connected wohooo :-)
							act_data_string = String.Join("^", New String() {txtSerial.Text, txtFirstName.Text, txtLastName.Text, txtemail.Text, txtState.Text, txtAddress.Text, cboCountry.Text, txtZip.Text, txtPhone.Text, txtCity.Text})
							act_data_string = StringTable.de(9476578) & act_data_string
							Call JC.Online.sendText(act_data_string, activationClient, [Global].PublicKey)
							
							' The server reply must be an integer in text form, because CInt
							' converts it directly.
							ActivationResponse_NEW = CInt(System.Text.Encoding.ASCII.GetString(JC.Online.receiveBytes(activationClient, [Global].PublicKey)))
							
							ProgressBar1.Value = 2
							
							Dim CFO As String
							If cmbFoundOut.SelectedIndex = -1 Then
								CFO = "No Answer"
							Else
								CFO = cmbFoundOut.Text
							End If
							
							ProgressBar1.Value = 3
							' Combines the serial, CFO answer, full product ID and the integer
							' from the server into the string passed to RequestActivation.
							Dim newActString As String = Activation.ReturnNewActString(txtSerial.Text, CFO, CStr([Global].FullProductID), ActivationResponse_NEW)
							
							Call ServerConnector.RequestActivation(newActString)
							
							Option1.Enabled = False
							Option2.Enabled = False
							cmbFoundOut.Enabled = False
							frame1.Visible = False
							Frame4.Visible = True
							' Like the trial path, the form moves to step 3 with OK hidden.
							' Completion is then shown through ActivationSuccess.
							currentStep = 3
							
							OKButton.Visible = False
							
							activationClient.Close()
						Else
							MsgBox("There was a problem connecting to the activation server. Please try again later or check your firewall settings that the program has access to the Internet.")
						End If
						
					End If
					
				End If
				
				
		End Select
		
	End Sub
	
	Private Sub Option1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option1.CheckedChanged
		' CheckedChanged fires for both checking and unchecking, so the handler only acts when the
		' sender has become checked.
		Dim EventSenderBool As Boolean = CType(eventSender, RadioButton).Checked
		
		If EventSenderBool Then
			If Option1.Checked Then
				' The trial needs no serial, so the serial box is hidden, OK is enabled and any
				' typed serial is cleared.
				txtSerial.Visible = False
				label1.Visible = False
				OKButton.Enabled = True
				txtSerial.Text = String.Empty
			Else
				txtSerial.Visible = False
				label1.Visible = False
			End If
		End If
	End Sub
	
	Sub Option2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option2.CheckedChanged
		If Option2.Checked Then
			If Option2.Checked Then
				txtSerial.Visible = True
				label1.Visible = True
				' OK stays disabled until txtSerial_TextChanged sees a non-empty serial.
				OKButton.Enabled = False
			Else
				cmbFoundOut.Focus()
				txtSerial.Visible = False
				label1.Visible = False
			End If
			
		End If
	End Sub
	
	Private Sub tmrNeedsActivationCheck_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrNeedsActivationCheck.Tick
		' The timer turns itself off on its first tick.
		tmrNeedsActivationCheck.Enabled = False
	End Sub
	
	
	Private Sub txtSerial_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSerial.TextChanged
		' OK is enabled exactly when the serial box contains some text.
		If txtSerial.Text <> String.Empty Then
			Me.OKButton.Enabled = True
		Else
			Me.OKButton.Enabled = False
		End If
	End Sub

    Private Sub frmRegister_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Brings the dialog to the foreground once it is first displayed.
        Me.Activate()
    End Sub
End Class
