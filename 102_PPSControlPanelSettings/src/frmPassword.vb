''' <summary>
''' Asks for the local settings password before the control panel can be used. The password is kept as the
''' text of its String.GetHashCode (AdvancedSettings stores it so), so the typed text is compared the same way.
''' </summary>
Public Class frmPassword

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If txtPassword.Text.GetHashCode().ToString() = SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword Then
            ControlPanelShared.MainForm.PasswordValidationOk = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            lblWrongPassword.Visible = True
            txtPassword.SelectAll()
            txtPassword.Focus()
        End If
    End Sub

End Class
