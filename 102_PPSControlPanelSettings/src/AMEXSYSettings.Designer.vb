<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMEXSYSettings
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

    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents UiButtonOK As Janus.Windows.EditControls.UIButton
    Friend WithEvents CheckBoxNotifySMS As System.Windows.Forms.CheckBox
    Friend WithEvents UiTab1 As Janus.Windows.UI.Tab.UITab
    Friend WithEvents lstSMSAvailMsg As System.Windows.Forms.ListBox
    Friend WithEvents TabEmail As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents CheckBoxNotifyEmail As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSMSSelect As System.Windows.Forms.Button
    Friend WithEvents lstSMSSelectMsg As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSMSDeSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnSMSSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnSMSDeSelect As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnEmailDeSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnEmailSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnEmailDeSelect As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnEmailSelect As System.Windows.Forms.Button
    Friend WithEvents lstEmailSelectMsg As System.Windows.Forms.ListBox
    Friend WithEvents lstEmailAvailMsg As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents WhatsThisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabOther As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents chkCheckForCBFlightlogsNotFiled As System.Windows.Forms.CheckBox
    Friend WithEvents TabSMS As Janus.Windows.UI.Tab.UITabPage

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AMEXSYSettings))
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.UiTab1 = New Janus.Windows.UI.Tab.UITab()
        Me.TabSMS = New Janus.Windows.UI.Tab.UITabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSMSDeSelectAll = New System.Windows.Forms.Button()
        Me.btnSMSSelectAll = New System.Windows.Forms.Button()
        Me.btnSMSDeSelect = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSMSSelect = New System.Windows.Forms.Button()
        Me.lstSMSSelectMsg = New System.Windows.Forms.ListBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.WhatsThisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstSMSAvailMsg = New System.Windows.Forms.ListBox()
        Me.CheckBoxNotifySMS = New System.Windows.Forms.CheckBox()
        Me.TabEmail = New Janus.Windows.UI.Tab.UITabPage()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtEmailAddress = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnEmailDeSelectAll = New System.Windows.Forms.Button()
        Me.btnEmailSelectAll = New System.Windows.Forms.Button()
        Me.btnEmailDeSelect = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnEmailSelect = New System.Windows.Forms.Button()
        Me.lstEmailSelectMsg = New System.Windows.Forms.ListBox()
        Me.lstEmailAvailMsg = New System.Windows.Forms.ListBox()
        Me.CheckBoxNotifyEmail = New System.Windows.Forms.CheckBox()
        Me.TabOther = New Janus.Windows.UI.Tab.UITabPage()
        Me.chkCheckForCBFlightlogsNotFiled = New System.Windows.Forms.CheckBox()
        Me.UiButtonOK = New Janus.Windows.EditControls.UIButton()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        CType(Me.UiTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiTab1.SuspendLayout()
        Me.TabSMS.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TabEmail.SuspendLayout()
        Me.TabOther.SuspendLayout()
        Me.SuspendLayout()
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox1.Controls.Add(Me.UiTab1)
        Me.UiGroupBox1.Controls.Add(Me.UiButtonOK)
        Me.UiGroupBox1.Location = New System.Drawing.Point(72, 112)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(568, 368)
        Me.UiGroupBox1.TabIndex = 0
        Me.UiGroupBox1.Text = "AMEXSY Settings"
        Me.UiGroupBox1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2003
        '
        'UiTab1
        '
        Me.UiTab1.Location = New System.Drawing.Point(16, 24)
        Me.UiTab1.Name = "UiTab1"
        Me.UiTab1.Size = New System.Drawing.Size(536, 299)
        Me.UiTab1.TabIndex = 18
        Me.UiTab1.TabPages.AddRange(New Janus.Windows.UI.Tab.UITabPage() {Me.TabSMS, Me.TabEmail, Me.TabOther})
        '
        'TabSMS
        '
        Me.TabSMS.Controls.Add(Me.Label4)
        Me.TabSMS.Controls.Add(Me.btnSMSDeSelectAll)
        Me.TabSMS.Controls.Add(Me.btnSMSSelectAll)
        Me.TabSMS.Controls.Add(Me.btnSMSDeSelect)
        Me.TabSMS.Controls.Add(Me.Label2)
        Me.TabSMS.Controls.Add(Me.Label1)
        Me.TabSMS.Controls.Add(Me.btnSMSSelect)
        Me.TabSMS.Controls.Add(Me.lstSMSSelectMsg)
        Me.TabSMS.Controls.Add(Me.lstSMSAvailMsg)
        Me.TabSMS.Controls.Add(Me.CheckBoxNotifySMS)
        Me.TabSMS.Key = "TabSMS"
        Me.TabSMS.Location = New System.Drawing.Point(1, 21)
        Me.TabSMS.Name = "TabSMS"
        Me.TabSMS.Size = New System.Drawing.Size(532, 275)
        Me.TabSMS.TabStop = True
        Me.TabSMS.Text = "SMS Notification"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(21, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(483, 32)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Select the message-types for which SMS notification shall be sent. The number that" & _
            " the messages will be sent to is managed in the Crew/Aircraft settings."
        '
        'btnSMSDeSelectAll
        '
        Me.btnSMSDeSelectAll.Location = New System.Drawing.Point(161, 194)
        Me.btnSMSDeSelectAll.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSMSDeSelectAll.Name = "btnSMSDeSelectAll"
        Me.btnSMSDeSelectAll.Size = New System.Drawing.Size(30, 23)
        Me.btnSMSDeSelectAll.TabIndex = 5
        Me.btnSMSDeSelectAll.Text = "<<"
        Me.btnSMSDeSelectAll.UseVisualStyleBackColor = True
        '
        'btnSMSSelectAll
        '
        Me.btnSMSSelectAll.Location = New System.Drawing.Point(161, 140)
        Me.btnSMSSelectAll.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSMSSelectAll.Name = "btnSMSSelectAll"
        Me.btnSMSSelectAll.Size = New System.Drawing.Size(30, 23)
        Me.btnSMSSelectAll.TabIndex = 3
        Me.btnSMSSelectAll.Text = ">>"
        Me.btnSMSSelectAll.UseVisualStyleBackColor = True
        '
        'btnSMSDeSelect
        '
        Me.btnSMSDeSelect.Location = New System.Drawing.Point(161, 167)
        Me.btnSMSDeSelect.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSMSDeSelect.Name = "btnSMSDeSelect"
        Me.btnSMSDeSelect.Size = New System.Drawing.Size(30, 23)
        Me.btnSMSDeSelect.TabIndex = 4
        Me.btnSMSDeSelect.Text = "<"
        Me.btnSMSDeSelect.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(203, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Selected message types"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(21, 97)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Available message types"
        '
        'btnSMSSelect
        '
        Me.btnSMSSelect.Location = New System.Drawing.Point(161, 113)
        Me.btnSMSSelect.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSMSSelect.Name = "btnSMSSelect"
        Me.btnSMSSelect.Size = New System.Drawing.Size(30, 23)
        Me.btnSMSSelect.TabIndex = 2
        Me.btnSMSSelect.Text = ">"
        Me.btnSMSSelect.UseVisualStyleBackColor = True
        '
        'lstSMSSelectMsg
        '
        Me.lstSMSSelectMsg.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstSMSSelectMsg.FormattingEnabled = True
        Me.lstSMSSelectMsg.Location = New System.Drawing.Point(206, 113)
        Me.lstSMSSelectMsg.Name = "lstSMSSelectMsg"
        Me.lstSMSSelectMsg.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstSMSSelectMsg.Size = New System.Drawing.Size(120, 108)
        Me.lstSMSSelectMsg.TabIndex = 6
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WhatsThisToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(133, 26)
        '
        'WhatsThisToolStripMenuItem
        '
        Me.WhatsThisToolStripMenuItem.Image = My.Resources.Resources.NewQuestion
        Me.WhatsThisToolStripMenuItem.Name = "WhatsThisToolStripMenuItem"
        Me.WhatsThisToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.WhatsThisToolStripMenuItem.Text = "What's this"
        '
        'lstSMSAvailMsg
        '
        Me.lstSMSAvailMsg.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstSMSAvailMsg.FormattingEnabled = True
        Me.lstSMSAvailMsg.Location = New System.Drawing.Point(24, 113)
        Me.lstSMSAvailMsg.Name = "lstSMSAvailMsg"
        Me.lstSMSAvailMsg.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstSMSAvailMsg.Size = New System.Drawing.Size(120, 108)
        Me.lstSMSAvailMsg.TabIndex = 1
        '
        'CheckBoxNotifySMS
        '
        Me.CheckBoxNotifySMS.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxNotifySMS.Location = New System.Drawing.Point(24, 24)
        Me.CheckBoxNotifySMS.Name = "CheckBoxNotifySMS"
        Me.CheckBoxNotifySMS.Size = New System.Drawing.Size(258, 17)
        Me.CheckBoxNotifySMS.TabIndex = 0
        Me.CheckBoxNotifySMS.Text = "Send SMS notification when receiving messages"
        Me.CheckBoxNotifySMS.UseVisualStyleBackColor = False
        '
        'TabEmail
        '
        Me.TabEmail.Controls.Add(Me.Label7)
        Me.TabEmail.Controls.Add(Me.txtEmailAddress)
        Me.TabEmail.Controls.Add(Me.Label3)
        Me.TabEmail.Controls.Add(Me.btnEmailDeSelectAll)
        Me.TabEmail.Controls.Add(Me.btnEmailSelectAll)
        Me.TabEmail.Controls.Add(Me.btnEmailDeSelect)
        Me.TabEmail.Controls.Add(Me.Label5)
        Me.TabEmail.Controls.Add(Me.Label6)
        Me.TabEmail.Controls.Add(Me.btnEmailSelect)
        Me.TabEmail.Controls.Add(Me.lstEmailSelectMsg)
        Me.TabEmail.Controls.Add(Me.lstEmailAvailMsg)
        Me.TabEmail.Controls.Add(Me.CheckBoxNotifyEmail)
        Me.TabEmail.Key = "TabEmail"
        Me.TabEmail.Location = New System.Drawing.Point(1, 21)
        Me.TabEmail.Name = "TabEmail"
        Me.TabEmail.Size = New System.Drawing.Size(532, 275)
        Me.TabEmail.TabStop = True
        Me.TabEmail.Text = "Email Notification"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(21, 224)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(483, 21)
        Me.Label7.TabIndex = 39
        Me.Label7.Text = "Email address"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Location = New System.Drawing.Point(24, 248)
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.Size = New System.Drawing.Size(480, 20)
        Me.txtEmailAddress.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(21, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(483, 21)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "Select the message-types for which Email notification shall be sent."
        '
        'btnEmailDeSelectAll
        '
        Me.btnEmailDeSelectAll.Location = New System.Drawing.Point(161, 194)
        Me.btnEmailDeSelectAll.Margin = New System.Windows.Forms.Padding(1)
        Me.btnEmailDeSelectAll.Name = "btnEmailDeSelectAll"
        Me.btnEmailDeSelectAll.Size = New System.Drawing.Size(30, 23)
        Me.btnEmailDeSelectAll.TabIndex = 5
        Me.btnEmailDeSelectAll.Text = "<<"
        Me.btnEmailDeSelectAll.UseVisualStyleBackColor = True
        '
        'btnEmailSelectAll
        '
        Me.btnEmailSelectAll.Location = New System.Drawing.Point(161, 140)
        Me.btnEmailSelectAll.Margin = New System.Windows.Forms.Padding(1)
        Me.btnEmailSelectAll.Name = "btnEmailSelectAll"
        Me.btnEmailSelectAll.Size = New System.Drawing.Size(30, 23)
        Me.btnEmailSelectAll.TabIndex = 3
        Me.btnEmailSelectAll.Text = ">>"
        Me.btnEmailSelectAll.UseVisualStyleBackColor = True
        '
        'btnEmailDeSelect
        '
        Me.btnEmailDeSelect.Location = New System.Drawing.Point(161, 167)
        Me.btnEmailDeSelect.Margin = New System.Windows.Forms.Padding(1)
        Me.btnEmailDeSelect.Name = "btnEmailDeSelect"
        Me.btnEmailDeSelect.Size = New System.Drawing.Size(30, 23)
        Me.btnEmailDeSelect.TabIndex = 4
        Me.btnEmailDeSelect.Text = "<"
        Me.btnEmailDeSelect.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(203, 97)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(122, 13)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "Selected message types"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(21, 97)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(123, 13)
        Me.Label6.TabIndex = 32
        Me.Label6.Text = "Available message types"
        '
        'btnEmailSelect
        '
        Me.btnEmailSelect.Location = New System.Drawing.Point(161, 113)
        Me.btnEmailSelect.Margin = New System.Windows.Forms.Padding(1)
        Me.btnEmailSelect.Name = "btnEmailSelect"
        Me.btnEmailSelect.Size = New System.Drawing.Size(30, 23)
        Me.btnEmailSelect.TabIndex = 2
        Me.btnEmailSelect.Text = ">"
        Me.btnEmailSelect.UseVisualStyleBackColor = True
        '
        'lstEmailSelectMsg
        '
        Me.lstEmailSelectMsg.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstEmailSelectMsg.FormattingEnabled = True
        Me.lstEmailSelectMsg.Location = New System.Drawing.Point(206, 113)
        Me.lstEmailSelectMsg.Name = "lstEmailSelectMsg"
        Me.lstEmailSelectMsg.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstEmailSelectMsg.Size = New System.Drawing.Size(120, 108)
        Me.lstEmailSelectMsg.TabIndex = 6
        '
        'lstEmailAvailMsg
        '
        Me.lstEmailAvailMsg.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstEmailAvailMsg.FormattingEnabled = True
        Me.lstEmailAvailMsg.Location = New System.Drawing.Point(24, 113)
        Me.lstEmailAvailMsg.Name = "lstEmailAvailMsg"
        Me.lstEmailAvailMsg.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstEmailAvailMsg.Size = New System.Drawing.Size(120, 108)
        Me.lstEmailAvailMsg.TabIndex = 1
        '
        'CheckBoxNotifyEmail
        '
        Me.CheckBoxNotifyEmail.AutoSize = True
        Me.CheckBoxNotifyEmail.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxNotifyEmail.Location = New System.Drawing.Point(24, 24)
        Me.CheckBoxNotifyEmail.Name = "CheckBoxNotifyEmail"
        Me.CheckBoxNotifyEmail.Size = New System.Drawing.Size(258, 17)
        Me.CheckBoxNotifyEmail.TabIndex = 0
        Me.CheckBoxNotifyEmail.Text = "Send Email notification when receiving messages"
        Me.CheckBoxNotifyEmail.UseVisualStyleBackColor = False
        '
        'TabOther
        '
        Me.TabOther.Controls.Add(Me.chkCheckForCBFlightlogsNotFiled)
        Me.TabOther.Key = "TabOther"
        Me.TabOther.Location = New System.Drawing.Point(1, 21)
        Me.TabOther.Name = "TabOther"
        Me.TabOther.Size = New System.Drawing.Size(532, 275)
        Me.TabOther.TabStop = True
        Me.TabOther.Text = "Other settings"
        '
        'chkCheckForCBFlightlogsNotFiled
        '
        Me.chkCheckForCBFlightlogsNotFiled.AutoSize = True
        Me.chkCheckForCBFlightlogsNotFiled.BackColor = System.Drawing.Color.Transparent
        Me.chkCheckForCBFlightlogsNotFiled.Location = New System.Drawing.Point(24, 24)
        Me.chkCheckForCBFlightlogsNotFiled.Name = "chkCheckForCBFlightlogsNotFiled"
        Me.chkCheckForCBFlightlogsNotFiled.Size = New System.Drawing.Size(251, 17)
        Me.chkCheckForCBFlightlogsNotFiled.TabIndex = 19
        Me.chkCheckForCBFlightlogsNotFiled.Text = "Show warning if CrewBriefing flights are not filed"
        Me.chkCheckForCBFlightlogsNotFiled.UseVisualStyleBackColor = False
        '
        'UiButtonOK
        '
        Me.UiButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UiButtonOK.Location = New System.Drawing.Point(413, 329)
        Me.UiButtonOK.Name = "UiButtonOK"
        Me.UiButtonOK.Size = New System.Drawing.Size(136, 24)
        Me.UiButtonOK.TabIndex = 0
        Me.UiButtonOK.Text = "OK"
        Me.UiButtonOK.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'AMEXSYSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(722, 551)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AMEXSYSettings"
        Me.Text = "AMEXSY Settings"
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        CType(Me.UiTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiTab1.ResumeLayout(False)
        Me.TabSMS.ResumeLayout(False)
        Me.TabSMS.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TabEmail.ResumeLayout(False)
        Me.TabEmail.PerformLayout()
        Me.TabOther.ResumeLayout(False)
        Me.TabOther.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
