<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrialForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public Tips As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TrialForm))
        Me.Tips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnBuy = New System.Windows.Forms.Button
        Me.btnContinue = New System.Windows.Forms.Button
        Me.lblTimeLeft = New System.Windows.Forms.Label
        Me.UniLabel2 = New System.Windows.Forms.Label
        Me.UniLabel1 = New System.Windows.Forms.Label
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.btnEnterFullSerial = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Tips
        '
        Me.Tips.IsBalloon = True
        '
        'btnBuy
        '
        Me.btnBuy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuy.BackColor = System.Drawing.Color.Firebrick
        Me.btnBuy.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnBuy.ForeColor = System.Drawing.Color.White
        Me.btnBuy.Location = New System.Drawing.Point(843, 483)
        Me.btnBuy.Name = "btnBuy"
        Me.btnBuy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnBuy.Size = New System.Drawing.Size(153, 31)
        Me.btnBuy.TabIndex = 0
        Me.btnBuy.Text = "Click here to buy!"
        Me.Tips.SetToolTip(Me.btnBuy, "Click Here to Instantly Unlock the Program and to support future development!")
        Me.btnBuy.UseVisualStyleBackColor = False
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinue.BackColor = System.Drawing.Color.Firebrick
        Me.btnContinue.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnContinue.ForeColor = System.Drawing.Color.White
        Me.btnContinue.Location = New System.Drawing.Point(715, 483)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnContinue.Size = New System.Drawing.Size(121, 31)
        Me.btnContinue.TabIndex = 1
        Me.btnContinue.Text = "Use Program"
        Me.Tips.SetToolTip(Me.btnContinue, "Continue on with the registration (you can always come back later and buy!)")
        Me.btnContinue.UseVisualStyleBackColor = False
        '
        'lblTimeLeft
        '
        Me.lblTimeLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTimeLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblTimeLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTimeLeft.ForeColor = System.Drawing.Color.Black
        Me.lblTimeLeft.Location = New System.Drawing.Point(451, 490)
        Me.lblTimeLeft.Name = "lblTimeLeft"
        Me.lblTimeLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTimeLeft.Size = New System.Drawing.Size(249, 23)
        Me.lblTimeLeft.TabIndex = 2
        Me.lblTimeLeft.Text = "?"
        '
        'UniLabel2
        '
        Me.UniLabel2.BackColor = System.Drawing.SystemColors.Control
        Me.UniLabel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.UniLabel2.ForeColor = System.Drawing.Color.Black
        Me.UniLabel2.Location = New System.Drawing.Point(8, 7)
        Me.UniLabel2.Name = "UniLabel2"
        Me.UniLabel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.UniLabel2.Size = New System.Drawing.Size(766, 45)
        Me.UniLabel2.TabIndex = 3
        Me.UniLabel2.Text = "Welcome to the evaluation mode of this program! Please either buy the program; or" & _
            " continue on with the full registration below to get a trial period of 30 day t" & _
            "o try out the full features of the program."
        Me.UniLabel2.Visible = False
        '
        'UniLabel1
        '
        Me.UniLabel1.BackColor = System.Drawing.SystemColors.Control
        Me.UniLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.UniLabel1.ForeColor = System.Drawing.Color.Black
        Me.UniLabel1.Location = New System.Drawing.Point(8, 9)
        Me.UniLabel1.Name = "UniLabel1"
        Me.UniLabel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.UniLabel1.Size = New System.Drawing.Size(931, 456)
        Me.UniLabel1.TabIndex = 4
        Me.UniLabel1.Text = resources.GetString("UniLabel1.Text")
        Me.UniLabel1.Visible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(3, 1)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 19)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        Me.WebBrowser1.Size = New System.Drawing.Size(1001, 476)
        Me.WebBrowser1.TabIndex = 5
        Me.WebBrowser1.Url = New System.Uri("http://www.google.com", System.UriKind.Absolute)
        '
        'btnEnterFullSerial
        '
        Me.btnEnterFullSerial.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEnterFullSerial.BackColor = System.Drawing.Color.Firebrick
        Me.btnEnterFullSerial.ForeColor = System.Drawing.Color.White
        Me.btnEnterFullSerial.Location = New System.Drawing.Point(11, 482)
        Me.btnEnterFullSerial.Name = "btnEnterFullSerial"
        Me.btnEnterFullSerial.Size = New System.Drawing.Size(138, 31)
        Me.btnEnterFullSerial.TabIndex = 6
        Me.btnEnterFullSerial.Text = "Enter A Full Serial"
        Me.btnEnterFullSerial.UseVisualStyleBackColor = False
        '
        'TrialForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1008, 518)
        Me.Controls.Add(Me.btnEnterFullSerial)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.btnBuy)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.lblTimeLeft)
        Me.Controls.Add(Me.UniLabel2)
        Me.Controls.Add(Me.UniLabel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(8, 30)
        Me.Name = "frmRegister"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Firebird"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btnBuy As System.Windows.Forms.Button
    Public WithEvents btnContinue As System.Windows.Forms.Button
    Public WithEvents lblTimeLeft As System.Windows.Forms.Label
    Public WithEvents UniLabel2 As System.Windows.Forms.Label
    Public WithEvents UniLabel1 As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents btnEnterFullSerial As System.Windows.Forms.Button
End Class
