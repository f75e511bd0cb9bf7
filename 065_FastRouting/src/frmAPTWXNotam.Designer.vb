<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAPTWXNotam
    Inherits frmBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAPTWXNotam))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabWX = New System.Windows.Forms.TabPage()
        Me.txtWX = New System.Windows.Forms.RichTextBox()
        Me.TabNOTAM = New System.Windows.Forms.TabPage()
        Me.txtNOTAM = New System.Windows.Forms.RichTextBox()
        Me.TabControl1.SuspendLayout()
        Me.TabWX.SuspendLayout()
        Me.TabNOTAM.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabWX)
        Me.TabControl1.Controls.Add(Me.TabNOTAM)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(647, 332)
        Me.TabControl1.TabIndex = 0
        '
        'TabWX
        '
        Me.TabWX.Controls.Add(Me.txtWX)
        Me.TabWX.Location = New System.Drawing.Point(4, 22)
        Me.TabWX.Name = "TabWX"
        Me.TabWX.Padding = New System.Windows.Forms.Padding(3)
        Me.TabWX.Size = New System.Drawing.Size(639, 306)
        Me.TabWX.TabIndex = 0
        Me.TabWX.Text = "WX"
        Me.TabWX.UseVisualStyleBackColor = True
        '
        'txtWX
        '
        Me.txtWX.AcceptsTab = True
        Me.txtWX.BackColor = System.Drawing.SystemColors.Window
        Me.txtWX.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtWX.Location = New System.Drawing.Point(3, 3)
        Me.txtWX.Name = "txtWX"
        Me.txtWX.ReadOnly = True
        Me.txtWX.Size = New System.Drawing.Size(633, 300)
        Me.txtWX.TabIndex = 0
        Me.txtWX.Text = ""
        '
        'TabNOTAM
        '
        Me.TabNOTAM.Controls.Add(Me.txtNOTAM)
        Me.TabNOTAM.Location = New System.Drawing.Point(4, 22)
        Me.TabNOTAM.Name = "TabNOTAM"
        Me.TabNOTAM.Padding = New System.Windows.Forms.Padding(3)
        Me.TabNOTAM.Size = New System.Drawing.Size(639, 306)
        Me.TabNOTAM.TabIndex = 1
        Me.TabNOTAM.Text = "NOTAMs"
        Me.TabNOTAM.UseVisualStyleBackColor = True
        '
        'txtNOTAM
        '
        Me.txtNOTAM.BackColor = System.Drawing.SystemColors.Window
        Me.txtNOTAM.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNOTAM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNOTAM.Location = New System.Drawing.Point(3, 3)
        Me.txtNOTAM.Name = "txtNOTAM"
        Me.txtNOTAM.ReadOnly = True
        Me.txtNOTAM.Size = New System.Drawing.Size(633, 300)
        Me.txtNOTAM.TabIndex = 0
        Me.txtNOTAM.Text = ""
        '
        'frmAPTWXNotam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 356)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAPTWXNotam"
        Me.Text = "Airport WX/NOTAMs"
        Me.TabControl1.ResumeLayout(False)
        Me.TabWX.ResumeLayout(False)
        Me.TabNOTAM.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabWX As System.Windows.Forms.TabPage
    Friend WithEvents TabNOTAM As System.Windows.Forms.TabPage
    Friend WithEvents txtWX As System.Windows.Forms.RichTextBox
    Friend WithEvents txtNOTAM As System.Windows.Forms.RichTextBox
End Class
