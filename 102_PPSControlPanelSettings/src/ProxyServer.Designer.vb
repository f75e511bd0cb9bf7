<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxyServer
     Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProxyServer))
        Me.RadioDefault = New System.Windows.Forms.RadioButton()
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextPassword = New System.Windows.Forms.TextBox()
        Me.TextUser = New System.Windows.Forms.TextBox()
        Me.CheckAuth = New System.Windows.Forms.CheckBox()
        Me.RadioYes = New System.Windows.Forms.RadioButton()
        Me.RadioNo = New System.Windows.Forms.RadioButton()
        Me.RadioAuto = New System.Windows.Forms.RadioButton()
        Me.TextPort = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TextAddress = New System.Windows.Forms.TextBox()
        Me.UiButton1 = New Janus.Windows.EditControls.UIButton()
        Me.TrackBarTimeout = New System.Windows.Forms.TrackBar()
        Me.TextBoxHTTPServer = New System.Windows.Forms.TextBox()
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.cmbAutoProxyType = New System.Windows.Forms.ComboBox()
        Me.UiGroupBox2 = New Janus.Windows.EditControls.UIGroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.UiGroupBox3 = New Janus.Windows.EditControls.UIGroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelWSVersion = New System.Windows.Forms.Label()
        Me.UiGroupBox4 = New Janus.Windows.EditControls.UIGroupBox()
        Me.lblNotConnected = New System.Windows.Forms.Label()
        CType(Me.TrackBarTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        CType(Me.UiGroupBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox2.SuspendLayout()
        CType(Me.UiGroupBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox3.SuspendLayout()
        CType(Me.UiGroupBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'RadioDefault
        '
        Me.RadioDefault.Location = New System.Drawing.Point(220, 80)
        Me.RadioDefault.Name = "RadioDefault"
        Me.RadioDefault.Size = New System.Drawing.Size(114, 18)
        Me.RadioDefault.TabIndex = 55
        Me.RadioDefault.Text = "Default proxy Server"
        Me.RadioDefault.Visible = False
        '
        'LabelMessage
        '
        Me.LabelMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelMessage.Location = New System.Drawing.Point(0, 0)
        Me.LabelMessage.Name = "LabelMessage"
        Me.LabelMessage.Size = New System.Drawing.Size(744, 55)
        Me.LabelMessage.TabIndex = 54
        Me.LabelMessage.Text = "A company network may use a proxy server to reach the internet.  Please contact y" &
    "our network administrator to get the settings needed for proxy configuration."
        Me.LabelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(19, 149)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 18)
        Me.Label10.TabIndex = 53
        Me.Label10.Text = "Port"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(19, 241)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(67, 19)
        Me.Label11.TabIndex = 52
        Me.Label11.Text = "Password"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(19, 213)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(67, 19)
        Me.Label12.TabIndex = 51
        Me.Label12.Text = "Username"
        '
        'TextPassword
        '
        Me.TextPassword.Enabled = False
        Me.TextPassword.Location = New System.Drawing.Point(86, 241)
        Me.TextPassword.Name = "TextPassword"
        Me.TextPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextPassword.Size = New System.Drawing.Size(298, 22)
        Me.TextPassword.TabIndex = 50
        '
        'TextUser
        '
        Me.TextUser.Enabled = False
        Me.TextUser.Location = New System.Drawing.Point(86, 213)
        Me.TextUser.Name = "TextUser"
        Me.TextUser.Size = New System.Drawing.Size(298, 22)
        Me.TextUser.TabIndex = 49
        '
        'CheckAuth
        '
        Me.CheckAuth.Location = New System.Drawing.Point(19, 186)
        Me.CheckAuth.Name = "CheckAuth"
        Me.CheckAuth.Size = New System.Drawing.Size(221, 18)
        Me.CheckAuth.TabIndex = 48
        Me.CheckAuth.Text = "Use Proxy username/password"
        '
        'RadioYes
        '
        Me.RadioYes.Location = New System.Drawing.Point(19, 80)
        Me.RadioYes.Name = "RadioYes"
        Me.RadioYes.Size = New System.Drawing.Size(192, 18)
        Me.RadioYes.TabIndex = 47
        Me.RadioYes.Text = "Specific proxy server"
        '
        'RadioNo
        '
        Me.RadioNo.Location = New System.Drawing.Point(19, 54)
        Me.RadioNo.Name = "RadioNo"
        Me.RadioNo.Size = New System.Drawing.Size(192, 19)
        Me.RadioNo.TabIndex = 46
        Me.RadioNo.Text = "No proxy server"
        '
        'RadioAuto
        '
        Me.RadioAuto.Checked = True
        Me.RadioAuto.Location = New System.Drawing.Point(19, 29)
        Me.RadioAuto.Name = "RadioAuto"
        Me.RadioAuto.Size = New System.Drawing.Size(192, 18)
        Me.RadioAuto.TabIndex = 45
        Me.RadioAuto.TabStop = True
        Me.RadioAuto.Text = "Automatic proxy detection"
        '
        'TextPort
        '
        Me.TextPort.Enabled = False
        Me.TextPort.Location = New System.Drawing.Point(77, 149)
        Me.TextPort.Name = "TextPort"
        Me.TextPort.Size = New System.Drawing.Size(48, 22)
        Me.TextPort.TabIndex = 44
        Me.TextPort.Text = "80"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(19, 121)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(58, 19)
        Me.Label13.TabIndex = 43
        Me.Label13.Text = "Address"
        '
        'TextAddress
        '
        Me.TextAddress.Enabled = False
        Me.TextAddress.Location = New System.Drawing.Point(77, 121)
        Me.TextAddress.Name = "TextAddress"
        Me.TextAddress.Size = New System.Drawing.Size(307, 22)
        Me.TextAddress.TabIndex = 42
        Me.TextAddress.Text = "10.10.10.197"
        '
        'UiButton1
        '
        Me.UiButton1.Location = New System.Drawing.Point(125, 451)
        Me.UiButton1.Name = "UiButton1"
        Me.UiButton1.Size = New System.Drawing.Size(387, 46)
        Me.UiButton1.TabIndex = 56
        Me.UiButton1.Text = "Test settings and apply if successful"
        Me.UiButton1.VisualStyle = Janus.Windows.UI.VisualStyle.Office2007
        '
        'TrackBarTimeout
        '
        Me.TrackBarTimeout.LargeChange = 1000
        Me.TrackBarTimeout.Location = New System.Drawing.Point(10, 18)
        Me.TrackBarTimeout.Maximum = 60000
        Me.TrackBarTimeout.Minimum = 3000
        Me.TrackBarTimeout.Name = "TrackBarTimeout"
        Me.TrackBarTimeout.Size = New System.Drawing.Size(240, 56)
        Me.TrackBarTimeout.SmallChange = 5000
        Me.TrackBarTimeout.TabIndex = 1
        Me.TrackBarTimeout.TickFrequency = 1000
        Me.TrackBarTimeout.Value = 10000
        '
        'TextBoxHTTPServer
        '
        Me.TextBoxHTTPServer.Location = New System.Drawing.Point(10, 18)
        Me.TextBoxHTTPServer.Name = "TextBoxHTTPServer"
        Me.TextBoxHTTPServer.Size = New System.Drawing.Size(240, 22)
        Me.TextBoxHTTPServer.TabIndex = 60
        Me.TextBoxHTTPServer.Text = "http://www.flightdocs.example"
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Controls.Add(Me.cmbAutoProxyType)
        Me.UiGroupBox1.Controls.Add(Me.RadioDefault)
        Me.UiGroupBox1.Controls.Add(Me.Label10)
        Me.UiGroupBox1.Controls.Add(Me.Label11)
        Me.UiGroupBox1.Controls.Add(Me.Label12)
        Me.UiGroupBox1.Controls.Add(Me.TextPassword)
        Me.UiGroupBox1.Controls.Add(Me.RadioNo)
        Me.UiGroupBox1.Controls.Add(Me.TextUser)
        Me.UiGroupBox1.Controls.Add(Me.RadioAuto)
        Me.UiGroupBox1.Controls.Add(Me.CheckAuth)
        Me.UiGroupBox1.Controls.Add(Me.RadioYes)
        Me.UiGroupBox1.Controls.Add(Me.TextPort)
        Me.UiGroupBox1.Controls.Add(Me.TextAddress)
        Me.UiGroupBox1.Controls.Add(Me.Label13)
        Me.UiGroupBox1.Location = New System.Drawing.Point(48, 46)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(547, 296)
        Me.UiGroupBox1.TabIndex = 63
        Me.UiGroupBox1.Text = "Proxy Server Settings"
        Me.UiGroupBox1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2003
        '
        'cmbAutoProxyType
        '
        Me.cmbAutoProxyType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbAutoProxyType.FormattingEnabled = True
        Me.cmbAutoProxyType.Location = New System.Drawing.Point(218, 28)
        Me.cmbAutoProxyType.Name = "cmbAutoProxyType"
        Me.cmbAutoProxyType.Size = New System.Drawing.Size(116, 24)
        Me.cmbAutoProxyType.TabIndex = 56
        '
        'UiGroupBox2
        '
        Me.UiGroupBox2.Controls.Add(Me.Label1)
        Me.UiGroupBox2.Controls.Add(Me.TrackBarTimeout)
        Me.UiGroupBox2.Location = New System.Drawing.Point(48, 348)
        Me.UiGroupBox2.Name = "UiGroupBox2"
        Me.UiGroupBox2.Size = New System.Drawing.Size(259, 77)
        Me.UiGroupBox2.TabIndex = 64
        Me.UiGroupBox2.Text = "Network Timeout"
        Me.UiGroupBox2.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2003
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "3 sec                                           60 sec"
        '
        'UiGroupBox3
        '
        Me.UiGroupBox3.Controls.Add(Me.Label2)
        Me.UiGroupBox3.Controls.Add(Me.LabelWSVersion)
        Me.UiGroupBox3.Controls.Add(Me.TextBoxHTTPServer)
        Me.UiGroupBox3.Location = New System.Drawing.Point(336, 348)
        Me.UiGroupBox3.Name = "UiGroupBox3"
        Me.UiGroupBox3.Size = New System.Drawing.Size(259, 77)
        Me.UiGroupBox3.TabIndex = 65
        Me.UiGroupBox3.Text = "Server"
        Me.UiGroupBox3.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2003
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 17)
        Me.Label2.TabIndex = 68
        Me.Label2.Text = "WS Version:"
        '
        'LabelWSVersion
        '
        Me.LabelWSVersion.AutoSize = True
        Me.LabelWSVersion.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LabelWSVersion.Location = New System.Drawing.Point(94, 45)
        Me.LabelWSVersion.Name = "LabelWSVersion"
        Me.LabelWSVersion.Size = New System.Drawing.Size(82, 17)
        Me.LabelWSVersion.TabIndex = 67
        Me.LabelWSVersion.Text = "WS Version"
        '
        'UiGroupBox4
        '
        Me.UiGroupBox4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox4.Controls.Add(Me.lblNotConnected)
        Me.UiGroupBox4.Controls.Add(Me.UiButton1)
        Me.UiGroupBox4.Controls.Add(Me.UiGroupBox1)
        Me.UiGroupBox4.Controls.Add(Me.UiGroupBox2)
        Me.UiGroupBox4.Controls.Add(Me.UiGroupBox3)
        Me.UiGroupBox4.Icon = CType(resources.GetObject("UiGroupBox4.Icon"), System.Drawing.Icon)
        Me.UiGroupBox4.Location = New System.Drawing.Point(51, 56)
        Me.UiGroupBox4.Name = "UiGroupBox4"
        Me.UiGroupBox4.Size = New System.Drawing.Size(638, 534)
        Me.UiGroupBox4.TabIndex = 66
        Me.UiGroupBox4.Text = "Proxy and Network settings"
        Me.UiGroupBox4.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2003
        '
        'lblNotConnected
        '
        Me.lblNotConnected.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblNotConnected.Location = New System.Drawing.Point(152, 502)
        Me.lblNotConnected.Name = "lblNotConnected"
        Me.lblNotConnected.Size = New System.Drawing.Size(330, 23)
        Me.lblNotConnected.TabIndex = 66
        Me.lblNotConnected.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ProxyServer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(746, 599)
        Me.Controls.Add(Me.UiGroupBox4)
        Me.Controls.Add(Me.LabelMessage)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ProxyServer"
        Me.Text = "Proxy server and IP settings"
        CType(Me.TrackBarTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.UiGroupBox1.PerformLayout()
        CType(Me.UiGroupBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox2.ResumeLayout(False)
        Me.UiGroupBox2.PerformLayout()
        CType(Me.UiGroupBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox3.ResumeLayout(False)
        Me.UiGroupBox3.PerformLayout()
        CType(Me.UiGroupBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RadioDefault As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TextPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextUser As System.Windows.Forms.TextBox
    Friend WithEvents CheckAuth As System.Windows.Forms.CheckBox
    Friend WithEvents RadioYes As System.Windows.Forms.RadioButton
    Friend WithEvents RadioNo As System.Windows.Forms.RadioButton
    Friend WithEvents RadioAuto As System.Windows.Forms.RadioButton
    Friend WithEvents TextPort As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TextAddress As System.Windows.Forms.TextBox
    Friend WithEvents UiButton1 As Janus.Windows.EditControls.UIButton
    Friend WithEvents TrackBarTimeout As System.Windows.Forms.TrackBar
    Friend WithEvents TextBoxHTTPServer As System.Windows.Forms.TextBox
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents UiGroupBox2 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents UiGroupBox3 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents LabelMessage As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelWSVersion As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblNotConnected As System.Windows.Forms.Label
    Friend WithEvents cmbAutoProxyType As System.Windows.Forms.ComboBox
    Friend WithEvents UiGroupBox4 As Janus.Windows.EditControls.UIGroupBox
End Class
