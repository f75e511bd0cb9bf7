<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LiveUpdateSchedule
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

    Friend WithEvents ButtonCreateSchedule As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents NumericMinutes As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxAutoSchedule As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOnLogin As System.Windows.Forms.CheckBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LiveUpdateSchedule))
        Me.ButtonCreateSchedule = New Janus.Windows.EditControls.UIButton()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.NumericMinutes = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxAutoSchedule = New System.Windows.Forms.CheckBox()
        Me.CheckBoxOnLogin = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        CType(Me.NumericMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonCreateSchedule
        '
        Me.ButtonCreateSchedule.Location = New System.Drawing.Point(115, 129)
        Me.ButtonCreateSchedule.Name = "ButtonCreateSchedule"
        Me.ButtonCreateSchedule.Size = New System.Drawing.Size(231, 37)
        Me.ButtonCreateSchedule.TabIndex = 24
        Me.ButtonCreateSchedule.Text = "Create Schedule"
        Me.ButtonCreateSchedule.VisualStyle = Janus.Windows.UI.VisualStyle.Office2007
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.Color.Transparent
        Me.Label30.Location = New System.Drawing.Point(365, 74)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(77, 18)
        Me.Label30.TabIndex = 23
        Me.Label30.Text = "minutes"
        '
        'NumericMinutes
        '
        Me.NumericMinutes.Location = New System.Drawing.Point(278, 74)
        Me.NumericMinutes.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.NumericMinutes.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericMinutes.Name = "NumericMinutes"
        Me.NumericMinutes.Size = New System.Drawing.Size(77, 22)
        Me.NumericMinutes.TabIndex = 22
        Me.NumericMinutes.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'CheckBoxAutoSchedule
        '
        Me.CheckBoxAutoSchedule.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxAutoSchedule.Checked = True
        Me.CheckBoxAutoSchedule.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAutoSchedule.Location = New System.Drawing.Point(58, 74)
        Me.CheckBoxAutoSchedule.Name = "CheckBoxAutoSchedule"
        Me.CheckBoxAutoSchedule.Size = New System.Drawing.Size(211, 18)
        Me.CheckBoxAutoSchedule.TabIndex = 21
        Me.CheckBoxAutoSchedule.Text = "Automatically download every"
        Me.CheckBoxAutoSchedule.UseVisualStyleBackColor = False
        '
        'CheckBoxOnLogin
        '
        Me.CheckBoxOnLogin.BackColor = System.Drawing.Color.Transparent
        Me.CheckBoxOnLogin.Location = New System.Drawing.Point(58, 46)
        Me.CheckBoxOnLogin.Name = "CheckBoxOnLogin"
        Me.CheckBoxOnLogin.Size = New System.Drawing.Size(412, 19)
        Me.CheckBoxOnLogin.TabIndex = 20
        Me.CheckBoxOnLogin.Text = "Automatically download every time the computer starts up"
        Me.CheckBoxOnLogin.UseVisualStyleBackColor = False
        '
        'Label29
        '
        Me.Label29.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label29.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label29.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label29.Location = New System.Drawing.Point(0, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(560, 46)
        Me.Label29.TabIndex = 19
        Me.Label29.Text = resources.GetString("Label29.Text")
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UiGroupBox1.Controls.Add(Me.Label30)
        Me.UiGroupBox1.Controls.Add(Me.NumericMinutes)
        Me.UiGroupBox1.Controls.Add(Me.CheckBoxAutoSchedule)
        Me.UiGroupBox1.Controls.Add(Me.CheckBoxOnLogin)
        Me.UiGroupBox1.Controls.Add(Me.ButtonCreateSchedule)
        Me.UiGroupBox1.Icon = CType(resources.GetObject("UiGroupBox1.Icon"), System.Drawing.Icon)
        Me.UiGroupBox1.Location = New System.Drawing.Point(40, 90)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(480, 212)
        Me.UiGroupBox1.TabIndex = 25
        Me.UiGroupBox1.Text = "Create Download Schedule for PPS LiveUpdate"
        Me.UiGroupBox1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2007
        '
        'LiveUpdateSchedule
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(562, 383)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Controls.Add(Me.Label29)
        Me.Name = "LiveUpdateSchedule"
        Me.Text = "Download Schedule"
        CType(Me.NumericMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
