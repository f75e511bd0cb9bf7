<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PPSProgramSettings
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
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabPPS8Settings = New System.Windows.Forms.TabPage()
        Me.btnCancelPPSSettings = New Janus.Windows.EditControls.UIButton()
        Me.btnSavePPSSettings = New Janus.Windows.EditControls.UIButton()
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid()
        Me.chkPrintATCOnFlightLog = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.chkPrintWindOnFlightLog = New System.Windows.Forms.CheckBox()
        Me.chkAlt2InfoAsStandard = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtPriceAvgas = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtPriceJetFuel = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtBottomText = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtTopText = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtGroundTime = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtRefApt = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPAXWeightAbove12500 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPAXWeightBelow12500 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtAirportTemp = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSTARAddDistance = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSIDAddDistance = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.tabPPS8Settings.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label25
        '
        Me.Label25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label25.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label25.Location = New System.Drawing.Point(0, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(991, 56)
        Me.Label25.TabIndex = 11
        Me.Label25.Text = "Manage the PPS Program and Price Calculation Settings"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(584, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "NM+"
        Me.Label1.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabPPS8Settings)
        Me.TabControl1.Location = New System.Drawing.Point(13, 69)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(960, 584)
        Me.TabControl1.TabIndex = 15
        '
        'tabPPS8Settings
        '
        Me.tabPPS8Settings.Controls.Add(Me.btnCancelPPSSettings)
        Me.tabPPS8Settings.Controls.Add(Me.btnSavePPSSettings)
        Me.tabPPS8Settings.Controls.Add(Me.PropertyGrid1)
        Me.tabPPS8Settings.Controls.Add(Me.chkPrintATCOnFlightLog)
        Me.tabPPS8Settings.Controls.Add(Me.Label16)
        Me.tabPPS8Settings.Controls.Add(Me.chkPrintWindOnFlightLog)
        Me.tabPPS8Settings.Controls.Add(Me.chkAlt2InfoAsStandard)
        Me.tabPPS8Settings.Controls.Add(Me.Label15)
        Me.tabPPS8Settings.Controls.Add(Me.Label14)
        Me.tabPPS8Settings.Controls.Add(Me.txtPriceAvgas)
        Me.tabPPS8Settings.Controls.Add(Me.Label13)
        Me.tabPPS8Settings.Controls.Add(Me.txtPriceJetFuel)
        Me.tabPPS8Settings.Controls.Add(Me.Label12)
        Me.tabPPS8Settings.Controls.Add(Me.txtBottomText)
        Me.tabPPS8Settings.Controls.Add(Me.Label11)
        Me.tabPPS8Settings.Controls.Add(Me.txtTopText)
        Me.tabPPS8Settings.Controls.Add(Me.Label9)
        Me.tabPPS8Settings.Controls.Add(Me.txtGroundTime)
        Me.tabPPS8Settings.Controls.Add(Me.Label8)
        Me.tabPPS8Settings.Controls.Add(Me.txtRefApt)
        Me.tabPPS8Settings.Controls.Add(Me.Label7)
        Me.tabPPS8Settings.Controls.Add(Me.Label6)
        Me.tabPPS8Settings.Controls.Add(Me.txtPAXWeightAbove12500)
        Me.tabPPS8Settings.Controls.Add(Me.Label5)
        Me.tabPPS8Settings.Controls.Add(Me.txtPAXWeightBelow12500)
        Me.tabPPS8Settings.Controls.Add(Me.Label4)
        Me.tabPPS8Settings.Controls.Add(Me.txtAirportTemp)
        Me.tabPPS8Settings.Controls.Add(Me.Label3)
        Me.tabPPS8Settings.Controls.Add(Me.txtSTARAddDistance)
        Me.tabPPS8Settings.Controls.Add(Me.Label2)
        Me.tabPPS8Settings.Controls.Add(Me.txtSIDAddDistance)
        Me.tabPPS8Settings.Controls.Add(Me.Label1)
        Me.tabPPS8Settings.Location = New System.Drawing.Point(4, 22)
        Me.tabPPS8Settings.Name = "tabPPS8Settings"
        Me.tabPPS8Settings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPPS8Settings.Size = New System.Drawing.Size(952, 558)
        Me.tabPPS8Settings.TabIndex = 1
        Me.tabPPS8Settings.Text = "PPS8 Settings"
        Me.tabPPS8Settings.UseVisualStyleBackColor = True
        '
        'btnCancelPPSSettings
        '
        Me.btnCancelPPSSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelPPSSettings.Location = New System.Drawing.Point(750, 524)
        Me.btnCancelPPSSettings.Name = "btnCancelPPSSettings"
        Me.btnCancelPPSSettings.Size = New System.Drawing.Size(95, 28)
        Me.btnCancelPPSSettings.TabIndex = 43
        Me.btnCancelPPSSettings.Text = "Cancel"
        Me.btnCancelPPSSettings.VisualStyle = Janus.Windows.UI.VisualStyle.Office2010
        '
        'btnSavePPSSettings
        '
        Me.btnSavePPSSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSavePPSSettings.Location = New System.Drawing.Point(851, 524)
        Me.btnSavePPSSettings.Name = "btnSavePPSSettings"
        Me.btnSavePPSSettings.Size = New System.Drawing.Size(95, 28)
        Me.btnSavePPSSettings.TabIndex = 42
        Me.btnSavePPSSettings.Text = "&Save"
        Me.btnSavePPSSettings.VisualStyle = Janus.Windows.UI.VisualStyle.Office2010
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGrid1.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(946, 549)
        Me.PropertyGrid1.TabIndex = 41
        '
        'chkPrintATCOnFlightLog
        '
        Me.chkPrintATCOnFlightLog.AutoSize = True
        Me.chkPrintATCOnFlightLog.Location = New System.Drawing.Point(807, 377)
        Me.chkPrintATCOnFlightLog.Name = "chkPrintATCOnFlightLog"
        Me.chkPrintATCOnFlightLog.Size = New System.Drawing.Size(15, 14)
        Me.chkPrintATCOnFlightLog.TabIndex = 37
        Me.chkPrintATCOnFlightLog.UseVisualStyleBackColor = True
        Me.chkPrintATCOnFlightLog.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(642, 377)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(106, 13)
        Me.Label16.TabIndex = 36
        Me.Label16.Text = "Print ATC on flightlog"
        Me.Label16.Visible = False
        '
        'chkPrintWindOnFlightLog
        '
        Me.chkPrintWindOnFlightLog.AutoSize = True
        Me.chkPrintWindOnFlightLog.Location = New System.Drawing.Point(807, 397)
        Me.chkPrintWindOnFlightLog.Name = "chkPrintWindOnFlightLog"
        Me.chkPrintWindOnFlightLog.Size = New System.Drawing.Size(15, 14)
        Me.chkPrintWindOnFlightLog.TabIndex = 35
        Me.chkPrintWindOnFlightLog.UseVisualStyleBackColor = True
        Me.chkPrintWindOnFlightLog.Visible = False
        '
        'chkAlt2InfoAsStandard
        '
        Me.chkAlt2InfoAsStandard.AutoSize = True
        Me.chkAlt2InfoAsStandard.Location = New System.Drawing.Point(807, 162)
        Me.chkAlt2InfoAsStandard.Name = "chkAlt2InfoAsStandard"
        Me.chkAlt2InfoAsStandard.Size = New System.Drawing.Size(15, 14)
        Me.chkAlt2InfoAsStandard.TabIndex = 34
        Me.chkAlt2InfoAsStandard.UseVisualStyleBackColor = True
        Me.chkAlt2InfoAsStandard.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(642, 397)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(110, 13)
        Me.Label15.TabIndex = 29
        Me.Label15.Text = "Print Wind on flightlog"
        Me.Label15.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(642, 354)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(85, 13)
        Me.Label14.TabIndex = 27
        Me.Label14.Text = "Price Avgas/liter"
        Me.Label14.Visible = False
        '
        'txtPriceAvgas
        '
        Me.txtPriceAvgas.Location = New System.Drawing.Point(807, 351)
        Me.txtPriceAvgas.Name = "txtPriceAvgas"
        Me.txtPriceAvgas.Size = New System.Drawing.Size(91, 20)
        Me.txtPriceAvgas.TabIndex = 26
        Me.txtPriceAvgas.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(642, 328)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(89, 13)
        Me.Label13.TabIndex = 25
        Me.Label13.Text = "Price Jet fuel/liter"
        Me.Label13.Visible = False
        '
        'txtPriceJetFuel
        '
        Me.txtPriceJetFuel.Location = New System.Drawing.Point(807, 325)
        Me.txtPriceJetFuel.Name = "txtPriceJetFuel"
        Me.txtPriceJetFuel.Size = New System.Drawing.Size(91, 20)
        Me.txtPriceJetFuel.TabIndex = 24
        Me.txtPriceJetFuel.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(642, 229)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 13)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "Bottom text"
        Me.Label12.Visible = False
        '
        'txtBottomText
        '
        Me.txtBottomText.Location = New System.Drawing.Point(807, 226)
        Me.txtBottomText.Multiline = True
        Me.txtBottomText.Name = "txtBottomText"
        Me.txtBottomText.Size = New System.Drawing.Size(139, 67)
        Me.txtBottomText.TabIndex = 22
        Me.txtBottomText.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(642, 185)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(46, 13)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "Top text"
        Me.Label11.Visible = False
        '
        'txtTopText
        '
        Me.txtTopText.Location = New System.Drawing.Point(807, 182)
        Me.txtTopText.Multiline = True
        Me.txtTopText.Name = "txtTopText"
        Me.txtTopText.Size = New System.Drawing.Size(139, 38)
        Me.txtTopText.TabIndex = 20
        Me.txtTopText.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(642, 446)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(97, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "Ground time in min."
        Me.Label9.Visible = False
        '
        'txtGroundTime
        '
        Me.txtGroundTime.Location = New System.Drawing.Point(807, 443)
        Me.txtGroundTime.Name = "txtGroundTime"
        Me.txtGroundTime.Size = New System.Drawing.Size(49, 20)
        Me.txtGroundTime.TabIndex = 16
        Me.txtGroundTime.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(642, 420)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Reference airport"
        Me.Label8.Visible = False
        '
        'txtRefApt
        '
        Me.txtRefApt.Location = New System.Drawing.Point(807, 417)
        Me.txtRefApt.Name = "txtRefApt"
        Me.txtRefApt.Size = New System.Drawing.Size(49, 20)
        Me.txtRefApt.TabIndex = 14
        Me.txtRefApt.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(642, 162)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(103, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Alt2 info as standard"
        Me.Label7.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(804, 111)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "above 12500"
        Me.Label6.Visible = False
        '
        'txtPAXWeightAbove12500
        '
        Me.txtPAXWeightAbove12500.Location = New System.Drawing.Point(881, 108)
        Me.txtPAXWeightAbove12500.Name = "txtPAXWeightAbove12500"
        Me.txtPAXWeightAbove12500.Size = New System.Drawing.Size(49, 20)
        Me.txtPAXWeightAbove12500.TabIndex = 10
        Me.txtPAXWeightAbove12500.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(584, 111)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(143, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "PAX weight acft up to 12500"
        Me.Label5.Visible = False
        '
        'txtPAXWeightBelow12500
        '
        Me.txtPAXWeightBelow12500.Location = New System.Drawing.Point(749, 108)
        Me.txtPAXWeightBelow12500.Name = "txtPAXWeightBelow12500"
        Me.txtPAXWeightBelow12500.Size = New System.Drawing.Size(49, 20)
        Me.txtPAXWeightBelow12500.TabIndex = 8
        Me.txtPAXWeightBelow12500.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(584, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Airport Temperature"
        Me.Label4.Visible = False
        '
        'txtAirportTemp
        '
        Me.txtAirportTemp.Location = New System.Drawing.Point(749, 82)
        Me.txtAirportTemp.Name = "txtAirportTemp"
        Me.txtAirportTemp.Size = New System.Drawing.Size(49, 20)
        Me.txtAirportTemp.TabIndex = 6
        Me.txtAirportTemp.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(804, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "STAR"
        Me.Label3.Visible = False
        '
        'txtSTARAddDistance
        '
        Me.txtSTARAddDistance.Location = New System.Drawing.Point(881, 42)
        Me.txtSTARAddDistance.Name = "txtSTARAddDistance"
        Me.txtSTARAddDistance.Size = New System.Drawing.Size(49, 20)
        Me.txtSTARAddDistance.TabIndex = 4
        Me.txtSTARAddDistance.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(718, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(25, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "SID"
        Me.Label2.Visible = False
        '
        'txtSIDAddDistance
        '
        Me.txtSIDAddDistance.Location = New System.Drawing.Point(749, 42)
        Me.txtSIDAddDistance.Name = "txtSIDAddDistance"
        Me.txtSIDAddDistance.Size = New System.Drawing.Size(49, 20)
        Me.txtSIDAddDistance.TabIndex = 2
        Me.txtSIDAddDistance.Visible = False
        '
        'PPSProgramSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(985, 665)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label25)
        Me.Name = "PPSProgramSettings"
        Me.Text = "PPS Program Settings"
        Me.TabControl1.ResumeLayout(False)
        Me.tabPPS8Settings.ResumeLayout(False)
        Me.tabPPS8Settings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabPPS8Settings As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSIDAddDistance As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPAXWeightAbove12500 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPAXWeightBelow12500 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAirportTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSTARAddDistance As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtPriceAvgas As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtPriceJetFuel As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtGroundTime As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRefApt As System.Windows.Forms.TextBox
    Friend WithEvents chkAlt2InfoAsStandard As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintATCOnFlightLog As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents chkPrintWindOnFlightLog As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtBottomText As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtTopText As System.Windows.Forms.TextBox
    Friend WithEvents btnCancelPPSSettings As Janus.Windows.EditControls.UIButton
    Friend WithEvents btnSavePPSSettings As Janus.Windows.EditControls.UIButton
End Class
