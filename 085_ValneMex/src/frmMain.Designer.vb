Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnTakeoff = New System.Windows.Forms.Button
        Me.btnEnroute = New System.Windows.Forms.Button
        Me.btnLanding = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnDone = New System.Windows.Forms.Button
        Me.lblLimitApCodeOrigin = New System.Windows.Forms.Label
        Me.txtLimitMrtw = New System.Windows.Forms.TextBox
        Me.txtLimitMrlw = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeDest = New System.Windows.Forms.Label
        Me.lblLimitToAlt = New System.Windows.Forms.Label
        Me.txtLimitMrlwToAlt = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeToAlt = New System.Windows.Forms.Label
        Me.txtLimitMrlwAlt1 = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeAlt1 = New System.Windows.Forms.Label
        Me.lblLimitAlt1 = New System.Windows.Forms.Label
        Me.txtLimitMrlwAlt2 = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeAlt2 = New System.Windows.Forms.Label
        Me.lblLimitAlt2 = New System.Windows.Forms.Label
        Me.txtLimitMrlwRefileDest = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeRefileDest = New System.Windows.Forms.Label
        Me.lblLimitRefileDest = New System.Windows.Forms.Label
        Me.txtLimitMrlwRefileAlt1 = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeRefileAlt1 = New System.Windows.Forms.Label
        Me.lblLimitRefileAlt1 = New System.Windows.Forms.Label
        Me.txtLimitMrlwRefileAlt2 = New System.Windows.Forms.TextBox
        Me.lblLimitApCodeRefileAlt2 = New System.Windows.Forms.Label
        Me.lblLimitRefileAlt2 = New System.Windows.Forms.Label
        Me.imgWaitMrtw = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlw = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlwToAlt = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlwAlt1 = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlwAlt2 = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlwRefileDest = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlwRefileAlt1 = New System.Windows.Forms.PictureBox
        Me.imgWaitMrlwRefileAlt2 = New System.Windows.Forms.PictureBox
        CType(Me.imgWaitMrtw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlwToAlt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlwAlt1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlwAlt2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlwRefileDest, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlwRefileAlt1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWaitMrlwRefileAlt2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnTakeoff
        '
        Me.btnTakeoff.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTakeoff.Location = New System.Drawing.Point(12, 12)
        Me.btnTakeoff.Name = "btnTakeoff"
        Me.btnTakeoff.Size = New System.Drawing.Size(130, 35)
        Me.btnTakeoff.TabIndex = 0
        Me.btnTakeoff.Text = "Takeoff"
        Me.btnTakeoff.UseVisualStyleBackColor = True
        '
        'btnEnroute
        '
        Me.btnEnroute.Enabled = False
        Me.btnEnroute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnroute.Location = New System.Drawing.Point(12, 53)
        Me.btnEnroute.Name = "btnEnroute"
        Me.btnEnroute.Size = New System.Drawing.Size(130, 35)
        Me.btnEnroute.TabIndex = 1
        Me.btnEnroute.Text = "Enroute"
        Me.btnEnroute.UseVisualStyleBackColor = True
        '
        'btnLanding
        '
        Me.btnLanding.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLanding.Location = New System.Drawing.Point(12, 94)
        Me.btnLanding.Name = "btnLanding"
        Me.btnLanding.Size = New System.Drawing.Size(130, 35)
        Me.btnLanding.TabIndex = 2
        Me.btnLanding.Text = "Landing"
        Me.btnLanding.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(2, 321)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(277, 2)
        Me.Label1.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(193, 336)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnDone
        '
        Me.btnDone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDone.Location = New System.Drawing.Point(12, 336)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(75, 23)
        Me.btnDone.TabIndex = 5
        Me.btnDone.Text = "Done"
        Me.btnDone.UseVisualStyleBackColor = True
        '
        'lblLimitApCodeOrigin
        '
        Me.lblLimitApCodeOrigin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeOrigin.Location = New System.Drawing.Point(145, 21)
        Me.lblLimitApCodeOrigin.Name = "lblLimitApCodeOrigin"
        Me.lblLimitApCodeOrigin.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeOrigin.TabIndex = 6
        Me.lblLimitApCodeOrigin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrtw
        '
        Me.txtLimitMrtw.BackColor = System.Drawing.Color.White
        Me.txtLimitMrtw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrtw.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrtw.Location = New System.Drawing.Point(207, 21)
        Me.txtLimitMrtw.Name = "txtLimitMrtw"
        Me.txtLimitMrtw.ReadOnly = True
        Me.txtLimitMrtw.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrtw.TabIndex = 7
        Me.txtLimitMrtw.Text = "n/a"
        Me.txtLimitMrtw.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrtw.Visible = False
        '
        'txtLimitMrlw
        '
        Me.txtLimitMrlw.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlw.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlw.Location = New System.Drawing.Point(207, 103)
        Me.txtLimitMrlw.Name = "txtLimitMrlw"
        Me.txtLimitMrlw.ReadOnly = True
        Me.txtLimitMrlw.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlw.TabIndex = 9
        Me.txtLimitMrlw.Text = "n/a"
        Me.txtLimitMrlw.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlw.Visible = False
        '
        'lblLimitApCodeDest
        '
        Me.lblLimitApCodeDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeDest.Location = New System.Drawing.Point(145, 103)
        Me.lblLimitApCodeDest.Name = "lblLimitApCodeDest"
        Me.lblLimitApCodeDest.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeDest.TabIndex = 8
        Me.lblLimitApCodeDest.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLimitToAlt
        '
        Me.lblLimitToAlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitToAlt.Location = New System.Drawing.Point(12, 144)
        Me.lblLimitToAlt.Name = "lblLimitToAlt"
        Me.lblLimitToAlt.Size = New System.Drawing.Size(130, 18)
        Me.lblLimitToAlt.TabIndex = 10
        Me.lblLimitToAlt.Text = "To Alt"
        Me.lblLimitToAlt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrlwToAlt
        '
        Me.txtLimitMrlwToAlt.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlwToAlt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlwToAlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlwToAlt.Location = New System.Drawing.Point(207, 144)
        Me.txtLimitMrlwToAlt.Name = "txtLimitMrlwToAlt"
        Me.txtLimitMrlwToAlt.ReadOnly = True
        Me.txtLimitMrlwToAlt.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlwToAlt.TabIndex = 12
        Me.txtLimitMrlwToAlt.Text = "n/a"
        Me.txtLimitMrlwToAlt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlwToAlt.Visible = False
        '
        'lblLimitApCodeToAlt
        '
        Me.lblLimitApCodeToAlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeToAlt.Location = New System.Drawing.Point(145, 144)
        Me.lblLimitApCodeToAlt.Name = "lblLimitApCodeToAlt"
        Me.lblLimitApCodeToAlt.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeToAlt.TabIndex = 11
        Me.lblLimitApCodeToAlt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrlwAlt1
        '
        Me.txtLimitMrlwAlt1.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlwAlt1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlwAlt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlwAlt1.Location = New System.Drawing.Point(207, 173)
        Me.txtLimitMrlwAlt1.Name = "txtLimitMrlwAlt1"
        Me.txtLimitMrlwAlt1.ReadOnly = True
        Me.txtLimitMrlwAlt1.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlwAlt1.TabIndex = 15
        Me.txtLimitMrlwAlt1.Text = "n/a"
        Me.txtLimitMrlwAlt1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlwAlt1.Visible = False
        '
        'lblLimitApCodeAlt1
        '
        Me.lblLimitApCodeAlt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeAlt1.Location = New System.Drawing.Point(145, 173)
        Me.lblLimitApCodeAlt1.Name = "lblLimitApCodeAlt1"
        Me.lblLimitApCodeAlt1.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeAlt1.TabIndex = 14
        Me.lblLimitApCodeAlt1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLimitAlt1
        '
        Me.lblLimitAlt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitAlt1.Location = New System.Drawing.Point(12, 173)
        Me.lblLimitAlt1.Name = "lblLimitAlt1"
        Me.lblLimitAlt1.Size = New System.Drawing.Size(130, 18)
        Me.lblLimitAlt1.TabIndex = 13
        Me.lblLimitAlt1.Text = "Alt 1"
        Me.lblLimitAlt1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrlwAlt2
        '
        Me.txtLimitMrlwAlt2.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlwAlt2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlwAlt2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlwAlt2.Location = New System.Drawing.Point(207, 201)
        Me.txtLimitMrlwAlt2.Name = "txtLimitMrlwAlt2"
        Me.txtLimitMrlwAlt2.ReadOnly = True
        Me.txtLimitMrlwAlt2.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlwAlt2.TabIndex = 18
        Me.txtLimitMrlwAlt2.Text = "n/a"
        Me.txtLimitMrlwAlt2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlwAlt2.Visible = False
        '
        'lblLimitApCodeAlt2
        '
        Me.lblLimitApCodeAlt2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeAlt2.Location = New System.Drawing.Point(145, 201)
        Me.lblLimitApCodeAlt2.Name = "lblLimitApCodeAlt2"
        Me.lblLimitApCodeAlt2.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeAlt2.TabIndex = 17
        Me.lblLimitApCodeAlt2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLimitAlt2
        '
        Me.lblLimitAlt2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitAlt2.Location = New System.Drawing.Point(12, 201)
        Me.lblLimitAlt2.Name = "lblLimitAlt2"
        Me.lblLimitAlt2.Size = New System.Drawing.Size(130, 18)
        Me.lblLimitAlt2.TabIndex = 16
        Me.lblLimitAlt2.Text = "Alt 2"
        Me.lblLimitAlt2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrlwRefileDest
        '
        Me.txtLimitMrlwRefileDest.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlwRefileDest.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlwRefileDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlwRefileDest.Location = New System.Drawing.Point(207, 228)
        Me.txtLimitMrlwRefileDest.Name = "txtLimitMrlwRefileDest"
        Me.txtLimitMrlwRefileDest.ReadOnly = True
        Me.txtLimitMrlwRefileDest.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlwRefileDest.TabIndex = 21
        Me.txtLimitMrlwRefileDest.Text = "n/a"
        Me.txtLimitMrlwRefileDest.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlwRefileDest.Visible = False
        '
        'lblLimitApCodeRefileDest
        '
        Me.lblLimitApCodeRefileDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeRefileDest.Location = New System.Drawing.Point(145, 228)
        Me.lblLimitApCodeRefileDest.Name = "lblLimitApCodeRefileDest"
        Me.lblLimitApCodeRefileDest.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeRefileDest.TabIndex = 20
        Me.lblLimitApCodeRefileDest.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLimitRefileDest
        '
        Me.lblLimitRefileDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitRefileDest.Location = New System.Drawing.Point(12, 228)
        Me.lblLimitRefileDest.Name = "lblLimitRefileDest"
        Me.lblLimitRefileDest.Size = New System.Drawing.Size(130, 18)
        Me.lblLimitRefileDest.TabIndex = 19
        Me.lblLimitRefileDest.Text = "Refile Dest"
        Me.lblLimitRefileDest.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrlwRefileAlt1
        '
        Me.txtLimitMrlwRefileAlt1.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlwRefileAlt1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlwRefileAlt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlwRefileAlt1.Location = New System.Drawing.Point(207, 256)
        Me.txtLimitMrlwRefileAlt1.Name = "txtLimitMrlwRefileAlt1"
        Me.txtLimitMrlwRefileAlt1.ReadOnly = True
        Me.txtLimitMrlwRefileAlt1.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlwRefileAlt1.TabIndex = 24
        Me.txtLimitMrlwRefileAlt1.Text = "n/a"
        Me.txtLimitMrlwRefileAlt1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlwRefileAlt1.Visible = False
        '
        'lblLimitApCodeRefileAlt1
        '
        Me.lblLimitApCodeRefileAlt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeRefileAlt1.Location = New System.Drawing.Point(145, 256)
        Me.lblLimitApCodeRefileAlt1.Name = "lblLimitApCodeRefileAlt1"
        Me.lblLimitApCodeRefileAlt1.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeRefileAlt1.TabIndex = 23
        Me.lblLimitApCodeRefileAlt1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLimitRefileAlt1
        '
        Me.lblLimitRefileAlt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitRefileAlt1.Location = New System.Drawing.Point(12, 256)
        Me.lblLimitRefileAlt1.Name = "lblLimitRefileAlt1"
        Me.lblLimitRefileAlt1.Size = New System.Drawing.Size(130, 18)
        Me.lblLimitRefileAlt1.TabIndex = 22
        Me.lblLimitRefileAlt1.Text = "Refile Alt 1"
        Me.lblLimitRefileAlt1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLimitMrlwRefileAlt2
        '
        Me.txtLimitMrlwRefileAlt2.BackColor = System.Drawing.Color.White
        Me.txtLimitMrlwRefileAlt2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLimitMrlwRefileAlt2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLimitMrlwRefileAlt2.Location = New System.Drawing.Point(207, 287)
        Me.txtLimitMrlwRefileAlt2.Name = "txtLimitMrlwRefileAlt2"
        Me.txtLimitMrlwRefileAlt2.ReadOnly = True
        Me.txtLimitMrlwRefileAlt2.Size = New System.Drawing.Size(62, 20)
        Me.txtLimitMrlwRefileAlt2.TabIndex = 27
        Me.txtLimitMrlwRefileAlt2.Text = "n/a"
        Me.txtLimitMrlwRefileAlt2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtLimitMrlwRefileAlt2.Visible = False
        '
        'lblLimitApCodeRefileAlt2
        '
        Me.lblLimitApCodeRefileAlt2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitApCodeRefileAlt2.Location = New System.Drawing.Point(145, 287)
        Me.lblLimitApCodeRefileAlt2.Name = "lblLimitApCodeRefileAlt2"
        Me.lblLimitApCodeRefileAlt2.Size = New System.Drawing.Size(56, 18)
        Me.lblLimitApCodeRefileAlt2.TabIndex = 26
        Me.lblLimitApCodeRefileAlt2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLimitRefileAlt2
        '
        Me.lblLimitRefileAlt2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimitRefileAlt2.Location = New System.Drawing.Point(12, 287)
        Me.lblLimitRefileAlt2.Name = "lblLimitRefileAlt2"
        Me.lblLimitRefileAlt2.Size = New System.Drawing.Size(130, 18)
        Me.lblLimitRefileAlt2.TabIndex = 25
        Me.lblLimitRefileAlt2.Text = "Refile Alt 2"
        Me.lblLimitRefileAlt2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'imgWaitMrtw
        '
        Me.imgWaitMrtw.Image = CType(resources.GetObject("imgWaitMrtw.Image"), System.Drawing.Image)
        Me.imgWaitMrtw.Location = New System.Drawing.Point(227, 21)
        Me.imgWaitMrtw.Name = "imgWaitMrtw"
        Me.imgWaitMrtw.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrtw.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrtw.TabIndex = 28
        Me.imgWaitMrtw.TabStop = False
        Me.imgWaitMrtw.Visible = False
        '
        'imgWaitMrlw
        '
        Me.imgWaitMrlw.Image = CType(resources.GetObject("imgWaitMrlw.Image"), System.Drawing.Image)
        Me.imgWaitMrlw.Location = New System.Drawing.Point(227, 103)
        Me.imgWaitMrlw.Name = "imgWaitMrlw"
        Me.imgWaitMrlw.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlw.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlw.TabIndex = 29
        Me.imgWaitMrlw.TabStop = False
        Me.imgWaitMrlw.Visible = False
        '
        'imgWaitMrlwToAlt
        '
        Me.imgWaitMrlwToAlt.Image = CType(resources.GetObject("imgWaitMrlwToAlt.Image"), System.Drawing.Image)
        Me.imgWaitMrlwToAlt.Location = New System.Drawing.Point(227, 144)
        Me.imgWaitMrlwToAlt.Name = "imgWaitMrlwToAlt"
        Me.imgWaitMrlwToAlt.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlwToAlt.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlwToAlt.TabIndex = 30
        Me.imgWaitMrlwToAlt.TabStop = False
        Me.imgWaitMrlwToAlt.Visible = False
        '
        'imgWaitMrlwAlt1
        '
        Me.imgWaitMrlwAlt1.Image = CType(resources.GetObject("imgWaitMrlwAlt1.Image"), System.Drawing.Image)
        Me.imgWaitMrlwAlt1.Location = New System.Drawing.Point(227, 173)
        Me.imgWaitMrlwAlt1.Name = "imgWaitMrlwAlt1"
        Me.imgWaitMrlwAlt1.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlwAlt1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlwAlt1.TabIndex = 31
        Me.imgWaitMrlwAlt1.TabStop = False
        Me.imgWaitMrlwAlt1.Visible = False
        '
        'imgWaitMrlwAlt2
        '
        Me.imgWaitMrlwAlt2.Image = CType(resources.GetObject("imgWaitMrlwAlt2.Image"), System.Drawing.Image)
        Me.imgWaitMrlwAlt2.Location = New System.Drawing.Point(227, 201)
        Me.imgWaitMrlwAlt2.Name = "imgWaitMrlwAlt2"
        Me.imgWaitMrlwAlt2.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlwAlt2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlwAlt2.TabIndex = 32
        Me.imgWaitMrlwAlt2.TabStop = False
        Me.imgWaitMrlwAlt2.Visible = False
        '
        'imgWaitMrlwRefileDest
        '
        Me.imgWaitMrlwRefileDest.Image = CType(resources.GetObject("imgWaitMrlwRefileDest.Image"), System.Drawing.Image)
        Me.imgWaitMrlwRefileDest.Location = New System.Drawing.Point(227, 228)
        Me.imgWaitMrlwRefileDest.Name = "imgWaitMrlwRefileDest"
        Me.imgWaitMrlwRefileDest.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlwRefileDest.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlwRefileDest.TabIndex = 33
        Me.imgWaitMrlwRefileDest.TabStop = False
        Me.imgWaitMrlwRefileDest.Visible = False
        '
        'imgWaitMrlwRefileAlt1
        '
        Me.imgWaitMrlwRefileAlt1.Image = CType(resources.GetObject("imgWaitMrlwRefileAlt1.Image"), System.Drawing.Image)
        Me.imgWaitMrlwRefileAlt1.Location = New System.Drawing.Point(227, 256)
        Me.imgWaitMrlwRefileAlt1.Name = "imgWaitMrlwRefileAlt1"
        Me.imgWaitMrlwRefileAlt1.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlwRefileAlt1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlwRefileAlt1.TabIndex = 34
        Me.imgWaitMrlwRefileAlt1.TabStop = False
        Me.imgWaitMrlwRefileAlt1.Visible = False
        '
        'imgWaitMrlwRefileAlt2
        '
        Me.imgWaitMrlwRefileAlt2.Image = CType(resources.GetObject("imgWaitMrlwRefileAlt2.Image"), System.Drawing.Image)
        Me.imgWaitMrlwRefileAlt2.Location = New System.Drawing.Point(227, 287)
        Me.imgWaitMrlwRefileAlt2.Name = "imgWaitMrlwRefileAlt2"
        Me.imgWaitMrlwRefileAlt2.Size = New System.Drawing.Size(20, 20)
        Me.imgWaitMrlwRefileAlt2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgWaitMrlwRefileAlt2.TabIndex = 35
        Me.imgWaitMrlwRefileAlt2.TabStop = False
        Me.imgWaitMrlwRefileAlt2.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(280, 370)
        Me.Controls.Add(Me.imgWaitMrlwRefileAlt2)
        Me.Controls.Add(Me.imgWaitMrlwRefileAlt1)
        Me.Controls.Add(Me.imgWaitMrlwRefileDest)
        Me.Controls.Add(Me.imgWaitMrlwAlt2)
        Me.Controls.Add(Me.imgWaitMrlwAlt1)
        Me.Controls.Add(Me.imgWaitMrlwToAlt)
        Me.Controls.Add(Me.imgWaitMrlw)
        Me.Controls.Add(Me.imgWaitMrtw)
        Me.Controls.Add(Me.txtLimitMrlwRefileAlt2)
        Me.Controls.Add(Me.lblLimitApCodeRefileAlt2)
        Me.Controls.Add(Me.lblLimitRefileAlt2)
        Me.Controls.Add(Me.txtLimitMrlwRefileAlt1)
        Me.Controls.Add(Me.lblLimitApCodeRefileAlt1)
        Me.Controls.Add(Me.lblLimitRefileAlt1)
        Me.Controls.Add(Me.txtLimitMrlwRefileDest)
        Me.Controls.Add(Me.lblLimitApCodeRefileDest)
        Me.Controls.Add(Me.lblLimitRefileDest)
        Me.Controls.Add(Me.txtLimitMrlwAlt2)
        Me.Controls.Add(Me.lblLimitApCodeAlt2)
        Me.Controls.Add(Me.lblLimitAlt2)
        Me.Controls.Add(Me.txtLimitMrlwAlt1)
        Me.Controls.Add(Me.lblLimitApCodeAlt1)
        Me.Controls.Add(Me.lblLimitAlt1)
        Me.Controls.Add(Me.txtLimitMrlwToAlt)
        Me.Controls.Add(Me.lblLimitApCodeToAlt)
        Me.Controls.Add(Me.lblLimitToAlt)
        Me.Controls.Add(Me.txtLimitMrlw)
        Me.Controls.Add(Me.lblLimitApCodeDest)
        Me.Controls.Add(Me.txtLimitMrtw)
        Me.Controls.Add(Me.lblLimitApCodeOrigin)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnLanding)
        Me.Controls.Add(Me.btnEnroute)
        Me.Controls.Add(Me.btnTakeoff)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AIDC Flight Plan Client Remote"
        CType(Me.imgWaitMrtw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlwToAlt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlwAlt1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlwAlt2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlwRefileDest, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlwRefileAlt1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWaitMrlwRefileAlt2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
