<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegister
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Public WithEvents tmrNeedsActivationCheck As System.Windows.Forms.Timer
	Public WithEvents btnBuy As System.Windows.Forms.Button
	Public WithEvents btnFinish As System.Windows.Forms.Button
	Public WithEvents lblActComplete As System.Windows.Forms.Label
	Public WithEvents lblPleaseWait As System.Windows.Forms.Label
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents txtFirstName As System.Windows.Forms.TextBox
	Public WithEvents txtLastName As System.Windows.Forms.TextBox
	Public WithEvents txtemail As System.Windows.Forms.TextBox
	Public WithEvents firstnamelbl As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents OKButton As System.Windows.Forms.Button
	Public WithEvents btnhelp As System.Windows.Forms.Button
	Public WithEvents txtRegWelcome As System.Windows.Forms.TextBox
	Public WithEvents cmbFoundOut As System.Windows.Forms.ComboBox
	Public WithEvents txtSerial As System.Windows.Forms.TextBox
	Public WithEvents Option2 As System.Windows.Forms.RadioButton
	Public WithEvents Option1 As System.Windows.Forms.RadioButton
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents txterror As System.Windows.Forms.Label
	Public WithEvents lblFoundout As System.Windows.Forms.Label
	Public WithEvents label1 As System.Windows.Forms.Label
	Public WithEvents frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Option2 = New System.Windows.Forms.RadioButton
		Me.Option1 = New System.Windows.Forms.RadioButton
		Me.btnBuy = New System.Windows.Forms.Button
		Me.OKButton = New System.Windows.Forms.Button
		Me.btnhelp = New System.Windows.Forms.Button
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
		Me.tmrNeedsActivationCheck = New System.Windows.Forms.Timer(components)
		Me.Frame4 = New System.Windows.Forms.GroupBox
		Me.btnFinish = New System.Windows.Forms.Button
		Me.lblActComplete = New System.Windows.Forms.Label
		Me.lblPleaseWait = New System.Windows.Forms.Label
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.gbOptional = New System.Windows.Forms.GroupBox
		Me.txtState = New System.Windows.Forms.TextBox
		Me.txtAddress = New System.Windows.Forms.TextBox
		Me.cboCountry = New System.Windows.Forms.ComboBox
		Me.Label10 = New System.Windows.Forms.Label
		Me.txtPhone = New System.Windows.Forms.TextBox
		Me.txtZip = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label9 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label8 = New System.Windows.Forms.Label
		Me.txtCity = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.txtFirstName = New System.Windows.Forms.TextBox
		Me.txtLastName = New System.Windows.Forms.TextBox
		Me.txtemail = New System.Windows.Forms.TextBox
		Me.firstnamelbl = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label7 = New System.Windows.Forms.Label
		Me.frame1 = New System.Windows.Forms.GroupBox
		Me.txtRegWelcome = New System.Windows.Forms.TextBox
		Me.cmbFoundOut = New System.Windows.Forms.ComboBox
		Me.txtSerial = New System.Windows.Forms.TextBox
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.txterror = New System.Windows.Forms.Label
		Me.lblFoundout = New System.Windows.Forms.Label
		Me.label1 = New System.Windows.Forms.Label
		Me.Frame4.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.gbOptional.SuspendLayout()
		Me.frame1.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.SuspendLayout()
		'
		'ToolTip1
		'
		Me.ToolTip1.IsBalloon = True
		'
		'Option2
		'
		Me.Option2.BackColor = System.Drawing.SystemColors.Control
		Me.Option2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Option2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Option2.Location = New System.Drawing.Point(8, 37)
		Me.Option2.Name = "Option2"
		Me.Option2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Option2.Size = New System.Drawing.Size(105, 23)
		Me.Option2.TabIndex = 8
		Me.Option2.Text = "I have a serial number"
		Me.ToolTip1.SetToolTip(Me.Option2, "Select this option if you want to enter your serial number and activate the produ" & _
				"ct")
		Me.Option2.UseVisualStyleBackColor = False
		'
		'Option1
		'
		Me.Option1.BackColor = System.Drawing.SystemColors.Control
		Me.Option1.Checked = True
		Me.Option1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Option1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Option1.Location = New System.Drawing.Point(8, 15)
		Me.Option1.Name = "Option1"
		Me.Option1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Option1.Size = New System.Drawing.Size(105, 19)
		Me.Option1.TabIndex = 1
		Me.Option1.TabStop = True
		Me.Option1.Text = "Activate Trial"
		Me.ToolTip1.SetToolTip(Me.Option1, "Select this option if you would like to activate a free trial of the product")
		Me.Option1.UseVisualStyleBackColor = False
		'
		'btnBuy
		'
		Me.btnBuy.BackColor = System.Drawing.SystemColors.Control
		Me.btnBuy.Cursor = System.Windows.Forms.Cursors.Default
		Me.btnBuy.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnBuy.Location = New System.Drawing.Point(104, 245)
		Me.btnBuy.Name = "btnBuy"
		Me.btnBuy.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.btnBuy.Size = New System.Drawing.Size(89, 23)
		Me.btnBuy.TabIndex = 5
		Me.btnBuy.Text = "Buy Online"
		Me.ToolTip1.SetToolTip(Me.btnBuy, "Carry on with installation")
		Me.btnBuy.UseVisualStyleBackColor = False
		'
		'OKButton
		'
		Me.OKButton.BackColor = System.Drawing.SystemColors.Control
		Me.OKButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.OKButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OKButton.Location = New System.Drawing.Point(368, 245)
		Me.OKButton.Name = "OKButton"
		Me.OKButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OKButton.Size = New System.Drawing.Size(81, 23)
		Me.OKButton.TabIndex = 6
		Me.OKButton.Text = "OK"
		Me.ToolTip1.SetToolTip(Me.OKButton, "Close options form and remember settings")
		Me.OKButton.UseVisualStyleBackColor = False
		'
		'btnhelp
		'
		Me.btnhelp.BackColor = System.Drawing.SystemColors.Control
		Me.btnhelp.Cursor = System.Windows.Forms.Cursors.Default
		Me.btnhelp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnhelp.Location = New System.Drawing.Point(8, 245)
		Me.btnhelp.Name = "btnhelp"
		Me.btnhelp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.btnhelp.Size = New System.Drawing.Size(81, 23)
		Me.btnhelp.TabIndex = 4
		Me.btnhelp.Text = "Help"
		Me.ToolTip1.SetToolTip(Me.btnhelp, "View help about activating")
		Me.btnhelp.UseVisualStyleBackColor = False
		'
		'ProgressBar1
		'
		Me.ProgressBar1.Location = New System.Drawing.Point(8, 275)
		Me.ProgressBar1.Name = "ProgressBar1"
		Me.ProgressBar1.Size = New System.Drawing.Size(441, 16)
		Me.ProgressBar1.TabIndex = 26
		'
		'Frame4
		'
		Me.Frame4.BackColor = System.Drawing.SystemColors.Control
		Me.Frame4.Controls.Add(Me.btnFinish)
		Me.Frame4.Controls.Add(Me.lblActComplete)
		Me.Frame4.Controls.Add(Me.lblPleaseWait)
		Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame4.Location = New System.Drawing.Point(8, 15)
		Me.Frame4.Name = "Frame4"
		Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame4.Size = New System.Drawing.Size(441, 224)
		Me.Frame4.TabIndex = 21
		Me.Frame4.TabStop = False
		Me.Frame4.Text = "Activation in Progress"
		Me.Frame4.Visible = False
		'
		'btnFinish
		'
		Me.btnFinish.BackColor = System.Drawing.SystemColors.Control
		Me.btnFinish.Cursor = System.Windows.Forms.Cursors.Default
		Me.btnFinish.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnFinish.Location = New System.Drawing.Point(128, 141)
		Me.btnFinish.Name = "btnFinish"
		Me.btnFinish.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.btnFinish.Size = New System.Drawing.Size(193, 31)
		Me.btnFinish.TabIndex = 11
		Me.btnFinish.Text = "Finish"
		Me.btnFinish.UseVisualStyleBackColor = False
		Me.btnFinish.Visible = False
		'
		'lblActComplete
		'
		Me.lblActComplete.BackColor = System.Drawing.SystemColors.Control
		Me.lblActComplete.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblActComplete.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblActComplete.Location = New System.Drawing.Point(72, 67)
		Me.lblActComplete.Name = "lblActComplete"
		Me.lblActComplete.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblActComplete.Size = New System.Drawing.Size(345, 38)
		Me.lblActComplete.TabIndex = 23
		Me.lblActComplete.Text = "Your activation is complete. Press Finish to carry on with the installation proce" & _
			"ss."
		Me.lblActComplete.Visible = False
		'
		'lblPleaseWait
		'
		Me.lblPleaseWait.BackColor = System.Drawing.SystemColors.Control
		Me.lblPleaseWait.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPleaseWait.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPleaseWait.Location = New System.Drawing.Point(40, 22)
		Me.lblPleaseWait.Name = "lblPleaseWait"
		Me.lblPleaseWait.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPleaseWait.Size = New System.Drawing.Size(377, 60)
		Me.lblPleaseWait.TabIndex = 22
		Me.lblPleaseWait.Text = "Please wait while we activate your product. If your internet connection speed is s" & _
			"low then this can take a little while."
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Controls.Add(Me.gbOptional)
		Me.Frame3.Controls.Add(Me.txtFirstName)
		Me.Frame3.Controls.Add(Me.txtLastName)
		Me.Frame3.Controls.Add(Me.txtemail)
		Me.Frame3.Controls.Add(Me.firstnamelbl)
		Me.Frame3.Controls.Add(Me.Label5)
		Me.Frame3.Controls.Add(Me.Label6)
		Me.Frame3.Controls.Add(Me.Label7)
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(8, 15)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(441, 224)
		Me.Frame3.TabIndex = 16
		Me.Frame3.TabStop = False
		Me.Frame3.Text = "Please Complete More Details"
		Me.Frame3.Visible = False
		'
		'gbOptional
		'
		Me.gbOptional.Controls.Add(Me.txtState)
		Me.gbOptional.Controls.Add(Me.txtAddress)
		Me.gbOptional.Controls.Add(Me.cboCountry)
		Me.gbOptional.Controls.Add(Me.Label10)
		Me.gbOptional.Controls.Add(Me.txtPhone)
		Me.gbOptional.Controls.Add(Me.txtZip)
		Me.gbOptional.Controls.Add(Me.Label3)
		Me.gbOptional.Controls.Add(Me.Label9)
		Me.gbOptional.Controls.Add(Me.Label4)
		Me.gbOptional.Controls.Add(Me.Label8)
		Me.gbOptional.Controls.Add(Me.txtCity)
		Me.gbOptional.Controls.Add(Me.Label2)
		Me.gbOptional.Location = New System.Drawing.Point(4, 84)
		Me.gbOptional.Name = "gbOptional"
		Me.gbOptional.Size = New System.Drawing.Size(429, 132)
		Me.gbOptional.TabIndex = 3
		Me.gbOptional.TabStop = False
		Me.gbOptional.Text = "Your Address"
		'
		'txtState
		'
		Me.txtState.AcceptsReturn = True
		Me.txtState.BackColor = System.Drawing.SystemColors.Window
		Me.txtState.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtState.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtState.Location = New System.Drawing.Point(299, 80)
		Me.txtState.MaxLength = 0
		Me.txtState.Name = "txtState"
		Me.txtState.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtState.Size = New System.Drawing.Size(124, 20)
		Me.txtState.TabIndex = 3
		'
		'txtAddress
		'
		Me.txtAddress.AcceptsReturn = True
		Me.txtAddress.BackColor = System.Drawing.SystemColors.Window
		Me.txtAddress.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtAddress.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtAddress.Location = New System.Drawing.Point(63, 40)
		Me.txtAddress.MaxLength = 0
		Me.txtAddress.Multiline = True
		Me.txtAddress.Name = "txtAddress"
		Me.txtAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtAddress.Size = New System.Drawing.Size(360, 35)
		Me.txtAddress.TabIndex = 1
		'
		'cboCountry
		'
		Me.cboCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboCountry.FormattingEnabled = True
		Me.cboCountry.Items.AddRange(New Object() {
			StringTable.de(9500024), StringTable.de(9499980), StringTable.de(9499999), StringTable.de(9500077), StringTable.de(9500041),
			StringTable.de(9500059), StringTable.de(9500053), StringTable.de(9500158), StringTable.de(9500104), StringTable.de(9500101),
			StringTable.de(9500116), StringTable.de(9499698), StringTable.de(9499650), StringTable.de(9499676), StringTable.de(9499752),
			StringTable.de(9499763), StringTable.de(9499715), StringTable.de(9499741), StringTable.de(9499810), StringTable.de(9499836),
			StringTable.de(9499790), StringTable.de(9499807), StringTable.de(9499886), StringTable.de(9499896), StringTable.de(9499850),
			StringTable.de(9499847), StringTable.de(9499438), StringTable.de(9499448), StringTable.de(9499445), StringTable.de(9499399),
			StringTable.de(9499494), StringTable.de(9499459), StringTable.de(9499474), StringTable.de(9499567), StringTable.de(9499528),
			StringTable.de(9499545), StringTable.de(9499624), StringTable.de(9499647), StringTable.de(9499593), StringTable.de(9499608),
			StringTable.de(9499179), StringTable.de(9499172), StringTable.de(9499189), StringTable.de(9499166), StringTable.de(9499257),
			StringTable.de(9499252), StringTable.de(9499200), StringTable.de(9499307), StringTable.de(9499317), StringTable.de(9499268),
			StringTable.de(9499286), StringTable.de(9499365), StringTable.de(9499338), StringTable.de(9499349), StringTable.de(9498919),
			StringTable.de(9498929), StringTable.de(9498882), StringTable.de(9498903), StringTable.de(9498958), StringTable.de(9498968),
			StringTable.de(9499051), StringTable.de(9499066), StringTable.de(9499011), StringTable.de(9499106), StringTable.de(9499126),
			StringTable.de(9499072), StringTable.de(9499100), StringTable.de(9498658), StringTable.de(9498634), StringTable.de(9498628),
			StringTable.de(9498646), StringTable.de(9498721), StringTable.de(9498696), StringTable.de(9498716), StringTable.de(9498801),
			StringTable.de(9498764), StringTable.de(9498782), StringTable.de(9498859), StringTable.de(9498879), StringTable.de(9498822),
			StringTable.de(9498834), StringTable.de(9498415), StringTable.de(9498425), StringTable.de(9498379), StringTable.de(9498375),
			StringTable.de(9498391), StringTable.de(9498464), StringTable.de(9498480), StringTable.de(9498434), StringTable.de(9498457),
			StringTable.de(9498537), StringTable.de(9498552), StringTable.de(9498549), StringTable.de(9498521), StringTable.de(9498602),
			StringTable.de(9498598), StringTable.de(9498609), StringTable.de(9498563), StringTable.de(9498589), StringTable.de(9498153),
			StringTable.de(9498169), StringTable.de(9498164), StringTable.de(9498118), StringTable.de(9498132), StringTable.de(9498213),
			StringTable.de(9498225), StringTable.de(9498179), StringTable.de(9498207), StringTable.de(9498280), StringTable.de(9498277),
			StringTable.de(9498250), StringTable.de(9498246), StringTable.de(9498257), StringTable.de(9498337), StringTable.de(9498354),
			StringTable.de(9498307), StringTable.de(9498334), StringTable.de(9497899), StringTable.de(9497893), StringTable.de(9497911),
			StringTable.de(9497857), StringTable.de(9497885), StringTable.de(9497953), StringTable.de(9497969), StringTable.de(9497926),
			StringTable.de(9497942), StringTable.de(9498023), StringTable.de(9498032), StringTable.de(9498014), StringTable.de(9498089),
			StringTable.de(9498084), StringTable.de(9498096), StringTable.de(9498075), StringTable.de(9497640), StringTable.de(9497656),
			StringTable.de(9497610), StringTable.de(9497607), StringTable.de(9497617), StringTable.de(9497698), StringTable.de(9497725),
			StringTable.de(9497666), StringTable.de(9497683), StringTable.de(9497773), StringTable.de(9497778), StringTable.de(9497740),
			StringTable.de(9497836), StringTable.de(9497854), StringTable.de(9497819), StringTable.de(9497815), StringTable.de(9497392),
			StringTable.de(9497348), StringTable.de(9497450), StringTable.de(9497466), StringTable.de(9497462), StringTable.de(9497408),
			StringTable.de(9497439), StringTable.de(9497504), StringTable.de(9497482), StringTable.de(9497493), StringTable.de(9497574),
			StringTable.de(9497597), StringTable.de(9497548), StringTable.de(9497560), StringTable.de(9497132), StringTable.de(9497145),
			StringTable.de(9497088), StringTable.de(9497107), StringTable.de(9497198), StringTable.de(9497212), StringTable.de(9497159),
			StringTable.de(9497168), StringTable.de(9497251), StringTable.de(9497277), StringTable.de(9497219), StringTable.de(9497247),
			StringTable.de(9497340), StringTable.de(9497304), StringTable.de(9496874), StringTable.de(9496871), StringTable.de(9496880),
			StringTable.de(9496859), StringTable.de(9496942), StringTable.de(9496906), StringTable.de(9496920), StringTable.de(9497007),
			StringTable.de(9496975), StringTable.de(9497062), StringTable.de(9497074), StringTable.de(9497027), StringTable.de(9496623),
			StringTable.de(9496626), StringTable.de(9496589), StringTable.de(9496607), StringTable.de(9496680), StringTable.de(9496697),
			StringTable.de(9496652), StringTable.de(9496668), StringTable.de(9496739), StringTable.de(9496754), StringTable.de(9496717),
			StringTable.de(9496727), StringTable.de(9496801), StringTable.de(9496778), StringTable.de(9496788), StringTable.de(9496347),
			StringTable.de(9496425), StringTable.de(9496445), StringTable.de(9496393), StringTable.de(9496491), StringTable.de(9496506),
			StringTable.de(9496475), StringTable.de(9496468), StringTable.de(9496570), StringTable.de(9496566), StringTable.de(9496519),
			StringTable.de(9496109), StringTable.de(9496124), StringTable.de(9496075), StringTable.de(9496071), StringTable.de(9496170),
			StringTable.de(9496176), StringTable.de(9496155), StringTable.de(9496149), StringTable.de(9496230), StringTable.de(9496245),
			StringTable.de(9496212), StringTable.de(9496289), StringTable.de(9496306), StringTable.de(9496268), StringTable.de(9495851),
			StringTable.de(9495861), StringTable.de(9500024), StringTable.de(9495919), StringTable.de(9495874), StringTable.de(9495900),
			StringTable.de(9495981), StringTable.de(9495999), StringTable.de(9495942), StringTable.de(9495958), StringTable.de(9496032),
			StringTable.de(9496060), StringTable.de(9496004), StringTable.de(9495597), StringTable.de(9495609), StringTable.de(9495562)})
		Me.cboCountry.Location = New System.Drawing.Point(268, 104)
		Me.cboCountry.Name = "cboCountry"
		Me.cboCountry.Size = New System.Drawing.Size(155, 21)
		Me.cboCountry.TabIndex = 33
		'
		'Label10
		'
		Me.Label10.BackColor = System.Drawing.SystemColors.Control
		Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label10.Location = New System.Drawing.Point(214, 107)
		Me.Label10.Name = "Label10"
		Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label10.Size = New System.Drawing.Size(58, 16)
		Me.Label10.TabIndex = 32
		Me.Label10.Text = "Country :"
		'
		'txtPhone
		'
		Me.txtPhone.AcceptsReturn = True
		Me.txtPhone.BackColor = System.Drawing.SystemColors.Window
		Me.txtPhone.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPhone.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPhone.Location = New System.Drawing.Point(260, 14)
		Me.txtPhone.MaxLength = 0
		Me.txtPhone.Name = "txtPhone"
		Me.txtPhone.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPhone.Size = New System.Drawing.Size(163, 20)
		Me.txtPhone.TabIndex = 0
		'
		'txtZip
		'
		Me.txtZip.AcceptsReturn = True
		Me.txtZip.BackColor = System.Drawing.SystemColors.Window
		Me.txtZip.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtZip.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtZip.Location = New System.Drawing.Point(132, 104)
		Me.txtZip.MaxLength = 0
		Me.txtZip.Name = "txtZip"
		Me.txtZip.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtZip.Size = New System.Drawing.Size(76, 20)
		Me.txtZip.TabIndex = 4
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(8, 40)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(97, 16)
		Me.Label3.TabIndex = 24
		Me.Label3.Text = "Address :"
		'
		'Label9
		'
		Me.Label9.BackColor = System.Drawing.SystemColors.Control
		Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label9.Location = New System.Drawing.Point(9, 106)
		Me.Label9.Name = "Label9"
		Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label9.Size = New System.Drawing.Size(117, 16)
		Me.Label9.TabIndex = 30
		Me.Label9.Text = "Post Code / Zip :"
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(9, 83)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(48, 16)
		Me.Label4.TabIndex = 26
		Me.Label4.Text = "City :"
		'
		'Label8
		'
		Me.Label8.BackColor = System.Drawing.SystemColors.Control
		Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label8.Location = New System.Drawing.Point(215, 83)
		Me.Label8.Name = "Label8"
		Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label8.Size = New System.Drawing.Size(82, 16)
		Me.Label8.TabIndex = 28
		Me.Label8.Text = "State / Prov. :"
		'
		'txtCity
		'
		Me.txtCity.AcceptsReturn = True
		Me.txtCity.BackColor = System.Drawing.SystemColors.Window
		Me.txtCity.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtCity.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtCity.Location = New System.Drawing.Point(63, 80)
		Me.txtCity.MaxLength = 0
		Me.txtCity.Name = "txtCity"
		Me.txtCity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtCity.Size = New System.Drawing.Size(145, 20)
		Me.txtCity.TabIndex = 2
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(173, 15)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(81, 18)
		Me.Label2.TabIndex = 22
		Me.Label2.Text = "Phone :"
		'
		'txtFirstName
		'
		Me.txtFirstName.AcceptsReturn = True
		Me.txtFirstName.BackColor = System.Drawing.SystemColors.Window
		Me.txtFirstName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtFirstName.Enabled = False
		Me.txtFirstName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtFirstName.Location = New System.Drawing.Point(76, 35)
		Me.txtFirstName.MaxLength = 0
		Me.txtFirstName.Name = "txtFirstName"
		Me.txtFirstName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtFirstName.Size = New System.Drawing.Size(137, 20)
		Me.txtFirstName.TabIndex = 0
		'
		'txtLastName
		'
		Me.txtLastName.AcceptsReturn = True
		Me.txtLastName.BackColor = System.Drawing.SystemColors.Window
		Me.txtLastName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLastName.Enabled = False
		Me.txtLastName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLastName.Location = New System.Drawing.Point(280, 32)
		Me.txtLastName.MaxLength = 0
		Me.txtLastName.Name = "txtLastName"
		Me.txtLastName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLastName.Size = New System.Drawing.Size(153, 20)
		Me.txtLastName.TabIndex = 1
		'
		'txtemail
		'
		Me.txtemail.AcceptsReturn = True
		Me.txtemail.BackColor = System.Drawing.SystemColors.Window
		Me.txtemail.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtemail.Enabled = False
		Me.txtemail.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtemail.Location = New System.Drawing.Point(76, 59)
		Me.txtemail.MaxLength = 0
		Me.txtemail.Name = "txtemail"
		Me.txtemail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtemail.Size = New System.Drawing.Size(137, 20)
		Me.txtemail.TabIndex = 2
		'
		'firstnamelbl
		'
		Me.firstnamelbl.BackColor = System.Drawing.SystemColors.Control
		Me.firstnamelbl.Cursor = System.Windows.Forms.Cursors.Default
		Me.firstnamelbl.ForeColor = System.Drawing.Color.Blue
		Me.firstnamelbl.Location = New System.Drawing.Point(8, 34)
		Me.firstnamelbl.Name = "firstnamelbl"
		Me.firstnamelbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.firstnamelbl.Size = New System.Drawing.Size(153, 23)
		Me.firstnamelbl.TabIndex = 20
		Me.firstnamelbl.Text = "First Name :"
		'
		'Label5
		'
		Me.Label5.BackColor = System.Drawing.SystemColors.Control
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.ForeColor = System.Drawing.Color.Blue
		Me.Label5.Location = New System.Drawing.Point(5, 58)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(58, 19)
		Me.Label5.TabIndex = 19
		Me.Label5.Text = "Email :"
		'
		'Label6
		'
		Me.Label6.BackColor = System.Drawing.SystemColors.Control
		Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label6.ForeColor = System.Drawing.Color.Blue
		Me.Label6.Location = New System.Drawing.Point(219, 34)
		Me.Label6.Name = "Label6"
		Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label6.Size = New System.Drawing.Size(81, 16)
		Me.Label6.TabIndex = 18
		Me.Label6.Text = "Last Name :"
		'
		'Label7
		'
		Me.Label7.BackColor = System.Drawing.SystemColors.Control
		Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label7.Location = New System.Drawing.Point(81, 12)
		Me.Label7.Name = "Label7"
		Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label7.Size = New System.Drawing.Size(336, 22)
		Me.Label7.TabIndex = 17
		Me.Label7.Text = "In order to create your activation key, we need just a few more details from you." & _
			""
		'
		'frame1
		'
		Me.frame1.BackColor = System.Drawing.SystemColors.Control
		Me.frame1.Controls.Add(Me.txtRegWelcome)
		Me.frame1.Controls.Add(Me.cmbFoundOut)
		Me.frame1.Controls.Add(Me.txtSerial)
		Me.frame1.Controls.Add(Me.Frame2)
		Me.frame1.Controls.Add(Me.txterror)
		Me.frame1.Controls.Add(Me.lblFoundout)
		Me.frame1.Controls.Add(Me.label1)
		Me.frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frame1.Location = New System.Drawing.Point(8, 15)
		Me.frame1.Name = "frame1"
		Me.frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frame1.Size = New System.Drawing.Size(441, 224)
		Me.frame1.TabIndex = 0
		Me.frame1.TabStop = False
		Me.frame1.Text = "Activation Options"
		'
		'txtRegWelcome
		'
		Me.txtRegWelcome.AcceptsReturn = True
		Me.txtRegWelcome.BackColor = System.Drawing.SystemColors.ScrollBar
		Me.txtRegWelcome.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtRegWelcome.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtRegWelcome.Enabled = False
		Me.txtRegWelcome.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtRegWelcome.Location = New System.Drawing.Point(136, 22)
		Me.txtRegWelcome.MaxLength = 0
		Me.txtRegWelcome.Multiline = True
		Me.txtRegWelcome.Name = "txtRegWelcome"
		Me.txtRegWelcome.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtRegWelcome.Size = New System.Drawing.Size(297, 75)
		Me.txtRegWelcome.TabIndex = 24
		Me.txtRegWelcome.TabStop = False
		Me.txtRegWelcome.Text = StringTable.de(9495084)
		'
		'cmbFoundOut
		'
		Me.cmbFoundOut.BackColor = System.Drawing.SystemColors.Window
		Me.cmbFoundOut.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbFoundOut.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cmbFoundOut.Items.AddRange(New Object() {
			StringTable.de(9495225), StringTable.de(9495169), StringTable.de(9495186), StringTable.de(9495268),
			StringTable.de(9495242), StringTable.de(9495233), StringTable.de(9495262), StringTable.de(9494826),
			StringTable.de(9494846), StringTable.de(9494795), StringTable.de(9494789), StringTable.de(9501716),
			StringTable.de(9494888)})
		Me.cmbFoundOut.Location = New System.Drawing.Point(8, 149)
		Me.cmbFoundOut.Name = "cmbFoundOut"
		Me.cmbFoundOut.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbFoundOut.Size = New System.Drawing.Size(297, 21)
		Me.cmbFoundOut.TabIndex = 3
		Me.cmbFoundOut.Text = "-Please tell us where you found out about this-"
		'
		'txtSerial
		'
		Me.txtSerial.AcceptsReturn = True
		Me.txtSerial.BackColor = System.Drawing.SystemColors.Window
		Me.txtSerial.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtSerial.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtSerial.Location = New System.Drawing.Point(88, 104)
		Me.txtSerial.MaxLength = 0
		Me.txtSerial.Name = "txtSerial"
		Me.txtSerial.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtSerial.Size = New System.Drawing.Size(289, 20)
		Me.txtSerial.TabIndex = 2
		Me.txtSerial.Visible = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.Option2)
		Me.Frame2.Controls.Add(Me.Option1)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(8, 22)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(121, 75)
		Me.Frame2.TabIndex = 7
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "Please choose :"
		'
		'txterror
		'
		Me.txterror.BackColor = System.Drawing.SystemColors.Control
		Me.txterror.Cursor = System.Windows.Forms.Cursors.Default
		Me.txterror.ForeColor = System.Drawing.Color.Red
		Me.txterror.Location = New System.Drawing.Point(8, 186)
		Me.txterror.Name = "txterror"
		Me.txterror.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txterror.Size = New System.Drawing.Size(425, 23)
		Me.txterror.TabIndex = 25
		Me.txterror.Text = "Trial Period Expired - please activate"
		Me.txterror.Visible = False
		'
		'lblFoundout
		'
		Me.lblFoundout.BackColor = System.Drawing.SystemColors.Control
		Me.lblFoundout.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFoundout.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFoundout.Location = New System.Drawing.Point(8, 134)
		Me.lblFoundout.Name = "lblFoundout"
		Me.lblFoundout.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFoundout.Size = New System.Drawing.Size(225, 16)
		Me.lblFoundout.TabIndex = 10
		Me.lblFoundout.Text = "Where did you find out about this product ?"
		'
		'label1
		'
		Me.label1.BackColor = System.Drawing.SystemColors.Control
		Me.label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.label1.Location = New System.Drawing.Point(8, 104)
		Me.label1.Name = "label1"
		Me.label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.label1.Size = New System.Drawing.Size(217, 16)
		Me.label1.TabIndex = 9
		Me.label1.Text = "Serial Number"
		Me.label1.Visible = False
		'
		'frmRegister
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(456, 295)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Controls.Add(Me.btnBuy)
		Me.Controls.Add(Me.OKButton)
		Me.Controls.Add(Me.btnhelp)
		Me.Controls.Add(Me.frame1)
		Me.Controls.Add(Me.Frame4)
		Me.Controls.Add(Me.Frame3)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(184, 250)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmRegister"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Product Activation"
		Me.Frame4.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		Me.Frame3.PerformLayout()
		Me.gbOptional.ResumeLayout(False)
		Me.gbOptional.PerformLayout()
		Me.frame1.ResumeLayout(False)
		Me.frame1.PerformLayout()
		Me.Frame2.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents Label8 As System.Windows.Forms.Label
	Public WithEvents txtCity As System.Windows.Forms.TextBox
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents txtAddress As System.Windows.Forms.TextBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents txtPhone As System.Windows.Forms.TextBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents gbOptional As System.Windows.Forms.GroupBox
	Public WithEvents txtState As System.Windows.Forms.TextBox
	Friend WithEvents cboCountry As System.Windows.Forms.ComboBox
	Public WithEvents Label10 As System.Windows.Forms.Label
	Public WithEvents txtZip As System.Windows.Forms.TextBox
	Public WithEvents Label9 As System.Windows.Forms.Label
#End Region 
End Class
