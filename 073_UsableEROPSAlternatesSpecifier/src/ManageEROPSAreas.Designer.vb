<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManageEROPSAreas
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManageEROPSAreas))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ddlEROPSArea = New System.Windows.Forms.ComboBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnAddApt = New System.Windows.Forms.Button()
        Me.dgrApts = New System.Windows.Forms.DataGridView()
        Me.lblMsgsToUser = New System.Windows.Forms.Label()
        Me.lblAreaHdgLead = New System.Windows.Forms.Label()
        Me.btnDeleteApt = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnChangeName = New System.Windows.Forms.Button()
        Me.btnAddNewArea = New System.Windows.Forms.Button()
        Me.lblNewAreaName = New System.Windows.Forms.Label()
        Me.txtNewAreaName = New System.Windows.Forms.TextBox()
        Me.btnDeleteArea = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNewAptIATAorICAO = New System.Windows.Forms.TextBox()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblLoadingData = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        CType(Me.dgrApts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(111, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Existing ETOPS Area:"
        '
        'ddlEROPSArea
        '
        Me.ddlEROPSArea.BackColor = System.Drawing.SystemColors.Window
        Me.ddlEROPSArea.DisplayMember = "ICAO"
        Me.ddlEROPSArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlEROPSArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ddlEROPSArea.FormattingEnabled = True
        Me.ddlEROPSArea.Location = New System.Drawing.Point(114, 32)
        Me.ddlEROPSArea.Name = "ddlEROPSArea"
        Me.ddlEROPSArea.Size = New System.Drawing.Size(202, 21)
        Me.ddlEROPSArea.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.ddlEROPSArea, "Select existing ETOPS area name")
        Me.ddlEROPSArea.ValueMember = "AptICAO"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(326, 13)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(94, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "&OK"
        Me.ToolTip1.SetToolTip(Me.btnOK, "Save any airport changes made to the selected ETOPS area and close window")
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(118, 13)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "&Cancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Close window without saving any airport changes made to the selected ETOPS area")
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(234, 13)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 1
        Me.btnApply.Text = "&Apply"
        Me.ToolTip1.SetToolTip(Me.btnApply, "Save any airport changes made to the selected ETOPS area")
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnAddApt
        '
        Me.btnAddApt.Enabled = False
        Me.btnAddApt.Location = New System.Drawing.Point(10, 50)
        Me.btnAddApt.Name = "btnAddApt"
        Me.btnAddApt.Size = New System.Drawing.Size(76, 23)
        Me.btnAddApt.TabIndex = 1
        Me.btnAddApt.Text = "A&dd Apt"
        Me.ToolTip1.SetToolTip(Me.btnAddApt, "Add the airport specified by IATA/ICAO in the 'IATA or ICAO' textbox")
        Me.btnAddApt.UseVisualStyleBackColor = True
        '
        'dgrApts
        '
        Me.dgrApts.AllowUserToAddRows = False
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
        Me.dgrApts.Location = New System.Drawing.Point(114, 114)
        Me.dgrApts.Name = "dgrApts"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgrApts.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgrApts.RowHeadersWidth = 25
        Me.dgrApts.Size = New System.Drawing.Size(436, 125)
        Me.dgrApts.TabIndex = 6
        '
        'lblMsgsToUser
        '
        Me.lblMsgsToUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsgsToUser.ForeColor = System.Drawing.Color.Red
        Me.lblMsgsToUser.Location = New System.Drawing.Point(111, 58)
        Me.lblMsgsToUser.MaximumSize = New System.Drawing.Size(450, 36)
        Me.lblMsgsToUser.Name = "lblMsgsToUser"
        Me.lblMsgsToUser.Size = New System.Drawing.Size(450, 36)
        Me.lblMsgsToUser.TabIndex = 6
        Me.lblMsgsToUser.Text = "[ Any err msgs to user here ]"
        Me.lblMsgsToUser.Visible = False
        '
        'lblAreaHdgLead
        '
        Me.lblAreaHdgLead.AutoSize = True
        Me.lblAreaHdgLead.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAreaHdgLead.Location = New System.Drawing.Point(111, 98)
        Me.lblAreaHdgLead.Name = "lblAreaHdgLead"
        Me.lblAreaHdgLead.Size = New System.Drawing.Size(118, 13)
        Me.lblAreaHdgLead.TabIndex = 31
        Me.lblAreaHdgLead.Text = "Airports in ETOPS Area:"
        '
        'btnDeleteApt
        '
        Me.btnDeleteApt.Location = New System.Drawing.Point(10, 14)
        Me.btnDeleteApt.Name = "btnDeleteApt"
        Me.btnDeleteApt.Size = New System.Drawing.Size(76, 23)
        Me.btnDeleteApt.TabIndex = 2
        Me.btnDeleteApt.Tag = ""
        Me.btnDeleteApt.Text = "&Remove Apt"
        Me.ToolTip1.SetToolTip(Me.btnDeleteApt, "Remove the selected airport from the EROPS area")
        Me.btnDeleteApt.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnOK)
        Me.GroupBox2.Controls.Add(Me.btnApply)
        Me.GroupBox2.Controls.Add(Me.btnCancel)
        Me.GroupBox2.Location = New System.Drawing.Point(123, 233)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(427, 44)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        '
        'btnChangeName
        '
        Me.btnChangeName.Enabled = False
        Me.btnChangeName.Location = New System.Drawing.Point(327, 32)
        Me.btnChangeName.Name = "btnChangeName"
        Me.btnChangeName.Size = New System.Drawing.Size(105, 23)
        Me.btnChangeName.TabIndex = 2
        Me.btnChangeName.Text = "C&hange Name"
        Me.ToolTip1.SetToolTip(Me.btnChangeName, "Change selected existing EROPS area name to 'New Area Name'")
        Me.btnChangeName.UseVisualStyleBackColor = True
        '
        'btnAddNewArea
        '
        Me.btnAddNewArea.Enabled = False
        Me.btnAddNewArea.Location = New System.Drawing.Point(13, 60)
        Me.btnAddNewArea.Name = "btnAddNewArea"
        Me.btnAddNewArea.Size = New System.Drawing.Size(90, 23)
        Me.btnAddNewArea.TabIndex = 4
        Me.btnAddNewArea.Text = "Add Ar&ea"
        Me.ToolTip1.SetToolTip(Me.btnAddNewArea, "Add the EROPS area name specified in the  'New Area Name' textbox")
        Me.btnAddNewArea.UseVisualStyleBackColor = True
        '
        'lblNewAreaName
        '
        Me.lblNewAreaName.AutoSize = True
        Me.lblNewAreaName.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewAreaName.Location = New System.Drawing.Point(10, 16)
        Me.lblNewAreaName.Name = "lblNewAreaName"
        Me.lblNewAreaName.Size = New System.Drawing.Size(86, 13)
        Me.lblNewAreaName.TabIndex = 0
        Me.lblNewAreaName.Text = "New Area Name:"
        '
        'txtNewAreaName
        '
        Me.txtNewAreaName.Location = New System.Drawing.Point(13, 32)
        Me.txtNewAreaName.MaxLength = 30
        Me.txtNewAreaName.Name = "txtNewAreaName"
        Me.txtNewAreaName.Size = New System.Drawing.Size(90, 20)
        Me.txtNewAreaName.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtNewAreaName, "Type name of new area to be added or name selected existing area is to be renamed" & _
        " to")
        '
        'btnDeleteArea
        '
        Me.btnDeleteArea.Location = New System.Drawing.Point(445, 32)
        Me.btnDeleteArea.Name = "btnDeleteArea"
        Me.btnDeleteArea.Size = New System.Drawing.Size(105, 23)
        Me.btnDeleteArea.TabIndex = 3
        Me.btnDeleteArea.Text = "&Delete Area"
        Me.ToolTip1.SetToolTip(Me.btnDeleteArea, "Delete the selected EROPS area name")
        Me.btnDeleteArea.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(7, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "IATA or ICAO:"
        '
        'txtNewAptIATAorICAO
        '
        Me.txtNewAptIATAorICAO.Location = New System.Drawing.Point(10, 24)
        Me.txtNewAptIATAorICAO.Name = "txtNewAptIATAorICAO"
        Me.txtNewAptIATAorICAO.Size = New System.Drawing.Size(76, 20)
        Me.txtNewAptIATAorICAO.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtNewAptIATAorICAO, "Type IATA or ICAO code of the airport to add and press 'Enter'/'Return' key or cli" & _
        "ck 'Add Apt' button")
        '
        'btnDefault
        '
        Me.btnDefault.Location = New System.Drawing.Point(491, 1)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(70, 23)
        Me.btnDefault.TabIndex = 0
        Me.btnDefault.TabStop = False
        Me.btnDefault.Text = "btnDefault"
        Me.btnDefault.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnDeleteApt)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 194)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(104, 45)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        '
        'lblLoadingData
        '
        Me.lblLoadingData.AutoSize = True
        Me.lblLoadingData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadingData.ForeColor = System.Drawing.Color.Green
        Me.lblLoadingData.Location = New System.Drawing.Point(210, 150)
        Me.lblLoadingData.Name = "lblLoadingData"
        Me.lblLoadingData.Size = New System.Drawing.Size(210, 15)
        Me.lblLoadingData.TabIndex = 48
        Me.lblLoadingData.Text = "Loading airports - please wait..."
        Me.lblLoadingData.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.txtNewAptIATAorICAO)
        Me.GroupBox3.Controls.Add(Me.btnAddApt)
        Me.GroupBox3.Location = New System.Drawing.Point(13, 108)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(122, 80)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        '
        'ManageEROPSAreas
        '
        Me.AcceptButton = Me.btnDefault
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(566, 294)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblAreaHdgLead)
        Me.Controls.Add(Me.lblLoadingData)
        Me.Controls.Add(Me.dgrApts)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.btnDeleteArea)
        Me.Controls.Add(Me.lblNewAreaName)
        Me.Controls.Add(Me.txtNewAreaName)
        Me.Controls.Add(Me.btnAddNewArea)
        Me.Controls.Add(Me.btnChangeName)
        Me.Controls.Add(Me.lblMsgsToUser)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ddlEROPSArea)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ManageEROPSAreas"
        Me.Text = "PPS ETOPS Alternates Specifier - Manage ETOPS Areas"
        CType(Me.dgrApts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ddlEROPSArea As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnAddApt As System.Windows.Forms.Button
    Friend WithEvents dgrApts As System.Windows.Forms.DataGridView
    Friend WithEvents lblMsgsToUser As System.Windows.Forms.Label
    Friend WithEvents lblAreaHdgLead As System.Windows.Forms.Label
    Friend WithEvents btnDeleteApt As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnChangeName As System.Windows.Forms.Button
    Friend WithEvents btnAddNewArea As System.Windows.Forms.Button
    Friend WithEvents lblNewAreaName As System.Windows.Forms.Label
    Friend WithEvents txtNewAreaName As System.Windows.Forms.TextBox
    Friend WithEvents btnDeleteArea As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNewAptIATAorICAO As System.Windows.Forms.TextBox
    Friend WithEvents btnDefault As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblLoadingData As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
End Class
