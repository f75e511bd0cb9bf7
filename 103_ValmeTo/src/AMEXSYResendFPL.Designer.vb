<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMEXSYResendFPL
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AMEXSYResendFPL))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnTo = New System.Windows.Forms.Button()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.txtFPLStartPreview = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.txtFPLEndPreview = New System.Windows.Forms.TextBox()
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
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.RmkContextMenuStrip.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.btnTo, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtTo, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(481, 31)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnTo
        '
        Me.btnTo.Location = New System.Drawing.Point(0, 3)
        Me.btnTo.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.btnTo.Name = "btnTo"
        Me.btnTo.Size = New System.Drawing.Size(40, 23)
        Me.btnTo.TabIndex = 7
        Me.btnTo.Text = "To:"
        Me.btnTo.UseVisualStyleBackColor = True
        '
        'txtTo
        '
        Me.txtTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTo.Location = New System.Drawing.Point(46, 3)
        Me.txtTo.Multiline = True
        Me.txtTo.Name = "txtTo"
        Me.txtTo.ReadOnly = True
        Me.txtTo.Size = New System.Drawing.Size(432, 20)
        Me.txtTo.TabIndex = 8
        '
        'txtFPLStartPreview
        '
        Me.txtFPLStartPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFPLStartPreview.Location = New System.Drawing.Point(5, 7)
        Me.txtFPLStartPreview.Multiline = True
        Me.txtFPLStartPreview.Name = "txtFPLStartPreview"
        Me.txtFPLStartPreview.ReadOnly = True
        Me.txtFPLStartPreview.Size = New System.Drawing.Size(481, 105)
        Me.txtFPLStartPreview.TabIndex = 3
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(340, 264)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel2.TabIndex = 6
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'txtFPLEndPreview
        '
        Me.txtFPLEndPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFPLEndPreview.Location = New System.Drawing.Point(5, 220)
        Me.txtFPLEndPreview.Multiline = True
        Me.txtFPLEndPreview.Name = "txtFPLEndPreview"
        Me.txtFPLEndPreview.ReadOnly = True
        Me.txtFPLEndPreview.Size = New System.Drawing.Size(481, 38)
        Me.txtFPLEndPreview.TabIndex = 7
        '
        'txtRmkField18
        '
        Me.txtRmkField18.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRmkField18.CausesValidation = False
        Me.txtRmkField18.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRmkField18.ContextMenuStrip = Me.RmkContextMenuStrip
        Me.txtRmkField18.Location = New System.Drawing.Point(5, 132)
        Me.txtRmkField18.Multiline = True
        Me.txtRmkField18.Name = "txtRmkField18"
        Me.txtRmkField18.Size = New System.Drawing.Size(481, 82)
        Me.txtRmkField18.TabIndex = 8
        '
        'RmkContextMenuStrip
        '
        Me.RmkContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EETToolStripMenuItem, Me.EQPTToolStripMenuItem, Me.RIFToolStripMenuItem, Me.REGToolStripMenuItem, Me.SELToolStripMenuItem, Me.OPRToolStripMenuItem, Me.STSToolStripMenuItem, Me.TYPToolStripMenuItem, Me.PERToolStripMenuItem, Me.COMToolStripMenuItem, Me.DATToolStripMenuItem, Me.NAVToolStripMenuItem, Me.DEPToolStripMenuItem, Me.DESTToolStripMenuItem, Me.ALTNToolStripMenuItem, Me.RALTToolStripMenuItem, Me.RMKToolStripMenuItem, Me.DOFToolStripMenuItem, Me.RFPToolStripMenuItem, Me.RVRToolStripMenuItem, Me.CODEToolStripMenuItem, Me.STAYINFOToolStripMenuItem})
        Me.RmkContextMenuStrip.Name = "RmkContextMenuStrip"
        Me.RmkContextMenuStrip.Size = New System.Drawing.Size(135, 488)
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
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 12)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtFPLStartPreview)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtRmkField18)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtFPLEndPreview)
        Me.SplitContainer1.Size = New System.Drawing.Size(504, 343)
        Me.SplitContainer1.SplitterDistance = 42
        Me.SplitContainer1.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 115)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(289, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Item 18 - Other Information (right click in the field for options)"
        '
        'AMEXSYResendFPL
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(529, 359)
        Me.Controls.Add(Me.SplitContainer1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(545, 377)
        Me.Name = "AMEXSYResendFPL"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Resend FPL"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.RmkContextMenuStrip.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtFPLStartPreview As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnTo As System.Windows.Forms.Button
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents txtFPLEndPreview As System.Windows.Forms.TextBox
    Friend WithEvents txtRmkField18 As System.Windows.Forms.TextBox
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
    Friend WithEvents DOFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RFPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RVRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CODEToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents STAYINFOToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IFPSROUTECHANGEACCEPTEDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
