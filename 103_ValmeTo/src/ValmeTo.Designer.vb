Partial Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LabelLongAck = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblMessages = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.PboxMagenta = New System.Windows.Forms.PictureBox()
        Me.PboxGreen = New System.Windows.Forms.PictureBox()
        Me.PboxYellow = New System.Windows.Forms.PictureBox()
        Me.PboxRed = New System.Windows.Forms.PictureBox()
        Me.PboxPurple = New System.Windows.Forms.PictureBox()
        Me.PboxOrange = New System.Windows.Forms.PictureBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnPrintPreview = New System.Windows.Forms.Button()
        Me.LnkPrev2Next6Hrs = New System.Windows.Forms.LinkLabel()
        Me.LnkAnyPeriod = New System.Windows.Forms.LinkLabel()
        Me.LnkRecent = New System.Windows.Forms.LinkLabel()
        Me.LnkNext24Hrs = New System.Windows.Forms.LinkLabel()
        Me.LnkToday = New System.Windows.Forms.LinkLabel()
        Me.LnkTomorrow = New System.Windows.Forms.LinkLabel()
        Me.lnkFlightsNotFiled = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabLive = New System.Windows.Forms.TabPage()
        Me.tabTest = New System.Windows.Forms.TabPage()
        Me.MenuStripAccounts = New System.Windows.Forms.MenuStrip()
        Me.AccountsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPLGrid = New Janus.Windows.GridEX.GridEX()
        Me.MessageGrid = New Janus.Windows.GridEX.GridEX()
        Me.FPLGridMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MsgGridMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DLAToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CHGToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNLRefileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResendFPLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeviderToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FindFPLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompleteMsgListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Separator2ToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewPPSFlightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutAMEXSYFPLVieweToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyRouteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Separator1ToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.WhatsThisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GreenBlinkTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.SuspendLayout()
        '
        'MenuStripAccounts
        '
        Me.MenuStripAccounts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AccountsToolStripMenuItem})
        Me.MenuStripAccounts.Name = "MenuStripAccounts"
        Me.AccountsToolStripMenuItem.Name = "AccountsToolStripMenuItem"
        Me.AccountsToolStripMenuItem.Text = "Accounts"
        '
        'TableLayoutPanel1: the period links, the refresh and print buttons and the colour legend
        '
        Me.LnkPrev2Next6Hrs.Name = "LnkPrev2Next6Hrs"
        Me.LnkPrev2Next6Hrs.Text = "Prev 2 / next 6 hrs"
        Me.LnkPrev2Next6Hrs.AutoSize = True
        Me.LnkToday.Name = "LnkToday"
        Me.LnkToday.Text = "Today"
        Me.LnkToday.AutoSize = True
        Me.LnkTomorrow.Name = "LnkTomorrow"
        Me.LnkTomorrow.Text = "Tomorrow"
        Me.LnkTomorrow.AutoSize = True
        Me.LnkNext24Hrs.Name = "LnkNext24Hrs"
        Me.LnkNext24Hrs.Text = "Next 24 hrs"
        Me.LnkNext24Hrs.AutoSize = True
        Me.LnkRecent.Name = "LnkRecent"
        Me.LnkRecent.Text = "Recent"
        Me.LnkRecent.AutoSize = True
        Me.LnkAnyPeriod.Name = "LnkAnyPeriod"
        Me.LnkAnyPeriod.Text = "Any period"
        Me.LnkAnyPeriod.AutoSize = True
        Me.lnkFlightsNotFiled.Name = "lnkFlightsNotFiled"
        Me.lnkFlightsNotFiled.Text = "Flights not filed"
        Me.lnkFlightsNotFiled.AutoSize = True
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Text = "Refresh"
        Me.btnPrintPreview.Name = "btnPrintPreview"
        Me.btnPrintPreview.Text = "Print preview"
        Me.PboxGreen.Name = "PboxGreen"
        Me.PboxGreen.Size = New System.Drawing.Size(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "ACK"
        Me.Label1.AutoSize = True
        Me.PboxRed.Name = "PboxRed"
        Me.PboxRed.Size = New System.Drawing.Size(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "REJ"
        Me.Label2.AutoSize = True
        Me.PboxYellow.Name = "PboxYellow"
        Me.PboxYellow.Size = New System.Drawing.Size(16, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Sent, no answer"
        Me.Label3.AutoSize = True
        Me.PboxMagenta.Name = "PboxMagenta"
        Me.PboxMagenta.Size = New System.Drawing.Size(16, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Message received"
        Me.Label4.AutoSize = True
        Me.PboxPurple.Name = "PboxPurple"
        Me.PboxPurple.Size = New System.Drawing.Size(16, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Cancelled"
        Me.Label5.AutoSize = True
        Me.PboxOrange.Name = "PboxOrange"
        Me.PboxOrange.Size = New System.Drawing.Size(16, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Action needed"
        Me.Label6.AutoSize = True
        Me.LabelLongAck.Name = "LabelLongAck"
        Me.LabelLongAck.AutoSize = True
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Height = 56
        Me.TableLayoutPanel1.ColumnCount = 12
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.LnkPrev2Next6Hrs, Me.LnkToday, Me.LnkTomorrow, Me.LnkNext24Hrs, Me.LnkRecent, Me.LnkAnyPeriod, Me.lnkFlightsNotFiled, Me.btnRefresh, Me.btnPrintPreview, Me.LabelLongAck, Me.PboxGreen, Me.Label1, Me.PboxRed, Me.Label2, Me.PboxYellow, Me.Label3, Me.PboxMagenta, Me.Label4, Me.PboxPurple, Me.Label5, Me.PboxOrange, Me.Label6})
        '
        'TabControl1: live flights and flights in validation mode
        '
        Me.tabLive.Name = "tabLive"
        Me.tabLive.Text = "Live"
        Me.tabTest.Name = "tabTest"
        Me.tabTest.Text = "Validation"
        Me.TabControl1.Controls.Add(Me.tabLive)
        Me.TabControl1.Controls.Add(Me.tabTest)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Height = 24
        '
        'FPLGridMenuStrip1 and MsgGridMenuStrip2
        '
        Me.FPLGridMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DLAToolStripMenuItem, Me.CNLToolStripMenuItem, Me.CHGToolStripMenuItem, Me.CNLRefileToolStripMenuItem, Me.ResendFPLToolStripMenuItem, Me.DeviderToolStripMenuItem1, Me.FindFPLToolStripMenuItem, Me.CompleteMsgListToolStripMenuItem, Me.Separator2ToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.NewPPSFlightToolStripMenuItem, Me.ToolStripMenuItem2, Me.AboutAMEXSYFPLVieweToolStripMenuItem})
        Me.FPLGridMenuStrip1.Name = "FPLGridMenuStrip1"
        Me.MsgGridMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyRouteToolStripMenuItem, Me.Separator1ToolStripMenuItem, Me.WhatsThisToolStripMenuItem})
        Me.MsgGridMenuStrip2.Name = "MsgGridMenuStrip2"
        Me.DLAToolStripMenuItem.Name = "DLAToolStripMenuItem"
        Me.DLAToolStripMenuItem.Text = "Send DLA"
        Me.CNLToolStripMenuItem.Name = "CNLToolStripMenuItem"
        Me.CNLToolStripMenuItem.Text = "Send CNL"
        Me.CHGToolStripMenuItem.Name = "CHGToolStripMenuItem"
        Me.CHGToolStripMenuItem.Text = "Send CHG"
        Me.CNLRefileToolStripMenuItem.Name = "CNLRefileToolStripMenuItem"
        Me.CNLRefileToolStripMenuItem.Text = "Send CNL and refile"
        Me.ResendFPLToolStripMenuItem.Name = "ResendFPLToolStripMenuItem"
        Me.ResendFPLToolStripMenuItem.Text = "Resend FPL"
        Me.DeviderToolStripMenuItem1.Name = "DeviderToolStripMenuItem1"
        Me.FindFPLToolStripMenuItem.Name = "FindFPLToolStripMenuItem"
        Me.FindFPLToolStripMenuItem.Text = "Find FPL"
        Me.CompleteMsgListToolStripMenuItem.Name = "CompleteMsgListToolStripMenuItem"
        Me.CompleteMsgListToolStripMenuItem.Text = "Complete message list"
        Me.Separator2ToolStripMenuItem.Name = "Separator2ToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Text = "Print preview"
        Me.NewPPSFlightToolStripMenuItem.Name = "NewPPSFlightToolStripMenuItem"
        Me.NewPPSFlightToolStripMenuItem.Text = "New PPS flight"
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.AboutAMEXSYFPLVieweToolStripMenuItem.Name = "AboutAMEXSYFPLVieweToolStripMenuItem"
        Me.AboutAMEXSYFPLVieweToolStripMenuItem.Text = "About AMEXSY FPL viewer"
        Me.CopyRouteToolStripMenuItem.Name = "CopyRouteToolStripMenuItem"
        Me.CopyRouteToolStripMenuItem.Text = "Copy route"
        Me.Separator1ToolStripMenuItem.Name = "Separator1ToolStripMenuItem"
        Me.WhatsThisToolStripMenuItem.Name = "WhatsThisToolStripMenuItem"
        Me.WhatsThisToolStripMenuItem.Text = "What's this?"
        '
        'FPLGrid: the flight plans of the selected accounts
        '
        Me.FPLGrid.Name = "FPLGrid"
        Me.FPLGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FPLGrid.ContextMenuStrip = Me.FPLGridMenuStrip1
        Me.FPLGrid.DesignTimeLayout = New Janus.Windows.GridEX.GridEXLayout With {.LayoutString = "Status;ATCId;ATCDep;ATCTime;ATCDest;ATCDOF;StatusString;PPSName;ATCRoute;ActionNeeded;Id"}
        Me.FPLGrid.GroupByBoxVisible = False
        '
        'MessageGrid: the messages of the selected flight
        '
        Me.MessageGrid.Name = "MessageGrid"
        Me.MessageGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MessageGrid.ContextMenuStrip = Me.MsgGridMenuStrip2
        Me.MessageGrid.DesignTimeLayout = New Janus.Windows.GridEX.GridEXLayout With {.LayoutString = "Type;MsgDate;Address;UnitName;Text;FPL_Id;Id"}
        Me.MessageGrid.RootTable.SortKeys.Add(New Janus.Windows.GridEX.GridEXSortKey(New Janus.Windows.GridEX.GridEXColumn("MsgDate"), Janus.Windows.GridEX.SortOrder.Ascending))
        Me.MessageGrid.GroupByBoxVisible = False
        Me.lblMessages.Name = "lblMessages"
        Me.lblMessages.Text = "Messages"
        Me.lblMessages.Dock = System.Windows.Forms.DockStyle.Top
        '
        'SplitContainer1 (flight plans above, messages below) and SplitContainer2 (message list)
        '
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Panel2Collapsed = True
        Me.SplitContainer2.Panel1.Controls.Add(Me.MessageGrid)
        Me.SplitContainer2.Panel1.Controls.Add(Me.lblMessages)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.Panel1.Controls.Add(Me.FPLGrid)
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        '
        'Timer1 refreshes the list, GreenBlinkTimer blinks new answers
        '
        Me.Timer1.Interval = 120000
        Me.GreenBlinkTimer.Interval = 500
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ValmeTo
        '
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MenuStripAccounts)
        Me.Name = "ValmeTo"
        Me.Size = New System.Drawing.Size(1000, 600)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LabelLongAck As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblMessages As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AboutAMEXSYFPLVieweToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FPLGridMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DLAToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CNLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeviderToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindFPLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PboxMagenta As System.Windows.Forms.PictureBox
    Friend WithEvents PboxGreen As System.Windows.Forms.PictureBox
    Friend WithEvents PboxYellow As System.Windows.Forms.PictureBox
    Friend WithEvents PboxRed As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents LnkPrev2Next6Hrs As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LnkAnyPeriod As System.Windows.Forms.LinkLabel
    Friend WithEvents LnkRecent As System.Windows.Forms.LinkLabel
    Friend WithEvents LnkNext24Hrs As System.Windows.Forms.LinkLabel
    Friend WithEvents LnkToday As System.Windows.Forms.LinkLabel
    Friend WithEvents FPLGrid As Janus.Windows.GridEX.GridEX
    Friend WithEvents MessageGrid As Janus.Windows.GridEX.GridEX
    Friend WithEvents PboxPurple As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LnkTomorrow As System.Windows.Forms.LinkLabel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabLive As System.Windows.Forms.TabPage
    Friend WithEvents tabTest As System.Windows.Forms.TabPage
    Friend WithEvents MsgGridMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyRouteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPrintPreview As System.Windows.Forms.Button
    Friend WithEvents GreenBlinkTimer As System.Windows.Forms.Timer
    Friend WithEvents Separator1ToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WhatsThisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CompleteMsgListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents lnkFlightsNotFiled As System.Windows.Forms.LinkLabel
    Friend WithEvents CNLRefileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Separator2ToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PboxOrange As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ResendFPLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewPPSFlightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CHGToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
