<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMEXSYCBFlightsNotFiled
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CBFlightsNotFiledGrid_DesignTimeLayout As Janus.Windows.GridEX.GridEXLayout = New Janus.Windows.GridEX.GridEXLayout()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AMEXSYCBFlightsNotFiled))
        Me.CBFlightsNotFiledGrid = New Janus.Windows.GridEX.GridEX()
        Me.ClsCBFlightLogBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCnl = New System.Windows.Forms.Button()
        CType(Me.CBFlightsNotFiledGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClsCBFlightLogBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CBFlightsNotFiledGrid
        '
        Me.CBFlightsNotFiledGrid.AlternatingColors = True
        Me.CBFlightsNotFiledGrid.AlternatingRowFormatStyle.BackColor = System.Drawing.SystemColors.Info
        Me.CBFlightsNotFiledGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CBFlightsNotFiledGrid.DataSource = Me.ClsCBFlightLogBindingSource
        CBFlightsNotFiledGrid_DesignTimeLayout.LayoutString = resources.GetString("CBFlightsNotFiledGrid_DesignTimeLayout.LayoutString")
        Me.CBFlightsNotFiledGrid.DesignTimeLayout = CBFlightsNotFiledGrid_DesignTimeLayout
        Me.CBFlightsNotFiledGrid.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBFlightsNotFiledGrid.GroupByBoxVisible = False
        Me.CBFlightsNotFiledGrid.Location = New System.Drawing.Point(12, 12)
        Me.CBFlightsNotFiledGrid.Name = "CBFlightsNotFiledGrid"
        Me.CBFlightsNotFiledGrid.Size = New System.Drawing.Size(894, 217)
        Me.CBFlightsNotFiledGrid.TabIndex = 0
        Me.CBFlightsNotFiledGrid.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'ClsCBFlightLogBindingSource
        '
        Me.ClsCBFlightLogBindingSource.DataSource = GetType(SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.CBFlightLog)
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(831, 239)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCnl
        '
        Me.btnCnl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCnl.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCnl.Location = New System.Drawing.Point(750, 239)
        Me.btnCnl.Name = "btnCnl"
        Me.btnCnl.Size = New System.Drawing.Size(75, 23)
        Me.btnCnl.TabIndex = 2
        Me.btnCnl.Text = "Cancel"
        Me.btnCnl.UseVisualStyleBackColor = True
        '
        'AMEXSYCBFlightsNotFiled
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCnl
        Me.ClientSize = New System.Drawing.Size(918, 274)
        Me.Controls.Add(Me.btnCnl)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.CBFlightsNotFiledGrid)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AMEXSYCBFlightsNotFiled"
        Me.Text = "TELREREX - CrewBriefing flights not filed"
        CType(Me.CBFlightsNotFiledGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClsCBFlightLogBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CBFlightsNotFiledGrid As Janus.Windows.GridEX.GridEX
    Friend WithEvents ClsCBFlightLogBindingSource As BindingSource
    Friend WithEvents btnOk As Button
    Friend WithEvents btnCnl As Button
End Class
