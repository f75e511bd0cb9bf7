<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedSettings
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedSettings))
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.UiTab1 = New Janus.Windows.UI.Tab.UITab()
        Me.UITabFlightlogUpload = New Janus.Windows.UI.Tab.UITabPage()
        Me.CheckBoxSpecialEncoding = New System.Windows.Forms.CheckBox()
        Me.CheckBoxWarn = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSilent = New System.Windows.Forms.CheckBox()
        Me.UITabDocumentUpload = New Janus.Windows.UI.Tab.UITabPage()
        Me.CheckBoxPromptForFilename = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TextCBUpload = New System.Windows.Forms.TextBox()
        Me.CheckDeleteFiles = New System.Windows.Forms.CheckBox()
        Me.CheckDocUploadShow = New System.Windows.Forms.CheckBox()
        Me.UITabMiscellaneous = New Janus.Windows.UI.Tab.UITabPage()
        Me.CheckBoxUploadLog = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoCreateRA = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.UITabSecurity = New Janus.Windows.UI.Tab.UITabPage()
        Me.bunUpdateCodes = New System.Windows.Forms.Button()
        Me.chkNewCodeRegSystem = New System.Windows.Forms.CheckBox()
        Me.txtSettingsPassword = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtControlPanelPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UITabLiveUpdate = New Janus.Windows.UI.Tab.UITabPage()
        Me.TextBoxLiveUpdateSwitch = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.UITabSQLServer = New Janus.Windows.UI.Tab.UITabPage()
        Me.PanelExternalSQL = New System.Windows.Forms.Panel()
        Me.btnSQLSettingsActivate = New System.Windows.Forms.Button()
        Me.TextBoxLog = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListBoxDatabases = New System.Windows.Forms.ListBox()
        Me.btnSQLSettingsTest = New System.Windows.Forms.Button()
        Me.TextBoxExPassword = New System.Windows.Forms.TextBox()
        Me.TextBoxExUsername = New System.Windows.Forms.TextBox()
        Me.TextBoxExServer = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSQLDbMngr = New System.Windows.Forms.Button()
        Me.CheckBoxUserInstance = New System.Windows.Forms.CheckBox()
        Me.CheckBoxUseExternalSQL = New System.Windows.Forms.CheckBox()
        Me.UITabPPSStart = New Janus.Windows.UI.Tab.UITabPage()
        Me.chbUse32Bit = New System.Windows.Forms.CheckBox()
        Me.TextBoxPPSCommandLine = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBoxShowPPS = New System.Windows.Forms.CheckBox()
        Me.UITabErrorHandling = New Janus.Windows.UI.Tab.UITabPage()
        Me.CheckBoxSendErrors = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBoxSMTPPassword = New System.Windows.Forms.TextBox()
        Me.TextBoxSMTPUsername = New System.Windows.Forms.TextBox()
        Me.ButtonSMTPTest = New System.Windows.Forms.Button()
        Me.TextBoxSMTPServer = New System.Windows.Forms.TextBox()
        Me.TextBoxSMTPErrorMailAddress = New System.Windows.Forms.TextBox()
        Me.UITabPrinting2 = New Janus.Windows.UI.Tab.UITabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.NumericUpDownDeletePDFDays = New System.Windows.Forms.NumericUpDown()
        Me.UITabPrinting = New Janus.Windows.UI.Tab.UITabPage()
        Me.ButtonSelectFolder = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TextBoxPrintFolder = New System.Windows.Forms.TextBox()
        Me.UITabFlightList = New Janus.Windows.UI.Tab.UITabPage()
        Me.cbActivateCleanupOldFlight = New System.Windows.Forms.CheckBox()
        Me.cbEnableFlightList = New System.Windows.Forms.CheckBox()
        Me.txtDraftFlightsCleanup = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.UiButtonOK = New Janus.Windows.EditControls.UIButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialogPrintFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.TimeLinePrintDocument1 = New Janus.Windows.TimeLine.TimeLinePrintDocument()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        CType(Me.UiTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiTab1.SuspendLayout()
        Me.UITabFlightlogUpload.SuspendLayout()
        Me.UITabDocumentUpload.SuspendLayout()
        Me.UITabMiscellaneous.SuspendLayout()
        Me.UITabSecurity.SuspendLayout()
        Me.UITabLiveUpdate.SuspendLayout()
        Me.UITabSQLServer.SuspendLayout()
        Me.PanelExternalSQL.SuspendLayout()
        Me.UITabPPSStart.SuspendLayout()
        Me.UITabErrorHandling.SuspendLayout()
        Me.UITabPrinting2.SuspendLayout()
        CType(Me.NumericUpDownDeletePDFDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UITabPrinting.SuspendLayout()
        Me.UITabFlightList.SuspendLayout()
        Me.SuspendLayout()
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox1.Controls.Add(Me.UiTab1)
        Me.UiGroupBox1.Controls.Add(Me.UiButtonOK)
        Me.UiGroupBox1.Location = New System.Drawing.Point(12, 74)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(698, 397)
        Me.UiGroupBox1.TabIndex = 0
        Me.UiGroupBox1.Text = "Advanced Settings"
        Me.UiGroupBox1.VisualStyle = CType(2, Janus.Windows.UI.Dock.PanelVisualStyle)
        '
        'UiTab1
        '
        Me.UiTab1.Location = New System.Drawing.Point(16, 24)
        Me.UiTab1.Name = "UiTab1"
        Me.UiTab1.Size = New System.Drawing.Size(659, 327)
        Me.UiTab1.TabIndex = 18
        Me.UiTab1.TabPages.AddRange(New Janus.Windows.UI.Tab.UITabPage() {Me.UITabFlightlogUpload, Me.UITabDocumentUpload, Me.UITabMiscellaneous, Me.UITabSecurity, Me.UITabLiveUpdate, Me.UITabSQLServer, Me.UITabPPSStart, Me.UITabErrorHandling, Me.UITabPrinting2, Me.UITabPrinting, Me.UITabFlightList})
        '
        'UITabFlightlogUpload
        '
        Me.UITabFlightlogUpload.Controls.Add(Me.CheckBoxSpecialEncoding)
        Me.UITabFlightlogUpload.Controls.Add(Me.CheckBoxWarn)
        Me.UITabFlightlogUpload.Controls.Add(Me.CheckBoxSilent)
        Me.UITabFlightlogUpload.Key = "UITabFlightlogUpload"
        Me.UITabFlightlogUpload.Location = New System.Drawing.Point(1, 21)
        Me.UITabFlightlogUpload.Name = "UITabFlightlogUpload"
        Me.UITabFlightlogUpload.Size = New System.Drawing.Size(655, 303)
        Me.UITabFlightlogUpload.TabStop = True
        Me.UITabFlightlogUpload.Text = "Flightlog Upload"
        '
        'CheckBoxSpecialEncoding
        '
        Me.CheckBoxSpecialEncoding.AutoSize = True
        Me.CheckBoxSpecialEncoding.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxSpecialEncoding.Location = New System.Drawing.Point(24, 77)
        Me.CheckBoxSpecialEncoding.Name = "CheckBoxSpecialEncoding"
        Me.CheckBoxSpecialEncoding.Size = New System.Drawing.Size(230, 17)
        Me.CheckBoxSpecialEncoding.TabIndex = 19
        Me.CheckBoxSpecialEncoding.Text = My.Resources.TextResources.UseWindows1252Encoding
        Me.CheckBoxSpecialEncoding.UseVisualStyleBackColor = False
        '
        'CheckBoxWarn
        '
        Me.CheckBoxWarn.AutoSize = True
        Me.CheckBoxWarn.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxWarn.Location = New System.Drawing.Point(24, 54)
        Me.CheckBoxWarn.Name = "CheckBoxWarn"
        Me.CheckBoxWarn.Size = New System.Drawing.Size(436, 17)
        Me.CheckBoxWarn.TabIndex = 18
        Me.CheckBoxWarn.Text = "Warn before uploading flights that have already been downloaded by CrewBriefing user"
        Me.CheckBoxWarn.UseVisualStyleBackColor = False
        '
        'CheckBoxSilent
        '
        Me.CheckBoxSilent.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxSilent.Location = New System.Drawing.Point(24, 24)
        Me.CheckBoxSilent.Name = "CheckBoxSilent"
        Me.CheckBoxSilent.Size = New System.Drawing.Size(152, 24)
        Me.CheckBoxSilent.TabIndex = 17
        Me.CheckBoxSilent.Text = "Force Silent-mode"
        Me.CheckBoxSilent.UseVisualStyleBackColor = False
        '
        'UITabDocumentUpload
        '
        Me.UITabDocumentUpload.Controls.Add(Me.CheckBoxPromptForFilename)
        Me.UITabDocumentUpload.Controls.Add(Me.Label20)
        Me.UITabDocumentUpload.Controls.Add(Me.TextCBUpload)
        Me.UITabDocumentUpload.Controls.Add(Me.CheckDeleteFiles)
        Me.UITabDocumentUpload.Controls.Add(Me.CheckDocUploadShow)
        Me.UITabDocumentUpload.Key = "UITabDocumentUpload"
        Me.UITabDocumentUpload.Location = New System.Drawing.Point(1, 21)
        Me.UITabDocumentUpload.Name = "UITabDocumentUpload"
        Me.UITabDocumentUpload.Size = New System.Drawing.Size(655, 303)
        Me.UITabDocumentUpload.TabStop = True
        Me.UITabDocumentUpload.Text = "Document Upload"
        '
        'CheckBoxPromptForFilename
        '
        Me.CheckBoxPromptForFilename.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxPromptForFilename.Location = New System.Drawing.Point(16, 80)
        Me.CheckBoxPromptForFilename.Name = "CheckBoxPromptForFilename"
        Me.CheckBoxPromptForFilename.Size = New System.Drawing.Size(328, 24)
        Me.CheckBoxPromptForFilename.TabIndex = 9
        Me.CheckBoxPromptForFilename.Text = "Prompt for file name when printing to PDF"
        Me.CheckBoxPromptForFilename.UseVisualStyleBackColor = False
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Location = New System.Drawing.Point(16, 120)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(96, 16)
        Me.Label20.TabIndex = 8
        Me.Label20.Text = "PDF Directory"
        '
        'TextCBUpload
        '
        Me.TextCBUpload.Location = New System.Drawing.Point(120, 120)
        Me.TextCBUpload.Name = "TextCBUpload"
        Me.TextCBUpload.Size = New System.Drawing.Size(128, 20)
        Me.TextCBUpload.TabIndex = 7
        '
        'CheckDeleteFiles
        '
        Me.CheckDeleteFiles.BackColor = System.Drawing.Color.Transparent
        Me.CheckDeleteFiles.Location = New System.Drawing.Point(16, 32)
        Me.CheckDeleteFiles.Name = "CheckDeleteFiles"
        Me.CheckDeleteFiles.Size = New System.Drawing.Size(304, 48)
        Me.CheckDeleteFiles.TabIndex = 6
        Me.CheckDeleteFiles.Text = "Move files to uploaded-directory after upload. (only applies to files uploaded from default directory)"
        Me.CheckDeleteFiles.UseVisualStyleBackColor = False
        '
        'CheckDocUploadShow
        '
        Me.CheckDocUploadShow.BackColor = System.Drawing.Color.Transparent
        Me.CheckDocUploadShow.Location = New System.Drawing.Point(16, 190)
        Me.CheckDocUploadShow.Name = "CheckDocUploadShow"
        Me.CheckDocUploadShow.Size = New System.Drawing.Size(216, 16)
        Me.CheckDocUploadShow.TabIndex = 5
        Me.CheckDocUploadShow.Text = "Only show future flights"
        Me.CheckDocUploadShow.UseVisualStyleBackColor = False
        Me.CheckDocUploadShow.Visible = False
        '
        'UITabMiscellaneous
        '
        Me.UITabMiscellaneous.Controls.Add(Me.CheckBoxUploadLog)
        Me.UITabMiscellaneous.Controls.Add(Me.CheckBoxAutoCreateRA)
        Me.UITabMiscellaneous.Controls.Add(Me.Label18)
        Me.UITabMiscellaneous.Key = "UITabMiscellaneous"
        Me.UITabMiscellaneous.Location = New System.Drawing.Point(1, 21)
        Me.UITabMiscellaneous.Name = "UITabMiscellaneous"
        Me.UITabMiscellaneous.Size = New System.Drawing.Size(534, 250)
        Me.UITabMiscellaneous.TabStop = True
        Me.UITabMiscellaneous.TabVisible = False
        Me.UITabMiscellaneous.Text = "Miscellaneous"
        '
        'CheckBoxUploadLog
        '
        Me.CheckBoxUploadLog.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxUploadLog.Checked = True
        Me.CheckBoxUploadLog.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxUploadLog.Location = New System.Drawing.Point(24, 84)
        Me.CheckBoxUploadLog.Name = "CheckBoxUploadLog"
        Me.CheckBoxUploadLog.Size = New System.Drawing.Size(88, 16)
        Me.CheckBoxUploadLog.TabIndex = 9
        Me.CheckBoxUploadLog.Text = "Upload Log"
        Me.CheckBoxUploadLog.UseVisualStyleBackColor = False
        Me.CheckBoxUploadLog.Visible = False
        '
        'CheckBoxAutoCreateRA
        '
        Me.CheckBoxAutoCreateRA.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxAutoCreateRA.Location = New System.Drawing.Point(294, 18)
        Me.CheckBoxAutoCreateRA.Name = "CheckBoxAutoCreateRA"
        Me.CheckBoxAutoCreateRA.Size = New System.Drawing.Size(168, 24)
        Me.CheckBoxAutoCreateRA.TabIndex = 8
        Me.CheckBoxAutoCreateRA.Text = "Auto-create analysis"
        Me.CheckBoxAutoCreateRA.UseVisualStyleBackColor = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label18.Location = New System.Drawing.Point(8, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(280, 24)
        Me.Label18.TabIndex = 7
        Me.Label18.Text = "Aircraft Performance Group, Inc."
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UITabSecurity
        '
        Me.UITabSecurity.Controls.Add(Me.bunUpdateCodes)
        Me.UITabSecurity.Controls.Add(Me.chkNewCodeRegSystem)
        Me.UITabSecurity.Controls.Add(Me.txtSettingsPassword)
        Me.UITabSecurity.Controls.Add(Me.Label17)
        Me.UITabSecurity.Controls.Add(Me.txtControlPanelPassword)
        Me.UITabSecurity.Controls.Add(Me.Label2)
        Me.UITabSecurity.Key = "UITabSecurity"
        Me.UITabSecurity.Location = New System.Drawing.Point(1, 21)
        Me.UITabSecurity.Name = "UITabSecurity"
        Me.UITabSecurity.Size = New System.Drawing.Size(655, 303)
        Me.UITabSecurity.TabStop = True
        Me.UITabSecurity.Text = "Security"
        '
        'bunUpdateCodes
        '
        Me.bunUpdateCodes.Location = New System.Drawing.Point(26, 223)
        Me.bunUpdateCodes.Name = "bunUpdateCodes"
        Me.bunUpdateCodes.Size = New System.Drawing.Size(154, 23)
        Me.bunUpdateCodes.TabIndex = 5
        Me.bunUpdateCodes.Text = "Update Codes"
        Me.bunUpdateCodes.UseVisualStyleBackColor = True
        Me.bunUpdateCodes.Visible = False
        '
        'chkNewCodeRegSystem
        '
        Me.chkNewCodeRegSystem.AutoSize = True
        Me.chkNewCodeRegSystem.Location = New System.Drawing.Point(26, 199)
        Me.chkNewCodeRegSystem.Name = "chkNewCodeRegSystem"
        Me.chkNewCodeRegSystem.Size = New System.Drawing.Size(154, 17)
        Me.chkNewCodeRegSystem.TabIndex = 4
        Me.chkNewCodeRegSystem.Text = "Use New Code reg. system"
        Me.chkNewCodeRegSystem.UseVisualStyleBackColor = True
        Me.chkNewCodeRegSystem.Visible = False
        '
        'txtSettingsPassword
        '
        Me.txtSettingsPassword.Location = New System.Drawing.Point(26, 137)
        Me.txtSettingsPassword.Name = "txtSettingsPassword"
        Me.txtSettingsPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSettingsPassword.Size = New System.Drawing.Size(222, 20)
        Me.txtSettingsPassword.TabIndex = 3
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(23, 102)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(376, 13)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "Block access to Settings (this program) with password: (blank for no password)"
        '
        'txtControlPanelPassword
        '
        Me.txtControlPanelPassword.Location = New System.Drawing.Point(26, 59)
        Me.txtControlPanelPassword.Name = "txtControlPanelPassword"
        Me.txtControlPanelPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtControlPanelPassword.Size = New System.Drawing.Size(222, 20)
        Me.txtControlPanelPassword.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(23, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(390, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Block access to SelnoTix Control Panel with password: (blank for no password)"
        '
        'UITabLiveUpdate
        '
        Me.UITabLiveUpdate.Controls.Add(Me.TextBoxLiveUpdateSwitch)
        Me.UITabLiveUpdate.Controls.Add(Me.Label3)
        Me.UITabLiveUpdate.Key = "UITabLiveUpdate"
        Me.UITabLiveUpdate.Location = New System.Drawing.Point(1, 21)
        Me.UITabLiveUpdate.Name = "UITabLiveUpdate"
        Me.UITabLiveUpdate.Size = New System.Drawing.Size(655, 303)
        Me.UITabLiveUpdate.TabStop = True
        Me.UITabLiveUpdate.Text = "Live Update"
        '
        'TextBoxLiveUpdateSwitch
        '
        Me.TextBoxLiveUpdateSwitch.Location = New System.Drawing.Point(17, 39)
        Me.TextBoxLiveUpdateSwitch.Name = "TextBoxLiveUpdateSwitch"
        Me.TextBoxLiveUpdateSwitch.Size = New System.Drawing.Size(405, 20)
        Me.TextBoxLiveUpdateSwitch.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(15, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(148, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Live Update Command switch"
        '
        'UITabSQLServer
        '
        Me.UITabSQLServer.Controls.Add(Me.PanelExternalSQL)
        Me.UITabSQLServer.Controls.Add(Me.btnSQLDbMngr)
        Me.UITabSQLServer.Controls.Add(Me.CheckBoxUserInstance)
        Me.UITabSQLServer.Controls.Add(Me.CheckBoxUseExternalSQL)
        Me.UITabSQLServer.Key = "UITabSQLServer"
        Me.UITabSQLServer.Location = New System.Drawing.Point(1, 21)
        Me.UITabSQLServer.Name = "UITabSQLServer"
        Me.UITabSQLServer.Size = New System.Drawing.Size(655, 303)
        Me.UITabSQLServer.TabStop = True
        Me.UITabSQLServer.Text = "SQL Server"
        '
        'PanelExternalSQL
        '
        Me.PanelExternalSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelExternalSQL.BackColor = System.Drawing.Color.Transparent
        Me.PanelExternalSQL.Controls.Add(Me.btnSQLSettingsActivate)
        Me.PanelExternalSQL.Controls.Add(Me.TextBoxLog)
        Me.PanelExternalSQL.Controls.Add(Me.Label7)
        Me.PanelExternalSQL.Controls.Add(Me.ListBoxDatabases)
        Me.PanelExternalSQL.Controls.Add(Me.btnSQLSettingsTest)
        Me.PanelExternalSQL.Controls.Add(Me.TextBoxExPassword)
        Me.PanelExternalSQL.Controls.Add(Me.TextBoxExUsername)
        Me.PanelExternalSQL.Controls.Add(Me.TextBoxExServer)
        Me.PanelExternalSQL.Controls.Add(Me.Label6)
        Me.PanelExternalSQL.Controls.Add(Me.Label5)
        Me.PanelExternalSQL.Controls.Add(Me.Label4)
        Me.PanelExternalSQL.Location = New System.Drawing.Point(14, 70)
        Me.PanelExternalSQL.Name = "PanelExternalSQL"
        Me.PanelExternalSQL.Size = New System.Drawing.Size(626, 197)
        Me.PanelExternalSQL.TabIndex = 36
        '
        'btnSQLSettingsActivate
        '
        Me.btnSQLSettingsActivate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSQLSettingsActivate.Enabled = False
        Me.btnSQLSettingsActivate.Location = New System.Drawing.Point(530, 164)
        Me.btnSQLSettingsActivate.Name = "btnSQLSettingsActivate"
        Me.btnSQLSettingsActivate.Size = New System.Drawing.Size(86, 22)
        Me.btnSQLSettingsActivate.TabIndex = 45
        Me.btnSQLSettingsActivate.Text = "Activate"
        Me.btnSQLSettingsActivate.UseVisualStyleBackColor = True
        '
        'TextBoxLog
        '
        Me.TextBoxLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxLog.Location = New System.Drawing.Point(304, 8)
        Me.TextBoxLog.Multiline = True
        Me.TextBoxLog.Name = "TextBoxLog"
        Me.TextBoxLog.ReadOnly = True
        Me.TextBoxLog.Size = New System.Drawing.Size(312, 150)
        Me.TextBoxLog.TabIndex = 44
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(2, 94)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(58, 13)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "Databases"
        '
        'ListBoxDatabases
        '
        Me.ListBoxDatabases.FormattingEnabled = True
        Me.ListBoxDatabases.Location = New System.Drawing.Point(76, 85)
        Me.ListBoxDatabases.Name = "ListBoxDatabases"
        Me.ListBoxDatabases.Size = New System.Drawing.Size(222, 69)
        Me.ListBoxDatabases.TabIndex = 42
        '
        'btnSQLSettingsTest
        '
        Me.btnSQLSettingsTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSQLSettingsTest.Location = New System.Drawing.Point(443, 164)
        Me.btnSQLSettingsTest.Name = "btnSQLSettingsTest"
        Me.btnSQLSettingsTest.Size = New System.Drawing.Size(81, 22)
        Me.btnSQLSettingsTest.TabIndex = 41
        Me.btnSQLSettingsTest.Text = "Test"
        Me.btnSQLSettingsTest.UseVisualStyleBackColor = True
        '
        'TextBoxExPassword
        '
        Me.TextBoxExPassword.Location = New System.Drawing.Point(76, 59)
        Me.TextBoxExPassword.Name = "TextBoxExPassword"
        Me.TextBoxExPassword.Size = New System.Drawing.Size(222, 20)
        Me.TextBoxExPassword.TabIndex = 40
        Me.TextBoxExPassword.Text = "YOUR_SQL_PASSWORD"
        '
        'TextBoxExUsername
        '
        Me.TextBoxExUsername.Location = New System.Drawing.Point(76, 33)
        Me.TextBoxExUsername.Name = "TextBoxExUsername"
        Me.TextBoxExUsername.Size = New System.Drawing.Size(222, 20)
        Me.TextBoxExUsername.TabIndex = 39
        Me.TextBoxExUsername.Text = "PPS"
        '
        'TextBoxExServer
        '
        Me.TextBoxExServer.Location = New System.Drawing.Point(76, 7)
        Me.TextBoxExServer.Name = "TextBoxExServer"
        Me.TextBoxExServer.Size = New System.Drawing.Size(222, 20)
        Me.TextBoxExServer.TabIndex = 38
        Me.TextBoxExServer.Text = ".\PPSCLIENT"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(4, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 13)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "Password"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(2, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 13)
        Me.Label5.TabIndex = 36
        Me.Label5.Text = "Username"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(2, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 35
        Me.Label4.Text = "Server"
        '
        'btnSQLDbMngr
        '
        Me.btnSQLDbMngr.Location = New System.Drawing.Point(18, 273)
        Me.btnSQLDbMngr.Name = "btnSQLDbMngr"
        Me.btnSQLDbMngr.Size = New System.Drawing.Size(81, 22)
        Me.btnSQLDbMngr.TabIndex = 35
        Me.btnSQLDbMngr.Text = "DB Manager"
        Me.btnSQLDbMngr.UseVisualStyleBackColor = True
        '
        'CheckBoxUserInstance
        '
        Me.CheckBoxUserInstance.AutoSize = True
        Me.CheckBoxUserInstance.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxUserInstance.Checked = True
        Me.CheckBoxUserInstance.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxUserInstance.Location = New System.Drawing.Point(14, 13)
        Me.CheckBoxUserInstance.Name = "CheckBoxUserInstance"
        Me.CheckBoxUserInstance.Size = New System.Drawing.Size(298, 17)
        Me.CheckBoxUserInstance.TabIndex = 23
        Me.CheckBoxUserInstance.Text = "Use User Instance of SQL Server when using local server"
        Me.CheckBoxUserInstance.UseVisualStyleBackColor = False
        '
        'CheckBoxUseExternalSQL
        '
        Me.CheckBoxUseExternalSQL.AutoSize = True
        Me.CheckBoxUseExternalSQL.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxUseExternalSQL.Location = New System.Drawing.Point(14, 47)
        Me.CheckBoxUseExternalSQL.Name = "CheckBoxUseExternalSQL"
        Me.CheckBoxUseExternalSQL.Size = New System.Drawing.Size(143, 17)
        Me.CheckBoxUseExternalSQL.TabIndex = 22
        Me.CheckBoxUseExternalSQL.Text = "Use external SQL Server"
        Me.CheckBoxUseExternalSQL.UseVisualStyleBackColor = False
        '
        'UITabPPSStart
        '
        Me.UITabPPSStart.Controls.Add(Me.chbUse32Bit)
        Me.UITabPPSStart.Controls.Add(Me.TextBoxPPSCommandLine)
        Me.UITabPPSStart.Controls.Add(Me.Label8)
        Me.UITabPPSStart.Controls.Add(Me.CheckBoxShowPPS)
        Me.UITabPPSStart.Key = "UITabPPSStart"
        Me.UITabPPSStart.Location = New System.Drawing.Point(1, 21)
        Me.UITabPPSStart.Name = "UITabPPSStart"
        Me.UITabPPSStart.Size = New System.Drawing.Size(655, 303)
        Me.UITabPPSStart.TabStop = True
        Me.UITabPPSStart.Text = "PPS Start"
        '
        'chbUse32Bit
        '
        Me.chbUse32Bit.AutoSize = True
        Me.chbUse32Bit.BackColor = System.Drawing.Color.Transparent
        Me.chbUse32Bit.Location = New System.Drawing.Point(18, 112)
        Me.chbUse32Bit.Name = "chbUse32Bit"
        Me.chbUse32Bit.Size = New System.Drawing.Size(147, 17)
        Me.chbUse32Bit.TabIndex = 3
        Me.chbUse32Bit.Text = "Use 32 bit version of PPS"
        Me.chbUse32Bit.UseVisualStyleBackColor = False
        '
        'TextBoxPPSCommandLine
        '
        Me.TextBoxPPSCommandLine.Location = New System.Drawing.Point(18, 76)
        Me.TextBoxPPSCommandLine.Name = "TextBoxPPSCommandLine"
        Me.TextBoxPPSCommandLine.Size = New System.Drawing.Size(486, 20)
        Me.TextBoxPPSCommandLine.TabIndex = 2
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(15, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(142, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "PPS Start command options:"
        '
        'CheckBoxShowPPS
        '
        Me.CheckBoxShowPPS.AutoSize = True
        Me.CheckBoxShowPPS.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxShowPPS.Location = New System.Drawing.Point(18, 19)
        Me.CheckBoxShowPPS.Name = "CheckBoxShowPPS"
        Me.CheckBoxShowPPS.Size = New System.Drawing.Size(167, 17)
        Me.CheckBoxShowPPS.TabIndex = 0
        Me.CheckBoxShowPPS.Text = "Show PPS Start in Tray Menu"
        Me.CheckBoxShowPPS.UseVisualStyleBackColor = False
        '
        'UITabErrorHandling
        '
        Me.UITabErrorHandling.Controls.Add(Me.CheckBoxSendErrors)
        Me.UITabErrorHandling.Controls.Add(Me.Label13)
        Me.UITabErrorHandling.Controls.Add(Me.Label12)
        Me.UITabErrorHandling.Controls.Add(Me.Label11)
        Me.UITabErrorHandling.Controls.Add(Me.Label10)
        Me.UITabErrorHandling.Controls.Add(Me.TextBoxSMTPPassword)
        Me.UITabErrorHandling.Controls.Add(Me.TextBoxSMTPUsername)
        Me.UITabErrorHandling.Controls.Add(Me.ButtonSMTPTest)
        Me.UITabErrorHandling.Controls.Add(Me.TextBoxSMTPServer)
        Me.UITabErrorHandling.Controls.Add(Me.TextBoxSMTPErrorMailAddress)
        Me.UITabErrorHandling.Key = "UITabErrorHandling"
        Me.UITabErrorHandling.Location = New System.Drawing.Point(1, 21)
        Me.UITabErrorHandling.Name = "UITabErrorHandling"
        Me.UITabErrorHandling.Size = New System.Drawing.Size(655, 303)
        Me.UITabErrorHandling.TabStop = True
        Me.UITabErrorHandling.Text = "Error Handling"
        '
        'CheckBoxSendErrors
        '
        Me.CheckBoxSendErrors.AutoSize = True
        Me.CheckBoxSendErrors.BackColor = System.Drawing.Color.White
        Me.CheckBoxSendErrors.Location = New System.Drawing.Point(28, 30)
        Me.CheckBoxSendErrors.Name = "CheckBoxSendErrors"
        Me.CheckBoxSendErrors.Size = New System.Drawing.Size(375, 17)
        Me.CheckBoxSendErrors.TabIndex = 10
        Me.CheckBoxSendErrors.Text = "Send Error messages to Email (please test account before you enable this)"
        Me.CheckBoxSendErrors.UseVisualStyleBackColor = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(25, 73)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(73, 13)
        Me.Label13.TabIndex = 9
        Me.Label13.Text = "Email Address"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(24, 197)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(141, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "SMTP Password (if required)"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(24, 151)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(143, 13)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "SMTP Username (if required)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(24, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(71, 13)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "SMTP Server"
        '
        'TextBoxSMTPPassword
        '
        Me.TextBoxSMTPPassword.Location = New System.Drawing.Point(27, 213)
        Me.TextBoxSMTPPassword.Name = "TextBoxSMTPPassword"
        Me.TextBoxSMTPPassword.Size = New System.Drawing.Size(287, 20)
        Me.TextBoxSMTPPassword.TabIndex = 5
        '
        'TextBoxSMTPUsername
        '
        Me.TextBoxSMTPUsername.Location = New System.Drawing.Point(28, 174)
        Me.TextBoxSMTPUsername.Name = "TextBoxSMTPUsername"
        Me.TextBoxSMTPUsername.Size = New System.Drawing.Size(286, 20)
        Me.TextBoxSMTPUsername.TabIndex = 4
        '
        'ButtonSMTPTest
        '
        Me.ButtonSMTPTest.Location = New System.Drawing.Point(344, 213)
        Me.ButtonSMTPTest.Name = "ButtonSMTPTest"
        Me.ButtonSMTPTest.Size = New System.Drawing.Size(66, 20)
        Me.ButtonSMTPTest.TabIndex = 3
        Me.ButtonSMTPTest.Text = "test"
        Me.ButtonSMTPTest.UseVisualStyleBackColor = True
        '
        'TextBoxSMTPServer
        '
        Me.TextBoxSMTPServer.Location = New System.Drawing.Point(27, 128)
        Me.TextBoxSMTPServer.Name = "TextBoxSMTPServer"
        Me.TextBoxSMTPServer.Size = New System.Drawing.Size(287, 20)
        Me.TextBoxSMTPServer.TabIndex = 2
        '
        'TextBoxSMTPErrorMailAddress
        '
        Me.TextBoxSMTPErrorMailAddress.Location = New System.Drawing.Point(27, 89)
        Me.TextBoxSMTPErrorMailAddress.Name = "TextBoxSMTPErrorMailAddress"
        Me.TextBoxSMTPErrorMailAddress.Size = New System.Drawing.Size(287, 20)
        Me.TextBoxSMTPErrorMailAddress.TabIndex = 1
        '
        'UITabPrinting2
        '
        Me.UITabPrinting2.Controls.Add(Me.Label9)
        Me.UITabPrinting2.Controls.Add(Me.NumericUpDownDeletePDFDays)
        Me.UITabPrinting2.Key = "UITabPrinting2"
        Me.UITabPrinting2.Location = New System.Drawing.Point(1, 21)
        Me.UITabPrinting2.Name = "UITabPrinting2"
        Me.UITabPrinting2.Size = New System.Drawing.Size(655, 303)
        Me.UITabPrinting2.TabStop = True
        Me.UITabPrinting2.TabVisible = False
        Me.UITabPrinting2.Text = "Printing"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(14, 32)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(248, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Delete print-preview PDF files after number of days:"
        '
        'NumericUpDownDeletePDFDays
        '
        Me.NumericUpDownDeletePDFDays.Location = New System.Drawing.Point(277, 25)
        Me.NumericUpDownDeletePDFDays.Name = "NumericUpDownDeletePDFDays"
        Me.NumericUpDownDeletePDFDays.Size = New System.Drawing.Size(50, 20)
        Me.NumericUpDownDeletePDFDays.TabIndex = 0
        '
        'UITabPrinting
        '
        Me.UITabPrinting.Controls.Add(Me.ButtonSelectFolder)
        Me.UITabPrinting.Controls.Add(Me.Label14)
        Me.UITabPrinting.Controls.Add(Me.TextBoxPrintFolder)
        Me.UITabPrinting.Key = "UITabPrinting"
        Me.UITabPrinting.Location = New System.Drawing.Point(1, 21)
        Me.UITabPrinting.Name = "UITabPrinting"
        Me.UITabPrinting.Size = New System.Drawing.Size(655, 303)
        Me.UITabPrinting.TabStop = True
        Me.UITabPrinting.Text = "Printing"
        '
        'ButtonSelectFolder
        '
        Me.ButtonSelectFolder.Location = New System.Drawing.Point(334, 73)
        Me.ButtonSelectFolder.Name = "ButtonSelectFolder"
        Me.ButtonSelectFolder.Size = New System.Drawing.Size(88, 20)
        Me.ButtonSelectFolder.TabIndex = 3
        Me.ButtonSelectFolder.Text = "Select Folder"
        Me.ButtonSelectFolder.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(12, 57)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(101, 13)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Custom Print Folder:"
        '
        'TextBoxPrintFolder
        '
        Me.TextBoxPrintFolder.Enabled = False
        Me.TextBoxPrintFolder.Location = New System.Drawing.Point(15, 73)
        Me.TextBoxPrintFolder.Name = "TextBoxPrintFolder"
        Me.TextBoxPrintFolder.Size = New System.Drawing.Size(313, 20)
        Me.TextBoxPrintFolder.TabIndex = 1
        '
        'UITabFlightList
        '
        Me.UITabFlightList.Controls.Add(Me.cbActivateCleanupOldFlight)
        Me.UITabFlightList.Controls.Add(Me.cbEnableFlightList)
        Me.UITabFlightList.Controls.Add(Me.txtDraftFlightsCleanup)
        Me.UITabFlightList.Controls.Add(Me.Label16)
        Me.UITabFlightList.Controls.Add(Me.Label15)
        Me.UITabFlightList.Key = "UITabFlightList"
        Me.UITabFlightList.Location = New System.Drawing.Point(1, 21)
        Me.UITabFlightList.Name = "UITabFlightList"
        Me.UITabFlightList.Size = New System.Drawing.Size(655, 303)
        Me.UITabFlightList.TabStop = True
        Me.UITabFlightList.Text = "Flight List"
        '
        'cbActivateCleanupOldFlight
        '
        Me.cbActivateCleanupOldFlight.AutoSize = True
        Me.cbActivateCleanupOldFlight.BackColor = System.Drawing.Color.Transparent
        Me.cbActivateCleanupOldFlight.Location = New System.Drawing.Point(45, 88)
        Me.cbActivateCleanupOldFlight.Name = "cbActivateCleanupOldFlight"
        Me.cbActivateCleanupOldFlight.Size = New System.Drawing.Size(168, 17)
        Me.cbActivateCleanupOldFlight.TabIndex = 5
        Me.cbActivateCleanupOldFlight.Text = "Activate cleanup for old flights"
        Me.cbActivateCleanupOldFlight.UseVisualStyleBackColor = False
        '
        'cbEnableFlightList
        '
        Me.cbEnableFlightList.AutoSize = True
        Me.cbEnableFlightList.BackColor = System.Drawing.Color.Transparent
        Me.cbEnableFlightList.Location = New System.Drawing.Point(45, 25)
        Me.cbEnableFlightList.Name = "cbEnableFlightList"
        Me.cbEnableFlightList.Size = New System.Drawing.Size(106, 17)
        Me.cbEnableFlightList.TabIndex = 4
        Me.cbEnableFlightList.Text = "Enable Flight List"
        Me.cbEnableFlightList.UseVisualStyleBackColor = False
        '
        'txtDraftFlightsCleanup
        '
        Me.txtDraftFlightsCleanup.Enabled = False
        Me.txtDraftFlightsCleanup.Location = New System.Drawing.Point(289, 147)
        Me.txtDraftFlightsCleanup.Name = "txtDraftFlightsCleanup"
        Me.txtDraftFlightsCleanup.Size = New System.Drawing.Size(67, 20)
        Me.txtDraftFlightsCleanup.TabIndex = 3
        Me.txtDraftFlightsCleanup.Text = "0"
        Me.txtDraftFlightsCleanup.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(42, 108)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(314, 28)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "To clean up old draft flights you can set how many days a draft flight should be saved."
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(42, 150)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(240, 13)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "The amount of days a draft flight should be saved"
        '
        'UiButtonOK
        '
        Me.UiButtonOK.Location = New System.Drawing.Point(536, 357)
        Me.UiButtonOK.Name = "UiButtonOK"
        Me.UiButtonOK.Size = New System.Drawing.Size(136, 24)
        Me.UiButtonOK.TabIndex = 0
        Me.UiButtonOK.Text = "OK"
        Me.UiButtonOK.VisualStyle = CType(1, Janus.Windows.UI.VisualStyle)
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(5)
        Me.Label1.Size = New System.Drawing.Size(722, 40)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Please only change Advanced Settings if instructed by SELNOTIX A/S"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AdvancedSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(722, 502)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AdvancedSettings"
        Me.Text = "Advanced Settings"
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        CType(Me.UiTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiTab1.ResumeLayout(False)
        Me.UITabFlightlogUpload.ResumeLayout(False)
        Me.UITabFlightlogUpload.PerformLayout()
        Me.UITabDocumentUpload.ResumeLayout(False)
        Me.UITabDocumentUpload.PerformLayout()
        Me.UITabMiscellaneous.ResumeLayout(False)
        Me.UITabSecurity.ResumeLayout(False)
        Me.UITabSecurity.PerformLayout()
        Me.UITabLiveUpdate.ResumeLayout(False)
        Me.UITabLiveUpdate.PerformLayout()
        Me.UITabSQLServer.ResumeLayout(False)
        Me.UITabSQLServer.PerformLayout()
        Me.PanelExternalSQL.ResumeLayout(False)
        Me.PanelExternalSQL.PerformLayout()
        Me.UITabPPSStart.ResumeLayout(False)
        Me.UITabPPSStart.PerformLayout()
        Me.UITabErrorHandling.ResumeLayout(False)
        Me.UITabErrorHandling.PerformLayout()
        Me.UITabPrinting2.ResumeLayout(False)
        Me.UITabPrinting2.PerformLayout()
        CType(Me.NumericUpDownDeletePDFDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UITabPrinting.ResumeLayout(False)
        Me.UITabPrinting.PerformLayout()
        Me.UITabFlightList.ResumeLayout(False)
        Me.UITabFlightList.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UiButtonOK As Janus.Windows.EditControls.UIButton
    Friend WithEvents CheckBoxSilent As System.Windows.Forms.CheckBox
    Friend WithEvents UiTab1 As Janus.Windows.UI.Tab.UITab
    Friend WithEvents UITabFlightlogUpload As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents UITabDocumentUpload As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents UITabMiscellaneous As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents CheckBoxPromptForFilename As System.Windows.Forms.CheckBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TextCBUpload As System.Windows.Forms.TextBox
    Friend WithEvents CheckDeleteFiles As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDocUploadShow As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutoCreateRA As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxWarn As System.Windows.Forms.CheckBox
    Friend WithEvents UITabSecurity As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents txtControlPanelPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxSpecialEncoding As System.Windows.Forms.CheckBox
    Friend WithEvents UITabLiveUpdate As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TextBoxLiveUpdateSwitch As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents UITabSQLServer As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents CheckBoxUserInstance As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUseExternalSQL As System.Windows.Forms.CheckBox
    Friend WithEvents UITabPPSStart As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TextBoxPPSCommandLine As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxShowPPS As System.Windows.Forms.CheckBox
    Friend WithEvents UITabErrorHandling As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TextBoxSMTPErrorMailAddress As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxSendErrors As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSMTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxSMTPUsername As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSMTPTest As System.Windows.Forms.Button
    Friend WithEvents TextBoxSMTPServer As System.Windows.Forms.TextBox
    Friend WithEvents UITabPrinting2 As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownDeletePDFDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnSQLDbMngr As System.Windows.Forms.Button
    Friend WithEvents UITabPrinting As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPrintFolder As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSelectFolder As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialogPrintFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PanelExternalSQL As System.Windows.Forms.Panel
    Friend WithEvents btnSQLSettingsActivate As System.Windows.Forms.Button
    Friend WithEvents TextBoxLog As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ListBoxDatabases As System.Windows.Forms.ListBox
    Friend WithEvents btnSQLSettingsTest As System.Windows.Forms.Button
    Friend WithEvents TextBoxExPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxExUsername As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxExServer As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents UITabFlightList As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtDraftFlightsCleanup As System.Windows.Forms.TextBox
    Friend WithEvents cbActivateCleanupOldFlight As System.Windows.Forms.CheckBox
    Friend WithEvents cbEnableFlightList As System.Windows.Forms.CheckBox
    Friend WithEvents txtSettingsPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkNewCodeRegSystem As System.Windows.Forms.CheckBox
    Friend WithEvents bunUpdateCodes As System.Windows.Forms.Button
    Friend WithEvents chbUse32Bit As System.Windows.Forms.CheckBox
    Friend WithEvents TimeLinePrintDocument1 As Janus.Windows.TimeLine.TimeLinePrintDocument
    Friend WithEvents CheckBoxUploadLog As CheckBox
End Class
