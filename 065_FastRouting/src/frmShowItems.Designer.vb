<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowItems
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShowItems))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkTerminalNDB = New System.Windows.Forms.CheckBox()
        Me.chkTerminalVOR = New System.Windows.Forms.CheckBox()
        Me.chkAirway = New System.Windows.Forms.CheckBox()
        Me.chkAwyFix = New System.Windows.Forms.CheckBox()
        Me.chkVOR = New System.Windows.Forms.CheckBox()
        Me.chkRestrAreas = New System.Windows.Forms.CheckBox()
        Me.chkWind = New System.Windows.Forms.CheckBox()
        Me.chkSRS = New System.Windows.Forms.CheckBox()
        Me.chkFIR = New System.Windows.Forms.CheckBox()
        Me.chkNDB = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabGeneral)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(449, 193)
        Me.TabControl1.TabIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.TableLayoutPanel1)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.tabGeneral.Size = New System.Drawing.Size(441, 167)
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
        Me.TableLayoutPanel1.Controls.Add(Me.chkTerminalNDB, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkTerminalVOR, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.chkAirway, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chkAwyFix, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkVOR, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkRestrAreas, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkWind, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chkSRS, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.chkFIR, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkNDB, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(435, 161)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'chkTerminalNDB
        '
        Me.chkTerminalNDB.Location = New System.Drawing.Point(146, 43)
        Me.chkTerminalNDB.Name = "chkTerminalNDB"
        Me.chkTerminalNDB.Size = New System.Drawing.Size(108, 21)
        Me.chkTerminalNDB.TabIndex = 11
        Me.chkTerminalNDB.Text = "Term. NDB"
        '
        'chkTerminalVOR
        '
        Me.chkTerminalVOR.Location = New System.Drawing.Point(3, 123)
        Me.chkTerminalVOR.Name = "chkTerminalVOR"
        Me.chkTerminalVOR.Size = New System.Drawing.Size(137, 21)
        Me.chkTerminalVOR.TabIndex = 10
        Me.chkTerminalVOR.Text = "Term. VOR/TACAN"
        '
        'chkAirway
        '
        Me.chkAirway.Checked = True
        Me.chkAirway.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAirway.Location = New System.Drawing.Point(3, 3)
        Me.chkAirway.Name = "chkAirway"
        Me.chkAirway.Size = New System.Drawing.Size(87, 21)
        Me.chkAirway.TabIndex = 0
        Me.chkAirway.Text = "Airway"
        '
        'chkAwyFix
        '
        Me.chkAwyFix.Checked = True
        Me.chkAwyFix.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAwyFix.Location = New System.Drawing.Point(3, 43)
        Me.chkAwyFix.Name = "chkAwyFix"
        Me.chkAwyFix.Size = New System.Drawing.Size(87, 21)
        Me.chkAwyFix.TabIndex = 1
        Me.chkAwyFix.Text = "Awy Fix"
        '
        'chkVOR
        '
        Me.chkVOR.Checked = True
        Me.chkVOR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVOR.Location = New System.Drawing.Point(3, 83)
        Me.chkVOR.Name = "chkVOR"
        Me.chkVOR.Size = New System.Drawing.Size(108, 21)
        Me.chkVOR.TabIndex = 2
        Me.chkVOR.Text = "VOR/TACAN"
        '
        'chkRestrAreas
        '
        Me.chkRestrAreas.Checked = True
        Me.chkRestrAreas.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRestrAreas.Location = New System.Drawing.Point(289, 43)
        Me.chkRestrAreas.Name = "chkRestrAreas"
        Me.chkRestrAreas.Size = New System.Drawing.Size(108, 21)
        Me.chkRestrAreas.TabIndex = 8
        Me.chkRestrAreas.Text = "Restr. Areas"
        '
        'chkWind
        '
        Me.chkWind.Checked = True
        Me.chkWind.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWind.Location = New System.Drawing.Point(289, 3)
        Me.chkWind.Name = "chkWind"
        Me.chkWind.Size = New System.Drawing.Size(108, 21)
        Me.chkWind.TabIndex = 7
        Me.chkWind.Text = "Wind"
        '
        'chkSRS
        '
        Me.chkSRS.Checked = True
        Me.chkSRS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSRS.Location = New System.Drawing.Point(146, 123)
        Me.chkSRS.Name = "chkSRS"
        Me.chkSRS.Size = New System.Drawing.Size(87, 20)
        Me.chkSRS.TabIndex = 5
        Me.chkSRS.Text = "SRS"
        '
        'chkFIR
        '
        Me.chkFIR.Checked = True
        Me.chkFIR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFIR.Location = New System.Drawing.Point(146, 83)
        Me.chkFIR.Name = "chkFIR"
        Me.chkFIR.Size = New System.Drawing.Size(86, 21)
        Me.chkFIR.TabIndex = 4
        Me.chkFIR.Text = "FIR"
        '
        'chkNDB
        '
        Me.chkNDB.Checked = True
        Me.chkNDB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNDB.Location = New System.Drawing.Point(146, 3)
        Me.chkNDB.Name = "chkNDB"
        Me.chkNDB.Size = New System.Drawing.Size(108, 21)
        Me.chkNDB.TabIndex = 3
        Me.chkNDB.Text = "NDB"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(329, 211)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(62, 20)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(400, 211)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(62, 20)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'frmShowItems
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(477, 242)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "frmShowItems"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Show map items"
        Me.TabControl1.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkFIR As System.Windows.Forms.CheckBox
    Friend WithEvents chkAwyFix As System.Windows.Forms.CheckBox
    Friend WithEvents chkAirway As System.Windows.Forms.CheckBox
    Friend WithEvents chkVOR As System.Windows.Forms.CheckBox
    Friend WithEvents chkSRS As System.Windows.Forms.CheckBox

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkWind As System.Windows.Forms.CheckBox
    Friend WithEvents chkNDB As System.Windows.Forms.CheckBox
    Friend WithEvents chkRestrAreas As System.Windows.Forms.CheckBox
    Friend WithEvents chkTerminalNDB As System.Windows.Forms.CheckBox
    Friend WithEvents chkTerminalVOR As System.Windows.Forms.CheckBox
End Class
