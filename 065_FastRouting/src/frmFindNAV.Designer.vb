Partial Class frmFindNAV
    Inherits FastRouting.frmBase

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFindNAV))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNAVId = New System.Windows.Forms.TextBox()
        Me.btnFindSel = New System.Windows.Forms.Button()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(30, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(189, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Input Id of NAV or APT item to find"
        '
        'txtNAVId
        '
        Me.txtNAVId.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNAVId.Location = New System.Drawing.Point(225, 11)
        Me.txtNAVId.Name = "txtNAVId"
        Me.txtNAVId.Size = New System.Drawing.Size(62, 20)
        Me.txtNAVId.TabIndex = 1
        '
        'btnFindSel
        '
        Me.btnFindSel.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnFindSel.Location = New System.Drawing.Point(109, 50)
        Me.btnFindSel.Name = "btnFindSel"
        Me.btnFindSel.Size = New System.Drawing.Size(95, 20)
        Me.btnFindSel.TabIndex = 3
        Me.btnFindSel.Text = "Find and Select"
        '
        'btnFind
        '
        Me.btnFind.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnFind.Location = New System.Drawing.Point(218, 50)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(57, 20)
        Me.btnFind.TabIndex = 4
        Me.btnFind.Text = "Find"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(38, 50)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(57, 20)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'frmFindNAV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(315, 82)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.btnFindSel)
        Me.Controls.Add(Me.txtNAVId)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmFindNAV"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Find NAV/APT item"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNAVId As System.Windows.Forms.TextBox
    Friend WithEvents btnFindSel As System.Windows.Forms.Button
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
