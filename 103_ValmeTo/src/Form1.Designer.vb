<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ControlPanelStatusBar = New Janus.Windows.Ribbon.RibbonStatusBar()
        Me.spnlPPSName = New Janus.Windows.Ribbon.StatusBarPanel()
        Me.spnlCB = New Janus.Windows.Ribbon.StatusBarPanel()
        Me.spnlOnline = New Janus.Windows.Ribbon.StatusBarPanel()
        Me.spnlRefresh = New Janus.Windows.Ribbon.StatusBarPanel()
        Me.dcmdPPSName = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdDefault = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdSecond = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdThird = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdFourth = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdFifth = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdSixth = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdSeventh = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdEighth = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdNinth = New Janus.Windows.Ribbon.DropDownCommand()
        Me.dcmdTenth = New Janus.Windows.Ribbon.DropDownCommand()
        Me.SuspendLayout()
        '
        'ControlPanelStatusBar
        '
        Me.ControlPanelStatusBar.ImageSize = New System.Drawing.Size(16, 16)
        Me.ControlPanelStatusBar.LeftPanelCommands.AddRange(New Janus.Windows.Ribbon.CommandBase() {Me.spnlPPSName, Me.spnlCB, Me.spnlOnline, Me.spnlRefresh})
        Me.ControlPanelStatusBar.Location = New System.Drawing.Point(0, 357)
        Me.ControlPanelStatusBar.Name = "ControlPanelStatusBar"
        Me.ControlPanelStatusBar.Office2007CustomColor = System.Drawing.Color.Empty
        Me.ControlPanelStatusBar.ShowToolTips = False
        Me.ControlPanelStatusBar.Size = New System.Drawing.Size(1008, 23)
        Me.ControlPanelStatusBar.SuperTipComponent.AutoPopDelay = 2000
        Me.ControlPanelStatusBar.SuperTipComponent.ImageList = Nothing
        Me.ControlPanelStatusBar.TabIndex = 9
        Me.ControlPanelStatusBar.Text = "RibbonStatusBar1"
        Me.ControlPanelStatusBar.UseCompatibleTextRendering = False
        '
        'spnlPPSName
        '
        Me.spnlPPSName.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.spnlPPSName.Icon = CType(resources.GetObject("spnlPPSName.Icon"), System.Drawing.Icon)
        Me.spnlPPSName.Key = "spnlPPSName"
        Me.spnlPPSName.Name = "spnlPPSName"
        Me.spnlPPSName.SuperTipSettings.ImageListProvider = Me.spnlPPSName
        Me.spnlPPSName.Text = "PPS Name: Unknown"
        '
        'spnlCB
        '
        Me.spnlCB.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.spnlCB.Icon = CType(resources.GetObject("spnlCB.Icon"), System.Drawing.Icon)
        Me.spnlCB.Key = "spnlCB"
        Me.spnlCB.Name = "spnlCB"
        Me.spnlCB.SuperTipSettings.ImageListProvider = Me.spnlCB
        Me.spnlCB.Text = "CrewBriefing logon name: Unknown"
        '
        'spnlOnline
        '
        Me.spnlOnline.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.spnlOnline.Icon = CType(resources.GetObject("spnlOnline.Icon"), System.Drawing.Icon)
        Me.spnlOnline.Key = "StatusBarPanel1"
        Me.spnlOnline.Name = "spnlOnline"
        Me.spnlOnline.SizeStyle = Janus.Windows.Ribbon.CommandSizeStyle.ImageAndText
        Me.spnlOnline.SuperTipSettings.ImageListProvider = Me.spnlOnline
        Me.spnlOnline.Text = "Not online"
        '
        'spnlRefresh
        '
        Me.spnlRefresh.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.spnlRefresh.Key = "StatusBarPanel2"
        Me.spnlRefresh.Name = "spnlRefresh"
        Me.spnlRefresh.SizeStyle = Janus.Windows.Ribbon.CommandSizeStyle.ImageAndText
        Me.spnlRefresh.SuperTipSettings.ImageListProvider = Me.spnlRefresh
        Me.spnlRefresh.Text = "Last updated: "
        '
        'dcmdPPSName
        '
        Me.dcmdPPSName.Commands.AddRange(New Janus.Windows.Ribbon.CommandBase() {Me.dcmdDefault, Me.dcmdSecond, Me.dcmdThird, Me.dcmdFourth, Me.dcmdFifth, Me.dcmdSixth, Me.dcmdSeventh, Me.dcmdEighth, Me.dcmdNinth, Me.dcmdTenth})
        Me.dcmdPPSName.Icon = CType(resources.GetObject("dcmdPPSName.Icon"), System.Drawing.Icon)
        Me.dcmdPPSName.Key = "dcmdPPSName"
        Me.dcmdPPSName.Name = "dcmdPPSName"
        Me.dcmdPPSName.SuperTipSettings.ImageListProvider = Me.dcmdPPSName
        Me.dcmdPPSName.Text = "PPS: Unknown"
        '
        'dcmdDefault
        '
        Me.dcmdDefault.Icon = CType(resources.GetObject("dcmdDefault.Icon"), System.Drawing.Icon)
        Me.dcmdDefault.Key = "dcmdDefault"
        Me.dcmdDefault.Name = "dcmdDefault"
        Me.dcmdDefault.SuperTipSettings.ImageListProvider = Me.dcmdDefault
        Me.dcmdDefault.Text = "Default"
        '
        'dcmdSecond
        '
        Me.dcmdSecond.Icon = CType(resources.GetObject("dcmdSecond.Icon"), System.Drawing.Icon)
        Me.dcmdSecond.Key = "dcmdSecond"
        Me.dcmdSecond.Name = "dcmdSecond"
        Me.dcmdSecond.SuperTipSettings.ImageListProvider = Me.dcmdSecond
        Me.dcmdSecond.Text = "Second"
        '
        'dcmdThird
        '
        Me.dcmdThird.Icon = CType(resources.GetObject("dcmdThird.Icon"), System.Drawing.Icon)
        Me.dcmdThird.Key = "dcmdThird"
        Me.dcmdThird.Name = "dcmdThird"
        Me.dcmdThird.SuperTipSettings.ImageListProvider = Me.dcmdThird
        Me.dcmdThird.Text = "Third"
        '
        'dcmdFourth
        '
        Me.dcmdFourth.Icon = CType(resources.GetObject("dcmdFourth.Icon"), System.Drawing.Icon)
        Me.dcmdFourth.Key = "dcmdFourth"
        Me.dcmdFourth.Name = "dcmdFourth"
        Me.dcmdFourth.SuperTipSettings.ImageListProvider = Me.dcmdFourth
        Me.dcmdFourth.Text = "Fourth"
        '
        'dcmdFifth
        '
        Me.dcmdFifth.Icon = CType(resources.GetObject("dcmdFifth.Icon"), System.Drawing.Icon)
        Me.dcmdFifth.Key = "dcmdFifth"
        Me.dcmdFifth.Name = "dcmdFifth"
        Me.dcmdFifth.SuperTipSettings.ImageListProvider = Me.dcmdFifth
        Me.dcmdFifth.Text = "Fifth"
        '
        'dcmdSixth
        '
        Me.dcmdSixth.Icon = CType(resources.GetObject("dcmdSixth.Icon"), System.Drawing.Icon)
        Me.dcmdSixth.Key = "dcmdSixth"
        Me.dcmdSixth.Name = "dcmdSixth"
        Me.dcmdSixth.SuperTipSettings.ImageListProvider = Me.dcmdSixth
        Me.dcmdSixth.Text = "Sixth"
        '
        'dcmdSeventh
        '
        Me.dcmdSeventh.Icon = CType(resources.GetObject("dcmdSeventh.Icon"), System.Drawing.Icon)
        Me.dcmdSeventh.Key = "dcmdSeventh"
        Me.dcmdSeventh.Name = "dcmdSeventh"
        Me.dcmdSeventh.SuperTipSettings.ImageListProvider = Me.dcmdSeventh
        Me.dcmdSeventh.Text = "Seventh"
        '
        'dcmdEighth
        '
        Me.dcmdEighth.Icon = CType(resources.GetObject("dcmdEighth.Icon"), System.Drawing.Icon)
        Me.dcmdEighth.Key = "dcmdEighth"
        Me.dcmdEighth.Name = "dcmdEighth"
        Me.dcmdEighth.SuperTipSettings.ImageListProvider = Me.dcmdEighth
        Me.dcmdEighth.Text = "Eighth"
        '
        'dcmdNinth
        '
        Me.dcmdNinth.Icon = CType(resources.GetObject("dcmdNinth.Icon"), System.Drawing.Icon)
        Me.dcmdNinth.Key = "dcmdNinth"
        Me.dcmdNinth.Name = "dcmdNinth"
        Me.dcmdNinth.SuperTipSettings.ImageListProvider = Me.dcmdNinth
        Me.dcmdNinth.Text = "Ninth"
        '
        'dcmdTenth
        '
        Me.dcmdTenth.Icon = CType(resources.GetObject("dcmdTenth.Icon"), System.Drawing.Icon)
        Me.dcmdTenth.Key = "dcmdTenth"
        Me.dcmdTenth.Name = "dcmdTenth"
        Me.dcmdTenth.SuperTipSettings.ImageListProvider = Me.dcmdTenth
        Me.dcmdTenth.Text = "Tenth"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 380)
        Me.Controls.Add(Me.ControlPanelStatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AMEXSY"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents dcmdDefault As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents ControlPanelStatusBar As Janus.Windows.Ribbon.RibbonStatusBar
    Friend WithEvents spnlCB As Janus.Windows.Ribbon.StatusBarPanel
    Friend WithEvents dcmdPPSName As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents spnlPPSName As Janus.Windows.Ribbon.StatusBarPanel
    Friend WithEvents spnlOnline As Janus.Windows.Ribbon.StatusBarPanel
    Friend WithEvents spnlRefresh As Janus.Windows.Ribbon.StatusBarPanel
    Friend WithEvents dcmdSecond As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdThird As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdFourth As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdFifth As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdSixth As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdSeventh As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdEighth As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdNinth As Janus.Windows.Ribbon.DropDownCommand
    Friend WithEvents dcmdTenth As Janus.Windows.Ribbon.DropDownCommand
End Class
