Partial Class Form1
  Inherits System.Windows.Forms.Form

  Friend WithEvents RibbonStatusBar1 As Janus.Windows.Ribbon.RibbonStatusBar
  Friend WithEvents spnlCB As Janus.Windows.Ribbon.StatusBarPanel
  Friend WithEvents dcmdPPSName As Janus.Windows.Ribbon.DropDownCommand
  Friend WithEvents spnlPPSPath As Janus.Windows.Ribbon.StatusBarPanel
  Friend WithEvents spnlOnline As Janus.Windows.Ribbon.StatusBarPanel

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer
  Friend WithEvents UiPanelManager1 As Janus.Windows.UI.Dock.UIPanelManager
  Friend WithEvents UiMenu As Janus.Windows.UI.Dock.UIPanel
  Friend WithEvents UiMenuContainer As Janus.Windows.UI.Dock.UIPanelInnerContainer
  Friend WithEvents ButtonBar1 As Janus.Windows.ButtonBar.ButtonBar
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim ButtonBarGroup1 As Janus.Windows.ButtonBar.ButtonBarGroup = New Janus.Windows.ButtonBar.ButtonBarGroup()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
    Dim ButtonBarItem1 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem2 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem3 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem4 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem5 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem6 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem7 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem8 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem9 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem10 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Dim ButtonBarItem11 As Janus.Windows.ButtonBar.ButtonBarItem = New Janus.Windows.ButtonBar.ButtonBarItem()
    Me.UiPanelManager1 = New Janus.Windows.UI.Dock.UIPanelManager(Me.components)
    Me.UiMenu = New Janus.Windows.UI.Dock.UIPanel()
    Me.UiMenuContainer = New Janus.Windows.UI.Dock.UIPanelInnerContainer()
    Me.ButtonBar1 = New Janus.Windows.ButtonBar.ButtonBar()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.RibbonStatusBar1 = New Janus.Windows.Ribbon.RibbonStatusBar()
    Me.spnlCB = New Janus.Windows.Ribbon.StatusBarPanel()
    Me.dcmdPPSName = New Janus.Windows.Ribbon.DropDownCommand()
    Me.spnlPPSPath = New Janus.Windows.Ribbon.StatusBarPanel()
    Me.spnlOnline = New Janus.Windows.Ribbon.StatusBarPanel()
    CType(Me.UiPanelManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UiMenu, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.UiMenu.SuspendLayout()
    Me.UiMenuContainer.SuspendLayout()
    CType(Me.ButtonBar1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'UiPanelManager1
    '
    Me.UiPanelManager1.ContainerControl = Me
    '
    'UiMenu
    '
    Me.UiMenu.Id = New System.Guid("3ddd8e06-f5ec-4d3b-aa34-b2bf6a23432e")
    Me.UiPanelManager1.Panels.Add(Me.UiMenu)
    '
    'Design time panel info
    '
    Me.UiPanelManager1.BeginPanelInfo()
    Me.UiPanelManager1.AddDockPanelInfo(New System.Guid("3ddd8e06-f5ec-4d3b-aa34-b2bf6a23432e"), Janus.Windows.UI.Dock.PanelDockStyle.Left, New System.Drawing.Size(205, 635), True)
    Me.UiPanelManager1.AddFloatingPanelInfo(New System.Guid("3ddd8e06-f5ec-4d3b-aa34-b2bf6a23432e"), New System.Drawing.Point(-1, -1), New System.Drawing.Size(-1, -1), False)
    Me.UiPanelManager1.EndPanelInfo()
    '
    'UiMenu
    '
    Me.UiMenu.AllowPanelDrag = Janus.Windows.UI.InheritableBoolean.[True]
    Me.UiMenu.AllowPanelDrop = Janus.Windows.UI.InheritableBoolean.[True]
    Me.UiMenu.AllowResize = Janus.Windows.UI.InheritableBoolean.[True]
    Me.UiMenu.AutoHideButtonVisible = Janus.Windows.UI.InheritableBoolean.[True]
    Me.UiMenu.CloseButtonVisible = Janus.Windows.UI.InheritableBoolean.[True]
    Me.UiMenu.InnerContainer = Me.UiMenuContainer
    Me.UiMenu.Location = New System.Drawing.Point(3, 3)
    Me.UiMenu.Name = "UiMenu"
    Me.UiMenu.Size = New System.Drawing.Size(205, 635)
    Me.UiMenu.TabIndex = 4
    Me.UiMenu.Text = "Menu"
    '
    'UiMenuContainer
    '
    Me.UiMenuContainer.Controls.Add(Me.ButtonBar1)
    Me.UiMenuContainer.Location = New System.Drawing.Point(1, 23)
    Me.UiMenuContainer.Name = "UiMenuContainer"
    Me.UiMenuContainer.Size = New System.Drawing.Size(199, 611)
    Me.UiMenuContainer.TabIndex = 0
    '
    'ButtonBar1
    '
    Me.ButtonBar1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonBar1.BackColor = System.Drawing.Color.White
    Me.ButtonBar1.BackgroundImageDrawMode = Janus.Windows.ButtonBar.ImageDrawMode.Stretch
    Me.ButtonBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    ButtonBarGroup1.Icon = CType(resources.GetObject("ButtonBar1_Group_0.Icon"), System.Drawing.Icon)
    ButtonBarItem1.Icon = CType(resources.GetObject("ButtonBar1_Item_0_0.Icon"), System.Drawing.Icon)
    ButtonBarItem1.Key = "ItemCredentials"
    ButtonBarItem1.Text = "CrewBriefing Credentials"
    ButtonBarItem1.Visible = False
    ButtonBarItem2.Icon = CType(resources.GetObject("ButtonBar1_Item_0_1.Icon"), System.Drawing.Icon)
    ButtonBarItem2.Key = "ItemPPSProgram"
    ButtonBarItem2.Text = "PPS Program"
    ButtonBarItem3.Icon = CType(resources.GetObject("ButtonBar1_Item_0_2.Icon"), System.Drawing.Icon)
    ButtonBarItem3.Key = "ItemProxy"
    ButtonBarItem3.Text = "Proxy Server"
    ButtonBarItem3.Visible = False
    ButtonBarItem4.Icon = CType(resources.GetObject("ButtonBar1_Item_0_3.Icon"), System.Drawing.Icon)
    ButtonBarItem4.Key = "ItemWinprint"
    ButtonBarItem4.Text = "Winprint"
    ButtonBarItem4.Visible = False
    ButtonBarItem5.Icon = CType(resources.GetObject("ButtonBar1_Item_0_4.Icon"), System.Drawing.Icon)
    ButtonBarItem5.Key = "ItemAdvancedSettings"
    ButtonBarItem5.Text = "Advanced Settings"
    ButtonBarItem6.Icon = CType(resources.GetObject("ButtonBar1_Item_0_5.Icon"), System.Drawing.Icon)
    ButtonBarItem6.Key = "ItemLiveSettings"
    ButtonBarItem6.Text = "PPS LiveUpdate Settings"
    ButtonBarItem7.Icon = CType(resources.GetObject("ButtonBar1_Item_0_6.Icon"), System.Drawing.Icon)
    ButtonBarItem7.Key = "ItemAMEXSYSettings"
    ButtonBarItem7.Text = "AMEXSY Settings"
    ButtonBarItem8.Icon = CType(resources.GetObject("ButtonBar1_Item_0_7.Icon"), System.Drawing.Icon)
    ButtonBarItem8.Key = "ItemPPSMisc"
    ButtonBarItem8.Text = "PPS Miscellaneous"
    ButtonBarItem9.Icon = CType(resources.GetObject("ButtonBar1_Item_0_8.Icon"), System.Drawing.Icon)
    ButtonBarItem9.Key = "ItemSetupPriceCalc"
    ButtonBarItem9.Text = "Setup Pricecalc"
    ButtonBarItem10.Icon = CType(resources.GetObject("ButtonBar1_Item_0_10.Icon"), System.Drawing.Icon)
    ButtonBarItem10.Key = "ItemGroupSettings"
    ButtonBarItem10.Text = "Group Settings"
    ButtonBarItem11.Icon = CType(resources.GetObject("ButtonBar1_Item_0_11.Icon"), System.Drawing.Icon)
    ButtonBarItem11.Key = "ItemDownloadSchedule"
    ButtonBarItem11.Text = "Download Schedule"
    ButtonBarItem11.Visible = False
    ButtonBarGroup1.Items.AddRange(New Janus.Windows.ButtonBar.ButtonBarItem() {ButtonBarItem1, ButtonBarItem2, ButtonBarItem3, ButtonBarItem4, ButtonBarItem5, ButtonBarItem6, ButtonBarItem7, ButtonBarItem8, ButtonBarItem9, ButtonBarItem10, ButtonBarItem11})
    ButtonBarGroup1.Key = "GroupSettings"
    ButtonBarGroup1.Text = "Settings"
    ButtonBarGroup1.View = Janus.Windows.ButtonBar.ButtonBarView.SmallIcons
    Me.ButtonBar1.Groups.AddRange(New Janus.Windows.ButtonBar.ButtonBarGroup() {ButtonBarGroup1})
    Me.ButtonBar1.Location = New System.Drawing.Point(0, 0)
    Me.ButtonBar1.Name = "ButtonBar1"
    Me.ButtonBar1.Size = New System.Drawing.Size(197, 615)
    Me.ButtonBar1.TabIndex = 0
    Me.ButtonBar1.Text = "ButtonBar1"
    Me.ButtonBar1.VisualStyle = Janus.Windows.ButtonBar.VisualStyle.Office2007
    '
    'Timer1
    '
    Me.Timer1.Enabled = True
    Me.Timer1.Interval = 500
    '
    'RibbonStatusBar1
    '
    Me.RibbonStatusBar1.ImageSize = New System.Drawing.Size(16, 16)
    Me.RibbonStatusBar1.LeftPanelCommands.AddRange(New Janus.Windows.Ribbon.CommandBase() {Me.spnlCB, Me.dcmdPPSName, Me.spnlPPSPath, Me.spnlOnline})
    Me.RibbonStatusBar1.Location = New System.Drawing.Point(0, 641)
    Me.RibbonStatusBar1.Name = "RibbonStatusBar1"
    Me.RibbonStatusBar1.Office2007CustomColor = System.Drawing.Color.Empty
    Me.RibbonStatusBar1.ShowToolTips = False
    Me.RibbonStatusBar1.Size = New System.Drawing.Size(984, 23)
    Me.RibbonStatusBar1.SuperTipComponent.AutoPopDelay = 2000
    Me.RibbonStatusBar1.SuperTipComponent.ImageList = Nothing
    Me.RibbonStatusBar1.TabIndex = 6
    Me.RibbonStatusBar1.Text = "RibbonStatusBar1"
    Me.RibbonStatusBar1.UseCompatibleTextRendering = False
    '
    'spnlCB
    '
    Me.spnlCB.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
    Me.spnlCB.Icon = CType(resources.GetObject("spnlCB.Icon"), System.Drawing.Icon)
    Me.spnlCB.Key = "spnlCB"
    Me.spnlCB.Name = "StatusBarPanel1"
    Me.spnlCB.SizeStyle = Janus.Windows.Ribbon.CommandSizeStyle.Small
    Me.spnlCB.SuperTipSettings.ImageListProvider = Me.spnlCB
    Me.spnlCB.SuperTipSettings.Text = "This is the name you are currently logged into CrewBriefing with"
    Me.spnlCB.Text = "CrewBriefing logon name: Unknown"
    '
    'dcmdPPSName
    '
    Me.dcmdPPSName.Icon = CType(resources.GetObject("dcmdPPSName.Icon"), System.Drawing.Icon)
    Me.dcmdPPSName.Key = "dcmdPPSName"
    Me.dcmdPPSName.Name = "DropDownCommand1"
    Me.dcmdPPSName.SizeStyle = Janus.Windows.Ribbon.CommandSizeStyle.Small
    Me.dcmdPPSName.SuperTipSettings.ImageListProvider = Me.dcmdPPSName
    Me.dcmdPPSName.SuperTipSettings.Text = "The PPS username identifies you as an SELNOTIX customer based on your CrewBrief" & _
        "ing logon"
    Me.dcmdPPSName.Text = "PPS: Unknown"
    '
    'spnlPPSPath
    '
    Me.spnlPPSPath.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
    Me.spnlPPSPath.Icon = CType(resources.GetObject("spnlPPSPath.Icon"), System.Drawing.Icon)
    Me.spnlPPSPath.Key = "spnlPPSPath"
    Me.spnlPPSPath.Name = "StatusBarPanel2"
    Me.spnlPPSPath.SizeStyle = Janus.Windows.Ribbon.CommandSizeStyle.Small
    Me.spnlPPSPath.SuperTipSettings.ImageListProvider = Me.spnlPPSPath
    Me.spnlPPSPath.SuperTipSettings.Text = "Where your PPS Dos program is located. This may be on your computer or on a serve" & _
        "r."
    Me.spnlPPSPath.Text = "Current PPS Path: Unknown"
    '
    'spnlOnline
    '
    Me.spnlOnline.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
    Me.spnlOnline.Key = "spnlOnline"
    Me.spnlOnline.Name = "StatusBarPanel3"
    Me.spnlOnline.SizeStyle = Janus.Windows.Ribbon.CommandSizeStyle.Small
    Me.spnlOnline.SuperTipSettings.ImageListProvider = Me.spnlOnline
    Me.spnlOnline.SuperTipSettings.Text = "Your online status. If you are disconnected from the Internet, this should be re" & _
        "d."
    Me.spnlOnline.Text = "Not online"
    '
    'Form1
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(984, 664)
    Me.Controls.Add(Me.UiMenu)
    Me.Controls.Add(Me.RibbonStatusBar1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.IsMdiContainer = True
    Me.Name = "Form1"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "SELNOTIX Control Panel Settings"
    CType(Me.UiPanelManager1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UiMenu, System.ComponentModel.ISupportInitialize).EndInit()
    Me.UiMenu.ResumeLayout(False)
    Me.UiMenuContainer.ResumeLayout(False)
    CType(Me.ButtonBar1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
