Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnTakeoff As System.Windows.Forms.Button
    Friend WithEvents btnEnroute As System.Windows.Forms.Button
    Friend WithEvents btnLanding As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents lblLimitApCodeOrigin As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrtw As System.Windows.Forms.TextBox
    Friend WithEvents txtLimitMrlw As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeDest As System.Windows.Forms.Label
    Friend WithEvents lblLimitToAlt As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrlwToAlt As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeToAlt As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrlwAlt1 As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeAlt1 As System.Windows.Forms.Label
    Friend WithEvents lblLimitAlt1 As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrlwAlt2 As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeAlt2 As System.Windows.Forms.Label
    Friend WithEvents lblLimitAlt2 As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrlwRefileDest As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeRefileDest As System.Windows.Forms.Label
    Friend WithEvents lblLimitRefileDest As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrlwRefileAlt1 As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeRefileAlt1 As System.Windows.Forms.Label
    Friend WithEvents lblLimitRefileAlt1 As System.Windows.Forms.Label
    Friend WithEvents txtLimitMrlwRefileAlt2 As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitApCodeRefileAlt2 As System.Windows.Forms.Label
    Friend WithEvents lblLimitRefileAlt2 As System.Windows.Forms.Label
    Friend WithEvents imgWaitMrtw As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlw As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlwToAlt As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlwAlt1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlwAlt2 As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlwRefileDest As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlwRefileAlt1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgWaitMrlwRefileAlt2 As System.Windows.Forms.PictureBox

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property

End Class
