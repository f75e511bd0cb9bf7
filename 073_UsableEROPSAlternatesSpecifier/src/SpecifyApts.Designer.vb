<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpecifyApts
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SpecifyApts))
        Me.btnManageAreas = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnReloadApts = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnAddApt = New System.Windows.Forms.Button()
        Me.btnReloadAreas = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.ddlEROPSArea = New System.Windows.Forms.ComboBox()
        Me.txtNewAptIATAorICAO = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblAreaHdgLead = New System.Windows.Forms.Label()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblOutdatedInfoMsg_WX = New System.Windows.Forms.Label()
        Me.rtxWXBody = New System.Windows.Forms.RichTextBox()
        Me.txtWXSearchHeading = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblOutdatedInfoMsg_NOTAMs = New System.Windows.Forms.Label()
        Me.txtNOTAMsSearchHeading = New System.Windows.Forms.TextBox()
        Me.rtxNOTAMsBody = New System.Windows.Forms.RichTextBox()
        Me.dgrApts = New System.Windows.Forms.DataGridView()
        Me.btnTestWebService = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblMsgsToUser = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblIATAorICAO = New System.Windows.Forms.Label()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.lblLoadingData = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange = New System.Windows.Forms.Label()
        Me.lblWSConnectionAchievedAtLeastOnce = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutEROPSAlternatesSpecifierToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.dgrApts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnManageAreas
        '
        Me.btnManageAreas.Enabled = False
        Me.btnManageAreas.Location = New System.Drawing.Point(470, 41)
        Me.btnManageAreas.Name = "btnManageAreas"
        Me.btnManageAreas.Size = New System.Drawing.Size(116, 23)
        Me.btnManageAreas.TabIndex = 2
        Me.btnManageAreas.Text = "Manage Areas..."
        Me.ToolTip1.SetToolTip(Me.btnManageAreas, "View/Select/Manage ETOPS Areas")
        '
        'btnOK
        '
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(355, 13)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(94, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.btnOK, "Save usable ETOPS airports to current list and close window")
        '
        'btnReloadApts
        '
        Me.btnReloadApts.Enabled = False
        Me.btnReloadApts.Location = New System.Drawing.Point(9, 44)
        Me.btnReloadApts.Name = "btnReloadApts"
        Me.btnReloadApts.Size = New System.Drawing.Size(76, 23)
        Me.btnReloadApts.TabIndex = 3
        Me.btnReloadApts.Text = "Reload Apts"
        Me.ToolTip1.SetToolTip(Me.btnReloadApts, "Reload airports for the selected ETOPS area name")
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Enabled = False
        Me.btnSelectAll.Location = New System.Drawing.Point(9, 15)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(76, 23)
        Me.btnSelectAll.TabIndex = 2
        Me.btnSelectAll.Tag = ""
        Me.btnSelectAll.Text = "Select All"
        Me.ToolTip1.SetToolTip(Me.btnSelectAll, "Select All Airports - i.e. mark all airports as usable ETOPS alternates")
        '
        'btnRefresh
        '
        Me.btnRefresh.Enabled = False
        Me.btnRefresh.Location = New System.Drawing.Point(144, 331)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(146, 21)
        Me.btnRefresh.TabIndex = 7
        Me.btnRefresh.Text = "Reload WX && NOTAMs"
        Me.ToolTip1.SetToolTip(Me.btnRefresh, "Update WX and NOTAMs")
        '
        'btnAddApt
        '
        Me.btnAddApt.Enabled = False
        Me.btnAddApt.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddApt.Location = New System.Drawing.Point(9, 50)
        Me.btnAddApt.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.btnAddApt.Name = "btnAddApt"
        Me.btnAddApt.Size = New System.Drawing.Size(90, 23)
        Me.btnAddApt.TabIndex = 1
        Me.btnAddApt.Text = "Add Ad Hoc Apt"
        Me.ToolTip1.SetToolTip(Me.btnAddApt, "Add ad hoc airport specified by IATA/ICAO in the 'IATA or ICAO' textbox. NOTE: Ad" & _
        " Hoc airports are not saved to any area, use Manage Areas for this (requires administrator rights).")
        '
        'btnReloadAreas
        '
        Me.btnReloadAreas.Location = New System.Drawing.Point(305, 41)
        Me.btnReloadAreas.Name = "btnReloadAreas"
        Me.btnReloadAreas.Size = New System.Drawing.Size(102, 23)
        Me.btnReloadAreas.TabIndex = 1
        Me.btnReloadAreas.Text = "Reload Areas"
        Me.ToolTip1.SetToolTip(Me.btnReloadAreas, "Reload available ETOPS Areas")
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(151, 13)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Close window without saving usable ETOPS airports to current list")
        '
        'btnApply
        '
        Me.btnApply.Enabled = False
        Me.btnApply.Location = New System.Drawing.Point(266, 13)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 1
        Me.btnApply.Text = "Apply"
        Me.ToolTip1.SetToolTip(Me.btnApply, "Save usable ETOPS airports to current list")
        '
        'ddlEROPSArea
        '
        Me.ddlEROPSArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlEROPSArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ddlEROPSArea.FormattingEnabled = True
        Me.ddlEROPSArea.Location = New System.Drawing.Point(94, 41)
        Me.ddlEROPSArea.Name = "ddlEROPSArea"
        Me.ddlEROPSArea.Size = New System.Drawing.Size(185, 21)
        Me.ddlEROPSArea.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ddlEROPSArea, "Select ETOPS area name")
        '
        'txtNewAptIATAorICAO
        '
        Me.txtNewAptIATAorICAO.Location = New System.Drawing.Point(9, 24)
        Me.txtNewAptIATAorICAO.Name = "txtNewAptIATAorICAO"
        Me.txtNewAptIATAorICAO.Size = New System.Drawing.Size(76, 20)
        Me.txtNewAptIATAorICAO.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtNewAptIATAorICAO, "Type IATA or ICAO code of the airport to add and press 'Enter'/'Return' key or cl" & _
        "ick 'Add Apt' button")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Green
        Me.Label3.Location = New System.Drawing.Point(587, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(13, 13)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "?"
        Me.ToolTip1.SetToolTip(Me.Label3, "Management of ETOPS areas requires CB company settings admin rights and is not av" & _
        "ailable in offline mode")
        '
        'lblAreaHdgLead
        '
        Me.lblAreaHdgLead.AutoSize = True
        Me.lblAreaHdgLead.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAreaHdgLead.Location = New System.Drawing.Point(119, 79)
        Me.lblAreaHdgLead.Name = "lblAreaHdgLead"
        Me.lblAreaHdgLead.Size = New System.Drawing.Size(326, 13)
        Me.lblAreaHdgLead.TabIndex = 3
        Me.lblAreaHdgLead.Text = "Airports in ETOPS Area and/or any added temporary Ad hoc airports:"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(332, 55)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(63, 298)
        Me.WebBrowser1.TabIndex = 11
        Me.WebBrowser1.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(25, 333)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(564, 254)
        Me.TabControl1.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.lblOutdatedInfoMsg_WX)
        Me.TabPage1.Controls.Add(Me.rtxWXBody)
        Me.TabPage1.Controls.Add(Me.txtWXSearchHeading)
        Me.TabPage1.Controls.Add(Me.WebBrowser1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(556, 228)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "WX"
        '
        'lblOutdatedInfoMsg_WX
        '
        Me.lblOutdatedInfoMsg_WX.AutoSize = True
        Me.lblOutdatedInfoMsg_WX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutdatedInfoMsg_WX.ForeColor = System.Drawing.Color.Red
        Me.lblOutdatedInfoMsg_WX.Location = New System.Drawing.Point(6, 26)
        Me.lblOutdatedInfoMsg_WX.Name = "lblOutdatedInfoMsg_WX"
        Me.lblOutdatedInfoMsg_WX.Size = New System.Drawing.Size(142, 15)
        Me.lblOutdatedInfoMsg_WX.TabIndex = 48
        Me.lblOutdatedInfoMsg_WX.Text = "Outdated information"
        Me.lblOutdatedInfoMsg_WX.Visible = False
        '
        'rtxWXBody
        '
        Me.rtxWXBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtxWXBody.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.rtxWXBody.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtxWXBody.DetectUrls = False
        Me.rtxWXBody.Font = New System.Drawing.Font("Courier New", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtxWXBody.Location = New System.Drawing.Point(6, 22)
        Me.rtxWXBody.Name = "rtxWXBody"
        Me.rtxWXBody.ReadOnly = True
        Me.rtxWXBody.Size = New System.Drawing.Size(550, 206)
        Me.rtxWXBody.TabIndex = 1
        Me.rtxWXBody.Text = ""
        '
        'txtWXSearchHeading
        '
        Me.txtWXSearchHeading.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.txtWXSearchHeading.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWXSearchHeading.Location = New System.Drawing.Point(0, 3)
        Me.txtWXSearchHeading.Multiline = True
        Me.txtWXSearchHeading.Name = "txtWXSearchHeading"
        Me.txtWXSearchHeading.ReadOnly = True
        Me.txtWXSearchHeading.Size = New System.Drawing.Size(556, 20)
        Me.txtWXSearchHeading.TabIndex = 0
        Me.txtWXSearchHeading.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.lblOutdatedInfoMsg_NOTAMs)
        Me.TabPage2.Controls.Add(Me.txtNOTAMsSearchHeading)
        Me.TabPage2.Controls.Add(Me.rtxNOTAMsBody)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(556, 228)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "NOTAMs"
        '
        'lblOutdatedInfoMsg_NOTAMs
        '
        Me.lblOutdatedInfoMsg_NOTAMs.AutoSize = True
        Me.lblOutdatedInfoMsg_NOTAMs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutdatedInfoMsg_NOTAMs.ForeColor = System.Drawing.Color.Red
        Me.lblOutdatedInfoMsg_NOTAMs.Location = New System.Drawing.Point(6, 26)
        Me.lblOutdatedInfoMsg_NOTAMs.Name = "lblOutdatedInfoMsg_NOTAMs"
        Me.lblOutdatedInfoMsg_NOTAMs.Size = New System.Drawing.Size(142, 15)
        Me.lblOutdatedInfoMsg_NOTAMs.TabIndex = 49
        Me.lblOutdatedInfoMsg_NOTAMs.Text = "Outdated information"
        Me.lblOutdatedInfoMsg_NOTAMs.Visible = False
        '
        'txtNOTAMsSearchHeading
        '
        Me.txtNOTAMsSearchHeading.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.txtNOTAMsSearchHeading.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNOTAMsSearchHeading.Location = New System.Drawing.Point(0, 3)
        Me.txtNOTAMsSearchHeading.Multiline = True
        Me.txtNOTAMsSearchHeading.Name = "txtNOTAMsSearchHeading"
        Me.txtNOTAMsSearchHeading.ReadOnly = True
        Me.txtNOTAMsSearchHeading.Size = New System.Drawing.Size(556, 20)
        Me.txtNOTAMsSearchHeading.TabIndex = 23
        Me.txtNOTAMsSearchHeading.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rtxNOTAMsBody
        '
        Me.rtxNOTAMsBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rtxNOTAMsBody.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.rtxNOTAMsBody.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtxNOTAMsBody.DetectUrls = False
        Me.rtxNOTAMsBody.Font = New System.Drawing.Font("Courier New", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtxNOTAMsBody.Location = New System.Drawing.Point(6, 22)
        Me.rtxNOTAMsBody.Name = "rtxNOTAMsBody"
        Me.rtxNOTAMsBody.ReadOnly = True
        Me.rtxNOTAMsBody.Size = New System.Drawing.Size(550, 198)
        Me.rtxNOTAMsBody.TabIndex = 22
        Me.rtxNOTAMsBody.Text = ""
        '
        'dgrApts
        '
        Me.dgrApts.AllowUserToAddRows = False
        Me.dgrApts.AllowUserToDeleteRows = False
        Me.dgrApts.AllowUserToResizeColumns = False
        Me.dgrApts.AllowUserToResizeRows = False
        Me.dgrApts.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgrApts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgrApts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgrApts.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgrApts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgrApts.Location = New System.Drawing.Point(122, 95)
        Me.dgrApts.Name = "dgrApts"
        Me.dgrApts.RowHeadersWidth = 25
        Me.dgrApts.Size = New System.Drawing.Size(467, 159)
        Me.dgrApts.TabIndex = 4
        '
        'btnTestWebService
        '
        Me.btnTestWebService.Location = New System.Drawing.Point(473, 6)
        Me.btnTestWebService.Name = "btnTestWebService"
        Me.btnTestWebService.Size = New System.Drawing.Size(127, 23)
        Me.btnTestWebService.TabIndex = 18
        Me.btnTestWebService.TabStop = False
        Me.btnTestWebService.Text = "Test Web Service"
        Me.btnTestWebService.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(449, 336)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "(Airports listed in ICAO order)"
        '
        'lblMsgsToUser
        '
        Me.lblMsgsToUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsgsToUser.ForeColor = System.Drawing.Color.Red
        Me.lblMsgsToUser.Location = New System.Drawing.Point(25, 294)
        Me.lblMsgsToUser.MaximumSize = New System.Drawing.Size(567, 36)
        Me.lblMsgsToUser.Name = "lblMsgsToUser"
        Me.lblMsgsToUser.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblMsgsToUser.Size = New System.Drawing.Size(567, 36)
        Me.lblMsgsToUser.TabIndex = 25
        Me.lblMsgsToUser.Text = "[ Any err msgs to user here ]"
        Me.lblMsgsToUser.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(17, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "ETOPS Area:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnOK)
        Me.GroupBox1.Controls.Add(Me.btnCancel)
        Me.GroupBox1.Controls.Add(Me.btnApply)
        Me.GroupBox1.Location = New System.Drawing.Point(133, 247)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(456, 44)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblIATAorICAO)
        Me.GroupBox2.Controls.Add(Me.txtNewAptIATAorICAO)
        Me.GroupBox2.Controls.Add(Me.btnAddApt)
        Me.GroupBox2.Location = New System.Drawing.Point(20, 89)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(122, 80)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        '
        'lblIATAorICAO
        '
        Me.lblIATAorICAO.AutoSize = True
        Me.lblIATAorICAO.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIATAorICAO.Location = New System.Drawing.Point(6, 8)
        Me.lblIATAorICAO.Name = "lblIATAorICAO"
        Me.lblIATAorICAO.Size = New System.Drawing.Size(72, 13)
        Me.lblIATAorICAO.TabIndex = 0
        Me.lblIATAorICAO.Text = "IATA or ICAO:"
        '
        'btnDefault
        '
        Me.btnDefault.Location = New System.Drawing.Point(397, 6)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(70, 23)
        Me.btnDefault.TabIndex = 46
        Me.btnDefault.TabStop = False
        Me.btnDefault.Text = "btnDefault"
        Me.btnDefault.Visible = False
        '
        'lblLoadingData
        '
        Me.lblLoadingData.AutoSize = True
        Me.lblLoadingData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadingData.ForeColor = System.Drawing.Color.Green
        Me.lblLoadingData.Location = New System.Drawing.Point(230, 152)
        Me.lblLoadingData.Name = "lblLoadingData"
        Me.lblLoadingData.Size = New System.Drawing.Size(210, 15)
        Me.lblLoadingData.TabIndex = 47
        Me.lblLoadingData.Text = "Loading airports - please wait..."
        Me.lblLoadingData.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnSelectAll)
        Me.GroupBox3.Controls.Add(Me.btnReloadApts)
        Me.GroupBox3.Location = New System.Drawing.Point(20, 179)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(122, 75)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 900000
        '
        'lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange
        '
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.AutoSize = True
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Location = New System.Drawing.Point(281, 67)
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Name = "lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange"
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Size = New System.Drawing.Size(213, 13)
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.TabIndex = 49
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text = "AreaNameChange_ValueOfAnyLastChange"
        Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Visible = False
        '
        'lblWSConnectionAchievedAtLeastOnce
        '
        Me.lblWSConnectionAchievedAtLeastOnce.AutoSize = True
        Me.lblWSConnectionAchievedAtLeastOnce.Location = New System.Drawing.Point(22, 65)
        Me.lblWSConnectionAchievedAtLeastOnce.Name = "lblWSConnectionAchievedAtLeastOnce"
        Me.lblWSConnectionAchievedAtLeastOnce.Size = New System.Drawing.Size(208, 13)
        Me.lblWSConnectionAchievedAtLeastOnce.TabIndex = 50
        Me.lblWSConnectionAchievedAtLeastOnce.Text = "lblWSConnectionAchievedAtLeastOnce=0"
        Me.lblWSConnectionAchievedAtLeastOnce.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MenuStrip1.Size = New System.Drawing.Size(603, 24)
        Me.MenuStrip1.TabIndex = 51
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutEROPSAlternatesSpecifierToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutEROPSAlternatesSpecifierToolStripMenuItem
        '
        Me.AboutEROPSAlternatesSpecifierToolStripMenuItem.Name = "AboutEROPSAlternatesSpecifierToolStripMenuItem"
        Me.AboutEROPSAlternatesSpecifierToolStripMenuItem.Size = New System.Drawing.Size(272, 22)
        Me.AboutEROPSAlternatesSpecifierToolStripMenuItem.Text = "About PPS ETOPS Alternates Specifier"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Green
        Me.Label4.Location = New System.Drawing.Point(273, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(330, 13)
        Me.Label4.TabIndex = 53
        Me.Label4.Text = "Need Help ?   Try placing cursor over a button or green question mark"
        '
        'SpecifyApts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(603, 599)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblWSConnectionAchievedAtLeastOnce)
        Me.Controls.Add(Me.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange)
        Me.Controls.Add(Me.lblLoadingData)
        Me.Controls.Add(Me.dgrApts)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnReloadAreas)
        Me.Controls.Add(Me.lblAreaHdgLead)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ddlEROPSArea)
        Me.Controls.Add(Me.lblMsgsToUser)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnManageAreas)
        Me.Controls.Add(Me.btnTestWebService)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximumSize = New System.Drawing.Size(619, 2000)
        Me.MinimumSize = New System.Drawing.Size(619, 608)
        Me.Name = "SpecifyApts"
        Me.Text = "PPS ETOPS Alternates Specifier - Usable Airport(s) for Current List"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.dgrApts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAreaHdgLead As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txtWXSearchHeading As System.Windows.Forms.TextBox
    Friend WithEvents rtxWXBody As System.Windows.Forms.RichTextBox
    Friend WithEvents rtxNOTAMsBody As System.Windows.Forms.RichTextBox
    Friend WithEvents txtNOTAMsSearchHeading As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblMsgsToUser As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblIATAorICAO As System.Windows.Forms.Label
    Friend WithEvents lblLoadingData As System.Windows.Forms.Label
    Friend WithEvents lblOutdatedInfoMsg_WX As System.Windows.Forms.Label
    Friend WithEvents lblOutdatedInfoMsg_NOTAMs As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange As System.Windows.Forms.Label
    Friend WithEvents lblWSConnectionAchievedAtLeastOnce As System.Windows.Forms.Label
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutEROPSAlternatesSpecifierToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents txtNewAptIATAorICAO As System.Windows.Forms.TextBox
    Private WithEvents btnManageAreas As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents btnReloadApts As System.Windows.Forms.Button
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents btnSelectAll As System.Windows.Forms.Button
    Private WithEvents TabControl1 As System.Windows.Forms.TabControl
    Private WithEvents dgrApts As System.Windows.Forms.DataGridView
    Private WithEvents btnTestWebService As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnApply As System.Windows.Forms.Button
    Private WithEvents btnRefresh As System.Windows.Forms.Button
    Private WithEvents ddlEROPSArea As System.Windows.Forms.ComboBox
    Private WithEvents btnAddApt As System.Windows.Forms.Button
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents btnReloadAreas As System.Windows.Forms.Button
    Private WithEvents btnDefault As System.Windows.Forms.Button
    Private WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Private WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip

End Class
