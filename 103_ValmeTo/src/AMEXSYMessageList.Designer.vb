<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMEXSYMessageList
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
        Dim MessageGrid_DesignTimeLayout As Janus.Windows.GridEX.GridEXLayout = New Janus.Windows.GridEX.GridEXLayout()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AMEXSYMessageList))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.txtArcId = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkShowArchived = New System.Windows.Forms.CheckBox()
        Me.MessageGrid = New Janus.Windows.GridEX.GridEX()
        Me.ClsFPLMessageBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnPrintPreview = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me.MessageGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClsFPLMessageBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.DateTimePicker1)
        Me.Panel1.Controls.Add(Me.txtArcId)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.chkShowArchived)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(768, 29)
        Me.Panel1.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(376, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Msg Date after"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.CustomFormat = "dd-MM-yyyy HH:mm"
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker1.Location = New System.Drawing.Point(459, 3)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(126, 20)
        Me.DateTimePicker1.TabIndex = 3
        '
        'txtArcId
        '
        Me.txtArcId.Location = New System.Drawing.Point(56, 4)
        Me.txtArcId.Name = "txtArcId"
        Me.txtArcId.ReadOnly = True
        Me.txtArcId.Size = New System.Drawing.Size(100, 20)
        Me.txtArcId.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Arc Id:"
        '
        'chkShowArchived
        '
        Me.chkShowArchived.AutoSize = True
        Me.chkShowArchived.Location = New System.Drawing.Point(206, 6)
        Me.chkShowArchived.Name = "chkShowArchived"
        Me.chkShowArchived.Size = New System.Drawing.Size(147, 17)
        Me.chkShowArchived.TabIndex = 0
        Me.chkShowArchived.Text = "Show archived messages"
        Me.chkShowArchived.UseVisualStyleBackColor = True
        '
        'MessageGrid
        '
        Me.MessageGrid.AllowColumnDrag = False
        Me.MessageGrid.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.[False]
        Me.MessageGrid.AlternatingColors = True
        Me.MessageGrid.AlternatingRowFormatStyle.BackColor = System.Drawing.SystemColors.Info
        Me.MessageGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MessageGrid.DataSource = Me.ClsFPLMessageBindingSource
        MessageGrid_DesignTimeLayout.LayoutString = resources.GetString("MessageGrid_DesignTimeLayout.LayoutString")
        Me.MessageGrid.DesignTimeLayout = MessageGrid_DesignTimeLayout
        Me.MessageGrid.FilterMode = CType(2, Janus.Windows.GridEX.FilterMode)
        Me.MessageGrid.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MessageGrid.GroupByBoxVisible = False
        Me.MessageGrid.Location = New System.Drawing.Point(12, 35)
        Me.MessageGrid.Name = "MessageGrid"
        Me.MessageGrid.Size = New System.Drawing.Size(744, 309)
        Me.MessageGrid.TabIndex = 1
        Me.MessageGrid.VisualStyle = CType(2, Janus.Windows.GridEX.VisualStyle)
        '
        'ClsFPLMessageBindingSource
        '
        Me.ClsFPLMessageBindingSource.DataSource = GetType(SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLMessage)
        '
        'btnPrintPreview
        '
        Me.btnPrintPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrintPreview.Location = New System.Drawing.Point(668, 350)
        Me.btnPrintPreview.Name = "btnPrintPreview"
        Me.btnPrintPreview.Size = New System.Drawing.Size(88, 23)
        Me.btnPrintPreview.TabIndex = 8
        Me.btnPrintPreview.Text = "Print Preview "
        Me.btnPrintPreview.UseVisualStyleBackColor = True
        '
        'AMEXSYMessageList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(768, 385)
        Me.Controls.Add(Me.btnPrintPreview)
        Me.Controls.Add(Me.MessageGrid)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AMEXSYMessageList"
        Me.Text = "Message list"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.MessageGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClsFPLMessageBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ClsFPLMessageBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents MessageGrid As Janus.Windows.GridEX.GridEX
    Friend WithEvents txtArcId As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkShowArchived As System.Windows.Forms.CheckBox
    Friend WithEvents btnPrintPreview As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
End Class
