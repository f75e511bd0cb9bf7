<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCFMURouteAssistance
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
    Friend WithEvents txtError As TextBox
    Friend WithEvents btnOk As Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCFMURouteAssistance))
        Me.lstRoutes = New System.Windows.Forms.ListBox()
        Me.txtError = New System.Windows.Forms.TextBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstRoutes
        '
        Me.lstRoutes.Location = New System.Drawing.Point(12, 12)
        Me.lstRoutes.Name = "lstRoutes"
        Me.lstRoutes.Size = New System.Drawing.Size(536, 238)
        Me.lstRoutes.TabIndex = 0
        '
        'txtError
        '
        Me.txtError.Location = New System.Drawing.Point(12, 258)
        Me.txtError.Multiline = True
        Me.txtError.Name = "txtError"
        Me.txtError.ReadOnly = True
        Me.txtError.Size = New System.Drawing.Size(536, 60)
        Me.txtError.TabIndex = 1
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(486, 326)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(62, 23)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "Ok"
        '
        'frmCFMURouteAssistance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(560, 360)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.txtError)
        Me.Controls.Add(Me.lstRoutes)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCFMURouteAssistance"
        Me.Text = "CFMU Route Assistance"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
