<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GroupSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GroupSettings))
        Dim UiComboBoxItem1 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem2 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem3 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Me.ButtonGroupUpload = New Janus.Windows.EditControls.UIButton()
        Me.ButtonCreateGroupSchedule = New Janus.Windows.EditControls.UIButton()
        Me.LabelGroupServerOptions = New System.Windows.Forms.Label()
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.LabelPPSUser = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LabelPPSProgram = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.UiComboBoxGroupMode = New Janus.Windows.EditControls.UIComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonGroupUpload
        '
        Me.ButtonGroupUpload.Location = New System.Drawing.Point(58, 438)
        Me.ButtonGroupUpload.Name = "ButtonGroupUpload"
        Me.ButtonGroupUpload.Size = New System.Drawing.Size(259, 37)
        Me.ButtonGroupUpload.TabIndex = 21
        Me.ButtonGroupUpload.Text = "Group Upload"
        Me.ButtonGroupUpload.Visible = False
        Me.ButtonGroupUpload.VisualStyle = CType(4, Janus.Windows.UI.VisualStyle)
        '
        'ButtonCreateGroupSchedule
        '
        Me.ButtonCreateGroupSchedule.Location = New System.Drawing.Point(336, 438)
        Me.ButtonCreateGroupSchedule.Name = "ButtonCreateGroupSchedule"
        Me.ButtonCreateGroupSchedule.Size = New System.Drawing.Size(259, 37)
        Me.ButtonCreateGroupSchedule.TabIndex = 20
        Me.ButtonCreateGroupSchedule.Text = "Create Group Upload Schedule"
        Me.ButtonCreateGroupSchedule.Visible = False
        Me.ButtonCreateGroupSchedule.VisualStyle = CType(4, Janus.Windows.UI.VisualStyle)
        '
        'LabelGroupServerOptions
        '
        Me.LabelGroupServerOptions.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        Me.LabelGroupServerOptions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelGroupServerOptions.Location = New System.Drawing.Point(48, 392)
        Me.LabelGroupServerOptions.Name = "LabelGroupServerOptions"
        Me.LabelGroupServerOptions.Size = New System.Drawing.Size(557, 37)
        Me.LabelGroupServerOptions.TabIndex = 19
        Me.LabelGroupServerOptions.Text = "Group data will be uploaded from this computer.  You must generate a schedule for automatic uploads.  You can view and change the schedule in Windows Scheduled Tasks."
        Me.LabelGroupServerOptions.Visible = False
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox1.Controls.Add(Me.LabelPPSUser)
        Me.UiGroupBox1.Controls.Add(Me.Label9)
        Me.UiGroupBox1.Controls.Add(Me.Label8)
        Me.UiGroupBox1.Controls.Add(Me.LabelPPSProgram)
        Me.UiGroupBox1.Controls.Add(Me.Label2)
        Me.UiGroupBox1.Controls.Add(Me.Label1)
        Me.UiGroupBox1.Controls.Add(Me.UiComboBoxGroupMode)
        Me.UiGroupBox1.Controls.Add(Me.LabelGroupServerOptions)
        Me.UiGroupBox1.Controls.Add(Me.ButtonGroupUpload)
        Me.UiGroupBox1.Controls.Add(Me.ButtonCreateGroupSchedule)
        Me.UiGroupBox1.Icon = CType(resources.GetObject("UiGroupBox1.Icon"), System.Drawing.Icon)
        Me.UiGroupBox1.Location = New System.Drawing.Point(-25, 35)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(647, 498)
        Me.UiGroupBox1.TabIndex = 22
        Me.UiGroupBox1.Text = "Group Settings"
        Me.UiGroupBox1.VisualStyle = CType(2, Janus.Windows.UI.Dock.PanelVisualStyle)
        '
        'LabelPPSUser
        '
        Me.LabelPPSUser.AutoSize = True
        Me.LabelPPSUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPPSUser.Location = New System.Drawing.Point(53, 193)
        Me.LabelPPSUser.Name = "LabelPPSUser"
        Me.LabelPPSUser.Size = New System.Drawing.Size(176, 29)
        Me.LabelPPSUser.TabIndex = 28
        Me.LabelPPSUser.Text = "NO PPS USER"
        Me.LabelPPSUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(54, 178)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(187, 17)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "Using settings for PPS User:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(54, 91)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(203, 17)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Setting group for pps-program:"
        '
        'LabelPPSProgram
        '
        Me.LabelPPSProgram.AutoSize = True
        Me.LabelPPSProgram.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPPSProgram.Location = New System.Drawing.Point(53, 106)
        Me.LabelPPSProgram.Name = "LabelPPSProgram"
        Me.LabelPPSProgram.Size = New System.Drawing.Size(232, 29)
        Me.LabelPPSProgram.TabIndex = 25
        Me.LabelPPSProgram.Text = "NO PPS PROGRAM"
        Me.LabelPPSProgram.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(256, 17)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "PPS Group functionality will syncronize "
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(138, 305)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(374, 18)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Group mode"
        '
        'UiComboBoxGroupMode
        '
        UiComboBoxItem1.FormatStyle.Alpha = 0
        UiComboBoxItem1.IsSeparator = False
        UiComboBoxItem1.Text = "No Group (Individual PPS installation will not share data)"
        UiComboBoxItem1.Value = "NO"
        UiComboBoxItem2.FormatStyle.Alpha = 0
        UiComboBoxItem2.IsSeparator = False
        UiComboBoxItem2.Text = "Group Client (will download data from the group server)"
        UiComboBoxItem2.Value = "CLIENT"
        UiComboBoxItem3.FormatStyle.Alpha = 0
        UiComboBoxItem3.IsSeparator = False
        UiComboBoxItem3.Text = "Group Server (will upload data to group clients)"
        UiComboBoxItem3.Value = "SERVER"
        Me.UiComboBoxGroupMode.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {UiComboBoxItem1, UiComboBoxItem2, UiComboBoxItem3})
        Me.UiComboBoxGroupMode.Location = New System.Drawing.Point(138, 332)
        Me.UiComboBoxGroupMode.Name = "UiComboBoxGroupMode"
        Me.UiComboBoxGroupMode.Size = New System.Drawing.Size(384, 22)
        Me.UiComboBoxGroupMode.TabIndex = 22
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(610, 560)
        Me.Panel1.TabIndex = 25
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(274, 483)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(128, 24)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(37, 455)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(419, 21)
        Me.CheckBox1.TabIndex = 6
        Me.CheckBox1.Text = "I understand the implications of setting up Group functionality."
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(31, 426)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(627, 17)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "A PPS installation configured as ""No Group"" will work as a stand-alone version with individual data."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(31, 400)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(191, 17)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "configured as ""Group Client""."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(31, 384)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(659, 17)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "If you configure your PPS installation as ""Group Server"", your data will overwrite other PPS installations "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(31, 366)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(694, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "If you configure your PPS Installation as ""Group Client"", data from the ""Group Server"" will overwrite your data."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(31, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(707, 17)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "PPS Group functionality will synchronize data between PPS systems installed in distributed physical locations.   "
        '
        'PictureBox1
        '
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(144, 68)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(414, 294)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'GroupSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(610, 560)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "GroupSettings"
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.UiGroupBox1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonGroupUpload As Janus.Windows.EditControls.UIButton
    Friend WithEvents ButtonCreateGroupSchedule As Janus.Windows.EditControls.UIButton
    Friend WithEvents LabelGroupServerOptions As System.Windows.Forms.Label
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents UiComboBoxGroupMode As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents LabelPPSProgram As System.Windows.Forms.Label
    Friend WithEvents LabelPPSUser As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
