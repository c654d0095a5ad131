Partial Class KeyDebugForm
    ''' <summary>
    ''' Built once on load and reused by btnDone_Click, so the expected code depends on the day of
    ''' year when the form opened.
    ''' </summary>
    Dim md5FileName As String

    Private Sub KeyDebugForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If [Global]._RegIcon IsNot Nothing Then Me.Icon = [Global]._RegIcon

        QuizHelpers.TranslateControls(QuizHelpers.Questions, Me, Nothing)

        If [Global].KeyFile IsNot Nothing Then
            If [Global].KeyFile.Serial <> String.Empty Then
                txtSerial.Text = [Global].KeyFile.Serial
            End If
        End If

        ' Day of year followed by the system drive serial, cut to 7 characters. For example, day
        ' 45 with serial "9F3A21C0" gives "459F3A21C0", then "459F3A2".
        md5FileName = DateAndTime.Now.DayOfYear & DriveID.getDriveSerial(System.IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar))

        If md5FileName.Length > 7 Then
            md5FileName = md5FileName.Substring(0, 7)
        End If

        Dim numbers As String = JC.Crypto.EncodeRandomHex(md5FileName)


        txtCode.Text = String.Empty
        ' Inserts a dash before every fifth character after the first. For example, "ABCDEFGHIJK"
        ' becomes "ABCDE-FGHIJ-K".
        For x As Integer = 0 To numbers.Length - 1
            If x Mod 5 = 0 And x > 0 Then
                txtCode.Text &= "-" & numbers(x)
            Else
                txtCode.Text &= numbers(x)
            End If
        Next

    End Sub

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        ' Stops before checking the code, so no registration runs without a serial.
        If txtSerial.Text = String.Empty Then
            MsgBox("Please enter your paypal id into the serial box")
            Exit Sub
        End If

        ' Keeps only the lowercase hash characters found in letters. For hex digits that means 0,
        ' 1, 9 and a–f, so "2a9f7c01" becomes "a9fc01".
        Dim x As String = JC.Crypto.md5(md5FileName).ToLower
        Dim letters() As String = {"1", "0", "o", "z", "9", "a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y"}
        Dim finalString As String = String.Empty
        For count As Integer = 0 To x.Length - 1
            If Array.IndexOf(letters, Convert.ToString(x(count))) > -1 Then
                finalString &= x(count)
            End If
        Next

        ' The typed code is compared after removing dashes, trimming and lowercasing, so dash
        ' placement and letter case do not matter.
        If txtCode2.Text.Replace("-", String.Empty).Trim.ToLower = finalString Then
            regIt()
            Me.Close()
            Exit Sub
        Else
            MsgBox("This is an incorrect activation code, please try again.")
        End If

    End Sub

    ''' <summary>
    ''' Fills the shared KeyFile, creating it if needed, then notifies RegBox and writes the key
    ''' file to disk.
    ''' </summary>
    Private Sub regIt()
        If txtSerial.Text = String.Empty Then
            MsgBox("Please enter your paypal id into the serial box")
            Exit Sub
        End If
        If [Global].KeyFile Is Nothing Then [Global].KeyFile = New KeyFileType

        ' Dashes, plus signs and surrounding spaces are stripped. The cleaned serial is also what
        ' goes into ActivationCode.
        [Global].KeyFile.Serial = txtSerial.Text.Replace("-", String.Empty).Replace("+", String.Empty).Trim
        [Global].KeyFile.ActivationCode = "activation.example/regbox.php?actcode=" & [Global].KeyFile.Serial & "&act=1"
        ' Copies the MAC list gathered when ActivationInfo was built, not a fresh reading.
        [Global].KeyFile.MACaddresses = [Global].ActivationInfo.MacAddresses
        [Global].KeyFile.istrial = False
        [Global].KeyFile.ErrorType = "ValidKey"
        [Global].KeyFile.ActivationProblem = False

        [Global].RegBox.ActivationSuccess()

        Activation.WriteKeyFile([Global].KeyFile)

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub KeyDebugForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Activate()

    End Sub
End Class
