<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDbMngr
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDbMngr))
        Me.lstDatabases = New System.Windows.Forms.ListBox()
        Me.DatabasesContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DropDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DropAllDatabasesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabFiles = New System.Windows.Forms.TabPage()
        Me.btnDeleteFiles = New System.Windows.Forms.Button()
        Me.lstFiles = New System.Windows.Forms.ListBox()
        Me.FilesContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteAllFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabDatabases = New System.Windows.Forms.TabPage()
        Me.btnDropDatabases = New System.Windows.Forms.Button()
        Me.txtPPSTempDir = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPPSServerInstanceName = New System.Windows.Forms.TextBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.DatabasesContextMenuStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabFiles.SuspendLayout()
        Me.FilesContextMenuStrip.SuspendLayout()
        Me.TabDatabases.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstDatabases
        '
        Me.lstDatabases.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDatabases.ContextMenuStrip = Me.DatabasesContextMenuStrip
        Me.lstDatabases.FormattingEnabled = True
        Me.lstDatabases.Location = New System.Drawing.Point(6, 6)
        Me.lstDatabases.Name = "lstDatabases"
        Me.lstDatabases.Size = New System.Drawing.Size(490, 238)
        Me.lstDatabases.TabIndex = 0
        '
        'DatabasesContextMenuStrip
        '
        Me.DatabasesContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DropDatabaseToolStripMenuItem, Me.ToolStripMenuItem2, Me.DropAllDatabasesToolStripMenuItem})
        Me.DatabasesContextMenuStrip.Name = "DatabasesContextMenuStrip"
        Me.DatabasesContextMenuStrip.Size = New System.Drawing.Size(171, 54)
        '
        'DropDatabaseToolStripMenuItem
        '
        Me.DropDatabaseToolStripMenuItem.Name = "DropDatabaseToolStripMenuItem"
        Me.DropDatabaseToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.DropDatabaseToolStripMenuItem.Text = "Drop database"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(167, 6)
        '
        'DropAllDatabasesToolStripMenuItem
        '
        Me.DropAllDatabasesToolStripMenuItem.Name = "DropAllDatabasesToolStripMenuItem"
        Me.DropAllDatabasesToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.DropAllDatabasesToolStripMenuItem.Text = "Drop all databases"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabFiles)
        Me.TabControl1.Controls.Add(Me.TabDatabases)
        Me.TabControl1.Location = New System.Drawing.Point(12, 69)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(510, 305)
        Me.TabControl1.TabIndex = 1
        '
        'TabFiles
        '
        Me.TabFiles.Controls.Add(Me.btnDeleteFiles)
        Me.TabFiles.Controls.Add(Me.lstFiles)
        Me.TabFiles.Location = New System.Drawing.Point(4, 22)
        Me.TabFiles.Name = "TabFiles"
        Me.TabFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.TabFiles.Size = New System.Drawing.Size(502, 279)
        Me.TabFiles.TabIndex = 1
        Me.TabFiles.Text = "Files"
        Me.TabFiles.UseVisualStyleBackColor = True
        '
        'btnDeleteFiles
        '
        Me.btnDeleteFiles.Location = New System.Drawing.Point(6, 250)
        Me.btnDeleteFiles.Name = "btnDeleteFiles"
        Me.btnDeleteFiles.Size = New System.Drawing.Size(91, 23)
        Me.btnDeleteFiles.TabIndex = 7
        Me.btnDeleteFiles.Text = "Delete files"
        Me.btnDeleteFiles.UseVisualStyleBackColor = True
        '
        'lstFiles
        '
        Me.lstFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFiles.ContextMenuStrip = Me.FilesContextMenuStrip
        Me.lstFiles.FormattingEnabled = True
        Me.lstFiles.Location = New System.Drawing.Point(6, 6)
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.Size = New System.Drawing.Size(490, 238)
        Me.lstFiles.TabIndex = 1
        '
        'FilesContextMenuStrip
        '
        Me.FilesContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteFileToolStripMenuItem, Me.ToolStripMenuItem1, Me.DeleteAllFilesToolStripMenuItem})
        Me.FilesContextMenuStrip.Name = "FilesContextMenuStrip"
        Me.FilesContextMenuStrip.Size = New System.Drawing.Size(147, 54)
        '
        'DeleteFileToolStripMenuItem
        '
        Me.DeleteFileToolStripMenuItem.Name = "DeleteFileToolStripMenuItem"
        Me.DeleteFileToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.DeleteFileToolStripMenuItem.Text = "Delete file"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(143, 6)
        '
        'DeleteAllFilesToolStripMenuItem
        '
        Me.DeleteAllFilesToolStripMenuItem.Name = "DeleteAllFilesToolStripMenuItem"
        Me.DeleteAllFilesToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.DeleteAllFilesToolStripMenuItem.Text = "Delete all files"
        '
        'TabDatabases
        '
        Me.TabDatabases.Controls.Add(Me.btnDropDatabases)
        Me.TabDatabases.Controls.Add(Me.lstDatabases)
        Me.TabDatabases.Location = New System.Drawing.Point(4, 22)
        Me.TabDatabases.Name = "TabDatabases"
        Me.TabDatabases.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDatabases.Size = New System.Drawing.Size(502, 279)
        Me.TabDatabases.TabIndex = 0
        Me.TabDatabases.Text = "Databases"
        Me.TabDatabases.UseVisualStyleBackColor = True
        '
        'btnDropDatabases
        '
        Me.btnDropDatabases.Location = New System.Drawing.Point(6, 250)
        Me.btnDropDatabases.Name = "btnDropDatabases"
        Me.btnDropDatabases.Size = New System.Drawing.Size(103, 23)
        Me.btnDropDatabases.TabIndex = 8
        Me.btnDropDatabases.Text = "Drop databases"
        Me.btnDropDatabases.UseVisualStyleBackColor = True
        '
        'txtPPSTempDir
        '
        Me.txtPPSTempDir.Location = New System.Drawing.Point(164, 6)
        Me.txtPPSTempDir.Name = "txtPPSTempDir"
        Me.txtPPSTempDir.ReadOnly = True
        Me.txtPPSTempDir.Size = New System.Drawing.Size(252, 20)
        Me.txtPPSTempDir.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "PPSTempDir"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "PPS Server Instance Name"
        '
        'txtPPSServerInstanceName
        '
        Me.txtPPSServerInstanceName.Location = New System.Drawing.Point(164, 32)
        Me.txtPPSServerInstanceName.Name = "txtPPSServerInstanceName"
        Me.txtPPSServerInstanceName.ReadOnly = True
        Me.txtPPSServerInstanceName.Size = New System.Drawing.Size(252, 20)
        Me.txtPPSServerInstanceName.TabIndex = 4
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(447, 380)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 6
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'frmDbMngr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 410)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtPPSServerInstanceName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPPSTempDir)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDbMngr"
        Me.Text = "PPS Database Manager"
        Me.DatabasesContextMenuStrip.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabFiles.ResumeLayout(False)
        Me.FilesContextMenuStrip.ResumeLayout(False)
        Me.TabDatabases.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstDatabases As System.Windows.Forms.ListBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabDatabases As System.Windows.Forms.TabPage
    Friend WithEvents TabFiles As System.Windows.Forms.TabPage
    Friend WithEvents lstFiles As System.Windows.Forms.ListBox
    Friend WithEvents txtPPSTempDir As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPPSServerInstanceName As System.Windows.Forms.TextBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnDeleteFiles As System.Windows.Forms.Button
    Friend WithEvents btnDropDatabases As System.Windows.Forms.Button
    Friend WithEvents DatabasesContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DropDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DropAllDatabasesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FilesContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteAllFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
