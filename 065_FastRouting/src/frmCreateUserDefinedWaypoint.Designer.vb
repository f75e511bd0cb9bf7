<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCreateUserDefinedWaypoint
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCreateUserDefinedWaypoint))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LatDeg = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtIdent = New System.Windows.Forms.TextBox()
        Me.LatMin = New System.Windows.Forms.TextBox()
        Me.LatSec = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LonSec = New System.Windows.Forms.TextBox()
        Me.LonMin = New System.Windows.Forms.TextBox()
        Me.LonDeg = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.VarDeg = New System.Windows.Forms.TextBox()
        Me.cmbVarEW = New System.Windows.Forms.ComboBox()
        Me.cmbNS = New System.Windows.Forms.ComboBox()
        Me.cmbEW = New System.Windows.Forms.ComboBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtIcao = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtFreq = New System.Windows.Forms.TextBox()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 114)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Longitude - degrees"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 82)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Latitude - degrees"
        '
        'LatDeg
        '
        Me.LatDeg.CausesValidation = False
        Me.LatDeg.Location = New System.Drawing.Point(159, 79)
        Me.LatDeg.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LatDeg.Name = "LatDeg"
        Me.LatDeg.Size = New System.Drawing.Size(45, 22)
        Me.LatDeg.TabIndex = 3
        Me.LatDeg.Text = "0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 50)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Name"
        '
        'txtName
        '
        Me.txtName.CausesValidation = False
        Me.txtName.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtName.Location = New System.Drawing.Point(100, 47)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(196, 22)
        Me.txtName.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 18)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 16)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Ident"
        '
        'txtIdent
        '
        Me.txtIdent.CausesValidation = False
        Me.txtIdent.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtIdent.Location = New System.Drawing.Point(100, 15)
        Me.txtIdent.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtIdent.MaxLength = 5
        Me.txtIdent.Name = "txtIdent"
        Me.txtIdent.Size = New System.Drawing.Size(104, 22)
        Me.txtIdent.TabIndex = 0
        '
        'LatMin
        '
        Me.LatMin.CausesValidation = False
        Me.LatMin.Location = New System.Drawing.Point(259, 79)
        Me.LatMin.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LatMin.Name = "LatMin"
        Me.LatMin.Size = New System.Drawing.Size(45, 22)
        Me.LatMin.TabIndex = 4
        Me.LatMin.Text = "0"
        '
        'LatSec
        '
        Me.LatSec.CausesValidation = False
        Me.LatSec.Location = New System.Drawing.Point(363, 79)
        Me.LatSec.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LatSec.Name = "LatSec"
        Me.LatSec.Size = New System.Drawing.Size(45, 22)
        Me.LatSec.TabIndex = 5
        Me.LatSec.Text = "0"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(215, 82)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 16)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "min"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(324, 82)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(30, 16)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "sec"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(324, 114)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 16)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "sec"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(215, 114)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 16)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "min"
        '
        'LonSec
        '
        Me.LonSec.CausesValidation = False
        Me.LonSec.Location = New System.Drawing.Point(363, 111)
        Me.LonSec.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LonSec.Name = "LonSec"
        Me.LonSec.Size = New System.Drawing.Size(45, 22)
        Me.LonSec.TabIndex = 9
        Me.LonSec.Text = "0"
        '
        'LonMin
        '
        Me.LonMin.CausesValidation = False
        Me.LonMin.Location = New System.Drawing.Point(259, 111)
        Me.LonMin.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LonMin.Name = "LonMin"
        Me.LonMin.Size = New System.Drawing.Size(45, 22)
        Me.LonMin.TabIndex = 8
        Me.LonMin.Text = "0"
        '
        'LonDeg
        '
        Me.LonDeg.CausesValidation = False
        Me.LonDeg.Location = New System.Drawing.Point(159, 111)
        Me.LonDeg.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LonDeg.Name = "LonDeg"
        Me.LonDeg.Size = New System.Drawing.Size(45, 22)
        Me.LonDeg.TabIndex = 7
        Me.LonDeg.Text = "0"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(20, 146)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(61, 16)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "Variation"
        '
        'VarDeg
        '
        Me.VarDeg.CausesValidation = False
        Me.VarDeg.Location = New System.Drawing.Point(159, 143)
        Me.VarDeg.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.VarDeg.Name = "VarDeg"
        Me.VarDeg.Size = New System.Drawing.Size(45, 22)
        Me.VarDeg.TabIndex = 12
        Me.VarDeg.Text = "0"
        '
        'cmbVarEW
        '
        Me.cmbVarEW.CausesValidation = False
        Me.cmbVarEW.FormattingEnabled = True
        Me.cmbVarEW.Items.AddRange(New Object() {"E", "W"})
        Me.cmbVarEW.Location = New System.Drawing.Point(100, 142)
        Me.cmbVarEW.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbVarEW.Name = "cmbVarEW"
        Me.cmbVarEW.Size = New System.Drawing.Size(49, 24)
        Me.cmbVarEW.TabIndex = 11
        Me.cmbVarEW.Text = "E"
        '
        'cmbNS
        '
        Me.cmbNS.CausesValidation = False
        Me.cmbNS.FormattingEnabled = True
        Me.cmbNS.Items.AddRange(New Object() {"N", "S"})
        Me.cmbNS.Location = New System.Drawing.Point(417, 79)
        Me.cmbNS.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbNS.Name = "cmbNS"
        Me.cmbNS.Size = New System.Drawing.Size(49, 24)
        Me.cmbNS.TabIndex = 6
        Me.cmbNS.Text = "N"
        '
        'cmbEW
        '
        Me.cmbEW.CausesValidation = False
        Me.cmbEW.FormattingEnabled = True
        Me.cmbEW.Items.AddRange(New Object() {"E", "W"})
        Me.cmbEW.Location = New System.Drawing.Point(417, 111)
        Me.cmbEW.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbEW.Name = "cmbEW"
        Me.cmbEW.Size = New System.Drawing.Size(49, 24)
        Me.cmbEW.TabIndex = 10
        Me.cmbEW.Text = "E"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(160, 187)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(83, 25)
        Me.btnOK.TabIndex = 14
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(259, 187)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(83, 25)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "Cancel"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(215, 18)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(34, 16)
        Me.Label10.TabIndex = 25
        Me.Label10.Text = "Icao"
        '
        'txtIcao
        '
        Me.txtIcao.CausesValidation = False
        Me.txtIcao.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtIcao.Location = New System.Drawing.Point(259, 15)
        Me.txtIcao.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtIcao.Name = "txtIcao"
        Me.txtIcao.Size = New System.Drawing.Size(41, 22)
        Me.txtIcao.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(213, 145)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(36, 16)
        Me.Label11.TabIndex = 27
        Me.Label11.Text = "Freq"
        '
        'txtFreq
        '
        Me.txtFreq.CausesValidation = False
        Me.txtFreq.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtFreq.Location = New System.Drawing.Point(259, 142)
        Me.txtFreq.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFreq.Name = "txtFreq"
        Me.txtFreq.Size = New System.Drawing.Size(81, 22)
        Me.txtFreq.TabIndex = 13
        '
        'frmCreateUserDefinedWaypoint
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(499, 222)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtFreq)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtIcao)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cmbEW)
        Me.Controls.Add(Me.cmbNS)
        Me.Controls.Add(Me.cmbVarEW)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.VarDeg)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LonSec)
        Me.Controls.Add(Me.LonMin)
        Me.Controls.Add(Me.LonDeg)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LatSec)
        Me.Controls.Add(Me.LatMin)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtIdent)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LatDeg)
        Me.Controls.Add(Me.Label2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Name = "frmCreateUserDefinedWaypoint"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Create User defined waypoint"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LatDeg As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIdent As System.Windows.Forms.TextBox
    Friend WithEvents LatMin As System.Windows.Forms.TextBox
    Friend WithEvents LatSec As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LonSec As System.Windows.Forms.TextBox
    Friend WithEvents LonMin As System.Windows.Forms.TextBox
    Friend WithEvents LonDeg As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents VarDeg As System.Windows.Forms.TextBox
    Friend WithEvents cmbVarEW As System.Windows.Forms.ComboBox
    Friend WithEvents cmbNS As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEW As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtIcao As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtFreq As System.Windows.Forms.TextBox

End Class
