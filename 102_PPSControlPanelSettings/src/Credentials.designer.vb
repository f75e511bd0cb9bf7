<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Credentials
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Credentials))
        Dim UiComboBoxItem1 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem2 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem3 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem4 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem5 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem6 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem7 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem8 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem9 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem10 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Me.TextContactPhone = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TextContactName = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TextDescription = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TbPassword = New System.Windows.Forms.TextBox()
        Me.TbUsername = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.UiButtonOK = New Janus.Windows.EditControls.UIButton()
        Me.UiButtonCancel = New Janus.Windows.EditControls.UIButton()
        Me.ComboBoxAccount = New Janus.Windows.EditControls.UIComboBox()
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.UiButtonBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TBppspath = New System.Windows.Forms.TextBox()
        Me.LabelPPSName = New System.Windows.Forms.Label()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextContactPhone
        '
        Me.TextContactPhone.Location = New System.Drawing.Point(128, 280)
        Me.TextContactPhone.Name = "TextContactPhone"
        Me.TextContactPhone.Size = New System.Drawing.Size(168, 20)
        Me.TextContactPhone.TabIndex = 6
        Me.TextContactPhone.Visible = False
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(16, 280)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(80, 18)
        Me.Label26.TabIndex = 37
        Me.Label26.Text = "Contact Phone"
        Me.Label26.Visible = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(16, 256)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(96, 18)
        Me.Label19.TabIndex = 36
        Me.Label19.Text = "Contact Name"
        '
        'TextContactName
        '
        Me.TextContactName.Location = New System.Drawing.Point(128, 256)
        Me.TextContactName.Name = "TextContactName"
        Me.TextContactName.Size = New System.Drawing.Size(168, 20)
        Me.TextContactName.TabIndex = 5
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(16, 171)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(280, 60)
        Me.Label24.TabIndex = 34
        Me.Label24.Text = "Please enter a description (at least 5 characters) and contact that will identify this computer for support and licence issues. For example your name or the location of the computer."
        '
        'TextDescription
        '
        Me.TextDescription.Location = New System.Drawing.Point(128, 232)
        Me.TextDescription.Name = "TextDescription"
        Me.TextDescription.Size = New System.Drawing.Size(168, 20)
        Me.TextDescription.TabIndex = 4
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(16, 232)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(72, 26)
        Me.Label16.TabIndex = 32
        Me.Label16.Text = "Description"
        '
        'Label21
        '
        Me.Label21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label21.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        Me.Label21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label21.Location = New System.Drawing.Point(0, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(600, 32)
        Me.Label21.TabIndex = 31
        Me.Label21.Text = "Manage your accounts.  Select the account you wish to change and apply the changes by clicking the OK button."
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 64)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 16)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Account"
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(335, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 138)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 112)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 16)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Password"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 24)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Username"
        '
        'TbPassword
        '
        Me.TbPassword.Location = New System.Drawing.Point(128, 112)
        Me.TbPassword.Name = "TbPassword"
        Me.TbPassword.PasswordChar = "*"c
        Me.TbPassword.Size = New System.Drawing.Size(168, 20)
        Me.TbPassword.TabIndex = 2
        '
        'TbUsername
        '
        Me.TbUsername.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TbUsername.Location = New System.Drawing.Point(128, 88)
        Me.TbUsername.Name = "TbUsername"
        Me.TbUsername.Size = New System.Drawing.Size(168, 20)
        Me.TbUsername.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(16, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(256, 40)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Please enter your CrewBriefing Username and password if you wish to use CrewBriefing."
        '
        'UiButtonOK
        '
        Me.UiButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.UiButtonOK.Location = New System.Drawing.Point(296, 312)
        Me.UiButtonOK.Name = "UiButtonOK"
        Me.UiButtonOK.Size = New System.Drawing.Size(160, 34)
        Me.UiButtonOK.TabIndex = 8
        Me.UiButtonOK.Text = "OK"
        Me.UiButtonOK.VisualStyle = CType(4, Janus.Windows.UI.VisualStyle)
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.UiButtonCancel.Location = New System.Drawing.Point(64, 312)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(160, 34)
        Me.UiButtonCancel.TabIndex = 7
        Me.UiButtonCancel.Text = "Cancel"
        Me.UiButtonCancel.VisualStyle = CType(4, Janus.Windows.UI.VisualStyle)
        '
        'ComboBoxAccount
        '
        UiComboBoxItem1.FormatStyle.Alpha = 0
        UiComboBoxItem1.IsSeparator = False
        UiComboBoxItem1.Text = "Default"
        UiComboBoxItem1.Value = "Default"
        UiComboBoxItem2.FormatStyle.Alpha = 0
        UiComboBoxItem2.IsSeparator = False
        UiComboBoxItem2.Text = "Second"
        UiComboBoxItem2.Value = "Second"
        UiComboBoxItem3.FormatStyle.Alpha = 0
        UiComboBoxItem3.IsSeparator = False
        UiComboBoxItem3.Text = "Third"
        UiComboBoxItem3.Value = "Third"
        UiComboBoxItem4.FormatStyle.Alpha = 0
        UiComboBoxItem4.IsSeparator = False
        UiComboBoxItem4.Text = "Fourth"
        UiComboBoxItem4.Value = "Fourth"
        UiComboBoxItem5.FormatStyle.Alpha = 0
        UiComboBoxItem5.IsSeparator = False
        UiComboBoxItem5.Text = "Fifth"
        UiComboBoxItem5.Value = "Fifth"
        UiComboBoxItem6.FormatStyle.Alpha = 0
        UiComboBoxItem6.IsSeparator = False
        UiComboBoxItem6.Text = "Sixth"
        UiComboBoxItem6.Value = "Sixth"
        UiComboBoxItem7.FormatStyle.Alpha = 0
        UiComboBoxItem7.IsSeparator = False
        UiComboBoxItem7.Text = "Seventh"
        UiComboBoxItem7.Value = "Seventh"
        UiComboBoxItem8.FormatStyle.Alpha = 0
        UiComboBoxItem8.IsSeparator = False
        UiComboBoxItem8.Text = "Eighth"
        UiComboBoxItem8.Value = "Eighth"
        UiComboBoxItem9.FormatStyle.Alpha = 0
        UiComboBoxItem9.IsSeparator = False
        UiComboBoxItem9.Text = "Ninth"
        UiComboBoxItem9.Value = "Ninth"
        UiComboBoxItem10.FormatStyle.Alpha = 0
        UiComboBoxItem10.IsSeparator = False
        UiComboBoxItem10.Text = "Tenth"
        UiComboBoxItem10.Value = "Tenth"
        Me.ComboBoxAccount.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {UiComboBoxItem1, UiComboBoxItem2, UiComboBoxItem3, UiComboBoxItem4, UiComboBoxItem5, UiComboBoxItem6, UiComboBoxItem7, UiComboBoxItem8, UiComboBoxItem9, UiComboBoxItem10})
        Me.ComboBoxAccount.Location = New System.Drawing.Point(128, 64)
        Me.ComboBoxAccount.Name = "ComboBoxAccount"
        Me.ComboBoxAccount.Size = New System.Drawing.Size(168, 20)
        Me.ComboBoxAccount.TabIndex = 0
        Me.ComboBoxAccount.VisualStyle = CType(4, Janus.Windows.UI.VisualStyle)
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox1.Controls.Add(Me.UiButtonBrowse)
        Me.UiGroupBox1.Controls.Add(Me.Label2)
        Me.UiGroupBox1.Controls.Add(Me.TBppspath)
        Me.UiGroupBox1.Controls.Add(Me.LabelPPSName)
        Me.UiGroupBox1.Controls.Add(Me.Label8)
        Me.UiGroupBox1.Controls.Add(Me.Label6)
        Me.UiGroupBox1.Controls.Add(Me.UiButtonCancel)
        Me.UiGroupBox1.Controls.Add(Me.ComboBoxAccount)
        Me.UiGroupBox1.Controls.Add(Me.Label16)
        Me.UiGroupBox1.Controls.Add(Me.TextDescription)
        Me.UiGroupBox1.Controls.Add(Me.Label24)
        Me.UiGroupBox1.Controls.Add(Me.TextContactName)
        Me.UiGroupBox1.Controls.Add(Me.Label19)
        Me.UiGroupBox1.Controls.Add(Me.Label26)
        Me.UiGroupBox1.Controls.Add(Me.TextContactPhone)
        Me.UiGroupBox1.Controls.Add(Me.TbPassword)
        Me.UiGroupBox1.Controls.Add(Me.TbUsername)
        Me.UiGroupBox1.Controls.Add(Me.Label9)
        Me.UiGroupBox1.Controls.Add(Me.Label7)
        Me.UiGroupBox1.Controls.Add(Me.UiButtonOK)
        Me.UiGroupBox1.Controls.Add(Me.Label1)
        Me.UiGroupBox1.Icon = CType(resources.GetObject("UiGroupBox1.Icon"), System.Drawing.Icon)
        Me.UiGroupBox1.Location = New System.Drawing.Point(28, 44)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(536, 352)
        Me.UiGroupBox1.TabIndex = 0
        Me.UiGroupBox1.Text = "Credentials"
        Me.UiGroupBox1.VisualStyle = CType(2, Janus.Windows.UI.Dock.PanelVisualStyle)
        '
        'UiButtonBrowse
        '
        Me.UiButtonBrowse.Location = New System.Drawing.Point(302, 133)
        Me.UiButtonBrowse.Name = "UiButtonBrowse"
        Me.UiButtonBrowse.Size = New System.Drawing.Size(26, 23)
        Me.UiButtonBrowse.TabIndex = 45
        Me.UiButtonBrowse.TabStop = False
        Me.UiButtonBrowse.Text = "..."
        Me.UiButtonBrowse.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 138)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 44
        Me.Label2.Text = "PPS Path"
        '
        'TBppspath
        '
        Me.TBppspath.Location = New System.Drawing.Point(128, 135)
        Me.TBppspath.Name = "TBppspath"
        Me.TBppspath.Size = New System.Drawing.Size(168, 20)
        Me.TBppspath.TabIndex = 3
        '
        'LabelPPSName
        '
        Me.LabelPPSName.AutoSize = True
        Me.LabelPPSName.Location = New System.Drawing.Point(131, 142)
        Me.LabelPPSName.Name = "LabelPPSName"
        Me.LabelPPSName.Size = New System.Drawing.Size(0, 13)
        Me.LabelPPSName.TabIndex = 42
        '
        'Credentials
        '
        Me.AcceptButton = Me.UiButtonOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.UiButtonCancel
        Me.ClientSize = New System.Drawing.Size(594, 431)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Controls.Add(Me.Label21)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Credentials"
        Me.Text = "CrewBriefing Credentials"
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.UiGroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TextContactPhone As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TextContactName As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TextDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TbPassword As System.Windows.Forms.TextBox
    Friend WithEvents TbUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents UiButtonOK As Janus.Windows.EditControls.UIButton
    Friend WithEvents UiButtonCancel As Janus.Windows.EditControls.UIButton
    Friend WithEvents ComboBoxAccount As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents LabelPPSName As System.Windows.Forms.Label
    Friend WithEvents UiButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TBppspath As System.Windows.Forms.TextBox
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
End Class
