<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMEXSYCHGMsg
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AMEXSYCHGMsg))
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtFPLPreview = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtRmkField18 = New System.Windows.Forms.TextBox()
        Me.RmkContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EETToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EQPTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RIFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.REGToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SELToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OPRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.STSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TYPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PERToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DATToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NAVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DEPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DESTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ALTNToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RALTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RMKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IFPSROUTECHANGEACCEPTEDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DOFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RFPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RVRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CODEToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.STAYINFOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PBNToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkUseICAOFormatting = New System.Windows.Forms.CheckBox()
        Me.RmkContextMenuStrip.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(480, 12)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(480, 41)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtFPLPreview
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtFPLPreview, 2)
        Me.txtFPLPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFPLPreview.Location = New System.Drawing.Point(3, 70)
        Me.txtFPLPreview.Multiline = True
        Me.txtFPLPreview.Name = "txtFPLPreview"
        Me.txtFPLPreview.ReadOnly = True
        Me.txtFPLPreview.Size = New System.Drawing.Size(456, 61)
        Me.txtFPLPreview.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(289, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Item 18 - Other Information (right click in the field for options)"
        '
        'txtRmkField18
        '
        Me.txtRmkField18.CausesValidation = False
        Me.txtRmkField18.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtRmkField18, 2)
        Me.txtRmkField18.ContextMenuStrip = Me.RmkContextMenuStrip
        Me.txtRmkField18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRmkField18.Location = New System.Drawing.Point(3, 3)
        Me.txtRmkField18.Multiline = True
        Me.txtRmkField18.Name = "txtRmkField18"
        Me.txtRmkField18.Size = New System.Drawing.Size(456, 61)
        Me.txtRmkField18.TabIndex = 10
        '
        'RmkContextMenuStrip
        '
        Me.RmkContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EETToolStripMenuItem, Me.EQPTToolStripMenuItem, Me.RIFToolStripMenuItem, Me.REGToolStripMenuItem, Me.SELToolStripMenuItem, Me.OPRToolStripMenuItem, Me.STSToolStripMenuItem, Me.TYPToolStripMenuItem, Me.PERToolStripMenuItem, Me.COMToolStripMenuItem, Me.DATToolStripMenuItem, Me.NAVToolStripMenuItem, Me.DEPToolStripMenuItem, Me.DESTToolStripMenuItem, Me.ALTNToolStripMenuItem, Me.RALTToolStripMenuItem, Me.RMKToolStripMenuItem, Me.DOFToolStripMenuItem, Me.RFPToolStripMenuItem, Me.RVRToolStripMenuItem, Me.CODEToolStripMenuItem, Me.STAYINFOToolStripMenuItem, Me.PBNToolStripMenuItem})
        Me.RmkContextMenuStrip.Name = "RmkContextMenuStrip"
        Me.RmkContextMenuStrip.Size = New System.Drawing.Size(135, 510)
        '
        'EETToolStripMenuItem
        '
        Me.EETToolStripMenuItem.Name = "EETToolStripMenuItem"
        Me.EETToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.EETToolStripMenuItem.Text = "EET/"
        '
        'EQPTToolStripMenuItem
        '
        Me.EQPTToolStripMenuItem.Name = "EQPTToolStripMenuItem"
        Me.EQPTToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.EQPTToolStripMenuItem.Text = "EQPT/"
        '
        'RIFToolStripMenuItem
        '
        Me.RIFToolStripMenuItem.Name = "RIFToolStripMenuItem"
        Me.RIFToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.RIFToolStripMenuItem.Text = "RIF/"
        '
        'REGToolStripMenuItem
        '
        Me.REGToolStripMenuItem.Name = "REGToolStripMenuItem"
        Me.REGToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.REGToolStripMenuItem.Text = "REG/"
        '
        'SELToolStripMenuItem
        '
        Me.SELToolStripMenuItem.Name = "SELToolStripMenuItem"
        Me.SELToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.SELToolStripMenuItem.Text = "SEL/"
        '
        'OPRToolStripMenuItem
        '
        Me.OPRToolStripMenuItem.Name = "OPRToolStripMenuItem"
        Me.OPRToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.OPRToolStripMenuItem.Text = "OPR/"
        '
        'STSToolStripMenuItem
        '
        Me.STSToolStripMenuItem.Name = "STSToolStripMenuItem"
        Me.STSToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.STSToolStripMenuItem.Text = "STS/"
        '
        'TYPToolStripMenuItem
        '
        Me.TYPToolStripMenuItem.Name = "TYPToolStripMenuItem"
        Me.TYPToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.TYPToolStripMenuItem.Text = "TYP/"
        '
        'PERToolStripMenuItem
        '
        Me.PERToolStripMenuItem.Name = "PERToolStripMenuItem"
        Me.PERToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.PERToolStripMenuItem.Text = "PER/"
        '
        'COMToolStripMenuItem
        '
        Me.COMToolStripMenuItem.Name = "COMToolStripMenuItem"
        Me.COMToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.COMToolStripMenuItem.Text = "COM/"
        '
        'DATToolStripMenuItem
        '
        Me.DATToolStripMenuItem.Name = "DATToolStripMenuItem"
        Me.DATToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.DATToolStripMenuItem.Text = "DAT/"
        '
        'NAVToolStripMenuItem
        '
        Me.NAVToolStripMenuItem.Name = "NAVToolStripMenuItem"
        Me.NAVToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.NAVToolStripMenuItem.Text = "NAV/"
        '
        'DEPToolStripMenuItem
        '
        Me.DEPToolStripMenuItem.Name = "DEPToolStripMenuItem"
        Me.DEPToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.DEPToolStripMenuItem.Text = "DEP/"
        '
        'DESTToolStripMenuItem
        '
        Me.DESTToolStripMenuItem.Name = "DESTToolStripMenuItem"
        Me.DESTToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.DESTToolStripMenuItem.Text = "DEST/"
        '
        'ALTNToolStripMenuItem
        '
        Me.ALTNToolStripMenuItem.Name = "ALTNToolStripMenuItem"
        Me.ALTNToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.ALTNToolStripMenuItem.Text = "ALTN/"
        '
        'RALTToolStripMenuItem
        '
        Me.RALTToolStripMenuItem.Name = "RALTToolStripMenuItem"
        Me.RALTToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.RALTToolStripMenuItem.Text = "RALT/"
        '
        'RMKToolStripMenuItem
        '
        Me.RMKToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IFPSROUTECHANGEACCEPTEDToolStripMenuItem})
        Me.RMKToolStripMenuItem.Name = "RMKToolStripMenuItem"
        Me.RMKToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.RMKToolStripMenuItem.Text = "RMK/"
        '
        'IFPSROUTECHANGEACCEPTEDToolStripMenuItem
        '
        Me.IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Name = "IFPSROUTECHANGEACCEPTEDToolStripMenuItem"
        Me.IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Text = "RMK/IFPS REROUTE ACCEPTED"
        '
        'DOFToolStripMenuItem
        '
        Me.DOFToolStripMenuItem.Name = "DOFToolStripMenuItem"
        Me.DOFToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.DOFToolStripMenuItem.Text = "DOF/"
        '
        'RFPToolStripMenuItem
        '
        Me.RFPToolStripMenuItem.Name = "RFPToolStripMenuItem"
        Me.RFPToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.RFPToolStripMenuItem.Text = "RFP/"
        '
        'RVRToolStripMenuItem
        '
        Me.RVRToolStripMenuItem.Name = "RVRToolStripMenuItem"
        Me.RVRToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.RVRToolStripMenuItem.Text = "RVR/"
        '
        'CODEToolStripMenuItem
        '
        Me.CODEToolStripMenuItem.Name = "CODEToolStripMenuItem"
        Me.CODEToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.CODEToolStripMenuItem.Text = "CODE/"
        '
        'STAYINFOToolStripMenuItem
        '
        Me.STAYINFOToolStripMenuItem.Name = "STAYINFOToolStripMenuItem"
        Me.STAYINFOToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.STAYINFOToolStripMenuItem.Text = "STAYINFO/"
        '
        'PBNToolStripMenuItem
        '
        Me.PBNToolStripMenuItem.Name = "PBNToolStripMenuItem"
        Me.PBNToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.PBNToolStripMenuItem.Text = "PBN/"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.txtFPLPreview, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtRmkField18, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 24)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(462, 134)
        Me.TableLayoutPanel1.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(498, 86)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "formatting"
        Me.Label1.Visible = False
        '
        'chkUseICAOFormatting
        '
        Me.chkUseICAOFormatting.AutoSize = True
        Me.chkUseICAOFormatting.Location = New System.Drawing.Point(480, 71)
        Me.chkUseICAOFormatting.Name = "chkUseICAOFormatting"
        Me.chkUseICAOFormatting.Size = New System.Drawing.Size(73, 17)
        Me.chkUseICAOFormatting.TabIndex = 15
        Me.chkUseICAOFormatting.Text = "Use ICAO"
        Me.chkUseICAOFormatting.UseVisualStyleBackColor = True
        Me.chkUseICAOFormatting.Visible = False
        '
        'AMEXSYCHGMsg
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(567, 170)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkUseICAOFormatting)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AMEXSYCHGMsg"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Send CHG message"
        Me.RmkContextMenuStrip.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtFPLPreview As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtRmkField18 As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RmkContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EETToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EQPTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RIFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents REGToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SELToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OPRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents STSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TYPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PERToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DATToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NAVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DEPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DESTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ALTNToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RALTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RMKToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IFPSROUTECHANGEACCEPTEDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DOFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RFPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RVRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CODEToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents STAYINFOToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkUseICAOFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents PBNToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
