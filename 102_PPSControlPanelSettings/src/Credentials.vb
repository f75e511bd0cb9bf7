' Provides a form for editing the PPS credentials of up to ten numbered accounts, plus the
' workstation description and contact details. Load fills the fields from PPS2CBSettings, and
' choosing an account in the combo box loads that account's username, password and path through
' MSettingsManager. OK runs SaveUser, which checks the description and contact name, checks the
' username and password with the control panel web service, and creates or updates the account and
' user. The shared dirty flag tracks unsaved edits and drives the prompt shown on closing. Combo
' positions are zero-based and account ids start at 1, so throughout the form position N maps to
' account N + 1.
Imports SelnoTix.Legacy

Public Class Credentials
    ''' <summary>
    ''' Set by CredentialsTextChanged and cleared after loading and after a save attempt; the phone
    ''' and path boxes do not set it.
    ''' </summary>
    Private dirty As Boolean = False
    ''' <summary>
    ''' Name returned by the password check; empty means the service did not accept the credentials.
    ''' </summary>
    Private PPSName As String
    Private MyService As SelnoTix.Foundation.ASWebServices.Interfaces.IControlPanelService
    ''' <summary>
    ''' True when no account had a username, password or assets directory at load time; only then
    ''' may OK store a new executable path.
    ''' </summary>
    Private FirstTimeCalled As Boolean = False
    Private SelectedAccount As ASInterfaces.UserInterfaces.IAccount
    Private SelectedUser As ASInterfaces.UserInterfaces.IUser

    Private Sub Credentials_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            ' Runs on every activation, so focus returns to the account selector each time the
            ' form is brought forward.
            ComboBoxAccount.Focus()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Credentials_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            MyService = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetControlPanelService

            TextDescription.Text = PPS2CBSettings.WorkstationDescription
            TextContactName.Text = PPS2CBSettings.ContactName
            TextContactPhone.Text = PPS2CBSettings.ContactPhone

            SelectedUser = PPS2CBSettings.GetCurrentUser()
            SelectedAccount = PPS2CBSettings.GetCurrentAccount()
            ' Account id 1 is combo item 0, so the current account's id minus one selects its
            ' entry.
            ComboBoxAccount.Text = ComboBoxAccount.Items(SelectedAccount.AccountId - 1).Text
            FirstTimeCalled = CheckFirstTimeCalled()
            TBppspath.Text = PPS2CBSettings.AssetsDir 'the accountsettings will show the path in the accountsettings.
            ' Filling the description and contact name boxes above fires CredentialsTextChanged,
            ' so the flag is reset here or a freshly opened form would ask about unsaved changes.
            dirty = False
            ' Only the Crew 3.0 settings type leaves the path box and Browse button usable; every
            ' other type disables both.
            If MSettingsManager.Instance.GetSettingsLegacyType = SelnoTix.Legacy.SettingsLegacyTypes.SettingsCrew3_0 Then
                Exit Sub
            Else
                UiButtonBrowse.Enabled = False
                TBppspath.Enabled = False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Scans account indexes 1 to 10 and stops at the first one with a username, password or assets
    ''' directory. An exception stops the scan and returns the value reached so far, so a failure
    ''' before any filled account is found yields True.
    ''' </summary>
    Private Function CheckFirstTimeCalled() As Boolean
        Dim AllEmpty As Boolean = True
        Dim accountSettings As ASInterfaces.UserInterfaces.IAccount
        Try
            For i As Integer = 1 To 10
                accountSettings = MSettingsManager.Instance.GetAccountByIndex(i)

                If PPS2CBSettings.Username(accountSettings) <> "" Or
                   PPS2CBSettings.Password(accountSettings) <> "" Or
                   PPS2CBSettings.AssetsDir(accountSettings) <> "" Then
                    AllEmpty = False
                    Exit For
                End If
            Next
        Catch
            'do nothing here, it's a catch all (i.e., most likely a new user)
        End Try
        Return AllEmpty
    End Function

    Private Sub Credentials_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Prompts only when there are unsaved edits and the dialog result is not Cancel; any
            ' answer other than Yes cancels the close and keeps the form open.
            If dirty AndAlso DialogResult <> Windows.Forms.DialogResult.Cancel Then
                If (MsgBox("Do you want to cancel the changes made to the Credentials screen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "WARNING") <> MsgBoxResult.Yes) Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub UiButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    Private Sub ComboBoxAccount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxAccount.SelectedIndexChanged
#Disable Warning BC42187 ' A variable is being used before it is assigned a value. A null reference exception could result at runtime.
        ' Position plus one gives the account index, e.g. the third entry (index 2) loads account
        ' 3.
        SelectedAccount = MSettingsManager.Instance.GetAccountByIndex(ComboBoxAccount.SelectedIndex + 1)
#Enable Warning BC42187 ' A variable is being used before it is assigned a value. A null reference exception could result at runtime.
        'Lets see if there an account already and load all the details:
        If SelectedAccount Is Nothing Then
            'there is no existing account in that combobox position.
            TbUsername.Text = ""
            TbPassword.Text = ""
            TBppspath.Text = ""
            ' With no user selected, SaveUser will create a new user rather than update one.
            SelectedUser = Nothing
        Else
            'there is an existing account.
            TbUsername.Text = MSettingsManager.Instance.Username(SelectedAccount)
            TbPassword.Text = MSettingsManager.Instance.Password(SelectedAccount)
            TBppspath.Text = SelectedAccount.Path.Path
            ' These assignments fire CredentialsTextChanged, so switching to an existing account
            ' marks the form dirty.
            SelectedUser = MSettingsManager.Instance.GetUser(SelectedAccount, False)
        End If
    End Sub

    Private Sub CredentialsTextChanged(sender As Object, e As EventArgs) Handles TbUsername.TextChanged, TbPassword.TextChanged, TextDescription.TextChanged, TextContactName.TextChanged
        dirty = True
    End Sub

    Private Sub UiButtonOK_Click(sender As Object, e As EventArgs) Handles UiButtonOK.Click
        Try
            ' Stops here when validation or the credential check fails, keeping the form open.
            If Not SaveUser() Then Exit Sub
            ' The executable is stored only on first use, after the credentials were accepted and
            ' when the path names an existing file.
            If FirstTimeCalled = True And PPSName <> "" And System.IO.File.Exists(TBppspath.Text) Then
                PPS2CBSettings.SetPPSExecutable(TBppspath.Text)
            End If
            ' Accounts are matched by Name; saving the active account restarts the PPS
            ' environment.
            If PPS2CBSettings.GetCurrentAccount.Name = SelectedAccount.Name Then
                'we changed the current account. Everything needs to be updated and reloaded.
                ControlPanelShared.MainForm.InitiatePPSEnvironment()
            Else
                MessageBox.Show("Settings saved." & vbCrLf & "Please be aware that this DOES NOT change your active account. To change your active account, please use the SELNOTIX Control Panel.", "Settings saved", MessageBoxButtons.OK)
            End If
            Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error saving credentials...")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the service accepted the credentials or the username was empty, and False
    ''' on validation failure, rejection or an exception. Description and contact info are saved
    ''' before the credentials are checked, so they persist even when the credentials are rejected.
    ''' Account and user records are written only when dirty is set.
    ''' </summary>
    Private Function SaveUser() As Boolean
        Try
            If CheckDescriptionAndContactName() = False Then Return False
            SaveDescriptionAndContactInfo()
            PPSName = MyService.ValidatePassword(TbUsername.Text, TbPassword.Text)  'does PPS like this username and password?

            If PPSName = "" Then
                If TbUsername.Text = "" Then
                    'this is wrong but we got here from the cancel. Should be handled in the buttoncancel.click.
                    MSettingsManager.Instance.ClearUser(SelectedAccount)
                    MessageBox.Show("User credentials for this account removed.", "OK", MessageBoxButtons.OK)
                Else
                    MessageBox.Show("Username/Password not accepted for this account.", "OK", MessageBoxButtons.OK)
                End If
            Else
                'PPS like this username and password (empty or not)
                If dirty = True Then
                    'the user knows he gets to save this.
#Disable Warning BC42016 ' Implicit conversion from 'String' to 'Long'.
                    LabelPPSName.Text = PPSName
                    ' The id is the existing account's id, or position plus one for an empty slot.
                    ' The short name is the first three characters of the username, upper-cased; a
                    ' shorter username raises an exception that the Catch below reports, and the
                    ' method returns False.
                    Dim Account As ASInterfaces.UserInterfaces.IAccount = New SelnoTix.Legacy.LegacyPPSAccount(
                        If(SelectedAccount Is Nothing, ComboBoxAccount.SelectedIndex + 1, SelectedAccount.AccountId),
                        TbUsername.Text.Substring(0, 3).ToUpper,
                        True,
                        PPSName.ToUpper,
                        New SelnoTix.Utility.ASIoUtility.ASDirectory(TBppspath.Text))
                    ' An empty slot takes the new account, so the name comparison in
                    ' UiButtonOK_Click has an account to use.
                    If SelectedAccount Is Nothing Then SelectedAccount = Account
                    Dim MyUser As ASInterfaces.UserInterfaces.IUser
                    If SelectedUser Is Nothing Then
                        ' A new user's id is also position plus one, so slot 3 creates account 3
                        ' and user 3.
                        MyUser = New SelnoTix.Legacy.LegacyPPSUser(
                            ComboBoxAccount.SelectedIndex + 1,
                             TbUsername.Text.ToUpper,
                             TbPassword.Text,
                             Account,
                             True) 'fresh user with Active flag.
                        MSettingsManager.Instance.AddUser(MyUser)
                    Else
                        ' An existing user keeps its id and is replaced by the new record through
                        ' UpdateUser.
                        MyUser = New SelnoTix.Legacy.LegacyPPSUser(
                            SelectedUser.Id,
                             TbUsername.Text.ToUpper,
                             TbPassword.Text,
                        Account,
                        True) 'fresh user with Active flag.
                        MSettingsManager.Instance.UpdateUser(SelectedUser, MyUser)
                    End If

                End If
            End If
            ' Cleared even after a rejected check, so closing afterwards does not prompt.
            dirty = False
            Return PPSName <> "" OrElse TbUsername.Text = ""
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error saving credentials...")
        End Try
        Return False
    End Function

    Private Sub SaveDescriptionAndContactInfo()
        PPS2CBSettings.WorkstationDescription = TextDescription.Text
        PPS2CBSettings.ContactName = TextContactName.Text
        PPS2CBSettings.ContactPhone = TextContactPhone.Text
    End Sub

    Private Function CheckDescriptionAndContactName() As Boolean
        ' Only the first failing check is reported; e.g. a four-character description is refused
        ' before the contact name is looked at. The phone number is not checked.
        If TextDescription.Text.Length < 5 Then
            MsgBox("The description is too short or missing" & vbCrLf & _
                    "Please enter a description for this PPS workstation. " & vbCrLf & _
                    "(minimum 5 characters)", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Description too short or missing")
            Return False
        ElseIf TextContactName.Text.Length < 2 Then
            MsgBox("The Contact Name is too short or missing" & vbCrLf & _
                    "Please enter the name of the person using this computer.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Contact Name too short or missing")
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub UiButtonBrowse_Click(sender As Object, e As EventArgs) Handles UiButtonBrowse.Click
        'for opening the File dialog.
        Dim openFileDialog1 As New System.Windows.Forms.OpenFileDialog
        openFileDialog1.InitialDirectory = "c:\"
        openFileDialog1.Filter = "exe files (*.exe)|*.exe"
        openFileDialog1.FilterIndex = 2
        openFileDialog1.RestoreDirectory = True
        ' Pre-fills the dialog with the current executable name. The chosen path goes only into
        ' the path box, which does not set dirty.
        openFileDialog1.FileName = PPS2CBSettings.GetPPSExeFileName
        If openFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            TBppspath.Text = openFileDialog1.FileName
        End If
    End Sub

    Private Sub ComboBoxAccount_MouseClick(sender As Object, e As MouseEventArgs) Handles ComboBoxAccount.MouseClick
        ' Clicking the combo box while it shows an account and a username runs a full save,
        ' including its messages; the result is ignored.
        If ComboBoxAccount.Text.Length > 0 And TbUsername.Text.Length > 0 Then SaveUser()
    End Sub
End Class
