<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommonAwy
    Inherits FastRouting.frmBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCommonAwy))
        Me.txtWayp1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtWayp2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCommonAwy = New System.Windows.Forms.TextBox()
        Me.lblAwys1 = New System.Windows.Forms.Label()
        Me.lblAwys2 = New System.Windows.Forms.Label()
        Me.txtWayp1Number = New System.Windows.Forms.TextBox()
        Me.txtWayp2Number = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtWayp1
        '
        Me.txtWayp1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtWayp1.Location = New System.Drawing.Point(100, 10)
        Me.txtWayp1.Margin = New System.Windows.Forms.Padding(2)
        Me.txtWayp1.Name = "txtWayp1"
        Me.txtWayp1.Size = New System.Drawing.Size(76, 20)
        Me.txtWayp1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 12)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Waypoint"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 104)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Waypoint"
        '
        'txtWayp2
        '
        Me.txtWayp2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtWayp2.Location = New System.Drawing.Point(100, 102)
        Me.txtWayp2.Margin = New System.Windows.Forms.Padding(2)
        Me.txtWayp2.Name = "txtWayp2"
        Me.txtWayp2.Size = New System.Drawing.Size(76, 20)
        Me.txtWayp2.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 198)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Common airways"
        '
        'txtCommonAwy
        '
        Me.txtCommonAwy.Location = New System.Drawing.Point(100, 196)
        Me.txtCommonAwy.Margin = New System.Windows.Forms.Padding(2)
        Me.txtCommonAwy.Multiline = True
        Me.txtCommonAwy.Name = "txtCommonAwy"
        Me.txtCommonAwy.Size = New System.Drawing.Size(204, 50)
        Me.txtCommonAwy.TabIndex = 4
        '
        'lblAwys1
        '
        Me.lblAwys1.Location = New System.Drawing.Point(9, 30)
        Me.lblAwys1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAwys1.Name = "lblAwys1"
        Me.lblAwys1.Size = New System.Drawing.Size(295, 56)
        Me.lblAwys1.TabIndex = 6
        '
        'lblAwys2
        '
        Me.lblAwys2.Location = New System.Drawing.Point(9, 122)
        Me.lblAwys2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAwys2.Name = "lblAwys2"
        Me.lblAwys2.Size = New System.Drawing.Size(295, 56)
        Me.lblAwys2.TabIndex = 7
        '
        'txtWayp1Number
        '
        Me.txtWayp1Number.BackColor = System.Drawing.Color.Yellow
        Me.txtWayp1Number.Location = New System.Drawing.Point(187, 10)
        Me.txtWayp1Number.Margin = New System.Windows.Forms.Padding(2)
        Me.txtWayp1Number.Name = "txtWayp1Number"
        Me.txtWayp1Number.Size = New System.Drawing.Size(67, 20)
        Me.txtWayp1Number.TabIndex = 8
        Me.txtWayp1Number.Visible = False
        '
        'txtWayp2Number
        '
        Me.txtWayp2Number.BackColor = System.Drawing.Color.Yellow
        Me.txtWayp2Number.Location = New System.Drawing.Point(187, 102)
        Me.txtWayp2Number.Margin = New System.Windows.Forms.Padding(2)
        Me.txtWayp2Number.Name = "txtWayp2Number"
        Me.txtWayp2Number.Size = New System.Drawing.Size(67, 20)
        Me.txtWayp2Number.TabIndex = 9
        Me.txtWayp2Number.Visible = False
        '
        'frmCommonAwy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(322, 277)
        Me.Controls.Add(Me.txtWayp2Number)
        Me.Controls.Add(Me.txtWayp1Number)
        Me.Controls.Add(Me.lblAwys2)
        Me.Controls.Add(Me.lblAwys1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtCommonAwy)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtWayp2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtWayp1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCommonAwy"
        Me.Text = "Common airways"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtWayp1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtWayp2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCommonAwy As System.Windows.Forms.TextBox
    Friend WithEvents lblAwys1 As System.Windows.Forms.Label
    Friend WithEvents lblAwys2 As System.Windows.Forms.Label
    Friend WithEvents txtWayp1Number As System.Windows.Forms.TextBox
    Friend WithEvents txtWayp2Number As System.Windows.Forms.TextBox
End Class
