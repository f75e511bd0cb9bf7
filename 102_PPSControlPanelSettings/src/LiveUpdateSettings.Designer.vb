<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LiveUpdateSettings
    Inherits PPSControlPannelBaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LiveUpdateSettings))
        Me.UiTab1 = New Janus.Windows.UI.Tab.UITab
        Me.UiTabPage1 = New Janus.Windows.UI.Tab.UITabPage
        Me.ButtonReset = New System.Windows.Forms.Button
        Me.CheckBoxNAV = New System.Windows.Forms.CheckBox
        Me.CheckBoxMET = New System.Windows.Forms.CheckBox
        Me.CheckBoxWX = New System.Windows.Forms.CheckBox
        Me.CheckBoxWindowsUpdates = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.UiTabPage2 = New Janus.Windows.UI.Tab.UITabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.NumericMinutes = New System.Windows.Forms.NumericUpDown
        Me.CheckBoxAutoSchedule = New System.Windows.Forms.CheckBox
        Me.CheckBoxOnLogin = New System.Windows.Forms.CheckBox
        Me.ButtonCreateSchedule = New Janus.Windows.EditControls.UIButton
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox
        Me.lblTopSettings = New System.Windows.Forms.Label
        Me.lblTopSchedule = New System.Windows.Forms.Label
        CType(Me.UiTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiTab1.SuspendLayout()
        Me.UiTabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.UiTabPage2.SuspendLayout()
        CType(Me.NumericMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UiTab1
        '
        Me.UiTab1.Location = New System.Drawing.Point(16, 24)
        Me.UiTab1.Name = "UiTab1"
        Me.UiTab1.Size = New System.Drawing.Size(665, 313)
        Me.UiTab1.TabIndex = 10
        Me.UiTab1.TabPages.AddRange(New Janus.Windows.UI.Tab.UITabPage() {Me.UiTabPage1, Me.UiTabPage2})
        '
        'UiTabPage1
        '
        Me.UiTabPage1.Controls.Add(Me.ButtonReset)
        Me.UiTabPage1.Controls.Add(Me.CheckBoxNAV)
        Me.UiTabPage1.Controls.Add(Me.CheckBoxMET)
        Me.UiTabPage1.Controls.Add(Me.CheckBoxWX)
        Me.UiTabPage1.Controls.Add(Me.CheckBoxWindowsUpdates)
        Me.UiTabPage1.Controls.Add(Me.GroupBox1)
        Me.UiTabPage1.Controls.Add(Me.ButtonCancel)
        Me.UiTabPage1.Controls.Add(Me.ButtonOk)
        Me.UiTabPage1.Location = New System.Drawing.Point(1, 21)
        Me.UiTabPage1.Name = "UiTabPage1"
        Me.UiTabPage1.Size = New System.Drawing.Size(661, 289)
        Me.UiTabPage1.TabStop = True
        Me.UiTabPage1.Text = "Settings"
        '
        'ButtonReset
        '
        Me.ButtonReset.Location = New System.Drawing.Point(332, 92)
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.Size = New System.Drawing.Size(110, 23)
        Me.ButtonReset.TabIndex = 17
        Me.ButtonReset.Text = "Reset LiveUpdate"
        Me.ButtonReset.UseVisualStyleBackColor = True
        '
        'CheckBoxNAV
        '
        Me.CheckBoxNAV.AutoSize = True
        Me.CheckBoxNAV.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxNAV.Checked = True
        Me.CheckBoxNAV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxNAV.Location = New System.Drawing.Point(20, 73)
        Me.CheckBoxNAV.Name = "CheckBoxNAV"
        Me.CheckBoxNAV.Size = New System.Drawing.Size(257, 17)
        Me.CheckBoxNAV.TabIndex = 16
        Me.CheckBoxNAV.Text = "Download NAV - Database and program updates"
        Me.CheckBoxNAV.UseVisualStyleBackColor = False
        '
        'CheckBoxMET
        '
        Me.CheckBoxMET.AutoSize = True
        Me.CheckBoxMET.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxMET.Checked = True
        Me.CheckBoxMET.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxMET.Location = New System.Drawing.Point(20, 50)
        Me.CheckBoxMET.Name = "CheckBoxMET"
        Me.CheckBoxMET.Size = New System.Drawing.Size(181, 17)
        Me.CheckBoxMET.TabIndex = 15
        Me.CheckBoxMET.Text = "Download MET - Wind and temp"
        Me.CheckBoxMET.UseVisualStyleBackColor = False
        '
        'CheckBoxWX
        '
        Me.CheckBoxWX.AutoSize = True
        Me.CheckBoxWX.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxWX.Checked = True
        Me.CheckBoxWX.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxWX.Location = New System.Drawing.Point(20, 27)
        Me.CheckBoxWX.Name = "CheckBoxWX"
        Me.CheckBoxWX.Size = New System.Drawing.Size(249, 17)
        Me.CheckBoxWX.TabIndex = 14
        Me.CheckBoxWX.Text = "Download WX - Metar, Taf, Tracks, Usercodes"
        Me.CheckBoxWX.UseVisualStyleBackColor = False
        '
        'CheckBoxWindowsUpdates
        '
        Me.CheckBoxWindowsUpdates.AutoSize = True
        Me.CheckBoxWindowsUpdates.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxWindowsUpdates.Checked = True
        Me.CheckBoxWindowsUpdates.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxWindowsUpdates.Location = New System.Drawing.Point(20, 96)
        Me.CheckBoxWindowsUpdates.Name = "CheckBoxWindowsUpdates"
        Me.CheckBoxWindowsUpdates.Size = New System.Drawing.Size(262, 17)
        Me.CheckBoxWindowsUpdates.TabIndex = 13
        Me.CheckBoxWindowsUpdates.Text = "Download updates for PPS Windows components"
        Me.CheckBoxWindowsUpdates.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(20, 129)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(422, 72)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GRIB Download area selection"
        Me.GroupBox1.Visible = False
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(19, 31)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(384, 21)
        Me.ComboBox1.TabIndex = 0
        Me.ComboBox1.Text = "PLEASE SELECT"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(209, 248)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(110, 27)
        Me.ButtonCancel.TabIndex = 11
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(344, 248)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(110, 27)
        Me.ButtonOk.TabIndex = 10
        Me.ButtonOk.Text = "OK"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'UiTabPage2
        '
        Me.UiTabPage2.Controls.Add(Me.Label1)
        Me.UiTabPage2.Controls.Add(Me.Label30)
        Me.UiTabPage2.Controls.Add(Me.NumericMinutes)
        Me.UiTabPage2.Controls.Add(Me.CheckBoxAutoSchedule)
        Me.UiTabPage2.Controls.Add(Me.CheckBoxOnLogin)
        Me.UiTabPage2.Controls.Add(Me.ButtonCreateSchedule)
        Me.UiTabPage2.Location = New System.Drawing.Point(1, 21)
        Me.UiTabPage2.Name = "UiTabPage2"
        Me.UiTabPage2.Size = New System.Drawing.Size(661, 289)
        Me.UiTabPage2.TabStop = True
        Me.UiTabPage2.Text = "Schedule"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(26, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(234, 13)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "Create Download Schedule for PPS LiveUpdate"
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.Color.Transparent
        Me.Label30.Location = New System.Drawing.Point(414, 116)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(64, 16)
        Me.Label30.TabIndex = 30
        Me.Label30.Text = "minutes"
        '
        'NumericMinutes
        '
        Me.NumericMinutes.Location = New System.Drawing.Point(342, 116)
        Me.NumericMinutes.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.NumericMinutes.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericMinutes.Name = "NumericMinutes"
        Me.NumericMinutes.Size = New System.Drawing.Size(64, 20)
        Me.NumericMinutes.TabIndex = 29
        Me.NumericMinutes.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'CheckBoxAutoSchedule
        '
        Me.CheckBoxAutoSchedule.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxAutoSchedule.Checked = True
        Me.CheckBoxAutoSchedule.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAutoSchedule.Location = New System.Drawing.Point(158, 116)
        Me.CheckBoxAutoSchedule.Name = "CheckBoxAutoSchedule"
        Me.CheckBoxAutoSchedule.Size = New System.Drawing.Size(176, 16)
        Me.CheckBoxAutoSchedule.TabIndex = 28
        Me.CheckBoxAutoSchedule.Text = "Automatically download every"
        Me.CheckBoxAutoSchedule.UseVisualStyleBackColor = False
        '
        'CheckBoxOnLogin
        '
        Me.CheckBoxOnLogin.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxOnLogin.Location = New System.Drawing.Point(158, 92)
        Me.CheckBoxOnLogin.Name = "CheckBoxOnLogin"
        Me.CheckBoxOnLogin.Size = New System.Drawing.Size(344, 16)
        Me.CheckBoxOnLogin.TabIndex = 27
        Me.CheckBoxOnLogin.Text = "Automatically download every time the computer starts up"
        Me.CheckBoxOnLogin.UseVisualStyleBackColor = False
        '
        'ButtonCreateSchedule
        '
        Me.ButtonCreateSchedule.Location = New System.Drawing.Point(235, 241)
        Me.ButtonCreateSchedule.Name = "ButtonCreateSchedule"
        Me.ButtonCreateSchedule.Size = New System.Drawing.Size(192, 32)
        Me.ButtonCreateSchedule.TabIndex = 31
        Me.ButtonCreateSchedule.Text = "Create Schedule"
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox1.Controls.Add(Me.UiTab1)
        Me.UiGroupBox1.Location = New System.Drawing.Point(12, 74)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(698, 395)
        Me.UiGroupBox1.TabIndex = 11
        Me.UiGroupBox1.Text = "PPS LiveUpdate Settings"
        Me.UiGroupBox1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2007
        '
        'lblTopSettings
        '
        Me.lblTopSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTopSettings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTopSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTopSettings.Location = New System.Drawing.Point(0, 0)
        Me.lblTopSettings.Name = "lblTopSettings"
        Me.lblTopSettings.Padding = New System.Windows.Forms.Padding(5)
        Me.lblTopSettings.Size = New System.Drawing.Size(722, 40)
        Me.lblTopSettings.TabIndex = 12
        Me.lblTopSettings.Text = "Settings for the PPS LiveUpdate program"
        Me.lblTopSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTopSettings.Visible = False
        '
        'lblTopSchedule
        '
        Me.lblTopSchedule.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTopSchedule.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTopSchedule.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTopSchedule.Location = New System.Drawing.Point(0, 40)
        Me.lblTopSchedule.Name = "lblTopSchedule"
        Me.lblTopSchedule.Padding = New System.Windows.Forms.Padding(5)
        Me.lblTopSchedule.Size = New System.Drawing.Size(722, 40)
        Me.lblTopSchedule.TabIndex = 20
        Me.lblTopSchedule.Text = resources.GetString("lblTopSchedule.Text")
        Me.lblTopSchedule.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTopSchedule.Visible = False
        '
        'LiveUpdateSettings
        '
        Me.ClientSize = New System.Drawing.Size(722, 502)
        Me.Controls.Add(Me.lblTopSchedule)
        Me.Controls.Add(Me.lblTopSettings)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LiveUpdateSettings"
        Me.Text = "PPS LiveUpdate Settings"
        CType(Me.UiTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiTab1.ResumeLayout(False)
        Me.UiTabPage1.ResumeLayout(False)
        Me.UiTabPage1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.UiTabPage2.ResumeLayout(False)
        Me.UiTabPage2.PerformLayout()
        CType(Me.NumericMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UiTab1 As Janus.Windows.UI.Tab.UITab
    Friend WithEvents UiTabPage1 As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents UiTabPage2 As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents ButtonReset As System.Windows.Forms.Button
    Friend WithEvents CheckBoxNAV As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxMET As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxWX As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxWindowsUpdates As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents lblTopSettings As System.Windows.Forms.Label
    Friend WithEvents lblTopSchedule As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents NumericMinutes As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxAutoSchedule As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOnLogin As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonCreateSchedule As Janus.Windows.EditControls.UIButton
End Class
