<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowRestrAreaTypes
    Inherits FastRouting.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShowRestrAreaTypes))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkMil = New System.Windows.Forms.CheckBox()
        Me.chkWarning = New System.Windows.Forms.CheckBox()
        Me.chkAlert = New System.Windows.Forms.CheckBox()
        Me.chkCaution = New System.Windows.Forms.CheckBox()
        Me.chkDanger = New System.Windows.Forms.CheckBox()
        Me.chkTraining = New System.Windows.Forms.CheckBox()
        Me.chkRestricted = New System.Windows.Forms.CheckBox()
        Me.chkProhibited = New System.Windows.Forms.CheckBox()
        Me.chkUnknown = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lnkSelectAll = New System.Windows.Forms.LinkLabel()
        Me.lnkUnselectAll = New System.Windows.Forms.LinkLabel()
        Me.TabControl1.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabGeneral)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(362, 193)
        Me.TabControl1.TabIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.TableLayoutPanel1)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGeneral.Size = New System.Drawing.Size(354, 167)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        Me.tabGeneral.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoScroll = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.chkMil, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.chkWarning, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.chkAlert, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chkCaution, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkDanger, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkTraining, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkRestricted, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkProhibited, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chkUnknown, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(348, 161)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'chkMil
        '
        Me.chkMil.Checked = True
        Me.chkMil.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMil.Location = New System.Drawing.Point(3, 123)
        Me.chkMil.Name = "chkMil"
        Me.chkMil.Size = New System.Drawing.Size(108, 21)
        Me.chkMil.TabIndex = 3
        Me.chkMil.Text = "M (Mil. Ops.)"
        '
        'chkWarning
        '
        Me.chkWarning.Checked = True
        Me.chkWarning.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWarning.Location = New System.Drawing.Point(117, 123)
        Me.chkWarning.Name = "chkWarning"
        Me.chkWarning.Size = New System.Drawing.Size(108, 21)
        Me.chkWarning.TabIndex = 7
        Me.chkWarning.Text = "W (Warning)"
        '
        'chkAlert
        '
        Me.chkAlert.Checked = True
        Me.chkAlert.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAlert.Location = New System.Drawing.Point(3, 3)
        Me.chkAlert.Name = "chkAlert"
        Me.chkAlert.Size = New System.Drawing.Size(108, 21)
        Me.chkAlert.TabIndex = 0
        Me.chkAlert.Text = "A (Alert)"
        '
        'chkCaution
        '
        Me.chkCaution.Checked = True
        Me.chkCaution.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCaution.Location = New System.Drawing.Point(3, 43)
        Me.chkCaution.Name = "chkCaution"
        Me.chkCaution.Size = New System.Drawing.Size(108, 21)
        Me.chkCaution.TabIndex = 1
        Me.chkCaution.Text = "C (Caution)"
        '
        'chkDanger
        '
        Me.chkDanger.Checked = True
        Me.chkDanger.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDanger.Location = New System.Drawing.Point(3, 83)
        Me.chkDanger.Name = "chkDanger"
        Me.chkDanger.Size = New System.Drawing.Size(108, 21)
        Me.chkDanger.TabIndex = 2
        Me.chkDanger.Text = "D (Danger)"
        '
        'chkTraining
        '
        Me.chkTraining.Checked = True
        Me.chkTraining.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTraining.Location = New System.Drawing.Point(117, 83)
        Me.chkTraining.Name = "chkTraining"
        Me.chkTraining.Size = New System.Drawing.Size(108, 21)
        Me.chkTraining.TabIndex = 6
        Me.chkTraining.Text = "T (Training)"
        '
        'chkRestricted
        '
        Me.chkRestricted.Checked = True
        Me.chkRestricted.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRestricted.Location = New System.Drawing.Point(117, 43)
        Me.chkRestricted.Name = "chkRestricted"
        Me.chkRestricted.Size = New System.Drawing.Size(108, 20)
        Me.chkRestricted.TabIndex = 5
        Me.chkRestricted.Text = "R (Restricted)"
        '
        'chkProhibited
        '
        Me.chkProhibited.Checked = True
        Me.chkProhibited.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProhibited.Location = New System.Drawing.Point(117, 3)
        Me.chkProhibited.Name = "chkProhibited"
        Me.chkProhibited.Size = New System.Drawing.Size(108, 21)
        Me.chkProhibited.TabIndex = 4
        Me.chkProhibited.Text = "P (Prohibited)"
        '
        'chkUnknown
        '
        Me.chkUnknown.Checked = True
        Me.chkUnknown.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUnknown.Location = New System.Drawing.Point(231, 3)
        Me.chkUnknown.Name = "chkUnknown"
        Me.chkUnknown.Size = New System.Drawing.Size(108, 21)
        Me.chkUnknown.TabIndex = 8
        Me.chkUnknown.Text = "U (Unknown)"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(242, 211)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(62, 20)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(313, 211)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(62, 20)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'lnkSelectAll
        '
        Me.lnkSelectAll.AutoSize = True
        Me.lnkSelectAll.Location = New System.Drawing.Point(19, 215)
        Me.lnkSelectAll.Name = "lnkSelectAll"
        Me.lnkSelectAll.Size = New System.Drawing.Size(51, 13)
        Me.lnkSelectAll.TabIndex = 3
        Me.lnkSelectAll.TabStop = True
        Me.lnkSelectAll.Text = "Select All"
        '
        'lnkUnselectAll
        '
        Me.lnkUnselectAll.AutoSize = True
        Me.lnkUnselectAll.Location = New System.Drawing.Point(79, 215)
        Me.lnkUnselectAll.Name = "lnkUnselectAll"
        Me.lnkUnselectAll.Size = New System.Drawing.Size(63, 13)
        Me.lnkUnselectAll.TabIndex = 4
        Me.lnkUnselectAll.TabStop = True
        Me.lnkUnselectAll.Text = "Unselect All"
        '
        'frmShowRestrAreaTypes
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(390, 242)
        Me.Controls.Add(Me.lnkUnselectAll)
        Me.Controls.Add(Me.lnkSelectAll)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmShowRestrAreaTypes"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Show Restricted Area Types"
        Me.TabControl1.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkProhibited As System.Windows.Forms.CheckBox
    Friend WithEvents chkTraining As System.Windows.Forms.CheckBox
    Friend WithEvents chkCaution As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlert As System.Windows.Forms.CheckBox
    Friend WithEvents chkDanger As System.Windows.Forms.CheckBox
    Friend WithEvents chkRestricted As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkWarning As System.Windows.Forms.CheckBox
    Friend WithEvents chkMil As System.Windows.Forms.CheckBox
    Friend WithEvents chkUnknown As System.Windows.Forms.CheckBox
    Friend WithEvents lnkSelectAll As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkUnselectAll As System.Windows.Forms.LinkLabel
End Class
