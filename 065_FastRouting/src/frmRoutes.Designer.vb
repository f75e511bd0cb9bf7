Imports SelnoTix.NavigationDatabase
Imports ASNAV
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRoutes
    Inherits FastRouting.frmBase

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
    Friend WithEvents lstRoutes As ListBox
    Friend WithEvents txtRoute As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents lblDistance As Label
    Friend WithEvents btnFilter As Button
    Friend WithEvents btnShowAll As Button
    Friend WithEvents btnShowDetails As Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRoutes))
        Me.lstRoutes = New System.Windows.Forms.ListBox()
        Me.txtRoute = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblDistance = New System.Windows.Forms.Label()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.btnShowAll = New System.Windows.Forms.Button()
        Me.btnShowDetails = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstRoutes
        '
        Me.lstRoutes.Location = New System.Drawing.Point(13, 14)
        Me.lstRoutes.Name = "lstRoutes"
        Me.lstRoutes.Size = New System.Drawing.Size(840, 264)
        Me.lstRoutes.TabIndex = 0
        '
        'txtRoute
        '
        Me.txtRoute.Location = New System.Drawing.Point(13, 326)
        Me.txtRoute.Multiline = True
        Me.txtRoute.Name = "txtRoute"
        Me.txtRoute.Size = New System.Drawing.Size(840, 76)
        Me.txtRoute.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(727, 409)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(62, 20)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(793, 409)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(63, 20)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(13, 305)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 20)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Route:"
        '
        'lblDistance
        '
        Me.lblDistance.Location = New System.Drawing.Point(13, 409)
        Me.lblDistance.Name = "lblDistance"
        Me.lblDistance.Size = New System.Drawing.Size(247, 20)
        Me.lblDistance.TabIndex = 5
        Me.lblDistance.Text = "Distance:"
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(791, 298)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(62, 20)
        Me.btnFilter.TabIndex = 6
        Me.btnFilter.Text = "Filter"
        '
        'btnShowAll
        '
        Me.btnShowAll.Location = New System.Drawing.Point(720, 298)
        Me.btnShowAll.Name = "btnShowAll"
        Me.btnShowAll.Size = New System.Drawing.Size(62, 20)
        Me.btnShowAll.TabIndex = 7
        Me.btnShowAll.Text = "Show All"
        '
        'btnShowDetails
        '
        Me.btnShowDetails.Location = New System.Drawing.Point(653, 298)
        Me.btnShowDetails.Name = "btnShowDetails"
        Me.btnShowDetails.Size = New System.Drawing.Size(63, 20)
        Me.btnShowDetails.TabIndex = 8
        Me.btnShowDetails.Text = "Details"
        '
        'frmRoutes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(1040, 504)
        Me.Controls.Add(Me.btnShowDetails)
        Me.Controls.Add(Me.btnShowAll)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.lblDistance)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtRoute)
        Me.Controls.Add(Me.lstRoutes)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmRoutes"
        Me.Text = "Routes"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
