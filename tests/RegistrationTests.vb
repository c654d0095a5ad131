Imports System.Reflection

''' <summary>The registration dialog, the offline activation code and the trial reminder.</summary>
Public Class RegistrationTests

    Private Sub PressKeys(ByVal form As Form, ByVal keys As Keys)
        ' OnKeyDown is protected on Control, so reflection calls it directly and the form's key
        ' handling runs without real keyboard input or focus.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New KeyEventArgs(keys)})
    End Sub

    <Fact>
    Public Sub TrialRouteChecksDetailsThenTurnsToSerialOnTheServersReply()
        UseStandInServer()
        NewActivation()
        Dim box As frmRegister = [Global].RegBox
        Using ui As New UI()
            box.Show()
            ' After Show, the country list holds 245 entries and the how-found list holds 13.
            Assert.Equal({245, 13}, {box.cboCountry.Items.Count, box.cmbFoundOut.Items.Count})
            ' The trial route is preselected.
            Assert.True(box.Option1.Checked)
            box.OKButton.PerformClick()
            Assert.True(box.Frame3.Visible)
            ' The first OK opens the details frame and moves to step 2.
            Assert.Equal(2, box.currentStep)

            ' Each OK with one field missing or wrong raises one message: first name missing here,
            ' then last name, then an email with no dot after the @.
            box.OKButton.PerformClick()
            box.txtFirstName.Text = "Ann"
            box.OKButton.PerformClick()
            box.txtLastName.Text = "Lee"
            box.txtemail.Text = "ann@example"
            box.OKButton.PerformClick()
            ui.Pump()
            Assert.Equal({"Please enter a value for your first name", "Please enter a value for your last name",
                          "Please enter a valid value for your email."}, ui.Messages)

            box.txtemail.Text = "ann@example.com"
            box.OKButton.PerformClick()
            ' Valid details reach the server, and its reply switches the dialog to the serial
            ' route: the progress bar is at 4, Option2 is checked, Option1 is disabled and the
            ' step is back to 1.
            Assert.Equal(4, box.ProgressBar1.Value)
            Assert.True(box.Option2.Checked)
            Assert.False(box.Option1.Enabled)
            Assert.Equal(1, box.currentStep)
            Assert.StartsWith("A Previous trial period of this product has been found.", box.txterror.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SerialRouteAsksTheServerFirst()
        UseStandInServer()
        NewActivation()
        Dim box As frmRegister = [Global].RegBox
        Using ui As New UI()
            box.Show()
            box.Option2.Checked = True
            ' OK stays disabled until a serial is typed.
            Assert.False(box.OKButton.Enabled)
            box.txtSerial.Text = "ABCDE-12345"
            box.OKButton.PerformClick()
            ui.Pump()
            ' A serial the server refuses raises exactly one message and fills txterror, and the
            ' step stays at 1.
            Assert.StartsWith("The serial code you have entered is invalid.", ui.Messages.Single)
            Assert.Equal("Invalid serial code.", box.txterror.Text)
            Assert.Equal(1, box.currentStep)

            ' The full activation, as after a valid serial: the address details go to the server,
            ' whose refusal is no customer number.
            box.currentStep = 2
            box.txtFirstName.Text = "Ann"
            box.txtLastName.Text = "Lee"
            box.txtemail.Text = "ann@example.com"
            box.OKButton.Enabled = True
            Dim serverLog As New IO.StringWriter
            Dim console As IO.TextWriter = System.Console.Out
            ' Console output is captured to check what the server logged; Finally restores it even
            ' though the click throws.
            System.Console.SetOut(serverLog)
            Try
                Assert.Throws(Of InvalidCastException)(Sub() box.OKButton.PerformClick())
            Finally
                System.Console.SetOut(console)
            End Try
            ' The log must hold the first four characters of that StringTable entry followed by "
            ' -> disabled".
            Assert.Contains(StringTable.de(9476578).Substring(0, 4) & " -> disabled", serverLog.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub BuyHelpAndCloseConfirmation()
        NewActivation()
        Dim opened As String = Opener("https://www.example.com/buy")
        Dim box As frmRegister = [Global].RegBox
        Using ui As New UI()
            box.Show()
            box.btnBuy.PerformClick()
            ' The buy button must open the product URL.
            Assert.Equal("https://www.example.com/buy", WhenWritten(opened))

            ' With IS_REG_NOW_APP set, the buy URL is read from the BuyOnlineURL registry value;
            ' the Finally resets the flag and deletes the key so that later tests see the default
            ' again.
            [Global].IS_REG_NOW_APP = True
            Try
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RegNow\UltraMediaSharePC\2009", "BuyOnlineURL", "https://regnow.example/buy")
                opened = Opener("https://regnow.example/buy")
                box.btnBuy.PerformClick()
                Assert.Equal("https://regnow.example/buy", WhenWritten(opened))
            Finally
                [Global].IS_REG_NOW_APP = False
                My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\RegNow")
            End Try

            [Global].HelpFile = "help.chm"
            ' The help click raises no message, as the count of two at the end shows.
            box.btnhelp.PerformClick()

            ' With RestrictClose set, closing asks first: the queued Cancel keeps the form open,
            ' and the second ask, with no answer queued, lets it close.
            box.RestrictClose = True
            ui.Answers.Enqueue(DialogResult.Cancel)
            box.Close()
            Assert.True(box.Visible)
            box.Close()
            Assert.False(box.Visible)
            Assert.Equal(2, ui.Messages.Count)
            Assert.All(ui.Messages, Sub(m) Assert.StartsWith("CoreClassesTest has not been activated.", m))
        End Using
    End Sub

    <Fact>
    Public Sub OfflineCodeOpensWithCtrlShiftAAndRefusesAWrongCode()
        NewActivation()
        Dim box As frmRegister = [Global].RegBox
        Using ui As New UI()
            box.Show()
            box.Option2.Checked = True
            box.txtSerial.Text = "PAYPAL-1"
            ' Ctrl+Shift+B and Ctrl+A alone open nothing; only Ctrl+Shift+A opens KeyDebugForm.
            PressKeys(box, Keys.B Or Keys.Control Or Keys.Shift)
            PressKeys(box, Keys.A Or Keys.Control)
            Assert.Empty(Application.OpenForms.OfType(Of KeyDebugForm))
            PressKeys(box, Keys.A Or Keys.Control Or Keys.Shift)
            Dim form As KeyDebugForm = Application.OpenForms.OfType(Of KeyDebugForm).Single
            ' The serial typed in the dialog is carried over to the new form.
            Assert.Equal("PAYPAL-1", form.txtSerial.Text)
            Assert.StartsWith("Give your personal code to support", form.Label4.Text)
            ' The personal code is groups of hex digits joined by hyphens: the first group has
            ' five digits, the later ones one to five.
            Assert.Matches("^[0-9A-F]{5}(-[0-9A-F]{1,5})+$", form.txtCode.Text)

            ' A wrong code and then an empty serial are each refused with a message; no key file
            ' is written and the form stays open.
            form.txtCode2.Text = "00000-00000"
            form.btnDone.PerformClick()
            form.txtSerial.Text = ""
            form.btnDone.PerformClick()
            ui.Pump()
            Assert.Equal({"This is an incorrect activation code, please try again.", "Please enter your paypal id into the serial box"}, ui.Messages)
            Assert.False(IO.File.Exists([Global].KeyFileLoc))
            Assert.True(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TrialReminderShowsDaysLeftAndItsChoices()
        Dim act As Activation = NewActivation()
        Dim opened As String = Opener("https://www.example.com/buy")
        ' The trial key starts ten days and an hour ago, and the reminder must then report 19 days
        ' left.
        [Global].KeyFile = TrialKey(Now.AddDays(-10).AddHours(-1))
        Dim serialBox As New List(Of Boolean)
        ' When the registration box shows, this records whether the trial option is visible and
        ' whether the serial option is checked, then closes the box.
        Using ui As New UI(Sub()
                               serialBox.AddRange({[Global].RegBox.Option1.Visible, [Global].RegBox.Option2.Checked})
                               [Global].RegBox.Close()
                           End Sub)
            act.showContinueTrial()
            Dim reminder As TrialForm = Application.OpenForms.OfType(Of TrialForm).Single
            Assert.Equal("There are currently 19 days remaining in ths trial.", reminder.lblTimeLeft.Text)

            reminder.btnBuy.PerformClick()
            Assert.Equal("https://www.example.com/buy", WhenWritten(opened))

            reminder.btnEnterFullSerial.PerformClick()
            ' The serial button opens the box on the serial route, with the trial option hidden.
            Assert.Equal({False, True}, serialBox)

            reminder.btnContinue.PerformClick()
            ' Continue hides the reminder.
            Assert.False(reminder.Visible)
        End Using
    End Sub
End Class
