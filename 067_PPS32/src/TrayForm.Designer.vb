<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrayForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TrayForm))
        Me.TimerCheckInstance = New System.Windows.Forms.Timer(Me.components)
        Me.PPSTrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemErops = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemUploadFL = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemLiveUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemPPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemPPSPriceCalc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemCPSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimerCheckInstance
        '
        Me.TimerCheckInstance.Interval = 1500
        '
        'PPSTrayIcon
        '
        Me.PPSTrayIcon.Icon = CType(resources.GetObject("PPSTrayIcon.Icon"), System.Drawing.Icon)
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemErops, Me.ToolStripMenuItemUploadFL, Me.ToolStripMenuItemLiveUpdate, Me.ToolStripMenuItemPPS, Me.ToolStripMenuItemCB, Me.ToolStripMenuItemPPSPriceCalc, Me.ToolStripMenuItemCP, Me.ToolStripSeparator1, Me.ToolStripMenuItemCPSettings, Me.ToolStripSeparator2, Me.ToolStripMenuItemExit})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(221, 214)
        '
        'ToolStripMenuItemErops
        '
        Me.ToolStripMenuItemErops.Image = Global.PPS32.My.Resources.Resources.eropsalts1
        Me.ToolStripMenuItemErops.Name = "ToolStripMenuItemErops"
        Me.ToolStripMenuItemErops.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemErops.Text = "EROPS/ETOPS Alts"
        '
        'ToolStripMenuItemUploadFL
        '
        Me.ToolStripMenuItemUploadFL.Image = Global.PPS32.My.Resources.Resources.upload
        Me.ToolStripMenuItemUploadFL.Name = "ToolStripMenuItemUploadFL"
        Me.ToolStripMenuItemUploadFL.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemUploadFL.Text = "Upload Flightlogs"
        Me.ToolStripMenuItemUploadFL.Visible = False
        '
        'ToolStripMenuItemLiveUpdate
        '
        Me.ToolStripMenuItemLiveUpdate.Image = Global.PPS32.My.Resources.Resources.TrueUpdate
        Me.ToolStripMenuItemLiveUpdate.Name = "ToolStripMenuItemLiveUpdate"
        Me.ToolStripMenuItemLiveUpdate.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemLiveUpdate.Text = "PPS LiveUpdate"
        '
        'ToolStripMenuItemPPS
        '
        Me.ToolStripMenuItemPPS.Name = "ToolStripMenuItemPPS"
        Me.ToolStripMenuItemPPS.Image = Global.PPS32.My.Resources.Resources.SELNOTIX_512x512.ToBitmap()
        Me.ToolStripMenuItemPPS.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemPPS.Text = "PPS Main Program"
        '
        'ToolStripMenuItemCB
        '
        Me.ToolStripMenuItemCB.DropDownDirection = System.Windows.Forms.ToolStripDropDownDirection.BelowRight
        Me.ToolStripMenuItemCB.Name = "ToolStripMenuItemCB"
        Me.ToolStripMenuItemCB.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemCB.Image = Global.PPS32.My.Resources.Resources.SELNOTIX_512x512.ToBitmap()
        Me.ToolStripMenuItemCB.Text = "CrewBriefing"
        '
        'ToolStripMenuItemPPSPriceCalc
        '
        Me.ToolStripMenuItemPPSPriceCalc.DropDownDirection = System.Windows.Forms.ToolStripDropDownDirection.BelowRight
        Me.ToolStripMenuItemPPSPriceCalc.Name = "ToolStripMenuItemPPSPriceCalc"
        Me.ToolStripMenuItemPPSPriceCalc.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemPPSPriceCalc.Text = "PPS Price Calc"
        Me.ToolStripMenuItemPPSPriceCalc.Image = Global.PPS32.My.Resources.Resources.pricecalc.ToBitmap()
        '
        'ToolStripMenuItemCP
        '
        Me.ToolStripMenuItemCP.Image = CType(resources.GetObject("ToolStripMenuItemCP.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemCP.Name = "ToolStripMenuItemCP"
        Me.ToolStripMenuItemCP.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemCP.Text = "SELNOTIX Control Panel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(217, 6)
        '
        'ToolStripMenuItemCPSettings
        '
        Me.ToolStripMenuItemCPSettings.Image = Global.PPS32.My.Resources.Resources.ControlPanelSettings
        Me.ToolStripMenuItemCPSettings.Name = "ToolStripMenuItemCPSettings"
        Me.ToolStripMenuItemCPSettings.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemCPSettings.Text = "Settings"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(217, 6)
        '
        'ToolStripMenuItemExit
        '
        Me.ToolStripMenuItemExit.Image = Global.PPS32.My.Resources.Resources._exit
        Me.ToolStripMenuItemExit.Name = "ToolStripMenuItemExit"
        Me.ToolStripMenuItemExit.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItemExit.Text = "Exit"
        '
        'TrayForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(0, 0)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TrayForm"
        Me.Opacity = 0.0R
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "PPS Tray"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TimerCheckInstance As System.Windows.Forms.Timer
    Public WithEvents PPSTrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemErops As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemUploadFL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPPS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPPSPriceCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemLiveUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemCPSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
End Class
