' Trial-period dialog. On load it applies an optional icon and buy-button text, translates its
' controls, shows the days left counted from the trial start plus 30 days, and loads BuyURL in the
' embedded browser. The buy button opens a link read from the registry when IS_REG_NOW_APP is set,
' or BuyURL otherwise. The serial button opens a modal frmRegister with its second option
' preselected.
Imports System.Windows.Forms
Imports System.Drawing

Friend NotInheritable Class TrialForm

    Private Sub btnBuy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBuy.Click

        Dim MyLink As String = String.Empty

        If IS_REG_NOW_APP = True Then


            'this is gross but it will work for un-release software
            MyLink = ReadRegistrationKey("REG_NOW_SERIAL", Me.ProductName, "26361")

            ' VB's = treats Nothing as equal to String.Empty, so a key missing from both hives
            ' also takes this fallback link.
            If MyLink = String.Empty Then
                MyLink = "http://www.digitalrecorder.sydarex.com/"
            End If
        Else
            MyLink = BuyURL
        End If

        Process.Start(MyLink)

    End Sub

    Public Function ReadRegistrationKey(ByVal sSerialNameUsed As String, ByVal sProductNameUsed As String, ByVal sProductNumber As String) As String
        Dim sKeyName As String
        Dim sMyValue As String

        ' The three parts are joined with no separator, so "A", "B" and "1" give "AB1".
        sKeyName = "" & sSerialNameUsed & "" & sProductNameUsed & "" & sProductNumber

        'checks for the local software is installed here
        sMyValue = CType(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Ixsabex\" & sKeyName, "", Nothing), String)

        'checks for the local software is NOT installed here, just the LIGHT downloader version
        If sMyValue Is Nothing Then
            ' The machine-wide hive is read only when the current-user lookup returned Nothing.
            ' Both lookups read the key's default (unnamed) value.
            sMyValue = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Ixsabex\" & sKeyName, "", Nothing), String)
        End If

        Return sMyValue
    End Function

    Private Sub btnContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnContinue.Click

        Me.Close()

    End Sub

    Private Sub frmRegister_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        If Not _RegIcon Is Nothing Then
            Me.Icon = _RegIcon
        End If

        If Not BuyNowText Is Nothing Then
            Me.btnBuy.Text = BuyNowText
        End If

        Dim expires As DateTime

        QuizHelpers.TranslateControl(Me, Me.Tips)

        expires = KeyFile.trialStartdate.Add(New TimeSpan(30, 0, 0, 0))

        ' Truncate drops partial days, so 2.9 days left shows as 2. After expiry the count is zero
        ' or negative.
        Me.lblTimeLeft.Text = "There are currently " & _
        Math.Truncate(expires.Subtract(Now).TotalDays) & " days remaining in ths trial."

        WebBrowser1.Url = New Uri(BuyURL)
        Me.WebBrowser1.Refresh()

    End Sub

    Public Sub ShowRegistration(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEnterFullSerial.Click

        RegBox = New frmRegister
        RegBox.Option1.Hide()
        RegBox.Option2.Checked = True
        ' ShowDialog blocks until the registration form closes.
        RegBox.ShowDialog()

    End Sub

    Private Sub frmRegister_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Me.Activate() 'enable for auto run program
    End Sub
End Class
